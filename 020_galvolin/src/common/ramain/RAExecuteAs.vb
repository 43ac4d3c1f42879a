Namespace common.ramain
''' <summary>
''' Dieser Enum beschreibt, wie die SELVOLIO ausgeführt wird. Derzeit werden die Auto-, virtuelle und NichtVirtuelle Ausführung unterstützt.
''' </summary>
Public Enum RaExecuteAs
    ''' <summary>
    ''' Not a flags enum. 0 has no name, so an unset field is not Auto.
    ''' </summary>
    Auto = &H1
    NonVirtual = &H2
    Virtual = &H3
    ' Named by callers in other parts.
    NativeApp
    Process
    RuntimeController
End Enum
End Namespace
