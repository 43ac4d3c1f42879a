' Maps receivables-account bookings (ClsFokoBuchung) onto the categories and wording of a cost
' statement. Measure names are reduced to application labels. Bookings are sorted into cost kinds
' by booking type, and pre-court costs and main claims are also checked against their net and
' gross fee totals. Helpers group calculation bases into dunning, MB, VB and RA fees, build the
' fee-raise text for several creditors, format rates, and rewrite booking texts with their RVG
' citation. All functions are stateless and read only their arguments and the fee and parameter
' services they call.
Imports selvolio.zv.Core
Imports selvolio.zv.Gebühr

Namespace Kostenaufstellung
    Public Module KostenaufstellungUtils
        ''' <summary>
        ''' GetMassnahmenBezeichnung trims its input before comparing with these constants, while
        ''' IsAutomatisierterMahnbescheid and IsVorgerichtlichesMahnschreiben compare Maßnahme
        ''' exactly and case-sensitively.
        ''' </summary>
        Const StatusMahnbescheid As String = "Mahnbescheid"
        Const StatusMahnbescheidArbG As String = "Mahnbescheid ArbG"
        Const StatusMahnbescheidHerkömmlich As String = "Herkömmlicher Mahnbescheid"
        Const StatusMahnbescheidAuto As String = "Automatisierter Mahnbescheid"
        Const StatusVBAG As String = "Vollstreckungsbescheid ArbG"
        Const StatusVBAuto As String = "Automatisierter VB"
        Const StatusVollstreckungsBescheid As String = "Herkömmlicher Vollstreckungsbescheid"
        Const StatusMahnschreibenAuto As String = "Automatisiertes Mahnschreiben"
        Const StatusMahnschreiben As String = "Vorgerichtliches Mahnschreiben"

        Function GetMassnahmenBezeichnung(ByVal massnahme As String) As String

            ' Exact matches on the trimmed text come first. Other texts fall through to substring
            ' tests, and anything unmatched is returned as given, untrimmed. A Nothing argument
            ' reaches Contains in Case Else and throws there.
            Select Case Trim(massnahme)
                Case StatusMahnbescheid, StatusMahnbescheidArbG, StatusMahnbescheidHerkömmlich, StatusMahnbescheidAuto
                    Return "Mahnbescheidsantrag"
                Case StatusVBAG, StatusVBAuto, StatusVollstreckungsBescheid
                    Return "Vollstreckungsbescheidsantrag"
                ' The automated dunning letter is shown with the pre-court dunning letter's label.
                ' Input that already equals that label goes to Case Else and comes back unchanged.
                Case Trim(StatusMahnschreibenAuto)
                    Return StatusMahnschreiben
                Case Else
                    ' Substring fallback, for example "Neuzustellung Mahnbescheid" gives
                    ' "Mahnbescheidsantrag". Because Mahnbescheid is tested first, a text
                    ' containing both words counts as a Mahnbescheid application.
                    If massnahme.Contains(StatusMahnbescheid) Then
                        Return "Mahnbescheidsantrag"
                    ElseIf massnahme.Contains("Vollstreckungsbescheid") Then
                        Return "Vollstreckungsbescheidsantrag"
                    End If
            End Select
            Return massnahme
        End Function

        Function IsAutomatisierterMahnbescheid(fokobuchung As ClsFokoBuchung) As Boolean
            ' Exact Equals, so a value with trailing spaces does not match, and a Nothing Maßnahme
            ' throws.
            Return fokobuchung.Maßnahme.Equals(StatusMahnbescheidAuto)
        End Function

        Function IsVorgerichtlichesMahnschreiben(fokobuchung As ClsFokoBuchung) As Boolean
            Return fokobuchung.Maßnahme.Equals(StatusMahnschreiben)
        End Function

        Function GetKostenartAufstellung(fokobuchung As ClsFokoBuchung) As ZvTypes.KostenartAufstellung
            ' Fee, other-cost and expense types map directly. Only pre-court costs and main claims
            ' need the amount comparison below to choose between fee and secondary claim.
            Select Case fokobuchung.Buchungsart
                Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr
                    Return ZvTypes.KostenartAufstellung.Gebuehr
                Case ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten
                    Return ZvTypes.KostenartAufstellung.SonstigeKosten
                Case ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.FestgesetzteKosten
                    Return ZvTypes.KostenartAufstellung.AuslagenFestgesetzteKosten
                Case ZvTypes.BuchungsartEnum.MerkpostenAuslagen
                    Return ZvTypes.KostenartAufstellung.MerkpostenAuslagen
                Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.Hauptforderung
                    ' The net is rounded to cents so it can be compared exactly with the stored
                    ' amount. For example, fees 80 + 20 plus expenses 20 give 120.00.
                    Dim nettobuchung As Double = Math.Round(fokobuchung.GebuehrensummeBestritten + fokobuchung.GebuehrensummeUnbestritten + fokobuchung.Auslagen, 2)
                    ' GetMehrwertsteuerSatz yields a percentage for the booking date, so 19
                    ' becomes the factor 0.19 that GetBruttobetrag receives.
                    Dim faktorMwst As Decimal = MehrwertsteuerUtils.GetMehrwertsteuerSatz(fokobuchung.Buchungsdatum) * 0.01
                    ' If the amount equals the net or the rounded gross, the booking is treated as
                    ' a computed fee. Or does not short-circuit, so GetBruttobetrag runs even when
                    ' the net already matches.
                    If fokobuchung.Betrag = nettobuchung Or fokobuchung.Betrag = Math.Round(MehrwertsteuerUtils.GetBruttobetrag(nettobuchung, faktorMwst), 2) Then
                        If fokobuchung.Buchungsart = ZvTypes.BuchungsartEnum.VorgerichtlicheKosten Then
                            ' A matching pre-court cost booking is an offset-related secondary
                            ' claim once it has a disputed value of at least half a cent, a
                            ' positive value or a rate. A matching main claim always stays
                            ' Gebuehr.
                            If fokobuchung.GegenstandswertBestritten > 0.004999999999999 OrElse fokobuchung.Gegenstandswert > 0 OrElse fokobuchung.Zehntelsatz > 0 Then
                                Return ZvTypes.KostenartAufstellung.NebenforderungAusAnrechnung
                            End If
                        End If
                        Return ZvTypes.KostenartAufstellung.Gebuehr
                    Else
                        ' If the amount fits neither net nor gross, both booking types use the
                        ' same test, here with the half-cent threshold on Gegenstandswert as well.
                        ' Without any value or rate the booking is a plain Nebenforderung.
                        If fokobuchung.GegenstandswertBestritten > 0.004999999999999 OrElse fokobuchung.Gegenstandswert > 0.004999999999999 OrElse fokobuchung.Zehntelsatz > 0 Then
                            Return ZvTypes.KostenartAufstellung.NebenforderungAusAnrechnung
                        End If
                        Return ZvTypes.KostenartAufstellung.Nebenforderung
                    End If
                Case Else
                    Return ZvTypes.KostenartAufstellung.Unbekannt
            End Select
        End Function

        ''' <summary>
        ''' Estimates the number of third-party debtors by dividing the booked net amount by the
        ''' cost of one proceeding. Buchungsdatum must have a value, because .Value is read for both
        ''' the fee table and the fee calculation.
        ''' </summary>
        Function GetAnzahlDrittschuldner(nettoGebuehrInklusiveAuslagen As Double, fokoBuchung As ClsFokoBuchung) As Integer
            Dim gebührenManager As New Gebührenmanager
            Dim raGebuehrenart As Gebührenmanager.Gebührenart = gebührenManager.GetRaGebührenartByDate(fokoBuchung.Buchungsdatum.Value)
            Dim vbGebuehr As Double
            ' Zehntelsatz is stored in tenths, so a rate of 4 is passed as the factor 0.4.
            vbGebuehr = gebührenManager.BerechneGebühr(raGebuehrenart, fokoBuchung.Gegenstandswert, fokoBuchung.Buchungsdatum.Value, fokoBuchung.Zehntelsatz / 10)
            gebührenManager.IsBerechnungsartRVG(fokoBuchung.Berechnungsgrundlage)
            ' The expense flat rate is 20 % of the fee but at most 20. For example, a fee of 50
            ' gives 10, and a fee of 150 gives 20 rather than 30.
            Dim auslagenPauschale As Double = Math.Min(0.2 * vbGebuehr, 20)
            ' Example: a net of 180 with a fee of 50 plus 10 flat rate gives 180 / 60 = 3.
            ' Math.Round uses banker's rounding by default, so 2.5 becomes 2.
            Dim raw As Double = Math.Round(nettoGebuehrInklusiveAuslagen / (vbGebuehr + auslagenPauschale), 0)
            ' The result is at least one debtor, even when the net is zero or smaller than one
            ' fee.
            If raw < 1 Then
                raw = 1
            End If
            Return CInt(raw)
        End Function


        ''' <summary>
        ''' Covers the same four dunning-fee bases as IsBerechnungsgrundlageMahnGebuehr.
        ''' </summary>
        Function IsBerechnungsartMahnGebuehr(ByVal berechnungsart As ZvTypes.BerechnungsartEnum) As Boolean
            Select Case berechnungsart
                Case ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührBrago, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg2013
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Liefert zu einer gesuchten Gebührenbuchung die zugehörige Mahngebührenbuchung,
        ''' und zwar die letzte passende Buchung im Forderungskonto.
        ''' </summary>
        Public Function GetRelatedMahnGebuehrenBuchung(foko As Foko.Forderungskonto, buchungVorgerichtlicherKosten As ClsFokoBuchung, includingStornierteUmgewandelteGebuehren As Boolean) As ClsFokoBuchung
            ' The last booking in the account's order that IsGesuchteBuchung accepts is returned,
            ' or Nothing if none is accepted.
            Return foko.Buchungen.LastOrDefault(Function(b) IsGesuchteBuchung(b, buchungVorgerichtlicherKosten))
        End Function

        Private Function IsGesuchteBuchung(buchung As ClsFokoBuchung, buchungVorgerichtlicherKosten As ClsFokoBuchung) As Boolean
            ' Only bookings with a dunning-fee calculation base qualify. Fee-type bookings always
            ' match, while pre-court costs and secondary-claim memo items also need a positive
            ' value or expenses.
            If IsBerechnungsartMahnGebuehr(buchung.Berechnungsgrundlage) Then
                Select Case buchung.Buchungsart
                    Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr
                        Return True
                    Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.MerkpostenNebenforderung
                        Return buchung.Gegenstandswert > 0 OrElse buchung.Auslagen > 0
                End Select
            End If
            Return False
        End Function

        Private Function GetWertGebuehrenErhoehung(foko As Foko.Forderungskonto) As Double
            ' Each creditor beyond the first adds 0.3, clamped to the range 0 to 2. For example, 3
            ' creditors give 0.6 and 8 creditors give 2.1, capped to 2. With one creditor or none
            ' the result is 0.
            Dim ret As Double = (foko.Stammdaten.Gläubiger.Count - 1) * 0.3
            If ret > 2 Then
                ret = 2
            ElseIf ret < 0 Then
                ret = 0
            End If
            Return ret

        End Function

        Public Function GetTextErhöhung1008(foko As Foko.Forderungskonto, berechnungsgrundlage As ZvTypes.BerechnungsartEnum, isRechtsabteilung As Boolean) As String
            Dim faktor As Double = GetWertGebuehrenErhoehung(foko)
            Dim anzGläubiger As Integer = foko.Stammdaten.Gläubiger.Count
            ' A zero raise, for example with a single creditor, produces no text line.
            If faktor = 0 Then
                Return String.Empty
            End If

            Dim text As String

            Dim factor2GebuehrText As Double = faktor
            ' RVG bases cite Nr. 1008 VV RVG unless the caller is a legal department, which gets
            ' the citation-free wording. Every other base cites § 6 BRAGO.
            If IsBerechnungsgrundlageRvg(berechnungsgrundlage) Then
                If isRechtsabteilung Then
                    text = "- Gebührenerhöhung um"
                Else
                    text = "- Gebührenerhöhung Nr. 1008 VV RVG um"

                End If
            Else
                text = "- Gebührenerhöhung § 6 BRAGO um"
            End If

            ' The decimal form, for example 0.6 formatted with "#0.0##", is used only where
            ' QuoteAlsDezimal allows it. Otherwise the factor is shown in tenths, so 0.6 becomes
            ' "6/10".
            If QuoteAlsDezimal(berechnungsgrundlage) Then
                Return $"{text} {factor2GebuehrText:#0.0##} wegen {anzGläubiger} Auftraggebern -"
            Else
                factor2GebuehrText = factor2GebuehrText * 10
                Return $"{text} {factor2GebuehrText}/10 wegen {anzGläubiger} Auftraggebern -"
            End If

        End Function


        Private Function IsBerechnungsgrundlageRvg(berechnungsgrundlage As ZvTypes.BerechnungsartEnum) As Boolean
            Select Case berechnungsgrundlage
                Case ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.VbGebührRvg2021, ZvTypes.BerechnungsartEnum.RaGebührRvg2021
                    Return True
                Case ZvTypes.BerechnungsartEnum.RaGebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MbGebührRvg, ZvTypes.BerechnungsartEnum.VbGebührRvg
                    Return True
                Case ZvTypes.BerechnungsartEnum.RaGebührRvg2013, ZvTypes.BerechnungsartEnum.MahngebührRvg2013, ZvTypes.BerechnungsartEnum.MbGebührRvg2013, ZvTypes.BerechnungsartEnum.VbGebührRvg2013
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function QuoteAlsDezimal(berechnungsgrundlage As ZvTypes.BerechnungsartEnum) As Boolean
            ' BRAGO bases always use tenths. RVG bases switch to decimals only when the fee
            ' parameter for decimal rates is set.
            Return IsBerechnungsgrundlageRvg(berechnungsgrundlage) AndAlso Parameter.IsSetEx(Parameter.GebuehrenParameter.DezimalZahlFuerQuoteAusgeben)
        End Function

        Public Function QuoteToString(zehntelsatz As Double, berechnungsgrundlage As ZvTypes.BerechnungsartEnum) As String
            If QuoteAlsDezimal(berechnungsgrundlage) Then
                ' Example: a Zehntelsatz of 13 becomes 1.3 in decimal form, or "13/10" in tenths.
                ' A fractional rate such as 6.5 gives "6,5/10", because the period is replaced by
                ' a comma.
                Return (zehntelsatz / 10).ToString("#0.0#")
            Else
                Return String.Format("{0}/10", Replace(zehntelsatz.ToString, ".", ","))
            End If
        End Function

        Public Function IsBerechnungsgrundlageMBGebuehr(berechnungsgrundlage As ZvTypes.BerechnungsartEnum) As Boolean
            Select Case berechnungsgrundlage
                Case ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.MbGebührBrago, ZvTypes.BerechnungsartEnum.MbGebührRvg, ZvTypes.BerechnungsartEnum.MbGebührRvg2013
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function IsBerechnungsgrundlageVBGebuehr(berechnungsgrundlage As ZvTypes.BerechnungsartEnum) As Boolean
            Select Case berechnungsgrundlage
                Case ZvTypes.BerechnungsartEnum.VbGebührRvg2021, ZvTypes.BerechnungsartEnum.VbGebührBrago, ZvTypes.BerechnungsartEnum.VbGebührRvg, ZvTypes.BerechnungsartEnum.VbGebührRvg2013
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function IsBerechnungsgrundlageRAGebuehr(berechnungsgrundlage As ZvTypes.BerechnungsartEnum) As Boolean
            Select Case berechnungsgrundlage
                Case ZvTypes.BerechnungsartEnum.RaGebührRvg2021, ZvTypes.BerechnungsartEnum.RaGebührBrago, ZvTypes.BerechnungsartEnum.RaGebührRvg, ZvTypes.BerechnungsartEnum.RaGebührRvg2013
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function IsBerechnungsgrundlageMahnGebuehr(berechnungsgrundlage As ZvTypes.BerechnungsartEnum) As Boolean
            Select Case berechnungsgrundlage
                Case ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührBrago, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg2013
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function GetBuchungstext(foko As Foko.Forderungskonto, buchung As ClsFokoBuchung) As String
            ' Several creditors add ", 1008" to the citation. It is left out for a VB fee at rate
            ' 5 and for Terminsgebühr and Einigungsgebühr texts.
            Dim mehrereGlaeubiger As Boolean = foko.Stammdaten.Gläubiger.Count > 1
            If IsBerechnungsgrundlageVBGebuehr(buchung.Berechnungsgrundlage) AndAlso buchung.Zehntelsatz = 5 Then
                mehrereGlaeubiger = False
            ElseIf buchung.Buchungstext.Contains("Terminsgebühr") Then
                mehrereGlaeubiger = False
            ElseIf buchung.Buchungstext.Contains("Einigungsgebühr") Then
                mehrereGlaeubiger = False
            End If
            Dim text1008 As String = String.Empty
            If mehrereGlaeubiger Then
                text1008 = ", 1008"
            End If

            ' The first substring match wins, so the more specific texts must be tested first.
            ' "Abs. 2" and "Abs. 1" come before plain "Nr. 2300", and "Vermögensauskunft Nr. 3309,
            ' 1008" comes before "Nr. 3309".
            If buchung.Buchungstext.Contains("Nr. 2300 Abs. 2") Then
                Return $"Geschäftsgebühr §§ 2 Abs. 2, 13, 14, Nr. 2300 Abs. 2{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("Nr. 2300 Abs. 1") Then
                Return $"Geschäftsgebühr §§ 2 Abs. 2, 13, 14, Nr. 2300 Abs. 1{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("Nr. 2300") Then
                Return $"Geschäftsgebühr §§ 2 Abs. 2, 13, 14, Nr. 2300{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("Nr. 2301") Then
                Return $"Geschäftsgebühr §§ 2 Abs. 2, 13, 14, Nr. 2301{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("MB-Geb. Nr. 3305") Then
                Return $"Verfahrensgebühr für Mahnverfahren §§ 2 Abs. 2, 13, Nr. 3305{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("Nr. 3307") Then
                Return $"Widerspruchsgebühr §§ 2 Abs. 2, 13, Nr. 3307{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("VB-Geb. Nr. 3308") Then
                Return $"Verfahrensgebühr für Mahnverfahren §§ 2 Abs. 2, 13, Nr. 3308{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("Vermögensauskunft Nr. 3309, 1008") Then
                Return "Verfahrensgebühr §§ 2 Abs. 2, 13, Nr. 3309, 1008 VV RVG"
            ElseIf buchung.Buchungstext.Contains("Nr. 3309") Then
                Return $"Verfahrensgebühr §§ 2 Abs. 2, 13, Nr. 3309{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("Terminsgebühr Nr. 3310") Then
                Return "Terminsgebühr §§ 2 Abs. 2, 13, Nr. 3310 VV RVG"
            ElseIf buchung.Buchungstext.Contains("Nr. 3311") Then
                Return $"RA-Geb. §§ 2 Abs. 2, 13, Nr. 3311{text1008} VV RVG"
            ElseIf buchung.Buchungstext.Contains("Terminsgebühr Nr. 3312") Then
                Return "Terminsgebühr §§ 2 Abs. 2, 13, Nr. 3312 VV RVG"
            ElseIf buchung.Buchungstext.Contains("Terminsgebühr im Mahnverfahren i.V.m. Vorbem. 3 Abs. 3 Nr. 3104") Then
                Return "Terminsgebühr im Mahnverfahren i.V.m. Vorbem. §§ 3 Abs. 3 Nr. 3104 VV RVG"
            ElseIf buchung.Buchungstext.Contains("Verfahrensgebühr für Anmeldung einer Insolvenzforderung Nr. 3320, 3317") Then
                Return $"Verfahrensgebühr für Anmeldung einer Insolvenzforderung Nr. 3320, 3317{text1008} VV RVG"
            ElseIf buchung.Buchungstext.EndsWith("VV RVG") OrElse buchung.Buchungstext.Contains("Gerichtskosten") OrElse buchung.Buchungstext.Contains("Ger.Kosten") OrElse buchung.Buchungstext.Contains("Mahnkosten") Then
                Return buchung.Buchungstext
            End If
            Return $"{buchung.Buchungstext} VV RVG"


        End Function

    End Module


End Namespace
