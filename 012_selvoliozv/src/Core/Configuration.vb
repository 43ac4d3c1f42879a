' Central, process-wide settings holder for the enforcement module, reached through the shared
' Instance property. Flags derived from RADat strings and the license are computed together in
' LoadNonSettingsWindowSettings, guarded by _settingsLoaded, and pulled lazily by the properties
' that call LoadSettings first. Other values are read from INI profiles on first use and cached in
' nullable fields or dictionaries for the lifetime of the instance. Text blocks and greetings are
' read from and written to razv.ini through one shared get/set path that caches per measure group.
' Interest tables are parsed from text files once per type and kept in _sonderzinstabellen.
Imports galvolin.common
Imports selvolio.zv.Akten
Imports selvolio.math.Financial
Imports log4net
Imports System.IO
Imports System.Globalization
Imports Selvolio.ZV.Settings
Imports selvolio.zv.Core
Imports Selvolio.ZV.Settings.Factory
Imports Selvolio.ZV.Settings.ZvSettings
Imports Selvolio.ZV.Settings.Extensions

Namespace Core
Public NotInheritable Class Configuration

  ''' <summary>
  ''' INI section name used together with STR_GLOBALINI for profile lookups such as
  ''' FokodruckInEAkte.
  ''' </summary>
  Private Const STR_Zwangsvollstreckung As String = "Zwangsvollstreckung"
  Private Const STR_GLOBALINI As String = "GLOBAL.INI"

  Private ReadOnly _logger As ILog = LibFactory.GetLogger()
  ''' <summary>
  ''' Runtime singleton that supplies RADat strings, paths, the current user and INI profile
  ''' read/write; almost every value here is derived through it.
  ''' </summary>
  Private ReadOnly _raMain As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance

  ''' <summary>
  ''' Per-type cache of parsed interest tables, filled on the first GetZinstabelle call for each
  ''' type and never cleared.
  ''' </summary>
  Private ReadOnly _sonderzinstabellen As IDictionary(Of ZvTypes.SonderzinsEnum, IList(Of SonderzinsEintrag)) = New Dictionary(Of ZvTypes.SonderzinsEnum, IList(Of SonderzinsEintrag))
  ''' <summary>
  ''' Caches for the four text-block kinds; keys are normalized by
  ''' GetIniKeyAndAdjustMassnahmengruppeType, so only Mahnschreiben, PfÜB and Unbekannt ever appear
  ''' as keys.
  ''' </summary>
  Private ReadOnly _masTextbausteine As IDictionary(Of ZvTypes.MaßnahmengruppeType, String) = New Dictionary(Of ZvTypes.MaßnahmengruppeType, String)
  Private ReadOnly _masTextbausteineÜsa As IDictionary(Of ZvTypes.MaßnahmengruppeType, String) = New Dictionary(Of ZvTypes.MaßnahmengruppeType, String)
  Private ReadOnly _masTextbausteineGruß As IDictionary(Of ZvTypes.MaßnahmengruppeType, String) = New Dictionary(Of ZvTypes.MaßnahmengruppeType, String)
  Private ReadOnly _masTextbausteineGrußÜsa As IDictionary(Of ZvTypes.MaßnahmengruppeType, String) = New Dictionary(Of ZvTypes.MaßnahmengruppeType, String)

  ''' <summary>
  ''' Set once LoadNonSettingsWindowSettings has run; ReloadSettings clears it so the next
  ''' LoadSettings recomputes all derived flags.
  ''' </summary>
  Private _settingsLoaded As Boolean

  'Diese Settings werden aus der global.ini ausgelesen
  Private _neueStammdaten As Boolean
  Private _neueBuchenmaske As Boolean
  Private _neueBeteiligte As Boolean
  Private _kostenGetrennt As Boolean
  Private _verbraucherkreditKosten As Boolean
  Private _zinsdatumAnzeigen As Boolean

  'Speichert den NVIndex im Rahmen des aktuellen Zyklusses zwischen
  Private _nvIndex As Integer?

  'Diese Settings werden bei Verwendung gelesen und anschließend zwischengespeichert
  Private _mehrwertsteuerbezeichnung As String
  ''' <summary>
  ''' Nothing means not read yet; after the first read the value stays cached, and ReloadSettings
  ''' does not reset these fields.
  ''' </summary>
  Private _fokodruckInEAkte As Boolean?
  Private _eMailÜbersendungsanschreiben As Boolean?
  Private _eBriefÜbersendungsanschreiben As Boolean?

  'Singleton-Members:
  Private Shared _instanceLock As New Object
  ''' <summary>
  ''' Created on first access of Instance; the object is shared by the whole process.
  ''' </summary>
  Private Shared _instance As Configuration = Nothing
  'Inkasso-R Regeln greifen wenn nicht anders festgelegt ab 1.10.2021
  Private Shared ReadOnly _inkassoRStartDate As New Date(2021, 10, 1)

  ''' <summary>
  ''' Protected so callers normally go through Instance instead of constructing their own copy.
  ''' </summary>
  Protected Sub New()
  End Sub

  ''' <summary>
  ''' Order matters: the license/RADat branch sets _neueStammdaten and _neueBuchenmaske first, then
  ''' the "astabm" check can force both back to False regardless of the earlier branch.
  ''' </summary>
  Private Sub LoadNonSettingsWindowSettings()
    'Passendes NVIndex zurücksetzen
    _nvIndex = Nothing
    ' When the conversion state for the new participant master file is reached, both dependent
    ' flags are switched on without consulting the license.
    _neueBeteiligte = _raMain.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.Neue_Beteiligtenstammdatei)
    If _neueBeteiligte Then
      _neueStammdaten = True
      _neueBuchenmaske = True
    Else
      Dim li As LicenceInfo = LicenceManager.Instance.GetLizenzInfo()

      ' Select Case True picks the first Case whose expression is True, so a customer year inside
      ' the RABetween range wins over the RADat(257) text checks.
      Select Case True
        Case _raMain.RABetween(li.Kundenjahrgang, 2000, 2006)
          _neueStammdaten = True
          _neueBuchenmaske = True
        Case Else
          ' InStr returns the 1-based position or 0, so "> 0" means the token occurs anywhere in
          ' the string, case-insensitively here.
          _neueStammdaten = InStr(1, _raMain.RADat(257), "nst", vbTextCompare) > 0
          If _neueStammdaten Then
            ' "nbm" only counts when "nst" is present; without it the booking-mask flag stays
            ' False.
            _neueBuchenmaske = InStr(1, _raMain.RADat(257), "nbm", vbTextCompare) > 0
          Else
            _neueBuchenmaske = False
          End If
      End Select
    End If

    ' Neue Stammdaten sind weg, es gibt nur noch eine StammdatenMaske
    If InStr(1, _raMain.RADat(257), "astabm", vbTextCompare) > 0 Then
      ' Also overrides the _neueBeteiligte branch above, so both flags can end up False even when
      ' _neueBeteiligte is True.
      _neueStammdaten = False
      _neueBuchenmaske = False
    End If

    ' RADat(606) an (*tf+) Stelle 1 aus mod_startup.bas
    _kostenGetrennt = InStr(_raMain.RADat(606), "K", vbBinaryCompare) > 0

    ' Verbraucherkredit-Kosten gemäß BGH (JFS 1169 vom 03.04.2007)
    ' RADat(640) an (*tf+) Stelle 7 aus mod_startup.bas
    _verbraucherkreditKosten = InStr(_raMain.RADat(640), "I", vbBinaryCompare) > 0

    ' Binary compare, so only an upper-case "ZD" in RADat(257) turns this on.
    _zinsdatumAnzeigen = InStr(_raMain.RADat(257), "ZD", vbBinaryCompare) > 0
  End Sub

  Public Shared ReadOnly Property Instance As Configuration
    Get
      ' Lazy creation without taking _instanceLock.
      If _instance Is Nothing Then _instance = New Configuration()
      Return _instance
    End Get
  End Property

  ''' <summary>
  ''' Loads the settings if they are not already loaded before.
  ''' </summary>
  Public Sub LoadSettings()
    ' Locks on the shared _instanceLock, so load and reload serialize across all callers.
    SyncLock Me._instanceLock
      If Not Me._settingsLoaded Then
        ' The flag is set only after loading finishes; if loading throws, the next call tries
        ' again.
        LoadNonSettingsWindowSettings()
        Me._settingsLoaded = True
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Loads the settings regardless are they are loaded before or not.
  ''' </summary>
  Public Sub ReloadSettings()
    SyncLock Me._instanceLock
      ' Only the flag is reset under the lock; LoadSettings then takes the lock itself and
      ' recomputes everything.
      Me._settingsLoaded = False
    End SyncLock
    LoadSettings()
  End Sub

  Public ReadOnly Property WerktageProWoche() As Integer
    Get
      ' InStr yields an Integer position that converts to Boolean, so any non-zero position
      ' returns 6 work days; no "D" means 5.
      If InStr(_raMain.RADat(642), "D", vbBinaryCompare) Then Return 6
      Return 5
    End Get
  End Property

  Public ReadOnly Property FokoAlternativ As Boolean
    Get
      ' Recomputed on every access from RADat(104); nothing is cached.
      Return InStr(_raMain.RADat(104), "100", vbBinaryCompare) > 0
    End Get
  End Property

  Public ReadOnly Property FokodruckInEAkte As Boolean
    Get
      ' Read from GLOBAL.INI once, defaulting to False when the entry is missing.
      If Not _fokodruckInEAkte.HasValue Then _fokodruckInEAkte = _raMain.RAGetProfileBoolean(STR_Zwangsvollstreckung, "FokodruckInEAkte", False, STR_GLOBALINI)
      Return _fokodruckInEAkte.Value
    End Get
  End Property

  Public ReadOnly Property EMailÜbersendungsanschreiben() As Boolean
    Get
      If Not _eMailÜbersendungsanschreiben.HasValue Then
        ' Without a reported version from ComUtils.GetOutlookVersion the option is forced off and
        ' the razv.ini entry is never read.
        If String.IsNullOrEmpty(ComUtils.GetOutlookVersion()) Then
          _eMailÜbersendungsanschreiben = False
        Else
          _eMailÜbersendungsanschreiben = _raMain.RAGetProfileBoolean("Maßnahmen", "EMailÜSA", False, "razv.ini")
        End If
      End If
      Return _eMailÜbersendungsanschreiben.Value
    End Get
  End Property

  Public ReadOnly Property EBriefÜbersendungsnaschreiben() As Boolean
    Get
      ' When eBrief is not installed or the compact edition runs, nothing is read and the field
      ' stays Nothing, so the getter returns False and rechecks on every access.
      If Not _eBriefÜbersendungsanschreiben.HasValue AndAlso Utils.IsEBriefInstalled AndAlso Not Utils.IsSelvoLioKompakt Then
        ' The EMailÜSA entry, defaulting to the e-mail property, becomes the default for the
        ' EBriefÜSA entry read next, so an explicit EBriefÜSA value decides the result.
        _eBriefÜbersendungsanschreiben = _raMain.RAGetProfileBoolean("Maßnahmen", "EMailÜSA", EMailÜbersendungsanschreiben, "razv.ini")
        _eBriefÜbersendungsanschreiben = _raMain.RAGetProfileBoolean("Maßnahmen", "EBriefÜSA", _eBriefÜbersendungsanschreiben.Value, "razv.ini")
      End If
      Return _eBriefÜbersendungsanschreiben.GetValueOrDefault()
    End Get
  End Property

  Public ReadOnly Property AnzeigeKostenaufstellungID() As Integer
    Get
      ' Per-user INI under <pool>\Benutzer\<user number>\razv.ini; read on every access with 3 as
      ' the fallback.
      Dim iniFile As String = Path.Combine(_raMain.RAPlatz.sPoolPath, "Benutzer", _raMain.RABenutzer.lNummer.ToString(), "razv.ini")
      Return _raMain.RAGetProfileInteger(STR_Zwangsvollstreckung, "AnzeigeKostenaufstellung", 3, iniFile)
    End Get
  End Property

  ''' <summary>
  '''  RADat(606) an (*tf+) Stelle 1 aus mod_startup.bas
  ''' </summary>
  Public ReadOnly Property KostenGetrennt As Boolean
    Get
      ' Each of these getters calls LoadSettings first so the flag is derived before it is
      ' returned.
      LoadSettings()
      Return _kostenGetrennt
    End Get
  End Property

  ''' <summary>
  ''' Immer true. In der neuen Buchungsmaske wird sie bei Bedarf genutzt oder auch nicht.
  ''' Die Alte Buchungsmaske ist komplett weg und soll nicht zurück kommen.
  ''' </summary>
  Public ReadOnly Property NeueStammdaten As Boolean
    Get
      ' Constant True; _neueStammdaten is still computed but not exposed through this property.
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Im neuen Stammdaten/Buchungsmaske- Dialog.
  ''' </summary>
  Public ReadOnly Property NeueBuchenmaske As Boolean
    Get
      LoadSettings()
      Return _neueBuchenmaske
    End Get
  End Property

  Public ReadOnly Property NeueBeteiligte As Boolean
    Get
      LoadSettings()
      Return _neueBeteiligte
    End Get
  End Property

  ' Verbraucherkredit-Kosten gemäß BGH (JFS 1169 vom 03.04.2007)
  ' RADat(640) an (*tf+) Stelle 7 aus mod_startup.bas
  Public ReadOnly Property VerbraucherkreditKosten As Boolean
    Get
      LoadSettings()
      Return _verbraucherkreditKosten
    End Get
  End Property

  Public ReadOnly Property NVIndex As Integer
    Get
      ' Cached until LoadNonSettingsWindowSettings resets _nvIndex to Nothing, which happens on
      ' ReloadSettings.
      If Not _nvIndex.HasValue Then
        _nvIndex = ReadNVIndex()
      End If

      Return _nvIndex.Value
    End Get
  End Property

  ''' <summary>
  ''' RADat(186)/(2) an (*tf+) Stelle 7 aus spraes.ras und Bezeichnung der Mehrwertsteuer
  ''' </summary>
  Public ReadOnly Property Mehrwertsteuerbezeichnung As String
    Get
      ' An empty value counts as not cached, so the label is derived again only until it has been
      ' set once.
      If String.IsNullOrEmpty(_mehrwertsteuerbezeichnung) Then
        _mehrwertsteuerbezeichnung = If(InStr(1, _raMain.RADat(186), "U", vbTextCompare) > 0, "Umsatzsteuer", "Mehrwertsteuer")
      End If

      Return _mehrwertsteuerbezeichnung
    End Get
  End Property

  ''' <summary>
  ''' RADat(186)/(2) an (*tf+) Stelle 3 aus spraes.ras und Bezeichnung der Mehrwertsteueranteil
  ''' </summary>
  <Obsolete("Use MehrwertsteuerUtils.GetMehrwertsteuersatzFromCentralSettings() instead", True)>
  Public ReadOnly Property Mehrwertsteuersatz As Decimal
    Get
      ' Val reads the leading numeric part of RADat(2), so a text such as "19 %" yields 19.
      Return CDec(Val(_raMain.RADat(2)))
    End Get
  End Property

  ''' <summary>
  ''' Gibt Mehwertsteuersatz für Aktuell und heute zurück und beachtet dabei ob die Mehrwertsteuersätze per Definitionsdatei nochmal per Jahr überschrieben werden können.
  ''' </summary>
  <Obsolete("Use MehrwertsteuerUtils.GetMehrwertsteuersatzFromCentralSettings() instead. This method returned that value in any case anyway", True)>
  Public Function GetAktuellerMehrwertsteuersatz() As Decimal
    Dim ms As Decimal = Me.Mehrwertsteuersatz
    Dim msNew As Decimal = Me.GetMehrwertsteuersatz(Date.Today)
    ' Both branches come out to the same number: when the values differ ms is returned, when they
    ' are equal msNew equals ms.
    Return If(ms <> msNew, ms, msNew)
  End Function

  Public ReadOnly Property KostenartCaption As String
    Get
      ' Checked in priority order: registered collection agency, then collection office, then
      ' legal department; if none is set the lawyer's cost label is returned.
      Dim _settings As ZvSettings = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings
      Return If(_settings.Values.RegestriertesInkassounternehmen,
                     "Inkassokosten gemäß Einführungsgesetz zum Rechtsdienstleistungsgesetz (RDGEG)",
                     If(_settings.Values.InkassoBuero,
                        "Inkassokosten analog Rechtsanwaltsvergütungsgesetz (RVG)",
                        If(_settings.Values.Rechtsabteilung,
                           "Bearbeitungsgebühr analog Rechtsanwaltsvergütungsgesetz (RVG)",
                           "Anwaltskosten gemäß Rechtsanwaltsvergütungsgesetz (RVG)")))
    End Get
  End Property

  ''' <summary>
  ''' Thin delegate so callers can get a rate for any date through this object.
  ''' </summary>
  Public Function GetMehrwertsteuersatz(datum As Date) As Decimal
    Return MehrwertsteuerUtils.GetMehrwertsteuerSatz(datum)
  End Function

  Public ReadOnly Property ZinsdatumAnzeigen As Boolean
    Get
      LoadSettings()
      Return _zinsdatumAnzeigen
    End Get
  End Property

  Private Function ReadNVIndex() As Integer
    ' Value returned whenever RADat path 292 is empty or does not pass CheckZvAktennummer.
    Dim nvIndex As Integer = 2100000000
    Dim nvAktenzeichen As String = _raMain.RADatDollarDatPath(292)

    ' Null characters are removed and blanks trimmed before the string comparison, so a buffer of
    ' only Chr(0) counts as empty.
    If Trim(Replace(nvAktenzeichen, Chr(0), Nothing)) > "" Then
      If ZvAktennummer.CheckZvAktennummer(nvAktenzeichen) Then
        'Index korrigieren:
        nvIndex = selvolio.zv.Akten.ZvAktennummer.GetFromAktennummer(nvAktenzeichen).AsAktenindex - 1
        ' An index of 0 or less after the decrement is replaced by a fixed fallback.
        If nvIndex < 1 Then nvIndex = 1999000000
      End If
    End If

    Return nvIndex
  End Function

  ''' <summary>
  ''' Gibt an ob der betriebene Gläubiger ein Inkasso- oder RA-Büro ist und der Settings im 'Haupsache' verwendet werden.
  ''' </summary>
  Public ReadOnly Property IsBetritteneHauptforderungRelevant() As Boolean
    Get
      ' Passes the factory itself, so ZvSettings is only created when the date/parameter check
      ' passes.
      Return GetIsBetritteneHauptforderungRelevant(AddressOf Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings)
    End Get
  End Property

  Public Function GetIsBetritteneHauptforderungRelevant(settings As ZvSettings) As Boolean
    ' Wraps an already available settings object in a lambda to reuse the same check.
    Return GetIsBetritteneHauptforderungRelevant(Function() settings)
  End Function

  Private Function GetIsBetritteneHauptforderungRelevant(settingsCreation As Func(Of Selvolio.ZV.Settings.ZvSettings)) As Boolean
    ' From _inkassoRStartDate onward the check always applies; before it, parameter 91 decides.
    If If(Date.Today >= _inkassoRStartDate, True, selvolio.zv.Core.Parameter.IsSetEx(91)) Then
      With settingsCreation.Invoke.Allgemein.Allgemein
        ' True for a registered collection agency, or when neither legal department nor collection
        ' office is set; e.g. InkassoBuero True alone gives False, all three False gives True.
        Return CType(.RegestriertesInkassounternehmen, Selvolio.Common.Settings.Setting(Of Boolean)).Value OrElse
          (Not (CType(.Rechtsabteilung, Selvolio.Common.Settings.Setting(Of Boolean)).Value OrElse CType(.InkassoBuero, Selvolio.Common.Settings.Setting(Of Boolean)).Value))
      End With
    End If
    Return False
  End Function

  ''' <summary>
  ''' Gibt im Bescheid die Option "beitriebene Hauptforderung anrechnen:" für anzurechnende Geschäftsgebühr zurück.
  ''' </summary>
  Public Function GetAnrechnungVonGeschäftsgebühr(settings As ZvSettings) As selvolio.zv.Core.Gebuehrenkuerzung
    Return GetAnrechnungVonGeschäftsgebühr(Function() settings)
  End Function

  Private Function GetAnrechnungVonGeschäftsgebühr(settingsCreation As Func(Of Selvolio.ZV.Settings.ZvSettings)) As selvolio.zv.Core.Gebuehrenkuerzung
    ' Reads the fee reduction option from the notice settings of the given ZvSettings object.
    Return CType(settingsCreation.Invoke().Bescheide.Allgemein.Anrechnung.GebuehrKuerzen, Selvolio.Common.Settings.Setting(Of selvolio.zv.Core.Gebuehrenkuerzung)).Value
  End Function

  Public Function GetGrußformel(mt As ZvTypes.MaßnahmengruppeType) As String
    Return GetText(_masTextbausteineGruß, _iniSectionGrussformel, mt)
  End Function

  Public Function GetGrußformelÜsa(mt As ZvTypes.MaßnahmengruppeType) As String
    ' Only this kind passes "texts1" as the INI default; the others default to an empty string.
    Return GetText(_masTextbausteineGrußÜsa, _iniSectionGrussformelUesa, mt, "texts1")
  End Function

  Public Function GetTextbaustein(mt As ZvTypes.MaßnahmengruppeType) As String
    Return GetText(_masTextbausteine, _iniSectionTextbaustein, mt)
  End Function

  Public Function GetTextbausteinÜsa(mt As ZvTypes.MaßnahmengruppeType) As String
    Return GetText(_masTextbausteineÜsa, _iniSectionTextbausteinUesa, mt)
  End Function

  Public Sub SetGrußformel(mt As ZvTypes.MaßnahmengruppeType, value As String)
    SetText(_masTextbausteineGruß, _iniSectionGrussformel, mt, value)
  End Sub

  Public Sub SetGrußformelÜsa(mt As ZvTypes.MaßnahmengruppeType, value As String)
    SetText(_masTextbausteineGrußÜsa, _iniSectionGrussformelUesa, mt, value)
  End Sub

  Public Sub SetTextbaustein(mt As ZvTypes.MaßnahmengruppeType, value As String)
    SetText(_masTextbausteine, _iniSectionTextbaustein, mt, value)
  End Sub

  Public Sub SetTextbausteinÜsa(mt As ZvTypes.MaßnahmengruppeType, value As String)
    SetText(_masTextbausteineÜsa, _iniSectionTextbausteinUesa, mt, value)
  End Sub

  ''' <summary>
  ''' Shared lookup: the key is computed first because that call may rewrite mt, so every group
  ''' other than Mahnschreiben and PfÜB reads and caches under Unbekannt and key "ZVMassnahmen".
  ''' </summary>
  Private Function GetText(map As IDictionary(Of ZvTypes.MaßnahmengruppeType, String), iniSection As String, mt As ZvTypes.MaßnahmengruppeType, Optional [default] As String = "") As String
    Dim result As String = Nothing
    Dim key As String = GetIniKeyAndAdjustMassnahmengruppeType(mt)

    If Not map.TryGetValue(mt, result) Then
      result = LoadTextbaustein(iniSection, key, [default])
      ' Add cannot collide here because TryGetValue just failed for this normalized key.
      map.Add(mt, result)
    End If

    Return result
  End Function

  ''' <summary>
  ''' Writes razv.ini first, then replaces the cache entry with the indexer so an existing key is
  ''' overwritten instead of throwing.
  ''' </summary>
  Private Sub SetText(map As IDictionary(Of ZvTypes.MaßnahmengruppeType, String), iniSection As String, mt As ZvTypes.MaßnahmengruppeType, value As String)
    Dim key As String = GetIniKeyAndAdjustMassnahmengruppeType(mt)
    WriteTextbaustein(iniSection, key, value)
    map(mt) = value
  End Sub

  Private Function LoadTextbaustein(section As String, key As String, Optional [default] As String = "") As String
    Return _raMain.RAGetProfile(section, key, [default], "razv.ini")
  End Function

  Private Sub WriteTextbaustein(section As String, key As String, value As String)
    _raMain.RAPutProfile(section, key, value, "razv.ini")
  End Sub

  ''' <summary>
  ''' ByRef so callers see the normalized group; e.g. any unlisted group leaves this call as
  ''' Unbekannt.
  ''' </summary>
  Private Function GetIniKeyAndAdjustMassnahmengruppeType(ByRef mt As ZvTypes.MaßnahmengruppeType) As String
    Dim iniKey As String

    Select Case mt
      Case ZvTypes.MaßnahmengruppeType.Mahnschreiben
        iniKey = "Mahnschreiben"
      Case ZvTypes.MaßnahmengruppeType.PfÜB
        iniKey = "PFUEB"
      Case Else
        mt = ZvTypes.MaßnahmengruppeType.Unbekannt
        iniKey = "ZVMassnahmen"
    End Select

    Return iniKey
  End Function


#Region "Zinsen"

  '<summary>
  'Bestimmt den Dateinamen für Sonderzinstabellen
  ' </summary>
  Private Function GetZinstabelleFilename(sonderzinsType As ZvTypes.SonderzinsEnum) As String
    ' Each supported type maps to exactly one file name; any other enum value throws.
    Dim filename As String = String.Empty

    'Die Types beschreiben, welche Sonderzinstabelle behandelt wird
    Select Case sonderzinsType
      Case ZvTypes.SonderzinsEnum.Basiszins
        filename = "DISKONT.TXT"
      Case ZvTypes.SonderzinsEnum.Korrentzins
        filename = "KORRENT.TXT"
      Case ZvTypes.SonderzinsEnum.Sonderzins
        filename = "SOZINSEN.TXT"
      Case Else
        ' Reached for enum values without a table file, which surfaces immediately in
        ' GetZinstabelle.
        Throw New NotImplementedException($"Die Option {sonderzinsType} wird nicht unterstützt.")
    End Select

    'Die Basiszinsdatei liegt im Dat-Verzeichnis, die übrigen werden im Pool oder Dat gesucht.
    Dim filepath As String = If(sonderzinsType = ZvTypes.SonderzinsEnum.Basiszins,
                                    Path.Combine(_raMain.RAPlatz.sDatPath, "STANDARD", filename),
                                    _raMain.RAGetPoolOrDatFileName(filename, "STANDARD"))

    'Wenn nichts gefunden wird, wird der Pfad aus dem Pool verwendet
    If String.IsNullOrEmpty(filepath) Then
      ' When the pool/dat lookup returns nothing, the pool path is used even though the file may
      ' not exist there; LoadZinstabelleFromFile then returns no entries.
      filepath = Path.Combine(_raMain.RAPlatz.sPoolPath, "STANDARD", filename)
    End If

    Return filepath
  End Function

  ''' <summary>
  ''' Always starts with a zero-rate entry on a fixed early date, so every later date has a
  ''' preceding entry.
  ''' </summary>
  Private Function LoadZinstabelle(sonderzinsType As ZvTypes.SonderzinsEnum) As IList(Of SonderzinsEintrag)
    Dim result As List(Of SonderzinsEintrag) = New List(Of SonderzinsEintrag)
    result.Add(New SonderzinsEintrag(New Date(1900, 1, 1), 0.0R))
    Dim dateTable As IEnumerable(Of SonderzinsEintrag) = LoadZinstabelleFromFile(GetZinstabelleFilename(sonderzinsType))

    If dateTable.Any Then
      ' The leading entry takes the earliest file rate; e.g. if the first file row is 2.5, dates
      ' before it also get 2.5. With no file rows the table holds only that entry at 0.
      result(0).Zinssatz = dateTable.ElementAt(0).Zinssatz
      result.AddRange(dateTable)
    End If

    Return result
  End Function

  ''' <summary>
  ''' Returns the return interest table data depending on the sonderzinsType. This is a wrapper method.
  ''' <see cref="GetZinstabelle(ZvTypes.SonderzinsEnum)"/>
  ''' </summary>
  ''' <param name="sonderzinsType">The type of sonderzins table to get.</param>
  Public Function GetZinstabelle(sonderzinsType As Core.Zinsart) As IList(Of SonderzinsEintrag)
    ' Kostenzins maps to the Korrentzins table; Zinsart values other than these two have no table
    ' and throw.
    Select Case sonderzinsType
      Case Core.Zinsart.Basiszins
        Return GetZinstabelle(ZvTypes.SonderzinsEnum.Basiszins)
      Case Core.Zinsart.Kostenzins
        Return GetZinstabelle(ZvTypes.SonderzinsEnum.Korrentzins)
      Case Else
        Throw New ArgumentException("No Sonderzinstabelle for " & sonderzinsType.ToString)
    End Select
  End Function

  ''' <summary>
  ''' Returns the return interest table data depending on the sonderzinsType.
  ''' The data is cached after the first call. 
  ''' <example>
  ''' <code>
  ''' Dim zinstabelle = New Zinsberechnung(Configuration.Instance.GetZinstabelle(ZvTypes.SonderzinsEnum.Basiszins), 
  ''' Configuration.Instance.GetZinstabelle(ZvTypes.SonderzinsEnum.Korrentzins))
  ''' </code>
  ''' </example>
  ''' </summary>
  ''' <param name="sonderzinsType">The type of sonderzins table to get.</param>
  Public Function GetZinstabelle(sonderzinsType As ZvTypes.SonderzinsEnum) As IList(Of SonderzinsEintrag)
    ' Loaded once per type; later calls return the same list instance, so changes to it are seen
    ' by every caller.
    If _sonderzinstabellen.ContainsKey(sonderzinsType) Then
      Return _sonderzinstabellen(sonderzinsType)
    Else
      Dim result As IList(Of SonderzinsEintrag) = LoadZinstabelle(sonderzinsType)
      _sonderzinstabellen(sonderzinsType) = result
      Return result
    End If
  End Function

  Private Function LoadZinstabelleFromFile(filepath As String) As IEnumerable(Of SonderzinsEintrag)
    ' A missing file is not an error; the caller then keeps only its leading zero entry.
    If Not File.Exists(filepath) Then Return Enumerable.Empty(Of SonderzinsEintrag)()
    Try
      Dim rows As String() = System.IO.File.ReadAllLines(filepath)
      Dim myDictionary As Dictionary(Of Date, Double) = New Dictionary(Of Date, Double)
      ' Fixed culture so percent values are parsed with a dot as decimal separator regardless of
      ' the machine culture.
      Dim myCulture As CultureInfo = CultureInfo.CreateSpecificCulture("en-GB")
      Dim tmpDate As Date
      Dim isTmpDate As Boolean = True 'Die Zinstabelle beginnt mit einem Datum. Nach diesem Datum werden die Prozentwerte angegeben.

      For Each line As String In rows
        If isTmpDate Then
          ' Dates are parsed with the current culture; lines that do not parse are skipped while
          ' waiting for a date.
          If Date.TryParse(line, tmpDate) Then
            isTmpDate = False
          End If
        Else
          Dim percent As Double
          ' After a date, lines that are not a number are skipped until a percent value arrives,
          ' which completes the pair and switches back to reading a date.
          If Double.TryParse(line, Globalization.NumberStyles.Float, myCulture, percent) Then
            ' A repeated date overwrites the earlier rate, so the last occurrence in the file
            ' wins.
            myDictionary(tmpDate) = percent
            isTmpDate = True
          End If
        End If
      Next

      ' Sorted by first day and materialized inside the Try, so any error in the projection is
      ' caught and logged here.
      Return myDictionary.Select(Function(kvp) New SonderzinsEintrag(kvp.Key, kvp.Value)).OrderBy(Function(s) s.ErsterTag).ToArray()
    Catch ex As Exception
      ' Read or parse failures are logged and treated like an empty file.
      _logger.Error(String.Format("Error loading Zinstabelle from {0}", filepath), ex)
      Return Enumerable.Empty(Of SonderzinsEintrag)()
    End Try
  End Function

#End Region

#Region "Konstanten für die global.ini"

  ''' <summary>
  ''' Section names passed together with razv.ini for text blocks and greetings; the _UESA variants
  ''' hold the cover-letter texts.
  ''' </summary>
  Private Const _iniSectionGrussformel As String = "Grussformel"
  Private Const _iniSectionGrussformelUesa As String = "Grussformel_UESA"
  Private Const _iniSectionTextbaustein As String = "Textbaustein"
  Private Const _iniSectionTextbausteinUesa As String = "Textbaustein_UESA"

#End Region

End Class
End Namespace
