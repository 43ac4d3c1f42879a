' Builds a key=value parameter file for an electronic letter from the properties set on an
' instance: sender, recipients, body, subject, attachments, user and pool data. It then hands that
' file to an outside program and reports a CREATE_EBRIEF code. Each public entry point first calls
' GetParamFile and WriteParamFile, then takes its own route. CreateEBrief sends the file through
' the runtime and waits for the creator process. OpenEBrief passes it to an office helper window
' and polls for the result file. OpenEBriefDirect launches a separate executable. The result file
' path is fixed in the constructor and written into every parameter file.
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain

'''<summary>
'''Klasse für das Erzeugen einer E-Brief Nachrichtendatei
'''</summary>
<Obsolete("Bitte die Klasse RAEBriefNoDialog der talrevik.central.generic.output.dll benutzen!")>
Public Class RAEBriefNeu
    Implements IDisposable

    Private oXPTrace As xptrace.XPTrace
    Private sAufrufer As String = String.Empty
    Private sFrom As String
    Private sTo As String
    Private sBetreff As String
    Private sMailtext As String
    Private sMailtextFile As String
    Private sMailHTMLFile As String
    Private sMailParameterUsertext As String
    ''' <summary>
    ''' Attachment paths in the order they were added. An entry may carry a two-character prefix
    ''' "u|" or "E|", which WriteParamFile strips only for its existence check.
    ''' </summary>
    Private oAttachments As New List(Of String)
    ''' <summary>
    ''' One result file path per instance, set in the constructor. OpenEBrief treats the appearance
    ''' of this file as completion.
    ''' </summary>
    Private sResultFile As String
    Private sAnsprechpartner As String
    Private iEmpfaengerAdressNr As Integer
    Private sRaEpostAbsenderAktenNr As String = Nothing
    Private sEmpfaengerAZ As String = Nothing
    ''' <summary>
    ''' When set, the parameter file carries DeleteAttachments=1.
    ''' </summary>
    Private bDeleteAttachments As Boolean
    ''' <summary>
    ''' When set, three extra lines are written: the VOffice link is disabled, the user text is
    ''' passed and IgnoreBodyValues=1 is set.
    ''' </summary>
    Private bDisableVOffice As Boolean
    ''' <summary>
    ''' Files for DeleteTempFiles to remove. StartEBrief adds the parameter file here. Reset only
    ''' empties the list and deletes none of the files.
    ''' </summary>
    Private oTmpFiles As New List(Of String)
    ''' <summary>
    ''' When not Nothing, this dictionary replaces EmpfaengerAdressNummer and To as the recipient
    ''' source in WriteParamFile.
    ''' </summary>
    Private dicAdr As Dictionary(Of Integer, String) = Nothing

    ''' <summary>
    ''' Compared as a substring of each running process's lower-cased main module path to find the
    ''' creator process.
    ''' </summary>
    Private Const EBRIEFCREATOR As String = "talrevik.central.mail.emessagecreator.exe"

    ''' <summary>
    ''' Result codes of the three public entry points; 0 means success.
    ''' </summary>
    Public Enum CREATE_EBRIEF As Integer
        CREATE_EBRIEF_OK = 0
        CREATE_EBRIEF_PARAMFILE_ERROR = 1
        CREATE_EBRIEF_PRG_ERROR = 2
        CREATE_EBRIEF_CREATOR_ERROR = 3
    End Enum

    Private Enum StreamType
        ' siehe auch Datei "contracts" / Enum "FileType"
        PDF = 512
        HTML = 4
        DOC = 64
        PlainAnsiText = 1
        RTF = 8
        DOCX = 1024
        MetaFiles = -1
    End Enum

    ''' <summary>
    ''' Kontakte
    ''' <example>
    '''     Key = Nummer,
    '''     Value = Ansprechpartner
    ''' </example>
    ''' </summary>
    ''' <value>Kontakte</value>
    ''' <returns>Kontakte</returns>
    ''' <remarks>Kontakte</remarks>
    Public WriteOnly Property Adressen() As Dictionary(Of Integer, String)
        Set(value As Dictionary(Of Integer, String))
            ' Once set, WriteParamFile reads recipients only from this dictionary. Reset does not
            ' clear it.
            dicAdr = value
        End Set
    End Property

    Public Property EmpfaengerAdressNummer() As Integer
        Get
            Return iEmpfaengerAdressNr
        End Get
        Set(value As Integer)
            iEmpfaengerAdressNr = value
        End Set
    End Property

    Public Property From() As String
        Get
            Return sFrom
        End Get
        Set(value As String)
            sFrom = value
        End Set
    End Property

    Public Property [To]() As String
        Get
            Return sTo
        End Get
        Set(value As String)
            sTo = value
        End Set
    End Property

    Public Property Betreff() As String
        Get
            Return sBetreff
        End Get
        Set(value As String)
            sBetreff = value
        End Set
    End Property

    Public Property Nachrichtentext() As String
        Get
            Return sMailtext
        End Get
        Set(value As String)
            sMailtext = value
        End Set
    End Property

    Public Property MailBenutzerparameterText() As String
        Get
            Return sMailParameterUsertext
        End Get
        Set(value As String)
            sMailParameterUsertext = value
        End Set
    End Property

    '''<summary>
    ''' Aktennummer des Textbausteine-Absenders
    '''</summary>
    Public Property AbsenderAktenNummer() As String
        Get
            Return sRaEpostAbsenderAktenNr
        End Get
        Set(value As String)
            sRaEpostAbsenderAktenNr = value
        End Set
    End Property

    Public Property EmpfaengerAZ() As String
        Get
            Return sEmpfaengerAZ
        End Get
        Set(value As String)
            sEmpfaengerAZ = value
        End Set
    End Property

    Public Property NachrichtentextDatei() As String
        Get
            Return sMailtextFile
        End Get
        Set(value As String)
            ' A path that does not exist is ignored and the previous value stays, so assigning
            ' Nothing or a bad path cannot clear this property.
            If System.IO.File.Exists(value) Then
                sMailtextFile = value
            End If
        End Set
    End Property

    Public Property NachrichtHTMLFile() As String
        Get
            Return sMailHTMLFile
        End Get
        Set(value As String)
            ' There is no existence check here. Any non-empty value suppresses the inline BodyHTML
            ' and BodyText lines, but BodyHTMLFile is only written when the file exists.
            sMailHTMLFile = value
        End Set
    End Property

    Public WriteOnly Property AddAttachment() As String
        Set(value As String)
            ' Null or empty values are dropped. The same path added twice is written twice.
            If Not String.IsNullOrEmpty(value) Then
                oAttachments.Add(value)
            End If
        End Set
    End Property

    Public Property DeleteAttachments() As Boolean
        Get
            Return bDeleteAttachments
        End Get
        Set(value As Boolean)
            bDeleteAttachments = value
        End Set
    End Property

    Public Property DisableVOffice() As Boolean
        Get
            Return bDisableVOffice
        End Get
        Set(value As Boolean)
            bDisableVOffice = value
        End Set
    End Property

    Public Property Ansprechpartner() As String
        Get
            Return sAnsprechpartner
        End Get
        Set(value As String)
            sAnsprechpartner = value
        End Set
    End Property


    Public Sub New(Optional sAufrufInstanz As String = Nothing)
        oXPTrace = New xptrace.XPTrace("RAEBriefNeu", XPtraceAssemblyDebug.RAEBriefNeu)
        ' The caller name is only used in trace output.
        If Not IsNothing(sAufrufInstanz) Then
            sAufrufer = sAufrufInstanz
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.xpsdnew) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        ' Reset runs before sResultFile is assigned, so its result-file check sees no path yet.
        Reset()

        'Ergebnisdatei
        sResultFile = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Benutzer" & IO.Path.DirectorySeparatorChar & RARuntime.Instance.RABenutzer.lNummer.ToString & IO.Path.DirectorySeparatorChar &
            "Result_" & System.Guid.NewGuid.ToString("N").ToUpper & ".txt"
        ' The path is built as pool path + Benutzer\<user number>\Result_<32 uppercase hex digits
        ' of a new GUID>.txt. A file already at that path is removed, so a stale one cannot look
        ' like completion.
        If IO.File.Exists(sResultFile) Then
            clsPDF.LoescheDatei(sResultFile, "")
        End If

    End Sub

    ''' <summary>
    ''' Erzeugt eine E-Brief E-Mail
    ''' </summary>
    ''' <returns><see cref="CREATE_EBRIEF"/></returns>
    Public Function CreateEBrief() As CREATE_EBRIEF
        ' If the parameter file cannot be written fully, including when an attachment is missing,
        ' StartEBrief is never called and PARAMFILE_ERROR is returned.
        CreateEBrief = CREATE_EBRIEF.CREATE_EBRIEF_OK
        Dim sParamFile As String = Me.GetParamFile()

        If Me.WriteParamFile(sParamFile) Then
            CreateEBrief = Me.StartEBrief(sParamFile)
        Else
            CreateEBrief = CREATE_EBRIEF.CREATE_EBRIEF_PARAMFILE_ERROR
            If oXPTrace.RADebugFlag(XPtraceSysDebug.generic) Then
                oXPTrace.Monitor("CreateEBrief", "E-Brief nicht erzeugt!", sParamFile)
            End If
        End If

    End Function

    ''' <summary>
    ''' Erzeugt eine E-Brief E-Mail und öffnet diese dann
    ''' Funktion muss den Task aufrufen, da sonst SetFocus nicht funktioniert
    ''' </summary>
    ''' <returns><see cref="CREATE_EBRIEF"/></returns>
    Public Function OpenEBrief() As CREATE_EBRIEF
        OpenEBrief = CREATE_EBRIEF.CREATE_EBRIEF_OK
        Dim sParamfile As String = Me.GetParamFile()

        If Me.WriteParamFile(sParamfile) Then

            'Starten innerhalb des Process?
            Dim hWND As IntPtr = Helper.GetHandleOfficeHelper(Nothing, False)

            ' An existing helper window is reused, and the helper is started only when none is
            ' found. If that still gives no window, nothing is sent and control falls through to
            ' the wait below.
            If hWND = IntPtr.Zero Then
                hWND = Helper.StarteOfficeHelper(oXPTrace, "OpenEBrief", True)
            End If
            If hWND <> IntPtr.Zero Then
                ' Paths with spaces are quoted so the helper receives the path as one argument.
                If sParamfile.Contains(" ") Then
                    sParamfile = """" & sParamfile & """"
                End If
                Dim iResult As Integer = Helper.SendMessageOfficeHelper(hWND, "start:" & sParamfile)
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("OpenEBrief", "result = " & iResult.ToString)
                End If
                ' A zero return from the send is treated as a failure of the helper.
                If iResult = 0 Then
                    OpenEBrief = CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
                End If
            End If

        Else
            OpenEBrief = CREATE_EBRIEF.CREATE_EBRIEF_PARAMFILE_ERROR
            If oXPTrace.RADebugFlag(XPtraceSysDebug.generic) Then
                oXPTrace.Monitor("OpenEBrief", "E-Brief nicht erzeugt!", sParamfile)
            End If
        End If
        ' The wait runs in every case, even after PARAMFILE_ERROR. A result file still missing at
        ' the end replaces any earlier code with PRG_ERROR.
        Dim oStart As Date = Date.Now

        'warten bis E-Mail angelegt oder zu lange gewartet
        Do Until IO.File.Exists(sResultFile) = True Or DateTime.Now.Subtract(oStart).TotalSeconds >= 45
            ' Polls every 100 ms for at most 45 seconds, blocking the calling thread meanwhile.
            Threading.Thread.Sleep(100)
        Loop

        'Wenn E-Mail nicht angelegt, Abbruch melden
        If Not IO.File.Exists(sResultFile) Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.generic) Then
                oXPTrace.Monitor("OpenEBrief", "Wartezeit überschritten", "Abbruch")
            End If
            Return CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
        End If

    End Function


    ''' <summary>
    ''' Erzeugt eine E-Brief E-Mail und übergibt sie direkt an das Postfach-Programm.
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenEBriefDirect() As CREATE_EBRIEF
        Dim sParamfile As String = Me.GetParamFile()

        If Me.WriteParamFile(sParamfile) Then

            ' The program is looked up in the runtime's .NET program directory. If it is absent,
            ' the function returns without starting anything.
            Dim sAp As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sNETProgramDir) & "talrevik.business.apostfach.exe"
            If Not RARuntime.Instance.RAFileExist(sAp) = RAFILE_EXIST.RA_FILE_EXIST Then
                Return Nothing
            End If

            ' Quoting is skipped when the path already starts with a quote.
            If sParamfile.Contains(" ") AndAlso Not sParamfile.StartsWith("""") Then
                sParamfile = """" & sParamfile & """"
            End If
            ' Process.Start returns at once; this method waits neither for the program nor for the
            ' result file.
            Process.Start(sAp, "/minimized /ebrief:" & sParamfile)

        End If

    End Function

    Private Function StartEBrief(sParamfile As String) As CREATE_EBRIEF
        StartEBrief = CREATE_EBRIEF.CREATE_EBRIEF_OK

        ' An empty or whitespace path skips the send and leaves the result OK.
        If Not sParamfile Is Nothing AndAlso sParamfile.Trim.Length > 0 Then
            ' The RARMXStatus value is masked with the RARMXPERSONAL_DESKTOP_6 bit. Without that
            ' bit, a message box is shown and PRG_ERROR is returned without sending.
            If Not (RARuntime.Instance.RARMXStatus And RARMXStatus.RARMXPERSONAL_DESKTOP_6) = RARMXStatus.RARMXPERSONAL_DESKTOP_6 Then
                MsgBox("E-Brief gibt es nicht mit RM6!")
                StartEBrief = CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
            Else
                ' The parameter file path goes to the runtime as the /Y: argument of the /M:PF1509
                ' command. The result then depends only on the creator wait.
                RARuntime.Instance.RASendTo32RA("", "/M:PF1509/Y:" & sParamfile, "")
                StartEBrief = Me.WaitForMessageCreator()
            End If
        End If

        ' The parameter file is recorded for DeleteTempFiles whether or not it was sent.
        oTmpFiles.Add(sParamfile)

        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("StartEBrief", "Result", StartEBrief.ToString())
        End If
    End Function

    Private Function WaitForMessageCreator() As CREATE_EBRIEF

        Dim bHasEnded As Boolean = False
        Dim oStart As Date = Now
        Dim oresult As CREATE_EBRIEF = CREATE_EBRIEF.CREATE_EBRIEF_OK
        Dim oProc As System.Diagnostics.Process

        'maximal 15 Sekunden warten bis der Creator beendet wurde
        'ansonsten werden temporäre Dateien evtl. zu früh gelöscht
        Do Until bHasEnded = True Or Math.Abs(Now.Subtract(oStart).Seconds) >= 15
            ' DoEvents keeps the UI message loop running between process scans.
            System.Windows.Forms.Application.DoEvents()

            bHasEnded = False
            ' Each pass scans all processes. The first one whose main module path contains the
            ' creator name is waited on without a timeout, and that ends the loop.
            For Each oProc In Process.GetProcesses
                Try
                    ' Reading MainModule throws for processes that cannot be inspected or have
                    ' already exited, and the empty Catch skips them.
                    If oProc.MainModule.FileName.ToLower.Contains(EBRIEFCREATOR) Then
                        oProc.WaitForExit()
                        bHasEnded = True
                        Exit For
                    End If
                Catch
                End Try
            Next
        Loop

        ' If the elapsed time is past the limit when the loop ends, CREATOR_ERROR is returned.
        ' This happens whether no creator appeared or its WaitForExit ran long.
        If Math.Abs(Now.Subtract(oStart).Seconds) > 15 Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.generic) Then
                oXPTrace.Monitor("WaitForMessageCreator", "Wartezeit überschritten", "Abbruch")
            End If
            oresult = CREATE_EBRIEF.CREATE_EBRIEF_CREATOR_ERROR
        End If

        Return oresult
    End Function


    ''' <summary>
    ''' Reset clears the attachments, sender, To string, subject, message text and text file. It
    ''' deletes the current result file and empties the temp list. Address dictionary, address
    ''' number, contact person, HTML file, references and flags keep their values.
    ''' </summary>
    Public Sub Reset()
        oAttachments.Clear()
        sFrom = Nothing
        sTo = Nothing
        sBetreff = Nothing
        sMailtext = Nothing
        sMailtextFile = Nothing
        If IO.File.Exists(sResultFile) Then
            clsPDF.LoescheDatei(sResultFile, "")
        End If
        oTmpFiles.Clear()
    End Sub

    Private Sub DeleteTempFiles()
        Dim bHasEnded As Boolean = False
        Dim oProc As System.Diagnostics.Process
        Dim sFile As String

        ' Repeats full process scans until one pass finds no creator process, waiting for each one
        ' found. Temp files are thus deleted only after every creator instance has exited.
        Do Until bHasEnded = True
            bHasEnded = True
            For Each oProc In Process.GetProcesses
                Try
                    If oProc.MainModule.FileName.ToLower.Contains(EBRIEFCREATOR) Then
                        oProc.WaitForExit()
                        bHasEnded = False
                    End If
                Catch
                End Try
            Next
        Loop

        ' Only paths recorded in oTmpFiles are deleted here; attachments and the result file are
        ' left alone.
        For Each sFile In oTmpFiles
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("DeleteTempFile", "Datei", sFile)
            End If
            clsPDF.LoescheDatei(sFile, "")
        Next
    End Sub

    ''' <summary>
    ''' Writes one key=value line per setting and returns True only if no exception occurred and
    ''' every non-blank attachment exists. When an attachment is missing, the file is still written
    ''' in full but the result is False.
    ''' </summary>
    Private Function WriteParamFile(ByVal sParamFile As String) As Boolean

        Dim oStream As System.IO.FileStream = Nothing
        Dim oStreamWri As System.IO.StreamWriter = Nothing
        Dim sLine As String
        Dim bOK As Boolean = False
        Dim bError As Boolean = False
        Dim sTo1 As String
        Dim sNames As String = String.Empty
        Dim sZeile As String
        Dim aAP() As String
        Dim iNr As Integer
        Dim sContactPerson As String
        Dim sBodyHTML As String = String.Empty
        Dim sMessagefile As String = Nothing

        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.xpsdnew) Then
                oXPTrace.Monitor("WriteParamFile", sParamFile)
            End If
            oStream = New IO.FileStream(path:=sParamFile, mode:=IO.FileMode.OpenOrCreate,
                                        access:=IO.FileAccess.Write)
            oStreamWri = New IO.StreamWriter(oStream, System.Text.Encoding.UTF8)

            'von setzen
            If sFrom Is Nothing Then
                ' A missing sender is written as an empty From= line rather than left out.
                sFrom = String.Empty
            End If
            oStreamWri.WriteLine("From=" & sFrom)

            'jetzt die Empfänger
            If Not dicAdr Is Nothing Then
                'Liste der Adressen nutzen
                For Each kvp As System.Collections.Generic.KeyValuePair(Of Integer, String) In dicAdr
                    ' A positive key writes its value as the contact person, e.g. key 12 gives
                    ' UI-RCPInfo=RMAddressNumber=12##|##RMContactPersons=<value>. A zero or
                    ' negative key such as -12 writes only RMAddressNumber=12 and ignores the
                    ' value.
                    If kvp.Key > 0 Then
                        iNr = kvp.Key
                        sContactPerson = kvp.Value
                    Else
                        iNr = Math.Abs(kvp.Key)
                        sContactPerson = String.Empty
                    End If
                    sLine = "UI-RCPInfo=RMAddressNumber=" & iNr.ToString
                    If sContactPerson.Length > 0 Then
                        sLine = sLine & "##|##RMContactPersons=" & sContactPerson
                    End If
                    oStreamWri.WriteLine(sLine)
                Next
            Else
                'Empfänger liegt in einer Eigenschaft vor, diese auswerten
                If iEmpfaengerAdressNr > 0 Then
                    If sAnsprechpartner Is Nothing Then
                        sAnsprechpartner = String.Empty
                    End If
                    ' Each semicolon-separated contact gets its own line with the same address
                    ' number, e.g. number 7 with "A;B" gives two lines. An empty contact list
                    ' gives one line without RMContactPersons.
                    aAP = sAnsprechpartner.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    If aAP.Length > 0 Then
                        For Each sZeile In aAP
                            sLine = "UI-RCPInfo=RMAddressNumber=" & iEmpfaengerAdressNr.ToString
                            sLine = sLine & "##|##RMContactPersons=" & sZeile
                            oStreamWri.WriteLine(sLine)
                        Next
                    Else
                        oStreamWri.WriteLine("UI-RCPInfo=RMAddressNumber=" & iEmpfaengerAdressNr.ToString)
                    End If
                Else
                    ' This branch is reached when there is no dictionary and the address number is
                    ' 0 or below; the To string is parsed instead.
                    If sTo Is Nothing Then
                        sTo = String.Empty
                    End If
                    ' Each semicolon-separated entry becomes two lines. For "Name <addr>", the
                    ' name is the trimmed text before "<" and the address is the rest without
                    ' angle brackets. That gives UI-RCPInfo=EMail=addr##|##Name=Name and To="Name"
                    ' <addr>. An entry without "<" gets no Name part and an empty quoted name in
                    ' To.
                    For Each sTo1 In sTo.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                        sNames = String.Empty
                        If sTo1.Contains("<") Then
                            sNames = sTo1.Substring(0, sTo1.IndexOf("<")).Trim
                            sTo1 = sTo1.Substring(sTo1.IndexOf("<")).Replace("<", String.Empty).Replace(">", String.Empty).Trim
                        End If
                        sLine = "UI-RCPInfo=EMail=" & sTo1
                        If Not String.IsNullOrEmpty(sNames) Then
                            sLine = sLine & "##|##Name=" & sNames
                        End If
                        oStreamWri.WriteLine(sLine)
                        sLine = "To=""" & sNames & """ <" & sTo1 & ">"
                        oStreamWri.WriteLine(sLine)
                    Next
                End If
            End If

            'Jetzt die Nachricht des Betreffs
            'Nachrichtentext liegt als Text oder als Datei vor

            If String.IsNullOrEmpty(sMailtextFile) Then
                'Text
                If IsHTML(sMailtext) Then
                    sBodyHTML = sMailtext
                ElseIf Not String.IsNullOrEmpty(sMailtext) AndAlso sMailtext.TrimStart.StartsWith("{\rtf") Then
                    ' RTF text, starting with {\rtf after leading whitespace, gets no HTML body
                    ' but is still written raw as BodyText below. Other non-empty non-HTML text is
                    ' wrapped in a minimal html/body frame.
                    sBodyHTML = String.Empty
                ElseIf Not String.IsNullOrEmpty(sMailtext) Then
                    sBodyHTML = String.Format("<html><body>{0}</body></html>", sMailtext)
                End If

                ' A set HTML file replaces both inline body lines, even if that file fails the
                ' existence check further down.
                If String.IsNullOrEmpty(sMailHTMLFile) Then
                    If Not String.IsNullOrEmpty(sBodyHTML) Then
                        ' Line breaks are encoded as ##br## so the body stays on one line. CRLF is
                        ' replaced before CR so it becomes a single marker; a bare LF is left
                        ' unchanged.
                        oStreamWri.WriteLine("BodyHTML=" & sBodyHTML.Replace(vbCrLf, "##br##").Replace(vbCr, "##br##"))
                    End If
                    If Not String.IsNullOrEmpty(sMailtext) Then
                        oStreamWri.WriteLine("BodyText=" & sMailtext.Replace(vbCrLf, "##br##").Replace(vbCr, "##br##"))
                    End If
                End If
            Else
                'Datei
                Select Case RAFileHelper.GetFileType(sMailtextFile, "")
                    Case FileType.HTML, FileType.MHTML
                        oStreamWri.WriteLine("BodyHTMLFile=" & sMailtextFile)
                    ' Plain text, Zip, RTF and DOCX files produce no body line at all, only a
                    ' trace entry. Every other detected type is passed as BodyTextFile.
                    Case FileType.PlainAnsiText, FileType.Zip, FileType.RTF, FileType.DOCX
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.generic) Then
                            oXPTrace.Monitor("WriteParamFile", "Format nicht HTML")
                        End If
                    Case Else
                        oStreamWri.WriteLine("BodyTextFile=" & sMailtextFile)
                End Select
            End If

            ' The separate HTML file is written after the body lines, and only if it exists.
            If Not String.IsNullOrEmpty(sMailHTMLFile) AndAlso IO.File.Exists(sMailHTMLFile) Then
                oStreamWri.WriteLine("BodyHTMLFile=" & sMailHTMLFile)
            End If

            'Betreff
            If Not String.IsNullOrEmpty(sBetreff) Then
                oStreamWri.WriteLine("{_Subject}=" & sBetreff)
            End If

            'Ergebnisdatei
            oStreamWri.WriteLine("ResultFile=" & sResultFile)

            'Infos zum Benutzer und zur Kommunikation
            oStreamWri.WriteLine("{RMUserNumber}=" & RARuntime.Instance.RABenutzer.lNummer.ToString)
            ' User number and dictation code come from the runtime's current user, not from
            ' instance properties.
            oStreamWri.WriteLine("{RMUserShortCut}=" & RARuntime.Instance.RABenutzer.sDiktatzeichen)

            'es wird der Pool gesetzt, aber nur wenn aktuell nicht GDV-Basis geladen wurde
            If RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath).Length <>
                    RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath).Length Then
                ' The pool name is written only when the pool and data paths, each with a trailing
                ' backslash, differ in length. It is the last path segment without extension, e.g.
                ' a pool path ending in \Pool1 gives Pool1.
                oStreamWri.WriteLine("{RMPoolname}=" & IO.Path.GetFileNameWithoutExtension(RARuntime.Instance.RAPlatz.sPoolPath))
            End If

            'Sonderbehandlung Attachment löschen?
            If bDeleteAttachments Then
                oStreamWri.WriteLine("DeleteAttachments=1")
            End If

            'jetzt Attachments schreiben
            For Each sFile In oAttachments
                If sFile.Trim.Length > 0 Then
                    Dim sTmp As String
                    ' "u|" matches in either case, "E|" only in upper case. The prefix is removed
                    ' for the existence check but kept in the written line, e.g. u|C:\a.pdf checks
                    ' C:\a.pdf and writes Attachment=u|C:\a.pdf.
                    If sFile.ToLower.StartsWith("u|") Or sFile.StartsWith("E|") Then
                        sTmp = sFile.Substring(2)
                    Else
                        sTmp = sFile
                    End If
                    If IO.File.Exists(sTmp) Then
                        oStreamWri.WriteLine("Attachment=" & sFile)
                    Else
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.generic) Then
                            oXPTrace.Monitor("WriteParamFile", "fehlende Datei", sTmp)
                        End If
                        ' A missing attachment does not stop writing; it only makes the function
                        ' return False.
                        bError = True
                    End If
                End If
            Next

            'ohne Nachrichtendatei wird der Ausgangsordner verwendet
            If String.IsNullOrEmpty(sMessagefile) Then
                oStreamWri.WriteLine("FolderKey=Outbox")
            Else
                oStreamWri.WriteLine("MessageFile=" & sMessagefile)
            End If

            If bDisableVOffice Then
                oStreamWri.WriteLine("UI-Disable=VOfficeLink")
                ' The user text is written even when empty or Nothing, giving a bare UI-$USERTEXT=
                ' line.
                oStreamWri.WriteLine("UI-$USERTEXT=" & sMailParameterUsertext)
                oStreamWri.WriteLine("IgnoreBodyValues=1")
            End If

            ' Sender and recipient references are optional and left out when empty.
            If Not String.IsNullOrEmpty(sRaEpostAbsenderAktenNr) Then
                oStreamWri.WriteLine("{FromReference}=" & sRaEpostAbsenderAktenNr)
            End If
            If Not String.IsNullOrEmpty(sEmpfaengerAZ) Then
                oStreamWri.WriteLine("{ToReference}=" & sEmpfaengerAZ)
            End If

            ' bOK is set only after all lines were written. An exception skips this step and only
            ' its message goes to the trace.
            If Not bError Then
                bOK = True
            End If
        Catch myExc As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.generic) Then
                oXPTrace.Monitor("WriteParamFile", myExc.Message)
            End If
        Finally
            ' The writer is closed before the underlying stream so that buffered lines reach the
            ' file before the handle is released.
            If Not oStreamWri Is Nothing Then
                oStreamWri.Close()
                oStreamWri.Dispose()
                oStreamWri = Nothing
            End If
            If Not oStream Is Nothing Then
                oStream.Close()
                oStream.Dispose()
                oStream = Nothing
            End If
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.functionresults) Then
            oXPTrace.Monitor("WriteParamFile")
        End If
        Return bOK

    End Function

    Private Function GetParamFile() As String
        ' The parameter file gets a .dat extension from the shared temp-file helper.
        Return Helper.GetTempFile(".dat")
    End Function

    Private Function IsHTML(text As String) As Boolean

        If Not String.IsNullOrEmpty(text) Then
            ' True when the text, after leading whitespace, starts with <html> or <!DOCTYPE HTML
            ' in any case. So "  <HTML><body>" counts as HTML, while "<body>x</body>" does not and
            ' would be wrapped.
            Return StringExtensions.RALeft(text.TrimStart, 6).ToLower.Equals("<html>") Or text.TrimStart.ToUpper.StartsWith("<!DOCTYPE HTML")
        Else
            Return False
        End If

    End Function


#Region "IDisposable Support"

    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(disposing As Boolean)

        ' disposedValue makes repeated calls do nothing. The first call runs Reset, which deletes
        ' the result file, then drops the attachment list and disposes the trace object.
        If Not Me.disposedValue Then
            Me.Reset()
            Me.oAttachments = Nothing
            If Not Me.oXPTrace Is Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.dispose) Then
                oXPTrace.Monitor("Dispose", sAufrufer)
            End If
            Me.oXPTrace.Dispose()
            Me.oXPTrace = Nothing

        End If
        disposedValue = True

    End Sub


    Public Sub Dispose() Implements System.IDisposable.Dispose

        Dispose(True)

        GC.SuppressFinalize(Me)

    End Sub

#End Region

End Class
