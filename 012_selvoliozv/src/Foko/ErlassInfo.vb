' Holds two amounts, Forderungsbetrag and Zinsbetrag, which Clear sets to zero because Nothing
' assigned to a Double yields 0. Assign copies both from a source, and when the source is Nothing
' it clears them instead of throwing.
Namespace Foko
    Public Class ErlassInfo
        Public Property Forderungsbetrag As Double
        Public Property Zinsbetrag As Double

        Public Sub Assign(quelle As ErlassInfo)
            If quelle Is Nothing Then
                Clear()
                Return
            End If
            Forderungsbetrag = quelle.Forderungsbetrag
            Zinsbetrag = quelle.Zinsbetrag
        End Sub

        Public Sub New()
            Clear()
        End Sub

        Public Sub Clear()
            Forderungsbetrag = Nothing
            Zinsbetrag = Nothing
        End Sub


    End Class

End Namespace
