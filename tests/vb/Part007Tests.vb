' Tests the accounting module against a copy of the start data. The shared constructor points the
' registry at that copy, starts the runtime, restores the registry and keeps the pool path that
' the journal and account tests read. Journal fills a dataset from one year's binary journal file,
' and the VAT return test works on that dataset. The account, cash book, business analysis and
' income statement tests read the same 2024 bookings, so their cash figures agree (500 + 107 -
' 79.50 = 527.50). Tests that change runtime or registry state put it back in Finally.
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.fib
Imports Xunit

''' <summary>007_galvolinfib (financial accounting): journal file, VAT return, ledger accounts, cash book, default interest (runtime on a copy of start/data).</summary>
Public Class Part007Tests

    ''' <summary>
    ''' Pool directory of the data copy, set once by the shared constructor; JournalDaten and
    ''' KontenDaten read their year files below it.
    ''' </summary>
    Private Shared ReadOnly Pool As String

    ''' <summary>Starts the runtime on a data copy, as the program's start does (test classes run one at a time).</summary>
    Shared Sub New()
        ' Each registry value written here is read first and put back after the runtime has read
        ' it, so the runtime keeps the paths of the copy while the user's registry ends unchanged;
        ' a value that was empty or absent is deleted instead of written back.
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        Dim values As New Dictionary(Of String, String) From {
            {"DatPath", "dat"}, {"NetRAPath", "dat"}, {"Datpath", "dat"}, {"ExePath", "exe"}, {"ExeRA", "exe"}, {"Exera", "exe"}}
        Dim before As New Dictionary(Of String, String)
        ' The two user-number spellings get "1" and every other name gets the dat or exe folder of
        ' the copy; each spelling is written and restored on its own.
        For Each name In values.Keys.Concat({"BenutzerNummer", "Benutzernummer"})
            Dim old As String = Nothing
            reg.QueryUserInformationString("Global", name, old)
            before(name) = old
            reg.WriteUserInformationString("Global", name, If(values.ContainsKey(name), Path.Combine(ra, values(name)), "1"))
        Next
        ' The refresh and the user/workstation read must come after the writes and before the
        ' restore, or the runtime would read the user's own paths.
        RARuntime.Instance.RARefresh()
        RARuntime.Instance.RAReadPlatz_Benutzerini()
        For Each v In before
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
        ' Read after the restore because the runtime already holds the path, so restoring the
        ' registry does not change it.
        Pool = RARuntime.Instance.RAPlatz.sPoolPath
    End Sub

    ' Amounts and dates are German text in the accounting (19,00; 01.04.2024).
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test runs under the German culture
        ' that parses and formats these amounts and dates.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    ''' <summary>
    ''' The assert fails the test when the year's file cannot be read, so callers only ever get a
    ''' filled dataset.
    ''' </summary>
    Private Shared Function Journal(sJahr As String) As FibuDataset
        Dim j As New JournalDaten(Pool, True) With {.afibuds = New FibuDataset}
        Assert.True(j.journalFillBinary(sJahr))
        Return j.afibuds
    End Function

    <Fact>
    Public Sub JournalFileIsReadIntoBookings()
        Dim ds = Journal("2024")
        Assert.Equal(4, ds.JournalTab.Count)
        Dim r = ds.JournalTab(0)
        ' The first booking is revenue of 119 gross at 19,00, which is 100 net plus 19 VAT, with
        ' no expense.
        Assert.Equal({"12/24", "Honorar Beratung", "8001", "1010", "AB", "H", "19,00"}, {r.Aktennummer, r.Buchtext, r.Sako, r.Fiko, r.SB, r.HabenSoll, r.MwStSatz})
        Assert.Equal({119D, 19D, 100D, 0D}, {r.EinnahmeBrutto, r.MwStBetrag, r.Einnahmenetto, r.Ausgabebrutto})
        Assert.Equal({1, 1}, {r.Auszugnummer, r.Blattnummer})
        Assert.Equal(New Date(2024, 3, 15), r.Datum)
        Assert.Equal(59.5D, ds.JournalTab(1).Ausgabebrutto)
    End Sub

    <Fact>
    Public Sub JournalOfAYearWithoutFileIsNotRead()
        Dim j As New JournalDaten(Pool, True) With {.afibuds = New FibuDataset}
        ' With no journal file for 2019 the fill reports False and leaves the table empty instead
        ' of throwing.
        Assert.False(j.journalFillBinary("2019"))
        Assert.Equal(0, j.afibuds.JournalTab.Count)
    End Sub

    <Fact>
    Public Sub DebitOnRevenueAccountBecomesNegativeCreditAndVatAmountIsTakenAsGiven()
        ' Writes a 2023 journal file with two bookings into the copy, so the result depends only
        ' on these lines; the file is overwritten on every run.
        File.WriteAllText(Path.Combine(Pool, "steuer", "DAU23"),
                          "0102#" & vbCrLf & "Gutschrift" & vbCrLf & "119.00S" & vbCrLf & "AB8001" & vbCrLf & "1010" & vbCrLf & "19" & vbCrLf & "7" & ChrW(1) & "AB" & vbCrLf &
                          "0302#" & vbCrLf & "Miete" & vbCrLf & "500.00S" & vbCrLf & "AB4210" & vbCrLf & "1010" & vbCrLf & ChrW(253) & "30.00" & vbCrLf & "x" & vbCrLf)
        Dim ds = Journal("2023")
        Dim gutschrift = ds.JournalTab(0)
        ' The first record is a debit (S) on the revenue account yet comes back as H, and its
        ' document number 7 is padded to six digits.
        Assert.Equal({"H", "000007"}, {gutschrift.HabenSoll, gutschrift.Beleg})
        ' The debit is kept as a credit with all three amounts negated.
        Assert.Equal({-119D, -19D, -100D}, {gutschrift.EinnahmeBrutto, gutschrift.MwStBetrag, gutschrift.Einnahmenetto})
        Dim miete = ds.JournalTab(1)
        ' The second record gives its VAT amount of 30 directly, so the net amount is 500 - 30 =
        ' 470 and the rate stays 0,00.
        Assert.Equal({30D, 470D, 500D}, {miete.MwStBetrag, miete.Ausgabenetto, miete.Ausgabebrutto})
        Assert.Equal("0,00", miete.MwStSatz)
    End Sub

    <Fact>
    Public Sub VatReturnSumsTurnoverAndTaxPerCodeInThePeriod()
        Dim liste As List(Of ListUStVA_Kennzahl) = Nothing
        ' The period is the first quarter of 2024, and berechnesteuern fills liste through ByRef.
        Assert.True(New JournalDaten(Pool, True).berechnesteuern(Journal("2024"), "01.01.2024", "31.03.2024", liste))
        Dim u19 = liste.Single(Function(k) k.sKennzahl = "81")
        Assert.Equal({100D, 19D}, {u19.dUmsatz, u19.dSteuer})
        ' 9.50 is the tax in a gross 59.50 at 19%: 59.50 - 59.50 / 1.19.
        Assert.Equal(9.5D, liste.Single(Function(k) k.sKennzahl = "66").dSteuer)
        ' A code with no booking in the period gets no row at all rather than a zero row.
        Assert.DoesNotContain(liste, Function(k) k.sKennzahl = "86")
    End Sub

    <Fact>
    Public Sub AccountIsWrittenAndBalancesAreReconciledFromTheJournal()
        Dim k As New KontenDaten(Pool)
        ' The account is written before the reconcile, so the balances read below already include
        ' it.
        Assert.True(k.schreibeNeuesSachkonto(New KontenZeile("1300", "Transit", 0D, 0D, 0D), 2024))
        Assert.True(k.sachkontensaldenlisteabstimmen("2024", Nothing))
        Dim ds As New FibuDataset
        ' kontenFillBinary returns the number of accounts read; the seven include the new account
        ' 1300.
        Assert.Equal(7, k.kontenFillBinary(ds, "2024"))
        Dim kasse = ds.KontoTab.Single(Function(r) r.sSachkonto = "1000")
        ' Opening 500 plus receipts 107 minus payments 79.50 gives the balance 527.50.
        Assert.Equal({500D, 107D, 79.5D, 527.5D}, {kasse.dAnfang, kasse.dZugang, kasse.dAbgang, kasse.dSaldo})
        Assert.Equal("Transit", ds.KontoTab.Single(Function(r) r.sSachkonto = "1300").sBezeichnung)
    End Sub

    <Fact>
    Public Sub CashBookCarriesTheBalanceOverFromBeforeThePeriod()
        Dim f As New Fibu.clsFilter
        f.dtDatum.von = New Date(2024, 4, 1)
        f.dtDatum.bis = New Date(2024, 4, 30)
        f.Spezial.sFinanzkonto = "1000"
        ' Only April bookings of account 1000 are listed, and the first row carries the result of
        ' everything booked before the period.
        Dim rows = (From v As DataRowView In New Journalauswertungen With {.SetFilter = f, .aFibuds = New FibuDataset}.zeigeKassenbuch()
                    Select CType(v.Row, AnzeigeDataset.KasseTabRow)).ToList
        ' Carry-over: the opening 500 less the 59.50 paid before April leaves 440.50.
        Assert.Equal({"Übertrag", "59,50", "440,50"}, {rows(0).Buchungstext, rows(0).Ausgabe, rows(0).Saldo})
        ' An April receipt of 107 raises the running balance to 547.50, which is also the last
        ' row's balance.
        Assert.Equal({"Auslagenerstattung", "107,00", "547,50"}, {rows(1).Buchungstext, rows(1).Einnahme, rows(1).Saldo})
        Assert.Equal("547,50", rows.Last.Saldo)
    End Sub

    <Fact>
    Public Sub BusinessAnalysisSumsNetAmountsOfTheStandardAccountGroups()
        Using d As New BWA.clsData
            d.Filter.dtDatum.von = New Date(2024, 1, 1)
            d.Filter.dtDatum.bis = New Date(2024, 12, 31)
            d.Filter.iMonat = 12
            ' Answers every message with Yes, so Fill never waits on a dialog.
            AddHandler d.ShowMessage, Sub(sText As String, eButton As MessageBoxButtons, eIcon As MessageBoxIcon, ByRef res As DialogResult) res = DialogResult.Yes
            d.Fill()
            Dim v = d.View(BWA.eViewType.vtKurzfrist, "[all]")
            v.Refresh()
            Dim wert = Function(name As String) CType(v.Single(Function(r) r.sName = name), BWA.clsViewRowKurzfrist).dValue
            ' Preliminary result = revenue 200 - office costs 70 = 130.
            Assert.Equal({200D, 70D, 130D}, {wert("Umsatzerlöse"), wert("Bürokosten"), wert("Vorläufiges Ergebnis")})
        End Using
    End Sub

    <Fact>
    Public Sub IncomeSurplusStatementTotalsIncomeAndExpensesOfTheYear()
        Dim f As New Fibu.clsFilter
        f.dtDatum.von = New Date(2024, 1, 1)
        f.dtDatum.bis = New Date(2024, 12, 31)
        f.Optionen.bMitFikoBewegung = True
        Dim e As New clsEÜRechnung With {.SetFilter = f}
        ' getEÜRechnung fills the parts read below through holeTeil1, holeTeil6 and holeTeil7, and
        ' it returns True on success.
        Assert.True(e.getEÜRechnung(String.Empty, String.Empty, New List(Of String)))
        Dim teil1 = e.holeTeil1.EUERechnungTab.Select(Function(r) r.Spalte0.Trim & "=" & r.Spalte1).ToList
        ' Gross income 119 + 107 = 226, less gross expenses of 79.50, leaves a surplus of 146.50.
        Assert.Equal({"Summe Brutto=226,00", "Summe Brutto=79,50", "Bruttoüberschuss=146,50"},
                     teil1.Where(Function(z) z.StartsWith("Summe Brutto") OrElse z.StartsWith("Bruttoüberschuss")).ToArray)
        Dim kasse = e.holeTeil6.EUERechnungTab(0)
        ' Part 6 shows the same cash figures as the account test.
        Assert.Equal({"1000", "Kasse", "500,00", "107,00", "79,50", "527,50"}, {kasse.Spalte0, kasse.Spalte1, kasse.Spalte2, kasse.Spalte3, kasse.Spalte4, kasse.Spalte5})
        Assert.Equal("Nicht ausgewertet", e.holeTeil7.EUERechnungTab(0).Spalte0)
    End Sub

    <Fact>
    Public Sub DefaultInterestRunsOnlyOnOpenFees()
        Dim akto As New Aktenkonto.clsAktoList
        ' Negative amounts become fees and positive amounts become payments: a fee of 1000 on
        ' 01.01., paid on 01.03., then a fee of 500 on 01.05.
        For Each b In {(New Date(2024, 1, 1), -1000D), (New Date(2024, 3, 1), 1000D), (New Date(2024, 5, 1), -500D)}
            akto.Add(New Aktenkonto.clsAktoListItem(akto) With {.dtDatum = b.Item1, .dGebuehren = b.Item2,
                     .eType = If(b.Item2 < 0, Aktenkonto.clsAktoListItem.eAktoItemType.Gebuehr, Aktenkonto.clsAktoListItem.eAktoItemType.Zahlung)})
        Next
        ' Verzugszinsen appends its interest lines after the three bookings, which is why Skip(3)
        ' is used below.
        clsFunktionen.Verzugszinsen(akto, -500D, New Date(2024, 1, 1), 5)
        Dim zeilen = akto.Skip(3).Where(Function(z) z.sText.Contains("%")).ToList
        ' There are two lines, both positive, and the last one starts on the date of the second
        ' fee at 5,00%.
        Assert.Equal(2, zeilen.Count)
        Assert.All(zeilen, Sub(z) Assert.True(z.dBetrag > 0))
        Assert.StartsWith("5,00% 01.05.2024 - ", zeilen.Last.sText)
    End Sub

    <Fact>
    Public Sub FirmNameForTheIncomeStatementDropsTheLastCharacterOfTheTrimmedName()
        Dim rt = RARuntime.Instance
        Dim alt = rt.RADat(23)
        Dim altProps = rt.RAChangeProperties
        ' The ProjectConfig flag is added before RADat(23) is written, and both are restored in
        ' Finally so later tests see the old values.
        rt.RAChangeProperties = altProps Or galvolin.common.contracts.RAChangeProperties.ProjectConfig
        Try
            rt.RADat(23) = "  Kanzlei Muster*   "
            ' Trimming gives "Kanzlei Muster*", and dropping its last character leaves "Kanzlei
            ' Muster".
            Assert.Equal("Kanzlei Muster", New clsFunktionen().getKanzleiNameEÜ())
        Finally
            rt.RADat(23) = alt
            rt.RAChangeProperties = altProps
        End Try
    End Sub

    <Fact>
    Public Sub BookingsOfTheAccountsArePostedToTheClaimAccount()
        Dim reg As New RAclsRegistry()
        Dim stand As String = Nothing
        ' The case files are read only in the participant model (conversion state 46).
        reg.QueryUserInformationString("Global", "Konvertierungsstand", stand)
        ' The old value is kept in stand and written back in Finally, as an empty string if there
        ' was none.
        reg.WriteUserInformationString("Global", "Konvertierungsstand", "46")
        Try
            Dim fm = selvolio.zv.LibFactory.GetFokoManager()
            Dim foko As selvolio.zv.Foko.Forderungskonto = Nothing
            Dim fehler = ""
            ' Creates and saves a claim account for 18/24 with a main claim of 1000, so
            ' ForderungskontoBuchen finds it.
            Assert.True(fm.CreateFoko(selvolio.zv.Akten.ZvAktennummer.GetFromFileControlFormat("18/24"), foko, fehler), fehler)
            foko.Buchungen.Add(New selvolio.zv.ClsFokoBuchung With {.Buchungsart = selvolio.zv.Core.ZvTypes.BuchungsartEnum.Hauptforderung,
                               .Buchungstext = "Hauptforderung", .Buchungsdatum = New Date(2024, 1, 1), .Betrag = 1000})
            Assert.True(DirectCast(fm, selvolio.zv.Foko.IFokoManagerIO).Save(foko, fehler), fehler)
            For Each b In {(5, 300D), (3, 100D), (9, 20D)}
                Assert.True(clsFokoFunktionen.ForderungskontoBuchen(New clsZVBuchung With {.ZVAktennummer = "18/24", .buchSchlZV = b.Item1,
                            .BuchungsbetragZV = b.Item2, .dtBuchungsdatumZV = New Date(2024, 7, 1), .ZVBuchungstext = "Fibu"}, False))
            Next
            ' 820 = 1000 - 300 + 100 + 20, so the key-5 booking lowers the balance and the other
            ' two raise it.
            Assert.Equal(820D, New clsFokoFunktionen().GetFokoStand("18/24"))
            ' There is no claim account for 19/24, so this booking fails.
            Assert.False(clsFokoFunktionen.ForderungskontoBuchen(New clsZVBuchung With {.ZVAktennummer = "19/24", .buchSchlZV = 5, .BuchungsbetragZV = 1}, False))
        Finally
            reg.WriteUserInformationString("Global", "Konvertierungsstand", If(stand, ""))
        End Try
    End Sub

    <Fact>
    Public Sub EBriefWritesThePropertyFileAndStartsTheEBriefProgram()
        Dim closed As String = Nothing
        ' The eBrief program is not installed: its start fails with an error box, closed here as a user would.
        Dim timer As New Timer With {.Interval = 1000}
        ' A WinForms timer ticks on this thread, so it fires while the error box's modal loop
        ' pumps messages; it closes the last open form and records its title.
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                                   If f IsNot Nothing Then closed = f.Text : f.Close()
                               End Sub
        timer.Start()
        ' SendeEBrief returns True even though the program start fails, and the property file is
        ' already written.
        Assert.True(New clsSenden().SendeEBrief("12/24", "", "mandant@example.test", "", "Rechnung", "anbei"))
        timer.Dispose()

        ' The property file is the only match in the temp path, and carriage returns are removed
        ' so the lines compare with vbLf.
        Dim text = File.ReadAllText(Directory.GetFiles(RARuntime.Instance.RATempPath, "fibu_raebriefproxy*.txt").Single()).Replace(vbCr, "")
        Assert.Contains("to=<mandant@example.test>" & vbLf & "FolderKey=Outbox" & vbLf & "{FromReference}=12/24", text)
        Assert.Contains("BodyText=anbei", text)
        Assert.Equal("Funktion eBrief senden", closed)
    End Sub

End Class
