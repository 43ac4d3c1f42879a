' Opens a stored document for editing and supplies its full text, notes, dispositions, encryption
' and linked copies. EditFile gets the file through GetDMSFile and offers encrypted audio to
' EditAudioFile first. It then chooses by file type, and by source and licences, between a direct
' process start, StarteTV, starteExcelEx or the mail viewer. The Fulltext property loads text
' lazily through GetFulltext, falls back to QueryFullTextFromFile and queues text taken from the
' file with SaveFulltextAsync. The Query methods and QueryFullTextFromFile hold a
' DataSources.MySysLock on the data source while it fills this document's collections.
Imports galvolin.bu.dms.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.tvp
Imports System.Diagnostics.CodeAnalysis

Namespace Data
    Partial Public Class DMSDocument
        Inherits DMSDocumentFields
        Implements IDisposable

        ''' <summary>
        ''' Launch errors are reported through Tools.ErrorMessage and go no further. A signed
        ''' document that reaches the generic branch raises
        ''' EditingSignedDocumentsIsProhibitedException to the caller. A locked document shows a
        ''' message box and returns without an exception.
        ''' </summary>
        Public Sub EditFile(OwnerHWnd As IntPtr)
            Dim FileName As String

            Try
                ' OrgFileNonCopy asks for the original file rather than a copy. A
                ' VertrauenssperreException raised here ends the edit after the "Gesperrt"
                ' message.
                FileName = GetDMSFile(FileCopyType.OrgFileNonCopy)
            Catch ae As VertrauenssperreException
                RARuntime.Instance.RAMsgBoxEx("Dokument wurde gesperrt", "Gesperrt", MessageBoxButtons.OK)
                Return
            End Try

            ' Stays Nothing except for mail files. For those it carries the document path as the
            ' argument to the viewer executable that replaces FileName.
            Dim sAppendFile As String = Nothing

            ' An empty name or a file that is not found skips all handling and shows the "nicht
            ' gefunden" message at the end.
            If (Not String.IsNullOrEmpty(FileName)) AndAlso DataSource.IoFile.Exists(FileName) Then

                ' Encrypted audio gets first chance. True means a player took the file. False lets
                ' the normal type-based handling continue with the same FileName.
                If EditAudioFile(OwnerHWnd, FileName) = True Then Return

                Dim dokQuelle As EnumQuelle = Quelle

                ' The detected FileType drives both the outer and the inner Select Case, so it
                ' must be computed before any renaming below.
                Dim ft As FileType = RAFileHelper.GetFileType(FileName, "")

                Select Case ft
                    Case FileType.ExeFile
                        ' When Tools.IstInEntwicklung is true for this key, 32dms.exe is also
                        ' started with /EditPdfFile and the RecordID. The executable itself is
                        ' still started by the code that follows.
                        If Tools.IstInEntwicklung("#70378") Then
                            Dim dms32exe As String = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sNETProgramDir, "32dms.exe")
                            Dim parameter As String = String.Format("/EditPdfFile /RecId:{0}", RecordID)
                            galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(dms32exe, parameter, False)
                        End If

                        ' The executable is started directly with Process.Start. Any exception is
                        ' shown to the user rather than thrown.
                        Try
                            Dim pid As Integer
                            Using proc As New Process()
                                If IsNothing(sAppendFile) Then
                                    pid = Process.Start(FileName).Id
                                Else
                                    pid = Process.Start(FileName, sAppendFile).Id
                                End If
                            End Using
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, True)
                        End Try

                    Case FileType.BatFile
                        Try
                            Dim pid As Integer
                            Using proc As New Process()
                                If IsNothing(sAppendFile) Then
                                    pid = Process.Start(FileName).Id
                                Else
                                    pid = Process.Start(FileName, sAppendFile).Id
                                End If
                            End Using
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, True)
                        End Try

                    Case Else
                        ' Every type that is not an executable or batch file is blocked for signed
                        ' documents before any copying or renaming happens.
                        If Signiert Then
                            Throw New EditingSignedDocumentsIsProhibitedException("Eine Bearbeitung des Dokuments ist nicht möglich, da es eine digitale Signatur besitzt. Zum Bearbeiten kann eine Kopie des Dokuments erstellt werden.")
                        End If

                        ' A file without an extension gets one from its FileType. The file is
                        ' copied to name plus extension and the old file is deleted. For example,
                        ' with ".pdf", "…\x" becomes "…\x.pdf". A returned extension of one
                        ' character or less is treated as none, and the name is left unchanged.
                        Dim strExt As String = RAFileHelper.GetFileExtensionLCase(FileName)
                        If String.IsNullOrEmpty(strExt) Then
                            strExt = RAFileHelper.GetFileExtension(ft)
                            If strExt.Length > 1 Then
                                Try
                                    RAFileHelper.CopyFile(FileName, FileName & strExt)
                                    Tools.KillFileSilentlyEvenOnProcessEnd(FileName)
                                Catch ex As Exception
                                    Tools.ErrorMessage(ex, True)
                                End Try
                                ' FileName switches to the extended name after the copy attempt,
                                ' so later starts use the new path.
                                FileName = FileName & strExt
                            End If
                        End If
                        ' These flags pick the editor: bStartKTV means open4jet, bStartWord means
                        ' Word. When both are False the file is opened through Process.Start.
                        Dim bStartWord As Boolean = False
                        Dim bStartKTV As Boolean = False
                        Select Case ft
                            ' Classic spreadsheet formats go to the Word target whenever the Word
                            ' licence is present.
                            Case FileType.XlsFile, FileType.XlsxFile, FileType.XlsbFile
                                bStartWord = DMSLicenses.Word
                            ' Macro-enabled workbooks bypass the editor choice and are handed to
                            ' starteExcelEx. The method ends there.
                            Case FileType.XlsmFile
                                starteExcelEx(FileName)
                                Return
                            Case FileType.RtfFile, FileType.PdfFile, FileType.TxtFile
                                ' The document source narrows the choice. Word_* sources allow
                                ' only Word, and KTV_* sources allow only open4jet. Any other
                                ' source allows both, subject to licences. KTV is also refused on
                                ' a mobile box.
                                Select Case Quelle
                                    Case EnumQuelle.Word_Archiviert, EnumQuelle.Word_Druckdatei, EnumQuelle.Word_Entwurf_PDF, EnumQuelle.Word_Entwurf_Text, EnumQuelle.Word_Entwurf_PDF_Text, EnumQuelle.Word_Endfassung_PDF_Text
                                        bStartWord = DMSLicenses.Word
                                        bStartKTV = False
                                    Case EnumQuelle.KTV_Archiviert, EnumQuelle.KTV_Druckdatei, EnumQuelle.KTV_Entwurf_PDF, EnumQuelle.KTV_Entwurf_Text, EnumQuelle.KTV_Entwurf_PDF_Text, EnumQuelle.KTV_Endfassung_PDF_Text
                                        bStartWord = False
                                        bStartKTV = DMSLicenses.KTV And (Not Main.Settings.IsMobileBox)
                                    Case Else
                                        bStartWord = DMSLicenses.Word
                                        bStartKTV = DMSLicenses.KTV And (Not Main.Settings.IsMobileBox)
                                End Select
                            ' The viewer executable becomes the program to start, and the original
                            ' path moves into sAppendFile as its argument.
                            Case FileType.MailFile
                                sAppendFile = FileName.ToString
                                FileName = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "talrevik.business.mail.viewer.exe")
                        End Select


                        Dim pid As Integer
                        ' When both editors are allowed, Main.Settings.BevorzugteTV decides.
                        ' MSWord chooses Word, SELVOLIOTextverarbeitung chooses open4jet, and any
                        ' other setting opens the file through Process.Start.
                        If bStartKTV And bStartWord Then

                            If Main.Settings.BevorzugteTV = Textverarbeitung.MSWord Then

                                If bStartWord Then
                                    StarteTV(FileName, clsStartRaTextverarbeitung.raTextverarbeitung.Word)
                                ElseIf bStartKTV Then
                                    StarteTV(FileName, clsStartRaTextverarbeitung.raTextverarbeitung.open4jet)
                                Else
                                    Try
                                        Using proc As New Process()
                                            If IsNothing(sAppendFile) Then
                                                pid = Process.Start(FileName).Id
                                            Else
                                                pid = Process.Start(FileName, sAppendFile).Id
                                            End If
                                        End Using
                                    Catch ex As Exception
                                        Tools.ErrorMessage(ex, True)
                                    End Try
                                End If
                            Else

                                If Main.Settings.BevorzugteTV = Textverarbeitung.SELVOLIOTextverarbeitung Then
                                    If bStartKTV Then
                                        StarteTV(FileName, clsStartRaTextverarbeitung.raTextverarbeitung.open4jet)
                                    ElseIf bStartWord Then
                                        StarteTV(FileName, clsStartRaTextverarbeitung.raTextverarbeitung.Word)
                                    Else
                                        Try
                                            Using proc As New Process()
                                                If IsNothing(sAppendFile) Then
                                                    pid = Process.Start(FileName).Id
                                                Else
                                                    pid = Process.Start(FileName, sAppendFile).Id
                                                End If
                                            End Using
                                        Catch ex As Exception
                                            Tools.ErrorMessage(ex, True)
                                        End Try
                                    End If
                                Else
                                    ' No preference matched, so the file opens through
                                    ' Process.Start, with sAppendFile as argument when it is set.
                                    Try
                                        Using proc As New Process()
                                            If IsNothing(sAppendFile) Then
                                                pid = Process.Start(FileName).Id
                                            Else
                                                pid = Process.Start(FileName, sAppendFile).Id
                                            End If
                                        End Using
                                    Catch ex As Exception
                                        Tools.ErrorMessage(ex, True)
                                    End Try
                                End If
                            End If

                        ElseIf bStartKTV Then
                            ' Only open4jet is allowed here, whatever the preference setting.
                            StarteTV(FileName, clsStartRaTextverarbeitung.raTextverarbeitung.open4jet)

                        ElseIf bStartWord Then
                            StarteTV(FileName, clsStartRaTextverarbeitung.raTextverarbeitung.Word)

                        Else
                            ' Neither editor applies, for example for a mail file or a type
                            ' without a licence. Process.Start opens the file; for mail it starts
                            ' the viewer with the document path as argument.
                            Try
                                Using proc As New Process()
                                    If IsNothing(sAppendFile) Then
                                        pid = Process.Start(FileName).Id()
                                    Else
                                        pid = Process.Start(FileName, sAppendFile).Id()
                                    End If
                                End Using
                            Catch ex As Exception
                                Tools.ErrorMessage(ex, True)
                            End Try
                        End If

                End Select

            Else
                ' Reached both for an empty name and for a missing file. In the first case the
                ' message shows no name.
                RARuntime.Instance.RAMsgBoxEx("Datei " & FileName & " nicht gefunden.", vbOKOnly, "", "", 0)
            End If


        End Sub

