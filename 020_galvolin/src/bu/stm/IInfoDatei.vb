' Info values reached through IAkte.clsInfoDatei: a share list, two Double balances and two
' strings.
Namespace bu.stm
Public Interface IInfoDatei
    Property colSotietätsAnteile As List(Of ISozietaetsAnteil)
    Property curSaldoAktenkonto As Double
    Property curSaldoForderung As Double

    Property sBemerkung As String
    Property sGeplanteFolgeaktion As String
End Interface


End Namespace
