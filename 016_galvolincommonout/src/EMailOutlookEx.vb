' Sends e-mail through Outlook by writing files instead of driving Outlook directly. The
' constructor reads user registry settings once to decide whether this path is enabled. When it is
' disabled, recipient and attachment calls do nothing and report False. Recipients build up as
' semicolon-separated strings and attachments as a path list until Reset is called. SendMailDirect
' or SendMailPopup writes the body to a temporary text file and hands everything to the nested
' clsEMailExtern, which copies the files into a timestamped folder and writes an encrypted
' description file next to it. Logon only makes sure an Outlook process is running, launching a
' starter program if needed.
Option Explicit On
Option Strict Off

Imports System.IO
Imports talrevik.business.datenexport.crypt
Imports galvolin.common.ramain
Imports talrevik.central.routines
Imports galvolin.common.xptrace
Imports galvolin.common.contracts

''' <summary>
''' IEMail implementation whose send path produces files. Only Normal importance and no deletion of
''' attachments are accepted; setting anything else throws.
''' </summary>
Friend Class EMailOutlookEx : Implements IDisposable : Implements IEMail

    ''' <summary>
    ''' Trace sink taken from mMain.clsDebug and assigned only when the feature is enabled.
    ''' SendMail, StarteOutlook and the nested writer all log through it.
    ''' </summary>
    Private oXPTrace As xptrace.XPTrace
    ''' <summary>
    ''' Recipient lists in the "A; B" form, built by the AddRecipient methods and cleared by Reset.
    ''' </summary>
    Private sTo As String
    Private sCC As String
    Private sBCC As String
    Private sFrom As String
    ''' <summary>
    ''' Result of OutlookNETaktiviert, fixed at construction. It gates recipient and attachment
    ''' collection and the Mailkomponente result.
    ''' </summary>
    Private bOutlookNET As Boolean
    ''' <summary>
    ''' Attachment paths in the order they were added. The list stays Nothing when the feature is
    ''' disabled, so Reset may only run once it exists.
    ''' </summary>
    Private oAnlage As List(Of String) = Nothing


    Sub New()
        ' The registry check comes first because the list, Reset and trace setup below are all
        ' skipped when it returns False.
        bOutlookNET = OutlookNETaktiviert()
        Me.OptBodyAfterSignature = False
        Me.OptForcePlainTextBodyToHtml = False
        If bOutlookNET Then
            oAnlage = New List(Of String)
            ' Reset calls Clear on oAnlage, so it has to follow the list creation.
            Reset()
            oXPTrace = mMain.clsDebug
        End If
    End Sub

    Public Property OptBodyAfterSignature As Boolean Implements IEMail.OptBodyAfterSignature

    Public Property OptForcePlainTextBodyToHtml As Boolean Implements IEMail.OptForcePlainTextBodyToHtml

    ''' <summary>
    ''' The path is ignored when the feature is disabled. Paths are not checked here; a missing file
    ''' only shows up later as a failed copy in WriteData.
    ''' </summary>
    Public Sub AddAttachment(strAttachmentFileName As String) Implements IEMail.AddAttachment
        If bOutlookNET AndAlso oAnlage IsNot Nothing Then
            oAnlage.Add(strAttachmentFileName)
        End If


    End Sub

    ''' <summary>
    ''' Appends to the BCC string; adding "A" and then "B" gives "A; B". Returns the enabled flag,
    ''' so False means the address was dropped.
    ''' </summary>
    Public Function AddRecipientBCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC
        If bOutlookNET Then
            If String.IsNullOrEmpty(sBCC) Then
                sBCC = EMailAddress
            Else
                sBCC += "; " & EMailAddress
            End If
        End If
        Return bOutlookNET
    End Function

    ''' <summary>
    ''' Same accumulation as AddRecipientBCC, but for the CC line, with the same False-when-disabled
    ''' result.
    ''' </summary>
    Public Function AddRecipientCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC
        If bOutlookNET Then
            If String.IsNullOrEmpty(sCC) Then
                sCC = EMailAddress
            Else
                sCC += "; " & EMailAddress
            End If
        End If
        Return bOutlookNET
    End Function

    ''' <summary>
    ''' Same accumulation for the To line. SendMail later strips one trailing semicolon from this
    ''' list only.
    ''' </summary>
    Public Function AddRecipientTo(EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        If bOutlookNET Then
            If String.IsNullOrEmpty(sTo) Then
                sTo = EMailAddress
            Else
                sTo += "; " & EMailAddress
            End If
        End If
        Return bOutlookNET
    End Function

    ''' <summary>
    ''' Always reads False. Setting True throws because SendMail always tells the writer not to
    ''' delete originals (bDeleteAtts = False).
    ''' </summary>
    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
        Get
            Return False
        End Get
        Set(value As Boolean)
            If value Then
                Throw New System.Exception("DeleteAttachments nicht unterstützt")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads always return Normal, and setting any other value throws.
    ''' </summary>
    Public Property Importance As Importance Implements IEMail.Importance
        Get
            Return galvolin.common.out.Importance.Normal
        End Get
        Set(value As Importance)
            If Not value = galvolin.common.out.Importance.Normal Then
                Throw New System.Exception("Importance <> Normal nicht unterstützt")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing to end, since Logon opens no session.
    ''' </summary>
    Public Sub Logoff() Implements IEMail.Logoff
    End Sub
    ''' <summary>
    ''' Ignores the window handle and the credentials. The result only says whether Outlook is
    ''' already running or its starter could be launched.
    ''' </summary>
    Public Function Logon(hwnd As IntPtr, Optional sUser As String = Nothing, Optional ByVal sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        Dim bRes As Boolean
        bRes = StarteOutlook()
        Return bRes
    End Function

    ''' <summary>
    ''' Returns this instance when the feature is enabled and Nothing otherwise, so a Nothing result
    ''' tells the caller the component is unusable.
    ''' </summary>
    Public ReadOnly Property Mailkomponente As Object Implements IEMail.Mailkomponente
        Get
            If bOutlookNET Then
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when any Outlook install root from GetOutlookVersion is found in the machine registry,
    ''' independent of the enabled flag.
    ''' </summary>
    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            If String.IsNullOrEmpty(GetOutlookVersion()) Then
                Return False
            Else
                Return True
            End If
        End Get

    End Property

    ''' <summary>
    ''' Probes the install-root keys from newest to oldest (16.0, 15.0, 14.0, 12.0). The first key
    ''' with a Path value maps to a release year; if only 15.0 is present the result is "2013", and
    ''' if none is present it is an empty string.
    ''' </summary>
    Private Function GetOutlookVersion() As String
        Dim sVersion As String = String.Empty
        Dim sPath As String = String.Empty
        If Not RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\16.0\\Outlook\\InstallRoot", "Path", sPath) Then
            If Not RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\15.0\\Outlook\\InstallRoot", "Path", sPath) Then
                If Not RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\14.0\\Outlook\\InstallRoot", "Path", sPath) Then
                    If RARegistry.LocalMachine.TryGetValue(Of String)("Software\\Microsoft\\Office\\12.0\\Outlook\\InstallRoot", "Path", sPath) Then
                        sVersion = "2007"
                    End If
                Else
                    sVersion = "2010"
                End If
            Else
                sVersion = "2013"
            End If
        Else
            sVersion = "2016"
        End If
        Return sVersion
    End Function

    ''' <summary>
    ''' Clears To, CC, BCC and the attachment list; sFrom is left as it is. Without this call,
    ''' recipients and attachments carry over into the next send.
    ''' </summary>
    Public Sub Reset() Implements IEMail.Reset
        sBCC = Nothing
        sCC = Nothing
        sTo = Nothing
        oAnlage.Clear()
    End Sub

    ''' <summary>
    ''' Silent variant: the writer receives bDirekt = True.
    ''' </summary>
    Public Function SendMailDirect(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailDirect
        Return SendMail(strSubject, strBody, True)
    End Function

    ''' <summary>
    ''' Same as SendMailDirect except that the writer receives bDirekt = False.
    ''' </summary>
    Public Function SendMailPopup(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailPopup
        Return SendMail(strSubject, strBody, False)
    End Function

    ''' <summary>
    ''' Returns 0 unless an exception escapes while building or writing the message, and -1 in that
    ''' case. The path or Nothing that WriteData returns does not change the result.
    ''' </summary>
    Private Function SendMail(ByVal sBemerkung As String, ByVal sBody As String, ByVal bSilentModus As Boolean) As Integer
        Dim lRet As Integer = 0
        ' Only the To list is trimmed, and only by one character: "A; B;" becomes "A; B".
        If Not String.IsNullOrEmpty(sTo) AndAlso sTo.EndsWith(";") Then
            sTo = sTo.Substring(0, sTo.Length - 1)
        End If

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SendMail extern", "nutze Outlook")

        Try
            Dim myKlasse As New clsOutlookEMailData
            With myKlasse
                .bDeleteAtts = False
                .bDirekt = bSilentModus
                .iHandle = 0
                .sBCC = Me.sBCC
                .sBetreff = sBemerkung
                .sCC = Me.sCC
                .sFrom = Me.sFrom
                .sTo = Me.sTo
                .sBodyFile = Nothing
                ' An empty body produces no file and leaves sBodyFile Nothing. If writing fails,
                ' the temp file exists but is not referenced.
                If Not String.IsNullOrEmpty(sBody) Then
                    Dim sFile As String = GetTempFile()
                    If CWriteFileString(sFile, sBody) Then
                        .sBodyFile = sFile
                    End If
                End If
                ' Copies the list into the array that is serialized with the message. With no
                ' attachments arrAtt is not touched here.
                If oAnlage.Count > 0 Then
                    ReDim .arrAtt(oAnlage.Count - 1)
                    For i As Integer = 0 To oAnlage.Count - 1
                        .arrAtt(i) = oAnlage(i)
                    Next
                End If
            End With

            ' WriteData copies the files and rewrites the paths inside myKlasse before serializing
            ' it.
            Dim EMailExtern As New clsEMailExtern(oXPTrace)
            EMailExtern.WriteData(myKlasse)

        Catch ex As Exception
            lRet = -1
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Exceptions) Then
                oXPTrace.Monitor("SendMail", "OutlookEx", ex.Message)
            End If
        End Try

        Return lRet

    End Function

    ''' <summary>
    ''' Writes the text as Windows-1252 with a trailing line break and truncates any existing file.
    ''' Returns False for an empty file name or any I/O exception. The writer is closed before the
    ''' underlying stream.
    ''' </summary>
    Private Function CWriteFileString(ByVal sFile As String, WriteString As String) As Boolean
        Dim SWres As Boolean = True            'Vorbesetzung muß so sein
        Dim inpstream As System.IO.FileStream = Nothing
        Dim outstream As System.IO.StreamWriter = Nothing

        Try
            If String.IsNullOrEmpty(sFile) Then
                Return False
            End If
            inpstream = New FileStream(sFile, FileMode.Create, FileAccess.Write, FileShare.None)
            outstream = New StreamWriter(inpstream, System.Text.Encoding.GetEncoding(1252))

            outstream.WriteLine(WriteString)
        Catch ex As Exception
            SWres = False
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Exceptions) Then
                oXPTrace.Monitor("CWriteFileString", "Stream", ex.Message)
            End If
        End Try

        If outstream IsNot Nothing Then
            outstream.Close()
            outstream.Dispose()
        End If
        If inpstream IsNot Nothing Then
            inpstream.Close()
            inpstream.Dispose()
        End If

        Return SWres
    End Function

    ''' <summary>
    ''' Temporäre Datei
    ''' </summary>
    ''' <returns>Filename oder leer</returns>
    Private Function GetTempFile() As String
        Dim inpstream As FileStream = Nothing
        Dim sExtension As String = ".txt"
        ' GetTempFileName creates a unique empty .tmp file. Its name is reused with .txt in the
        ' same folder, so tmp1A2B.tmp leads to tmp1A2B.txt.
        Dim sTempFile As String = Path.GetTempFileName()
        Dim sRes As String = Path.GetDirectoryName(sTempFile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(sTempFile) & sExtension

        Try
            ' A failed delete of the .tmp placeholder is ignored; only creation of the .txt file
            ' decides success.
            File.Delete(sTempFile)
        Catch ex As Exception
        End Try

        Try
            ' File.Create truncates an existing .txt file of that name and leaves it empty.
            inpstream = File.Create(sRes)
            If inpstream IsNot Nothing Then
                inpstream.Close()
            End If
        Catch ex As Exception
            sRes = String.Empty
        End Try
        If inpstream IsNot Nothing Then
            inpstream.Dispose()
        End If

        Return sRes
    End Function

    ''' <summary>
    ''' Enabled only when, in the user registry section, IgnoreForOutput is not 1 and NoRMX is 1. In
    ''' addition, OutlookDotNET must be 1 or 8, or else the Active value under the COM add-ins key
    ''' must be 8.
    ''' </summary>
    Private Function OutlookNETaktiviert() As Boolean

        Dim bRes As Boolean = False 'Vorbesetzung bewußt kunden-menschen-feindlich "false"
        Dim sWert As String = String.Empty

        Try

            Dim oRAregistry As New RAclsRegistry
            oRAregistry.Company = "SELVOLIO"
            oRAregistry.ProductName = "SELVOLIO"
            oRAregistry.QueryUserInformationString("Outlook", "IgnoreForOutput", sWert)
            ' Val reads the leading number, so "1" disables the feature while empty or non-numeric
            ' text does not.
            If Not String.IsNullOrEmpty(sWert) AndAlso Val(sWert) = 1 Then
                If mMain.clsDebug.RADebugFlag Then mMain.clsDebug.Monitor("OutlookNETaktiv", "deactivated by registry")
                Return False
            End If

            sWert = String.Empty
            oRAregistry.QueryUserInformationString("Outlook", "NoRMX", sWert)
            ' A missing value counts as 0, which means disabled.
            If String.IsNullOrEmpty(sWert) Then sWert = "0"
            bRes = Val(sWert) = 1
            If mMain.clsDebug.RADebugFlag Then mMain.clsDebug.Monitor("OutlookNETaktiv", bRes.ToString)

            If bRes Then
                Dim iWert As Integer

                oRAregistry.QueryUserInformationLong("Outlook", "OutlookDotNET", iWert)
                ' A value of 1 is treated as equivalent to 8, so the add-in lookup below is
                ' skipped.
                If iWert = 1 Then iWert = 8
                If Not iWert = 8 Then
                    ' The product key is switched to the COM add-ins subkey before Active is read.
                    oRAregistry.ProductName = "SELVOLIO\COMAddIns"
                    oRAregistry.QueryUserInformationLong("32ol2000", "Active", iWert)
                End If
                If mMain.clsDebug.RADebugFlag Then mMain.clsDebug.Monitor("OutlookNETaktiv", "Wert = " & iWert.ToString)
                bRes = (iWert = 8)
            End If

        Catch ex As Exception
            ' After an exception the function returns bRes as it was last assigned.
            If mMain.clsDebug.RADebugFlag(XPtraceSysDebug.Exceptions) Then mMain.clsDebug.Monitor("OutlookNETaktiv", ex.Message)
        End Try

        Return bRes
    End Function

    ''' <summary>
    ''' Returns True at once if any process named OUTLOOK exists. Otherwise it launches the starter
    ''' with /outlookstart and returns True when Process.Start gives back a process object. A
    ''' missing starter or an exception yields False.
    ''' </summary>
    Private Function StarteOutlook() As Boolean
        Dim bres As Boolean = False
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.EnterFunction) Then oXPTrace.Monitor("ExecuteOutlook")

            If Process.GetProcessesByName("OUTLOOK").Count > 0 Then
                bres = True
            Else
                ' GetPathExeRa(False) yields "<drive>ra\", so the starter is looked for under that
                ' root.
                Dim sPath As String = GetPathExeRa(False) & "Winexe\exe\rmx.officestarter.exe"
                If RARuntime.Instance.RAFileExist(sPath) Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ExecuteOutlook", "runProcess officestarter")

                    If Process.Start(sPath, "/outlookstart") IsNot Nothing Then bres = True

                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ExecuteOutlook", "officestarter fehlt")
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Exceptions) Then oXPTrace.Monitor("ExecuteOutlook", "Start", ex.Message)
        End Try


        If oXPTrace.RADebugFlag(XPtraceSysDebug.ExitFunction) Then oXPTrace.Monitor("ExecuteOutlook", "res = " & bres.ToString)

        Return bres
    End Function

    ''' <summary>
    ''' Builds the program root from the drive of the Exera folder in the user registry:
    ''' "D:\apps\exera" is cut to "D:\" and becomes "D:\ra\". With True it also appends the main
    ''' executable path, falling back to the local install drive when that file is missing. An empty
    ''' registry value gives an empty string.
    ''' </summary>
    Private Function GetPathExeRa(ByVal bGetRMX32raEXE As Boolean) As String
        Dim sPathEXE As String = String.Empty
        Dim sTheExaFolder As String = String.Empty
        Dim oReg As New RAclsRegistry

        ' Exera-Ordner holen
        oReg.QueryUserInformationString("Global", "Exera", sTheExaFolder)

        If Not String.IsNullOrEmpty(sTheExaFolder) Then
            'Installdrive holen
            sPathEXE = RARuntime.Instance.RAAddBackSlash(sTheExaFolder)
            'StartExeName anfügen

            sPathEXE = sPathEXE.Substring(0, 3) & "ra\"

            If bGetRMX32raEXE Then
                sPathEXE = sPathEXE & "Winexe\rmx.32ra.exe"

                If RARuntime.Instance.RAFileExist(sPathEXE) = 0 Then
                    sPathEXE = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sLocalInstallDrive)
                    ' Avoids adding "ra\" a second time when the install drive path already
                    ' contains it.
                    If Not sPathEXE.ToLower.Contains("\ra\") Then sPathEXE = sPathEXE & "ra\"
                    sPathEXE = sPathEXE & "Winexe\rmx.32ra.exe"
                End If
            End If

        End If

        Return sPathEXE
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Dispose has nothing to release; this flag only records that it ran.
    ''' </summary>
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose, IEMail.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " statt clsEMailExtern.vb "  'clsEMailExtern mit kleinen Anpassungen nach EMailOutlookEx hierin gepackt

    ''' <summary>
    ''' Writes one message as files under the user's local application data: a timestamped folder
    ''' holding copies of the body and attachments, and a same-named encrypted .ra file describing
    ''' the message.
    ''' </summary>
    Friend Class clsEMailExtern
        Private oXPTrace2 As xptrace.XPTrace

        Public Sub New(oXPTrace As xptrace.XPTrace)
            oXPTrace2 = oXPTrace
        End Sub

        ''' <summary>
        ''' Returns the .ra path on success and Nothing otherwise. myKlasse is changed in place so
        ''' that its paths point at the copies.
        ''' </summary>
        Public Function WriteData(ByRef myKlasse As clsOutlookEMailData) As String

            Dim sRes As String = Nothing
            Dim sErr As String = Nothing
            Dim sPath As String
            Dim sPathFile As String
            Dim sFileName As String
            Dim iRes As Integer

            Dim SWstream As FileStream = Nothing

            Try
                If oXPTrace2.RADebugFlag(XPtraceSysDebug.EnterFunction) Then oXPTrace2.Monitor("clsEMailExtern", "WriteData")

                sPath = RARuntime.Instance.RAAddBackSlash(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)) & "SELVOLIO"

                sPathFile = sPath & "\MailExtern\versand.log"

                ' The versand.log file marks the folder as set up. When it exists, both directory
                ' levels are assumed present and creation is skipped.
                If RARuntime.Instance.RAFileExist(sPathFile) = 0 Then
                    ' emailextern auch für XP Rechner ohne Adminrechte einrichten

                    ' dem Anwender gehört das Verzeichnis bestimmt...
                    iRes = RARuntime.Instance.RADirExist(sPath)
                    ' auf Path prüfen
                    If iRes = 0 Then
                        ' RACreatePath reports success as 0, so the value is flipped to make a
                        ' non-zero iRes mean "directory available".
                        iRes = RARuntime.Instance.RACreatePath(sPath)
                        If iRes = 0 Then
                            iRes = 1
                        Else
                            iRes = 0
                        End If
                    End If

                    If iRes Then
                        sPath = sPath & "\MailExtern"
                        iRes = RARuntime.Instance.RADirExist(sPath)
                        ' auf Path prüfen
                        If iRes = 0 Then
                            iRes = RARuntime.Instance.RACreatePath(sPath)
                            If iRes = 0 Then
                                iRes = 1
                            Else
                                iRes = 0
                            End If
                        End If
                    End If

                    If iRes Then
                        sPathFile = sPath & "\versand.log"

                        Try
                            ' The empty log file only serves as the marker. If it cannot be
                            ' created the error is ignored, and the next call repeats the setup.
                            SWstream = File.Open(sPathFile, FileMode.Create)
                        Catch ex As Exception
                        End Try
                        If SWstream IsNot Nothing Then
                            SWstream.Dispose()
                            SWstream.Close()
                        End If
                    End If


                Else
                    sPath = sPath & "\MailExtern"
                    iRes = 1
                End If

                If iRes Then
                    If oXPTrace2.RADebugFlag Then oXPTrace2.Monitor("WriteData", "Pfad vorhanden", sPath)
                    '-----------------------------------------

                    iRes = 0
                    ' The folder and the .ra file share the name "mail" plus a 12-digit timestamp,
                    ' which pairs them by name.
                    sFileName = "\mail" & Datumszusatz()

                    ' The per-message folder is created only when there are files to copy. With
                    ' neither attachments nor body, iRes stays 0 and only the .ra file is written.
                    If Not myKlasse.arrAtt Is Nothing Or Not String.IsNullOrEmpty(myKlasse.sBodyFile) Then
                        iRes = RARuntime.Instance.RACreatePath(sPath & sFileName)
                    End If

                    ' Attachments are copied only when folder creation returned 0.
                    If Not myKlasse.arrAtt Is Nothing AndAlso iRes = 0 Then
                        For i As Integer = 0 To UBound(myKlasse.arrAtt)
                            sPathFile = sPath & sFileName & "\" & Path.GetFileName(myKlasse.arrAtt(i))
                            Try
                                ' File.Copy does not overwrite. If two attachments in one message
                                ' share a file name, the second copy fails and that entry keeps
                                ' its source path.
                                File.Copy(myKlasse.arrAtt(i), sPathFile)
                                If myKlasse.bDeleteAtts Then
                                    File.Delete(myKlasse.arrAtt(i))
                                End If
                                ' The entry is replaced only after a successful copy, so failed
                                ' entries still name the source file.
                                myKlasse.arrAtt(i) = sPathFile

                            Catch ex As Exception
                                If oXPTrace2.RADebugFlag(XPtraceSysDebug.Exceptions) Then oXPTrace2.Monitor("WriteData", "Anlage konnte nicht kopiert werden")
                                '' Wie lange kann man die Datei noch öffnen ?
                            End Try
                        Next i
                    End If

                    If Not String.IsNullOrEmpty(myKlasse.sBodyFile) AndAlso iRes = 0 Then
                        sPathFile = sPath & sFileName & "\" & Path.GetFileName(myKlasse.sBodyFile)
                        Try
                            File.Copy(myKlasse.sBodyFile, sPathFile)
                            ' The body is always a temp file from SendMail, so it is moved
                            ' (copied, then deleted), whereas attachments are deleted only when
                            ' bDeleteAtts is set.
                            File.Delete(myKlasse.sBodyFile)
                            myKlasse.sBodyFile = sPathFile
                        Catch ex As Exception
                            If oXPTrace2.RADebugFlag(XPtraceSysDebug.Exceptions) Then oXPTrace2.Monitor("WriteData", "Anlage konnte nicht kopiert werden.")
                            '' Wie lange kann man die Datei noch öffnen ?
                        End Try
                    End If

                    If iRes = 0 Then
                        ' The .ra file sits beside the folder: ...\MailExtern\mail<timestamp>.ra
                        ' next to ...\MailExtern\mail<timestamp>\.
                        sPathFile = sPath & sFileName & ".ra"
                        If CreateXMLfile(sPathFile, myKlasse, sErr) Then
                            sRes = sPathFile
                        End If
                        '-----------------------------------------
                    End If
                End If
            Catch ex As Exception
                sErr = ex.Message
            End Try

            If Not String.IsNullOrEmpty(sErr) Then
                If oXPTrace2.RADebugFlag(XPtraceSysDebug.Exceptions) Then oXPTrace2.Monitor("WriteData", "Fehler", sErr)
            End If

            If oXPTrace2.RADebugFlag(XPtraceSysDebug.ExitFunction) Then oXPTrace2.Monitor("clsEMailExtern", "WriteData")

            Return sRes
        End Function

        ''' <summary>
        ''' Serializes myKlasse to a plain temporary XML file and closes it so all content is
        ''' flushed. It then encrypts that file into filename with Cryptor.Encrypt and deletes the
        ''' plain file in every case. Returns the encryptor's result and puts any error message into
        ''' sFehler.
        ''' </summary>
        Private Function CreateXMLfile(filename As String, ByRef myKlasse As clsOutlookEMailData, ByRef sFehler As String) As Boolean

            '+++ INIT
            Dim bres As Boolean = False
            Dim XMLWriter As System.IO.StreamWriter = Nothing
            Dim XMLstream As System.IO.Stream = Nothing
            Dim SWstream As System.IO.Stream = Nothing
            Dim cryptoEx As Exception = Nothing
            Dim sTempFile As String = Nothing

            Try
                If oXPTrace2.RADebugFlag(XPtraceSysDebug.EnterFunction) Then oXPTrace2.Monitor("clsEMailExtern", "CreateXMLfile", filename)

                sTempFile = Path.GetTempFileName

                ' Without an explicit encoding the StreamWriter writes UTF-8.
                XMLWriter = New StreamWriter(sTempFile)

                Dim XMLserializer As New System.Xml.Serialization.XmlSerializer(GetType(clsOutlookEMailData))
                XMLserializer.Serialize(XMLWriter, myKlasse)

                If XMLWriter IsNot Nothing Then
                    XMLWriter.Dispose()
                    XMLWriter.Close()
                    XMLWriter = Nothing
                End If

                XMLstream = System.IO.File.OpenRead(sTempFile)
                SWstream = System.IO.File.Open(filename, System.IO.FileMode.OpenOrCreate)

                Dim crypt As New Cryptor
                bres = crypt.Encrypt(XMLstream, SWstream, "<encryption-key>", cryptoEx)
                ' The message is copied only when encryption fails and reports an exception.
                If bres = False AndAlso Not cryptoEx Is Nothing Then
                    sFehler = cryptoEx.Message
                End If

            Catch ex As Exception
                sFehler = ex.Message
            End Try

            '+++ EXIT
            If SWstream IsNot Nothing Then
                SWstream.Dispose()
                SWstream.Close()
            End If
            If XMLstream IsNot Nothing Then
                XMLstream.Dispose()
                XMLstream.Close()
            End If
            If XMLWriter IsNot Nothing Then
                XMLWriter.Dispose()
                XMLWriter.Close()
            End If

            Try
                ' The plain XML file is deleted after failures as well, so it does not stay in the
                ' temp folder.
                If Not String.IsNullOrEmpty(sTempFile) Then File.Delete(sTempFile)
            Catch ex As Exception
            End Try

            If oXPTrace2.RADebugFlag(XPtraceSysDebug.ExitFunction) Then oXPTrace2.Monitor("CreateXMLfile", bres.ToString)

            Return bres
        End Function

        Private Function Datumszusatz() As String
            ' Two-digit year, month, day, 24-hour hour, minutes and seconds. Two messages written
            ' within the same second get the same name.
            Return Now.ToString("yyMMddHHmmss")
        End Function

    End Class
#End Region
End Class
