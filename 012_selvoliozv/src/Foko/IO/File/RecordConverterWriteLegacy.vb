' Converts a Forderungskonto's master data and its individual bookings into positional string
' arrays, one array per record. FokoStammdatenToRecord builds the master-data record.
' FokoBuchungToRecord routes a booking by Buchungsart through FokoBuchungToRecordInternal to one
' per-type builder. Most builders fill the same leading slots: key, booking date, type code,
' amount with marker characters and #-suffixes, and encoded text; the wider layouts add an
' interest date and one extra field. Both public methods pass the finished array to
' RecordConverterCore.PrepareRecordForWriting. Nothing is returned for unmapped types and, in most
' builders, for a negative Status.
Imports System.Text
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Utils
Imports selvolio.zv.Core.DateUtils
Imports galvolin.common.ramain

Namespace Foko.IO.File
''' <summary>
''' Holds no instance state. Each method works only on the Forderungskonto and booking it receives,
''' plus the constant NeueStammdaten, so one instance can convert any number of accounts one after
''' another.
''' </summary>
Friend Class RecordConverterWriteLegacy
    Implements IRecordConverterWrite

    ''' <summary>
    ''' Returns True. As a result FokoStammdatenToRecord always puts the ÿ separator after
    ''' AnzahlGläubiger, and HauptforderungToRecord never drops a Hauptforderung below the
    ''' seven-slot layout.
    ''' </summary>
    Private ReadOnly Property NeueStammdaten As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Public Methods"

    ''' <summary>
    ''' Builds the eleven-slot master-data record. Slots 4 and 5 are never assigned here and are
    ''' still Nothing when the array reaches PrepareRecordForWriting. The input is changed as well:
    ''' empty entries are removed from foko.Stammdaten.Titel itself, not from a copy.
    ''' </summary>
    Public Function FokoStammdatenToRecord(ByVal foko As Forderungskonto) As String() Implements IRecordConverterWrite.FokoStammdatenToRecord
        Dim ix As Integer
        Dim Rezord(10) As String
        Dim Text As String
        Text = String.Empty
        With foko.Stammdaten
            ' The master-data key ends in * rather than in the highest slot index that the booking
            ' records use.
            Rezord(0) = GetBuchungsschlüssel(foko, "*")
            ' Text is reused as scratch. Here it holds the optional 0 that follows the * separator
            ' in slot 1.
            Text = If(.EigeneAnsprüche, "0", String.Empty)
            ' Example: Schuldner with address numbers 12 and 40 and EigeneAnsprüche set give
            ' 12,40*0. Without EigeneAnsprüche the result is 12,40*, and the separator is still
            ' written.
            Rezord(1) = FokoBeteiligteToString(foko.Stammdaten.Schuldner) _
                        & "*" _
                        & Text
            ' The Gläubiger list has no separator or trailing flag, only the comma-joined address
            ' numbers.
            Rezord(2) = FokoBeteiligteToString(foko.Stammdaten.Gläubiger)

            ' The loop runs backwards so that RemoveAt never shifts an unvisited title into the
            ' index just checked; a forward loop would skip the entry after each removal. Null and
            ' empty titles are removed, but whitespace-only titles stay.
            For ix = .Titel.Count - 1 To 0 Step -1
                If String.IsNullOrEmpty(.Titel(ix)) Then .Titel.RemoveAt(ix)
            Next

            ' If no titles are left, slots 3 and 8 both stay Nothing.
            If .Titel.Count > 0 Then
                ' The first title goes alone, trimmed, into slot 3. Any further titles are joined
                ' into slot 8. Example: titles A, B and C give A in slot 3 and B, a line feed,
                ' then C in slot 8.
                Rezord(3) = EncodeSpecialChars(.Titel(0).Trim())
                If .Titel.Count > 1 Then
                    Text = String.Empty
                    For ix = 1 To .Titel.Count - 1
                        If Not String.IsNullOrEmpty(.Titel(ix)) Then
                            ' The line feed is added only once Text already holds something, so
                            ' slot 8 never starts with a separator.
                            Text += If(Text.Length > 0, vbLf, "") & .Titel(ix).Trim()
                        End If
                    Next

                    Rezord(8) = EncodeSpecialChars(Text)
                End If
            End If

            ' Slot 6 carries the currency marker: î when the account is not a foreign-currency
            ' account, otherwise ð followed directly by the Währung value.
            If Not .Fremdwährungskonto Then
                Text = "î"
            Else
                Text = "ð" & .Währung
            End If
            Rezord(6) = Text

            ' Because NeueStammdaten is True, only the Else branch runs. It writes
            ' AnzahlGläubiger, then ÿ, then the trimmed and encoded Zusatzbezeichnung.
            If Not NeueStammdaten Then
                Text = .AnzahlGläubiger & EncodeSpecialChars(Trim(.Zusatzbezeichnung))
            Else
                Text = .AnzahlGläubiger & "ÿ" & EncodeSpecialChars(Trim(.Zusatzbezeichnung))
            End If
            ' Flags are appended in this fixed order, each only when its condition holds. Note
            ' that #N is written when ÜberzahlungNachBgb is false. Example: AnzahlGläubiger 1,
            ' Zusatzbezeichnung Miete, Verbraucherdarlehen set, ÜberzahlungNachBgb false and no
            ' other flag gives 1ÿMiete#V#N.
            If .Verbraucherdarlehen Then Text = Text & "#V"
            If Not .ÜberzahlungNachBgb Then Text = Text & "#N"
            If .AnwaltVertrittSchuldner Then Text = Text & "#sv"
            ' #AL00.00 is a fixed literal. No value from the account goes into it.
            If .Auslandsangelegenheit Then Text = Text & "#AL00.00"
            ' PkaTyp is written as its integer, for example #G2. A zero or negative type adds
            ' nothing, and the Schuldner side below follows the same rule with #S.
            If .PkaGläubiger.PkaTyp > 0 Then Text = Text & "#G" & CInt(.PkaGläubiger.PkaTyp)
            If .PkaSchuldner.PkaTyp > 0 Then Text = Text & "#S" & CInt(.PkaSchuldner.PkaTyp)
            If .Gerichtskostenbefreiung Then Text = Text & "#KB"
            If .Gerichtsstandsvereinbarung Then Text = Text & "#gv"
            Rezord(7) = Trim(Text)
            ' Slot 9 holds the Schuldner-side Pka Bezeichnung, encoded before the prefix check so
            ' the search runs on the stored form.
            Rezord(9) = EncodeSpecialChars(.PkaSchuldner.Bezeichnung)
            ' When VertrittAdressnummer is positive, the text is prefixed with *, the number and a
            ' space, unless *number already occurs in it. This way, writing the same data again
            ' does not stack prefixes. Example: number 7 and Bezeichnung Kanzlei give *7 Kanzlei.
            If .PkaSchuldner.VertrittAdressnummer > 0 And InStr(Rezord(9), "*" & CStr(.PkaSchuldner.VertrittAdressnummer)) = 0 Then
                Rezord(9) = "*" & .PkaSchuldner.VertrittAdressnummer _
                            & " " & Rezord(9)
            End If
            ' The Gläubiger-side Bezeichnung goes into slot 10 under the same prefix rule.
            Rezord(10) = EncodeSpecialChars(.PkaGläubiger.Bezeichnung)
            If .PkaGläubiger.VertrittAdressnummer > 0 And InStr(Rezord(10), "*" & CStr(.PkaGläubiger.VertrittAdressnummer)) = 0 Then
                Rezord(10) = "*" & .PkaGläubiger.VertrittAdressnummer _
                             & " " & Rezord(10)
            End If
        End With

        ' This runs only after every slot has been set. Whatever PrepareRecordForWriting does to
        ' the array is what the caller receives.
        RecordConverterCore.PrepareRecordForWriting(Rezord)
        Return Rezord
    End Function

    ''' <summary>
    ''' Public entry point for a single booking. The record comes from FokoBuchungToRecordInternal,
    ''' so a Nothing from an unmapped type or a negative Status is also what gets passed to
    ''' PrepareRecordForWriting and returned.
    ''' </summary>
    Public Function FokoBuchungToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String() Implements IRecordConverterWrite.FokoBuchungToRecord
        Dim ret = FokoBuchungToRecordInternal(foko, buchung)
        RecordConverterCore.PrepareRecordForWriting(ret)
        Return ret
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The builder is chosen from Buchungsart alone. Each builder decides its own slot count and
    ''' key suffix, so adding a type means adding a case here and a builder that follows the same
    ''' slot conventions.
    ''' </summary>
    Private Function FokoBuchungToRecordInternal(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        Dim rezord As String()
        Select Case buchung.Buchungsart
            Case ZvTypes.BuchungsartEnum.Textzeile
                rezord = TextzeileToRecord(foko, buchung)
            ' All five fee kinds, Merkposten variants included, share one fee layout.
            Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenGebühr, ZvTypes.BuchungsartEnum.MerkpostenEvGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr
                rezord = GebührenToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten
                rezord = SonstigeKostenToRecord(foko, buchung)
            ' Auslagen, pre-court costs and the two Merkposten kinds share the cost layout, with
            ' its ten-field calculation list.
            Case ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.MerkpostenAuslagen, ZvTypes.BuchungsartEnum.MerkpostenNebenforderung
                rezord = KostenToRecord(foko, buchung)
            ' Besides ZahlungAllgemein, any Buchungsart whose value lies from 50 to 59 is written
            ' as a payment. ZahlungToRecord writes such codes back as 50 plus Zahlungsverteilung
            ' unless the split is PerSatzmodell.
            Case ZvTypes.BuchungsartEnum.ZahlungAllgemein, 50 To 59
                rezord = ZahlungToRecord(foko, buchung)
            ' RückstandKostenzinsen is written with the same plain five-slot layout as
            ' WeitereZinsforderung.
            Case ZvTypes.BuchungsartEnum.WeitereZinsforderung, ZvTypes.BuchungsartEnum.RückstandKostenzinsen
                rezord = WeitereZinsforderungToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.DynamischeZinsforderung
                rezord = DynamischeZinsforderungToRecord(foko, buchung)
            ' FestgesetzteKosten reuses the Hauptforderung builder. That builder switches to its
            ' five-slot cost form by checking Buchungsart again.
            Case ZvTypes.BuchungsartEnum.FestgesetzteKosten
                rezord = FestgesetzteKostenToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZinssatzänderungAlleHf
                rezord = ZinssatzänderungAlleHauptforderungenToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.Hauptforderung
                rezord = HauptforderungToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.Zinsberechnung
                rezord = ZinsberechnungToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungTäglicheHf
                rezord = ReduzierungErhöhungEinzelneTäglicheHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf
                rezord = ReduzierungErhöhungEinzelneWöchentlicheHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf
                rezord = ReduzierungErhöhungEinzelneMonatlicheHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf
                rezord = ReduzierungErhöhungEinzelneVierteljaehrlicheHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf
                rezord = ReduzierungErhöhungEinzelneHalbjährlicheHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungJährlicheHf
                rezord = ReduzierungErhöhungEinzelneJährlicheHfToRecord(foko, buchung)
            ' This type is written with the literal code 55 and the È marker, not with its own
            ' Buchungsart number.
            Case ZvTypes.BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer
                rezord = ReduzierungErhöhungHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZinssatzänderungEinzelneHf
                rezord = ZinssatzänderungEinzelneHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZinsartänderungAlleHf
                rezord = ZinsartänderungAlleHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ReduzierungGetilgteKostenzinsen
                rezord = ReduzierungGetilgteKostenzinsenToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZinsartänderungEinzelneHf
                rezord = ZinsartänderungEinzelneHfToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZinsartänderungBasiskosten
                rezord = ZinsartänderungBasiskostenToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZinssatzänderungVerzinslicheKosten
                rezord = ZinssatzänderungVerzinslicheKostenToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZinsänderungUnverzinslicherFestgesetzterKosten
                rezord = ZinsänderungUnverzinslicherFestgesetzterKostenToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ZustellungMb
                rezord = ZustellungMahnbescheidToRecord(foko, buchung)
            ' The HfZinsen and Hf variants of each Erlass kind share one builder. Only the
            ' Buchungsart number written into slot 2 tells them apart.
            Case ZvTypes.BuchungsartEnum.ErlassHfZinsenPauschal
                rezord = ErlassPauschalToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ErlassHfZinsenTeilbetrag
                rezord = ErlassTeilbetragToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ErlassHfZinsenKomplett
                rezord = ErlassKomplettToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ErlassHfPauschal
                rezord = ErlassPauschalToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ErlassHfTeilbetrag
                rezord = ErlassTeilbetragToRecord(foko, buchung)
            Case ZvTypes.BuchungsartEnum.ErlassHfKomplett
                rezord = ErlassKomplettToRecord(foko, buchung)
            ' Types not listed produce no record.
            Case Else
                rezord = Nothing
        End Select

        Return rezord
    End Function

    ''' <summary>
    ''' A text line is the shortest record: a key ending in 1 and the encoded Buchungstext, two
    ''' slots in all.
    ''' </summary>
    Private Function TextzeileToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If

        Return New String() {
            GetBuchungsschlüssel(foko, "1"),
            EncodeSpecialChars(buchung.Buchungstext)}
    End Function


    ''' <summary>
    ''' Builds a fee record with five slots, or seven when a Zinssatz or Zinsdatum is present. The
    ''' amount slot becomes a list of calculation fields for the sixteen fee calculation kinds.
    ''' </summary>
    Private Function GebührenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If

        Dim indx As Integer
        Dim subix As Integer = 4
        Dim Rezord As String()
        Dim ihRechnung(12) As String
        Dim Werte As String

        Werte = String.Empty

        With buchung
            ' Example: Zinssatz 0 and no Zinsdatum give subix 4, so Rezord has indexes 0 to 4 and
            ' the key ends in 4. A Zinssatz of 5 gives 6, indexes 0 to 6 and a key ending in 6.
            subix = If(.Zinssatz > 0 OrElse .Zinsdatum.HasValue, 6, 4)

            ReDim Rezord(subix)
            ' In every booking builder here, the key suffix equals the highest index of the
            ' returned array (1, 4 or 6). The master-data * is the only exception.
            Rezord(0) = GetBuchungsschlüssel(foko, subix.ToString())

            ' A missing Buchungsdatum is written as an empty slot, not as a placeholder date.
            If .Buchungsdatum.HasValue Then
                Rezord(1) = String.Format("{0:dd.MM.yy}", .Buchungsdatum.Value)
            Else
                Rezord(1) = String.Empty
            End If
            ' Slot 2 starts with the numeric Buchungsart. A Stornodatum is appended as
            ' #dd.MM.yyyy, with a four-digit year, only when RABetween accepts the type for the
            ' bounds 70 and 80.
            Rezord(2) = CStr(CInt(.Buchungsart))
            If RARuntime.Instance.RABetween(.Buchungsart, 70, 80) Then
                If .Stornodatum.HasValue Then
                    Rezord(2) &= "#" & .Stornodatum.Value.ToString("dd.MM.yyyy")
                End If
            End If

            ' Werte collects the suffix that follows the amount: î for EuroBuchung, then the
            ' interest part.
            If .EuroBuchung Then
                Werte = "î"
            End If
            ' Interest part: Ê, the trimmed Zinsart, then the rate. Only Zinsart D gets the + sign
            ' and the limits; a positive Mindestzins after > takes precedence over a Maximalzins
            ' after <, and the Maximalzins is written only when it lies between 0 and 1000.
            If .Zinssatz > 0 OrElse .Zinsdatum.HasValue Then
                Werte = Werte & "Ê" & Trim(.Zinsart)
                Select Case .Zinsart.Trim()
                    Case "D"
                        ' Here the rates are formatted with ToString, whose decimal separator
                        ' follows the current culture. The other builders use Str, which always
                        ' writes a period.
                        Werte = Werte & If(.Zinssatz > 0, "+", Nothing) & If(System.Math.Abs(.Zinssatz) < 1, "0", Nothing) & .Zinssatz.ToString()
                        If .Mindestzins > 0 Then
                            Werte = Werte & ">" & If(System.Math.Abs(.Mindestzins) < 1, "0", Nothing) & .Mindestzins.ToString()
                        ElseIf .Maximalzins < 1000 And .Maximalzins > 0 Then
                            Werte = Werte & "<" & If(System.Math.Abs(.Maximalzins) < 1, "0", Nothing) & .Maximalzins.ToString()
                        End If

                    Case Else
                        Werte = Werte & If(System.Math.Abs(.Zinssatz) < 1, "0", Nothing) & .Zinssatz.ToString()
                End Select

                ' The Enddatum uses a two-digit year, unlike the Stornodatum in slot 2.
                If .Enddatum.HasValue Then
                    Werte = Werte & "#E" & .Enddatum.Value.ToString("dd.MM.yy")
                End If
            End If

            ' For the sixteen fee calculation kinds, the amount slot becomes 13 fields joined by
            ' the kind's character from GebührenkennungToChar. All other kinds keep the plain
            ' amount.
            Select Case .Berechnungsgrundlage
                Case ZvTypes.BerechnungsartEnum.MahngebührBrago,
                     ZvTypes.BerechnungsartEnum.MbGebührBrago,
                     ZvTypes.BerechnungsartEnum.VbGebührBrago,
                     ZvTypes.BerechnungsartEnum.RaGebührBrago,
                     ZvTypes.BerechnungsartEnum.RaGebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MbGebührRvg, ZvTypes.BerechnungsartEnum.VbGebührRvg,
                     ZvTypes.BerechnungsartEnum.RaGebührRvg2013, ZvTypes.BerechnungsartEnum.MahngebührRvg2013, ZvTypes.BerechnungsartEnum.MbGebührRvg2013, ZvTypes.BerechnungsartEnum.VbGebührRvg2013, ZvTypes.BerechnungsartEnum.RaGebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.VbGebührRvg2021
                    ' Werte follows the amount only for EuroBuchung. A DM amount carries neither î
                    ' nor the interest part, even when subix is 6.
                    If .EuroBuchung Then
                        ihRechnung(0) = Trim(Str(RARuntime.Instance.RARundeKaufm(.Betrag))) & Werte
                    Else
                        ihRechnung(0) = Trim(Str(RARuntime.Instance.RARundeKaufm(.DmBetrag)))
                    End If
                    ' Positions carry the meaning. This order differs from the one in
                    ' KostenToRecord and SonstigeKostenToRecord, so keep each layout as it is.
                    For indx = 1 To UBound(ihRechnung)
                        Select Case indx
                            Case 1
                                ihRechnung(indx) = Trim(Str(.Gegenstandswert))
                            Case 2
                                ihRechnung(indx) = Trim(Str(.Zehntelsatz))
                            Case 3
                                ihRechnung(indx) = Trim(Str(.Auslagen))
                            Case 4
                                ihRechnung(indx) = Trim(Str(.Mehrwertsteuer))
                            Case 5
                                ihRechnung(indx) = Trim(Str(.TzvBeGebühr))
                            Case 6
                                ihRechnung(indx) = Trim(Str(.TzvBeQuote))
                            Case 7
                                ihRechnung(indx) = Trim(Str(.TzvRaGebühr))
                            Case 8
                                ihRechnung(indx) = Trim(Str(.TzvRaQuote))
                            Case 9
                                ihRechnung(indx) = Trim(.Maßnahme)
                            Case 10
                                ihRechnung(indx) = CStr(.SchuldnerZuordnung)
                            Case 11
                                ihRechnung(indx) = IfAddText(.GebuchtInAktenkonto, "1", "0")
                            Case 12
                                ' A blank Rechnungsnummer is written as 0, so the last field is
                                ' never empty between separators.
                                ihRechnung(indx) =
                                    If(Trim(.Rechnungsnummer).Length = 0, "0", Trim(.Rechnungsnummer))
                        End Select
                    Next

                    ' Example: Euro amount 25 without interest and kind MahngebührRvg give 25î,
                    ' then ó, then Gegenstandswert, ó, Zehntelsatz, and so on through the
                    ' Rechnungsnummer.
                    Rezord(3) = Join(ihRechnung, GebührenkennungToChar(.Berechnungsgrundlage))
                Case Else
                    If .EuroBuchung Then
                        Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(.Betrag))) _
                                & Werte
                    Else
                        Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(.DmBetrag)))
                    End If
            End Select
            ' #S for a cancelled booking is appended after everything else in slot 3, so with a
            ' field list it follows the Rechnungsnummer, not the amount.
            If .Storniert Then
                Rezord(3) = Rezord(3) & "#S"
            End If
            Rezord(4) = EncodeSpecialChars(.Buchungstext)
            ' The text gets the *n prefix only when there is a SchuldnerZuordnung, the account has
            ' more than one Schuldner, and *n followed by a space is not already present. Example:
            ' assignment 2 and text Mahnung give *2 Mahnung.
            If .SchuldnerZuordnung > 0 AndAlso foko.Stammdaten.Schuldner.Count > 1 _
                   AndAlso InStr(Rezord(4), "*" & .SchuldnerZuordnung & " ") = 0 Then
                Rezord(4) = "*" & .SchuldnerZuordnung _
                        & " " & Rezord(4)
            End If
            ' The wide layout adds slot 5 for the interest date and slot 6 as an extra field,
            ' which is left Nothing here.
            If subix = 6 Then
                'neu wörterbuchsatz ZINSDATUM
                If .Zinsdatum.HasValue Then
                    Rezord(5) = String.Format("{0:dd.MM.yy}", .Zinsdatum.Value)
                ' With no Zinsdatum, the Zinsbeginn modes ZeitraumBenutzerdefiniertBeginn and
                ' ZeitraumBenutzerdefiniertVoll are written as the fixed strings 00.00.00 and
                ' 44.44.44. Any other mode leaves slot 5 Nothing.
                ElseIf .Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertBeginn Then
                    Rezord(5) = "00.00.00"
                ElseIf .Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertVoll Then
                    Rezord(5) = "44.44.44"
                End If
                Rezord(6) = Nothing 'Leer-Platzhalter für Weitere Informationen
            End If
        End With
        Return Rezord
    End Function


    ''' <summary>
    ''' Builds a cost record. The seven-slot layout is chosen when there is a Zinssatz, a Zinsdatum
    ''' or a non-empty Forderungsbezeichnung; otherwise the record has five slots.
    ''' </summary>
    Private Function KostenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim cntr As Integer
        Dim subix As Integer
        Dim Rezord As String()
        Dim ihRechnung(9) As String
        Dim Werte As String

        Werte = String.Empty

        With buchung
            If .Zinssatz > 0 OrElse .Zinsdatum.HasValue OrElse Len(.Forderungsbezeichnung) > 0 Then
                subix = 6
            Else
                subix = 4
            End If
            ReDim Rezord(subix)
            Rezord(0) = GetBuchungsschlüssel(foko, subix.ToString())
            If .Buchungsdatum.HasValue Then
                Rezord(1) = String.Format("{0:dd.MM.yy}", .Buchungsdatum.Value)
            Else
                Rezord(1) = String.Empty
            End If
            Rezord(2) = CStr(CInt(.Buchungsart))
            If RARuntime.Instance.RABetween(.Buchungsart, 70, 80) Then
                If .Stornodatum.HasValue Then
                    Rezord(2) &= "#" & .Stornodatum.Value.ToString("dd.MM.yyyy")
                End If
            End If

            If .EuroBuchung Then
                Werte = "î"
            End If
            ' The interest suffix is written only for a positive Zinssatz and only for Zinsart D
            ' or blank; any other Zinsart leaves just the î marker. Str omits the zero before the
            ' point for values below 1, so the 0 prefix restores it. Example: D with 0.5 gives
            ' ÊD+0.5.
            If .Zinssatz > 0 Then
                Select Case Trim(.Zinsart)
                    Case "D"
                        Werte = Werte & "Ê" & Trim(.Zinsart)
                        Werte = Werte & IfAddText(.Zinssatz > 0, "+") _
                        & IfAddText(System.Math.Abs(.Zinssatz) < 1, "0") & Trim(Str(.Zinssatz))
                    Case ""
                        Werte = Werte & "Ê"
                        Werte = Werte & IfAddText(System.Math.Abs(.Zinssatz) < 1, "0") & Trim(Str(.Zinssatz))
                End Select
            End If

            ' For fee calculation kinds the amount is followed by nine fields. Werte stays
            ' attached to the amount in both currencies here, unlike GebührenToRecord.
            Select Case .Berechnungsgrundlage
                Case ZvTypes.BerechnungsartEnum.MahngebührBrago,
                     ZvTypes.BerechnungsartEnum.MbGebührBrago,
                     ZvTypes.BerechnungsartEnum.VbGebührBrago,
                     ZvTypes.BerechnungsartEnum.RaGebührBrago,
                     ZvTypes.BerechnungsartEnum.RaGebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MbGebührRvg, ZvTypes.BerechnungsartEnum.VbGebührRvg,
                     ZvTypes.BerechnungsartEnum.RaGebührRvg2013, ZvTypes.BerechnungsartEnum.MahngebührRvg2013, ZvTypes.BerechnungsartEnum.MbGebührRvg2013, ZvTypes.BerechnungsartEnum.VbGebührRvg2013, ZvTypes.BerechnungsartEnum.RaGebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.VbGebührRvg2021
                    If Not .EuroBuchung Then
                        ihRechnung(0) = Trim(Str(RARuntime.Instance.RARundeKaufm(.DmBetrag))) & Werte
                    Else
                        ihRechnung(0) = Trim(Str(RARuntime.Instance.RARundeKaufm(.Betrag))) & Werte
                    End If
                    ' Cost field order: TzvBeGebühr, Gegenstandswert, TzvBeQuote, Auslagen,
                    ' TzvRaGebühr, TzvRaQuote, Zehntelsatz, the Aktenkonto flag, Rechnungsnummer.
                    ' HauptforderungToRecord uses the same order.
                    For cntr = 1 To UBound(ihRechnung)
                        Select Case cntr
                            Case 1
                                ihRechnung(cntr) = Trim(Str(.TzvBeGebühr))
                            Case 2
                                ihRechnung(cntr) = Trim(Str(.Gegenstandswert))
                            Case 3
                                ihRechnung(cntr) = Trim(Str(.TzvBeQuote))
                            Case 4
                                ihRechnung(cntr) = Trim(Str(.Auslagen))
                            Case 5
                                ihRechnung(cntr) = Trim(Str(.TzvRaGebühr))
                            Case 6
                                ihRechnung(cntr) = Trim(Str(.TzvRaQuote))
                            Case 7
                                ihRechnung(cntr) = Trim(Str(.Zehntelsatz))
                            Case 8
                                ihRechnung(cntr) = IfAddText(.GebuchtInAktenkonto, "1", "0")
                            Case 9
                                If Len(.Rechnungsnummer) = 0 Then
                                    ihRechnung(cntr) = "0"
                                Else
                                    ihRechnung(cntr) = .Rechnungsnummer
                                End If
                        End Select
                    Next
                    ' When all nine fields after the amount are 0, only the amount and one kind
                    ' character are written. Example: amount 12.5 with kind é and all zeros gives
                    ' the joined 12.5é0é0…é0, which matches the built comparison string, so slot 3
                    ' becomes 12.5é.
                    If Join(ihRechnung, GebührenkennungToChar(.Berechnungsgrundlage)) = _
                        Replace(ihRechnung(0) & "x0x0x0x0x0x0x0x0x0", "x", GebührenkennungToChar(.Berechnungsgrundlage)) Then
                        Rezord(3) = ihRechnung(0) & GebührenkennungToChar(.Berechnungsgrundlage)
                    Else
                        Rezord(3) = Join(ihRechnung, GebührenkennungToChar(.Berechnungsgrundlage))
                    End If
                Case Else
                    If Not .EuroBuchung Then
                        Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(.DmBetrag))) & Werte
                    Else
                        Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(.Betrag))) & Werte
                    End If
            End Select

            ' #S is appended last, after either the short or the full field list.
            If .Storniert Then
                Rezord(3) = Rezord(3) & "#S"
            End If
            Rezord(4) = EncodeSpecialChars(.Buchungstext)
            ' In the wide layout, slot 6 carries the trimmed Forderungsbezeichnung instead of a
            ' placeholder.
            If subix = 6 Then
                'neu wörterbuchsatz ZINSDATUM
                If .Zinsdatum.HasValue Then
                    Rezord(5) = String.Format("{0:dd.MM.yy}", .Zinsdatum.Value)
                ElseIf .Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertBeginn Then
                    Rezord(5) = "00.00.00"
                ElseIf .Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertVoll Then
                    Rezord(5) = "44.44.44"
                End If
                Rezord(6) = Trim(.Forderungsbezeichnung) 'neu
            End If
        End With
        Return Rezord
    End Function


    ''' <summary>
    ''' Builds a record for other costs. It always has five slots, and the amount and its î marker
    ''' are set before the optional fee fields.
    ''' </summary>
    Private Function SonstigeKostenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim cntr As Integer
        Dim Rezord(4) As String
        Dim ihRechnung(7) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart))
        If RARuntime.Instance.RABetween(xBuchung.Buchungsart, 70, 80) Then
            If xBuchung.Stornodatum.HasValue Then
                Rezord(2) &= "#" & xBuchung.Stornodatum.Value.ToString("dd.MM.yyyy")
            End If
        End If
        ' î is appended directly to a Euro amount; there is no interest part in this layout.
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.Betrag))) & "î"
        Else
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.DmBetrag)))
        End If

        Select Case xBuchung.Berechnungsgrundlage
            Case ZvTypes.BerechnungsartEnum.MahngebührBrago,
                 ZvTypes.BerechnungsartEnum.MbGebührBrago,
                 ZvTypes.BerechnungsartEnum.VbGebührBrago,
                 ZvTypes.BerechnungsartEnum.RaGebührBrago,
                 ZvTypes.BerechnungsartEnum.RaGebührRvg, ZvTypes.BerechnungsartEnum.MahngebührRvg, ZvTypes.BerechnungsartEnum.MbGebührRvg, ZvTypes.BerechnungsartEnum.VbGebührRvg,
                 ZvTypes.BerechnungsartEnum.RaGebührRvg2013, ZvTypes.BerechnungsartEnum.MahngebührRvg2013, ZvTypes.BerechnungsartEnum.MbGebührRvg2013, ZvTypes.BerechnungsartEnum.VbGebührRvg2013, ZvTypes.BerechnungsartEnum.RaGebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührRvg2021, ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.VbGebührRvg2021
                ' Extra Tzv values are added only when Buchungsart ends in 9, the
                ' Berechnungsgrundlage integer lies outside 233 to 239, and TzvRaGebühr exceeds
                ' the 0.004999999999999 threshold. They are separated by Chr(1) and written with
                ' CStr, so they follow the current culture. Example: TzvRaGebühr 0.004 adds
                ' nothing, 0.01 adds three values.
                If xBuchung.Buchungsart Mod 10 = 9 Then
                    If CInt(xBuchung.Berechnungsgrundlage) > 239 OrElse CInt(xBuchung.Berechnungsgrundlage) < 233 Then
                        If xBuchung.TzvRaGebühr > 0.004999999999999 Then
                            Rezord(3) = Rezord(3) & Chr(1) & CStr(xBuchung.TzvRaGebühr) & Chr(1) & CStr(xBuchung.TzvRaQuote) & Chr(1) & CStr(xBuchung.TzvBeQuote)
                        End If
                    End If
                End If
                ' Eight fields, starting with Gegenstandswert. The amount is not part of this
                ' list.
                For cntr = 0 To 7
                    Select Case cntr
                        Case 0
                            ihRechnung(cntr) = Trim(Str(xBuchung.Gegenstandswert))
                        Case 1
                            ihRechnung(cntr) = Trim(Str(xBuchung.Zehntelsatz))
                        Case 2
                            ihRechnung(cntr) = Trim(Str(xBuchung.Auslagen))
                        Case 3
                            ihRechnung(cntr) = Trim(Str(xBuchung.Mehrwertsteuer))
                        Case 4
                            ihRechnung(cntr) = Trim(xBuchung.Maßnahme)
                        Case 5
                            ihRechnung(cntr) = CStr(xBuchung.SchuldnerZuordnung)
                        Case 6
                            ihRechnung(cntr) = IfAddText(xBuchung.GebuchtInAktenkonto, "1", "0")
                        Case 7
                            If Trim(xBuchung.Rechnungsnummer).Length = 0 Then
                                ihRechnung(cntr) = "0"
                            Else
                                ihRechnung(cntr) = Trim(xBuchung.Rechnungsnummer)
                            End If
                    End Select
                Next
                ' The kind character is written once after the amount, then the eight fields
                ' joined by it. Example: amount 30î with kind RaGebührRvg gives 30îð followed by
                ' Gegenstandswert, ð, Zehntelsatz, and so on.
                Rezord(3) = Rezord(3) & GebührenkennungToChar(xBuchung.Berechnungsgrundlage) & Join(ihRechnung, GebührenkennungToChar(xBuchung.Berechnungsgrundlage))
        End Select
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        ' Unlike GebührenToRecord, the *n prefix is added here whatever the number of Schuldner on
        ' the account.
        If xBuchung.SchuldnerZuordnung > 0 AndAlso InStr(Rezord(4), "*" & xBuchung.SchuldnerZuordnung & " ") = 0 Then
            Rezord(4) = "*" & xBuchung.SchuldnerZuordnung _
                        & " " & Rezord(4)
        End If

        Return Rezord
    End Function


    ''' <summary>
    ''' Builds a payment record with five slots. The type code in slot 2 depends on the payment
    ''' split and the Hauptforderung number.
    ''' </summary>
    Private Function ZahlungToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If

        Dim zahlungsBez As String
        zahlungsBez = String.Empty

        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        ' With PerSatzmodell the Buchungsart number is kept; any other split is written as 50 plus
        ' its integer value.
        Select Case xBuchung.Zahlungsverteilung
            Case Zahlungsverteilung.PerSatzmodell
                Rezord(2) = CStr(CInt(xBuchung.Buchungsart))
            Case Else
                Rezord(2) = CStr(50 + CInt(xBuchung.Zahlungsverteilung)) 'automatisch zugeordnet

        End Select
        ' HfNummer -1 appends È, 0 appends nothing, and any other value appends two digits and #.
        ' Example: a split of integer 3 with HfNummer 4 gives 5304#.
        Select Case xBuchung.HfNummer
            Case (-1)
                Rezord(2) &= "È"
            Case 0
            Case Else
                Rezord(2) &= xBuchung.HfNummer.ToString("00") & "#"
        End Select

        If xBuchung.EuroBuchung Then
            zahlungsBez = "î"
        End If
        If Not xBuchung.EuroBuchung Then
            ' The amount comes from DmBetrag or Betrag depending on EuroBuchung, passed through
            ' RARundeKaufm; only the Euro form carries î.
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.DmBetrag))) & zahlungsBez
        Else
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.Betrag))) & zahlungsBez
        End If

        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Writes the same five-slot shape as a payment but keeps the plain Buchungsart number in slot
    ''' 2, with no HfNummer and no Stornodatum.
    ''' </summary>
    Private Function WeitereZinsforderungToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If

        Dim zahlungsBez As String
        zahlungsBez = String.Empty

        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart))

        If xBuchung.EuroBuchung Then
            zahlungsBez = "î"
        End If
        If Not xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.DmBetrag))) & zahlungsBez
        Else
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.Betrag))) & zahlungsBez
        End If

        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Builds a dynamic interest claim, always in the seven-slot layout, with the interest part
    ''' after the amount and any î marker.
    ''' </summary>
    Private Function DynamischeZinsforderungToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If

        Dim zinsBez As String
        zinsBez = String.Empty

        Dim Rezord(6) As String


        Dim xBuchung As ClsFokoBuchung

        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "6")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart))

        If xBuchung.EuroBuchung Then
            zinsBez = "î"
        End If
        ' Ê and the trimmed Zinsart are always written, even for a zero rate.
        zinsBez = zinsBez & "Ê" & Trim(xBuchung.Zinsart)
        Select Case Trim(xBuchung.Zinsart)
            ' D and K get a + for positive rates and one limit. Example: Zinsart K, Zinssatz 2,
            ' Mindestzins 0.5 give ÊK+2>0.5, because Str writes .5 and the 0 is prefixed.
            Case "D", "K"
                zinsBez = zinsBez & IfAddText(xBuchung.Zinssatz > 0, "+", String.Empty) _
                          & IfAddText(System.Math.Abs(xBuchung.Zinssatz) < 1, "0") & Trim(Str(xBuchung.Zinssatz))
                If xBuchung.Mindestzins > 0 Then
                    zinsBez = zinsBez & ">" & IfAddText(System.Math.Abs(xBuchung.Mindestzins) < 1, "0", String.Empty) _
                              & Trim(Str(xBuchung.Mindestzins))
                ElseIf xBuchung.Maximalzins < 1000 And xBuchung.Maximalzins > 0 Then
                    zinsBez = zinsBez & "<" & IfAddText(System.Math.Abs(xBuchung.Maximalzins) < 1, "0", String.Empty) _
                              & Trim(Str(xBuchung.Maximalzins))
                End If
            Case Else
                zinsBez = zinsBez & IfAddText(System.Math.Abs(xBuchung.Zinssatz) < 1, "0", String.Empty) & Trim(Str(xBuchung.Zinssatz))
        End Select
        ' The Enddatum is written with a two-digit year after #E.
        If xBuchung.Enddatum.HasValue Then
            zinsBez = zinsBez & "#E" & xBuchung.Enddatum.Value.ToString("dd.MM.yy")
        End If
        If Not xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.DmBetrag))) & zinsBez
        Else
            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.Betrag))) & zinsBez
        End If

        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        ' Slot 5 follows the same Zinsdatum and Zinsbeginn rules as the fee and cost builders.
        ' Slot 6 is set to an empty string here rather than Nothing.
        If xBuchung.Zinsdatum.HasValue Then
            Rezord(5) = String.Format("{0:dd.MM.yy}", xBuchung.Zinsdatum.Value)
        ElseIf xBuchung.Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertBeginn Then
            Rezord(5) = "00.00.00"
        ElseIf xBuchung.Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertVoll Then
            Rezord(5) = "44.44.44"
        End If
        Rezord(6) = String.Empty '(Weitere Informationen)

        Return Rezord
    End Function

    ''' <summary>
    ''' Builds an interest calculation record. Only date, type and text vary; the amount is always
    ''' 0, optionally with #S.
    ''' </summary>
    Private Function ZinsberechnungToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If

        Dim Rezord(4) As String


        Dim xBuchung As ClsFokoBuchung

        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart))
        Rezord(3) = CStr(0)    'unsinn

        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Festgesetzte Kosten share the Hauptforderung builder, which detects this type and writes the
    ''' five-slot cost form.
    ''' </summary>
    Private Function FestgesetzteKostenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        Return HauptforderungToRecord(foko, buchung)
    End Function

    ''' <summary>
    ''' Builds a Hauptforderung or festgesetzte Kosten record. The interest part covers periodic
    ''' Zinsarten with a Werktag date adjustment, and a 2021 fee kind turns the amount into a field
    ''' list.
    ''' </summary>
    Private Function HauptforderungToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim zinsBez As String
        Dim indx As Integer
        Dim ubRecord As Integer
        Dim Rezord As String()
        Dim zinsRezord(9) As String

        Dim xBuchung As ClsFokoBuchung


        zinsBez = String.Empty

        With buchung

            xBuchung = buchung

            ' A Hauptforderung uses seven slots. Because NeueStammdaten is True, the narrowing
            ' inside never runs. If it did, a Hauptforderung would shrink to five slots unless it
            ' had a Forderungsbezeichnung or a Zinsdatum different from its Buchungsdatum.
            ' Festgesetzte Kosten always use five.
            If xBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung Then
                ubRecord = 6
                If Not NeueStammdaten AndAlso String.IsNullOrEmpty(xBuchung.Forderungsbezeichnung) Then
                    If xBuchung.Zinsdatum.HasValue AndAlso xBuchung.Zinsdatum <> xBuchung.Buchungsdatum Then
                    Else
                        ubRecord = 4
                    End If
                End If
            Else
                ubRecord = 4
            End If

            ReDim Rezord(ubRecord)
            Rezord(0) = GetBuchungsschlüssel(foko, ubRecord.ToString())
            If xBuchung.Buchungsdatum.HasValue Then
                Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
            Else
                Rezord(1) = String.Empty
            End If
            ' A disputed booking is written with type code 111 instead of its Buchungsart number.
            Rezord(2) = If(buchung.IsBestritten, "111", CStr(CInt(xBuchung.Buchungsart)))

            If xBuchung.EuroBuchung Then
                zinsBez = "î"
            End If

            ' Example: Euro, Zinsart LD, Zinssatz 5, Mindestzins 0 and Maximalzins 1000 give
            ' îÊLD+5.
            zinsBez = zinsBez & "Ê" & Trim(xBuchung.Zinsart)
            Select Case Trim(xBuchung.Zinsart)
                ' Only these Zinsarten get the + sign and a limit. Mindestzins above 0 takes
                ' precedence, and otherwise a Maximalzins between 0 and 1000 is written after <.
                Case "D", "K", "S", "LD", "LK", "LS", "VD", "VK", "VS", "HD", "HK", "HS", "JD", "JK", "JS", "WD", "WK", "WS", "ZD", "ZK"
                    zinsBez = zinsBez & IfAddText(xBuchung.Zinssatz > 0, "+", String.Empty) _
                              & IfAddText(System.Math.Abs(xBuchung.Zinssatz) < 1, "0", String.Empty) _
                              & Trim(Str(xBuchung.Zinssatz))
                    If xBuchung.Mindestzins > 0 Then
                        zinsBez = zinsBez & ">" & IfAddText(System.Math.Abs(xBuchung.Mindestzins) < 1, "0", String.Empty) _
                                  & Trim(Str(xBuchung.Mindestzins))
                    ElseIf xBuchung.Maximalzins < 1000 And xBuchung.Maximalzins > 0 Then
                        zinsBez = zinsBez & "<" & IfAddText(System.Math.Abs(xBuchung.Maximalzins) < 1, "0", String.Empty) _
                                  & Trim(Str(xBuchung.Maximalzins))
                    End If
                Case Else
                    zinsBez = zinsBez & IfAddText(System.Math.Abs(xBuchung.Zinssatz) < 1, "0", String.Empty) _
                              & Trim(Str(xBuchung.Zinssatz))
            End Select

            ' This is a substring test on the untrimmed Zinsart, so any Zinsart containing L, V, H
            ' or J takes this branch, not only the listed ones.
            If (InStr(xBuchung.Zinsart, "L") > 0) Or (InStr(xBuchung.Zinsart, "V") > 0) Or (InStr(xBuchung.Zinsart, "H") > 0) Or (InStr(xBuchung.Zinsart, "J") > 0) Then
                If xBuchung.Buchungsdatum.HasValue AndAlso xBuchung.Werktag > 0 Then
                    ' #W and the Werktag are appended first. Then Rezord(1) is replaced, so the
                    ' stored date is the result of ErmittleWerktagsdatum rather than the
                    ' Buchungsdatum.
                    zinsBez &= "#W" & xBuchung.Werktag
                    Dim x = xBuchung.Buchungsdatum.Value
                    Dim d = x.Day
                    ' For Werktag 31 with a day below 8, the date moves back by the day plus one.
                    ' Example: 05.03.23 goes back 6 days to 27.02.23 before it is passed on.
                    If xBuchung.Werktag = 31 AndAlso d < 8 Then
                        x = x.AddDays(-d - 1)
                    End If
                    Rezord(1) = ErmittleWerktagsdatum(xBuchung.Werktag, x, True).ToString("dd.MM.yy")
                End If
                If xBuchung.Enddatum.HasValue Then
                    ' In this branch the Enddatum keeps only month and year, unlike the dd.MM.yy
                    ' form below.
                    zinsBez = zinsBez & "#E" & xBuchung.Enddatum.Value.ToString("MM.yyyy")
                End If
            Else
                If xBuchung.Enddatum.HasValue Then
                    zinsBez = zinsBez & "#E" & xBuchung.Enddatum.Value.ToString("dd.MM.yy")
                End If
            End If

            ' Festgesetzte Kosten: amount and interest part, then the kind character when
            ' Berechnungsgrundlage is positive. Any value outside the sixteen fee kinds still gets
            ' the fallback ÷.
            If xBuchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten Then
                If Not xBuchung.EuroBuchung Then
                    Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.DmBetrag))) & zinsBez
                Else
                    Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.Betrag))) & zinsBez
                End If
                If xBuchung.Berechnungsgrundlage > 0 Then
                    Rezord(3) = Rezord(3) & GebührenkennungToChar(xBuchung.Berechnungsgrundlage)
                End If
            Else
                ' Only the 2021 Mb and Mahn fee kinds turn a Hauptforderung amount into a
                ' ten-field list; every other kind keeps the plain amount and interest part.
                Select Case xBuchung.Berechnungsgrundlage
                    Case ZvTypes.BerechnungsartEnum.MbGebührRvg2021, ZvTypes.BerechnungsartEnum.MahngebührRvg2021
                        If Not xBuchung.EuroBuchung Then
                            zinsRezord(0) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.DmBetrag)))
                        Else
                            zinsRezord(0) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.Betrag)))
                        End If
                        ' The interest part is attached to the first field before joining, so it
                        ' sits between the amount and the first separator.
                        zinsRezord(0) = zinsRezord(0) & zinsBez
                        For indx = 1 To UBound(zinsRezord)
                            Select Case indx
                                Case 1
                                    zinsRezord(indx) = Trim(Str(xBuchung.TzvBeGebühr))
                                Case 2
                                    zinsRezord(indx) = Trim(Str(xBuchung.Gegenstandswert))
                                Case 3
                                    zinsRezord(indx) = Trim(Str(xBuchung.TzvBeQuote))
                                Case 4
                                    zinsRezord(indx) = Trim(Str(xBuchung.Auslagen))
                                Case 5
                                    zinsRezord(indx) = Trim(Str(xBuchung.TzvRaGebühr))
                                Case 6
                                    zinsRezord(indx) = Trim(Str(xBuchung.TzvRaQuote))
                                Case 7
                                    zinsRezord(indx) = Trim(Str(xBuchung.Zehntelsatz))
                                Case 8
                                    zinsRezord(indx) = IfAddText(xBuchung.GebuchtInAktenkonto, "1", "0")
                                Case 9
                                    If Len(xBuchung.Rechnungsnummer) = 0 Then
                                        zinsRezord(indx) = "0"
                                    Else
                                        zinsRezord(indx) = xBuchung.Rechnungsnummer
                                    End If
                            End Select
                        Next

                        Rezord(3) = Join(zinsRezord, GebührenkennungToChar(xBuchung.Berechnungsgrundlage))
                    Case Else

                        If Not xBuchung.EuroBuchung Then
                            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.DmBetrag))) & zinsBez
                        Else
                            Rezord(3) = Trim(Str(RARuntime.Instance.RARundeKaufm(xBuchung.Betrag))) & zinsBez
                        End If
                End Select
            End If

            If xBuchung.Storniert Then
                Rezord(3) = Rezord(3) & "#S"
            End If
            Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
            ' The seven-slot layout fills slot 5 from Zinsdatum and Zinsbeginn, and slot 6 from
            ' the encoded Forderungsbezeichnung.
            If ubRecord = 6 Then
                'neu wörterbuchsatz ZINSDATUM
                If xBuchung.Zinsdatum.HasValue Then
                    Rezord(5) = String.Format("{0:dd.MM.yy}", xBuchung.Zinsdatum.Value)
                ElseIf xBuchung.Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertBeginn Then
                    Rezord(5) = "00.00.00"
                ElseIf xBuchung.Zinsbeginn = Zinsbeginn.ZeitraumBenutzerdefiniertVoll Then
                    Rezord(5) = "44.44.44"
                End If
                Rezord(6) = EncodeSpecialChars(xBuchung.Forderungsbezeichnung)
            End If
        End With

        Return Rezord
    End Function

    ''' <summary>
    ''' The new rate travels in Betrag and goes into slot 2 after 15þ, while the amount slot is
    ''' fixed at 0.00. Example: Betrag 4.5 gives 15þ4.5.
    ''' </summary>
    Private Function ZinssatzänderungAlleHauptforderungenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If

        Rezord(2) = "15þ" & Trim(Str(xBuchung.Betrag))
        Rezord(3) = "0.00"
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' With a positive HfNummer the code becomes 22#, two digits and þ. Example: HfNummer 3 and
    ''' Betrag 4.5 give 22#03þ4.5. Otherwise the record equals the all-claims form with 15þ.
    ''' </summary>
    Private Function ZinssatzänderungEinzelneHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        If xBuchung.HfNummer > 0 Then
            Rezord(2) = "22#" & xBuchung.HfNummer.ToString("00") & "þ" & Trim(Str(xBuchung.Betrag))
        Else
            Rezord(2) = "15þ" & Trim(Str(xBuchung.Betrag))
        End If

        Rezord(3) = "0.00"
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        Return Rezord
    End Function

    ''' <summary>
    ''' The same shape as the all-claims rate change, but with the marker 15ý before the rate taken
    ''' from Betrag.
    ''' </summary>
    Private Function ZinssatzänderungVerzinslicheKostenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = "15ý" & Trim(Str(xBuchung.Betrag))
        Rezord(3) = "0.00"
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        Return Rezord
    End Function

    ''' <summary>
    ''' Slot 2 holds the Buchungsart number plus #NN for a positive HfNummer. The amount comes
    ''' straight from Str of Betrag or DmBetrag, without RARundeKaufm; only the Euro form gets î.
    ''' </summary>
    Private Function ReduzierungErhöhungEinzelneTäglicheHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart)) & If(xBuchung.HfNummer > 0, "#" & Format(xBuchung.HfNummer, "00"), Nothing)
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        Return Rezord
    End Function

    ''' <summary>
    ''' Same layout and rules as the daily variant.
    ''' </summary>
    Private Function ReduzierungErhöhungEinzelneWöchentlicheHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart)) & If(xBuchung.HfNummer > 0, "#" & Format(xBuchung.HfNummer, "00"), Nothing)
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        Return Rezord
    End Function

    ''' <summary>
    ''' Writes the literal code 21 instead of the Buchungsart number, and adds #NN only for a
    ''' positive HfNummer.
    ''' </summary>
    Private Function ReduzierungErhöhungEinzelneMonatlicheHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = "21"
        If xBuchung.HfNummer > 0 Then
            Rezord(2) = Rezord(2) & "#" & xBuchung.HfNummer.ToString("00")
        End If
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Same layout and rules as the daily variant.
    ''' </summary>
    Private Function ReduzierungErhöhungEinzelneVierteljaehrlicheHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart)) & If(xBuchung.HfNummer > 0, "#" & Format(xBuchung.HfNummer, "00"), Nothing)
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Same layout and rules as the daily variant.
    ''' </summary>
    Private Function ReduzierungErhöhungEinzelneHalbjährlicheHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart)) & If(xBuchung.HfNummer > 0, "#" & Format(xBuchung.HfNummer, "00"), Nothing)
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Same layout and rules as the daily variant.
    ''' </summary>
    Private Function ReduzierungErhöhungEinzelneJährlicheHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(CInt(xBuchung.Buchungsart)) & If(xBuchung.HfNummer > 0, "#" & Format(xBuchung.HfNummer, "00"), Nothing)
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        Return Rezord
    End Function

    ''' <summary>
    ''' Writes code 55, an optional #NN and then È. Example: HfNummer 2 gives 55#02È, and 0 gives
    ''' 55È.
    ''' </summary>
    Private Function ReduzierungErhöhungHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = "55" & IfAddText(xBuchung.HfNummer > 0, "#" & xBuchung.HfNummer.ToString("00")) & "È"
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Writes the literal code 30 with an unrounded Str amount and the î marker for Euro.
    ''' </summary>
    Private Function ReduzierungGetilgteKostenzinsenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = CStr(30)
        If xBuchung.EuroBuchung Then
            Rezord(3) = Trim(Str(xBuchung.Betrag)) & "î"
        Else
            Rezord(3) = Trim(Str(xBuchung.DmBetrag))
        End If
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        Return Rezord
    End Function

    ''' <summary>
    ''' Encodes a Zinsart change for all Hauptforderungen. Slot 2 holds 25þ followed by the Zinsart,
    ''' the rate and one limit, while the amount slot is fixed at 0.00.
    ''' </summary>
    Private Function ZinsartänderungAlleHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Zinssatz As String
        Zinssatz = String.Empty
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        'Prozentsatz, Zinsart ?, Mindestzins ?, Maximalzins ?
        Zinssatz = Trim(Str(xBuchung.Zinssatz))
        ' The + sign is added only for D, K, LK and LD with a positive rate. No 0 is prefixed for
        ' rates below 1 here, so 0.5 appears as .5.
        If (Trim(xBuchung.Zinsart) = "D" Or Trim(xBuchung.Zinsart) = "K" Or Trim(xBuchung.Zinsart) = "LK" Or Trim(xBuchung.Zinsart) = "LD") And xBuchung.Zinssatz > 0 Then
            Zinssatz = "+" & Zinssatz
        End If
        Zinssatz = Trim(xBuchung.Zinsart) & Zinssatz
        ' A positive Mindestzins is written after >. Otherwise any Maximalzins under 1000 is
        ' written after <. Example: D, rate 5, Mindestzins 0 and Maximalzins 1000 give D+5, and
        ' slot 2 becomes 25þD+5.
        If xBuchung.Mindestzins > 0 Then
            Zinssatz = Zinssatz & ">" & Trim(Str(xBuchung.Mindestzins))
        ElseIf xBuchung.Maximalzins < 1000 Then
            Zinssatz = Zinssatz & "<" & Trim(Str(xBuchung.Maximalzins))
        End If

        Rezord(2) = "25þ" & Zinssatz
        Rezord(3) = "0.00"
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Same rate string as the all-claims variant, but the prefix is 32#, two digits and þ. The
    ''' HfNummer is always formatted, so 0 gives 32#00þ.
    ''' </summary>
    Private Function ZinsartänderungEinzelneHfToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Zinssatz As String
        Zinssatz = String.Empty
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        'Prozentsatz, Zinsart, Mindestzins, Maximalzins
        Zinssatz = Trim(Str(xBuchung.Zinssatz))
        If (Trim(xBuchung.Zinsart) = "D" Or Trim(xBuchung.Zinsart) = "K" Or Trim(xBuchung.Zinsart) = "LK" Or Trim(xBuchung.Zinsart) = "LD") And xBuchung.Zinssatz > 0 Then
            Zinssatz = "+" & Zinssatz
        End If
        Zinssatz = Trim(xBuchung.Zinsart) & Zinssatz
        If xBuchung.Mindestzins > 0 Then
            Zinssatz = Zinssatz & ">" & Trim(Str(xBuchung.Mindestzins))
        ElseIf xBuchung.Maximalzins < 1000 Then
            Zinssatz = Zinssatz & "<" & Trim(Str(xBuchung.Maximalzins))
        End If

        Rezord(2) = "32#" & xBuchung.HfNummer.ToString("00") & "þ" & Zinssatz
        Rezord(3) = "0.00"
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Every value except date and text is fixed: 15ý0 in slot 2 and 0.00Ê as the amount.
    ''' </summary>
    Private Function ZinsartänderungBasiskostenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String
        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = "15ý0"
        Rezord(3) = "0.00Ê"
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)
        Return Rezord
    End Function

    ''' <summary>
    ''' Fixed values 35ý0 and 0.00Ê. Only date, text and the #S suffix vary.
    ''' </summary>
    Private Function ZinsänderungUnverzinslicherFestgesetzterKostenToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = "35ý0" 'Neue Buchungsart
        Rezord(3) = "0.00Ê" 'Buchungssaldo B U T MP
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Fixed code 40 and amount 0.00. Only date, text and the #S suffix vary.
    ''' </summary>
    Private Function ZustellungMahnbescheidToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        If buchung.Status < 0 Then
            Return Nothing
        End If
        Dim Rezord(4) As String

        Dim xBuchung As ClsFokoBuchung
        xBuchung = buchung

        Rezord(0) = GetBuchungsschlüssel(foko, "4")
        If xBuchung.Buchungsdatum.HasValue Then
            Rezord(1) = String.Format("{0:dd.MM.yy}", xBuchung.Buchungsdatum.Value)
        Else
            Rezord(1) = String.Empty
        End If
        Rezord(2) = "40" 'Neue Buchungsart
        Rezord(3) = "0.00" 'Buchungssaldo B U T MP
        If xBuchung.Storniert Then
            Rezord(3) = Rezord(3) & "#S"
        End If
        Rezord(4) = EncodeSpecialChars(xBuchung.Buchungstext)

        Return Rezord
    End Function

    ''' <summary>
    ''' Status is not consulted, and Buchungsdatum is read with .Value, so the booking must carry a
    ''' date; an empty Nullable throws InvalidOperationException. The amount always comes from
    ''' Betrag, with î for Euro.
    ''' </summary>
    Private Function ErlassPauschalToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        Dim zahlungsBez As String
        zahlungsBez = If(buchung.EuroBuchung, "î", String.Empty)
        Return New String() {
            GetBuchungsschlüssel(foko, "4"),
            String.Format("{0:dd.MM.yy}", buchung.Buchungsdatum.Value),
            CStr(CInt(buchung.Buchungsart)),
            Trim(Str(RARuntime.Instance.RARundeKaufm(buchung.Betrag))) & zahlungsBez,
            EncodeSpecialChars(buchung.Buchungstext)}
    End Function

    ''' <summary>
    ''' Like the flat form, but slot 2 always gets # and the HfNummer as two digits, so 0 gives #00.
    ''' The same Buchungsdatum requirement applies.
    ''' </summary>
    Private Function ErlassTeilbetragToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        Dim zahlungsBez As String
        zahlungsBez = If(buchung.EuroBuchung, "î", String.Empty)

        Return New String() {
            GetBuchungsschlüssel(foko, "4"),
            String.Format("{0:dd.MM.yy}", buchung.Buchungsdatum.Value),
            CStr(CInt(buchung.Buchungsart)) & "#" & buchung.HfNummer.ToString("00"),
            Trim(Str(RARuntime.Instance.RARundeKaufm(buchung.Betrag))) & zahlungsBez,
            EncodeSpecialChars(buchung.Buchungstext)}
    End Function

    ''' <summary>
    ''' Sets Betrag to 0 on the booking passed in before delegating. The record shows an amount of
    ''' 0, and the caller's object keeps Betrag = 0 afterwards.
    ''' </summary>
    Private Function ErlassKomplettToRecord(ByVal foko As Forderungskonto, ByVal buchung As ClsFokoBuchung) As String()
        buchung.Betrag = 0
        Return ErlassTeilbetragToRecord(foko, buchung)
    End Function

    ''' <summary>
    ''' Maps each of the sixteen fee calculation kinds to one character, used both as field
    ''' separator and as suffix. Each kind has its own character except RaGebührRvg2013, which
    ''' shares ÷ with the fallback.
    ''' </summary>
    Private Function GebührenkennungToChar(ByVal berechnungsart As ZvTypes.BerechnungsartEnum) As Char
        Select Case berechnungsart
            Case ZvTypes.BerechnungsartEnum.MahngebührBrago
                Return "é"c
            Case ZvTypes.BerechnungsartEnum.MbGebührBrago
                Return "ê"c
            Case ZvTypes.BerechnungsartEnum.VbGebührBrago
                Return "ë"c
            Case ZvTypes.BerechnungsartEnum.RaGebührBrago
                Return "ï"c

            Case ZvTypes.BerechnungsartEnum.MahngebührRvg
                Return "ó"c
            Case ZvTypes.BerechnungsartEnum.MbGebührRvg
                Return "ô"c
            Case ZvTypes.BerechnungsartEnum.VbGebührRvg
                Return "õ"c
            Case ZvTypes.BerechnungsartEnum.RaGebührRvg
                Return "ð"c

            Case ZvTypes.BerechnungsartEnum.MahngebührRvg2021
                Return "å"c
            Case ZvTypes.BerechnungsartEnum.MbGebührRvg2021
                Return "æ"c
            Case ZvTypes.BerechnungsartEnum.VbGebührRvg2021
                Return "ç"c
            Case ZvTypes.BerechnungsartEnum.RaGebührRvg2021
                Return "è"c

            Case ZvTypes.BerechnungsartEnum.MahngebührRvg2013
                Return "ø"c
            Case ZvTypes.BerechnungsartEnum.MbGebührRvg2013
                Return "ù"c
            Case ZvTypes.BerechnungsartEnum.VbGebührRvg2013
                Return "ú"c
            Case ZvTypes.BerechnungsartEnum.RaGebührRvg2013
                Return "÷"c

            ' Any other value, including zero, gets ÷. The output cannot show whether the kind was
            ' RaGebührRvg2013 or unknown.
            Case Else
                Return "÷"c
        End Select
    End Function

    ''' <summary>
    ''' Combines the account prefix from RecordConverterCore.GetPattern for ZvAktennummer with the
    ''' given suffix, for example the highest slot index or *.
    ''' </summary>
    Private Function GetBuchungsschlüssel(ByVal foko As Forderungskonto, ByVal zeilenKennung As String) As String
        Return String.Format("{0}{1}", RecordConverterCore.GetPattern(foko.ZvAktennummer), zeilenKennung)
    End Function

    ''' <summary>
    ''' Joins the address numbers of all Beteiligte with commas, skipping zero or negative numbers.
    ''' Example: 12, 0 and 40 give 12,40, and an empty collection gives an empty string.
    ''' </summary>
    Private Function FokoBeteiligteToString(beteiligte As ColFokoBeteiligte) As String
        Dim result = String.Empty
        For Each b As ClsFokoBeteiligter In beteiligte
            If b.Adressnummer > 0 Then
                result &= If(String.IsNullOrEmpty(result), String.Empty, ",") & b.Adressnummer.ToString()
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Null or empty input gives an empty string, so callers can pass optional texts directly. §
    ''' becomes character code 21 and € becomes Ç; no other characters are changed.
    ''' </summary>
    Private Function EncodeSpecialChars(value As String) As String
        If String.IsNullOrEmpty(value) Then Return ""

        Dim builder As New StringBuilder(value)
        builder.Replace("§", Chr(21))
        builder.Replace("€", "Ç")
        Return builder.ToString()

    End Function
#End Region
End Class
End Namespace
