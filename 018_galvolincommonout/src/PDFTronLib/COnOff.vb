Namespace PDFTronLib
    ''' <summary>
    ''' Value of an on/off output switch (COutputRuntimeOption.FontEmbeddingProcOn): 0 off, 1 on.
    ''' </summary>
    Public Enum COnOff
        NOK = 0
        OK = 1
    End Enum
End Namespace