#Region "EditFile-Functions"

        ''' <summary>
        ''' Files whose name starts with "$ea" are first copied to an "eatemp" name in the same
        ''' folder and the original is deleted. The chosen editor is then started with NormalFocus.
        ''' Errors are reported, not rethrown, and the trace records both the file and the editor.
        ''' </summary>
        Private Sub StarteTV(sFileName As String, tv As galvolin.tvp.clsStartRaTextverarbeitung.raTextverarbeitung)

            oTrace.Trace(XPtraceSysDebug.XPbusinessLayer, "StarteTV", sFileName)
            Try
                Dim oPgmStart As New RAclsProgramStart

                'Optimierung 2500
                With RARuntime.Instance

                    Dim nm As String = .RAStripPath(sFileName)

                    ' Example: "…\$ea123.rtf" gives the stripped base "$ea123". Substring(3)
                    ' leaves "123", so the copy is "…\eatemp123w" followed by the extension from
                    ' GetFileExtensionLCase. sFileName then points to the copy.
                    If nm Like "$ea*" Then
                        nm = .RAAddBackSlash(.RAStripFilename(sFileName)) & "eatemp" & .RAStripExtension(.RAStripPath(sFileName)).Substring(3) & "w" & RAFileHelper.GetFileExtensionLCase(sFileName)
                        RAFileHelper.CopyFile(sFileName, nm)
                        Tools.KillFileSilentlyEvenOnProcessEnd(sFileName)
                        sFileName = nm
                    End If

                End With

                ' One document is queued, and StarteEineTextverarbeitung opens it in the requested
                ' editor.
                Dim oStart As New clsStartRaTextverarbeitung
                oStart.AddDokumentZumOeffnen(sFileName)
                oStart.StarteEineTextverarbeitung(tv, AppWinStyle.NormalFocus)

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            Finally
                oTrace.Trace(XPtraceSysDebug.XPbusinessLayer, "StarteTV", tv.ToString)
            End Try

        End Sub

        ''' <summary>
        ''' Passes the file to CCOM_TVP_AppStarter.FileExecute. A Nothing instance and a failure
        ''' while creating or calling it both write the same trace line. Only the exception path
        ''' also shows an error to the user.
        ''' </summary>
        Private Sub starteExcelEx(sFile As String)
            Dim pApp As CCOM_TVP_AppStarter

            Try
                ' Bug #2079 - Spreadsheets mit VBA-Scripts lassen sich nicht bearbeiten
                ' Das Programm wurde in den VS 2013 IDE importiert, ohne Referenzen durchzuschauen
                ' Die Klasse "CCOM_TVP_AppStarter" stammte von dem COM-Dienst "CTVPAUTOMATION.DLL" 
                ' Der muss statt werden von Windows nicht mehr unterstützt. Stattdessen nimmt talrevik.dms jetzt die talrevik.business.starttextverarbeitung.dll
                ' Der Rest blieb gleich....
                pApp = New CCOM_TVP_AppStarter

                If Not pApp Is Nothing Then
                    pApp.FileExecute(sFile)
                    oTrace.Trace(XPtraceSysDebug.XPbusinessLayer, "starteExcelEx", sFile & " wurde an ApplicationStarter.FileExecute() übergeben.")
                Else
                    oTrace.Trace(XPtraceSysDebug.XPbusinessLayer, "starteExcelEx", "talrevik.business.starttextverarbeitung.dll kann nicht gefunden/geladen werden!!!")
                End If
            Catch ex As Exception
                oTrace.Trace(XPtraceSysDebug.XPbusinessLayer, "starteExcelEx", "talrevik.business.starttextverarbeitung.dll kann nicht gefunden/geladen werden!!!")
                Tools.ErrorMessage(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Applies only when DateinameOrg ends in ".wav.enc" and the delivered file ends in ".enc".
        ''' Any other file returns False at once. It first tries an external monitor program and
        ''' signals it by window message. It then falls back to CAudioUILauncher. The return value
        ''' tells EditFile whether to stop.
        ''' </summary>
        Private Function EditAudioFile(OwnerHWnd As IntPtr, sFile As String) As Boolean
            EditAudioFile = False
            Dim iTryes As Integer
            If DateinameOrg.EndsWith(".wav.enc", StringComparison.CurrentCultureIgnoreCase) _
            AndAlso IO.Path.GetExtension(sFile).Equals(".enc", StringComparison.CurrentCultureIgnoreCase) Then

                ' The monitor route is taken unless RADat(249) contains "G". Otherwise control
                ' goes straight to the CAudioUILauncher fallback at L0.
                Dim bUseDictaNet As Boolean = Not RARuntime.Instance.RADat(249).Contains("G")
                Dim sTempPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RATempPath)
                'Der Dateiname darf weder in der Temp noch in der Accounting liegen.
                'Es wurden sonst 4 Kopien in der Temp gezählt.
                Dim sEAWAV As String = StringExtensions.CombinePath(sTempPath, $"EA_{RecordID}_{GetFriendlyFileName()}.wav.enc")

                If bUseDictaNet Then
                    'Sollte wegen LXB sowieso vorhanden sein
                    If Not DataSource.IoFile.Exists("C:\DictaNet\dnx.Monitor.exe") Then
                        RARuntime.Instance.RAMsgBoxEx("DictaNet wurde nicht gefunden. " & Dateiname & " wird ggf. mit SClip geöffnet.", vbOKOnly, "E-Akte", "", 0)
                    Else
                        ' From here errors are skipped line by line until On Error GoTo L0 below
                        ' replaces this handler.
                        On Error Resume Next
                        Dim p() As Process
                        ' A running recorder process counts as success and needs no new monitor
                        ' start. Otherwise the monitor is launched.
                        p = Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension("C:\DictaNet\DNRec.exe"))

                        If p Is Nothing OrElse p.Length <= 0 Then
                            Dim ExeStart As New RAclsProgramStart
                            ExeStart.sParameter = "/play /playeakte"
                            ExeStart.bWaitForTerminate = False

                            ' The monitor is started with "/play /playeakte" without waiting for
                            ' it to end. Any result other than RA_ProgramStartFailed counts as
                            ' started.
                            If ExeStart.RAExecute("C:\DictaNet\dnx.Monitor.exe", AppWinStyle.NormalFocus) <> RAPROGRAMSTARTRESULTS.RA_ProgramStartFailed Then
                                EditAudioFile = True
                            Else
                                RARuntime.Instance.RAMsgBoxEx("DictaNet konnte nicht gestartet werden. " & Dateiname & " wird ggf. mit SClip geöffnet.", vbOKOnly, "E-Akte", "", 0)
                            End If

                        Else
                            EditAudioFile = True
                        End If


                        ' After informing the user, the flag is reset, so only a window actually
                        ' found sets it back to True. From now on any error jumps to L0, where the
                        ' fallback plays the file.
                        If EditAudioFile Then
                            RARuntime.Instance.RAMsgBoxEx("Warten auf DictaNet zum Abspielen von " & Dateiname & " ...", vbInformation + vbOKOnly, "E-Akte", "", 0)
                            EditAudioFile = False
                            On Error GoTo L0

                            Dim M_hWnd As IntPtr = IntPtr.Zero
                            Dim sIPCHwnd As String = ""
                            Dim oRegistry As RAclsRegistry
                            oRegistry = New RAclsRegistry
                            oRegistry.Company = "SELVOLIO"
                            oRegistry.ProductName = "SELVOLIO"

                            Dim bAppWaitCursor As Boolean = Application.UseWaitCursor
                            Application.UseWaitCursor = True

                            ' The handle is read from the registry value "hWnd" under "RA-DIKTAT".
                            ' A non-numeric value becomes 0 through RAToInteger. The loop ends
                            ' when IsWindow confirms a live window. Otherwise it makes up to 20
                            ' attempts with 19 one-second pauses, about 19 seconds in all, before
                            ' the timeout message.
                            Do
                                oRegistry.QueryUserInformationString("RA-DIKTAT", "hWnd", sIPCHwnd)
                                M_hWnd = New IntPtr(sIPCHwnd.RAToInteger(0))
                                If Not M_hWnd.Equals(IntPtr.Zero) AndAlso IsWindow(M_hWnd) <> 0 Then Exit Do

                                iTryes = iTryes + 1
                                If iTryes >= 20 Then
                                    Dim sLogError As String = "Warten auf DictaNet Timeout!!!"
                                    RARuntime.Instance.RAMsgBoxEx(sLogError, vbOKOnly, "E-Akte", "", 0)
                                    Tools.EA_DeBug("WavOpenWithDictaNet", sLogError)
                                    Exit Do
                                End If

                                System.Threading.Thread.Sleep(1000)
                            Loop
                            ' Restores the wait-cursor state saved before the loop, even after a
                            ' timeout.
                            Application.UseWaitCursor = bAppWaitCursor

                            Tools.EA_DeBug("WavOpenWithDictaNet", "DictaNet hWnd: " & CInt(M_hWnd))

                            oRegistry = Nothing

                            'DictaNet gefunden?
                            If Not M_hWnd.Equals(IntPtr.Zero) AndAlso IsWindow(M_hWnd) <> 0 Then

                                ' Bringe Dictanet in den Vordergrund und bereinige GUI
                                BringWindowToTop(M_hWnd)
                                SetForegroundWindow(M_hWnd)

                                'eaxxxxx.wav.enc anpassen an c:\windows\temp\eaxxxxx.xxx.wav.enc, wegen Wav-Ini, weil wavpath opts software\wav\wintool = nicht gelesen wird, sondern 1111xxxx.xxx.wav.enc.
                                'Datei in die Wav-Pathe muss liegen!
                                DataSource.IoFile.Move(sFile, sEAWAV)

                                'Und Play kann losgehen
                                Dim sPlayString As String = $"PLAY ""{sEAWAV}"""
                                Tools.EA_DeBug("WavOpenWithDictaNet", "Übergabe an DictaNet start...: " & sPlayString)

                                ' The command goes over WM_SETTEXT as the window text, for
                                ' example: PLAY "<temp>\EA_42_Brief.wav.enc". The file was moved
                                ' to that name just before.
                                SendMessage(M_hWnd, WM_SETTEXT, IntPtr.Zero, sPlayString)

                                Tools.EA_DeBug("WavOpenWithDictaNet", "Vom DictaNet angenommen: " & sPlayString)

                                ' Success is set only after the command was sent. An error earlier
                                ' in this block jumps to L0 with the flag still False.
                                EditAudioFile = True
                            Else
                                RARuntime.Instance.RAMsgBoxEx("DictaNet's IPC-HWND konnte nicht gefunden werden. " & Dateiname & " wird ggf. mit SClip geöffnet.", vbOKOnly, "E-Akte", "", 0)
                            End If
                        End If
                    End If

                End If


