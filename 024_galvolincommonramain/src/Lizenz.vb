''' <summary>Status flags of the seat licence (field 2 of the key files 32ltool.exe/32xtool.exe).</summary>
<Flags>
Public Enum LicenceStatus As Integer
    None = 0
    ''' <summary>Field 4 of the key file then holds the number of winding-up contracts.</summary>
    LicenceStatusUnlimited = 2
End Enum
