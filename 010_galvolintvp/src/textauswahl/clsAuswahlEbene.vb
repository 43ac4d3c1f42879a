' Represents one folder level as a tree node, with a name and ID fixed at construction and a list
' of child levels.
Namespace textauswahl
''' <summary>
''' Klasse zur Nachbildung der Ordnerstruktur in der TVP
''' </summary>
Friend Class clsAuswahlEbene

    Private msName As String = Nothing
    Private miID As Integer = 0

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return miID
        End Get
    End Property

    Public Unterordner As List(Of clsAuswahlEbene)

    Public Sub New(ByVal sName As String, ByVal iID As Integer)
        msName = sName
        miID = iID
        ' The list starts empty, so callers can add child levels right after construction without
        ' checking for Nothing.
        Unterordner = New List(Of clsAuswahlEbene)
    End Sub

End Class
End Namespace
