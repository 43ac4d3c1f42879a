' Commands over the statutory fee tables: the single fee for a disputed value, the values where a
' table steps up, the conversion of a fee kind to its basic kind, and the VAT rate from the
' runtime's settings. ParseBasis turns a name into a value of one of several enums, and the
' calculator overload is then picked from that enum. Only RaGebuehrengrundlage is called with the
' legal-aid flag.
Imports System.Globalization
Imports System.IO
Imports Selvolio.Fees.Common.Gebuehren
Imports Selvolio.Fees.Common.Vat

''' <summary>Commands of 039_SelvolioFeesCommonGebuehren: statutory fee tables (RVG, GKG, GNotKG), step thresholds, fee kinds, VAT rate.</summary>
Public Module Cmd039

    ''' <summary>
    ''' Invariant culture, so "1200.50" parses and amounts print with '.' as the decimal separator.
    ''' </summary>
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    <Command("fee-gebuehr", "<value> <basis> [pkh]  single (1.0) fee for a disputed value; basis Rvg2004|Rvg2013|Rvg2021 (pkh: legal aid), Rvg2013Pkh..., Gkg2004|Gkg2013|Gkg2021, GNotKG2013|GNotKG2021, None")>
    Public Function Gebuehr(args As String()) As Integer
        Need(args, 2, "fee-gebuehr 1200 Rvg2021 [pkh]")
        Dim streitwert = Decimal.Parse(args(0), Inv)
        Dim basis = ParseBasis(args(1))
        Dim rechner As New Gebuehrenrechner()
        ' basis is typed Object, so the overload is resolved at run time from the enum's actual
        ' type. The pkh flag goes only to the RaGebuehrengrundlage call.
        Dim result As Decimal = If(TypeOf basis Is RaGebuehrengrundlage, rechner.GetGebuehr(streitwert, basis, IsPkh(args)), rechner.GetGebuehr(streitwert, basis))
        Console.WriteLine("Gebuehr " & args(1) & If(IsPkh(args), " (PKH)", "") & " fuer " & streitwert.ToString(Inv) & ": " & result.ToString("0.00", Inv) & " EUR")
        Return 0
    End Function

    <Command("fee-steps", "<basis> [pkh]  disputed values at which the fee of a table steps up")>
    Public Function Steps(args As String()) As Integer
        Need(args, 1, "fee-steps Rvg2021 [pkh]")
        Dim basis = ParseBasis(args(0))
        Dim rechner As New Gebuehrenrechner()
        ' The same dispatch as in fee-gebuehr: the pkh flag reaches only the RaGebuehrengrundlage
        ' overload.
        Dim werte As IEnumerable(Of Decimal) = If(TypeOf basis Is RaGebuehrengrundlage, rechner.GetSchwellwerte(basis, IsPkh(args)), rechner.GetSchwellwerte(basis))
        Console.WriteLine(werte.Count() & " Schwellwerte: " & String.Join(", ", werte.Select(Function(w) w.ToString("0.##", Inv))))
        Return 0
    End Function

    <Command("fee-kind", "<Gebuehrenart>  fee kind of a table (Rvg, RvgPkh, Gkg, GNotKG, None)")>
    Public Function Kind(args As String()) As Integer
        Need(args, 1, "fee-kind Rvg2013Pkh")
        ' Enum.Parse is case-sensitive here, and an unknown name throws ArgumentException.
        Dim art = DirectCast([Enum].Parse(GetType(Gebuehrenart), args(0)), Gebuehrenart)
        Console.WriteLine(art.ToString() & " -> " & Converter.AsGrundGebuehrenart(art).ToString())
        Return 0
    End Function

    <Command("fee-vat", "[data-dir]  VAT rate in percent: parameter 2 of the parameter file (datum) read by the runtime, 19 when it can't be read")>
    Public Function Vat(args As String()) As Integer
        ' An explicit data folder replaces the default under the base directory; the command
        ' returns 1 if the runtime does not start.
        If Not SetupSuite(If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))) Then Return 1
        Console.WriteLine("MwSt: " & VatProvider.GetVatInPercentFromSettings().ToString(Inv) & " %")
        Return 0
    End Function

    ''' <summary>The basis enum a name belongs to, as the fee calculator's overloads take them; None and numbers stay a Gebuehrenart.</summary>
    Private Function ParseBasis(name As String) As Object
        ' The first enum type that defines the name wins. "None" is skipped so it stays a
        ' Gebuehrenart. IsDefined matches names only, so "5" falls through to Enum.Parse below,
        ' which accepts numbers.
        For Each t In {GetType(Gerichtskostengrundlage), GetType(NotarGebuehrengrundlage), GetType(RaGebuehrengrundlage), GetType(RaGebuehrengrundlagePkh)}
            If name <> "None" AndAlso [Enum].IsDefined(t, name) Then Return [Enum].Parse(t, name)
        Next
        Return [Enum].Parse(GetType(Gebuehrenart), name)
    End Function

    Private Function IsPkh(args As String()) As Boolean
        ' The pkh flag may appear anywhere and in any case, e.g. "PKH".
        Return args.Any(Function(a) a.Equals("pkh", StringComparison.OrdinalIgnoreCase))
    End Function
End Module
