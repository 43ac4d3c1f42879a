Namespace common.ramain
''' <summary>
''' Mit welcher Stärker soll komprimiert werden ? 
''' </summary>
Public Enum ZipCompressionLevel
    ''' <summary>
    ''' Levels use a 0 to 9 scale; numbers between the named ones have no name.
    ''' </summary>
    None = 0                    'Es wird semuliert, aber nichts komprimiert.
    Lowest = 1                  'am schlechtesten komprimiert.
    Normal = 6                  'Ausgewogenes Veh'ltnis
    Highest = 9                 'Am besten komprimiert.
    ' Named by callers in other parts.
    Compress_Level_High
End Enum

End Namespace
