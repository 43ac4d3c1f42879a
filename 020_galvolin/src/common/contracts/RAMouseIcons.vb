Namespace common.contracts
Public Enum RAMouseIcons As Integer
    ''' <summary>
    ''' Values are not contiguous; 0 has no name.
    ''' </summary>
    RAMouseLink = 1
    RAMouseDragDrop = 102
    ' Named by callers in other parts.
    raInformationIcon
End Enum

End Namespace
