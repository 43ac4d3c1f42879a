' Enumerates ZV functions; its only member, zfFokoAnzeige, has value 0.
Namespace Core
Public Enum ZvFunction
    zfFokoAnzeige = 0
End Enum
End Namespace
