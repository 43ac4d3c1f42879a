' Turns pre-split text records into a Forderungskonto. AssignStammsatzrecordToFoko fills the
' Stammdaten (Gläubiger, Schuldner, Titel, flags, PKA data) and may add an opening Hauptforderung.
' AssignRecordToFoko turns one further record into at most one ClsFokoBuchung, and logs and skips
' records it cannot read. Both prepare the array with RecordConverterCore.PrepareRecordForReading
' and then rewrite its fields in place, so the caller's array changes. Read the Stammsatz before
' the booking records, because LaufendeNummer and the Schuldner assignment use the bookings and
' Schuldner already on the account. Marker characters inside the fields choose euro handling, fee
' bases and detail layouts.
Imports System.Text.RegularExpressions
Imports selvolio.zv.Adressen
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Utils
Imports Selvolio.ZV.Settings.Factory
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm

Namespace Foko.IO.File

    ''' <summary>
    ''' Keeps no per-record state between calls. Each call works only on the record and the
    ''' Forderungskonto it is given, plus the two lazily read settings below.
    ''' </summary>
    Friend Class RecordConverterReadLegacy
        Implements IRecordConverterRead

        ''' <summary>
        ''' Shared runtime whose RA* helpers are used throughout: RASplitABC for splitting at
        ''' delimiters, RAIsDatum for date tests, RAdEuro_aus_DM for currency conversion and
        ''' RABetween for code ranges.
        ''' </summary>
        Private Shared ReadOnly Property RaMain As RARuntime = RARuntime.Instance

        Private ReadOnly _logger As log4net.ILog

        ''' <summary>
        ''' Evaluated on the first read of NeueBeteiligtenverwaltung and then cached for the
        ''' lifetime of this instance. A change of the conversion state after that point is not seen
        ''' by this converter.
        ''' </summary>
        Private ReadOnly _neueBeteiligtenverwaltung As New Lazy(Of Boolean)(Function() RaMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.BeteiligtenAufneuebeteiligtenverwaltungumgestellt))


        ''' <summary>
        ''' Decides in AddToGläubiger and AddToSchuldner whether every address number is taken
        ''' (True) or at most 8.
        ''' </summary>
        Private ReadOnly Property NeueBeteiligtenverwaltung As Boolean
            Get
                Return _neueBeteiligtenverwaltung.Value
            End Get
        End Property

        ''' <summary>
        ''' Bevollmächtigter address number from the ZV settings, read once on first access. The
        ''' first Gläubiger is compared against it and against its Vertreter to set EigeneAnsprüche.
        ''' </summary>
        Private ReadOnly _glaeubigerBevollmaechtigterAdressNummer As New Lazy(Of Integer)(Function() LibFactory.GetZvSettings().Values.BevollmaechtigterAdressnummer)
        Private ReadOnly Property GlaeubigerBevollmaechtigterAdressNummer As Integer
            Get
                Return _glaeubigerBevollmaechtigterAdressNummer.Value
            End Get
        End Property

        ''' <summary>
        ''' A logger is required, and Nothing throws ArgumentNullException, because every rejected
        ''' record and every unreadable PKA code is reported through it.
        ''' </summary>
        Public Sub New(logger As log4net.ILog)
            If logger Is Nothing Then
                Throw New ArgumentNullException(NameOf(logger))
            End If

            Me._logger = logger
        End Sub

        Private Function GetHighestBuchungsdatum(buchungen As ColFokoBuchungen) As Date?
            Dim buchungsdaten = From b In buchungen Where b.Buchungsdatum.HasValue Select b.Buchungsdatum.Value
            Return If(buchungsdaten.Any, buchungsdaten.Max, Date.MinValue)
        End Function

        ''' <summary>
        ''' Reads the Stammsatz. Field 1 holds the Bezug and the Schuldner list, field 2 the
        ''' Gläubiger list, fields 3 and 8 the Titel lines, and field 7 the flag letters, PKA codes,
        ''' Gläubiger count and Zusatzbezeichnung. Fields 4 to 6 hold the opening Hauptforderung
        ''' (field 6 also the currency), and fields 9 and 10 the PKA parties. The array needs at
        ''' least 11 fields. Gläubiger, Schuldner, Titel and Mietobjekt are cleared first, so a
        ''' second call replaces them instead of appending.
        ''' </summary>
        Public Sub AssignStammsatzrecordToFoko(record As String(), foko As Forderungskonto) Implements IRecordConverterRead.AssignStammsatzrecordToFoko

            RecordConverterCore.PrepareRecordForReading(record)
            '2)Gläubiger
            '==================================================================
            Dim j = 0

            ' #78: ZV-Namenskürzel beim Auftraggeber-Bezug aus der Bezugsnummer isoliert extrahieren
            Dim gläubigerBezug = record(1)
            Dim gläubigerNamenskürzel = String.Empty
            ' Whatever RASplitABC places in gläubigerNamenskürzel when record(1) is split at '*'
            ' decides whether the claims are the Selbstverwalter's own. Only the exact value '0'
            ' counts.
            RaMain.RASplitABC(gläubigerBezug, gläubigerNamenskürzel, "*")
            Dim ansprüchefürSelbstverwalter = (gläubigerNamenskürzel = "0")
            ' New Integer(0) {} is a one-element array holding 0, not an empty array. The fallback
            ' therefore adds exactly one Gläubiger or Schuldner with address number 0.
            Dim ausgerechneteAdressnummern = New Integer(0) {}

            ' Writes the split Bezug back, so the Schuldner numbers below are read from the value
            ' left after the '*' split, not from the raw field.
            record(1) = gläubigerBezug

            '2) Auftraggeber ermitteln.
            Dim gläubigerR1Item = record(2).Replace(" ", String.Empty).Replace(",,", ",")
            foko.Stammdaten.Gläubiger.Clear()
            ' Spaces are removed and ',,' is collapsed once, so ' 12, ,7' arrives as '12,7'. Val
            ' reads only the leading number (12 here), and only a positive leading number sends
            ' the whole list to ReadAddressnumbers. Otherwise the single-0 fallback is used.
            If Val(gläubigerR1Item) > 0 Then
                AddToGläubiger(foko, ReadAddressnumbers(gläubigerR1Item))
            Else
                AddToGläubiger(foko, ausgerechneteAdressnummern)
            End If

            Dim schuldnerR1Item = record(1).Replace(" ", String.Empty).Replace(",,", ",")

            ' Schuldner and EinzelkostenSchuldner are cleared together, so after AddToSchuldner
            ' the EinzelkostenSchuldner list again holds exactly one entry more than the Schuldner
            ' list.
            foko.Stammdaten.EinzelkostenSchuldner.Clear()
            foko.Stammdaten.Schuldner.Clear()
            foko.Stammdaten.Mietobjekt = Nothing
            If Val(schuldnerR1Item) > 0 Then
                AddToSchuldner(foko, ReadAddressnumbers(schuldnerR1Item))
            Else
                AddToSchuldner(foko, ausgerechneteAdressnummern)
            End If

            'Titel
            '==================================================================
            Dim zusatzbez As String
            foko.Stammdaten.Titel.Clear()
            zusatzbez = record(3).Trim
            ' record(8) is appended on a new line. The line feed is inserted only if record(3)
            ' already had text, so an empty record(3) does not create a leading empty Titel.
            If Not String.IsNullOrEmpty(record(8)) Then
                zusatzbez = zusatzbez & If(zusatzbez.Length = 0, String.Empty, vbLf) & record(8).Trim
            End If
            ' Decoding runs on the joined text before splitting, so every Titel line gets '§' and
            ' '€' restored.
            zusatzbez = DecodeSpecialChars(zusatzbez)
            'In record(3) bzw. record(8) kann ein String mit vbLF-Trennzeichen sein -> Einzelne Titel erkennen (Titelzeilen vorhanden)
            Dim aryZusatzbez() As String = zusatzbez.Split(New String() {vbLf}, StringSplitOptions.None)
            If aryZusatzbez.Length > 0 Then
                For i = 0 To aryZusatzbez.Length - 1
                    ' Empty pieces, for example from two consecutive line feeds, are skipped, so
                    ' Titel holds only non-empty lines.
                    If Not String.IsNullOrEmpty(aryZusatzbez(i)) Then
                        foko.Stammdaten.Titel.Add(aryZusatzbez(i))
                    End If
                Next
            End If

            ' Reset first, so EigeneAnsprüche ends up True only when the Kürzel is '0' and the
            ' first Gläubiger is the Bevollmächtigter or one of its Vertreter.
            foko.Stammdaten.EigeneAnsprüche = False
            If ansprüchefürSelbstverwalter AndAlso foko.Stammdaten.Gläubiger.Count > 0 Then
                If foko.Stammdaten.Gläubiger(0).Adressnummer = GlaeubigerBevollmaechtigterAdressNummer Then
                    foko.Stammdaten.EigeneAnsprüche = True
                Else
                    ' Loads the Bevollmächtigter address and accepts the first Gläubiger if its
                    ' number appears among that address's Vertreter IDs. The first match ends the
                    ' search.
                    Dim adr = AdressenUtils.LoadAdresse(GlaeubigerBevollmaechtigterAdressNummer)
                    For Each vertreterId In adr.GetVertreterIds
                        If vertreterId = foko.Stammdaten.Gläubiger(0).Adressnummer Then
                            foko.Stammdaten.EigeneAnsprüche = True
                            Exit For
                        End If
                    Next
                End If
            End If

            'Altes Kosta Merkmal obsolet, wird festgestellt anhand von EigeneAnsprüche = JA & Gläubiger = ICH

            ' Kostenerhebungsmerkmal (= alter Ger.Kosten**)
            '==================================================================
            RaMain.RASplitABC(record(7), zusatzbez, "#")
            ' The part of record(7) that RASplitABC puts into zusatzbez after '#' holds the flag
            ' letters. If nothing is there, every flag and both PKA types keep their previous
            ' values.
            If Trim(zusatzbez).Length > 0 Then
                foko.Stammdaten.AnwaltVertrittSchuldner = zusatzbez.Contains("sv")
                foko.Stammdaten.Gerichtskostenbefreiung = zusatzbez.Contains("KB")
                foko.Stammdaten.Gerichtsstandsvereinbarung = zusatzbez.Contains("gv")
                ' Contains is case-sensitive. The lower-case 'sv' does not set
                ' Verbraucherdarlehen, but any upper-case 'V' anywhere in the flags does.
                foko.Stammdaten.Verbraucherdarlehen = zusatzbez.Contains("V")
                ' Inverted flag: ÜberzahlungNachBgb is True unless an 'N' occurs in the flags.
                foko.Stammdaten.ÜberzahlungNachBgb = (zusatzbez.Contains("N") = False) '"Wohngeld-Konto

                foko.Stammdaten.Auslandsangelegenheit = zusatzbez.Contains("AL")

                ' 1) PKA-Gläubiger
                '    im Zweifel nimmt das Programm den höheren Wert.

                For j = 19 To 1 Step -1
                    ' Searching from 19 downwards lets a longer code win over its prefix. Flags
                    ' 'G12' contain both 'G12' and 'G1', and the loop stops at 12.
                    If zusatzbez.Contains("G" & j) Then
                        Exit For
                    End If
                Next
                ' If no code matched, the For loop runs out with j = 0, meaning no PKA. A number
                ' that matched but is not defined in PkaEnum also falls back to OhnePKA and is
                ' logged as a warning.
                If j = 0 Then
                    foko.Stammdaten.PkaGläubiger.PkaTyp = ZvTypes.PkaEnum.OhnePKA
                ElseIf Not [Enum].IsDefined(GetType(ZvTypes.PkaEnum), j) Then
                    foko.Stammdaten.PkaGläubiger.PkaTyp = ZvTypes.PkaEnum.OhnePKA
                    _logger.Warn("PKA-Merkmal (Gläubiger) konnte nicht gelesen werden.")
                Else
                    foko.Stammdaten.PkaGläubiger.PkaTyp = CType(j, ZvTypes.PkaEnum)
                End If

                ' 2) PKA-Schuldner
                '    im Zweifel nimmt das Programm den höheren Wert.
                For j = 19 To 1 Step -1
                    ' Same descending search for 'S1' to 'S19'. The lower-case 's' in 'sv' cannot
                    ' match here.
                    If zusatzbez.Contains("S" & j) Then
                        Exit For
                    End If
                Next
                If j = 0 Then
                    foko.Stammdaten.PkaSchuldner.PkaTyp = ZvTypes.PkaEnum.OhnePKA
                ElseIf Not [Enum].IsDefined(GetType(ZvTypes.PkaEnum), j) Then
                    foko.Stammdaten.PkaSchuldner.PkaTyp = ZvTypes.PkaEnum.OhnePKA
                    _logger.Warn("PKA-Merkmal (Schuldner) konnte nicht gelesen werden.")
                Else
                    foko.Stammdaten.PkaSchuldner.PkaTyp = CType(j, ZvTypes.PkaEnum)
                End If

            End If

            'Anzahl
            '==================================================================
            ' Anzahl Auftraggeber (Eintrag vor dem Zeichen ÿ)

            j = record(7).IndexOf("ÿ"c)
            ' AnzahlGläubiger is overwritten only when the count parses. Otherwise it keeps the
            ' value AddToGläubiger left in it.
            Dim lAnzahlGläubiger = 1
            zusatzbez = String.Empty
            ' Without 'ÿ', the count is the first character and the rest is the Zusatzbezeichnung:
            ' '3 Miete' gives 3 and 'Miete'. With 'ÿ', the count is everything before it:
            ' '12ÿMiete' gives 12 and 'Miete'.
            If j < 0 Then
                If record(7).Length > 0 AndAlso Integer.TryParse(record(7)(0), lAnzahlGläubiger) Then
                    foko.Stammdaten.AnzahlGläubiger = lAnzahlGläubiger
                End If
                If record(7).Length > 1 Then
                    zusatzbez = record(7).Substring(1).Trim
                End If
            Else
                If Integer.TryParse(record(7).Substring(0, j), lAnzahlGläubiger) Then
                    foko.Stammdaten.AnzahlGläubiger = lAnzahlGläubiger
                End If
                If record(7).Length > j Then
                    zusatzbez = record(7).Substring(j + 1).Trim
                End If
            End If
            ' A blank Zusatzbezeichnung is stored as a single space, never as an empty string.
            If String.IsNullOrEmpty(zusatzbez) Then
                zusatzbez = " "
            End If
            foko.Stammdaten.Zusatzbezeichnung = DecodeSpecialChars(zusatzbez)

            ' A count of 0 falls back to the Akte's Auftraggeber count. If that count is below 1,
            ' the number of Auftraggeber among the Akte's Beteiligte is used instead.
            If foko.Stammdaten.AnzahlGläubiger = 0 Then
                foko.Stammdaten.AnzahlGläubiger = foko.Akte.lAnzahlAuftraggeber
                If foko.Akte.lAnzahlAuftraggeber < 1 Then
                    foko.Stammdaten.AnzahlGläubiger = foko.Akte.colAktenbeteiligte.CountBeteiligte(RABeteiligtenArt.Auftraggeber)
                End If
            End If

            'Erstbuchung erzeugen
            '==================================================================
            'Buchung für die Hauptforderung
            Dim dblErstbuchung As Double = Val(Replace(record(4), ",", "."))
            ' Val stops at the first character it cannot read, so commas were turned into dots
            ' first: '1234,56î' gives 1234.56. Amounts below half a cent count as zero, and then
            ' no opening Hauptforderung is created.
            If dblErstbuchung > 0.004999999999999 Then
                Dim ErstBuchung As New ClsFokoBuchung With {
                    .Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung
                }
                ' With the 'î' marker the amount is taken as Betrag directly. Without it, the
                ' amount is kept in DmBetrag and Betrag is computed from it through
                ' RAdEuro_aus_DM.
                If InStr(record(4), "î") > 0 Then ' Neu EuroBuchung
                    ErstBuchung.EuroBuchung = True
                    ErstBuchung.Betrag = dblErstbuchung
                    RaMain.RARechtsEinsKuerzer(record(4))
                Else
                    ErstBuchung.EuroBuchung = False
                    ErstBuchung.DmBetrag = dblErstbuchung
                    ErstBuchung.Betrag = RaMain.RAdEuro_aus_DM(dblErstbuchung)
                End If

                ' Zeitabschnitt/Enddatum beachten
                Dim wert As String
                wert = record(5)
                Dim restR6 As String = String.Empty
                Dim matches As MatchCollection
                ' An end date is taken from the part after '#E' only if RAIsDatum accepts it.
                ' Otherwise Enddatum is cleared.
                RaMain.RASplitABC(wert, restR6, "#E")
                If Len(restR6) > 0 AndAlso RaMain.RAIsDatum(restR6) Then
                    ErstBuchung.Enddatum = CDate(restR6)
                Else
                    ErstBuchung.Enddatum = Nothing
                End If

                ' Werktag: Immer mit #, wenn vorhanden. TALREVIK-869
                restR6 = String.Empty
                ' wert is reloaded from record(5) so that this split at '#' starts from the whole
                ' field again, not from what the '#E' split left in wert.
                wert = record(5)
                RaMain.RASplitABC(wert, restR6, "#")
                If Len(restR6) > 0 Then
                    If Left(restR6, 1) = "W" Then
                        ' A part such as 'W15' sets Werktag from the two characters after 'W'. A
                        ' part not starting with 'W' is ignored.
                        ErstBuchung.Werktag = GetShortFromString(Mid(restR6, 2, 2))
                    End If
                    ' Cleared so that the '>' and '<' splits below do not see the Werktag part.
                    restR6 = String.Empty
                End If

                ' The two-letter codes LD, LK, LT and LM are tested before the single letters.
                ' Otherwise they would be read as Zinsart 'L' followed by a rate starting with
                ' 'D', 'K', 'T' or 'M'.
                Dim zinsVar As String = Left$(wert, 2)
                If zinsVar = "LD" OrElse
                    zinsVar = "LK" OrElse
                    zinsVar = "LT" OrElse
                    zinsVar = "LM" Then
                    ErstBuchung.Zinsart = Left(wert, 2)
                    ' A '>' part gives Mindestzins. Only when there is none is a '<' part read as
                    ' Maximalzins, and a missing or zero maximum becomes 1000. Percent signs are
                    ' removed before Val, so '2%' yields 2.
                    RaMain.RASplitABC(wert, restR6, ">")
                    ErstBuchung.Mindestzins = Val(Replace(restR6, "%", String.Empty))
                    If String.IsNullOrEmpty(restR6) Then
                        RaMain.RASplitABC(wert, restR6, "<")
                        ErstBuchung.Maximalzins = Val(Replace(restR6, "%", String.Empty))
                        If ErstBuchung.Maximalzins = 0 Then
                            ErstBuchung.Maximalzins = 1000
                        End If
                    End If
                    ' Drops the code letters so only the rate remains for Zinssatz. A remaining
                    ' 'LD5%' becomes '5%' and then Zinssatz 5.
                    wert = Mid(wert, 3)
                Else
                    zinsVar = Left$(wert, 1)
                    If zinsVar = "D" _
                    OrElse zinsVar = "K" _
                    OrElse zinsVar = "L" _
                    OrElse zinsVar = "T" _
                    OrElse zinsVar = "M" Then
                        ErstBuchung.Zinsart = Left(wert, 1)
                        RaMain.RASplitABC(wert, restR6, ">")
                        ErstBuchung.Mindestzins = Val(Replace(restR6, "%", String.Empty))
                        If String.IsNullOrEmpty(restR6) Then
                            RaMain.RASplitABC(wert, restR6, "<")
                            ErstBuchung.Maximalzins = Val(Replace(restR6, "%", String.Empty))
                            If ErstBuchung.Maximalzins = 0 Then
                                ErstBuchung.Maximalzins = 1000
                            End If
                        End If
                        wert = Mid(wert, 2)
                    End If
                End If
                ' Without a recognised code, the whole of wert is read as the rate and no Zinsart
                ' is assigned.
                ErstBuchung.Zinssatz = Val(Replace(wert, "%", String.Empty))

                ErstBuchung.Zinsbeginn = Nothing
                ErstBuchung.Buchungsdatum = Nothing

                ' The date is taken from record(6) only when exactly one dd.mm.yy-shaped group
                ' occurs. None or several leave wert empty, and then neither Buchungsdatum nor
                ' Zinsbeginn is set below.
                matches = New Regex("[0-9]{2}.[0-9]{2}.[0-9]{2}").Matches(record(6))
                If matches.Count = 1 Then
                    wert = matches(0).ToString()
                Else
                    wert = String.Empty
                End If

                ' A valid date sets Buchungsdatum and Zinsdatum and starts interest from it.
                ' '00.00.00' selects AbAbgabedatumDesZinssatzesAmZahlungsdatum and leaves
                ' Buchungsdatum empty.
                If RaMain.RAIsDatum(wert) Then
                    ErstBuchung.Buchungsdatum = CDate(wert)
                    ErstBuchung.Zinsdatum = ErstBuchung.Buchungsdatum
                    ErstBuchung.Zinsbeginn = Zinsbeginn.VomZahlungsdatumUndSollZinsberechnungBegonnenWerden
                ElseIf wert = "00.00.00" Then
                    ErstBuchung.Zinsbeginn = Zinsbeginn.AbAbgabedatumDesZinssatzesAmZahlungsdatum
                End If

                ' Buchungstext first gets the generated default, which the first Titel line
                ' replaces when one exists. That line also becomes Forderungsbezeichnung if its
                ' first two characters parse as an integer, e.g. '01 Miete'. It supplies a date
                ' through DateUtils.ExtractDateFromString when record(6) gave none.
                ErstBuchung.Buchungstext = ErstBuchung.CreateBuchungstext
                If foko.Stammdaten.Titel.Count > 0 Then
                    Dim sZusatzbez = foko.Stammdaten.Titel(0)
                    ErstBuchung.Buchungstext = sZusatzbez
                    If Not String.IsNullOrEmpty(sZusatzbez) AndAlso sZusatzbez.Length > 2 Then
                        ' Passing Nothing as the out argument discards the parsed number; only
                        ' whether the parse succeeds matters.
                        If Integer.TryParse(sZusatzbez.Substring(0, 2), Nothing) Then
                            ErstBuchung.Forderungsbezeichnung = sZusatzbez
                        End If
                        If Not ErstBuchung.Buchungsdatum.HasValue Then
                            ErstBuchung.Buchungsdatum = DateUtils.ExtractDateFromString(sZusatzbez)
                        End If

                    End If

                End If
                ' The opening booking is added without the IsValid check that AssignRecordToFoko
                ' applies to the other records.
                foko.Buchungen.Add(ErstBuchung)
            End If

            Dim s As String()
            s = New String() {}
            ' With 'î', field 6 goes to RARechtsEinsKuerzer and no currency is set. Otherwise the
            ' text after the first 'ð' becomes Währung, trimmed and upper-cased, and marks a
            ' Fremdwährungskonto: '...ðusd' gives 'USD'.
            If InStr(record(6), "î") > 0 Then
                RaMain.RARechtsEinsKuerzer(record(6))
            ElseIf InStr(record(6), "ð") > 0 Then
                s = Split(record(6), "ð")
                If UBound(s) >= 1 Then
                    foko.Stammdaten.Fremdwährungskonto = True
                    foko.Stammdaten.Währung = Trim(UCase(s(1)))
                End If
            End If


            ' record(9) describes the Schuldner PKA and record(10) the Gläubiger PKA. Leading
            ' blanks are removed so the '*' patterns in FillPka can match at the start.
            FillPka(foko.Stammdaten.PkaSchuldner, record(9).TrimStart)
            FillPka(foko.Stammdaten.PkaGläubiger, record(10).TrimStart)

        End Sub

        ''' <summary>
        ''' Converts one record into at most one ClsFokoBuchung. Two-field records become Textzeile
        ''' entries. Longer ones are read as: field 1 date, field 2 Buchungsart code with markers,
        ''' field 3 amount with interest and fee parts, field 4 text with an optional '*n' Schuldner
        ''' prefix, field 5 interest date, field 6 Forderungsbezeichnung. Records with an unreadable
        ''' date or code, and bookings failing IsValid, are logged with the whole record and not
        ''' added.
        ''' </summary>
        Public Sub AssignRecordToFoko(record As String(), foko As Forderungskonto) Implements IRecordConverterRead.AssignRecordToFoko

            Dim newBuchung As ClsFokoBuchung
            Dim BuchungsartNums As Integer
            Dim StammdatenArtikel As String
            Dim EuroBuchung As Boolean
            Dim Zinsdatum As Date?
            Dim Zinsart As String
            Dim Werktag As Byte
            Dim ZinsSatz As Double
            Dim MinZinssatz As Double
            Dim MaxZinssatz As Double
            Dim ArtikelString As String
            Dim SchuldnerAusBuchungstext As Integer

            RecordConverterCore.PrepareRecordForReading(record)


            'Korrekturen an Fehlern in pre-konvertierten Foko
            Select Case record.Length
                ' Records with 4, 5 or 7 fields are normalised first. In the amount field, short
                ' runs of spaces become a single 'Ê' separator: '12,50  D5%' turns into
                ' '12,50ÊD5%'. The 'Ê' splits below depend on this.
                Case 4, 5, 7
                    'Entfernen von '++' und Mehrfachleerzeichen
                    record(2) = record(2).Replace("++", "+").Trim
                    record(3) = record(3).Trim.Replace("  ", " ").Replace(" ", "Ê").Replace(New String("Ê"c, 2), "Ê")
                    If record.Length > 4 Then ' TALREVIK-469
                        record(4) = record(4).TrimEnd
                    End If
            End Select

            'Standardwerte zuweisen
            StammdatenArtikel = String.Empty
            EuroBuchung = False
            Zinsdatum = Nothing
            Zinsart = String.Empty
            ZinsSatz = 0.0
            MinZinssatz = 0.0
            ' Maximalzins defaults to 1000 and the other interest values to empty or zero. These
            ' locals are copied to the booking only at the end, after any DekodiereZinsart call
            ' has filled them.
            MaxZinssatz = 1000.0
            ArtikelString = String.Empty
            SchuldnerAusBuchungstext = 0
            ' LaufendeNummer is the current booking count plus one, so it depends on how many
            ' bookings foko already holds.
            newBuchung = New ClsFokoBuchung With {
                .LaufendeNummer = foko.Buchungen.Count + 1
            }


            'Bedingte Werte zuweisen
            '==================================================================

            If record.Length = 2 Then
                ' MERKPOSTEN-ZEILEN

                Dim sTextZeile As String = If(record(1), String.Empty)
                ' Lines longer than 78 characters are trimmed and double spaces are collapsed
                ' once. Tabs always become spaces.
                If sTextZeile.Length > 78 Then
                    sTextZeile = sTextZeile.Trim.Replace("  ", " ")
                End If
                newBuchung.Buchungstext = DecodeSpecialChars(sTextZeile.Replace(vbTab, " "))
                newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Textzeile

                ' TALREVIK-868 Berechtigung von evtl Gebühr soll interpretiert werden
                If newBuchung.Buchungstext.IndexOf(" komb. ZV-Auftrag evtl. EV-Gebühr von ") > -1 Then
                    newBuchung = ConvertTextzeileToMerkposten(newBuchung, foko)
                End If

                ' For this exact text, the fee basis and Maßnahme are filled only where still
                ' empty, and the booking stays a Textzeile.
                If String.Equals(newBuchung.Buchungstext, "RA-Geb. § 57 BRAGO") Then ' TALREVIK-855
                    If newBuchung.Berechnungsgrundlage = Nothing Then
                        newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                    End If
                    If newBuchung.Maßnahme.IsNullOrWhiteSpace Then
                        newBuchung.Maßnahme = newBuchung.Buchungstext
                    End If
                End If

            Else
                ' Foko-Zeilen
                Dim R2_Zinsart As Double
                newBuchung.Buchungsdatum = Nothing
                Dim buchungsdatum As Date
                ' Date.TryParse uses the current culture. A field that neither parses nor is
                ' '00.00.00' or blank makes the method return below without adding anything.
                If Date.TryParse(record(1), buchungsdatum) Then
                    newBuchung.Buchungsdatum = buchungsdatum
                ElseIf record(1) = "00.00.00" OrElse String.IsNullOrWhiteSpace(record(1)) Then
                    newBuchung.Zinsbeginn = Zinsbeginn.AbAbgabedatumDesZinssatzesAmZahlungsdatum
                    newBuchung.Zinsdatum = Nothing
                Else
                    _logger.WarnFormat("Foko {0}, das Datum konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                    LogRecord(record)
                    Return
                End If


                ' Codes ending in '#' carry the Buchungsart in the first two characters and the HF
                ' number from the third character on. A code not defined in BuchungsartEnum drops
                ' the record.
                If record(2).EndsWith("#") Then
                    newBuchung.HfNummer = GetIntegerFromString(Mid(record(2), 3))
                    BuchungsartNums = GetIntegerFromString(record(2).Substring(0, 2))
                    If Not [Enum].IsDefined(GetType(ZvTypes.BuchungsartEnum), BuchungsartNums) Then
                        _logger.WarnFormat("Foko {0}, die Buchungsart konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                        LogRecord(record)
                        Return
                    End If
                    newBuchung.Buchungsart = BuchungsartNums

                Else
                    Dim R2_Zinsart_delimPosition As Integer

                    ' A 'þ' marks an interest rate change. The number formed by the two leading
                    ' characters decides how the part after 'þ' is used.
                    R2_Zinsart_delimPosition = InStr(record(2), "þ")

                    If R2_Zinsart_delimPosition > 0 Then
                        'Zinssatzänderung
                        R2_Zinsart = Val(Mid(record(2), 1, 2))

                        ' Codes 25 and 32 carry an encoded interest definition after 'þ', which
                        ' DekodiereZinsart unpacks into the local interest variables.
                        If R2_Zinsart = 25 OrElse R2_Zinsart = 32 Then
                            StammdatenArtikel = Mid(record(2), R2_Zinsart_delimPosition + 1)
                            ZvUtils.DekodiereZinsart(StammdatenArtikel, Zinsdatum, Werktag, Zinsart, ZinsSatz, MinZinssatz, MaxZinssatz)
                        ElseIf R2_Zinsart = 22 Then
                            EuroBuchung = False
                            record(3) = Str(Val(Mid(record(2), R2_Zinsart_delimPosition + 1))) & "î"
                        Else
                            EuroBuchung = True
                            record(3) = Str(Val(Mid(record(2), R2_Zinsart_delimPosition + 1))) & "î"
                        End If

                        'Die Nummer der HF
                        R2_Zinsart_delimPosition = InStr(record(2), "#")
                        If R2_Zinsart_delimPosition > 0 Then
                            newBuchung.HfNummer = GetIntegerFromString(Mid(record(2), R2_Zinsart_delimPosition + 1))
                        Else
                            newBuchung.HfNummer = 0
                        End If

                        If newBuchung.HfNummer = 0 Then
                            ArtikelString = " für alle HF"
                        Else
                            ArtikelString = " für HF-Nr." & newBuchung.HfNummer.ToString
                        End If

                        'Art der Buchung bestimmen
                        If Not EuroBuchung Then

                            ' GetIntegerFromString receives the whole code field here, markers
                            ' included.
                            Dim iZahl As Integer = GetIntegerFromString(record(2))
                            If Not [Enum].IsDefined(GetType(ZvTypes.BuchungsartEnum), iZahl) Then
                                _logger.WarnFormat("Foko {0}, die Buchungsart konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                                LogRecord(record)
                                Return
                            End If
                            newBuchung.Buchungsart = iZahl


                        Else
                            newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinssatzänderungAlleHf
                        End If


                    ElseIf InStr(record(2), "ý") > 0 Then

                        StammdatenArtikel = String.Empty

                        ' Val reads the leading number of the code, so '35ý...' gives 35.
                        If Val(record(2)) = 35 Then ' Zinsänderung auf unverzinsliche Kosten
                            newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinsänderungUnverzinslicherFestgesetzterKosten
                        Else
                            ' Otherwise the part after 'ý' is the new amount. A 'Ê' in field 3
                            ' distinguishes Basiskosten from verzinsliche Kosten, and only the
                            ' latter gets 'î' appended.
                            RaMain.RASplitABC(record(2), StammdatenArtikel, "ý")

                            ' Betrag ermitteln
                            Dim Brutto_Netto_Vorhanden As Boolean = False
                            If InStr(record(3), "Ê") > 0 Then
                                RaMain.RASplitABC(record(3), StammdatenArtikel, "Ê")
                                Brutto_Netto_Vorhanden = True
                            Else
                                record(3) = StammdatenArtikel
                            End If

                            ' Buchungsart wählen
                            If Brutto_Netto_Vorhanden = False Then
                                newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinssatzänderungVerzinslicheKosten
                                record(3) = StammdatenArtikel & "î"
                            Else
                                newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinsartänderungBasiskosten
                            End If
                        End If
                    ElseIf record(2).EndsWith("È") Then
                        newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer
                        newBuchung.HfNummer = -1
                    Else
                        Dim nums = GetIntegerFromString(record(2))
                        ' Code 111 is a Hauptforderung marked IsBestritten, not a separate
                        ' Buchungsart.
                        If nums = 111 Then
                            newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung
                            newBuchung.IsBestritten = True
                        Else
                            If Not [Enum].IsDefined(GetType(ZvTypes.BuchungsartEnum), nums) Then
                                _logger.WarnFormat("Foko {0}, die Buchungsart konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                                LogRecord(record)
                                Return
                            End If
                            newBuchung.Buchungsart = nums
                        End If
                    End If


                End If

                ' Payment codes 50 to 59 become ZahlungAllgemein, with the last digit as
                ' Zahlungsverteilung: 53 gives distribution 3.
                If RaMain.RABetween(newBuchung.Buchungsart, 50, 59) Then
                    'Zahlungen in neuer Konvertierung verteilungsschlüssel
                    newBuchung.Zahlungsverteilung = newBuchung.Buchungsart - 50
                    newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZahlungAllgemein
                ElseIf newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf Or RaMain.RABetween(newBuchung.Buchungsart, 26, 29) = True Then
                    ' Minderung und Erhöhung in neuer Konvertierung heißen jetzt Prozentuale Minderung oder Erhöhung. TALREVIK-864
                    newBuchung.Zahlungsverteilung = Zahlungsverteilung.EinzelneHauptforderung
                Else
                    newBuchung.Zahlungsverteilung = Zahlungsverteilung.Keine
                End If

                ' Sollstellungen allg.HauptF. zugeordnet. Also HF-Nummer setzen. TALREVIK-856
                If InStr(record(2), "#") > 0 AndAlso
                newBuchung.HfNummer = 0 Then

                    If newBuchung.IstHfNummerMöglich Then
                        newBuchung.HfNummer = GetIntegerFromString(Mid$(record(2), InStr(record(2), "#") + 1))
                    ElseIf newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZahlungAllgemein And
                    (newBuchung.Zahlungsverteilung = Zahlungsverteilung.EinzelneHauptforderung OrElse
                     newBuchung.Zahlungsverteilung = Zahlungsverteilung.GanzeHauptforderung) Then
                        ' Aber Zahlung geht immer
                        newBuchung.HfNummer = GetIntegerFromString(Mid$(record(2), InStr(record(2), "#") + 1))
                    End If
                End If

                ' The amount is cut, not rounded, to two decimals after the first dot, which also
                ' drops trailing markers and interest parts. '1234,567î' becomes '1234.56' and
                ' Betrag 1234.56. Field 3 itself is not changed here.
                StammdatenArtikel = record(3)

                StammdatenArtikel = StammdatenArtikel.Replace(",", ".")
                If StammdatenArtikel.Contains(".") Then
                    If StammdatenArtikel.Length > StammdatenArtikel.IndexOf(".") + 3 Then
                        StammdatenArtikel = StammdatenArtikel.Substring(0, StammdatenArtikel.IndexOf(".") + 3)
                    End If
                End If
                newBuchung.Betrag = CDec(Val(StammdatenArtikel))
                ' SetEurobuchung removes 'î' from record(3) through its ByRef parameter, so the
                ' later reads of field 3 no longer see it.
                SetEurobuchung(newBuchung, record(3))

                'DM-Betrag
                If Not newBuchung.EuroBuchung Then
                    newBuchung.DmBetrag = newBuchung.Betrag
                    newBuchung.Betrag = CDec(RaMain.RAdEuro_aus_DM(newBuchung.DmBetrag))
                End If


                'Storniert
                StammdatenArtikel = String.Empty
                ' '#S' marks a cancelled booking. A cancelled booking keeps its amount sign and
                ' gets no Stornodatum below.
                If InStr(1, record(3), "#S") > 0 Then
                    RaMain.RASplitABC(record(3), StammdatenArtikel, "#S")
                    newBuchung.Storniert = True
                End If

                Select Case newBuchung.Buchungsart
                    Case ZvTypes.BuchungsartEnum.Hauptforderung, ZvTypes.BuchungsartEnum.FestgesetzteKosten, ZvTypes.BuchungsartEnum.DynamischeZinsforderung

                        '( falls diese Hauptforderung oder Festgesetzte Kosten Zinsberechnungsteile enthält, den jetzt auseinandernehmen)
                        If InStr(record(3), "Ê") > 0 Then
                            RaMain.RASplitABC(record(3), StammdatenArtikel, "Ê")
                            ZvUtils.DekodiereZinsart(StammdatenArtikel,
                                                Zinsdatum,
                                                Werktag,
                                                Zinsart,
                                                ZinsSatz,
                                                MinZinssatz,
                                                MaxZinssatz)
                        ElseIf newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung Then
                            If Len(record(3)) > InStr(record(3), ".") + 2 Then
                                StammdatenArtikel = Mid(record(3), InStr(record(3), ".") + 3)
                                ZvUtils.DekodiereZinsart(StammdatenArtikel,
                                                Zinsdatum,
                                                Werktag,
                                                Zinsart,
                                                ZinsSatz,
                                                MinZinssatz,
                                                MaxZinssatz)
                            End If
                        End If

                        ' Gebührenkennung - wird bei Festgesetzte Kosten gebraucht TALREVIK-801
                        If newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten Then
                            ' Fee markers in the interest part give FestgesetzteKosten their
                            ' Berechnungsgrundlage. With no marker the basis is Unbekannt.
                            newBuchung.Berechnungsgrundlage = GetGebuehrenkennung(StammdatenArtikel)

                            'fehlende Zinsart durch 4 ersetzen (=KEINE Zinsen) TALREVIK-715
                            If String.IsNullOrEmpty(Zinsart) AndAlso
                                String.IsNullOrEmpty(StammdatenArtikel) AndAlso
                                ZinsSatz = 0 Then
                                ZinsSatz = 4
                            End If
                        End If

                        ' Field 5 sets Zinsdatum and Zinsbeginn and field 6 sets the
                        ' Forderungsbezeichnung, both only if the record has at least seven
                        ' fields.
                        SetZinsdatumUndForderungsbezeichnung(newBuchung, record)

                    Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenNebenforderung
                        'Buchen mit Zinsen.
                        If InStr(record(3), "Ê") > 0 Then
                            StammdatenArtikel = Split(record(3), "Ê")(1)
                            ZvUtils.DekodiereZinsart(StammdatenArtikel, Zinsdatum, Werktag, Zinsart, ZinsSatz, MinZinssatz, MaxZinssatz)
                            ' Datum zuweisen (#1286)
                            SetZinsdatumUndForderungsbezeichnung(newBuchung, record)
                        Else
                            ZinsSatz = 0
                            newBuchung.Zinsdatum = Nothing
                            'VerzinslicheGebühr muss Forderungsbezeichnung haben. TALREVIK-881
                            If record.Length > 6 Then
                                newBuchung.Forderungsbezeichnung = DecodeSpecialChars(record(6).Trim.Replace(vbTab, " "))
                            End If
                        End If

                    ' Interest values decoded earlier, for example from a 'þ' code 25 or 32, are
                    ' still written to the booking at the end.
                    Case Else 'Andere Buchungen
                        newBuchung.Zinsdatum = Nothing
                        newBuchung.Forderungsbezeichnung = String.Empty
                End Select


                If record.Length > 4 Then
                    If record(4) Is Nothing Then record(4) = ""

                    ' A '*' prefix assigns the booking to a Schuldner, read from the two
                    ' characters after it ('2 ' for '*2 Kosten'). Keeping it in
                    ' SchuldnerAusBuchungstext makes it take precedence over any Schuldner number
                    ' in the fee details.
                    If record(4).StartsWith("*"c) Then
                        newBuchung.SchuldnerZuordnung = GetShortFromString(Mid(record(4), 2, 2))
                        SchuldnerAusBuchungstext = newBuchung.SchuldnerZuordnung
                    End If

                    newBuchung.Buchungstext = DecodeSpecialChars(record(4).Trim.Replace(vbTab, " "))
                End If
                ' Buchungsart <> Nothing means a non-zero Buchungsart. Only such bookings get
                ' foko's default text when field 4 gave none.
                If (newBuchung.Buchungsart <> Nothing) AndAlso String.IsNullOrEmpty(newBuchung.Buchungstext) Then
                    newBuchung.Buchungstext = foko.GetDefaultBuchungstext(newBuchung)
                End If
                ArtikelString = If(String.IsNullOrWhiteSpace(ArtikelString), String.Empty, ArtikelString.TrimEnd())

                ' The HF suffix from 'þ' codes is appended only if the text does not already
                ' contain it.
                If Not String.IsNullOrWhiteSpace(ArtikelString) AndAlso InStr(newBuchung.Buchungstext, ArtikelString) = 0 Then
                    newBuchung.Buchungstext &= ArtikelString
                End If

                ' A Werktag moves the posting date to that working day. For Werktag 31, a date in
                ' the first seven days of a month is first moved back one month, so it resolves
                ' against the previous month.
                If Werktag > 0 Then
                    If newBuchung.Buchungsdatum IsNot Nothing Then
                        Dim bd = CDate(newBuchung.Buchungsdatum)
                        If Werktag = 31 Then
                            If bd.Day < 8 Then
                                bd = bd.AddMonths(-1)
                            End If
                        End If
                        newBuchung.Buchungsdatum = DateUtils.ErmittleWerktagsdatum(Werktag, bd, True)
                    End If
                End If

                'Stornodatum
                If Not newBuchung.Storniert Then
                    ' Non-cancelled bookings of types 70 to 80 take their Stornodatum from the
                    ' text after a single '#' in field 2. Any other number of '#' leaves it empty.
                    If RaMain.RABetween(newBuchung.Buchungsart, 70, 80) Then

                        Dim s() As String = Split(record(2), "#")
                        If UBound(s) = 1 Then
                            newBuchung.Stornodatum = CDate(s(1))
                        Else
                            newBuchung.Stornodatum = Nothing
                        End If
                    Else
                        newBuchung.Stornodatum = Nothing
                    End If
                End If

                ' Field 3 may be Nothing here. It is replaced by an empty string so that the
                ' Replace calls below do not throw.
                record(3) = If(record(3), "")

                Select Case newBuchung.Buchungsart
                    Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenEvGebühr
                        ' 'Ê' separators become spaces before field 3 is split at the fee marker.
                        record(3) = record(3).Replace("Ê", " ")

                        Dim rvgkosten As Boolean = False
                        ' SplitByGebührenkennung sets Berechnungsgrundlage and splits at the first
                        ' known marker. With no marker it returns an empty array and decides
                        ' rvgKosten from the posting date.
                        Dim s() As String = SplitByGebührenkennung(newBuchung, record(3), rvgKosten)
                        If rvgKosten = False Then
                            ' A text containing ' VV RVG' counts as RVG without a marker only if
                            ' the posting date still allows RVG.
                            If InStr(newBuchung.Buchungstext, " VV RVG") > 0 Then
                                ' Fall TALREVIK-862 Berechnungsart fehlt
                                rvgKosten = If(newBuchung.Buchungsdatum.HasValue, Forderungskonto.IsRvgStillAvailable(newBuchung.Buchungsdatum.Value), False)
                            End If
                        End If

                        ' More than one piece means fee details follow the marker. Otherwise only
                        ' Maßnahme is copied from the text.
                        If UBound(s) > 0 Then
                            SetGebührenDetails(newBuchung, SchuldnerAusBuchungstext, s)
                        Else
                            newBuchung.Maßnahme = newBuchung.Buchungstext
                        End If

                        ' When no marker set a basis, RVG bookings get the tariff that is valid on
                        ' their posting date, and all others get RaGebührBrago.
                        If newBuchung.Berechnungsgrundlage = Nothing Then
                            If rvgKosten Then
                                _logger.WarnFormat("Foko {0}, die Buchung wird als RVG-Buchung interpretiert: {1}", foko.ZvAktennummer.AsAnzeige, newBuchung.Buchungstext)
                                newBuchung.Berechnungsgrundlage = Me.GetBerechnungsartByDate(newBuchung.Buchungsdatum.Value)
                            Else
                                newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                            End If
                        End If

                    Case ZvTypes.BuchungsartEnum.FestgesetzteKosten
                        newBuchung.Maßnahme = newBuchung.Buchungstext


                    Case ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.MerkpostenAuslagen, ZvTypes.BuchungsartEnum.MerkpostenNebenforderung
                        Dim rvgkosten As Boolean = False
                        Dim s() As String = SplitByGebührenkennung(newBuchung, record(3), rvgKosten)

                        ' Cost bookings with a marker use the SetKostenDetails layout, whose field
                        ' order differs from the fee layout.
                        If UBound(s) > 0 Then
                            SetKostenDetails(newBuchung, s)
                            If newBuchung.Berechnungsgrundlage = Nothing Then
                                If rvgKosten Then
                                    _logger.WarnFormat("Foko {0}, die Buchung wird als RVG-Buchung interpretiert: {1}", foko.ZvAktennummer.AsAnzeige, newBuchung.Buchungstext)
                                    newBuchung.Berechnungsgrundlage = Me.GetBerechnungsartByDate(newBuchung.Buchungsdatum.Value)
                                Else
                                    newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                                End If
                            End If

                        Else
                            rvgKosten = False
                            'Auslagen: KZ vorhanden? Nein, also Unbekannt
                            newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt
                            newBuchung.Maßnahme = newBuchung.Buchungstext
                            ' Auslagen whose text contains both 'Ger.Kosten ' and 'bescheid' are
                            ' classed as MbGebührBrago instead of Unbekannt.
                            If (newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Auslagen OrElse
                              newBuchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenAuslagen) AndAlso
                              (InStr(newBuchung.Buchungstext, "Ger.Kosten ") > 0 And InStr(newBuchung.Buchungstext, "bescheid") > 0) Then
                                newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührBrago
                            End If
                        End If
                    Case ZvTypes.BuchungsartEnum.Hauptforderung
                        Dim HF_Array(-1) As String

                        ' For a Hauptforderung, the remaining text is checked for 'ð' before 'ï',
                        ' and the first one found decides the basis and the split into cost
                        ' details.
                        If InStr(StammdatenArtikel, "ð") > 0 Then
                            newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg
                            HF_Array = Split(StammdatenArtikel, "ð")
                            SetKostenDetails(newBuchung, HF_Array)

                        ElseIf InStr(StammdatenArtikel, "ï") > 0 Then
                            newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                            HF_Array = Split(StammdatenArtikel, "ï")
                            SetKostenDetails(newBuchung, HF_Array)

                        End If


                    Case ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten

                        ' The TZV fields are reset first, because SetSonstigeKostenDetails fills
                        ' them only for RVG records whose leading piece has exactly four parts.
                        newBuchung.TzvBeGebühr = 0.0
                        newBuchung.TzvBeQuote = 0.0
                        newBuchung.TzvRaGebühr = 0.0
                        newBuchung.TzvRaQuote = 0.0

                        record(3) = record(3).Replace("Ê", " ")

                        ' Der Text "VV RVG" wird auch bei den Sonstigen Kosten erkannt. TALREVIK-631
                        Dim rvgKosten As Boolean = False
                        Dim BetragsPartItems() As String = SplitByGebührenkennung(newBuchung, record(3), rvgKosten)
                        ' At least two pieces are needed for any details. A single piece or an
                        ' empty result keeps the text as Maßnahme with basis Unbekannt.
                        If BetragsPartItems.Length > 1 Then
                            If rvgKosten = False Then
                                If InStr(newBuchung.Buchungstext, " VV RVG") > 0 Then
                                    ' Fall TALREVIK-862 Berechnungsart fehlt
                                    rvgKosten = If(newBuchung.Buchungsdatum.HasValue, Forderungskonto.IsRvgStillAvailable(newBuchung.Buchungsdatum.Value), False)
                                End If
                            End If
                            SetSonstigeKostenDetails(newBuchung, SchuldnerAusBuchungstext, BetragsPartItems, rvgKosten)
                            If newBuchung.Berechnungsgrundlage = Nothing Then
                                If rvgKosten Then
                                    _logger.WarnFormat("Foko {0}, die Buchung wird als RVG-Buchung interpretiert: {1}", foko.ZvAktennummer.AsAnzeige, newBuchung.Buchungstext)
                                    newBuchung.Berechnungsgrundlage = Me.GetBerechnungsartByDate(newBuchung.Buchungsdatum.Value)
                                Else
                                    newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                                End If
                            End If


                        Else
                            rvgKosten = False
                            newBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt
                            newBuchung.Maßnahme = newBuchung.Buchungstext
                        End If
                End Select


            End If

            'Betrag umkehren, wenn negativ
            If Not newBuchung.Storniert AndAlso newBuchung.Betrag < 0 Then
                Select Case newBuchung.Buchungsart
                    Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.Hauptforderung
                        If newBuchung.Betrag < 0 Then newBuchung.Betrag = -newBuchung.Betrag
                        If newBuchung.DmBetrag < 0 Then newBuchung.DmBetrag = -newBuchung.DmBetrag
                End Select
            End If
            ' The interest locals are written for every record, text lines included, which
            ' therefore get Maximalzins 1000 and zero rates.
            newBuchung.Mindestzins = MinZinssatz
            newBuchung.Maximalzins = MaxZinssatz
            newBuchung.Zinssatz = ZinsSatz
            ' Runs after Buchungstext and Maßnahme are final, because it may strip the '*n '
            ' prefix from both.
            SetSchuldnerzuordnung(foko, newBuchung, SchuldnerAusBuchungstext)

            newBuchung.Werktag = Werktag
            newBuchung.Enddatum = Zinsdatum
            newBuchung.Zinsart = Zinsart

            ' Bookings failing IsValid are logged together with the record and not added. Valid
            ' ones are placed with InsertBuchung.
            If newBuchung.IsValid = False Then
                _logger.ErrorFormat("Foko {0}, die Buchung {1} ist ungültig und wird ignoriert.", foko.ZvAktennummer.AsAnzeige, newBuchung.ToString)
                LogRecord(record)
                Return
            End If
            foko.Buchungen.InsertBuchung(newBuchung)

        End Sub

        ''' <summary>
        ''' Adds each address number as a Gläubiger, at most 8 when the new Beteiligtenverwaltung is
        ''' off. AnzahlGläubiger is raised for every added Gläubiger except the last one reached:
        ''' three numbers raise it by 2, and ten numbers under the cap raise it by 7.
        ''' </summary>
        Private Sub AddToGläubiger(foko As Forderungskonto, adressnummern As Integer())

            Dim maxItems = If(NeueBeteiligtenverwaltung, adressnummern.Length, 8)
            Dim iCountAdr = 1S

            For Each nr In adressnummern

                foko.Stammdaten.Gläubiger.AddNew(nr, FokoBeteiligtenart.Glaeubiger)

                If iCountAdr = maxItems Then Exit For
                iCountAdr += 1S
                foko.Stammdaten.AnzahlGläubiger += 1
            Next

        End Sub
        ''' <summary>
        ''' Adds the Schuldner, at most 8 without the new Beteiligtenverwaltung. One
        ''' EinzelkostenSchuldner is added before the loop and one per Schuldner, so 2 Schuldner
        ''' give 3 EinzelkostenSchuldner entries.
        ''' </summary>
        Private Sub AddToSchuldner(foko As Forderungskonto, adressnummern As Integer())

            Dim maxItems = If(NeueBeteiligtenverwaltung, adressnummern.Length, 8)
            Dim iCountAdr = 1S

            foko.Stammdaten.EinzelkostenSchuldner.Add(New ClsFokoEinzelkostenSchuldner)

            For Each nr In adressnummern

                foko.Stammdaten.Schuldner.AddNew(nr, FokoBeteiligtenart.Schuldner)
                foko.Stammdaten.EinzelkostenSchuldner.Add(New ClsFokoEinzelkostenSchuldner)

                If (iCountAdr = maxItems) Then
                    Exit For
                End If

                iCountAdr += 1S
            Next
        End Sub

        ''' <summary>
        ''' Takes every digit run as an address number and keeps only the first occurrence of each,
        ''' in input order: '12,7,12' gives {12, 7}. A digit run too large for Integer makes
        ''' Convert.ToInt32 throw OverflowException.
        ''' </summary>
        Private Shared Function ReadAddressnumbers(adrString As String) As Integer()
            Dim ids = From m In Regex.Matches(adrString, "\d+").Cast(Of Match)() Select Convert.ToInt32(m.Value)

            Dim revids = New List(Of Integer)
            For Each id As Integer In ids
                If Not revids.Contains(id) Then
                    revids.Add(id)
                End If
            Next
            Return revids.ToArray()
        End Function


        ''' <summary>
        ''' Replaces ChrW(21) with '§' and 'Ç' with '€'. Nothing or empty input yields an empty
        ''' string rather than Nothing.
        ''' </summary>
        Private Function DecodeSpecialChars(value As String) As String
            If String.IsNullOrEmpty(value) Then
                Return ""
            End If

            Dim sb As New Text.StringBuilder(value)
            sb.Replace(ChrW(21), "§")
            sb.Replace("Ç", "€")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Tries the patterns from most to least specific: '*number name' first, then '*number'
        ''' alone, and otherwise the whole value becomes Bezeichnung. An empty value therefore sets
        ''' an empty Bezeichnung and leaves VertrittAdressnummer untouched.
        ''' </summary>
        Private Sub FillPka(pka As ClsFokoStammdaten.ParteiKraftAmtes, value As String)

            'Pka mit nummer + namen. z.B. "*11545 Vormundschaftsgericht"
            Dim match = Regex.Match(value, "^\*(?<ADR>\d+) (?<BEZ>.*)")
            If match.Success Then
                pka.VertrittAdressnummer = match.Groups("ADR").ToString()
                pka.Bezeichnung = match.Groups("BEZ").ToString()
                Return
            End If

            'Pka nur nummer (name weggefallen). z.B. "*11545"
            match = Regex.Match(value, "^\*(?<ADR>\d+)")
            If match.Success Then
                pka.VertrittAdressnummer = match.Groups("ADR").ToString()
                Return
            End If

            'Pka ohne nummer (z.B. "Musterversicherung AG")
            pka.Bezeichnung = value
        End Sub

#Region " TALREVIK-868 Portierung aus Allgemeine Buchung"

        ''' <summary>
        ''' Works on a clone, and the caller replaces its booking with the returned clone in every
        ''' case. The date comes from the first eight characters of the text, and the amount from
        ''' the first word from position 47 on. Only an amount of at least half a cent turns the
        ''' clone into a MerkpostenEvGebühr with default text.
        ''' </summary>
        Private Function ConvertTextzeileToMerkposten(textzeile As ClsFokoBuchung, foko As Forderungskonto) As ClsFokoBuchung

            Dim bCheck0 As ClsFokoBuchung
            Dim dt1 As String
            Dim dtDatum As String
            Dim dbl As Double

            bCheck0 = DirectCast(textzeile.Clone(), ClsFokoBuchung)
            dt1 = Trim$(Mid(textzeile.Buchungstext, 47))

            If dt1.Length > 0 Then
                If dt1.Contains(" ") Then

                    ' Reading eight characters cannot run past the end, because text exists from
                    ' position 47 on.
                    dtDatum = textzeile.Buchungstext.Substring(0, 8)

                    If IsDate(dtDatum) Then
                        bCheck0.Buchungsdatum = CDate(dtDatum)
                        dbl = ConvertStrToVal(Split(dt1, " ")(0))
                        If dbl > 0.004999999999999 Then
                            ' Euro is decided by comparing the date with
                            ' RecordConverterCore.EuroDatum, not by a marker. Earlier amounts are
                            ' kept as DM and converted.
                            bCheck0.EuroBuchung = (bCheck0.Buchungsdatum.Value >= RecordConverterCore.EuroDatum)
                            If bCheck0.EuroBuchung Then
                                bCheck0.DmBetrag = 0.0
                                bCheck0.Betrag = dbl
                            Else
                                bCheck0.DmBetrag = dbl
                                bCheck0.Betrag = RaMain.RAdEuro_aus_DM(dbl)
                            End If
                            bCheck0.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenEvGebühr
                            bCheck0.Buchungstext = foko.GetDefaultBuchungstext(bCheck0)
                            Return bCheck0
                        End If

                    End If
                End If
            End If

            Return bCheck0
        End Function

#End Region


#Region "Kauderwelsch: Konvert-Texter, wie es war. 'neuer' ZV_Zins-S&M-Teil und Buchungs-Zusatzteil ab TALREVIK-455"

        ''' <summary>
        ''' Decides EuroBuchung from field 3. 'î' means euro and is removed from the caller's string
        ''' through ByRef. Any of ð, ó, ô, õ, ÷, ø, ù, ú also means euro but stays in place for the
        ''' later fee split.
        ''' </summary>
        Private Sub SetEurobuchung(buchung As ClsFokoBuchung, ByRef record3 As String)
            Dim letzteWaehrungSichtbarIdx As Integer
            letzteWaehrungSichtbarIdx = InStr(record3, "î") '"î" zuerst prüfen
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0
            If buchung.EuroBuchung Then
                record3 = record3.Replace("î", "")
                Exit Sub
            End If

            'Gebührenkennungen ab RVG bedeuten: nicht vor dem Euro

            letzteWaehrungSichtbarIdx = InStr(record3, "ð")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return

            letzteWaehrungSichtbarIdx = InStr(record3, "ó")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return
            letzteWaehrungSichtbarIdx = InStr(record3, "ô")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return

            letzteWaehrungSichtbarIdx = InStr(record3, "õ")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return

            letzteWaehrungSichtbarIdx = InStr(record3, "÷")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return

            letzteWaehrungSichtbarIdx = InStr(record3, "ø")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return

            letzteWaehrungSichtbarIdx = InStr(record3, "ù")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return

            letzteWaehrungSichtbarIdx = InStr(record3, "ú")
            buchung.EuroBuchung = letzteWaehrungSichtbarIdx > 0

            If buchung.EuroBuchung Then Return

            ' With none of these markers, only FestgesetzteKosten posted strictly after
            ' RecordConverterCore.RamDmEndeDatum count as euro.
            If buchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten AndAlso
           buchung.Buchungsdatum.HasValue AndAlso
           buchung.Buchungsdatum.Value > RecordConverterCore.RamDmEndeDatum Then buchung.EuroBuchung = True


        End Sub


        ''' <summary>
        ''' The first marker in this check order that occurs anywhere in the text wins, regardless
        ''' of its position. With none the result is Unbekannt.
        ''' </summary>
        Private Function GetGebuehrenkennung(item As String) As ZvTypes.BerechnungsartEnum
            If InStr(item, "é") > 0 Then 'Mahngebühr laut Brago

                Return ZvTypes.BerechnungsartEnum.MahngebührBrago

            ElseIf InStr(item, "ê") > 0 Then 'Mahnbearbeitungsgebühr laut Brago

                Return ZvTypes.BerechnungsartEnum.MbGebührBrago

            ElseIf InStr(item, "ë") > 0 Then 'Vollstreckungsgebühr laut Brago

                Return ZvTypes.BerechnungsartEnum.VbGebührBrago

            ElseIf InStr(item, "ï") > 0 Then 'Rechtsanwaltsgebühr laut Brago

                Return ZvTypes.BerechnungsartEnum.RaGebührBrago

            ElseIf InStr(item, "ð") > 0 Then 'Rechtsanwaltsgebühr laut Rvg

                Return ZvTypes.BerechnungsartEnum.RaGebührRvg

            ElseIf InStr(item, "ó") > 0 Then 'Mahngebühr laut Rvg

                Return ZvTypes.BerechnungsartEnum.MahngebührRvg

            ElseIf InStr(item, "ô") > 0 Then 'Mahnbearbeitungsgebühr laut Rvg

                Return ZvTypes.BerechnungsartEnum.MbGebührRvg

            ElseIf InStr(item, "õ") > 0 Then 'Vollstreckungsgebühr laut Rvg

                Return ZvTypes.BerechnungsartEnum.VbGebührRvg

            ElseIf InStr(item, "÷") > 0 Then 'Rechtsanwaltsgebühr laut Rvg 2013

                Return ZvTypes.BerechnungsartEnum.RaGebührRvg2013

            ElseIf InStr(item, "ø") > 0 Then 'Mahngebühr laut Rvg 2013

                Return ZvTypes.BerechnungsartEnum.MahngebührRvg2013

            ElseIf InStr(item, "ù") > 0 Then 'Mahnbearbeitungsgebühr laut Rvg 2013

                Return ZvTypes.BerechnungsartEnum.MbGebührRvg2013

            ElseIf InStr(item, "ú") > 0 Then 'Vollstreckungsgebühr laut Rvg 2013

                Return ZvTypes.BerechnungsartEnum.VbGebührRvg2013

            End If

            Return ZvTypes.BerechnungsartEnum.Unbekannt
        End Function

        ''' <summary>
        ''' A parseable date in field 5 sets Zinsdatum. '00.00.00' and '44.44.44' pick their special
        ''' Zinsbeginn without a Zinsdatum. Any other value, including blank, starts interest on the
        ''' posting date. Records with fewer than seven fields get only an empty
        ''' Forderungsbezeichnung.
        ''' </summary>
        Private Sub SetZinsdatumUndForderungsbezeichnung(buchung As ClsFokoBuchung, record As String())
            buchung.Zinsdatum = Nothing
            ' record(5) = Zinsdatum, record(6) = Forderungsbezeichnung
            If record.Length > 6 Then
                Dim result As Date
                If Date.TryParse(record(5), result) Then
                    buchung.Zinsdatum = result
                    buchung.Zinsbeginn = Zinsbeginn.VomZahlungsdatumUndSollZinsberechnungBegonnenWerden
                ElseIf record(5) = "00.00.00" Then
                    buchung.Zinsbeginn = Zinsbeginn.AbAbgabedatumDesZinssatzesAmZahlungsdatum
                ElseIf record(5) = "44.44.44" Then
                    buchung.Zinsbeginn = Zinsbeginn.AbDatumLetzterSollzinsberechnungszeitraum
                Else 'Zinsbeginn immer direkt das Buchungsdatum
                    buchung.Zinsdatum = buchung.Buchungsdatum
                    buchung.Zinsbeginn = Zinsbeginn.VomZahlungsdatumUndSollZinsberechnungBegonnenWerden
                End If

                record(6) = If(record(6), "")
                buchung.Forderungsbezeichnung = DecodeSpecialChars(record(6).Trim().Replace(vbTab, " "))
            Else
                buchung.Forderungsbezeichnung = String.Empty
            End If
        End Sub

        ''' <summary>
        ''' Splits field 3 at the first marker found in the check order and sets
        ''' Berechnungsgrundlage to match. RVG markers set rvgkosten to True, while BRAGO markers
        ''' leave the caller's value unchanged. Without a marker the array is empty (UBound -1), and
        ''' rvgkosten is True only if a posting date exists and IsRvgStillAvailable accepts it.
        ''' </summary>
        Private Function SplitByGebührenkennung(buchung As ClsFokoBuchung, record3 As String, ByRef rvgkosten As Boolean) As String()
            Dim betragPartItems As String() = New String() {}

            If InStr(record3, "é") > 0 Then ' Mahngebühr laut Brago
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührBrago
                betragPartItems = Split(record3, "é")

            ElseIf InStr(record3, "ê") > 0 Then ' Mahnbearbeitungsgebühr laut Brago
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührBrago
                betragPartItems = Split(record3, "ê")

            ElseIf InStr(record3, "ë") > 0 Then ' Vollstreckungsgebühr laut Brago
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührBrago
                betragPartItems = Split(record3, "ë")

            ElseIf InStr(record3, "ï") > 0 Then ' Rechtsanwaltsgebühr laut Brago
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                betragPartItems = Split(record3, "ï")

            ElseIf InStr(record3, "ð") > 0 Then ' Rechtsanwaltsgebühr laut Rvg
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg
                betragPartItems = Split(record3, "ð")
                rvgkosten = True

            ElseIf InStr(record3, "ó") > 0 Then ' Mahngebühr laut Rvg
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührRvg
                betragPartItems = Split(record3, "ó")
                rvgkosten = True

            ElseIf InStr(record3, "ô") > 0 Then ' Mahnbearbeitungsgebühr laut Rvg
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührRvg
                betragPartItems = Split(record3, "ô")
                rvgkosten = True

            ElseIf InStr(record3, "õ") > 0 Then ' Vollstreckungsgebühr laut Rvg
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührRvg
                betragPartItems = Split(record3, "õ")
                rvgkosten = True

            ElseIf InStr(record3, "÷") > 0 Then ' Rechtsanwaltsgebühr laut Rvg 2013
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg2013
                betragPartItems = Split(record3, "÷")
                rvgkosten = True

            ElseIf InStr(record3, "ø") > 0 Then ' Mahngebühr laut Rvg 2013
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührRvg2013
                betragPartItems = Split(record3, "ø")
                rvgkosten = True

            ElseIf InStr(record3, "ù") > 0 Then ' Mahnbearbeitungsgebühr laut Rvg 2013
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührRvg2013
                betragPartItems = Split(record3, "ù")
                rvgkosten = True

            ElseIf InStr(record3, "ú") > 0 Then ' Vollstreckungsgebühr laut Rvg 2013
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührRvg2013
                betragPartItems = Split(record3, "ú")
                rvgkosten = True

            ElseIf InStr(record3, "å") > 0 Then ' Mahngebühr laut Rvg 2021
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührRvg2021
                betragPartItems = Split(record3, "å")
                rvgkosten = True

            ElseIf InStr(record3, "æ") > 0 Then ' Mahnbearbeitungsgebühr laut Rvg 2021
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührRvg2021
                betragPartItems = Split(record3, "æ")
                rvgkosten = True

            ElseIf InStr(record3, "ç") > 0 Then ' Vollstreckungsgebühr laut Rvg 2021
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührRvg2021
                betragPartItems = Split(record3, "ç")
                rvgkosten = True

            ElseIf InStr(record3, "è") > 0 Then ' Rechtsanwaltsgebühr laut Rvg 2021
                buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg2021
                betragPartItems = Split(record3, "è")
                rvgkosten = True
            Else
                rvgkosten = buchung.Buchungsdatum.HasValue AndAlso Forderungskonto.IsRvgStillAvailable(buchung.Buchungsdatum.Value)
            End If

            Return betragPartItems
        End Function


        ''' <summary>
        ''' Reads fee details by piece count; piece 0, the amount, is never read. Four or five
        ''' pieces give the Aktenkonto flag and Rechnungsnummer. Eight or more give Gegenstandswert,
        ''' Zehntelsatz, Auslagen and Mehrwertsteuer, then pieces that fill two fields each. Two,
        ''' three, six or seven pieces set nothing.
        ''' </summary>
        Private Sub SetGebührenDetails(buchung As ClsFokoBuchung, schuldnerAusBuchungstext As Integer, sArray() As String)
            For i = 1 To UBound(sArray)
                If UBound(sArray) = 3 Then
                    Select Case i
                        Case 1
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0) 'Buchung in Aktenkonto
                        Case 2
                            ' Rechnungsnummer keeps the raw text of the piece, and is set only
                            ' when its numeric value is non-zero.
                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i) '#14775
                    End Select
                ElseIf UBound(sArray) = 4 Then

                    Select Case i
                        Case 1
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                        Case 2
                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i) '#14775
                    End Select

                ElseIf UBound(sArray) >= 7 Then

                    Select Case i
                        Case 1
                            buchung.Gegenstandswert = ConvertStrToVal(sArray(i))
                        Case 2
                            buchung.Zehntelsatz = ConvertStrToVal(sArray(i))
                        Case 3
                            buchung.Auslagen = ConvertStrToVal(sArray(i))
                        Case 4
                            buchung.Mehrwertsteuer = ConvertStrToVal(sArray(i))
                        Case 5 ' TALREVIK-715 TZV Maßnahme setzen
                            buchung.Maßnahme = Trim(sArray(i))
                            ' Pieces 5 to 7 each feed two fields. Piece 5 fills Maßnahme and
                            ' TzvBeGebühr. Piece 6 fills the Schuldner (unless taken from the
                            ' text) and TzvBeQuote. Piece 7 fills the Aktenkonto flag and
                            ' TzvRaGebühr.
                            buchung.TzvBeGebühr = ConvertStrToVal(sArray(i))
                        Case 6
                            'welchem Schuldner gehört dieser Betrag an?
                            If schuldnerAusBuchungstext = 0 Then buchung.SchuldnerZuordnung = ConvertStrToVal(sArray(i))
                            buchung.TzvBeQuote = ConvertStrToVal(sArray(i))

                        Case 7
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                            buchung.TzvRaGebühr = ConvertStrToVal(sArray(i))


                        ' Piece 8 is a TZV quote when more pieces follow. In that case it also
                        ' clears the Aktenkonto flag, and the Schuldner unless the text named one.
                        ' As the last piece it is a Rechnungsnummer instead.
                        Case 8
                            If UBound(sArray) > 8 Then
                                If schuldnerAusBuchungstext = 0 Then buchung.SchuldnerZuordnung = 0
                                buchung.GebuchtInAktenkonto = False
                                buchung.TzvRaQuote = ConvertStrToVal(sArray(i))

                            Else
                                If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i) '#14775
                            End If

                        Case 9
                            buchung.Maßnahme = Trim(sArray(i))
                        Case 10

                            If schuldnerAusBuchungstext = 0 Then buchung.SchuldnerZuordnung = ConvertStrToVal(sArray(i))

                        Case 11
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)

                        Case 12
                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i) '#14775

                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks the newest tariff first, so a date valid for several gets the latest one: RVG
        ''' 2021, then RVG 2013, RVG, BRAGO. A date none of them accepts falls back to
        ''' RaGebührRvg2013.
        ''' </summary>
        Private Function GetBerechnungsartByDate(dt As Date) As ZvTypes.BerechnungsartEnum
            If Forderungskonto.IsRvg2021Available(dt) Then
                Return ZvTypes.BerechnungsartEnum.RaGebührRvg2021
            ElseIf Forderungskonto.IsRvgIIAvailable(dt) Then
                Return ZvTypes.BerechnungsartEnum.RaGebührRvg2013
            ElseIf Forderungskonto.IsRvgAvailable(dt) Then
                Return ZvTypes.BerechnungsartEnum.RaGebührRvg
            ElseIf Forderungskonto.IsBragoAvailable(dt) Then
                Return ZvTypes.BerechnungsartEnum.RaGebührBrago
            Else
                Return ZvTypes.BerechnungsartEnum.RaGebührRvg2013
            End If
        End Function

        ' Verteilung Rvg-Gebühren-Summe und Auslagen
        Private Sub SetKostenDetails(buchung As ClsFokoBuchung, sArray() As String)
            ' Uses the same piece-count rule as SetGebührenDetails, but reads eight or more pieces
            ' in the order TzvBeGebühr, Gegenstandswert, TzvBeQuote, Auslagen, TzvRaGebühr,
            ' TzvRaQuote, Zehntelsatz, Aktenkonto flag, Rechnungsnummer. Pieces after the ninth
            ' are ignored.
            For i = 1 To UBound(sArray)
                If UBound(sArray) = 3 Then
                    Select Case i
                        Case 1
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                        Case 2
                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i)
                    End Select
                ElseIf UBound(sArray) = 4 Then
                    Select Case i
                        Case 1
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                        Case 2
                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i) '#14775
                    End Select
                ElseIf UBound(sArray) >= 7 Then
                    Select Case i
                        Case 1
                            buchung.TzvBeGebühr = ConvertStrToVal(sArray(i))
                        Case 2
                            buchung.Gegenstandswert = ConvertStrToVal(sArray(i))
                        Case 3
                            buchung.TzvBeQuote = ConvertStrToVal(sArray(i))
                        Case 4
                            buchung.Auslagen = ConvertStrToVal(sArray(i))
                        Case 5
                            buchung.TzvRaGebühr = ConvertStrToVal(sArray(i))
                        Case 6
                            buchung.TzvRaQuote = ConvertStrToVal(sArray(i))
                        Case 7
                            buchung.Zehntelsatz = ConvertStrToVal(sArray(i))
                        Case 8
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                        Case 9
                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i)

                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' For RVG records, piece 0 may carry three TZV values separated by ChrW(1), and they are
        ''' read only when there are exactly four sub-pieces. The remaining layout depends on the
        ''' piece count: four pieces, exactly eight pieces, or any other count, which uses the
        ''' generic order ending with Schuldner, Aktenkonto flag and Rechnungsnummer.
        ''' </summary>
        Private Sub SetSonstigeKostenDetails(buchung As ClsFokoBuchung, schuldnerAusBuchungstext As Integer, sArray() As String, rvgKosten As Boolean)
            If rvgKosten Then
                Dim sSubArray() As String = Split(sArray(0), ChrW(1))
                If UBound(sSubArray) = 3 Then
                    buchung.TzvRaGebühr = ConvertStrToVal(sSubArray(1))
                    buchung.TzvRaQuote = ConvertStrToVal(sSubArray(2))
                    buchung.TzvBeQuote = ConvertStrToVal(sSubArray(3))
                End If
            End If
            For i = 1 To UBound(sArray)
                If UBound(sArray) = 3 Then
                    ' With four pieces, an empty third piece means the layout is Aktenkonto flag
                    ' and Rechnungsnummer. Otherwise the pieces are Schuldner, flag and
                    ' Rechnungsnummer, and all three are skipped when field 4 already named a
                    ' Schuldner.
                    If Len(sArray(2)) = 0 Then
                        Select Case i
                            Case 1
                                buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)

                            Case 2
                                If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i)
                        End Select
                    Else
                        If schuldnerAusBuchungstext = 0 Then
                            Select Case i


                                Case 1
                                    'Schuldner Nr
                                    buchung.SchuldnerZuordnung = CShort(ConvertStrToVal(sArray(i)))

                                Case 2
                                    buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                                Case 3
                                    If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i)

                            End Select

                        End If
                    End If


                ElseIf UBound(sArray) = 7 Then

                    ' Eight pieces have no Schuldner piece: Gegenstandswert, Zehntelsatz,
                    ' Auslagen, Mehrwertsteuer, Maßnahme, Aktenkonto flag, Rechnungsnummer.
                    Select Case i
                        Case 1
                            buchung.Gegenstandswert = ConvertStrToVal(sArray(i))
                        Case 2
                            buchung.Zehntelsatz = ConvertStrToVal(sArray(i))
                        Case 3 ' auslage
                            buchung.Auslagen = ConvertStrToVal(sArray(i))
                        Case 4
                            buchung.Mehrwertsteuer = ConvertStrToVal(sArray(i))
                        Case 5
                            buchung.Maßnahme = Trim(sArray(i))
                        Case 6
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                        Case 7

                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i)

                    End Select
                Else
                    Select Case i
                        Case 1
                            buchung.Gegenstandswert = ConvertStrToVal(sArray(i))
                        Case 2
                            buchung.Zehntelsatz = ConvertStrToVal(sArray(i))
                        Case 3
                            buchung.Auslagen = ConvertStrToVal(sArray(i))
                        Case 4

                            buchung.Mehrwertsteuer = ConvertStrToVal(sArray(i))
                        Case 5

                            buchung.Maßnahme = Trim(sArray(i))
                        Case 6
                            If schuldnerAusBuchungstext = 0 Then buchung.SchuldnerZuordnung = CShort(ConvertStrToVal(sArray(i)))
                        Case 7  '1 gebuch.. ktn.
                            buchung.GebuchtInAktenkonto = (ConvertStrToVal(sArray(i)) <> 0)
                        Case 8  '0 rechn.nr.
                            If ConvertStrToVal(sArray(i)) <> 0 Then buchung.Rechnungsnummer = sArray(i)
                    End Select

                End If
            Next
        End Sub


        ''' <summary>
        ''' A Schuldner from the '*n' text prefix wins. A number from the fee details is kept only
        ''' if the trimmed text also starts with '*n'. With a single Schuldner, or a number above
        ''' the Schuldner count (e.g. '*3 ' with two Schuldner), the '*n ' prefix is removed from
        ''' text and Maßnahme and the assignment is dropped.
        ''' </summary>
        Private Sub SetSchuldnerzuordnung(foko As Forderungskonto, buchung As ClsFokoBuchung, schuldnerAusBuchungstext As Integer)
            If schuldnerAusBuchungstext > 0 Then
                ' SchuldnerZuordnung aus Buchungstext gefunden.
                buchung.SchuldnerZuordnung = schuldnerAusBuchungstext
            ElseIf buchung.SchuldnerZuordnung > 0 Then
                If Not LTrim(buchung.Buchungstext).StartsWith("*" & buchung.SchuldnerZuordnung) Then
                    buchung.SchuldnerZuordnung = 0
                End If
            Else
                buchung.SchuldnerZuordnung = 0
            End If

            If (buchung.SchuldnerZuordnung > 0) Then
                Dim icount = foko.Stammdaten.Schuldner.Count
                If icount = 1 Then
                    buchung.Buchungstext = buchung.Buchungstext.Replace("*" & buchung.SchuldnerZuordnung & " ",
                                                                       String.Empty)
                    buchung.Maßnahme = buchung.Maßnahme.Replace("*" & buchung.SchuldnerZuordnung & " ",
                                                                 String.Empty)
                    buchung.SchuldnerZuordnung = 0

                ElseIf buchung.SchuldnerZuordnung > foko.Stammdaten.Schuldner.Count Then
                    buchung.Buchungstext = buchung.Buchungstext.Replace("*" & buchung.SchuldnerZuordnung & " ",
                                                                       String.Empty)
                    buchung.Maßnahme = buchung.Maßnahme.Replace("*" & buchung.SchuldnerZuordnung & " ",
                                                                 String.Empty)
                    buchung.SchuldnerZuordnung = 0
                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Writes each field of the rejected record as its own debug line, following the warning or
        ''' error that named the account.
        ''' </summary>
        Private Sub LogRecord(record As String())
            For Each r In record
                _logger.Debug(r)
            Next
        End Sub

    End Class
End Namespace
