''' <summary>
''' Flags zur Definition das Druckziel
''' </summary>
<Flags()> Public Enum DruckZiel
    ''' <summary>
    ''' Combine targets with Or; EAkte Or Drucker is 3. HasFlag(None) is always True, so test for
    ''' None by comparing with 0.
    ''' </summary>
    None = 0
    EAkte = 1
    Drucker = 2
End Enum
