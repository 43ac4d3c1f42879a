' Supplies page images and a page count from a list of images when no single image is set, and
' otherwise uses the base single-image behaviour. Assigning the list resets the printer page range
' so it covers every image in it.
Namespace Printing.PrintDocument
Public Class ImageCollectionPrintDocument : Inherits ImagePrintDocument

#Region "Variables"
    Dim m_ImageCollection As List(Of Image)
#End Region

    Protected Friend Overrides Function GetPageImage(page As Integer) As System.Drawing.Image

        If Me.Image IsNot Nothing Then
            'Base-Version
            Return MyBase.GetPageImage(page)
        Else
            Return m_ImageCollection(page)
        End If

    End Function
    Public Overrides Function CountPages() As Integer
        If Me.Image IsNot Nothing Then
            'Only one page
            Return MyBase.CountPages
        Else
            'Fill Array
            ReDim _PageSizeArray(m_ImageCollection.Count - 1)
            For j As Integer = 0 To m_ImageCollection.Count - 1
                _PageSizeArray(j) = New SizeF(-1, -1)
            Next
            Return m_ImageCollection.Count
        End If
    End Function

    Public Property ImageCollection As List(Of Image)
        Get
            Return m_ImageCollection
        End Get
        Set(value As List(Of Image))
            m_ImageCollection = value
            PrinterSettings.FromPage = 0
            PrinterSettings.ToPage = CountPages - 1
        End Set
    End Property
End Class
End Namespace
