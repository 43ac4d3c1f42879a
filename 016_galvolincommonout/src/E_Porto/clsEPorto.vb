' Buys and previews postage marks through a SOAP web service and hands them to the application as
' paths of PNG images. The outer class loads the product price list and builds a signed request
' header for each call. The list comes from a downloaded update file when the settings name one
' that exists, otherwise from an embedded CSV resource. All network work goes through the nested
' proxy class. The proxy logs in, keeps the returned token and wallet balance in RAclsRegistry
' settings for ten minutes, and fetches preview images. For a purchase it first obtains a shop
' order id, then posts the cart, downloads and unpacks the ZIP holding the mark, and appends a
' line to a monthly CSV journal. LoginEPorto must run before HoleFrankierVermerk, because checkout
' refuses to run without the token that authentication sets.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Security.Cryptography
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.contracts


Namespace E_Porto

    Public Class clsEPorto

        'Standardlayout zur Rückgabe der Frankier- bzw. Adressfeldmöglichkeiten
        Public Enum LayoutMode As Short
            LayoutMode_FrankingZone = 0
            LayoutMode_AddressZone = 1
        End Enum

        ''' <summary>
        ''' Created in _New before the price list is read. LoginEPorto attaches its own handler for
        ''' the terms event only while a login runs.
        ''' </summary>
        Private WithEvents oProxy As clsRA_EPorto
        ''' <summary>
        ''' Filled once by LeseProduktliste in _New. Lookups by product code take the first entry
        ''' that matches.
        ''' </summary>
        Private oProduktListe As List(Of Produkt)

        ''' <summary>
        ''' Default price list number. The proxy starts with it and may replace it with the version
        ''' taken from the update XML or from the settings.
        ''' </summary>
        Friend Const PREISLISTEN_NUMMER As Integer = 24
        ''' <summary>
        ''' Embedded resource used when no update file is available. GetFilenameVersion reads its
        ''' digits 241 as version 24.1, which is the threshold CheckForUpdates compares against.
        ''' </summary>
        Friend Const PREISLISTE_FILE As String = "ppl_v241.csv"
        ''' <summary>
        ''' Raw layout string that every request sends as voucherLayout. The constructor stores
        ''' whatever non-empty string it receives, so it can hold values other than the two
        ''' constants below.
        ''' </summary>
        Private FrankingMode As String              'Adress-/Frankierzone

        Private Const _FRANKING As String = "FrankingZone"
        Private Const _ADDRESS As String = "AddressZone"

        'Event-Table
        Public Delegate Sub OnTermsOfConditionRequestHandler(ByVal sender As Object, ByVal e As EventArgs)
        Public Event OnTermsOfConditionRequest As OnTermsOfConditionRequestHandler
        ''' <summary>
        ''' Read from the proxy, whose value may have changed during the update check or a settings
        ''' read since construction.
        ''' </summary>
        Public ReadOnly Property Preisliste As Integer
            Get
                Return Me.oProxy.Preisliste
            End Get
        End Property

        ''' <summary>
        ''' Returns a new BindingList over a copy of the list. Adding or removing items in the
        ''' binding list leaves the internal list unchanged, but the Produkt objects themselves are
        ''' shared.
        ''' </summary>
        Public ReadOnly Property Produktliste As BindingList(Of Produkt)
            Get
                Return New BindingList(Of Produkt)(oProduktListe.ToList)
            End Get
        End Property
        ''' <summary>
        ''' Balance in currency units. The service reports cents, which the proxy divides by 100
        ''' before storing, e.g. 1250 becomes 12.5.
        ''' </summary>
        Public ReadOnly Property Portokassenwert() As Double
            Get
                Return Me.oProxy.Portokasse
            End Get
        End Property
        Public ReadOnly Property LetzteKaufsumme() As Double
            Get
                Return Me.oProxy.LetzteKaufsumme
            End Get
        End Property

        ''' <summary>
        ''' Reads 0 until a checkout response has confirmed a positive shop order id.
        ''' </summary>
        Public ReadOnly Property LetzteBestellnummer() As Long
            Get
                Return Me.oProxy.ShopOrderID
            End Get
        End Property
        ''' <summary>
        ''' Any stored string other than "AddressZone" reads back as franking zone. For example, a
        ''' constructor argument of "Foo" is sent to the service unchanged but reported here as
        ''' LayoutMode_FrankingZone.
        ''' </summary>
        Public Property FrankierLayoutModus As LayoutMode
            Get
                Dim oResult As LayoutMode = LayoutMode.LayoutMode_FrankingZone
                'Adress-/Frankierzone
                If FrankingMode = _ADDRESS Then
                    oResult = LayoutMode.LayoutMode_AddressZone
                End If
                Return oResult
            End Get
            Set(Value As LayoutMode)
                ' Setting the property always stores one of the two known strings. Values outside
                ' the enum also map to franking zone.
                Select Case Value
                    Case LayoutMode.LayoutMode_AddressZone
                        FrankingMode = _ADDRESS
                    Case LayoutMode.LayoutMode_FrankingZone
                        FrankingMode = _FRANKING
                    Case Else
                        FrankingMode = _FRANKING
                End Select
            End Set
        End Property

        Public Sub New()
            'Frankierzone als Standard annehmen
            _New(_FRANKING)
        End Sub
        ''' <summary>
        ''' A null or empty layout falls back to franking zone in _New. Any other text is kept as
        ''' given.
        ''' </summary>
        Public Sub New(ByVal Layout As String)
            _New(Layout)
        End Sub
        ''' <summary>
        ''' Shared by both constructors so that the layout default and the order of initialisation
        ''' stay in one place.
        ''' </summary>
        Private Sub _New(ByVal Layout As String)
            If Not String.IsNullOrEmpty(Layout) Then
                FrankingMode = Layout
            Else
                FrankingMode = _FRANKING
            End If
            ' The proxy must exist before LeseProduktliste runs, because the list source is chosen
            ' from the proxy's UpdateFile property. The proxy constructor also runs the update
            ' check and reads the stored balance.
            oProxy = New clsRA_EPorto
            oProduktListe = New List(Of Produkt)
            LeseProduktliste(oProduktListe)
        End Sub
