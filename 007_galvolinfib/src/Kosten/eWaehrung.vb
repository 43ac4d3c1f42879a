' Currency codes: wgDM is 1 and wgEUR is 2, so 0 is not a member.
Namespace Kosten
Public Enum eWaehrung
    wgDM = 1
    wgEUR = 2
End Enum
End Namespace
