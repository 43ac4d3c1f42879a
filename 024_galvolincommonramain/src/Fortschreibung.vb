''' <summary>One line of the balance carry-forward list standard\sachfort.txt.</summary>
Friend Class Fortschreibung

    Public ReadOnly Line As String

    Public Sub New(line As String)
        Me.Line = line
    End Sub
End Class
