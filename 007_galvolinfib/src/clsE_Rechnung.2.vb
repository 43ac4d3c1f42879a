Imports galvolin.common.ramain

Partial Public Class clsEÜRechnung

    'innergemeinschaftliche Erwerbe zur Korrektur der Umsatzsteuer
    ' 51.948 => NETTO
    ' 3.118,88 => MwSt
    'Ermittle UST-Konto für UStVA-Kennzahl 89 und benötigt Anfangsbuchstaben
    'ermittle Nettobetrag aller Buchungen auf diese UST-Konto im Geschäftsjahr 2010
    '* 50.000 => NETTO
    '* 3.000 => MwSt
    'Ermittle UST-Konto für UStVA-Kennzahl 93 und benötigt Anfangsbuchstaben
    'ermittle Nettobetrag aller Buchungen auf diese UST-Konto im Geschäftsjahr 2010
    '* 1.500 => NETTO
    '* 90 => MwSt
    'Ermittle UST-Konto für UStVA-Kennzahl 95 und benötigt Anfangsbuchstaben
    'ermittle Nettobetrag aller Buchungen auf diese UST-Konto im Geschäftsjahr 2010
    '* 448 => NETTO
    '* 28,88 => MwSt

    Private Function ErmittleInnergemeinschaftlicheErwerbe(ByVal datumvon As Date, ByVal datumbis As Date) As Decimal

        Dim u_record As List(Of ListUStKonten)
        Dim v_record As List(Of ListUStKonten)
        Dim u_innergemeinschaftlich_record As List(Of ListUStKonten)

        Dim sFussnote As String

        Dim result As Decimal = 0

        u_record = New List(Of ListUStKonten)
        v_record = New List(Of ListUStKonten)
        u_innergemeinschaftlich_record = New List(Of ListUStKonten)

        ' If the UStVA mappings cannot be read, none of the three codes is looked at and the
        ' function returns 0.
        If cJour.zuordnungenUStVAlesen(u_record, v_record, u_innergemeinschaftlich_record, sFussnote) Then

            '89
            Dim i89 = u_innergemeinschaftlich_record.FindAll(Function(p) p.sKennzahl = "89")
            If i89.Count > 0 Then
                Dim sUStKonto89 As String = i89(0).sUStKonten
                If sUStKonto89.Length = 4 Then
                    ' Sums MwStBetrag of every journal row posted to that VAT account whose EB
                    ' date lies inclusively between datumvon and datumbis.
                    Dim qryEB = fibuds.JournalTab.Where(Function(s) s.UStKonto = sUStKonto89 And s.EB >= datumvon And s.EB <= datumbis)
                    result += qryEB.Sum(Function(s) s.MwStBetrag)
                End If
            End If
            i89 = Nothing

            '93
            Dim i93 = u_innergemeinschaftlich_record.FindAll(Function(p) p.sKennzahl = "93")
            If i93.Count > 0 Then
                Dim sUStKonto93 As String = i93(0).sUStKonten
                If sUStKonto93.Length = 4 Then
                    Dim qryEB = fibuds.JournalTab.Where(Function(s) s.UStKonto = sUStKonto93 And s.EB >= datumvon And s.EB <= datumbis)
                    result += qryEB.Sum(Function(s) s.MwStBetrag)
                End If
            End If
            i93 = Nothing

            '95
            Dim i95 = u_innergemeinschaftlich_record.FindAll(Function(p) p.sKennzahl = "95")
            If i95.Count > 0 Then
                Dim sUStKonto95 As String = i95(0).sUStKonten
                If sUStKonto95.Length = 4 Then
                    Dim qryEB = fibuds.JournalTab.Where(Function(s) s.UStKonto = sUStKonto95 And s.EB >= datumvon And s.EB <= datumbis)
                    result += qryEB.Sum(Function(s) s.MwStBetrag)
                End If
            End If
            i95 = Nothing

        End If

        Return result
    End Function

    Private Function erstelle_teil1(ByVal sAusgabekonten As String,
                                    ByVal sEinnahmekonten As String,
                                    ByVal datumvon As Date,
                                    ByVal datumbis As Date,
                                    ByRef dGesamtAusgabe As Decimal,
                                    ByRef dGesamtEinnahme As Decimal) As Boolean

        Dim lEigenverbrauch As List(Of Eigenverbrauch)
        Dim i As Integer
        Dim qryEx As Decimal

        Dim einnahmen_brutto, ausgaben_brutto As Decimal
        Dim ausgabe_steuer As Decimal
        Dim einnahme_steuer As Decimal
        Dim gezahlteUstZeilen As Decimal
        Dim erstatteteUstZeilen As Decimal
        Dim nettoGewinn As Decimal
        Dim sKonto As String

        Dim records_EV As Integer
        ' Split on a comma; an empty string gives a one-element array holding an empty string.
        Dim ausgaben_konten As String() = Split(sAusgabekonten, ",")
        Dim einnahme_konten As String() = Split(sEinnahmekonten, ",")

        lEigenverbrauch = New List(Of Eigenverbrauch)()
        Teil1.Clear()

        'Teil I/6 Hier sind Entnahmen, z. B. zu privaten Zwecken, zu
        'erfassen, die Zuzahlung wird dabei nicht gestrichen. Aufzunehmen
        'ist der Eigenverbrauch ohne Vorsteuerabzug."

        records_EV = GetEigenverbrauch(lEigenverbrauch)

        ' These four sums use the same inclusive EB date filter. The paid and refunded VAT lines
        ' below filter on their own date fields.
        einnahmen_brutto = fibuds.JournalTab.Where(Function(p) p.EB >= datumvon And p.EB <= datumbis).Sum(Function(p) p.EinnahmeBrutto)
        einnahme_steuer = fibuds.JournalTab.Where(Function(p) p.EB >= datumvon And p.EB <= datumbis).Sum(Function(p) p.MwStBetrag)
        ausgaben_brutto = fibuds.JournalTab.Where(Function(p) p.EB >= datumvon And p.EB <= datumbis).Sum(Function(p) p.Ausgabebrutto)
        ausgabe_steuer = fibuds.JournalTab.Where(Function(p) p.EB >= datumvon And p.EB <= datumbis).Sum(Function(p) p.MwStBetrag)

        ' Adds the intra-community acquisition VAT only to the income-side tax, so it also raises
        ' the VAT due row further down.
        einnahme_steuer += ErmittleInnergemeinschaftlicheErwerbe(datumvon, datumbis)

        dGesamtAusgabe = ausgaben_brutto
        dGesamtEinnahme = einnahmen_brutto

        gezahlteUstZeilen = 0
        ' Loops from 0 to UBound - 1, so the last split element is not visited. For "4400,4410,"
        ' the indices 0 and 1 ("4400", "4410") are summed and the trailing empty entry is skipped.
        ' An empty string runs no pass at all.
        For i = 0 To UBound(ausgaben_konten) - 1
            ' The expense-account lines are filtered on Ausgabemonat, not EB.
            gezahlteUstZeilen += fibuds.JournalTab.Where(Function(s) s.AusgabeKonto = ausgaben_konten(i) And s.Ausgabemonat >= datumvon And s.Ausgabemonat <= datumbis).Sum(Function(p) p.Ausgabebrutto)
        Next

        erstatteteUstZeilen = 0
        For i = 0 To UBound(einnahme_konten) - 1
            erstatteteUstZeilen += fibuds.JournalTab.Where(Function(s) s.EinnahmeKonto = einnahme_konten(i) And s.EB >= datumvon And s.EB <= datumbis).Sum(Function(p) p.EinnahmeBrutto)
        Next

        ' When setting RADat(23) holds the given text, the gross of every expense row in the range
        ' is added, on top of the per-account sums.
        If RARuntime.Instance.RADat(23).Contains("Cyrovex") Then
            qryEx = fibuds.JournalTab.Where(Function(s) s.Ausgabemonat >= datumvon And s.Ausgabemonat <= datumbis).Sum(Function(s) s.Ausgabebrutto)
            gezahlteUstZeilen += qryEx
        End If

        'beachten: Umsatzsteuer aus innergemeinschaftlichen Erwerben ist NICHT in der QV verzeichnet 23.09.16

        addiereZeileTeil(Teil1, "EINNAHMEN")
        addiereZeileTeil(Teil1, "Summe Brutto", einnahmen_brutto)
        addiereZeileTeil(Teil1, "Umsatzsteuer", einnahme_steuer)
        addiereZeileTeil(Teil1, "Summe Netto", einnahmen_brutto - einnahme_steuer)
        If Not erstatteteUstZeilen = 0 Then
            addiereZeileTeil(Teil1, "einschließlich erstattete Umsatzsteuer", erstatteteUstZeilen)
        End If
        addiereZeileTeil(Teil1)

        addiereZeileTeil(Teil1, "AUSGABEN")
        addiereZeileTeil(Teil1, "Summe Brutto", dGesamtAusgabe)
        addiereZeileTeil(Teil1, "Umsatzsteuer", ausgabe_steuer)
        addiereZeileTeil(Teil1, "Summe Netto", dGesamtAusgabe - ausgabe_steuer)
        If Not gezahlteUstZeilen = 0 Then
            addiereZeileTeil(Teil1, "einschließlich gezahlte Umsatzsteuer", gezahlteUstZeilen)
        End If
        addiereZeileTeil(Teil1)

        addiereZeileTeil(Teil1, "Bruttoüberschuss", dGesamtEinnahme - dGesamtAusgabe)

        ' With "G" in RADat(667), for example, 1000 income with 160 tax gives 840 net, and 500
        ' expenses with 80 tax give 420 net. The net surplus is then 840 - 420 - 50 refunded + 30
        ' paid = 400.
        If RARuntime.Instance.RADat(667).Contains("G") Then
            'Formel
            'Einnahmen netto - Ausagen netto + gez. Ust - erstattete Ust = Nettoüberschuss
            nettoGewinn = (dGesamtEinnahme - einnahme_steuer) - (dGesamtAusgabe - ausgabe_steuer)
            nettoGewinn = nettoGewinn - erstatteteUstZeilen + gezahlteUstZeilen
            addiereZeileTeil(Teil1, "Nettoüberschuss", nettoGewinn, "(" & toStringN2((dGesamtEinnahme - einnahme_steuer) - (dGesamtAusgabe - ausgabe_steuer)) & " - " & erstatteteUstZeilen.ToString("N") & " + " & toStringN2(gezahlteUstZeilen) & ")")
        Else
            ' Without "G", the net surplus stays at the plain difference of 420, but the
            ' annotation still shows the refunded and paid amounts.
            nettoGewinn = dGesamtEinnahme - einnahme_steuer - (dGesamtAusgabe - ausgabe_steuer)
            addiereZeileTeil(Teil1, "Nettoüberschuss", nettoGewinn, "(" & toStringN2((dGesamtEinnahme - einnahme_steuer) - (dGesamtAusgabe - ausgabe_steuer)) & " - " & erstatteteUstZeilen.ToString("N") & " + " & toStringN2(gezahlteUstZeilen) & ")")
        End If

        addiereZeileTeil(Teil1, "Umsatzsteuersoll", einnahme_steuer - ausgabe_steuer)
        If (erstatteteUstZeilen <> 0 Or gezahlteUstZeilen <> 0) And RARuntime.Instance.RADat(667).Contains("G") Then
            m_bTeil_I_Spalte2sichtbar = True
        Else
            m_bTeil_I_Spalte2sichtbar = False
        End If

        '22.02.2016 / aktenstatistik
        'anzahl der aktiven akten
        If m_filter.Optionen.bMitAktenstatistik Then
            addiereZeileTeil(Teil1)
            Dim AdrInAkte = New stm.AdrInAkte()
            Dim id_person As Integer
            Dim jahr As Integer = 1970
            Dim l As New clsFunktionen
            Dim bAktenTeil As Byte

            ' trenneAkte parses the file reference in RADat(109). jahr starts at 1970 and is
            ' passed to the case count as its first argument.
            l.trenneAkte(RARuntime.Instance.RADat(109), id_person, jahr, bAktenTeil, False, True)

            ' Counts active cases, passing the year of the filter's end date.
            Dim ACount = AdrInAkte.Get_AnzahlAkten(jahr, stm.AdrInAkte.eAktenstatus.aktiv, m_filter.dtDatum.bis.Year)

            addiereZeileTeil(Teil1, "Anzahl laufender Akten", ACount)

            ' The per-case figures are only added when the count is positive, which keeps the
            ' divisions below from dividing by zero.
            If ACount > 0 Then
                ' Refunded VAT is subtracted from net income here, in every mode. Expenses per
                ' case are not adjusted for paid VAT.
                addiereZeileTeil(Teil1, "Nettoumsatz pro Akte", (dGesamtEinnahme - einnahme_steuer - erstatteteUstZeilen) / ACount)
                addiereZeileTeil(Teil1, "Nettoausgaben pro Akte", (dGesamtAusgabe - ausgabe_steuer) / ACount)
                addiereZeileTeil(Teil1, "Nettoertrag pro Akte", (dGesamtEinnahme - einnahme_steuer - erstatteteUstZeilen - (dGesamtAusgabe - ausgabe_steuer)) / ACount)
            End If

        End If
        'end 22.02.2016

        '-----------------------------------------------
        'und jetzt noch die Eigenverbrauchszeilen
        '-----------------------------------------------
        Dim nettosumme_EV As Decimal
        Dim steuer_EV As Decimal = 0
        ' The own-consumption block appears only when GetEigenverbrauch reported at least one
        ' record. The loop itself runs over the entries in lEigenverbrauch.
        If records_EV > 0 Then
            addiereZeileTeil(Teil1)
            addiereZeileTeil(Teil1, "Zuzüglich EIGENVERBRAUCH (EV)")
            addiereZeileTeil(Teil1)
            Dim bruttosumme_EV As Decimal
            Dim eveig As Decimal
            Dim evst As Decimal
            nettosumme_EV = 0
            bruttosumme_EV = 0
            For i = 0 To lEigenverbrauch.Count - 1
                ' Formats the account number to four digits, so 480 becomes "0480" and matches the
                ' journal's account strings.
                sKonto = lEigenverbrauch(i).iKonto.ToString("0000")

                ' Sums the net expenses posted to that account with no date filter, then takes
                ' dAnteil percent of them. For example, 2000 at 25 gives 500.
                eveig = fibuds.JournalTab.Where(Function(p) p.AusgabeKonto = sKonto).Sum(Function(p) p.Ausgabenetto)
                eveig = eveig * lEigenverbrauch(i).dAnteil / 100
                nettosumme_EV = nettosumme_EV + eveig
                addiereZeileTeil(Teil1, toStringN2(lEigenverbrauch(i).dAnteil) & "% EV-Anteil von Sachkonto " & sKonto & " Netto", eveig)
                ' The tax on each share is rounded through RARundeKaufm per entry before it is
                ' accumulated. For example, 500 at 19 percent gives 95. The net shares themselves
                ' are summed unrounded.
                evst = CDec(RARuntime.Instance.RARundeKaufm(CDbl(eveig * lEigenverbrauch(i).dMwSt / 100)))
                steuer_EV += evst
            Next

            ' Gross own consumption is the unrounded net sum plus the per-entry rounded taxes.
            bruttosumme_EV = nettosumme_EV + steuer_EV

            addiereZeileTeil(Teil1)
            addiereZeileTeil(Teil1, "SUMMEN EV")
            addiereZeileTeil(Teil1, "Netto", nettosumme_EV)
            addiereZeileTeil(Teil1, "MwSt", steuer_EV)
            addiereZeileTeil(Teil1, "Brutto", bruttosumme_EV)

        End If

        ' The function returns True on every path that reaches its end, so callers cannot tell
        ' from the result whether any rows were found.
        Return True
    End Function

End Class