' Reached by fall-through or by the error jump. The file is moved to the temp name only if the
' monitor route has not already moved it there.
L0:
                'Wenn nicht mit DictaNet geöffnet werden kann, dann Sclip und ggf. erhält es keinen Text
                If Not EditAudioFile Then

                    Using Sclip = New CAudioUILauncher
                        If Not DataSource.IoFile.Exists(sEAWAV) Then
                            DataSource.IoFile.Move(sFile, sEAWAV)
                        End If

                        ' The player's result becomes the function result. False sends EditFile on
                        ' to its normal type-based handling.
                        EditAudioFile = (Sclip.SClipAudioPlay(sEAWAV, "E-Akte"))
                    End Using

                End If

                'Und wenn auch kein Sclip gestartet werden kann, dann die WaveApplication
                If Not EditAudioFile Then
                    ' Only informs the user. The False result leaves opening the file to EditFile.
                    RARuntime.Instance.RAMsgBoxEx("SClip konnte nicht gestartet werden. " & Dateiname & " wird mit Standardapplikation geöffnet.", vbOKOnly, "", "", 0)
                End If
            End If

            Return EditAudioFile
        End Function
#End Region

#Region "Encrypt, Decrypt"
        Public Overridable Function Decrypt(sFileName As String) As DMSCryptFileInfo
            ' Decryption is fully delegated to the data source, which returns the file and record
            ' details as a DMSCryptFileInfo.
            Return m_DataSource.Decrypt(sFileName)
        End Function

        Public Overridable Function Encrypt(sFileName As String) As Boolean
            ' The data source receives this document's Akte, its pool path and RecordID together
            ' with the file to encrypt.
            Dim DmsFileInfo As New DMSCryptFileInfo

            DmsFileInfo.Akte.Akte(False) = Akte.Akte(False)
            DmsFileInfo.Akte.PoolPath = Akte.PoolPath
            DmsFileInfo.DMSDocumentRecordID = Me.RecordID

            Return m_DataSource.Encrypt(sFileName, DmsFileInfo)
        End Function

