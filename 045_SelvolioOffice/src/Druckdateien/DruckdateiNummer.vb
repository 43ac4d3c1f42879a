' Works out the number and file name of the next print file and clears away what an earlier print
' file of the same number left behind. DDNummer_GetNextDD picks the extension from
' DDNummer_DocType and chooses the per-user or shared directory under the pool path. It may take a
' year-marked number body from ReadNextDDNrBody. It then either reuses number 1 after deleting its
' old DMS entries and files, or searches upward for a number with no file of any extension. A
' number fetched ahead is held in sTmpDDNummer, which DDNummer_Cache can clear, save and restore;
' GetNextDD uses it once and then leaves the issued number there, so a later call reuses that
' number unless it is cleared first.
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace

Namespace Druckdateien
''' <summary>
''' Instance state is the document type and the saved cache slot; the working number sTmpDDNummer
''' and gDDNummer_DocType live outside the class and are shared by every instance.
''' </summary>
Public Class DruckdateiNummer


    ''' <summary>
    ''' Decides the extension of the file name that GetNextDD builds. The constructor overwrites
    ''' this default with the shared gDDNummer_DocType, so eDT_alle applies only if it is set again
    ''' later.
    ''' </summary>
    Public DDNummer_DocType As eDDNummerType = eDDNummerType.eDT_alle

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Enum eDDNummerType
        '-----------------------------------------------------------------------------
        eDT_undefined = 0   'für GetNextDD = letzte Extension
        ''' <summary>
        ''' RTF has the value 1, which the constructor falls back to when the shared type is still
        ''' 0.
        ''' </summary>
        eDT_RTF
        '-----------------------------------------------------------------------------
        eDT_DOC           'wie bei alter Engine
        eDT_DOCX          'immer X'e
        ''' <summary>
        ''' GetNextDD maps eDT_alle and eDT_undefined to no extension, which makes its deleting and
        ''' free-number search cover several extensions instead of one.
        ''' </summary>
        eDT_alle
        eDT_ODT
        ' Name 012 (selvolio.zv) uses: its print files are RTF.
        eDDNumType_Druckdatei = eDT_RTF
    End Enum

    '-----------------------------------------------------------------------------
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Second slot for the pre-fetched number. eDT_SAVE copies sTmpDDNummer into it and eDT_RESTORE
    ''' copies it back, so a batch can set a number aside while another number is drawn.
    ''' </summary>
    Private sTmpDDNummerCache As String = String.Empty

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Enum eDDNummerCache
        '-----------------------------------------------------------------------------
        '-----------------------------------------------------------------------------
        eDC_CLEAR = 1
        eDT_RESTORE
        eDT_SAVE
        ' Name 012 (selvolio.zv) uses before it asks for a new number.
        eDDCache_NewCache = eDC_CLEAR

    End Enum

    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Public Function DDNummer_Cache(ByVal eAction As eDDNummerCache) As String
        '---------------------------------------------------------------------------
        Select Case eAction

            ' Each action changes only the two cache strings, and the current sTmpDDNummer is
            ' returned afterwards. Any other value, including 0, just returns it unchanged.
            ' Clearing makes the next GetNextDD draw a new number instead of reusing the cached
            ' one.
            Case eDDNummerCache.eDC_CLEAR
                sTmpDDNummer = ""

            ' Restoring an empty saved slot empties the working number as well.
            Case eDDNummerCache.eDT_RESTORE
                sTmpDDNummer = sTmpDDNummerCache

            Case eDDNummerCache.eDT_SAVE
                sTmpDDNummerCache = sTmpDDNummer

        End Select

        Return sTmpDDNummer

    End Function
    '---------------------------------------------------------------------------
    Public Function DDNummer_GetDDBody(ByVal sPath As String, ByRef sYear As String, ByRef sDDnr As String) As String
        'returns the main part of the next dd number. JJBasis/uniDD/asysDatumsformat
        '---------------------------------------------------------------------------
        Dim ismobile As Boolean = IsRMMobilBox()
        ' Only adds the mobile-box flag that ReadNextDDNrBody needs and passes the caller's ByRef
        ' year and number strings straight through.
        Return ReadNextDDNrBody(sPath, sYear, sDDnr, ismobile)
    End Function

    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Public Function DDNummer_GetNextDD(ByRef sFilename As String, ByRef sShortFilename As String, ByRef lDDNr As Integer, ByRef lBenutzer As Integer, Optional ByRef sDDNrBody As String = "") As Integer
        '---------------------------------------------------------------------------
        '---------------------------------------------------------------------------
        Dim lTmpBenutzer As Integer
        ' Fills sFilename, sShortFilename, lDDNr and lBenutzer through ByRef and always returns 0,
        ' even after a caught exception, so callers must judge success from those outputs.
        ' Example: user 7 in their own directory, overwrite mode and RTF type gives sFilename
        ' "<pool>\d7\D1.RTF" and lDDNr 1.
        Dim sPath As String
        Dim sYear As String
        Dim sDDnr As String
        Dim lCounter As Integer = 0
        Dim sDDextension As String = String.Empty
        Dim bisMobil As Boolean = False
        Dim sDDNummer As String = String.Empty
        Dim sYearMM As String = String.Empty
        '---------------------------------------------------------------------------
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceFunctionCalls) Then oXPTrace.Monitor("DDNummer_GetNextDD")
            '-------------------------------------------------------------------------------------------
            'bis und mit Version 5.4. bekommen alle Benutzer eine eigene Druckdatei welche auch für WF, KWL
            'Kanzlei, OP, Protokoll etc. auch verwendet wird. Deshalb
            'darf hier nicht die RAArbeit()-Variable verwendet
            'werden, sondern muß immer der aktuelle Login-Benutzer sein.
            '-------------------------------------------------------------------------------------------
            'der DD Typ gibt die File Extension vor oder
            'wird beim Lesen der Nummer gesetzt
            '-------------------------------------------------------------------------------------------
            Select Case DDNummer_DocType

                '--- RTF -----------------------------------------------------------------------------
                Case eDDNummerType.eDT_RTF
                    ' eDT_alle and eDT_undefined match no case and leave the extension empty; the
                    ' later steps treat empty as "determine or search across extensions".
                    sDDextension = ".rtf"

                    '--- DOC -----------------------------------------------------------------------------
                Case eDDNummerType.eDT_DOC
                    sDDextension = ".doc"

                    '--- DOCX -----------------------------------------------------------------------------
                Case eDDNummerType.eDT_DOCX
                    sDDextension = ".docx"

                Case eDDNummerType.eDT_ODT
                    sDDextension = ".odt"

                    '--------------------------------------------------------------------------------------
            End Select 'DDNummer_DocType
            '--------------------------------------------------------------------------------------
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "Ext = " & sDDextension)
            ' Reset first so a caller never keeps a body from an earlier call when no year marking
            ' applies.
            sDDNrBody = ""
            ' Base of the directory name. The lowercase "d" later gets the user number appended,
            ' or stays alone for the shared directory.
            sFilename = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "d"

            bisMobil = IsRMMobilBox()

            '--- Pfad & Benutzer prüfen -------------------------------------------------------------------

            If bisMobil Then
                ' A mobile box is always treated as the per-user case and below always gets year
                ' marking "A".
                lTmpBenutzer = 100
            Else
                lTmpBenutzer = Val(RARuntime.Instance.RADat(108)) 'Benutzerzugehörigkeit lesen
                ' Value 101 is handled exactly like 100, the per-user directory.
                If lTmpBenutzer = 101 Then lTmpBenutzer = 100
            End If

            ' Only 100 selects the per-user directory. Any other value becomes 0, the shared "d"
            ' directory, and then lBenutzer is left as the caller passed it.
            If lTmpBenutzer = 100 Then 'im eigenen Verzeichnis
                lBenutzer = RARuntime.Instance.RABenutzer.lNummer
                sFilename = sFilename & lBenutzer.ToString 'if no TempName -> no numb
            Else
                lTmpBenutzer = 0
            End If
            '-------------------------------------------------------------------------------------------
            sPath = sFilename
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "Dir:>" & sPath & "<")

            If bisMobil Then
                ' "A" forces the year-marked branch below.
                sYear = "A"
            Else
                sYear = RARuntime.Instance.RADatDollar(642)
            End If

            ' Year marking happens only when the value contains an uppercase "A"; InStr here is
            ' case-sensitive under the default compare mode.
            If InStr(sYear, "A") > 0 Then 'immer mit Jahrgang kennzeichnen
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "mit Jahrgang")

                ' A body fetched earlier is reused without asking ReadNextDDNrBody again, so
                ' repeated calls in a batch share one body.
                If sTmpDDNummer <> "" Then 'es wurde bereits eine DDNummer vorraus geholt


                    sDDNrBody = sTmpDDNummer
                    ' Here sDDnr carries the "d" prefix, unlike the freshly read case, but both
                    ' branches below overwrite sDDnr before it is used for the file name.
                    sDDnr = "d" & sTmpDDNummer
                    sYearMM = sTmpDDNummer
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "Cache = " & sDDnr)

                Else

                    'Test ob nach Jahr- oder Monatswechsel neue DD-Nummer gezogen werden soll
                    sDDnr = "1"

                    ' sDDnr is set to "1" just before and then replaced by the function's return
                    ' value. The value left in sYearMM afterwards is what gets cached as the body.
                    sDDnr = ReadNextDDNrBody(sPath, sDDNummer, sYearMM, bisMobil)
                    ' An empty sYearMM leaves the cache empty, so the next call asks
                    ' ReadNextDDNrBody again.
                    sTmpDDNummer = sYearMM 'den eventuell für die zukünftige Batchverarbeitung vorgezogenen Teil der Nummer merken
                    sDDNrBody = sTmpDDNummer

                    ' An empty return clears the file outputs, but the number steps below still
                    ' run and rebuild sFilename.
                    If sDDnr = "" Then
                        sFilename = ""
                        sShortFilename = ""
                        lDDNr = 0
                    Else
                        '---------------------------------------------
                        sShortFilename = UCase(sDDnr & sDDextension)
                        '---------------------------------------------
                    End If
                End If 'sTmpDDNummer
            End If
            '---------------------------------------------------------------------------
            sPath = RARuntime.Instance.RAAddBackSlash(sPath)

            lDDNr = 0
            ' lDDNr is used here as a mode flag only. 0 means overwrite number 1 and 1 means find
            ' the next free number; it gets the real number further down.
            If InStr(RARuntime.Instance.RADat(280), "J") > 0 Then lDDNr = 1 'ddnrfdvorn abfragen

            'altes Verhalten
            If lDDNr = 0 Then
                '---------------------------------------------------------------------------------------
                'immer mit Nummer 1 beginnen und überschreiben
                'bisher: wird der Button zweimal gedrückt, da z.B. Forms noch offen sind,
                'wird die erste DD überschrieben.
                '---------------------------------------------------------------------------------------
                'wurde für eine Masseanlage oder eine vorausgehende Abfrage zur Vergabe der Nummer
                'noch nicht benötigt (Fall Batchbrief)
                '---------------------------------------------------------------------------------------
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "Überschreiben")
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "TmpDDNr", sTmpDDNummer)
                ' Val turns a non-numeric cache into 0, so only a numeric pre-fetched number is
                ' taken. It is used once and cleared, and no old files are deleted for it.
                If Val(sTmpDDNummer) > 0 Then
                    sDDnr = Trim(sTmpDDNummer)                      'Eintrag in LISTE für Batchbrief vorziehen
                    sTmpDDNummer = ""                               'sTmpDDnummer löschen
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "Cache = " & sDDnr)

                Else
                    sDDnr = "1"                                     'kann immer überschrieben werden
                    ' sDDnr is "1" going in; whatever sDDnr holds after the call is taken as the
                    ' number, together with the directory kind (100 or 0) and the login user
                    ' number.
                    Dadd(47, sDDnr, lTmpBenutzer, CStr(RARuntime.Instance.RABenutzer.lNummer)) '// DDNUMMER
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "neu = " & sDDnr)

                    sDDnr = Trim$(sDDnr)
                    Dim bMitDatenpool As Boolean = HauptpoolOderDatenpoolPlus()

                    ' Option MK032 or a pool without the data pool sends deletion through
                    ' LoescheDDalle, which handles all four extensions at once. Otherwise single
                    ' DMS entries are deleted through LoescheDD.
                    If AufParameterAktiv(20032) Or Not (bMitDatenpool) Then
                        ' Builds the relative prefix LoescheDDalle expects. Example: "C:\POOL\D7\"
                        ' with number 1 gives Mid from the last "\D" plus one, "D7\", then
                        ' "D7\D1.", and the trailing dot lets extensions be appended directly.
                        sPath = Mid(sPath, InStrRev(sPath.ToUpper, "\D") + 1) + "D" + sDDnr + "."
                        lCounter = LoescheDDalle(sPath, bMitDatenpool)
                    Else
                        ' With no extension known, DOC is tried first and DOCX only if DOC gave
                        ' nothing. The file is then named .rtf.
                        If Len(sDDextension) = 0 Then 'wurde beim Lesen LastDDExtension ermittelt
                            'Löschen aller .doc-Dateien für diese DD-Nummer 
                            lCounter = LoescheDD(sPath & UCase("d" & sDDnr & ".DOC"))
                            If lCounter <= 0 Then lCounter = LoescheDD(sPath & UCase("d" & sDDnr & ".DOCX"))
                            sDDextension = ".rtf"
                        End If
                        ' LoescheDD returns -1 for a missing file and 0 for a file without DMS
                        ' entries, so "<= 0" means "nothing deleted yet, try the next name".
                        ' Order: the type's extension, then .ctf.
                        If lCounter <= 0 Then
                            'Löschen der Datei für diese DD-Nummer 
                            sShortFilename = UCase("d" & sDDnr & sDDextension)
                            lCounter = LoescheDD(sPath & sShortFilename)
                            If lCounter <= 0 Then
                                sShortFilename = UCase("d" & sDDnr & ".ctf")
                                lCounter = LoescheDD(sPath & sShortFilename)
                            End If
                        End If
                    End If
                End If
            Else

                '---------------------------------------------------------------------------------------
                'ermittelt die nächste freie Nummer
                'Neue Version, die alle nummern mit allen Endungen durchsucht
                '---------------------------------------------------------------------------------------

                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "nächste freie")
' The label is reached again only through the GoTo below. The loop ends only when a number is
' reached for which no file with any extension exists, so termination depends on Dadd giving a
' different number on each pass.
LL_Nummer_suchen:
                ' After the first pass the cache has been cleared, so every retry draws a new
                ' number through Dadd.
                If Val(sTmpDDNummer) > 0 Then
                    sDDnr = Trim(sTmpDDNummer)                      'Eintrag in LISTE für Batchbrief vorziehen
                    sTmpDDNummer = ""                               'sTmpDDnummer löschen
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "Cache = " & sDDnr)
                Else
                    sDDnr = "1"
                    Dadd(47, sDDnr, lTmpBenutzer, CStr(RARuntime.Instance.RABenutzer.lNummer)) '// DDNUMMER
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DDNummer_GetNextDD", "neu = " & sDDnr)
                End If
                sDDnr = Trim(sDDnr)

                If Len(sDDextension) <> 0 Then 'wurde beim Lesen LastDDExtension ermittelt
                    sShortFilename = UCase("d" & sDDnr & ".*")
                    ' The wildcard ".*" finds a file of the same number with any extension.
                    ' Example: "D3.DOC" existing blocks number 3 even for an RTF print file.
                    If RARuntime.Instance.RAFileExist(sPath & sShortFilename) <> 0 Then
                        GoTo LL_Nummer_suchen
                    End If
                    sShortFilename = UCase("d" & sDDnr & sDDextension)
                Else
                    ' Here sShortFilename temporarily holds the full path for the existence test
                    ' and is cut back to the bare name afterwards.
                    sShortFilename = sPath & UCase("d" & sDDnr)
                    If RARuntime.Instance.RAFileExist(sShortFilename & ".*") <> 0 Then
                        GoTo LL_Nummer_suchen
                    End If
                    ' Without a known extension the short name has none. Example: "D4".
                    sShortFilename = UCase("d" & sDDnr)
                End If

            End If
            '---------------------------------------------------------------------------------------
            lDDNr = Val(sDDnr)
            ' The issued number stays cached, so the next call reuses it through the Val check
            ' unless DDNummer_Cache clears it first.
            sTmpDDNummer = sDDnr

            'sDDnr -> für Word
            sDDnr = Trim$(sDDnr)
            ' The separator is added here because sFilename still ends in the directory name.
            ' Example: "<pool>\d7" plus "D5.RTF".
            sFilename = sFilename & System.IO.Path.DirectorySeparatorChar & UCase("d" & sDDnr & sDDextension)
        Catch ex As Exception
            ' Errors are only traced; outputs keep whatever they had been set to before the
            ' failure.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceErrorMessages) Then oXPTrace.Monitor("DDNummer_GetNextDD", "Fehler", ex.Message)
        End Try

        If oXPTrace.RADebugFlag(XPTraceDetail.V) Then oXPTrace.Monitor("DDNummer_GetNextDD", sFilename)

        Return 0
    End Function

    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Private Sub Class_Initialize_Renamed()

        ' The shared type carries the choice from one instance to the next; 0 means not set yet
        ' and becomes RTF.
        If gDDNummer_DocType = 0 Then gDDNummer_DocType = eDDNummerType.eDT_RTF
        DDNummer_DocType = gDDNummer_DocType
        ' Every method uses this trace object, so it must exist before any of them is called.
        oXPTrace = New XPTrace("xAllgemein", XPtraceAssemblyDebug.XPtraceFormCalls)
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("New")

    End Sub

    Public Sub New()
        ' Sets up the type and the trace object.
        Class_Initialize_Renamed()
    End Sub

    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Private Sub Class_Terminate_Renamed()
        '---------------------------------------------------------------------------
        gDDNummer_DocType = DDNummer_DocType
        ' The type has just been written back to the shared global, so the next instance's
        ' constructor picks it up; the trace object is released only if one was created.
        If Not oXPTrace Is Nothing Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("Finalize")
            oXPTrace.Dispose()
        End If
    End Sub

    '---------------------------------------------------------------------------
    'löscht DD (aus Aktenverzeichnis) aus der DMS-Tabelle
    '---------------------------------------------------------------------------
    Private Function LoescheDD(ByVal vsPfad As String) As Integer
        '---------------------------------------------------------------------------
        Dim lgefunden As Integer = 0

        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceFunctionCalls) Then oXPTrace.Monitor("LoescheDD", "vsPfad:", vsPfad)
        ' Return codes: -1 if the file does not exist, 0 if it exists but has no DMS entries or
        ' the query fails, otherwise the number of entries found and deleted for that exact path.
        If RARuntime.Instance.RAFileExist(vsPfad) Then

            Try

                Using oList = New DMSDocumentList()
                    ' Entries are looked up by the full file path given.
                    Dim lAnzahl As Integer = oList.QueryDocuments(vsPfad)
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDD", "gefunden: " & lAnzahl.ToString)
                    'Wenn vorhanden, Einträge löschen
                    If lAnzahl > 0 Then
                        ' Deletes all entries of the queried list in DeleteMode.Finally; the count
                        ' is recorded only after Delete returns, so a throwing Delete yields 0.
                        oList.Delete(DMSDocument.DeleteMode.Finally)
                        lgefunden = lAnzahl
                    End If

                End Using


            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceErrorMessages) Then oXPTrace.Monitor("LoescheDD", "DMSDocumentList", ex.Message)
            End Try

        Else
            lgefunden = -1
        End If


        If oXPTrace.RADebugFlag(XPTraceDetail.V) Then oXPTrace.Monitor("LoescheDD", "Ergebnis: " & lgefunden.ToString)
        Return lgefunden

    End Function

    ''' <summary>
    ''' False when RADat(283) contains "dpn". Otherwise the workstation's IsEWorkflowUseable value
    ''' decides, and if reading either one throws, the default True is returned.
    ''' </summary>
    Private Function HauptpoolOderDatenpoolPlus() As Boolean
        Dim bMitDatenpool As Boolean = True
        Try
            bMitDatenpool = If(RARuntime.Instance.RADat(283).Contains("dpn"), False, RARuntime.Instance.RAPlatz.IsEWorkflowUseable)
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceErrorMessages) Then oXPTrace.Monitor("HauptOderDatenpoolPlus", "IsEWorkflowUseable", ex.Message)
        End Try
        Return bMitDatenpool
    End Function

    ''' <summary>
    ''' vsPfad is a relative prefix ending in a dot, such as "D7\D1.". Returns the DMS entries found
    ''' minus those relinked, deleted or left alone on purpose, so 0 means every found entry was
    ''' handled. Without the data pool only files are removed and 0 is returned.
    ''' </summary>
    Private Function LoescheDDalle(vsPfad As String, bHauptpoolOderDatenpoolPlus As Boolean) As Integer
        'Löscht alle Einträge und Dokumente, die mit einer Bezeichnung beginnen
        '1. Name von der Tabelle-Datei und das Archiv in der Tabelle-Datei entfernen
        '2. Name vom Link und den Tabelle-Datei und das Archiv beseitigen
        '3. Namen vom Link löschen
        '4. Tabelle-Datei löschen
        '5. Druck-Datei ins Temp und Dummy-Datei im ddverz anlegen: Verwendung eine von A zuvor löschen, die gleiche, welche in der AnlageText markiert ist.

        '---------------------------------------------------------------------------
        Dim loeschCounter As Integer = 0
        Dim lgefunden As Integer
        Dim sPfad, sDeleteFile, sDeleteList, sArchivFile As String
        Dim bLoeschen, bKopie As Boolean

        ' Paths to remove from disk at the end, both originals and temp copies, collected so they
        ' are deleted only after the DMS pass.
        Dim vsFileArchiv As New List(Of String)
        ' Extensions still to be removed as plain files. An extension whose file was kept for an
        ' archive link is taken out of this list.
        Dim vsExtension As New List(Of String)


        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceFunctionCalls) Then oXPTrace.Monitor("LoescheDDalle", "Pfad:", vsPfad)

        Dim oAktennummer As Aktennummer = Nothing
        Dim vsPfade() As String = Nothing
        Dim i As Integer = 0
        Dim clAKExtension As Collections.Generic.List(Of String).Enumerator

        Try

            ' Uppercase without a dot, to match the form produced from GetExtension further down.
            vsExtension.AddRange({"RTF", "DOC", "DOCX", "CTF"})

            '1. Teil Eintrag Name von der Tabelle-Datei und das Archiv in der Tabelle-Datei entfernen und Dateinamen sammeln
            If bHauptpoolOderDatenpoolPlus Then
                Dim sFullPath As String = vsPfad
                ' A path without a drive colon is treated as relative to the pool path.
                If Not sFullPath.Contains(":") Then
                    sFullPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & sFullPath
                End If

                Dim sExt As String
                ' One full path per extension. Example: "C:\POOL\D7\D1." gives "...D1.RTF",
                ' "...D1.DOC", "...D1.DOCX", "...D1.CTF".
                ReDim vsPfade(vsExtension.Count - 1)
                clAKExtension = vsExtension.GetEnumerator
                While clAKExtension.MoveNext
                    sExt = clAKExtension.Current
                    vsPfade(i) = sFullPath & sExt
                    i += 1
                End While

                Using oDMSList As New DMSDocumentList()

                    ' oAktennummer is Nothing, so entries are matched by path only, across all DMS
                    ' modes.
                    lgefunden = oDMSList.QueryDocuments(DMSModes.All, oAktennummer, vsPfade)
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "gefunden: " & lgefunden.ToString)
                    If lgefunden > 0 Then
                        ' Each entry handled below lowers the counter by one.
                        loeschCounter = lgefunden
                        ' Uppercased for the case-insensitive Contains test against the uppercased
                        ' file names.
                        vsPfad = vsPfad.ToUpper
                        For Each doc In oDMSList
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetEAkteDokument", "Eintrag zur Akte " & doc.Aktennummer)

                            ' Each entry is wrapped in its own DMSDocument so changes are saved
                            ' per entry and the object is disposed after each pass.
                            Using oDoc As New DMSDocument(doc)
                                With oDoc
                                    sDeleteList = .Dateiname.ToUpper
                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Dateiname = ", sDeleteList)
                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "DateiOrg = ", .DateinameOrg)
                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "DateiDruck = ", .DateinameDruck)
                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Quelle = ", .Quelle.ToString)

                                    ' Entries whose name does not contain the prefix, or that are
                                    ' already marked deleted, go to the last Else and are left
                                    ' alone.
                                    If sDeleteList.Contains(vsPfad) And Not .Deleted Then
                                        ' Entries from a temporary PDF source are deleted without
                                        ' an archive copy. All other sources first get the chance
                                        ' to be relinked to a copy.
                                        If .Quelle = DMSDocument.EnumQuelle.tmpDruckdatei_pdf Or .Quelle = DMSDocument.EnumQuelle.tmpDruckVorlage_pdf Then
                                            bKopie = True
                                            bLoeschen = True
                                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Quelle nur Druckdatei")
                                        Else
                                            bKopie = False
                                            bLoeschen = False
                                        End If
                                        If Not sDeleteList.Contains(":") Then
                                            sDeleteList = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & sDeleteList
                                        End If
                                        If RARuntime.Instance.RAFileExist(sDeleteList) Then
                                            ' Example: "C:\POOL\D7\D1.RTF" gives "RTF".
                                            sDeleteFile = System.IO.Path.GetExtension(sDeleteList).ToUpper.Replace(".", String.Empty)
                                            If bKopie Then
                                                sArchivFile = Nothing
                                            Else
                                                ' Temp copy named after the user directory plus the
                                                ' file name. Example: "D7\D1." and "...\D1.RTF" give
                                                ' "<temp>\D7_D1.RTF".
                                                sArchivFile = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RATempPath) & vsPfad.Substring(0, vsPfad.IndexOf("\")) & "_" & System.IO.Path.GetFileName(sDeleteList).ToUpper
                                                ' Only the first entry of each extension copies the
                                                ' file. Later entries with an extension already
                                                ' removed from the list reuse a temp copy only if it
                                                ' exists.
                                                If vsExtension.Contains(sDeleteFile) Then
                                                    ' The target is cleared first because File.Copy
                                                    ' without overwrite throws when the target exists.
                                                    If MyDateiLoeschen(sArchivFile) Then
                                                        If Not MyDateiKopieren(sDeleteList, sArchivFile) Then sArchivFile = String.Empty Else vsFileArchiv.Add(sArchivFile)
                                                    Else
                                                        sArchivFile = String.Empty
                                                    End If
                                                Else
                                                    If RARuntime.Instance.RAFileExist(sArchivFile) = 0 Then sArchivFile = String.Empty
                                                End If
                                            End If

                                            ' A usable temp copy turns the entry into a link
                                            ' instead of deleting it, but only for the temporary
                                            ' sources mapped below.
                                            If Not String.IsNullOrEmpty(sArchivFile) Then
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Kopie für Archiv:", sArchivFile)
                                                Select Case .Quelle

                                                    Case DMSDocument.EnumQuelle.tmpWFDoc_Archiv
                                                        .Quelle = DMSDocument.EnumQuelle.WFDoc_Archiv
                                                    Case DMSDocument.EnumQuelle.tmpWFLink_Archiv
                                                        .Quelle = DMSDocument.EnumQuelle.WFLink
                                                    Case DMSDocument.EnumQuelle.tmpFDDoc_Archiv
                                                        .Quelle = DMSDocument.EnumQuelle.WFDoc_Archiv
                                                    Case DMSDocument.EnumQuelle.tmpFDLink_Archiv
                                                        .Quelle = DMSDocument.EnumQuelle.WFLink_Archiv
                                                    Case DMSDocument.EnumQuelle.tmpSCAN_Archiv
                                                        .Quelle = DMSDocument.EnumQuelle.eMailopz_Archiv
                                                    Case DMSDocument.EnumQuelle.tmpMailLink_Archiv
                                                        .Quelle = DMSDocument.EnumQuelle.WFLink_Archiv
                                                    ' Any other source gets no relink, so sArchivFile is
                                                    ' cleared and the entry is neither relinked nor
                                                    ' counted.
                                                    Case Else
                                                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Quelle kein Entwurf")
                                                        sArchivFile = Nothing

                                                End Select

                                                If Not String.IsNullOrEmpty(sArchivFile) Then
                                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Save: Link to Archiv")
                                                    ' The entry is saved pointing to the temp copy.
                                                    .Dateiname = sArchivFile
                                                    .Save()
                                                    loeschCounter -= 1
                                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Eintrag geändert")
                                                    ' The original file is queued for removal and its
                                                    ' extension dropped, so the second part does not
                                                    ' queue it again.
                                                    If vsExtension.Contains(sDeleteFile) Then
                                                        vsExtension.Remove(sDeleteFile)
                                                        vsFileArchiv.Add(sDeleteList)
                                                    End If
                                                End If
                                            End If
                                        Else
                                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Original not found")
                                            ' An entry whose file no longer exists is always
                                            ' deleted.
                                            bLoeschen = True

                                            ' With option MK031 an empty file is placed at the old
                                            ' path, keeping the name occupied.
                                            If AufParameterAktiv(20031) Then
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "erstelle leeren Dummy")

                                                Try
                                                    ' Creation errors are only traced, since the dummy
                                                    ' is optional.
                                                    Dim fs As System.IO.FileStream = System.IO.File.Create(sDeleteList)
                                                    fs.Close()
                                                    fs.Dispose()
                                                Catch ex As Exception
                                                    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceErrorMessages) Then oXPTrace.Monitor("LoescheDDalle", "create Dummy-DD", ex.Message)
                                                End Try
                                            End If
                                        End If
                                        ' Reached for temporary PDF sources and for missing files.
                                        ' Before deleting, the print version is copied to temp
                                        ' where possible.
                                        If bLoeschen Then
                                            If bKopie Then
                                                sPfad = Nothing
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "soll gelöscht")
                                            Else
                                                ' DateinameDruck is resolved against the data path,
                                                ' not the pool path.
                                                sPfad = .DateinameDruck
                                            End If
                                            sArchivFile = Nothing

                                            If Not String.IsNullOrEmpty(sPfad) Then
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "soll archiviert (PDF)")
                                                If Not sPfad.Contains(":") Then
                                                    sPfad = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & sPfad
                                                End If
                                                If RARuntime.Instance.RAFileExist(sPfad) Then
                                                    sArchivFile = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RATempPath) & System.IO.Path.GetFileName(sPfad).ToUpper
                                                    ' Clears the temp target so the copy can succeed;
                                                    ' any failure leaves sArchivFile empty and the entry
                                                    ' is deleted instead.
                                                    If MyDateiLoeschen(sArchivFile) Then
                                                        If Not MyDateiKopieren(sPfad, sArchivFile) Then sArchivFile = Nothing Else vsFileArchiv.Add(sArchivFile)
                                                    Else
                                                        sArchivFile = Nothing
                                                    End If
                                                End If
                                            End If

                                            If String.IsNullOrEmpty(sArchivFile) Then
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "lösche Eintrag")
                                                'Löscht die Aktenzuordnung aus der .ZU-Datei und die Eigenschaften aus der Tabelle-Datei
                                                If .Delete(DMSDocument.DeleteMode.PredecessorAndSuccessor, False) Then
                                                    ' FinalDelete runs only if Delete actually marked
                                                    ' the entry, and only then does the counter drop.
                                                    If .Deleted Then
                                                        .FinalDelete()
                                                        loeschCounter -= 1
                                                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Eintrag gelöscht")
                                                    Else
                                                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "löschen fehl", "Deleted = FALSE")
                                                    End If
                                                Else
                                                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "löschen fehl", "Delete = FALSE")
                                                End If
                                            Else
                                                ' With a copy of the print version the entry stays
                                                ' as an archive link to that copy.
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Save: PDF to Archiv", sArchivFile)
                                                .Dateiname = sArchivFile
                                                .Quelle = DMSDocument.EnumQuelle.Archiv_Link
                                                .Save()
                                                loeschCounter -= 1
                                                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Eintrag geändert")
                                            End If
                                        End If
                                    Else
                                        ' Entries outside this prefix or already deleted count as
                                        ' handled.
                                        loeschCounter -= 1
                                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Eintrag kann bleiben")
                                    End If
                                End With
                            End Using
                        Next
                    End If
                End Using
            End If

            '2. teil: Link löschen auch für "CTF"
            sDeleteList = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & vsPfad
            ' Runs also without the data pool. Example: "<pool>\" & "D7\D1." & "RTF" is queued if
            ' the file exists.
            For Each sDDType In vsExtension
                sDeleteFile = sDeleteList & sDDType
                If RARuntime.Instance.RAFileExist(sDeleteFile) Then vsFileArchiv.Add(sDeleteFile)
            Next

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceErrorMessages) Then oXPTrace.Monitor("LoescheDDalle", "MainFunction", ex.Message)
        End Try

        ' Runs after the Try, so files collected before an exception are still removed.
        For Each sKillfile In vsFileArchiv
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("LoescheDDalle", "Lösche Datei:", sKillfile)
            MyDateiLoeschen(sKillfile)
        Next

        '4. return loeschCounter
        If oXPTrace.RADebugFlag(XPTraceDetail.V) Then oXPTrace.Monitor("LoescheDDalle", "Result: " & loeschCounter.ToString)
        ' A positive result counts entries that were found but neither relinked, deleted nor
        ' skipped.
        Return loeschCounter
    End Function

    ''' <summary>
    ''' Returns True when the file is absent afterwards, whether or not it existed; False only when
    ''' deletion threw.
    ''' </summary>
    Private Function MyDateiLoeschen(sPfad As String) As Boolean
        Dim i As Boolean = False
        Try
            If RARuntime.Instance.RAFileExist(sPfad) Then System.IO.File.Delete(sPfad)
            i = True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceErrorMessages) Then oXPTrace.Monitor("DateiLoeschen", "delete", ex.Message)
        End Try
        Return i
    End Function

    ''' <summary>
    ''' True only when File.Copy succeeded. The target must not exist, since overwriting is not
    ''' allowed.
    ''' </summary>
    Private Function MyDateiKopieren(sQuelle As String, sZiel As String) As Boolean
        Dim i As Boolean = False

        Try
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DateiKopieren", "Source:", sQuelle)
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DateiKopieren", "Destination:", sZiel)
            System.IO.File.Copy(sQuelle, sZiel)
            i = True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPtraceErrorMessages) Then oXPTrace.Monitor("DateiKopieren", "File.Copy", ex.Message)
        End Try
        Return i
    End Function

    ''' <summary>
    ''' Value 1 is always active. 20031 and 20032 check RADat(283) for a code, and every other value
    ''' is inactive.
    ''' </summary>
    Private Function AufParameterAktiv(Optional ByRef vlWieAktiv As Integer = 0) As Boolean
        Select Case vlWieAktiv
            Case 1
                Return True
            Case 20031, 20032
                ' Example: 20032 minus 20000 is 32, formatted "000" as "032", so the check looks
                ' for "MK032".
                Return RARuntime.Instance.RADat(283).Contains("MK" & (vlWieAktiv - 20000).ToString("000"))
            Case Else
                Return False
        End Select

    End Function


End Class
End Namespace
