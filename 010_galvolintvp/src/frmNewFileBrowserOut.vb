''' <summary>
''' Holds a folder name and a file name as two independent strings. Nothing here joins them into a
''' path.
''' </summary>
Public Class frmNewFileBrowserOut
    Private _strFoldername As String
    Public Property Foldername() As String
        Get
            Return _strFoldername
        End Get
        Set(ByVal Value As String)
            _strFoldername = Value
        End Set
    End Property

    Private strFilename As String
    Public Property Filename() As String
        Get
            Return strFilename
        End Get
        Set(ByVal Value As String)
            strFilename = Value
        End Set
    End Property

End Class
