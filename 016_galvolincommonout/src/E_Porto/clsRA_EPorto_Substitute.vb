' Buys and previews postage franking images from a remote SOAP service by building SOAP envelopes
' as text and posting them with one shared WebClient. A caller first runs AuthenticateOneClick. It
' either reuses a token cached in the user registry for 23 hours, or logs in and caches the new
' token and wallet balance. CheckoutShoppingCart needs that token; RetrievePreviewVoucher does
' not. Each request joins the header text from GenerateSOAPHeader, a body from one SOAPSerialize
' overload and the closing tags, and answers are read back by tag name into SOAPFelder entries.
' Downloaded images go to the temp folder, and Dispose deletes them.
Imports System.Drawing
Imports System.Net
Imports System.Text
Imports System.Xml.Serialization

Namespace E_Porto
''' <summary>
''' Holds the login token, the cached wallet balance and the paths of the last downloaded images
''' between calls, so one instance should serve one login session and be disposed afterwards.
''' </summary>
<ObsoleteAttribute("Nicht weitergeführte Neuprogrammierung der clsEPorto.")>
Public Class clsRA_EPorto_Substitute
    Implements IDisposable

    ''' <summary>
    ''' Not read anywhere in this class; the header values actually sent come from the Header object
    ''' each public method receives.
    ''' </summary>
    Friend Const PARTNER_ID As String = "YOUR_PARTNER_ID"
    Friend Const SCHLUESSEL_DPWN_MARKTPLATZ As String = "YOUR_MARKTPLATZ_KEY"
    Friend Const KEY_PHASE As Integer = 1
    ''' <summary>
    ''' File name in the temp folder that RetrievePreviewVoucher downloads the preview image to; a
    ''' second preview overwrites the first.
    ''' </summary>
    Private Const FRANKIERVERMERK_DATEI As String = "RAE_PORTOFV.PNG"
    ''' <summary>
    ''' Temp-folder name for the archive that CheckoutShoppingCart downloads; an existing file of
    ''' that name is deleted first.
    ''' </summary>
    Private Const FRANKIERVERMERK_ARCHIV As String = "RAE_PORTOFV.ZIP"
    ''' <summary>
    ''' Name the PNG taken from the purchase archive is renamed to by Auspacken, so the final
    ''' franking file always has this fixed name in the temp folder.
    ''' </summary>
    Private Const FRANKIERVERMERK_VDATEI As String = "RAE_PORTOVFV.PNG"
    ''' <summary>
    ''' Becomes the WebClient BaseAddress in AddHTMLHeaderSOAP, so the relative path
    ''' "/OneClickForAppV3/" used by every upload resolves against it.
    ''' </summary>
    Private Const SERVICE_URI As String = "https://internetmarke.deutschepost.de"

    Private sUserToken As String
    ''' <summary>
    ''' Wallet balance in whole units: the service reports cents, and AuthenticateOneClick divides
    ''' by 100, so "1250" becomes 12.5. CheckoutShoppingCart compares the new balance against this
    ''' value.
    ''' </summary>
    Private dblPortokasse As Double
    Private sPreviewFile As String
    Private sFrankingFile As String
    Private dblLetzteKaufsumme As Double
    ''' <summary>
    ''' Shared by all requests and downloads; each call rewrites its headers first, because a
    ''' download replaces the SOAP headers with a user-agent header.
    ''' </summary>
    Private oClient As New WebClient
    Private oXPTrace As galvolin.common.xptrace.XPTrace
    Private disposedValue As Boolean

    ''' <summary>
    ''' Raised from AuthenticateOneClick when the login answer's showTermsAndConditions value
    ''' converts to False.
    ''' </summary>
    Public Event OnTermsAndConditions(sender As Object, e As EventArgs)


    Public ReadOnly Property UserToken As String
        Get
            Return sUserToken
        End Get
    End Property

    ''' <summary>
    ''' Returns the preview path only while the file still exists on disk, otherwise Nothing, so
    ''' callers need not check the file themselves.
    ''' </summary>
    Public ReadOnly Property VorschauFrankiervermerk As String
        Get
            Dim sRueckgabe As String = Nothing

            If Not String.IsNullOrEmpty(sPreviewFile) AndAlso IO.File.Exists(sPreviewFile) Then
                sRueckgabe = sPreviewFile
            End If

            Return sRueckgabe
        End Get
    End Property

    ''' <summary>
    ''' Same rule as the preview: Nothing until a purchase has succeeded, or once the file has been
    ''' removed from disk.
    ''' </summary>
    Public ReadOnly Property Frankiervermerk As String
        Get
            Dim sRueckgabe As String = Nothing

            If Not String.IsNullOrEmpty(sFrankingFile) AndAlso IO.File.Exists(sFrankingFile) Then
                sRueckgabe = sFrankingFile
            End If

            Return sRueckgabe
        End Get
    End Property

    ''' <summary>
    ''' The goods value passed to the last CheckoutShoppingCart whose archive download succeeded; it
    ''' is set before the archive is unpacked.
    ''' </summary>
    Public ReadOnly Property LetzteKaufsumme As Double
        Get
            Return dblLetzteKaufsumme
        End Get
    End Property

    Public Sub New()
        sUserToken = Nothing
        dblPortokasse = 0
        dblLetzteKaufsumme = 0
        sPreviewFile = Nothing
        oXPTrace = New xptrace.XPTrace("EPorto", contracts.XPtraceAssemblyDebug.XPTRACE_EPORTO)
    End Sub

#Region "IDisposable Support"
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases the client and trace object, then deletes both image files, ignoring delete
        ' errors such as a file still being open. disposedValue is set even when disposing is
        ' False, so a second call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                oClient.Dispose()
                oClient = Nothing
                If Not oXPTrace Is Nothing Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Dispose")
                    End If
                    oXPTrace.Dispose()
                    oXPTrace = Nothing
                End If

                If Not String.IsNullOrEmpty(sPreviewFile) AndAlso IO.File.Exists(sPreviewFile) Then
                    Try
                        IO.File.Delete(sPreviewFile)
                    Catch ex As Exception

                    End Try
                End If
                If Not String.IsNullOrEmpty(sFrankingFile) AndAlso IO.File.Exists(sFrankingFile) Then
                    Try
                        IO.File.Delete(sFrankingFile)
                    Catch ex As Exception

                    End Try
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) weiter oben hinzu.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Hilfsroutinen"
    ''' <summary>
    ''' Clears the earlier headers, including a download user-agent, and sets the SOAP content type
    ''' and an empty SOAPAction before each upload.
    ''' </summary>
    Private Sub AddHTMLHeaderSOAP()
        oClient.Headers.Clear()
        oClient.BaseAddress = SERVICE_URI
        oClient.Headers.Add("Content-Type: text/xml; charset=utf-8")
        oClient.Headers.Add("SOAPAction: "" """)
    End Sub

    ''' <summary>
    ''' Serializes the login request with XmlSerializer and rewrites the text into a v3-prefixed
    ''' element. A MemoryStream without an explicit encoding yields a bare xml declaration, which is
    ''' removed. Bytes outside ASCII decode as '?'.
    ''' </summary>
    Private Function SOAPSerialize(oObjekt As AuthenticateUserRequest) As String
        Dim sErgebnis As String = String.Empty
        Dim oMemoryStream As New IO.MemoryStream

        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_REFLECTION) Then
            oXPTrace.Monitor("SOAPSerialize Auth")
        End If
        If Not oObjekt Is Nothing Then
            Dim oSerializer As New XmlSerializer(oObjekt.GetType)
            oSerializer.Serialize(oMemoryStream, oObjekt)
            oMemoryStream.Position = 0
            sErgebnis = System.Text.Encoding.ASCII.GetString(oMemoryStream.ToArray)
            sErgebnis = sErgebnis.Replace("<?xml version=""1.0""?>" & vbCrLf, String.Empty)
            ' Cuts from the first "xmlns" to the next ">", which drops the xsi/xsd namespace
            ' attributes on the root. For example, "<AuthenticateUserRequest xmlns:xsi=...
            ' xmlns:xsd=...>" becomes "<AuthenticateUserRequest >".
            Dim iNamespaceStart As Integer = sErgebnis.IndexOf("xmlns")
            Dim iNamespaceEnde As Integer = sErgebnis.IndexOf(">", iNamespaceStart)
            sErgebnis = sErgebnis.Substring(0, iNamespaceStart) & sErgebnis.Substring(iNamespaceEnde).TrimStart

            ' Plain text replacements over the whole string, values included. "Authenticate"
            ' covers both the opening and closing root tag, giving "<v3:AuthenticateUserRequest
            ' >".
            sErgebnis = sErgebnis.Replace("Authenticate", "v3:Authenticate")
            sErgebnis = sErgebnis.Replace("username", "v3:username")
            sErgebnis = sErgebnis.Replace("password", "v3:password")
        End If
        If Not oMemoryStream Is Nothing Then
            oMemoryStream.Close()
            oMemoryStream.Dispose()
        End If
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_GETMILLISECOND) Then
            oXPTrace.Monitor("SOAPSerialize Auth", "Länge: " & sErgebnis.Length.ToString)
        End If
        Return sErgebnis
    End Function

    ''' <summary>
    ''' Same steps as the login overload, for the purchase request. Here the nested positions
    ''' element and its productCode and voucherLayout children also get the prefix, and total is
    ''' sent as an integer number of cents.
    ''' </summary>
    Private Function SOAPSerialize(oObjekt As CheckoutShoppingCartPNGRequest) As String
        Dim sErgebnis As String = String.Empty
        Dim oMemoryStream As New IO.MemoryStream

        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_REFLECTION) Then
            oXPTrace.Monitor("SOAPSerialize Shopping")
        End If
        If Not oObjekt Is Nothing Then
            Dim oSerializer As New XmlSerializer(oObjekt.GetType)
            oSerializer.Serialize(oMemoryStream, oObjekt)
            oMemoryStream.Position = 0
            sErgebnis = System.Text.Encoding.ASCII.GetString(oMemoryStream.ToArray)
            sErgebnis = sErgebnis.Replace("<?xml version=""1.0""?>" & vbCrLf, String.Empty)
            Dim iNamespaceStart As Integer = sErgebnis.IndexOf("xmlns")
            Dim iNamespaceEnde As Integer = sErgebnis.IndexOf(">", iNamespaceStart)
            sErgebnis = sErgebnis.Substring(0, iNamespaceStart) & sErgebnis.Substring(iNamespaceEnde).TrimStart

            ' Each replacement hits every occurrence of the text, in tags and values alike, and
            ' the order matters because a later pattern can match text an earlier one produced.
            sErgebnis = sErgebnis.Replace("CheckoutShopping", "v3:CheckoutShopping")
            sErgebnis = sErgebnis.Replace("userToken", "v3:userToken")
            sErgebnis = sErgebnis.Replace("ppl", "v3:ppl")
            sErgebnis = sErgebnis.Replace("positions", "v3:positions")
            sErgebnis = sErgebnis.Replace("productCode", "v3:productCode")
            sErgebnis = sErgebnis.Replace("voucherLayout", "v3:voucherLayout")
            sErgebnis = sErgebnis.Replace("total", "v3:total")

        End If
        If Not oMemoryStream Is Nothing Then
            oMemoryStream.Close()
            oMemoryStream.Dispose()
        End If
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_GETMILLISECOND) Then
            oXPTrace.Monitor("SOAPSerialize Shopping", "Ergebnis: " & sErgebnis)
        End If
        Return sErgebnis
    End Function

    ''' <summary>
    ''' Same steps for the preview request. A property left as Nothing, such as imageID when built
    ''' with the two-argument constructor, is omitted by XmlSerializer, so no element is sent for
    ''' it.
    ''' </summary>
    Private Function SOAPSerialize(oObjekt As RetrievePreviewVoucherPNGRequest) As String
        Dim sErgebnis As String = String.Empty
        Dim oMemoryStream As New IO.MemoryStream

        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_REFLECTION) Then
            oXPTrace.Monitor("SOAPSerialize Preview")
        End If
        If Not oObjekt Is Nothing Then
            Dim oSerializer As New XmlSerializer(oObjekt.GetType)
            oSerializer.Serialize(oMemoryStream, oObjekt)
            oMemoryStream.Position = 0
            sErgebnis = System.Text.Encoding.ASCII.GetString(oMemoryStream.ToArray)
            sErgebnis = sErgebnis.Replace("<?xml version=""1.0""?>" & vbCrLf, String.Empty)

            Dim iNamespaceStart As Integer = sErgebnis.IndexOf("xmlns")
            Dim iNamespaceEnde As Integer = sErgebnis.IndexOf(">", iNamespaceStart)
            ' Unlike the other overloads, TrimEnd here removes the space left before ">", giving
            ' "<RetrievePreviewVoucherPNGRequest>".
            sErgebnis = sErgebnis.Substring(0, iNamespaceStart).TrimEnd & sErgebnis.Substring(iNamespaceEnde).TrimStart

            sErgebnis = sErgebnis.Replace("Retrieve", "v3:Retrieve")
            sErgebnis = sErgebnis.Replace("product", "v3:product")
            sErgebnis = sErgebnis.Replace("image", "v3:image")
            sErgebnis = sErgebnis.Replace("voucher", "v3:voucher")
        End If
        If Not oMemoryStream Is Nothing Then
            oMemoryStream.Close()
            oMemoryStream.Dispose()
        End If
        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_GETMILLISECOND) Then
            oXPTrace.Monitor("SOAPSerialize Preview", "Ergebnis: " & sErgebnis)
        End If
        Return sErgebnis
    End Function

    ''' <summary>
    ''' Keeps the login across instances in the user registry section "E-Porto". An empty or Nothing
    ''' token removes the three values and the key, which is how LogOff and a failed login clear the
    ''' cache. Otherwise it stores the token, an expiry 23 hours from now in the local date format,
    ''' and the current dblPortokasse.
    ''' </summary>
    Private Sub SaveTokenInRegistry(sToken As String)
        Dim oRegistry As New RAmain.RAclsRegistry

        oRegistry.Company = "SELVOLIO"
        oRegistry.ProductName = "SELVOLIO"
        If String.IsNullOrEmpty(sToken) Then
            oRegistry.DeleteUserInformationValue("E-Porto", "Token")
            oRegistry.DeleteUserInformationValue("E-Porto", "Valid")
            oRegistry.DeleteUserInformationValue("E-Porto", "Balance")
            oRegistry.DeleteUserInformationKey("E-Porto")
        Else
            oRegistry.WriteUserInformationString("E-Porto", "Token", sToken)
            oRegistry.WriteUserInformationString("E-Porto", "Valid", Now.AddHours(23).ToString)
            oRegistry.WriteUserInformationString("E-Porto", "Balance", dblPortokasse.ToString)
        End If
        oRegistry = Nothing
    End Sub

    ''' <summary>
    ''' Writes only the registry balance; the in-memory dblPortokasse and the expiry stay unchanged.
    ''' </summary>
    Private Sub SaveBalance(dBalance As Double)
        Dim oRegistry As New RAmain.RAclsRegistry

        oRegistry.Company = "SELVOLIO"
        oRegistry.ProductName = "SELVOLIO"
        oRegistry.WriteUserInformationString("E-Porto", "Balance", dBalance.ToString)

    End Sub

    ''' <summary>
    ''' Returns the cached token only while the stored expiry parses as a date later than now,
    ''' otherwise Nothing. It also sets dblPortokasse from the stored balance, and to 0 when the
    ''' cache is expired or missing, since Val of an unset string yields 0.
    ''' </summary>
    Private Function ReadToken() As String
        Dim sReturn As String = Nothing
        Dim sBalance As String = Nothing
        Dim sValid As String = Nothing
        Dim blValid As Boolean = False
        Dim oRegistry As New RAmain.RAclsRegistry

        oRegistry.Company = "SELVOLIO"
        oRegistry.ProductName = "SELVOLIO"

        oRegistry.QueryUserInformationString("E-Porto", "Valid", sValid)
        If IsDate(sValid) AndAlso CDate(sValid) > Now Then
            blValid = True
        End If
        If blValid Then
            oRegistry.QueryUserInformationString("E-Porto", "Token", sReturn)
            oRegistry.QueryUserInformationString("E-Porto", "Balance", sBalance)
        End If
        oRegistry = Nothing

        dblPortokasse = Val(sBalance)
        Return sReturn
    End Function

    ''' <summary>
    ''' Returns only the envelope start and the filled header. Callers append the body and the
    ''' closing Body and Envelope tags themselves. The header values are inserted as they are,
    ''' without XML escaping, so they must not contain markup characters.
    ''' </summary>
    Private Function GenerateSOAPHeader(oheader As Header) As String
        Dim sRueckgabe As String = String.Empty

        sRueckgabe = "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:v3=""http://oneclickforapp.dpag.de/V3"">" & vbCrLf &
            "  <soapenv:Header>" & vbCrLf &
            "    <v3:PARTNER_ID>" & oheader.PARTNER_ID & "</v3:PARTNER_ID>" & vbCrLf &
            "    <v3:REQUEST_TIMESTAMP>" & oheader.REQUEST_TIMESTAMP & "</v3:REQUEST_TIMESTAMP>" & vbCrLf &
            "    <v3:KEY_PHASE>" & oheader.KEY_PHASE.ToString & "</v3:KEY_PHASE>" & vbCrLf &
            "    <v3:PARTNER_SIGNATURE>" & oheader.PARTNER_SIGNATURE & "</v3:PARTNER_SIGNATURE>" & vbCrLf &
            "  </soapenv:Header>" & vbCrLf

        Return sRueckgabe

    End Function

    ''' <summary>
    ''' Fills each SOAPFelder in place with the inner XML of the first element whose qualified name
    ''' equals its FeldName. The response must therefore use the "v3" prefix exactly as written.
    ''' Fields that are not found keep Nothing, and the result is still True. It returns False only
    ''' for a Nothing message or XML that fails to load; that error is traced, not thrown.
    ''' </summary>
    Private Function DeSerializeSOAPMessage(sMessage As String, oFelder As Dictionary(Of String, SOAPFelder)) As Boolean
        Dim blRueckgabe As Boolean = False
        Dim sFindFeld As String
        Dim oxmlDocument As New Xml.XmlDocument
        Dim oXMLNodeList As Xml.XmlNodeList
        Dim oSOAPFelder As SOAPFelder

        Try
            If Not sMessage Is Nothing Then
                oxmlDocument.LoadXml(sMessage)
                'Hier die Rückgabewerte abholen und in "oFelder" reinschreiben!
                For Each oSOAPFelder In oFelder.Values
                    sFindFeld = oSOAPFelder.FeldName
                    oXMLNodeList = oxmlDocument.GetElementsByTagName(sFindFeld)
                    If (oXMLNodeList.Count > 0) Then
                        ' InnerXml returns markup, so entities such as &amp; stay escaped in
                        ' FeldWert.
                        oSOAPFelder.FeldWert = oXMLNodeList.Item(0).InnerXml
                    End If
                Next
                blRueckgabe = True
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_FILE) Then
                oXPTrace.Monitor("DeSerializeSOAPMessage", "Fehler: " & ex.Message)
            End If
        End Try


        Return blRueckgabe
    End Function
#End Region
#Region "Publics"
    ''' <summary>
    ''' A Nothing user or password skips all work and returns True. If ReadToken finds a valid
    ''' cached token, no request is sent and that token stays in UserToken. Otherwise it logs in and
    ''' caches the answer.
    ''' </summary>
    Public Function AuthenticateOneClick(oHeader As Header, sBenutzer As String, sKennwort As String) As Boolean
        Dim oParameter As New AuthenticateUserRequest
        Dim blErgebnis As Boolean = False
        Dim sAufrufReturn As String
        Dim sAufruf As String
        Dim oSOAPFelder As New Dictionary(Of String, SOAPFelder)
        Dim blSpeicherToken As Boolean = False

        If sBenutzer Is Nothing OrElse sKennwort Is Nothing Then
            blErgebnis = True
        Else
            'Hier die Frage, ob lokal schon Token gespeichert sind!
            sUserToken = ReadToken()
            If String.IsNullOrEmpty(sUserToken) Then
                oParameter.username = sBenutzer
                oParameter.password = sKennwort
                sAufruf = GenerateSOAPHeader(oHeader)
                sAufruf += "  <soapenv:Body>" & vbCrLf &
                    SOAPSerialize(oParameter) & vbCrLf &
                    "  </soapenv:Body>" & vbCrLf &
                    "</soapenv:Envelope>"
                Try
                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_REFLECTION) Then
                        oXPTrace.Monitor("Authenticate", "Benutzer: " & sBenutzer)
                    End If

                    AddHTMLHeaderSOAP()

                    sAufrufReturn = oClient.UploadString("/OneClickForAppV3/", sAufruf)
                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_REFLECTION) Then
                        oXPTrace.Monitor("Authenticate", "Result: " & sAufrufReturn)
                    End If

                    ' Keys are the short names used below; the values carry the prefixed tag names
                    ' that DeSerializeSOAPMessage searches for.
                    oSOAPFelder.Add("userToken", New SOAPFelder("v3:userToken"))
                    oSOAPFelder.Add("walletBalance", New SOAPFelder("v3:walletBalance"))
                    oSOAPFelder.Add("showTermsAndConditions", New SOAPFelder("v3:showTermsAndConditions"))

                    If DeSerializeSOAPMessage(sAufrufReturn, oSOAPFelder) Then
                        sUserToken = oSOAPFelder.Item("userToken").FeldWert
                        ' The service reports the balance in cents: for example, "1250" becomes
                        ' 12.5.
                        dblPortokasse = CDbl(Val(oSOAPFelder.Item("walletBalance").FeldWert) / 100)
                        If CType(oSOAPFelder.Item("showTermsAndConditions").FeldWert, Boolean) = False Then
                            RaiseEvent OnTermsAndConditions(Me, EventArgs.Empty)
                        End If
                        blSpeicherToken = True
                    Else
                        blSpeicherToken = True
                        sUserToken = Nothing
                        dblPortokasse = 0
                    End If
                    blErgebnis = True
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_FILE) Then
                        oXPTrace.Monitor("AuthenticateOneClick", "Fehler: " & ex.Message)
                    End If
                    sAufrufReturn = String.Empty
                End Try
            End If
            If blSpeicherToken = True Then
                SaveTokenInRegistry(sUserToken)
            End If
        End If

        Return blErgebnis
    End Function

    ''' <summary>
    ''' Needs no user token. A Layout of Nothing makes the request constructor throw before the Try,
    ''' so that exception reaches the caller. The preview path is stored only when the downloaded
    ''' file exists, so an earlier preview path survives a failed call.
    ''' </summary>
    Public Function RetrievePreviewVoucher(oHeader As Header, iProduktCode As Integer, Layout As String) As Boolean
        Dim blRueckgabe As Boolean = False
        Dim sRueckgabe As String
        Dim sAufrufReturn As String
        Dim oParameter As RetrievePreviewVoucherPNGRequest
        Dim oSOAPFelder As New Dictionary(Of String, SOAPFelder)
        Dim sFrankierDatei As String = Nothing
        Dim sImageURL As String = Nothing

        oParameter = New RetrievePreviewVoucherPNGRequest(iProduktCode.ToString, Layout)
        sRueckgabe = GenerateSOAPHeader(oHeader)
        sRueckgabe &= "  <soapenv:Body>" & vbCrLf &
            SOAPSerialize(oParameter) & vbCrLf &
            "  </soapenv:Body>" & vbCrLf &
            "</soapenv:Envelope>"
        Try
            AddHTMLHeaderSOAP()

            sAufrufReturn = oClient.UploadString("/OneClickForAppV3/", sRueckgabe)

            oSOAPFelder.Add("imageLink", New SOAPFelder("v3:imageLink"))

            If DeSerializeSOAPMessage(sAufrufReturn, oSOAPFelder) Then
                sImageURL = oSOAPFelder.Item("imageLink").FeldWert
            End If

            ' A missing imageLink leaves sImageURL empty, so nothing is downloaded and the
            ' function returns False.
            If Not String.IsNullOrEmpty(sImageURL) Then
                sFrankierDatei = IO.Path.GetTempPath & IO.Path.DirectorySeparatorChar & FRANKIERVERMERK_DATEI
                If IO.File.Exists(sFrankierDatei) Then
                    Try
                        IO.File.Delete(sFrankierDatei)
                    Catch ex As Exception
                    End Try
                End If
                ' Replaces the SOAP headers with a browser user-agent for the plain image
                ' download; the next SOAP call restores them through AddHTMLHeaderSOAP.
                oClient.Headers.Clear()
                oClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
                oClient.DownloadFile(sImageURL, sFrankierDatei)
                blRueckgabe = IO.File.Exists(sFrankierDatei)
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_FILE) Then
                oXPTrace.Monitor("RetrievePreviewVoucher", "Fehler: " & ex.Message)
            End If
            sAufrufReturn = String.Empty
        End Try
        If blRueckgabe Then
            sPreviewFile = sFrankierDatei
        End If
        Return blRueckgabe
    End Function

    ''' <summary>
    ''' Throws when no token is set, so AuthenticateOneClick must succeed first. dWarenwert is
    ''' converted to cents with CInt, so 0.85 becomes 85. Success means the archive was downloaded
    ''' and its PNG extracted and renamed. Only then is the franking path stored.
    ''' </summary>
    Public Function CheckoutShoppingCart(oHeader As Header, iProduktCode As Integer, iPreisliste As Integer, dWarenwert As Double, Layout As String) As Boolean
        Dim blRueckgabe As Boolean = False
        Dim sRueckgabe As String
        Dim sAufrufReturn As String
        Dim oParameter As CheckoutShoppingCartPNGRequest
        Dim oPositions As Positions
        Dim oSOAPFelder As New Dictionary(Of String, SOAPFelder)
        Dim sZIPArchiv As String = Nothing
        Dim sImageURL As String = Nothing
        Dim sFrankiervermerk As String = Nothing
        Dim iVerfuegbareMittel As Integer

        If Not String.IsNullOrEmpty(sUserToken) Then
            oPositions = New Positions()
            oPositions.productCode = iProduktCode
            oPositions.voucherLayout = Layout
            oParameter = New CheckoutShoppingCartPNGRequest(sUserToken, iPreisliste, oPositions, CInt(dWarenwert * 100))
            sRueckgabe = GenerateSOAPHeader(oHeader)
            sRueckgabe &= "  <soapenv:Body>" & vbCrLf &
            SOAPSerialize(oParameter) & vbCrLf &
            "  </soapenv:Body>" & vbCrLf &
            "</soapenv:Envelope>"
            Try
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("CheckoutShoppingCart", "PCode: " & iProduktCode.ToString, "Preisliste: " & iPreisliste.ToString, "Wert: " & dWarenwert.ToString)
                End If
                AddHTMLHeaderSOAP()

                sAufrufReturn = oClient.UploadString("/OneClickForAppV3/", sRueckgabe)

                oSOAPFelder.Add("link", New SOAPFelder("v3:link"))
                oSOAPFelder.Add("walletBallance", New SOAPFelder("v3:walletBallance"))

                If DeSerializeSOAPMessage(sAufrufReturn, oSOAPFelder) Then
                    sImageURL = oSOAPFelder.Item("link").FeldWert
                    ' Stays 0 when the answer cannot be parsed or lacks the field, and 0 fails the
                    ' check below, so nothing is downloaded.
                    iVerfuegbareMittel = CInt(Val(oSOAPFelder.Item("walletBallance").FeldWert))
                End If
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("CheckoutShoppingCart", "Kassenwert (Cent): " & iVerfuegbareMittel.ToString)
                End If
                ' The purchase counts only if the reported balance in cents is positive and below
                ' the cached balance. For example, with a cached 10.00, or 1000 cents, an answer
                ' of 915 saves 9.15. An answer of 1000 or more skips the download. dblPortokasse
                ' itself is not updated here.
                If iVerfuegbareMittel > 0 And iVerfuegbareMittel < CInt(dblPortokasse * 100) Then
                    SaveBalance(iVerfuegbareMittel / 100)
                    If Not String.IsNullOrEmpty(sImageURL) Then

                        sZIPArchiv = IO.Path.GetTempPath & FRANKIERVERMERK_ARCHIV
                        If IO.File.Exists(sZIPArchiv) Then
                            Try
                                IO.File.Delete(sZIPArchiv)
                            Catch
                            End Try
                        End If
                        oClient.Headers.Clear()
                        oClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
                        oClient.DownloadFile(sImageURL, sZIPArchiv)
                        blRueckgabe = IO.File.Exists(sZIPArchiv)
                        If blRueckgabe Then
                            dblLetzteKaufsumme = dWarenwert
                            ' Unpacks the archive and renames its PNG to FRANKIERVERMERK_VDATEI;
                            ' success then depends on that file existing.
                            sFrankiervermerk = Auspacken(sZIPArchiv, FRANKIERVERMERK_VDATEI)
                            blRueckgabe = IO.File.Exists(sFrankiervermerk)
                        Else
                            sFrankiervermerk = sZIPArchiv
                        End If
                    End If
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_FILE) Then
                    oXPTrace.Monitor("CheckoutShoppingCart", "Fehler: " & ex.Message)
                End If
            End Try
        Else
            Throw New Exception("Nicht angemeldet")
        End If
        If blRueckgabe Then
            sFrankingFile = sFrankiervermerk
        End If
        Return blRueckgabe
    End Function

    ''' <summary>
    ''' Lists the archive and extracts all entries into the temp folder, then takes the first PNG
    ''' entry as the franking image. For example, the entry "\label.png" becomes temp\label.png and
    ''' is then moved to temp\RAE_PORTOVFV.PNG, replacing an older file of that name. It returns
    ''' Nothing if nothing was extracted or no PNG entry exists. If the move fails, it returns the
    ''' path as extracted.
    ''' </summary>
    Private Function Auspacken(sZIPArchiv As String, sZieldatei As String) As String
        Dim sRueckgabe As String = Nothing
        Dim oZIP As New razip.RAZip
        Dim oDateiListe As List(Of String)

        'Hier auspacken:
        oDateiListe = oZIP.GetFileList(sZIPArchiv)
        If Not oDateiListe Is Nothing AndAlso oDateiListe.Count > 0 AndAlso oZIP.UnZip(oDateiListe, sZIPArchiv, IO.Path.GetTempPath) Then
            'Namen holen!
            sRueckgabe = HoleFrankiervermerkDateiName(oDateiListe)
            If Not sRueckgabe Is Nothing Then
                sRueckgabe = IO.Path.GetTempPath & sRueckgabe
            End If
        End If

        If Not oZIP Is Nothing Then oZIP = Nothing

        ' File.Exists returns False for Nothing, so a failed extraction skips the rename and
        ' Nothing is returned.
        If Not String.IsNullOrEmpty(sZieldatei) AndAlso IO.File.Exists(sRueckgabe) Then
            Try
                Dim sZielDateiName As String = IO.Path.GetDirectoryName(sRueckgabe) & IO.Path.DirectorySeparatorChar & IO.Path.GetFileName(sZieldatei)
                If IO.File.Exists(sZielDateiName) Then
                    IO.File.Delete(sZielDateiName)
                End If
                IO.File.Move(sRueckgabe, sZielDateiName)
                sRueckgabe = sZielDateiName
            Catch ex As Exception
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_FILE) Then
                    oXPTrace.Monitor("Auspacken", "Fehler: " & ex.Message)
                End If
            End Try
        End If
        Return sRueckgabe
    End Function

    ''' <summary>
    ''' Returns the first entry whose extension is ".png" in any letter case, with a leading
    ''' backslash removed so it can be joined to the temp path. Entries before that PNG are passed
    ''' to File.Delete, with errors only traced; entries after it are not touched.
    ''' </summary>
    Private Function HoleFrankiervermerkDateiName(oListe As List(Of String)) As String
        Dim sRueckgabe As String = Nothing

        For Each sDatei As String In oListe
            If IO.Path.GetExtension(sDatei).ToLower = ".png" Then
                sRueckgabe = sDatei
                Exit For
            Else
                Try
                    IO.File.Delete(sDatei)
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_FILE) Then
                        oXPTrace.Monitor("HoleFrankierVermerk", "Fehler: " & ex.Message)
                    End If
                End Try
            End If
        Next
        If Not sRueckgabe Is Nothing AndAlso sRueckgabe.StartsWith("\") Then
            sRueckgabe = sRueckgabe.Substring(1)
        End If
        Return sRueckgabe

    End Function

    ''' <summary>
    ''' Only clears the registry cache through SaveTokenInRegistry(Nothing); the UserToken of this
    ''' instance keeps its value.
    ''' </summary>
    Public Function LogOff() As Boolean
        Dim blRueckgabe As Boolean = False
        Try
            SaveTokenInRegistry(Nothing)
            blRueckgabe = True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.XPTRACE_FILE) Then
                oXPTrace.Monitor("LogOff", "Fehler: " & ex.Message)
            End If
        End Try

        Return blRueckgabe
    End Function


