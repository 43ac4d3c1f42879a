' Console commands that drive the claim-account library. Each one reads its arguments as strings,
' parses numbers with CDec, CDbl or CInt and dates with DeDate, calls one library entry point,
' prints what comes back and returns 0 or 1. Interest builds an InterestValue, recalculates it and
' prints its table through InterestVm, while Fee, Katalognummern, Court and Workday are plain
' lookups. FokoJob writes a claim account into the pool and Salden reads one back, so Salden needs
' an account that FokoJob or the office has saved. Both switch the thread culture to German before
' touching the pool.
Imports selvolio.math.Financial
Imports selvolio.zv
Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Foko
Imports selvolio.zv.Interest

''' <summary>Commands of 012_selvoliozv (claim accounts, ZV): interest calculator, fees, court numbers, working days, claim accounts in the pool.</summary>
Public Module Cmd012

    <Command("zv-interest", "<kapital> <zinssatz> <von> <bis> [abzinsen]  interest calculator (InterestValue.ReCalc, InterestVm table)")>
    Public Function Interest(args As String()) As Integer
        Need(args, 4, "zv-interest 1000 5 01.01.2024 31.12.2024")
        ' Capital and rate go through CDec in the thread's current culture, but both dates go
        ' through DeDate, so dd.MM.yyyy input works on any machine; the Euro interest method is
        ' fixed.
        Dim iv As New InterestValue(CDec(args(0)), CDec(args(1)), TZinsmethode.zmEurozinsmethode, False, DeDate(args(2)), DeDate(args(3))) With {
            .Zinskennung = Zinsart.FestzinsPA1,
            .ArtDerBerechnung = If(args.Length > 4, InterestValue.Berechnungsart.Abzinsung, InterestValue.Berechnungsart.Verzinsung)}
        Dim r = iv.ReCalc()
        Console.WriteLine("Ergebnis: " & r.ToString())
        ' The result's Good flag decides the exit code, and the table below is printed only for a
        ' good result.
        If Not r.Good Then Return 1
        Dim vm As New InterestVm({iv}, False)
        ' Prints the heading block, then the table header, each table row and the summary, one
        ' ToString per line.
        For Each row In vm.Rubrum.Concat({vm.Zinstabelle.Header}).Concat(vm.Zinstabelle.Rows).Concat(vm.Zusammenfassung)
            Console.WriteLine(row.ToString())
        Next
        Return 0
    End Function

    <Command("zv-fee", "<gegenstandswert> [datum]  lawyer's fee (1.0) and court fee of a dunning order for a value (Gebührenmanager)")>
    Public Function Fee(args As String()) As Integer
        Need(args, 1, "zv-fee 3000")
        ' Without a second argument today's date is used, and that date goes into every fee lookup
        ' below.
        Dim datum = If(args.Length > 1, DeDate(args(1)), Date.Today)
        Dim gm = LibFactory.GetGebührenmanager()
        Console.WriteLine("Gebührenart: " & gm.GetRaGebührenartByDate(datum).ToString())
        ' The value is parsed with CDbl in the thread's current culture, which this command does
        ' not switch, so a separator such as "3.000" is read differently on different machines.
        Console.WriteLine("Gebühr 1,0: " & gm.BerechneGebühr(CDbl(args(0)), datum).ToString("0.00"))
        ' The court fee of the dunning order also takes the calculation basis valid on the chosen
        ' date.
        Console.WriteLine("Gerichtskosten MB: " & gm.BerechneGerichtskostenMb(CDbl(args(0)), gm.GetBerechnungsgrundlage(datum), datum).ToString("0.00"))
        Return 0
    End Function

    <Command("zv-salden", "<nr/jj> [datum]  balance list of a claim account saved in the pool (IFokoManager.CreateSaldenlisteFromZvAktennummer), e.g. after zv-foko")>
    Public Function Salden(args As String()) As Integer
        Need(args, 1, "zv-salden 17/24 31.12.2024")
        ' German culture is set before the pool files are read.
        Deutsch()
        Dim liste As UI.SaldenView = Nothing
        Dim gesamt As Decimal, fehler As String = ""
        ' A missing date stays Nothing; the CType is needed so that If yields a nullable Date
        ' rather than Date.MinValue.
        Dim datum As Date? = If(args.Length > 1, DeDate(args(1)), CType(Nothing, Date?))
        ' liste, gesamt and fehler are output arguments filled by the call; the case number is
        ' parsed from the nr/jj form, e.g. "17/24".
        Dim r = LibFactory.GetFokoManager().CreateSaldenlisteFromZvAktennummer(ZvAktennummer.GetFromFileControlFormat(args(0)), datum, liste, gesamt, fehler)
        ' The error text is added to the line only when it is not empty.
        Console.WriteLine("Ergebnis: " & r.ToString() & If(fehler = "", "", " " & fehler))
        For Each row In liste.Fokos.Concat(liste.Summen)
            Console.WriteLine(row.ToString())
        Next
        Console.WriteLine("Gesamtsaldo: " & gesamt.ToString("0.00"))
        ' The exit code follows the error text, not the returned result r.
        Return If(fehler = "", 0, 1)
    End Function

    <Command("zv-katalog", "<normal|mb> [katalognummer...]  claim catalogue numbers (KatalognummerManager via LibFactory.GetKatalog/GetMbKatalog): text, validity, claim name")>
    Public Function Katalognummern(args As String()) As Integer
        Need(args, 1, "zv-katalog normal 24 71 99")
        ' Only the exact lowercase "mb" selects the dunning catalogue; any other first argument
        ' selects the normal one.
        Dim mb = args(0) = "mb"
        Dim katalog = If(mb, LibFactory.GetMbKatalog(), LibFactory.GetKatalog())
        Dim man As New KatalognummerManager(mb)
        Console.WriteLine(katalog.Count & " Katalognummern")
        ' When numbers are given, only those are shown, and CInt throws on text that is not a
        ' number; otherwise every key of the catalogue is listed.
        For Each nr In If(args.Length > 1, args.Skip(1).Select(Function(a) CInt(a)), katalog.Keys)
            ' A number missing from the catalogue prints "(keine)" but is still checked by the
            ' manager.
            Console.WriteLine(nr & ": " & If(katalog.ContainsKey(nr), katalog(nr), "(keine)") & " | gültig " & man.IsValid(nr) & ", katalogisierbar " & man.IsKatalogisierbarerAnspruch(nr) & ", Anspruch """ & man.GetAnspruchsbezeichnung(nr) & """")
        Next
        Return 0
    End Function

    <Command("zv-court", "<gerichtsnummer>  check digit of a court number (GerichteManager)")>
    Public Function Court(args As String()) As Integer
        Need(args, 1, "zv-court 1234567")
        ' The check digit is computed from the same input whether or not it validates, and an
        ' invalid number gives exit code 1.
        Dim ok = Gericht.GerichteManager.PrüfeGerichtsnummer(args(0))
        Console.WriteLine("Prüfziffer: " & Gericht.GerichteManager.BerechnePrüfzifferFürGerichtsnummer(args(0)) & "  gültig: " & ok)
        Return If(ok, 0, 1)
    End Function

    <Command("zv-workday", "<datum>  working day, holiday, next and previous working day, Easter (DateUtils)")>
    Public Function Workday(args As String()) As Integer
        Need(args, 1, "zv-workday 25.12.2024")
        Dim d = DeDate(args(0))
        Dim jahr = d.Year
        Console.WriteLine("Werktag: " & DateUtils.IsWerktag(d) & "  Feiertag: " & DateUtils.ErmittleFeiertagsbezeichnung(d))
        Console.WriteLine("Nächster Werktag: " & DateUtils.GetNextWerktag(d).ToString("dd.MM.yyyy") & "  Voriger Werktag: " & DateUtils.GetPreviousWerktag(d).ToString("dd.MM.yyyy"))
        ' Easter Sunday is taken for the year of the given date.
        Console.WriteLine("Ostersonntag: " & DateUtils.ErmittleOstersonntag(jahr).ToString("dd.MM.yyyy"))
        Return 0
    End Function

    <Command("zv-foko", "<nr/jj> <hauptforderung> <zinssatz> <datum> [zahlung] [zahldatum]  claim account: creates it with a claim (and a payment), saves it as legacy file in the pool, loads it again and recalculates")>
    Public Function FokoJob(args As String()) As Integer
        Need(args, 4, "zv-foko 17/24 1000 5 01.01.2024 300 01.07.2024")
        Deutsch()
        ' Case files are read only in the participant model (conversion state 46); before it the
        ' case routines stop with a message box.
        If Not galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.Beteiligungsmodell) Then
            Console.WriteLine("Die Akten des Pools sind nicht im Beteiligungsmodell (Konvertierungsstand 46 fehlt in Global\Konvertierungsstand).")
            Return 1
        End If
        ' The case number is parsed once and used both to create the account and to reload it.
        Dim nummer = ZvAktennummer.GetFromFileControlFormat(args(0))
        Dim fm = LibFactory.GetFokoManager()
        ' Save and Load live on IFokoManagerIO, so the manager is cast to it; DirectCast throws if
        ' the factory's manager does not implement that interface.
        Dim io = DirectCast(fm, IFokoManagerIO)
        Dim foko As Forderungskonto = Nothing
        Dim fehler As String = ""
        ' Each step prints its label with the error text and returns 1 at the first failure, so no
        ' later step runs.
        If Not fm.CreateFoko(nummer, foko, fehler) Then Console.WriteLine("Anlegen: " & fehler) : Return 1
        ' One creditor and one debtor (address numbers 1 and 2) where the case has none.
        If foko.Stammdaten.Gläubiger.Count = 0 Then foko.Stammdaten.Gläubiger.Add(New ClsFokoBeteiligter With {.FokoBeteiligtenart = FokoBeteiligtenart.Glaeubiger, .Adressnummer = 1})
        If foko.Stammdaten.Schuldner.Count = 0 Then foko.Stammdaten.Schuldner.Add(New ClsFokoBeteiligter With {.FokoBeteiligtenart = FokoBeteiligtenart.Schuldner, .Adressnummer = 2})
        ' The main claim takes the given date both as booking date and as interest start
        ' (Zinsbeginn.AbDatum); e.g. "1000 5" books 1000 at 5 percent from that date.
        foko.Buchungen.Add(New ClsFokoBuchung With {.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung, .Buchungstext = "Hauptforderung",
                           .Buchungsdatum = DeDate(args(3)), .Betrag = CDbl(args(1)), .Zinssatz = CDbl(args(2)), .Zinsbeginn = Zinsbeginn.AbDatum, .Zinsdatum = DeDate(args(3))})
        ' A payment needs both amount and date: it is added only when there are at least six
        ' arguments, so a fifth argument alone is ignored.
        If args.Length > 5 Then
            ' The payment is distributed by the NACHBGB rule.
            foko.Buchungen.Add(New ClsFokoBuchung With {.Buchungsart = ZvTypes.BuchungsartEnum.ZahlungAllgemein, .Buchungstext = "Zahlung",
                               .Buchungsdatum = DeDate(args(5)), .Betrag = CDbl(args(4)), .Zahlungsverteilung = Zahlungsverteilung.NACHBGB})
        End If
        If Not io.Save(foko, fehler) Then Console.WriteLine("Speichern: " & fehler) : Return 1
        Dim geladen As Forderungskonto = Nothing
        ' The account is reloaded from the pool rather than reusing foko, so the figures shown
        ' come from what was stored; all data is read.
        If Not io.Load(nummer, geladen, galvolin.stm.clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, fehler) Then Console.WriteLine("Laden: " & fehler) : Return 1
        ' Recalculation runs as of today, so the interest shown depends on the day the command is
        ' run.
        If Not geladen.Recalc(ZvTypes.FokoStatusEnum.FokoAnzeigen, Date.Today, fehler) Then Console.WriteLine("Berechnen: " & fehler) : Return 1
        Console.WriteLine("Buchungen: " & geladen.Buchungen.Count)
        ' The four totals come from the reloaded account's Summe after the recalculation.
        Console.WriteLine("Hauptforderungen: " & geladen.Summe.SummeHauptforderungen.ToString("0.00") & "  Zinsen: " & geladen.Summe.SummeHauptforderungszinsen.ToString("0.00") &
                          "  Zahlungen: " & geladen.Summe.SummeZahlungen.ToString("0.00") & "  Gesamtforderung: " & geladen.Summe.Gesamtforderung.ToString("0.00"))
        Return 0
    End Function

    ''' <summary>Dates as the suite writes them (dd.MM.yyyy).</summary>
    ' The legacy claim-account files hold German dates (dd.MM.yy) that the reader takes with CDate, as on the office's machines.
    Private Sub Deutsch()
        ' The culture change applies to the whole thread for the rest of the run, so later CDbl
        ' and CDec calls, such as those in FokoJob, also parse German numbers like "1000,50".
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    Private Function DeDate(text As String) As Date
        ' Parsing always uses the German culture, whatever the thread culture is, so DeDate
        ' behaves the same before and after Deutsch.
        Return Date.Parse(text, Globalization.CultureInfo.GetCultureInfo("de-DE"))
    End Function
End Module
