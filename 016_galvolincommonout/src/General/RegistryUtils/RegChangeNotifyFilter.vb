' Flag values, each a distinct bit, so several can be combined with Or.
Namespace General.RegistryUtils
    <Flags()>
    Public Enum RegChangeNotifyFilter
        Key = 1
        Attribute = 2
        Value = 4
        Security = 8
    End Enum

End Namespace
