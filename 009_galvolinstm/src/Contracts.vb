''' <summary>
''' Holds module-wide defaults: a background colour and the characters accepted as telephone digits.
''' </summary>
Friend Module Contracts

    Public DefaultBackcolor As Color = Color.FromArgb(255, 255, 208)
    Friend ValidTelefonChars As String = "0123456789"


End Module
