' Builds a litigation cost sheet (Kostensatz) from command-line arguments and prints or changes
' it. Every sheet command first goes through NewSheet, which picks the sheet class by law field,
' applies the options to Basis and to the active instances, and sets the Streitwert last.
' risk-sheet prints the stages by reading named properties through Lines, and risk-quotes prints
' the sheet's quota table. risk-set walks a dotted property path and sets one value. It snapshots
' every value-type property of the sheet's notifying objects before and after the change, and
' prints the differences in the order their PropertyChanged events arrived. risk-vat shows runtime
' parameter 2 next to the VAT rate a new sheet starts with.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports galvolin.common.ramain
Imports Selvolio.Kostenrisiko

''' <summary>Commands of 040_SelvolioKostenrisiko: litigation cost risk (fees per stage, totals, quota/break-even table, revising one input).</summary>
Public Module Cmd040

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Shared usage text of the three sheet commands. NewSheet parses each of these options and
    ''' skips any token it does not know.
    ''' </summary>
    Private Const Optionen As String = "[--instanzen 0,1,2,3] [--einigung <mehrwert>] [--mandanten n] [--gegner n] [--gegner-ra n] [--pkh] [--zusatz] [--weitere <betrag>] [--ust <satz>]"

    <Command("risk-sheet", "<zivil|arbeit|familie> <streitwert> " & Optionen & "  cost sheet per stage (0 = out of court)")>
    Public Function Sheet(args As String()) As Integer
        ' NewSheet reads args(0) and args(1) without checking them, so the law field and the
        ' Streitwert must both be present.
        Need(args, 2, "risk-sheet zivil 10000 --instanzen 1,2 --einigung 2000")
        PrintSheet(NewSheet(args))
        Return 0
    End Function

    <Command("risk-quotes", "<zivil|arbeit|familie> <streitwert> [--quotelung n] [--klageforderung <betrag>] " & Optionen & "  quota table with break-even rows")>
    Public Function Quotes(args As String()) As Integer
        Need(args, 2, "risk-quotes zivil 10000 --quotelung 4")
        Dim k = NewSheet(args)
        Dim q = k.Quotentabelle
        ' Array.IndexOf gives -1 for a missing flag. The test n > 0 also ignores position 0, which
        ' always holds the law field.
        Dim n = Array.IndexOf(args, "--quotelung")
        ' NewSheet skips this option and its value, so only this command reads it. It is applied
        ' to the table after the sheet is fully built.
        If n > 0 Then q.Quotelung = Integer.Parse(args(n + 1), Inv)
        n = Array.IndexOf(args, "--klageforderung")
        If n > 0 Then
            q.AlternativeKlageforderung = Decimal.Parse(args(n + 1), Inv)
            ' The alternative amount and the cleared flag are always set together, so the two
            ' never disagree after this option.
            q.StreitwertIstKlageforderung = False
        End If
        ' The break-even quotes are printed to four decimals in invariant culture, so the decimal
        ' separator is always ".".
        Console.WriteLine("Quotelung " & q.Quotelung & ", Break-even: 1. " & q.BreakEvenQuoteErsteInstanz.ToString("0.0000", Inv) & "  2. " & q.BreakEvenQuoteZweiteInstanz.ToString("0.0000", Inv) & "  3. " & q.BreakEvenQuoteDritteInstanz.ToString("0.0000", Inv))
        Console.WriteLine("Quote     1.Klaeger   1.Gegner  2.Klaeger   2.Gegner  3.Klaeger   3.Gegner")
        For Each e In q.Eintraege
            ' The six amounts follow the header's column order, each padded to 11 characters;
            ' 1234.5 prints as "    1234.50".
            Console.WriteLine(e.Quote.ToString("0.0000", Inv) & String.Join("", {e.ErsteInstanzKlaeger, e.ErsteInstanzGegner, e.ZweiteInstanzKlaeger, e.ZweiteInstanzGegner, e.DritteInstanzKlaeger, e.DritteInstanzGegner}.Select(Function(v) v.ToString("0.00", Inv).PadLeft(11))) & If(e.IsBreakEvenQuote, "  break-even", ""))
        Next
        Return 0
    End Function

    <Command("risk-set", "<zivil|arbeit|familie> <streitwert> <Objekt.Eigenschaft> <wert> " & Optionen & "  revise one input of a sheet, print the lines that changed")>
    Public Function Revise(args As String()) As Integer
        Need(args, 4, "risk-set zivil 10000 Basis.AnzahlGegnerischeRA 2")
        ' The path and the value are cut out so NewSheet still finds the law field and the
        ' Streitwert at positions 0 and 1; "zivil 10000 Basis.AnzahlGegnerischeRA 2 --pkh" becomes
        ' "zivil 10000 --pkh".
        Dim k = NewSheet(args.Take(2).Concat(args.Skip(4)).ToArray())
        Dim teile = args(2).Split("."c)
        ' A one-part name is a property of KostensatzDaten itself. Otherwise every part but the
        ' last is fetched through CallByName; "Basis.AnzahlGegnerischeRA" walks to Basis and sets
        ' AnzahlGegnerischeRA on it.
        Dim ziel = If(teile.Length = 1, k.KostensatzDaten, Walk(k.KostensatzDaten, teile.Take(teile.Length - 1)))
        Dim prop = ziel.GetType().GetProperty(teile.Last())
        ' The "before" values are taken before any handler is attached and before the set, under
        ' keys such as "Basis.Streitwert".
        Dim alt = Snapshot(k.KostensatzDaten, "")
        Dim quellen = Notifiers(k.KostensatzDaten, "")
        ' This reverses the path map so the handler can turn a sender into its path prefix. The
        ' root has the prefix "", so its properties appear without one. Each notifying object must
        ' be reachable by only one path, because ToDictionary rejects a duplicate key.
        Dim pfad = quellen.ToDictionary(Function(p) DirectCast(p.Value, Object), Function(p) p.Key)
        Dim reihenfolge As New List(Of String)
        ' Records each changed property's full path once, in the order of its first notification.
        ' A sender that Notifiers did not find has no entry in pfad.
        Dim merke As PropertyChangedEventHandler = Sub(s, e) If Not reihenfolge.Contains(pfad(s) & e.PropertyName) Then reihenfolge.Add(pfad(s) & e.PropertyName)
        For Each n In quellen.Values
            AddHandler n.PropertyChanged, merke
        Next
        ' Enums are parsed by member name (case-sensitive). Everything else goes through
        ' Convert.ChangeType in invariant culture, so a decimal is written as "1500.50".
        Dim wert As Object = If(prop.PropertyType.IsEnum, [Enum].Parse(prop.PropertyType, args(3)), Convert.ChangeType(args(3), prop.PropertyType, Inv))
        prop.SetValue(ziel, wert)
        ' Reads the value back. If the setter kept or adjusted a different value, the command
        ' reports the value that stayed and lists no changes.
        If Not Equals(prop.GetValue(ziel), wert) Then
            Console.WriteLine("refused: " & args(2) & " stays " & Text(prop.GetValue(ziel)))
            Return 0
        End If
        Dim neu = Snapshot(k.KostensatzDaten, "")
        ' The edited path is moved to the front, so it is listed first even when its own event
        ' came later or never came.
        reihenfolge.Remove(args(2))
        reihenfolge.Insert(0, args(2))
        For Each key In reihenfolge
            ' Only keys present in the snapshots are compared. A change that raised no event, or a
            ' property of reference type such as a string, is never printed.
            If neu.ContainsKey(key) AndAlso alt(key) <> neu(key) Then Console.WriteLine(key & ": " & alt(key) & " -> " & neu(key))
        Next
        Return 0
    End Function

    <Command("risk-vat", "VAT rate of a new sheet: runtime parameter 2 (RADatDollarEx), 19 when unreadable")>
    Public Function Vat(args As String()) As Integer
        Dim s = ""
        ' RADatDollarEx fills s through its ByRef argument. The text and the return code are both
        ' printed.
        Dim rc = RARuntime.Instance.RADatDollarEx(2, s)
        Console.WriteLine("Parameter 2: '" & s & "' (rc " & rc & ")")
        ' A fresh sheet is created only to read the VAT rate it starts with.
        Console.WriteLine("Basis.Umsatzsteuersatz: " & New ZivilrechtKostensatz().Basis.Umsatzsteuersatz.ToString(Inv))
        Return 0
    End Function

    ''' <summary>A new sheet of the chosen law field, with the command's inputs set as a user enters them.</summary>
    Private Function NewSheet(args As String()) As Kostensatz
        Dim k As Kostensatz
        Select Case args(0).ToLowerInvariant()
            Case "zivil" : k = New ZivilrechtKostensatz()
            Case "arbeit" : k = New ArbeitsrechtKostensatz()
            Case "familie" : k = New FamilienrechtKostensatz()
            Case Else : Throw New ArgumentException("zivil, arbeit or familie: " & args(0))
        End Select
        Dim b = k.Basis
        ' Options begin at index 2. Each option that takes a value advances i once more, so that
        ' value is never matched as an option name.
        Dim i = 2
        Dim mehrwert = 0D
        Dim pkh = False, zusatz = False
        Dim weitere = 0D
        While i < args.Length
            Select Case args(i)
                Case "--instanzen"
                    i += 1
                    Dim stufen = args(i).Split(","c)
                    ' Each stage that is listed is switched on and each one missing is switched
                    ' off: "--instanzen 1,2" turns off stage 0 and stage 3. Without the option,
                    ' the sheet's own defaults stay.
                    b.MitAussergerichtlichenKosten = stufen.Contains("0")
                    b.MitErsterInstanz = stufen.Contains("1")
                    b.MitZweiterInstanz = stufen.Contains("2")
                    b.MitDritterInstanz = stufen.Contains("3")
                ' The surplus value (Mehrwert) is only kept here and is handed to the instances
                ' after the loop.
                Case "--einigung" : i += 1 : b.MitEinigung = True : mehrwert = Decimal.Parse(args(i), Inv)
                Case "--mandanten" : i += 1 : b.AnzahlMandanten = Integer.Parse(args(i), Inv)
                Case "--gegner" : i += 1 : b.AnzahlGegner = Integer.Parse(args(i), Inv)
                Case "--gegner-ra" : i += 1 : b.AnzahlGegnerischeRA = Integer.Parse(args(i), Inv)
                Case "--ust" : i += 1 : b.Umsatzsteuersatz = Decimal.Parse(args(i), Inv)
                Case "--weitere" : i += 1 : weitere = Decimal.Parse(args(i), Inv)
                Case "--pkh" : pkh = True
                Case "--zusatz" : zusatz = True
                ' The values of risk-quotes' own options are skipped here, so that command can
                ' share this parser.
                Case "--quotelung", "--klageforderung" : i += 1
            End Select
            i += 1
        End While
        ' The Streitwert is set only after every switch and count is set.
        b.Streitwert = Decimal.Parse(args(1), Inv)
        ' Only instances that report Aktiv after the switches and the Streitwert are set receive
        ' the surplus value, PKH, the additional fee and further costs.
        For Each inst In {k.ErsteInstanz, k.ZweiteInstanz, k.DritteInstanz}.Where(Function(x) x.Aktiv)
            inst.Vergleichsmehrwertbetrag = mehrwert
            inst.MitPkh = pkh
            inst.MitZusatzgebuehr = zusatz
            inst.WeitereKosten = weitere
        Next
        Return k
    End Function

    Private Sub PrintSheet(k As Kostensatz)
        Dim b = k.Basis
        Console.WriteLine(k.GetType().Name & ": Streitwert " & b.Streitwert.ToString("0.00", Inv) & ", " & b.Grundlage.ToString() & "/" & b.GerichtskostenBasis.ToString() & ", USt " & b.Umsatzsteuersatz.ToString(Inv) & " %")
        If k.Aussergerichtlich.Aktiv Then Lines("Aussergerichtlich", k.Aussergerichtlich, "Geschaeftsgebuehr", "Einigungsgebuehr", "Auslagen", "Umsatzsteuer", "Summe")
        Dim nr = 0
        For Each inst In {k.ErsteInstanz, k.ZweiteInstanz, k.DritteInstanz}
            ' The counter advances before the inactive check, so the second instance is labelled
            ' "2." even when the first is off.
            nr += 1
            If Not inst.Aktiv Then Continue For
            Console.WriteLine(nr & ". Instanz: Streitwert " & inst.Streitwert.ToString("0.00", Inv) & If(inst.MitEinigungsgebuehr, ", Einigung (Mehrwert " & inst.Vergleichsmehrwertbetrag.ToString("0.00", Inv) & ")", "") & If(inst.MitPkh, ", PKH", ""))
            For Each seite In {Tuple.Create("Vertretung", inst.Vertretung, inst.MitEigenenAnwaltskosten), Tuple.Create("Gegner", inst.Gegner, inst.MitGegnerAnwaltskosten)}
                ' Each side is printed only when its own flag is set. Its figures are read by name
                ' through Lines.
                If seite.Item3 Then Lines("  " & seite.Item1, seite.Item2, "Verfahrensgebuehr", "DifferenzVerfahrensgebuehr", "Terminsgebuehr", "Einigungsgebuehr", "DifferenzEinigungsgebuehr", "Zusatzgebuehr", "AnrechenbareGebuehr", "Auslagen", "Umsatzsteuer", "Summe")
            Next
            Lines("  Instanz", inst, "Gerichtskosten", "WeitereKosten", "Summe", "KumulierteSumme")
        Next
        Console.WriteLine("Gesamtsumme: " & k.KostensatzDaten.Gesamtsumme.ToString("0.00", Inv))
    End Sub

    Private Sub Lines(titel As String, daten As Object, ParamArray namen As String())
        ' Each name is read by late binding and converted with CDec, so every name must be a
        ' property that holds a number.
        Console.WriteLine(titel & ": " & String.Join(", ", namen.Select(Function(n) n & " " & CDec(CallByName(daten, n, CallType.Get)).ToString("0.00", Inv))))
    End Sub

    Private Function Walk(o As Object, teile As IEnumerable(Of String)) As Object
        For Each t In teile
            ' Follows the getters in order and returns the last object reached.
            o = CallByName(o, t, CallType.Get)
        Next
        Return o
    End Function

    ''' <summary>The sheet's data objects by path (Basis, ErsteInstanz.Gegner, ...).</summary>
    Private Function Notifiers(o As INotifyPropertyChanged, pfad As String) As Dictionary(Of String, INotifyPropertyChanged)
        ' Starts with the object itself under its prefix, then recurses into every property whose
        ' type implements INotifyPropertyChanged: "" leads to "ErsteInstanz.", which leads to
        ' "ErsteInstanz.Gegner.".
        Dim result As New Dictionary(Of String, INotifyPropertyChanged) From {{pfad, o}}
        For Each p In o.GetType().GetProperties().Where(Function(x) GetType(INotifyPropertyChanged).IsAssignableFrom(x.PropertyType))
            For Each kv In Notifiers(DirectCast(p.GetValue(o), INotifyPropertyChanged), pfad & p.Name & ".")
                ' If a nested call yields a key that is already present, the later value replaces
                ' it.
                result(kv.Key) = kv.Value
            Next
        Next
        Return result
    End Function

    Private Function Snapshot(o As INotifyPropertyChanged, pfad As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For Each n In Notifiers(o, pfad)
            ' Only value-type properties are recorded; the key is the path prefix plus the
            ' property name, for example "Basis." plus "Streitwert".
            For Each p In n.Value.GetType().GetProperties().Where(Function(x) x.PropertyType.IsValueType)
                result(n.Key & p.Name) = Text(p.GetValue(n.Value))
            Next
        Next
        Return result
    End Function

    Private Function Text(v As Object) As String
        ' Decimals keep two to four places, so 1234.5 becomes "1234.50" and 0.123456 becomes
        ' "0.1235". Other values use invariant culture.
        Return If(TypeOf v Is Decimal, CDec(v).ToString("0.00##", Inv), Convert.ToString(v, Inv))
    End Function
End Module
