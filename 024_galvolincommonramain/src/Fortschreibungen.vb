''' <summary>
''' Builds a list of Fortschreibung entries, one per line of standard\sachfort.txt under the pool
''' path. A missing file leaves it empty, so IsSaldenFortschreibung reports false.
''' </summary>
Friend Class Fortschreibungen
    Inherits List(Of Fortschreibung)

    Sub New()
        Dim File As String = String.Concat(mvarsPoolPath, "\standard\sachfort.txt")

        If System.IO.File.Exists(File) Then
            For Each line In System.IO.File.ReadAllLines(File)
                Add(New Fortschreibung(line))
            Next
        End If

    End Sub

    Public ReadOnly Property IsSaldenFortschreibung() As Boolean
        Get
            Return Count > 0
        End Get
    End Property

End Class
