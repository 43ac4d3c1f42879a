' Two kinds: Ablageprotokoll = 0, the default, and Aktenschilder = 1.
Namespace tvp.KTV.Formulare
Public Enum EnumFormularType
    Ablageprotokoll
    Aktenschilder
End Enum

End Namespace
