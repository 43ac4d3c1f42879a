' Reports the preferred word processor: MSWord when RADat(173) contains a B, otherwise KTV;
' OpenOffice is never returned.
Imports galvolin.common.ramain

Namespace RMEnvironment

    Public Class TVSettings
        Public Enum Textverarbeitung
            KTV
            MSWord
            OpenOffice
            ' Names the DMS (004) reads the preferred word processor under.
            MS_Word = MSWord
            SELVOLIOTextverarbeitung = KTV
        End Enum

        Public Shared ReadOnly Property BevorzugteTV() As Textverarbeitung
            Get
                ' KTV is the result whenever the flag lacks a B, including when the RADat entry is
                ' empty.
                Dim result As Textverarbeitung = Textverarbeitung.KTV
                If (RARuntime.Instance.RADat(173).Contains("B")) Then
                    result = Textverarbeitung.MSWord
                End If
                Return result
            End Get
        End Property
    End Class

End Namespace
