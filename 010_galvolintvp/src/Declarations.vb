''' <summary>
''' Exposes one public constant holding an XJustiz namespace URI string.
''' </summary>
Public Module Declarations

    Public Const SchemaVersion As String = "http://www.xjustiz.de"

End Module
