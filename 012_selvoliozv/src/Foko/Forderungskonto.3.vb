' Read-only queries of the partial Forderungskonto class over its booking lists (_buchungen,
' _kosten, _hfSätze, _dynamischeZinsforderungen) and its Stammdaten. They return filtered cost
' rows, interest sums, payments since the MB booking date, VAT rates, and display labels for the
' creditor and the claim. Several sums start from a total in Summe, subtract per-row MbZinsbetrag
' values, and clamp small or negative remainders to zero. The VAT path runs from the two public
' rate methods into GetMehrwertsteuersatzIntern, which for the Forderungskonto variant reads the
' lazily cached Vorsteuerabzug flag of the first creditor. Shared helpers compare two accounts and
' test dates against fee-law cut-over dates, and two private subs write summary lines into a
' FokoVm around a payment.
Imports galvolin
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.stm
Imports Selvolio.ZV.UI.ViewModel

Imports selvolio.zv.Core
Imports selvolio.zv.Akten
Imports selvolio.zv.Adressen

Namespace Foko
Partial Public Class Forderungskonto
    Implements ICloneable


    'Lesezugriffe




    'Hf, Zinsen und Kosten zur aktuellen Berechnung

    ''' <summary>
    '''   Liefert alle Kostenfoko-Zeilen, deren Betrag größer Null ist und
    '''   deren Referenzbuchung eine festgesetzte Kosten sind.
    ''' </summary>
    Public Function GetFestgesetzteKosten() As ColFokoHfSatz

        Dim result As New ColFokoHfSatz()

        For Each fokoHfSatz As ClsFokoHfSatz In _kosten
            ' Only rows of 0.005 or more are kept, so zero, negative and tiny fixed-cost rows are
            ' left out.
            If fokoHfSatz.IsFestgesetzteKosten AndAlso fokoHfSatz.Betrag > 0.004999999999999 Then
                result.Add(fokoHfSatz)
            End If
        Next
        Return result

    End Function
    ''' <summary>
    '''   Liefert die letzte Geschäftsgebühr-Buchung, deren Berechnungsgrundlage
    '''   eine Mahnschreiben-Gebühr ist.
    ''' </summary>
    Public Function GetVorgerichtlicheVergütung() As ClsFokoBuchung

        ' Where keeps booking order, and LastOrDefault returns the latest matching booking, or
        ' Nothing when none matches; the Select passes items through unchanged.
        Return (_buchungen.Where(
                    Function(x)
                        Return (_BuchungsartenGeschäftsgebühren.Contains(x.Buchungsart) AndAlso
                            Core.Extensions.BerechnungsartExtensions.IsMahnschreibenGebuehr(x.Berechnungsgrundlage))
                    End Function) _
                .Select(Function(x) x) _
                .LastOrDefault())

    End Function

    ''' <summary>
    '''   Liefert alle vor dem ersten Vollstreckungsauftrag gebuchten Zinsen.
    '''   Nach dem ersten Vollstreckungsauftrags ist die Aufzeichnung
    '''   der Zinsen im Kostenstips unerheblich, da jeder Rückstand einen
    '''   eigenen Zinslauf auslöst.
    ''' </summary>
    Public Function GetGebuchteZinsforderung() As Double

        Dim rückstandZinsen As Double

        ' Files whose index is above the configured NVIndex derive the interest from totals. All
        ' others return the value that the recalculation stored in _recalcState.
        If _ZvAktennummer.AsAktenindex > _config.NVIndex Then

            ' Example: total interest 120, HfSätze MbZinsbetrag 80 and 30, dynamic-claim interest
            ' 5, leaves 5. With dynamic interest 15 the result would be -5, which the check below
            ' turns into 0.
            rückstandZinsen = Summe.SummeHauptforderungszinsen

            For Each fokoHfSatz As ClsFokoHfSatz In HfSätze
                rückstandZinsen -= fokoHfSatz.MbZinsbetrag
            Next

            rückstandZinsen -= GetSummeZinsenDynamischerZinsforderungen()

            If rückstandZinsen < 0.004999999999999 Then
                rückstandZinsen = 0
            End If
            Return rückstandZinsen
        Else
            Return _recalcState.GebuchteZinsforderung
        End If


    End Function

    Public Function GetSummeFestgesetzterKostenUnverzinslich() As Double

        Dim result As Double = 0

        For Each fokoHfSatz As ClsFokoHfSatz In _kosten
            ' Unlike GetFestgesetzteKosten, these two sums select by Referenzbuchung.Buchungsart
            ' and include rows of any amount, negatives too. The verzinslich and unverzinslich
            ' variants split the same set of rows, so together they give the full fixed-cost
            ' total.
            If fokoHfSatz.Referenzbuchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten AndAlso Not fokoHfSatz.IsVerzinslich Then
                result += fokoHfSatz.Betrag
            End If
        Next
        Return result

    End Function

    Public Function GetSummeFestgesetzterKostenVerzinslich() As Double

        Dim result As Double = 0

        For Each fokoHfSatz As ClsFokoHfSatz In _kosten
            If fokoHfSatz.Referenzbuchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten AndAlso fokoHfSatz.IsVerzinslich Then
                result += fokoHfSatz.Betrag
            End If
        Next
        Return result

    End Function

    ''' <summary>
    '''   Liefert die Summe aller zum Zeitpunkt des Rückstandes im Kostenstips
    '''   notierten Zinsen für dynamische Zinsforderungen.
    ''' </summary>
    Public Function GetSummeZinsenDynamischerZinsforderungen() As Double

        Dim result As Double = 0

        ' GetGebuchteZinsforderung subtracts this sum from the total main-claim interest.
        For Each foko As ClsFokoHfSatz In _dynamischeZinsforderungen
            result += foko.MbZinsbetrag
        Next
        Return result

    End Function


    ''' <summary>
    '''   Liefert alle bis zum MB-Datum gebuchten Zinsen auf Kosten
    ''' </summary>
    Public Function GetGebuchtenRückstandKostenzinsen() As Double

        ' This uses the same subtraction pattern as GetGebuchteZinsforderung, applied to the cost
        ' rows: cost interest 12 minus row amounts 10 leaves 2. A remainder under 0.005 becomes 0.
        Dim result As Double = Summe.SummeKostenzinsen

        For Each fokoHfSatz As ClsFokoHfSatz In Kosten
            result -= fokoHfSatz.MbZinsbetrag
        Next

        If result < 0.004999999999999 Then result = 0
        Return result

    End Function


    Public Function GetZahlungenAbMbDatum() As IEnumerable(Of ClsFokoBuchung)

        Dim result As IList(Of ClsFokoBuchung) = New List(Of ClsFokoBuchung)

        ' Without a booked MB and its date there is no cut-off, so an empty list is returned.
        If Not _summe.MbGebucht Then Return result
        If Not _summe.MbGebuchtAm.HasValue Then Return result

        For Each buchung In _buchungen
            ' Cancelled, tiny or zero, undated and non-payment bookings are skipped. The date test
            ' is inclusive, so a payment on the MB day itself is returned.
            If Not buchung.Storniert AndAlso _
                buchung.Betrag > 0.004999999999999 AndAlso _
                buchung.Buchungsdatum.HasValue AndAlso _
                buchung.IsZahlung AndAlso _
                buchung.Buchungsdatum.Value >= _summe.MbGebuchtAm.Value Then
                result.Add(buchung)
            End If
        Next

        Return result

    End Function


    Public ReadOnly Property GetVorsteuerabzugFürErstenGläubiger() As Boolean
        Get
            ' The nullable field is filled only when it has no value, so the creditor lookup runs
            ' once until something clears the field.
            If Not _VorsteuerabzugErsterGläubiger.HasValue Then
                _VorsteuerabzugErsterGläubiger = GetVorsteuerabzugFürErstenGläubigerIntern()
            End If
            Return _VorsteuerabzugErsterGläubiger.Value
        End Get
    End Property

    ''' <summary>
    '''   Liefert für die angegebenene Buchungsart aus dem Mehrwertsteuerkatalog das Datum zum
    '''   letzten Anpassung des Steuersatzes.
    '''   Wenn die Forderung keine Mehrwertsteuer enthält, wird 0 als Mehrwertsteueranteil geliefert
    '''   (bspw. Pfändungsauftrag) 
    ''' </summary>
    Public Function GetMehrwertsteuersatzForderungskonto(ByVal buchungsart As ZvTypes.BuchungsartEnum, ByVal datum As Date) As Double

        ' Passes False, so a first creditor entitled to deduct input tax gets a rate of 0 here;
        ' the Aktenkonto variant ignores that flag.
        Return GetMehrwertsteuersatzIntern(buchungsart, datum, False)

    End Function

    ''' <summary>
    '''    Liefert für die angegebenene Buchungsart aus dem Mehrwertsteuerkatalog das Datum zum
    '''    letzten Anpassung des Steuersatzes.
    ''' </summary>
    Public Function GetMehrwertsteuersatzAktenkonto(ByVal buchungsart As ZvTypes.BuchungsartEnum, ByVal datum As Date) As Double

        Return GetMehrwertsteuersatzIntern(buchungsart, datum, True)

    End Function

    Private Function GetMehrwertsteuersatzIntern(ByVal buchungsart As ZvTypes.BuchungsartEnum, ByVal datum As Date, ByVal mwstAkto As Boolean) As Double

        Select Case buchungsart

            ' Only these four booking types can carry VAT; every other type goes to Case Else and
            ' returns 0.
            Case ZvTypes.BuchungsartEnum.Gebühr, _
                 ZvTypes.BuchungsartEnum.SonstigeKosten, _
                 ZvTypes.BuchungsartEnum.VerzinslicheGebühr, _
                 ZvTypes.BuchungsartEnum.MerkpostenEvGebühr

                ' Own claims and foreign matters give 0 in both variants.
                If _stammdaten.EigeneAnsprüche _
                        OrElse _stammdaten.Auslandsangelegenheit _
                        OrElse (Not mwstAkto AndAlso GetVorsteuerabzugFürErstenGläubiger) Then
                    Return 0
                Else
                    ' A central setting of 0 switches VAT off; otherwise the rate valid on datum
                    ' is used.
                    Return If(Core.MehrwertsteuerUtils.GetMehrwertsteuersatzFromCentralSettings() = 0,
                            0D,
                            Core.MehrwertsteuerUtils.GetMehrwertsteuerSatz(datum))
                End If

            Case Else

                Return 0

        End Select
    End Function


    ''' <summary>
    '''   Liefert die Einstellung "Berechtigung zum Vorsteuerabzug" im Adressblatt
    '''   des ersten Gläubigers.
    ''' </summary>
    ''' <remarks>
    '''   Forderungskonto.Stammdaten ist Null oder enthält mehr als einen Gläubiger
    '''   Akte ist Null
    ''' </remarks>
    Private Function GetVorsteuerabzugFürErstenGläubigerIntern() As Boolean

        ' These two conditions already give a VAT rate of 0 in GetMehrwertsteuersatzIntern;
        ' returning True keeps the cached flag consistent with them.
        If EigeneAnsprüche OrElse _stammdaten.Auslandsangelegenheit Then
            Return True
        End If

        ' Depending on the conversion state, either the creditor is matched by address number, or
        ' the first creditor participant of the file is used directly.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.braextract) Then

            Dim lAdrNummer As Int32 = Akte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.RABTNT_glaeubiger, 1).lAdressnummer

            ' If the file's first creditor has the same address as the first creditor in
            ' Stammdaten, its flag is used. Otherwise every creditor participant with that address
            ' is searched, and as a last resort the flag is read from the address record.
            If lAdrNummer = _stammdaten.Gläubiger(0).Adressnummer Then

                Return Akte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.RABTNT_glaeubiger, 1).yVorsteuerabzug <> 0

            Else

                For Each Gläubiger As clsAktenbeteiligter In Akte.colAktenbeteiligte
                    If Gläubiger.lBeteiligtenArt = RABeteiligtenArt.RABTNT_glaeubiger _
                        AndAlso Gläubiger.lAdressnummer = _stammdaten.Gläubiger(0).Adressnummer Then

                        Return Gläubiger.yVorsteuerabzug <> 0
                    End If
                Next

                Return AdressenUtils.LoadAdresse(_stammdaten.Gläubiger(0).Adressnummer).bVorsteuerabzug
            End If

        Else

            Return Akte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.RABTNT_glaeubiger, 1).yVorsteuerabzug <> 0

        End If

    End Function


    ''' <summary>
    '''   Liefert die Bezeichnung der ersten Forderung. Bei weiteren Forderungen wird die Angabe
    '''   ergänzt. Anstelle der Hauptforderung wird 'Rechnung' im Stips eingetragen.
    ''' </summary>
    Public Function GetForderungsbezeichnung() As String

        Dim result As String = "Rechnung"

        ' Zero and negative rows are skipped, and the first row whose split yields a non-empty
        ' Bezeichnung wins. If no row does, "Rechnung" stays.
        For Each hfSatz In _hfSätze
            If hfSatz.Betrag <= 0D Then
                Continue For
            End If
            Dim forderungsbezeichnung = ClsForderungsbezeichnung.TrenneForderungsbezeichnungFürMb(hfSatz.TextZwischenZeileFuerMb)

            If Not String.IsNullOrEmpty(forderungsbezeichnung.Bezeichnung) Then
                result = forderungsbezeichnung.Bezeichnung
                Exit For
            End If
        Next

        ' The count includes rows skipped above, so two rows where one is 0 still give
        ' "Bezeichnung u.a.".
        result &= If(_hfSätze.Count > 1, " u.a.", String.Empty)

        Return result

    End Function

    ''' <summary>
    '''   Liefert die Bezeichnung Gläubiger. Fehlt laut Gläubigerverzeichnis der 1. Gläubiger,
    '''   wird der erste Gläubiger angenommen.
    ''' </summary>
    Public Function GetAntragstellerbezeichnung() As String

        Dim result = String.Empty

        ' With no creditors an empty string is returned before any address is loaded.
        If _stammdaten.Gläubiger.Count = 0 Then Return result

        Dim adresse = AdressenUtils.LoadAdresse(_stammdaten.Gläubiger(0).Adressnummer)

        result = adresse.Vor_Nachname

        ' Val turns a non-numeric AnrSchl into 0 before the company check.
        If AdressenUtils.IsFirma(CInt(Val(adresse.AnrSchl))) Then
            Dim rechtsformZusatz = AdressenUtils.ErmittleRechtsformZusatzFuerFirmenAdresse(result, adresse.sRechtsform)
            If rechtsformZusatz.Length > 0 Then
                result &= rechtsformZusatz
            End If
        End If

        If _stammdaten.Gläubiger.Count > 1 Then
            result &= " u.a."
        End If

        ' Trim removes leading and trailing spaces left by the name or the legal-form suffix.
        Return result.Trim

    End Function


    Public Shared Function IsRvgStillAvailable(ByVal datum As DateTime) As Boolean
        ' Unlike IsRvgAvailable this has no upper bound, so it stays true for every date from the
        ' introduction onward.
        Return DateDiff(DateInterval.Day, RvgEinführung, datum) >= 0
    End Function

    Public Shared Function IsRvg2021Available(ByVal datum As DateTime) As Boolean
        Return datum >= Rvg2021Einführung
    End Function

    Public Shared Function IsRvg2021Available() As Boolean
        Return IsRvg2021Available(DateTime.Today)
    End Function

    Public Shared Function IsRvgIIAvailable(ByVal datum As DateTime) As Boolean
        Return datum >= RvgIIEinführung
    End Function

    Public Shared Function IsRvgIIAvailable() As Boolean
        Return IsRvgIIAvailable(DateTime.Today)
    End Function
    Public Shared Function IsRvgAvailable(ByVal datum As DateTime) As Boolean
        ' Half-open range: true from RvgEinführung up to, but not including, RvgIIEinführung.
        Return datum >= RvgEinführung AndAlso datum < RvgIIEinführung
    End Function
    Public Shared Function IsRvgAvailable() As Boolean
        ' The parameterless overloads of IsRvgAvailable and IsBragoAvailable return False whatever
        ' today's date is.
        Return False
    End Function

    Public Shared Function IsBragoAvailable(ByVal datum As DateTime) As Boolean
        Return datum < RvgEinführung
    End Function
    Public Shared Function IsBragoAvailable() As Boolean
        Return False
    End Function

    Public Shared Function AreEqual(ByVal foko1 As Forderungskonto, ByVal foko2 As Forderungskonto) As Boolean

        ' Two Nothing accounts are equal; a single Nothing makes them unequal.
        If (foko1 Is Nothing AndAlso foko2 Is Nothing) Then
            Return True
        End If

        If (foko1 Is Nothing OrElse foko2 Is Nothing) Then
            Return False
        End If

        ' Equality needs the same file number, the same bookings pairwise in order, and equal
        ' Stammdaten.
        Return foko1.ZvAktennummer = foko2.ZvAktennummer _
            AndAlso AreBuchungenEqual(foko1, foko2) _
            AndAlso ClsFokoStammdaten.AreEqual(foko1.Stammdaten, foko2.Stammdaten)

    End Function

    Private Shared Function AreBuchungenEqual(ByVal foko1 As Forderungskonto, ByVal foko2 As Forderungskonto) As Boolean

        ' The comparison is by position, so the same bookings in a different order compare as
        ' unequal.
        If foko1.Buchungen.Count <> foko2.Buchungen.Count Then
            Return False
        End If

        For i = 0 To foko1.Buchungen.Count - 1
            If Not ClsFokoBuchung.AreEqual(foko1.Buchungen(i), foko2.Buchungen(i)) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Function GetGeschäftszeichen(ByVal max35chars As Boolean, ByVal forLetterHead As Boolean) As String
        ' Akte and Stammdaten must be set; the Zusatzbezeichnung is trimmed before it is passed
        ' on.
        Return ZvUtils.GetGeschäftszeichen(ZvAktennummer, Akte.sAktensachbearbeiter, Akte.lReferat, max35chars, forLetterHead, Stammdaten.Zusatzbezeichnung.Trim)
    End Function

    Private Sub AddInfoVorZahlung(ByVal FokoView As FokoVm)

        Dim result As Double = 0

        ' Without a recalculation date only a SUMME line of 0 is added.
        If _recalcState.Datum.HasValue Then

            Dim zahlungsinfo As String = String.Empty
            Dim value As Double = 0
            Dim stichtagForTest As String = _recalcState.Datum.Value.ToShortDateString

            ' The four components are checked in a fixed order, and each one of 0.005 or more adds
            ' a dated line and goes into the sum. Example: Kosten 50, HfZinsen 0.001,
            ' Hauptforderung 1000 add two lines and a SUMME of 1050.
            value = _recalcState.Kostenzinsen
            If value > 0.004999999999999 Then
                result += value
                zahlungsinfo = String.Format("Kostenzinsen bis {0}", stichtagForTest)
                AddZahlungsInfo(FokoView, zahlungsinfo, value)
            End If
            value = _recalcState.Kosten
            If value > 0.004999999999999 Then
                result += value
                zahlungsinfo = String.Format("Kosten bis {0}", stichtagForTest)
                AddZahlungsInfo(FokoView, zahlungsinfo, value)
            End If
            value = _recalcState.HfZinsen
            If value > 0.004999999999999 Then
                result += value
                zahlungsinfo = String.Format("Zinsen bis {0}", stichtagForTest)
                AddZahlungsInfo(FokoView, zahlungsinfo, value)
            End If
            value = _recalcState.Hauptforderung
            If value > 0.004999999999999 Then
                result += value
                zahlungsinfo = String.Format("Hauptforderung bis {0}", stichtagForTest)
                AddZahlungsInfo(FokoView, zahlungsinfo, value)
            End If

        End If
        AddZahlungssumme(FokoView, "SUMME", result, False)

    End Sub

    Private Sub AddInfoNachZahlung(ByVal FokoView As FokoVm, ByVal buchung As ClsFokoBuchung)

        ' Unlike AddInfoVorZahlung, the subtotal adds all four components without the threshold,
        ' and it is passed to AddZahlungssumme with True after the payment line.
        Dim zwischenSumme As Double = _recalcState.Kostenzinsen + _recalcState.Kosten + _recalcState.HfZinsen + _recalcState.Hauptforderung

        AddZahlung(FokoView, buchung)
        AddZahlungssumme(FokoView, "SUMME", zwischenSumme, True)

    End Sub


End Class
End Namespace
