' Wraps one of several mail components behind IEMail and chooses which one when the object is
' constructed. The constructor runs CheckMailKomponente. It overlays the requested mode with the
' user's RAMAIN.ini setting, then walks a fallback chain of CheckClient_* probes. Each probe
' either creates _MailKomponente and ends the search, or switches _iModus to a mode not yet tried.
' In EBRIEF mode no component exists at first: recipients, attachments, importance and logon data
' wait in fields until GetMailKomponente replays them after Logon. The send methods need a
' successful Logon, report and rethrow errors, and afterwards delete attachment files marked with
' a leading "-" unless the mode is EBRIEF.
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports talrevik.central.Assemblies

Public Class EMail
    Implements IEMail
    Implements IDisposable

    Public Enum MAIL_KOMPONENTE
        NONE = 0
        AUTO_DETECT = 1
        OUTLOOK = 2
        MAPI = 3
        EBRIEF = 4
        TOBIT = 5
        ' The mail component the E-Versand program (028 Send.EMail) names as the trigger of a mail.
        EMail_VERSAND = 6
        ' CDO (Collaboration Data Objects) sends through MAPI.
        CDO = MAPI
    End Enum

    ''' <summary>
    ''' Result codes of SendMailDirect (0 = sent, as the mail components return it).
    ''' </summary>
    Public Enum ERR_EMAIL
        neo_nE_Success = 0
    End Enum

    ''' <summary>
    ''' Current mode; CheckMailKomponente rewrites it while probing, so after construction it holds
    ''' the outcome (NONE when nothing was found) rather than the constructor argument.
    ''' </summary>
    Private _iModus As MAIL_KOMPONENTE = MAIL_KOMPONENTE.AUTO_DETECT
    ''' <summary>
    ''' The concrete component every IEMail call is forwarded to; Nothing until a probe creates it,
    ''' or, in EBRIEF mode, until GetMailKomponente builds it after Logon.
    ''' </summary>
    Private _MailKomponente As IEMail = Nothing

    Private Const ERR_KEINE_MAILKOMPONENTE = "Keine verfügbare Mailkomponente"
    Private Const ERR_MAILKOMPONENTE_NICHT_ANGEMELDET = "Nicht angemeldet"
    Private Const ERR_MAILKOMPONENTE_KANN_NICHT_ANGEMELDET_WERDEN = "Kann nicht angemeldet werden"

    ''' <summary>
    ''' VB string literals have no escapes, so the probes replace the literal "\n" with
    ''' Environment.NewLine before showing this text; {0} takes the component's display name.
    ''' </summary>
    Private Const MsgRetry = "Ihre Nachricht konnte per {0} nicht versandt werden.\nWenn sie wollen, dass versucht wird die Nachricht über andere Wege zu versenden dann wählen Sie [Ignorieren]."

    ''' <summary>
    ''' Stored locally; only the EBRIEF component built in GetMailKomponente receives this flag.
    ''' </summary>
    Private _DeleteAttachments As Boolean = False
    ''' <summary>
    ''' Holds every added attachment name as given, including the "-" deletion marker, so the send
    ''' methods can delete marked files afterwards and GetMailKomponente can replay the list.
    ''' </summary>
    Private _Attachments As New List(Of String)
    ''' <summary>
    ''' This list and the two below buffer recipients only while no component exists;
    ''' GetMailKomponente replays them in the order BCC, CC, To.
    ''' </summary>
    Private _ReceipientsTo As New List(Of String)
    Private _ReceipientsCC As New List(Of String)
    Private _ReceipientsBCC As New List(Of String)
    Private _Importance As Importance = Importance.Normal
    ''' <summary>
    ''' Set by Logon from its result; SendMailDirect and SendMailPopup refuse to send while it is
    ''' False, and GetMailKomponente builds the EBRIEF component only when it is True.
    ''' </summary>
    Private _Logon As Boolean
    ''' <summary>
    ''' Window handle and credentials kept from a Logon made before a component existed, so
    ''' GetMailKomponente can log the late-built component on with them.
    ''' </summary>
    Private _hwnd As IntPtr = IntPtr.Zero
    Private _password As String = String.Empty
    Private _user As String = String.Empty
    ''' <summary>
    ''' Applied only when the component is exactly RAEBriefNoDialog, just before SendMailDirect
    ''' sends.
    ''' </summary>
    Private _From As String = Nothing

    Public Property OptBodyAfterSignature As Boolean Implements IEMail.OptBodyAfterSignature
        Get
            ' The lazy build succeeds only in EBRIEF mode after Logon; in every other case
            ' GetMailKomponente throws, so this getter and the members below fail with an
            ' exception instead of returning a default.
            If _MailKomponente Is Nothing Then
                GetMailKomponente(False)
            End If
            Return _MailKomponente.OptBodyAfterSignature
        End Get
        Set(value As Boolean)
            If _MailKomponente Is Nothing Then
                GetMailKomponente(False)
            End If
            _MailKomponente.OptBodyAfterSignature = value
        End Set
    End Property

    Public Property OptForcePlainTextBodyToHtml As Boolean Implements IEMail.OptForcePlainTextBodyToHtml
        Get
            If _MailKomponente Is Nothing Then
                GetMailKomponente(False)
            End If
            Return _MailKomponente.OptForcePlainTextBodyToHtml
        End Get
        Set(value As Boolean)
            If _MailKomponente Is Nothing Then
                GetMailKomponente(False)
            End If

            _MailKomponente.OptForcePlainTextBodyToHtml = value
        End Set
    End Property

    ''' <summary>
    '''  sollten die Modifizierungsmöglichkeiten über die Eigenschaftenklasse nicht ausreichen,
    '''  kann über diese Schnittstelle auf die verwendete Mailkomponente zugegriffen werden.
    '''  Jedoch werden Sie Typumwandlungen vornehmen müssen, bevor Sie auf die Eigenschaften und Methoden
    '''  zugreifen können!
    ''' </summary>
    Public ReadOnly Property Mailkomponente As Object Implements IEMail.Mailkomponente
        Get
            ' Gives callers the wrapped component itself so they can cast it; in EBRIEF mode this
            ' forces it to be built, which needs a prior Logon.
            If _MailKomponente Is Nothing Then
                GetMailKomponente(False)
            End If

            Return _MailKomponente
        End Get
    End Property

    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            If _MailKomponente Is Nothing Then
                GetMailKomponente(False)
            End If
            Return _MailKomponente.SupportHtmlBody
        End Get
    End Property

    Public Sub AddAttachment(strAttachmentFileName As String) Implements IEMail.AddAttachment
        ' Recorded before forwarding so deletion after sending works even when the component
        ' already exists.
        _Attachments.Add(strAttachmentFileName)
        If _MailKomponente IsNot Nothing Then
            ' Kennzeichnung, dass der Anhang gelöscht werden soll
            ' bei Modus e.Brief nicht mit übergeben
            If (_iModus <> MAIL_KOMPONENTE.EBRIEF) AndAlso (strAttachmentFileName.StartsWith("-")) Then
                _MailKomponente.AddAttachment(strAttachmentFileName.Substring(1))
            Else
                _MailKomponente.AddAttachment(strAttachmentFileName)
            End If
        End If
    End Sub

    Public Function AddRecipientBCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC
        ' With no component the address is buffered and False is returned, so False here does not
        ' mean the address was rejected.
        Dim bRet As Boolean = False
        If _MailKomponente IsNot Nothing Then
            bRet = _MailKomponente.AddRecipientBCC(EMailAddress)
        Else
            _ReceipientsBCC.Add(EMailAddress)
        End If

        Return bRet
    End Function

    Public Function AddRecipientCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC
        Dim bRet As Boolean = False
        If _MailKomponente IsNot Nothing Then
            bRet = _MailKomponente.AddRecipientCC(EMailAddress)
        Else
            _ReceipientsCC.Add(EMailAddress)
        End If

        Return bRet
    End Function

    Public Function AddRecipientTo(EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        Dim bRet As Boolean = False
        If _MailKomponente IsNot Nothing Then
            bRet = _MailKomponente.AddRecipientTo(EMailAddress)
        Else
            _ReceipientsTo.Add(EMailAddress)
        End If

        Return bRet
    End Function


    Public Sub Logoff() Implements IEMail.Logoff
        ' With a component the logoff is forwarded and _Logon keeps its value; without one only
        ' the flag is cleared.
        If _MailKomponente IsNot Nothing Then
            _MailKomponente.Logoff()
        Else
            _Logon = False
        End If
    End Sub

    Public Function Logon(hwnd As IntPtr, Optional sUser As String = Nothing, Optional sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        Dim bRet As Boolean

        ' A component created during detection is logged on at once, and its answer becomes
        ' _Logon.
        If (_MailKomponente IsNot Nothing) Then
            If clsDebug.RADebugFlag Then clsDebug.Monitor("EMail.Logon", "Mailkomponente da")
            bRet = _MailKomponente.Logon(hwnd, sUser, sPassword)
        Else
            ' No component yet (EBRIEF mode): report success and keep hwnd, user and password for
            ' GetMailKomponente, which performs the real logon.
            bRet = True

            _hwnd = hwnd
            _user = sUser
            _password = sPassword
        End If

        _Logon = bRet
        Return bRet
    End Function

    Public Function SendMailDirect(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailDirect
        Dim iRet As Integer
        Try
            iRet = 0
            ' Does nothing when a component exists; otherwise builds the EBRIEF component or
            ' throws, and the Catch below reports that error.
            GetMailKomponente(False)

            If _MailKomponente IsNot Nothing Then
                ' Compares exact types, so a subclass of RAEBriefNoDialog would not receive the
                ' sender address.
                If _MailKomponente.GetType Is GetType(RAEBriefNoDialog) Then
                    Dim email As RAEBriefNoDialog = CType(_MailKomponente, RAEBriefNoDialog)
                    email.From = _From
                End If

                If _Logon Then
                    ' The component's code is returned unchanged; ERR_EMAIL.neo_nE_Success (0)
                    ' means sent.
                    iRet = _MailKomponente.SendMailDirect(strSubject, strBody)
                Else
                    Throw New Exception(ERR_MAILKOMPONENTE_NICHT_ANGEMELDET)
                End If
            Else
                Throw New Exception(ERR_KEINE_MAILKOMPONENTE)
            End If
            Return iRet

        Catch ex As Exception
            ' Shows the error to the user and then rethrows it, so callers still see the
            ' exception.
            Helper.ErrorMessage(ex, True)
            Throw

        Finally
            ' Dateien am Ziellaufwerk, welche durch die Kennung in der Liste markiert sind löschen
            If _iModus <> MAIL_KOMPONENTE.eBRIEF Then
                For Each item As String In _Attachments
                    If item.StartsWith("-") Then General.FileSystem.KillFile(item.Substring(1), False)
                Next
            End If
        End Try
    End Function

    Public Function SendMailPopup(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailPopup
        Try
            ' Unlike SendMailDirect, it always returns 0 on success and ignores whatever the
            ' component's SendMailPopup reports.
            GetMailKomponente(True)

            If _MailKomponente IsNot Nothing Then
                If _Logon Then
                    _MailKomponente.SendMailPopup(strSubject, strBody)
                Else
                    Throw New Exception(ERR_MAILKOMPONENTE_NICHT_ANGEMELDET)
                End If

            Else
                Throw New Exception(ERR_KEINE_MAILKOMPONENTE)
            End If

            Return 0
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Throw

        Finally
            ' Dateien am Ziellaufwerk, welche durch die Kennung in der Liste markiert sind löschen
            If _iModus <> MAIL_KOMPONENTE.eBRIEF Then
                For Each item As String In _Attachments
                    If item.StartsWith("-") Then General.FileSystem.KillFile(item.Substring(1), False)
                Next
            End If
        End Try
    End Function

    Public Sub Reset() Implements IEMail.Reset
        ' Does not build a component; with none it throws instead of clearing the buffered lists.
        If _MailKomponente IsNot Nothing Then
            _MailKomponente.Reset()
        Else
            Throw New Exception(ERR_KEINE_MAILKOMPONENTE)
        End If

    End Sub

    Public Property Importance As Importance Implements IEMail.Importance
        Get
            ' Buffered in _Importance until a component exists; GetMailKomponente copies it into
            ' the EBRIEF component.
            If _MailKomponente Is Nothing Then
                Return _Importance
            Else
                Return _MailKomponente.Importance
            End If
        End Get
        Set(value As Importance)
            If _MailKomponente Is Nothing Then
                _Importance = value
            Else
                _MailKomponente.Importance = value
            End If
        End Set
    End Property

    Public ReadOnly Property MailModus As MAIL_KOMPONENTE
        Get
            ' After construction this is the mode detection settled on; EBRIEF can be reported
            ' here even though no component exists yet.
            Return _iModus
        End Get
    End Property

    Public Property Absender As String
        Get
            Return _From
        End Get
        Set(value As String)
            _From = value
        End Set
    End Property

    Sub New()
        ' Mail-Client ermitteln
        _iModus = MAIL_KOMPONENTE.AUTO_DETECT
        ' Detection runs inside the constructor, so building this object can show message boxes
        ' and can throw.
        CheckMailKomponente()
    End Sub

    Sub New(Modus As MAIL_KOMPONENTE)
        ' Mail-Client ermitteln
        _iModus = Modus
        CheckMailKomponente()
    End Sub

    Shared Function TestRMXRunning() As Boolean
        TestRMXRunning = False
        ' Auf Fehler weitermachen
        On Error Resume Next

        ' True when the environment variable "rmx" equals "true" in any letter case, or entry 283
        ' of RADat contains "RMX"; Or evaluates both operands.
        If LCase(Environ("rmx")) = "true" Or InStr(RARuntime.Instance.RADat(283), "RMX") > 0 Then
            TestRMXRunning = True
        End If
    End Function

    ' Überprüfen, ob Mailkomponente
    Private Function CheckClient_AutoDetect() As Boolean?
        ' The result is kept by CheckMailKomponente and handed to CheckClient_TOBIT as
        ' TobitIsDefault, so the TOBIT default-client check is not repeated.
        Dim IsTOBIT As Boolean = False

        With RARuntime.Instance
            ' EBRIEF is chosen only when RARMXStatus has InitOK, RADat(288) lacks "B" and
            ' RAlHwnd32ra is true; all other cases take the Windows default mail client, with
            ' OUTLOOK when none is registered.
            If .RARMXStatus.HasFlag(RARMXStatus.InitOK) AndAlso (Not .RADat(288).Contains("B")) Then
                If RARuntime.Instance.RAlHwnd32ra Then
                    ' Wir haben einen RAIN-Client, also Ebrief verwenden.
                    _iModus = MAIL_KOMPONENTE.EBRIEF
                Else
                    ' wir haben ein Clientsetup
                    ' und sind kein MK, mithin keine Rain und kein Mailclient
                    ' der Default Mailclient kann nur Outlook sein
                    Dim rc As MAIL_KOMPONENTE = checkWindowsDefaultMailClient()
                    If rc <> MAIL_KOMPONENTE.NONE Then
                        _iModus = rc
                    Else
                        _iModus = MAIL_KOMPONENTE.OUTLOOK
                    End If
                End If
            Else
                Dim rc As MAIL_KOMPONENTE = checkWindowsDefaultMailClient()
                If rc <> MAIL_KOMPONENTE.NONE Then
                    _iModus = rc
                Else
                    _iModus = MAIL_KOMPONENTE.OUTLOOK
                End If
                ' Sind wir ein Client, so ist der Default Mailclient Outlook
                ' hier frägt die Toolbar nach, da Mailclient nicht Outlook ist
            End If

            ' checkWindowsDefaultMailClient yields only NONE, MAPI or OUTLOOK, so the mode chosen
            ' here is EBRIEF, MAPI or OUTLOOK.
            IsTOBIT = (_iModus = MAIL_KOMPONENTE.TOBIT)
        End With

        Return IsTOBIT
    End Function

    Private Function checkWindowsDefaultMailClient() As MAIL_KOMPONENTE
        Dim cc As String = String.Empty
        Dim rc As MAIL_KOMPONENTE = MAIL_KOMPONENTE.NONE
        With New RAclsRegistry
            .Company = "Clients"
            .ProductName = "Mail"
            ' User-level information is queried first; machine-level information is consulted only
            ' when that comes back empty.
            .QueryUserInformationString(String.Empty, String.Empty, cc)
            If String.IsNullOrEmpty(cc) Then .QueryMachineInformationString(String.Empty, String.Empty, cc)
        End With
        ' Example: "Microsoft Outlook" lowercases to contain "outlook" and gives OUTLOOK; a value
        ' containing "tobit" is tested first and gives MAPI; any other non-empty value also gives
        ' MAPI; empty gives NONE.
        If Not String.IsNullOrEmpty(cc) Then
            If clsDebug.RADebugFlag() Then clsDebug.Monitor("checkWindowsDefaultMailClient", "Wert = " & cc)
            cc = cc.ToLower
            If cc.Contains("tobit") Then
                clsDebug.Monitor("checkDefaultMailClient", "Tobit erkannt! MAPI wird verwendet")
                rc = MAIL_KOMPONENTE.MAPI
            ElseIf cc.ToLower.Contains("outlook") Then
                rc = MAIL_KOMPONENTE.OUTLOOK
            Else
                rc = MAIL_KOMPONENTE.MAPI
            End If

        End If
        Return rc
    End Function

    ' Überprüfen, ob Outlook als Mailkomponente installiert ist
    Private Function CheckClient_Outlook(ByVal checked_MAPI As Boolean, ByVal checked_EBrief As Boolean, ByRef executable As String, ByRef version As String, iModusOrg As MAIL_KOMPONENTE) As Boolean
        ' Outlook ist nicht installiert..
        Do While RMEnvironment.MSOffice.IsApplicationInstalled(RMEnvironment.MSOffice.Applications.MSOutlook, executable, version)
            ' The loop repeats only when the user chooses Retry, which re-checks that Outlook is
            ' installed before trying again.
            Try
                If _MailKomponente Is Nothing Then
                    ' Version ermitteln
                    If iModusOrg = MAIL_KOMPONENTE.OUTLOOK Or iModusOrg = MAIL_KOMPONENTE.AUTO_DETECT Then
                        ' Test mit Aufruf aus OUT.DLL
                        If clsDebug.RADebugFlag Then clsDebug.Monitor("CheckClient_Outlook", "Outlook extern")
                        _MailKomponente = New EMailOutlookEx
                        If _MailKomponente.Mailkomponente Is Nothing Then
                            _MailKomponente = Nothing
                            If clsDebug.RADebugFlag Then clsDebug.Monitor("CheckClient", "Outlook extern failed")
                        End If
                    End If

                    If _MailKomponente Is Nothing Then
                        If clsDebug.RADebugFlag Then clsDebug.Monitor("CheckClient_Outlook", "Instanz Outlook")
                        _MailKomponente = New EMailOutlook
                    End If

                    ' True ends the search loop in CheckMailKomponente with a component in place.
                    Return True
                End If

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                ' The Abort/Retry/Ignore dialog appears only when Outlook was explicitly
                ' requested; Retry is the default button. Abort returns True with mode NONE,
                ' ending detection with no component, and Ignore falls through to the next mode.
                If iModusOrg = MAIL_KOMPONENTE.OUTLOOK Then
                    Select Case RARuntime.Instance.RAMsgBoxEx(String.Format(MsgRetry, "Microsoft Outlook").Replace("\n", Environment.NewLine), MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.DefaultButton2, "Nachricht versenden", "", 0)
                        Case MsgBoxResult.Abort
                            _iModus = MAIL_KOMPONENTE.NONE
                            If clsDebug.RADebugFlag Then
                                clsDebug.Monitor("CheckClient_Outlook", "kein Client")
                            End If
                            Return True
                        Case MsgBoxResult.Ignore
                            Exit Do
                    End Select
                Else
                    Exit Do
                End If
            End Try
        Loop

        ' Kein Treffer aufgetreten?
        If Not checked_MAPI Then
            _iModus = MAIL_KOMPONENTE.MAPI
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_Outlook", "MAPI-Modus versuchen")
            End If
        ElseIf Not checked_EBrief Then
            _iModus = MAIL_KOMPONENTE.EBRIEF
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_Outlook", "EBrief-Modus versuchen")
            End If
        Else
            _iModus = MAIL_KOMPONENTE.NONE
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_Outlook", "kein Client")
            End If
        End If

        Return False
    End Function

    Private Function CheckClient_MAPI(ByVal checked_Outlook As Boolean, ByVal checked_EBrief As Boolean, iModusOrg As MAIL_KOMPONENTE) As Boolean
        ' Mapi versuchen
        Do
            Try
                If _MailKomponente Is Nothing Then
                    ' Constructing EMailMAPI is the whole test; an exception from its constructor
                    ' is the only failure path.
                    _MailKomponente = New EMailMAPI

                    Return True
                End If

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                ' Same dialog handling as for Outlook, shown only when MAPI was explicitly
                ' requested.
                If iModusOrg = MAIL_KOMPONENTE.MAPI Then
                    Select Case RARuntime.Instance.RAMsgBoxEx(String.Format(MsgRetry, "MAPI").Replace("\n", Environment.NewLine), MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.DefaultButton2, "Nachricht versenden", "", 0)
                        Case MsgBoxResult.Abort
                            _iModus = MAIL_KOMPONENTE.NONE
                            If clsDebug.RADebugFlag Then
                                clsDebug.Monitor("CheckClient_MAPI", "kein Client")
                            End If
                            Return True
                        Case MsgBoxResult.Ignore
                            Exit Do
                    End Select
                Else
                    Exit Do
                End If
            End Try
        Loop

        ' Kein Treffer aufgetreten?
        If Not checked_Outlook Then
            _iModus = MAIL_KOMPONENTE.OUTLOOK
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_MAPI", "Outlook versuchen")
            End If
        ElseIf Not checked_EBrief Then
            _iModus = MAIL_KOMPONENTE.EBRIEF
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_MAPI", "EBrief versuchen")
            End If
        Else
            _iModus = MAIL_KOMPONENTE.NONE
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_MAPI", "kein Client")
            End If
        End If

        Return False

    End Function

    Private Function CheckClient_EBrief(ByVal checked_MAPI As Boolean, ByVal checked_Outlook As Boolean, iModusOrg As MAIL_KOMPONENTE) As Boolean
        Do
            Try
                ' Detection never keeps a component for EBRIEF; GetMailKomponente builds it after
                ' Logon.
                _MailKomponente = Nothing

                ' Returning True ends the search with _iModus still EBRIEF, which
                ' CheckMailKomponente then keeps even though no component exists.
                If RARuntime.Instance.RADat(283).Contains("MK367") Then
                    Return True
                End If

                ' The instance serves only as a probe: a constructor exception takes the Catch
                ' path below.
                Dim ebrief As New RAEBriefNoDialog
                If RARuntime.Instance.RAlHwnd32ra Then
                    Return True
                End If

            Catch ex As Exception
                Helper.ErrorMessage(ex, True)

                If iModusOrg = MAIL_KOMPONENTE.EBRIEF Then
                    Select Case RARuntime.Instance.RAMsgBoxEx(String.Format(MsgRetry, E_Brief.Title).Replace("\n", Environment.NewLine), MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.DefaultButton2, "Nachricht versenden", "", 0)
                        Case MsgBoxResult.Abort
                            _iModus = MAIL_KOMPONENTE.NONE
                            If clsDebug.RADebugFlag Then clsDebug.Monitor("CheckClient_EBrief", "kein Client")
                            Return True
                        Case MsgBoxResult.Ignore
                            Exit Do
                    End Select
                Else
                    Exit Do
                End If
            End Try
        Loop

        ' Fallback from EBRIEF tries OUTLOOK, then MAPI, then NONE; this path ends with the
        ' function's default return value False, so the search continues.
        If Not checked_Outlook Then
            _iModus = MAIL_KOMPONENTE.OUTLOOK
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_EBrief", "Outlook versuchen")
            End If
        ElseIf Not checked_MAPI Then
            _iModus = MAIL_KOMPONENTE.MAPI
            If clsDebug.RADebugFlag Then
                clsDebug.Monitor("CheckClient_EBrief", "MAPI versuchen")
            End If
        Else
            _iModus = MAIL_KOMPONENTE.NONE
            If clsDebug.RADebugFlag Then clsDebug.Monitor("CheckClient_EBrief", "kein Client")
        End If
    End Function

    Private Function CheckClient_TOBIT(ByVal checked_MAPI As Boolean, ByVal checked_EBrief As Boolean, ByRef TobitIsDefault As Boolean?, iModusOrg As MAIL_KOMPONENTE) As Boolean
        ' The ByRef cache is filled on first use so later calls reuse the answer.
        If Not TobitIsDefault.HasValue Then
            TobitIsDefault = EMailTOBIT.IsTobitStandardEMailClient()
        End If

        ' When TOBIT is not the standard client, the component is not attempted and the search
        ' falls straight through to the next mode.
        If TobitIsDefault Then
            Do
                Try
                    If _MailKomponente Is Nothing Then
                        _MailKomponente = New EMailTOBIT
                        Return True
                    End If
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    If iModusOrg = MAIL_KOMPONENTE.TOBIT Then
                        Select Case RARuntime.Instance.RAMsgBoxEx(String.Format(MsgRetry, "TOBIT").Replace("\n", Environment.NewLine), MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.DefaultButton2, "Nachricht versenden", "", 0)
                            Case MsgBoxResult.Abort
                                _iModus = MAIL_KOMPONENTE.NONE
                                Return True
                            Case MsgBoxResult.Ignore
                                Exit Do
                        End Select
                    Else
                        Exit Do
                    End If
                End Try
            Loop
        End If

        ' Kein Treffer aufgetreten?
        If Not checked_MAPI Then
            _iModus = MAIL_KOMPONENTE.OUTLOOK
        ElseIf Not checked_MAPI Then
            _iModus = MAIL_KOMPONENTE.MAPI
        ElseIf Not checked_EBrief Then
            _iModus = MAIL_KOMPONENTE.EBRIEF
        Else
            _iModus = MAIL_KOMPONENTE.NONE
        End If
    End Function

    Private Sub CheckMailKomponente()
        If Help.clsDebug.RADebugFlag(XPtraceSysDebug.TnRoutines) Then Help.clsDebug.Monitor("CheckMailKomponente", [Enum].GetName(GetType(MAIL_KOMPONENTE), _iModus))

        Try
            ' Mailkomponente ermitteln
            Dim cloutlook As Boolean = False
            ' The checked flags are set before each probe runs, so fallbacks pick only untried
            ' modes and the loop stops once every path ends in NONE or a probe returns True.
            Dim checked_eBrief As Boolean = False
            Dim checked_MAPI As Boolean = False
            Dim executable As String = String.Empty
            Dim version As String = String.Empty
            Dim IsTOBIT As Boolean?

            ' The requested mode is kept so the probes know whether to offer the retry dialog, and
            ' for the Outlook warning below.
            Dim iModusOrg As MAIL_KOMPONENTE = _iModus

            ' The EMailClient entry from the user's RAMAIN.ini (e.g. pool
            ' path\benutzer\12\RAMAIN.ini for user 12) replaces the requested mode; the current
            ' mode is passed along with the lookup.
            _iModus = RAGetProfileIntegerIntern("Allgemein", "EMailClient", _iModus, IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "benutzer\" & RARuntime.Instance.RABenutzer.lNummer.ToString & "\RAMAIN.ini"))

            Dim abort As Boolean = False
            ' Example: OUTLOOK when Outlook is not installed becomes MAPI; if EMailMAPI throws and
            ' MAPI was not requested, the mode becomes EBRIEF, and CheckClient_EBrief may end the
            ' search there.
            Do While Not (_iModus = MAIL_KOMPONENTE.NONE Or abort)
                Select Case _iModus
                    Case = MAIL_KOMPONENTE.AUTO_DETECT
                        If Help.clsDebug.RADebugFlag Then Help.clsDebug.Monitor("CheckMailKomponente", "AUTO_DETECT?")
                        IsTOBIT = CheckClient_AutoDetect()

                    Case MAIL_KOMPONENTE.OUTLOOK
                        cloutlook = True
                        If Help.clsDebug.RADebugFlag Then Help.clsDebug.Monitor("CheckMailKomponente", "OUTLOOK?")
                        abort = CheckClient_Outlook(checked_MAPI, checked_eBrief, executable, version, iModusOrg)

                    Case MAIL_KOMPONENTE.MAPI
                        checked_MAPI = True
                        If Help.clsDebug.RADebugFlag Then Help.clsDebug.Monitor("CheckMailKomponente", "MAPI?")
                        abort = CheckClient_MAPI(cloutlook, checked_eBrief, iModusOrg)

                    Case MAIL_KOMPONENTE.EBRIEF
                        checked_eBrief = True
                        If Help.clsDebug.RADebugFlag Then Help.clsDebug.Monitor("CheckMailKomponente", "EBRIEF?")
                        abort = CheckClient_EBrief(checked_MAPI, cloutlook, iModusOrg)

                    Case MAIL_KOMPONENTE.TOBIT
                        If Help.clsDebug.RADebugFlag Then Help.clsDebug.Monitor("CheckMailKomponente", "TOBIT?")
                        abort = CheckClient_TOBIT(checked_MAPI, checked_eBrief, IsTOBIT, iModusOrg)
                End Select

            Loop

            If _MailKomponente Is Nothing Then
                ' The warning appears only for an explicit OUTLOOK request when the installation
                ' check reported a version above 11.
                If iModusOrg = MAIL_KOMPONENTE.OUTLOOK AndAlso version.RAToInteger(0) > 11 Then
                    RARuntime.Instance.RAMsgBoxEx("Da MS-Outlook nicht gestartet ist, kann Ihre E-Mail nicht versandt werden.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Bitte MS-Outlook starten", "", 0)
                End If
                ' EBRIEF survives without a component so GetMailKomponente can build it after
                ' Logon; any other mode without a component becomes NONE.
                If _iModus <> MAIL_KOMPONENTE.EBRIEF Then _iModus = MAIL_KOMPONENTE.NONE
            End If

        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            ' Reported and rethrown, so the constructor fails.
            Throw

        Finally
            If Help.clsDebug.RADebugFlag(XPtraceSysDebug.TnQuerys) Then Help.clsDebug.Monitor("CheckMailKomponente", [Enum].GetName(GetType(MAIL_KOMPONENTE), _iModus))
        End Try

    End Sub

    Private Sub GetMailKomponente(WithDialog As Boolean)
        If _MailKomponente Is Nothing Then
            ' Only EBRIEF components are built lazily; in any other mode a missing component means
            ' detection found nothing, and this throws.
            If _iModus = MAIL_KOMPONENTE.EBRIEF Then
                If _Logon Then
                    _MailKomponente = New RAEBriefNoDialog("OUT.DLL")

                    ' Buffered items are replayed as given, so attachments keep their "-" marker,
                    ' which EBRIEF components accept.
                    For Each item In _Attachments
                        _MailKomponente.AddAttachment(item)
                    Next

                    For Each item In _ReceipientsBCC
                        _MailKomponente.AddRecipientBCC(item)
                    Next

                    For Each item In _ReceipientsCC
                        _MailKomponente.AddRecipientCC(item)
                    Next

                    For Each item In _ReceipientsTo
                        _MailKomponente.AddRecipientTo(item)
                    Next

                    _MailKomponente.Importance = _Importance
                    _MailKomponente.DeleteAttachments = _DeleteAttachments

                    ' Logs the new component on with the window handle and credentials stored by
                    ' the earlier Logon; a refusal throws rather than leaving an unusable
                    ' component behind.
                    If _Logon AndAlso _MailKomponente.Logon(_hwnd, _user, _password) = False Then
                        Throw New Exception(ERR_MAILKOMPONENTE_KANN_NICHT_ANGEMELDET_WERDEN)
                    End If
                Else
                    Throw New Exception(ERR_MAILKOMPONENTE_NICHT_ANGEMELDET)
                End If
            Else
                Throw New Exception(ERR_KEINE_MAILKOMPONENTE)
            End If
        End If
    End Sub

    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
        Get
            Return _DeleteAttachments
        End Get
        Set(value As Boolean)
            _DeleteAttachments = value
        End Set
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Disposes the wrapped component only on an explicit Dispose; the flag then stops a second
        ' call from disposing it again.
        If Not Me.disposedValue Then
            If disposing Then
                If _MailKomponente IsNot Nothing Then _MailKomponente.Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose, IEMail.Dispose
        Dispose(True)
        ' Finalization is suppressed because Dispose has already released the wrapped component.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
