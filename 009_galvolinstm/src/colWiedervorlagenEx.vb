''' <summary>
''' Serializable typed list of clsWiedervorlagenEx items, adding no members of its own.
''' </summary>
<Serializable()> Public Class colWiedervorlagenEx

    Inherits List(Of clsWiedervorlagenEx)
End Class
