' Builds section seven (teil7) of the clsEÜRechnung report, the Betriebsvermögen statement, by
' appending rows through AddiereZeileTeil. erstelle_teil7 first lists financial accounts 8000–8499
' with gross movements and asset accounts below 1000 with net movements. It then derives the
' asset, cash, fee, advance and Fremdgeld lines and a closing Guthaben. Journal and account data
' come from fibuds, or from a freshly loaded current-year dataset when the period spans two years.
' mdSaldenliste runs in between to recompute matter balances and hand back fee totals by
' reference.
Imports galvolin.fib.Aktenkonto
Imports talrevik.business.stammdaten
Imports Selvolio.ZV.Settings
Imports galvolin.myGlobalDefinitions
Imports TALREVIK.BUSINESS.FinanzBuchhaltung
Imports galvolin.fib.clsFunktionen
Imports galvolin.common.ramain
Imports System.Management

Partial Public Class clsEÜRechnung

    ''' <summary>
    ''' Returns False only when loading the current-year journal fails; otherwise True once every
    ''' row is written.
    ''' </summary>
    Private Function erstelle_teil7(ByVal Kontenliste As List(Of KontenZeile), ByVal datumVon As Date, ByVal datumBis As Date) As Boolean
        Dim cDatumBis As Date
        Dim cGebührenforderungen As Decimal
        Dim cGebührenvorschüsse As Decimal
        Dim cAuslagenforderungen As Decimal
        Dim cFremdgeldBestand As Decimal
        Dim cSummen(3) As Decimal

        cDatumBis = datumBis

        '-----------------------------------------------------------
        teil7.Clear()
        AddiereZeileTeil(teil7)
        AddiereZeileTeil(teil7, "FINANZKONTEN")
        AddiereZeileTeil(teil7, "")
        ' When RADat(640) lacks "D" and the period ends in the running year, the end moves to the
        ' current moment, so a year-end datumBis of this year becomes today.
        Dim autoendesich As Boolean = Not RARuntime.Instance.RADat(640).Contains("D")
        Dim jahr As Integer = cDatumBis.Year
        If autoendesich = True And jahr = Now.Year Then cDatumBis = Now()

        ' Account numbers are compared as strings, so the range is lexical: a short number such as
        ' "80" sorts before "8000" and falls outside.
        Dim ll = Kontenliste.FindAll(Function(c) c.sKontonummer >= "8000" And c.sKontonummer < "8500")
        For i As Integer = 0 To ll.Count - 1
            'Kontenzeilen mit Bewegungen finden und zur Anzeige bringen
            Dim cEB As Decimal = (From ca In fibuds.JournalTab Where ca.KontonummerEinnahmen.ConvertToString = ll(i).sKontonummer And ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.EinnahmeBrutto).Sum
            Dim cAB As Decimal = (From ca In fibuds.JournalTab Where ca.Kontonummerausgaben.ConvertToString = ll(i).sKontonummer And ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.Ausgabebrutto).Sum
            ' Accounts with no movement and a zero opening balance are skipped; the row's end
            ' balance is opening + income − expense, e.g. 1000 + 300 − 450 = 850.
            If cEB <> 0 Or cAB <> 0 Or ll(i).dAnfang <> 0 Then
                AddiereZeileTeil(teil7, ll(i).sKontonummer & " " & ll(i).sBezeichnung, ll(i).dAnfang, cEB, cAB, ll(i).dAnfang + cEB - cAB)
                cSummen(0) += ll(i).dAnfang
                cSummen(1) += cEB
                cSummen(2) += cAB
                cSummen(3) += (ll(i).dAnfang + cEB - cAB)
            End If
        Next i
        AddiereZeileTeil(teil7, "SUMMEN (brutto):", cSummen(0), cSummen(1), cSummen(2), cSummen(3))
        ' The financial-account closing total is held here and printed later as Barkapital, before
        ' mdSaldenliste overwrites this variable.
        cGebührenforderungen = cSummen(3)
        ll = Nothing
        ' Totals are reset so the second block starts from zero.
        cSummen(0) = 0 : cSummen(1) = 0 : cSummen(2) = 0 : cSummen(3) = 0
        AddiereZeileTeil(teil7)
        AddiereZeileTeil(teil7, "BESTANDSKONTEN")
        AddiereZeileTeil(teil7)

        ' Also a string comparison: "0999" and "10" are included, while "9" is not because it
        ' sorts after "1000".
        Dim l = Kontenliste.FindAll(Function(c) c.sKontonummer < "1000")
        For i As Integer = 0 To l.Count - 1
            'Kontenzeilen mit Bewegungen finden und zur Anzeige bringen
            Dim cEB As Decimal = (From ca In fibuds.JournalTab Where ca.KontonummerEinnahmen.ConvertToString = l(i).sKontonummer And ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.Einnahmenetto).Sum
            Dim cAB As Decimal = (From ca In fibuds.JournalTab Where ca.Kontonummerausgaben.ConvertToString = l(i).sKontonummer And ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.Ausgabenetto).Sum
            If cEB <> 0 Or cAB <> 0 Or l(i).dAnfang <> 0 Then
                AddiereZeileTeil(teil7, l(i).sKontonummer & " " & l(i).sBezeichnung, l(i).dAnfang, cEB, cAB, l(i).dAnfang + cEB - cAB)
                cSummen(0) += l(i).dAnfang
                cSummen(1) += cEB
                cSummen(2) += cAB
                cSummen(3) += (l(i).dAnfang + cEB - cAB)
            End If
        Next i
        AddiereZeileTeil(teil7, "SUMMEN (brutto):", cSummen(0), cSummen(1), cSummen(2), cSummen(3))

        l = Nothing
        ' The asset total's sign is inverted for Anlagewerte: -2500 becomes 2500, 1200 becomes
        ' -1200, 0 stays 0.
        If cSummen(3) < 0 Then cSummen(3) = System.Math.Abs(cSummen(3)) Else cSummen(3) = -System.Math.Abs(cSummen(3))

        AddiereZeileTeil(teil7)
        AddiereZeileTeil(teil7, "Anlagewerte", cSummen(3), "")
        'Barkapital
        AddiereZeileTeil(teil7, "Barkapital", cGebührenforderungen, "")
        ' cSummen(3) now accumulates Guthaben, starting from the inverted asset total plus
        ' Barkapital.
        cSummen(3) += cGebührenforderungen

        ' Without "D" in RADat(640) the end moves to now regardless of year, before the matter
        ' balances and Fremdgeld sums use it.
        If Not RARuntime.Instance.RADat(640).Contains("D") Then cDatumBis = Now()
        ' Must follow the Barkapital row, because it replaces cGebührenforderungen with the fee
        ' receivable total from the matter accounts.
        Call mdSaldenliste(cGebührenforderungen, cGebührenvorschüsse, cDatumBis)

        'Fremdgelder
        If datumVon.Year = cDatumBis.Year Then
            'Auslagenforderungen: Anfangsbestände Sachkonten 1600 bis 1699
            cAuslagenforderungen = (From ca In fibuds.JournalTab Where ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.Einnahmenetto - ca.Ausgabenetto).Sum

            cAuslagenforderungen += (From p In fibuds.KontoTab Where p.sSachkonto >= "1600" And p.sSachkonto < "1700" Select p.dAnfang).Sum

            'Fremdgeldbestand: Anfangsbestände Sachkonten 1700 bis 1799
            cFremdgeldBestand = (From ca In fibuds.JournalTab Where ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.Einnahmenetto - ca.Ausgabenetto).Sum

            cFremdgeldBestand += (From p In fibuds.KontoTab Where p.sSachkonto >= "1700" And p.sSachkonto < "1800" Select p.dAnfang).Sum

        Else
            ' For a period reaching into another year, the current year's journal is loaded into a
            ' new dataset. It is attached to cJour before the fill and read back afterwards. The
            ' sums below come from it, and cJour.afibuds keeps pointing at it.
            Dim neuFibuDataset As New FibuDataset
            Me.cJour.afibuds = neuFibuDataset
            ' A failed load ends the section with False, leaving teil7 partly filled.
            If Me.cJour.journalFillBinary(Now.Year.ToString, True, True, True, clsFunktionen.eJournalGruppensummen.Keine, "") = False Then Return False
            neuFibuDataset = Me.cJour.afibuds

            'Auslagenforderungen: Anfangsbestände Sachkonten 1600 bis 1699
            cAuslagenforderungen = (From ca In neuFibuDataset.JournalTab Where ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.Einnahmenetto - ca.Ausgabenetto).Sum

            cAuslagenforderungen += (From p In neuFibuDataset.KontoTab Where p.sSachkonto >= "1600" And p.sSachkonto < "1700" Select p.dAnfang).Sum

            'Fremdgeldbestand: Anfangsbestände Sachkonten 1700 bis 1799
            cFremdgeldBestand = (From ca In neuFibuDataset.JournalTab Where ca.cBuchungsdatum >= datumVon.Date And ca.cBuchungsdatum <= cDatumBis.Date Select ca.Einnahmenetto - ca.Ausgabenetto).Sum

            cFremdgeldBestand += (From p In neuFibuDataset.KontoTab Where p.sSachkonto >= "1700" And p.sSachkonto < "1800" Select p.dAnfang).Sum
        End If

        ' Same sign inversion as for Anlagewerte, e.g. 400 becomes -400.
        If cAuslagenforderungen < 0 Then cAuslagenforderungen = System.Math.Abs(cAuslagenforderungen) Else cAuslagenforderungen = -System.Math.Abs(cAuslagenforderungen)
        ' Guthaben = inverted assets + Barkapital + Auslagenforderungen − Fremdgeld −
        ' Gebührenforderungen − Gebührenvorschüsse, e.g. -2000 + 5000 − 400 − 300 − 1500 − 200 =
        ' 600.
        cSummen(3) += (cAuslagenforderungen - cFremdgeldBestand - cGebührenforderungen - cGebührenvorschüsse)
        AddiereZeileTeil(teil7, "Auslagenforderungen", cAuslagenforderungen, "laut Sachkonten")
        ' Printed negated so the row shows its actual contribution to Guthaben; the ./. rows print
        ' positive amounts that the total subtracts.
        AddiereZeileTeil(teil7, "Gebührenforderungen", -cGebührenforderungen, "laut Aktenkonten")
        AddiereZeileTeil(teil7, "./. Gebührenvorschüsse", cGebührenvorschüsse, "laut Aktenkonten")
        AddiereZeileTeil(teil7, "./. Fremdgeldbestand", cFremdgeldBestand, "laut Sachkonten")
        AddiereZeileTeil(teil7, "Guthaben", CSummen(3), "")
        Return True

    End Function

    ''' <summary>
    ''' Recomputes all matter balances through clsAktoList and returns the fee receivable and fee
    ''' credit totals through the ByRef parameters; status events bracket the computation.
    ''' </summary>
    Private Function mdSaldenliste(ByRef cGebührenforderungen As Decimal, ByRef cGebührenvorschüsse As Decimal, datumbis As Date) As Boolean
        Dim m As New clsAktoList


        RaiseEvent zeigeStatustext("Betriebsvermögen - Berechne Mandatssaldenliste")
        m.GesamtsaldenAktualisieren()
        RaiseEvent beendeProgress()
        RaiseEvent zeigeStatustext("Teil 7")


        cGebührenforderungen = m.cSummeGebührenForderung
        cGebührenvorschüsse = m.cSummeGebührenGuthaben
        ' Records the time of this recomputation under Aktenkonto/MDSAktuell in GLOBAL.INI.
        RARuntime.Instance.RAPutProfile("Aktenkonto", "MDSAktuell", Now.ToString, "GLOBAL.INI")

    End Function

End Class
