' Counts the open main claims once and on demand, split by catalogue number into residential rent,
' commercial rent and maintenance. It also moves fixed, non-interest-bearing costs between the two
' starting cost totals. During recalculation it finishes one display row per booking and picks the
' row formatter. UpdateBuchungszeile works on the shared _recalcState: it adjusts the amount, the
' text and the running number, then hands the row to AddBuchung. The count properties share the
' _katalognummernFürStreitgerichtUntersucht flag, so the first one read fills all four counts.
Imports System.ComponentModel
Imports talrevik.business.math.financial
Imports selvolio.zv.business.zvutils
Imports Selvolio.ZV.Core
Imports selvolio.zv.Foko.UI
Imports selvolio.zv.sachstand
Imports talrevik.central.routines
Imports Selvolio.ZV.Settings
Imports Selvolio.ZV.UI.ViewModel
Imports talrevik.central.generic.output
Imports selvolio.zv.routines
Imports selvolio.zv.Foko.StaticRoutines
Imports System.Data.Entity

Namespace Foko

Partial Public Class Forderungskonto
    Implements ICloneable

#Region "Delegates"

    Private Delegate Function CompareDate(ByVal dt1 As Date, ByVal dt2 As Date) As Integer
    Private Delegate Function GetNextDate(ByVal datum As Date, ByVal werktag As Byte,
                                          ByVal count As Integer,
                                          ByVal Datumsverschiebung As DateUtils.GetNextDateEnum,
                                          ByRef intervalForComparison As DateInterval) As Date

#End Region

#Region "Enumerations"
    Private Enum PropertyInError
        Unknown = 0
        Schuldner = 1
        Glaeubiger = 2
    End Enum

    Private Enum SuchrichtungEnum
        Rückwärts = -1
        Vorwärts = 1
    End Enum

#End Region

    Private Shared ReadOnly Property ProzentPunkte As String
        Get
            Return _ProzentPunkte
        End Get
    End Property

