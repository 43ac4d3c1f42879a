' Keeps the interest and cost bookkeeping of a claim account consistent: main claims in _hfSätze,
' cost items in _kosten, running totals in _summe and per-debtor totals in
' _stammdaten.EinzelkostenSchuldner. Read-only queries sum cost amounts per debtor by interest
' category. The mutating routines move a cost between interest-bearing and non-interest states and
' shift its amount between the matching totals in the same step. Bookings set the interest type,
' rate and start date of main claims. Waivers reduce a claim's interest or principal and record
' the waived amount both in the claim's ErlassInfo and in _summe.
Option Strict On
Imports selvolio.zv.Core

Namespace Foko
Partial Public Class Forderungskonto
#Region " Member "
#End Region

#Region " Properties "
    ''' <summary>
    ''' Adds up main-claim amounts whose between-line text parses to catalog number 50. When
    ''' parameter 102 is set, the loop is skipped and 0 is returned.
    ''' </summary>
    Public Function SummeInkassokostenAlsHf() As Double
        Dim summe As Double = 0
        If Not Parameter.IsSet(102, CompareMethod.Text) Then
            For Each hf In _hfSätze
                ' Amounts below 0.005 would round to 0.00 at two decimals, so they are ignored.
                ' AndAlso ensures blank texts are never parsed.
                If hf.Betrag >= 0.004999999999999 AndAlso Not String.IsNullOrWhiteSpace(hf.TextZwischenZeileFuerMb) Then
                    If ClsForderungsbezeichnung.TrenneForderungsbezeichnungFürMb(hf.TextZwischenZeileFuerMb).Katalognummer = 50 Then
                        summe += hf.Betrag
                    End If
                End If
            Next
        End If
        Return summe
    End Function
#End Region