#End Region


    ''' <summary>
    ''' Values for the SOAP header. REQUEST_TIMESTAMP is fixed when the object is created, in the
    ''' form day, month, four-digit year, hyphen, then 24-hour hours, minutes and seconds, so
    ''' reusing one Header reuses that timestamp. PARTNER_SIGNATURE is taken as given and not
    ''' computed in this class.
    ''' </summary>
    Public Class Header
        Public PARTNER_ID As String
        Public REQUEST_TIMESTAMP As String = Now.ToString("ddMMyyyy-HHmmss")
        Public KEY_PHASE As Integer
        Public PARTNER_SIGNATURE As String
    End Class

    <Serializable()>
    Public Class AuthenticateUserRequest
        Private usernameField As String
        Private passwordField As String

        Public Sub New()
        End Sub

        Public Property username As String
            Get
                Return usernameField
            End Get
            Set(value As String)
                usernameField = value
            End Set
        End Property

        Public Property password As String
            Get
                Return passwordField
            End Get
            Set(value As String)
                passwordField = value
            End Set
        End Property
    End Class


    <Serializable()>
    Public Class RetrievePreviewVoucherPNGRequest
        Private sProductCode As String
        Private sImageID As String
        Private sVoucherLayout As String

        Public Sub New()
            sProductCode = Nothing
            sImageID = Nothing
            sVoucherLayout = Nothing
        End Sub

        ''' <summary>
        ''' Both arguments must be non-Nothing, otherwise it throws; empty strings are accepted.
        ''' imageID is left Nothing, so its element is omitted.
        ''' </summary>
        Public Sub New(sProdCode As String, sVoucher As String)
            If Not sProdCode Is Nothing AndAlso Not sVoucher Is Nothing Then
                sProductCode = sProdCode
                sVoucherLayout = sVoucher
            Else
                Throw New Exception("Produktcode oder Voucherlayout nicht definiert!")
            End If
        End Sub

        Public Property productCode As String
            Get
                Return sProductCode
            End Get
            Set(value As String)
                sProductCode = value
            End Set
        End Property
        Public Property imageID As String
            Get
                Return sImageID
            End Get
            Set(value As String)
                sImageID = value
            End Set
        End Property

        Public Property voucherLayout As String
            Get
                Return sVoucherLayout
            End Get
            Set(value As String)
                sVoucherLayout = value
            End Set
        End Property
    End Class

    <Serializable()>
    Public Class Positions

        Private iProduktcode As Integer
        Private sVoucherLayout As String

        Public Property productCode As Integer
            Get
                Return iProduktcode
            End Get
            Set(value As Integer)
                iProduktcode = value
            End Set
        End Property

        Public Property voucherLayout As String
            Get
                Return sVoucherLayout
            End Get
            Set(value As String)
                sVoucherLayout = value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' An empty or Nothing layout defaults to "FrankingZone". CheckoutShoppingCart uses the
        ''' parameterless constructor instead, so a Nothing layout there is omitted from the
        ''' request.
        ''' </summary>
        Public Sub New(iProdCode As Integer, sLayout As String)
            iProduktcode = iProdCode
            If String.IsNullOrEmpty(sLayout) Then
                sLayout = "FrankingZone"
            End If
            sVoucherLayout = sLayout
        End Sub

    End Class

    <Serializable()>
    Public Class CheckoutShoppingCartPNGRequest

        Private sUserToken As String
        Private iProduktPreisliste As Integer
        Private oPosition As Positions
        Private iTotal As Integer

        Public Property userToken As String
            Get
                Return sUserToken
            End Get
            Set(value As String)
                sUserToken = value
            End Set
        End Property

        Public Property ppl As Integer
            Get
                Return iProduktPreisliste
            End Get
            Set(value As Integer)
                iProduktPreisliste = value
            End Set
        End Property

        Public Property positions As Positions
            Get
                Return oPosition
            End Get
            Set(value As Positions)
                oPosition = value
            End Set
        End Property

        Public Property total As Integer
            Get
                Return iTotal
            End Get
            Set(value As Integer)
                iTotal = value
            End Set
        End Property

        Public Sub New()
            sUserToken = Nothing
            iProduktPreisliste = 0
            oPosition = Nothing
            iTotal = 0
        End Sub

        Public Sub New(sToken As String, iPreisliste As Integer, oPos As Positions, iWarenwert As Integer)
            sUserToken = sToken
            iProduktPreisliste = iPreisliste
            oPosition = oPos
            iTotal = iWarenwert
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a tag name to look up in a SOAP answer with the value found there. The name must hold
    ''' more than whitespace, otherwise the constructor throws.
    ''' </summary>
    Friend Class SOAPFelder
        Private sFeldName As String
        Private sFeldWert As String

        Public Sub New(sName As String)
            If (Not sName Is Nothing) AndAlso sName.Trim.Length > 0 Then
                sFeldName = sName
                sFeldWert = Nothing
            Else
                Throw New Exception("Feldname nicht definiert!")
            End If
        End Sub
        Public ReadOnly Property FeldName As String
            Get
                Return sFeldName
            End Get
        End Property


        ''' <summary>
        ''' Nothing until DeSerializeSOAPMessage finds the tag. It then holds the element's inner
        ''' XML as text.
        ''' </summary>
        Public Property FeldWert As String
            Get
                Return sFeldWert
            End Get
            Set(value As String)
                sFeldWert = value
            End Set
        End Property
    End Class

End Class
End Namespace
