' Display modes for a cost amount: per piece, net, or Default (0).
Namespace Kosten
Public Enum eKostenDisplayArt
    stueck = 1
    netto = 2
    [Default] = 0
End Enum
End Namespace
