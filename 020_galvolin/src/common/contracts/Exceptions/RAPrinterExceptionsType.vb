' Starts at Undefined = 0; the caller-named members follow implicitly, from
' ERR_RAPRINT_CANTSETPRINTER = 7 to PRINTFILENOTFOUND = 10.
Namespace common.contracts.Exceptions
Public Enum RAPrinterExceptionsType
    Undefined = 0
    PrintingJobIsRunning
    CanNotEnumPrinters
    CanNotAttatchToPrinter
    CanNotInitilizeAppException
    CanNotSetAppPrinterException
    CanNotAppLoadFileException
    ' Named by callers in other parts.
    ERR_RAPRINT_CANTSETPRINTER
    ERR_RAPRINT_OPENDOC
    PRINTDOCFAILED
    PRINTFILENOTFOUND
End Enum
End Namespace
