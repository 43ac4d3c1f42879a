Namespace common.contracts
Public Enum PreviewType As Integer
    ''' <summary>
    ''' Standard is 0, the value of an unset field.
    ''' </summary>
    Standard = 0
    Tiff = 1
    PDF = 2
End Enum
End Namespace
