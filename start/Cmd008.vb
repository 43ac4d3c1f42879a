' Wires console commands to the interest, rounding and clamp routines by turning string arguments
' into dates, numbers, flags and enum values, calling the engines, and printing their results.
' Dates are read with German culture and numbers with invariant culture, so a command line mixes
' "15.01.2024" with "3.6". Each command checks its argument count with Need, builds its inputs
' through the small parsers at the bottom, and prints through Show or Zeile. Optional flags are
' positional, so a later flag is only reachable when every earlier position is filled.
Imports System.Globalization
Imports selvolio.math
Imports selvolio.math.Financial

''' <summary>Commands of 008_selvoliomath: interest, special-rate tables, discounting, rounding, clamps.</summary>
Public Module Cmd008

    ''' <summary>
    ''' German culture for dates only: "15.01.2024" is read day first; numbers go through Inv
    ''' instead.
    ''' </summary>
    Private ReadOnly De As New CultureInfo("de-DE")
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    <Command("zins-periode", "<von> <bis> <kapital> <satz> <methode> <zeitraum> [zusatztag] [feb30] [ungerundet]  interest (SelvoLio engine)")>
    Public Function Periode(args As String()) As Integer
        Need(args, 6, "zins-periode 15.01.2024 20.03.2024 10000 3.6 zmDeutscheZinsmethode zzJahr [zusatztag] [feb30] [ungerundet]")
        ' The factory gets feb30 (position 7) first and zusatztag (position 6) second; zusatztag
        ' is also passed to the calculation below.
        Dim engine = Factory.GetZinsberechnerSelvoLio(Flag(args, 7), Flag(args, 6))
        ' Rounding stays on unless position 8 carries a true flag, hence the Not.
        Dim r = engine.BerechneLineareVerzinsung(D(args(0)), D(args(1)), N(args(2)), N(args(3)), Flag(args, 6), M(args(4)), Z(args(5)), Not Flag(args, 8))
        Show(r)
        ' Repeats the calculation with identical inputs through the Simple variant, so both
        ' results can be compared side by side.
        Console.WriteLine("Simple: " & F(engine.BerechneLineareVerzinsungSimple(D(args(0)), D(args(1)), N(args(2)), N(args(3)), Flag(args, 6), M(args(4)), Z(args(5)), Not Flag(args, 8))))
        Return 0
    End Function

    <Command("zins-staffel", "<von> <bis> <kapital> <satz> <min> <max> <methode> <tag=satz,...> [zusatztag]  interest with a special-rate table (SelvoLio engine)")>
    Public Function Staffel(args As String()) As Integer
        Need(args, 8, "zins-staffel 15.01.2024 20.03.2024 10000 2 0 100 zmDeutscheZinsmethode 01.01.2024=3.62,01.03.2024=4 [zusatztag]")
        ' feb30 is fixed to False here; only zusatztag can be switched.
        Dim engine = Factory.GetZinsberechnerSelvoLio(False, Flag(args, 8))
        ' The period is always zzJahr. The table comes from position 7 and the method from
        ' position 6, even though the call lists the table first.
        Show(engine.BerechneLineareVerzinsung(D(args(0)), D(args(1)), N(args(2)), N(args(3)), N(args(4)), N(args(5)), Flag(args, 8), Tabelle(args(7)), M(args(6)), TZeitraum.zzJahr))
        Return 0
    End Function

    <Command("zins-abzinsung", "<von> <bis> <endbetrag> <satz> <methode> [zusatztag]  interest contained in an end amount (SelvoLio engine)")>
    Public Function Abzinsung(args As String()) As Integer
        Need(args, 5, "zins-abzinsung 01.01.2024 31.12.2024 1050 5 zmDeutscheZinsmethode [zusatztag]")
        Dim engine = Factory.GetZinsberechnerSelvoLio(False, Flag(args, 5))
        Show(engine.BerechneLineareAbzinsung(D(args(0)), D(args(1)), N(args(2)), N(args(3)), Flag(args, 5), M(args(4)), TZeitraum.zzJahr))
        Console.WriteLine("Simple: " & F(engine.BerechneLineareAbzinsungSimple(D(args(0)), D(args(1)), N(args(2)), N(args(3)), Flag(args, 5), M(args(4)), TZeitraum.zzJahr)))
        Return 0
    End Function

    <Command("zins-methode", "<verzinsung|abzinsung> <von> <bis> <kapital> <satz> <methode> <zeitraum> [tag=satz,...|-] [zusatztag]  interest by the plain per-method engine")>
    Public Function Methode(args As String()) As Integer
        Need(args, 7, "zins-methode verzinsung 01.03.2023 11.03.2023 10000 3.6 zmEurozinsmethode zzJahr [01.01.2023=1,...|-] [zusatztag]")
        Dim engine = Factory.GetZinsberechner()
        ' "-" stands for "no table", so zusatztag at position 8 can be given without one.
        Dim tab As List(Of SonderzinsEintrag) = If(args.Length > 7 AndAlso args(7) <> "-", Tabelle(args(7)), Nothing)
        Dim von = D(args(1)), bis = D(args(2)), k = N(args(3)), p = N(args(4)), plus = Flag(args, 8), mt = M(args(5)), zr = Z(args(6))
        ' Any first argument other than "abzinsung" takes the Verzinsung branch.
        If args(0) = "abzinsung" Then
            ' With a table, the call gets fixed bounds of 0 and Double.MaxValue, since this
            ' command takes no min or max.
            Show(If(tab Is Nothing, engine.BerechneLineareAbzinsung(von, bis, k, p, plus, mt, zr), engine.BerechneLineareAbzinsung(von, bis, k, p, 0, Double.MaxValue, plus, tab, mt, zr)))
        Else
            Show(If(tab Is Nothing, engine.BerechneLineareVerzinsung(von, bis, k, p, plus, mt, zr), engine.BerechneLineareVerzinsung(von, bis, k, p, 0, Double.MaxValue, plus, tab, mt, zr)))
        End If
        Return 0
    End Function

    <Command("zins-alternativ", "<verzinsung|abzinsung> <von> <bis> <betrag> <satz> <min|-> <max|-> <Jahr|Monat|Tag> <methode> [tag=satz,...|-] [zusatztag] [runden]  Decimal interest with breakdown")>
    Public Function Alternativ(args As String()) As Integer
        Need(args, 9, "zins-alternativ verzinsung 15.01.2024 20.03.2024 10000 5 - - Jahr zmEffektivzinsmethode [01.01.2024=3.62,...|-] [zusatztag] [runden]")
        Dim engine = Factory.GetZinsberechnerAlternative()
        Dim tab As List(Of SonderzinsEintrag) = If(args.Length > 9 AndAlso args(9) <> "-", Tabelle(args(9)), Nothing)
        ' Case-insensitive, so "jahr" works; an unknown name throws before any calculation.
        Dim intervall = DirectCast([Enum].Parse(GetType(Zinsintervall), args(7), True), Zinsintervall)
        ' Amounts and rates are parsed as Double, then converted to Decimal. "-" in min or max
        ' becomes no bound through Opt.
        Dim r = If(args(0) = "abzinsung",
            engine.BerechneLineareAbzinsung(D(args(1)), D(args(2)), CDec(N(args(3))), CDec(N(args(4))), Opt(args(5)), Opt(args(6)), Flag(args, 10), intervall, M(args(8)), tab, Flag(args, 11)),
            engine.BerechneLineareVerzinsung(D(args(1)), D(args(2)), CDec(N(args(3))), CDec(N(args(4))), Opt(args(5)), Opt(args(6)), Flag(args, 10), intervall, M(args(8)), tab, Flag(args, 11)))
        Console.WriteLine(Zeile(r))
        ' Breakdown lines are indented by two spaces beneath the total line.
        For Each teil In r.Teilergebnisse
            Console.WriteLine("  " & Zeile(teil))
        Next
        Return 0
    End Function

    <Command("zins-tageszins", "<datum> <betrag> <satz> <min|-> <max|-> <Jahr|Monat|Tag> <methode> [tag=satz,...]  interest of one day (Decimal engine)")>
    Public Function Tageszins(args As String()) As Integer
        Need(args, 7, "zins-tageszins 01.03.2024 10000 3.6 - - Jahr zmEurozinsmethode [01.01.2024=1,...]")
        Dim intervall = DirectCast([Enum].Parse(GetType(Zinsintervall), args(5), True), Zinsintervall)
        ' No "-" placeholder is recognised here; any eighth argument is parsed as a table.
        Dim tab As List(Of SonderzinsEintrag) = If(args.Length > 7, Tabelle(args(7)), Nothing)
        Console.WriteLine("Tageszins: " & Factory.GetZinsberechnerAlternative().BerechneTageszins(D(args(0)), CDec(N(args(1))), CDec(N(args(2))), Opt(args(3)), Opt(args(4)), intervall, M(args(6)), tab).ToString(Inv))
        Return 0
    End Function

    <Command("zins-runden", "<wert> [stellen] [rmMathematisch|rmKaufmaennisch|rm10Cent]  round an amount (IRundung)")>
    Public Function Runden(args As String()) As Integer
        Need(args, 1, "zins-runden 2.675 2 rmKaufmaennisch")
        Dim runder = Factory.GetRundungsrechner()
        ' With a digit count, the three-argument Runde is used, defaulting to rmKaufmaennisch;
        ' without one, the one-argument overload is used. CByte limits the count to 0–255.
        Dim wert = If(args.Length > 1, runder.Runde(N(args(0)), CByte(args(1)), If(args.Length > 2, CType([Enum].Parse(GetType(TRundungsmethode), args(2), True), TRundungsmethode), TRundungsmethode.rmKaufmaennisch)), runder.Runde(N(args(0))))
        Console.WriteLine(wert.ToString(Inv))
        Return 0
    End Function

    <Command("zins-grenzen", "<wert> <min> <max>  Utils.Between and Utils.Range")>
    Public Function Grenzen(args As String()) As Integer
        Need(args, 3, "zins-grenzen 12 0 10")
        ' Arguments are value, min, max, each converted with CInt.
        Console.WriteLine("Between: " & Utils.Between(CInt(args(0)), CInt(args(1)), CInt(args(2))) & ", Range: " & Utils.Range(CInt(args(0)), CInt(args(1)), CInt(args(2))))
        Return 0
    End Function

    Private Function D(s As String) As Date
        Return Date.Parse(s, De)
    End Function

    Private Function N(s As String) As Double
        ' The default style allows thousands separators, so a German "3,6" reads as 36; inputs
        ' must use the dot.
        Return Double.Parse(s, Inv)
    End Function

    Private Function F(x As Double) As String
        ' Two to six decimals: 3.6 prints "3.60", 1.23456789 prints "1.234568".
        Return x.ToString("0.00####", Inv)
    End Function

    Private Function Opt(s As String) As Decimal?
        ' Without the CType, VB would type the If as Decimal and turn Nothing into 0 instead of
        ' "no value".
        Return If(s = "-", CType(Nothing, Decimal?), CDec(N(s)))
    End Function

    Private Function Flag(args As String(), i As Integer) As Boolean
        ' Only "1", "true" or "ja" (any case) count as set; "0", other words and a missing
        ' position all give False.
        Return args.Length > i AndAlso (args(i) = "1" OrElse args(i).Equals("true", StringComparison.OrdinalIgnoreCase) OrElse args(i).Equals("ja", StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function M(s As String) As TZinsmethode
        ' Enum.Parse ignores case and also accepts a numeric string.
        Return DirectCast([Enum].Parse(GetType(TZinsmethode), s, True), TZinsmethode)
    End Function

    Private Function Z(s As String) As TZeitraum
        Return DirectCast([Enum].Parse(GetType(TZeitraum), s, True), TZeitraum)
    End Function

    ''' <summary>"01.01.2024=3.62,01.03.2024=4" -> SonderzinsEintrag rows.</summary>
    Private Function Tabelle(s As String) As List(Of SonderzinsEintrag)
        ' Commas separate entries and "=" splits date from rate; an entry without "=" throws on
        ' index 1, and an empty string fails in D.
        Return s.Split(","c).Select(Function(e) New SonderzinsEintrag(D(e.Split("="c)(0)), N(e.Split("="c)(1)))).ToList()
    End Function

    Private Sub Show(r As Zinsergebnis)
        ' Total line first, then one line per sub-period with its own dates, days and rate.
        Console.WriteLine("Ergebnis: " & F(r.Ergebnis) & ", Zinstage: " & r.Zinstage & ", Tageszins: " & F(r.Tageszins) & ", Zinssatz: " & F(r.Zinssatz))
        For Each teil In r.Teilergebnisse
            ' In custom date formats "." is literal, so the separator does not depend on the
            ' current culture.
            Console.WriteLine("  " & teil.Zeitintervall.Key.ToString("dd.MM.yyyy") & "-" & teil.Zeitintervall.Value.ToString("dd.MM.yyyy") & ": " & F(teil.Ergebnis) & " (" & teil.Zinstage & " Tage zu " & F(teil.Zinssatz) & ")")
        Next
    End Sub

    Private Function Zeile(r As ZinsergebnisAlternative) As String
        ' Inv keeps Decimal values printed with a dot.
        Return String.Format(Inv, "{0:dd.MM.yyyy}-{1:dd.MM.yyyy}: Zinsbetrag {2}, Zinstage {3}, Zinssatz {4} (roh {5}), Tageszins {6}", r.StartDate, r.EndDate, r.Zinsbetrag, r.Zinstage, r.Zinssatz, r.ZinssatzRaw, r.Tageszins)
    End Function
End Module
