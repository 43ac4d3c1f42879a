Imports galvolin.common.ramain

Partial Public Class clsEÜRechnung

    ''' <summary>
    ''' Part 6: the movements of the finance accounts (1000 to 1099, to 1299 with RADat(645) "E", and
    ''' 1300) from the journal: the balance at the start of the period, receipts, payments and the
    ''' closing balance, gross. Accounts without balance or movement are left out.
    ''' </summary>
    Private Function erstelle_teil6(ByVal Kontenliste As List(Of KontenZeile), ByVal datumVon As Date, ByVal datumBis As Date) As Boolean
        teil6.Clear()
        Dim sBis As String = If(RARuntime.Instance.RADat(645).Contains("E"), "1299", "1099")
        Dim AB_ges, Zg_ges, Ag_ges As Decimal

        For Each konto As KontenZeile In Kontenliste.Where(Function(k) (k.sKontonummer >= "1000" AndAlso k.sKontonummer <= sBis) OrElse k.sKontonummer = "1300")
            Dim kto As String = konto.sKontonummer
            Dim vorher = fibuds.JournalTab.Where(Function(p) p.Fiko = kto AndAlso p.Datum < datumVon).ToList
            Dim imZeitraum = fibuds.JournalTab.Where(Function(p) p.Fiko = kto AndAlso p.Datum >= datumVon AndAlso p.Datum <= datumBis).ToList
            Dim anfang As Decimal = konto.dAnfang + vorher.Sum(Function(p) p.EinnahmeBrutto) - vorher.Sum(Function(p) p.Ausgabebrutto)
            Dim zugang As Decimal = imZeitraum.Sum(Function(p) p.EinnahmeBrutto)
            Dim abgang As Decimal = imZeitraum.Sum(Function(p) p.Ausgabebrutto)
            If anfang <> 0 OrElse zugang <> 0 OrElse abgang <> 0 Then
                addiereZeileTeil(teil6, kto, konto.sBezeichnung, anfang, zugang, abgang, anfang + zugang - abgang)
                AB_ges += anfang
                Zg_ges += zugang
                Ag_ges += abgang
            End If
        Next

        addiereZeileTeil(teil6, "", "Summen (brutto):", AB_ges, Zg_ges, Ag_ges, AB_ges + Zg_ges - Ag_ges)
        Return True
    End Function

End Class
