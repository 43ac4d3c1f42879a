''' <summary>
''' Sends letters through an external COM component that the nested wrapper reaches late-bound under
''' the names RAEPostWrap and clsRAEBrief, and presents that component as an IEMail mail component.
''' Nearly every public property reads and writes a named property on that COM object, so the
''' message state lives there. Only the To recipients and two option flags are held in this class. A
''' caller adds recipients and attachments, then calls SendMailPopup or SendMailDirect, which write
''' the body, subject and joined recipients onto the object and invoke its Send method. Logon only
''' asks the component whether it is installed, and Dispose releases the wrapper.
''' </summary>
Public Class RAEBrief
    Implements IEMail
    Implements IDisposable

    ''' <summary>
    ''' Formated "clsRAEBrief" as Late Bound Object
    ''' </summary>
    ''' <remarks>
    ''' Format Filename: RaEObjekt_GKZ_custom_aktenNr_EmpfaengerIDnr
    ''' </remarks>
    Private Class clsRAEBriefWrapper
        Inherits COMReflection

        ''' <summary>
        ''' The base constructor receives the component and class names, and every member below
        ''' forwards to the resulting object by passing a member name as a string.
        ''' </summary>
        Public Sub New()
            MyBase.New("RAEPostWrap", "clsRAEBrief")
        End Sub

        ''' <summary>
        ''' The quoted string, not the VB property name, decides which COM member is reached. Here
        ''' the VB name differs in case from the string, so renaming the VB property does not change
        ''' which member is hit, but editing the string does.
        ''' </summary>
        Public Property sAufrufendeProgrammfunktion As String
            Get
                ' String properties use the base PropertyValue getter and setter keyed by the
                ' member name.
                Return MyBase.PropertyValue("sAufrufendeProgrammFunktion")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sAufrufendeProgrammFunktion") = value
            End Set
        End Property
        Public Property sRaEpostGerichtsAktenNr As String
            Get
                Return MyBase.PropertyValue("sRaEpostGerichtsAktenNr")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEpostGerichtsAktenNr") = value
            End Set
        End Property
        Public Property sRaEpostAbsenderAktenNr As String
            Get
                Return MyBase.PropertyValue("sRaEpostAbsenderAktenNr")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEpostAbsenderAktenNr") = value
            End Set
        End Property
        Public Property sRaEPostEmpfaengerNummer As String
            Get
                Return MyBase.PropertyValue("sRaEPostEmpfaengerNummer")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEPostEmpfaengerNummer") = value
            End Set
        End Property
        Public Property sRaEpostEmpfaengerAktenNr As String
            Get
                Return MyBase.PropertyValue("sRaEpostEmpfaengerAktenNr")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEpostEmpfaengerAktenNr") = value
            End Set
        End Property
        Public Property sRaEpostBetreff As String
            Get
                Return MyBase.PropertyValue("sRaEpostBetreff")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEpostBetreff") = value
            End Set
        End Property

        ''' <summary>
        ''' Boolean members go through the base PropertyValueBoolean accessor instead of
        ''' PropertyValue, so the conversion to Boolean happens in that one helper.
        ''' </summary>
        Public Property bEmailDeaktivieren As Boolean
            Get
                Return Me.PropertyValueBoolean("bEmailDeaktivieren")
            End Get
            Set(value As Boolean)
                Me.PropertyValueBoolean("bEmailDeaktivieren") = value
            End Set
        End Property

        Public Property bERVSignaturmappe As Boolean
            Get
                Return Me.PropertyValueBoolean("bERVSignaturmappe")
            End Get
            Set(value As Boolean)
                Me.PropertyValueBoolean("bERVSignaturmappe") = value
            End Set
        End Property
        Public Property bSignaturhaken As Boolean
            Get
                Return Me.PropertyValueBoolean("bSignaturhaken")
            End Get
            Set(value As Boolean)
                Me.PropertyValueBoolean("bSignaturhaken") = value
            End Set
        End Property
        Public Property bWartenBeiSend As Boolean
            Get
                Return Me.PropertyValueBoolean("bWartenBeiSend")
            End Get
            Set(value As Boolean)
                Me.PropertyValueBoolean("bWartenBeiSend") = value
            End Set
        End Property

        ''' <summary>
        ''' Address numbers use PropertyValueInteger in the same way, which keeps the Integer typing
        ''' at the boundary.
        ''' </summary>
        Public Property lAbsenderAdressNr As Integer
            Get
                Return Me.PropertyValueInteger("lAbsenderAdressNr")
            End Get
            Set(value As Integer)
                Me.PropertyValueInteger("lAbsenderAdressNr") = value
            End Set
        End Property
        Public Property lEmpfaengerAdressNr As Integer
            Get
                Return Me.PropertyValueInteger("lEmpfaengerAdressNr")
            End Get
            Set(value As Integer)
                Me.PropertyValueInteger("lEmpfaengerAdressNr") = value
            End Set
        End Property

        Public Property sDisableAutoSubject As String
            Get
                Return MyBase.PropertyValue("sDisableAutoSubject")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sDisableAutoSubject") = value
            End Set
        End Property
        Public Property sErweiterteStellvertreterKonstanten As String
            Get
                Return MyBase.PropertyValue("sErweiterteStellvertreterKonstanten")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sErweiterteStellvertreterKonstanten") = value
            End Set
        End Property
        Public Property sExtendedProxyArgs As String
            Get
                Return MyBase.PropertyValue("sExtendedProxyArgs")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sExtendedProxyArgs") = value
            End Set
        End Property
        Public Property sFinishedFile As String
            Get
                Return MyBase.PropertyValue("sFinishedFile")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sFinishedFile") = value
            End Set
        End Property
        Public Property sGKZ As String
            Get
                Return MyBase.PropertyValue("sGKZ")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sGKZ") = value
            End Set
        End Property
        Public Property sRaEpostEmpfaengerName As String
            Get
                Return MyBase.PropertyValue("sRaEpostEmpfaengerName")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEpostEmpfaengerName") = value
            End Set
        End Property
        Public Property sRaEpostRtf As String
            Get
                Return MyBase.PropertyValue("sRaEpostRtf")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEpostRtf") = value
            End Set
        End Property
        Public Property sRaEpostText As String
            Get
                Return MyBase.PropertyValue("sRaEpostText")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sRaEpostText") = value
            End Set
        End Property
        Public Property sAnsprechpartner As String
            Get
                Return MyBase.PropertyValue("sAnsprechpartner")
            End Get
            Set(value As String)
                MyBase.PropertyValue("sAnsprechpartner") = value
            End Set
        End Property


        ''' <summary>
        ''' This is a Sub, so any value the COM method returns is discarded. The component handles
        ''' the message itself instead of returning a result.
        ''' </summary>
        Public Sub IstDerRaEPostBriefInstalliert_Meldung()
            MyBase.ExecuteMethod("IstDerRaEPostBriefInstalliert_Meldung", Nothing)
        End Sub

        ''' <summary>
        ''' The COM member is addressed as "AddAtachment", and the string must match it exactly. The
        ''' Integer result goes unchanged to the outer two-argument AddAttachment.
        ''' </summary>
        Public Function AddAtachment(sFilename As String, sComment As String) As Integer
            Return MyBase.ExecuteMethod("AddAtachment", sFilename, sComment)
        End Function
        ''' <summary>
        ''' Takes no arguments and returns the component's Integer result, which RAEBrief.Send
        ''' passes on.
        ''' </summary>
        Public Overloads Function Send() As Integer
            Return MyBase.ExecuteMethod("Send", Nothing)
        End Function
        ''' <summary>
        ''' The late-bound result is returned as Boolean. Logon reports this value as its success
        ''' flag.
        ''' </summary>
        Public Function IstDerRaEPostBriefInstalliert() As Boolean
            Return MyBase.ExecuteMethod("IstDerRaEPostBriefInstalliert", Nothing)
        End Function

        Public Property bNichtZippen As Boolean
            Get
                Return MyBase.PropertyValue("bNichtZicken")
            End Get
            Set(value As Boolean)
                MyBase.PropertyValue("bNichtZicken") = value
            End Set
        End Property
        ''' <summary>
        ''' This one COM flag backs both DeleteAttachments and the obsolete bDeleteAttachments. The
        ''' dash-prefixed AddAttachment overload also sets it.
        ''' </summary>
        Public Property bDeleteAttachments As Boolean
            Get
                Return Me.PropertyValueBoolean("bDeleteAttachments")
            End Get
            Set(value As Boolean)
                Me.PropertyValueBoolean("bDeleteAttachments") = value
            End Set
        End Property

    End Class

    ' ReSharper disable once InconsistentNaming
    Private _clsRaEBrief As clsRAEBriefWrapper


    ''' <summary>
    ''' Writes the same COM flag as bDeleteAttachments, so setting either property changes what the
    ''' other reads.
    ''' </summary>
    Public Property DeleteAttachments As Boolean Implements IEMail.DeleteAttachments
        Get
            Return _clsRaEBrief.bDeleteAttachments
        End Get
        Set(value As Boolean)
            _clsRaEBrief.bDeleteAttachments = value
        End Set
    End Property

    ''' <summary>
    ''' Turns the COM Integer into Boolean. Any nonzero result, for example 1 or -1, gives True, and
    ''' 0 gives False.
    ''' </summary>
    Public Function AddAttachment(file As String, comment As String) As Boolean
        Return _clsRaEBrief.AddAtachment(file, comment) <> 0
    End Function

    Public Property bEmailDeaktivieren As Boolean
        Get
            Return _clsRaEBrief.bEmailDeaktivieren
        End Get
        Set(value As Boolean)
            _clsRaEBrief.bEmailDeaktivieren = value
        End Set
    End Property
    Public Property bERVSignaturmappe As Boolean
        Get
            Return _clsRaEBrief.bERVSignaturmappe
        End Get
        Set(value As Boolean)
            _clsRaEBrief.bERVSignaturmappe = value
        End Set
    End Property
    Public Property bNichtZippen As Boolean
        Get
            Return _clsRaEBrief.bNichtZippen
        End Get
        Set(value As Boolean)
            _clsRaEBrief.bNichtZippen = value
        End Set
    End Property
    Public Property bSignaturhaken As Boolean
        Get
            Return _clsRaEBrief.bSignaturhaken
        End Get
        Set(value As Boolean)
            _clsRaEBrief.bSignaturhaken = value
        End Set
    End Property
    Public Property bWartenBeiSend As Boolean
        Get
            Return _clsRaEBrief.bWartenBeiSend
        End Get
        Set(value As Boolean)
            _clsRaEBrief.bWartenBeiSend = value
        End Set
    End Property

    ''' <summary>
    ''' Asks the component whether it is installed. Logon relies on this check.
    ''' </summary>
    Public Function IstDerRaEPostBriefInstalliert() As Boolean
        Return _clsRaEBrief.IstDerRaEPostBriefInstalliert()
    End Function
    ''' <summary>
    ''' Lets the component report its installation state itself rather than returning a value to the
    ''' caller.
    ''' </summary>
    Public Sub IstDerRaEPostBriefInstalliert_Meldung()
        _clsRaEBrief.IstDerRaEPostBriefInstalliert_Meldung()
    End Sub


    Public Property lAbsenderAdressNr As Integer
        Get
            Return _clsRaEBrief.lAbsenderAdressNr
        End Get
        Set(value As Integer)
            _clsRaEBrief.lAbsenderAdressNr = value
        End Set
    End Property

    Public Property lEmpfaengerAdressNr As Integer
        Get
            Return _clsRaEBrief.lEmpfaengerAdressNr
        End Get
        Set(value As Integer)
            _clsRaEBrief.lEmpfaengerAdressNr = value
        End Set
    End Property

    Public Property sAufrufendeProgrammFunktion As String
        Get
            Return _clsRaEBrief.sAufrufendeProgrammfunktion
        End Get
        Set(value As String)
            _clsRaEBrief.sAufrufendeProgrammfunktion = value
        End Set
    End Property

    Public Property sDisableAutoSubject As String
        Get
            Return _clsRaEBrief.sDisableAutoSubject
        End Get
        Set(value As String)
            _clsRaEBrief.sDisableAutoSubject = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the component's Send result without interpreting it. SendMailPopup calls this only
    ''' after it has written the body, subject and recipients.
    ''' </summary>
    Public Function Send() As Integer
        Return _clsRaEBrief.Send()
    End Function

    Public Property sErweiterteStellvertreterKonstanten As String
        Get
            Return _clsRaEBrief.sErweiterteStellvertreterKonstanten
        End Get
        Set(value As String)
            _clsRaEBrief.sErweiterteStellvertreterKonstanten = value
        End Set
    End Property

    Public Property sExtendedProxyArgs As String
        Get
            Return _clsRaEBrief.sExtendedProxyArgs
        End Get
        Set(value As String)
            _clsRaEBrief.sExtendedProxyArgs = value
        End Set
    End Property

    Public Property sFinishedFile As String
        Get
            Return _clsRaEBrief.sFinishedFile
        End Get
        Set(value As String)
            _clsRaEBrief.sFinishedFile = value
        End Set
    End Property


    Public Property sGKZ As String
        Get
            Return _clsRaEBrief.sGKZ
        End Get
        Set(value As String)
            _clsRaEBrief.sGKZ = value
        End Set
    End Property

    Public Sub New()
        ' The wrapper must exist before the next line runs, because that setter and every other
        ' property forward to it.
        Me._clsRaEBrief = New clsRAEBriefWrapper
        ' Writes the sender file number onto the COM object during construction, so the field has
        ' been written before any caller sends.
        Me.sRaEpostAbsenderAktenNr = ""
    End Sub


    Public Property sRaEpostAbsenderAktenNr As String
        Get
            Return _clsRaEBrief.sRaEpostAbsenderAktenNr
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEpostAbsenderAktenNr = value
        End Set
    End Property

    ''' <summary>
    ''' SendMailPopup overwrites this with its strSubject argument on every call.
    ''' </summary>
    Public Property sRaEpostBetreff As String
        Get
            Return _clsRaEBrief.sRaEpostBetreff
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEpostBetreff = value
        End Set
    End Property

    Public Property sRaEpostEmpfaengerAktenNr As String
        Get
            Return _clsRaEBrief.sRaEpostEmpfaengerAktenNr
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEpostEmpfaengerAktenNr = value
        End Set
    End Property

    ''' <summary>
    ''' SendMailPopup overwrites this with the semicolon-joined To list on every call, so a value
    ''' set directly here is replaced when sending through that path.
    ''' </summary>
    Public Property sRaEpostEmpfaengerName As String
        Get
            Return _clsRaEBrief.sRaEpostEmpfaengerName
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEpostEmpfaengerName = value
        End Set
    End Property

    Public Property sRaEPostEmpfaengerNummer As String
        Get
            Return _clsRaEBrief.sRaEPostEmpfaengerNummer
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEPostEmpfaengerNummer = value
        End Set
    End Property

    Public Property sRaEpostGerichtsAktenNr As String
        Get
            Return _clsRaEBrief.sRaEpostGerichtsAktenNr
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEpostGerichtsAktenNr = value
        End Set
    End Property


    ''' <summary>
    ''' SendMailPopup fills this for HTML or RTF bodies, with line breaks already encoded as ##br##.
    ''' </summary>
    Public Property sRaEpostRtf As String
        Get
            Return _clsRaEBrief.sRaEpostRtf
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEpostRtf = value
        End Set
    End Property


    ''' <summary>
    ''' SendMailPopup fills this for plain-text bodies, with the same ##br## encoding of line
    ''' breaks.
    ''' </summary>
    Public Property sRaEpostText As String
        Get
            Return _clsRaEBrief.sRaEpostText
        End Get
        Set(value As String)
            _clsRaEBrief.sRaEpostText = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same COM flag as DeleteAttachments and remains for callers that still
    ''' use this name.
    ''' </summary>
    <Obsolete("DeleteAttachments nutzen")> Public Property bDeleteAttachments As Boolean
        Get
            Return _clsRaEBrief.bDeleteAttachments
        End Get
        Set(value As Boolean)
            _clsRaEBrief.bDeleteAttachments = value
        End Set
    End Property


    Public Property sAnsprechpartner As String
        Get
            Return _clsRaEBrief.sAnsprechpartner
        End Get
        Set(value As String)
            _clsRaEBrief.sAnsprechpartner = value

        End Set
    End Property

    ' IDisposable
    Private disposedValue As Boolean = False ' Dient zur Erkennung überflüssiger Aufrufe.

    ' IDisposable überschreiben
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The guard makes repeated Dispose calls leave the wrapper alone after the first pass.
        If Not Me.disposedValue Then
            If disposing Then
                ' The wrapper is released only when disposing is True.
                _clsRaEBrief.Dispose()
            End If
        End If
        ' The flag is set even when disposing is False, so a later call will not dispose the
        ' wrapper either.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose()
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        ' Tells the runtime that no finalization is needed once explicit cleanup has run.
        GC.SuppressFinalize(Me)
    End Sub

    ' Dieser Code wird hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose()
    End Sub

    ''' <summary>
    ''' Both interface Dispose members route to the same public Dispose, so disposing through IEMail
    ''' or IDisposable ends the same way. A second call is absorbed by the guard.
    ''' </summary>
    Private Sub IEMail_Dispose() Implements IEMail.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose()
    End Sub


#Region "IEMail"

    ''' <summary>
    ''' Held in this instance only, unlike most properties, which live on the COM object.
    ''' </summary>
    Private _OptBodyAfterSignature As Boolean

    ''' <summary>
    ''' Add Body after Signature or before
    ''' </summary>
    ''' <value>if true, the Body is added after the signature at the end of the Mail</value>
    ''' <returns></returns>
    Public Property OptBodyAfterSignature As Boolean Implements IEMail.OptBodyAfterSignature
        Get
            Return _OptBodyAfterSignature
        End Get
        Set(value As Boolean)
            _OptBodyAfterSignature = value
        End Set
    End Property

    ''' <summary>
    ''' Also held locally rather than on the COM object.
    ''' </summary>
    Private _OptForcePlainTextBodyToHtml As Boolean

    Public Property OptForcePlainTextBodyToHtml As Boolean Implements IEMail.OptForcePlainTextBodyToHtml
        Get
            Return _OptForcePlainTextBodyToHtml
        End Get
        Set(value As Boolean)
            _OptForcePlainTextBodyToHtml = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the used Mail Component
    ''' </summary>
    ''' <value>this for RA-electronic Post</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Mailkomponente As Object Implements IEMail.Mailkomponente
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' HtmlBody support
    ''' </summary>
    Public ReadOnly Property SupportHtmlBody As Boolean Implements IEMail.SupportHtmlBody
        Get
            ' Returns True because SendMailPopup detects HTML bodies and converts them to RTF
            ' before sending.
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Add Attachment to Mail
    ''' </summary>
    ''' <param name="strAttachmentFileName">Filename</param>
    ''' <remarks>Specific implementation: if Filename is in short format (starts with - only)
    ''' all attachments automatically deleted when being send!</remarks>
    Public Sub AddAttachment(strAttachmentFileName As String) Implements IEMail.AddAttachment
        ' The leading dash is a marker, not part of the path. For "-C:\tmp\a.pdf",
        ' DeleteAttachments becomes True and "C:\tmp\a.pdf" is added. A Nothing name throws on
        ' StartsWith.
        If strAttachmentFileName.StartsWith("-") = True Then
            Me.DeleteAttachments = True
            ' Substring(1) strips exactly one character, so "--x" is added as "-x".
            strAttachmentFileName = strAttachmentFileName.Substring(1)
        End If
        ' Passes an empty comment and ignores the Boolean result of the two-argument overload.
        Me.AddAttachment(strAttachmentFileName, String.Empty)
    End Sub

    ''' <summary>
    ''' Add addressee copy of mail as BCC
    ''' </summary>
    ''' <param name="EMailAddress">Addressee in BCC</param>
    ''' <returns>Always False, not supported</returns>
    Public Function AddRecipientBCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientBCC
        'Temp
        ' s. OnArtenweb.xml: "/Configuration/Category[@ID='Dokumentenbaum']/Container[@ID='DokumentenbaumGrid']/Container#AttachmentBrowser"
        Return False
    End Function

    ''' <summary>
    ''' Add addressee copy of mail as CC
    ''' </summary>
    ''' <param name="EMailAddress">Addressee in CC</param>
    ''' <returns>Always False, not supported</returns>
    Public Function AddRecipientCC(EMailAddress As String) As Boolean Implements IEMail.AddRecipientCC
        'Temp
        ' s. OnArtenweb.xml: "/Configuration/Category[@ID='Dokumentenbaum']/Container[@ID='DokumentenbaumGrid']/Container#AttachmentBrowser"
        Return False
    End Function

    ''' <summary>
    ''' Keyed by the lower-cased address so that addresses differing only in case are stored once.
    ''' The value keeps the spelling first given.
    ''' </summary>
    Private _RecipientsTo As New Dictionary(Of String, String)

    ''' <summary>
    ''' Add addressee of mail as TO
    ''' </summary>
    ''' <param name="EMailAddress">Addressee in TO</param>
    Public Function AddRecipientTo(EMailAddress As String) As Boolean Implements IEMail.AddRecipientTo
        If _RecipientsTo.ContainsKey(EMailAddress.ToLower) = False Then
            _RecipientsTo.Add(EMailAddress.ToLower, EMailAddress)
        End If
    End Function

    ''' <summary>
    ''' Logoff from MAPI Provider
    ''' </summary>
    Public Sub Logoff() Implements IEMail.Logoff

    End Sub

    ''' <summary>
    ''' Logon to MAPI Provider
    ''' </summary>
    ''' <param name="hwnd">hwnd.ToInt32 from Main Window or whole Application</param>
    ''' <param name="sUser">User</param>
    ''' <param name="sPassword">Password</param>
    ''' <returns>True on success</returns>
    Public Function Logon(hwnd As IntPtr, Optional sUser As String = Nothing, Optional sPassword As String = Nothing) As Boolean Implements IEMail.Logon
        ' Nothing is connected here. The hwnd, sUser and sPassword arguments are ignored, and the
        ' result is only whether the component is installed.
        Dim Ret = Me.IstDerRaEPostBriefInstalliert

        ' Writes the result to the debug monitor only when the debug flag is set.
        If clsDebug.RADebugFlag Then clsDebug.Monitor("RAEBrief.Logon", Ret.ToString)
        Return Ret
    End Function

    ''' <summary>
    ''' RA-electronic Post clear/reset recipients
    ''' </summary>
    ''' <remarks>Make sure, that Recepints are added, before you Show/Send the Mail!</remarks>
    Public Sub Reset() Implements IEMail.Reset
        ' Clears only the To list. Body, subject, attachments and flags stay on the COM object, so
        ' a reused instance carries them into the next send.
        _RecipientsTo.Clear()
    End Sub

    ''' <summary>
    ''' RA-electronic Send mail directli
    ''' </summary>
    Public Function SendMailDirect(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailDirect
        ' There is no separate direct path. Both IEMail send methods run the same code.
        Return SendMailPopup(strSubject, strBody)
    End Function

    ''' <summary>
    ''' RA-electronic Post send mail
    ''' </summary>
    Public Function SendMailPopup(strSubject As String, strBody As String) As Integer Implements IEMail.SendMailPopup

        ' A Nothing body leaves sRaEpostRtf and sRaEpostText untouched, so any body already on the
        ' COM object is kept.
        If Not strBody Is Nothing Then
            ' HTML is checked first and converted to RTF by Helper.ConvertTextTo from the trimmed
            ' body.
            If Helper.IsHTML(strBody) Then
                ' CRLF is replaced before lone CR, so a pair becomes one marker: "a" CRLF "b"
                ' gives "a##br##b". With the reverse order, a stray LF would remain. A lone LF is
                ' not replaced.
                sRaEpostRtf = Helper.ConvertTextTo(strBody.Trim, StreamType.RTF).Replace(vbCrLf, "##br##").Replace(vbCr, "##br##")
            ElseIf strBody.Trim.StartsWith("{\rtf") = True Then
                sRaEpostRtf = strBody.Replace(vbCrLf, "##br##").Replace(vbCr, "##br##")
            Else
                ' Only one of sRaEpostRtf and sRaEpostText is written per call, so the other keeps
                ' any value set earlier.
                sRaEpostText = strBody.Replace(vbCrLf, "##br##").Replace(vbCr, "##br##")
            End If
        End If

        ' The subject is overwritten on every call, even when strSubject is Nothing.
        Me.sRaEpostBetreff = strSubject

        'Empfänger eintragen
        Dim strEmpfaenger As String = String.Empty
        For Each Row In _RecipientsTo
            ' A separator goes before every entry except the first, so recipients A and B yield
            ' "A;B".
            If String.IsNullOrEmpty(strEmpfaenger) = False Then
                strEmpfaenger &= ";"
            End If
            strEmpfaenger &= Row.Value
        Next
        ' The joined addresses go into the recipient name field, which is the only recipient field
        ' written here.
        Me.sRaEpostEmpfaengerName = strEmpfaenger

        ' Hands the prepared fields to the component to send.
        Me.Send()

    End Function


    Private _Attachments As New List(Of String)
    Private _ReceipientsTo As New List(Of String)
    Private _ReceipientsCC As New List(Of String)
    Private _ReceipientsBCC As New List(Of String)


    ''' <summary>
    ''' Not implemented in RA-electronic Post 
    ''' </summary>
    Public Property [Importance] As Importance Implements IEMail.Importance
        Get
            ' The setter discards its value, so this always reads Normal.
            Return galvolin.common.out.Importance.Normal
        End Get
        Set(value As Importance)

        End Set
    End Property

#End Region


End Class
