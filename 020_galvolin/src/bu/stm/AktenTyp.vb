Namespace bu.stm
''' <summary>Kind of a case file (IAkte.lAktenTyp).</summary>
Public Enum AktenTyp
    pRAAkte
    pNotariatsakte
    pInsolvenz
    pSchlichtung
End Enum
End Namespace
