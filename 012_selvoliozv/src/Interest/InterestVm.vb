' Builds a display model from a set of interest results: a heading block, a table with one or more
' rows per result, and a summary line. The constructor takes the first entry's Zinsmethode,
' first-day flag and Berechnungsart as reference values. It then checks that every entry matches
' them, recalculates entries that lack a result, and fills Rubrum, Zinstabelle and Zusammenfassung
' in that order. Verzinsung gives a six-column table that adds interest to capital; any other type
' gives seven columns and subtracts it. Formatting helpers read the currency and the Zinstage flag
' from instance fields and join each number to its unit with a non-breaking space.
Imports System.Text
Imports System.Windows.Forms
Imports selvolio.zv.Interest.Extensions
Imports Selvolio.Math.Financial
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Definitions
Imports Selvolio.ZV.Settings.Factory
Imports Selvolio.ZV.UI


Namespace Interest

  ''' <summary>
  ''' Enthält ein <see cref="Zinsergebnis"/> in der Ansicht.
  ''' </summary>
  Public Class InterestVm
    ''' <summary>
    ''' NonBreakingWS keeps a number and its unit (% or currency) together so a cell never wraps
    ''' between them; NonBreakingHyphen joins the rate to "Punkte" in Zinsart labels.
    ''' </summary>
    Private Const NonBreakingWS As Char = ChrW(160)
    Private Const NonBreakingHyphen As Char = ChrW(8722)

    ''' <summary>
    ''' Shared cache for KorrentName; it is filled on first use and then kept for all instances.
    ''' </summary>
    Private Shared _korrentName As String
    Private ReadOnly _waehrung As String
    Private ReadOnly _berechnungsart As InterestValue.Berechnungsart
    Private ReadOnly _zinstagZusaetzlich As Boolean
    Private ReadOnly _zinsmethode As TZinsmethode
    Private ReadOnly _zinstageAusweisen As Boolean

    Public ReadOnly Property Rubrum As IList(Of UiRow) = New List(Of UiRow)
    ''' <summary>
    ''' Has no initializer, so it stays Nothing when the constructor returns early on empty input.
    ''' </summary>
    Public ReadOnly Property Zinstabelle As UiTable
    Public ReadOnly Property Zusammenfassung As IList(Of UiRow) = New List(Of UiRow)


    ''' <summary>
    ''' Reads FokoZinsenKorrentname from the ZV settings only while the cache is blank. A blank
    ''' setting yields "Korrent", so after the first call the cache is never blank and the settings
    ''' are not read again.
    ''' </summary>
    Private Shared ReadOnly Property KorrentName As String
      Get
        If String.IsNullOrWhiteSpace(_korrentName) Then
          Dim name = LibFactory.GetZvSettings().Values.FokoZinsenKorrentname
          _korrentName = If(String.IsNullOrWhiteSpace(name), "Korrent", name)
        End If
        Return _korrentName
      End Get
    End Property

    ''' <summary>
    ''' Erstellt ein neues Objekt.
    ''' </summary>
    ''' <param name="zinsberechnungen">Darstellung von <see cref="Zinsergebnis"/> in der Ansicht.</param>
    ''' <param name="zinstageEinzelnAusweisen">'True' wenn die einzelnen Zinstage ausgewiesen werden sollen.</param>
    ''' <param name="waehrung">Optional (Standard = "EUR"): Die zu verwendende Währung.</param>
    Public Sub New(zinsberechnungen As IEnumerable(Of InterestValue), zinstageEinzelnAusweisen As Boolean, Optional waehrung As String = "EUR")

      zinsberechnungen.ThrowIfNull(NameOf(zinsberechnungen))

      ' With no entries every field keeps its default: Rubrum and Zusammenfassung stay empty and
      ' Zinstabelle stays Nothing.
      If zinsberechnungen.Any() = False Then

        Return 'Ohne Berechnungen bleibt die Ansicht leer - deshalb kein Fehler werfen.

      End If

      _waehrung = waehrung
      ' The first entry's settings become the reference values. They must be set before the check
      ' below, which compares every entry against them, and before the Fill methods, which read
      ' them.
      Dim erste = zinsberechnungen.First
      _zinsmethode = erste.Zinsmethode
      _zinstagZusaetzlich = erste.ErstenZinstagBerechnen
      _berechnungsart = erste.ArtDerBerechnung
      _zinstageAusweisen = zinstageEinzelnAusweisen

      ' Zeilen zur Anzeige aufbereiten
      ThrowIfSettingsAreNotEqualForAllEntries(zinsberechnungen)
      ' The check also recalculates entries whose ZinsErgebnis is Nothing, so it must run before
      ' FillZinstabelle and FillSummary read ZinsErgebnis of each entry.
      FillRubrum()
      FillZinstabelle(zinsberechnungen)
      FillSummary(zinsberechnungen)

    End Sub

    ''' <summary>
    ''' Berechnet die Summe(n) für die Anzeige.
    ''' </summary>
    ''' <param name="zinsberechnungen">Darstellung von <see cref="Zinsergebnis"/> in der Ansicht.</param>
    Private Sub FillSummary(zinsberechnungen As IEnumerable(Of InterestValue))

      ' Sums cover the whole ZinsErgebnis of each entry, not its Teilergebnisse, which matches the
      ' table's sum row.
      Dim summeKapital As Decimal = zinsberechnungen.Sum(Function(interest) interest.Kapital)
      Dim summeZinsen As Decimal = zinsberechnungen.Sum(Function(interest) interest.ZinsErgebnis.Zinsbetrag)

      Dim summe As String
      ' Verzinsung adds interest to capital and any other type subtracts it. Capital 1000 and
      ' interest 50 give 1,050.00 or 950.00, followed by the currency.
      If _berechnungsart = InterestValue.Berechnungsart.Verzinsung Then
        summe = $"Summe Forderungen und Zinsbeträge {CurrencyString(summeKapital + summeZinsen)}"
      Else
        summe = $"Summe abgezinster Beträge {CurrencyString(summeKapital - summeZinsen)}"
      End If

      _zusammenfassung.Add(New UiRow(RowTypeInterest.Zusammenfassung, RowType.ThreeColumns, summe))

    End Sub

    ''' <summary>
    ''' Erstellt die Tabelle mit allen Zinsberechnungen.
    ''' </summary>
    ''' <param name="zinsberechnungen">Darstellung von <see cref="Zinsergebnis"/> in der Ansicht.</param>
    Private Sub FillZinstabelle(zinsberechnungen As IEnumerable(Of InterestValue))

      ' The flag is True for Verzinsung, which selects six columns and the Verzinsung row builder.
      ' Any other type gets seven columns with an extra Ausgangsbetrag column and the Abzinsung
      ' row builder.
      Dim abzinsen = _berechnungsart = InterestValue.Berechnungsart.Verzinsung

      ' Tabelle initialisieren
      Dim spaltenzahl = If(abzinsen, 6, 7)
      ' Assigned through the backing field because the property is read-only. The header below
      ' must list exactly spaltenzahl labels, in the same order in which the row builders add
      ' cells.
      _zinstabelle = New UiTable(spaltenzahl)

      Dim tabellenbeschriftung = New List(Of String)
      If abzinsen Then
        tabellenbeschriftung.Add("Betrag")
      Else
        tabellenbeschriftung.Add("Barwert")
      End If
      tabellenbeschriftung.Add("Zinsart")
      tabellenbeschriftung.Add("Zinssatz")
      tabellenbeschriftung.Add("Grenzwert")
      If Not abzinsen Then
        tabellenbeschriftung.Add("Ausgangsbetrag")
      End If
      tabellenbeschriftung.Add("Zeitraum")
      If abzinsen Then
        tabellenbeschriftung.Add("Zinsbetrag")
      Else
        tabellenbeschriftung.Add("Abzinsungsbetrag")
      End If

      ' Every header cell is centered, whatever the alignment of the data cells below it.
      Dim spalten = tabellenbeschriftung.
                      Select(Function(name) New UiColumn(name, HorizontalAlignment.Center)).
                      ToArray()

      Zinstabelle.Header = New UiRow(RowTypeInterest.TabellenUeberschrift, RowType.Text, spalten)

      ' Einzelne Berechnungen als Zeilen einfügen.
      For Each interest As InterestValue In zinsberechnungen

        ' Both builders are iterators, so their rows are produced only as the inner loop
        ' enumerates them, reading the fields set in the constructor.
        Dim items As IEnumerable(Of UiRow) = Nothing
        If abzinsen Then
          items = GetTableRowsVerzinsung(interest)
        Else
          items = GetTableRowsAbzinsung(interest)
        End If

        For Each uiRow As UiRow In items
          _zinstabelle.AddRow(uiRow)
        Next

      Next

      ' Summen berechnen - bestimme Zellen einfügen - Beschriftung ist willkürlich gewählt
      Dim col1 = New UiColumn($"SUMME {If(abzinsen, "Zinsbeträge", "Abzinsungsbeträge")}", HorizontalAlignment.Left) With {.ColumnSpan = CUShort(If(abzinsen, 5, 6))}
      ' The label cell spans all columns but the last (5 of 6 or 6 of 7), so the amount lands
      ' under the interest column. The sum uses each entry's total Zinsbetrag even when several
      ' period rows were shown.
      Dim summeZinsen As Decimal = zinsberechnungen.Select(Function(x) x.ZinsErgebnis.Zinsbetrag).Sum
      Dim col4 = New UiColumn(CurrencyString(summeZinsen), HorizontalAlignment.Right)
      Zinstabelle.AddRow(New UiRow(RowTypeInterest.TabellenSumme, RowType.TwoColumns, col1, col4))

    End Sub


    ''' <summary>
    ''' Gibt Zinssatz als Zeichenfolge zurück
    ''' </summary>
    ''' <returns>Zinssatz</returns>
    Private Shared Function ZinssatzString(ergebnis As ZinsergebnisAlternative) As String
      ' A missing rate yields an empty cell instead of a number.
      Dim zinssatz = ergebnis.ZinssatzToShowZvFancyRule

      If Not zinssatz.HasValue Then
        Return ""
      End If

      ' Format 0.00## keeps two to four decimals with the current culture's separator, so 5 gives
      ' 5.00 % and 4.125 gives 4.125 %.
      Return $"{zinssatz:0.00##}{NonBreakingWS}%"
    End Function

    ''' <summary>
    ''' Ergänzt die Rubrumtabelle mit Informationen über die Art der Berechnung
    ''' </summary>
    Private Sub FillRubrum()
      ' Builds one heading, such as "ZINSBERECHNUNG nach Zinstagen gemäß Kalender" for Verzinsung
      ' with Kalender; an unlisted Berechnungsart falls back to ZINSBERECHNUNG.
      Dim sb = New StringBuilder
      Select Case _berechnungsart
        Case InterestValue.Berechnungsart.Verzinsung
          sb.Append("ZINSBERECHNUNG")
        Case InterestValue.Berechnungsart.Abzinsung
          sb.Append("ABZINSUNG")
        Case Else
          sb.Append("ZINSBERECHNUNG")
      End Select
      sb.Append(" nach ")
      Select Case _zinsmethode
        Case TZinsmethode.Kalender
          sb.Append("Zinstagen gemäß Kalender")
        Case TZinsmethode.EuroMethodeTaggenau360
          sb.Append("Euro-Methode (taggenau / 360 Zinstage)")
        Case TZinsmethode.Bankenmethode30Per360
          sb.Append("Bankenmethode (30 / 360 Zinstage)")
        Case TZinsmethode.Bankenmethode5Per360
          sb.Append("Bankenmethode (30 / 360 Zinstage)")
        Case TZinsmethode.Amerikanische
          sb.Append("Amerikanischer Methode)")
        Case TZinsmethode.Deutsche
          sb.Append("Deutscher Methode)")
        Case TZinsmethode.Englische
          sb.Append("Englischer Methode)")
        Case Else
          sb.Append("Unbekannter Methode)")
      End Select

      ' Depends on the first entry's ErstenZinstagBerechnen, which the check requires to be equal
      ' across all entries.
      If _zinstagZusaetzlich Then
        sb.Append(", Mitberechnung des letzten Zinstages")
      End If

      Rubrum.Add(New UiRow(RowTypeInterest.Rubrum, RowType.Text, sb.ToString))
      ' The empty row separates the heading from the table that follows.
      Rubrum.Add(UiRow.Leerzeile)

    End Sub

    ''' <summary>
    ''' Gibt einen Währungswert als Zeichenfolge zurück.
    ''' </summary>
    ''' <param name="value">Der Wert, der umgewandelt werden <b>soll</b>.</param>
    ''' <param name="digits">Die Anzahl der Ziffern nach dem Komma.</param>
    ''' <returns>Die umgewandelte Zeichenfolge.</returns>
    Private Function CurrencyString(value As Decimal, Optional digits As Integer = 2) As String
      ' Digits 0, 2 and 4 use fixed patterns, while other counts build the pattern at run time, so
      ' 3 gives #,##0.000. Separators follow the current culture: 1234.5 with two digits gives
      ' 1.234,50 EUR under a German culture.
      Select Case digits
        Case 0
          Return $"{value:#,##0}{NonBreakingWS}{_waehrung}"
        Case 2
          Return $"{value:#,##0.00}{NonBreakingWS}{_waehrung}"
        Case 4
          Return $"{value:#,##0.0000}{NonBreakingWS}{_waehrung}"
        Case Else
          Return $"{value.ToString($"#,##0.{New String("0"c, digits)}")}{NonBreakingWS}{_waehrung}"
      End Select
    End Function

    ''' <summary>
    ''' Fügt Informationen über Zinsart zur Zeichenfolge hinzu
    ''' </summary>
    Private Function GetZinsartString(zinsart As Zinsart, zinssatz As Decimal) As String
      Dim zvNotation As String
      Dim zvZinskennung As String

      ' Sonderbehandlung für einige Zinsart
      Select Case zinsart
        ' Maps the Zinsart to its label; the Korrent label comes from the settings through the
        ' shared cache.
        Case Zinsart.Basiszins
          zvNotation = "Basiszins"
        Case Zinsart.Zinssatzkorrent
          zvNotation = KorrentName
        Case Zinsart.Tageszins
          zvNotation = "Tageszins"
        Case Zinsart.FestzinsPA1 ' Fester Zinssatz - jährlich
          zvNotation = "Festzins (p.a.)"
        Case Zinsart.FestzinsPM12 ' fester Zinssatz - monatlich
          zvNotation = "Festzins (p.m.)"
        Case Else
          zvNotation = "Unbekannt" 'ausser der Reihe
      End Select

      ' Zuschlag bzw. Abschlag auf Basiszins oder Korrent
      If zinsart = Zinsart.Basiszins OrElse zinsart = Zinsart.Zinssatzkorrent Then
        If zinssatz > 0D Then
          zvZinskennung = $"{zinssatz}%{NonBreakingHyphen}Punkte über {zvNotation}"
        ElseIf zinssatz < 0D Then
          zvZinskennung = $"{Math.Abs(zinssatz)}%{NonBreakingHyphen}Punkte unter {zvNotation}"
        Else
          zvZinskennung = $"gemäß {zvNotation}"
        End If
      Else
        zvZinskennung = zvNotation
      End If
      Return zvZinskennung
    End Function

    ''' <summary>
    ''' Fügt die Beschreibung des Grenzwerts als Zeichenfolge zurück.
    ''' </summary>
    Private Function GetGrenzwertString(interestValue As InterestValue) As String
      ' A limit of 0 is treated like NoLimit and leaves the cell empty. Höchstens yields "max."
      ' and every other index "min.", so a limit of 8 with Höchstens gives max. 8.00 %.
      If interestValue.GrenzwertIndex = InterestValue.GrenzwertIndex_Enum.NoLimit OrElse interestValue.ZinssatzGrenzwert = 0D Then
        Return ""
      ElseIf interestValue.GrenzwertIndex = InterestValue.GrenzwertIndex_Enum.Höchstens Then
        Return $"max. {interestValue.ZinssatzGrenzwert.ToString("0.00##")}{NonBreakingWS}%"
      Else
        Return $"min. {interestValue.ZinssatzGrenzwert.ToString("0.00##")}{NonBreakingWS}%"
      End If

    End Function

    ''' <summary>
    ''' Fügt die Beschreibung des Zeitraums als Zeichenfolge zurück.
    ''' </summary>
    Private Function GetZeitraumString(zinsergebnis As ZinsergebnisAlternative) As String
      ' Short dates follow the current culture.
      Dim von = $"{zinsergebnis.StartDate.ToShortDateString} bis {zinsergebnis.EndDate.ToShortDateString}"
      ' With the Zinstage flag, the day count goes on a second line of the same cell.
      If _zinstageAusweisen Then
        Return $"{von}{Environment.NewLine}{zinsergebnis.Zinstage} Zinstage"
      Else
        Return von
      End If

    End Function

    ''' <summary>
    ''' Fügt die Beschreibung des Zinsbetrags als Zeichenfolge zurück.
    ''' </summary>
    Private Function GetZinsbetragString(zinsergebnis As ZinsergebnisAlternative) As String
      Dim iZsbtr = $"{CurrencyString(zinsergebnis.Zinsbetrag)}"
      Dim tageszins = zinsergebnis.TageszinsEffective

      ' The daily interest appears only with the Zinstage flag and when TageszinsEffective has a
      ' value. It uses four decimals, so 0.1369863 shows as 0.1370 with the currency.
      If _zinstageAusweisen AndAlso tageszins.HasValue Then
        Return $"{iZsbtr}{Environment.NewLine}Tageszins {CurrencyString(tageszins.Value, 4)}"
      Else
        Return iZsbtr
      End If
    End Function

    ''' <summary>
    ''' Überprüft, ob die Berechnungseinstellungen bei allen Zinsergebnissen übereinstimmen.
    ''' </summary>
    Private Sub ThrowIfSettingsAreNotEqualForAllEntries(zinsberechnungen As IEnumerable(Of InterestValue))
      If zinsberechnungen.Any Then
        ' Comparing an enum to Nothing tests for its default value, so a first entry whose
        ' ArtDerBerechnung has that value is rejected.
        If _berechnungsart = Nothing Then
          Throw New ArgumentException("Berechnungsart ist nicht gesetzt.")
        End If
        ' Compares every entry, the first included, with the reference values. Any difference in
        ' method, first-day flag or calculation type throws.
        If zinsberechnungen.Any(
              Function(interest) interest.Zinsmethode <> _zinsmethode OrElse
                                 interest.ErstenZinstagBerechnen <> _zinstagZusaetzlich OrElse
                                 (interest.ArtDerBerechnung <> _berechnungsart)) Then

          Throw New ArgumentException("Alle übergebenen Eintrage müssen nach der selben Zinsmethode berechnet worden sein.")
        End If

        ' Only entries without a ZinsErgebnis are recalculated. A failed ReCalc throws with its
        ' message, so no partial view is built.
        For Each interest As InterestValue In zinsberechnungen.Where(Function(x) x.ZinsErgebnis Is Nothing)
          Dim result = interest.ReCalc
          If result.Good = False Then
            Throw New ArgumentException($"Ein Zinsergebnis konnte nicht berechnet werden ({result.Message})")
          End If
        Next
      End If

    End Sub

    ''' <summary>
    ''' Gibt eine Zeile als Tabelleneintrag als Generator zurück.
    ''' </summary>
    ''' <param name="interestValue"></param>
    Private Iterator Function GetTableRowsVerzinsung(interestValue As InterestValue) As IEnumerable(Of UiRow)

      Dim iKapital = CurrencyString(interestValue.Kapital)
      Dim iZinsart = GetZinsartString(interestValue.Zinskennung, interestValue.Zinssatz)
      Dim iGrenzwert = GetGrenzwertString(interestValue)

      Dim zeitraeume As IEnumerable(Of ZinsergebnisAlternative)
      ' Makes one row per Teilergebnis unless there are none or ZinszeitraeumeZusammenfassen is
      ' True; in those cases the whole ZinsErgebnis forms a single row. Capital, Zinsart and limit
      ' repeat on every row.
      If interestValue.ZinsErgebnis.Teilergebnisse.Count > 0 AndAlso interestValue.ZinszeitraeumeZusammenfassen = False Then
        zeitraeume = interestValue.ZinsErgebnis.Teilergebnisse
      Else
        zeitraeume = Enumerable.Repeat(interestValue.ZinsErgebnis, 1)
      End If
      For Each zeitraum In zeitraeume
        Dim cols As IList(Of UiColumn) = New List(Of UiColumn)
        cols.Add(New UiColumn(iKapital, HorizontalAlignment.Right))
        cols.Add(New UiColumn(iZinsart, HorizontalAlignment.Left))
        cols.Add(New UiColumn(ZinssatzString(zeitraum), HorizontalAlignment.Right))
        cols.Add(New UiColumn(iGrenzwert, HorizontalAlignment.Left))
        cols.Add(New UiColumn(GetZeitraumString(zeitraum), HorizontalAlignment.Center))
        cols.Add(New UiColumn(GetZinsbetragString(zeitraum), HorizontalAlignment.Right))
        Yield New UiRow(RowTypeInterest.TabellenEintrag, RowType.ThreeColumns, cols)
      Next

    End Function

    ''' <summary>
    ''' Gibt eine Zeile als Tabelleneintrag als Generator zurück.
    ''' </summary>
    ''' <param name="interestValue"></param>
    Private Iterator Function GetTableRowsAbzinsung(interestValue As InterestValue) As IEnumerable(Of UiRow)
      Dim iOriginaleBetrag = CurrencyString(interestValue.Kapital)
      Dim iZinsart = GetZinsartString(interestValue.Zinskennung, interestValue.Zinssatz)
      Dim iGrenzwert = GetGrenzwertString(interestValue)

      Dim zeitraeume As IEnumerable(Of ZinsergebnisAlternative)
      ' Unlike the Verzinsung builder, this one ignores ZinszeitraeumeZusammenfassen and splits
      ' whenever Teilergebnisse exist.
      If interestValue.ZinsErgebnis.Teilergebnisse.Count > 0 Then
        zeitraeume = interestValue.ZinsErgebnis.Teilergebnisse
      Else
        zeitraeume = Enumerable.Repeat(interestValue.ZinsErgebnis, 1)
      End If
      For Each zeitraum In zeitraeume
        Dim cols As IList(Of UiColumn) = New List(Of UiColumn)
        ' The Barwert cell is capital minus this period's Zinsbetrag, so 1000 and 50 give 950.00;
        ' the original capital follows in the Ausgangsbetrag cell.
        cols.Add(New UiColumn(CurrencyString(interestValue.Kapital - zeitraum.Zinsbetrag), HorizontalAlignment.Right))
        cols.Add(New UiColumn(iZinsart, HorizontalAlignment.Left))
        cols.Add(New UiColumn(ZinssatzString(zeitraum)))
        cols.Add(New UiColumn(iGrenzwert, HorizontalAlignment.Left))
        cols.Add(New UiColumn(iOriginaleBetrag, HorizontalAlignment.Left))
        cols.Add(New UiColumn(GetZeitraumString(zeitraum), HorizontalAlignment.Center))
        cols.Add(New UiColumn(GetZinsbetragString(zeitraum), HorizontalAlignment.Right))
        Yield New UiRow(RowTypeInterest.TabellenEintrag, RowType.ThreeColumns, cols)
      Next

    End Function
  End Class
End Namespace
