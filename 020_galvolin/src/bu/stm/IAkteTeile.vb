Namespace bu.stm
''' <summary>The parts of a case file that IAkte and IInfoDatei list; they declare no members of their own.</summary>
Public Interface IError
End Interface
Public Interface ISachbearbeiter
End Interface
Public Interface IAktenBeteiligter
End Interface
Public Interface IWiedervorlage
End Interface
Public Interface IUnterAkteAlt
End Interface
Public Interface ISozietaetsAnteil
End Interface
End Namespace
