''' <summary>The e-letter module (E-Brief): its display title.</summary>
Public NotInheritable Class E_Brief
    Public Const Title As String = "E-Brief"

    Private Sub New()
    End Sub
End Class
