' Members 1 to 7 are explicit; caller-named ones continue implicitly from Notarprogramm = 8 to
' Verwalter = 14, and 0 has no name.
Namespace common.FibuChiffre
Public Enum WelcheChiffre As Integer
    ChiffreEUE = 1
    ChiffreBuchhaltung = 2
    ChiffreAllgemein = 3
    ChiffreLohn = 4
    ChiffreNotar = 5
    ChiffreVerwalter = 6
    ChiffreProgramm = 7
    ' Named by callers in other parts.
    Notarprogramm
    Programm
    RABuch
    RAeinrech
    RAEnter
    RALohn
    Verwalter
End Enum
End Namespace
