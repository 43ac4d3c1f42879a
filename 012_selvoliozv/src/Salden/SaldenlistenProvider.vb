' Builds a balance list from Forderungskonto accounts loaded in bulk through the injected manager,
' recalculating each account and turning it into one entry plus running totals in a shared result.
' GetSaldenliste loads the accounts while forwarding the manager's progress to its own Progress
' event. It then derives a cutoff date from the filter and skips accounts with no visible
' bookings, a failed recalculation or a last booking after the cutoff. AddFokoToResult copies file
' data and sums into an entry, adds optional export fields by flag, records current-year payments
' and accumulates per-category totals on the result.
Imports System.Threading
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Events
Imports selvolio.zv.Foko
Imports selvolio.zv.Akten
Imports galvolin.stm

Namespace Salden

    Public Class SaldenlistenProvider
        Private _fokoManager As IFokoManagerIO
        ''' <summary>
        ''' Raised both for the manager's progress during loading, forwarded by
        ''' FokoManager_OnProgress, and once per account during calculation with the running number
        ''' and the account count.
        ''' </summary>
        Public Event Progress(sender As Object, progressEventArgs As OnProgressEventArgs)

        ''' <summary>
        ''' Booking types counted as payments for the current-year payment sum; bookings of any
        ''' other Buchungsart are left out of ZahlungenLetztesJahr and Hebungen.
        ''' </summary>
        Private Shared ReadOnly _zahlungstypen As BuchungsartEnum() =
            {
                BuchungsartEnum.ZahlungAllgemein,
                BuchungsartEnum.ZahlungAufHf,
                BuchungsartEnum.ZahlungAufHfZinsen,
                BuchungsartEnum.ZahlungAufHfZinsenUndHf,
                BuchungsartEnum.ZahlungAufKostenzinsen,
                BuchungsartEnum.ZahlungAufUnverzinslicheKosten,
                BuchungsartEnum.ZahlungAufVerzinslicheKosten,
                BuchungsartEnum.ZahlungNachBgb
            }

        Public Sub New(fokoManager As IFokoManagerIO)
            If fokoManager Is Nothing Then Throw New ArgumentNullException("fokoManager")
            _fokoManager = fokoManager
        End Sub

        ''' <summary>
        ''' Returns a failure result only when LoadBulk returns Nothing; otherwise it returns
        ''' success, even if every account is skipped and the result has no entries. The token is
        ''' only passed to LoadBulk, and the calculation loop does not check it.
        ''' </summary>
        Public Function GetSaldenliste(filter As FokoSaldenFilter, token As CancellationToken) As ILoadResult(Of SaldenlisteResult)
            If filter Is Nothing Then Throw New ArgumentNullException("filter")

            Dim fokos As IList(Of Forderungskonto) = Nothing
            Try
                ' The handler is attached only for the load and removed in Finally, so it is
                ' detached whether LoadBulk returns, returns Nothing or throws; without the
                ' removal, each call would add another handler and forward every progress event
                ' several times.
                AddHandler _fokoManager.OnProgress, AddressOf FokoManager_OnProgress

                ' Passed to LoadBulk and only used in the failure message.
                Dim maxValidDateFormatted As String = ""
                fokos = _fokoManager.LoadBulk(token, filter, maxValidDateFormatted)

                If fokos Is Nothing Then Return LoadResult.Failure(Of SaldenlisteResult)(String.Format("Fehler beim Laden der Forderungskonten ({0}).", maxValidDateFormatted))
            Finally
                RemoveHandler _fokoManager.OnProgress, AddressOf FokoManager_OnProgress
            End Try

            ' Date.MaxValue unless the filter asks for accounts without recent bookings; accounts
            ' whose last booking is later than this date are dropped below.
            Dim maxDateLetzteBuchung = GetMaxForLetzteBuchung(filter)

            ' The reference date for the yearly payment sum is the filter's last valid date, or
            ' today when that is Nothing.
            Dim datumZahlungssaldoletztesJahr = If(filter.Buchungsfilter.LastValidDate, DateTime.Today)

            Dim result = New SaldenlisteResult(datumZahlungssaldoletztesJahr) With {
                        .Exportzusatzfelder = filter.ZusatzfeldExport,
                        .ExportAktennummernformat = filter.FormatAkteExport,
                        .DatumZahlungssaldoLetztesJahr = datumZahlungssaldoletztesJahr
                    }
            ' Counts every loaded account, including skipped ones, so entry numbers can have gaps:
            ' with three accounts where the second is skipped, the entries get 1 and 3.
            Dim laufendeNummer As Integer = 0
            For Each foko As Forderungskonto In fokos
                laufendeNummer += 1
                RaiseEvent Progress(Me, New OnProgressEventArgs(laufendeNummer, fokos.Count, "Berechne Forderungskonten..."))
                ' All returns True for an empty collection, so an account with no bookings at all
                ' is skipped here, just like one whose bookings are all invisible.
                If foko.Buchungen.All(Function(buchung) Not buchung.IsSichtbar) Then Continue For

                Dim berechnungsdatum = filter.Buchungsfilter.GetBerechnungsdatum(foko)
                Dim x = ""
                ' Recalc runs before the cutoff check and before the sums are copied; if it
                ' returns False, the message in x is logged and the account is left out.
                If Not foko.Recalc(FokoStatusEnum.FokoSaldenliste, berechnungsdatum, x) Then
                    LibFactory.GetLogger.Error(String.Format("Error bei bestimmung der Saldenliste ({0})", x))
                    Continue For
                End If
                ' Example: with "no booking for 10 days" the cutoff is 11 days before today, so an
                ' account last booked 5 days ago is skipped and one last booked 11 or more days
                ' ago is kept.
                If foko.LetztesBuchungsdatum > maxDateLetzteBuchung Then Continue For
                AddFokoToResult(foko, maxDateLetzteBuchung, result, filter.ZusatzfeldExport, laufendeNummer)
            Next foko

            Return LoadResult.Success(Of SaldenlisteResult)(result)
        End Function

        ''' <summary>
        ''' Writes one SaldenlisteEntry into result and adds to result.Hebungen and result.Summen,
        ''' so it must be called once per account; a second call for the same account would double
        ''' its totals.
        ''' </summary>
        Private Sub AddFokoToResult(foko As Forderungskonto, maxDateForLetzteBuchung As Date, result As SaldenlisteResult, exportzusatzfelder As Exportzusatzfelder, laufendeNummer As Integer)
            Dim saldenlisteEntry = New SaldenlisteEntry(foko.ZvAktennummer) With {.LaufendeNummer = laufendeNummer}
            With foko.Akte
                saldenlisteEntry.Aktenart = .sAktenArt
                saldenlisteEntry.Referat = .lReferat
                saldenlisteEntry.Aktenkurzbezeichnung = .sAktenkurzbezeichnung
                saldenlisteEntry.IsAkteAbgelegt = .bAkteIstAbgelegt
            End With


            ' The booking count is set only when bookings exist, and the last date and text only
            ' when a last booking text is present; otherwise these keep the entry's defaults.
            If foko.Buchungen.Count > 0 Then
                saldenlisteEntry.AnzahlBuchungen = foko.Buchungen.CountBuchungenSaldenliste()
                If Not String.IsNullOrEmpty(foko.LetzterBuchungstextOhneDatum) Then
                    saldenlisteEntry.LetztesBuchungsDatum = foko.LetztesBuchungsdatum
                    saldenlisteEntry.LetzterBuchungsText = foko.LetzterBuchungstextOhneDatum
                End If
            End If

            saldenlisteEntry.Gesamtforderung = foko.Summe.Gesamtforderung
            saldenlisteEntry.Zahlungen = foko.Summe.SummeZahlungen
            saldenlisteEntry.RAKosten = foko.Summe.SummeRaKosten

            saldenlisteEntry.AnfaenglicheHauptforderungen = foko.Summe.SummeHauptforderungAnfangswert
            saldenlisteEntry.AnfaenglicheHauptforderungszinsen = foko.Summe.SummeHauptforderungszinsenAnfangswert
            saldenlisteEntry.AnfaenglicheKostenzinsen = foko.Summe.SummeKostenzinsenAnfangswert
            saldenlisteEntry.AnfaenglicheGesamtkosten = foko.Summe.SummeKostenAnfangswert
            saldenlisteEntry.AnfaenglicheUnverzinslicheKosten = foko.Summe.SummeUnverzinslicheKostenAnfangswert
            saldenlisteEntry.AnfaenglicheVerzinslicheKosten = foko.Summe.SummeVerzinslicheKostenAnfangswert

            saldenlisteEntry.GezahlteHauptforderungen = foko.Summe.SummeHauptforderungenGezahlt
            saldenlisteEntry.GezahlteHauptforderungszinsen = foko.Summe.SummeHauptforderungszinsenGezahlt
            saldenlisteEntry.GezahlteKostenzinsen = foko.Summe.SummeKostenzinsenGezahlt
            saldenlisteEntry.GezahlteGesamtkosten = foko.Summe.SummeKostenGezahlt
            saldenlisteEntry.GezahlteUnverzinslicheKosten = foko.Summe.SummeUnverzinslicheKostenGezahlt
            saldenlisteEntry.GezahlteVerzinslicheKosten = foko.Summe.SummeVerzinslicheKostenGezahlt

            saldenlisteEntry.ErlasseneHauptforderungen = foko.Summe.SummeErlassenerHf
            saldenlisteEntry.ErlasseneHauptforderungszinsen = foko.Summe.SummeErlassenerHfZinsen
            saldenlisteEntry.OffeneHauptforderungen = foko.Summe.SummeHauptforderungen
            saldenlisteEntry.OffeneHauptforderungszinsen = foko.Summe.SummeHauptforderungszinsen
            saldenlisteEntry.OffeneKostenzinsen = foko.Summe.SummeKostenzinsen
            saldenlisteEntry.OffeneGesamtkosten = foko.Summe.SummeKosten
            saldenlisteEntry.OffeneUnverzinslicheKosten = foko.Summe.SummeUnverzinslicheKosten
            saldenlisteEntry.OffeneVerzinslicheKosten = foko.Summe.SummeVerzinslicheKosten

            ' Payments that have a booking date on or before the cutoff, are not cancelled and
            ' have one of the payment types.
            Dim buchungenNachGid = foko.Buchungen.Where(Function(buchung) buchung.Buchungsdatum.HasValue AndAlso
                                                                           buchung.Buchungsdatum <= maxDateForLetzteBuchung AndAlso
                                                                           Not buchung.Storniert AndAlso
                                                                           _zahlungstypen.Contains(buchung.Buchungsart))
            ' Narrowed to the calendar year of the reference date, up to that day: a payment later
            ' in the same year or any payment from the previous year is excluded.
            Dim buchungenNachGidUndDate = buchungenNachGid.Where(Function(buchung) buchung.Buchungsdatum.Value.Year = result.DatumZahlungssaldoLetztesJahr.Year AndAlso
                                                                                   buchung.Buchungsdatum <= result.DatumZahlungssaldoLetztesJahr)
            ' Sum over an empty selection gives 0.
            saldenlisteEntry.ZahlungenLetztesJahr = buchungenNachGidUndDate.Select(Function(buchung) buchung.Betrag).Sum()


            If exportzusatzfelder.HasFlag(Exportzusatzfelder.Aktenlangbezeichnung) Then
                saldenlisteEntry.Aktenlangbezeichnung = foko.Akte.sAktenlangbezeichnung_1
            End If

            If exportzusatzfelder.HasFlag(Exportzusatzfelder.Mandantenbetreff) Then
                ' If no client participant exists, the null-conditional operators yield Nothing
                ' for all three lines, String.Join renders them as empty and Trim leaves an empty
                ' string.
                Dim mandant = foko.Akte.colAktenbeteiligte.FirstOrDefault(Function(b) b.lBeteiligtenArt = RABeteiligtenArt.RAABET_Mandant)
                Dim betreffMandant = String.Join(" ", mandant?.sBetreffzeile1, mandant?.sBetreffzeile2, mandant?.sBetreffzeile3).Trim()
                saldenlisteEntry.BetreffMandant = betreffMandant
            End If

            If exportzusatzfelder.HasFlag(Exportzusatzfelder.Gegnerbetreff) Then
                ' Same as above for the first participant of type RAABET_Gegner.
                Dim mandant = foko.Akte.colAktenbeteiligte.FirstOrDefault(Function(b) b.lBeteiligtenArt = RABeteiligtenArt.RAABET_Gegner)
                Dim betreffGegner = String.Join(" ", mandant?.sBetreffzeile1, mandant?.sBetreffzeile2, mandant?.sBetreffzeile3).Trim()
                saldenlisteEntry.BetreffGegner = betreffGegner
            End If

            If exportzusatzfelder.HasFlag(Exportzusatzfelder.FokoKontozusatzbezeichung) Then
                saldenlisteEntry.Kontozusatzbezeichnung = foko.Stammdaten.Zusatzbezeichnung
            End If

            If exportzusatzfelder.HasFlag(Exportzusatzfelder.Sachstand) Then
                Dim sachstand = AktenUtils.GetSachstand(foko.Akte)
                saldenlisteEntry.Sachstand = sachstand
            End If

            ' Uses the same selection as ZahlungenLetztesJahr, so the amounts added here sum to
            ' that value.
            For Each buchung In buchungenNachGidUndDate
                result.Hebungen.Add(buchung.Buchungsdatum.Value, buchung.Betrag)
            Next

            result.Add(saldenlisteEntry)


            ' Each category total receives the same foko.Summe values that were copied into the
            ' entry, so the totals match the sum over all added entries.
            result.Summen(Forderungsart.Hauptforderungen).AnfaenglicherBetraege += foko.Summe.SummeHauptforderungAnfangswert
            result.Summen(Forderungsart.Hauptforderungen).GezahlteBetraege += foko.Summe.SummeHauptforderungenGezahlt
            result.Summen(Forderungsart.Hauptforderungen).OffeneBetraege += foko.Summe.SummeHauptforderungen

            result.Summen(Forderungsart.Hauptforderungszinsen).AnfaenglicherBetraege += foko.Summe.SummeHauptforderungszinsenAnfangswert
            result.Summen(Forderungsart.Hauptforderungszinsen).GezahlteBetraege += foko.Summe.SummeHauptforderungszinsenGezahlt
            result.Summen(Forderungsart.Hauptforderungszinsen).OffeneBetraege += foko.Summe.SummeHauptforderungszinsen

            result.Summen(Forderungsart.Kostenzinsen).AnfaenglicherBetraege += foko.Summe.SummeKostenzinsenAnfangswert
            result.Summen(Forderungsart.Kostenzinsen).GezahlteBetraege += foko.Summe.SummeKostenzinsenGezahlt
            result.Summen(Forderungsart.Kostenzinsen).OffeneBetraege += foko.Summe.SummeKostenzinsen

            result.Summen(Forderungsart.Kostensumme).AnfaenglicherBetraege += foko.Summe.SummeKostenAnfangswert
            result.Summen(Forderungsart.Kostensumme).GezahlteBetraege += foko.Summe.SummeKostenGezahlt
            result.Summen(Forderungsart.Kostensumme).OffeneBetraege += foko.Summe.SummeKosten

            result.Summen(Forderungsart.Unverzinslich).AnfaenglicherBetraege += foko.Summe.SummeUnverzinslicheKostenAnfangswert
            result.Summen(Forderungsart.Unverzinslich).GezahlteBetraege += foko.Summe.SummeUnverzinslicheKostenGezahlt
            result.Summen(Forderungsart.Unverzinslich).OffeneBetraege += foko.Summe.SummeUnverzinslicheKosten

            result.Summen(Forderungsart.Verzinslich).AnfaenglicherBetraege += foko.Summe.SummeVerzinslicheKostenAnfangswert
            result.Summen(Forderungsart.Verzinslich).GezahlteBetraege += foko.Summe.SummeVerzinslicheKostenGezahlt
            result.Summen(Forderungsart.Verzinslich).OffeneBetraege += foko.Summe.SummeVerzinslicheKosten
        End Sub

        ''' <summary>
        ''' Example: with Monate and a value of 2, the cutoff is two months before today minus one
        ''' more day.
        ''' </summary>
        Private Function GetMaxForLetzteBuchung(filter As FokoSaldenFilter) As Date
            Dim result As Date = Date.MaxValue


            'where LastBuchungsdatum <= maxDateLetzteBuchung
            If Not filter.KontoOhneBuchung Then Return result

            ' For any other period type, result stays Date.MaxValue and no account is dropped by
            ' date.
            Select Case filter.KontoOhneBuchungZeitraum
                Case FokoFilter.ZeitraumOhneBuchungTyp.Tage
                    result = Date.Today.AddDays(-filter.KontoOhneBuchungZeit - 1)
                Case FokoFilter.ZeitraumOhneBuchungTyp.Wochen
                    result = Date.Today.AddDays((-filter.KontoOhneBuchungZeit * 7) - 1)
                Case FokoFilter.ZeitraumOhneBuchungTyp.Monate
                    result = Date.Today.AddMonths(-filter.KontoOhneBuchungZeit).AddDays(-1)
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Forwards the manager's progress values unchanged.
        ''' </summary>
        Private Sub FokoManager_OnProgress(pos As Integer, max As Integer, info As String)
            RaiseEvent Progress(Me, New OnProgressEventArgs(pos, max, info))
        End Sub
    End Class

End Namespace
