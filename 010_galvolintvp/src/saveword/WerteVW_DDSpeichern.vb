' Backs a Word save dialog: Init takes a SpeichernParameter2017 record and works out the
' document's state, such as the Akte, Sammelmahnung mode, whether the file counts as a Druckdatei
' and how it relates to the Postkorb. The Put…, Fuelle… and SetPostkorb… methods then push those
' values into the dialog's controls. New print file numbers are drawn through
' oWLL_GetNeueDruckdateiBezeichnung, which writes the reservation back into the record so later
' calls reuse it, and msDDNrReserviert keeps what the dialog was offered. Postkorb availability
' and the archive and web file checks cache their answers in instance fields, so one instance
' evaluates each only once. FuellePostkorbCombo must fill the Postkorb combo before a preselection
' is made, because selection matches entries by three-digit user number plus Trenner.
Imports System.IO
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.tvp.printword
Imports galvolin.tvp.SaveControls
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.GoZips
Imports galvolin.bu.dms.ui
Imports galvolin.ui
Imports galvolin.stm

Namespace saveword
  Partial Public Class WerteVW_DDSpeichern

    ''' <summary>
    ''' Relation of the open document to print files and Postkorb, set by Init; the order of its
    ''' checks decides between the values. UNDEFINED (0) remains until Init runs.
    ''' </summary>
    Public Enum PkStatus As Short
      UNDEFINED = 0
      KEINE_DD = 1
      DD_NICHT_POSTKORB
      DD_POSTKORB
      DD_POSTKORB_VERFUEGUNG_UNERLEDIGT
      DD_ABER_READONLY
      ''' <summary>The name the E-Versand program (028) tests for: the document has no print file yet.</summary>
      Document_Initialized = KEINE_DD
    End Enum

    ''' <summary>
    ''' Result of both FuelleDruckdateiCombo overloads. Sammelmahnung and undefined are negative so
    ''' they cannot clash with the plain 0/1 cases.
    ''' </summary>
    Public Enum DDStatus
      undefined = -1
      Sammelmahnung = -2
      Druckdatei = 1
      Keine_DD = 0
    End Enum

    ''' <summary>
    ''' Stored marker for a field left empty on purpose. PutSchlagwort and PutRubrik clear the
    ''' selection when they see it, and NimmInhaltOderLeerkennzeichnerOBS produces it for null or ""
    ''' input.
    ''' </summary>
    Private Const gks_AbsichtlichLeereintrag = "solleer"

    Private msAktennummer As String 'ZUM LESEN
    Private msSammelaktennummern As String 'ZUM LESEN
    Private mbSammelmahnungsModus As Boolean 'ZUM LESEN
    ''' <summary>
    ''' Written by Init and by Var_StatusDDundPK; the print file and overwrite methods branch on it.
    ''' </summary>
    Private mPostkorbStatus As PkStatus
    Private mDDEakteID As Integer 'ZUM LESEN
    Private msIDsLinked As String 'ZUM LESEN
    Private msBezPostkorbKurz As String 'ZUM LESEN
    ''' <summary>
    ''' Filled lazily on first read of Var_msBezPostkorbLang.
    ''' </summary>
    Private msBezPostkorbLang As String = Nothing 'ZUM LESEN (Dialogtitel-Erweiterung)
    ''' <summary>
    ''' Full path of the document as it was opened (oSaveData.sDDNr); the source for the existing
    ''' print file number, the extension and the read-only comparison.
    ''' </summary>
    Private msDateiNameAlt As String
    Private msCBemerkung As String

    ''' <summary>
    ''' undefined means "not evaluated yet" and triggers the one-time evaluation in
    ''' GetPostkorbVerfuegbarkeit.
    ''' </summary>
    Public Enum PostkorbVerfuegbarkeit
      undefined = -1
      enabled = 0
      disabled = 1
      disabled_mobil = 2
    End Enum
    ''' <summary>
    ''' Cache for GetPostkorbVerfuegbarkeit. GetPostkorbTag(False) and a failed FuellePostkorbCombo
    ''' overwrite it with disabled.
    ''' </summary>
    Private mePostkorbVerf As PostkorbVerfuegbarkeit
    ''' <summary>
    ''' Number reserved during the current dialog run. Both FuelleDruckdateiCombo overloads reset it
    ''' first, and GibNeueOderReservierteDDNummer refuses to draw another while it is set.
    ''' </summary>
    Private msDDNrReserviert As String

    ''' <summary>
    ''' Per-instance caches keyed by the Akte number string, created on first use; only successful
    ''' lookups are stored.
    ''' </summary>
    Private dWebAkten As Dictionary(Of String, Boolean) = Nothing
    Private dArchivAkten As Dictionary(Of String, Boolean) = Nothing

#Region "Konstanten/Globale Werte"

    'Alle gemeinsamen Werte (Variablen, Collections ...)
    '===================================================
    Private oXPTrace As XPTrace 'das zugehörige Trace
    Private msRaWordIni As String
    ''' <summary>
    ''' The caller's save record. Nearly every Put/Get member reads it, so Init has to run before
    ''' them.
    ''' </summary>
    Private oSaveData As SpeichernParameter2017

    ''' <summary>
    ''' Placeholder offered as the second entry of the simple print file combo when no new number
    ''' has been reserved.
    ''' </summary>
    Public ReadOnly Property PH_NEUE_DDNUMMER As String
      Get
        Return "<NEU>"
      End Get
    End Property

  ''' <summary>
  ''' Public so callers can override the status Init derived; the print file combo methods read it
  ''' through this property.
  ''' </summary>
  Public Property Var_StatusDDundPK() As PkStatus
    Get
      Return mPostkorbStatus
    End Get
    Set(ByVal value As PkStatus)
      mPostkorbStatus = value
    End Set
  End Property

    'für $Bearbeitungsstatus$, $Bemerkung$, $Unterordner$ (anders "bedient")
    Public ReadOnly Property ControlValue_Bearbeitungsstatus() As Integer
      Get
        Return oSaveData.iWorkprogressStatus2
      End Get
    End Property

    'für $Bemerkung$
    Public ReadOnly Property ControlText_Bemerkung() As String
      Get
        Return msCBemerkung
      End Get
    End Property

    'für $Unterordner$
  Public ReadOnly Property ControlText_Unterordner() As String
    Get
      Return oSaveData.sUnterordner
    End Get
  End Property

  Public ReadOnly Property Var_Aktennummer As String
    Get
      Return msAktennummer
    End Get
  End Property

    Public ReadOnly Property Var_Sammelakten As String
      Get
        Return msSammelaktennummern
      End Get
    End Property

  Public ReadOnly Property Var_bSammelmahnungsModus As Boolean
    Get
      Return mbSammelmahnungsModus
    End Get
  End Property

    Public ReadOnly Property Var_mDDEakteID As Integer
      Get
        Return mDDEakteID
      End Get
    End Property

  Public ReadOnly Property Var_msIDsLinked As String
    Get
      Return msIDsLinked
    End Get
  End Property

   'Postkorbname (kurz)
    Public ReadOnly Property Var_msBezPostkorbKurz As String
      Get
        Return msBezPostkorbKurz
      End Get
    End Property

    'Postkorbname (lang)
    Public ReadOnly Property Var_msBezPostkorbLang As String
      Get
        ' Looked up once; an empty or Nothing result is fetched again on the next read.
        If String.IsNullOrEmpty(msBezPostkorbLang) = True Then
          msBezPostkorbLang = GetCurrentNameForPostkorb(False, False, False)
        End If
        Return msBezPostkorbLang
      End Get
    End Property

    Public ReadOnly Property DDNrReserviert() As String
      Get
        Return msDDNrReserviert
      End Get
    End Property

    Public ReadOnly Property WebAkteMoeglich() As Boolean
      Get
        Return oSaveData.bWebAkte
      End Get
    End Property

    ''' <summary>
    ''' Six non-breaking spaces (Chr(160)). They separate the three-digit user number from the name
    ''' in the Postkorb list, and SetPostkorbBenutzer searches by that exact prefix.
    ''' </summary>
    Public ReadOnly Property Trenner() As String
      Get
        Return StrDup(6, Chr(160))
      End Get
    End Property

