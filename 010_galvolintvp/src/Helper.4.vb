' Shared helpers for a text-processing module: path and file utilities, INI reading and writing
' per user, message dialogs, name shortening, and starting companion executables. An executable is
' started either directly (direct version) or through a launcher executable that receives the
' target as /XShellEx="path". The office helper window is found through a handle stored in the
' user's registry data. StarteOfficeHelper starts the helper and polls GetHandleOfficeHelper until
' that handle appears, and SendMessageOfficeHelper passes text to that window. All settings, paths
' and user data come from the shared RARuntime.Instance, so the runtime must be initialised before
' any of these helpers run.
Option Explicit On

Imports ra.business.textverarbeitung.Utils.Environment
Imports talrevik.business.starttextverarbeitung
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.ramain.MessageBox
Imports Selvolio.Office
Imports Selvolio.Office.Druckdateien
Imports Selvolio.Office.Druckdateien.Enumerations
Imports galvolin.common.generic
Imports ra.business.cloudbox.Logic.Provider
Imports ra.business.textverarbeitung.Faxversand

Partial Public Class Helper
    ''' <summary>
    ''' Windows message constant that SendMessageOfficeHelper uses to hand a text command to the
    ''' helper window.
    ''' </summary>
    Public Const WM_SETTEXT As Integer = &HC

    ''' <summary>
    ''' Replaces every character that is invalid in a file name or a path with "_", so the result
    ''' can be used as a single file name. For example, "a/b:c" becomes "a_b_c".
    ''' </summary>
    Public Shared Function ManglePath(ByVal Bezeichnung As String) As String
        Dim OK As String = Bezeichnung
        Dim strIn As String = String.Empty
        For Each c In System.IO.Path.GetInvalidFileNameChars
            strIn &= c.ToString()
        Next

        ' Path characters are appended only if they are not already present, so each invalid
        ' character appears once in strIn and is replaced once.
        For Each c In System.IO.Path.GetInvalidPathChars
            If Not strIn.Contains(c) Then
                strIn &= c.ToString()
            End If
        Next

        ' Iterating over the string gives one character at a time, so each pass replaces every
        ' occurrence of one invalid character.
        For Each wert As String In strIn
            Ok = Ok.Replace(wert, "_")
        Next
        Return OK
    End Function
    ''' <summary>
    ''' 026359/2022 HilfeDatei öffnen
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetNewHelpFile() As String
        Dim strHelpFileName As String = String.Empty
        ' The backslash is ensured first so that the file name can simply be appended.
        Dim PfadZurHilfe As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath)
        strHelpFileName = PfadZurHilfe & "hd-wnprn.chm"
        Return strHelpFileName
    End Function
    ''' <summary>
    ''' Returns -1 for a Nothing or empty name and otherwise the FileInfo length. There is no
    ''' exception handling, so an exception raised by FileInfo.Length, for example for a missing
    ''' file, reaches the caller.
    ''' </summary>
    Public Shared Function GetFileSize(ByVal Filename As String) As Long
        Dim Length As Long = 0
        Dim fi As System.IO.FileInfo = Nothing
        If Not String.IsNullOrEmpty(Filename) Then
            fi = New System.IO.FileInfo(Filename)
            If fi IsNot Nothing Then
                Length = fi.Length
            Else
                Length = -2
            End If
        Else
            Length = -1
        End If
        If fi IsNot Nothing Then fi = Nothing

        Return Length
    End Function
    ''' <summary>
    ''' .5167
    ''' </summary>
    ''' <returns>Bei 'rmx.prg.exe.ver' wird die aktuelle Version zurückgegeben(16.09)</returns>
    Public Shared Function GetRMXVersion() As String
        Dim sResult As String = String.Empty
        Dim sFile As String
        sFile = RARuntime.Instance.RAPlatz.sLocalInstallDrive
        sFile = System.IO.Path.Combine(sFile, "RA")
        sFile = System.IO.Path.Combine(sFile, "upd")
        sFile = System.IO.Path.Combine(sFile, "rmx.prg.exe.ver")
        If System.IO.File.Exists(sFile) Then
            Dim Inhalt As String
            Dim WerteListe() As String
            Inhalt = System.IO.File.ReadAllText(sFile, System.Text.Encoding.GetEncoding(28591))
            WerteListe = Inhalt.Split(New String() {Space(1)}, StringSplitOptions.None)
            If WerteListe.Length = 3 Then
                sResult = WerteListe(0)
            End If
        End If

        Return sResult
    End Function
    Public Shared Function IsNeukunde() As Boolean
        ' True when RADat(653) contains "NET" or when runtime parameter 30073 is active.
        Dim b = False
        '26487/2021
        If (galvolin.common.ramain.RARuntime.Instance.RADat(653).Contains("NET") OrElse AufParameterAktiv(30073, 0)) Then b = True
        Return b
    End Function
    ''' <summary>
    ''' A zero handle is rejected without calling Windows. Any other handle counts as valid only
    ''' when GetWindow returns a non-zero window for it.
    ''' </summary>
    Private Shared Function IsHandleValid(ByVal Hwnd As Integer) As Boolean

        Dim b As Boolean = False
        If Hwnd <> 0 Then
            b = GetWindow(Hwnd, 0) <> IntPtr.Zero
        End If
        Return b

    End Function
    ''' <summary>
    ''' Looks only at processes with the given name in the current user's session. If the lookup
    ''' throws, the method reports True and so treats the process as running.
    ''' </summary>
    Private Shared Function IsProcessRunning(ByVal ProcName As String) As Boolean
        Dim b As Boolean = False
        Try
            Dim processarray() As Process
            processarray = Process.GetProcessesByName(ProcName)
            If Not processarray Is Nothing Then
                Dim SessionID As Integer
                SessionID = Process.GetCurrentProcess.SessionId
                For Each pr As Process In processarray
                    If pr.SessionId = SessionID Then
                        b = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            b = True
        Finally
        End Try
        Return b
    End Function
    ''' <summary>
    ''' .5174
    ''' .5482
    ''' Startet das R7OfficeHilfsprogramm
    ''' </summary>
    ''' <param name="sAufrufer">Bei Übergabe von Text ggf. Meldung</param>
    ''' <returns></returns>
    Public Shared Function GetHandleOfficeHelper(sAufrufer As String, Optional NoProofing As Boolean = False) As IntPtr
        ' Reads the helper's window handle from the user registry data. Unless NoProofing is set,
        ' it checks that handle. It returns IntPtr.Zero when no usable handle exists and shows a
        ' "not active" message only if sAufrufer is non-empty. StarteOfficeHelper passes Nothing
        ' here while polling, which keeps the message from appearing on each attempt.
        Dim ReturnHandle As IntPtr = IntPtr.Zero
        Dim lHand As Integer
        Dim bFound As Boolean = False
        Dim bNotFoundProbearound As Boolean = False
        '.5482 14.0 Programmübergreifender Hilfsdienst
        Try
            Dim c As New galvolin.common.ramain.RAclsRegistry()
            ' lHand keeps its default 0 when the registry value is absent, and the method then
            ' returns IntPtr.Zero.
            c.QueryUserInformationLong("WWSchnittstelle", "CommandoHWnd_III", lHand)
            ' Windows 10: Fenster ist "verbunden", obwohl z.b der OfficeHelper abgeschossen wurde
            ' so entsteht leider erst beim abfeuern des Commands ein Fehler <>0
            ' von daher geht der Rest des erfolgten Commands verloren.
            ' Windows 11: hier geben alle Kontrollen trotzdem: es ist zu !! keiner aktiv.
            ' Denn per Tasklist leider auch nicht abzufragen.
            ' mit mehrmaligem Start kann man auch nicht abhelfen
            ' daher leider nur wenn immer übers Hilfsprogramm gegangen wird...
            ' also wenn (!NoProofing)
            If Not NoProofing AndAlso lHand <> 0 And lHand <> -1 Then
                Try
                    bFound = IsHandleValid(lHand)

                Catch ex As Exception
                    ' If the window check itself fails, the method falls back to looking for the
                    ' helper process by name in the current session.
                    bNotFoundProbearound = True
                Finally
                End Try
                If bNotFoundProbearound Then
                    bFound = IsProcessRunning("rm8.office.helper")
                End If
                ' A handle that failed verification is cleared, so the caller gets IntPtr.Zero
                ' instead of a stale handle.
                If Not bFound Then lHand = 0
            End If
            If lHand <> 0 Then ReturnHandle = lHand
            If ReturnHandle = IntPtr.Zero And Not String.IsNullOrEmpty(sAufrufer) Then
                MsgBox("Funktion steht nicht zur Verfügung:" & vbCr & "Officehelper ist nicht aktiv.", , sAufrufer)
            End If
        Catch ex As Exception
            ' Any other failure is shown in a message box, and the method returns IntPtr.Zero.
            MsgBox(ex.Message(), , "GetHandleOfficeHelper")
        End Try
        Return ReturnHandle
    End Function
    Public Shared Function SendMessageOfficeHelper(ByVal hWnd As IntPtr, ByVal sParam As String) As Integer
        ' The command string travels as the text of a WM_SETTEXT message to the window handle
        ' returned by GetHandleOfficeHelper or StarteOfficeHelper. The return value is
        ' SendMessage's own result.
        Return SendMessage(hWnd, WM_SETTEXT, IntPtr.Zero, sParam)

    End Function
    ''' <summary>
    ''' 20134/2016 Korrektes Meldungswording erstellen für GetRAPruefeSchreibrechtBKfinal32TVbei gesetzter Versionsnummer
    ''' </summary>
    ''' <param name="bHatRecht">Flag für Rückgabe der Zugriffsberechtigung</param>
    ''' <returns>Entsprechendes Meldungswording</returns>
    ''' <remarks></remarks>
    Public Shared Function HolMeldungstextFehlendesRechtBKbearbeiten(bHatRecht As Boolean) As String
        ' Returns Nothing when no restriction applies, so callers can test the result for Nothing
        ' to find out whether to show a notice.
        Dim NoRecht As String = Nothing

        ' The mobile-user case takes precedence and gives its own text even when bHatRecht is
        ' True.
        If IsNebenbenutzerOhneSchreibrecht() Then
            NoRecht = "Die Bearbeitung der Briefköpfe ist als Mobil" & vbCr &
                      "Nutzer nicht möglich, der Briefkopf wird" & vbCr &
                      "schreibgeschützt geöffnet."
        Else
            If Not bHatRecht Then
                ' The text includes the current user's number and name from
                ' RARuntime.Instance.RABenutzer.
                NoRecht = "Der Briefkopf wird schreibgeschützt geöffnet," &
                " da dem Benutzer " & galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer.ToString() & " " & galvolin.common.ramain.RARuntime.Instance.RABenutzer.sName &
                " die Berechtigung fehlt, Briefköpfe bearbeiten zu dürfen." &
                " (Benutzerverwaltung - Rechte - Programmrechte - Briefkopf-/Formulardesigner)"
            End If
        End If

        Return NoRecht
    End Function
    ''' <summary>
    ''' 22130/2018 siehe auch: "Neue Funktion GetDruckdateiformat (später: GetDruckdateiformat2) setzen"
    ''' </summary>
    ''' <param name="vsDefault">wird momentan nicht ausgwertet</param>
    ''' <returns>erg. .doc, .docx, .rtf oder leerer String bei Fehler</returns>
    Public Shared Function GetDruckdateiformat2(Optional vsDefault As String = "") As String
        ' Builds <pool path>\<user number>\RAWORD.INI and leaves the format lookup to
        ' modRA_LIB.GetDruckdateiformat. vsDefault does not take part.
        Dim sAkt = System.IO.Path.Combine(System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, RARuntime.Instance.RABenutzer.lNummer.ToString()), "RAWORD.INI")
        Dim bRptg = False
        Dim sRet As String = modRA_LIB.GetDruckdateiformat(sAkt, bRptg, True)
        Return sRet
    End Function
    Public Shared Function GetPathExeRa(bGetRMX32raEXE As Boolean) As String
        ' Returns an empty string when the registry value Global/Exera is empty. With
        ' bGetRMX32raEXE False, only the "<drive>\ra\" folder is returned.
        Dim sRet As String = String.Empty
        Dim sValue As String = String.Empty

        Dim c As New galvolin.common.ramain.RAclsRegistry()
        c.QueryUserInformationString("Global", "Exera", sValue)
        If Not String.IsNullOrEmpty(sValue) Then
            sRet = RARuntime.Instance.RAAddBackSlash(sValue)
            ' Only the first three characters (drive root) of the registry path are kept, so at
            ' least three characters are required. For example, "D:\prog\x" becomes "D:\ra\".
            sRet = sRet.Substring(0, 3) & "ra\"
            If bGetRMX32raEXE Then
                sRet = sRet & "Winexe\rmx.32ra.exe"
                ' If the launcher is not present below the registry drive, the path is rebuilt
                ' from the local install drive. "ra\" is appended only when that path does not
                ' already contain "\ra\", compared case-insensitively. For example, "C:\" becomes
                ' "C:\ra\Winexe\rmx.32ra.exe".
                If RARuntime.Instance.RAFileExist(sRet) = 0 Then
                    sRet = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sLocalInstallDrive)
                    If Not sRet.ToLower.Contains("\ra\") Then
                        sRet &= "ra\"
                    End If
                    sRet = sRet & "Winexe\rmx.32ra.exe"
                End If
            End If
        End If
        Return sRet
    End Function
    Public Shared Function GetRANETProgramDir() As String
        Dim sRet As String = String.Empty

        ' A configured program directory is returned with a trailing backslash, and callers append
        ' executable names directly to it.
        Dim sValue As String = RARuntime.Instance.RAPlatz.sNETProgramDir
        If Not String.IsNullOrEmpty(sValue) Then
            sValue = RARuntime.Instance.RAAddBackSlash(sValue)
            sRet = sValue
        Else
            ' When no program directory is configured, a default folder below Program Files (x86)
            ' is composed, but sRet stays empty. The composed path is only shown in the diagnostic
            ' message, which appears when parameter 20633 is active.
            sValue = RARuntime.Instance.RAAddBackSlash(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFilesX86)) & "SELVOLIO\SELVOLIONET\"
            If (AufParameterAktiv(20633, 0)) Then
                MsgBox("Problem beim Einlesen über RAMAIN:" & vbCr &
                       "RAPlatz.sNETProgramDir ist leer!" & vbCr & "Selbst zusammengeklöppelt:" & vbCr & sValue, MsgBoxStyle.Exclamation, "tvp:clsHelper - Hinweis")
            End If

        End If
        Return sRet
    End Function
    <Obsolete("Bitte StarteExeAusSELVOLIONET verwenden.")>
    Public Shared Sub StartRaExecutable(program As String)
        ' Passes Nothing as the trace object, so this route writes no trace output.
        StarteExeAusSELVOLIONET(Nothing, program, "StartRaExecutable")
    End Sub
    ''' <summary>
    ''' 129264/2024
    ''' </summary>
    ''' <param name="sAufrufer"></param>
    Public Shared Sub ZeigeMeldungHauptmenue(ByVal sAufrufer As String)
        Dim sMsg As String = "Funktion steht nur mit gestartetem<br /> SELVOLIO zur Verfügung."

        ' The dialog size is set through shared properties before the call, because NewMsgTipHtml
        ' reads it from there. Any later dialog that does not set its own size inherits these
        ' values.
        Selvolio.Central.Ui.Dialogs.SharedProperties.Height = 230
        Selvolio.Central.Ui.Dialogs.SharedProperties.Width = 480
        NewMsgTipHtml(sMsg, CStr(sAufrufer))

    End Sub
    ''' <summary>
    ''' 130102/2024 ausgelagert Funktion
    ''' </summary>
    ''' <param name="sAufrufer"></param>
    Public Shared Sub ZeigeMeldungDatenpool(Optional ByVal sAufrufer As String = Nothing)
        Dim sMsg As String = String.Empty
        Dim w1 As Double = 295
        Dim w3 As Double = 525
        sMsg = "In  diesem  Datenpool  steht  die  E-Akte  nicht  zur<br/>Verfügung, daher kann keine Speicherung erfolgen.<br/><br/>Eine Nutzung der E-Akte im Datenpool ist  nur  mit<br/>Erweiterung auf Datenpool+ möglich."

        ' Each double space becomes two &nbsp;, because HTML would collapse the blocks of spaces
        ' that align the lines.
        sMsg = sMsg.Replace("  ", "&nbsp;&nbsp;")
        Dim sCaption As String
        ' The test for "INSERT" is case-sensitive. On a match, the caption changes and the clause
        ' about saving is removed from the text, because nothing is being saved in that case.
        If (Not sAufrufer Is Nothing) AndAlso sAufrufer.Contains("INSERT") Then
            sCaption = "Datei aus E-Akte anfügen im Datenpool"
            sMsg = sMsg.Replace(", daher kann keine Speicherung erfolgen", String.Empty)
        Else
            sCaption = "Speicherung in E-Akte im Datenpool"
        End If
        Dim sTip As String = String.Empty
        Selvolio.Central.Ui.Dialogs.SharedProperties.Height = w1
        Selvolio.Central.Ui.Dialogs.SharedProperties.Width = w3
        ' Shows the HTML notice with a link to further information about the extended data pool.
        ' sTip is passed empty.
        NewMsgTipHtmlmitLink(sMsg, sTip, "http://www.handbuch.example/produktblaetter/produktblatt_datenpool_plus.pdf", "Weiterführende Informationen zum Datenpool+", sCaption)
    End Sub
    ''' <summary>
    ''' Idee muss unaufällig im Hintergrung laufen 
    ''' </summary>
    ''' <param name="sMsg"></param>
    ''' <param name="bGgfMsgBox"></param>
    ''' <param name="sTitel"></param>
    Public Shared Sub ZeigeRAMsgBox(sMsg As String, bGgfMsgBox As Boolean, Optional sTitel As String = "Schnittstelle MS Word")
        Try
            ' When none of the running-context checks hold and parameters 20365, 20625 and 2023
            ' are all inactive, the method falls back to a plain MsgBox. That box appears only if
            ' bGgfMsgBox is set, so with False the message is dropped silently.
            If Not TestRMXRunning("") AndAlso Not RAisRunningAsDirectVersion() AndAlso Not HauptmenueGestartet() AndAlso
                Not AufParameterAktiv(20365, 0) AndAlso Not AufParameterAktiv(20625, 0) AndAlso Not AufParameterAktiv(2023, 0) Then
                If bGgfMsgBox Then MsgBox(sMsg, , sTitel)
                Exit Sub
            End If
            ' Carriage returns become spaces before the runtime message box displays the text.
            sMsg = sMsg.Replace(Chr(13), Chr(32))
            ' Every exception is swallowed, so showing a message can never break the caller.
            RARuntime.Instance.RAMsgBoxEx(sMsg, CStr(sTitel), System.Windows.Forms.MessageBoxButtons.OK)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Starts the office helper and, when sAufrufer is not Nothing, waits for its window handle.
    ''' The handle is returned, or IntPtr.Zero on timeout or failure. In the direct version the
    ''' helper executable is started directly. Otherwise the launcher from GetPathExeRa(True) is
    ''' started with /XShellEx="&lt;helper path&gt;", and that launcher must exist.
    ''' </summary>
    Public Shared Function StarteOfficeHelper(oXPTrace As XPTrace, sAufrufer As String, Optional bNurAufruf As Boolean = False) As IntPtr
        Dim Returnhandle As IntPtr = IntPtr.Zero
        Dim sProgram As String = Nothing
        Dim prog As Process = Nothing
        Dim lHand2 As IntPtr
        Dim count As Integer = 0
        Dim OK As Boolean = True
        Dim bIsDirectVersion As Boolean = RAisRunningAsDirectVersion()
        ' Without bNurAufruf, the helper is only started when the main menu is running. Otherwise
        ' the method shows a notice, if a caller name was given, and falls through to End
        ' Function, so the caller gets the default IntPtr.Zero.
        If (Not bNurAufruf) AndAlso Not HauptmenueGestartet() Then
            ' 1) wenn man nicht aus dem Start durch Bildschirm 9, 1 gekommen ist oder
            If Not String.IsNullOrEmpty(sAufrufer) Then ZeigeMeldungHauptmenue(sAufrufer)
        Else
            If Not bIsDirectVersion Then
                'Manchmal nicht BenutzerEinstellung: .Exe-Pfad
                sProgram = GetPathExeRa(True)
                If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("StarteOfficeHelper", sProgram)
                End If
                ' A missing launcher sets OK to False, so nothing is started and IntPtr.Zero is
                ' returned.
                If String.IsNullOrEmpty(sProgram) OrElse Not System.IO.File.Exists(sProgram) Then
                    OK = False
                End If
            End If
            If OK Then
                '.5421 Path.Combine vollzieht C:\SELVOLIONET\ McAfee Schnittstelle Backslash 
                Dim pathRM8Officehelper As String = Helper.GetRANETProgramDir()
                If Not String.IsNullOrEmpty(pathRM8Officehelper) Then
                    Try
                        pathRM8Officehelper &= "rm8.office.helper.exe"
                        If bIsDirectVersion Then
                            ' In the direct version the helper is started only if the file exists.
                            ' Otherwise prog stays Nothing, and the "Start failed" branch is
                            ' taken.
                            If RARuntime.Instance.RAFileExist(pathRM8Officehelper) <> 0 Then
                                prog = Process.Start(pathRM8Officehelper)
                            End If
                        Else
                            prog = Process.Start(sProgram, " /XShellEx=" & Chr(34) & pathRM8Officehelper & Chr(34))
                        End If
                        If prog IsNot Nothing Then

                            If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("StarteOfficeHelper", "Start initiated")
                            End If
                            '  Ggfs. Rückgabe 0, sonst
                            If sAufrufer IsNot Nothing Then
                                ' Polls once a second for at most 10 attempts, about 10 seconds,
                                ' and the loop body always runs at least once. For example, if the
                                ' handle is registered after the third sleep, count is 3 and that
                                ' handle is returned.
                                Do
                                    RARuntime.Instance.RABSleep(1000)
                                    lHand2 = GetHandleOfficeHelper(Nothing)
                                    count += 1

                                Loop Until (lHand2 <> IntPtr.Zero) Or (count >= 10)
                                Returnhandle = lHand2
                                If lHand2 <> IntPtr.Zero Then
                                    If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("StarteOfficeHelper", "Start OK")
                                    End If
                                Else
                                    If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("StarteOfficeHelper", "Start TimeOut")
                                    End If
                                End If
                            End If
                        Else
                            If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("StarteOfficeHelper", "rm8.office.helper", "Start failed")
                            End If
                        End If
                    Catch
                        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("StarteOfficeHelper", "Start failed completely")
                        End If
                    End Try
                End If
            End If
            Return Returnhandle
        End If
    End Function
    Public Shared Function StarteGoMailer(oXPTrace As XPTrace, fileName As String) As IntPtr
        ' Wraps a non-empty file name in double quotes, so a path with spaces reaches the started
        ' program as one argument.
        If Not String.IsNullOrEmpty(fileName) Then
            fileName = Chr(34) & fileName & Chr(34)
        End If
        Return StarteExeAusSELVOLIONET(oXPTrace, "SELVOLIO.GoMailer.exe", "StarteGoMailer", fileName)

    End Function
    Public Shared Function StarteBeckOnline(oXPTrace As XPTrace) As IntPtr
        Return StarteExeAusSELVOLIONET(oXPTrace, "rmo.beckonline.exe", "StarteBeckOnline")
    End Function
    ''' <summary>
    ''' 24025/2020 Aufruf für fehlerir StarteDialog
    ''' </summary>
    ''' <param name="oXPTrace"></param>
    ''' <returns></returns>
    Public Shared Function StarteDruckdateiverwaltung(oXPTrace As XPTrace) As IntPtr
        Return StarteExeAusSELVOLIONET(oXPTrace, "Selvolio.Office.Druckdateiverwaltung.exe", "StarteDruckdateiverwaltung")
    End Function
    ''' <summary>
    ''' Zentrale Starteinheit für tvp Exe's welche im Ordner
    ''' C:\selvolio\selvolionet liegen
    ''' </summary>
    ''' <param name="ExeName">Bei Unter ~Ordnern Pfadteil angeben. Z.B. \e-versand\ra.xxx.exe</param>
    ''' <param name="ProgrammName">Fehlnachricht zur Kenntlichmachung der Function</param>
    ''' <param name="ExtraArgument">Falls danach Starterweiterungen (Parameter) hinzugefügt werden sollen. Bislang bei BeckOnline benötigt und übergeben.</param>
    ''' <returns></returns>
    Public Shared Function StarteExeAusSELVOLIONET(oXPTrace As XPTrace,
                                                  ExeName As String,
                                                  ProgrammName As String,
                                                  Optional ExtraArgument As String = "") As IntPtr
        Dim prog As Process
        Dim sProgram As String
        Dim sProgramParams As String
        ' Erst mal Voraussetzungen klären
        Dim pathOfExeFile As String = System.IO.Path.Combine(GetRANETProgramDir(),
                                                             ExeName)
        Dim IstTraceModus As Boolean = (oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag())
        If RAisRunningAsDirectVersion() Then
            ' erst mal wird bei der eigenständigen Version
            sProgram = pathOfExeFile
            ' In the direct version, the target is started itself, with ExtraArgument as its
            ' command line or with no arguments.
            If String.IsNullOrEmpty(ExtraArgument) Then
                sProgramParams = Nothing
            Else
                sProgramParams = ExtraArgument
            End If
        Else
            sProgram = GetPathExeRa(True)
            If IstTraceModus Then
                oXPTrace.Monitor(ProgrammName, sProgram)
            End If
            If String.IsNullOrEmpty(ExtraArgument) Then
                ' The target path is quoted inside the /XShellEx switch, and any ExtraArgument
                ' follows after one space. For example, a program dir of "C:\p\" and ExeName
                ' "x.exe" give /XShellEx="C:\p\x.exe".
                sProgramParams = "/XShellEx=" & Chr(34) & pathOfExeFile & Chr(34)
            Else
                sProgramParams = "/XShellEx=" & Chr(34) & pathOfExeFile & Chr(34) & " " & ExtraArgument
            End If
        End If
        If Not String.IsNullOrEmpty(sProgram) AndAlso System.IO.File.Exists(sProgram) Then
            Try
                If sProgramParams IsNot Nothing Then
                    ' Process.Start is called without arguments when sProgramParams is Nothing, so
                    ' an empty argument string is never passed.
                    prog = Process.Start(sProgram, sProgramParams)
                Else
                    prog = Process.Start(sProgram)
                End If
                If prog IsNot Nothing Then
                    If IstTraceModus Then
                        oXPTrace.Monitor(ProgrammName, "start initiated")
                    End If
                Else
                    If IstTraceModus Then
                        oXPTrace.Monitor(ProgrammName, ExeName, "start failed")
                    End If
                End If
            Catch
                If IstTraceModus Then
                    oXPTrace.Monitor(ProgrammName, "start failed completely")
                End If
            End Try
        Else
            ' In the non-direct version, sProgram is the launcher, so the message names the
            ' launcher and not ExeName.
            ZeigeRAMsgBox("Funktion kann nicht ausgeführt werden, weil die Exe " & sProgram & " nicht vorhanden ist.", True, ProgrammName)
        End If
        Return IntPtr.Zero
    End Function