#Region "Katalognummern"

    ''' <summary>
    ''' Anzahl der offenen Hauptforderungen, die unter die Kategorie
    ''' "Wohnraummiete" fallen.
    ''' </summary>
    Public ReadOnly Property AnzahlWohnraumMietforderungen() As Integer
        Get
            ' The first read of any count property runs the single counting pass; later reads
            ' return the stored value.
            If Not _katalognummernFürStreitgerichtUntersucht Then
                OffeneHfUndKatalognummernFürStreitgerichtErmitteln()
            End If
            Return _anzahlWohnraumMietforderungen
        End Get
    End Property

    ''' <summary>
    ''' Anzahl der offenen Hauptforderungen, die unter die Kategorie
    ''' "Ladenwohnung/Gewerberaummiete" fallen.
    ''' </summary>
    Public ReadOnly Property AnzahlGewerbeMietforderungen() As Integer
        Get
            If Not _katalognummernFürStreitgerichtUntersucht Then
                OffeneHfUndKatalognummernFürStreitgerichtErmitteln()
            End If
            Return _anzahlGewerbeMietforderungen
        End Get
    End Property

    ''' <summary>
    ''' Anzahl der offenen Hauptforderungen, die unter die Kategorie
    ''' "Unterhalt" fallen.
    ''' </summary>
    Public ReadOnly Property AnzahlUnterhaltsforderungen() As Integer
        Get
            If Not _katalognummernFürStreitgerichtUntersucht Then
                OffeneHfUndKatalognummernFürStreitgerichtErmitteln()
            End If
            Return _anzahlUnterhaltsforderungen
        End Get
    End Property

    ''' <summary>
    ''' Counts are added onto the fields and never reset here, so the flag is what keeps a second
    ''' pass from doubling them. Later changes to _hfSätze are not counted again while the flag
    ''' stays set.
    ''' </summary>
    Private Sub OffeneHfUndKatalognummernFürStreitgerichtErmitteln()
        If Not _katalognummernFürStreitgerichtUntersucht Then
            For Each satz As ClsFokoHfSatz In _hfSätze
                ' Only sets with a positive amount count as open. For example, amounts 100, 0 and
                ' -5 give one open claim. A NaN amount also passes this test, because NaN <= 0 is
                ' False.
                If Not satz.Betrag <= 0.0 Then
                    _anzahlOffeneForderungen += 1
                    ' A set without description text still counts as open but gets no category, so
                    ' the three category counts can add up to less than AnzahlOffeneForderungen.
                    If Not String.IsNullOrEmpty(satz.TextZwischenZeileFuerMb) Then
                        Dim bezeichnung As ClsForderungsbezeichnung = ClsForderungsbezeichnung.TrenneForderungsbezeichnungFürMb(satz.TextZwischenZeileFuerMb)
                        If bezeichnung.Katalognummer.HasValue Then
                            ' The ElseIf order sets priority: a catalogue number found in several
                            ' lists counts only for the first match, checked as residential, then
                            ' commercial, then maintenance.
                            If _katalognummernWohnraumMiete.Contains(bezeichnung.Katalognummer.Value) Then
                                _anzahlWohnraumMietforderungen += 1
                            ElseIf _katalognummernGewerbeMiete.Contains(bezeichnung.Katalognummer.Value) Then
                                _anzahlGewerbeMietforderungen += 1
                            ElseIf _katalognummernUnterhalt.Contains(bezeichnung.Katalognummer.Value) Then
                                _anzahlUnterhaltsforderungen += 1
                            End If
                        End If
                    End If
                End If
            Next
            ' The flag is set only after the whole loop, so an exception part-way leaves partial
            ' counts and the next read adds to them.
            _katalognummernFürStreitgerichtUntersucht = True
        End If
    End Sub

#End Region

#Region "Initialisierung"

    ''' <summary>
    ''' For each fixed cost set that bears no interest, its reference booking amount moves from the
    ''' interest-bearing starting total to the non-interest-bearing one. The sum of the two totals
    ''' stays the same.
    ''' </summary>
    Private Sub KorrigiereKostenAnfangswerte()
        For Each satz As ClsFokoHfSatz In _kosten
            If satz.IsFestgesetzteKosten() AndAlso satz.Zinskennung = Zinsart.Unverzinslich Then
                Dim betrag As Double = satz.Referenzbuchung.Betrag
                ' The threshold is just under half a cent, so amounts that would round to 0.00 are
                ' skipped. For example, 0.004 stays put, while 50.00 adds 50 to the
                ' non-interest-bearing total and takes 50 from the interest-bearing one.
                If betrag > 0.004999999999999 Then
                    _summe.SummeUnverzinslicheKostenAnfangswert += betrag
                    _summe.SummeVerzinslicheKostenAnfangswert -= betrag
                End If
            End If
        Next
    End Sub

#End Region

#Region "Löschen"

#Region "Allgemeines"

    Public ReadOnly Property AnzahlOffeneForderungen() As Integer
        Get
            If Not _katalognummernFürStreitgerichtUntersucht Then
                OffeneHfUndKatalognummernFürStreitgerichtErmitteln()
            End If
            Return _anzahlOffeneForderungen
        End Get
    End Property

#End Region

#End Region

#Region "Buchungen"

    ''' <summary>
    ''' Expects _recalcState to already hold this booking's amount and text. Early exits happen
    ''' before the running number moves, so skipped bookings use up no number.
    ''' </summary>
    Private Sub UpdateBuchungszeile(ByVal modus As ZvTypes.FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As FokoVm)
        Dim zustelldatum As Nullable(Of Date)

        Select Case buchung.Buchungsart
            Case ZvTypes.BuchungsartEnum.ZahlungAllgemein
                ' A payment is shown with a flipped sign, so 100 becomes -100.
                _recalcState.Betrag = -_recalcState.Betrag
            Case ZvTypes.BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer
                _recalcState.Betrag = -_recalcState.Betrag
            Case ZvTypes.BuchungsartEnum.VirtuelleZinsberechnung
                ' A virtual interest calculation that comes to zero gives no row at all.
                If _recalcState.Betrag = 0.0 Then
                    Exit Sub
                End If
                If String.IsNullOrEmpty(_recalcState.Text) Then
                    _recalcState.Text = GetDefaultBuchungstext(buchung)
                End If
            Case ZvTypes.BuchungsartEnum.ZinssatzänderungAlleHf,
                 ZvTypes.BuchungsartEnum.ZinssatzänderungEinzelneHf,
                 ZvTypes.BuchungsartEnum.ZinsartänderungAlleHf,
                 ZvTypes.BuchungsartEnum.ZinsartänderungEinzelneHf,
                 ZvTypes.BuchungsartEnum.ZinsartänderungBasiskosten,
                 ZvTypes.BuchungsartEnum.ZinssatzänderungVerzinslicheKosten
                ' Changes to interest rate or interest type show no amount, only their text.
                _recalcState.Betrag = 0.0
            Case ZvTypes.BuchungsartEnum.DynamischeZinsforderung
                _recalcState.Betrag = 0.0
            Case ZvTypes.BuchungsartEnum.MerkpostenGebühr,
                 ZvTypes.BuchungsartEnum.MerkpostenAuslagen,
                 ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr,
                 ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten
                ' Memo items get a row only in deletion mode, prefixed with "Merkposten: ".
                If modus <> ZvTypes.FokoStatusEnum.FokoLoeschen Then
                    Exit Sub
                End If
                _recalcState.Text = "Merkposten: " & Trim(buchung.Buchungstext)
        End Select

        ' With the static flag set, one payment keeps the current number and clears the flag. For
        ' example, number 4 with the flag set gives the payment number 4, and the next booking
        ' gets 5.
        If _recalcState.LfdNummerStatic AndAlso buchung.Buchungsart = ZvTypes.BuchungsartEnum.ZahlungAllgemein Then
            _recalcState.LfdNummerStatic = False
        Else
            _recalcState.LfdNummer += 1
        End If

        Select Case buchung.Buchungsart
            Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten
                ' Only collection costs that have a claim description get it appended.
                If buchung.Maßnahme = "Inkassokosten" AndAlso Not String.IsNullOrWhiteSpace(buchung.Forderungsbezeichnung) Then
                    _recalcState.Text &= String.Format(", {0}", buchung.Forderungsbezeichnung)
                End If
            Case ZvTypes.BuchungsartEnum.Hauptforderung
                AddForderungsbezeichnung(fokoView, buchung)
            ' Fixed costs and dynamic interest claims add nothing to the text here.
            Case ZvTypes.BuchungsartEnum.FestgesetzteKosten
            Case ZvTypes.BuchungsartEnum.DynamischeZinsforderung
        End Select

        ' Interest-start details are added only to interest-bearing main claims and pre-court
        ' costs.
        If {ZvTypes.BuchungsartEnum.Hauptforderung, ZvTypes.BuchungsartEnum.VorgerichtlicheKosten}.Contains(buchung.Buchungsart) AndAlso buchung.IsVerzinslich() Then
            Select Case buchung.Zinsbeginn
                Case Zinsbeginn.AbZustellung
                    zustelldatum = GetZustelldatum(buchung)
                    ' A service date later than the calculation date is treated as unknown, and
                    ' Nothing is passed on.
                    If zustelldatum.HasValue AndAlso zustelldatum > _berechnungsdatum Then
                        zustelldatum = Nothing
                    End If
                    _recalcState.PatchZustelldatumIntoText(zustelldatum)
                Case Zinsbeginn.AbMbAntrag
                    _recalcState.PatchZustellungAbMbAntragIntoText()
                Case Else
                    If buchung.Buchungsdatum.HasValue AndAlso buchung.Zinsdatum.HasValue Then
                        ' The interest date is shown if the setting asks for it, if it comes after
                        ' the booking date, or if an end date exists. Cyclic claims never pass
                        ' their end date.
                        If _config.ZinsdatumAnzeigen OrElse buchung.Zinsdatum.Value > buchung.Buchungsdatum.Value OrElse buchung.Enddatum.HasValue Then
                            _recalcState.PatchZinsdatumIntoText(buchung.Zinsdatum, If(buchung.IsZyklischeForderung(), Nothing, buchung.Enddatum))
                        End If
                    End If
            End Select
        End If

        ' The subject value is appended only when the flag is set and the booking is one of the
        ' four fee or cost types.
        If _GegenstandswertAusweisen AndAlso CanShowGegenstandswert(buchung) Then
            _recalcState.Text &= _recalcState.RenderGegenstandswert(buchung)
        End If

        ' The disputed note needs a view, the relevance switch and a disputed main claim.
        If buchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung AndAlso fokoView IsNot Nothing AndAlso IsBestritteneHfRelevant AndAlso buchung.IsBestritten Then
            _recalcState.Text &= ", bestrittene Forderung"
        End If

        ' The second argument is False only when interest runs up to a date and no periodic claim
        ' is still running.
        AddBuchung(fokoView, Not _zinsenBisDatum OrElse GetAnzahlLaufendeForderungen() > 0, buchung)
    End Sub

    Private Function CanShowGegenstandswert(ByVal buchung As ClsFokoBuchung) As Boolean
        Select Case buchung.Buchungsart
            Case ZvTypes.BuchungsartEnum.Gebühr,
                 ZvTypes.BuchungsartEnum.VorgerichtlicheKosten,
                 ZvTypes.BuchungsartEnum.SonstigeKosten,
                 ZvTypes.BuchungsartEnum.VerzinslicheGebühr
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Searches forward from the booking's own position for the first MB service booking and
    ''' returns its booking date. For example, in [main claim, payment, MB service] the main claim
    ''' gets the date of the third entry. A service booking returns its own date. The result is
    ''' Nothing if the booking is not in _buchungen or no service follows it.
    ''' </summary>
    Public Function GetZustelldatum(ByVal buchung As ClsFokoBuchung) As Nullable(Of Date)
        Dim index As Integer = _buchungen.IndexOf(buchung)
        If index < 0 Then
            Return Nothing
        End If

        Dim zustelldatum As Nullable(Of Date) = Nothing
        For i As Integer = index To _buchungen.Count - 1
            Dim kandidat As ClsFokoBuchung = _buchungen(i)
            If kandidat.Buchungsart = ZvTypes.BuchungsartEnum.ZustellungMb Then
                zustelldatum = kandidat.Buchungsdatum
                Exit For
            End If
        Next
        Return zustelldatum
    End Function

