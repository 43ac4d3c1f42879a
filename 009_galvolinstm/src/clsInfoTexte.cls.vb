''' <summary>
''' Pairs an info-text number with its text; ToString shows only the text.
''' </summary>
Public Class clsinfotext

    Public lInfoTextNr As Long
    Public sInfoText As String

    Public Overrides Function ToString() As String
        Return Me.sInfoText
    End Function

End Class
