' Builds the grid rows for a Forderungskonto display. Each Render method packs strings taken from
' a FokoRecalcState, a ClsFokoBuchung or plain arguments into a UiRow of UiColumn cells,
' classified by a RowTypeFoko and a RowType. Amounts are formatted as "#,###,##0.00" and dates as
' "dd.MM.yy". DefaultFormatter lays out eight columns. KostenGetrenntFormatter inherits every
' other row from it and overrides only the header and booking rows, widening them to nine by
' splitting costs into a non-interest-bearing and an interest-bearing part. In both classes the
' header's column order mirrors the booking row's, so the two must be changed together.
Imports System.Text
Imports System.Windows.Forms
Imports Selvolio.ZV.UI
Imports Selvolio.ZV.UI.ViewModel
Imports selvolio.zv.Core

Namespace Foko.UI

  Friend Class DefaultFormatter
    Inherits BaseFormatter
    Implements IUiRowFormatter

    Private Const NR_IDX As Integer = 0
    Private Const DATUM_IDX As Integer = 1
    Private Const BETRAG_IDX As Integer = 2
    Protected Const BUCHUNGSTEXT_IDX As Integer = 3
    Private Const KOSTENZINSEN_IDX As Integer = 5
    Private Const KOSTEN_IDX As Integer = 6
    Private Const HF_ZINSEN_IDX As Integer = 7
    Private Const HF_IDX As Integer = 8

    Sub New(ByVal stammdaten As ClsFokoStammdaten)
      MyBase.New(stammdaten)
    End Sub

    ''' <summary>
    ''' Interface entry point that forwards to BaseFormatter's RenderTitle; Overloads is needed
    ''' because the base class already declares a member of that name.
    ''' </summary>
    Public Overloads Function RenderTitle(foko As Forderungskonto,
                                          recalcDate As Date) As String Implements IUiRowFormatter.RenderTitle
      Return MyBase.RenderTitle(foko, recalcDate)
    End Function

    ''' <summary>
    ''' Eight header cells in the same order as the cells RenderBuchung produces: Nr, Datum, Betrag,
    ''' Buchungstext, K Zinsen, Kosten, HF Zinsen, HF.
    ''' </summary>
    Public Overridable Function RenderHeader() As UiRow Implements IUiRowFormatter.RenderHeader
      Dim config = Core.Configuration.Instance
      Dim WS = Me.Währungssymbol
      Return New UiRow(RowTypeFoko.Header, RowType.Header,
                       New UiColumn("Nr", HorizontalAlignment.Center),
                       New UiColumn("Datum", HorizontalAlignment.Center),
                       New UiColumn(String.Format("Betrag {0}", WS), HorizontalAlignment.Center),
                       New UiColumn("Buchungstext", HorizontalAlignment.Center),
                       New UiColumn("K Zinsen", HorizontalAlignment.Center),
                       New UiColumn("Kosten", HorizontalAlignment.Center),
                       New UiColumn("HF Zinsen", HorizontalAlignment.Center),
                       New UiColumn("HF", HorizontalAlignment.Center))
    End Function

    Public Overridable Overloads Function RenderZeilenweiseZahlungsverrechnung(ByVal betrag As Double, ByVal schuldner As Integer, ByVal verrechnung As String, ByVal schuldnerAusgeben As Boolean) As UiRow Implements IUiRowFormatter.RenderZeilenweiseZahlungsverrechnung

      Return (MyBase.RenderZeilenweiseZahlungsverrechnung(betrag, schuldner, verrechnung, schuldnerAusgeben))
    End Function

    ''' <summary>
    ''' Internal text line with only four cells: the running number, two blanks, then the booking
    ''' text. The number uses a plain ToString, so a LfdNummer of 0 shows "0", unlike
    ''' RenderBuchung's "###" format, which renders 0 as an empty string.
    ''' </summary>
    Public Overridable Function RenderTextzeile(recalcState As FokoRecalcState, buchung As ClsFokoBuchung) As UiRow Implements IUiRowFormatter.RenderTextzeile
      Return New UiRow(RowTypeFoko.TextIntern, RowType.InternalText,
                       New UiColumn(recalcState.LfdNummer.ToString, HorizontalAlignment.Right),
                       New UiColumn(String.Empty),
                       New UiColumn(String.Empty),
                       New UiColumn(buchung.Buchungstext, HorizontalAlignment.Left)) With {
        .Tag = buchung
      }
    End Function

    ''' <summary>
    ''' Puts the claim description into the fourth (Buchungstext) column after passing it through
    ''' RemoveNonBreakingWhiteSpace.
    ''' </summary>
    Public Overridable Function RenderForderungsbezeichnung(recalcState As FokoRecalcState, forderungsbezeichnung As String) As UiRow Implements IUiRowFormatter.RenderForderungsbezeichnung
      Return New UiRow(RowTypeFoko.Forderungsbez, RowType.ForderungsBez,
                       String.Empty, String.Empty, String.Empty, forderungsbezeichnung.RemoveNonBreakingWhiteSpace)
    End Function

    Public Overridable Function RenderInfozeile(buchungstext As String) As UiRow Implements IUiRowFormatter.RenderInfozeile
      Return New UiRow(RowTypeFoko.Infozeile, RowType.Infozeile, String.Empty, String.Empty, String.Empty, buchungstext)
    End Function

    ''' <summary>
    ''' Returns Nothing when either the text or the preformatted amount is null or empty, so callers
    ''' must check before adding the row. The amount lands right-aligned in the fifth cell.
    ''' </summary>
    Public Overridable Function RenderZahlungsinfo(buchungstext As String, betrag As String) As UiRow Implements IUiRowFormatter.RenderZahlungsinfo
      If String.IsNullOrEmpty(buchungstext) Then Return Nothing
      If String.IsNullOrEmpty(betrag) Then Return Nothing
      Dim row = New UiRow(RowTypeFoko.Infozeile, RowType.Zahlungsinfo,
                          New UiColumn(String.Empty),
                          New UiColumn(String.Empty),
                          New UiColumn(String.Empty),
                          New UiColumn(buchungstext),
                          New UiColumn(betrag, HorizontalAlignment.Right)) With {
       .Tag = Nothing}
      Return row
    End Function

    ''' <summary>
    ''' Same layout and Nothing-on-empty rule as RenderZahlungsinfo, but classified as a payment
    ''' total (SummeZahlung) in both row type enums.
    ''' </summary>
    Public Overridable Function RenderZahlungssumme(buchungstext As String, betrag As String) As UiRow Implements IUiRowFormatter.RenderZahlungssumme
      If String.IsNullOrEmpty(buchungstext) Then Return Nothing
      If String.IsNullOrEmpty(betrag) Then Return Nothing
      Dim row = New UiRow(RowTypeFoko.SummeZahlung, RowType.SummeZahlung,
                          New UiColumn(String.Empty),
                          New UiColumn(String.Empty),
                          New UiColumn(String.Empty),
                          New UiColumn(buchungstext),
                          New UiColumn(betrag, HorizontalAlignment.Right)) With {
        .Tag = Nothing
      }
      Return row
    End Function

    ''' <summary>
    ''' Cost row. The Nr, K Zinsen and HF Zinsen cells stay blank, and the date is blank when the
    ''' state has none. The principal is shown only for FestgesetzteKosten or Hauptforderung
    ''' bookings.
    ''' </summary>
    Public Overridable Function RenderKosten(recalcState As FokoRecalcState, buchung As ClsFokoBuchung) As UiRow Implements IUiRowFormatter.RenderKosten
      Dim fmt = "dd.MM.yy"
      Dim DatumString As String = String.Empty
      If recalcState.Datum.HasValue Then
        DatumString = recalcState.Datum.Value.ToString(fmt)
      End If
      Dim hfstr = String.Empty
      If buchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten OrElse
         buchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung Then
        hfstr = recalcState.Hauptforderung.ToString("#,###,##0.00")
      End If

      Dim isTransferred As Boolean = Not String.IsNullOrEmpty(buchung.Rechnungsnummer)
      ' A cancelled booking gets RowType.InternalStorno with RowTypeFoko.Kosten; otherwise the row
      ' is RowType.Kosten with RowTypeFoko.Buchung.
      Dim rt = If(buchung.Storniert = True, RowType.InternalStorno, RowType.Kosten)
      Dim rtf = If(buchung.Storniert = True, RowTypeFoko.Kosten, RowTypeFoko.Buchung)
      Return New UiRow(rtf, rt,
                       New UiColumn(String.Empty),
                       New UiColumn(DatumString),
                       New UiColumn(recalcState.Betrag.ToString("#,###,##0.00"), HorizontalAlignment.Right),
                       New UiColumn(recalcState.Text),
                       New UiColumn(String.Empty),
                       New UiColumn(String.Empty),
                       New UiColumn(recalcState.Kosten.ToString("#,###,##0.00"), HorizontalAlignment.Right),
                       New UiColumn(hfstr, HorizontalAlignment.Right)) With {
                         .Tagged = isTransferred,
                         .Tag = buchung
                         }
    End Function


    ''' <summary>
    ''' Booking row. Entries with Buchungsart below 91 show their own amount, text and all four
    ''' balance columns. Entries at 91 or above with a date become a "komb. ZV-Auftrag" hint line
    ''' whose amount sits only inside the text and whose balance cells stay empty.
    ''' </summary>
    Public Overridable Function RenderBuchung(recalcState As FokoRecalcState,
                                              lfdDatum As Boolean,
                                              einzelkostenSchuldner As ColFokoEinzelkostenSchuldner,
                                              buchung As ClsFokoBuchung) As UiRow Implements IUiRowFormatter.RenderBuchung
      Dim WS = Me.Währungssymbol

      Dim fmt = "dd.MM.yy"
      Dim DatumString As String = String.Empty
      Dim LfdNummer As String = String.Empty
      Dim betrString As String = String.Empty
      Dim TextString As String = String.Empty

      ' With lfdDatum False, neither number nor date is filled here, yet the hint branch below
      ' still fills the date for Buchungsart 91 or above. The "###" format turns a running number
      ' of 0 into an empty string.
      If lfdDatum Then
        If recalcState.Datum.HasValue AndAlso buchung.Buchungsart < 91 Then
          LfdNummer = recalcState.LfdNummer.ToString("###")
          DatumString = recalcState.Datum.Value.ToString(fmt)
        Else
          LfdNummer = recalcState.LfdNummer.ToString("###")
        End If
      End If

      If buchung.Buchungsart < 91 Then
        ' A zero amount leaves the Betrag cell empty instead of showing 0.00.
        If recalcState.Betrag <> 0 Then
          betrString = recalcState.Betrag.ToString("#,###,##0.00")
        Else
          betrString = String.Empty
        End If
        TextString = recalcState.Text
      Else
        ' Example: cancelled, Text "storniert: X", Betrag 12 gives "storniert: komb. ZV-Auftrag
        ' evtl. X von 12.00 nachbuchen" followed by the currency symbol (separators follow the
        ' current culture). The "storniert:" already in Text is removed, so the prefix appears
        ' only once.
        If recalcState.Datum.HasValue Then
          Dim sb As New StringBuilder()
          If buchung.Storniert Then
            sb.Append("storniert: ")
          End If
          DatumString = recalcState.Datum.Value.ToString(fmt)
          sb.Append("komb. ZV-Auftrag evtl. ")
          If buchung.Storniert Then
            sb.Append(recalcState.Text.Replace("storniert:", String.Empty).Trim)
          Else
            sb.Append(recalcState.Text.Trim)
          End If
          ' ChrW(160) is a non-breaking space, so the amount and the currency symbol stay on one
          ' line.
          sb.AppendFormat(" von {0}{1}{2} nachbuchen", recalcState.Betrag.ToString("#,###,##0.00"), ChrW(160), WS)
          TextString = sb.ToString
        End If
      End If

      Dim kostenString As String = String.Empty
      Dim kzString As String = String.Empty
      Dim hzString As String = String.Empty
      Dim hfstr As String = String.Empty

      ' The balance columns remain empty strings for Buchungsart 91 or above.
      If buchung.Buchungsart < 91 Then
        kzString = recalcState.Kostenzinsen.ToString("#,###,##0.00")
        kostenString = recalcState.Kosten.ToString("#,###,##0.00")
        hzString = recalcState.HfZinsen.ToString("#,###,##0.00")
        hfstr = recalcState.Hauptforderung.ToString("#,###,##0.00")
      End If

      Dim rt As RowType = GetRowTypeFromBuchung(buchung)
      Dim rtf As RowTypeFoko = GetRowTypeFokoFromBuchung(buchung)
      ' A booking with a Rechnungsnummer marks the row Tagged, and the booking itself travels in
      ' Tag for consumers of the row.
      Dim isTransferred As Boolean = Not String.IsNullOrEmpty(buchung.Rechnungsnummer)
      ' Applied after composing, so the hint text for Buchungsart 91 or above is converted as
      ' well.
      TextString = TextString.ReplaceDatesWithFourDigitYear()
      Return New UiRow(rtf, rt,
                       New UiColumn(LfdNummer, HorizontalAlignment.Right),
                       New UiColumn(DatumString, HorizontalAlignment.Center),
                       New UiColumn(betrString, HorizontalAlignment.Right),
                       New UiColumn(TextString, HorizontalAlignment.Left),
                       New UiColumn(kzString, HorizontalAlignment.Right),
                       New UiColumn(kostenString, HorizontalAlignment.Right),
                       New UiColumn(hzString, HorizontalAlignment.Right),
                       New UiColumn(hfstr, HorizontalAlignment.Right)) With {
                         .Tagged = isTransferred,
                         .Tag = buchung
                         }
    End Function

    Public Function RenderZinszeile(startDatum As Date?,
                                    endDatum As Date?,
                                    zinstage As Integer,
                                    hfBetrag As Double,
                                    hfZins As Double,
                                    zinsbetrag As Double,
                                    Optional zinsart As Zinsart = Zinsart.Unknown) As UiRow Implements IUiRowFormatter.RenderZinszeile

      Return RenderZinszeile(startDatum, endDatum, zinstage, hfBetrag, hfZins, zinsbetrag, zinsart)
    End Function
  End Class

  ''' <summary>
  ''' Variant of DefaultFormatter that splits the cost balance into "unverz Kosten" and "verz
  ''' Kosten" columns. All rows except the header and booking rows come unchanged from
  ''' DefaultFormatter.
  ''' </summary>
  Friend Class KostenGetrenntFormatter
    Inherits DefaultFormatter

    Private Const NR_IDX As Integer = 0
    Private Const DATUM_IDX As Integer = 1
    Private Const BETRAG_IDX As Integer = 2
    Private Const UNVERZ_KOSTEN_IDX As Integer = 4
    Private Const KOSTENZINSEN_IDX As Integer = 5
    Private Const VERZ_KOSTEN_IDX As Integer = 6
    Private Const HF_ZINSEN_IDX As Integer = 7
    Private Const HF_IDX As Integer = 8

    Sub New(ByVal stammdaten As ClsFokoStammdaten)
      MyBase.New(stammdaten)
    End Sub

    ''' <summary>
    ''' Nine header cells matching the nine cells of this class's RenderBuchung, with "unverz
    ''' Kosten" inserted before "K Zinsen".
    ''' </summary>
    Public Overrides Function RenderHeader() As UiRow
      Dim WS = Me.Währungssymbol
      Return New UiRow(RowTypeFoko.Header, RowType.Header,
                       New UiColumn("Nr", HorizontalAlignment.Center),
                       New UiColumn("Datum", HorizontalAlignment.Center),
                       New UiColumn(String.Format("Betrag {0}", WS), HorizontalAlignment.Center),
                       New UiColumn("Buchungstext", HorizontalAlignment.Center),
                       New UiColumn("unverz Kosten", HorizontalAlignment.Center),
                       New UiColumn("K Zinsen", HorizontalAlignment.Center),
                       New UiColumn("verz Kosten", HorizontalAlignment.Center),
                       New UiColumn("HF Zinsen", HorizontalAlignment.Center),
                       New UiColumn("HF", HorizontalAlignment.Center))
    End Function

    Public Overrides Function RenderBuchung(recalcState As FokoRecalcState,
                                            lfdDatum As Boolean,
                                            einzelkostenSchuldner As ColFokoEinzelkostenSchuldner,
                                            buchung As ClsFokoBuchung) As UiRow
      Dim WS = Me.Währungssymbol

      Dim fmt = "dd.MM.yy"
      Dim DatumString As String = String.Empty
      Dim LfdNummer As String = String.Empty
      Dim betrString As String = String.Empty
      Dim TextString As String = String.Empty

      If lfdDatum Then
        If recalcState.Datum.HasValue AndAlso buchung.Buchungsart < 91 Then
          LfdNummer = recalcState.LfdNummer.ToString("###")
          DatumString = recalcState.Datum.Value.ToString(fmt)
        Else
          LfdNummer = recalcState.LfdNummer.ToString("###")
        End If
      End If

      ' Flags the hint rows that get a composed text below; only their cost cells are cleared
      ' before the row is built.
      Dim isKombiAuftrag As Boolean = buchung.Buchungsart >= 91 AndAlso recalcState.Datum.HasValue
      If buchung.Buchungsart < 91 Then
        If recalcState.Betrag <> 0 Then
          betrString = recalcState.Betrag.ToString("#,###,##0.00")
        Else
          betrString = String.Empty
        End If
        TextString = recalcState.Text
      Else
        If recalcState.Datum.HasValue Then
          Dim sb As New StringBuilder()
          If buchung.Storniert Then
            sb.Append("storniert: ")
          End If
          DatumString = recalcState.Datum.Value.ToString(fmt)
          sb.Append("komb. ZV-Auftrag evtl. ")
          If buchung.Storniert Then
            sb.Append(recalcState.Text.Replace("storniert:", String.Empty).Trim)
          Else
            sb.Append(recalcState.Text.Trim)
          End If
          sb.AppendFormat(" von {0}{1}{2} nachbuchen", recalcState.Betrag.ToString("#,###,##0.00"), ChrW(160), WS)
          TextString = sb.ToString
        End If
      End If

      Dim blString As String = String.Empty
      Dim verKostenString As String = String.Empty
      Dim kzString As String = String.Empty
      Dim hzString As String = String.Empty
      Dim hfstr As String = String.Empty

      ' The interest-bearing cost total starts from the two joint-debtor amounts. When there are
      ' at least two individual-debtor entries, the Basiskosten and VerzinslicheKosten of every
      ' entry from index 1 onward are added; index 0 is never added. Example: 10 + 5 joint, then
      ' an entry at index 1 with 3 + 2, gives 20.
      Dim verzKostenString As Double = 0
      If einzelkostenSchuldner.Count < 2 Then
        verzKostenString = recalcState.GesamtschuldnerischeBasisVerzinslicheKosten +
                           recalcState.GesamtschuldnerischeFestVerzinslicheKosten
      Else
        verzKostenString = (recalcState.GesamtschuldnerischeBasisVerzinslicheKosten +
                            recalcState.GesamtschuldnerischeFestVerzinslicheKosten)
        For ix As Integer = 1 To einzelkostenSchuldner.Count - 1
          verzKostenString += einzelkostenSchuldner.Item(ix).Basiskosten + einzelkostenSchuldner.Item(ix).VerzinslicheKosten
        Next
      End If

      ' The non-interest-bearing costs are the remainder of the total costs. Continuing the
      ' example, Kosten 50 minus 20 gives 30.00. This split and the cost interest are computed for
      ' every Buchungsart, unlike HF Zinsen and HF, which stay empty at 91 or above.
      verKostenString = (recalcState.Kosten - verzKostenString).ToString("#,###,##0.00")
      kzString = recalcState.Kostenzinsen.ToString("#,###,##0.00")
      blString = verzKostenString.ToString("#,###,##0.00")

      If buchung.Buchungsart < 91 Then
        hzString = recalcState.HfZinsen.ToString("#,###,##0.00")
      End If

      hfstr = ""
      If buchung.Buchungsart < 91 Then
        hfstr = recalcState.Hauptforderung.ToString("#,###,##0.00")
      End If

      Dim rt As RowType = GetRowTypeFromBuchung(buchung)
      Dim rtf As RowTypeFoko = GetRowTypeFokoFromBuchung(buchung)
      Dim isTransferred As Boolean = Not String.IsNullOrEmpty(buchung.Rechnungsnummer)
      TextString = TextString.ReplaceDatesWithFourDigitYear()
      ' Hint rows lose their three cost cells. Entries at 91 or above without a date are not
      ' flagged and keep them.
      If isKombiAuftrag Then
        verKostenString = ""
        kzString = ""
        blString = ""
      End If
      Return New UiRow(rtf, rt,
                       New UiColumn(LfdNummer, HorizontalAlignment.Right),
                       New UiColumn(DatumString, HorizontalAlignment.Center),
                       New UiColumn(betrString, HorizontalAlignment.Right),
                       New UiColumn(TextString, HorizontalAlignment.Left),
                       New UiColumn(verKostenString, HorizontalAlignment.Right),
                       New UiColumn(kzString, HorizontalAlignment.Right),
                       New UiColumn(blString, HorizontalAlignment.Right),
                       New UiColumn(hzString, HorizontalAlignment.Right),
                       New UiColumn(hfstr, HorizontalAlignment.Right)) With {
                         .Tagged = isTransferred,
                         .Tag = buchung
                         }
    End Function

  End Class

End Namespace