#Region "WriteIni"
    Private Shared Sub MeldungZugriffMobil(sName As String, kname As String, fil As String)
        ' The notice appears only while parameter 20744 is active, so a refused write is otherwise
        ' silent.
        If AufParameterAktiv(20744, 0) Then
            MsgBox("Schreibender Zugriff auf " & System.IO.Path.GetFileName(fil).ToUpper & " in Mobil-Box unzulässig: [" & sName & "] '" & kname & "'", MsgBoxStyle.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' 20134/19 Schreiben der Profile pro Benutzer
    ''' </summary>
    ''' <param name="sName"></param>
    ''' <param name="kname"></param>
    ''' <param name="bInhalt"></param>
    ''' <param name="fil"></param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub SetIniEntryFromFileB(ByVal sName As String, kname As String, bInhalt As Boolean, fil As String)
        ' fil must not be Nothing. A name without ":\" is treated as a bare INI name and is
        ' resolved through PrepareIniName.
        Dim Ok As Boolean = True
        If Not fil.Contains(":\") Then
            fil = PrepareIniName(fil)
        End If
        ' In a mobile box, only the section "DruckdateiSpeichern" may be written. It is redirected
        ' to the mobile copy of the INI, and every other write is refused.
        If IsRMMobilBox() Then
            Ok = False
            If (sName = "DruckdateiSpeichern") Then
                Ok = True
                fil = clsMobil.GetMobileIni(fil)
            End If
        End If
        If Not Ok Then
            MeldungZugriffMobil(sName, kname, fil)
        Else
            RARuntime.Instance.RAPutProfileBoolean(sName, kname, bInhalt, fil)
        End If
    End Sub
    ''' <summary>
    ''' Returns whether the value was written. False means a mobile-box write was refused, and the
    ''' caller can react to that.
    ''' </summary>
    Public Shared Function SetIniEntryFromFile(ByVal sName As String, kname As String, Inhalt As String, fil As String) As Boolean
        Dim Ok As Boolean = True
        If Not fil.Contains(":\") Then
            fil = PrepareIniName(fil)
        End If
        If IsRMMobilBox() Then
            ' In a mobile box, files whose name contains "32TV.KWI" (case-insensitive) are written
            ' in place, without redirection.
            Ok = fil.ToUpper.Contains("32TV.KWI")
            If Not Ok Then
                ' Otherwise, only the keys Briefkopfnummer, HTMLBriefkopf and Dir of section
                ' Briefkopf are allowed, plus keys starting with "DoNotPrintDrawingObjects" in any
                ' other section. Because of the ElseIf, a DoNotPrintDrawingObjects key inside
                ' section Briefkopf is refused.
                If (sName = "Briefkopf") Then
                    If kname = "Briefkopfnummer" OrElse kname = "HTMLBriefkopf" OrElse kname = "Dir" Then
                        Ok = True
                    End If
                ElseIf kname.StartsWith("DoNotPrintDrawingObjects") Then
                    '"32DRUCK.INI   [Allgemein]     DoNotPrintDrawingObjects"
                    Ok = True
                End If
                If Ok Then
                    ' Allowed writes go to the mobile copy of the INI, not to the shared file.
                    fil = clsMobil.GetMobileIni(fil)
                End If
            End If
        End If
        If Not Ok Then
            MeldungZugriffMobil(sName, kname, fil)
        Else
            RARuntime.Instance.RAPutProfile(sName, kname, Inhalt, fil)
        End If
        Return Ok
    End Function
#End Region
#Region "lesen"
    ''' <summary>
    ''' Scales the form by Proportion on both axes. Form.Scale resizes bounds but not fonts, so each
    ''' control in the given collection gets its font enlarged by FontVeränderung points. For
    ''' example, Proportion 1.5 with the default 2 turns an 8.25 pt font into 10.25 pt. Only the
    ''' controls in the passed collection are changed, not their children.
    ''' </summary>
    Public Shared Sub SetFormgroßMitProportional(ByRef Form As Windows.Forms.Form, ByVal Proportion As Single, ByRef controls As Windows.Forms.Form.ControlCollection, Optional FontVeränderung As Single = 2, Optional NewIcon As System.Drawing.Icon = Nothing)
        Dim Scale As New SizeF(Proportion, Proportion)
        Try
            If NewIcon IsNot Nothing Then
                Form.Icon = NewIcon
            End If
            Form.Scale(Scale)
            If controls.Count > 0 Then
                Dim c As Control
                For Each c In controls
                    If c IsNot Nothing Then
                        c.Font = New Drawing.Font(c.Font.Name, c.Font.Size + FontVeränderung, c.Font.Style)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure is reported through GenerateError, and the method returns. Controls
            ' already changed keep their new fonts.
            GenerateError("Funktion SetFormgroßMitProportional() für auf 150% Anpassung gibt es Problem.")
            Return
        End Try
    End Sub
    Private Shared Function PrepareIniName(ByVal Ininame As String) As String
        Dim TmpIni As String
        ' The name is compared in upper case, but the original spelling is kept in the result. For
        ' example, for user 7, "32text.ini" becomes <pool>\BENUTZER\7\32text.ini.
        Select Case UCase(Ininame)
            '#### nicht editieren gibt's noch in etlichen anderen clsHelper ####
            Case "SETPREP.INI"
            Case "GLOBAL.INI", "BENUTZER.INI", "RAFAX.INI"
                Ininame = RARuntime.Instance.RAPlatz.sDatPath & "\BENUTZER\" & Ininame
            Case "RECHTE.INI"
                Ininame = RARuntime.Instance.RAPlatz.sPoolPath & "\" & Ininame
            Case "32TEXT.INI"
                Ininame = RARuntime.Instance.RAPlatz.sPoolPath + "\BENUTZER\" & RARuntime.Instance.RABenutzer.lNummer & "\" & Ininame
            Case "32DRUCK.INI", "32DRFRMT.INI"
                Ininame = RARuntime.Instance.RAPlatz.sPoolPath + "\BENUTZER\" & Ininame
            Case "RAWORD.INI"
                TmpIni = Ininame
                If (InStr(TmpIni, ":") = 0 And InStr(TmpIni, "\") = 0) Then
                    Ininame = RARuntime.Instance.RAPlatz.sPoolPath & "\BENUTZER\" & RARuntime.Instance.RABenutzer.lNummer & "\" & Ininame
                End If
            Case "DISKMB.INI", "ZVEXT.INI"
                Ininame = RARuntime.Instance.RAPlatz.sPoolPath + "\BENUTZER\" & RARuntime.Instance.RABenutzer.lNummer & "\" & Ininame
            ' Any other bare name goes to the user's folder below the data path. A name containing
            ' ":" or "\", such as a relative "sub\x.ini", is returned unchanged.
            Case Else
                TmpIni = Ininame
                If (InStr(TmpIni, ":") = 0 And InStr(TmpIni, "\") = 0) Then
                    Ininame = RARuntime.Instance.RAPlatz.sDatPath + "\BENUTZER\" & RARuntime.Instance.RABenutzer.lNummer & "\" & Ininame
                End If
        End Select
        Return Ininame
    End Function
    Public Shared Function GetIniEntryGgfMobil(ByVal sAbschnitt As String, sEintrag As String, sDefault As String, sIni As String) As String
        Dim sRes As String
        ' "pusteKuchen" is a sentinel default that tells a missing entry apart from an empty
        ' value. In a mobile box the mobile copy is read first, then the original file, and
        ' finally sDefault is used. An entry whose stored value equals the sentinel is treated as
        ' missing.
        If IsRMMobilBox() Then
            Dim sNewIni As String
            sNewIni = clsMobil.GetMobileIni(sIni)
            sRes = RARuntime.Instance.RAGetProfile(sAbschnitt, sEintrag, "pusteKuchen", sNewIni)
            If sRes = "pusteKuchen" Then
                sRes = RARuntime.Instance.RAGetProfile(sAbschnitt, sEintrag, "pusteKuchen", sIni)
            End If
        Else
            sRes = RARuntime.Instance.RAGetProfile(sAbschnitt, sEintrag, "pusteKuchen", sIni)
        End If
        If sRes = "pusteKuchen" Then
            sRes = sDefault
        End If
        Return sRes
    End Function
    ''' <summary>
    ''' Ermitteln aller Mbox-Pfade bzw. des aktuell geöffneten Mbox-Pfades im Sinne eines generalisierten Mailpfades "alle E-Mails".
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' 25973/2021 Methode im Rahmen des Projekts "Ressourcen E-Mails" hinzugefügt
    ''' </remarks>
    Public Shared Function GetMobilePathFolderName() As String
        Dim sMbox As String = String.Empty

        Try
            ' A box folder name counts only if it contains "!". Any other name is discarded, and
            ' an empty string is returned.
            sMbox = CloudBoxNameProvider.getCurrentBoxFolderName()

            If Not String.IsNullOrEmpty(sMbox) Then
                If Not sMbox.Contains("!") Then
                    sMbox = String.Empty
                End If
            End If

            If String.IsNullOrEmpty(sMbox) Then
                ' With parameter 211 active and no valid name, a fixed sample box name is returned
                ' in its place.
                If AufParameterAktiv(211, 0) Then
                    sMbox = "M-Box 211-68!12345 M.Mümmlmann"
                End If
            End If
        Catch ex As Exception
            ' Exceptions are shown in a message box, and whatever sMbox held at that point is
            ' returned.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "clsHelper - GetMobilePathFolderName")
        End Try

        Return sMbox
    End Function
#End Region
#Region "Verbessert"
    Public Shared Function GetNameElektonischePost() As String
        Return "E-Versand"
    End Function
    ''' <summary>
    ''' With a first name, the academic title is removed, each name part is shortened to its
    ''' initial, and the title and surname are added back. Without a first name, the surname has
    ''' "Amtsgericht " and "Landgericht " shortened. Any exception gives an empty string. If both
    ''' names are Nothing, Nothing is returned.
    ''' </summary>
    Public Shared Function GetNameGekuerzt(sVorname As String, sNachname As String, sAkadTitel As String) As String
        Dim RetValue As String = Nothing
        Try
            RetValue = sVorname
            If Not String.IsNullOrEmpty(RetValue) Then
                '1. Vorsatztitel entfernen
                Dim sTitel As String = sAkadTitel
                Dim sTmp As String
                If Not String.IsNullOrEmpty(sTitel) Then
                    'Hier kann ja nicht der komplette Titel geprüft werden, also:
                    sTitel = sTitel & " "
                    ' The title matches only as a prefix followed by a space. If there is no
                    ' match, sTitel is cleared so that it is not put in front later. For example,
                    ' "Dr. Anna Maria" with title "Dr." leaves "Anna Maria" and keeps "Dr. ".
                    If RetValue.StartsWith(sTitel) Then
                        RetValue = RetValue.Substring(sTitel.Length)
                    Else
                        sTitel = String.Empty
                    End If
                End If
                'Leerzeichen-Bindestriche-Check
                If RetValue.Contains(" ") Then
                    sTmp = " "
                ElseIf RetValue.Contains("-") Then
                    sTmp = "-"
                Else
                    sTmp = String.Empty
                End If
                Dim sParts() As String
                If Not String.IsNullOrEmpty(sTmp) Then
                    sParts = Split(RetValue, sTmp)
                Else
                    ReDim sParts(0)
                    sParts(0) = RetValue
                End If
                For i As Integer = 0 To UBound(sParts)
                    ' Parts of one character are kept as they are, without a dot, and empty parts
                    ' from double separators stay empty.
                    If sParts(i).Length > 1 Then
                        sParts(i) = sParts(i).Substring(0, 1) & "."
                    End If
                Next
                RetValue = Join(sParts, sTmp)
                ' Continuing the example, with the surname "Beispiel" this gives "Dr. A. M.
                ' Beispiel". Trim removes the leading space when there is no title.
                RetValue = sTitel & RetValue & " " & sNachname
                RetValue = RetValue.Trim()
            Else
                RetValue = sNachname
                If Not String.IsNullOrEmpty(RetValue) Then
                    '.5174
                    'Splitten beim Leerzeichen => 
                    '"Landgericht" und "Amtsgericht" immer "LG" und "AG" (dann in den meisten Fällen max. 12 Stellen, Rest Anstoß) 
                    RetValue = RetValue.Replace("Amtsgericht ", "AG ")
                    RetValue = RetValue.Replace("Landgericht ", "LG ")
                End If
            End If
        Catch
            RetValue = String.Empty
        End Try
        Return RetValue
    End Function
    ''' <summary>
    ''' 24370/2022 auf Druckdatei über PDF ausdrucken
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function PDFnichtDirektErstellen() As Boolean
        ' True only when parameter 20146 is active and RADat(667) does not contain "Q". Because
        ' And is used, both operands are always evaluated.
        Return AufParameterAktiv(20146, 0) And (Not RARuntime.Instance.RADat(667).Contains("Q"))

    End Function
#End Region
#Region "Color"
    Public Shared Function GetColorRAgrey() As Drawing.Color
        ' With three arguments, FromArgb yields a fully opaque colour.
        Return Drawing.Color.FromArgb(142, 150, 153)
    End Function
#End Region


End Class
