' Single-method contract: Convert maps two Integer arguments to one Integer result.
Namespace common.contracts
Public Interface IConvert
    Function Convert(iKonvertierungsstandSoll As Integer, iKonvertierungsstandIst As Integer) As Integer
End Interface
End Namespace
