' Console commands over the financial accounting library. Several of them work on the pool path
' from RARuntime.Instance.RAPlatz. Commands that parse or format amounts and dates first call
' Deutsch, so that CDate, CDec, N2 and dd.MM.yyyy follow German rules; argument examples such as
' 500,00 and 31.03.2024 rely on this. Journal loads a year's journal into a FibuDataset, which
' fib-journal lists and fib-ustva feeds into the VAT computation. fib-konto writes an account and
' then reuses fib-konten to list the year. fib-bwa and fib-ebrief answer the library's prompts
' themselves, so they run to the end unattended.
Imports galvolin.fib
Imports galvolin.common.ramain

''' <summary>Commands of 007_galvolinfib (financial accounting): journal file, ledger accounts, VAT return, cash book, default interest.</summary>
Public Module Cmd007

    ' The accounting formats amounts and compares dates as German text (19,00; 01.03.2024), as on the office's machines.
    Private Sub Deutsch()
        ' Only the current thread's culture is set, so this must run on the parsing thread before
        ' the first CDate or CDec.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    Private Function Journal(sJahr As String) As FibuDataset
        ' The dataset is assigned in the initialiser so that journalFillBinary has a FibuDataset
        ' to fill and return.
        Dim j As New JournalDaten(RARuntime.Instance.RAPlatz.sPoolPath, True) With {.afibuds = New FibuDataset}
        ' A False result becomes an exception naming the journal file, built from the year's last
        ' two digits; for example, 2024 gives steuer\DAU24.
        If Not j.journalFillBinary(sJahr) Then Throw New IO.FileNotFoundException("no journal steuer\DAU" & sJahr.Substring(2) & " in the pool")
        Return j.afibuds
    End Function

    <Command("fib-journal", "<jahr>  reads the pool's journal file steuer\DAUjj (JournalDaten, file journal) and lists its bookings")>
    Public Function JournalListe(args As String()) As Integer
        Need(args, 1, "fib-journal 2024")
        Deutsch()
        Dim ds = Journal(args(0))
        For Each r As FibuDataset.JournalTabRow In ds.JournalTab
            Console.WriteLine(String.Join(" | ", r.ID, r.Datum.ToString("dd.MM.yyyy"), r.Beleg, r.Fiko, r.Sako, r.SB, r.Aktennummer, r.Buchtext, r.HabenSoll,
                                          r.Betragbrutto.ToString("N2"), r.MwStSatz, r.MwStBetrag.ToString("N2"), r.Betragnetto.ToString("N2"), r.Diktatzeichen))
        Next
        Console.WriteLine(ds.JournalTab.Count & " Buchungen")
        Return 0
    End Function

    <Command("fib-ustva", "<jahr> [von bis]  VAT return figures of the journal (JournalDaten.berechnesteuern, assignments from steuer\)")>
    Public Function UStVA(args As String()) As Integer
        Need(args, 1, "fib-ustva 2024 01.01.2024 31.03.2024")
        Deutsch()
        Dim ds = Journal(args(0))
        Dim liste As List(Of ListUStVA_Kennzahl) = Nothing
        ' With three or more arguments, the second and third are the period; otherwise the whole
        ' year is used, so 2024 gives 01.01.2024 to 31.12.2024 and a lone start date is ignored. A
        ' fresh JournalDaten computes on the dataset loaded above and fills liste by reference.
        Dim ok = New JournalDaten(RARuntime.Instance.RAPlatz.sPoolPath, True).berechnesteuern(ds, If(args.Length > 2, args(1), "01.01." & args(0)), If(args.Length > 2, args(2), "31.12." & args(0)), liste)
        For Each k In liste.OrderBy(Function(x) x.sSort)
            Console.WriteLine(k.sKennzahl.PadRight(4) & k.sBeschreibung.PadRight(40) & k.dUmsatz.ToString("N2").PadLeft(12) & k.dSteuer.ToString("N2").PadLeft(12))
        Next
        Return If(ok, 0, 1)
    End Function

    <Command("fib-konto", "<jahr> <nr> <bezeichnung> [mwst] [anfang]  creates or changes a ledger account (KontenDaten.schreibeNeuesSachkonto, fibu\sachkoJJJJ.dat) and lists the year's accounts")>
    Public Function Konto(args As String()) As Integer
        Need(args, 3, "fib-konto 2024 1000 Kasse 0 500,00")
        Deutsch()
        Dim k As New KontenDaten(RARuntime.Instance.RAPlatz.sPoolPath)
        ' The account number is padded to four digits, so 27 becomes 0027. The opening balance is
        ' the fifth argument, parsed with German rules and 0 when absent. The VAT text is the
        ' fourth argument, empty when absent.
        Dim zeile As New KontenZeile(CInt(args(1)).ToString("0000"), args(2), If(args.Length > 4, CDec(args(4)), 0D), 0D, 0D) With {
            .sMwSt = If(args.Length > 3, args(3), String.Empty)}
        Dim ok = k.schreibeNeuesSachkonto(zeile, CInt(args(0)))
        Console.WriteLine("Gespeichert: " & ok)
        ' Konten receives the year alone, so it lists without reconciling. The command fails if
        ' either the write or the listing fails.
        Return If(ok AndAlso Konten({args(0)}) = 0, 0, 1)
    End Function

    <Command("fib-konten", "<jahr> [abstimmen]  lists the ledger accounts of a year (KontenDaten.kontenFillBinary); with abstimmen the balances are first recomputed from the journal")>
    Public Function Konten(args As String()) As Integer
        Need(args, 1, "fib-konten 2024 abstimmen")
        Deutsch()
        Dim k As New KontenDaten(RARuntime.Instance.RAPlatz.sPoolPath)
        ' Any second argument, whatever its text, recomputes the balances before the list is
        ' filled.
        If args.Length > 1 Then Console.WriteLine("Abgestimmt: " & k.sachkontensaldenlisteabstimmen(args(0), Nothing))
        Dim ds As New FibuDataset
        Dim n = k.kontenFillBinary(ds, args(0))
        For Each r As FibuDataset.KontoTabRow In ds.KontoTab
            Console.WriteLine(r.sSachkonto & "  " & r.sBezeichnung.PadRight(30) & r.sMwSt.PadRight(7) & r.dAnfang.ToString("N2").PadLeft(12) &
                              r.dZugang.ToString("N2").PadLeft(12) & r.dAbgang.ToString("N2").PadLeft(12) & r.dSaldo.ToString("N2").PadLeft(12))
        Next
        Console.WriteLine(n & " Konten")
        ' kontenFillBinary's result counts as success when it is zero or more; a negative value
        ' gives exit code 1.
        Return If(n >= 0, 0, 1)
    End Function

    <Command("fib-kasse", "<finanzkonto> <von> <bis>  cash book of a finance account (Journalauswertungen.zeigeKassenbuch)")>
    Public Function Kasse(args As String()) As Integer
        Need(args, 3, "fib-kasse 1000 01.01.2024 31.03.2024")
        Deutsch()
        Dim f As New Fibu.clsFilter
        f.dtDatum.von = CDate(args(1))
        f.dtDatum.bis = CDate(args(2))
        f.Spezial.sFinanzkonto = args(0)
        ' The filter carries the period and the finance account, and a fresh FibuDataset is handed
        ' in for the evaluation to use.
        Dim a As New Journalauswertungen With {.SetFilter = f, .aFibuds = New FibuDataset}
        Dim dv = a.zeigeKassenbuch()
        For Each v As DataRowView In dv
            Dim r = CType(v.Row, AnzeigeDataset.KasseTabRow)
            Console.WriteLine(String.Join(" | ", r.Datum, r.Beleg, r.Buchungstext, r.SaKo, r.MwSt, r.Einnahme, r.Ausgabe, r.Saldo))
        Next
        Return 0
    End Function

    <Command("fib-zinsen", "<zinssatz> <ab-datum> <datum:gebühr>...  default interest on open fees of a case account (clsFunktionen.Verzugszinsen); negative amounts are fees, positive ones payments")>
    Public Function Zinsen(args As String()) As Integer
        Need(args, 3, "fib-zinsen 5 01.01.2024 01.01.2024:-1000 01.07.2024:400")
        Deutsch()
        Dim akto As New Aktenkonto.clsAktoList
        Dim saldo As Decimal = 0
        ' Each argument after the first two is date:amount. A negative amount becomes a fee, any
        ' other a payment, and the running sum is the balance passed to Verzugszinsen; for
        ' example, -1000 and 400 give -600.
        For Each a In args.Skip(2)
            Dim teile = a.Split(":"c)
            Dim betrag = CDec(teile(1))
            akto.Add(New Aktenkonto.clsAktoListItem(akto) With {.dtDatum = CDate(teile(0)), .dGebuehren = betrag,
                     .eType = If(betrag < 0, Aktenkonto.clsAktoListItem.eAktoItemType.Gebuehr, Aktenkonto.clsAktoListItem.eAktoItemType.Zahlung)})
            saldo += betrag
        Next
        ' The count before the call marks where any entries appended by Verzugszinsen begin, so
        ' only those are printed below.
        Dim n = akto.Count
        clsFunktionen.Verzugszinsen(akto, saldo, CDate(args(1)), CDbl(args(0)))
        For Each z In akto.Skip(n)
            Console.WriteLine(z.sText.PadRight(50) & z.dBetrag.ToString("N2").PadLeft(12))
        Next
        Return 0
    End Function

    <Command("fib-bwa", "<jahr> [monat] [ansicht]  business analysis of the journal (BWA.clsData, BWA.clsView; ansicht 1 short-term .. 6 liquidity)")>
    Public Function Bwa(args As String()) As Integer
        Need(args, 1, "fib-bwa 2024 3 1")
        Deutsch()
        Using d As New BWA.clsData
            ' Without a month the period runs to December. The end date is the month's last day,
            ' so 2024 and 2 give 29.02.2024.
            Dim iMonat = If(args.Length > 1, CInt(args(1)), 12)
            d.Filter.dtDatum.von = New Date(CInt(args(0)), 1, 1)
            d.Filter.dtDatum.bis = New Date(CInt(args(0)), iMonat, Date.DaysInMonth(CInt(args(0)), iMonat))
            d.Filter.iMonat = iMonat
            ' Without a stored account mapping the view asks whether to take the standard one: the command says yes.
            AddHandler d.ShowMessage, Sub(sText As String, eButton As MessageBoxButtons, eIcon As MessageBoxIcon, ByRef res As DialogResult)
                                          Console.WriteLine(sText & " -> Ja")
                                          res = DialogResult.Yes
                                      End Sub
            d.Fill()
            Dim v = d.View(CType(If(args.Length > 2, CInt(args(2)), 1), BWA.eViewType), "[all]")
            v.Refresh()
            For Each row As BWA.IViewRow In v
                ' Reflection prints every readable, non-indexed Decimal or nullable Decimal
                ' property of the row, whatever view produced it. A Nothing value prints as 0,00
                ' under de-DE.
                Dim werte = From p In row.GetType.GetProperties Where p.CanRead AndAlso p.GetIndexParameters().Length = 0 AndAlso (p.PropertyType Is GetType(Decimal) OrElse p.PropertyType Is GetType(Decimal?))
                            Select p.Name & "=" & CDec(If(p.GetValue(row), 0D)).ToString("N2")
                Console.WriteLine(row.sName.PadRight(36) & String.Join("  ", werte))
            Next
        End Using
        Return 0
    End Function

    <Command("fib-euer", "<jahr> [fiko]  income surplus statement of the year (clsEÜRechnung.getEÜRechnung), parts 1 to 10 as their rows; fiko adds part 6, the finance accounts")>
    Public Function Euer(args As String()) As Integer
        Need(args, 1, "fib-euer 2024")
        Deutsch()
        Dim f As New Fibu.clsFilter
        f.dtDatum.von = New Date(CInt(args(0)), 1, 1)
        f.dtDatum.bis = New Date(CInt(args(0)), 12, 31)
        ' Any second argument, whatever its text, turns on finance account movements.
        f.Optionen.bMitFikoBewegung = args.Length > 1
        Dim e As New clsEÜRechnung With {.SetFilter = f}
        Dim ok = e.getEÜRechnung(String.Empty, String.Empty, New List(Of String))
        ' The ten parts are kept in order, so the loop index plus one is the part number printed.
        Dim teile = {e.holeTeil1, e.holeTeil2, e.holeTeil3, e.holeTeil4, e.holeTeil5, e.holeTeil6, e.holeTeil7, e.holeTeil8, e.holeTeil9, e.holeTeil10}
        For i = 0 To teile.Length - 1
            Console.WriteLine("Teil " & (i + 1))
            For Each r As AnzeigeDataset.EUERechnungTabRow In teile(i).EUERechnungTab
                Console.WriteLine("  " & String.Join(" | ", r.Spalte0, r.Spalte1, r.Spalte2, r.Spalte3, r.Spalte4, r.Spalte5))
            Next
        Next
        Return If(ok, 0, 1)
    End Function

    <Command("fib-ebrief", "<akte> <e-mail> <betreff> <text> [datei]  sends an eBrief (clsSenden.SendeEBrief): writes the property file into the temp folder and starts the eBrief program (runs up to that start; its error box closes after 2 s)")>
    Public Function EBrief(args As String()) As Integer
        Need(args, 4, "fib-ebrief 12/24 mandant@example.test Rechnung ""anbei die Rechnung""")
        ' The error box about the missing eBrief program is closed as a user would close it.
        Dim timer As New Timer With {.Interval = 2000}
        ' A Windows Forms timer ticks on the message loop, so it fires only while one runs, such
        ' as during a modal box shown inside SendeEBrief. It then closes the last open form and
        ' prints its caption.
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                                   If f IsNot Nothing Then Console.WriteLine("Meldung: " & f.Text) : f.Close()
                               End Sub
        timer.Start()
        Dim gesendet = New clsSenden().SendeEBrief(args(0), "", args(1), If(args.Length > 4, args(4), ""), args(2), args(3))
        ' The timer is disposed once SendeEBrief returns, so no later form is closed by it.
        timer.Dispose()
        ' Lists the property files the call wrote to the temp folder, read with Encoding.Default.
        For Each f In IO.Directory.GetFiles(RARuntime.Instance.RATempPath, "fibu_raebriefproxy*.txt")
            Console.WriteLine(IO.Path.GetFileName(f) & ":")
            Console.WriteLine(IO.File.ReadAllText(f, System.Text.Encoding.Default))
        Next
        Console.WriteLine("SendeEBrief: " & gesendet)
        Return 0
    End Function

    <Command("fib-foko", "<nr/jj> <schlüssel> <betrag> <datum> [wohin]  posts a booking of the accounts to the case's claim account (clsFokoFunktionen.ForderungskontoBuchen; 5 payment, 3 claim, 9 expenses) and prints its total claim")>
    Public Function Foko(args As String()) As Integer
        Need(args, 4, "fib-foko 17/24 5 300,00 01.07.2024")
        Deutsch()
        ' The booking takes the case number, booking key, amount and date from the arguments, with
        ' the destination defaulting to 0 and a fixed booking text.
        Dim b As New clsZVBuchung With {.ZVAktennummer = args(0), .buchSchlZV = CInt(args(1)), .BuchungsbetragZV = CDec(args(2)),
            .dtBuchungsdatumZV = CDate(args(3)), .buchwohinzv = If(args.Length > 4, CInt(args(4)), 0), .ZVBuchungstext = "Buchung aus der Fibu"}
        ' A False result is reported as the claim account not loading, and the command returns 1
        ' before the total is read.
        If Not clsFokoFunktionen.ForderungskontoBuchen(b, False) Then Console.WriteLine("Das Forderungskonto " & args(0) & " konnte nicht geladen werden.") : Return 1
        Console.WriteLine("Gesamtforderung: " & New clsFokoFunktionen().GetFokoStand(args(0)).ToString("N2"))
        Return 0
    End Function

End Module
