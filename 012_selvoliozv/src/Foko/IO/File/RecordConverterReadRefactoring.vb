' Converts the text records of a claim account (Forderungskonto) into its master data and its list
' of bookings. AssignStammsatzrecordToFoko takes one master record and, after
' RecordConverterCore.PrepareRecordForReading, fills creditors, debtors, the own-claims flag,
' titles, flags, main claim, currency and PKA data in a fixed order, because later steps read what
' earlier ones have set. AssignRecordToFoko takes one booking record and reads its date, type
' code, amount, interest and fee details from marker characters inside the fields. It builds one
' ClsFokoBuchung and adds it unless a field cannot be read or the booking fails IsValid. Compiled
' regexes and the RaMain runtime are shared by all instances, while Lazy values per instance defer
' reading the settings and the representative's address until first use.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports log4net
Imports Selvolio.ZV.Settings
Imports selvolio.zv.Core
Imports selvolio.zv.Adressen

Namespace Foko.IO.File
''' <summary>
''' Reader side of the record format. Both entry points take the record array as split fields, with
''' field indices fixed by position, so index 0 is never read here and the methods assume enough
''' fields for the indices they touch.
''' </summary>
Public Class RecordConverterReadRefactoring
    Implements IRecordConverterRead

    ''' <summary>
    ''' Flag tokens looked up with String.Contains anywhere in field 7 of the master record, so
    ''' their order there does not matter.
    ''' </summary>
    Private Const _verbraucherdarlehenFlag As String = "#V"
    Private Const _ueberzahlungNachBgbFlag As String = "#N"
    Private Const _anwaltVertrittSchuldnerFlag As String = "#sv"
    ''' <summary>
    ''' Matched literally by Contains, so the dots are plain characters here and not regex
    ''' wildcards.
    ''' </summary>
    Private Const _auslandsangelegenheitenFlag As String = "#AL00.00"
    Private Const _gerichtskostenbefreiungFlag As String = "#KB"
    Private Const _gerichtsstandsvereinbarungFlag As String = "#gv"
    ''' <summary>
    ''' Capture one or two digits after the token, which GetPkaFromNumberString turns into a PkaEnum
    ''' value.
    ''' </summary>
    Private Const _pkaGlaeubigerPattern As String = "#G(?<index>\d{1,2})"
    Private Const _pkaSchuldnerPattern As String = "#S(?<index>\d{1,2})"
    ''' <summary>
    ''' The two-letter alternatives come before the single letters, so an input such as "LK4" yields
    ''' art "LK" with satz "4" rather than art "L". The trailing zinsjunk branch takes any text
    ''' without '#', so an unrecognised rate part still matches instead of making the whole line
    ''' fail.
    ''' </summary>
    Private Const _zinssatzUndArtPattern As String = "(?<art>(LD)|(LK)|(LT)|(LM)|D|K|L|T|M)(?<satz>[0-9,.]+)%?(?<minmax>((?<min><)|(?<max>>))(?<minmaxWert>[0-9,.]+)%?)?|(?<zinsjunk>[^#]+)"
    ''' <summary>
    ''' Anchored at the start: the literal "00.00.00" fills abMB, any other two-digit-dot pattern
    ''' fills abDatum, which is then parsed as a date.
    ''' </summary>
    Private Const _zinsbeginnPattern As String = "^((?<abMB>00\.00\.00)|(?<abDatum>\d\d\.\d\d\.\d\d))"

    ''' <summary>
    ''' A single runtime instance shared across converters; it supplies currency conversion, range
    ''' checks, splitting and the conversion-state query.
    ''' </summary>
    Private Shared _RaMain As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance

    ''' <summary>
    ''' German culture parses the main-claim amount with a comma as decimal separator, English
    ''' parses interest rates with a dot.
    ''' </summary>
    Private Shared ReadOnly German As CultureInfo = CultureInfo.GetCultureInfo("de-DE")
    Private Shared ReadOnly English As CultureInfo = CultureInfo.GetCultureInfo("en-En")

    ''' <summary>
    ''' Compiled once and shared, since these regexes hold no state and are reused for every record.
    ''' </summary>
    Private Shared ReadOnly _pkaGlaeubigerRegex As New Regex(_pkaGlaeubigerPattern)
    Private Shared ReadOnly _pkaSchuldnerRegex As New Regex(_pkaSchuldnerPattern)

    ''' <summary>
    ''' Two layouts are accepted: a count of any digits closed by 'ÿ', or a single leading digit.
    ''' For "3ÿMiete#V" countNew is "3" and bez "Miete"; for "2Miete#V" countOld is "2" and bez
    ''' "Miete"; bez stops at the first '#'.
    ''' </summary>
    Private Shared ReadOnly _anzahlAndZusatzPattern As String =
            "^((?<new>((?<countNew>\d+)|[^ÿ]*)ÿ)|(?<old>(?<countOld>\d)|[^#]))(?<bez>[^#]*)"

    Private Shared ReadOnly _anzahlAndZusatzRegex As New Regex(_anzahlAndZusatzPattern)

    ''' <summary>
    ''' The full main-claim interest line: the rate part from _zinssatzUndArtPattern, an optional
    ''' "#W" workday number and an optional "#E" end date. The junk groups soak up malformed workday
    ''' or end parts so the rest of the line can still match.
    ''' </summary>
    Private Shared ReadOnly _hfZinszeilePattern As String =
            $"^(?<zinssatzUndArt>{_zinssatzUndArtPattern})(?<werktag>#W((?<werktagNr>\d+)|(?<junkwerk>[^#]*)))?(?<ende>#E((?<enddatum>\d\d.\d\d\d\d)|(?<junkend>)[^\s]*))?\s*$"
    Private Shared ReadOnly _hfZinszeileRegex As New Regex(_hfZinszeilePattern)
    Private Shared ReadOnly _zinsbeginnRegex As New Regex(_zinsbeginnPattern)
    ''' <summary>
    ''' Field 6 of the master record starting with 'ð' marks a foreign-currency account; the rest of
    ''' the field is taken as the currency, e.g. "ðCHF" gives "CHF".
    ''' </summary>
    Private Shared ReadOnly _waehrungPattern As String = "^ð(?<waehrung>.+)"
    Private Shared ReadOnly _waehrungRegex As New Regex(_waehrungPattern)
    ''' <summary>
    ''' A PKA line "*12 Name" gives nummer "12" and bezeichnung "Name"; without a leading star
    ''' FillPka keeps the whole text as the designation.
    ''' </summary>
    Private Shared ReadOnly _pkaPattern As String = $"^\*(?<nummer>\d+)(\s(?<bezeichnung>.*))?"
    Private Shared ReadOnly _pkaRegex As New Regex(_pkaPattern)
    ''' <summary>
    ''' Used by ReadAddressnumbers to pull every run of digits out of a creditor or debtor line.
    ''' </summary>
    Private Shared ReadOnly _justNumbersRegex As New Regex($"\d+")

    ''' <summary>
    ''' Receives warnings for skipped records and debug output of their raw fields; it is required,
    ''' since the constructor rejects Nothing.
    ''' </summary>
    Private ReadOnly _logger As ILog
    ''' <summary>
    ''' Holds the conversion-state answer from RaMain; evaluated once, on the first read of
    ''' NeueBeteiligtenverwaltung.
    ''' </summary>
    Private ReadOnly _neueBeteiligtenverwaltung As Lazy(Of Boolean)
    ''' <summary>
    ''' Number read from the ZV settings; read on first use, which SetEigeneAnsprueche triggers.
    ''' </summary>
    Private _glaeubigerBevollmaechtigterAdressNummer As Lazy(Of Integer)
    Private ReadOnly _glaeubigerBevollmaechtigterAdresse As Lazy(Of galvolin.stm.Adresse)

    Private Shared ReadOnly Property RaMain As galvolin.common.ramain.RARuntime
        Get
            Return _RaMain
        End Get
    End Property

    Private ReadOnly Property NeueBeteiligtenverwaltung As Boolean
        Get
            Return _neueBeteiligtenverwaltung.Value
        End Get
    End Property

    ''' <summary>
    ''' Caps how many creditor or debtor numbers are taken from a master record: eight under the old
    ''' party handling, unlimited once the new one is active.
    ''' </summary>
    Private ReadOnly Property MaxAdressen As Integer
        Get
            If Not NeueBeteiligtenverwaltung Then
                Return 8
            End If

            Return Integer.MaxValue
        End Get
    End Property

    Private ReadOnly Property GlaeubigerBevollmaechtigterAdressNummer As Integer
        Get
            Return _glaeubigerBevollmaechtigterAdressNummer.Value
        End Get
    End Property

    Private ReadOnly Property GlaeubigerBevollmaechtigterAdresse As galvolin.stm.Adresse
        Get
            Return _glaeubigerBevollmaechtigterAdresse.Value
        End Get
    End Property

    ''' <summary>
    ''' Only stores delegates here, so building a converter neither queries RaMain, reads settings
    ''' nor loads an address; the first access of each property does that work once per instance.
    ''' </summary>
    Public Sub New(logger As ILog)
        _neueBeteiligtenverwaltung =
        New Lazy(Of Boolean)(Function() RaMain.RAbWelcherKonvertierungsStand(
                     galvolin.common.contracts.Konvertierungsstand.NeueVerwaltungVonGläubigerSchuldnerUnterFoko))

        _glaeubigerBevollmaechtigterAdressNummer =
            New Lazy(Of Integer)(Function() Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings().Values.BevollmaechtigterAdressnummer)
        _glaeubigerBevollmaechtigterAdresse =
        New Lazy(Of galvolin.stm.Adresse)(
        Function()
            ' Depends on the address-number Lazy, so loading the address also forces the settings
            ' read.
            Return AdressenUtils.LoadAdresse(GlaeubigerBevollmaechtigterAdressNummer)
        End Function)

        ' The null check comes after the Lazy setup, which is harmless because those delegates
        ' have not run yet.
        If logger Is Nothing Then
            Throw New ArgumentNullException(NameOf(logger))
        End If

        _logger = logger
    End Sub

    ''' <summary>
    ''' Field layout used below: 1 debtors, 2 creditors, 3 and 8 title, 4 main-claim amount, 5 its
    ''' interest line, 6 its interest start and currency, 7 flags, 9 and 10 PKA lines, so at least
    ''' eleven fields are needed.
    ''' </summary>
    Public Sub AssignStammsatzrecordToFoko(record() As String, foko As Forderungskonto) Implements IRecordConverterRead.AssignStammsatzrecordToFoko
        RecordConverterCore.PrepareRecordForReading(record)

        ' Creditors must be set before SetEigeneAnsprueche, which checks the first creditor, and
        ' before SetStuffFromRecord7, which may overwrite the creditor count set here.
        SetGlaeubiger(record, foko)
        SetSchuldner(record, foko)
        SetEigeneAnsprueche(record, foko)
        ' Titles must exist before AddStammdatenHauptforderung, which uses the first title line as
        ' text, designation and fallback date.
        SetTitel(record, foko)
        SetStuffFromRecord7(record, foko)
        AddStammdatenHauptforderung(record, foko)
        SetWaehrung(record, foko)

        ' Leading blanks are removed so the PKA regex, anchored at a leading star, can match.
        FillPka(foko.Stammdaten.PkaSchuldner, record(9).TrimStart())
        FillPka(foko.Stammdaten.PkaGläubiger, record(10).TrimStart())
    End Sub

    ''' <summary>
    ''' Builds one booking from one record: a two-field record becomes a text line, longer records
    ''' are read for date, type code, amount, interest, fee details and debtor assignment. An
    ''' unreadable date or type code, or a booking failing IsValid, is logged with its raw fields
    ''' and the record is dropped without touching foko.
    ''' </summary>
    Public Sub AssignRecordToFoko(record() As String, foko As Forderungskonto) Implements IRecordConverterRead.AssignRecordToFoko
        ' Filled only by ZvUtils.DekodiereZinsart; stays 0 when no workday is encoded, which skips
        ' the workday date shift below.
        Dim werktag As Byte = 0

        RecordConverterCore.PrepareRecordForReading(record)

        ' Normalises fields for four-, five- and seven-field records. In field 3 spaces become the
        ' 'Ê' separator: "100.00   K5" is trimmed, reduced to two spaces, turned into "ÊÊ" and
        ' collapsed to "100.00ÊK5", so later Ê splits see one separator.
        Select Case record.Length
            Case 4, 5, 7
                record(2) = record(2).Replace("++", "+").Trim()
                record(3) = record(3).Trim().Replace("  ", " ").Replace(" ", "Ê").Replace(New String("Ê"c, 2), "Ê")
                If record.Length > 4 Then
                    record(4) = record(4).TrimEnd()
                End If
        End Select

        Dim zinsJunk As String = String.Empty
        Dim untilDateKorrektur As Boolean = False
        Dim verzinsungEndePKA As Date? = Nothing
        Dim zinsenSchuldnerZinsArt As String = String.Empty
        Dim zinssatz As Double = 0.0
        Dim minZinssatz As Double = 0.0
        ' Defaults for the interest limits when nothing is decoded: minimum 0, maximum 1000; they
        ' are written to the booking even for bookings without interest.
        Dim maxZinssatz As Double = 1000.0
        Dim tempString As String = String.Empty
        Dim schuldnerAusBuchungstext As Integer = 0

        ' Numbered one after the bookings already in the account.
        Dim fokoBuchung As New ClsFokoBuchung With {
            .LaufendeNummer = foko.Buchungen.Count + 1
        }

        ' A two-field record carries only text in field 1, and becomes a text line or a memo
        ' booking.
        If record.Length = 2 Then
            Dim btext As String = If(record(1), String.Empty)
            ' Only texts longer than 78 characters are trimmed and have double spaces reduced.
            If btext.Length > 78 Then
                btext = btext.Trim.Replace("  ", " ")
            End If
            fokoBuchung.Buchungstext = DecodeSpecialChars(btext.Replace(vbTab, " "))
            fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Textzeile

            ' Text lines containing this phrase are turned into an EV fee memo booking when date
            ' and amount can be read from the text; otherwise the clone stays a text line.
            If (fokoBuchung.Buchungstext.IndexOf(" komb. ZV-Auftrag evtl. EV-Gebühr von ") > -1) Then
                fokoBuchung = ConvertTextzeileToMerkposten(fokoBuchung, foko)
            End If

            ' Sets a default calculation basis and measure text only where none was set, so values
            ' from the conversion above are kept.
            If fokoBuchung.Buchungstext = "RA-Geb. § 57 BRAGO" Then
                If fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt Then
                    fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                End If
                If fokoBuchung.Maßnahme.IsNullOrWhiteSpace Then
                    fokoBuchung.Maßnahme = fokoBuchung.Buchungstext
                End If
            End If
        Else
            ' Cleared first so that an unparseable but accepted date leaves the booking without a
            ' booking date.
            fokoBuchung.Buchungsdatum = Nothing

            Dim datum As Date
            ' Parsed with the current culture.
            If Date.TryParse(record(1), datum) Then
                fokoBuchung.Buchungsdatum = datum
            Else
                ' "00.00.00" or an empty date means interest from the start; any other unparseable
                ' date ends the method without adding a booking.
                If record(1) = "00.00.00" OrElse String.IsNullOrWhiteSpace(record(1)) Then
                    fokoBuchung.Zinsbeginn = Zinsbeginn.AbMnBeginn
                    fokoBuchung.Zinsdatum = Nothing
                Else
                    _logger.WarnFormat("Foko {0}, das Datum konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                    LogRecord(record)
                    Exit Sub
                End If
            End If

            ' A type field ending in '#' holds the type code in its first two characters and the
            ' main-claim number from the third on.
            If record(2).EndsWith("#") Then
                fokoBuchung.HfNummer = Utils.GetIntegerFromString(Mid(record(2), 3))
                Dim tempint As Integer = (Utils.GetIntegerFromString(record(2).Substring(0, 2)))

                If [Enum].IsDefined(GetType(ZvTypes.BuchungsartEnum), tempint) Then
                    fokoBuchung.Buchungsart = DirectCast(tempint, ZvTypes.BuchungsartEnum)
                Else
                    _logger.WarnFormat("Foko {0}, die Buchungsart konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                    LogRecord(record)
                    Exit Sub
                End If
            Else
                Dim iPos As Integer = InStr(1, record(2), "þ")
                If iPos > 0 Then
                    ' Old interest-rate layout after 'þ'. Codes 25 and 32 decode the interest from
                    ' the text after 'þ'; other codes treat that text as a number and write it
                    ' with the 'î' marker into field 3, so the amount parsing further down reads
                    ' it as a euro amount.
                    Dim buchungsart As Double = Val(Mid(record(2), 1, 2))
                    ' alter Zinssatz

                    If buchungsart = 25 OrElse buchungsart = 32 Then
                        zinsJunk = Mid(record(2), iPos + 1)
                        ZvUtils.DekodiereZinsart(zinsJunk, verzinsungEndePKA, werktag, zinsenSchuldnerZinsArt, zinssatz, minZinssatz, maxZinssatz)

                    ElseIf buchungsart = 22 Then
                        untilDateKorrektur = False
                        ' Str puts a leading blank before non-negative numbers, which Val ignores
                        ' later.
                        record(3) = Str(Val(Mid(record(2), iPos + 1))) & "î"

                    Else
                        ' Any code other than 25, 32 or 22 is forced to ZinssatzänderungAlleHf
                        ' further down instead of being looked up.
                        untilDateKorrektur = True
                        record(3) = Str(Val(Mid(record(2), iPos + 1))) & "î"
                    End If

                    ' Main-claim number after '#', or 0 when there is none, which stands for all
                    ' main claims in the text suffix below.
                    iPos = InStr(1, record(2), "#")
                    If iPos > 0 Then
                        fokoBuchung.HfNummer = Utils.GetIntegerFromString(Mid(record(2), iPos + 1))
                    Else
                        fokoBuchung.HfNummer = 0
                    End If

                    ' The suffix is kept in tempString and appended to the booking text near the
                    ' end, unless the text already contains it.
                    If fokoBuchung.HfNummer = 0 Then
                        tempString = " für alle HF"
                    Else
                        tempString = " für HF-Nr." & fokoBuchung.HfNummer.ToString()
                    End If

                    ' Type codes read here must exist in BuchungsartEnum; an unknown code drops
                    ' the record.
                    If untilDateKorrektur = False Then
                        Dim buchungsartNr As Integer = Utils.GetIntegerFromString(record(2))
                        If [Enum].IsDefined(GetType(ZvTypes.BuchungsartEnum), buchungsartNr) Then
                            fokoBuchung.Buchungsart = DirectCast(buchungsartNr, ZvTypes.BuchungsartEnum)
                        Else
                            _logger.WarnFormat("Foko {0}, die Buchungsart konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                            LogRecord(record)
                            Exit Sub
                        End If
                    Else
                        fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinssatzänderungAlleHf
                    End If
                Else
                    ' 'ý' marks a changed rate layout. Code 35 needs no rate information. For
                    ' other codes the field goes through RaMain.RASplitABC with 'ý'; whether field
                    ' 3 also holds an 'Ê' selects between an interest-rate change for
                    ' interest-bearing costs and an interest-type change for base costs.
                    iPos = InStr(1, record(2), "ý")
                    If iPos > 0 Then
                        zinsJunk = String.Empty
                        If Val(record(2)) = 35 Then
                            'unverzinsliches Konto: die Info über nicht vergebenen Zinssatz ist an dieser Stelle egal.
                            fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinsänderungUnverzinslicherFestgesetzterKosten
                        Else
                            ' ab Konvertierungsstand 3 geänderter Zinssatz
                            RaMain.RASplitABC(record(2), zinsJunk, "ý")
                            Dim ivzinsartviavz As Boolean = False
                            If InStr(1, record(3), "Ê") > 0 Then
                                ' ab Konvertierungsstand 3 geänderter Zinssatz VerzKosten
                                RaMain.RASplitABC(record(3), zinsJunk, "Ê")
                                ivzinsartviavz = True
                            Else
                                record(3) = zinsJunk
                            End If

                            ' In this branch field 3 is rebuilt from zinsJunk with the 'î' marker,
                            ' so the later amount parsing reads the rate value as a euro amount.
                            If ivzinsartviavz = False Then 'geändert erst ab 5.51.361
                                fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinssatzänderungVerzinslicheKosten
                                record(3) = zinsJunk & "î"

                            Else ' ab 5.51.361 ZinsartÄndern für Basiskosten
                                fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZinsartänderungBasiskosten
                            End If
                        End If

                    ElseIf record(2).EndsWith("È") Then
                        ' Main-claim number -1 marks this reduction as applying without a specific
                        ' main claim.
                        fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer
                        fokoBuchung.HfNummer = -1

                    Else
                        Dim buchungsartNr As Integer = Utils.GetIntegerFromString(record(2))
                        If [Enum].IsDefined(GetType(ZvTypes.BuchungsartEnum), buchungsartNr) Then
                            fokoBuchung.Buchungsart = DirectCast(buchungsartNr, ZvTypes.BuchungsartEnum)
                        Else
                            _logger.WarnFormat("Foko {0}, die Buchungsart konnte nicht gelesen werden.", foko.ZvAktennummer.AsAnzeige)
                            LogRecord(record)
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' Codes 50 to 59 are folded into ZahlungAllgemein and keep the offset as
            ' Zahlungsverteilung; code 53, for example, becomes a general payment with
            ' Zahlungsverteilung 3. Single monthly reductions and codes 26 to 29 become
            ' non-chargeable credit, everything else credit.
            If RaMain.RABetween(fokoBuchung.Buchungsart, 50, 59) Then
                fokoBuchung.Zahlungsverteilung = DirectCast(CInt(fokoBuchung.Buchungsart) - 50, Zahlungsverteilung)
                fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZahlungAllgemein
            ElseIf fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf _
            Or RaMain.RABetween(fokoBuchung.Buchungsart, 26, 29) Then
                fokoBuchung.Zahlungsverteilung = Zahlungsverteilung.NichtAbrittfähigGuthaben
            Else
                fokoBuchung.Zahlungsverteilung = Zahlungsverteilung.Guthaben
            End If

            ' Reads a main-claim number after '#' only when none was set yet, and only for types
            ' that allow one or for general payments with a non-chargeable distribution.
            If InStr(1, record(2), "#") > 0 Then
                If fokoBuchung.HfNummer = 0 Then
                    If fokoBuchung.IstHfNummerMöglich() Then
                        fokoBuchung.HfNummer = Utils.GetIntegerFromString(Mid(record(2), InStr(record(2), "#") + 1))
                    Else
                        If (fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.ZahlungAllgemein And (fokoBuchung.Zahlungsverteilung = Zahlungsverteilung.NichtAbrittfähigGuthaben OrElse fokoBuchung.Zahlungsverteilung = Zahlungsverteilung.NichtAbrittfähigBelastung)) Then
                            fokoBuchung.HfNummer = Utils.GetIntegerFromString(Mid(record(2), InStr(record(2), "#") + 1))
                        End If
                    End If
                End If
            End If

            ' Commas become dots and the text is cut two places after the first dot, so "12,3456î"
            ' becomes "12.34" and Val gives 12.34. Val stops at the first character it cannot
            ' read, so trailing markers do not disturb the amount; extra decimals are dropped, not
            ' rounded.
            zinsJunk = record(3)
            zinsJunk = zinsJunk.Replace(",", ".")
            If zinsJunk.Contains(".") AndAlso zinsJunk.Length > zinsJunk.IndexOf(".") + 3 Then
                zinsJunk = zinsJunk.Substring(0, zinsJunk.IndexOf(".") + 3)
            End If
            fokoBuchung.Betrag = CDec(Val(zinsJunk))

            ' Passed ByRef: a 'î' marker is removed from field 3 here, so later splits no longer
            ' see it.
            SetEurobuchung(fokoBuchung, record(3))

            ' A DM amount is kept in DmBetrag and converted by RaMain into the euro Betrag.
            If Not fokoBuchung.EuroBuchung Then
                ' DM-Buchung
                fokoBuchung.DmBetrag = fokoBuchung.Betrag
                fokoBuchung.Betrag = CDec(RaMain.RAdEuro_aus_DM(fokoBuchung.DmBetrag))
            End If

            zinsJunk = String.Empty
            ' "#S" in field 3 marks a cancelled booking; the field is split at that token through
            ' RaMain.RASplitABC.
            If InStr(1, record(3), "#S") > 0 Then
                RaMain.RASplitABC(record(3), zinsJunk, "#S")
                fokoBuchung.Storniert = True
            End If

            ' Only the types listed in the first two cases carry interest data and an interest
            ' date; all other types clear both.
            Select Case fokoBuchung.Buchungsart
                Case ZvTypes.BuchungsartEnum.FestgesetzteKosten, ZvTypes.BuchungsartEnum.Hauptforderung, ZvTypes.BuchungsartEnum.DynamischeZinsforderung
                    ' With an 'Ê' separator the interest data follows it; without one, a main
                    ' claim keeps its interest code right after the two decimal places.
                    If InStr(record(3), "Ê") > 0 Then

                        'hier logik Zinsbeginn bzw Forderungsdatum

                        RaMain.RASplitABC(record(3), zinsJunk, "Ê")
                        ZvUtils.DekodiereZinsart(zinsJunk, verzinsungEndePKA, werktag, zinsenSchuldnerZinsArt, zinssatz, minZinssatz, maxZinssatz)


                    Else
                        If fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung Then
                            ' For "100.00K5" the dot is at position 4, the length 8 exceeds 6, and
                            ' Mid from position 7 gives "K5". Without a dot j is 0 and reading
                            ' starts at position 3.
                            Dim j As Integer = InStr(record(3), ".")
                            If Len(record(3)) > j + 2 Then
                                zinsJunk = Mid(record(3), j + 3)
                                ZvUtils.DekodiereZinsart(zinsJunk, verzinsungEndePKA, werktag, zinsenSchuldnerZinsArt, zinssatz, minZinssatz, maxZinssatz)

                            End If
                        End If
                    End If

                    ' The calculation basis of fixed costs comes from the marker in the interest
                    ' text; when no interest type, no interest text and no rate were found, the
                    ' rate defaults to 4.
                    If fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten Then
                        fokoBuchung.Berechnungsgrundlage = GetGebuehrenkennung(zinsJunk)

                        If String.IsNullOrEmpty(zinsenSchuldnerZinsArt) AndAlso
                        String.IsNullOrEmpty(zinsJunk) AndAlso
                        zinssatz = 0 Then

                            zinssatz = 4
                        End If
                    End If

                    ' Needs more than six fields; otherwise the designation is cleared and no
                    ' interest start is read.
                    SetZinsdatumUndForderungsbezeichnung(fokoBuchung, record)

                Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten,
                     ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenNebenforderung
                    If InStr(record(3), "Ê") > 0 Then
                        ' Takes the second Ê segment as interest text.
                        zinsJunk = Split(record(3), "Ê")(1)
                        ZvUtils.DekodiereZinsart(zinsJunk, verzinsungEndePKA, werktag, zinsenSchuldnerZinsArt, zinssatz, minZinssatz, maxZinssatz)
                        SetZinsdatumUndForderungsbezeichnung(fokoBuchung, record)
                    Else
                        ' Without an 'Ê' these types get no interest, but field 6 can still hold
                        ' the claim designation.
                        zinssatz = 0
                        fokoBuchung.Zinsdatum = Nothing
                        If record.Length > 6 Then
                            fokoBuchung.Forderungsbezeichnung = DecodeSpecialChars(record(6).Trim().Replace(vbTab, " "))
                        End If
                    End If

                Case Else
                    fokoBuchung.Zinsdatum = Nothing
                    fokoBuchung.Forderungsbezeichnung = String.Empty
            End Select

            ' Field 4 is the booking text; a leading '*' carries the debtor index in the two
            ' following characters, which takes precedence over any index found in the fee
            ' details.
            If record.Length > 4 Then
                If record(4) Is Nothing Then record(4) = ""
                If record(4).StartsWith("*") Then
                    fokoBuchung.SchuldnerZuordnung = Utils.GetShortFromString(Mid(record(4), 2, 2))
                    schuldnerAusBuchungstext = fokoBuchung.SchuldnerZuordnung
                End If
                fokoBuchung.Buchungstext = DecodeSpecialChars((record(4)).Trim().Replace(vbTab, " "))
            End If

            ' Every booking except a text line gets the account's default text when the record
            ' gave none.
            If fokoBuchung.Buchungsart <> ZvTypes.BuchungsartEnum.Textzeile AndAlso
               String.IsNullOrEmpty(fokoBuchung.Buchungstext) Then
                fokoBuchung.Buchungstext = foko.GetDefaultBuchungstext(fokoBuchung)
            End If

            tempString = If(String.IsNullOrWhiteSpace(tempString), String.Empty, tempString.TrimEnd())

            ' The main-claim suffix from the old rate layout is added once; the InStr check
            ' prevents appending it twice.
            If (Not String.IsNullOrWhiteSpace(tempString)) AndAlso InStr(fokoBuchung.Buchungstext, tempString) = 0 Then fokoBuchung.Buchungstext += tempString

            ' A decoded workday moves the booking date to that workday via
            ' DateUtils.ErmittleWerktagsdatum. For workday 31 and a date in the first seven days
            ' of a month the start date is first moved back one month, so a date on day 5 is
            ' computed from the previous month.
            If werktag > 0 Then
                If fokoBuchung.Buchungsdatum.HasValue Then
                    Dim buchungsdatum As Date = fokoBuchung.Buchungsdatum.Value

                    If werktag = 31 AndAlso buchungsdatum.Day < 8 Then buchungsdatum = buchungsdatum.AddMonths(-1)
                    fokoBuchung.Buchungsdatum = DateUtils.ErmittleWerktagsdatum(werktag, buchungsdatum, True)
                End If
            End If


            ' For non-cancelled types 70 to 80 a cancellation date follows a single '#' in the
            ' type field; that part must read as a date, because CDate raises an exception
            ' otherwise. Any other count of '#' gives no cancellation date.
            If fokoBuchung.Storniert = False Then
                If RaMain.RABetween(fokoBuchung.Buchungsart, 70, 80) Then
                    Dim stornoDatum() As String = Split(record(2), "#")
                    If UBound(stornoDatum) = 1 Then
                        fokoBuchung.Stornodatum = CDate(stornoDatum(1))
                    Else
                        fokoBuchung.Stornodatum = Nothing
                    End If
                Else
                    fokoBuchung.Stornodatum = Nothing
                End If
            End If

            ' Guarded against Nothing because the fee parsing below calls Replace on the field.
            record(3) = If(record(3), "")
            Select Case fokoBuchung.Buchungsart
                ' Fee types: separators become blanks, the field is split at the first fee marker
                ' found, and the marker sets the calculation basis. A text containing " VV RVG"
                ' with a booking date on which RVG still applies counts as an RVG fee even without
                ' an RVG marker.
                Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenEvGebühr
                    record(3) = record(3).Replace("Ê", " ")
                    Dim vvGebuehrRvgHatAltformatGesetzt As Boolean = False
                    ' The flag is ByRef and set to True by any RVG marker; without any marker it
                    ' is derived from the booking date.
                    Dim Kosten() As String = SplitByGebührenkennung(fokoBuchung, record(3), vvGebuehrRvgHatAltformatGesetzt)

                    If vvGebuehrRvgHatAltformatGesetzt = False AndAlso InStr(fokoBuchung.Buchungstext, " VV RVG") > 0 Then
                        vvGebuehrRvgHatAltformatGesetzt = fokoBuchung.Buchungsdatum.HasValue AndAlso Forderungskonto.IsRvgStillAvailable(fokoBuchung.Buchungsdatum.Value)
                    End If

                    ' More than one part means details follow the amount; otherwise the booking
                    ' text serves as measure.
                    If UBound(Kosten) > 0 Then
                        SetGebührenDetails(fokoBuchung, schuldnerAusBuchungstext, Kosten)
                    Else
                        fokoBuchung.Maßnahme = fokoBuchung.Buchungstext
                    End If

                    ' An unknown basis is decided by the flag: RVG by booking date, otherwise
                    ' BRAGO. The flag is only True for an unknown basis when a booking date
                    ' exists, so reading its Value does not fail.
                    If fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt Then
                        If vvGebuehrRvgHatAltformatGesetzt Then
                            _logger.WarnFormat("Foko {0}, die Buchung wird als RVG-Buchung interpretiert: {1}", foko.ZvAktennummer.AsAnzeige, fokoBuchung.Buchungstext)
                            fokoBuchung.Berechnungsgrundlage = GetBerechnungsartByDate(fokoBuchung.Buchungsdatum.Value)
                        Else
                            fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                        End If
                    End If

                Case ZvTypes.BuchungsartEnum.FestgesetzteKosten
                    fokoBuchung.Maßnahme = fokoBuchung.Buchungstext
                ' Expense types use the cost layout of SetKostenDetails instead of the fee layout.
                Case ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.MerkpostenAuslagen
                    Dim geändertSichtbarMitVV1008IDFragment As Boolean = False
                    Dim kosten() As String = SplitByGebührenkennung(fokoBuchung, record(3), geändertSichtbarMitVV1008IDFragment)
                    If UBound(kosten) > 0 Then
                        SetKostenDetails(fokoBuchung, kosten)
                        If (fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt) Then
                            If geändertSichtbarMitVV1008IDFragment Then
                                _logger.WarnFormat("Foko {0}, die Buchung wird als RVG-Buchung interpretiert: {1}", foko.ZvAktennummer.AsAnzeige, fokoBuchung.Buchungstext)
                                fokoBuchung.Berechnungsgrundlage = GetBerechnungsartByDate(fokoBuchung.Buchungsdatum.Value)
                            Else
                                fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                            End If
                        End If
                    Else
                        geändertSichtbarMitVV1008IDFragment = False
                        fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt
                        fokoBuchung.Maßnahme = fokoBuchung.Buchungstext
                        ' Court-cost notices among expenses without fee details get the
                        ' dunning-court BRAGO basis; both words must appear in the text.
                        If (fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Auslagen OrElse fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenAuslagen) _
                           AndAlso (InStr(fokoBuchung.Buchungstext, "Ger.Kosten ") > 0 And InStr(fokoBuchung.Buchungstext, "bescheid") > 0) Then

                            fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührBrago
                        End If
                    End If
                ' zinsJunk still holds the interest text read for the main claim; an 'ð' or 'ï' in
                ' it carries cost details and fixes the basis to RVG or BRAGO.
                Case ZvTypes.BuchungsartEnum.Hauptforderung
                    Dim txt() As String = {}
                    If InStr(zinsJunk, "ð") > 0 Then
                        fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg
                        txt = Split(zinsJunk, "ð")
                        SetKostenDetails(fokoBuchung, txt)
                    ElseIf InStr(zinsJunk, "ï") > 0 Then
                        fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                        txt = Split(zinsJunk, "ï")
                        SetKostenDetails(fokoBuchung, txt)
                    End If
                ' Other costs start with all four Tzv values at 0, so only the RVG sub-values read
                ' in SetSonstigeKostenDetails can set them.
                Case ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten
                    ' sonstige Kosten ohne MWST, aber mit MwstAnteil in Auslagen
                    fokoBuchung.TzvBeGebühr = 0
                    fokoBuchung.TzvBeQuote = 0
                    fokoBuchung.TzvRaGebühr = 0
                    fokoBuchung.TzvRaQuote = 0
                    record(3) = record(3).Replace("Ê", " ")

                    Dim vvGebuehrRvgHatAnzeigeSichtbarkeitOhneKostenInfo As Boolean = False
                    ' Same marker split as for fees; the flag decides whether sArray(0) is read as
                    ' RVG sub-values.
                    Dim kosten() As String = SplitByGebührenkennung(fokoBuchung, record(3), vvGebuehrRvgHatAnzeigeSichtbarkeitOhneKostenInfo)

                    If UBound(kosten) > 0 Then
                        ' As for fees, " VV RVG" in the text with a suitable booking date switches
                        ' to RVG reading.
                        If vvGebuehrRvgHatAnzeigeSichtbarkeitOhneKostenInfo = False AndAlso InStr(fokoBuchung.Buchungstext, " VV RVG") > 0 Then
                            vvGebuehrRvgHatAnzeigeSichtbarkeitOhneKostenInfo = fokoBuchung.Buchungsdatum.HasValue AndAlso Forderungskonto.IsRvgStillAvailable(fokoBuchung.Buchungsdatum.Value)
                        End If
                        SetSonstigeKostenDetails(fokoBuchung, schuldnerAusBuchungstext, kosten, vvGebuehrRvgHatAnzeigeSichtbarkeitOhneKostenInfo)
                        If fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt Then
                            If vvGebuehrRvgHatAnzeigeSichtbarkeitOhneKostenInfo = True Then

                                _logger.WarnFormat("Foko {0}, die Buchung wird als RVG-Buchung interpretiert: {1}", foko.ZvAktennummer.AsAnzeige, fokoBuchung.Buchungstext)
                                fokoBuchung.Berechnungsgrundlage = GetBerechnungsartByDate(fokoBuchung.Buchungsdatum.Value)

                            Else
                                fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
                            End If
                        End If
                    Else
                        ' Without details the basis stays unknown and the booking text serves as
                        ' measure.
                        vvGebuehrRvgHatAnzeigeSichtbarkeitOhneKostenInfo = False
                        fokoBuchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unbekannt
                        fokoBuchung.Maßnahme = fokoBuchung.Buchungstext
                    End If
            End Select
        End If
        ' Negative amounts of the listed types are turned positive, both euro and DM, unless the
        ' booking is cancelled.
        If Not fokoBuchung.Storniert Then
            If fokoBuchung.Betrag < 0 Then
                Select Case fokoBuchung.Buchungsart
                    Case ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.VorgerichtlicheKosten, ZvTypes.BuchungsartEnum.MerkpostenAuslagen, ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.Hauptforderung
                        If fokoBuchung.Betrag < 0 Then
                            fokoBuchung.Betrag = -1 * fokoBuchung.Betrag
                        End If
                        If fokoBuchung.DmBetrag < 0 Then
                            fokoBuchung.DmBetrag = -1 * fokoBuchung.DmBetrag
                        End If
                End Select
            End If
        End If
        ' Interest values are written even when none were decoded, so such bookings carry rate 0,
        ' minimum 0 and maximum 1000.
        fokoBuchung.Mindestzins = minZinssatz
        fokoBuchung.Maximalzins = maxZinssatz
        fokoBuchung.Zinssatz = zinssatz

        ' Runs after all details are read, since fee and cost layouts can set SchuldnerZuordnung
        ' and the star in the text has to win over them.
        SetSchuldnerzuordnung(foko, fokoBuchung, schuldnerAusBuchungstext)

        fokoBuchung.Werktag = werktag
        fokoBuchung.Enddatum = verzinsungEndePKA
        fokoBuchung.Zinsart = zinsenSchuldnerZinsArt

        ' An invalid booking is logged with its raw fields and not added to the account.
        If Not fokoBuchung.IsValid() Then
            _logger.ErrorFormat("Foko {0}, die Buchung {1} ist ungültig und wird ignoriert.",
                                foko.ZvAktennummer.AsAnzeige,
                                fokoBuchung.ToString())
            LogRecord(record)
            Exit Sub
        End If

        ' Dated bookings go through InsertBuchung, undated ones are appended at the end.
        If Not fokoBuchung.Buchungsdatum Is Nothing Then
            foko.Buchungen.InsertBuchung(fokoBuchung)
        Else
            foko.Buchungen.Add(fokoBuchung)
        End If

    End Sub

    ''' <summary>
    ''' Creditor numbers come from field 2; a line without any positive number still yields one
    ''' creditor with address number 0.
    ''' </summary>
    Private Sub SetGlaeubiger(record() As String, foko As Forderungskonto)
        Dim numbers As Integer() = ReadAddressnumbers(record(2))

        If Not numbers.Any() Then
            ' no address number found, assign a zero address number
            SetGlaeubiger(foko, New Integer() {0})
        Else
            SetGlaeubiger(foko, numbers)
        End If
    End Sub

    ''' <summary>
    ''' Clears the list but not AnzahlGläubiger, which is raised once for each creditor added;
    ''' SetStuffFromRecord7 may replace the count later.
    ''' </summary>
    Private Sub SetGlaeubiger(foko As Forderungskonto, adressnummern As Integer())
        foko.Stammdaten.Gläubiger.Clear()

        ' At most MaxAdressen numbers are taken, eight under the old party handling; the rest are
        ' dropped.
        For Each adrNummer As Integer In adressnummern.Take(MaxAdressen)
            foko.Stammdaten.Gläubiger.AddNew(adrNummer, FokoBeteiligtenart.Glaeubiger)
            foko.Stammdaten.AnzahlGläubiger += 1
        Next

    End Sub

    ''' <summary>
    ''' Debtor numbers come from field 1; no positive number gives one debtor with address 0.
    ''' </summary>
    Private Sub SetSchuldner(record() As String, foko As Forderungskonto)
        Dim numbers As Integer() = ReadAddressnumbers(record(1))

        If Not numbers.Any Then
            SetSchuldner(foko, New Integer() {0})
        Else
            SetSchuldner(foko, numbers)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds debtors and their single-cost entries together and clears the rental object, so no
    ''' data from a previous read survives.
    ''' </summary>
    Private Sub SetSchuldner(foko As Forderungskonto, adressnummern As Integer())
        foko.Stammdaten.EinzelkostenSchuldner.Clear()
        foko.Stammdaten.Schuldner.Clear()
        foko.Stammdaten.Mietobjekt = Nothing

        ' der erste Einzelkostenschuldner hat die Idx 0, bevor irgendein schuldner
        ' hinzugefügt wurde.
        foko.Stammdaten.EinzelkostenSchuldner.Add(New ClsFokoEinzelkostenSchuldner)

        ' Each debtor adds one single-cost entry, so three debtors give four entries, index 0
        ' being the one added before the loop.
        For Each adressnummer As Integer In adressnummern.Take(MaxAdressen)
            foko.Stammdaten.Schuldner.AddNew(adressnummer, FokoBeteiligtenart.Schuldner)
            foko.Stammdaten.EinzelkostenSchuldner.Add(New ClsFokoEinzelkostenSchuldner)
        Next
    End Sub

    ''' <summary>
    ''' Fields 3 and 8 are joined with a line feed, decoded and split on line feeds, dropping empty
    ''' lines; line feeds inside either field also start new title lines, and two empty fields give
    ''' no title.
    ''' </summary>
    Private Sub SetTitel(record() As String, foko As Forderungskonto)
        foko.Stammdaten.Titel.Clear()

        Dim tempstring As String = (record(3)).Trim() & ControlChars.Lf & record(8).Trim()
        tempstring = DecodeSpecialChars(tempstring)
        foko.Stammdaten.Titel.AddRange(tempstring.Split(New String() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    ''' <summary>
    ''' Own claims are set when the debtor line ends in "*0" and the first creditor is the
    ''' configured representative or one of its representatives' IDs. The address is only loaded
    ''' when the direct number comparison fails; with no creditor the number is Nothing and the ID
    ''' check tests 0.
    ''' </summary>
    Private Sub SetEigeneAnsprueche(record() As String, foko As Forderungskonto)
        Dim zvMitGlaeubigerVertreter = (record(1).Trim().EndsWith("*0"))
        Dim erstervertreterAdernr = foko.Stammdaten.Gläubiger.ElementAtOrDefault(0)?.Adressnummer

        If zvMitGlaeubigerVertreter Then
            ' Wenn der Gläubiger auf dem Konto der erste Gläubiger ist und die ID des ZV eingetragen ist, so markieren.
            If erstervertreterAdernr = GlaeubigerBevollmaechtigterAdressNummer _
                OrElse GlaeubigerBevollmaechtigterAdresse.GetVertreterIds().Contains(erstervertreterAdernr.GetValueOrDefault()) Then

                foko.Stammdaten.EigeneAnsprüche = True
                Exit Sub
            End If

        End If

        foko.Stammdaten.EigeneAnsprüche = False
    End Sub

    ''' <summary>
    ''' Reads the boolean flags, PKA types, creditor count and additional designation, all from
    ''' field 7.
    ''' </summary>
    Private Sub SetStuffFromRecord7(record() As String, foko As Forderungskonto)
        Dim record7 As String = record(7)
        foko.Stammdaten.Verbraucherdarlehen = record7.Contains(_verbraucherdarlehenFlag)
        ' Inverted: the overpayment flag is set when the "#N" token is absent.
        foko.Stammdaten.ÜberzahlungNachBgb = Not record7.Contains(_ueberzahlungNachBgbFlag)
        foko.Stammdaten.AnwaltVertrittSchuldner = record7.Contains(_anwaltVertrittSchuldnerFlag)
        foko.Stammdaten.Auslandsangelegenheit = record7.Contains(_auslandsangelegenheitenFlag)
        foko.Stammdaten.Gerichtskostenbefreiung = record7.Contains(_gerichtskostenbefreiungFlag)
        foko.Stammdaten.Gerichtsstandsvereinbarung = record7.Contains(_gerichtsstandsvereinbarungFlag)

        ' Sets only the PKA type here; address and designation come from fields 9 and 10 through
        ' FillPka.
        Dim pkaGlaeubigerMatch = _pkaGlaeubigerRegex.Match(record7)
        If pkaGlaeubigerMatch.Success Then foko.Stammdaten.PkaGläubiger.PkaTyp = GetPkaFromNumberString(pkaGlaeubigerMatch.Groups("index").Value)

        Dim pkaSchuldnerMatch = _pkaSchuldnerRegex.Match(record7)
        If pkaSchuldnerMatch.Success Then foko.Stammdaten.PkaSchuldner.PkaTyp = GetPkaFromNumberString(pkaSchuldnerMatch.Groups("index").Value)

        Dim anzahlAndBezMatch = _anzahlAndZusatzRegex.Match(record7)
        If anzahlAndBezMatch.Success Then
            Dim anzahlGläubiger As Integer = 0
            ' Tries the new count first, then the single-digit old one; only a positive count
            ' replaces the count from SetGlaeubiger.
            If Integer.TryParse(anzahlAndBezMatch.Groups("countNew").Value, anzahlGläubiger) _
                OrElse Integer.TryParse(anzahlAndBezMatch.Groups("countOld").Value, anzahlGläubiger) Then
                If anzahlGläubiger > 0 Then foko.Stammdaten.AnzahlGläubiger = anzahlGläubiger
            End If

            foko.Stammdaten.Zusatzbezeichnung = DecodeSpecialChars(anzahlAndBezMatch.Groups("bez").Value)
        End If

        ' An empty designation is stored as a single blank.
        If String.IsNullOrEmpty(foko.Stammdaten.Zusatzbezeichnung) Then
            foko.Stammdaten.Zusatzbezeichnung = " "
        End If
    End Sub

    ''' <summary>
    ''' Text that is not a number, or a number not defined in PkaEnum, gives OhnePKA.
    ''' </summary>
    Private Function GetPkaFromNumberString(value As String) As ZvTypes.PkaEnum
        Dim pkaNumber As Integer
        Dim pka As ZvTypes.PkaEnum

        If Integer.TryParse(value, pkaNumber) _
            AndAlso [Enum].IsDefined(GetType(ZvTypes.PkaEnum), pkaNumber) Then
            pka = CType(pkaNumber, ZvTypes.PkaEnum)
        Else
            pka = ZvTypes.PkaEnum.OhnePKA
        End If

        Return pka
    End Function

    ''' <summary>
    ''' Stampsatzhauptforderung in foko einfügen.
    ''' </summary>
    ''' <param name="record"></param>
    ''' <param name="foko"></param>
    Private Sub AddStammdatenHauptforderung(record As String(), foko As Forderungskonto)

        ' Dots become commas so the German culture reads "150.00î" as "150,00", giving 150. The
        ' 'î' marker is removed for parsing and decides below whether the amount is in euro or DM.
        Dim hfBetragString As String = record(4).Replace(".", ",").Replace("î", "")
        Dim hfBetrag As Double = 0
        ' Amounts below about half a cent add no main claim at all.
        If Double.TryParse(hfBetragString, NumberStyles.Any, German, hfBetrag) AndAlso hfBetrag > 0.004999999999999 Then

            Dim fokoBuchung As New ClsFokoBuchung
            fokoBuchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung
            If record(4).Contains("î") Then
                fokoBuchung.EuroBuchung = True
                fokoBuchung.Betrag = hfBetrag
            Else
                fokoBuchung.EuroBuchung = False
                fokoBuchung.DmBetrag = hfBetrag
                fokoBuchung.Betrag = RaMain.RAdEuro_aus_DM(hfBetrag)
            End If

            ' The interest line runs first; the interest-start line afterwards may set the booking
            ' and interest date from its own date.
            HandleStammdatenhauptforderungZinsartzeile(record(5), fokoBuchung)
            HandleStammdatenhauptforderungZinsbeginnn(record(6), fokoBuchung)

            ' The first title line is the booking text. If it starts with two digits it is also
            ' the claim designation, and when no interest start gave a date, a date is taken from
            ' that line.
            If foko.Stammdaten.Titel.Any Then
                Dim intro As String = foko.Stammdaten.Titel(0)
                If Not String.IsNullOrEmpty(intro) AndAlso intro.Length > 2 Then
                    Dim dummy As Integer
                    If Integer.TryParse(intro.Substring(0, 2), dummy) Then
                        fokoBuchung.Forderungsbezeichnung = intro
                    End If

                    If Not fokoBuchung.Buchungsdatum.HasValue Then
                        fokoBuchung.Buchungsdatum = DateUtils.ExtractDateFromString(intro)
                    End If
                End If
                fokoBuchung.Buchungstext = intro
            Else
                ' Without titles the booking builds its own text.
                fokoBuchung.Buchungstext = fokoBuchung.CreateBuchungstext()
            End If
            foko.Buchungen.Add(fokoBuchung)
        End If
    End Sub

    ''' <summary>
    ''' "00.00.00" gives interest from the start, a parseable date gives interest from that date,
    ''' which also becomes the booking date; anything else, including a date that does not parse,
    ''' gives no interest.
    ''' </summary>
    Private Sub HandleStammdatenhauptforderungZinsbeginnn(hfZinsbeginnZeile As String, hf As ClsFokoBuchung)
        Dim zinsbeginn As Date = Nothing
        Dim zinsbeginnMatch = _zinsbeginnRegex.Match(hfZinsbeginnZeile)
        If zinsbeginnMatch.Groups("abMB").Success Then
            hf.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.AbMnBeginn
        ElseIf Date.TryParse(zinsbeginnMatch.Groups("abDatum").Value, zinsbeginn) Then
            hf.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.AbDatum
            hf.Buchungsdatum = zinsbeginn
            hf.Zinsdatum = zinsbeginn
        Else
            hf.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.Nicht
        End If
    End Sub

    ''' <summary>
    ''' A line the regex does not match leaves every group unsuccessful, so only the end date is
    ''' touched, being set to Nothing, and all other interest values keep their defaults.
    ''' </summary>
    Private Shared Sub HandleStammdatenhauptforderungZinsartzeile(hfZinszeile As String, hf As ClsFokoBuchung)
        Dim regexmatch = _hfZinszeileRegex.Match(hfZinszeile)

        Dim enddatum As Date = Nothing
        ' The end date is parsed with the current culture; an unparseable one clears it.
        If Date.TryParse(regexmatch.Groups("enddatum").Value, enddatum) Then
            hf.Enddatum = enddatum
        Else
            hf.Enddatum = Nothing
        End If

        Dim werktag As Byte = Nothing
        ' Workday is set only when it parses as a byte.
        If Byte.TryParse(regexmatch.Groups("werktagNr").Value, werktag) Then
            hf.Werktag = werktag
        End If

        ' Type, rate and limits are read only when a known interest type matched; a line caught by
        ' the junk branch sets none of them.
        If regexmatch.Groups("art").Success Then
            hf.Zinsart = regexmatch.Groups("art").Value
            Dim zinssatz As Double = 0
            ' Rates are parsed with English culture; a rate that fails to parse leaves Zinssatz
            ' unchanged.
            If Double.TryParse(regexmatch.Groups("satz").Value, NumberStyles.Any, English, zinssatz) Then
                hf.Zinssatz = zinssatz
            End If

            Dim wert As Double = 0
            ' '<' gives a minimum and leaves the maximum at 1000, '>' gives a maximum with minimum
            ' 0; "K5.5>9" yields type K, rate 5.5, minimum 0 and maximum 9.
            If Double.TryParse(regexmatch.Groups("minmaxWert").Value, NumberStyles.Any, English, wert) AndAlso regexmatch.Groups("min").Success Then
                hf.Mindestzins = wert
                hf.Maximalzins = 1000.0
            ElseIf Double.TryParse(regexmatch.Groups("minmaxWert").Value, NumberStyles.Any, English, wert) AndAlso regexmatch.Groups("max").Success Then
                hf.Mindestzins = 0
                hf.Maximalzins = wert
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without the 'ð' prefix the currency fields keep their earlier values.
    ''' </summary>
    Private Sub SetWaehrung(record() As String, foko As Forderungskonto)
        Dim waehrungMatch = _waehrungRegex.Match(record(6))

        If waehrungMatch.Success Then
            foko.Stammdaten.Fremdwährungskonto = True
            foko.Stammdaten.Währung = waehrungMatch.Groups("waehrung").Value
        End If
    End Sub

    ''' <summary>
    ''' A match sets both address and designation; otherwise the whole text becomes the designation
    ''' and VertrittAdressnummer stays as it was.
    ''' </summary>
    Private Sub FillPka(pka As ClsFokoStammdaten.ParteiKraftAmtes, value As String)
        Dim pkaMatch As Match = _pkaRegex.Match(value)
        Dim pkaAdresse As Integer
        If pkaMatch.Success AndAlso Integer.TryParse(pkaMatch.Groups("nummer").Value, pkaAdresse) Then
            pka.VertrittAdressnummer = pkaAdresse
            pka.Bezeichnung = pkaMatch.Groups("bezeichnung").Value
        Else
            pka.Bezeichnung = value
        End If
    End Sub

    ''' <summary>
    ''' Lese die Adressnummern aus einer Schuldner/Gläubigerzeile.
    ''' </summary>
    ''' <param name="adrString">Eine Schuldner/Gläubigerzeile</param>
    Private Shared Function ReadAddressnumbers(adrString As String) As Integer()

        ' Collects every digit run, drops values that are zero or too large for Integer, and
        ' removes repeats while keeping first order: "3, 7 3 0 x12" gives 3, 7, 12. No numbers
        ' give an empty array, which the callers replace with a single 0.
        Dim regexAdrNummer As IEnumerable(Of Integer) = _justNumbersRegex.Matches(adrString).OfType(Of Match) _
                                                                         .Select(Function(x) As Integer
                                                                                     Dim nummer As Integer = 0
                                                                                     If Not Integer.TryParse(x.Value, nummer) Then Return -1
                                                                                     Return nummer
                                                                                 End Function) _
                                                                         .Where(Function(i) i > 0)

        Dim adressnummern As New List(Of Integer)

        For Each adressnummer As Integer In regexAdrNummer
            If Not adressnummern.Contains(adressnummer) Then adressnummern.Add(adressnummer)
        Next

        Return adressnummern.ToArray()
    End Function


    ''' <summary>
    ''' Konvertiert eine Textzeile zu einer EV-Gebühren Merkposten
    ''' Nur einsetzen wenn alte foko übernommen werden
    ''' </summary>
    ''' <param name="textzeile">fokobuchung Text</param>
    ''' <param name="foko">Forderungskonto</param>
    ''' <returns></returns>
    Private Function ConvertTextzeileToMerkposten(textzeile As ClsFokoBuchung, foko As Forderungskonto) As ClsFokoBuchung
        ' Works on a clone, so the text line given in is left unchanged; if date or amount cannot
        ' be read, the clone is returned still as a text line.
        Dim fokobuchung As ClsFokoBuchung = DirectCast(textzeile.Clone(), ClsFokoBuchung)

        ' The amount is the first word of the text from character 47 on; the date is the first
        ' eight characters.
        Dim rest As String = Trim(Mid(textzeile.Buchungstext, 47))

        If (rest.Length > 0) AndAlso rest.Contains(" ") Then
            Dim dateText As String = textzeile.Buchungstext.Substring(0, 8)

            If (IsDate(dateText)) Then
                fokobuchung.Buchungsdatum = CDate(dateText)

                Dim betrag As Double = Utils.ConvertStrToVal(Split(rest, " ")(0))

                ' Amounts from half a cent on become a memo EV fee, in euro when dated on or after
                ' RecordConverterCore.EuroDatum, otherwise converted from DM.
                If (betrag > 0.004999999999999) Then
                    fokobuchung.EuroBuchung = (fokobuchung.Buchungsdatum.Value >= RecordConverterCore.EuroDatum)
                    If fokobuchung.EuroBuchung Then
                        fokobuchung.DmBetrag = 0
                        fokobuchung.Betrag = betrag
                    Else
                        fokobuchung.DmBetrag = betrag
                        fokobuchung.Betrag = RaMain.RAdEuro_aus_DM(betrag)
                    End If

                    fokobuchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenEvGebühr
                    fokobuchung.Buchungstext = foko.GetDefaultBuchungstext(fokobuchung)

                    Return fokobuchung
                End If
            End If
        End If

        Return fokobuchung
    End Function

    ''' <summary>
    ''' 'î' marks euro and is removed from the caller's field through ByRef. The listed fee markers
    ''' also mean euro but stay in the field, because the fee split later needs them. Fixed costs
    ''' without a marker count as euro when dated after RecordConverterCore.RamDmEndeDatum.
    ''' </summary>
    Private Sub SetEurobuchung(buchung As ClsFokoBuchung, ByRef record3 As String)
        buchung.EuroBuchung = (InStr(record3, "î") > 0)

        If buchung.EuroBuchung Then
            record3 = record3.Replace("î", "")
            Exit Sub
        End If
        If InStr(record3, "ð") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub

        End If

        If InStr(record3, "ó") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub

        End If

        If InStr(record3, "ô") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub

        End If

        If InStr(record3, "õ") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub

        End If

        If InStr(record3, "÷") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub

        End If

        If InStr(record3, "ø") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub

        End If

        If InStr(record3, "ù") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub
        End If

        If InStr(record3, "ú") > 0 Then
            buchung.EuroBuchung = True
            Exit Sub

        End If

        ' Reached only when no marker was found; bookings of other types stay DM.
        If buchung.Buchungsart = ZvTypes.BuchungsartEnum.FestgesetzteKosten Then

            If Not buchung.Buchungsdatum Is Nothing Then
                If buchung.Buchungsdatum > RecordConverterCore.RamDmEndeDatum Then
                    buchung.EuroBuchung = True
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Markers are tested in a fixed order and the first one found decides; text without any of
    ''' them gives Unbekannt.
    ''' </summary>
    Private Function GetGebuehrenkennung(item As String) As ZvTypes.BerechnungsartEnum
        If (InStr(item, "é") > 0) Then
            Return ZvTypes.BerechnungsartEnum.MahngebührBrago
        ElseIf (InStr(item, "ê") > 0) Then
            Return ZvTypes.BerechnungsartEnum.MbGebührBrago
        ElseIf (InStr(item, "ë") > 0) Then
            Return ZvTypes.BerechnungsartEnum.VbGebührBrago
        ElseIf (InStr(item, "ï") > 0) Then
            Return ZvTypes.BerechnungsartEnum.RaGebührBrago

        ElseIf (InStr(item, "ð") > 0) Then
            Return ZvTypes.BerechnungsartEnum.RaGebührRvg
        ElseIf (InStr(item, "ó") > 0) Then
            Return ZvTypes.BerechnungsartEnum.MahngebührRvg
        ElseIf (InStr(item, "ô") > 0) Then
            Return ZvTypes.BerechnungsartEnum.MbGebührRvg
        ElseIf (InStr(item, "õ") > 0) Then
            Return ZvTypes.BerechnungsartEnum.VbGebührRvg

        ElseIf (InStr(item, "÷") > 0) Then
            Return ZvTypes.BerechnungsartEnum.RaGebührRvg2013
        ElseIf (InStr(item, "ø") > 0) Then
            Return ZvTypes.BerechnungsartEnum.MahngebührRvg2013
        ElseIf (InStr(item, "ù") > 0) Then
            Return ZvTypes.BerechnungsartEnum.MbGebührRvg2013
        ElseIf (InStr(item, "ú") > 0) Then
            Return ZvTypes.BerechnungsartEnum.VbGebührRvg2013

        End If

        Return ZvTypes.BerechnungsartEnum.Unbekannt
    End Function

    ''' <summary>
    ''' Field 5 sets the interest start: a date means from that date, "00.00.00" from the start,
    ''' "44.44.44" interest-free, anything else from the booking date. The special codes leave
    ''' Zinsdatum at Nothing.
    ''' </summary>
    Private Sub SetZinsdatumUndForderungsbezeichnung(buchung As ClsFokoBuchung, record As String())

        buchung.Zinsdatum = Nothing

        If record.Length > 6 Then
            Dim zinsdatum As Date
            If Date.TryParse(record(5), zinsdatum) Then
                buchung.Zinsdatum = zinsdatum
                buchung.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.AbDatum
            ElseIf record(5) = "00.00.00" Then
                buchung.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.AbMnBeginn
            ElseIf record(5) = "44.44.44" Then
                buchung.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.zinsfrei
            Else
                buchung.Zinsdatum = buchung.Buchungsdatum
                buchung.Zinsbeginn = Selvolio.ZV.Core.Zinsbeginn.AbDatum
            End If

            ' Field 6 may be Nothing here; it is replaced by an empty string so Trim does not
            ' fail.
            record(6) = If(record(6), "")
            buchung.Forderungsbezeichnung = DecodeSpecialChars(record(6).Trim().Replace(vbTab, " "))
        Else
            buchung.Forderungsbezeichnung = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Splits field 3 at the first fee marker found in this order and sets the matching calculation
    ''' basis. Part 0 is the amount text, parts from 1 on the details read by the detail methods.
    ''' </summary>
    Private Function SplitByGebührenkennung(buchung As ClsFokoBuchung, record3 As String, ByRef rvgkosten As Boolean) As String()
        ' Without a marker the empty array is returned, so callers see UBound -1 and take their
        ' no-details path.
        Dim kosten As String() = New String() {}

        ' BRAGO markers leave rvgkosten untouched; the callers pass False in, so it stays False
        ' for them.
        If (InStr(record3, "é") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührBrago
            kosten = Split(record3, "é")
        ElseIf (InStr(record3, "ê") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührBrago
            kosten = Split(record3, "ê")
        ElseIf (InStr(record3, "ë") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührBrago
            kosten = Split(record3, "ë")
        ElseIf (InStr(record3, "ï") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührBrago
            kosten = Split(record3, "ï")
        ElseIf (InStr(record3, "ð") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg
            kosten = Split(record3, "ð")
            rvgkosten = True
        ElseIf (InStr(record3, "ó") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührRvg
            kosten = Split(record3, "ó")
            rvgkosten = True
        ElseIf (InStr(record3, "ô") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührRvg
            kosten = Split(record3, "ô")
            rvgkosten = True
        ElseIf (InStr(record3, "õ") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührRvg
            kosten = Split(record3, "õ")
            rvgkosten = True
        ElseIf (InStr(record3, "÷") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg2013
            kosten = Split(record3, "÷")
            rvgkosten = True
        ElseIf (InStr(record3, "ø") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührRvg2013
            kosten = Split(record3, "ø")
            rvgkosten = True
        ElseIf (InStr(record3, "ù") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührRvg2013
            kosten = Split(record3, "ù")
            rvgkosten = True
        ElseIf (InStr(record3, "ú") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührRvg2013
            kosten = Split(record3, "ú")
            rvgkosten = True
        ElseIf (InStr(record3, "å") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MahngebührRvg2021
            kosten = Split(record3, "å")
            rvgkosten = True
        ElseIf (InStr(record3, "æ") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.MbGebührRvg2021
            kosten = Split(record3, "æ")
            rvgkosten = True
        ElseIf (InStr(record3, "ç") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.VbGebührRvg2021
            kosten = Split(record3, "ç")
            rvgkosten = True
        ElseIf (InStr(record3, "è") > 0) Then
            buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.RaGebührRvg2021
            kosten = Split(record3, "è")
            rvgkosten = True
        Else
            ' Without a marker the RVG flag comes from whether RVG still applies on the booking
            ' date; without a booking date it is False.
            rvgkosten = (buchung.Buchungsdatum.HasValue AndAlso
                                                Forderungskonto.IsRvgStillAvailable(buchung.Buchungsdatum.Value))
        End If

        Return kosten
    End Function

    ''' <summary>
    ''' The number of parts selects the layout: three or four parts give the booked-in-account flag
    ''' and the invoice number, eight or more the full fee layout. Two, three, six or seven parts
    ''' after the amount are not read.
    ''' </summary>
    Private Sub SetGebührenDetails(buchung As ClsFokoBuchung, schuldnerAusBuchungstext As Integer, sArray As String())
        ' Starts at 1 because part 0 is the amount text.
        For idx As Integer = 1 To UBound(sArray)
            ' Layouts with three and four parts read the same two fields.
            If UBound(sArray) = 3 Then  ' bis einschließlich 5.02
                Select Case idx
                    Case 1 'Buchungskennung (aktenkontogebucht)
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 2
                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            ElseIf UBound(sArray) = 4 Then  'ab 5.03
                Select Case idx
                    Case 1 'Buchungskennung (aktenkontogebucht)
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 2
                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            ElseIf UBound(sArray) >= 7 Then 'ab 5.51.273
                ' In the long layout several parts set two properties from the same text, e.g.
                ' part 5 sets both the measure and TzvBeGebühr, part 6 both the debtor index and
                ' TzvBeQuote.
                Select Case idx
                    Case 1
                        buchung.Gegenstandswert = Utils.ConvertStrToVal(sArray(idx))
                    Case 2
                        buchung.Zehntelsatz = Utils.ConvertStrToVal(sArray(idx))
                    Case 3
                        buchung.Auslagen = Utils.ConvertStrToVal(sArray(idx))
                    Case 4
                        buchung.Mehrwertsteuer = Utils.ConvertStrToVal(sArray(idx))
                    Case 5
                        ' Measure is trimmed text, while TzvBeGebühr is the numeric value of the
                        ' same part.
                        buchung.Maßnahme = Trim(sArray(idx))
                        buchung.TzvBeGebühr = Utils.ConvertStrToVal(sArray(idx))
                    ' A debtor index is taken from the details only when the booking text did not
                    ' carry one with a star.
                    Case 6
                        If (schuldnerAusBuchungstext = 0) Then
                            buchung.SchuldnerZuordnung = CShort(Utils.ConvertStrToVal(sArray(idx)))
                        End If
                        buchung.TzvBeQuote = Utils.ConvertStrToVal(sArray(idx))
                    Case 7
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                        buchung.TzvRaGebühr = Utils.ConvertStrToVal(sArray(idx))
                    Case 8
                        ' With more than nine parts, part 8 is an RA quote and resets the debtor
                        ' index and booked flag; with exactly nine it is the invoice number.
                        If (UBound(sArray) > 8) Then ' 5.54.149
                            If (schuldnerAusBuchungstext = 0) Then
                                buchung.SchuldnerZuordnung = 0
                            End If
                            buchung.GebuchtInAktenkonto = False
                            buchung.TzvRaQuote = Utils.ConvertStrToVal(sArray(idx))
                        Else
                            If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                                Continue For
                            End If
                            buchung.Rechnungsnummer = sArray(idx)
                        End If
                    Case 9
                        buchung.Maßnahme = Trim(sArray(idx))
                    Case 10
                        If (schuldnerAusBuchungstext = 0) Then
                            buchung.SchuldnerZuordnung = CShort(Utils.ConvertStrToVal(sArray(idx)))
                        End If
                    Case 11
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 12
                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            End If
        Next idx
    End Sub

    ''' <summary>
    ''' Tests the fee schedules from newest to oldest and returns the first that applies on the
    ''' date; if none applies, RaGebührRvg2013 is returned.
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
        End If

        Return ZvTypes.BerechnungsartEnum.RaGebührRvg2013
    End Function

    ''' <summary>
    ''' Same part counts as SetGebührenDetails but with the cost layout, in which Tzv values and
    ''' amounts alternate in a different order; part 0 is skipped.
    ''' </summary>
    Private Sub SetKostenDetails(buchung As ClsFokoBuchung, sArray As String())
        For idx As Integer = 1 To UBound(sArray)
            If UBound(sArray) = 3 Then  ' bis einschließlich 5.02
                Select Case idx
                    Case 1 'Buchungskennung (aktenkontogebucht)
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 2
                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            ElseIf UBound(sArray) = 4 Then  ' ab 5.03
                Select Case idx
                    Case 1 'Buchungskennung (aktenkontogebucht)
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 2

                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            ElseIf UBound(sArray) >= 7 Then
                ' Eight or more parts: part 8 is the booked flag and part 9 the invoice number,
                ' which is skipped when it reads as 0.
                Select Case idx
                    Case 1
                        buchung.TzvBeGebühr = Utils.ConvertStrToVal(sArray(idx))
                    Case 2
                        buchung.Gegenstandswert = Utils.ConvertStrToVal(sArray(idx))
                    Case 3
                        buchung.TzvBeQuote = Utils.ConvertStrToVal(sArray(idx))
                    Case 4
                        buchung.Auslagen = Utils.ConvertStrToVal(sArray(idx))
                    Case 5
                        buchung.TzvRaGebühr = Utils.ConvertStrToVal(sArray(idx))
                    Case 6
                        buchung.TzvRaQuote = Utils.ConvertStrToVal(sArray(idx))
                    Case 7
                        buchung.Zehntelsatz = Utils.ConvertStrToVal(sArray(idx))
                    Case 8
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 9
                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' RVG values come from part 0, split at ChrW(1), but only when that split gives exactly four
    ''' pieces; the first piece is not read.
    ''' </summary>
    Private Sub SetSonstigeKostenDetails(buchung As ClsFokoBuchung, schuldnerAusBuchungstext As Integer, sArray As String(), rvgKosten As Boolean)
        If rvgKosten Then
            Dim rvgWerte() As String = Split(sArray(0), ChrW(1))
            If UBound(rvgWerte) = 3 Then
                buchung.TzvRaGebühr = Utils.ConvertStrToVal(rvgWerte(1))
                buchung.TzvRaQuote = Utils.ConvertStrToVal(rvgWerte(2))
                buchung.TzvBeQuote = Utils.ConvertStrToVal(rvgWerte(3))
            End If
        End If

        ' Three parts: an empty part 2 means flag and invoice number; otherwise, without a starred
        ' debtor, part 1 is the debtor index. Seven parts use the full layout without debtor,
        ' every other count the full layout with one.
        For idx As Integer = 1 To UBound(sArray)
            If UBound(sArray) = 3 Then
                ' With a starred debtor and a non-empty part 2 none of the three parts is read.
                If Len(sArray(2)) = 0 Then
                    Select Case idx
                        Case 1 'Buchungskennung (aktenkontogebucht)
                            buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                        Case 2
                            If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                                Continue For
                            End If
                            buchung.Rechnungsnummer = sArray(idx)
                    End Select
                ElseIf schuldnerAusBuchungstext = 0 Then
                    ' Reached only when the booking text gave no debtor, so part 1 can be taken as
                    ' debtor index.
                    Select Case idx
                        Case 1
                            buchung.SchuldnerZuordnung = CShort(Utils.ConvertStrToVal(sArray(idx)))
                        Case 2
                            buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                        Case 3
                            If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                                Continue For
                            End If
                            buchung.Rechnungsnummer = sArray(idx)
                    End Select
                End If
            ElseIf UBound(sArray) = 7 Then
                ' Exactly seven parts: parts 6 and 7 are the booked flag and invoice number, with
                ' no debtor part.
                Select Case idx
                    Case 1
                        buchung.Gegenstandswert = Utils.ConvertStrToVal(sArray(idx))
                    Case 2
                        buchung.Zehntelsatz = Utils.ConvertStrToVal(sArray(idx))
                    Case 3
                        buchung.Auslagen = Utils.ConvertStrToVal(sArray(idx))
                    Case 4
                        buchung.Mehrwertsteuer = Utils.ConvertStrToVal(sArray(idx))
                    Case 5
                        buchung.Maßnahme = Trim(sArray(idx))
                    Case 6
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 7
                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            Else
                ' Any other count, including one or two parts, is read with this layout, with part
                ' 6 as debtor index.
                Select Case idx
                    Case 1
                        buchung.Gegenstandswert = Utils.ConvertStrToVal(sArray(idx))
                    Case 2
                        buchung.Zehntelsatz = Utils.ConvertStrToVal(sArray(idx))
                    Case 3
                        buchung.Auslagen = Utils.ConvertStrToVal(sArray(idx))
                    Case 4
                        buchung.Mehrwertsteuer = Utils.ConvertStrToVal(sArray(idx))
                    Case 5
                        buchung.Maßnahme = Trim(sArray(idx))
                    Case 6
                        If (schuldnerAusBuchungstext = 0) Then
                            buchung.SchuldnerZuordnung = CShort(Utils.ConvertStrToVal(sArray(idx)))
                        End If
                    Case 7
                        buchung.GebuchtInAktenkonto = (Utils.ConvertStrToVal(sArray(idx)) <> 0)
                    Case 8
                        If (Utils.ConvertStrToVal(sArray(idx)) = 0) Then
                            Continue For
                        End If
                        buchung.Rechnungsnummer = sArray(idx)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' A star index from the text wins. An index from the details is kept only if the trimmed text
    ''' starts with "*" and that index, otherwise it is cleared. A kept index is removed again
    ''' together with its "*n " prefix when the account has one debtor or fewer debtors than the
    ''' index; "*2 Miete" with one debtor becomes "Miete" and index 0.
    ''' </summary>
    Private Sub SetSchuldnerzuordnung(foko As Forderungskonto, buchung As ClsFokoBuchung, schuldnerAusBuchungstext As Integer)

        If schuldnerAusBuchungstext > 0 Then
            buchung.SchuldnerZuordnung = schuldnerAusBuchungstext
        ElseIf buchung.SchuldnerZuordnung > 0 Then
            ' The check compares prefixes only, so index 1 also passes for a text starting with
            ' "*12".
            If Not LTrim(buchung.Buchungstext).StartsWith("*" & buchung.SchuldnerZuordnung) Then
                buchung.SchuldnerZuordnung = 0
            End If
        Else
            buchung.SchuldnerZuordnung = 0
        End If

        If (buchung.SchuldnerZuordnung > 0) Then
            Dim anzahlSchuldner = foko.Stammdaten.Schuldner.Count

            If anzahlSchuldner = 1 Then ' Wenn nur ein Schuldner da ist, die Sternchen raus
                buchung.Buchungstext = buchung.Buchungstext.Replace("*" & buchung.SchuldnerZuordnung & " ", String.Empty)
                buchung.Maßnahme = buchung.Maßnahme.Replace("*" & buchung.SchuldnerZuordnung & " ", String.Empty)
                buchung.SchuldnerZuordnung = 0
            ElseIf buchung.SchuldnerZuordnung > foko.Stammdaten.Schuldner.Count Then
                buchung.Buchungstext = buchung.Buchungstext.Replace("*" & buchung.SchuldnerZuordnung & " ", String.Empty)
                buchung.Maßnahme = buchung.Maßnahme.Replace("*" & buchung.SchuldnerZuordnung & " ", String.Empty)
                buchung.SchuldnerZuordnung = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes every raw field at debug level, so a dropped record can be traced from the log.
    ''' </summary>
    Private Sub LogRecord(record() As String)
        For Each line As String In record
            _logger.Debug(line)
        Next
    End Sub

    ''' <summary>
    ''' Only the two replacements are done: ChrW(&amp;H15) becomes '§' and 'Ç' becomes '€'.
    ''' </summary>
    Private Function DecodeSpecialChars(value As String) As String
        Return value.Replace(ChrW(&H15), "§").Replace("Ç", "€")
    End Function

End Class
End Namespace