#End Region


        ''' <summary>
        ''' Fulltext-Eigenschaft
        ''' Wird nach dem ersten Zugriff aus der Datenbank eingelesen.
        ''' </summary>
        Public Property Fulltext As String
            Get
                ' The text is loaded once, when a full-text engine exists, nothing is cached yet
                ' and no save is running. Text that had to be taken from the file itself, and is
                ' not empty, is queued so the engine stores it.
                Try
                    If m_DataSource.FullTextEngine IsNot Nothing AndAlso
                   m_Fulltext Is Nothing AndAlso
                   Not _InSaveFunction Then

                        Dim NotFoundByFulltextEngine As Boolean = False
                        m_Fulltext = GetFulltext(NotFoundByFulltextEngine)

                        If NotFoundByFulltextEngine And Not String.IsNullOrEmpty(m_Fulltext) Then
                            SaveFulltextAsync()
                        End If
                    End If

                    ' Caching an empty string instead of Nothing stops later reads from querying
                    ' again.
                    If m_Fulltext Is Nothing Then
                        m_Fulltext = String.Empty
                    End If

                    ' Assigning to the property name inside Get sets its return value.
                    Fulltext = m_Fulltext

                Catch ex As Exception
                    Throw
                End Try

            End Get
            Set(value As String)
                Me.m_Fulltext = value
            End Set
        End Property

        ''' <summary>
        ''' Public form of the lookup; the flag saying where the text came from is discarded.
        ''' </summary>
        Public Function GetFulltext() As String
            Dim queriedByFulltextEngine As Boolean = False
            Return GetFulltext(queriedByFulltextEngine)
        End Function

        ''' <summary>
        ''' Asks the full-text engine by file path. When RADat(684) holds the checked marker, the
        ''' engine is explicitly opened and closed around the query. A failed Open raises
        ''' RADMSException. When the engine gives Nothing or is absent, the text is read from the
        ''' file with OCR allowed, and the ByRef flag is set to True.
        ''' </summary>
        Private Function GetFulltext(ByRef NotFoundByFulltextEngine As Boolean) As String
            Dim s As String = Nothing

            If m_DataSource.FullTextEngine IsNot Nothing Then
                If RARuntime.Instance.RADat(684).Contains("#42439") Then
                    If m_DataSource.FullTextEngine.Open() Then

                        Try
                            s = m_DataSource.FullTextEngine.QueryFulltext(GetFilePath(Dateiname, False))
                        Finally
                            m_DataSource.FullTextEngine.Close()
                        End Try
                    Else
                        Throw New galvolin.common.contracts.Exceptions.RADMSException("Volltextdatenbank kann nicht geöffnet werden")
                    End If
                Else
                    s = m_DataSource.FullTextEngine.QueryFulltext(GetFilePath(Dateiname, False))
                End If
            End If

            If s Is Nothing Then
                Dim found As galvolin.bu.dms.Data.Fulltext.QueryFullTextFromFileFound = galvolin.bu.dms.Data.Fulltext.QueryFullTextFromFileFound.FileDoesNotExist
                s = QueryFullTextFromFile(found, True)
                NotFoundByFulltextEngine = True
            Else
                NotFoundByFulltextEngine = False
            End If

            ' RANoNothing is applied to the result before it is returned.
            Return s.RANoNothing
        End Function

        ''' <summary>
        ''' Reads text from the file named by Dateiname, with DateinameDruck also passed in, while
        ''' holding the data-source lock. Found reports the outcome back to the caller by reference.
        ''' </summary>
        Friend Function QueryFullTextFromFile(ByRef Found As galvolin.bu.dms.Data.Fulltext.QueryFullTextFromFileFound,
                                              allowUsingOCR As Boolean) As String
            Dim s As String

            Using New DataSources.MySysLock(DataSource)

                s = galvolin.bu.dms.Data.Fulltext.FulltextQueue.QueryFullTextFromFile(DataSource,
                                                   Dateiname,
                                                   DateinameDruck,
                                                   Found,
                                                   allowUsingOCR)
            End Using

            Return s
        End Function

        ''' <summary>
        ''' Queues the current m_Fulltext with pool path, RecordID and both file names when an
        ''' engine exists. FulltextNotActiveException is deliberately swallowed. Other errors are
        ''' shown but not rethrown.
        ''' </summary>
        Friend Sub SaveFulltextAsync()
            oTrace.Trace(XPtraceSysDebug.XPbusinessLayer, "SaveFulltextAsync")
            Try
                Dim oSettings As New DMSSettings
                If m_DataSource.FullTextEngine IsNot Nothing Then
                    galvolin.bu.dms.Data.Fulltext.FulltextQueue.EnqueueFulltextRequest(DataSource, Akte.PoolPath, RecordID, Dateiname, DateinameDruck, m_Fulltext, Nothing)
                End If
            Catch ex As FulltextNotActiveException
                '# 33916
                'Ich halte es nicht für sinnvoll, diese Meldung immer anzuzeigen.
                'Wenn der Fulltextserver abgeschaltet wurde, interessiert das die Hotline nicht mehr, denke ich.
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            Finally
                oTrace.Trace(XPtraceSysDebug.XPdataLayer, "SaveFulltextAsync")
            End Try

        End Sub

        ''' <summary>
        ''' The data source loads this single document's notes into NotizenCollection under the
        ''' lock. They are then appended to the caller's collection, which is not cleared first.
        ''' Returns the number appended, or 0 when the collection is Nothing or empty. Errors are
        ''' logged and rethrown.
        ''' </summary>
        Public Function QueryNotizen(notizen As ICollection(Of DMSDocumentNotizFields)) As Integer
            Try
                Using New DataSources.MySysLock(DataSource)
                    m_DataSource.QueryNotizen(New DMSDocumentFields() {Me})
                    If NotizenCollection.IsNullOrEmpty() Then
                        Return 0
                    Else

                        For Each nOne In NotizenCollection
                            notizen.Add(nOne)
                        Next

                        Return NotizenCollection.Count
                    End If

                End Using
            Catch e As Exception
                _tracer.logErr(e)
                Throw
            End Try

        End Function

        Public Function QueryNotizen() As ICollection(Of DMSDocumentNotizFields)
            Try
                Using New DataSources.MySysLock(DataSource)
                    m_DataSource.QueryNotizen(New DMSDocumentFields() {Me})

                    ' Returns a new list, so the caller can change it without touching
                    ' NotizenCollection. If NotizenCollection is Nothing, the List constructor
                    ' throws ArgumentNullException, which is logged and rethrown.
                    Return New List(Of DMSDocumentNotizFields)(NotizenCollection)
                End Using
            Catch e As Exception
                _tracer.logErr(e)
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as QueryNotizen, for VerfuegungCollection. It appends to the caller's
        ''' collection and returns the count added, or 0.
        ''' </summary>
        Public Function QueryVerfuegungen(verfuegungen As ICollection(Of DMSDocumentVefuegungFields)) As Integer
            Try
                Using New DataSources.MySysLock(DataSource)

                    m_DataSource.QueryVerfuegungen(New DMSDocumentFields() {Me})

                    If VerfuegungCollection.IsNullOrEmpty() Then
                        Return 0
                    Else

                        For Each verfuegung In VerfuegungCollection
                            verfuegungen.Add(verfuegung)
                        Next

                        Return VerfuegungCollection.Count
                    End If
                End Using
            Catch e As Exception
                _tracer.logErr(e)
                Throw
            End Try

        End Function

        Public Function QueryVerfuegungen() As ICollection(Of DMSDocumentVefuegungFields)
            Try
                Using New DataSources.MySysLock(DataSource)

                    m_DataSource.QueryVerfuegungen(New DMSDocumentFields() {Me})

                    ' A copy of VerfuegungCollection is returned. A Nothing collection raises
                    ' ArgumentNullException here, which is logged and rethrown.
                    Return New List(Of DMSDocumentVefuegungFields)(VerfuegungCollection)
                End Using
            Catch e As Exception
                _tracer.logErr(e)
                Throw
            End Try

        End Function

        Public ReadOnly Property DataSource As DataSources.DMSDocumentDataSourceBase
            Get
                Return m_DataSource
            End Get
        End Property

        ''' <summary>
        ''' eigentlich sollte diese Eigenschaft in DMSDocumentDataSourceMysql sein,
        ''' aber um die Arbeit mit RACall einfacher zu machen, ist es hier.
        ''' </summary>
        <Obsolete>
        Friend Property TCPPortForFileConversion() As Integer
            Get
                ' The getter always returns 0 and the setter ignores its value.
                Return 0
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' Neues Fenster VW_DATEI_IM_VERTRAG
        ''' </summary>
        Public Function SaveAndCreateLinkFor(lstDoc As DMSDocumentList) As Integer
            ' Saves this document and creates link records that point to the same files for every
            ' entry of lstDoc. A data-source callback, when present, replaces this logic.
            ' Exceptions are logged and swallowed. The result is then whatever retVal held: 0 if
            ' the failure came before Save, else Save's value.
            Dim retVal As Integer = 0
            Dim bRetVal As Boolean = Nothing
            Dim sMainDoc As String
            Dim sLinkedDoc As String

            _theTrace.funcIn("MainDoc: {0}, {1}", Aktennummer, Dateiname)
            Try
                Dim cbInstance As DMSDocumentSaveAndCreateLinkCallBack = DirectCast(m_DataSource.CreateCallbackInstance(DataSources.DMSDocumentDataSourceBase.SpecialImplementations.DMSDocument_SaveAndCreateLinkFor.ToString), DMSDocumentSaveAndCreateLinkCallBack)

                If cbInstance Is Nothing Then
                    retVal = Save()

                    ' One DMSDocument instance is reused. Copy overwrites its fields from each
                    ' entry before that entry is saved.
                    Using linkedDoc = New DMSDocument(DataSource)

                        For Each linkedDocData In lstDoc
                            ' Every link gets the main document's three file names, so all records
                            ' refer to the same stored files.
                            linkedDocData.DateinameOrg = DateinameOrg
                            linkedDocData.Dateiname = Dateiname
                            linkedDocData.DateinameDruck = DateinameDruck

                            linkedDoc.Copy(linkedDocData)
                            linkedDoc.Save()
                            _theTrace.logInfo("LinkDoc: {0}, {1}", linkedDocData.Aktennummer, linkedDocData.Dateiname)
                        Next
                    End Using
                Else
                    retVal = cbInstance.saveAndCreateLink(Me, lstDoc)
                End If

            Catch ex As Exception
                _theTrace.logErr(ex)
            End Try

            _theTrace.funcOut("MainDoc: {0}, {1}", Aktennummer, Dateiname)
            Return retVal
        End Function
        ''' <summary>
        ''' Wraps the RecordID overload so that a failed notification is only logged and never
        ''' reaches the caller.
        ''' </summary>
        Private Sub SendNotificationPreviewUpdated()
            _theTrace.funcIn()

            Try
                SendNotificationPreviewUpdated(RecordID)
            Catch e As Exception
                _theTrace.logErr(e)
            End Try

            _theTrace.funcOut()
        End Sub

        ''' <summary>
        ''' Achtung: Eigentlich dürften bei Ausführung dieser Funktion keine
        ''' zweiten Zugriffe auf die Datenbank stattfinden. Da aber sonst zuviele
        ''' Seiteneffekte auftreten, wird hier doch manchmal die Datenbank gefragt.
        ''' 
        ''' So sollte aber in Zukunft nicht programmiert werden, weil es ineffizient ist.
        ''' </summary>
        Private Sub CheckSpecialCases()
            ' The archive check always runs. With the flag set, the first of the three description
            ' and source checks that returns True stops the rest. Without it, Akteninfo runs only
            ' when Aktenvorblatt returns False, and Terminevorblatt is not checked.
            If Tools.IstInEntwicklung("#2AKPR") Then
                CheckSpecialCases_AbgelegteAkteMitArchivierung()
                For Each func In New Func(Of Boolean)() {AddressOf CheckSpecialCases_Aktenvorblatt,
                                  AddressOf CheckSpecialCases_Akteninfo,
                                  AddressOf CheckSpecialCases_Terminevorblatt}
                    If func.Invoke Then
                        Exit For
                    End If
                Next
            Else
                CheckSpecialCases_AbgelegteAkteMitArchivierung()
                If Not CheckSpecialCases_Aktenvorblatt() Then
                    CheckSpecialCases_Akteninfo()
                End If
            End If
        End Sub

        ''' <summary>
        ''' # 41029
        ''' Archivierte Akten werden eine Zeit lang noch in der Liste angezeigt,
        ''' obwohl die Akte schon archiviert ist.
        ''' </summary>
        Private Function CheckSpecialCases_AbgelegteAkteMitArchivierung() As Boolean
            ' An inbox value of 0 or more is set to -1 when the file is filed away and a zip
            ' container exists. Returning False keeps the caller's chain going.
            If (BenPostfach >= 0) AndAlso Akte.IstAbgelegt AndAlso GoZips.GoContainerFile.HasZip(Akte, True) Then
                BenPostfach = -1
            End If
            Return False
        End Function

        ''' <summary>
        ''' #2000 E-Akte: Akten, die per Vorlage erzeugt werden, enthalten in der Datei "PROPERTIES.TXT" Informationen.
        ''' </summary>
        Private Function CheckSpecialCases_Aktenvorblatt() As Boolean
            ' While this flag is active the Aktenvorblatt check is switched off and reports False.
            If Tools.IstInEntwicklung("#387AKPF") Then
                Return False
            Else
                Return CheckSpecialCases_SpecialDescription("Aktenvorblatt")
            End If
        End Function

        Private Function CheckSpecialCases_Akteninfo() As Boolean
            Return CheckSpecialCases_SpecialDescription("Akteninfo")
        End Function


        ''' <summary>
        ''' #2031 E-Akte: Das Terminevorblatt soll nur einmal in der E-Akte vorhanden sein.
        ''' </summary>
        Private Function CheckSpecialCases_Terminevorblatt() As Boolean
            Return CheckSpecialCases_SpecialQuelle(EnumQuelle.Terminevorblatt)
        End Function

        ''' <summary>
        ''' Returns True whenever this document's Quelle equals specialQuelle, whether or not
        ''' matching documents exist. Only then are all documents of the Akte queried, and those
        ''' with the same Quelle are passed to CheckSpecialCases_GetExistingDocument_. For a
        ''' Terminevorblatt document in an Akte with three documents, all three are scanned.
        ''' </summary>
        Private Function CheckSpecialCases_SpecialQuelle(specialQuelle As EnumQuelle) As Boolean
            If (CType(Me.Quelle, EnumQuelle) = specialQuelle) Then
                Using docs = New DMSDocumentList(m_DataSource)
                    If docs.QueryDocuments(Akte) > 0 Then
                        '# 41908
                        CheckSpecialCases_GetExistingDocument_(docs, Function(curDoc) curDoc.Quelle = specialQuelle)
                    End If
                End Using
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace
