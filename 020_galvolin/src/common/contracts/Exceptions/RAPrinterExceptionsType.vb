Namespace common.contracts.Exceptions
Public Enum RAPrinterExceptionsType
    Undefined = 0
    ''' <summary>
    ''' Implicit values 1 to 6 follow declaration order.
    ''' </summary>
    PrintingJobIsRunning
    CanNotEnumPrinters
    CanNotAttatchToPrinter
    CanNotInitilizeAppException
    CanNotSetAppPrinterException
    CanNotAppLoadFileException
End Enum
End Namespace
