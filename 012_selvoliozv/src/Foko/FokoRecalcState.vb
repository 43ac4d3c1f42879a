' Holds the running state of one entry while account records are recalculated. The state is kept
' as public amount, date, flag and counter fields. The constructor keeps the settings and calls
' ClearAll. ClearValuesAusserTextzwischenzeilenkram can then reset the values so the object can be
' reused while its number, Text and text-line booking stay in place. RenderGegenstandswert reads a
' booking and the configuration taken from those settings to build a parenthesised object-value
' suffix. The three Patch methods hand the current Text to ZvUtils.
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Core.Extensions
Imports Selvolio.ZV.Settings

Namespace Foko

    '''  ----------------- Klasse FokoRecalcState   ----------------
    ''' <summary>
    ''' Statusinformation beim Neuberechnen der Forderungskontensaetze,
    ''' Gebrauch als 1 Eintrag in Queues fuer Hf-Queues, Zahlungsqueue,
    ''' Kostenqueue, Zinsqueue:
    ''' </summary>
    Friend Class FokoRecalcState
        ''' <summary>
        ''' LfdNummerStatic and LfdNummer are reset only by ClearAll, so they survive
        ''' ClearValuesAusserTextzwischenzeilenkram.
        ''' </summary>
        Public LfdNummerStatic As Boolean
        Public LfdNummer As Integer
        ''' <summary>
        ''' A Nothing value here means that no date has been set for the entry yet.
        ''' </summary>
        Public Datum As Nullable(Of Date) = Nothing
        Public Betrag As Double
        Public Text As String = String.Empty             ' Bezeichnung der referenzierten Hauptforderung einer Zahlung, z.B. HF in BL X
        ''' <summary>
        ''' These two initial values (Inkassozinsen and 4) are the same ones that
        ''' ClearValuesAusserTextzwischenzeilenkram writes back. Changing a default in one place
        ''' without the other gives objects different starting values.
        ''' </summary>
        Public BasisKostenZinsart As Zinsart = Zinsart.Inkassozinsen
        Public Kostenzinsen As Double
        Public KostenZinssatz As Double = 4
        Public GesamtschuldnerischeFestVerzinslicheKosten As Double
        Public GesamtschuldnerischeBasisVerzinslicheKosten As Double
        Public Kosten As Double
        Public HfZinsen As Double
        Public Hauptforderung As Double
        Public Storniert As Boolean
        Public IsGebuchteZyklischeForderung As Boolean = False
        Public IsZinsänderungGebucht As Boolean = False
        Public IsZahlungGebucht As Boolean = False
        Public GebuchteZinsforderung As Double
        ''' <summary>
        ''' IsTextzwischenzeile and TextZwischenzeile belong together and are cleared together, and
        ''' only by ClearAll.
        ''' </summary>
        Public IsTextzwischenzeile As Boolean = False
        Public TextZwischenzeile As ClsFokoBuchung = Nothing
        Public AktuelleHfTäglich As Integer
        Public AktuelleHfWöchentlich As Integer
        Public AktuelleHfMonatlich As Integer
        Public AktuelleHfVierteljährlich As Integer
        Public AktuelleHfHalbjährlich As Integer
        Public AktuelleHfJährlich As Integer
        Public AktuellerSchuldner As Integer
        Public HfNummerZahlungsverteilung As Integer
        Public AnzahlDynamischeZinsforderungen As Integer
        Public Verbraucherkreditkosten As Boolean
        Public ZinsBeginnZinsenBisHeute As Nullable(Of Date) = Nothing
        Public ZinsEndeZinsenBisHeute As Nullable(Of Date) = Nothing
        Public ZahlungstextVb As String = String.Empty

        ''' <summary>
        ''' Read only by RenderGegenstandswert, which passes it to the Configuration lookups for the
        ''' disputed-claim and offsetting options.
        ''' </summary>
        Private ReadOnly _settings As ZvSettings

        Public Sub New(ByVal settings As ZvSettings)
            _settings = settings
            ' Puts every field into its reset state, so a new object and a cleared one start out
            ' the same.
            ClearAll()
        End Sub

        ''' <summary>
        ''' Full reset: this clears the numbering, Text and the text-line fields first, then
        ''' delegates everything else to the partial reset.
        ''' </summary>
        Public Sub ClearAll()
            LfdNummerStatic = False
            LfdNummer = 0
            Text = ""
            IsTextzwischenzeile = False
            TextZwischenzeile = Nothing
            ClearValuesAusserTextzwischenzeilenkram()
        End Sub

        ''' <summary>
        ''' Partial reset: LfdNummerStatic, LfdNummer, Text, IsTextzwischenzeile and
        ''' TextZwischenzeile are deliberately left untouched.
        ''' </summary>
        Public Sub ClearValuesAusserTextzwischenzeilenkram()
            Datum = Nothing
            Betrag = 0
            BasisKostenZinsart = Zinsart.Inkassozinsen
            Kostenzinsen = 0
            KostenZinssatz = 4
            GesamtschuldnerischeFestVerzinslicheKosten = 0
            GesamtschuldnerischeBasisVerzinslicheKosten = 0
            Kosten = 0
            HfZinsen = 0
            Hauptforderung = 0
            Storniert = False
            IsGebuchteZyklischeForderung = False
            IsZinsänderungGebucht = False
            IsZahlungGebucht = False
            GebuchteZinsforderung = 0
            AktuelleHfTäglich = 0
            AktuelleHfWöchentlich = 0
            AktuelleHfMonatlich = 0
            AktuelleHfVierteljährlich = 0
            AktuelleHfHalbjährlich = 0
            AktuelleHfJährlich = 0
            AktuellerSchuldner = 0
            HfNummerZahlungsverteilung = 0
            AnzahlDynamischeZinsforderungen = 0
            Verbraucherkreditkosten = False
            ZahlungstextVb = ""
            ZinsBeginnZinsenBisHeute = Nothing
            ZinsEndeZinsenBisHeute = Nothing
        End Sub

        ''' <summary>
        ''' Never returns Nothing. A Text that is Nothing becomes an empty string.
        ''' </summary>
        Public Overrides Function ToString() As String
            If String.IsNullOrEmpty(Text) Then
                Return String.Empty
            End If

            Return Text
        End Function

        ''' <summary>
        ''' Baut aus den Gegeninformationen der uebergebenen Buchung eine Ergaenzungszeichenkette,
        ''' die bei Ausgabe an den user gegenstandswerte und bei Geb./Auslagen auch 'Verfahrensgebuehr'
        ''' enthaelt.
        ''' </summary>
        Public Function RenderGegenstandswert(ByVal buchung As ClsFokoBuchung) As String

            ' Stays empty for any Buchungsart that the branches below do not handle.
            Dim strReturn As String = String.Empty

            ' Values below 0.004999999999999 count as absent. If both object values are absent,
            ' there is no suffix at all.
            If buchung.Gegenstandswert < 0.004999999999999 AndAlso buchung.GegenstandswertBestritten < 0.004999999999999 Then

                Return strReturn
            End If

            ' The currency sign comes from the runtime user's settings, trimmed, for euro
            ' bookings; otherwise the sign is "DM".
            Dim euroZeichen = If(buchung.EuroBuchung, galvolin.common.ramain.RARuntime.Instance.RABenutzer.sEuroZeichen.Trim(), "DM")

            Dim isBestritteneForderungRelevant = Configuration.Instance.GetIsBetritteneHauptforderungRelevant(_settings)

            Dim isBestritten As Boolean = False
            If isBestritteneForderungRelevant Then
                ' AndAlso binds tighter than OrElse, so this reads as (value and rate) or
                ' (disputed value and disputed rate).
                Dim hasBemessungsgrundlage = buchung.Gegenstandswert > 0.004999999999999 AndAlso buchung.Zehntelsatz > 0 OrElse
                                             buchung.GegenstandswertBestritten > 0.004999999999999 AndAlso buchung.ZehntelsatzBestritten > 0

                ' For pre-court costs, an undisputed value without a rate cancels the basis, even
                ' if the disputed part has one.
                If buchung.Buchungsart = BuchungsartEnum.VorgerichtlicheKosten AndAlso buchung.Gegenstandswert > 0.004999999999999 AndAlso buchung.Zehntelsatz = 0 Then
                    'vK ohne Zehntelsatz
                    hasBemessungsgrundlage = False
                End If

                If hasBemessungsgrundlage Then
                    ' The entry counts as disputed only with a basis plus a disputed value or
                    ' rate, and only for dunning-letter fees or pre-court costs.
                    If buchung.GegenstandswertBestritten > 0.004999999999999 OrElse buchung.ZehntelsatzBestritten > 0 Then
                        'Bestritten
                        If buchung.Berechnungsgrundlage.IsMahnschreibenGebuehr Then
                            isBestritten = True
                        ElseIf buchung.Buchungsart = BuchungsartEnum.VorgerichtlicheKosten Then
                            isBestritten = True
                        End If
                    End If
                End If
            End If

            If isBestritten Then
                ' Used only in the pre-court-cost branch, where it suppresses the
                ' "Verfahrensgebühr " prefix.
                Dim hasAnrechnung = (Configuration.Instance.GetAnrechnungVonGeschäftsgebühr(_settings) = Gebuehrenkuerzung.Anrechnung)
                ' Inkassodienstleistung
                Select Case buchung.Buchungsart
                    Case BuchungsartEnum.Gebühr, BuchungsartEnum.SonstigeKosten, BuchungsartEnum.VerzinslicheGebühr
                        'Gebühren 
                        Dim gegenstandswertUnbestritten = String.Empty
                        Dim gegenstandswertBestritten = String.Empty
                        If buchung.Berechnungsgrundlage.IsMahnschreibenGebuehr Then
                            'MB => "Gegenstandswert"
                            'unbestritten
                            If buchung.Gegenstandswert > 0.004999999999999 Then
                                ' The word "unbestritten " is added only when a disputed value is
                                ' present too, to tell the two values apart.
                                Dim bestrittenInfo = If(buchung.GegenstandswertBestritten > 0.004999999999999, "unbestritten ", String.Empty)
                                gegenstandswertUnbestritten = String.Format("Gegenstandswert {0}{1}{2}{3}", bestrittenInfo,
                                                                            buchung.Gegenstandswert.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                            End If
                            'bestritten
                            If buchung.GegenstandswertBestritten > 0.004999999999999 AndAlso buchung.ZehntelsatzBestritten > 0 Then
                                gegenstandswertBestritten = String.Format("Gegenstandswert bestritten {0}{1}{2}", buchung.GegenstandswertBestritten.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                            End If

                            'kombi  (Gegenstandswert unbestritten XX, Gegenstandswert bestritten XX)
                            If Not String.IsNullOrWhiteSpace(gegenstandswertUnbestritten) AndAlso Not String.IsNullOrWhiteSpace(gegenstandswertBestritten) Then
                                strReturn = String.Format(" ({0}, {1})", gegenstandswertUnbestritten, gegenstandswertBestritten)
                            ElseIf Not String.IsNullOrWhiteSpace(gegenstandswertUnbestritten) AndAlso String.IsNullOrWhiteSpace(gegenstandswertBestritten) Then
                                strReturn = String.Format(" ({0})", gegenstandswertUnbestritten)
                            ElseIf String.IsNullOrWhiteSpace(gegenstandswertUnbestritten) AndAlso Not String.IsNullOrWhiteSpace(gegenstandswertBestritten) Then
                                strReturn = String.Format(" ({0})", gegenstandswertBestritten)
                            End If
                        Else
                            'Split Ebene1/2
                            'Ebene1
                            '"(Gegenstandswert XX €)"
                            If buchung.Gegenstandswert > 0.004999999999999 Then
                                strReturn = String.Format(" (Gegenstandswert {0}{1}{2})", buchung.Gegenstandswert.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                            End If
                        End If
                    Case BuchungsartEnum.VorgerichtlicheKosten
                        'Auslagen
                        '(Gegenstandswert XX €)
                        '(Verfahrensgebühr Gegenstandswert XX €)
                        Dim gegenstandswert = buchung.Gegenstandswert + buchung.GegenstandswertBestritten
                        Dim verfahrensGebühr = If(Not hasAnrechnung, "Verfahrensgebühr ", String.Empty)
                        strReturn = String.Format(" (Gegenstandswert {0}{1}{2}{3})", verfahrensGebühr, gegenstandswert.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                End Select
            ElseIf buchung.Buchungsart = BuchungsartEnum.Gebühr AndAlso buchung.Maßnahme.Contains("Teilzahlungsvereinbarung") Then
                'TZV - Gebühr
                If buchung.Zehntelsatz = 0.0 AndAlso buchung.GegenstandswertBestritten > 0.004999999999999 AndAlso buchung.TzvRaQuote > 0 Then
                    strReturn = String.Format(" (Gegenstandswert {0}{1}{2})", buchung.GegenstandswertBestritten.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                ElseIf buchung.Zehntelsatz > 0.0 AndAlso buchung.Gegenstandswert > 0.004999999999999 AndAlso buchung.TzvRaQuote = 0 Then
                    strReturn = String.Format(" (Gegenstandswert {0}{1}{2})", buchung.Gegenstandswert.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                ElseIf buchung.Gegenstandswert > 0.004999999999999 AndAlso buchung.GegenstandswertBestritten > 0.004999999999999 Then
                    ' When both values exist, the settlement-fee value is shown as well, but only
                    ' if it is smaller than the main value.
                    If buchung.Gegenstandswert > buchung.GegenstandswertBestritten Then
                        strReturn = String.Format(" (Gegenstandswert {0}{1}{2}, Gegenstandswert Einigungsgebühr {3}{4}{5})",
                                                      buchung.Gegenstandswert.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen,
                                                      buchung.GegenstandswertBestritten.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                    Else
                        strReturn = String.Format(" (Gegenstandswert {0}{1}{2})", buchung.Gegenstandswert.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)
                    End If
                End If
            Else

                ' Non-disputed fallback: this always yields a suffix, and pre-court costs get the
                ' "Verfahrensgebühr " prefix.
                Dim verfahrensgebuehrAuslage As String = If(buchung.Buchungsart = BuchungsartEnum.VorgerichtlicheKosten,
                                                            "Verfahrensgebühr ", String.Empty)
                'Auslagen
                'Gebühren Hauptverfahren
                strReturn = String.Format(" (Gegenstandswert {0}{1}{2}{3})", verfahrensgebuehrAuslage, buchung.Gegenstandswert.ToString("#,###,##0.00"), ChrW(&HA0), euroZeichen)

            End If

            Return strReturn
        End Function

        Public Sub PatchZinsdatumIntoText(ByVal zinsbeginn As Nullable(Of Date), ByVal zinsende As Nullable(Of Date))
            ' Delegates to ZvUtils with the current Text and the given interest period.
            ZvUtils.PatchZinsdatumIntoText(Text, zinsbeginn, zinsende)
        End Sub

        Public Sub PatchZustelldatumIntoText(ByVal zustelldatum As Nullable(Of Date))
            ' Delegates to ZvUtils with the current Text and the given service date.
            ZvUtils.PatchZustelldatumIntoText(Text, zustelldatum)
        End Sub

        Public Sub PatchZustellungAbMbAntragIntoText()

            'ggf. Datum der Zustellung ab Mahnantrag in Buchungsbezeichnung einpatchen
            ZvUtils.PatchZustellungAbMbAntragIntoText(Text)
        End Sub

    End Class

End Namespace