#Region "Uebersicht"

    ''' <summary>
    ''' Ermittelt die Anzahl der Forderungen, die aktuell noch
    ''' auflaufen. Ankerpunkt ist 1 Tag ab jetzt. Teilzahlungen,
    ''' die in der Zukunft vorgenommen werden, sollen kein Hindernis
    ''' sein, alle am heutigen Tage sowieso nicht.
    ''' Wird zum Beispiel zur Feststellung verwendet, ob eine bis
    ''' auf die Kosten vollständig beglichene Forderung gegen
    ''' Übereignung rückabgewickelt wird.
    ''' </summary>
    ''' <returns>
    ''' Anzahl der noch laufenden Forderungen.
    ''' </returns>
    Public Function GetAnzahlLaufendeForderungen() As Integer

        ' Adds up the six per-interval lists, so a claim held in none of them is not counted.
        Return _hfJährlich.Count + _hfHalbjährlich.Count _
            + _hfVierteljährlich.Count + _hfMonatlich.Count _
            + _hfWöchentlich.Count + _hfTäglich.Count

    End Function

#End Region

#End Region

    ''' <summary>
    ''' A single-line description or a set parameter 59 chooses the first formatter family;
    ''' otherwise the II family is used. In either family the alternative layout wins over separate
    ''' costs. For example, a multi-line description with both flags set gives
    ''' AlternativFormatterII.
    ''' </summary>
    Private Function CreateFormatter(forderungsbezeichnungEinzeilig As Boolean) As UI.IUiRowFormatter

        If forderungsbezeichnungEinzeilig OrElse Parameter.IsSet(59, CompareMethod.Text) Then
            If AlternativeDarstellung Then
                Return New AlternativFormatter(Stammdaten)
            ElseIf KostenGetrennt Then
                Return New KostenGetrenntFormatter(Stammdaten)
            End If

            Return New DefaultFormatter(Stammdaten)
        Else
            If AlternativeDarstellung Then
                Return New AlternativFormatterII(Stammdaten)
            ElseIf KostenGetrennt Then
                Return New KostenGetrenntFormatterII(Stammdaten)
            End If

            Return New DefaultFormatterII(Stammdaten)
        End If
    End Function

End Class

End Namespace
