' Carries a Vertragsart string plus a Friend Id. Clone is built on Assign, and AreEqual is a
' null-aware comparison.
Namespace Foko
Public Class Vertraginfo
    Implements ICloneable

#Region "Eigenschaften"

    Friend Property Id As Integer

    Public Property Vertragsart As String
#End Region

#Region "ctor"
    Public Sub New()
        Me.Id = 0
        Me.Vertragsart = String.Empty
    End Sub
#End Region

#Region "override ToString()"
    ''' <summary>
    ''' Always returns the fixed text "Vertraginfo"; neither Vertragsart nor Id appears in it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Sb As New System.Text.StringBuilder
        Sb.Append("Vertraginfo")
        Return Sb.ToString
    End Function
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Id is copied as well, so a clone keeps the Friend identifier.
    ''' </summary>
    Public Sub Assign(ByVal source As Vertraginfo)
        Me.Id = source.Id
        Me.Vertragsart = source.Vertragsart
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim d As Vertraginfo = New Vertraginfo
        d.Assign(Me)
        Return d
    End Function

    ''' <summary>
    ''' Two Nothing values count as equal and a single Nothing as unequal. Otherwise only
    ''' Vertragsart is compared, so instances that differ only in Id are equal.
    ''' </summary>
    Friend Shared Function AreEqual(ByVal vertraginfo1 As Vertraginfo, ByVal vertraginfo2 As Vertraginfo) As Boolean
        If (vertraginfo1 Is Nothing AndAlso vertraginfo2 Is Nothing) Then
            Return True
        End If
        If (vertraginfo1 Is Nothing OrElse vertraginfo2 Is Nothing) Then
            Return False
        End If

        Return vertraginfo1.Vertragsart = vertraginfo2.Vertragsart
    End Function
#End Region

End Class

End Namespace