#End Region


    ''' <summary>
    ''' Evaluated once and then served from mePostkorbVerf. Sammelmahnung mode wins over the
    ''' platform checks, which win over the mobile case; only when none applies is the Postkorb
    ''' enabled.
    ''' </summary>
    Private Function GetPostkorbVerfuegbarkeit() As PostkorbVerfuegbarkeit
      If mePostkorbVerf = PostkorbVerfuegbarkeit.undefined Then
        If mbSammelmahnungsModus = True Then
          'Postkorbfunktion Sammelmahnungen aus Formular VW_Fristen ist [im Wordtemplate] DEAKTIVIERT!
          mePostkorbVerf = PostkorbVerfuegbarkeit.disabled
        ElseIf (galvolin.tvp.Helper.IsSelvoLioOne = True And galvolin.tvp.Helper.CloudBoxAktiv() = True) Or galvolin.tvp.Helper.AufParameterAktiv(100, 0) Then
          mePostkorbVerf = PostkorbVerfuegbarkeit.disabled
        ElseIf galvolin.tvp.Helper.IsRMMobilBox = True Then
          mePostkorbVerf = PostkorbVerfuegbarkeit.disabled_mobil
        Else
          mePostkorbVerf = PostkorbVerfuegbarkeit.enabled
      End If
      End If
      Return mePostkorbVerf
    End Function

    ''' <summary>
    ''' False forces disabled and caches it, so IsMobilWithPostkorb and later calls also see
    ''' disabled. True defers to the cached evaluation. Any exception yields enabled without
    ''' touching the cache.
    ''' </summary>
    Public Function GetPostkorbTag(ByVal EAkteMitPostkorb As Boolean) As PostkorbVerfuegbarkeit
      Try
        If EAkteMitPostkorb = False Then
          mePostkorbVerf = PostkorbVerfuegbarkeit.disabled
          Return mePostkorbVerf
        Else
          Return GetPostkorbVerfuegbarkeit()
      End If
      Catch ex As Exception
        Return PostkorbVerfuegbarkeit.enabled
      End Try
    End Function

    ''' <summary>
    ''' True only when the evaluation resulted in disabled_mobil; a cached disabled from
    ''' GetPostkorbTag(False) makes this False.
    ''' </summary>
    Public Function IsMobilWithPostkorb() As Boolean
      Return GetPostkorbVerfuegbarkeit() = PostkorbVerfuegbarkeit.disabled_mobil
    End Function

    ''' <summary>
    ''' Sets only the trace. Every other field keeps its type default, so mePostkorbVerf starts at 0
    ''' (enabled) rather than undefined.
    ''' </summary>
    Public Sub New(ByRef oTrace As XPTrace)
      oXPTrace = oTrace
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("WerteVW_DDSpeichern", "Initialize Ex")
    End Sub

    ''' <summary>
    ''' Resets every result field to "not known". The -1 values for iPostkorbIN and
    ''' iWorkprogressStatus2 are what GetPostkorbCheckOrNot and the status control treat as unset.
    ''' </summary>
    Public Sub New(ByRef oTrace As XPTrace, ByVal sRawordINI As String)
      oXPTrace = oTrace
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("WerteVW_DDSpeichern", "Initialize")
      msRaWordIni = sRawordINI

      'im Konstruktor werden alle Ergebnis-Daten (Var_...) gelöscht, Funktionen Init() weiter unten...
      '===============================================================================================
      msAktennummer = Nothing
      msSammelaktennummern = Nothing
      mbSammelmahnungsModus = False
      oSaveData = Nothing
      oSaveData.sPostkorbOUT = Nothing
      oSaveData.iPostkorbIN = -1
      oSaveData.bHatUnerledigteVerfugungen = False
      oSaveData.sRubrik = Nothing
      oSaveData.sSchlagwort = Nothing
      oSaveData.sUnterordner = Nothing
      oSaveData.sDKSvonAn = Nothing
      oSaveData.iWorkprogressStatus2 = -1
      oSaveData.sBemerkung = Nothing
      oSaveData.bWebAkte = False
      mDDEakteID = Nothing
      msIDsLinked = Nothing
      msBezPostkorbKurz = Nothing
      msDateiNameAlt = Nothing
      mPostkorbStatus = PkStatus.UNDEFINED
      msCBemerkung = Nothing
      ' Marks Postkorb availability as not yet evaluated, so the first GetPostkorbVerfuegbarkeit
      ' call computes it.
      mePostkorbVerf = PostkorbVerfuegbarkeit.undefined
      msDDNrReserviert = Nothing
    End Sub

    '**********************************************************************************************************************
    Private Function IsFileDruckdatei_AnalogWLL(ByVal sFilename As String) As Boolean
      'eine Druckdatei (version 7)
      '---------------------------
      'ELOAKTEN-Pool:   ELOAKTEN.D####                       (#### = Druckdateinummer!)
      'PRIVAT:          BENUTZER\([B###]|ZENTRAL)\TEXT\D[1-9]+([-]([8-9]|[1-9][0-9]+)\.[A-Z]{3,4}

      Dim iPos As Integer
      ' Stays False unless a path through all checks sets it. Every Exit Try, and an exception
      ' after the message box, lead to False.
      Dim isDD As Boolean = False
      Try
        If String.IsNullOrEmpty(sFilename) Then
          If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("IsFileDruckdatei_AnalogWLL", "no file")
          Exit Try
        Else
          If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("IsFileDruckdatei_AnalogWLL", sFilename)
        End If

      ' Uppercasing makes the D prefix, the "\TEMP\" test and the extension list case-insensitive.
      sFilename = sFilename.ToUpper()
      ' Any path with a TEMP folder segment is never a print file.
      If sFilename.Contains("\TEMP\") Then
        Exit Try
      End If
      ' The name alone is parsed from here on; the full path is only needed again for the pool
      ' check.
      Dim sDDNummer = Path.GetFileName(sFilename)

      If sDDNummer.StartsWith("D") Then
        iPos = InStr(sDDNummer, ".")
        ' InStr is 1-based, so "D1.RTF" gives 3 (accepted) and "D.RTF" gives 2 (rejected).
        If iPos < 3 Then
          'mindestens D1.*
          Exit Try
        Else
          ' Example "D12.DOCX": the dot is at 4, ext becomes "DOCX" and the number part Mid(…, 2,
          ' 2) becomes "12".
          Dim ext = Mid(sDDNummer, iPos + 1)
          sDDNummer = Mid(sDDNummer, 2, iPos - 2)
          iPos = InStr(sDDNummer, "-")
          ' A dash splits number and sub-number, e.g. "D5-12.RTF" gives "5" and "12". The
          ' sub-number must be exactly two characters with a value of at least 8, so "D5-3" fails
          ' while "D5-08" and "D5-12" pass.
          If (iPos <> 0) Then
            Dim sSubNummer = Mid(sDDNummer, iPos + 1)
            sDDNummer = Left(sDDNummer, iPos - 1)
            If (Len(sSubNummer) <> 2) OrElse (Val(sSubNummer) < 8) OrElse Not IsNumeric(sDDNummer) Then
              'mindestens D1-8.*: 2-stellig, gleich oder größer 8
              Exit Try
            End If
          End If
          'D{nummer} | D{nummer}-{minimum 2-stellige Subnummer}
          If (IsNumeric(sDDNummer) And Val(sDDNummer) > 0) Then

            ' Only these extensions can be print files; any other leaves isDD False without an
            ' error.
            Select Case ext
              Case "RTF", "DOC", "DOCX", "TXT", "CTF", "WCOC", "WCOX"
                'Druckdatei
                If sFilename.Contains("\") Then
                  ' With a path the file must lie inside the pool, and its first folder below the
                  ' pool must be "D" or "D" followed by a positive number. For example
                  ' POOL\D3\D12.DOC qualifies, but POOL\BENUTZER\… or a path outside the pool does
                  ' not.
                  Dim sPoolpath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
                  If sFilename.StartsWith(sPoolpath, StringComparison.OrdinalIgnoreCase) Then
                    iPos = sPoolpath.Length
                    Dim sPos1 = Mid(sFilename, iPos + 1)
                    iPos = InStr(sPos1, "\")
                    If iPos Then
                      sPos1 = Left(sPos1, iPos - 1)      'benutzer, datev, c, d
                      ' sFilename was uppercased above, so a lowercase "d" folder also matches
                      ' here.
                      If (sPos1.StartsWith("D")) Then
                        'd-Level!
                        If (sPos1.Length = 1) Then
                          'D
                          isDD = True
                        ElseIf IsNumeric(Mid(sPos1, 2)) AndAlso Val(Mid(sPos1, 2)) > 0 Then
                          'D1, d2, ..
                          isDD = True
                        End If
                      End If

                    End If
                  End If
                Else
                  'Name Ohne Pfad kann nur das Benutzerverzeichnis sein
                  isDD = True
                End If
            End Select

          Else
            'keine oder keine positive Nummer => Fehler
            Exit Try
          End If
        End If
      Else
        Exit Try
      End If
      Catch ex As Exception
        ' Shows the error instead of tracing it; isDD stays at whatever was set before the
        ' exception.
        MsgBox("Hier war ja noch nie ein Fehler, aber:" & vbCr & ex.Message, , "oWLL_IsFileDruckdatei")
      End Try
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceWordflow) Then oXPTrace.Monitor("IsFileDruckdatei_AnalogWLL", isDD.ToString)
      Return isDD
    End Function    'private function isDD

    '**********************************************************************************************************************
    Private Function oWLL_GetDDNrFromDocument(sDateiname As String) As String
      'darf in Sammelmahnungsmodus(!) ermittelt und
      'bereitgehalten werden.
      If Not String.IsNullOrEmpty(sDateiname) Then
        ' Builds "<last folder>\<name without extension>". For example ...\D7\D3.DOCX gives
        ' "D7\D3", and a bare "D3.DOCX" gives "D3" because its directory part has no separator.
        oWLL_GetDDNrFromDocument = Path.GetDirectoryName(sDateiname)
        If (oWLL_GetDDNrFromDocument.LastIndexOf(System.IO.Path.DirectorySeparatorChar) >= 0) Then
          oWLL_GetDDNrFromDocument = oWLL_GetDDNrFromDocument.Substring(oWLL_GetDDNrFromDocument.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)
          oWLL_GetDDNrFromDocument &= System.IO.Path.DirectorySeparatorChar
        Else
          oWLL_GetDDNrFromDocument = String.Empty
        End If
        ' An empty input skips all of this and returns String.Empty after a trace entry.
        oWLL_GetDDNrFromDocument &= Path.GetFileNameWithoutExtension(sDateiname)
      Else
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("oWLL_GetDDNrFromDocument", "Dateiname leer")
        oWLL_GetDDNrFromDocument = String.Empty
    End If
  End Function   'private function getDDNrFromDocument

  ''' <summary>
  ''' The print file number to save under, as oWLL_GetDDNrFromDocument gives it ("D7\D3"): the one reserved already, else the
  ''' next one drawn by the print file numbering of Selvolio.Office, which then stands reserved in sReserviert.
  ''' </summary>
  Private Function oWLL_GetNeueDruckdateiBezeichnung(ByRef sReserviert As String) As String
    ' The ByRef argument is both cache and output, so callers passing oSaveData.sReservierteDDNr
    ' get the same number back on every call once one is drawn.
    If Not String.IsNullOrEmpty(sReserviert) Then Return sReserviert
    Dim sFilename As String = String.Empty, sShortFilename As String = String.Empty
    Dim lDDNr As Integer, lBenutzer As Integer
    ' The name numbering call fills sFilename with the full path of the next print file; lDDNr and
    ' lBenutzer are not used here.
    Call New Selvolio.Office.Druckdateien.DruckdateiNummer().DDNummer_GetNextDD(sFilename, sShortFilename, lDDNr, lBenutzer)
    sReserviert = oWLL_GetDDNrFromDocument(sFilename)
    Return sReserviert
  End Function


  ''' <summary>
  ''' Must run before the fill and query methods because it stores oSaveData and derives every Var_
  ''' value from it. Any exception is only traced, which leaves later fields at their constructor
  ''' values.
  ''' </summary>
  Public Sub Init(ByVal oSaveDataInput As SpeichernParameter2017, ByVal sSammelakte As String, bAufrufArchivierung As Boolean, sGebührenBemerkung As String)
      'TEXTFELDER FÜLLEN ....
      Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("WerteVW_DDSpeichern", "Init(Form)")

        oSaveData = oSaveDataInput

        msAktennummer = oSaveData.sAktennummer
        msSammelaktennummern = sSammelakte
      ' Sammelmahnung mode needs both a non-empty collective Akte list and the parameter check;
      ' Len on Nothing gives 0.
      mbSammelmahnungsModus = (Len(msSammelaktennummern) > 0) AndAlso AufParameterAktiv(14127, 0)

      msBezPostkorbKurz = GetCurrentNameForPostkorb(True, False, False)

      ' The old file name decides everything below; a name that does not pass
      ' IsFileDruckdatei_AnalogWLL makes the status KEINE_DD.
      msDateiNameAlt = oSaveData.sDDNr

      ' The checks run in priority order: read-only beats open Verfügungen, which beats an
      ' assigned Postkorb. A read-only file that is also in a Postkorb therefore becomes
      ' DD_ABER_READONLY.
      If IsFileDruckdatei_AnalogWLL(msDateiNameAlt) = True Then
        mDDEakteID = oSaveData.iID
        If oSaveData.bDocumentIsReadOnly Then
            'DD nicht im Postkorb: schreibgeschützt und nicht verschiebbar
            mPostkorbStatus = PkStatus.DD_ABER_READONLY
        ElseIf oSaveData.bHatUnerledigteVerfugungen Then
            '(wenn = True, sielt der PK-Eintrag keine feste Verbindung mehr zur Druckdatei)
            'Moveable deaktivieren, DD-Eintrag deaktivieren
            mPostkorbStatus = PkStatus.DD_POSTKORB_VERFUEGUNG_UNERLEDIGT
          ElseIf oSaveData.iPostkorbIN > -1 Then
            ' iPostkorbIN of 0 counts as in the Postkorb here; only -1 means none.
            mPostkorbStatus = PkStatus.DD_POSTKORB
          Else
            mPostkorbStatus = PkStatus.DD_NICHT_POSTKORB
          End If
        Else
          mPostkorbStatus = PkStatus.KEINE_DD
        End If
        If oXPTrace.RADebugFlag() Then
          oXPTrace.Monitor("Init", mPostkorbStatus.ToString)
        End If

        ' Priority of the remark: a fixed text in Sammelmahnung mode, else the fee remark if
        ' given, else the remark stored in the record.
        If mbSammelmahnungsModus Then
          msCBemerkung = "OPListe / Sammelmahnung"
        Else
          If Not String.IsNullOrEmpty(sGebührenBemerkung) Then
            msCBemerkung = sGebührenBemerkung
          Else
            msCBemerkung = oSaveData.sBemerkung
          End If
        End If
        If oXPTrace.RADebugFlag() Then
          If msCBemerkung Is Nothing Then
            oXPTrace.Monitor("WerteVW_DDSpeichern", "Init: Bemerkung", "[Nothing]")
          Else
            oXPTrace.Monitor("WerteVW_DDSpeichern", "Init: Bemerkung", msCBemerkung)
          End If
        End If

      Catch ex As Exception
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("WerteVW_DDSpeichern", "Init", ex.Message)
      End Try
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceWordflow) Then oXPTrace.Monitor("WerteVW_DDSpeichern", "Init(Form)")
    End Sub


    Public Function GetUnterordnerGefiltert(ctrlSubFolder As EATreeCombo) As String
      'für Unterordner
      'einige Prüfungen und Korrekturen, Wert wieder zurückgeben
      '--------------------------------------------------------------------------------
      'Datenformat: Akte<TAB>Unterordner

    Dim sID As String

    ' A null key and a key containing a backslash both come back as String.Empty.
    sID = ctrlSubFolder.SelectedID  'Combobox-Key (Key, System)
    If String.IsNullOrEmpty(sID) Then
      sID = String.Empty
    ElseIf sID.Contains("\") Then
      sID = String.Empty
    End If
      Return sID
    End Function


    ''' <summary>
    ''' Fills the subfolder tree combo; the Akte goes first because SelectedID is resolved against
    ''' the loaded Akte.
    ''' </summary>
    Private Sub PutUnterordner(ByRef ctrlSubFolder As EATreeCombo, sValue As String, Optional ByVal sAktenNr As String = Nothing)
      'Unterordner in ctrlUNter anzeigen
      'nicht zuständig: Checkverhalten!

      '1. Akten nummer setzn
      If sAktenNr IsNot Nothing Then
        ' Assigned only when different, so an Akte that is already loaded is not set again.
        If ctrlSubFolder.Akte <> sAktenNr Then
          ctrlSubFolder.Akte = sAktenNr
        End If
      End If
      '2. Key setzen, das setzt die Selecteditm-Eigenschaft
      If Not sValue Is Nothing Then ctrlSubFolder.SelectedID = sValue

      '3. ctrlUnter einschalten, wenn Bedingungen dazu bestehen, (nur manuell Deaktivieren, nicht per Eigenschaft geht kaputt)
      ctrlSubFolder.Enabled = (ctrlSubFolder.Count > 1)
    End Sub

    ''' <summary>
    ''' Public entry point using the stored subfolder and Akte from Init.
    ''' </summary>
    Public Sub PutUnterordner(ByRef ctrlSubFolder As EATreeCombo)
      PutUnterordner(ctrlSubFolder, oSaveData.sUnterordner, msAktennummer)
    End Sub

    ''' <summary>
    ''' An empty keyword leaves the combo untouched, while the marker deliberately clears the
    ''' selection.
    ''' </summary>
    Public Sub PutSchlagwort(ByRef XPComfoSW As XPComfo)
      Dim s1 As String = oSaveData.sSchlagwort
      If Not String.IsNullOrEmpty(s1) Then
        If s1 = gks_AbsichtlichLeereintrag Then
          XPComfoSW.SelectedIndex = -1
        Else
          XPComfoSW.Text = s1
      End If
    End If
  End Sub

    ''' <summary>
    ''' Rubrik keys are matched by prefix: the first one or two characters plus a tab. "A" searches
    ''' "A&lt;TAB&gt;" and "12x" searches "12&lt;TAB&gt;"; no match leaves the selection as it was.
    ''' </summary>
    Public Sub PutRubrik(ByRef XPComfoRubrik As XPComfo)
      'Werte für XPComfoRubrik initialisieren

      Dim s1 As String = oSaveData.sRubrik
      Dim iNr As Integer
      ' Turned off before any selection is made.
      XPComfoRubrik.Ziffernwahl = False
      If Not String.IsNullOrEmpty(s1) Then
        If s1 = gks_AbsichtlichLeereintrag Then
          XPComfoRubrik.SelectedIndex = -1
        Else
          If s1.Length = 1 Then
            s1 = s1.Substring(0, 1) & vbTab
          Else
            s1 = s1.Substring(0, 2) & vbTab
          End If
          iNr = XPComfoRubrik.FindString(0, s1)
          If iNr > -1 Then XPComfoRubrik.SelectedIndex = iNr
        End If
    End If
  End Sub

    ''' <summary>
    ''' No stored key means a new context, defaulting to outgoing direction and no channel.
    ''' Otherwise the stored string is parsed and its channel, key and direction are copied into the
    ''' controls. Errors are only traced.
    ''' </summary>
    Public Sub PutValuesDKS(ByRef DK_VonAn As ctrlDKSVonAn, ByRef DK_Weg As cmbDKSWeg)
      Try
        If String.IsNullOrEmpty(oSaveData.sDKSvonAn) Then
          '=> Defaults für neuen Kontext:
          DK_VonAn.TheDKSValueObject.TheRichtung = New CDKSRichtung(EingangAusgangModi.Ausgang)
          DK_Weg.TheDKSWeg = TEnumDKSWeg.None
        Else
          Using oDks As CDKSVonAnValue = New CDKSVonAnValue(oSaveData.sDKSvonAn)
            DK_Weg.TheDKSValueObject = oDks.TheWeg
            DK_VonAn.TheDKSValueObject.TheKuerzel = oDks.TheKuerzel
            DK_VonAn.TheDKSValueObject.TheRichtung = oDks.TheRichtung
          End Using
        End If

      Catch ex As Exception
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("PutValuesDKS", ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Selects the entry whose text starts with sEmpfaenger, adding it first when missing. An empty
    ''' value selects entry 0.
    ''' </summary>
    Public Sub PutEmpfaengerAfterAkteHasChanged(ByRef cboAbsenderEmpfaenger As AbsenderEmpfaengerV2, sEmpfaenger As String)
      If String.IsNullOrEmpty(sEmpfaenger) = False Then
        If oXPTrace.RADebugFlag() Then
          oXPTrace.Monitor("PutEmpfaengerChanged", "aus DB")
        End If
        Dim i As Integer = cboAbsenderEmpfaenger.FindString(0, sEmpfaenger)
        If i = -1 Then
          'Wenn der Benutzer NEU Empfänger-Kuerzel eingibt, kann es in der Liste nicht gefunden werden
          i = cboAbsenderEmpfaenger.AddItem(sEmpfaenger)
        End If
        cboAbsenderEmpfaenger.ListIndex = i
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("PutEmpfaengerChanged", "ListIndex: " & cboAbsenderEmpfaenger.ListIndex.ToString)
      Else
        If oXPTrace.RADebugFlag() Then
          oXPTrace.Monitor("PutEmpfaengerChanged", "aus DB: LEER")
        End If
        cboAbsenderEmpfaenger.ListIndex = 0
      End If
    End Sub

    ''' <summary>
    ''' Both direction modes are forced to Ausgang before any value is placed.
    ''' </summary>
    Public Sub PutEmpfaenger(ByRef cboAbsenderEmpfaenger As AbsenderEmpfaengerV2)
      'Wert für Empfänger-Combo aus DB in UI anzeigen
      '---------------------------------
      'Datenformat:
      '    Normales Feld! AbsEmpf als <NR><TAB>AnzeigeText[<TAB>ADKS]

      'iNr   GGF Vertreteradresse
      Dim iNr As Integer = -1
      'gleich voreinstellen
      cboAbsenderEmpfaenger.DefaultEingangAusgangMode = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
      cboAbsenderEmpfaenger.EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang

      ' The Akte is assigned only when present and different from what the combo already holds.
      If Not String.IsNullOrEmpty(oSaveData.sAktennummer) AndAlso cboAbsenderEmpfaenger.Akte <> oSaveData.sAktennummer Then
        If oXPTrace.RADebugFlag() Then
          oXPTrace.Monitor("PutEmpfaenger", "put Akte")
        End If
        cboAbsenderEmpfaenger.Akte = oSaveData.sAktennummer
      End If

      ' -1 means no address number, so the stored text is used directly.
      If oSaveData.iAdressNummerGgfVertreter = -1 Then
        Call PutEmpfaengerAfterAkteHasChanged(cboAbsenderEmpfaenger, oSaveData.sAbsenderEmpfaenger)
      Else
        'Adressnummer <> -1
        If (oSaveData.iAdressNummerGgfVertreter > 0) Then
          ' Only positive numbers are looked up; 0 skips the lookup and falls through to the text
          ' path with iNr -1.
          iNr = GetEmpfängerIndexNeu(oSaveData.iAdressNummerGgfVertreter, cboAbsenderEmpfaenger)
        End If 'Sonst Nothing, also bei 0 nicht wieder in Liste suchen

        If (iNr > -1) Then
          If oXPTrace.RADebugFlag() Then
            oXPTrace.Monitor("PutEmpfaenger", "aus Liste")
          End If
          cboAbsenderEmpfaenger.ListIndex = iNr
        Else
          ' If the lookup failed and there is no stored text, ListIndex is left unchanged.
          If Not String.IsNullOrEmpty(oSaveData.sAbsenderEmpfaenger) Then
            If oXPTrace.RADebugFlag() Then
              oXPTrace.Monitor("PutEmpfaenger", "hinzugefuegt")
            End If
            iNr = cboAbsenderEmpfaenger.AddItem(oSaveData.sAbsenderEmpfaenger)
            cboAbsenderEmpfaenger.ListIndex = iNr
          End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Uppercased extension without dot, e.g. "x.docx" gives "DOCX". No old name gives Nothing, and a
  ''' name without extension gives "".
  ''' </summary>
  Private Function GetEndungFromDocument() As String
    Dim sEndung As String
    sEndung = Nothing
    If Not (String.IsNullOrEmpty(msDateiNameAlt)) Then
      sEndung = Path.GetExtension(msDateiNameAlt).ToUpper.Replace(".", String.Empty)
    End If
    Return sEndung
  End Function

  Private Function GetIndexTextformatOBS(sDatei As String, oComboBox As ComboBox) As Integer
    'bisher nicht genutzt, veraltet, OBSOLET
    Return oComboBox.FindStringExact(Path.GetExtension(sDatei.ToUpper).Replace(".", String.Empty), -1)
  End Function

  ''' <summary>
  ''' Always False under IsPD8. Otherwise True only when the profile entry reads 1, so a missing
  ''' entry ("" gives Val 0) means no proposal.
  ''' </summary>
  Private Function NeueNummerVorschlagen() As Boolean

    If IsPD8() Then Return False
    Dim bWert As String = RARuntime.Instance.RAGetProfile("Allgemein", "DDNummerNeueVorschlagen", "", msRaWordIni)
    Return Val(bWert) = 1
  End Function

  'ermittelt die nächste Druckdateinummer und reserviert sie (also die Sperrdatei gibt es dann schon)
  Public Function GibNeueOderReservierteDDNummer() As String

    ' Only the first call per dialog run draws a number. If msDDNrReserviert is already set, for
    ' example by FuelleDruckdateiCombo, a message box appears and Nothing is returned.
    If String.IsNullOrEmpty(msDDNrReserviert) Then 'bisher noch kein Aufruf getätigt
      msDDNrReserviert = oWLL_GetNeueDruckdateiBezeichnung(oSaveData.sReservierteDDNr)
      GibNeueOderReservierteDDNummer = msDDNrReserviert
    Else
      MsgBox("msDDNrReserviert = " & msDDNrReserviert, , "GibNeueOderReservierteDDNummer")
      Return Nothing 'sollte eigentlich nicht vorkommen
    End If

  End Function

  ''' <summary>
  ''' Variant for the DDNummerAuswahl control, branching on the status from Init: read-only
  ''' documents get a fresh number with the control disabled, existing print files show their
  ''' number, and non-print documents get a new number and the profile's format.
  ''' </summary>
  Public Function FuelleDruckdateiCombo(ByRef ctrlDDNummer As DDNummerAuswahl) As DDStatus
    'Druckdatei(en) implementieren
    '-----------------------------
    Dim iStatus As DDStatus = DDStatus.undefined
    Dim sDruckdateiNummer As String
    Dim sDruckdateiNummerVorschlag As String, sEndung As String
    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("FülleDruckdateiCombo")

    ' Cleared so msDDNrReserviert reflects only what this fill reserved.
    msDDNrReserviert = Nothing

    ' A read-only document cannot be overwritten, so it is saved under a newly reserved number and
    ' the control is locked.
    If Var_StatusDDundPK = PkStatus.DD_ABER_READONLY Then
      'Speicherung eines zur Eingangskontrolle überlassenen schreibgeschützten Dokuments
      msDDNrReserviert = oWLL_GetNeueDruckdateiBezeichnung(oSaveData.sReservierteDDNr)
      iStatus = DDStatus.Keine_DD

      sEndung = GetEndungFromDocument()

      '-------------------------------------------------------------------
      ctrlDDNummer.Init(msDDNrReserviert, sEndung, Nothing)
      ctrlDDNummer.Enabled = False
    ElseIf Var_StatusDDundPK <> PkStatus.KEINE_DD Then
      ' An existing print file status with no old name shows a message and inits an empty control;
      ' iStatus stays undefined.
      If msDateiNameAlt Is Nothing Then
        MsgBox("Alter Dateiname ist NOTHING!")
        ctrlDDNummer.Init(Nothing, Nothing, Nothing)
      Else
        '========================================================================
        'bestehende Bezeichnung holen
        '------------------------------------------
        sDruckdateiNummer = oWLL_GetDDNrFromDocument(msDateiNameAlt)
        sEndung = GetEndungFromDocument()

        ' In Sammelmahnung mode the existing number is fixed and the control is locked.
        If mbSammelmahnungsModus Then
          iStatus = DDStatus.Sammelmahnung
          ctrlDDNummer.Init(sDruckdateiNummer, sEndung, Nothing)
          ctrlDDNummer.Enabled = False
        Else
          iStatus = DDStatus.Druckdatei
          'neuen Namen vorschlagen, wenn im Profil-Schalter gesetzt
          '--------------------------------------------------------
          If NeueNummerVorschlagen() Then
            ' With the profile switch set, a real number is reserved and offered as the
            ' alternative; otherwise the control's own placeholder is offered.
            msDDNrReserviert = oWLL_GetNeueDruckdateiBezeichnung(oSaveData.sReservierteDDNr)
            sDruckdateiNummerVorschlag = msDDNrReserviert
          Else
            sDruckdateiNummerVorschlag = ctrlDDNummer.PHneueDDNummer
          End If

          ctrlDDNummer.Init(sDruckdateiNummer, sEndung, sDruckdateiNummerVorschlag)
        End If
      End If
    Else
      'bisher keine Druckdatendatei  (keine_dd)
      msDDNrReserviert = oWLL_GetNeueDruckdateiBezeichnung(oSaveData.sReservierteDDNr)
      ' The new number comes from the numbering call and the extension from the default print file
      ' format setting.
      iStatus = DDStatus.Keine_DD

      sDruckdateiNummer = msDDNrReserviert 'Bezeichnung aus DB
      ' The format comes from modRA_LIB.GetDruckdateiformat, not from the document, since there is
      ' no print file name to take it from.
      sEndung = modRA_LIB.GetDruckdateiformat(msRaWordIni, False, True) 'Endung aus DB

      ctrlDDNummer.Init(sDruckdateiNummer, sEndung, Nothing)
      ctrlDDNummer.Enabled = False
      ctrlDDNummer.Enabled = True
    End If 'Alter Dateiname?

    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceWordflow) Then oXPTrace.Monitor("FülleDruckdateiCombo", iStatus.ToString())
    Return iStatus
  End Function

  ''' <summary>
  ''' Variant for two plain combo boxes, with the same three branches. It additionally offers an
  ''' already reserved number from the record even when the profile switch is off, and stores in
  ''' ComboDD.Tag whether the profile switch asked for a proposal.
  ''' </summary>
  Public Function FuelleDruckdateiCombo(ByRef ComboDD As ComboBox, ByRef ComboF As ComboBox) As DDStatus


    'Druckdatei(en) implementieren
    '-----------------------------
    Dim iStatus As DDStatus = DDStatus.undefined
    Dim sDruckdateiNummer As String, sDruckdateiNummerAlt As String
    Dim sEndung As String
    Dim iPlace As Integer = 0
    Try
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("FülleDruckdateiCombo")

      ' Cleared so msDDNrReserviert reflects only what this fill reserved.
      msDDNrReserviert = Nothing
      ' In this branch sDruckdateiNummerAlt stays Nothing, so the number combo ends up in Simple
      ' style with a single entry.
      If Var_StatusDDundPK = PkStatus.DD_ABER_READONLY Then
        'Speicherung eines zur Eingangskontrolle überlassenen schreibgeschützten Dokuments
        msDDNrReserviert = oWLL_GetNeueDruckdateiBezeichnung(oSaveData.sReservierteDDNr)
        iStatus = DDStatus.Keine_DD
        sDruckdateiNummer = msDDNrReserviert
        sDruckdateiNummerAlt = Nothing

        sEndung = GetEndungFromDocument()

      ElseIf Var_StatusDDundPK <> PkStatus.KEINE_DD Then

        'bestehende Bezeichnung holen
        '------------------------------------------
        If msDateiNameAlt Is Nothing Then
          MsgBox("Alter Dateiname ist NOTHING!")
          sDruckdateiNummer = Nothing
          sDruckdateiNummerAlt = Nothing
          sEndung = Nothing
      Else

          sDruckdateiNummer = oWLL_GetDDNrFromDocument(msDateiNameAlt)
          sEndung = GetEndungFromDocument()

          If mbSammelmahnungsModus Then
            iStatus = DDStatus.Sammelmahnung
            sDruckdateiNummerAlt = Nothing
          Else
            iStatus = DDStatus.Druckdatei
            ' iPlace is 1 only for the profile switch; it is written to ComboDD.Tag below.
            If NeueNummerVorschlagen() Then iPlace = 1

            ' A number already reserved in the record is reused by the reservation call, so
            ' reopening the dialog offers the same number instead of drawing another.
            If iPlace = 1 OrElse Not String.IsNullOrEmpty(oSaveData.sReservierteDDNr) Then
              'neuen Namen vorschlagen, wenn im Profil-Schalter gesetzt
              '--------------------------------------------------------
              msDDNrReserviert = oWLL_GetNeueDruckdateiBezeichnung(oSaveData.sReservierteDDNr)

              sDruckdateiNummerAlt = msDDNrReserviert
            Else
              ' Without a proposal the "<NEU>" placeholder is the second entry.
              sDruckdateiNummerAlt = PH_NEUE_DDNUMMER
            End If
          End If
      End If
    Else

      'bisher keine Druckdatendatei  (keine_dd)
      msDDNrReserviert = oWLL_GetNeueDruckdateiBezeichnung(oSaveData.sReservierteDDNr)
      ' The number is new and the format is the default setting.
      iStatus = DDStatus.Keine_DD

      sDruckdateiNummer = msDDNrReserviert 'Bezeichnung aus DB
      sDruckdateiNummerAlt = Nothing
        sEndung = modRA_LIB.GetDruckdateiformat(msRaWordIni, False, True) 'Endung aus DB

      End If 'Alter Dateiname?

      ' Exceptions before this point skip the combo setup but keep the status computed so far.
      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("FülleDruckdateiCombo", "InitDDNummerUndFormat")
      'ohne Kombi-Logik
      InitDDNummerUndFormat(ComboDD, ComboF, sDruckdateiNummer, sEndung, sDruckdateiNummerAlt)
      ' Set even on the Sammelmahnung and read-only paths, where it stays 0.
      ComboDD.Tag = iPlace
    Catch ex As Exception
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("FülleDruckdateiCombo", ex.Message)
    End Try

    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceWordflow) Then oXPTrace.Monitor("FülleDruckdateiCombo", iStatus.ToString())
    Return iStatus
  End Function

  ''' <summary>
  ''' Clears and refills the number combo. The first entry is the current number; an optional second
  ''' one is the alternative, and without it the combo becomes Simple. The format index found for
  ''' sEndung is left in cboFormat.Tag for the caller.
  ''' </summary>
  Private Sub InitDDNummerUndFormat(ByRef cboDDNummer As ComboBox, ByRef cboFormat As ComboBox, sDruckdatei1 As String, sEndung As String, Optional sDruckdatei2 As String = Nothing)
    '(wird nur 1x aufgerufen!)
    Dim iIndex As Integer = -1
    'Liste leeren
    '------------------------------------------------------------------------------------------------
    cboDDNummer.Items.Clear()

    ' With an empty first number the list stays empty and cboFormat.Tag gets -1.
    If Not String.IsNullOrEmpty(sDruckdatei1) Then
      'Anzeige mit D\D (parameterbasiert)
      GibAnzeigeDD(sDruckdatei1)
      cboDDNummer.Items.Add(sDruckdatei1)

      'Formatindex bestimmen (bei CB Format wird nichts mehr gemacht!)
      iIndex = GetIndexFormat(cboFormat, sEndung)

      ' The Simple style is set only when there is no second entry.
      If String.IsNullOrEmpty(sDruckdatei2) Then
        'modus SIMPLE: kein Wechsel, kein Dropdown!
        cboDDNummer.DropDownStyle = ComboBoxStyle.Simple
      Else
        'die neue nummer anbieten
        '==========================
        GibAnzeigeDD(sDruckdatei2)
        cboDDNummer.Items.Add(sDruckdatei2)
      End If
    End If
    ' Written whether or not a number was shown.
    cboFormat.Tag = iIndex
  End Sub

  ''' <summary>
  ''' Empty format gives index 0; an unknown format gives FindStringExact's -1.
  ''' </summary>
  Private Function GetIndexFormat(ByRef cboFormat As ComboBox, sFormat As String) As Integer
    Dim iIndex As Integer = 0
    If String.IsNullOrEmpty(sFormat) = False Then
      iIndex = cboFormat.FindStringExact(sFormat)
    End If
    Return iIndex
  End Function

  ''' <summary>
  ''' Changes the caller's string in place: a leading "D\D" loses its first two characters, so
  ''' "D\D3" is shown as "D3".
  ''' </summary>
  Private Sub GibAnzeigeDD(ByRef sDruckdatei As String)
    If String.IsNullOrEmpty(sDruckdatei) = False Then
      If sDruckdatei.StartsWith("D\D") Then
        'Default: d\d anzeigen
        sDruckdatei = sDruckdatei.Substring(2)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Null or "" becomes the empty-on-purpose marker; anything else passes unchanged.
  ''' </summary>
  Public Function NimmInhaltOderLeerkennzeichnerOBS(ByVal sValue As String) As String
    Dim sResult As String
    If (sValue Is Nothing OrElse sValue = "") Then
      sResult = gks_AbsichtlichLeereintrag
    Else
      sResult = sValue
    End If
    Return sResult
  End Function

  ''' <summary>
  ''' E.g. 5 gives "005" plus the six-space Trenner, matching the Postkorb list entries; a negative
  ''' number gives "" so no search happens.
  ''' </summary>
  Private Function GetBenutzerMitTrenner(ByVal iNr As Integer) As String
    If iNr > -1 Then
      Return iNr.ToString("000") & Trenner
    Else
      Return String.Empty
    End If
  End Function

  '###########################################################################
  '## AkteAbgelegtUndArchiviert (OBS)
  '## ------------------------
  '## Beschreibung:   Prüft, ob Akte abgelegt (Eigenschaft) und archiviert ist
  '## Parameter:
  '## 	oAkte	-> Akte
  Public Function AkteAbgelegtUndArchiviert(oAkte As clsAkte, Optional bMitMeldung As Boolean = True) As Boolean

    ' False unless there is an Akte with a number and it counts as archived.
    Dim bWert As Boolean = False
    Dim sAktennummergo As String = Nothing
    If oAkte IsNot Nothing Then
      sAktennummergo = oAkte.sAktennummer
    End If
    If String.IsNullOrEmpty(sAktennummergo) = False Then

      ' When this parameter is active, the abgelegt flag is ignored and AkteArchiviert runs in its
      ' test mode.
      Dim bPrüfungOhneArchivprüfung = AufParameterAktiv(20996, 0)
      If oAkte.bAkteIstAbgelegt Or bPrüfungOhneArchivprüfung Then
        If AkteArchiviert(sAktennummergo, bPrüfungOhneArchivprüfung) Then
          bWert = True
          If bMitMeldung Then ZeigeRAMsgBox("Die Akte " & sAktennummergo & " ist abgelegt und archiviert. Eine Speicherung in den " & Var_msBezPostkorbLang & " ist ausschließlich nach Reaktivierung der Akte möglich.", True, "Schnittstelle MS Word")
      End If
    End If

    End If
    Return bWert
  End Function     'sub AkteAbgelegt


  ''' <summary>
  ''' Answers from the per-instance cache when possible. Test mode treats the number before "/" as
  ''' archived when even, e.g. "124/20" is True and "7/20" is False. A number without "/" makes
  ''' Substring throw, which returns False without caching.
  ''' </summary>
  Public Function AkteArchiviert(sAktennummero As String, bTestModus As Boolean) As Boolean

    'Prüft, ob Akte archiviert ist
    'nur BOOLEAN-Rückgabe, kein Fehlercheck, keine Meldung
    '------------------------

    Dim bWert As Boolean = False  'bei Problemen zur Vermeidung von Folgefehlern
    Try
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceNetzdetails) Then oXPTrace.Monitor("AkteArchiviert", sAktennummero)
      ' The first call only creates the dictionary and goes on to compute; later calls check it
      ' first.
      If dArchivAkten Is Nothing Then
        dArchivAkten = New Dictionary(Of String, Boolean)
      ElseIf dArchivAkten.ContainsKey(sAktennummero) Then
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("AkteArchiviert", "already read")
        bWert = dArchivAkten.Item(sAktennummero)
        Exit Try
      End If

   If bTestModus Then
        bWert = CInt(sAktennummero.Substring(0, sAktennummero.IndexOf("/"))) Mod 2 = 0
   Else
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("AkteArchiviert", "call GoContainerFile.HasZip")
        bWert = GoContainerFile.HasZip(New Aktennummer(sAktennummero), True)
   End If

      ' Reached only without an exception, so failed checks are retried on the next call.
      dArchivAkten.Add(sAktennummero, bWert)

  Catch ex As Exception
    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("AkteArchiviert", ex.Message)
  End Try

    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceWordflow) Then oXPTrace.Monitor("AkteArchiviert", bWert.ToString)
    Return bWert
  End Function

  ''' <summary>
  ''' Same caching scheme as AkteArchiviert: a per-instance dictionary keyed by Akte number, and
  ''' results are stored only when the lookup did not throw.
  ''' </summary>
  Public Function WebAkteVorhanden(sAktennummero As String) As Boolean
    'nur BOOLEAN-Rückgabe, kein Fehlercheck, keine Meldung
    '------------------------

    Dim bWert As Boolean = False  'bei Problemen zur Vermeidung von Folgefehlern
    Dim oAktennummerObject As galvolin.bu.dms.DMSData.Aktennummer

    Try
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceWordflow) Then oXPTrace.Monitor(Me.GetType.Name, "WebAkteVorhanden", sAktennummero)
      If (dWebAkten Is Nothing) Then
        dWebAkten = New Dictionary(Of String, Boolean)
      ElseIf dWebAkten.ContainsKey(sAktennummero) Then
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("WebAkteVorhanden", "already read")
        bWert = dWebAkten.Item(sAktennummero)
        Exit Try
      End If

      ' The number is parsed into an Aktennummer to construct the WebAkte object.
      oAktennummerObject = New galvolin.bu.dms.Data.Aktennummer(sAktennummero)
      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("WebAkteVorhanden", "Akte für Web: " & oAktennummerObject.Akte)
      Using oWebAkteV2 = New galvolin.bu.dms.Data.WebAkte(oAktennummerObject)
        ' The WebAkte object is disposed right after the single existence check.
        bWert = oWebAkteV2.WebAkteExists(sAktennummero)
      End Using

      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("WebAkteVorhanden", "WebAkteID.Exists = " & bWert.ToString)

      dWebAkten.Add(sAktennummero, bWert)
    Catch ex As Exception
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor(Me.GetType.Name, "WebAkteVorhanden", ex.Message)
    End Try

    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceWordflow) Then oXPTrace.Monitor(Me.GetType.Name, "WebAkteVorhanden", bWert.ToString)
    Return bWert
  End Function


  ''' <summary>
  ''' Starts True and is checked only when the control is visible, so hidden controls and exceptions
  ''' count as sufficient. Only a visible control without a full key shows the message and returns
  ''' False.
  ''' </summary>
  Public Function IsDKSkeyGoodEnough(oCtrlDKSVonAn As ctrlDKSVonAn) As Boolean

    'Dokumentenkennung vorhanden?
    '----------------------------
    Dim bWert As Boolean = True   '(Funktions)reaktionsfählig im Fehlerfall!

    Try
      If oCtrlDKSVonAn.Visible Then
        bWert = oCtrlDKSVonAn.TheDKSValueObject.isFullSet
      End If
      Catch ex As Exception
    End Try

    If bWert = False Then
      ZeigeRAMsgBox("Bitte vergeben Sie eine Dokumentenkennung.", True, "Schnittstelle MS Word")
    End If

    Return bWert

  End Function
  ''' <summary>
  ''' False for KEINE_DD and DD_ABER_READONLY. Every other status, including UNDEFINED before Init,
  ''' allows overwriting.
  ''' </summary>
  Public Function UeberspeichernMoeglich() As Boolean
    'Datei kein readonly
    'Datei ist eine Druckdatei
    If mPostkorbStatus = WerteVW_DDSpeichern.PkStatus.KEINE_DD OrElse mPostkorbStatus = WerteVW_DDSpeichern.PkStatus.DD_ABER_READONLY Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Builds the Postkorb list. The tab-separated user list from clsEloPace gets a leading tab so
  ''' index 0 is a free slot, which then becomes the central entry "000&lt;sTrenner&gt;Zentraler …".
  ''' An exception before sListe exists returns Nothing.
  ''' </summary>
  Private Function GetPostkorbBenutzer(Optional ByVal sTrenner As String = Chr(1)) As String()
    'GetBenutzerliste [Benutzerstatus "ist im Unternehmen tätig" muss gesetzt sein!]
    '----------------------------------------------------------
    Dim sBenutzerliste As String
    Dim sListe() As String = Nothing

    Try
      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetPostkorbBenutzer", "read userlist")
      Dim oElopace As New clsEloPace
      sBenutzerliste = oElopace.GetUserNrNameString

      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetPostkorbBenutzer", "prepare userlist")
      If Not String.IsNullOrEmpty(sBenutzerliste) Then
        ' E.g. "001<Chr1>X<TAB>002<Chr1>Y" becomes {"", "001<Chr1>X", "002<Chr1>Y"}.
        sListe = Split(vbTab & sBenutzerliste, vbTab)
        ' The Chr(1) inside each entry is swapped for the requested separator; index 0 is skipped
        ' since it is overwritten below.
        If Not sTrenner = Chr(1) Then
          For i As Integer = 1 To UBound(sListe)
            sListe(i) = sListe(i).Replace(Chr(1), sTrenner)
          Next
        End If
      Else
        'Benutzerliste ist ungültig (meist nicht vorhanden)!"
        ReDim sListe(0)
      End If
      ' An empty user list also gets this central entry after ReDim, so the list always has at
      ' least one element when no exception occurred.
      sListe(0) = "000" & sTrenner & "Zentraler " & GetCurrentNameForPostkorb(False, False, False)

      Catch ex As Exception
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("GetPostkorbBenutzer", "Fehler", ex.Message)
    End Try

    Return sListe

  End Function

  ''' <summary>
  ''' Applies only a positive stored Postkorb; 0 (central) and -1 leave the combo as it is and
  ''' return False.
  ''' </summary>
  Public Function SetIndexPostkorbFix(ByRef cboPK As ComboBox) As Boolean
    Dim bWert As Boolean = False
    Dim iPK As Integer = oSaveData.iPostkorbIN
    If iPK > 0 Then
      'Postkorb festlegen
      bWert = SetPostkorbBenutzer(iPK, cboPK)
    End If
    Return bWert
  End Function

  ''' <summary>
  ''' A positive stored Postkorb wins; otherwise the user's saved preset is used, which
  ''' GibVoreinstellungPostkorb never returns below 0.
  ''' </summary>
  Public Sub SetPostkorbVorauswahl(ByRef cboPK As ComboBox)
    Dim iPK As Integer = oSaveData.iPostkorbIN
    If iPK > 0 Then
      If oXPTrace.RADebugFlag() Then
        oXPTrace.Monitor("SetPostkorbVorauswahl", "Postkorb Data: " & iPK.ToString)
      End If
    Else
      iPK = GibVoreinstellungPostkorb()
      If oXPTrace.RADebugFlag() Then
        oXPTrace.Monitor("SetPostkorbVorauswahl", "Postkorb Pre: " & iPK.ToString)
      End If
    End If
    Call SetPostkorbBenutzer(iPK, cboPK)
  End Sub
  ''' <summary>
  ''' Requires the list from FuellePostkorbCombo, whose entries start with the three-digit number
  ''' plus Trenner. Returns True only when the selected index changed.
  ''' </summary>
  Private Function SetPostkorbBenutzer(iBenutzer As Integer, ByRef cboPK As ComboBox) As Boolean
    'Parameter:
    '===========================================
    'iBenutzer = Ziel-Postkorbbenutzer
    '===========================================
    Dim bWert As Boolean = False  'Flag PK OK, sonst FALSE
    'Test auf IndexVorhandensein
    If cboPK.Items.Count <= 0 Then
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("SetPostkorbBen", "Liste nicht gefüllt")
    End If

    ' Negative numbers give "" and skip the search, leaving only the fallback below.
    Dim sBenutzer As String = GetBenutzerMitTrenner(iBenutzer)
    If String.IsNullOrEmpty(sBenutzer) = False Then
      ' FindString is a prefix search, so "005"+Trenner matches only the entry for user 5.
      Dim iEinstellAlt As Integer = cboPK.SelectedIndex
      'Ziel-Postkorb einstellen
      Dim iEinstellNeu As Integer = cboPK.FindString(sBenutzer)
      If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SetPostkorbBen", "found index: " & iEinstellNeu.ToString)

      ' A missing entry gives -1, which also counts as a change and clears the selection before
      ' the fallback runs.
      bWert = (iEinstellNeu <> iEinstellAlt)
      If bWert Then
        cboPK.SelectedIndex = iEinstellNeu
      End If

      End If
    ' Fallback: whenever nothing is selected and the list has entries, the first entry (the
    ' central Postkorb) is selected.
    If cboPK.SelectedIndex < 0 Then
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceException) Then oXPTrace.Monitor("SetPostkorbBen",
                    "Index ist -1!", "Anzahl Listenelement: " & cboPK.Items.Count.ToString())
      If cboPK.Items.Count > 0 Then
        cboPK.SelectedIndex = 0
      End If

    End If
    Return bWert
  End Function

  ''' <summary>
  ''' Fills the combo with the Trenner-separated list and hands the same array back through
  ''' BenutzerArray. A Nothing list disables the Postkorb in the availability cache.
  ''' </summary>
  Public Function FuellePostkorbCombo(ByRef cboPK As ComboBox, ByRef BenutzerArray As String()) As Boolean
    'Postkörbe als Liste in Combobox laden
    '============================================
    Dim bWert As Boolean = False

    Dim NeueBenutzerliste As String() = GetPostkorbBenutzer(Trenner)
    If NeueBenutzerliste IsNot Nothing Then
      cboPK.DataSource = NeueBenutzerliste
      BenutzerArray = NeueBenutzerliste
      bWert = True
    Else
      'Postkorb ist in diesem Kontext disabled
      mePostkorbVerf = PostkorbVerfuegbarkeit.disabled
    End If

    Return bWert
  End Function

  'Wurde Postkorb ausgewählt?
  '==============================================
  Public Function GetPostkorbCheckOrNot() As Boolean
    ' Any iPostkorbIN from 0 up counts as a chosen Postkorb; -1 is the unset value.
    Return oSaveData.iPostkorbIN > -1
  End Function

  'Schutz: Ueberschreiben einer DD, die im OnlyRead-Modus geöffnet ist
  '==================================================
  Public Function IsFileOpenAsReadOnly(sFilename As String) As Boolean
    ' True only when the document was opened read-only and sFilename matches the original name per
    ' EQ.
    Dim iWert As Boolean = False

    If msDateiNameAlt IsNot Nothing Then
      If oSaveData.bDocumentIsReadOnly Then
        iWert = EQ(sFilename, msDateiNameAlt)
      End If
    End If
    Return iWert
  End Function

  '**************************************************************************************************************
  'Beschreibung: Liefert Dok.-Name zurück, wenn das SPEICHERN in KEINE_DD möglich ist. Beinhaltet Dokumentenschutz bei Eingangskorb
  '**************************************************************************************************************
  Public Function GetDokumentNameIfNotDDAndNotReadOnly() As String

    Dim sFilename As String = String.Empty
    ' Returns the original path only for a non-print document that is not read-only and does not
    ' lie under the system temp path; otherwise String.Empty.
    If Var_StatusDDundPK = PkStatus.KEINE_DD AndAlso oSaveData.bDocumentIsReadOnly = False Then
      If (msDateiNameAlt IsNot Nothing) Then
        If (msDateiNameAlt.StartsWith(System.IO.Path.GetTempPath(), StringComparison.OrdinalIgnoreCase) = False) Then
          sFilename = msDateiNameAlt
        End If
      End If
    End If

    Return sFilename
  End Function

  ''' <summary>
  ''' The pool path is lowercased with a trailing backslash, then the configured subfolder (or
  ''' "text" when none is set) is added, and the result again ends in a backslash.
  ''' </summary>
  Public Function GetTextverzeichnisRA() As String
    'Textverzeichnis nach Profil
    '=============================================

    Dim sTextpfad As String = LCase(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath))

    If (RARuntime.Instance.RADat(236).Length > 0) Then
      sTextpfad = Path.Combine(sTextpfad, RARuntime.Instance.RADat(236))
    Else
      sTextpfad &= "text"
    End If
    Return RARuntime.Instance.RAAddBackSlash(sTextpfad)

  End Function

  Public Function GetDruckdateiFormatGE() As String
    Return modRA_LIB.GetDruckdateiformat(msRaWordIni, False, True)
  End Function

  ''' <summary>
  ''' iFormat 1, 2 and 3 select RTF, DOC and DOCX as the first filter entry; -1 derives it from the
  ''' default format setting. E.g. "DOCX" gives 3, and the filter lists DOCX, DOC, RTF and then all
  ''' files. Any other value falls back to RTF first.
  ''' </summary>
  Public Function GetFilterString(Optional ByVal iFormat As Integer = -1) As String
    Dim sFilterMitGesetzterGrenzendungTemplateIndex As String
    ' Element 0 is never used; indexes 1 to 3 match the iFormat numbers.
    Dim sGenerischeFilterliste(3) As String
    sGenerischeFilterliste(1) = "Rich-Text Format                (*.RTF)|*.rtf"
    sGenerischeFilterliste(2) = "Word 97-2003-Dokumente          (*.DOC)|*.doc"
    sGenerischeFilterliste(3) = "Word-Dokumente                  (*.DOCX)|*.docx"

    Dim sValue As String
    '=========================================================

    If iFormat = -1 Then
      sValue = GetDruckdateiFormatGE()
      Select Case sValue
        Case "DOC"
          iFormat = 2
        Case "RTF"
          iFormat = 1
        Case "DOCX"
          iFormat = 3
      End Select
    End If

    Select Case iFormat
      Case 2
        sFilterMitGesetzterGrenzendungTemplateIndex = sGenerischeFilterliste(2) & "|" & sGenerischeFilterliste(3) & "|" & sGenerischeFilterliste(1)
      Case 3
        sFilterMitGesetzterGrenzendungTemplateIndex = sGenerischeFilterliste(3) & "|" & sGenerischeFilterliste(2) & "|" & sGenerischeFilterliste(1)
      Case Else
        sFilterMitGesetzterGrenzendungTemplateIndex = sGenerischeFilterliste(1) & "|" & sGenerischeFilterliste(3) & "|" & sGenerischeFilterliste(2)
    End Select

    ' The all-files entry is always appended last.
    Return sFilterMitGesetzterGrenzendungTemplateIndex & "|Alle Dateien                             (*.*)|*.*"
  End Function

  '************************************************************************************************************
  Public Sub SchreibVoreinstellungPostkorb(ByVal sBenutzer As String)
    'Postkorb [voreinstellen]schreiben
    '==================================
    If IsRMMobilBox = False Then

      ' Expects a list entry starting with a three-digit number, e.g. "007"+Trenner+name stores
      ' "007". Number 0 is stored as "ZPE", and shorter or empty input writes nothing. Nothing is
      ' written at all on the mobile box.
      If (Not String.IsNullOrEmpty(sBenutzer)) AndAlso sBenutzer.Length >= 3 Then
        Dim sPostkorb As String
        ' Val reads only leading digits, so non-numeric text yields 0 and is stored as the central
        ' Postkorb.
        Dim i As Integer = Val(sBenutzer.Substring(0, 3))
        If i = 0 Then
          'Default Zentral
          sPostkorb = "ZPE"
        Else
          sPostkorb = i.ToString("000")
        End If

        ' The section is the current user's number, so each user keeps a separate preset in the
        ' shared INI file.
        RAPutProfileIntern(RARuntime.Instance.RABenutzer.lNummer, "VerschiebenNach", sPostkorb, GetEloAktINI)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reads the preset written by SchreibVoreinstellungPostkorb. "ZPE" reads back through Val as 0,
  ''' the central Postkorb. Missing values, values outside 0 to 250, and the mobile box all fall
  ''' back to the current user's own number.
  ''' </summary>
  Private Function GibVoreinstellungPostkorb() As Integer
    'Postkorb rauslesen
    '==================================
    Dim iPostkorb As Integer = -1
    If IsRMMobilBox = False Then
      Dim sPostkorb As String = RAGetProfileIntern(CStr(RARuntime.Instance.RABenutzer.lNummer), "VerschiebenNach", "", GetEloAktINI)
      If Not String.IsNullOrEmpty(sPostkorb) Then
        iPostkorb = Val(sPostkorb)
      End If
    End If
    'wenn ungültig oder nicht gesetzt, dann Benutzer
    '------------------------------------
    If iPostkorb < 0 Or iPostkorb > 250 Then
      iPostkorb = RARuntime.Instance.RABenutzer.lNummer
    End If

    Return iPostkorb
  End Function

  ''' <summary>
  ''' Always the 32EloAkt.INI under the pool's Benutzer folder; Checkfile may redirect it per
  ''' section.
  ''' </summary>
  Private Function GetEloAktINI() As String
    Return RARuntime.Instance.RAAddBackSlash((RARuntime.Instance.RAPlatz.sPoolPath)) & "Benutzer\32EloAkt.INI"
  End Function

  ''' <summary>
  ''' sIniDatei is a ByVal copy, so the redirection done by Checkfile affects only this read.
  ''' </summary>
  Private Function RAGetProfileIntern(ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String, ByVal sIniDatei As String) As String

    Checkfile(sSection, sIniDatei)
    Return RARuntime.Instance.RAGetProfile(sSection, sEntry, sDefault, sIniDatei)

  End Function

  ''' <summary>
  ''' As with reading, Checkfile may swap the target file before the entry is written.
  ''' </summary>
  Private Sub RAPutProfileIntern(ByVal sSection As String, ByVal sEntry As String, ByVal sInhalt As String, ByVal sIniDatei As String)

    Checkfile(sSection, sIniDatei)
    SetIniEntryFromFile(sSection, sEntry, sInhalt, sIniDatei)

  End Sub
  ''' <summary>
  ''' Works only when the configuration value contains "BES". It lowercases the file name and
  ''' compares it with "32eloakt.ini.neu" in the user folder beside the data path or the pool, using
  ''' the exe folder with "winexe" replaced by "benutzer" where no "datum" file exists. On a match,
  ''' user-specific sections are redirected to a per-user INI file.
  ''' </summary>
  Private Sub Checkfile(ByVal sSection As String, ByRef sFile As String)
    'mit kontextsensitiver Dateiänderung
    'SECTION unverändert lassen!
    '-------------------------------------

    If RARuntime.Instance.RADat(283).Contains("BES") Then

      'BENUTZERNUMMER(IDENTITÄT)
      Dim sSpezial As String
      Dim lerg As Integer = RARuntime.Instance.RABenutzer.lNummer
      sSpezial = lerg.ToString()

      Dim sNEU As String, sLogik As String, sPath As String, sSecha As String, sNewtemp As String
      Dim bNeu As Boolean

      ' ByRef, so the caller's variable stays lowercased even when no redirection follows.
      sFile = sFile.ToLower

      'Platzfolder:
      Dim oPlatz = RARuntime.Instance.RAPlatz
      ' Without a "datum" file beside the data path, the user folder is taken from the exe path
      ' instead.
      If (File.Exists(Path.Combine(oPlatz.sDatPath, "datum")) = False) Then
        sPath = oPlatz.sExePath.Replace("winexe", "benutzer")

      Else
        sPath = Path.Combine(oPlatz.sDatPath, "benutzer")
      End If

      If (File.Exists(Path.Combine(oPlatz.sPoolPath, "datum")) = False) Then
        sNewtemp = oPlatz.sExePath.Replace("winexe", "benutzer")
      Else
        sNewtemp = Path.Combine(oPlatz.sPoolPath, "benutzer")
      End If
      oPlatz = Nothing


      '1. Kontext prüfen
      '==================
      sSecha = Path.Combine(sPath, "32EloAkt.INI").ToLower & ".neu"
      ' Both candidate locations are tried, but the redirect target below is always built from the
      ' pool-based folder.
      bNeu = sFile.Equals(sSecha)

      If Not bNeu Then
        sSecha = Path.Combine(sNewtemp, "32EloAkt.INI").ToLower & ".neu"
        bNeu = sFile.Equals(sSecha)
      End If

      If bNeu Then
        ' Directory of the pool-based path, i.e. the lowercased pool user folder.
        sLogik = Path.GetDirectoryName(Path.Combine(sNewtemp, "32EloAkt.INI").ToLower & ".neu")

        ' Only sections for the current user are redirected: the bare user number and the two
        ' "e-postfach…_<number>" sections. All other sections keep the original file.
        Select Case sSection.ToLower
          Case sSpezial, "e-postfachpe_" & (sSpezial).ToLower, "e-postfachdok_" & (sSpezial).ToLower

            ' For user 12 this yields "<user folder>\12\EAkte_B12.INI".
            sNEU = sLogik & Path.DirectorySeparatorChar & "{0}" & Path.DirectorySeparatorChar & "EAkte_B{0}.INI"
            If String.IsNullOrEmpty(sSpezial) Then
              sFile = String.Format(sNEU, RARuntime.Instance.RABenutzer.lNummer.ToString())
            Else
              sFile = String.Format(sNEU, sSpezial)
            End If

        End Select
      End If
    End If
  End Sub

End Class


End Namespace
