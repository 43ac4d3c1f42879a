''' <summary>
''' Bit flags for text style; values combine, so Bold Or Italic = 3.
''' </summary>
<Flags()>
Public Enum FontStyle
    Regular = 0
    Bold = 1
    Italic = 2
    Underline = 4
    Strikeout = 8
End Enum
