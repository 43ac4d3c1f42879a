Namespace common.ramain
''' <summary>
''' Welcher Kompressionsalgorithmus soll verwendet werden ?
''' </summary>
Public Enum ZipCompressionMethod
    ''' <summary>
    ''' Stored, Deflated, Deflated64, BZip2 and PPMd match the ZIP header method numbers 0, 8, 9, 12
    ''' and 98.
    ''' </summary>
    Stored = &H0
    Deflated = &H8
    Deflated64 = &H9
    BZip2 = &HC
    BWT = &H12
    PPMd = &H62
End Enum
End Namespace
