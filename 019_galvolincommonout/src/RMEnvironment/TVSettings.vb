Imports galvolin.common.ramain

Namespace RMEnvironment

    Public Class TVSettings
        Public Enum Textverarbeitung
            KTV
            MSWord
        End Enum

        ''' <summary>
        ''' Recomputed on each call. "B" in RADat(173) selects Word; anything else gives KTV.
        ''' </summary>
        Public Shared ReadOnly Property BevorzugteTV() As Textverarbeitung
            Get
                Dim result As Textverarbeitung = Textverarbeitung.KTV
                If (RARuntime.Instance.RADat(173).Contains("B")) Then
                    result = Textverarbeitung.MSWord
                End If
                Return result
            End Get
        End Property
    End Class

End Namespace