#Region " Events "
    ''' <summary>
    ''' Cancelled bookings change nothing. Otherwise, every main claim and cost whose interest
    ''' starts at the last debit booking date is pinned to this booking's date. After that its
    ''' Zinsbeginn no longer matches the condition, so later bookings leave it alone.
    ''' </summary>
    Private Sub AktualisiereZinsbeginndatum(buchung As ClsFokoBuchung)
        If buchung.Storniert = True Then Return

        For Each hf In _hfSätze
            If hf.Zinsbeginn = Zinsbeginn.Letztes_Sollbuchungsdatum Then
                hf.Zinsbeginn = Zinsbeginn.Datum
                hf.Zinsdatum = buchung.Buchungsdatum
            End If
        Next
        For Each hf In _kosten
            If hf.Zinsbeginn = Zinsbeginn.Letztes_Sollbuchungsdatum Then
                hf.Zinsbeginn = Zinsbeginn.Datum
                hf.Zinsdatum = buchung.Buchungsdatum
            End If
        Next
    End Sub
#End Region

#Region " Methods "
    Friend Function BerechneSummeFestVerzinslicherKosten(ByVal schuldner As Integer) As Double
        ' Costs assigned to other debtors are excluded; an empty match gives a sum of 0.
        Return (From x In _kosten Where x.SchuldnerZuordnung = schuldner AndAlso x.IsFestVerzinst()).Sum(Function(x) x.Betrag)
    End Function

    Friend Function BerechneSummeFestgesetzterBasiszinsKosten(ByVal schuldner As Integer) As Double
        ' Uses the same filter as BerechneSummeBasiszinskosten, so both return the same value.
        Return (From x In _kosten Where x.SchuldnerZuordnung = schuldner AndAlso x.IsFestgesetzt()).Sum(Function(x) x.Betrag)
    End Function

    Friend Function BerechneSummeUnverzinslicheKosten(ByVal schuldner As Integer) As Double
        ' Mixed-interest costs are counted as non-interest here.
        Return (From x In _kosten Where x.SchuldnerZuordnung = schuldner AndAlso (x.IsUnverzinst() Or x.IsMisch())).Sum(Function(x) x.Betrag)
    End Function

    Friend Function BerechneSummeVerzinslicheKosten(ByVal schuldner As Integer) As Double
        Return (From x In _kosten Where x.SchuldnerZuordnung = schuldner AndAlso x.IsVerzinst()).Sum(Function(x) x.Betrag)
    End Function

    Friend Function BerechneSummeKosten(ByVal schuldner As Integer) As Double
        ' Sums all of the debtor's costs, whatever their interest category.
        Return (From x In _kosten Where x.SchuldnerZuordnung = schuldner).Sum(Function(x) x.Betrag)
    End Function

    ''' <summary>
    ''' Only fixed costs marked Diskont are switched off; other interest kinds pass through the
    ''' Select unchanged. The marker left behind (Zinsart "D", Unverzinst, rate 0) is exactly what
    ''' ReactivateBasiszinskosten looks for. Example: a 100.00 Diskont cost lowers the
    ''' interest-bearing total by 100.00 and raises the non-interest total by 100.00.
    ''' </summary>
    Private Sub ClearBasiszinskosten()
        For Each kost In _kosten
            If kost.IsFestgesetzteKosten() Then
                Select Case kost.Zinskennung
                    Case Zinsart.Diskont
                        kost.Zinsart = "D"
                        kost.Zinskennung = Zinsart.Unverzinst
                        kost.Zinssatz = 0
                        _summe.SummeVerzinslicheKosten -= kost.Betrag
                        _summe.SummeUnverzinslicheKosten += kost.Betrag
                End Select
            End If
        Next
    End Sub

    Private Sub ReactivateBasiszinskosten()
        For Each kost In _kosten
            If kost.IsFestgesetzteKosten() Then
                ' All three marker fields must match, so costs that were non-interest for other
                ' reasons are not turned back on.
                If Not String.IsNullOrWhiteSpace(kost.Zinsart) AndAlso kost.Zinsart = "D" AndAlso kost.Zinskennung = Zinsart.Unverzinst AndAlso kost.Zinssatz = 0 Then
                    kost.Zinskennung = Zinsart.Diskont
                    ' The rate becomes 5 whatever it was before clearing, because
                    ' ClearBasiszinskosten set it to 0 without keeping the old value.
                    kost.Zinssatz = 5
                    _summe.SummeVerzinslicheKosten += kost.Betrag
                    _summe.SummeUnverzinslicheKosten -= kost.Betrag
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds a rate delta to fixed costs that have no Zinsart letter. Example: rate 2 plus delta -2
    ''' gives 0, so the cost becomes non-interest and its amount moves to the non-interest total. A
    ''' later delta of +3 gives 3, and since the old rate was below 0.001 the amount moves back.
    ''' </summary>
    Private Sub ZinsänderungFestverzinslicherKosten(ByVal zinssatz As Double)
        For Each kost In _kosten
            If kost.IsFestgesetzteKosten() AndAlso String.IsNullOrWhiteSpace(kost.Zinsart) Then
                Dim s As Double = kost.Zinssatz
                kost.Zinssatz += zinssatz
                ' Results under 0.001 count as zero, which absorbs floating-point residue from the
                ' addition and clamps negative results.
                If kost.Zinssatz < 0.001 Then
                    kost.Zinssatz = 0
                    kost.Zinskennung = Zinsart.Unverzinst
                    _summe.SummeUnverzinslicheKosten += kost.Betrag
                    _summe.SummeVerzinslicheKosten -= kost.Betrag
                Else
                    kost.Zinskennung = Zinsart.Verzinst
                    ' Amounts move between the totals only when the rate crosses zero. A change
                    ' from one positive rate to another leaves both totals unchanged.
                    If s < 0.001 Then
                        _summe.SummeUnverzinslicheKosten -= kost.Betrag
                        _summe.SummeVerzinslicheKosten += kost.Betrag
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub ZinsänderungUnverzinslicherFestgesetzterKosten()
        'wird in foko only einmal durchlaufen
        Dim nSch As Integer = _stammdaten.EinzelkostenSchuldner.Count - 1
        For Each kost In _kosten
            If kost.IsFestgesetzteKosten() AndAlso kost.Zinskennung = Zinsart.Unverzinst Then
                ' A debtor assignment beyond the last index falls back to entry 0. Example: with 3
                ' entries, nSch is 2, so assignment 5 maps to 0.
                Dim nSch1 As Integer = If(kost.SchuldnerZuordnung <= nSch, kost.SchuldnerZuordnung, 0)
                If String.IsNullOrWhiteSpace(kost.Zinsart) Then
                    ' Costs with a blank Zinsart become interest-bearing at rate 4. Costs marked
                    ' "D" instead take their reference booking's rate and become Diskont.
                    kost.Zinssatz = 4
                    kost.Zinskennung = Zinsart.Verzinst
                    ' Per-debtor totals are adjusted only when there is more than one entry. The
                    ' cost's own fields change either way.
                    If nSch > 0 Then
                        _stammdaten.EinzelkostenSchuldner(nSch1).UnverzinslicheKosten -= kost.Betrag
                        ' Clamps values under half a cent to 0, which also removes negative
                        ' results of the subtraction.
                        If _stammdaten.EinzelkostenSchuldner(nSch1).UnverzinslicheKosten < 0.004999999999999 Then _
                            _stammdaten.EinzelkostenSchuldner(nSch1).UnverzinslicheKosten = 0
                        _stammdaten.EinzelkostenSchuldner(nSch1).VerzinslicheKosten += kost.Betrag
                    End If
                ElseIf kost.Zinsart.Trim = "D" Then
                    kost.Zinssatz = kost.Referenzbuchung.Zinssatz
                    kost.Zinskennung = Zinsart.Diskont
                    'Verzinsliche Kosten gibts nicht mehr, bei Andersetzung zwischen PG und Basis: nur die Basis übernimmt die Kosten !
                    If nSch > 0 Then
                        _stammdaten.EinzelkostenSchuldner(nSch1).UnverzinslicheKosten -= kost.Betrag
                        If _stammdaten.EinzelkostenSchuldner(nSch1).UnverzinslicheKosten < 0.004999999999999 Then _
                            _stammdaten.EinzelkostenSchuldner(nSch1).UnverzinslicheKosten = 0
                        ' Diskont costs move into Basiskosten, not into VerzinslicheKosten as in
                        ' the blank-Zinsart branch.
                        _stammdaten.EinzelkostenSchuldner(nSch1).Basiskosten += kost.Betrag
                    End If
                End If
            End If
        Next
    End Sub

    Friend Function BerechneSummeBasiszinskosten(schuldner As Integer) As Double
        Return (From x In _kosten Where x.SchuldnerZuordnung = schuldner AndAlso x.IsFestgesetzt()).Sum(Function(x) x.Betrag)
    End Function

    Private Function BerechneSummeVerzugszinsen(schuldner As Integer) As Double
        ' Zinsart is compared with "V" as a whole string, not by its first letter as elsewhere in
        ' this class.
        Return (From x In _kosten Where x.SchuldnerZuordnung = schuldner AndAlso x.Zinsart = "V").Sum(Function(x) x.Betrag)
    End Function

    ''' <summary>
    ''' A negative hfNummer applies the booking to every main claim. Otherwise the target is found
    ''' by the booking's own HfNummer, not by the parameter.
    ''' </summary>
    Private Sub ÄndereZinsartHf(buchung As ClsFokoBuchung, hfNummer As Integer)

        ' Booking numbers above the claim count return early without touching any claim.
        If buchung.HfNummer > _hfSätze.Count Then Return

        For Each hf In _hfSätze
            If hfNummer < 0 OrElse hf.LfdNummer = buchung.HfNummer Then

                ' Lt. Anforderung vom 31.01.2018 Füllung des Zinsdatums => 0-Zins-HF entstehen
                '     Anforderung zurück genommen am 08.02.2021 (Bug 5555 ff)
                Dim s As String = Trim(buchung.Zinsart) & " "
                Dim z As Double = buchung.Zinssatz
                With hf
                    ' A zero-rate claim that does not start at the last debit date gets this
                    ' booking's date as its Datum, but only if it has none yet.
                    If .Zinssatz = 0 AndAlso .Zinsbeginn <> Zinsbeginn.Letztes_Sollbuchungsdatum Then
                        If Not .Datum.HasValue Then .Datum = buchung.Buchungsdatum
                    End If
                    Select Case Mid(s, 1, 1)
                        Case "D" : .Zinskennung = Zinsart.Diskont : .Zinssatz = z
                        Case "K" : .Zinskennung = Zinsart.Korrent : .Zinssatz = z
                        Case "M" : .Zinskennung = Zinsart.Misch : .Zinssatz = z
                        Case "T" : .Zinskennung = Zinsart.TZS : .Zinssatz = z
                        ' The "S" letter is rejected with an exception before any marker letter is
                        ' merged in.
                        Case "S" : Throw New NotImplementedException("Als Sonderzins sind nur Diskont und Korrent immplementriert")
                        Case Else : .Zinskennung = Zinsart.Verzinst : .Zinssatz = z
                    End Select
                    ' Scans the claim's current Zinsart, before it is overwritten, for the first
                    ' of these letters in array order, and keeps it as a prefix. Example: current
                    ' Zinsart "WD" with booking type "K" gives "WK".
                    Dim sonder = New String() {"Z", "W", "L", "V", "H", "J"}
                    Dim ms As String = String.Empty
                    For Each m In sonder
                        If InStr(1, .Zinsart, m, CompareMethod.Binary) > 0 Then
                            ms = m
                            Exit For
                        End If
                    Next
                    Select Case .Zinskennung
                        Case Zinsart.Diskont : .Zinsart = ms & "D"
                        Case Zinsart.Korrent : .Zinsart = ms & "K"
                        Case Zinsart.Misch : .Zinsart = ms & "M"
                        Case Zinsart.TZS : .Zinsart = ms & "T"
                        ' A plain interest-bearing claim keeps only the marker letter, or an empty
                        ' Zinsart.
                        Case Zinsart.Verzinst : .Zinsart = ms
                        Case Else : .Zinsart = (ms & " ").Substring(0, 1)
                    End Select
                    .Mindestzins = buchung.Mindestzins
                    .Maximalzins = buchung.Maximalzins
                End With
                ' In single-claim mode the loop stops at the first match.
                If hfNummer >= 0 Then Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' The booking's Betrag is a rate delta added to the claim's Zinssatz, not a money amount. Here
    ''' the target is matched by the hfNummer parameter.
    ''' </summary>
    Private Sub ÄndereZinssatzHf(buchung As ClsFokoBuchung, hfNummer As Integer)
        If buchung.Storniert Then Return

        For Each hf In _hfSätze
            If hfNummer < 0 OrElse hf.LfdNummer = hfNummer Then
                ' For a zero-rate claim, a missing Datum is filled first. Only when Datum already
                ' exists is a missing Zinsdatum filled, so a single booking fills at most one of
                ' them.
                If hf.Zinssatz = 0 AndAlso hf.Zinsbeginn <> Zinsbeginn.Letztes_Sollbuchungsdatum Then
                    If Not hf.Datum.HasValue Then
                        hf.Datum = buchung.Buchungsdatum
                    ElseIf Not hf.Zinsdatum.HasValue Then
                        '20150111: Eine Übernahme von Foko3-Forderungen, die Nachkomma-Stellen beim dynamisch berechneten Zinssatz haben, führen zur Aufwertung 
                        'des Zinsfaktors, z.B. 4.99999997835517%, wenn in Foko3 6.75% im Zinsjahr, Übernahmedatum und in den beiden Tagen vorher jeweils 0% 
                        'lauteten (Banklogik). Führt in Foko7 zur Zinsart=Vorübergehend unverzinst statt Zinskennung "T" und einem Wert bei den unbezahlten 
                        'Hauptforderungszinsen in double-Schreibweise
                        'Bei der ersten Änderung des Zinssatzes wird das Zinsdatum mit dem Eingangsdatum der aktuellen Buchung gefüllt. Die weiteren Änderungen 
                        'des Zinssatzes passieren mit Eingangsdatum des Folgetages. Daher erhält das anzugebende Zinsdatum der Hintergrund des Datums der 
                        'aktuellen Buchung.
                        hf.Zinsdatum = buchung.Buchungsdatum
                    End If
                End If
                With hf
                    .Zinssatz += buchung.Betrag
                    ' Rates are floored at 0 unless the claim's interest kind is one of the
                    ' Sonderzinsarten; those may keep a negative rate. Example: rate 1.5 with
                    ' delta -2 becomes 0 for an ordinary claim and stays -0.5 otherwise.
                    If Not Sonderzinsarten.Contains(hf.Zinskennung) AndAlso hf.Zinssatz < 0 Then hf.Zinssatz = 0
                End With
                If hfNummer >= 0 Then Exit For
            End If
        Next

        ' Only single-claim changes reset HfNummerZahlungsverteilung; changes applied to all
        ' claims leave it as it is.
        If hfNummer >= 0 Then _recalcState.HfNummerZahlungsverteilung = 0
    End Sub

    ''' <summary>
    ''' Missing ErlassInfo is created first so its amounts can be added to. A given amount at least
    ''' as large as the open interest waives all of it and reports the excess. Example: 30.00 open
    ''' and 50.00 given waives 30.00 and reports a remainder of 20.00. A smaller amount is
    ''' subtracted; no threshold is needed, because the result stays positive.
    ''' </summary>
    Private Function ErlasseZinsen(ByRef hf As ClsFokoHfSatz, erlassbetrag As Double?) As OperationResult
        Dim result As New OperationResult(ResultState.Ok, "")
        If hf.ErlassInfo Is Nothing Then hf.ErlassInfo = New ErlassInfo()

        Dim einf As ErlassInfo
        Dim summe As ClsFokoSumme

        If erlassbetrag.HasValue Then
            If erlassbetrag.Value >= hf.MbZinsbetrag Then
                'Bestimmte Hauptforderung komplett erlassen
                einf = hf.ErlassInfo : einf.Zinsbetrag += hf.MbZinsbetrag
                summe = _summe : summe.SummeErlassenerHfZinsen += hf.MbZinsbetrag
                result = New OperationResult(ResultState.WithWarnings, ", von Zinsen der Hauptforderung Nr. " & hf.LfdNummer _
                    & " wurden erlassen " & hf.MbZinsbetrag.ToString("#,###,##0.00") & " " & Währung _
                    & ", Restbetrag " & (erlassbetrag.Value - hf.MbZinsbetrag).ToString("#,###,##0.00") & " " & Währung)
                'Forderung neutralisieren !
                hf.MbZinsbetrag = 0
            Else
                einf = hf.ErlassInfo : einf.Zinsbetrag += erlassbetrag.Value
                hf.MbZinsbetrag -= erlassbetrag.Value
                summe = _summe : summe.SummeErlassenerHfZinsen += erlassbetrag.Value

                result = New OperationResult(ResultState.WithWarnings, ", von Zinsen der Hauptforderung Nr. " & hf.LfdNummer _
                    & " wurden erlassen  " & erlassbetrag.Value.ToString("#,###,##0.00") & " " & Währung)
            End If
        Else
            ' Without an amount, anything from half a cent upward is waived completely. Smaller
            ' balances count as already settled and produce only an informational result.
            If hf.MbZinsbetrag >= 0.004999999999999 Then
                'Alle verbleibenden Hauptforderungen komplett erlassen
                einf = hf.ErlassInfo : einf.Zinsbetrag += hf.MbZinsbetrag
                summe = _summe : summe.SummeErlassenerHfZinsen += hf.MbZinsbetrag
                result = New OperationResult(ResultState.WithWarnings, "," & " Zinsen der Hauptforderung Nr. " & hf.LfdNummer _
                    & " wurden in Höhe von " & hf.MbZinsbetrag.ToString("#,###,##0.00") & " " & Währung & " komplett erlassen")
                'Forderung neutralisieren !
                hf.MbZinsbetrag = 0

                ' Zinsart und -Faktor löschen (Zinsen fallen ab nächstem Oktber (1. Jan) wieder an)      Auftrag 3352    1.12.2011
                hf.Zinsart = String.Empty
                ' After a full waiver without an amount, the claim's interest type is cleared and
                ' it becomes non-interest. The given-amount branches keep the interest settings.
                hf.Zinssatz = 0
                hf.Zinskennung = Zinsart.Unverzinst
            Else
                result = New OperationResult(ResultState.WithInformation, " (Zinsen sind bereits getilgt)")
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Mirrors ErlasseZinsen for the principal amount and SummeErlassenerHf. Unlike the interest
    ''' version, a full waiver without an amount does not change the claim's interest settings.
    ''' </summary>
    Private Function ErlasseForderung(ByRef hf As ClsFokoHfSatz, erlassbetrag As Double?) As OperationResult
        Dim result As New OperationResult(ResultState.Ok, "")
        If hf.ErlassInfo Is Nothing Then hf.ErlassInfo = New ErlassInfo()

        Dim einf As ErlassInfo
        Dim summe As ClsFokoSumme

        If erlassbetrag.HasValue Then
            ' When the amount covers the principal, only the principal is booked as waived; the
            ' excess appears solely in the message. Example: principal 80.00 and amount 100.00
            ' waives 80.00 and reports 20.00.
            If erlassbetrag.Value >= hf.Betrag Then
                'Bestimmte Hauptforderung komplett erlassen
                einf = hf.ErlassInfo : einf.Forderungsbetrag += hf.Betrag
                summe = _summe : summe.SummeErlassenerHf += hf.Betrag
                result = New OperationResult(ResultState.WithWarnings, ", von Hauptforderung Nr. " & hf.LfdNummer _
                    & " wurden erlassen " & hf.Betrag.ToString("#,###,##0.00") & " " & Währung _
                    & ", Restbetrag " & (erlassbetrag.Value - hf.Betrag).ToString("#,###,##0.00") & " " & Währung)
                'Forderung neutralisieren !
                hf.Betrag = 0
            Else
                einf = hf.ErlassInfo : einf.Forderungsbetrag += erlassbetrag.Value
                hf.Betrag -= erlassbetrag.Value
                summe = _summe : summe.SummeErlassenerHf += erlassbetrag.Value

                result = New OperationResult(ResultState.WithWarnings, ", von Hauptforderung Nr. " & hf.LfdNummer _
                    & " wurden erlassen  " & erlassbetrag.Value.ToString("#,###,##0.00") & " " & Währung)
            End If
        Else
            ' The half-cent threshold treats principals that would round to 0.00 as already
            ' settled.
            If hf.Betrag >= 0.004999999999999 Then
                'Alle verbleibenden Hauptforderungen komplett erlassen
                einf = hf.ErlassInfo : einf.Forderungsbetrag += hf.Betrag
                summe = _summe : summe.SummeErlassenerHf += hf.Betrag
                result = New OperationResult(ResultState.WithWarnings, "," & " Hauptforderung Nr. " & hf.LfdNummer _
                    & " wurde in Höhe von " & hf.Betrag.ToString("#,###,##0.00") & " " & Währung & " komplett erlassen")
                'Forderung neutralisieren !
                hf.Betrag = 0
            Else
                result = New OperationResult(ResultState.WithInformation, " (Forderung ist bereits getilgt)")
            End If
        End If

        Return result
    End Function

#End Region

End Class
End Namespace
