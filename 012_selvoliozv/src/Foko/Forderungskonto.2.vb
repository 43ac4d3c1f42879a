' Builds, resets, copies and validates a Forderungskonto, and offers lookups and default texts
' over its bookings. Every constructor ends up in the Friend settings constructor, which sets up
' the calculators and caches display flags from ZvSettings. The public constructors then call
' Init, which binds the ZvAktennummer, optionally loads the Akte, and resets Stammdaten, Buchungen
' and the calculation state through Clear. Assign and Clone reuse Init, so a copy starts from that
' reset state before it takes over the source's Id, Akte, Stammdaten and Buchungen. Validation
' combines a Ringvertretung check on each party address with a check that each address loads. The
' remaining methods walk the Buchungen list forward or backward to convert fee bookings into
' Merkposten, filter Nebenforderungen, and find the last VB booking or the next payment.
Option Explicit On
Option Strict On

Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Extensions

Namespace Foko
Partial Public Class Forderungskonto
    Implements ICloneable

    ''' <summary>
    ''' Base constructor shared by all others. It does not call Init, so _anrechnungsInfo and
    ''' _buchungen stay Nothing until Init or Assign runs. Most ZvSettings values are read once here
    ''' into fields, so later changes to the settings object do not reach an existing instance.
    ''' </summary>
    Friend Sub New(zvSettings As Selvolio.ZV.Settings.ZvSettings, mahnverfahrenSettings As Selvolio.ZV.Settings.Mahnverfahren.MahnverfahrenSettings)
        _MahnverfahrenSettings = mahnverfahrenSettings
        _ZvSettings = zvSettings

        Id = 0
        _raMain = galvolin.common.ramain.RARuntime.Instance
        _config = Configuration.Instance
        ' The interest calculator is configured once from two settings: whether February counts as
        ' 30 days, and whether an extra interest day is added. Later setting changes need a new
        ' instance.
        _zinsrechner = math.Factory.GetZinsberechnerSelvoLio(_ZvSettings.Values.FokoZinsenFebruar30Tage, _ZvSettings.Values.FokoZinstagZusaetzlich)
        _runder = math.Factory.GetRundungsrechner
        _sachstaende = New List(Of Sachstand)
        _anrechnungsInfo = Nothing
        _akte = Nothing
        _ZvAktennummer = Nothing
        _summe = New ClsFokoSumme
        _stammdaten = New ClsFokoStammdaten
        _buchungen = Nothing
        ' Dynamic interest claims, Hf rates and costs each get their own collection. The six
        ' period collections that follow are filled elsewhere; Clear and Assign empty all nine
        ' together.
        _dynamischeZinsforderungen = New ColFokoHfSatz
        _hfSätze = New ColFokoHfSatz
        _kosten = New ColFokoHfSatz
        _hfTäglich = New ColFokoHfSatz
        _hfWöchentlich = New ColFokoHfSatz
        _hfMonatlich = New ColFokoHfSatz
        _hfVierteljährlich = New ColFokoHfSatz
        _hfHalbjährlich = New ColFokoHfSatz
        _hfJährlich = New ColFokoHfSatz
        _letztesBuchungsdatum = Nothing
        _berechnungsdatum = Nothing
        ' The three Katalognummer lists are fetched once per instance and kept for the whole
        ' lifetime of the account.
        Dim fknManager As New KatalognummerManager
        _katalognummernWohnraumMiete = fknManager.GetKatalognummernWohnraummiete
        _katalognummernGewerbeMiete = fknManager.GetKatalognummernGewerbemiete
        _katalognummernUnterhalt = fknManager.GetKatalognummernUnterhalt
        _SollstellungMonatlich = _ZvSettings.Values.FokoAusweisSollstellungLaufenderForderungen
        _GegenstandswertAusweisen = _ZvSettings.Values.FokoAusweisGegenstandswerteZuRaGebuehren
        ' Each Rubrum flag is True only if the FokoRubrumEintraege setting contains the matching
        ' RubrumEintraege entry.
        _ErsteAdresszeileUebernehmen = _ZvSettings.Values.FokoRubrumEintraege.Contains(RubrumEintraege.SchuldnerErsteAdresszeile)
        _Tageszinsausweisen = _ZvSettings.Values.FokoAusweisTageszinsen
        _KumulierteBetraegeAnzeigen = _ZvSettings.Values.FokoAusweisKumulierteBetraege
        _ZinsberechnungVorGutschrift = _ZvSettings.Values.FokoAusweisZinsberechnungVorGutschriften
        _ZinsberechnungZeilenweiseAusweisen = _ZvSettings.Values.FokoAusweisZinsberechnungZeilenweise
        _ZahlungsverrechnungZeilenweiseAusweisen = _ZvSettings.Values.FokoAusweisZahlungsverrechnungZeilenweise
        _AktuelleBetraegeInSummery = _ZvSettings.Values.FokoAusweisAktuelleBetraege
        ' If FokoRubrumDarstellungHf has no value, both this flag and the next are False. At most
        ' one of the pair can be True.
        _DarstellungHfNebeneinander = _ZvSettings.Values.FokoRubrumDarstellungHf.HasValue AndAlso _ZvSettings.Values.FokoRubrumDarstellungHf.Value = Anordnung.Nebeneinander
        _DarstellungHfUntereinander = _ZvSettings.Values.FokoRubrumDarstellungHf.HasValue AndAlso _ZvSettings.Values.FokoRubrumDarstellungHf.Value = Anordnung.Untereinander
        ' Same pattern for payments: with no Zahlungsdarstellung set, neither Einzel nor Kumuliert
        ' is selected.
        _ZahlungRubrumEinzel = _ZvSettings.Values.FokoRubrumDarstellungZahlung.HasValue AndAlso _ZvSettings.Values.FokoRubrumDarstellungZahlung.Value = Zahlungsdarstellung.Einzeln
        _ZahlungRubrumKumuliert = _ZvSettings.Values.FokoRubrumDarstellungZahlung.HasValue AndAlso _ZvSettings.Values.FokoRubrumDarstellungZahlung.Value = Zahlungsdarstellung.Kumuliert
        KostenGetrennt = _ZvSettings.Values.FokoAusweisUnverzinslicheKostenGesondert
        _BankSchuldner = _ZvSettings.Values.FokoRubrumEintraege.Contains(RubrumEintraege.SchuldnerBank)
        _GeburtsdatumSchuldner = _ZvSettings.Values.FokoRubrumEintraege.Contains(RubrumEintraege.SchuldnerGeburtsdatum)
        _GeburtsNameOrtSchuldner = _ZvSettings.Values.FokoRubrumEintraege.Contains(RubrumEintraege.SchuldnerGeburtsnameOrt)
        _TelefonSchuldner = _ZvSettings.Values.FokoRubrumEintraege.Contains(RubrumEintraege.SchuldnerTelefon)
        _EMailDesSchuldners = _ZvSettings.Values.FokoRubrumEintraege.Contains(RubrumEintraege.SchuldnerEMail)
        _TelefonBevollmächtigter = _ZvSettings.Values.FokoRubrumEintraege.Contains(RubrumEintraege.SchuldnerTelefonBevollmaechtigter)
    End Sub

    ''' <summary>
    ''' Parses the string with ZvAktennummer.GetFromFileControlFormat and continues with the default
    ''' settings from LibFactory, loading the Akte.
    ''' </summary>
    Public Sub New(zvAktennummerString As String)
        Me.New(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString))
    End Sub

    Public Sub New(zvAktennummer As ZvAktennummer)
        Me.New(zvAktennummer, Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings, Selvolio.ZV.Settings.Factory.LibFactory.GetMahnverfahrenSettings)
    End Sub

    ''' <summary>
    ''' Uses the given settings and passes True to Init, so the Akte is loaded through
    ''' AktenUtils.LoadAkte with the current AktenLesart.
    ''' </summary>
    Public Sub New(zvAktennummerString As String, zvSettings As Selvolio.ZV.Settings.ZvSettings, mahnverfahrenSettings As Selvolio.ZV.Settings.Mahnverfahren.MahnverfahrenSettings)
        Me.New(zvSettings, mahnverfahrenSettings)
        Init(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), True)
    End Sub

    Public Sub New(zvAktennummer As ZvAktennummer, zvSettings As Selvolio.ZV.Settings.ZvSettings, mahnverfahrenSettings As Selvolio.ZV.Settings.Mahnverfahren.MahnverfahrenSettings)
        Me.New(zvSettings, mahnverfahrenSettings)
        Init(zvAktennummer, True)
    End Sub

    Public Sub New(zvAktennummer As ZvAktennummer, loadBeteiligteFromAkte As Boolean)
        Me.New(zvAktennummer, loadBeteiligteFromAkte, Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings, Selvolio.ZV.Settings.Factory.LibFactory.GetMahnverfahrenSettings)
    End Sub

    ''' <summary>
    ''' Init runs with ladeAkte False, so no Akte is loaded there. If loadBeteiligteFromAkte is set,
    ''' the Akte property must yield a record whose sAktennummer equals zvAktennummer.AsAktennummer;
    ''' otherwise InvalidOperationException is thrown. On success the parties are taken from that
    ''' Akte into Stammdaten.
    ''' </summary>
    Public Sub New(zvAktennummer As ZvAktennummer, loadBeteiligteFromAkte As Boolean, zvSettings As Selvolio.ZV.Settings.ZvSettings, mahnverfahrenSettings As Selvolio.ZV.Settings.Mahnverfahren.MahnverfahrenSettings)
        Me.New(zvSettings, mahnverfahrenSettings)
        ' The null check comes after the base constructor but before Init, which would otherwise
        ' dereference the number.
        If Nothing Is zvAktennummer Then
            Throw New ArgumentNullException("zvAktennummer")
        End If
        Init(zvAktennummer, False)
        If loadBeteiligteFromAkte Then
            If String.IsNullOrWhiteSpace(Akte?.sAktennummer) OrElse Not String.Equals(Akte?.sAktennummer, zvAktennummer.AsAktennummer) Then
                Throw New InvalidOperationException($"Die Akte {zvAktennummer.AsAktennummer} existiert nicht.")
            End If
            Me.Stammdaten.Assign(Akte, True)
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the instance to a new ZvAktennummer and resets it. _anrechnungsInfo must exist
    ''' before _buchungen is created, because ColFokoBuchungen receives it. Clear at the end also
    ''' calls _anrechnungsInfo.Clear, which needs the object to exist. On repeated calls the
    ''' existing objects are cleared rather than replaced, so outside references to them stay valid.
    ''' </summary>
    Friend Sub Init(zvAktennummer As ZvAktennummer, ladeAkte As Boolean)
        _ZvAktennummer = zvAktennummer
        _akte = If(ladeAkte, AktenUtils.LoadAkte(_ZvAktennummer.Aktennummer, AktenLesart), Nothing)
        Id = 0
        _stammdaten.Clear()
        ' Stammdaten is cleared first and then gets the file number assigned. Parties are added
        ' only later, by Assign(akte) or the constructor.
        _stammdaten.Assign(_ZvAktennummer)
        If Nothing Is _anrechnungsInfo Then
            _anrechnungsInfo = New ClsStorno
        Else
            _anrechnungsInfo.Clear()
        End If
        If Nothing Is _buchungen Then
            _buchungen = New ColFokoBuchungen(_anrechnungsInfo)
        Else
            _buchungen.Clear()
        End If

        Clear()
    End Sub

    ''' <summary>
    ''' Resets all derived calculation state: Hf collections, sums, counters, interest range, Storno
    ''' info and the _wasCalculated flag. The Buchungen and Stammdaten parties are left alone; only
    ''' EinzelkostenSchuldner values are reset. _dmBeträgeAusweisenInternal goes back to True, and
    ''' _vorgängerbuchung gets a fresh empty booking.
    ''' </summary>
    Private Sub Clear()
        _VorsteuerabzugErsterGläubiger = Nothing
        _stammdaten.EinzelkostenSchuldner.ResetValues()
        _dynamischeZinsforderungen.Clear()
        _hfSätze.Clear()
        _kosten.Clear()
        _hfTäglich.Clear()
        _hfWöchentlich.Clear()
        _hfMonatlich.Clear()
        _hfVierteljährlich.Clear()
        _hfHalbjährlich.Clear()
        _hfJährlich.Clear()
        _summe.Clear()
        _zinsenBisDatum = False
        AktuelleMaßnahme = String.Empty
        ZinsdatumVon = Nothing
        ZinsdatumBis = Nothing
        _dmBeträgeAusweisenInternal = True
        _anrechnungsInfo.Clear()
        _anzahlOffeneForderungen = 0
        _anzahlWohnraumMietforderungen = 0
        _anzahlGewerbeMietforderungen = 0
        _anzahlUnterhaltsforderungen = 0
        _katalognummernFürStreitgerichtUntersucht = False
        _vorgängerbuchung = New ClsFokoBuchung
        StornierungMöglich = False
        _wasCalculated = False
    End Sub

    ''' <summary>
    ''' Produces the file number, the quoted Stammdaten text and the booking count, for example 'X
    ''' "Y" (3 Buchungen)'. It needs Init to have run, because it reads _buchungen.Count.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0} ""{1}"" ({2} Buchungen)", _ZvAktennummer.ToString, _stammdaten.ToString, _buchungen.Count)
    End Function

    ''' <summary>
    ''' The clone shares the same settings objects. Its content comes from Assign, so it starts with
    ''' calculation state reset, just as Assign leaves it.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim toReturn As New Forderungskonto(_ZvSettings, _MahnverfahrenSettings)
        toReturn.Assign(Me)
        Return toReturn
    End Function

    ''' <summary>
    ''' Runs the Ringvertretung check first and returns its result with its PropertyInError. Only if
    ''' that passes are the address loads checked, and any load failure is reported as
    ''' PropertyInError.Unknown.
    ''' </summary>
    Public Function Validate() As ValidationResult
        Dim valResult = ValidateInternal()
        If Not valResult.Good Then
            Return valResult
        End If
        Dim errorText As String = ""
        If Not IsValidInternal(errorText) Then
            Return ValidationResult.Failure(errorText, PropertyInError.Unknown)
        End If

        Return ValidationResult.Success()
    End Function

    ''' <summary>
    ''' Checks each Gläubiger address, then each Schuldner address, and stops at the first address
    ''' that GibtEsRingvertretung flags. The values passed in the two extra arguments after the call
    ''' end up in the message.
    ''' </summary>
    Private Function ValidateInternal() As ValidationResult
        For Each g In Stammdaten.Gläubiger
            Dim badAdressNummer As Integer = g.Adressnummer
            Dim invalidBeteiligte As Integer
            Dim invalidZiel As Integer
            If selvolio.zv.Adressen.AdressenUtils.GibtEsRingvertretung(badAdressNummer, invalidBeteiligte, invalidZiel) Then
                Return ValidationResult.Failure(GetRingvertretungsfehlermeldung(badAdressNummer, invalidBeteiligte, invalidZiel), PropertyInError.Glaeubiger)
            End If
        Next
        For Each s In Stammdaten.Schuldner
            Dim badAdressNummer As Integer = s.Adressnummer
            Dim invalidBeteiligte As Integer
            Dim invalidZiel As Integer
            If selvolio.zv.Adressen.AdressenUtils.GibtEsRingvertretung(badAdressNummer, invalidBeteiligte, invalidZiel) Then
                Return ValidationResult.Failure(GetRingvertretungsfehlermeldung(badAdressNummer, invalidBeteiligte, invalidZiel), PropertyInError.Schuldner)
            End If
        Next
        Return ValidationResult.Success()
    End Function

    Private Function GetRingvertretungsfehlermeldung(basisAdressnummer As Integer, falscherVerweisStart As Integer, falscherVerweisZiel As Integer) As String
        Return $"Das Vertretungsverhältnis ist fehlerhaft.{vbCrLf}Im Vertretungsverhältnis zur Adresse {basisAdressnummer} verweist eine Vertreteradresse ({falscherVerweisStart}) auf die Adresse einer zu vertretenden Person ({falscherVerweisZiel}).{vbCrLf}{vbCrLf}Es ist erforderlich, den Vetreter in der Adressverwaltung zu ändern oder zu löschen."
    End Function

    ''' <summary>
    ''' Runs the two checks in the reverse order of Validate: load failures first, then the
    ''' Ringvertretung check. errorText holds the text of whichever check failed first, and is empty
    ''' when the result is True.
    ''' </summary>
    Public Function IsValid(ByRef errorText As String) As Boolean
        errorText = String.Empty
        Dim stammdatenNonvalid = IsValidInternal(errorText)
        ' The variable is True when the data is valid, despite its name. The early return
        ' therefore only happens on failure and passes on False.
        If Not stammdatenNonvalid Then
            Return stammdatenNonvalid
        End If
        Dim valResult = ValidateInternal()
        If Not valResult.Good Then
            errorText = valResult.Message
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' An address counts as loadable when the Nr of the loaded address is numeric. The Gläubiger
    ''' and Schuldner loops each stop at their first failure, so the text holds at most four lines:
    ''' one per party list and one per PKA side. The result is True exactly when nothing was
    ''' appended.
    ''' </summary>
    Private Function IsValidInternal(ByRef errorText As String) As Boolean
        Dim sb As New System.Text.StringBuilder
        Dim i = 0
        ' i is the 1-based position used in the message. For example, a failure on the second
        ' Gläubiger gives "Gläubiger 2 mit Adressnummer …".
        For Each gl In Stammdaten.Gläubiger
            i += 1
            If Not IsNumeric(selvolio.zv.Adressen.AdressenUtils.LoadAdresse(gl.Adressnummer).Nr) Then
                sb.AppendLine($"Gläubiger {i} mit Adressnummer {gl.Adressnummer} konnte nicht geladen werden")
                Exit For
            End If
        Next

        ' i is reused to hold the represented address number. It is only checked when a PKA type
        ' other than OhnePKA is set and the number is positive, so 0 is skipped.
        i = Stammdaten.PkaGläubiger.VertrittAdressnummer
        If Not Stammdaten.PkaGläubiger.PkaTyp = ZvTypes.PkaEnum.OhnePKA AndAlso i > 0 AndAlso Not IsNumeric(selvolio.zv.Adressen.AdressenUtils.LoadAdresse(i).Nr) Then
            sb.AppendLine($"PKA-Gläubiger: Vertretenes Vermögen mit Adressnummer {i} konnte nicht geladen werden")
        End If

        i = 0
        For Each gl In Stammdaten.Schuldner
            i += 1
            If Not IsNumeric(selvolio.zv.Adressen.AdressenUtils.LoadAdresse(gl.Adressnummer).Nr) Then
                sb.AppendLine($"Schuldner {i} mit Adressnummer {gl.Adressnummer} konnte nicht geladen werden")
                Exit For
            End If
        Next

        i = Stammdaten.PkaSchuldner.VertrittAdressnummer
        If Not Stammdaten.PkaSchuldner.PkaTyp = ZvTypes.PkaEnum.OhnePKA AndAlso i > 0 AndAlso Not IsNumeric(selvolio.zv.Adressen.AdressenUtils.LoadAdresse(i).Nr) Then
            sb.AppendLine($"PKA-Schuldner: Vertretenes Vermögen mit Adressnummer {i} konnte nicht geladen werden")
        End If

        errorText = sb.ToString
        Return String.IsNullOrEmpty(errorText)
    End Function

    ''' <summary>
    ''' Init runs first with ladeAkte False, which empties the collections and Storno info. Only
    ''' then are Id, AktenLesart and Akte copied from the source, and Stammdaten and Buchungen
    ''' assigned. Derived state is not copied: sums, Hf collections and counters stay empty, and
    ''' _wasCalculated is False. The only exception is _dmBeträgeAusweisenInternal, which is taken
    ''' from the source.
    ''' </summary>
    Public Sub Assign(quelle As Forderungskonto)
        Init(quelle.ZvAktennummer, False)
        Id = quelle.Id
        _aktenLesart = quelle.AktenLesart
        _akte = quelle.Akte
        _stammdaten.Assign(quelle.Stammdaten)
        _buchungen.Assign(quelle.Buchungen)
        AktuelleMaßnahme = String.Empty
        _anrechnungsInfo.Clear()
        _dynamischeZinsforderungen.Clear()
        _hfSätze.Clear()
        _kosten.Clear()
        _hfTäglich.Clear()
        _hfWöchentlich.Clear()
        _hfMonatlich.Clear()
        _hfVierteljährlich.Clear()
        _hfHalbjährlich.Clear()
        _hfJährlich.Clear()
        _summe.Clear()
        _zinsenBisDatum = False
        ZinsdatumVon = Nothing
        ZinsdatumBis = Nothing
        _vorgängerbuchung = Nothing
        _dmBeträgeAusweisenInternal = quelle._dmBeträgeAusweisenInternal
        _anzahlOffeneForderungen = 0
        _anzahlWohnraumMietforderungen = 0
        _anzahlGewerbeMietforderungen = 0
        _anzahlUnterhaltsforderungen = 0
        _katalognummernFürStreitgerichtUntersucht = False
        StornierungMöglich = False
        _wasCalculated = False
    End Sub

    ''' <summary>
    ''' Replaces the Akte and assigns it to Stammdaten. initBeteiligte is passed through; the public
    ''' overload always uses True.
    ''' </summary>
    Friend Sub Assign(akte As galvolin.stm.clsAkte, initBeteiligte As Boolean)
        If Nothing Is akte Then
            Throw New ArgumentNullException("akte")
        End If

        _akte = akte
        _stammdaten.Assign(akte, initBeteiligte)
    End Sub

    Public Sub Assign(akte As galvolin.stm.clsAkte)
        Me.Assign(akte, True)
    End Sub

    'Verschieben von vorgerichtlichen Kosten ins Archiv wie Kosten- und Auslagen
    Public Sub WandleVorgerichtlicheUndMahnkostenInMerkposten()
        ' Only bookings that are not yet Merkposten and whose Berechnungsgrundlage is a
        ' Mahnschreiben, Mahnbescheid or Vollstreckungsbescheid fee are considered. Those are
        ' changed in place to the matching Merkposten type and given today as Stornodatum. A
        ' matching booking with any other Buchungsart stays unchanged.
        For Each buchung In Buchungen
            If buchung.IsMerkposten = False Then
                Dim sollUmbuchen As Boolean = False
                If buchung.Berechnungsgrundlage.IsMahnschreibenGebuehr Then
                    sollUmbuchen = True
                ElseIf buchung.Berechnungsgrundlage.IsMahnbescheidGebuehr Then
                    sollUmbuchen = True
                ElseIf buchung.Berechnungsgrundlage.IsVollstreckungsbescheidGebuehr Then
                    sollUmbuchen = True
                End If

                If sollUmbuchen Then
                    Select Case buchung.Buchungsart
                        Case ZvTypes.BuchungsartEnum.Auslagen
                            buchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenAuslagen
                            buchung.Stornodatum = Today
                        Case ZvTypes.BuchungsartEnum.Gebühr
                            buchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenGebühr
                            buchung.Stornodatum = Today
                        Case ZvTypes.BuchungsartEnum.SonstigeKosten
                            buchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten
                            buchung.Stornodatum = Today 'sofortige Berücksichtigung nur in Foko
                        Case ZvTypes.BuchungsartEnum.VerzinslicheGebühr
                            buchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr
                            buchung.Stornodatum = Today 'sofortige Berücksichtigung nur in Foko
                        Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten
                            buchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenNebenforderung
                            buchung.Stornodatum = Today 'sofortige Berücksichtigung nur in Foko
                    End Select
                End If
            End If
        Next
    End Sub

    Public Function GetNebenforderungsbuchungenByKostenart(kostenart As ZvTypes.KostenartEnum) As IEnumerable(Of ClsFokoBuchung)
        ' The query is deferred and evaluated on each enumeration, so it reflects later changes to
        ' _buchungen. It yields VorgerichtlicheKosten of the given Kostenart with an amount of at
        ' least 0 and no Berechnungsgrundlage set, which excludes computed fee bookings.
        Return From fb In _buchungen
               Where fb.Buchungsart = ZvTypes.BuchungsartEnum.VorgerichtlicheKosten AndAlso
               fb.Betrag >= 0 AndAlso
               fb.Kostenart = kostenart AndAlso
               fb.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unknown
    End Function

    ''' <summary>
    ''' Returns an empty string for Unbekannt and for any Buchungsart not listed.
    ''' </summary>
    Public Function GetDefaultBuchungstext(buchung As ClsFokoBuchung) As String
        Dim _Buchungstext As String = String.Empty

        Select Case buchung.Buchungsart
            Case ZvTypes.BuchungsartEnum.Gebühr, ZvTypes.BuchungsartEnum.VerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenGebühr, ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr, ZvTypes.BuchungsartEnum.MerkpostenEvGebühr
                ' Chooses between the RVG texts and the BRAGO texts. With no Berechnungsgrundlage,
                ' IsRvgStillAvailable decides by Buchungsdatum, and Buchungsdatum must then have a
                ' value or .Value throws. Otherwise any non-BRAGO fee counts as RVG.
                If If(buchung.Berechnungsgrundlage = ZvTypes.BerechnungsartEnum.Unknown, IsRvgStillAvailable(buchung.Buchungsdatum.Value), Not buchung.Berechnungsgrundlage.IsBragoGebuehr) Then
                    If buchung.Buchungsart = ZvTypes.BuchungsartEnum.MerkpostenEvGebühr Then
                        _Buchungstext = $"{buchung.Buchungsdatum?.ToString("dd.MM.yy")} ZV-Auftrag evtl. VA-Geb. Nr. 3309 VV RVG, § 18 Abs. 1 Nr. 16 RVG von {buchung.Betrag.ToString("0,0.00")} € nachbuchen"
                    Else
                        ' "ZZ" in the template becomes ", 1008" with more than one Gläubiger, and
                        ' nothing otherwise. "GG" is then replaced per fee type. For example, two
                        ' Gläubiger and MbGebührRvg give "RA-Geb. §§ 2 Abs. 2, 13 Nr. 3305, 1008
                        ' VV RVG".
                        Dim sGebührStreitwert = If(Stammdaten.Gläubiger.Count > 1, ", 1008", String.Empty)
                        Dim sGebühr = Replace("RA-Geb. §§ 2 Abs. 2, 13 Nr. GGZZ VV RVG", "ZZ", sGebührStreitwert)
                        Select Case buchung.Berechnungsgrundlage
                            Case ZvTypes.BerechnungsartEnum.MahngebührRvg
                                _Buchungstext = Replace(sGebühr, "GG", "2300")
                            Case ZvTypes.BerechnungsartEnum.MbGebührRvg
                                _Buchungstext = Replace(sGebühr, "GG", "3305")
                            Case ZvTypes.BerechnungsartEnum.VbGebührRvg
                                _Buchungstext = Replace(sGebühr, "GG", "3308")
                            ' The 2013 variants produce the same texts as the older ones. Any
                            ' other Berechnungsgrundlage falls to the 3309 text.
                            Case ZvTypes.BerechnungsartEnum.MahngebührRvg2013
                                _Buchungstext = Replace(sGebühr, "GG", "2300")
                            Case ZvTypes.BerechnungsartEnum.MbGebührRvg2013
                                _Buchungstext = Replace(sGebühr, "GG", "3305")
                            Case ZvTypes.BerechnungsartEnum.VbGebührRvg2013
                                _Buchungstext = Replace(sGebühr, "GG", "3308")
                            Case Else
                                _Buchungstext = Replace(sGebühr, "GG", "3309")
                        End Select
                    End If
                Else
                    ' The BRAGO text likewise adds "6 I" when there is more than one Gläubiger.
                    If Stammdaten.Gläubiger.Count > 1 Then
                        _Buchungstext = "RA-Geb. §§ 57, 6 I BRAGO"
                    Else
                        _Buchungstext = "RA-Geb. § 57 BRAGO"
                    End If
                End If
            Case ZvTypes.BuchungsartEnum.Auslagen, ZvTypes.BuchungsartEnum.MerkpostenAuslagen
                _Buchungstext = "Auslagen"
            Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten
                _Buchungstext = "Nebenforderung"
            Case ZvTypes.BuchungsartEnum.ZahlungAllgemein
                _Buchungstext = "Zahlung/Gutschrift"
            Case ZvTypes.BuchungsartEnum.WeitereZinsforderung
                _Buchungstext = "Weitere Zinsford."
            Case ZvTypes.BuchungsartEnum.FestgesetzteKosten
                _Buchungstext = "Festgesetzte Kosten"
            Case ZvTypes.BuchungsartEnum.SonstigeKosten, ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten
                _Buchungstext = "Sonstige Kosten"
            Case ZvTypes.BuchungsartEnum.Hauptforderung
                _Buchungstext = "Hauptford."
            Case ZvTypes.BuchungsartEnum.ZinssatzänderungAlleHf, ZvTypes.BuchungsartEnum.ZinssatzänderungEinzelneHf
                _Buchungstext = "Zinssatzänderung HF"
            Case ZvTypes.BuchungsartEnum.ZinsartänderungAlleHf, ZvTypes.BuchungsartEnum.ZinsartänderungEinzelneHf
                _Buchungstext = "Zinsartänderung HF"
            Case ZvTypes.BuchungsartEnum.ZinsartänderungBasiskosten, ZvTypes.BuchungsartEnum.ZinssatzänderungVerzinslicheKosten, ZvTypes.BuchungsartEnum.ZinsänderungUnverzinslicherFestgesetzterKosten
                _Buchungstext = "Zinsänderung festgesetzte Kosten"
            Case ZvTypes.BuchungsartEnum.Zinsberechnung, ZvTypes.BuchungsartEnum.VirtuelleZinsberechnung
                _Buchungstext = "Zinsberechnung"
            Case ZvTypes.BuchungsartEnum.ZustellungMb
                _Buchungstext = "Zustellung MB"
            Case ZvTypes.BuchungsartEnum.Unbekannt
                _Buchungstext = String.Empty
            Case Else
                _Buchungstext = String.Empty
        End Select

        Return _Buchungstext
    End Function

    Public Function ErmittleBuchungsdatumVb() As Date?
        ' Passes False, so a VB fee booking of any Buchungsart counts. The result is Nothing when
        ' none is found or the latest one has no date.
        Dim vbBuch = GetLastVbBuchung(False)
        If vbBuch IsNot Nothing Then
            Return vbBuch.Buchungsdatum
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans from the last booking backward, and the first VB fee booking found decides the result.
    ''' If that booking has no Buchungsdatum, Nothing is returned without searching earlier
    ''' bookings. With checkBuchungsart True, only bookings whose Buchungsart is a fee are
    ''' considered.
    ''' </summary>
    Public Function GetLastVbBuchung(checkBuchungsart As Boolean) As ClsFokoBuchung
        For index = _buchungen.Count - 1 To 0 Step -1
            Dim actBuchung = _buchungen(index)
            If checkBuchungsart = False OrElse actBuchung.Buchungsart.IsGebuehr Then
                If actBuchung.Berechnungsgrundlage.IsVollstreckungsbescheidGebuehr Then
                    If actBuchung.Buchungsdatum.HasValue Then
                        Return actBuchung
                    Else
                        Return Nothing
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks for the first payment after fb in list order. If IndexOf yields -1, the search starts
    ''' at the first booking. If the first payment found has no Buchungsdatum, Nothing is returned
    ''' and later payments are not examined.
    ''' </summary>
    Public Function GetZahlungsbuchungNachBuchung(fb As ClsFokoBuchung) As ClsFokoBuchung
        Dim startIndex = _buchungen.IndexOf(fb) + 1
        For index = startIndex To _buchungen.Count - 1
            Dim actBuchung = _buchungen(index)
            If actBuchung.Buchungsart.IsZahlung Then
                If actBuchung.Buchungsdatum.HasValue Then
                    Return actBuchung
                Else
                    Return Nothing
                End If
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
