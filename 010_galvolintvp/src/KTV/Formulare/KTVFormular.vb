' Pairs a form's file name with its display description, both set by the constructor and still
' writable afterwards.
Namespace KTV.Formulare

    Public Class KTVFormular

        Property Filename As String

        Property Bezeichnung As String

        Public Sub New(ByVal filename As String, ByVal bezeichnung As String)
            Me.Filename = filename
            Me.Bezeichnung = bezeichnung
        End Sub

    End Class
End Namespace
