' Collects the parts of a message through properties and the IEMail members, writes them as
' key=value lines into a temporary UTF-8 parameter file, and starts an external program with that
' file so it can take over the message. OpenEBrief runs the steps in order: GetParamFile names the
' file, WriteParamFile fills it from the stored fields, and only if that succeeds does
' StarteEBrief launch the program. The program is started either directly from the program
' directory or through a starter executable whose drive comes from the registry. Fields keep their
' values between sends until Reset, which the constructor and Dispose also call and which deletes
' attachment files registered as temporary. SendMailPopup is the IEMail entry point and requires a
' prior Logon.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace

Public Class EBriefEx
    Implements IEMail, IDisposable

    ''' <summary>
    ''' Result codes of OpenEBrief. SendMailPopup returns them as Integer, so 0 means the program
    ''' was started, 1 means writing the parameter file failed and 2 means the start failed.
    ''' </summary>
    Public Enum CREATE_EBRIEF
        CREATE_EBRIEF_OK = 0
        CREATE_EBRIEF_PARAMFILE_ERROR = 1
        CREATE_EBRIEF_PRG_ERROR = 2
        CREATE_EBRIEF_CREATOR_ERROR = 4
    End Enum

    Private oXPTrace As xptrace.XPTrace

    ''' <summary>
    ''' Caller label used only in trace output. It stays empty when the constructor gets Nothing.
    ''' </summary>
    Private sAufrufer As String = String.Empty

    Private sFrom As String
    Private sTo As String
    Private sBetreff As String
    Private sMailtext As String
    Private sMailtextFile As String
    Private sMailHTMLFile As String
    ''' <summary>
    ''' Attachment paths as added, possibly with a two-character "u|" or "E|" prefix that
    ''' WriteParamFile keeps in the output.
    ''' </summary>
    Private oAttachments As List(Of String)

    Private sResultFile As String
    Private sAnsprechpartner As String

    ''' <summary>
    ''' Used as the recipient only when no Adressen dictionary is set, and only if greater than
    ''' zero.
    ''' </summary>
    Private iEmpfaengerAdressNr As Integer

    Private sRaEpostAbsenderAktenNr As String = Nothing
    Private sEmpfaengerAZ As String = Nothing

    ''' <summary>
    ''' Address numbers mapped to contact-person values. A negative key writes its absolute value
    ''' without contact persons. Reset does not clear this.
    ''' </summary>
    Private dicAdr As Dictionary(Of Integer, String) = Nothing

    Private bSignaturhaken As Boolean
    Private sGKZ As String
    ''' <summary>
    ''' Extra parameters, each written as "{key}=value" at the end of the parameter file. Reset does
    ''' not clear this.
    ''' </summary>
    Private dicEMessageParams As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Files deleted on Reset and Dispose. AddAttachment fills it only while DeleteAttachments is
    ''' True.
    ''' </summary>
    Private oTmpFiles As List(Of String)

    ''' <summary>
    ''' Set by Logon and cleared by Logoff. SendMailPopup throws unless it is True.
    ''' </summary>
    Private bLoggedOn As Boolean

    Public Sub New(Optional sAufrufInstanz As String = Nothing)
        oXPTrace = New xptrace.XPTrace("EBriefEx", XPtraceAssemblyDebug.rxpOut)
        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpInstance) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If
        ' Both lists must exist before Reset runs, because Reset clears them.
        oTmpFiles = New List(Of String)
        oAttachments = New List(Of String)
        Reset()
    End Sub

    Public WriteOnly Property Adressen As Dictionary(Of Integer, String)
        Set(value As Dictionary(Of Integer, String))
            dicAdr = value
        End Set
    End Property

    Public Property EmpfaengerAdressNummer As Integer
        Get
            Return iEmpfaengerAdressNr
        End Get
        Set(value As Integer)
            iEmpfaengerAdressNr = value
        End Set
    End Property

    Public Property From As String
        Get
            Return sFrom
        End Get
        Set(value As String)
            sFrom = value
        End Set
    End Property

    Public Property [To] As String
        Get
            Return sTo
        End Get
        Set(value As String)
            sTo = value
        End Set
    End Property

    Public Property Betreff As String
        Get
            Return sBetreff
        End Get
        Set(value As String)
            sBetreff = value
        End Set
    End Property

    Public Property Nachrichtentext As String

        Get
            Return sMailtext
        End Get
        Set(value As String)
            sMailtext = value
        End Set
    End Property

    Public Property AbsenderAktenNummer As String
        Get
            Return sRaEpostAbsenderAktenNr
        End Get
        Set(value As String)
            sRaEpostAbsenderAktenNr = value
        End Set
    End Property

    Public Property EmpfaengerAZ As String
        Get
            Return sEmpfaengerAZ
        End Get
        Set(value As String)
            sEmpfaengerAZ = value
        End Set
    End Property

    Public Property NachrichtentextDatei As String
        Get
            Return sMailtextFile
        End Get
        Set(value As String)
            ' A path that does not exist is ignored silently, and the previous value stays.
            If IO.File.Exists(value) Then
                sMailtextFile = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Existence is checked only when WriteParamFile runs. A nonempty value also suppresses the
    ''' inline BodyHTML and BodyText lines.
    ''' </summary>
    Public Property NachrichtHTMLFile As String
        Get
            Return sMailHTMLFile
        End Get
        Set(value As String)
            sMailHTMLFile = value
        End Set
    End Property

    Public Property Ansprechpartner As String
        Get
            Return sAnsprechpartner
        End Get
        Set(value As String)
            sAnsprechpartner = value
        End Set
    End Property

    Public Property Signaturhaken As Boolean
        Get
            Return bSignaturhaken
        End Get
        Set(value As Boolean)
            bSignaturhaken = value
        End Set
    End Property

    Public Property GKZ As String
        Get
            Return sGKZ
        End Get
        Set(value As String)
            sGKZ = value
        End Set
    End Property

    Public Property ResultFile As String
        Get
            Return sResultFile
        End Get
        Set(value As String)
            sResultFile = value
        End Set
    End Property

    Public WriteOnly Property EMessageParameter As Dictionary(Of String, String)

        Set(value As Dictionary(Of String, String))
            dicEMessageParams = value
        End Set
    End Property

    ''' <summary>
    ''' The program is started only if WriteParamFile returns True. Missing attachments therefore
    ''' give CREATE_EBRIEF_PARAMFILE_ERROR even though the file was written.
    ''' </summary>
    Public Function OpenEBrief() As CREATE_EBRIEF
        '--- EBrief als Messagerobot starten
        If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpInstance) Then
            oXPTrace.Monitor("OpenEBrief")
        End If
        Dim sParamFile As String
        Dim CreateEBrief As CREATE_EBRIEF
        sParamFile = GetParamFile()
        If WriteParamFile(sParamFile) Then
            If StarteEBrief(sParamFile) Then
                CreateEBrief = CREATE_EBRIEF.CREATE_EBRIEF_OK
            Else
                CreateEBrief = CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
            End If
        Else
            CreateEBrief = CREATE_EBRIEF.CREATE_EBRIEF_PARAMFILE_ERROR
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpResValue) Then
            oXPTrace.Monitor("OpenEBrief", "res = " & CreateEBrief.ToString)
        End If
        Return CreateEBrief
    End Function

    ''' <summary>
    ''' Returns True as soon as Process.Start returns, without waiting for the program, so the
    ''' parameter file and attachments must stay available after this call. Any exception gives
    ''' False.
    ''' </summary>
    Private Function StarteEBrief(sParamFile As String) As Boolean
        Dim sFile, sPgmEbrief, sPgmExe As String
        Dim bErledigt As Boolean = False
        Try
            ' Wrapping in quotes keeps a path with spaces as one command-line argument.
            If sParamFile.Contains(" ") Then
                sParamFile = """" & sParamFile & """"
            End If
            sPgmEbrief = GetRANETProgramDir() & "talrevik.business.apostfach.exe"
            ' A nonzero RAFileExist result means the main program is present in the program
            ' directory and is started directly; otherwise the starter is used.
            If RARuntime.Instance.RAFileExist(sPgmEbrief) <> 0 Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("StarteEBrief", "direkt")
                End If
                ' UseEBriefRotZettel switches to a second program in the same directory, which
                ' receives the parameter file followed by /rednote instead of /minimized /ebrief:.
                If UseEBriefRotZettel Then
                    sFile = GetRANETProgramDir() & "talrevik.business.ebrief2.exe"
                    Process.Start(sFile, sParamFile & " /rednote")
                Else
                    Process.Start(sPgmEbrief, "/minimized /ebrief:" & sParamFile)
                End If

                bErledigt = True
            Else
                ' The starter runs the chosen program through /XShellEx with the same arguments.
                ' If the starter path is empty or missing, nothing starts and the result stays
                ' False.
                sPgmExe = GetPathExeRa(True)
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("StarteStarter", sPgmExe)
                End If
                If Not String.IsNullOrEmpty(sPgmExe) AndAlso IO.File.Exists(sPgmExe) Then
                    If UseEBriefRotZettel Then
                        sFile = GetRANETProgramDir() & "talrevik.business.ebrief2.exe"
                        Process.Start(sPgmExe, "/XShellEx=""" & sFile & """ " & sParamFile & " /rednote")
                    Else
                        Process.Start(sPgmExe, "/XShellEx=""" & sPgmEbrief & """ /minimized /ebrief:" & sParamFile)
                    End If
                    bErledigt = True
                Else
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("StarteStarter", "nicht vorhanden")
                    End If
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpErrorStats) Then
                oXPTrace.Monitor("StarteEBrief", ex.Message)
            End If
            bErledigt = False
        End Try
        Return bErledigt
    End Function

    ''' <summary>
    ''' Deletes each registered file through KillFile. Reset clears the list afterwards.
    ''' </summary>
    Private Sub DeleteTempFiles()
        For Each sFile As String In oTmpFiles
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("DeleteTempFile", "Datei", sFile)
            End If
            galvolin.common.out.General.FileSystem.KillFile(sFile, False)
        Next
    End Sub

    ''' <summary>
    ''' Writes the sender, recipients, body, subject, result file, user and pool data, attachments,
    ''' folder, references and extra parameters, in that order. Returns True only if no exception
    ''' occurred and every nonblank attachment exists.
    ''' </summary>
    Private Function WriteParamFile(sParamFile As String) As Boolean
        Dim bErledigt As Boolean = False
        Dim fs As IO.FileStream = Nothing
        Dim sw As IO.StreamWriter = Nothing
        Dim bFehlendeDateien As Boolean = False
        Dim sLine As String = String.Empty
        Dim arr() As String
        Dim sAktenId As String
        Dim iAdrNr As Integer
        Dim sSuchNr, sMailName As String
        Dim sHtmlBody As String = String.Empty
        Dim sC, sAttachment As String
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpInstance) Then
                oXPTrace.Monitor("WriteParamFile", sParamFile)
            End If
            fs = New IO.FileStream(sParamFile, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
            sw = New IO.StreamWriter(fs, System.Text.Encoding.UTF8)

            ' Only Nothing triggers the default-account lookup, and an empty string is written
            ' unchanged. The lookup result is stored in sFrom, so it is reused until Reset; an
            ' empty result writes "From=" with no value.
            If sFrom Is Nothing Then
                sFrom = LiesAbsenderKonto()
            End If

            sw.WriteLine("From=" & sFrom)

            ' Recipients come from one source only. The Adressen dictionary wins whenever it is
            ' set, and an empty dictionary writes no recipient lines. Otherwise the address number
            ' is used if above zero, and otherwise the To string.
            If dicAdr IsNot Nothing Then
                For Each pair As KeyValuePair(Of Integer, String) In dicAdr
                    ' Key 12 with value "3" gives
                    ' UI-RCPInfo=RMAddressNumber=12##|##RMContactPersons=3. Key -12 gives
                    ' RMAddressNumber=12 alone, as does key 12 with an empty value.
                    If pair.Key > 0 Then
                        iAdrNr = pair.Key
                        sAktenId = pair.Value
                    Else
                        iAdrNr = Math.Abs(pair.Key)
                        sAktenId = String.Empty
                    End If
                    sLine = "UI-RCPInfo=RMAddressNumber=" & iAdrNr.ToString
                    If sAktenId.Length > 0 Then
                        sLine = sLine & "##|##RMContactPersons=" & sAktenId
                    End If
                    sw.WriteLine(sLine)
                Next
            ElseIf iEmpfaengerAdressNr > 0 Then
                If sAnsprechpartner Is Nothing Then
                    sAnsprechpartner = String.Empty
                End If
                ' Each ";"-separated contact person gets its own line for the same address, and
                ' "0" means no contact person. For example, number 42 with "0;5" writes
                ' RMAddressNumber=42 and then RMAddressNumber=42##|##RMContactPersons=5.
                arr = sAnsprechpartner.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                ' With no contact persons at all, one line with only the address number is
                ' written.
                If arr.Length > 0 Then
                    For Each sSuchNr In arr
                        sLine = "UI-RCPInfo=RMAddressNumber=" & iEmpfaengerAdressNr.ToString
                        If sSuchNr <> "0" Then
                            sLine = sLine & "##|##RMContactPersons=" & sSuchNr
                        End If
                        sw.WriteLine(sLine)
                    Next
                Else
                    '--- wenn noch eine alte Datei verarbeitet wird
                    sw.WriteLine("UI-RCPInfo=RMAddressNumber=" & iEmpfaengerAdressNr.ToString)
                End If
            Else
                If sTo Is Nothing Then
                    sTo = String.Empty
                End If
                Dim sSenderName As String
                ' Each ";"-separated entry in the form "Name <address>" is split into name and
                ' address, and every entry writes both a UI-RCPInfo line and a To= line. For
                ' example, "A <b>" gives UI-RCPInfo=EMail=b##|##Name=A and To="A" <b>, while a
                ' bare b gives To="" <b>.
                For Each sEAddr As String In sTo.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    sMailName = String.Empty
                    If sEAddr.Contains("<") Then          ' Name <Addresse>
                        sMailName = sEAddr.Substring(0, sEAddr.IndexOf("<")).Trim
                        sEAddr = sEAddr.Substring(sEAddr.IndexOf("<")) _
                            .Replace("<", String.Empty).Replace(">", String.Empty).Trim
                    End If
                    sLine = "UI-RCPInfo=EMail=" & sEAddr
                    If Not String.IsNullOrEmpty(sMailName) Then
                        sLine = sLine & "##|##Name=" & sMailName
                    End If
                    sw.WriteLine(sLine)

                    'To="Name" <Adresse>
                    sSenderName = "To=" & Chr(34) & sMailName & Chr(34) & " <" & sEAddr & ">"
                    sw.WriteLine(sSenderName)

                Next
            End If

            ' Without a text file, the HTML body is derived from the text. Text recognised by
            ' IsHTML is kept as is, text starting with {\rtf gets no HTML body, and any other
            ' nonempty text is wrapped in html and body tags.
            If String.IsNullOrEmpty(sMailtextFile) Then
                If IsHTML(sMailtext) Then
                    sHtmlBody = sMailtext
                Else
                    If Not String.IsNullOrEmpty(sMailtext) AndAlso sMailtext.TrimStart.StartsWith("{\rtf") Then
                        sHtmlBody = String.Empty
                    Else
                        If Not String.IsNullOrEmpty(sMailtext) Then
                            sHtmlBody = String.Format("<html><body>{0}</body></html>", sMailtext)
                        End If
                    End If
                End If
                ' Inline bodies are written only when no HTML file is set, and BodyText carries
                ' the raw text even when it is HTML. CRLF is replaced first so it yields one
                ' ##br## marker, then any lone CR; a lone LF stays. For example, a CRLF b becomes
                ' a##br##b.
                If String.IsNullOrEmpty(sMailHTMLFile) Then
                    If Not String.IsNullOrEmpty(sHtmlBody) Then
                        sw.WriteLine("BodyHTML=" & sHtmlBody.Replace(vbNewLine, "##br##").Replace(vbCr, "##br##"))
                    End If
                    If Not String.IsNullOrEmpty(sMailtext) Then
                        sw.WriteLine("BodyText=" & sMailtext.Replace(vbNewLine, "##br##").Replace(vbCr, "##br##"))
                    End If
                End If
            Else
                ' With a text file, HTML types become BodyHTMLFile. RTF, DOC, DOCX and PDF are
                ' only traced and not passed. Every other type becomes BodyTextFile.
                Select Case RAFileHelper.GetFileType(sMailtextFile, "")
                    Case FileType.ft_htm, FileType.ft_html
                        sw.WriteLine("BodyHTMLFile=" & sMailtextFile)
                    Case FileType.ft_rtf, FileType.ft_doc, FileType.ft_docx, FileType.ft_pdf
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpErrorStats) Then
                            oXPTrace.Monitor("WriteParamFile", "Format nicht HTML")
                        End If
                    Case Else
                        sw.WriteLine("BodyTextFile=" & sMailtextFile)
                End Select
            End If

            ' Passed only if the file exists at this point. This can add a second BodyHTMLFile
            ' line after one produced from an HTML text file.
            If Not String.IsNullOrEmpty(sMailHTMLFile) AndAlso
                 IO.File.Exists(sMailHTMLFile) Then
                sw.WriteLine("BodyHTMLFile=" & sMailHTMLFile)

            End If

            If Not String.IsNullOrEmpty(sBetreff) Then
                sw.WriteLine("{_Subject}=" & sBetreff)
            End If

            ' An existing result file is deleted before its path is passed, so a result left from
            ' an earlier run does not remain.
            If Not String.IsNullOrEmpty(sResultFile) Then
                If IO.File.Exists(sResultFile) Then
                    galvolin.common.out.General.FileSystem.KillFile(sResultFile, False)
                End If
                sw.WriteLine("ResultFile=" & sResultFile)
            End If

            sw.WriteLine("{RMUserNumber}=" & RARuntime.Instance.RABenutzer.lNummer.ToString)
            sw.WriteLine("{RMUserShortCut}=" & RARuntime.Instance.RABenutzer.sDiktatzeichen)
            ' The pool name is written only when the pool and data paths differ in length after a
            ' trailing backslash is added, so paths of equal length count as the same.
            If RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath).Length <> RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath).Length Then
                sw.WriteLine("{RMPoolname}=" & IO.Path.GetFileNameWithoutExtension(RARuntime.Instance.RAPlatz.sPoolPath))
            End If

            ' Blank entries are skipped. A "u|" prefix in any case, or an upper-case "E|", is
            ' removed only for the existence check, and the written line keeps the prefix. For
            ' example, "u|C:\a.pdf" checks C:\a.pdf and writes Attachment=u|C:\a.pdf.
            For Each sAttachment In oAttachments
                If sAttachment.Trim.Length > 0 Then
                    If sAttachment.ToLower.StartsWith("u|") Or sAttachment.StartsWith("E|") Then           ' RAPan
                        sC = sAttachment.Substring(2)
                    Else
                        sC = sAttachment
                    End If
                    '--- Anlage auf Existenz prüfen
                    If IO.File.Exists(sC) Then
                        sw.WriteLine("Attachment=" & sAttachment)
                    Else
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpErrorStats) Then
                            oXPTrace.Monitor("WriteParamFile", "fehlende Datei", sC)
                        End If
                        ' Writing continues, but the method will return False, so OpenEBrief
                        ' starts nothing.
                        bFehlendeDateien = True
                    End If
                End If
            Next

            ' Signaturhaken selects the Signature folder plus a content type line; otherwise the
            ' message goes to Outbox.
            If bSignaturhaken Then
                sw.WriteLine("FolderKey=Signature")
                sw.WriteLine("{ContentType}=message/egvp")
            Else
                sw.WriteLine("FolderKey=Outbox")
            End If

            If Not String.IsNullOrEmpty(sRaEpostAbsenderAktenNr) Then
                sw.WriteLine("{FromReference}=" & sRaEpostAbsenderAktenNr)
            End If

            If Not String.IsNullOrEmpty(sEmpfaengerAZ) Then
                sw.WriteLine("{ToReference}=" & sEmpfaengerAZ)
            End If

            If Not String.IsNullOrEmpty(sGKZ) Then
                sw.WriteLine("{GKZ}=" & sGKZ)
            End If

            If dicEMessageParams IsNot Nothing Then
                If dicEMessageParams.Count > 0 Then

                    For Each pair As KeyValuePair(Of String, String) In dicEMessageParams
                        ' Each extra parameter key is wrapped in braces, so key X with value 1
                        ' gives {X}=1.
                        sw.WriteLine("{" & pair.Key & "}=" & pair.Value)
                    Next

                End If
            End If

            If Not bFehlendeDateien Then
                bErledigt = True
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpErrorStats) Then
                oXPTrace.Monitor("WriteParamFile", ex.Message)
            End If
        Finally
            ' Runs on both success and failure. Closing the writer flushes buffered lines, so the
            ' file is complete and released before StarteEBrief hands it on.
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
                sw = Nothing
            End If
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
                fs = Nothing
            End If
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpResValue) Then
            oXPTrace.Monitor("WriteParamFile", bErledigt.ToString)
        End If
        Return bErledigt

    End Function

    Private Function GetParamFile() As String
        ' Passes the ".dat" extension and "R3" as given to GetTempFile, which supplies the new
        ' file name.
        Return galvolin.common.out.General.FileSystem.GetTempFile(".dat", "R3")
    End Function

    ''' <summary>
    ''' True when the trimmed text starts with "&lt;html&gt;" (compared lowercased on the first six
    ''' characters) or with "&lt;!DOCTYPE HTML" in any case. Nothing and empty text give False.
    ''' </summary>
    Private Function IsHTML(text As String) As Boolean
        If Not String.IsNullOrEmpty(text) Then
            Return text.TrimStart.RALeft(6).ToLower.Equals("<html>") Or text.TrimStart.ToUpper.StartsWith("<!DOCTYPE HTML")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the configured program directory with a trailing backslash. When none is configured,
    ''' it returns a fixed subfolder of the Program Files folder. Callers append executable names
    ''' directly.
    ''' </summary>
    Private Function GetRANETProgramDir() As String
        Dim sPgm As String = String.Empty
        sPgm = RARuntime.Instance.RAPlatz.sNETProgramDir
        If Not String.IsNullOrEmpty(sPgm) Then
            sPgm = RARuntime.Instance.RAAddBackSlash(sPgm)
        Else
            sPgm = RARuntime.Instance.RAAddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)) &
                "SELVOLIO\SELVOLIONET\"
        End If
        Return sPgm
    End Function

    ''' <summary>
    ''' Only the first three characters of the registry value are kept as the drive. For example,
    ''' D:\apps\x gives D:\ra\ and, with the flag set, D:\ra\Winexe\ plus the fixed executable name.
    ''' If that file is missing, the local install drive is used instead, adding "ra\" unless the
    ''' path already contains "\ra\". An empty registry value returns an empty string.
    ''' </summary>
    Private Function GetPathExeRa(bGetRMX32raEXE As Boolean) As String
        Dim sRegKey As String = String.Empty
        Dim sRegProgramm As String = String.Empty
        Dim oRegistry As New RAclsRegistry
        Dim sDrive As String
        oRegistry.QueryUserInformationString("Global", "Exera", sRegProgramm)
        If Not String.IsNullOrEmpty(sRegProgramm) Then
            sRegKey = RARuntime.Instance.RAAddBackSlash(sRegProgramm)
            sDrive = sRegKey.Substring(0, 3)
            sRegKey = sDrive & "ra\"
            If bGetRMX32raEXE Then
                sRegKey = sRegKey & "Winexe\" & "rmx.32ra.exe"
                If RARuntime.Instance.RAFileExist(sRegKey) = 0 Then
                    sRegKey = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sLocalInstallDrive)
                    If Not sRegKey.ToLower.Contains("\ra\") Then
                        sRegKey = sRegKey & "ra\"
                    End If
                    sRegKey = sRegKey & "Winexe\" & "rmx.32ra.exe"
                End If
            End If
        End If
        Return sRegKey
    End Function

    ''' <summary>
    ''' Returns the first line of the default account file if it contains "@", otherwise an empty
    ''' string.
    ''' </summary>
    Private Function LiesAbsenderKonto() As String
        Dim sText, sDatei, sPGm As String
        Dim iPos As Integer
        Dim fs As IO.FileStream = Nothing
        Dim sr As IO.StreamReader = Nothing
        Dim sResult As String = String.Empty
        sDatei = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "Benutzer\MADefault.dat"
        ' If the file is missing, a helper in the program directory is asked to write it, with a
        ' wait of at most 5000 ms before the file is checked again.
        If RARuntime.Instance.RAFileExist(sDatei) = 0 Then
            sPGm = GetRANETProgramDir() & "talrevik.central.Mail.Accounts.exe"
            If RARuntime.Instance.RAFileExist(sPGm) <> 0 Then
                Dim app As Process = Process.Start(sPGm, "/writedefaultaccount")
                If app IsNot Nothing Then
                    app.WaitForExit(5000)
                End If
            End If
        End If
        If RARuntime.Instance.RAFileExist(sDatei) <> 0 Then
            Try
                fs = New IO.FileStream(sDatei, IO.FileMode.Open)
                ' Reads with code page 1252. An empty file makes ReadLine return Nothing, so
                ' Replace throws into the Catch and the result stays empty.
                sr = New IO.StreamReader(fs, System.Text.Encoding.GetEncoding(1252))
                sText = sr.ReadLine
                sText = sText.Replace(vbLf, vbCr)
                ' Cuts the line at the first CR, including one that came from an LF.
                iPos = sText.IndexOf(vbCr)
                If iPos > -1 Then
                    sText = sText.Substring(0, iPos)
                End If
                If sText.Contains("@") Then
                    sResult = sText
                Else
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("LiesAbsenderKonto", "ungültiger Dateiinhalt")
                    End If
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.rxpErrorStats) Then
                    oXPTrace.Monitor("LiesAbsenderKonto", ex.Message)
                End If
            End Try
            ' Reader and stream are closed after the Try, so they are released whether or not
            ' reading failed.
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If
            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        Else
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("LiesAbsenderKonto", "MADefault.dat nicht vorhanden")
            End If
        End If
        Return sResult
    End Function

    Public Property OptBodyAfterSignature As Boolean Implements IEMail.OptBodyAfterSignature
    Public Property OptForcePlainTextBodyToHtml As Boolean Implements IEMail.OptForcePlainTextBodyToHtml

    Public ReadOnly Property Mailkomponente As Object Implements IEMail.Mailkomponente
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Always True, so callers may pass HTML bodies.
    ''' </summary>
    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Clears the message fields and attachments and deletes the registered temporary files.
    ''' Adressen, EMessageParameter, DeleteAttachments and UseEBriefRotZettel keep their values.
    ''' Assigning Nothing to the Integer field sets it to 0. Because OpenEBrief does not wait for
    ''' the started program, a Reset right after a send deletes temporary attachments the program
    ''' may still be reading.
    ''' </summary>
    Public Sub Reset() Implements IEMail.Reset
        oAttachments.Clear()
        sFrom = Nothing
        sTo = Nothing
        sBetreff = Nothing
        sMailtext = Nothing
        sMailtextFile = Nothing
        sMailHTMLFile = Nothing
        sAnsprechpartner = Nothing
        iEmpfaengerAdressNr = Nothing
        sRaEpostAbsenderAktenNr = Nothing
        sEmpfaengerAZ = Nothing
        sResultFile = Nothing
        bSignaturhaken = False
        sGKZ = Nothing
        DeleteTempFiles()
        oTmpFiles.Clear()
    End Sub

    ''' <summary>
    ''' A leading "-" is removed before storing. While DeleteAttachments is True, the path without
    ''' its "e|" or "u|" prefix, in any case, is also registered for deletion. DeleteAttachments
    ''' must therefore be set before adding attachments.
    ''' </summary>
    Public Sub AddAttachment(strAttachmentFileName As String) Implements IEMail.AddAttachment
        Dim sFile As String
        If Not String.IsNullOrEmpty(strAttachmentFileName) Then
            If strAttachmentFileName.StartsWith("-") Then
                sFile = strAttachmentFileName.Substring(1)
            Else
                sFile = strAttachmentFileName
            End If
            oAttachments.Add(sFile)
            If bDeleteAttachments Then
                If sFile.StartsWith("e|", StringComparison.OrdinalIgnoreCase) _
                Or sFile.StartsWith("u|", StringComparison.OrdinalIgnoreCase) Then
                    sFile = sFile.Substring(2)
                End If
                oTmpFiles.Add(sFile)
            End If
        End If
    End Sub

    Public Function AddRecipientBCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC
        Return False
    End Function

    Public Function AddRecipientCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC
        Return False
    End Function

    ''' <summary>
    ''' Addresses are joined with "; ", and WriteParamFile splits them again on ";". Nothing or an
    ''' empty address is refused with False.
    ''' </summary>
    Public Function AddRecipientTo(EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        If String.IsNullOrEmpty(EMailAddress) Then
            AddRecipientTo = False
        Else
            If String.IsNullOrEmpty(Me.To) Then
                Me.To = EMailAddress
            Else
                Me.To &= "; " & EMailAddress
            End If
            AddRecipientTo = True
        End If
    End Function

    ''' <summary>
    ''' Reading always gives Normal. Setting any other value throws.
    ''' </summary>
    Public Property Importance As Importance Implements IEMail.Importance
        Get
            Return galvolin.common.out.Importance.Normal
        End Get
        Set(value As Importance)
            If value <> galvolin.common.out.Importance.Normal Then
                Throw New Exception("Importance <> Normal nicht unterstützt")
            End If
        End Set
    End Property

    Public Sub Logoff() Implements IEMail.Logoff
        bLoggedOn = False
    End Sub

    ''' <summary>
    ''' Does not check the arguments; it only sets the flag that SendMailPopup requires.
    ''' </summary>
    Public Function Logon(hwnd As IntPtr, Optional sUser As String = Nothing, Optional sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        bLoggedOn = True
        Return bLoggedOn
    End Function

    Public Function SendMailDirect(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailDirect
        If bLoggedOn Then
            Throw New Exception("Not yet implemented")
        Else
            Throw New Exception("No Login")
        End If
    End Function

    ''' <summary>
    ''' Stores the subject and body into the fields, then returns the CREATE_EBRIEF code from
    ''' OpenEBrief as Integer. Other fields, such as recipients, must already be set.
    ''' </summary>
    Public Function SendMailPopup(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailPopup
        Dim iRes As Integer = -1
        If bLoggedOn Then
            Me.Nachrichtentext = strBody
            Me.Betreff = strSubject
            iRes = CInt(OpenEBrief())
        Else
            Throw New Exception("No Login")
        End If
        Return iRes
    End Function

    Private bDeleteAttachments As Boolean = False
    ''' <summary>
    ''' löscht die Temp-Anlagen NACH Versendung der EMail
    ''' </summary>
    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
        Get
            Return bDeleteAttachments
        End Get
        Set(value As Boolean)
            bDeleteAttachments = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the alternative program in StarteEBrief. Reset does not change it.
    ''' </summary>
    Public Property UseEBriefRotZettel As Boolean = False

    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Runs the cleanup only once. Later calls just set the flag again. Reset here deletes
        ' registered temporary files before the trace is disposed.
        If Not Me.disposedValue Then

            Reset()
            oAttachments = Nothing
            If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.rxpResValue) Then
                oXPTrace.Monitor("Dispose", sAufrufer)
            End If
            oXPTrace.Dispose()
            oXPTrace = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose, IEMail.Dispose
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


End Class
