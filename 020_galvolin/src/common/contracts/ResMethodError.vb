Namespace common.contracts
''' <summary>Return codes of the runtime's parameter methods (RADatDollarEx); callers test success as 0.</summary>
Public Enum ResMethodError As Integer
    rternSuccess = 0
End Enum
End Namespace
