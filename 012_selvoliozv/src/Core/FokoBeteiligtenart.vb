' Roles a party can take in a claim account; Gläubiger aliases Glaeubiger.
Namespace Core
Public Enum FokoBeteiligtenart
    Unbekannt = 0
    Glaeubiger = 1
    Gläubiger = Glaeubiger
    Schuldner = 2
End Enum
End Namespace
