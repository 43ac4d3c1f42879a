' Wraps the given text in a new StringBuilder, which is exposed through a settable property.
Imports System.Text

Friend Class cDaten

    Friend Property cdatenbuilder As StringBuilder

    Friend Sub New(cDatenbild As String)

        If cdatenbuilder Is Nothing Then
            cdatenbuilder = New StringBuilder
        End If

        cdatenbuilder.Append(cDatenbild)

    End Sub

End Class
