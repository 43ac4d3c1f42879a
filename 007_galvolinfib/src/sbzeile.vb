''' <summary>
''' Holds one summary row per SB, with amounts, file count and net turnover kept both as numbers and
''' as display strings. The constructors produce those strings through toStringN2 or ToString. The
''' string fields are filled only at construction, so changing a Decimal property later does not
''' update its text copy.
''' </summary>
Public Class sbzeile
    Public Property sSB As String
    Public Property cBrutto As Decimal
    Public Property cMwSt As Decimal
    Public Property cNetto As Decimal
    Public Property cAnteil As Decimal
    Public Property sBrutto As String
    Public Property sMwSt As String
    Public Property sNetto As String
    Public Property sAnteil As String
    Public Property iAnzahlAkten As Integer
    Public Property sAnzahlAkten As String

    Public Property cNettoumsatz As Decimal
    Public Property sNettoumsatz As String
    Public Property sSortSpalte As String

    Public Sub New(sSB As String, cBrutto As Decimal, cMwSt As Decimal, cNetto As Decimal, cAnteil As Decimal, iAnzahlAkten As Integer,
                   cNettoUmsatz As Decimal, sSortSpalte As String)
        Me.sSB = sSB
        Me.cBrutto = cBrutto
        Me.cMwSt = cMwSt
        Me.cNetto = cNetto
        Me.cAnteil = cAnteil
        Me.iAnzahlAkten = iAnzahlAkten
        Me.cNettoumsatz = cNettoUmsatz
        Me.sSortSpalte = sSortSpalte

        Me.sBrutto = toStringN2(cBrutto)
        Me.sMwSt = toStringN2(cMwSt)
        Me.sNetto = toStringN2(cNetto)
        Me.sAnteil = toStringN2(cAnteil)
        Me.sNettoumsatz = toStringN2(cNettoUmsatz)
        ' The count uses plain ToString rather than toStringN2, so 7 gives '7'.
        Me.sAnzahlAkten = iAnzahlAkten.ToString
    End Sub
    ''' <summary>
    ''' Unlike the constructor above, this one leaves cNettoumsatz at 0 and sNettoumsatz at Nothing
    ''' rather than an empty string.
    ''' </summary>
    Public Sub New(sSB As String, cBrutto As Decimal, cMwSt As Decimal, cNetto As Decimal, cAnteil As Decimal, iAnzahlAkten As Integer, sSortSpalte As String)
        Me.sSB = sSB
        Me.cBrutto = cBrutto
        Me.cMwSt = cMwSt
        Me.cNetto = cNetto
        Me.cAnteil = cAnteil
        Me.iAnzahlAkten = iAnzahlAkten
        Me.sSortSpalte = sSortSpalte

        Me.sBrutto = toStringN2(cBrutto)
        Me.sMwSt = toStringN2(cMwSt)
        Me.sNetto = toStringN2(cNetto)
        Me.sAnteil = toStringN2(cAnteil)
        Me.sAnzahlAkten = iAnzahlAkten.ToString
    End Sub


    ''' <summary>
    ''' Builds a placeholder row that carries only the SB. Every amount is zero, and every text
    ''' field, including sNettoumsatz and sSortSpalte, is set to an empty string.
    ''' </summary>
    Public Sub New(sSB As String)
        Me.sSB = sSB
        Me.cBrutto = 0
        Me.cMwSt = 0
        Me.cNetto = 0
        Me.cAnteil = 0
        Me.cNettoumsatz = 0
        Me.sBrutto = String.Empty
        Me.sMwSt = String.Empty
        Me.sNetto = String.Empty
        Me.sAnteil = String.Empty
        Me.sNettoumsatz = String.Empty
        Me.iAnzahlAkten = 0
        Me.sSortSpalte = String.Empty
        Me.sAnzahlAkten = String.Empty
    End Sub

End Class
