' Builds a UTF-8 parameter file of key=value lines that describes an electronic letter (sender,
' subject, body, attachments, recipients, file references and extra parameters) and hands it to an
' external creator program. The program is either started directly or passed on through
' RARuntime.Instance.RASendTo32RA. Callers set the properties and attachments, then call
' CreateEBrief, which writes the file and waits for the creator, or StartEbrief, which writes the
' file and returns without waiting. The attachment list, the temp-file list and
' _EMessageParameters are shared by WriteParamFile, StartEbrief(sParamfile) and Reset. Reset
' deletes the collected temp files and runs on construction, after each waiting run and on
' Dispose.
Imports System.IO
Imports System.Diagnostics
Imports galvolin.common.ramain
Imports System.Text
Imports galvolin.common.contracts

Public Class RAEBriefNoDialog
    Implements IDisposable, IEMail

    ''' <summary>
    ''' Trace object created in the constructor and disposed in Dispose; every trace call below
    ''' checks RADebugFlag first.
    ''' </summary>
    Private oXPTrace As galvolin.common.xptrace.XPTrace
    ''' <summary>
    ''' Caller name passed to the trace output; it stays empty when the constructor receives
    ''' Nothing.
    ''' </summary>
    Private sAufrufer As String = String.Empty
    Private sFrom As String
    Private sTo As String
    Private sBetreff As String
    Private sMailtext As String
    Private sMailtextFile As String
    ''' <summary>
    ''' Attachment paths as written to the parameter file; an entry may carry a "u|" prefix, which
    ''' WriteParamFile strips only for its existence check.
    ''' </summary>
    Private oAttachments As New List(Of String)
    ''' <summary>
    ''' Per-user result file path built in the constructor and written as the ResultFile line of
    ''' every parameter file.
    ''' </summary>
    Private sResultFile As String
    Private sAnsprechpartner As String
    ''' <summary>
    ''' Files that DeleteTempFiles removes at the next Reset: the converted HTML body, the parameter
    ''' file of a waiting run and, when DeleteAttachments is set, the attachments.
    ''' </summary>
    Private oTmpFiles As New List(Of String)
    ''' <summary>
    ''' When set, the inline BodyHTML and BodyText lines are left out, and the file is written as
    ''' BodyHTMLFile if it exists.
    ''' </summary>
    Private sMailHTMLFile As String
    Private iAbsenderAdressnummer As Integer
    ''' <summary>
    ''' A value above zero switches recipient output from parsing To to writing this address number
    ''' with the contact persons.
    ''' </summary>
    Private iEmpfängerAdressnummer As Integer

    Private sRaEpostEmpfaengerAktenNr As String
    Private sRaEpostAbsenderAktenNr As String
    Private sRaEpostEmpfaengerName As String
    Private sGKZ As String

    Private bSignaturhaken As Boolean
    ''' <summary>
    ''' Executable started in the direct path and searched for in the process list; it is lower
    ''' case, so it matches the lower-cased module paths it is compared against.
    ''' </summary>
    Private Const EBRIEFCREATOR As String = "talrevik.central.mail.emessagecreator.exe"

    ''' <summary>
    ''' Set by Logon and cleared by Logoff; SendMailDirect and SendMailPopup throw while it is
    ''' False.
    ''' </summary>
    Private _Logon As Boolean
    ''' <summary>
    ''' When True, a waiting run also adds the attachments to oTmpFiles, so the next Reset deletes
    ''' them.
    ''' </summary>
    Private _DeleteAttachments As Boolean = False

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

    Public Property RaEpostEmpfaengerName As String
        Get
            Return sRaEpostEmpfaengerName
        End Get
        Set(value As String)
            sRaEpostEmpfaengerName = value
        End Set
    End Property
    ''' <summary>
    ''' Shares sBetreff with Betreff, so setting either property changes both.
    ''' </summary>
    Public Property RaEpostBetreff As String
        Get
            Return sBetreff
        End Get
        Set(value As String)
            sBetreff = value
        End Set
    End Property

    Public Property RaEpostAbsenderAktenNr As String
        Get
            Return sRaEpostAbsenderAktenNr
        End Get
        Set(value As String)
            sRaEpostAbsenderAktenNr = value
        End Set
    End Property

    Public Property RaEpostEmpfaengerAktenNr As String
        Get
            Return sRaEpostEmpfaengerAktenNr
        End Get
        Set(value As String)
            sRaEpostEmpfaengerAktenNr = value
        End Set
    End Property

    ''' <summary>
    ''' Adressnummer des Empfängers falls aus RAPOST aufgerufen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EmpfängerAdressnummer As Integer
        Get
            Return iEmpfängerAdressnummer
        End Get
        Set(value As Integer)
            iEmpfängerAdressnummer = value
        End Set
    End Property
    Public Property AbsenderAdressnummer As Integer
        Get
            Return iAbsenderAdressnummer
        End Get
        Set(value As Integer)
            iAbsenderAdressnummer = value
        End Set
    End Property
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
    Public Property NachrichtentextDatei As String
        Get
            Return sMailtextFile
        End Get
        Set(ByVal value As String)
            ' A path to a file that does not exist is ignored, and the previous value is kept.
            If (System.IO.File.Exists(value)) Then
                sMailtextFile = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Both public constructors chain to the Friend constructor with no FileConversion.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub
    Public Sub New(ByVal sAufrufInstanz As String)
        Me.New(Nothing, sAufrufInstanz)
    End Sub
    ''' <summary>
    ''' fc is an optional FileConversion that WriteParamFile reuses for document conversion; when it
    ''' is Nothing, a new one is created and disposed for each conversion, and Dispose leaves _fc
    ''' alone.
    ''' </summary>
    Friend Sub New(ByVal fc As FileConversion, ByVal sAufrufInstanz As String)
        oXPTrace = New xptrace.XPTrace("RAEBriefNeu", contracts.XPtraceAssemblyDebug.CLBASE_ASS_XPTRACELOG)
        If Not sAufrufInstanz Is Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ENTRYEXIT) Then oXPTrace.Monitor("New", sAufrufer)

        ' Reset runs before anything else and waits for any running creator process, so
        ' construction can block while one is still active.
        Reset()

        ' For pool path C:\Pool and user number 12 on Windows this gives
        ' C:\Pool\Benutzer\12\eMessageResultFile.txt.
        sResultFile = RARuntime.Instance.RAPlatz.sPoolPath & Path.DirectorySeparatorChar & "Benutzer" & Path.DirectorySeparatorChar & RARuntime.Instance.RABenutzer.lNummer.ToString & Path.DirectorySeparatorChar & "eMessageResultFile.txt"
        ' An existing result file is removed here, so the file only holds output from runs started
        ' by this instance.
        If File.Exists(sResultFile) Then Helper.KillFileAndAsk(sResultFile)

        _fc = fc

        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_PERFORMANCE) Then oXPTrace.Monitor("New", sAufrufer)
    End Sub
    ''' <summary>
    ''' The values run from 0 for success to 4 for a creator wait that ran past the time limit.
    ''' </summary>
    Public Enum CREATE_EBRIEF As Integer
        CREATE_EBRIEF_OK = 0
        CREATE_EBRIEF_PARAMFILE_ERROR
        CREATE_EBRIEF_PRG_ERROR
        CREATE_EBRIEF_CREATOR_ERROR
        CREATE_EBRIEF_CREATOR_PROCESS_TIMEOUT
    End Enum
    Public Function CreateEBrief() As CREATE_EBRIEF
        Return CreateEBrief(Nothing)
    End Function
    ''' <summary>
    ''' Writes a fresh parameter file, then starts the creator and waits for it. A non-empty
    ''' outputFile becomes the MessageFile line and suppresses FolderKey=Outbox.
    ''' </summary>
    Public Function CreateEBrief(outputFile As String) As CREATE_EBRIEF
        CreateEBrief = CREATE_EBRIEF.CREATE_EBRIEF_OK
        ' Nothing is turned into an empty string, so the trace call and WriteParamFile both
        ' receive a string.
        If String.IsNullOrEmpty(outputFile) Then outputFile = String.Empty

        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ENTRYEXIT) Then
            oXPTrace.Monitor("CreateEBrief", outputFile)
        End If

        Try
            Dim sParamfile As String = GetParamFile()
            ' A False result covers exceptions while writing and missing attachment files; the
            ' creator is not started in either case.
            If (WriteParamFile(sParamfile, outputFile)) Then
                CreateEBrief = StartEbrief(sParamfile)
            Else
                CreateEBrief = CREATE_EBRIEF.CREATE_EBRIEF_PARAMFILE_ERROR
                ' Keeps the trace call below from receiving Nothing.
                If String.IsNullOrEmpty(sParamfile) Then sParamfile = String.Empty
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then
                    oXPTrace.Monitor("CreateEBrief", "E-Brief nicht erzeugt!", sParamfile)
                End If
            End If
        Finally
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_PERFORMANCE) Then
                oXPTrace.Monitor("CreateEBrief", "Result: " & CreateEBrief.ToString())
            End If
        End Try
        Return CreateEBrief
    End Function
    ''' <summary>
    ''' Startet den E-Brief OHNE zu warten bis Prozess beendet 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StartEbrief() As CREATE_EBRIEF
        ' Non-waiting start: unlike CreateEBrief, it neither registers the parameter file for
        ' deletion nor calls Reset, so the message fields stay set afterwards. No output file is
        ' passed, so FolderKey=Outbox is written unless Signaturhaken is set.
        StartEbrief = CREATE_EBRIEF.CREATE_EBRIEF_OK
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ENTRYEXIT) Then oXPTrace.Monitor("StartEbrief")
        Try
            Dim sParamfile As String
            Dim sOutFile As String = Nothing
            Dim p = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "talrevik.business.ebrief2.exe")

            sParamfile = GetParamFile()
            If WriteParamFile(sParamfile, sOutFile) = True Then
                ' Same test as TestRMXRunning: the environment variable rmx equals "true" in any
                ' case, or RADat(37) contains "RMX".
                If LCase(Environ("rmx")) = "true" Or InStr(RARuntime.Instance.RADat(37), "RMX") > 0 Then
                    'direkter Aufruf ohne vorhandene RA32-Instanz:
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("StartEbrief", "via ProcessStartInfo")
                    ' Starts the executable in p with the quoted parameter file path and treats a
                    ' process id of 0 as a start failure.
                    If Process.Start(New ProcessStartInfo(p, """" & sParamfile & """")).Id = 0 Then
                        StartEbrief = CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
                    End If
                Else
                    'Aufruf über RA32:
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("StartEbrief", "via Hauptmenue")
                    ' The request is handed over with the quoted parameter file path; no result is
                    ' checked, so this branch reports CREATE_EBRIEF_OK.
                    RARuntime.Instance.RASendTo32RA("", "/M:PF1510/Y:""" & sParamfile & """", "")
                End If
            Else
                StartEbrief = CREATE_EBRIEF.CREATE_EBRIEF_PARAMFILE_ERROR
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then
                    oXPTrace.Monitor("StartEbrief", "E-Brief nicht erzeugt!", sParamfile)
                End If
            End If
        Finally
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ENTRYEXIT) Then oXPTrace.Monitor("StartEbrief")
        End Try
    End Function
    ''' <summary>
    ''' Runs the creator and waits, then queues the parameter file (and the attachments if
    ''' DeleteAttachments is set) in oTmpFiles. It then calls Reset, which waits for the creator and
    ''' deletes those files, so every message field must be set again before the next send.
    ''' </summary>
    Protected Function StartEbrief(ByVal sParamfile As String) As CREATE_EBRIEF
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ENTRYEXIT) Then oXPTrace.Monitor("StartEBrief")
        StartEbrief = CREATE_EBRIEF.CREATE_EBRIEF_OK
        Try
            If (Not String.IsNullOrEmpty(sParamfile)) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("StartEBrief", "Aufruf Creator", sParamfile)

                StartEbrief = WaitForMessageCreator(sParamfile)
            Else
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then oXPTrace.Monitor("StartEBrief", "keine Parameter-Datei")
                ' An empty parameter file path skips the creator entirely.
                StartEbrief = CREATE_EBRIEF.CREATE_EBRIEF_PARAMFILE_ERROR
            End If
            oTmpFiles.Add(sParamfile)
            If _DeleteAttachments Then
                For Each s As String In oAttachments
                    oTmpFiles.Add(s)
                Next
            End If
            Reset()
        Catch ex As Exception
            ' The error is shown through Helper.ErrorMessage and rethrown, so PRG_ERROR only
            ' reaches the trace in the Finally block, never the caller.
            Helper.ErrorMessage(ex)
            StartEbrief = CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
            Throw
        Finally
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_PERFORMANCE) Then oXPTrace.Monitor("StartEBrief", "Result", [Enum].GetName(GetType(CREATE_EBRIEF), StartEbrief))
        End Try
    End Function

    ''' <summary>
    ''' Decides between starting the creator directly and going through RASendTo32RA; On Error
    ''' Resume Next suppresses errors raised while reading the environment or RADat.
    ''' </summary>
    Private Function TestRMXRunning() As Boolean
        TestRMXRunning = False 'Die Abfrage entscheidet, ob der EBrief-Creator ohne Init des 32-RAs gestartet werden kann
        On Error Resume Next

        If LCase(Environ("rmx")) = "true" Or InStr(RARuntime.Instance.RADat(37), "RMX") > 0 Then
            TestRMXRunning = True
        End If
    End Function
    ''' <summary>
    ''' startet Message und wartet 
    ''' </summary>
    ''' <param name="sParamfile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function WaitForMessageCreator(ByVal sParamfile As String) As CREATE_EBRIEF
        Dim oProcess As Process
        Dim bOK As Boolean = False
        Dim dtNow As DateTime

        WaitForMessageCreator = CREATE_EBRIEF.CREATE_EBRIEF_OK
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ENTRYEXIT) Then oXPTrace.Monitor("WaitForMessageCreator", sParamfile)
        ' The start time is taken before the creator is launched, so the timeout check after both
        ' branches also counts the time spent waiting for it to exit.
        dtNow = Now
        If TestRMXRunning() Then
            Dim sPrg As String = Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, EBRIEFCREATOR)
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("WaitForMessageCreator", "direkter Aufruf")
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("WaitForMessageCreator", sParamfile)
            oProcess = Process.Start(sPrg, """" & sParamfile & """")
            If Not oProcess Is Nothing Then
                If oProcess.Id <> 0 Then
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("WaitForMessageCreator", "Prozess OK: " & oProcess.Id.ToString)
                    ' Blocks the calling thread until the creator exits.
                    oProcess.WaitForExit()
                Else
                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then oXPTrace.Monitor("WaitForMessageCreator", "Prozesstart fehlerhaft", "Abbruch")
                    WaitForMessageCreator = CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
                End If
            Else
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then oXPTrace.Monitor("WaitForMessageCreator", "Prozesstart fehlerhaft", "Abbruch")
                WaitForMessageCreator = CREATE_EBRIEF.CREATE_EBRIEF_PRG_ERROR
            End If
        Else
            'Aufruf des Ebriefes ohne direkten Aufruf des Senders (Pool fangt direkt ab)
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("WaitForMessageCreator", "Aufruf über Hauptmenü")
            ' The creator is not started here; the polling loop below has to find the process that
            ' the other side starts.
            RARuntime.Instance.RASendTo32RA("", "/M:PF1509/Y:""" & sParamfile & """", "")
            Dim ioProcesses() As Process = Process.GetProcesses()

            ' Repeats until a matching process is found or the Seconds part of the elapsed
            ' TimeSpan reaches 15; for example, after 3 seconds without a match the loop runs
            ' again.
            While bOK = False And Math.Abs(Now.Subtract(dtNow).Seconds) < 15
                ' Cleared on each pass; only a match in the current snapshot ends the loop.
                bOK = False
                For Each oProcess In ioProcesses
                    Try
                        ' Reading MainModule can throw for processes this one may not inspect,
                        ' such as system or other-bitness processes; the empty Catch skips them.
                        If oProcess.MainModule.FileName.ToLower.Contains(EBRIEFCREATOR) Then
                            ' Once the process is found, waiting for it has no time limit; the
                            ' 15-second bound only covers finding it.
                            oProcess.WaitForExit()
                            bOK = True
                            Exit For
                        End If
                    Catch
                    End Try
                Next

                ' Pumps the Windows Forms message queue so the calling UI stays responsive while
                ' polling.
                Application.DoEvents()
                ' A fresh snapshot is needed because a creator started after the last call would
                ' not be in the old array.
                ioProcesses = Process.GetProcesses()
            End While
        End If
        ' Applies to both branches. If the Seconds part of the elapsed time is above 15, for
        ' example a creator that ran for 20 seconds, the result becomes CREATOR_PROCESS_TIMEOUT
        ' even after a normal exit.
        If Math.Abs(Now.Subtract(dtNow).Seconds) > 15 Then
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then oXPTrace.Monitor("WaitForMessageCreator", "Wartezeit überschritten", "Abbruch")
            WaitForMessageCreator = CREATE_EBRIEF.CREATE_EBRIEF_CREATOR_PROCESS_TIMEOUT
        End If
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_PERFORMANCE) Then oXPTrace.Monitor("WaitForMessageCreator", WaitForMessageCreator.ToString)
    End Function

    'Tests Running 64-bit?
    '-------------------------------
    Private Declare Function IsWow64Process Lib "kernel32" ( _
        ByVal hProcess As Integer, _
        ByRef Wow64Process As Integer) As Integer

    ' Gets the current process running
    Private Declare Function GetCurrentProcess Lib "kernel32" () As Integer

    ''' <summary>
    ''' Calls IsWow64Process for the current process; a non-zero Retval converts to True, and a
    ''' failed call is swallowed, leaving 0, which gives False.
    ''' </summary>
    Private Function Is64BitOS() As Boolean
        Dim Retval As Integer = 0
        Try
            IsWow64Process(GetCurrentProcess, Retval)
        Catch ex As Exception

        End Try
        Return Retval
    End Function
    ''' <summary>
    ''' Clears the attachments, From, To, subject, body text and body file, the temp files and the
    ''' extra parameters. Contact persons, address numbers, the HTML file, file references, GKZ,
    ''' Signaturhaken and DeleteAttachments are kept.
    ''' </summary>
    Public Sub Reset() Implements IEMail.Reset
        oAttachments.Clear()
        sFrom = Nothing
        sTo = Nothing
        sBetreff = Nothing
        sMailtext = Nothing
        sMailtextFile = Nothing
        ' Deletion has to come before oTmpFiles.Clear, otherwise the queued files would stay on
        ' disk.
        DeleteTempFiles()
        oTmpFiles.Clear()
        _EMessageParameters.Clear()
    End Sub
    ''' <summary>
    ''' Blocks until no creator process is running, so the files it may still read are not deleted
    ''' under it.
    ''' </summary>
    Protected Sub DeleteTempFiles()
        Dim sFile As String
        'Warten bis Prozess talrevik.central.mail.emessagecreator.exe geendet hat:
        Dim bOK As Boolean = False
        ' Each pass waits for every creator it finds and then scans again; the loop ends only
        ' after a full scan finds none, which also catches a creator that started during the wait.
        While bOK = False
            Dim ioProcesses() As Process = Process.GetProcesses()
            bOK = True
            For Each oProcess As Process In ioProcesses
                Try
                    If oProcess.MainModule.FileName.ToLower.Contains(EBRIEFCREATOR) Then
                        oProcess.WaitForExit()
                        bOK = False
                    End If
                Catch
                End Try
            Next
        End While
        'Dateien löschen:
        For Each sFile In oTmpFiles
            ' Every queued path is passed to General.FileSystem.KillFile, including the parameter
            ' file and any converted body files.
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("DeleteTempFile", "Datei", sFile)
            General.FileSystem.KillFile(sFile, False)
        Next
    End Sub
    ''' <summary>
    ''' Returns True only when writing finished without an exception and every non-empty attachment
    ''' exists. A missing attachment still leaves a written file, but the result is False, so the
    ''' creator is not started.
    ''' </summary>
    Protected Function WriteParamFile(ByVal sParamFile As String, outputFile As String) As Boolean
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ENTRYEXIT) Then oXPTrace.Monitor("WriteParamFile", sParamFile)
        Try
            Dim fs As FileStream = Nothing
            Dim sw As StreamWriter = Nothing, oEMessage As stm.Adresse

            Dim stemp As String, stemp1 As String
            Dim sTos() As String
            WriteParamFile = False
            Dim bFehleranhang As Boolean = False
            Dim bTextdateiUsed As Boolean = False
            Try
                fs = New FileStream(sParamFile, FileMode.OpenOrCreate, FileAccess.Write)
                ' The writer uses UTF-8, so umlauts in subjects, names and body text reach the
                ' creator unchanged.
                sw = New StreamWriter(fs, System.Text.Encoding.UTF8)


                ' An empty sender is filled with the MAIL field of address "1", read through
                ' stm.AdressenClass.GetAdresse; the value stays in sFrom until the next Reset.
                If String.IsNullOrEmpty(sFrom) Then
                    Dim oAdr As New stm.AdressenClass
                    oEMessage = New stm.Adresse
                    oAdr.GetAdresse("1", oEMessage, "", "", False, True)
                    sFrom = oEMessage.MAIL
                End If
                If sFrom Is Nothing Then sFrom = String.Empty
                If sTo Is Nothing Then sTo = String.Empty

                sw.WriteLine("From=" & sFrom)

                ' Splits on semicolons and drops empty entries; for example "x;;Büro <y>" yields
                ' the two entries "x" and "Büro <y>".
                sTos = sTo.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)

                If Not String.IsNullOrEmpty(sBetreff) Then sw.WriteLine("{_Subject}=" & sBetreff)
                If sAnsprechpartner Is Nothing Then sAnsprechpartner = String.Empty

                ' Without a body file, HTML text is used as it is, text starting with "{\rtf"
                ' after leading blanks is converted to HTML, and any other non-empty text is
                ' wrapped in html and body tags.
                If String.IsNullOrEmpty(sMailtextFile) Then
                    stemp = String.Empty
                    If Helper.IsHTML(sMailtext) Then
                        stemp = sMailtext
                    Else
                        If Not String.IsNullOrEmpty(sMailtext) AndAlso sMailtext.TrimStart.StartsWith("{\rtf") Then
                            stemp = Helper.ConvertTextTo(sMailtext.Trim, StreamType.HTML)
                        Else
                            If Not String.IsNullOrEmpty(sMailtext) Then stemp = String.Format("<html><body>{0}</body></html>", sMailtext)
                        End If
                    End If
                    If String.IsNullOrEmpty(sMailHTMLFile) Then
                        ' Line breaks become ##br## so each body fits on one line of the file;
                        ' CRLF is replaced first so it gives one marker rather than two, and bare
                        ' LF characters are left as they are.
                        If Not String.IsNullOrEmpty(stemp) Then sw.WriteLine("BodyHTML=" & stemp.Replace(vbCrLf, "##br##").Replace(vbCr, "##br##"))
                        ' BodyText always carries the raw sMailtext, even when it is HTML or RTF.
                        If Not String.IsNullOrEmpty(sMailtext) Then sw.WriteLine("BodyText=" & sMailtext.Replace(vbCrLf, "##br##").Replace(vbCr, "##br##"))
                    End If
                Else
                    ' Word-processing files are converted to a temporary .htm file, HTML files are
                    ' passed as they are, and any other type is sent as a plain text body file.
                    Select Case RAFileHelper.GetFileType(sMailtextFile, "")
                        Case FileType.RA_TYPE_RTF, FileType.RA_TYPE_DOC, FileType.RA_TYPE_DOCX, FileType.RA_TYPE_ODT
                            stemp = General.FileSystem.GetTempFile(".htm", "R1")
                            Dim oConv As FileConversion = _fc
                            Dim bNewConv As Boolean = oConv Is Nothing
                            If bNewConv Then oConv = New FileConversion
                            Try
                                ' The path that ConvertTextTo returns is used; it is queued in
                                ' oTmpFiles, so Reset deletes it.
                                stemp = oConv.ConvertTextTo(sMailtextFile, stemp, StreamType.HTML)
                            Finally
                                If bNewConv Then oConv.Dispose()
                                oConv = Nothing
                            End Try
                            If Not String.IsNullOrEmpty(stemp) Then oTmpFiles.Add(stemp)
                            If sMailtextFile.Trim.Length > 0 Then sw.WriteLine("BodyHTMLFile=" & stemp)
                        Case FileType.RA_TYPE_HTML, FileType.RA_TYPE_HTM
                            If sMailtextFile.Trim.Length > 0 Then sw.WriteLine("BodyHTMLFile=" & sMailtextFile)
                        Case Else
                            If sMailtextFile.Trim.Length > 0 Then
                                sw.WriteLine("BodyTextFile=" & sMailtextFile)
                                bTextdateiUsed = True
                            End If
                    End Select
                End If

                ' Written in addition to any body line above, so a message with both a body file
                ' and an HTML file gets two BodyHTMLFile lines.
                If (Not String.IsNullOrEmpty(sMailHTMLFile)) AndAlso File.Exists(sMailHTMLFile) Then
                    sw.WriteLine("BodyHTMLFile=" & sMailHTMLFile)
                End If

                If Not String.IsNullOrEmpty(outputFile) Then sw.WriteLine("MessageFile=" & outputFile)
                ' The result file is listed in every parameter file, so the creator always gets
                ' the per-user path built in the constructor.
                sw.WriteLine("ResultFile=" & sResultFile)
                sw.WriteLine("{RMUserNumber}=" & RARuntime.Instance.RABenutzer.lNummer.ToString())
                sw.WriteLine("{RMUserShortCut}=" & RARuntime.Instance.RABenutzer.sDiktatzeichen)
                sw.WriteLine("{RMPoolname}=" & Path.GetFileNameWithoutExtension(RARuntime.Instance.RAPlatz.sPoolPath))

                ' The "u|" prefix is matched in any case and stripped only for File.Exists; the
                ' entry is written with its prefix, for example "u|C:\a.pdf" is checked as
                ' C:\a.pdf and written as "u|C:\a.pdf".
                For Each stemp In oAttachments
                    If stemp.Trim.Length > 0 Then
                        If stemp.ToLower().StartsWith("u|") Then
                            stemp1 = stemp.Substring(2)
                        Else
                            stemp1 = stemp
                        End If

                        If File.Exists(stemp1) Then
                            sw.WriteLine("Attachment=" & stemp)

                        Else
                            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then oXPTrace.Monitor("WriteParamFile", "fehlende Datei", stemp1)
                            bFehleranhang = True
                        End If
                    End If
                Next


                ' Without Signaturhaken, FolderKey=Outbox is written only when no output file is
                ' requested; with it, the signature folder and content type are always written.
                If bSignaturhaken = False Then
                    If String.IsNullOrEmpty(outputFile) Then sw.WriteLine("FolderKey=Outbox")
                Else
                    sw.WriteLine("FolderKey=Signature")
                    sw.WriteLine("{ContentType}=message/egvp")
                End If
                stemp = String.Empty
                ' For address number 42 and contact persons "A;B" this writes two lines,
                ' "UI-RCPInfo=RMAddressNumber=42##|##RMContactPersons=A" and the same with B; To
                ' is not used in this branch.
                If EmpfängerAdressnummer > 0 Then
                    Dim ioAnsprechpartnerArray As String()
                    If sAnsprechpartner Is Nothing Then sAnsprechpartner = String.Empty
                    ioAnsprechpartnerArray = sAnsprechpartner.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)

                    If ioAnsprechpartnerArray.Length > 0 Then
                        For Each sAnsprechpartnerTemp As String In ioAnsprechpartnerArray
                            stemp = "UI-RCPInfo=RMAddressNumber=" & EmpfängerAdressnummer.ToString & _
                                "##|##RMContactPersons=" & sAnsprechpartnerTemp
                            sw.WriteLine(stemp)
                        Next
                    Else
                        sw.WriteLine("UI-RCPInfo=RMAddressNumber=" & EmpfängerAdressnummer.ToString)
                    End If
                Else
                    ' An entry of the form Name <addr> is split at the first "<" into a display
                    ' name and an address with the angle brackets removed; an entry without "<"
                    ' gets an empty name.
                    For Each stemp In sTos
                        Dim sToName As String = String.Empty
                        If (stemp.Contains("<")) Then
                            sToName = stemp.Substring(0, stemp.IndexOf("<")).Trim
                            stemp = stemp.Substring(stemp.IndexOf("<")).Replace("<", String.Empty).Replace(">", String.Empty).Trim
                        End If
                        stemp1 = "UI-RCPInfo=EMail=" & stemp
                        If (Not String.IsNullOrEmpty(sToName)) Then stemp1 = stemp1 & "##|##Name=" & sToName
                        sw.WriteLine(stemp1)
                        'Zusätzlich noch To-Zeile plazieren (für .eml Export)
                        stemp1 = "To=" & """" & sToName & """ <" & stemp & ">"
                        sw.WriteLine(stemp1)
                    Next
                End If

                If Not String.IsNullOrEmpty(sRaEpostAbsenderAktenNr) Then sw.WriteLine("{FromReference}=" & sRaEpostAbsenderAktenNr)
                If Not String.IsNullOrEmpty(sRaEpostEmpfaengerAktenNr) Then sw.WriteLine("{ToReference}=" & sRaEpostEmpfaengerAktenNr)


                If Not String.IsNullOrEmpty(sGKZ) Then sw.WriteLine("{GKZ}=" & sGKZ)

                ' Extra parameters follow the fixed lines, each key wrapped in braces, and Reset
                ' clears them.
                If _EMessageParameters.Count > 0 Then
                    For Each kvp As KeyValuePair(Of String, String) In _EMessageParameters
                        sw.WriteLine("{" & kvp.Key & "}=" & kvp.Value)
                    Next
                End If

                'Completely successful?
                If Not bFehleranhang Then WriteParamFile = True
            Catch ex As Exception
                ' The exception is only traced; WriteParamFile stays False, so callers report
                ' PARAMFILE_ERROR.
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_ERROR) Then oXPTrace.Monitor("WriteParamFile", "Fehler", ex.Message)
            Finally
                ' The writer is closed first so its buffered text is flushed into the stream
                ' before the stream is closed and the creator reads the file.
                If Not sw Is Nothing Then sw.Close()
                If Not sw Is Nothing Then sw.Dispose()
                sw = Nothing
                If Not fs Is Nothing Then fs.Close()
                If Not fs Is Nothing Then fs.Dispose()
                fs = Nothing
            End Try
        Finally
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_PERFORMANCE) Then oXPTrace.Monitor("WriteParamFile")
        End Try
    End Function
    Private Function GetParamFile() As String
        ' A new temporary .dat file is requested for each run, so runs do not share a parameter
        ' file.
        GetParamFile = General.FileSystem.GetTempFile(".dat", "R2")

    End Function

    '++Don't change this piece of code
    '++to be tryed yet
    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe
    ''' <summary>
    ''' Set only by the Friend constructor and reused for conversions in WriteParamFile; this class
    ''' never disposes it.
    ''' </summary>
    Private _fc As FileConversion
    ''' <summary>
    ''' Reset here can block while a creator runs and deletes the queued temp files; disposedValue
    ''' stops a second call from running the cleanup again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Reset()
            '++Hier eingefuegten Code freigeben bzw. loeschen
            oAttachments = Nothing

            If Not oXPTrace Is Nothing Then
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.CLBASE_SYS_PERFORMANCE) Then oXPTrace.Monitor("Dispose", sAufrufer)
            End If

            oXPTrace.Dispose()
            oXPTrace = Nothing
            '++
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support"
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose, IEMail.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in der Dispose(ByVal disposing As Boolean)-Methode ein.
        Dispose(True)
        ' No finalizer is declared in this class, so the call only affects finalizers of derived
        ' classes.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    Public Property OptBodyAfterSignature As Boolean Implements IEMail.OptBodyAfterSignature

    Public Property OptForcePlainTextBodyToHtml As Boolean Implements IEMail.OptForcePlainTextBodyToHtml

    ''' <summary>
    ''' Returns this object itself as the mail component.
    ''' </summary>
    Public ReadOnly Property Mailkomponente As Object Implements IEMail.Mailkomponente
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Empty names are ignored, and one leading "-" is removed, for example "-C:\a.pdf" is stored
    ''' as C:\a.pdf; a "u|" prefix is kept for WriteParamFile.
    ''' </summary>
    Public Sub AddAttachment(strAttachmentFileName As String) Implements IEMail.AddAttachment
        If Not String.IsNullOrEmpty(strAttachmentFileName) Then
            If strAttachmentFileName.StartsWith("-") Then
                oAttachments.Add(strAttachmentFileName.Substring(1))
            Else
                oAttachments.Add(strAttachmentFileName)
            End If
        End If
    End Sub

    Public Function AddRecipientBCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC

    End Function

    Public Function AddRecipientCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC

    End Function

    Public Function AddRecipientTo(EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        ' Adds a semicolon separator only when To already has a value, for example "a" followed by
        ' "b" gives "a;b", which WriteParamFile later splits again.
        If Not String.IsNullOrEmpty(Me.[To]) Then Me.[To] &= ";"
        Me.[To] &= EMailAddress
        Return True
    End Function

    Public Property Importance As Importance Implements IEMail.Importance
        Get
            Return common.out.Importance.Normal
        End Get
        Set(value As Importance)

        End Set
    End Property

    Public Sub Logoff() Implements IEMail.Logoff
        _Logon = False
    End Sub

    ''' <summary>
    ''' The window handle, user and password are not used; the call only sets the logon flag.
    ''' </summary>
    Public Function Logon(hwnd As IntPtr, Optional sUser As String = Nothing, Optional sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        _Logon = True
        Return _Logon
    End Function

    Public Function SendMailDirect(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailDirect
        ' Sets the body and subject, then runs the waiting CreateEBrief, after which Reset has
        ' cleared those fields again.
        If _Logon Then
            Me.Nachrichtentext = strBody
            Me.Betreff = strSubject
            Me.CreateEBrief()
        Else
            Throw New Exception("No Login")
        End If
    End Function

    Public Function SendMailPopup(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailPopup
        ' A zero RAlHwnd32ra throws before the logon check.
        If RARuntime.Instance.RAlHwnd32ra = 0 Then Throw New Exception("Not Supported")
        If _Logon Then
            Me.StartEbrief()
        Else
            Throw New Exception("No Login")
        End If
    End Function

    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
        Get
            Return _DeleteAttachments
        End Get
        Set(value As Boolean)
            _DeleteAttachments = value
        End Set
    End Property

    ''' <summary>
    ''' Extra parameters written by WriteParamFile as {key}=value lines; setting the same key again
    ''' replaces its value.
    ''' </summary>
    Friend _EMessageParameters As New System.Collections.Generic.Dictionary(Of String, String)
End Class
