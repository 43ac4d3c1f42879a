' Declares COM-visible dialog enums; DialogButtons values are bit flags that are combined with Or
' and tested with HasFlag.
Imports System.Runtime.InteropServices

<ComVisible(True)>
Public Enum DialogButtons
    [Default] = 0
    None = [Default]
    OK = 1
    Yes = 2
    Cancel = 4
    No = 8
    Retry = 16
End Enum

<ComVisible(True)>
Public Enum DialogThemes
    [Default] = 0
    Desktop = 1
    Mobile = 2
End Enum
