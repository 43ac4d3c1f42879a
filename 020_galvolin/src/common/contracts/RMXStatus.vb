Imports galvolin.common.ramain

Namespace common.contracts
''' <summary>The edition bits of RARuntime.RARMXStatus under the short names that callers test with And.</summary>
Public NotInheritable Class RMXStatus
    Public Const RM1 As RARMXStatus = RARMXStatus.RARMXSELVOLIO_1
    Public Const RM8 As RARMXStatus = RARMXStatus.RARMXSELVOLIO_8_KM
End Class
End Namespace
