''' <summary>
''' Serializable list of clsSozietaet items with no members of its own.
''' </summary>
<Serializable()> Public Class colSozietaetsAnteile
    Inherits List(Of clsSozietaet)

    Public Sub New()
    End Sub

End Class
