' Resolves short INI file names to full upper-cased paths under the data, pool, per-user or
' Windows folders, writes entries through the Windows profile API, and runs the one-time startup
' read that fills workstation and user state. The path helpers read RAPlatz and RABenutzer fields.
' RAPrepareIniNameEx keeps rebuilding its cached table while bReadPlatzBenutzerAusgefuehrt is
' False, and that flag is set only at the end of a successful startup read. RAPutProfile sends
' every file name through RAPrepareIniName and, for the rights INI, may encrypt values with the
' shared crypto object created during startup. The private check helpers record failures in
' msError for the caller to show.
Option Strict Off
Option Explicit On


Imports talrevik.central.global.definitions
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.globals
Imports galvolin.common.script

Partial Public NotInheritable Class RARuntime

    ''' <summary>
    ''' Takes the name by reference and rewrites it in place. Only bare file names are mapped: a
    ''' known name picks its base folder, and any other name goes to the current user's folder under
    ''' the data path. Example for user 7: "akte.ini" becomes "&lt;pool&gt;\BENUTZER\7\AKTE.INI",
    ''' "rafax.ini" becomes "&lt;dat&gt;\BENUTZER\RAFAX.INI", and "x.ini" becomes
    ''' "&lt;dat&gt;\BENUTZER\7\X.INI".
    ''' </summary>
    Public Sub RAPrepareIniName(ByRef sIniName As String)

        Dim sSignatur As String
        Dim sBenutzerPfad As String

        ' Sicherstellen das bestimmte Inis (die sich RABenutzerabhängig im Pfad unterscheiden) vollständig aufgelöst werden
        If String.IsNullOrEmpty(sIniName) OrElse (sIniName.IndexOf(":") = -1 AndAlso sIniName.IndexOf("\") = -1 AndAlso Not IO.Path.IsPathRooted(sIniName)) Then

            ' Names that already contain a drive or a backslash, or are rooted, skip this mapping and are only
            ' upper-cased.
            sSignatur = "BENUTZER\"
            ' Per-user subfolder, e.g. "BENUTZER\7\" for user number 7.
            sBenutzerPfad = sSignatur & Me.RABenutzer.lNummer & "\"

            ' Matching uses the upper-cased name, so it ignores case. The appended name keeps its
            ' original case until the final ToUpper.
            Select Case sIniName.ToUpper
                Case "BENUTZER.INI",
                     "RAFAX.INI",
                     "32EMAIL.INI",
                     "32STISCH.INI"
                    ' These names go straight into the BENUTZER folder under the data path, with
                    ' no user number.
                    sIniName = RAAddBackSlash(Me.RAPlatz.sDatPath) & sSignatur & sIniName

                ' The rights file sits directly in the pool path.
                Case "RECHTE.INI"
                    sIniName = RAAddBackSlash(Me.RAPlatz.sPoolPath) & sIniName


                Case "32TEXT.INI",
                     "RAWORD.INI",
                     "DISKMB.INI",
                     "ZVEXT.INI",
                     "RAGEB.INI",
                     "ADRESS.INI",
                     "AKTE.INI",
                     "32GEB.INI"
                    ' These names go to the current user's subfolder under the pool path.
                    sIniName = RAAddBackSlash(Me.RAPlatz.sPoolPath) & sBenutzerPfad & sIniName

                Case "GLOBAL.INI",
                     "32DRUCK.INI",
                     "32DRFRMT.INI",
                     "32PA.INI",
                     "32TELENO.INI",
                     "32SMS.INI"
                    ' These names go to the BENUTZER folder under the pool path, with no user
                    ' number.
                    sIniName = RAAddBackSlash(Me.RAPlatz.sPoolPath) & sSignatur & sIniName

                Case "WIN.INI"
                    ' The name is appended without RAAddBackSlash, so the result relies on
                    ' RAGetWindowsDir ending in a separator.
                    sIniName = RAGetWindowsDir() & sIniName
                ' Leaving here also skips the upper-casing, so this name comes back exactly as it
                ' was passed in.
                Case "SETPREP.INI"
                    ' Dieses liegt in der zentralen INI-Datei des SELVOLIO-Paketes und muss über RAGetProfile gelesen werden.
                    Exit Sub

                ' Any name not listed above lands in the user's folder under the data path.
                Case Else
                    sIniName = RAAddBackSlash(Me.RAPlatz.sDatPath) & sBenutzerPfad & sIniName
            End Select

        End If

        ' Niederschreiben der ini-Dateien MUSS grundsätzlich in UCase("C:\WINDOWS\WIN.INI")
        sIniName = sIniName.ToUpper

    End Sub
    ''' <summary>
    ''' Returns the full path for an INI enum value from a table that is built once and then reused.
    ''' Unlike RAPrepareIniName, it joins paths with a literal "\BENUTZER\" instead of
    ''' RAAddBackSlash, so a base path that ends in a backslash gives a doubled separator. Value
    ''' names do not always match file names: rdGLOBALINI maps to 32DRUCK.INI and
    ''' rdGLOBALALGEMEININI maps to GLOBAL.INI. A value that is not added below makes Item throw
    ''' KeyNotFoundException.
    ''' </summary>
    Public Function RAPrepareIniNameEx(ByVal eINI As IniDateien) As String
        ' Until the startup read has completed, the cache is dropped on every call. Paths are then
        ' rebuilt from the current RAPlatz and user values instead of being fixed too early.
        If Not bReadPlatzBenutzerAusgefuehrt Then
            Me.m_dicPfade = Nothing
        End If

        If (Me.m_dicPfade Is Nothing) Then
            Me.m_dicPfade = Nothing
            Me.m_dicPfade = New Dictionary(Of IniDateien, String)
            With Me.m_dicPfade
                Dim sPfad As String
                ' Per-user segment with separators on both sides, e.g. "\BENUTZER\7\", appended
                ' directly after the pool path.
                sPfad = "\BENUTZER\" & Me.RABenutzer.lNummer & "\"
                .Add(IniDateien.rdRAUSERINI, UCase(Me.RAPlatz.sDatPath & "\BENUTZER\BENUTZER.INI"))
                .Add(IniDateien.rdRAFAXINI, UCase(Me.RAPlatz.sDatPath & "\BENUTZER\RAFAX.INI"))
                .Add(IniDateien.rdMAILINI, UCase(Me.RAPlatz.sDatPath & "\BENUTZER\32EMAIL.INI"))
                .Add(IniDateien.rd32StammINI, UCase(Me.RAPlatz.sDatPath & "\BENUTZER\32STISCH.INI"))


                .Add(IniDateien.rdRECHTEINI, UCase(Me.RAPlatz.sPoolPath & "\RECHTE.INI"))


                .Add(IniDateien.rdTEXTINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "32TEXT.INI"))

                .Add(IniDateien.rdGLOBALINI, UCase(Me.RAPlatz.sPoolPath & "\BENUTZER\32DRUCK.INI"))
                .Add(IniDateien.rdGLOBALINIDRFRMT, UCase(Me.RAPlatz.sPoolPath & "\BENUTZER\32DRFRMT.INI"))
                .Add(IniDateien.rdGLOBALINI_PA, UCase(Me.RAPlatz.sPoolPath & "\BENUTZER\32PA.INI"))
                .Add(IniDateien.rdGLOBALTELENOINI, UCase(Me.RAPlatz.sPoolPath & "\BENUTZER\32TELENO.INI"))
                .Add(IniDateien.rdGLOBALSMS, UCase(Me.RAPlatz.sPoolPath & "\BENUTZER\32SMS.INI"))


                .Add(IniDateien.rdRAWORDINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "RAWORD.INI"))
                .Add(IniDateien.rdDISKMBINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "DISKMB.INI"))
                .Add(IniDateien.rdZVEXTINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "ZVEXT.INI"))


                .Add(IniDateien.rdGLOBALALGEMEININI, UCase(Me.RAPlatz.sPoolPath & "\BENUTZER\GLOBAL.INI"))
                .Add(IniDateien.rdRAGEBINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "RAGEB.INI"))
                .Add(IniDateien.rdADRESSINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "ADRESS.INI"))
                .Add(IniDateien.rdAKTEINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "AKTE.INI"))
                .Add(IniDateien.rd32GebINI, UCase(Me.RAPlatz.sPoolPath & sPfad & "32GEB.INI"))

            End With
        End If
        Return Me.m_dicPfade.Item(eINI)
    End Function

    ''' <summary>
    ''' Writes one entry after normalising the file name with RAPrepareIniName, so callers may pass
    ''' a bare name such as "RECHTE.INI". Values for the rights file may be encrypted first. The API
    ''' result and the last Win32 error are traced only when the debug flag is on.
    ''' </summary>
    Public Sub RAPutProfile(ByVal sSection As String, ByVal sEntry As String, ByVal sInhalt As String, ByVal sIniDatei As String)
        Dim APIResult As Integer
        Dim lErrNumber As Integer
        Dim sErrNumber As String
        Dim sErrMessage As String
        Dim sDecodePasswort As String

        Trace(XPtraceSysDebug.Um_Err_H, "RAPutProfile", sSection, sEntry, sInhalt, sIniDatei)

        Call RAPrepareIniName(sIniDatei)

        pclsPublic.TryMonitorInLogFile("RARuntime.RAPutProfile", True, sSection, sEntry, sInhalt, sIniDatei)

        ' The value is encrypted only when all of these hold: the bare file name is the rights
        ' INI, the crypto flag is on, and the value is not empty. RechteChiffriert must also be
        ' true in the same section of 32PA.INI, and the decoded password for that section in
        ' BENUTZER.INI must not be empty. The entry name must differ from msTextLinke, ignoring
        ' case, and the crypto object must exist. Otherwise the plain value is written.
        If RAStripPath(sIniDatei) = "RECHTE.INI" Then
            If modVariablen.gbUseRACrypto Then
                If Len(sInhalt) > 0 Then
                    If RAGetProfileBoolean(sSection, "RechteChiffriert", False, "32PA.INI") Then
                        ' Wenn in den Param. "Rechte-INI verschlüsseln" aktiviert ist und sich im Kontext ein neues Passwort befindet
                        sDecodePasswort = RADecodier(RAGetProfile(sSection, "Passwort", String.Empty, "BENUTZER.INI"))
                        ' Schlüsseln, wenn das Passwort einen Wert hat.
                        If Len(sDecodePasswort) > 0 And Not LCase(sEntry) = LCase(msTextLinke) Then
                            If gclsRACrypto IsNot Nothing Then
                                sInhalt = gclsRACrypto.EncryptString(sInhalt, sDecodePasswort, mvarbDebugMessages)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Err.LastDllError is read right after the call, before any other call can replace it.
        APIResult = WritePrivateProfileString(sSection, sEntry, sInhalt, sIniDatei)
        lErrNumber = Err.LastDllError

        ' When the error number is not zero, an extra trace entry with section and entry is
        ' written before the general one.
        If pclsPublic.pclsTrace.RADebugFlag Then
            sErrMessage = CStr(APIResult)
            sErrNumber = CStr(lErrNumber)
            If lErrNumber <> 0 Then pclsPublic.pclsTrace.Monitor("RAPutProfile", sErrMessage, sErrNumber, sSection & "." & sEntry, sIniDatei)
            pclsPublic.pclsTrace.Monitor("RAPutProfile", sErrMessage, sErrNumber, sIniDatei)
        End If

    End Sub
    ''' <summary>
    ''' The Boolean is stored as the text that RAIniJN returns for it.
    ''' </summary>
    Public Sub RAPutProfileBoolean(ByVal sSection As String, ByVal sEntry As String, ByVal bInhalt As Boolean, ByVal sIniDatei As String)
        Call RAPutProfile(sSection, sEntry, RAIniJN(bInhalt), sIniDatei)
    End Sub

    ''' <summary>
    ''' With Option Strict Off, the Integer is converted implicitly to its decimal text, so 42 is
    ''' written as "42".
    ''' </summary>
    Public Sub RAPutProfileInteger(ByVal sSection As String, ByVal sEntry As String, ByVal iInhalt As Integer, ByVal sIniDatei As String)
        Call RAPutProfile(sSection, sEntry, iInhalt, sIniDatei)
    End Sub

    ''' <summary>
    ''' The Short is converted to text in the same implicit way as the Integer overload.
    ''' </summary>
    Public Sub RAPutProfileShort(ByVal sSection As String, ByVal sEntry As String, ByVal iInhalt As Short, ByVal sIniDatei As String)
        Call RAPutProfile(sSection, sEntry, iInhalt, sIniDatei)
    End Sub

    ''' <summary>
    ''' Runs the startup read with an empty command string.
    ''' </summary>
    Public Function RAReadPlatz_Benutzerini() As Boolean
        Return RAReadPlatz_Benutzerini("")
    End Function

    ''' <summary>
    ''' Once this has succeeded, later calls return True at once without taking the lock. A failed
    ''' check exits with False and leaves msError set for the caller. The flag then stays False, so
    ''' a later call runs the whole sequence again. Any exception is wrapped in
    ''' RAReadPlatzBenutzerIniException, with the original exception kept as the inner one.
    ''' </summary>
    Public Function RAReadPlatz_Benutzerini(ByVal sCommand As String) As Boolean
        Try

            Trace(XPtraceSysDebug.Um_Err_E, RAREADPLATZBENUTZERINI_NAME)

            If bReadPlatzBenutzerAusgefuehrt Then
                RAReadPlatz_Benutzerini = True
                Trace(XPtraceSysDebug.Um_Err_C, RAREADPLATZBENUTZERINI_NAME, "bReadPlatzBenutzerAusgefuehrt=True")
                Exit Function
            End If

            ' The lock lets only one caller at a time run the sequence below.
            SyncLock RaReadPlatzLockObject
                pclsPublic.TryMonitorInLogFile("RARuntime.RAReadPlatz_Benutzerini")

                ' The result stays False on every early exit inside the lock, up to the final
                ' success assignment.
                RAReadPlatz_Benutzerini = False

                Monitor(RAREADPLATZBENUTZERINI_NAME, "AssignRAPathes")
                AssignRAPathes()
                ' Each base path must be non-empty. The data folder must also exist on disk, and
                ' that failure gets its own multi-line message.
                If Not IsPathValidAndReportErrorIfNot(mvarsDatPath, My.Resources.str104 & vbCr & "Eigenschaft: DatPath") Then
                    Monitor(RAREADPLATZBENUTZERINI_NAME, "IsPathValidAndReportErrorIfNot")
                    Exit Function
                End If

                If Not IsPathValidAndReportErrorIfNot(mvarsPoolPath, My.Resources.str104 & vbCr & "Eigenschaft: PoolPath") Then
                    Monitor(RAREADPLATZBENUTZERINI_NAME, "IsPathValidAndReportErrorIfNot")
                    Exit Function
                End If

                If Not IsPathValidAndReportErrorIfNot(mvarsExePath, My.Resources.str104 & vbCr & "Eigenschaft: ExePath") Then
                    Monitor(RAREADPLATZBENUTZERINI_NAME, "IsPathValidAndReportErrorIfNot")
                    Exit Function
                End If

                If Not System.IO.Directory.Exists(mvarsDatPath) Then
                    msError = "Das Programm kann nicht gestartet werden und wird beendet." & System.Environment.NewLine & System.Environment.NewLine
                    msError += "Ursache:" & System.Environment.NewLine & "Das SELVOLIO Datenlaufwerk ist nicht verfügbar." & System.Environment.NewLine & System.Environment.NewLine
                    msError += "Lösung:" & System.Environment.NewLine & "Sicherstellen, dass das SELVOLIO Datenlaufwerk verfügbar ist und das Programm erneut starten."
                    Return False
                End If

                ' The user number must be at least 1 to pass the next check.
                mvarlBenutzerNr = pclsPublic.GetBenutzerIntern
                If Not IsBenutzerNrOkAndReportErrorIfNot() Then Exit Function

                Dim sBenutzerNr As String = mvarlBenutzerNr

                AssignLocalInstallDrive()
                AssignUseVPNWks()

                If Not BenutzerIniExistsAndReportErrorIfNot() Then Exit Function

                If Not RAExeExistsAndReportErrorIfNot() Then Exit Function

                'Instanziierung von RACrypto 
                InitClsCrypto()

                ' The crypto object above is created before AssignUseRACrypto needs it. The global
                ' INI name set here must exist before AssignIsAdminWorkStationIntern reads
                ' gsGlobalINIFileName.
                AssignGlobalIniFileName()


                ' AssignIsMobileViewIntern reuses IsMobileBoxIntern, so the box flag is assigned
                ' first.
                AssignIsAdminWorkStationIntern()
                AssignIsMobileBoxIntern()
                AssignIsMobileViewIntern()
                AssignIsvVersionIntern()

                If Not AssignUseRACrypto() Then
                    Return False
                End If

                'Die temporäre Berechtigungsdatei besitzt die Information, ob der Mitarbeiter Vollzugriff auf alle Mandanten im aktuellen Pool hat.

                m_tempData = LoadTempData()

                ' Without temp data, m_hasCurrentUserHasAllRightsInCurrentPool keeps its previous
                ' value.
                If m_tempData IsNot Nothing Then
                    m_hasCurrentUserHasAllRightsInCurrentPool = m_tempData.HasAllRights
                End If

                AssignBenutzerName(sBenutzerNr)
                AssignSqlServerAccountInformations()
                AssignHauptmenuMessageHandle()
                AssignIsTerminalServer()
                AssignIsAdmin()

                If pclsPublic.Parameter_einlesen() Then

                    AssignProgrammRechte(sBenutzerNr)
                    '**** Kundennummer generieren
                    Dim sAdresse As String
                    Dim sKdNr As String
                    Dim sJahrgang As String

                    ' dat(199) goes to RAErzeuge_KdNr together with empty number and year strings
                    ' and the global customer fields.
                    sAdresse = dat(199)
                    sKdNr = ""
                    sJahrgang = ""
                    RAErzeuge_KdNr(sAdresse, sKdNr, sJahrgang, glKundenNummer, glKundenJahrgang)
                    AssignRMX()
                    AssignKonvertierungsStandAndPoolPath()
                    AssignEuroZeichen()
                    AssignLizenzenAndDat106()

                    AssignRAAppearance()
                    AssignSQLAuthentifizierung()
                    AssignUserType()

                    ' Each cached value is cleared together with its read flag, so the values are
                    ' read again after a repeated startup read.
                    p_sWWSchnittstelle = ""
                    p_sWPath = ""
                    p_bWWSchnittstelleGelesen = False
                    p_bWPathGelesen = False

                    ' Eigenschaft zur möglichst performanten Bereitstellung des Programmpfades
                    p_sNETProgramDir = ""
                    p_bNETProgramDirRead = False


                    ' Example: if dat(248) contains "E", p_lUIValue ends as RAUI.Euro Or
                    ' RAUI.Anwendungsmodul; otherwise it ends as RAUI.EuroInaktiv Or
                    ' RAUI.Anwendungsmodul.
                    If InStr(dat(248), "E") > 0 Then
                        p_lUIValue = RAUI.Euro
                    Else
                        p_lUIValue = RAUI.EuroInaktiv
                    End If
                    ' p_lUIValue beinhaltet mit dieser Zeile die Verfügbarkeit der Euro-Zusatzfunktionen
                    ' und die Berechtigungen der möglicherweise vorhandenen Anwendungsmodule:
                    p_lUIValue = p_lUIValue Or RAUI.Anwendungsmodul

                    m_bBitsPerPixelReaded = False
                    p_sHelpPath = ""
                    p_bHelpPathRead = False
                    AssignAppDataPathes(sBenutzerNr)

                    EncryptRechteIniOrResetRechte(sBenutzerNr)

                    AssignGlobalProjekte()

                    ' Set only here, after every step has succeeded. From then on
                    ' RAPrepareIniNameEx also keeps its cache.
                    bReadPlatzBenutzerAusgefuehrt = True
                    RAReadPlatz_Benutzerini = True
                Else
                    ' When the parameters cannot be read, both rights fields are set to zero so no
                    ' earlier rights remain.
                    msError = "Die Parameter konnten nicht eingelesen werden."
                    mvarlRechte = 0
                    p_lRechteII = 0
                End If
            End SyncLock

            Trace(XPtraceSysDebug.Um_Err_C, RAREADPLATZBENUTZERINI_NAME)

        Catch ex As Exception
            Monitor("RAReadPlatzBenutzerIni", "Exception", ex.Message)
            Throw New RAReadPlatzBenutzerIniException("Fehler beim Lesen der Benutzerdaten.", ex)
        End Try

    End Function

    ''' <summary>
    ''' Reads the per-user file "&lt;local install drive&gt;\ra\benutzer\&lt;user number&gt;.tmp".
    ''' Returns Nothing when the file is missing or reading throws. The exception is only logged,
    ''' and failures while logging are swallowed as well, so startup goes on without the data.
    ''' </summary>
    Private Function LoadTempData() As TempData
        Try
            Dim tmpFilePth As String = IO.Path.Combine(Me.RAPlatz.sLocalInstallDrive, "ra\benutzer", $"{RABenutzer.lNummer.ToString()}.tmp")
            If (IO.File.Exists(tmpFilePth)) Then
                Dim oRopo As New TempDataRepository(tmpFilePth)
                Dim rslt As TempData = oRopo.Read()
                ' The null-conditional access lets a Nothing result from Read still be logged.
                Monitor("LoadTempData", $"TempData loaded: r:{rslt?.HasAllRights} u:{rslt?.UserNr}")
                Return rslt
            End If
        Catch ex As Exception

            Try
                Monitor("LoadTempData", ex.ToString)
                pclsPublic?.TryMonitorInLogFile("LoadTempData", ex.ToString)
            Catch
            End Try
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the path fields from pclsPublic and reads the UNC setting. UseUNC is compared with
    ''' "yes" ignoring case, and any other value or a missing value turns it off. When pclsPublic is
    ''' Nothing, the path fields keep their earlier values.
    ''' </summary>
    Private Sub AssignRAPathes()
        Dim lngPfadLen As Integer
        Dim sUseUNC As String = String.Empty

        Dim clsReg As New RAclsRegistry
        If clsReg IsNot Nothing Then
            clsReg.QueryUserInformationString("Global", "UseUNC", sUseUNC)
        End If

        If LCase(sUseUNC) = "yes" Then
            p_bUseUNC = True
        Else
            p_bUseUNC = False
        End If

        If pclsPublic IsNot Nothing Then
            mvarsDatPath = pclsPublic.GetDatPathIntern
        End If
        lngPfadLen = Len(mvarsDatPath)
        If pclsPublic IsNot Nothing Then
            mvarsNetRAPath = pclsPublic.GetNetRAPathIntern
        End If
        ' An empty network path falls back to the data path, but only if the data path is not
        ' empty.
        If Len(mvarsNetRAPath) = 0 And lngPfadLen > 0 Then mvarsNetRAPath = mvarsDatPath

        If pclsPublic IsNot Nothing Then
            mvarsPoolPath = pclsPublic.GetPoolPathIntern
        End If
        If pclsPublic IsNot Nothing Then
            mvarsExePath = pclsPublic.GetExePathIntern
        End If

    End Sub

    ''' <summary>
    ''' Checks only for null or empty; it does not check that the path exists.
    ''' </summary>
    Private Function IsPathValidAndReportErrorIfNot(ByVal sPath As String, ByVal sMessage As String) As Boolean
        If String.IsNullOrEmpty(sPath) Then
            msError = sMessage
            Trace(RAREADPLATZBENUTZERINI_NAME, sMessage)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Passes when 32ra.exe is in the exe path or rmx.32ra.exe is under ra\winexe on the local
    ''' install drive. When both are missing, it still passes only if the machine registry value
    ''' Installation/Kalender equals 1. Example: both files missing and Kalender 1 gives True. Any
    ''' other value, or a failed read, gives False and a message naming both files.
    ''' </summary>
    Private Function RAExeExistsAndReportErrorIfNot() As Boolean

        Dim sRAExe As String = String.Empty
        Dim lKalender As Integer
        Dim bReturn As Boolean = True
        Dim sRmxExe As String = String.Empty

        sRAExe = RAAddBackSlash(mvarsExePath) & "32ra.exe"
        sRmxExe = CombinePath(CombinePath(gsLocalInstallDrive, "ra\winexe"), "rmx.32ra.exe")

        ' A return value of 0 from RAFileExist is treated as a missing file.
        If RAFileExist(sRAExe) = 0 And RAFileExist(sRmxExe) = 0 Then
            Try
                Dim clsReg As New RAclsRegistry
                clsReg.QueryMachineInformationLong("Installation", "Kalender", lKalender)
                If lKalender <> 1 Then
                    bReturn = False
                End If
            Catch
                bReturn = False
            Finally
                If Not bReturn Then
                    msError = My.Resources.str104 & vbCr &
                              "Eigenschaft: ExePath" & vbCr &
                              "Datei """ & sRAExe & """ nicht gefunden. " &
                              "Oder Datei """ & sRmxExe & """ nicht gefunden."
                    Trace(RAREADPLATZBENUTZERINI_NAME, msError)
                End If
            End Try
        End If

        Return bReturn

    End Function


    ''' <summary>
    ''' Rejects user numbers below 1 and puts str124 at the front of msError while keeping any other
    ''' text. Earlier copies of str124 are removed, leading pipes are stripped, and the rest follows
    ''' after a single pipe. Example: "|Pool fehlt" becomes str124 &amp; "|Pool fehlt", and calling
    ''' again gives the same text with no second str124.
    ''' </summary>
    Private Function IsBenutzerNrOkAndReportErrorIfNot() As Boolean
        Dim sMsg As String
        If mvarlBenutzerNr < 1 Then
            sMsg = Replace(msError, My.Resources.str124, "")
            While InStr(sMsg, "|") = 1
                sMsg = Mid(sMsg, 2)
            End While
            msError = My.Resources.str124
            Trace(RAREADPLATZBENUTZERINI_NAME, msError)
            If Len(sMsg) > 0 Then
                msError = msError & "|" & sMsg
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Looks up the code wrapped in pipes in the resource list, ignoring case. The pipes stop a
    ''' code from matching part of a longer one, so "D" does not match inside "|DE|". An empty or
    ''' null code gives False.
    ''' </summary>
    Public ReadOnly Property IsEUCountry(laenderKennzeichen As String) As Boolean
        Get
            If String.IsNullOrEmpty(laenderKennzeichen) Then Return False

            Return (RAGetText(RAResStringID.LaenderLists).IndexOf($"|{laenderKennzeichen}|", StringComparison.OrdinalIgnoreCase) > -1)
        End Get
    End Property


    ''' <summary>
    ''' Creates the shared crypto object only once. If the constructor throws, the global is left as
    ''' Nothing and msError describes the failure, but startup goes on.
    ''' </summary>
    Private Sub InitClsCrypto()

        Try
            If (gclsRACrypto Is Nothing) Then
                gclsRACrypto = New RAclsCrypto
            End If
        Catch
            If gclsRACrypto IsNot Nothing Then
                gclsRACrypto = Nothing
            End If
            msError = My.Resources.ResourceManager.GetString("str" & 131) & "Fehler: " & Err.Number & vbCr & Err.Description & vbCr & "Zeile: " & Erl() & vbCr & "Initialisierung Klasse: RAclsCrypto"
            Trace(RAREADPLATZBENUTZERINI_NAME, "Fehler: " & Err.Number, Err.Description, "Zeile: " & Erl(), "Initialisierung Klasse: RAclsCrypto")
        End Try
    End Sub

    ''' <summary>
    ''' True only when Admin-AP/Aktiviert is set in the global INI and Benutzernummer parses to the
    ''' current user number. An unparseable value becomes 0, which cannot match in the startup
    ''' sequence, because user numbers below 1 are rejected earlier. Any exception gives False.
    ''' </summary>
    Private Sub AssignIsAdminWorkStationIntern()
        Try
            'IsAdminWorkStationIntern: für Administrator Workstation
            IsAdminWorkStationIntern = False
            If RAGetProfileBoolean("Admin-AP", "Aktiviert", False, gsGlobalINIFileName) Then
                Dim lAdminBenutzer As Integer
                If Not Integer.TryParse(RAGetProfile("Admin-AP", "Benutzernummer", Nothing, gsGlobalINIFileName), lAdminBenutzer) Then
                    lAdminBenutzer = 0
                End If
                If mvarlBenutzerNr = lAdminBenutzer Then
                    IsAdminWorkStationIntern = True
                End If
            End If
        Catch
            IsAdminWorkStationIntern = False
        End Try
    End Sub

    Private Sub AssignGlobalIniFileName()
        ' Path.Combine adds separators as needed, so a data path with or without a trailing
        ' backslash gives the same result.
        gsGlobalINIFileName = IO.Path.Combine(mvarsDatPath, "benutzer", "global.ini")
    End Sub

    ''' <summary>
    ''' The mobile-box state is just the presence of the m-box.flg marker file in the data folder.
    ''' Any I/O exception gives False.
    ''' </summary>
    Private Sub AssignIsMobileBoxIntern()
        Try
            IsMobileBoxIntern = (IO.File.Exists(IO.Path.Combine(mvarsDatPath, "m-box.flg")))
        Catch
            IsMobileBoxIntern = False
        End Try
    End Sub
    ''' <summary>
    ''' True for a mobile box, or when the per-user marker "ra\benutzer\&lt;user
    ''' number&gt;\m-view.flg" exists on the local install drive.
    ''' </summary>
    Private Sub AssignIsMobileViewIntern()
        Try
            IsMobileViewIntern = (
                                    IsMobileBoxIntern OrElse
                                    IO.File.Exists(IO.Path.Combine(gsLocalInstallDrive, CombinePath("ra\benutzer", CombinePath(mvarlBenutzerNr.ToString(), "m-view.flg"))))
                                 )
        Catch
            IsMobileViewIntern = False
        End Try
    End Sub
    ''' <summary>
    ''' Set when the marker "ra\direkt.flg" exists on the local install drive. Any exception gives
    ''' False.
    ''' </summary>
    Private Sub AssignIsvVersionIntern()
        Try
            IsvVersionIntern = (IO.File.Exists(IO.Path.Combine(gsLocalInstallDrive, "ra", "direkt.flg")))
        Catch
            IsvVersionIntern = False
        End Try
    End Sub

End Class
