' Builds the display rows (UiRow) of a claim-account view: a header, booking, cost, text, info,
' payment and interest rows, plus a container for balance lists. BaseFormatter holds the currency
' symbol and ZV settings, and it supplies the shared title, payment-allocation and interest-line
' logic and the mapping from booking to row type. AlternativFormatter implements IUiRowFormatter
' on top of it with a nine-column layout. The three "II" subclasses hide the separate designation
' row and put its text in front of the next booking row's text column, so a caller must render a
' designation before the bookings that belong to it. SaldenView only holds row lists, a filter and
' a 13-month payment-balance window for the caller to fill.
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Extensions

Namespace Foko.UI

    Friend Class KostenGetrenntFormatterII
        Inherits KostenGetrenntFormatter
        ''' <summary>
        ''' Holds a designation between a RenderForderungsbezeichnung call and the next
        ''' RenderBuchung call; Nothing or empty means there is nothing pending.
        ''' </summary>
        Private _lastForderungsbezeichnung As String
        Public Sub New(stammdaten As ClsFokoStammdaten)
            MyBase.New(stammdaten)
        End Sub

        ''' <summary>
        ''' Returns the base row with Visible set to False, so the designation appears only through
        ''' the next booking row; the base row must not be Nothing or the property set fails.
        ''' </summary>
        Public Overrides Function RenderForderungsbezeichnung(recalcState As FokoRecalcState, forderungsbezeichnung As String) As Selvolio.ZV.UI.UiRow
            ' Stored as passed in; unlike the two sibling classes, RemoveNonBreakingWhiteSpace is
            ' not applied here.
            _lastForderungsbezeichnung = forderungsbezeichnung
            Dim f = MyBase.RenderForderungsbezeichnung(recalcState, forderungsbezeichnung)
            f.Visible = False
            Return f
        End Function

        ''' <summary>
        ''' Adds the pending designation to the base booking row; if a second designation arrives
        ''' before any booking, only the later one is kept.
        ''' </summary>
        Public Overrides Function RenderBuchung(recalcState As FokoRecalcState, lfdDatum As Boolean, einzelkostenSchuldner As ColFokoEinzelkostenSchuldner, buchung As ClsFokoBuchung) As Selvolio.ZV.UI.UiRow
            Dim f = MyBase.RenderBuchung(recalcState, lfdDatum, einzelkostenSchuldner, buchung)
            If Not String.IsNullOrEmpty(_lastForderungsbezeichnung) Then
                ' Column 3 is the Buchungstext column; with designation "A" and booking text "B"
                ' the cell becomes "A", a newline, then "B", after the designation has passed
                ' through ReplaceDatesWithFourDigitYear.
                f.Columns(3).Value = String.Format("{0}{1}{2}", _lastForderungsbezeichnung.ReplaceDatesWithFourDigitYear(), vbNewLine, f.Columns(3).Value)
                ' Clearing it here means only the first booking after a designation gets the
                ' prefix; later bookings keep their plain text.
                _lastForderungsbezeichnung = Nothing
            End If
            Return f
        End Function
    End Class

    Friend Class AlternativFormatterII
        Inherits AlternativFormatter
        Private _lastForderungsbezeichnung As String
        Public Sub New(stammdaten As ClsFokoStammdaten)
            MyBase.New(stammdaten)
        End Sub

        ''' <summary>
        ''' Same hide-and-carry pairing as KostenGetrenntFormatterII, but the designation is stored
        ''' with non-breaking white space removed.
        ''' </summary>
        Public Overrides Function RenderForderungsbezeichnung(recalcState As FokoRecalcState, forderungsbezeichnung As String) As Selvolio.ZV.UI.UiRow
            _lastForderungsbezeichnung = forderungsbezeichnung.RemoveNonBreakingWhiteSpace()
            Dim f = MyBase.RenderForderungsbezeichnung(recalcState, forderungsbezeichnung)
            f.Visible = False
            Return f
        End Function

        Public Overrides Function RenderBuchung(recalcState As FokoRecalcState, lfdDatum As Boolean, einzelkostenSchuldner As ColFokoEinzelkostenSchuldner, buchung As ClsFokoBuchung) As Selvolio.ZV.UI.UiRow
            Dim f = MyBase.RenderBuchung(recalcState, lfdDatum, einzelkostenSchuldner, buchung)
            ' Empty or Nothing leaves the base row's column 3 unchanged.
            If Not String.IsNullOrEmpty(_lastForderungsbezeichnung) Then
                f.Columns(3).Value = String.Format("{0}{1}{2}", _lastForderungsbezeichnung.ReplaceDatesWithFourDigitYear(), vbNewLine, f.Columns(3).Value)
                _lastForderungsbezeichnung = Nothing
            End If
            Return f
        End Function
    End Class

    Friend Class DefaultFormatterII
        Inherits DefaultFormatter
        Private _lastForderungsbezeichnung As String
        Public Sub New(stammdaten As ClsFokoStammdaten)
            MyBase.New(stammdaten)
        End Sub

        ''' <summary>
        ''' Same hide-and-carry pairing over DefaultFormatter; the stored text is stripped of
        ''' non-breaking white space first.
        ''' </summary>
        Public Overrides Function RenderForderungsbezeichnung(recalcState As FokoRecalcState, forderungsbezeichnung As String) As Selvolio.ZV.UI.UiRow
            _lastForderungsbezeichnung = forderungsbezeichnung.RemoveNonBreakingWhiteSpace()
            Dim f = MyBase.RenderForderungsbezeichnung(recalcState, forderungsbezeichnung)
            f.Visible = False
            Return f
        End Function

        Public Overrides Function RenderBuchung(recalcState As FokoRecalcState, lfdDatum As Boolean, einzelkostenSchuldner As ColFokoEinzelkostenSchuldner, buchung As ClsFokoBuchung) As Selvolio.ZV.UI.UiRow
            Dim f = MyBase.RenderBuchung(recalcState, lfdDatum, einzelkostenSchuldner, buchung)
            ' Prefix is applied once and then cleared, as in the other two "II" formatters.
            If Not String.IsNullOrEmpty(_lastForderungsbezeichnung) Then
                f.Columns(3).Value = String.Format("{0}{1}{2}", _lastForderungsbezeichnung.ReplaceDatesWithFourDigitYear(), vbNewLine, f.Columns(3).Value)
                _lastForderungsbezeichnung = Nothing
            End If
            Return f
        End Function
    End Class

    ''' <summary>
    ''' Marked Obsolete with the error flag set to True, so any reference to this class fails to
    ''' compile.
    ''' </summary>
    <Obsolete("Should not be used (26.10.2017)", True)> _
    Public Class GrdColumn

        Public Property Value() As Object

        Public Property TextAlign() As HorizontalAlignment

        Public Property Index() As Integer

        Public Property [ReadOnly]() As Boolean

        Public Property Hidden() As Boolean

        Public Sub New(value As Object, ByVal index As Integer)
            Me.New(value, index, HorizontalAlignment.Left)
        End Sub

        ''' <summary>
        ''' The two-argument constructor delegates here with Left alignment; ReadOnly and Hidden
        ''' both start as False.
        ''' </summary>
        Public Sub New(value As Object, ByVal index As Integer, ByVal textAlign As HorizontalAlignment)
            Me.Value = value
            Me.TextAlign = textAlign
            Me.[ReadOnly] = False
            Me.Hidden = False
        End Sub

        ''' <summary>
        ''' A Nothing value renders as an empty string instead of throwing.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.Value IsNot Nothing Then
                Return Me.Value.ToString()
            End If
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Holds the rows of a balance view: the account rows, totals and statistics lists are created
    ''' empty and filled by the caller through the returned IList references.
    ''' </summary>
    Public Class SaldenView
        Public ReadOnly Property Filter() As FokoSaldenFilter
        Public Property Title() As String

        Private ReadOnly _fokos As IList(Of Selvolio.ZV.UI.UiRow) = New List(Of Selvolio.ZV.UI.UiRow)()
        Public ReadOnly Property Fokos() As IList(Of Selvolio.ZV.UI.UiRow)
            Get
                Return _fokos
            End Get
        End Property

        Private ReadOnly _summen As IList(Of Selvolio.ZV.UI.UiRow) = New List(Of Selvolio.ZV.UI.UiRow)()
        Public ReadOnly Property Summen() As IList(Of Selvolio.ZV.UI.UiRow)
            Get
                Return _summen
            End Get
        End Property
        Public ReadOnly Property Hebungen() As selvolio.zv.Salden.Zahlungssalden


        Private ReadOnly _statistics As IList(Of Selvolio.ZV.UI.UiRow) = New List(Of Selvolio.ZV.UI.UiRow)()
        Public ReadOnly Property Statistics() As IList(Of Selvolio.ZV.UI.UiRow)
            Get
                Return _statistics
            End Get
        End Property

        ''' <summary>
        ''' Filter and Hebungen are read-only auto properties, so they can only be assigned here.
        ''' </summary>
        Public Sub New(berechnungsDatum As DateTime, filter As FokoSaldenFilter)
            Me.Filter = filter
            ' Normalises the calculation date to the first of its month so that each generated
            ' month starts on day 1.
            Dim bDate As New DateTime(berechnungsDatum.Year, berechnungsDatum.Month, 1)
            ' Range(-11, 13) yields offsets -11 through +1; for a calculation date in mid-March
            ' this gives the first days of April of the previous year through April of the same
            ' year, 13 months in all.
            Me.Hebungen = New selvolio.zv.Salden.Zahlungssalden(Enumerable.Range(-11, 13).
                                                               [Select](Function(i) bDate.AddMonths(i)))
        End Sub

        ''' <summary>
        ''' Returns Title, or an empty string when Title is Nothing or empty.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Not String.IsNullOrEmpty(Title) Then
                Return Title
            End If
            Return ""
        End Function
    End Class


    ''' <summary>
    ''' Renders the nine-column account layout: blank, date, amount, text, two blanks, costs, blank,
    ''' main claim (HF); shorter rows fill only the leading columns.
    ''' </summary>
    Friend Class AlternativFormatter
        Inherits BaseFormatter
        Implements IUiRowFormatter
        ''' <summary>
        ''' Column positions used in this layout; BUCHUNGSTEXT_IDX is Protected, so derived
        ''' formatters can address the text column.
        ''' </summary>
        Private Const DATUM_IDX As Integer = 1
        Private Const BETRAG_IDX As Integer = 2
        Protected Const BUCHUNGSTEXT_IDX As Integer = 3
        Private Const KOSTEN_IDX As Integer = 6
        Private Const HF_IDX As Integer = 8

        Public Sub New(stammdaten As ClsFokoStammdaten)
            MyBase.New(stammdaten)
        End Sub

        Public Function RenderTitle(foko As Forderungskonto, recalcDate As Date) As String Implements IUiRowFormatter.RenderTitle
            Return MyBase.RenderTitle(foko, recalcDate)
        End Function

        ''' <summary>
        ''' Header captions for all nine columns; the amount caption carries the currency symbol,
        ''' e.g. "Betrag" followed by the symbol, and column 5 holds a single non-breaking space
        ''' rather than an empty string.
        ''' </summary>
        Public Function RenderHeader() As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderHeader
            Dim config = selvolio.zv.Core.Configuration.Instance
            Dim currency = Währungssymbol
            Return New Selvolio.ZV.UI.UiRow(Selvolio.ZV.UI.ViewModel.RowTypeFoko.Header, Selvolio.ZV.UI.RowType.Header,
                New Selvolio.ZV.UI.UiColumn(String.Empty, HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn("Datum", HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn(String.Format("Betrag {0}", currency), HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn("Buchungstext", HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn(String.Empty, HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn(NonBreakingWS & "", HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn("Kosten", HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn(String.Empty, HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn("HF", HorizontalAlignment.Center)
            )
        End Function


        Public Overloads Function RenderZeilenweiseZahlungsverrechnung(betrag As Double, schuldner As Integer, verrechnung As String, schuldnerAusgeben As Boolean) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderZeilenweiseZahlungsverrechnung
            Return MyBase.RenderZeilenweiseZahlungsverrechnung(betrag, schuldner, verrechnung, schuldnerAusgeben)
        End Function

        ''' <summary>
        ''' A four-column row with the booking text in column 3; Tag holds the booking so the row
        ''' can be traced back to it.
        ''' </summary>
        Public Function RenderTextzeile(recalcState As FokoRecalcState, buchung As ClsFokoBuchung) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderTextzeile
            Return New Selvolio.ZV.UI.UiRow(Selvolio.ZV.UI.ViewModel.RowTypeFoko.Buchungstext, Selvolio.ZV.UI.RowType.Text,
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(buchung.Buchungstext, HorizontalAlignment.Left)) With {.Tag = buchung}
        End Function

        ''' <summary>
        ''' Overridable so the "II" formatters can hide this row; non-breaking white space is
        ''' removed from the text, and Tag stays Nothing because no booking is attached.
        ''' </summary>
        Public Overridable Function RenderForderungsbezeichnung(recalcState As FokoRecalcState, forderungsbezeichnung As String) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderForderungsbezeichnung
            Return New Selvolio.ZV.UI.UiRow(Selvolio.ZV.UI.ViewModel.RowTypeFoko.Forderungsbezeichnung,
                                           Selvolio.ZV.UI.RowType.Forderungsbezeichnung,
                                           String.Empty,
                                           String.Empty,
                                           String.Empty,
                                           forderungsbezeichnung.RemoveNonBreakingWhiteSpace()
                                           ) With {.Tag = Nothing}
        End Function

        Public Function RenderInfozeile(buchungstext As String) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderInfozeile
            Return New Selvolio.ZV.UI.UiRow(Selvolio.ZV.UI.ViewModel.RowTypeFoko.Hinweis,
                                           Selvolio.ZV.UI.RowType.Info,
                                           String.Empty,
                                           String.Empty,
                                           String.Empty,
                                           buchungstext
                                           ) With {.Tag = Nothing}
        End Function

        ''' <summary>
        ''' Returns Nothing when either the text or the amount string is null or empty, so callers
        ''' must skip a Nothing result.
        ''' </summary>
        Public Function RenderZahlungsinfo(buchungstext As String, betrag As String) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderZahlungsinfo
            If String.IsNullOrEmpty(buchungstext) Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(betrag) Then
                Return Nothing
            End If

            ' Six columns: text in column 3 and the amount right-aligned in column 5, not in the
            ' amount column 2.
            Return New Selvolio.ZV.UI.UiRow(Selvolio.ZV.UI.ViewModel.RowTypeFoko.Hinweis,
                                           Selvolio.ZV.UI.RowType.UnderlinedInfo,
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(buchungstext, HorizontalAlignment.Left),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(betrag, HorizontalAlignment.Right)
                                           ) With {.Tag = Nothing}
        End Function

        ''' <summary>
        ''' Same shape and Nothing rules as RenderZahlungsinfo, but with the Zahlungssumme row
        ''' types.
        ''' </summary>
        Public Function RenderZahlungssumme(buchungstext As String, betrag As String) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderZahlungssumme
            If String.IsNullOrEmpty(buchungstext) Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(betrag) Then
                Return Nothing
            End If

            Return New Selvolio.ZV.UI.UiRow(Selvolio.ZV.UI.ViewModel.RowTypeFoko.Zahlungssumme,
                                           Selvolio.ZV.UI.RowType.Zahlungssumme,
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(buchungstext, HorizontalAlignment.Left),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(betrag, HorizontalAlignment.Right)
                                           ) With {.Tag = Nothing}
        End Function

        ''' <summary>
        ''' Builds one booking row. Claim-side bookings show date, amount and text; payment-side
        ''' bookings carry a composed re-posting hint in the text column only. The cost and
        ''' main-claim columns are then blanked by booking type.
        ''' </summary>
        Public Overridable Function RenderBuchung(recalcState As FokoRecalcState, lfdDatum As Boolean, einzelkostenSchuldner As ColFokoEinzelkostenSchuldner, buchung As ClsFokoBuchung) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderBuchung
            Dim currency As String = Währungssymbol
            Dim datumsformat As String = "dd.MM.yy"

            Dim datumText As String = String.Empty
            Dim betragIst As String = String.Empty
            Dim textBuilder = New System.Text.StringBuilder()

            ' The running date is shown only when the caller asks for it, a date exists, and the
            ' booking is on the claim side.
            If lfdDatum = True AndAlso recalcState.Datum.HasValue AndAlso buchung.Buchungsart < selvolio.zv.Core.ZvTypes.BuchungsartEnum.ZahlungSchuldner Then
                datumText = recalcState.Datum.Value.ToString(datumsformat)
            End If


            ' Relies on the declaration order of BuchungsartEnum: values below ZahlungSchuldner
            ' are treated as claim-side bookings, and the rest as payments and reductions.
            If buchung.Buchungsart < selvolio.zv.Core.ZvTypes.BuchungsartEnum.ZahlungSchuldner Then
                ' A zero amount leaves the amount column empty; otherwise e.g. 1234.5 gives
                ' "1,234.50" with the current culture's separators.
                If recalcState.Betrag <> 0.0 Then
                    betragIst = recalcState.Betrag.ToString("#,###,##0.00")
                Else
                    betragIst = String.Empty
                End If
                textBuilder.Append(recalcState.Text)
            ElseIf recalcState.Datum.HasValue Then
                ' Zahlungen und Reduzierungen
                If buchung.Storniert Then textBuilder.Append("storniert: ")
                ' Text order is an optional "storniert: " prefix, the date, the fixed hint, the
                ' booking text, then the amount; without a date the text column stays empty.
                textBuilder.Append(recalcState.Datum.Value.ToString(datumsformat) & $"  komb. ZV-Auftrag evtl. ")
                If buchung.Storniert Then
                    ' Removes any "storniert:" already in the recalc text so the prefix is not
                    ' doubled for cancelled bookings.
                    textBuilder.Append(recalcState.Text.Replace("storniert:", String.Empty).Trim())
                Else
                    textBuilder.Append(recalcState.Text.Trim())
                End If
                ' Appends e.g. " von 50.00" followed by a non-breaking space, the currency symbol
                ' and " nachbuchen", keeping the amount and symbol together.
                textBuilder.AppendFormat(" von {0}{1}{2} nachbuchen", recalcState.Betrag.ToString("#,###,##0.00"),
                                         NonBreakingWS, currency)
            End If

            Dim kostenText As String = recalcState.Kosten.ToString("#,###,##0.00")
            Dim hfText As String = recalcState.Hauptforderung.ToString("#,###,##0.00")

            Dim rowType As Selvolio.ZV.UI.RowType = GetRowTypeFromBuchung(buchung)
            Dim rowTypeFoko As Selvolio.ZV.UI.ViewModel.RowTypeFoko = GetRowTypeFokoFromBuchung(buchung)
            ' The row is flagged as tagged whenever the booking has an invoice number.
            Dim tagged As Boolean = Not String.IsNullOrEmpty(buchung.Rechnungsnummer)

            ' The whole composed text, including the two-digit-year date added above, passes
            ' through ReplaceDatesWithFourDigitYear.
            Dim buchungstext = selvolio.zv.Core.SystemExtensions.ReplaceDatesWithFourDigitYear(textBuilder.ToString())

            ' Cost bookings and ZustellungMb blank only HF; Hauptforderung keeps both columns;
            ' interest bookings blank costs; any other type blanks both.
            If buchung.IsKostenbuchung OrElse buchung.Buchungsart = selvolio.zv.Core.ZvTypes.BuchungsartEnum.ZustellungMb Then
                hfText = String.Empty
            ElseIf buchung.Buchungsart <> selvolio.zv.Core.ZvTypes.BuchungsartEnum.Hauptforderung Then 'ZahlungBuchung, ReduzierungBuchung, ErhoehungBuchung
                If buchung.Buchungsart = selvolio.zv.Core.ZvTypes.BuchungsartEnum.Zinsberechnung OrElse
                   buchung.Buchungsart = selvolio.zv.Core.ZvTypes.BuchungsartEnum.VirtuelleZinsberechnung Then
                    kostenText = String.Empty
                Else
                    hfText = String.Empty
                    kostenText = String.Empty
                End If
            End If


            Return New Selvolio.ZV.UI.UiRow(
                rowTypeFoko, rowType,
                New Selvolio.ZV.UI.UiColumn(String.Empty, HorizontalAlignment.Right),
                New Selvolio.ZV.UI.UiColumn(datumText, HorizontalAlignment.Center),
                New Selvolio.ZV.UI.UiColumn(betragIst, HorizontalAlignment.Right),
                New Selvolio.ZV.UI.UiColumn(buchungstext, HorizontalAlignment.Left),
                New Selvolio.ZV.UI.UiColumn(String.Empty, HorizontalAlignment.Right),
                New Selvolio.ZV.UI.UiColumn(String.Empty, HorizontalAlignment.Right),
                New Selvolio.ZV.UI.UiColumn(kostenText, HorizontalAlignment.Right),
                New Selvolio.ZV.UI.UiColumn(String.Empty, HorizontalAlignment.Right),
                New Selvolio.ZV.UI.UiColumn(hfText, HorizontalAlignment.Right)
            ) With {.Tagged = tagged, .Tag = buchung}
        End Function

        ''' <summary>
        ''' Unlike RenderBuchung, the date is shown whenever one exists, and the amount and costs
        ''' are always formatted, so zero shows as "0.00". No Tag is set on this row.
        ''' </summary>
        Public Function RenderKosten(recalcState As FokoRecalcState, buchung As ClsFokoBuchung) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderKosten
            Dim datumsFormat As String = "dd.MM.yy"

            Dim datumText As String = String.Empty
            If recalcState.Datum.HasValue Then datumText = recalcState.Datum.Value.ToString(datumsFormat)
            Dim hfText = String.Empty
            ' HF is filled only for fixed costs and main-claim bookings; for any other type the
            ' column stays empty.
            If (buchung.Buchungsart = selvolio.zv.Core.ZvTypes.BuchungsartEnum.FestgesetzteKosten OrElse buchung.Buchungsart = selvolio.zv.Core.ZvTypes.BuchungsartEnum.Hauptforderung) Then
                hfText = recalcState.Hauptforderung.ToString("#,###,##0.00")
            End If

            Dim tagged As Boolean = Not String.IsNullOrEmpty(buchung.Rechnungsnummer)

            Dim rowType As Selvolio.ZV.UI.RowType 'oder eigenen RowType für Kosten?
            Dim rowTypeFoko As Selvolio.ZV.UI.ViewModel.RowTypeFoko
            ' Only two row types occur here, Storno or Buchung, and not the finer mapping of
            ' GetRowTypeFromBuchung.
            If buchung.Storniert Then
                rowType = Selvolio.ZV.UI.RowType.Storno
                rowTypeFoko = Selvolio.ZV.UI.ViewModel.RowTypeFoko.Storno
            Else
                rowType = Selvolio.ZV.UI.RowType.Buchung
                rowTypeFoko = Selvolio.ZV.UI.ViewModel.RowTypeFoko.Buchung
            End If


            Return New Selvolio.ZV.UI.UiRow(rowTypeFoko, rowType,
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(datumText),
                                           New Selvolio.ZV.UI.UiColumn(recalcState.Betrag.ToString("#,###,##0.00"), HorizontalAlignment.Right),
                                           New Selvolio.ZV.UI.UiColumn(recalcState.Text),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(recalcState.Kosten.ToString("#,###,##0.00"), HorizontalAlignment.Right),
                                           New Selvolio.ZV.UI.UiColumn(String.Empty),
                                           New Selvolio.ZV.UI.UiColumn(hfText, HorizontalAlignment.Right)) With {.Tagged = tagged}
        End Function

        ''' <summary>
        ''' Passes straight through to the shared interest-line builder in BaseFormatter.
        ''' </summary>
        Public Function RenderZinszeile(startDatum As Date?, endDatum As Date?, zinstage As Integer, hfBetrag As Double, hfZins As Double, zinsbetrag As Double, Optional zinsart As selvolio.zv.Core.Zinsart = selvolio.zv.Core.Zinsart.NichtDefiniert) As Selvolio.ZV.UI.UiRow Implements IUiRowFormatter.RenderZinszeile
            Return MyBase.RenderZinszeile(startDatum,
                                          endDatum,
                                          zinstage,
                                          hfBetrag,
                                          hfZins,
                                          zinsbetrag,
                                          zinsart)
        End Function

    End Class

    ''' <summary>
    ''' Shared state and helpers for the formatters; the currency and settings are read once at
    ''' construction and used by every row built afterwards.
    ''' </summary>
    Friend MustInherit Class BaseFormatter
        ''' <summary>
        ''' Character 160 (non-breaking space) keeps an amount and its currency symbol on one line.
        ''' </summary>
        Protected Const NonBreakingWS As Char = ChrW(160)

        Private ReadOnly _währung As String
        ''' <summary>
        ''' Settings are fetched once per formatter instance; later changes to the settings are not
        ''' seen by an existing formatter.
        ''' </summary>
        Protected ReadOnly _zvSettings As Selvolio.ZV.Settings.ZvSettings = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings()

        Public ReadOnly Property Währungssymbol As String
            Get
                Return Me._währung
            End Get
        End Property

        Protected Sub New(stammdaten As ClsFokoStammdaten)
            _währung = stammdaten.Währung
        End Sub


        Protected Function RenderTitle(foko As Forderungskonto, recalcDatum As Date) As String
            ' The date uses the current culture's short date pattern ("d").
            Return $"Forderungskonto {foko.ZvAktennummer.AsAnzeige} am {recalcDatum:d}"
        End Function

        Protected Overloads Function RenderZeilenweiseZahlungsverrechnung(betrag As Double, schuldner As Integer, verrechnung As String, schuldnerAusgeben As Boolean) As Selvolio.ZV.UI.UiRow
            ' Amounts up to just under half a cent would round to 0.00, so no row is produced and
            ' Nothing is returned.
            If betrag <= 0.004999999999999 Then Return Nothing

            Dim currency As String = Währungssymbol
            Dim schuldnerText As String = String.Empty
            If schuldnerAusgeben Then
                ' Debtor 0 stands for joint liability; any other number is printed as the debtor
                ' number.
                If schuldner = 0 Then
                    schuldnerText = " gesamtschuldnerisch"
                Else
                    schuldnerText = $" für Schuldner {schuldner}"
                End If
            End If

            ' The amount is negated for display: betrag 50, debtor 2, verrechnung "Kosten" gives
            ' "(-50.00", a non-breaking space, the currency, then " Zahlung auf Kosten für
            ' Schuldner 2 )".
            Dim p1 = $"({CDbl(-betrag).ToString("#,###,##0.00")}{NonBreakingWS}{currency} Zahlung auf {verrechnung}{schuldnerText} )"

            Return New Selvolio.ZV.UI.UiRow(Selvolio.ZV.UI.ViewModel.RowTypeFoko.Text,
                                           Selvolio.ZV.UI.RowType.Text,
                                           String.Empty,
                                           String.Empty,
                                           String.Empty,
                                           p1) With {.Tag = Nothing}
        End Function

        ''' <summary>
        ''' Returns Nothing unless the interest amount is at least half a cent, both dates are
        ''' present, and the base, rate and day count are all positive. Only the displayed dates are
        ''' adjusted; zinstage is printed as passed.
        ''' </summary>
        Protected Function RenderZinszeile(startDatum As Date?, endDatum As Date?, ByRef zinstage As Integer, ByRef hfBetrag As Double, ByRef hfZins As Double, ByRef zinsbetrag As Double, zinsart As selvolio.zv.Core.Zinsart) As Selvolio.ZV.UI.UiRow
            If zinsbetrag < 0.004999999999999 Then Return Nothing

            Dim currency As String = Währungssymbol

            ' zinstage inklusive Endtag
            Dim config = selvolio.zv.Core.Configuration.Instance
            'Die neue Verwendung des Offsets ist in jedem Fall die Verwendung der Methode 365/360,
            'also immer lt. Bankenmethode 
            Dim offset = If(_zvSettings.Values.FokoZinstagZusaetzlich, 0, -1)
            Const dateFormat = "dd.MM.yy"

            ' Both dates are required; the later HasValue checks and .Value calls depend on this
            ' early return.
            If Not startDatum.HasValue OrElse Not endDatum.HasValue Then Return Nothing

            ' With FokoZinstagZusaetzlich off, the printed end date is one day before the given
            ' one; the change applies only to this local copy.
            endDatum = endDatum.Value.AddDays(offset)
            Dim vj As String = startDatum.Value.ToString(dateFormat)
            Dim bj As String = endDatum.Value.ToString(dateFormat)

            ' Compares against the already shifted end date, so a span whose original end is one
            ' day after its start counts as equal here and skips the February display rules.
            If startDatum.HasValue And endDatum.HasValue AndAlso startDatum <> endDatum AndAlso
                Not _zvSettings.Values.FokoZinstagZusaetzlich AndAlso _zvSettings.Values.FokoZinsenBankenmethode Then
                'Januar 31 Zinstage 
                'Februar 1-30 (29)  30 Zinstage
                'Februar 30 Zinstage
                'Februar 1-29(29)  30 Zinstage
                'Februar 2-28(29)  27 Zinstage
                '-------------------------
                'ab 1.1.2016 
                'Jänner 1-31         31 Zinstage
                'Februar 1-30 (29)   31 Zinstage
                'März 1-30           30 Zinstage
                'Dezember 1-30       30 Zinstage
                'Jänner 1-30          30 Zinstage
                'Februar 2-28(29)   27 Zinstage
                '----------------------------------------
                'FK(Screen)+Text+Formular, keine Konstante!
                If _zvSettings.Values.FokoZinsenFebruar30Tage Then
                    ' A start on 28 February or later is displayed as day 30 of February, with a
                    ' two-digit year, e.g. year 2024 gives "30.02.24".
                    If startDatum.Value.Month = 2 Then
                        If startDatum.Value.Day >= 28 Then
                            vj = String.Format("30.02.{0:00}", startDatum.Value.Year Mod 100)
                        End If
                    End If
                End If
                ' An end falling on 1 March after the shift is shown as 30 February whatever the
                ' Februar30Tage setting is.
                If endDatum.Value.Day = 1 AndAlso endDatum.Value.Month = 3 Then
                    bj = String.Format("30.02.{0:00}", endDatum.Value.Year Mod 100)
                ElseIf _zvSettings.Values.FokoZinsenFebruar30Tage Then
                    If endDatum.Value.Month = 2 Then
                        Dim Max = 28
                        If Date.IsLeapYear(endDatum.Value.Year) Then Max = 29
                        If endDatum.Value.Day < Max Then
                            bj = endDatum.Value.ToString(dateFormat)
                        End If
                    End If
                End If

            End If
            ' Each of these guards must hold; otherwise no interest row is produced even when the
            ' amount passed the first check.
            If hfBetrag > 0.004999999999999 AndAlso hfZins > 0.004999999999999 AndAlso zinstage > 0 Then

                ' Under the banker's method or the Rechtsabteilung setting, a day 31 is displayed
                ' as day 30 by stepping back one day; this uses the real dates and overrides the
                ' text set above.
                If _zvSettings.Values.FokoZinsenBankenmethode OrElse _zvSettings.Values.Rechtsabteilung Then
                    If startDatum.Value.Day = 31 Then vj = startDatum.Value.AddDays(-1).ToString(dateFormat)
                    If endDatum.Value.Day = 31 Then bj = endDatum.Value.AddDays(-1).ToString(dateFormat)
                End If


                Dim einheit As String
                ' Maps zinsart to the unit text: ProMyriade gives " Promille Tageszinsen",
                ' ProMille gives " % (p.m.)", and every other value gives " %".
                Select Case zinsart
                    Case selvolio.zv.Core.Zinsart.ProMyriade
                        einheit = " Promille Tageszinsen"
                    Case selvolio.zv.Core.Zinsart.ProMille
                        einheit = " % (p.m.)"
                    Case Else
                        einheit = " %"
                End Select

                Dim textBildner = New System.Text.StringBuilder()
                ' With 30 days, base 1000, rate 5 and interest 4.17 the line reads "<start> -
                ' <end> 30 Zinstage * 1,000.00 <currency> * 5.00 % = 4.17 <currency>"; the rate
                ' format keeps 2 to 4 decimals.
                textBildner.AppendFormat("{0} - {1} {2} Zinstage * ", vj, bj, zinstage)
                textBildner.AppendFormat("{0} {1} * ", hfBetrag.ToString("#,###,##0.00"), currency)
                textBildner.AppendFormat("{0}{1} = {2} {3}", hfZins.ToString("0.00##"), einheit, zinsbetrag.ToString("#,###,##0.00"), currency)
                Return New Selvolio.ZV.UI.UiRow(
                    Selvolio.ZV.UI.ViewModel.RowTypeFoko.Zinszeile, Selvolio.ZV.UI.RowType.Zinszeile,
                    String.Empty,
                    String.Empty,
                    String.Empty,
                    textBildner.ToString()
                ) With {.Tag = Nothing}
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Checks run in priority order, so a cancelled payment becomes Storno, not FokoSumme;
        ''' payments and reductions/increases share FokoSumme, and anything unmatched stays Buchung.
        ''' </summary>
        Protected Function GetRowTypeFromBuchung(buchung As ClsFokoBuchung) As Selvolio.ZV.UI.RowType
            Dim result As Selvolio.ZV.UI.RowType = Selvolio.ZV.UI.RowType.Buchung
            If buchung.Storniert Then
                result = Selvolio.ZV.UI.RowType.Storno
            ElseIf buchung.Buchungsart.IsVerzinslicheForderung Then
                result = Selvolio.ZV.UI.RowType.VerzinslicheForderung
            ElseIf buchung.Buchungsart.IsMerkposten Then
                result = Selvolio.ZV.UI.RowType.Merkposten
            ElseIf buchung.Buchungsart.IsZahlung Then
                result = Selvolio.ZV.UI.RowType.FokoSumme
            ElseIf buchung.Buchungsart.IsReduzierungErhoehung Then
                result = Selvolio.ZV.UI.RowType.FokoSumme
            End If
            Return result
        End Function

        ''' <summary>
        ''' Mirrors GetRowTypeFromBuchung branch for branch for the view-model row type; the two
        ''' must be changed together to keep the row types consistent.
        ''' </summary>
        Protected Function GetRowTypeFokoFromBuchung(buchung As ClsFokoBuchung) As Selvolio.ZV.UI.ViewModel.RowTypeFoko
            Dim result As Selvolio.ZV.UI.ViewModel.RowTypeFoko = Selvolio.ZV.UI.ViewModel.RowTypeFoko.Buchung
            If buchung.Storniert Then
                result = Selvolio.ZV.UI.ViewModel.RowTypeFoko.Storno
            ElseIf buchung.Buchungsart.IsVerzinslicheForderung Then
                result = Selvolio.ZV.UI.ViewModel.RowTypeFoko.VerzinslicheForderung
            ElseIf buchung.Buchungsart.IsMerkposten Then
                result = Selvolio.ZV.UI.ViewModel.RowTypeFoko.Merkposten
            ElseIf buchung.Buchungsart.IsZahlung Then
                result = Selvolio.ZV.UI.ViewModel.RowTypeFoko.FokoSumme
            ElseIf buchung.Buchungsart.IsReduzierungErhoehung Then
                result = Selvolio.ZV.UI.ViewModel.RowTypeFoko.FokoSumme
            End If
            Return result
        End Function
    End Class

End Namespace