#Region "Schnittstellen"
        '================================================================================================================================            
        'PrivateMember: BerechnePrüfsumme
        '
        'Beschreibung: Berechnet aus einer eigenen Funktion eine PrüfSumme aus
        '               Es wird Seriennummer + Datum + Schlüssel verwendet um so mit
        '               der MD5-Klasse einen Prüf-String aus 8 Zeichen zu erstellen
        'Parameter: PartnerID
        '           RequestTimeStamp z.B. 08072009-191954
        '           KeyPhase 1=Test 2=Prod
        '           Key=einen von Inet.Marke vorgegebener String aus dem Hauptschlüssel
        'Rückgabe: PrüfSumme
        '================================================================================================================================
        Private Function BerechnePrüfsumme(ByVal sPartnerID As String, ByVal sReqTimeStamp As String,
                                           ByVal iKeyPhase As Int32, ByVal sKey As String) As String
            ' Builds the joined string PartnerID::Timestamp::KeyPhase::Key. For example, phase 1
            ' puts "1" in the third field. The result is hashed to eight lowercase hex characters.
            Return BerechnePrüfsummeAusFeld(New String() {sPartnerID, sReqTimeStamp,
                                                         iKeyPhase.ToString, sKey})

        End Function

        '================================================================================================================================
        'Function: LoginEPorto
        '
        'Beschreibung: Loggt den angegebenen Anwender ing E-Porto ein    
        '
        'Parameter:     User, Kennwort
        '================================================================================================================================
        Public Function LoginEPorto(ByVal sBenutzer As String, ByVal sKennwort As String) As Boolean
            ' Returns the proxy's result. A login skipped because of a still valid cached token
            ' also counts as success.
            Dim bResult As Boolean
            Dim oHeader As Header = GenerateHeader()

            ' Forwarding is attached only around the call. A terms-and-conditions flag raised by
            ' the service during this login surfaces as OnTermsOfConditionRequest to the caller.
            AddHandler oProxy.OnTermsAndConditions, AddressOf AGBRequest
            bResult = Me.oProxy.AuthenticateOneClick(oHeader, sBenutzer, sKennwort)
            RemoveHandler oProxy.OnTermsAndConditions, AddressOf AGBRequest
            Return bResult
        End Function
        ''' <summary>
        ''' Re-raises the proxy event with this instance as sender, so subscribers never see the
        ''' nested proxy object.
        ''' </summary>
        Private Sub AGBRequest(ByVal sender As Object, ByVal e As System.EventArgs)
            RaiseEvent OnTermsOfConditionRequest(Me, EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' Each call builds a new header, so its timestamp is the moment the request is prepared.
        ''' </summary>
        Private Function GenerateHeader() As Header
            Dim oHeader As Header = New Header
            With oHeader
                .KEY_PHASE = 1
                .PARTNER_ID = "YOUR_PARTNER_ID"
                ' The signature uses the same REQUEST_TIMESTAMP string that GenerateSOAPHeader
                ' later writes into the envelope, so the two values agree. The key is
                ' Base64-decoded before hashing. The phase passed to the checksum must equal
                ' KEY_PHASE.
                .PARTNER_SIGNATURE = BerechnePrüfsumme("YOUR_PARTNER_ID", .REQUEST_TIMESTAMP, 1, DeCryptKey("YOUR_PARTNER_KEY_BASE64"))
            End With
            Return oHeader
        End Function
        ''' <summary>
        ''' Returns False only when no proxy exists or the proxy reports a failure. The proxy's
        ''' LogOff removes the cached token from the settings.
        ''' </summary>
        Public Function Logoff() As Boolean
            Dim bResult As Boolean = False
            If Me.oProxy IsNot Nothing Then
                bResult = Me.oProxy.LogOff
            End If
            Return bResult
        End Function

        '=================================================================================================================================
        'Function: HoleVorschauFrankierVermerk
        'Beschreibung: Holt für eine angegebene Produkt- und Preisliste den QUERY-Frankiervermerk
        'Parameter: ProduktCode
        '=================================================================================================================================
        Public Function HoleVorschauFrankierVermerk(iProduktCode As Integer) As String
            Dim oHeader As Header
            Dim sResult As String = Nothing

            Try
                oHeader = GenerateHeader()

                ' Returns Nothing when the service sends no image link or the download leaves no
                ' file. Exceptions from the proxy, which carry a server-error prefix, are shown in
                ' a message box rather than passed on.
                If Me.oProxy.RetrievePreviewVoucher(oHeader, iProduktCode, FrankingMode) Then
                    sResult = oProxy.VorschauFrankiervermerk
                End If
            Catch ex As Exception
                RARuntime.Instance.RAMsgBoxEx(ex.Message, "E-Porto - Fehler", MessageBoxButtons.OK)
            End Try
            Return sResult
        End Function

        '=================================================================================================================================
        'Function: HoleFrankierVermerk
        'Beschreibung: Holt für eine angegebene Produkt- und Preisliste den Frankie-Vermerk
        'Parameter: ProduktCode, Preisliste
        '                   sAktennummer: Aktennummer als String
        '=================================================================================================================================
        Public Function HoleFrankierVermerk(iProduktCode As Integer, iPreisliste As Integer, Optional sAktennummer As String = "") As String
            Dim oHeader As Header
            Dim sResult As String = Nothing

            Try
                oHeader = GenerateHeader()

                ' The total is taken from the local price list. An unknown product code gives 0,
                ' which is sent as a total of 0 cents.
                Dim dWarenwert As Double = HoleWarenwert(iProduktCode)
                ' On success the result is the path of the renamed PNG in the temp folder.
                ' Failures inside checkout are reported by the proxy itself, and this method then
                ' returns Nothing.
                If oProxy.CheckoutShoppingCart(oHeader, iProduktCode, iPreisliste, dWarenwert, FrankingMode, sAktennummer) Then
                    sResult = Me.oProxy.Frankiervermerk
                End If
            Catch ex As Exception
                RARuntime.Instance.RAMsgBoxEx(ex.Message, "E-Porto - Fehler", MessageBoxButtons.OK)
            End Try
            Return sResult
        End Function
#End Region

#Region "private"

        '================================================================================================================================            
        'PrivateMember: BerechnePrüfsummeAusFeld
        '
        'Beschreibung: Berechnet aus einer eigenen Funktion eine PrüfSumme aus beliebigen Informationen
        '               die in Feldern als Strings hinterlegt werden
        '               Es wird ein dieser Inhalt mit der MD5-Klasse ein Prüf-String aus 8 Zeichen ausgewertet
        'Parameter: Array sInhalt
        '
        'Rückgabe: PrüfSumme
        '================================================================================================================================
        Friend Function BerechnePrüfsummeAusFeld(ByVal sInhalt() As String) As String
            ' A null array gives an empty string. Entries are trimmed and nulls become empty in
            ' place, so the caller's array is changed. For example, {" A ", Nothing} becomes {"A",
            ' ""} and is joined to "A::".
            Dim sErgebnis As String = String.Empty
            If sInhalt IsNot Nothing Then
                For i As Integer = 0 To sInhalt.Length - 1
                    If sInhalt(i) Is Nothing Then
                        sInhalt(i) = String.Empty
                    Else
                        sInhalt(i) = Trim(sInhalt(i))
                    End If
                Next
                Dim sCrcString As String = Join(sInhalt, "::")
                sErgebnis = BerechneMD5(sCrcString)
            End If
            Return sErgebnis
        End Function
        ''' <summary>
        ''' Produces the eight-character checksum: Latin-1 bytes go through MD5, and the first bytes
        ''' of the hash are written as lowercase hex.
        ''' </summary>
        Private Function BerechneMD5(ByVal sInhalt As String) As String
            Dim arrB1(), arrB2() As Byte
            Dim arrB3(7) As Byte
            Dim sErgebnis As String = String.Empty

            If sInhalt IsNot Nothing Then

                'String in Byte kodieren
                arrB2 = System.Text.Encoding.GetEncoding(28591).GetBytes(sInhalt)

                'Hash erzeugen
                Using oMD5 As New MD5CryptoServiceProvider
                    arrB1 = oMD5.ComputeHash(arrB2)
                End Using
                ' Only the first 8 of the 16 MD5 bytes are kept.
                Array.Copy(arrB1, arrB3, 8)

                'Hash als Hexc-String zurückliefern
                sErgebnis = String.Empty
                For i As Integer = 0 To arrB3.Length - 1
                    sErgebnis &= WandleInHexString(arrB3(i)).ToLower
                Next
            End If
            ' The 8 bytes give 16 hex characters. Substring keeps the first 8 of them, which are
            ' the first four hash bytes.
            Return sErgebnis.Substring(0, 8)
        End Function

        Private Function DeCryptKey(ByVal sKey As String) As String
            ' Decodes Base64 and reads the bytes with the system's default ANSI code page. Input
            ' that is not valid Base64 throws a FormatException.
            Return System.Text.Encoding.Default.GetString(System.Convert.FromBase64String(sKey))
        End Function

        ''' <summary>
        ''' Returns the price of the first product whose code matches, or 0.0 when none matches.
        ''' </summary>
        Private Function HoleWarenwert(iProduktCode As Integer) As Double
            Dim dErgebnis As Double = 0.0
            For Each oProdukt As Produkt In oProduktListe
                If oProdukt.Produktcode = iProduktCode Then
                    dErgebnis = oProdukt.Produktpreis
                    Exit For
                End If
            Next
            Return dErgebnis
        End Function

        ''' <summary>
        ''' Pads single-digit results to two characters, e.g. 5 gives "05" and 171 gives "AB".
        ''' Callers lowercase the result.
        ''' </summary>
        Private Function WandleInHexString(iWert As Integer) As String
            Dim sResult As String
            sResult = Hex(iWert)
            If sResult.Length < 2 Then
                sResult = "0" & sResult
            End If
            Return sResult
        End Function

        ''' <summary>
        ''' Empty handler for the WithEvents declaration. The forwarding to callers happens through
        ''' AGBRequest, which LoginEPorto attaches.
        ''' </summary>
        Private Sub oProxy_OnTermsAndConditions(ByVal sender As Object, ByVal e As System.EventArgs) Handles oProxy.OnTermsAndConditions

        End Sub

        ''' <summary>
        ''' Reads an embedded text resource as UTF-8. Any failure, including a missing resource, is
        ''' swallowed and returns an empty string.
        ''' </summary>
        Private Shared Function HoleDatei(ByVal sName As String) As String
            Dim oStream As Stream = Nothing
            Dim oReader As StreamReader = Nothing
            Dim sResult As String = String.Empty

            Try
                Dim oAssembly As Assembly = Assembly.GetExecutingAssembly
                ' Resource names carry the assembly's namespace prefix, e.g. "ppl_v241.csv" is
                ' looked up as "galvolin.common.out.ppl_v241.csv".
                If Not sName.StartsWith("galvolin.common.out") Then
                    sName = "galvolin.common.out." & sName
                End If
                oStream = oAssembly.GetManifestResourceStream(sName)
                oReader = New StreamReader(oStream, System.Text.Encoding.UTF8)
                sResult = oReader.ReadToEnd
                oReader.Close()
            Catch ex As Exception
            Finally
                If oReader IsNot Nothing Then
                    oReader.Dispose()
                End If
                If oStream IsNot Nothing Then
                    oStream.Dispose()
                End If
            End Try
            Return sResult
        End Function

        ''' <summary>
        ''' Parses the semicolon-separated price list into Produkt objects, which are added to the
        ''' oProduktListe field.
        ''' </summary>
        Private Sub LeseProduktliste(oListe As List(Of Produkt))
            Dim sDatei As String
            ' Non-null only when the settings name an update file that exists in the E-Porto data
            ' folder. Reading this property also updates the proxy's price list number from the
            ' settings.
            Dim sNewListe As String = Me.oProxy.UpdateFile
            If Not sNewListe Is Nothing Then
                sDatei = File.ReadAllText(sNewListe)
            Else
                sDatei = HoleDatei(PREISLISTE_FILE)
            End If
            Dim Zeilen() As String
            ' Lines are split on CR LF only. Empty trailing lines produce a single field and are
            ' skipped by the Length check below.
            Zeilen = Split(sDatei, vbCrLf)
            Dim Register() As String
            Dim oProdukt As Produkt
            ' The newer format is recognised by its first line starting with the PROD_GUEAB column
            ' header. That header line is then skipped explicitly.
            Dim bNewStyle As Boolean = Zeilen(0).StartsWith("PROD_GUEAB")

            For Each sZeile As String In Zeilen
                Register = Split(sZeile, ";")
                ' Rows with at least two fields are parsed. Code reads column 2, text column 4,
                ' price column 5, and the extra text column 20 in the new layout or column 41 in
                ' the old one.
                If Register.Length > 1 Then
                    If bNewStyle Then
                        'Neue Liste, keine Kopfzeile
                        If Not sZeile.StartsWith("PROD_GUEAB") Then
                            oProdukt = New Produkt
                            oProdukt.cj = Register(4)
                            oProdukt.Produktcode = Val(Register(2))
                            ' Val always uses a dot as the decimal separator, so the comma is
                            ' replaced first, e.g. "0,85" becomes "0.85" and then 0.85.
                            oProdukt.Produktpreis = Val(Register(5).Replace(",", "."))
                            oProdukt.Zusatz = Register(20)
                            ' Rows whose code column is not numeric, such as an old-format header,
                            ' give 0 from Val and are dropped here.
                            If oProdukt.Produktcode > 0 Then
                                oProduktListe.Add(oProdukt)
                            End If
                        End If
                    Else
                        oProdukt = New Produkt
                        oProdukt.cj = Register(4)
                        oProdukt.Produktcode = Val(Register(2))
                        oProdukt.Produktpreis = Val(Register(5).Replace(",", "."))
                        oProdukt.Zusatz = Register(41)
                        If oProdukt.Produktcode > 0 Then
                            oProduktListe.Add(oProdukt)
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Linear search by product code. Returns Nothing when no product matches.
        ''' </summary>
        Public Function HoleProdukt(ByVal iProduktID As Integer) As Produkt
            Dim oProdukt As Produkt = Nothing
            For Each oEinzel As Produkt In oProduktListe
                If oEinzel.Produktcode = iProduktID Then
                    oProdukt = oEinzel
                    Exit For
                End If
            Next
            Return oProdukt
        End Function
#End Region

        ''' <summary>
        ''' Carries the partner fields that GenerateSOAPHeader writes into every SOAP envelope.
        ''' </summary>
        Public Class Header
            Public PARTNER_ID As String
            Public KEY_PHASE As Integer
            Public PARTNER_SIGNATURE As String
            Public TIMESTAMP As DateTime

            Public Sub New()
                ' The timestamp is fixed when the header is created. Both the signature and the
                ' envelope read this same value.
                TIMESTAMP = Now
            End Sub

            ''' <summary>
            ''' Day-first format with no separators inside the date, e.g. 8 July 2009 19:19:54 gives
            ''' "08072009-191954".
            ''' </summary>
            Public Function REQUEST_TIMESTAMP() As String
                Return TIMESTAMP.ToString("ddMMyyyy-HHmmss")
            End Function
        End Class

        ''' <summary>
        ''' Klasse als Interface zu E-Porto
        ''' </summary>
        ''' <remarks>Einloggen im Namen des Kunden</remarks>
        Public Class clsRA_EPorto
            Implements IDisposable

            ''' <summary>
            ''' Fixed file names in the temp folder. Each new preview or purchase overwrites the
            ''' file from the previous call.
            ''' </summary>
            Private Const FRANKIERVERMERK_DATEI = "RAE_PORTOFV.PNG"
            Private Const FRANKIERVERMERK_ARCHIV = "RAE_PORTOFV.ZIP"
            Private Const FRANKIERVERMERK_VDATEI = "RAE_PORTOVFV.PNG"

            ''' <summary>
            ''' Base address for all SOAP posts. AddHTMLHeaderSOAP sets it again before each call,
            ''' because image downloads use absolute links.
            ''' </summary>
            Private Const SERVICE_URI As String = "https://internetmarke.deutschepost.de"

            Private sUserToken As String
            Private dblPortokasse As Double
            Private sPreviewFile As String
            Private sFrankingFile As String
            Private dblLetzteKaufsumme As Double
            Private iPreisliste As Integer
            ''' <summary>
            ''' Starts at -1. ShopOrderID reports 0 for any value that is not positive.
            ''' </summary>
            Private miShopOrderID As Long = -1
            Private oClient As WebClient
            Private oXPTrace As xptrace.XPTrace
#Region "Events"
            Public Event OnTermsAndConditions As OnTermsAndConditionsEventHandler
            Public Shadows Delegate Sub OnTermsAndConditionsEventHandler(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "ReadOnly-Properties"
            ''' <summary>
            ''' Besides returning the path, GetUpdateFile overwrites iPreisliste with the number
            ''' stored in the settings, if one is stored.
            ''' </summary>
            Public ReadOnly Property UpdateFile As String
                Get
                    Return GetUpdateFile()
                End Get
            End Property
            Public ReadOnly Property Preisliste As Integer
                Get
                    Return iPreisliste
                End Get
            End Property
            Public ReadOnly Property Portokasse As Double
                Get
                    Return dblPortokasse
                End Get
            End Property
            Public ReadOnly Property UserToken As String
                Get
                    Return sUserToken
                End Get
            End Property
            ''' <summary>
            ''' Returns the path only while the file still exists, so Nothing also covers a file
            ''' deleted in the meantime.
            ''' </summary>
            Public ReadOnly Property VorschauFrankiervermerk As String
                Get
                    Dim sFile As String = Nothing
                    If Not String.IsNullOrEmpty(sPreviewFile) Then
                        If File.Exists(sPreviewFile) Then
                            sFile = sPreviewFile
                        End If
                    End If
                    Return sFile
                End Get
            End Property
            Public ReadOnly Property Frankiervermerk As String
                Get
                    Dim sFile As String = Nothing
                    If Not String.IsNullOrEmpty(sFrankingFile) Then
                        If File.Exists(sFrankingFile) Then
                            sFile = sFrankingFile
                        End If
                    End If
                    Return sFile
                End Get
            End Property
            Public ReadOnly Property LetzteKaufsumme() As Double
                Get
                    Return dblLetzteKaufsumme
                End Get
            End Property
            Public ReadOnly Property ShopOrderID() As Long
                Get
                    ' Hides the -1 start value and the 0 set at the beginning of a checkout.
                    ' Callers see either a confirmed positive id or 0.
                    Dim lResult As Long = 0
                    If Me.miShopOrderID > 0 Then
                        lResult = miShopOrderID
                    End If
                    Return lResult
                End Get
            End Property
#End Region

#Region "Constructors"
            Public Sub New()
                oXPTrace = New xptrace.XPTrace("EPorto", XPtraceAssemblyDebug.fUntimed Or XPtraceAssemblyDebug.fAutoTimed)
                oClient = New WebClient()
                sUserToken = Nothing
                dblPortokasse = 0.0
                dblLetzteKaufsumme = 0.0
                sPreviewFile = Nothing
                iPreisliste = PREISLISTEN_NUMMER

                ' The update check may change iPreisliste and write a new price list file. It runs
                ' before the balance is read, and before the outer class reads UpdateFile.
                CheckForUpdates()
                ' Loads the balance saved by an earlier login or purchase, so Portokasse has a
                ' value before any login in this session.
                dblPortokasse = ReadBalance()
            End Sub
#End Region

#Region "Dispose"
            Private disposedValue As Boolean ' Zur Erkennung redundanter Aufrufe.

            ''' <summary>
            ''' Besides releasing the client and the tracer, this deletes the preview and purchased
            ''' image files from the temp folder. Callers must copy a mark before disposing if they
            ''' still need it.
            ''' </summary>
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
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
                        If Not String.IsNullOrEmpty(sPreviewFile) Then
                            If File.Exists(sPreviewFile) Then
                                DeleteFile(sPreviewFile)
                            End If
                        End If
                        If Not String.IsNullOrEmpty(sFrankingFile) Then
                            If File.Exists(sFrankingFile) Then
                                DeleteFile(sFrankingFile)
                            End If
                        End If
                    End If
                End If
                Me.disposedValue = True
            End Sub

            ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
            Public Sub Dispose() Implements IDisposable.Dispose
                ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in die Dispose(ByVal disposing As Boolean)-Methode ein.
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region

#Region "Private"
            ''' <summary>
            ''' Returns the runtime data path followed by "E-Porto", creating the folder if needed.
            ''' Returns Nothing when the folder cannot be created, and callers then skip writing.
            ''' </summary>
            Private Function GetBasisPfad() As String
                Dim sPfad As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) _
                    & "E-Porto"
                If Not System.IO.Directory.Exists(sPfad) Then
                    Try
                        System.IO.Directory.CreateDirectory(sPfad)
                    Catch ex As Exception
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                            oXPTrace.Monitor("E-Porto", "create folder", ex.Message)
                        End If
                        sPfad = Nothing
                    End Try
                End If
                Return sPfad
            End Function
            'Suche im Internet nach Updw (www.deutschepost.de/internetmarke, Downloads für Partnersysteme, aktuelle Preisliste für App- und Web-Schnittstelle e-Porto (*.zip))
            Private Function CheckForUpdates() As Boolean
                Dim bResult As Boolean = False 'Vorbelegung
                Dim oClientUpdate As WebClient
                Dim sXML As String
                Dim bDaten() As Byte
                Dim sActual As String = Nothing
                Dim sLink As String
                Dim sData As String = Nothing

                If oXPTrace.RADebugFlag(XPtraceSysDebug.fFlow) Then
                    oXPTrace.Monitor("CheckForUpdates")
                End If
                ' The stored check date comes from GetLastCheckDate, which yields yesterday when
                ' nothing is stored, so the first run always checks online.
                If GetLastCheckDate() < Now.ToShortDateString Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("CheckForUpdates", "start check NEW")
                    End If
                    oClientUpdate = New WebClient
                    oClientUpdate.BaseAddress = "https://www.deutschepost.de"
                    Try
                        'Aktualität abfragen
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                        bDaten = oClientUpdate.DownloadData("https://www.deutschepost.de/content/dam/mlm.nf/dpag/technische_downloads/update_internetmarke/ppl_update.xml")
                        sXML = System.Text.Encoding.UTF8.GetString(bDaten)
                        ' Also updates iPreisliste from the version found in the XML.
                        sLink = GetProduktListePfad(sXML)
                        If sLink IsNot Nothing Then
                            sActual = Path.GetFileName(sLink)
                            ' The link is split into a base folder and a file name, so the
                            ' download below requests the file name relative to that base, e.g. a
                            ' link ending in "ppl_v251.csv" gives sActual "ppl_v251.csv".
                            sLink = sLink.Replace(Path.GetFileName(sLink), String.Empty)
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("CheckForUpdates", sActual)
                            End If
                        End If
                        If sActual IsNot Nothing Then
                            ' File name digits are read as tenths, e.g. "ppl_v251.csv" gives 25.1,
                            ' which is above 24.1 and triggers the download. "ppl_v241.csv" gives
                            ' exactly 24.1 and is skipped.
                            If GetFilenameVersion(sActual) > 24.1 Then
                                If oXPTrace.RADebugFlag Then
                                    oXPTrace.Monitor("CheckForUpdates", "try download")
                                End If
                                oClientUpdate.BaseAddress = sLink
                                Try
                                    sData = oClientUpdate.DownloadString(sActual)
                                Catch ex As Exception
                                    If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                                        oXPTrace.Monitor("CheckForUpdates", "DownloadString", ex.Message)
                                    End If
                                    sData = Nothing
                                End Try
                            Else
                                If oXPTrace.RADebugFlag Then
                                    oXPTrace.Monitor("CheckForUpdates", "no need for update")
                                End If
                            End If
                        Else
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("CheckForUpdates", "updatelink empty")
                            End If
                        End If
                        ' Only a successful download sets bResult. When no newer list exists, the
                        ' check date is not saved and the online check repeats at the next
                        ' construction.
                        If Not String.IsNullOrEmpty(sData) Then
                            Dim sPfad As String = GetBasisPfad()
                            If Not String.IsNullOrEmpty(sPfad) Then
                                sPfad = RARuntime.Instance.RAAddBackSlash(sPfad)
                                sPfad &= sActual
                                If File.Exists(sPfad) Then
                                    Dim sError As String = DeleteFile(sPfad)
                                    If Not sError Is Nothing Then
                                        If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                                            oXPTrace.Monitor("CheckForUpdates", "delete old file", sError)
                                        End If
                                    End If
                                End If
                                ' Written into the data folder under the downloaded file name.
                                ' That name is saved in the settings below and is later resolved
                                ' by GetUpdateFile.
                                File.WriteAllText(sPfad, sData)
                            End If
                            bResult = True
                        End If
                    Catch ex As Exception
                        TraceErrorComplete(oXPTrace, "CheckForUpdates", ex.Message, Err.Number)
                    End Try
                    ' Records the date, file name and current iPreisliste together, so all three
                    ' stay consistent for the next run.
                    If bResult Then
                        SaveUpdateCheck(Now, sActual)
                    End If
                Else
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("CheckForUpdates", "already checked")
                    End If
                    ' On a later run the same day, success means an update file from an earlier
                    ' check still exists.
                    If GetUpdateFile() IsNot Nothing Then
                        bResult = True
                    End If
                End If
                If oXPTrace.RADebugFlag(XPtraceSysDebug.fReturn) Then
                    oXPTrace.Monitor("CheckForUpdates", bResult.ToString)
                End If
                Return bResult
            End Function
            ''' <summary>
            ''' Extracts the update link from the XML by plain text search. As a side effect it sets
            ''' iPreisliste to the version found, or keeps the current number when the XML has no
            ''' version element.
            ''' </summary>
            Private Function GetProduktListePfad(ByVal sSource As String) As String
                Dim sResult As String = Nothing
                Dim iPosA, iPosB, iVersion As Integer
                Try
                    ' Looks for the app block with this fixed id. Matching runs on a lowercased
                    ' copy, so the id in the XML may use any letter case.
                    iPosA = sSource.ToLower.IndexOf("<app id=""{39b668b0-f830-43af-a237-4aeb44ff323e}"">")
                    If iPosA >= 0 Then
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("CheckForUpdates", "ID found")
                        End If
                        iPosB = sSource.ToLower.IndexOf("</app>", iPosA)
                        If iPosB < 0 Then
                            iPosB = sSource.Length
                        End If
                        ' Adds 6, the length of "</app>", so the block includes its closing tag.
                        Dim sEinzel As String = sSource.Substring(iPosA, iPosB - iPosA + 6)
                        If Not sEinzel.ToLower.Contains("</updatelink>") Then
                            ' When the first matching block has no update link, the search
                            ' continues after that block for a second block with the same id, and
                            ' that one is used.
                            iPosA = sSource.ToLower.IndexOf("<app id=""{39b668b0-f830-43af-a237-4aeb44ff323e}"">", iPosA + sEinzel.Length - 1)
                            If iPosA >= 0 Then
                                If oXPTrace.RADebugFlag Then
                                    oXPTrace.Monitor("CheckForUpdates", "ID found once more")
                                End If
                                iPosB = sSource.ToLower.IndexOf("</app>", iPosA)
                                If iPosB < 0 Then
                                    iPosB = sSource.Length
                                End If
                                sSource = sSource.Substring(iPosA, iPosB - iPosA + 6)
                            Else
                                sSource = String.Empty
                            End If
                        Else
                            sSource = sEinzel
                        End If
                    End If
                    ' Uses the last version element. The text from there up to and including
                    ' "</updatelink>" (13 characters) becomes the new search range.
                    iPosA = sSource.ToLower.LastIndexOf("<version>")
                    If iPosA >= 0 Then
                        iPosB = sSource.ToLower.IndexOf("</updatelink>", iPosA)
                        If iPosB < 0 Then
                            iPosB = sSource.Length
                        End If
                        sSource = sSource.Substring(iPosA, iPosB - iPosA + 13)
                    End If
                    iPosA = sSource.ToLower.IndexOf("<version>")
                    If iPosA >= 0 Then
                        ' Skips the 9 characters of "<version>". The text up to "</version>" is
                        ' read with Val, e.g. "25" gives 25.
                        iPosA = iPosA + 9
                        iPosB = sSource.ToLower.IndexOf("</version>")
                        If iPosB < 0 Then
                            iPosB = sSource.Length
                        End If
                        iVersion = Val(sSource.Substring(iPosA, iPosB - iPosA))
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("CheckForUpdates", "Version needed = " & iVersion.ToString)
                        End If
                    Else
                        iVersion = iPreisliste
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("CheckForUpdates", "Minimal Version = " & iVersion.ToString)
                        End If
                    End If
                    ' This number is later sent as ppl in checkout requests and saved to the
                    ' settings by SaveUpdateCheck.
                    iPreisliste = iVersion
                    iPosA = sSource.ToLower.IndexOf("<updatelink>")
                    If iPosA >= 0 Then
                        ' Skips the 12 characters of "<updatelink>". Line breaks inside the link
                        ' text are removed.
                        iPosA = iPosA + 12
                        iPosB = sSource.ToLower.IndexOf("</updatelink>", iPosA)
                        If iPosB < 0 Then
                            iPosB = sSource.Length
                        End If
                        sResult = sSource.Substring(iPosA, iPosB - iPosA)
                        sResult = sResult.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)
                    Else
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("CheckForUpdates", "updatelink MISSING")
                        End If
                    End If
                Catch ex As Exception
                    TraceErrorComplete(oXPTrace, "GetProduktListe", ex.Message, Err.Number)
                End Try
                Return sResult
            End Function
            ''' <summary>
            ''' Strips leading non-digit characters, reads the number with Val and divides by 10,
            ''' e.g. "ppl_v241.csv" becomes "241.csv", then 241, then 24.1. A name without digits
            ''' gives 0.
            ''' </summary>
            Private Function GetFilenameVersion(sFilename As String) As Double
                Dim dResult As Double
                Dim sVers As String

                If sFilename Is Nothing Then
                    sFilename = String.Empty
                End If
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("GetFilenameVersion", sFilename)
                End If
                While sFilename.Length > 0 AndAlso Not IsNumeric(sFilename.Substring(0, 1))
                    If sFilename.Length > 1 Then
                        sFilename = sFilename.Substring(1)
                    Else
                        sFilename = String.Empty
                    End If
                End While
                sVers = sFilename
                dResult = Val(sVers)
                dResult = dResult / 10
                Return dResult
            End Function
            ''' <summary>
            ''' Returns the full path of the update file named in the settings, or Nothing if no
            ''' name is stored, the data folder is unavailable or the file is gone.
            ''' </summary>
            Private Function GetUpdateFile() As String
                Dim sIniFile As String = Nothing
                Dim sPreislisteFile As String = Nothing
                Dim sReturnFile As String = Nothing
                Dim RAReg As New RAclsRegistry With {.ProductName = "SELVOLIO", .Company = "SELVOLIO"}
                RAReg.QueryUserInformationString("E-Porto", "UpdateFile", sIniFile)
                RAReg.QueryUserInformationString("E-Porto", "Preisliste", sPreislisteFile)
                If Not String.IsNullOrEmpty(sPreislisteFile) Then
                    ' Reading the stored number here means every access to UpdateFile can replace
                    ' a price list number set earlier, for example from the update XML.
                    iPreisliste = Val(sPreislisteFile)
                End If
                If Not String.IsNullOrEmpty(sIniFile) Then
                    sReturnFile = GetBasisPfad()
                    If Not sReturnFile Is Nothing Then
                        sReturnFile = RARuntime.Instance.RAAddBackSlash(sReturnFile) & sIniFile
                        If Not File.Exists(sReturnFile) Then
                            sReturnFile = Nothing
                        End If
                    End If
                End If
                Return sReturnFile
            End Function
            ''' <summary>
            ''' A Nothing file name is stored as an empty string, which GetUpdateFile treats as no
            ''' update file.
            ''' </summary>
            Private Sub SaveUpdateCheck(dZeitpunkt As DateTime, sUpdFile As String)
                Dim RAReg As New RAclsRegistry
                If sUpdFile Is Nothing Then
                    sUpdFile = String.Empty
                End If
                RAReg.ProductName = "SELVOLIO"
                RAReg.Company = "SELVOLIO"
                RAReg.WriteUserInformationString("E-Porto", "Update", dZeitpunkt.ToShortDateString)
                RAReg.WriteUserInformationString("E-Porto", "UpdateFile", sUpdFile)
                RAReg.WriteUserInformationString("E-Porto", "Preisliste", iPreisliste.ToString)
            End Sub
            ''' <summary>
            ''' Returns only the date part. With no stored value it returns yesterday, so a first
            ''' check is always due.
            ''' </summary>
            Private Function GetLastCheckDate() As Date
                Dim sDate As String = ReadFromIni("Update")
                Dim dTemp As DateTime
                If String.IsNullOrEmpty(sDate) Then
                    dTemp = Now
                    dTemp = dTemp.AddDays(-1)
                    GetLastCheckDate = CDate(dTemp.ToShortDateString)
                Else
                    dTemp = CDate(sDate)
                    GetLastCheckDate = CDate(dTemp.ToShortDateString)
                End If
            End Function
            ''' <summary>
            ''' Clears all headers first, because the image downloads replace them with a user-agent
            ''' header. It must therefore run before every SOAP post.
            ''' </summary>
            Private Sub AddHTMLHeaderSOAP()
                With oClient
                    .Headers.Clear()
                    .BaseAddress = SERVICE_URI
                    .Headers.Add("Content-Type: text/xml; charset=utf-8")
                    ' Sends a SOAPAction header whose value is a quoted space.
                    .Headers.Add("SOAPAction: "" """)
                End With
            End Sub
            ''' <summary>
            ''' Produces the body fragment for login. XmlSerializer output is stripped of its
            ''' declaration and namespace attributes, then the listed element names get the v3:
            ''' prefix.
            ''' </summary>
            Private Function SOAPSerialize(ByVal oObjekt As AuthenticateUserRequest) As String
                Dim sErgebnis As String = String.Empty
                Dim sUeberschuss() As String

                If oObjekt IsNot Nothing Then
                    Using oMem As New MemoryStream()
                        'Mit XmlSerializer serialisieren
                        Dim serializer As New System.Xml.Serialization.XmlSerializer(oObjekt.GetType())
                        serializer.Serialize(oMem, oObjekt)
                        oMem.Position = 0
                        ' Decoded as ASCII, so any non-ASCII byte would become "?". This is why
                        ' user input is turned into entities by KodiereSonderzeichen before
                        ' serialization.
                        sErgebnis = GetEncodedString(oMem.ToArray)
                        ' XmlSerializer escapes "&" itself. Hiding the entity ampersands behind
                        ' this marker and putting them back afterwards keeps the entities from
                        ' KodiereSonderzeichen single-escaped.
                        sErgebnis = sErgebnis.Replace("schnupfenDODO", "&") 'Hack, wegen "&"
                        oMem.Close()
                    End Using
                    CutSomethingOut(sErgebnis)
                    sUeberschuss = New String() {"Authenticate", "username", "password"}
                    ' Replacement works on substrings, so "Authenticate" also prefixes both tags
                    ' of AuthenticateUserRequest. A user name or password containing one of these
                    ' words would be altered as well.
                    ErgaenzeV3(sErgebnis, sUeberschuss)
                End If
                Return sErgebnis
            End Function
            Private Function GetEncodedString(arrB() As Byte) As String
                Return System.Text.Encoding.ASCII.GetString(arrB)
            End Function
            ''' <summary>
            ''' Turns XML special characters, the section sign, the euro sign and German umlauts
            ''' into entities. The final step turns every "&amp;" into the marker that SOAPSerialize
            ''' later turns back.
            ''' </summary>
            Private Function KodiereSonderzeichen(sText As String) As String

                ' The marker replace must stay last. If it ran earlier, the ampersands of the
                ' entities produced after it would be escaped again by the serializer.
                Return sText.Replace("&", "&amp;").Replace("'", "&apos;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("§", "&sect;").Replace("€", "&euro;").Replace("Ä", "&#196;").Replace("Ö", "&#214;").Replace("Ü", "&#220;").Replace("ä", "&#228;").Replace("ö", "&#246;").Replace("ü", "&#252;").Replace("ß", "&#223;").Replace("&", "schnupfenDODO") 'Hack, wegen "&"
            End Function
            Private Function SOAPSerialize(ByVal oObjekt As CheckoutShoppingCartPNGRequest2) As String
                Dim sErgebnis As String = String.Empty
                Dim sUeberschuss() As String
                If Not oObjekt Is Nothing Then
                    Using oMem As New MemoryStream()
                        'Mit XmlSerializer serialisieren
                        Dim serializer As New System.Xml.Serialization.XmlSerializer(oObjekt.GetType())
                        serializer.Serialize(oMem, oObjekt)
                        oMem.Position = 0
                        sErgebnis = GetEncodedString(oMem.ToArray)
                        oMem.Close()
                    End Using
                    CutSomethingOut(sErgebnis)
                    ' "CheckoutShopping" prefixes the root tags, which XmlRoot names
                    ' CheckoutShoppingCartPNGRequest. The other names prefix the child elements,
                    ' e.g. "<ppl>24</ppl>" becomes "<v3:ppl>24</v3:ppl>".
                    sUeberschuss = New String() {"CheckoutShopping", "userToken", "ppl", "positions", "productCode", "voucherLayout", "total", "shopOrderId"}
                    ErgaenzeV3(sErgebnis, sUeberschuss)
                End If
                Return sErgebnis
            End Function

            Private Function SOAPSerialize(ByVal oObjekt As RetrievePreviewVoucherPNGRequest) As String
                Dim sErgebnis As String = String.Empty
                Dim sUeberschuss() As String
                If Not oObjekt Is Nothing Then
                    Using oMem As New MemoryStream()
                        'Mit XmlSerializer serialisieren
                        Dim serializer As New System.Xml.Serialization.XmlSerializer(oObjekt.GetType())
                        serializer.Serialize(oMem, oObjekt)
                        oMem.Position = 0
                        sErgebnis = GetEncodedString(oMem.ToArray)
                        oMem.Close()
                    End Using
                    CutSomethingOut(sErgebnis)
                    ' Short stems cover several tags: "Retrieve" prefixes the root, "product"
                    ' prefixes productCode, "image" prefixes imageID and "voucher" prefixes
                    ' voucherLayout.
                    sUeberschuss = New String() {"Retrieve", "product", "image", "voucher"}
                    ErgaenzeV3(sErgebnis, sUeberschuss)
                End If
                Return sErgebnis
            End Function
            ''' <summary>
            ''' Removes the XML declaration line and the namespace attributes of the root element,
            ''' e.g. "&lt;Root xmlns:xsi=... xmlns:xsd=...&gt;" becomes "&lt;Root&gt;".
            ''' </summary>
            Private Sub CutSomethingOut(ByRef sContent As String)
                'Der XmlSerializer schreibt einige Informationen, die eigentlich nicht gebraucht werden
                'Je nach dem wird andere ID verwendet und es gibt Fehler
                sContent = sContent.Replace("<?xml version=""1.0""?>" & vbCrLf, String.Empty)
                ' Everything from the first "xmlns" up to the next ">" is cut. The spaces before
                ' it are trimmed so that the tag closes directly after its name.
                Dim iPosition As Integer = sContent.IndexOf("xmlns")
                Dim iEndePosition As Integer = sContent.IndexOf(">", iPosition)
                sContent = sContent.Substring(0, iPosition).TrimEnd & sContent.Substring(iEndePosition).TrimStart
            End Sub
            ''' <summary>
            ''' Prefixes every occurrence of each listed name. A name that is also part of another
            ''' listed name, or part of an element value, would be prefixed there too.
            ''' </summary>
            Private Sub ErgaenzeV3(ByRef sContent As String, ByVal arrSubst As String())
                For Each sName As String In arrSubst
                    sContent = sContent.Replace(sName, "v3:" & sName)
                Next
            End Sub

            ''' <summary>
            ''' A null or empty token removes the token and its expiry. Otherwise the token is
            ''' stored with a validity of ten minutes from now, together with the current balance.
            ''' </summary>
            Private Sub SaveTokenInRegistry(sToken As String)
                Dim Reg As New RAclsRegistry
                Reg.Company = "SELVOLIO"
                Reg.ProductName = "SELVOLIO"
                If String.IsNullOrEmpty(sToken) Then
                    Reg.DeleteUserInformationValue("E-Porto", "Token")
                    Reg.DeleteUserInformationValue("E-Porto", "Valid")
                Else
                    Reg.WriteUserInformationString("E-Porto", "Token", sToken)
                    Reg.WriteUserInformationString("E-Porto", "Valid", Now.AddMinutes(10).ToString)
                    Reg.WriteUserInformationString("E-Porto", "Balance", dblPortokasse.ToString)
                End If
                Reg = Nothing
            End Sub
            ''' <summary>
            ''' The balance is always written. The order id is written only when it is not -1, so a
            ''' value of 0 from the start of a checkout is stored as well.
            ''' </summary>
            Private Sub SaveBalance(dBalance As Double, LastOrderId As Long)
                Dim RAReg As New RAclsRegistry
                RAReg.Company = "SELVOLIO"
                RAReg.ProductName = "SELVOLIO"
                RAReg.WriteUserInformationString("E-Porto", "Balance", dBalance.ToString)
                If LastOrderId > -1 Then
                    RAReg.WriteUserInformationString("E-Porto", "LastOrderId", LastOrderId.ToString)
                End If
                RAReg = Nothing
            End Sub
            ''' <summary>
            ''' Returns the stored token only while its saved expiry lies in the future. Otherwise
            ''' it returns Nothing, which forces a new login. The balance field is refreshed from
            ''' the settings either way.
            ''' </summary>
            Private Function ReadToken() As String
                Dim sResult As String = Nothing
                Dim sDate As String = Nothing
                Dim Reg As New RAclsRegistry
                Reg.Company = "SELVOLIO"
                Reg.ProductName = "SELVOLIO"
                Reg.QueryUserInformationString("E-Porto", "Valid", sDate)
                If IsDate(sDate) Then
                    If CDate(sDate) > Now Then
                        Reg.QueryUserInformationString("E-Porto", "Token", sResult)
                    End If
                End If
                Reg = Nothing
                dblPortokasse = ReadBalance()
                Return sResult
            End Function
            Private Function ReadFromIni(ByVal sNameValue As String) As String
                Dim sResult As String = Nothing
                Dim reg As New RAclsRegistry With {.Company = "SELVOLIO", .ProductName = "SELVOLIO"}
                reg.QueryUserInformationString("E-Porto", sNameValue, sResult)
                Return sResult
            End Function

            ''' <summary>
            ''' Tries the current culture first, then Val with a dot separator. A missing value
            ''' gives 0.
            ''' </summary>
            Private Function ReadBalance() As Double
                Dim dResult As Double = 0.0
                Dim sValue As String = ReadFromIni("Balance")
                If Not Double.TryParse(sValue, dResult) Then
                    dResult = Val(sValue)
                End If
                Return dResult
            End Function

            ''' <summary>
            ''' Returns only the opening of the envelope and the filled header. Callers append the
            ''' body and the closing tags. Header values are inserted without escaping.
            ''' </summary>
            Private Function GenerateSOAPHeader(oheader As Header) As String
                Return "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:v3=""http://oneclickforapp.dpag.de/V3"">" & vbCrLf & _
                  "  <soapenv:Header>" & vbCrLf & _
                  "    <v3:PARTNER_ID>" & oheader.PARTNER_ID & "</v3:PARTNER_ID>" & vbCrLf & _
                  "    <v3:REQUEST_TIMESTAMP>" & oheader.REQUEST_TIMESTAMP & "</v3:REQUEST_TIMESTAMP>" & vbCrLf & _
                  "    <v3:KEY_PHASE>" & oheader.KEY_PHASE.ToString & "</v3:KEY_PHASE>" & vbCrLf & _
                  "    <v3:PARTNER_SIGNATURE>" & oheader.PARTNER_SIGNATURE & "</v3:PARTNER_SIGNATURE>" & vbCrLf & _
                  "  </soapenv:Header>" & vbCrLf
            End Function

            ''' <summary>
            ''' Fills each requested field with the InnerXml of the first element whose tag name
            ''' matches. Fields without a match keep their previous value, which is Nothing for new
            ''' fields.
            ''' </summary>
            Private Function DeSerializeSOAPMessage(sMessage As String, oFelder As Dictionary(Of String, SOAPFelder)) As Boolean
                Dim bResult As Boolean = False
                Try
                    If Not sMessage Is Nothing Then
                        Dim xDoc As New System.Xml.XmlDocument()
                        ' No external resources, such as DTDs, are resolved while the answer is
                        ' loaded.
                        xDoc.XmlResolver = Nothing
                        xDoc.LoadXml(sMessage)
                        Dim arrXML As System.Xml.XmlNodeList

                        For Each oFeld As SOAPFelder In oFelder.Values
                            ' Matching uses the element's qualified name as written in the answer.
                            ' Dictionary keys may differ from element names, e.g. the key
                            ' imageLink reads the element "link".
                            arrXML = xDoc.GetElementsByTagName(oFeld.FeldName)
                            If arrXML.Count > 0 Then
                                oFeld.FeldWert = arrXML.Item(0).InnerXml
                            End If
                        Next
                        bResult = True
                    End If
                Catch ex As Exception
                    ' A parse error returns False. Its message is put into faultstring when the
                    ' caller asked for that field.
                    If oFelder.ContainsKey("faultstring") Then
                        oFelder("faultstring").FeldWert = ex.Message
                    End If
                End Try
                Return bResult
            End Function

            ''' <summary>
            ''' Writes an error to the trace in pieces of 30 plus 44 characters after removing line
            ''' breaks. For example, a 100-character message gives one pair for characters 0 to 73,
            ''' then a single call for the remaining 26 characters.
            ''' </summary>
            Private Sub TraceErrorComplete(ByRef oXPTrace As xptrace.XPTrace, sFunction As String, sExMessage As String, iErrNumber As Integer)
                If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                    'einfacher Trace
                    oXPTrace.Monitor(sFunction, "Number " & iErrNumber.ToString & ":")
                    'Er schneidet mittlere Zeichen reicht sAss leider ab, Trace größer als 255 -> abschneiden
                    'Strukturieren, so dass der erste Trace mit 30 beginnt und mit 74 dann folgen, bis es zu Ende ist
                    sExMessage = sExMessage.Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbCr, "").Replace(vbLf, "")
                    While sExMessage.Length >= 74
                        oXPTrace.Monitor(sExMessage.Substring(0, 30), sExMessage.Substring(30, 44))
                        sExMessage = sExMessage.Substring(74)
                    End While
                    If sExMessage.Length > 30 Then
                        oXPTrace.Monitor(sExMessage.Substring(0, 30), sExMessage.Substring(30))
                    ElseIf sExMessage.Length > 0 Then
                        oXPTrace.Monitor(sExMessage)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Asks the service for a new shop order id. Returns 0 on any failure and then fills
            ''' sError from the faultstring or from the exception message.
            ''' </summary>
            Private Function CreateShopOrderId(oHeader As Header, UserToken As String, ByRef sError As String) As Long
                Dim lResult As Long = 0
                Dim sContent As String = GenerateSOAPHeader(oHeader)
                Dim sShopOrderID As String = "<v3:CreateShopOrderIdRequest>" & vbCrLf & _
                        "<v3:userToken>" & UserToken & "</v3:userToken>" & vbCrLf & _
                        "</v3:CreateShopOrderIdRequest>"
                sContent = sContent & "  <soapenv:Body>" & vbCrLf & _
                    sShopOrderID & vbCrLf & _
                    "  </soapenv:Body>" & vbCrLf & _
                    "</soapenv:Envelope>"

                Try
                    AddHTMLHeaderSOAP()

                    ' Posted relative to the base address set in AddHTMLHeaderSOAP.
                    Dim sAnswer As String = oClient.UploadString("/OneClickForAppV3/", sContent)
                    If Not String.IsNullOrEmpty(sAnswer) Then
                        Dim oFelder As New Dictionary(Of String, SOAPFelder)

                        oFelder.Add("shopOrderId", New SOAPFelder("shopOrderId"))
                        oFelder.Add("faultstring", New SOAPFelder("faultstring"))

                        If DeSerializeSOAPMessage(sAnswer, oFelder) Then
                            sAnswer = oFelder("shopOrderId").FeldWert
                            If Not String.IsNullOrEmpty(sAnswer) Then
                                lResult = Val(sAnswer)
                            End If
                        End If
                        ' A missing or non-numeric id leaves 0. The fault text, possibly Nothing,
                        ' is then handed back to the caller.
                        If lResult = 0 Then
                            sError = oFelder("faultstring").FeldWert
                        End If
                    End If
                Catch ex As Exception
                    sError = ex.Message
                End Try
                Return lResult
            End Function
            ''' <summary>
            ''' Logs in and sets the token and balance. Returns True when the server answered, even
            ''' if no token could be read. Throws when the request itself fails.
            ''' </summary>
            Public Function AuthenticateOneClick(oHeader As Header, sBenutzer As String, sKennwort As String) As Boolean
                Dim oRequest As New AuthenticateUserRequest
                Dim bResult As Boolean = False
                Dim sAnswer As String
                Dim bSave As Boolean = False
                Dim sNEWPost As String

                ' A null user name or password skips everything and returns True. The cached token
                ' is then not read or changed.
                If Not sBenutzer Is Nothing AndAlso Not sKennwort Is Nothing Then
                    ' A still valid token from the settings is reused without contacting the
                    ' service. In that case bSave stays False and the settings are left as they
                    ' are.
                    sUserToken = ReadToken()
                    If String.IsNullOrEmpty(sUserToken) Then
                        ' Credentials are entity-encoded before serialization so that special
                        ' characters and umlauts survive the ASCII step in SOAPSerialize.
                        oRequest.username = KodiereSonderzeichen(sBenutzer)
                        oRequest.password = KodiereSonderzeichen(sKennwort)

                        Dim sContent = GenerateSOAPHeader(oHeader)
                        sNEWPost = SOAPSerialize(oRequest)
                        sContent = sContent & "  <soapenv:Body>" & vbCrLf & _
                            sNEWPost & vbCrLf & _
                            "  </soapenv:Body>" & vbCrLf & _
                            "</soapenv:Envelope>"

                        Try
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("Authenticate", "Request")
                            End If

                            AddHTMLHeaderSOAP()

                            sAnswer = oClient.UploadString("/OneClickForAppV3/", sContent)
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("Authenticate", "Result received")
                            End If

                            Dim oFelder As New Dictionary(Of String, SOAPFelder)

                            oFelder.Add("userToken", New SOAPFelder("userToken"))
                            oFelder.Add("walletBalance", New SOAPFelder("walletBalance"))
                            oFelder.Add("showTermsAndConditions", New SOAPFelder("showTermsAndConditions"))

                            If DeSerializeSOAPMessage(sAnswer, oFelder) Then
                                sUserToken = oFelder("userToken").FeldWert
                                ' The service reports cents, e.g. a walletBalance of "1250" gives
                                ' 12.5.
                                dblPortokasse = Val(oFelder("walletBalance").FeldWert) / 100
                                ' The terms event is raised before the token is saved. Handlers
                                ' run synchronously inside this call.
                                If CBool(oFelder("showTermsAndConditions").FeldWert) Then
                                    RaiseEvent OnTermsAndConditions(Me, EventArgs.Empty)
                                End If
                                bSave = True
                            Else
                                ' An unreadable answer still counts as handled: the token and
                                ' balance are cleared, and saving an empty token removes the
                                ' cached entries.
                                bSave = True
                                sUserToken = Nothing
                                dblPortokasse = 0.0
                            End If
                            bResult = True
                        Catch ex As Exception
                            If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                                oXPTrace.Monitor("Authenticate", "Result:", ex.Message)
                            End If
                            ' The error is rethrown with a server-error prefix. Callers in the
                            ' outer class show it in a message box.
                            Throw New Exception("Serverfehler Deutsche Post AG: " & ex.Message)
                        End Try

                    End If
                    If bSave Then
                        'Noch abhängig davon ob 24h um sind und Benutzer dann von Konto runtergehen lassen -> Token ungültig werden lassen
                        'oder eben nicht. Ein Testaccount funktioniert von einem Rechner nicht auf dem anderen, weil der Token nicht übertragen wird
                        SaveTokenInRegistry(sUserToken)
                    End If
                Else
                    bResult = True
                End If
                Return bResult
            End Function
            ''' <summary>
            ''' Requests a preview for one product and layout and downloads the image to the temp
            ''' folder. Throws on network errors. sPreviewFile changes only when a file exists after
            ''' the download.
            ''' </summary>
            Public Function RetrievePreviewVoucher(oHeader As Header, iProduktCode As Integer, Layout As String) As Boolean
                Dim bResult As Boolean = False
                Dim sAnswer As String
                Dim sNEWPost As String
                Dim oFelder As New Dictionary(Of String, SOAPFelder)
                Dim sVoucherPath As String = Nothing
                Dim sLink As String = Nothing
                Dim oRequest As RetrievePreviewVoucherPNGRequest
                Dim sContent As String

                If oXPTrace.RADebugFlag(XPtraceSysDebug.fFlow) Then
                    oXPTrace.Monitor("RetrPrevVoucher")
                End If
                ' The constructor throws when the layout is Nothing. The outer class always passes
                ' a non-empty layout string.
                oRequest = New RetrievePreviewVoucherPNGRequest(iProduktCode.ToString, Layout)
                sContent = GenerateSOAPHeader(oHeader)
                sNEWPost = SOAPSerialize(oRequest)
                sContent = sContent & "  <soapenv:Body>" & vbCrLf &
                    sNEWPost & vbCrLf & _
                    "  </soapenv:Body>" & vbCrLf & "</soapenv:Envelope>"

                Try
                    AddHTMLHeaderSOAP()

                    sAnswer = oClient.UploadString("/OneClickForAppV3/", sContent)

                    ' The image link is read from the element "link" under the key imageLink.
                    oFelder.Add("imageLink", New SOAPFelder("link"))
                    If DeSerializeSOAPMessage(sAnswer, oFelder) Then
                        sLink = oFelder("imageLink").FeldWert
                    End If

                    If Not String.IsNullOrEmpty(sLink) Then
                        ' Uses a fixed temp file name. An old file is deleted first, and a failed
                        ' delete is only traced before the download tries to overwrite it.
                        sVoucherPath = Path.GetTempPath() & FRANKIERVERMERK_DATEI
                        If File.Exists(sVoucherPath) Then
                            'Alte Datei löschen
                            Try
                                File.Delete(sVoucherPath)
                            Catch ex As Exception
                                If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                                    oXPTrace.Monitor("RetrPrevVoucher", "DeleteOld", ex.Message)
                                End If
                            End Try
                        End If

                        'Image-Link runterladen
                        oClient.Headers.Clear()
                        ' Replaces the SOAP headers with a browser user-agent for the image
                        ' download. The next SOAP call restores them via AddHTMLHeaderSOAP.
                        oClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
                        oClient.DownloadFile(sLink, sVoucherPath)
                        bResult = File.Exists(sVoucherPath)
                    End If
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                        oXPTrace.Monitor("RetrPrevVoucher", "Fehler", ex.Message)
                    End If
                    Throw New Exception("Serverfehler Deutsche Post AG: " & ex.Message)
                End Try
                If bResult Then
                    sPreviewFile = sVoucherPath
                End If

                If oXPTrace.RADebugFlag(XPtraceSysDebug.fReturn) Then
                    oXPTrace.Monitor("RetrPrevVoucher", bResult.ToString)
                End If

                Return bResult
            End Function

            ''' <summary>
            ''' Buys one product: gets a shop order id, posts the cart, and downloads and unpacks
            ''' the mark when the wallet value decreased. Journals the attempt and sets
            ''' sFrankingFile only on success.
            ''' </summary>
            Public Function CheckoutShoppingCart(oHeader As Header, iProduktCode As Integer, iPreisliste As Integer, dWarenwert As Double, Layout As String, Optional Aktennummer As String = "") As Boolean
                Dim bResult As Boolean = False
                Dim sAnswer As String
                Dim sNEWPost As String
                Dim oPositions As Positions
                Dim oFelder As Dictionary(Of String, SOAPFelder) = Nothing
                Dim sArchivFile As String
                Dim sLink As String = Nothing
                Dim sFrankierFile As String = Nothing
                Dim iKassenwert As Integer
                Dim lShopID As Long
                Dim sSOAPError As String = Nothing
                Dim oLog As Protokollierung = Nothing

                If oXPTrace.RADebugFlag(XPtraceSysDebug.fFlow) Then
                    oXPTrace.Monitor("CheckoutShopCart")
                End If
                ' Requires the token from AuthenticateOneClick. Without it the purchase stops with
                ' a message box and returns False.
                If Not String.IsNullOrEmpty(sUserToken) Then
                    'Bestellung soll mit einer ShopOrderId versehen sein
                    'ID vom Server holen (einfach zurückgeben)
                    miShopOrderID = 0
                    lShopID = CreateShopOrderId(oHeader, sUserToken, sSOAPError)
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("CheckoutShopCart", "ShopOrderID neu = " & lShopID.ToString)
                    End If
                    ' No id means no purchase is posted. The error is shown to the user here and
                    ' the method returns False.
                    If lShopID = 0 Then
                        'ID nicht bereitgestellt
                        If String.IsNullOrEmpty(sSOAPError) Then
                            sSOAPError = "unbekannter Fehler"
                        End If
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                            oXPTrace.Monitor("CheckoutShopCart", "CreateShopOrderId", sSOAPError)
                        End If
                        RARuntime.Instance.RAMsgBoxEx("CreateShopOrderId: " & sSOAPError,
                            "E-Porto - Fehler", MessageBoxButtons.OK)
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.fReturn) Then
                            oXPTrace.Monitor("CheckoutShopCart", bResult.ToString)
                        End If
                        Return bResult
                    End If

                    oPositions = New Positions(iProduktCode, Layout)
                    Try
                        ' The total is passed in cents and converted to Integer with rounding,
                        ' e.g. 0.85 * 100 gives 85.
                        Dim oCarTo As New CheckoutShoppingCartPNGRequest2(sUserToken, iPreisliste,
                                                                        oPositions, dWarenwert * 100, lShopID)
                        sNEWPost = SOAPSerialize(oCarTo)
                    Catch ex As Exception
                        TraceErrorComplete(oXPTrace, "SOAPSerialize2", ex.Message, Err.Number)
                        ' A serialization error leaves the body empty, and the request is still
                        ' posted with an empty body.
                        sNEWPost = String.Empty
                    End Try

                    Dim sContent As String
                    sContent = GenerateSOAPHeader(oHeader)
                    sContent = sContent & "  <soapenv:Body>" & vbCrLf &
                        sNEWPost & vbCrLf & _
                        "  </soapenv:Body>" & vbCrLf & "</soapenv:Envelope>"
                    ' The journal entry starts with the id from CreateShopOrderId and the header
                    ' time. The amount is stored negated by the Betrag setter.
                    oLog = New Protokollierung(GetBasisPfad)
                    oLog.Auftragsnr = lShopID
                    oLog.Betrag = dWarenwert
                    oLog.Datum = oHeader.TIMESTAMP
                    oLog.RA_Aktennummer = Aktennummer

                    Try
                        ' When the runtime data entry at index 283 contains this marker, the
                        ' finished request is shown in a dialog. If the dialog is confirmed with
                        ' OK, the edited text is sent instead.
                        If RARuntime.Instance.RADat(283).Contains("MK713t") Then
                            Using frmTest As New FormTest
                                frmTest.TextBox1.Text = sContent
                                If frmTest.ShowDialog = DialogResult.OK Then
                                    sContent = frmTest.TextBox1.Text
                                End If
                                frmTest.Close()
                            End Using
                        End If

                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("CheckoutShopCart", "upload request")
                        End If
                        AddHTMLHeaderSOAP()
                        sAnswer = oClient.UploadString("/OneClickForAppV3/", sContent)
                        If Not oLog Is Nothing Then
                            ' Set right after the post returns, so the journal marks the purchase
                            ' as "verbucht" even if reading the answer fails later.
                            oLog.KaufDurchgefuehrt = True
                        End If
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("CheckoutShopCart", "PCode: " & iProduktCode.ToString,
                                       "Preisliste: " & iPreisliste.ToString,
                                       "Wert: " & dWarenwert.ToString)
                        End If
                        oFelder = New Dictionary(Of String, SOAPFelder)
                        oFelder.Add("link", New SOAPFelder("link"))
                        ' The wallet value is read from the element named walletBallance. When
                        ' that element is missing, Val gives 0 and no download takes place.
                        oFelder.Add("walletBallance", New SOAPFelder("walletBallance"))
                        oFelder.Add("shopOrderId", New SOAPFelder("shopOrderId"))
                        oFelder.Add("faultstring", New SOAPFelder("faultstring"))
                        If DeSerializeSOAPMessage(sAnswer, oFelder) Then
                            sLink = oFelder("link").FeldWert
                            iKassenwert = Val(oFelder("walletBallance").FeldWert)
                            lShopID = Val(oFelder("shopOrderId").FeldWert)
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("CheckoutShopCart", "OrderID used = " & lShopID.ToString)
                            End If
                            ' Because miShopOrderID was set to 0 at the start of this path, the -1
                            ' check passes. A positive id from the answer then replaces both the
                            ' stored id and the journal id.
                            If lShopID > 0 AndAlso miShopOrderID <> -1 Then
                                miShopOrderID = lShopID
                                oLog.Auftragsnr = lShopID
                            End If
                            sSOAPError = oFelder("faultstring").FeldWert
                            If Not String.IsNullOrEmpty(sSOAPError) Then
                                If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                                    oXPTrace.Monitor("CheckoutShopCart", "Result", sSOAPError)
                                End If
                                If Not oLog Is Nothing Then
                                    oLog.Errortext = sSOAPError
                                End If
                            End If
                        ElseIf Not oLog Is Nothing Then
                            ' On an unreadable answer, a fault text or "Response fehlerhaft" goes
                            ' into the journal entry. Nothing is downloaded in this case.
                            sSOAPError = oFelder("faultstring").FeldWert
                            If Not String.IsNullOrEmpty(sSOAPError) Then
                                oLog.Errortext = sSOAPError
                            Else
                                oLog.Errortext = "Response fehlerhaft"
                            End If
                        End If

                        ' Resetting lShopID does not affect the journal, which already holds its
                        ' own copy of the id.
                        lShopID = 0
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("CheckoutShopCart", "Kassenwert (Cent): " & iKassenwert.ToString)
                        End If

                        ' The new value is accepted only when it is positive and below the
                        ' previous balance, e.g. a previous 12.50 is compared as 1250, and a reply
                        ' of 1165 sets 11.65 and saves it. Only then is the mark downloaded.
                        If iKassenwert > 0 AndAlso iKassenwert < dblPortokasse * 100 Then
                            dblPortokasse = iKassenwert / 100
                            SaveBalance(dblPortokasse, miShopOrderID)


                            ' A lower balance without a link is journaled as "Internetmarke nicht
                            ' verfügbar", unless an error text is already set.
                            If Not String.IsNullOrEmpty(sLink) Then
                                ' Bestellung mit Frankierung erfolgreich--> Link holen und Datei runterladen und entpacken
                                sArchivFile = GetArchivePath()

                                'MSIE6
                                oClient.Headers.Clear()
                                oClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
                                Try
                                    ' Downloads the ZIP to a temp path that GetArchivePath has
                                    ' freed. A failure is written to the journal with a message
                                    ' box, and bResult stays False.
                                    oClient.DownloadFile(sLink, sArchivFile)
                                    bResult = File.Exists(sArchivFile)
                                Catch ex As Exception
                                    If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                                        oXPTrace.Monitor("CheckoutShopCart", "DownloadFile", ex.Message)
                                    End If
                                    If Not oLog Is Nothing Then
                                        oLog.Protokolliere(ex.Message, "CheckoutShopCart.DownloadFile")
                                    End If
                                End Try

                                'Z-Archiv downloaded und Link vorhanden
                                If bResult Then
                                    dblLetzteKaufsumme = dWarenwert
                                    ' Extracts the PNG, renames it to the fixed mark name and
                                    ' deletes the archive. Success is decided by the renamed file
                                    ' existing.
                                    sFrankierFile = Auspacken(sArchivFile, FRANKIERVERMERK_VDATEI)
                                    DeleteFile(sArchivFile)
                                    bResult = File.Exists(sFrankierFile)
                                    If Not bResult Then
                                        If Not oLog Is Nothing Then
                                            If String.IsNullOrEmpty(oLog.Errortext) Then
                                                oLog.Errortext = "Auspacken fehlgeschlagen"
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                If Not oLog Is Nothing Then
                                    If String.IsNullOrEmpty(oLog.Errortext) Then
                                        oLog.Errortext = "Internetmarke nicht verfügbar"
                                    End If
                                End If
                            End If
                        End If
                        ' Normal end: writes the journal line once. Protokolliere resets the order
                        ' number afterwards, so the Catch branches below cannot write a second
                        ' line for the same purchase.
                        oLog.Protokolliere(Nothing)
                    Catch ex1 As WebException
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                            oXPTrace.Monitor("CheckoutShopCart", "WebEx", ex1.Message)
                        End If
                        If Not oLog Is Nothing Then
                            oLog.Protokolliere(ex1.Message, "CheckoutShopCart.UploadString")
                        End If
                    Catch ex As Exception
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                            oXPTrace.Monitor("CheckoutShopCart", "Fehler", ex.Message)
                        End If
                        If Not oLog Is Nothing Then
                            oLog.Protokolliere(ex.Message, "CheckoutShopCart")
                        End If
                    End Try
                Else
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                        oXPTrace.Monitor("CheckoutShopCart", "nicht angemeldet")
                    End If
                    RARuntime.Instance.RAMsgBoxEx("CheckoutShopCart: Nicht angemeldet",
                            "E-Porto - Fehler", MessageBoxButtons.OK)
                End If

                ' Reached by every path that did not return early. The image path is published
                ' only when bResult is True, so a failed purchase keeps the previous mark path.
                If Not oFelder Is Nothing Then
                    oFelder.Clear()
                    oFelder = Nothing
                End If
                If bResult Then
                    sFrankingFile = sFrankierFile
                End If
                If oXPTrace.RADebugFlag(XPtraceSysDebug.fReturn) Then
                    oXPTrace.Monitor("CheckoutShopCart", bResult.ToString)
                End If
                Return bResult
            End Function

            ''' <summary>
            ''' Frees the fixed archive name. When deleting fails, a counter is inserted before the
            ''' dot, e.g. "RAE_PORTOFV.ZIP", then "RAE_PORTOFV1.ZIP", then "RAE_PORTOFV2.ZIP", until
            ''' a name is free.
            ''' </summary>
            Private Function GetArchivePath() As String
                Dim sDateiPfad As String
                Dim iCount As Integer = 0
                sDateiPfad = Path.GetTempPath() & FRANKIERVERMERK_ARCHIV
                While File.Exists(sDateiPfad)
                    Try
                        File.Delete(sDateiPfad)
                    Catch ex As Exception
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                            oXPTrace.Monitor("CheckoutShopCart", "DeleteOld", ex.Message)
                        End If
                        iCount = iCount + 1
                        sDateiPfad = Path.GetTempPath() & FRANKIERVERMERK_ARCHIV.Replace(".", iCount.ToString & ".")
                    End Try
                End While
                Return sDateiPfad
            End Function
            ''' <summary>
            ''' Unpacks every entry of the archive into the temp folder and picks the first PNG.
            ''' When a target name is given, that PNG is renamed to it in the same folder. Returns
            ''' Nothing when no PNG was found.
            ''' </summary>
            Private Function Auspacken(sZIPArchiv As String, sZieldatei As String) As String
                Dim oZipper As razip.RAZip
                Dim sResult As String = Nothing

                'Archiv öffnen und Inhaltsverzeichnis lesen und speichern
                'nach Dateien durchsuchen
                oZipper = New razip.RAZip
                Dim oListe As List(Of String) = oZipper.GetFileList(sZIPArchiv)
                If oListe IsNot Nothing Then
                    If oListe.Count > 0 Then
                        ' The chosen entry name is appended to the temp path, so the name must be
                        ' relative. HoleFrankiervermerkDateiName removes a leading backslash for
                        ' this reason.
                        If oZipper.UnZip(oListe, sZIPArchiv, Path.GetTempPath()) Then
                            sResult = HoleFrankiervermerkDateiName(oListe)
                            If Not sResult Is Nothing Then
                                sResult = Path.GetTempPath() & sResult
                            End If
                        End If
                    End If
                End If
                If Not oZipper Is Nothing Then
                    oZipper = Nothing
                End If

                If Not String.IsNullOrEmpty(sZieldatei) Then
                    If File.Exists(sResult) Then
                        'Name anpassen
                        Try
                            ' An existing file with the target name is deleted first, because
                            ' File.Move does not overwrite. A failure is only traced, and the
                            ' unrenamed path is returned.
                            Dim sZiel As String = System.IO.Path.GetDirectoryName(sResult) & IO.Path.DirectorySeparatorChar & IO.Path.GetFileName(sZieldatei)
                            If File.Exists(sZiel) Then
                                File.Delete(sZiel)
                            End If
                            System.IO.File.Move(sResult, sZiel)
                            sResult = sZiel

                        Catch ex2 As Exception
                            If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                                oXPTrace.Monitor("Auspacken", "Delete/Move", ex2.Message)
                            End If
                        End Try
                    End If
                End If
                Return sResult
            End Function

            ''' <summary>
            ''' Returns Nothing on success or the exception message, so callers can trace the reason
            ''' without a Try block.
            ''' </summary>
            Private Function DeleteFile(ByVal sFile As String) As String
                Dim sResult As String = Nothing
                Try
                    File.Delete(sFile)
                Catch ex As Exception
                    sResult = ex.Message
                End Try
                Return sResult
            End Function

            ''' <summary>
            ''' Returns the first entry with a .png extension, in any letter case. Non-PNG entries
            ''' listed before it are passed to DeleteFile. Entries after the first PNG are left
            ''' untouched.
            ''' </summary>
            Private Function HoleFrankiervermerkDateiName(ByVal oListe As List(Of String)) As String
                Dim sResult As String = Nothing

                For Each sDatei As String In oListe
                    If Path.GetExtension(sDatei).ToLower = ".png" Then
                        sResult = sDatei
                        Exit For
                    Else
                        DeleteFile(sDatei)
                    End If
                Next
                If Not sResult Is Nothing Then
                    If sResult.StartsWith("\") Then
                        sResult = sResult.Substring(1)
                    End If
                End If
                Return sResult
            End Function
            ''' <summary>
            ''' Removes the cached token and expiry from the settings. Returns False only when that
            ''' throws.
            ''' </summary>
            Public Function LogOff() As Boolean
                Dim bResult As Boolean = False
                Try
                    SaveTokenInRegistry(Nothing)
                    bResult = True
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.fMessages) Then
                        oXPTrace.Monitor("LogOff", "Fehler", ex.Message)
                    End If
                End Try
                Return bResult
            End Function

#End Region

#Region "historische Internetmarke"
            ''' <summary>
            ''' Serialized by XmlSerializer into the login body. The lowercase property names become
            ''' the element names that ErgaenzeV3 prefixes.
            ''' </summary>
            <Serializable()>
            Public Class AuthenticateUserRequest
                Private usernameField As String
                Private passwordField As String

                Public Sub New()
                End Sub
                Property username As String
                    Get
                        Return usernameField
                    End Get
                    Set(value As String)
                        usernameField = value
                    End Set
                End Property
                Property password As String
                    Get
                        Return passwordField
                    End Get
                    Set(value As String)
                        passwordField = value
                    End Set
                End Property
            End Class

            ''' <summary>
            ''' Body of the preview request. imageID is never set by the code here, and
            ''' XmlSerializer omits null string properties, so no image element is sent.
            ''' </summary>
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
                ''' Both values are required. A missing product code or layout throws before any
                ''' request is built.
                ''' </summary>
                Public Sub New(sProdCode As String, sVoucher As String)
                    If Not sProdCode Is Nothing AndAlso Not sVoucher Is Nothing Then
                        sProductCode = sProdCode
                        sVoucherLayout = sVoucher
                    Else
                        Throw New Exception("Produktcode oder Voucherlayout nicht definiert")
                    End If
                End Sub
                Property productCode As String
                    Get
                        Return sProductCode
                    End Get
                    Set(Value As String)
                        sProductCode = Value
                    End Set
                End Property
                Property imageID As String
                    Get
                        Return sImageID
                    End Get
                    Set(Value As String)
                        sImageID = Value
                    End Set
                End Property
                Property voucherLayout As String
                    Get
                        Return sVoucherLayout
                    End Get
                    Set(value As String)
                        sVoucherLayout = value
                    End Set
                End Property
            End Class

            ''' <summary>
            ''' Single cart position nested inside the checkout request. Its element names,
            ''' productCode and voucherLayout, are prefixed by ErgaenzeV3.
            ''' </summary>
            <Serializable()>
            Public Class Positions
                Private iProduktcode As Integer
                Private sVoucherLayout As String
                Property productCode As Integer
                    Get
                        Return iProduktcode
                    End Get
                    Set(Value As Integer)
                        iProduktcode = Value
                    End Set
                End Property
                Property voucherLayout As String
                    Get
                        Return sVoucherLayout
                    End Get
                    Set(Value As String)
                        sVoucherLayout = Value
                    End Set
                End Property
                Public Sub New()
                End Sub
                ''' <summary>
                ''' An empty layout falls back to the outer class's franking-zone string.
                ''' </summary>
                Public Sub New(iProdCode As Integer, sLayout As String)
                    iProduktcode = iProdCode
                    If String.IsNullOrEmpty(sLayout) Then
                        sLayout = _FRANKING
                    End If
                    sVoucherLayout = sLayout
                End Sub
            End Class


            ''' <summary>
            ''' XmlRoot gives the root the name CheckoutShoppingCartPNGRequest. The Order values fix
            ''' the element sequence as userToken, shopOrderId, ppl, positions and total.
            ''' </summary>
            <Serializable()>
            <System.Xml.Serialization.XmlRoot("CheckoutShoppingCartPNGRequest")>
            Public Class CheckoutShoppingCartPNGRequest2
                Private _userToken As String
                Private _shopOrderId As Long
                Private _ppl As Integer
                Private _positions As Positions
                Private _total As Integer
                <System.Xml.Serialization.XmlElement(Order:=1)>
                Property userToken As String
                    Get
                        Return _userToken
                    End Get
                    Set(value As String)
                        _userToken = value
                    End Set
                End Property
                <System.Xml.Serialization.XmlElement("shopOrderId", Order:=2)>
                Property shopOrderId As Long
                    Get
                        Return _shopOrderId
                    End Get
                    Set(value As Long)
                        _shopOrderId = value
                    End Set
                End Property
                <System.Xml.Serialization.XmlElement(Order:=3)>
                Property ppl As Integer
                    Get
                        Return _ppl
                    End Get
                    Set(value As Integer)
                        _ppl = value
                    End Set
                End Property
                <System.Xml.Serialization.XmlElement(Order:=4)>
                Property positions As Positions
                    Get
                        Return _positions
                    End Get
                    Set(value As Positions)
                        _positions = value
                    End Set
                End Property
                <System.Xml.Serialization.XmlElement(Order:=5)>
                Property total As Integer
                    Get
                        Return _total
                    End Get
                    Set(value As Integer)
                        _total = value
                    End Set
                End Property

                ''' <summary>
                ''' XmlSerializer requires a public parameterless constructor, even though the
                ''' request is always built with the other one.
                ''' </summary>
                Public Sub New()
                    userToken = Nothing
                    ppl = 0
                    positions = Nothing
                    total = 0
                    shopOrderId = 0
                End Sub
                ''' <summary>
                ''' total is in cents. The caller multiplies the currency amount by 100 before
                ''' passing it.
                ''' </summary>
                Public Sub New(sToken As String, iPreisliste As Integer, oPos As Positions,
                               iWarenwert As Integer, iOrderID As Long)
                    userToken = sToken
                    ppl = iPreisliste
                    positions = oPos
                    total = iWarenwert
                    shopOrderId = iOrderID
                End Sub
            End Class
            ''' <summary>
            ''' Pairs an element name to look for with the text found in the answer. A blank name
            ''' throws at construction.
            ''' </summary>
            Friend Class SOAPFelder
                Private sFeldName As String
                Private sFeldWert As String
                Public Sub New(sName As String)
                    If Not String.IsNullOrWhiteSpace(sName) Then
                        sFeldName = sName
                        sFeldWert = Nothing
                    Else
                        Throw New Exception("Feldname nicht definiert")
                    End If
                End Sub
                Public ReadOnly Property FeldName As String
                    Get
                        Return sFeldName
                    End Get
                End Property
                Public Property FeldWert As String
                    Get
                        Return sFeldWert
                    End Get
                    Set(value As String)
                        sFeldWert = value
                    End Set
                End Property

            End Class
            ''' <summary>
            ''' Builds one journal line per purchase and appends it to a monthly CSV file in the
            ''' E-Porto data folder. The columns follow the HEADER constant.
            ''' </summary>
            Private Class Protokollierung
                Private Const HEADER As String = "Status;Datum;Betrag;Buchungsart;Marktplatz;Auftragsnr.;Belegtext;Aktennummer;Fehlerbeschreibung"
                Private Const BUCHUNGSART As String = "Kauf"
                Private Const MARKTPLATZ As String = "SELVOLIO - selvolio - EPORTO"
                Private Const BELEGTEXT As String = "Portokauf"

                ''' <summary>
                ''' Nullable, so an entry without a time is never written.
                ''' </summary>
                Public Datum As Date?
                Private mBetrag As Double
                Public Auftragsnr As Long
                Public RA_Aktennummer As String
                Public Errortext As String
                Public KaufDurchgefuehrt As Boolean
                Private mBasisPfad As String

                ''' <summary>
                ''' Purchases are stored as debits: a positive 0.85 becomes -0.85, while negative
                ''' values are kept.
                ''' </summary>
                Public Property Betrag As Double
                    Get
                        Return mBetrag
                    End Get
                    Set(value As Double)
                        If value > 0 Then
                            value = value * -1
                        End If
                        mBetrag = value
                    End Set
                End Property

                Public Sub New(sBasisPfad As String)
                    mBasisPfad = sBasisPfad
                    KaufDurchgefuehrt = False
                    mBetrag = Nothing
                    Errortext = String.Empty
                    RA_Aktennummer = String.Empty
                End Sub

                ''' <summary>
                ''' Übermittlung darf erst erfolgen, wenn Errortext vorliegen kann 
                '''     - mit und ohne Fehler wenn es Ja ist
                ''' </summary>
                ''' <param name="sErrortext">Text oder leer</param>
                ''' <param name="sSlidertext">Text bei Fehlermeldung polemischen Slider</param>
                ''' <returns></returns>
                Public Function Protokolliere(ByVal sErrortext As String, Optional sSlidertext As String = Nothing) As Boolean
                    ' A message box appears only when both an error text and a context text are
                    ' given. The journal line is written either way.
                    If Not String.IsNullOrEmpty(sSlidertext) AndAlso Not String.IsNullOrEmpty(sErrortext) Then
                        RARuntime.Instance.RAMsgBoxEx(sSlidertext & ": " & sErrortext,
                             "E-Porto - Fehler", MessageBoxButtons.OK)
                    End If
                    ' Writes only with a positive order number and a set date. Because
                    ' WriteDataset resets the number, a second call for the same purchase writes
                    ' nothing and returns False.
                    If Auftragsnr > 0 AndAlso Datum.HasValue Then
                        If Not String.IsNullOrEmpty(sErrortext) Then
                            Errortext = sErrortext
                        End If
                        Dim sDataSet = GetDataSet()
                        Return WriteDataset(sDataSet)
                    Else
                        Return False
                    End If
                End Function

                ''' <summary>
                ''' Fills the nine columns in HEADER order: status, date, amount, kind, marketplace,
                ''' order number, voucher text, file number and error text.
                ''' </summary>
                Private Function GetDataSet() As String
                    Dim arrData(8) As String
                    arrData(3) = BUCHUNGSART
                    arrData(4) = MARKTPLATZ
                    arrData(6) = BELEGTEXT
                    If KaufDurchgefuehrt Then
                        arrData(0) = "verbucht"
                    Else
                        arrData(0) = "unbekannt"
                    End If
                    arrData(1) = Datum.Value.ToString("dd.MM.yyyy HH:mm")
                    ' Formatted with the current culture, so the decimal separator follows the
                    ' system settings, e.g. "-0,85" on a German system.
                    arrData(2) = Betrag.ToString("0.00")
                    arrData(5) = Auftragsnr.ToString
                    If String.IsNullOrEmpty(RA_Aktennummer) Then
                        arrData(7) = "keine Akte"
                    Else
                        arrData(7) = "Akte: " & RA_Aktennummer
                    End If
                    PrepareErrorText()
                    arrData(8) = Errortext
                    Return Join(arrData, ";")
                End Function

                ''' <summary>
                ''' Semicolons become commas so that the line keeps nine columns. German umlauts and
                ''' ß are transliterated, and an empty text is written as "ok".
                ''' </summary>
                Private Sub PrepareErrorText()
                    If Not String.IsNullOrEmpty(Errortext) Then
                        Errortext = Errortext.Replace(";", ",")
                        Errortext = Errortext.Replace("Ä", "Ae")
                        Errortext = Errortext.Replace("Ö", "Oe")
                        Errortext = Errortext.Replace("Ü", "Ue")
                        Errortext = Errortext.Replace("ä", "ae")
                        Errortext = Errortext.Replace("ö", "oe")
                        Errortext = Errortext.Replace("ü", "ue")
                        Errortext = Errortext.Replace("ß", "ss")
                    Else
                        Errortext = "ok"
                    End If
                End Sub

                ''' <summary>
                ''' Appends the line to a file named after the year and two-digit month of Datum,
                ''' e.g. a March entry ends in "_03.csv". A new file gets the header line first.
                ''' Errors are shown in a message box.
                ''' </summary>
                Private Function WriteDataset(sDataset As String) As Boolean
                    Dim sFile As String
                    Dim oStream As FileStream = Nothing
                    Dim oWriter As StreamWriter = Nothing
                    Dim bResult As Boolean = False

                    Try
                        If Not String.IsNullOrEmpty(mBasisPfad) Then
                            sFile = RARuntime.Instance.RAAddBackSlash(mBasisPfad) & "Buchungsjournal_RA_"
                            With Datum.Value
                                sFile &= .Year.ToString & "_" & .Month.ToString("00") & ".csv"
                            End With

                            If Not File.Exists(sFile) Then
                                oStream = New FileStream(sFile, FileMode.CreateNew, FileAccess.ReadWrite)
                                oWriter = New StreamWriter(oStream)
                                oWriter.WriteLine(HEADER)
                            Else
                                oStream = New FileStream(sFile, FileMode.Append, FileAccess.Write)
                                oWriter = New StreamWriter(oStream)
                            End If
                            oWriter.WriteLine(sDataset)
                            bResult = True
                        End If
                    Catch ex As Exception
                        RARuntime.Instance.RAMsgBoxEx("Protokollierung: " & ex.Message,
                             "E-Porto - Fehler", MessageBoxButtons.OK)
                    Finally
                        If Not oWriter Is Nothing Then
                            oWriter.Close()
                            oWriter.Dispose()
                        End If
                        If Not oStream Is Nothing Then
                            oStream.Close()
                            oStream.Dispose()
                        End If
                    End Try
                    ' Reset after every attempt, whether written or not, so that the same purchase
                    ' cannot be journaled twice.
                    Auftragsnr = 0
                    Return bResult
                End Function

            End Class
#End Region

        End Class

#Region "Klasse Produkt"
        ''' <summary>
        ''' One row of the price list. The price is in currency units and is used by HoleWarenwert
        ''' as the checkout total.
        ''' </summary>
        Public Class Produkt
            Public Sub New()
            End Sub
            Private iProduktcode As Integer
            Private sProdukt As String
            Private sZusatz As String
            Private dProduktpreis As Double
            Property Produktcode As Integer
                Get
                    Return Me.iProduktcode
                End Get
                Set(value As Integer)
                    Me.iProduktcode = value
                End Set
            End Property
            ''' <summary>
            ''' Receives column 4 of the price list row.
            ''' </summary>
            Property cj As String
                Get
                    Return sProdukt
                End Get
                Set(value As String)
                    sProdukt = value
                End Set
            End Property
            Property Zusatz As String
                Get
                    Return sZusatz
                End Get
                Set(value As String)
                    sZusatz = value
                End Set
            End Property
            Property Produktpreis As Double
                Get
                    Return dProduktpreis
                End Get
                Set(value As Double)
                    dProduktpreis = value
                End Set
            End Property
        End Class
#End Region

#Region "Crc32-Klasse"
        ''' <summary>
        ''' Computes the common CRC-32 with a lookup table. For example, the ASCII text "123456789"
        ''' gives &amp;HCBF43926.
        ''' </summary>
        Friend Class Crc32
            Private Function GetHelpTable() As UInteger()
                Dim arrTable As UInteger() = Nothing
                ' &HEDB88320 is the bit-reversed form of the CRC-32 polynomial, which fits the
                ' right shifts used below.
                Dim ui32 As UInt32 = &HEDB88320UI 'Standard-Polynom
                Dim iTemp As UInt32 = 0
                Try
                    ReDim arrTable(255)
                    For iCount As UInt32 = 0 To arrTable.Length - 1
                        iTemp = iCount
                        ' Eight shift steps per table entry. Each step XORs in the polynomial when
                        ' the low bit is 1, giving the remainder for that byte value.
                        For iZahl As Integer = 8 To 1 Step -1
                            If (iTemp And 1) = 1 Then
                                iTemp = (iTemp >> 1) Xor ui32
                            Else
                                iTemp = iTemp >> 1
                            End If
                        Next
                        arrTable(iCount) = iTemp

                    Next
                Catch ex As Exception
                    MsgBox(ex.Message, , "Crc32.GetHelpTable")
                End Try
                Return arrTable
            End Function
            ''' <summary>
            ''' Input is taken as UTF-8 bytes. The register starts at all ones and is inverted at
            ''' the end. Errors are shown in a message box, and the value reached so far is
            ''' returned.
            ''' </summary>
            Friend Function GetChecksum(ByVal sInhalt As String) As UInteger
                Dim arrTable As UInt32()
                Dim arrByteCode As Byte()
                Dim iReturn As UInt32 = &HFFFFFFFFUI
                Dim arrTemp As Byte
                Try
                    arrByteCode = System.Text.Encoding.UTF8.GetBytes(sInhalt)
                    arrTable = Me.GetHelpTable
                    For iCount As Integer = 0 To arrByteCode.Length - 1
                        ' The low byte of the register XOR the next input byte picks the table
                        ' entry, which is then XORed into the register shifted right by 8.
                        arrTemp = CByte(iReturn And &HFFUI) Xor CUInt(arrByteCode(iCount))
                        iReturn = (iReturn >> 8) Xor (arrTable(arrTemp))
                    Next
                Catch ex As Exception
                    MsgBox(ex.Message, , "Crc32.GetChecksum")
                End Try
                ' The final inversion is part of the standard CRC-32 definition.
                Return Not iReturn
            End Function

        End Class
#End Region
    End Class
End Namespace
