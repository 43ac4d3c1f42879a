' Buys and previews postage franking marks through a SOAP web service and keeps the local price
' list and account state it needs. The outer class owns one nested proxy, built in its
' constructor, which checks at most once per day for a newer price list CSV and reads the cached
' balance. The outer class then loads purchasable products from that CSV and signs each request
' header with a truncated MD5 over partner id, timestamp, key phase and key. Login, preview and
' purchase calls go through the proxy, which writes SOAP envelopes by hand and posts them with one
' shared WebClient. It downloads preview and paid marks as PNG files into the temp folder, writes
' one line per purchase to a monthly CSV journal, and removes its temp images when disposed.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.common.razip

Namespace E_Porto



  ''' <summary>
  ''' Objekt zum Management der Internetmarke
  ''' </summary>
  ''' <remarks>
  ''' Zugriff auf den Speziellen Drucker zum Drucken der Briefhülle
  ''' Zugriff auf den speziellen Formularmodul
  ''' </remarks>
  Public Class Internetmarke
#Region "Klassenweite Variablen und Konstanten"

    ''' <summary>
    ''' The single proxy instance, created in _New; every forwarding property and call dereferences
    ''' it, so it must exist before any of them runs. Terms-and-conditions events are forwarded by
    ''' handlers that LoginEPorto adds and removes around the login call.
    ''' </summary>
    Dim WithEvents oProxy As clsRA_EPorto

    ''' <summary>
    ''' Hält die Produktliste.
    ''' </summary>
    ''' <remarks></remarks>
    Private oProduktListe As List(Of Produkt)

    ''' <summary>
    ''' Preislistennummer
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const PREISLISTEN_NUMMER As Integer = 24

    ''' <summary>
    ''' Dateiname der Preisliste - kann für unterschiedliche Preislisten ausgetauscht werden
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const PREISLISTE_FILE As String = "ppl_v241.csv"

    ''' <summary>
    ''' Layout string sent to the service as voucherLayout, both for preview and purchase; it holds
    ''' one of the two constants below or whatever non-empty string the constructor received.
    ''' </summary>
    Private FrankingMode As String

    ''' <summary>
    ''' These literal values double as the internal mode and the exact voucherLayout text sent in
    ''' requests; Positions also falls back to the franking value when its layout is empty.
    ''' </summary>
    Private Const _FRANKING As String = "FrankingZone"
    Private Const _ADDRESS As String = "AddressZone"

#End Region

    ''' <summary>
    ''' Liefert den Parameter zur Preisliste
    ''' </summary>
    Public ReadOnly Property Preisliste As Integer
      Get
        ' Comes from the proxy's update check (downloaded catalog version, saved setting or
        ' fallback), so it can differ from PREISLISTEN_NUMMER, which is only the proxy's starting
        ' value.
        Return oProxy.Preisliste
      End Get
    End Property

    ''' <summary>
    ''' Liefert die Produktliste.
    ''' </summary>
    ''' <returns>Die Produkte.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Produktliste As BindingList(Of Produkt)
      Get
        ' Wraps a copy of the list, so adding or removing rows through the binding leaves
        ' oProduktListe unchanged; the Produkt objects themselves are shared, so editing a row
        ' changes the stored product.
        Return New BindingList(Of Produkt)(oProduktListe.ToList())
      End Get
    End Property

    ''' <summary>
    ''' Liefert den Wert der Portokasse.
    ''' </summary>
    ''' <returns>Der Portokasseninhalt</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Portokassenwert As Double
      Get
        ' Balance in euros: set at login from the returned cents divided by 100, after a purchase
        ' from the returned cents, otherwise read from the user registry when the proxy is built.
        Return oProxy.Portokasse
      End Get
    End Property
    ''' <summary>
    ''' liefert den Kaufpreis der letzten Verbuchung
    ''' </summary>
    ''' <returns>Betrag</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LetzteKaufsumme As Double
      Get
        ' Stays 0 until a purchase has downloaded its archive; it is not reset by a later failed
        ' purchase.
        Return oProxy.LetzteKaufsumme
      End Get
    End Property

    ''' <summary>
    ''' liefert die ShopOrderId, mit der letztmals gebucht wurde
    ''' </summary>
    ''' <returns>Id</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LetzteBestellnummer As Long
      Get
        ' Reads through the proxy, which maps both its initial -1 and 0 to 0.
        Return oProxy.ShopOrderID
      End Get
    End Property


    ''' <summary>
    ''' Default = Frankierzone, andernfalls Adressfeld
    ''' </summary>
    Public Property FrankierLayoutModus As LayoutMode
      Get
        ' Only the exact AddressZone string reads as address mode; any other string, including a
        ' custom constructor layout, reports franking zone.
        Dim oModus As LayoutMode = LayoutMode.LayoutMode_FrankingZone
        If FrankingMode = _ADDRESS Then
          oModus = LayoutMode.LayoutMode_AddressZone
        End If
        Return oModus
      End Get
      Set(value As LayoutMode)
        ' After any set FrankingMode holds one of the two constants; unknown enum values fall back
        ' to the franking zone.
        Select Case value
          Case LayoutMode.LayoutMode_FrankingZone
            FrankingMode = _FRANKING
          Case LayoutMode.LayoutMode_AddressZone
            FrankingMode = _ADDRESS
          Case Else
            FrankingMode = _FRANKING
        End Select
      End Set
    End Property

    Public Delegate Sub OnTermsOfConditionRequestHandler(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Wird gefeuert, wenn vom WebService eine Anforderung zur Bestätigung der AGB kommt.
    ''' </summary>
    ''' <param name="sender">Sender-Objekt des Webservice.</param>
    ''' <param name="e">Eventargument - leer.</param>
    ''' <remarks>Wenn der/die Benutzer(in) nicht zustimmt, scheitert der Authentifizierungsprozess.</remarks>
    Public Event OnTermsOfConditionRequest As OnTermsOfConditionRequestHandler
    ''' <summary>
    ''' Stored as Short; the property above maps the two values to the layout strings sent to the
    ''' service.
    ''' </summary>
    Public Enum LayoutMode As Short
      LayoutMode_FrankingZone = 0
      LayoutMode_AddressZone = 1
    End Enum

#Region "Portalfunktionen"

    ''' <summary>
    ''' Carries the four values of the SOAP header. TIMESTAMP is taken from local time when the
    ''' object is created, so the signature computed in GenerateHeader and the header text sent
    ''' later use the same stamp; a Header should therefore be used soon after it is built.
    ''' </summary>
    Public Class Header
      Public PARTNER_ID As String
      Public KEY_PHASE As Integer
      Public PARTNER_SIGNATURE As String
      Public TIMESTAMP As Date = Now

      ''' <summary>
      ''' Format is two-digit day, two-digit month, four-digit year, a dash, then 24-hour hours,
      ''' minutes and seconds with no separators; the same string goes into the signature and the
      ''' header element.
      ''' </summary>
      Public Function REQUEST_TIMESTAMP() As String
        Return TIMESTAMP.ToString("ddMMyyyy-HHmmss")
      End Function
    End Class

#End Region

#Region "Ausgelagerte Funktionalitäten"

    ''' <summary>
    ''' Klasse zur Kapselung der Funktionalitäten des E-Porto-Systems; auf ihr baut die Instanz des Komponentenschnittstellen-DLL des Bereichs auf.
    ''' </summary>
    ''' <remarks></remarks>
    Class clsRA_EPorto
      Implements IDisposable

      ''' <summary>
      ''' Fixed names inside the temp folder: preview PNG, downloaded purchase archive, and the PNG
      ''' a purchase is renamed to after unpacking; reusing fixed names means a new download
      ''' replaces the previous file.
      ''' </summary>
      Private Const FRANKIERVERMERK_DATEI As String = "RAE_PORTOFV.PNG"
      Private Const FRANKIERVERMERK_ARCHIV As String = "RAE_PORTOFV.ZIP"
      Private Const FRANKIERVERMERK_VDATEI As String = "RAE_PORTOVFV.PNG"
      ''' <summary>
      ''' Base address for all SOAP posts; requests go to the relative path /OneClickForAppV3/ after
      ''' AddHTMLHeaderSOAP sets this address.
      ''' </summary>
      Private Const SERVICE_URI As String = "https://internetmarke.deutschepost.de"
      ''' <summary>
      ''' Section name used for all keys in Internetmarke.ini.
      ''' </summary>
      Private Const INISECTION As String = "Pricelist"

      ''' <summary>
      ''' Set by AuthenticateOneClick from the response or from the cached registry value; while
      ''' empty CheckoutShoppingCart refuses to buy.
      ''' </summary>
      Private sUserToken As String
      Private dblPortokasse As Double
      Private sPreviewFile As String
      Private sFrankingFile As String
      Private dblLetzteKaufsumme As Double
      Private iPreisliste As Integer
      ''' <summary>
      ''' Full path of the current price list CSV or Nothing; the outer class reads it through
      ''' UpdateFile to load its products.
      ''' </summary>
      Private msPreislistenPfad As String = Nothing
      ''' <summary>
      ''' -1 until a checkout starts; CheckoutShoppingCart resets it to 0 and stores the order id
      ''' the service returned.
      ''' </summary>
      Private miShopOrderID As Long = -1

      ''' <summary>
      ''' One WebClient for SOAP posts and file downloads; its headers are replaced before each post
      ''' and cleared before each download, so calls on one instance must not overlap.
      ''' </summary>
      Private oClient As WebClient
      Private oXPTrace As XPTrace

      ''' <summary>
      ''' Raised inside AuthenticateOneClick when the login response asks to show the terms.
      ''' </summary>
      Public Event OnTermsAndConditions(ByVal sender As Object, ByVal e As EventArgs)

      ''' <summary>
      ''' Stellt die aktualisierte Preisliste bereit (Pfadfrage)
      ''' </summary>
      Public ReadOnly Property UpdateFile As String
        Get
          Return msPreislistenPfad
        End Get
      End Property

      ''' <summary>
      ''' Preislistennummer
      ''' </summary>
      Public ReadOnly Property Preisliste As Integer
        Get
          Return iPreisliste
        End Get
      End Property

      ''' <summary>
      ''' Portokasse
      ''' </summary>
      Public ReadOnly Property Portokasse As Double
        Get
          Return dblPortokasse
        End Get
      End Property

      ''' <summary>
      ''' User Token
      ''' </summary>
      Public ReadOnly Property UserToken As String
        Get
          Return sUserToken
        End Get
      End Property

      ''' <summary>
      ''' Vorschauversion Datei des Frankiervermerks
      ''' </summary>
      Public ReadOnly Property VorschauFrankiervermerk As String
        Get
          ' Returns the path only while the file still exists, so after Dispose or an external
          ' delete this yields Nothing.
          VorschauFrankiervermerk = Nothing
          If Not String.IsNullOrEmpty(sPreviewFile) Then
            If File.Exists(sPreviewFile) Then
              VorschauFrankiervermerk = sPreviewFile
            End If
          End If
        End Get
      End Property

      ''' <summary>
      ''' bezahlte Version Datei des Frankiervermerks
      ''' </summary>
      Public ReadOnly Property Frankiervermerk As String
        Get
          Frankiervermerk = Nothing
          If Not String.IsNullOrEmpty(sFrankingFile) Then
            If File.Exists(sFrankingFile) Then
              Frankiervermerk = sFrankingFile
            End If
          End If
        End Get
      End Property

      ''' <summary>
      ''' liefert den Kaufpreis der letzten Verbuchung
      ''' </summary>
      ''' <returns>Betrag</returns>
      ''' <remarks></remarks>
      Public ReadOnly Property LetzteKaufsumme As Double
        Get
          Return dblLetzteKaufsumme
        End Get
      End Property

      ''' <summary>
      ''' liefert die ShopOrderId, mit der letztmals gebucht wurde
      ''' oder 0, falls nicht gebucht wurde
      ''' </summary>
      ''' <returns>Id oder 0</returns>
      ''' <remarks></remarks>
      Public ReadOnly Property ShopOrderID As Long
        Get
          ' Maps both the initial -1 and the reset value 0 to 0.
          If miShopOrderID > 0 Then Return miShopOrderID
          Return 0
        End Get
      End Property


#Region "Konstruktor, Destructor"

      ''' <summary>
      ''' Order matters: the trace object must exist first because CheckForUpdates and GetBasisPfad
      ''' write to it, and iPreisliste gets its default before CheckForUpdates because the catalog
      ''' parser keeps the current number when no version is found. Building the proxy can therefore
      ''' hit the network.
      ''' </summary>
      Public Sub New()
        oXPTrace = New XPTrace("EPorto", XPtraceAssemblyDebug.TVP_AV_EPORTO)
        If oXPTrace.RADebugFlag Then
          oXPTrace.Monitor("Internetmarke", "New")
        End If
        oClient = New WebClient()
        sUserToken = Nothing
        dblPortokasse = 0.0#
        dblLetzteKaufsumme = 0.0#
        sPreviewFile = Nothing
        iPreisliste = PREISLISTEN_NUMMER      ' Standard
        msPreislistenPfad = Nothing
        CheckForUpdates()

        ' The balance is read from the registry cache, so before login it shows the value saved by
        ' the last session.
        dblPortokasse = ReadBalance()

      End Sub


      ''' <summary>
      ''' Set after the first Dispose so later calls skip the cleanup.
      ''' </summary>
      Protected disposedValue As Boolean = False        ' Damit erkannt werden kann, bei mehrfachem Aufruf von Dispose

#End Region

#Region "Destruktor (Dispose)"

      ' Das Dispose-Dingens
      Protected Overridable Sub Dispose(disposing As Boolean)
        ' Cleanup runs once; with disposing False nothing is released but the flag is still set.
        If Not Me.disposedValue Then
          If disposing Then
            oClient.Dispose()
            oClient = Nothing

            If oXPTrace IsNot Nothing Then
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Dispose")
              End If
              oXPTrace.Dispose()
              oXPTrace = Nothing
            End If

            ' Removes the preview and paid PNGs from the temp folder; afterwards the path
            ' properties return Nothing because the files are gone.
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

      ' Dieser Code kann von Visual Basic hinzugefügt werden, um das Dispose richtig zu implementieren.
      Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben Code zur Bereinigung in der Overloads-Methode Dispose(disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
      End Sub

#End Region


#Region "Hilfsroutinen"
      ''' <summary>
      ''' Ermittelt den Pfad für die Hilfsdaten der Internetmarke.
      ''' </summary>
      ''' <returns>Vollpfad für die Preislistendatei</returns>
      ''' <remarks></remarks>
      Private Function GetBasisPfad() As String
        ' Returns the data path with an E-Porto subfolder, creating it if needed, or Nothing when
        ' creation fails. Path.Combine throws on a Nothing argument, so callers that combine
        ' directly depend on this folder being available.
        Dim sPath As String

        sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "E-Porto"
        If Not Directory.Exists(sPath) Then
          Try
            Directory.CreateDirectory(sPath)
          Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
              oXPTrace.Monitor("E-Porto", "create folder", ex.Message)
            End If
            sPath = Nothing
          End Try
        End If

        Return sPath
      End Function

      ''' <summary>
      ''' Fragt beim Portal der DPAG nach ob eine Aktualisierung vorliegt
      ''' </summary>
      Private Function CheckForUpdates() As Boolean
        ' Decides the price list path and number. If the last check was before today it downloads
        ' the catalog XML, extracts the CSV link and version, downloads the CSV unless a file of
        ' that name is already in the base folder, and records the check. Otherwise it restores
        ' number and path from the saved settings without network access. Returns True when a
        ' usable list path was found or written.
        Dim bRet As Boolean = False
        Dim OC As WebClient = Nothing
        Dim XC As WebClientEx

        Dim sListenInfoURL As String
        Dim arrListenInfoMuster As Byte()
        Dim sListenInfo As String
        Dim sUpdateLink As String = Nothing
        Dim sData As String = Nothing
        Dim sFile As String
        Dim k As Date = Nothing
        Dim s As String = Nothing
        Dim i As Integer = 0

        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_FUNCTION) Then
          oXPTrace.Monitor("CheckForUpdates")
        End If

        ' Fills k with the date of the last check (yesterday when none is stored), s with the
        ' saved CSV path if that file still exists, and i with the saved list number; without a
        ' stored number i stays 0 and the same-day branch sets iPreisliste to 0.
        GetUpdateData(k, s, i)
        ' Both sides are whole dates, so the check runs at most once per calendar day; e.g. a
        ' stamp from yesterday is earlier than today at midnight and starts a check, today's stamp
        ' does not.
        If k < CDate(Now.ToShortDateString()) Then
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("CheckForUpdates", "start check NEW")
          End If
          Try
            XC = New WebClientEx(Nothing, True)
            XC.Headers.Add("user-agent", "Mozilla/5.0 (Windows NT 10.0; Win64; x64)")
            XC.BaseAddress = "https://www.deutschepost.de"
            ' Sets TLS 1.2 process-wide through ServicePointManager, which also applies to the
            ' later SOAP posts of the shared client; it is set again at the end of the method.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' Katalog abholen (new)
            Try
              sListenInfoURL = "https://www.deutschepost.de/content/dam/dpag/images/i_i/Internetmarke/technische_downloads/update_internetmarke_neu/ppl_update.xml"
              ' On failure XC is set to Nothing and arrListenInfoMuster stays Nothing, so the
              ' fallback list is used and the CSV download later goes through a plain WebClient.
              arrListenInfoMuster = XC.DownloadData(sListenInfoURL)
            Catch ex As Exception
              TraceErrorComplete(oXPTrace, "DownloadData", ex.Message, Err.Number)
              XC = Nothing
            End Try

            If arrListenInfoMuster IsNot Nothing Then
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("CheckForUpdates", "DownloadData done ok")
              End If
              ' UTF-8 is tried first; if the <addins> marker is not found the bytes are decoded
              ' again as UTF-16 little endian.
              sListenInfo = System.Text.Encoding.UTF8.GetString(arrListenInfoMuster)
              If sListenInfo Is Nothing OrElse Not Helper.Contains(sListenInfo, "<addins>") Then
                ' Evtl. falsches Encoding
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("CheckForUpdates", "Encoding = Unicode?")
                End If
                sListenInfo = System.Text.Encoding.Unicode.GetString(arrListenInfoMuster)
              End If
              ' Produktlistenpfad ableiten
              sListenInfoURL = GetProduktListePfad(sListenInfo)
            Else
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("CheckForUpdates", "DownloadData failed")
              End If
              sListenInfoURL = Nothing
            End If

            ' Reached when the catalog could not be loaded or had no update link; the list number
            ' and CSV address fall back to fixed values.
            If sListenInfoURL Is Nothing Then
              ' HARDCODED
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("CheckForUpdates", "Liste 50 hardcoded!")
              End If
              iPreisliste = 50
              sListenInfoURL = "https://www.deutschepost.de/content/dam/dpag/images/i_i/Internetmarke/technische_downloads/update_internetmarke_neu/ppl_v500_eporto.csv"
            End If

            ' Wegschneiden des Dateinamens
            sUpdateLink = Path.GetFileName(sListenInfoURL)
            sListenInfoURL = sListenInfoURL.Replace(Path.GetFileName(sListenInfoURL), String.Empty)
            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckForUpdates", sUpdateLink)
            End If
            If sUpdateLink IsNot Nothing Then
              ' schon vorhanden?
              sFile = Path.Combine(GetBasisPfad(), sUpdateLink)
              ' RAFileExist returning 0 means missing; a file with the same name already in the
              ' base folder is taken as the current list, so only a changed file name in the
              ' catalog triggers a new download.
              If RARuntime.Instance.RAFileExist(sFile) = 0 Then
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("CheckForUpdates", "try download")
                End If

                ' Updatedaten abholen
                If XC IsNot Nothing Then
                  XC.BaseAddress = sListenInfoURL
                  XC.Headers.Add("user-agent", "Mozilla/5.0 (Windows NT 10.0; Win64; x64)")
                Else
                  OC = New WebClient()
                  OC.BaseAddress = sListenInfoURL
                  OC.Headers.Add("user-agent", "Mozilla/5.0 (Windows NT 10.0; Win64; x64)")
                End If
                Try
                  If XC IsNot Nothing Then
                    ' The relative file name is resolved against the BaseAddress set just above.
                    sData = XC.DownloadString(sUpdateLink)
                  Else
                    sData = OC.DownloadString(sUpdateLink)
                  End If
                Catch ex As Exception
                  ' A timeout still records today's check, so the next start on the same day skips
                  ' the network; other download errors record nothing and the check repeats next
                  ' time.
                  TraceErrorComplete(oXPTrace, "DownloadString", ex.Message, Err.Number)
                  sData = Nothing
                  If Helper.Contains(ex.Message, "timeout") Then
                    SaveUpdateCheck(sUpdateLink)
                  End If
                End Try
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("CheckForUpdates", "downloadstring done")
                End If
              Else
                ' Vorhanden
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("CheckForUpdates", "Preisliste bereits vorhanden")
                End If
                bRet = True
                msPreislistenPfad = sFile
              End If
            Else
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("CheckForUpdates", "updatelink empty")
              End If
            End If

            ' Update dann speichern
            If Not String.IsNullOrEmpty(sData) Then
              ' File schreiben
              sFile = GetBasisPfad()
              ' An existing file of that name is deleted first and a delete error is only traced;
              ' WriteAllText replaces the file either way.
              If Not String.IsNullOrEmpty(sFile) Then
                sFile = RARuntime.Instance.RAAddBackSlash(sFile) & sUpdateLink
                If RARuntime.Instance.RAFileExist(sFile) Then
                  Dim sError As String
                  sError = DeleteFile(sFile)
                  If sError IsNot Nothing Then
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
                      oXPTrace.Monitor("CheckForUpdates", "delete old file", sError)
                    End If
                  End If
                End If
                File.WriteAllText(sFile, sData)
                msPreislistenPfad = sFile
              End If
              bRet = True
            End If
          Catch ex As Exception
            TraceErrorComplete(oXPTrace, "CheckForUpdates", ex.Message, Err.Number)
          End Try
          ' Persists today's date, the CSV file name and the current iPreisliste; after a failed
          ' check nothing is saved, so the next construction checks again.
          If bRet Then
            SaveUpdateCheck(sUpdateLink)
          End If
        Else
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("CheckForUpdates", "already checked")
          End If
          ' Same-day path: number and path come from the saved settings, so no download or catalog
          ' parsing happens.
          iPreisliste = i
          msPreislistenPfad = s
          bRet = s IsNot Nothing
        End If
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_RETURN_VALUES) Then
          oXPTrace.Monitor("CheckForUpdates", bRet.ToString)
        End If

        Return bRet
      End Function

      ''' <summary>
      ''' Scans the catalog text with string searches rather than an XML parser. It isolates the app
      ''' entry with the fixed id; if that entry has no updatelink it looks for a later entry with
      ''' the same id. Within the result it takes the last version section up to its updatelink,
      ''' stores the version in iPreisliste and returns the link with line breaks removed. E.g.
      ''' &lt;version&gt;25&lt;/version&gt;&lt;updatelink&gt;a/b.csv&lt;/updatelink&gt; sets
      ''' iPreisliste to 25 and returns a/b.csv. Returns Nothing when no link is found or parsing
      ''' throws.
      ''' </summary>
      Private Function GetProduktListePfad(ByVal sSource As String) As String
        Dim sRet As String = Nothing
        Dim iStart As Integer
        Dim iEnde As Integer
        Dim iVersion As Integer

        Try
          ' Positions are found in a lowercased copy but used on the original text, which relies
          ' on lowercasing keeping the string length unchanged.
          iStart = sSource.ToLower.IndexOf("<app id=""{39b668b0-f830-43af-a237-4aeb44ff323e}"">")
          If iStart >= 0 Then
            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckForUpdates", "ID found")
            End If
            iEnde = sSource.ToLower.IndexOf("</app>", iStart)
            If iEnde < 0 Then
              iEnde = sSource.Length
            End If
            ' The +6 adds the length of </app>, so the slice ends after the closing tag.
            Dim sApp = sSource.Substring(iStart, iEnde - iStart + 6)
            If Not sApp.ToLower.Contains("</updatelink>") Then
              ' Searches again starting at the end of the first entry, so a second entry with the
              ' same id that does carry a link is used instead.
              iStart = sSource.ToLower.IndexOf("<app id=""{39b668b0-f830-43af-a237-4aeb44ff323e}"">", iStart + sApp.Length - 1)
              If iStart >= 0 Then
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("CheckForUpdates", "ID found once more")
                End If
                iEnde = sSource.ToLower.IndexOf("</app>", iStart)
                If iEnde < 0 Then
                  iEnde = sSource.Length
                End If
                sSource = sSource.Substring(iStart, iEnde - iStart + 6)
              Else
                sSource = String.Empty
              End If
            Else
              sSource = sApp
            End If
          End If

          ' LastIndexOf makes the last listed version win when several are present; +13 is the
          ' length of </updatelink>, keeping the closing tag inside the slice.
          iStart = sSource.ToLower.LastIndexOf("<version>")
          If iStart >= 0 Then
            iEnde = sSource.ToLower.IndexOf("</updatelink>", iStart)
            If iEnde < 0 Then
              iEnde = sSource.Length
            End If
            sSource = sSource.Substring(iStart, iEnde - iStart + 13)
          End If

          iStart = sSource.ToLower.IndexOf("<version>")
          If iStart >= 0 Then
            ' +9 skips <version>; Val reads leading digits, e.g. 25 gives 25 and a non-numeric
            ' text gives 0.
            iStart = iStart + 9
            iEnde = sSource.ToLower.IndexOf("</version>")
            If iEnde < 0 Then
              iEnde = sSource.Length
            End If
            iVersion = Val(sSource.Substring(iStart, iEnde - iStart))
            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckForUpdates", "Version needed = " & iVersion.ToString)
            End If
          Else
            ' Without a version element the current number, initially the class default, is kept.
            iVersion = iPreisliste
            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckForUpdates", "Minimal Version = " & iVersion.ToString)
            End If
          End If
          iPreisliste = iVersion

          iStart = sSource.ToLower.IndexOf("<updatelink>")
          If iStart >= 0 Then
            ' +12 skips <updatelink> so only the link text remains.
            iStart = iStart + 12
            iEnde = sSource.ToLower.IndexOf("</updatelink>", iStart)
            If iEnde < 0 Then
              iEnde = sSource.Length
            End If
            sRet = sSource.Substring(iStart, iEnde - iStart)
            sRet = sRet.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)
          Else
            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckForUpdates", "updatelink MISSING")
            End If
          End If
        Catch ex As Exception
          ' iPreisliste may already have been changed when an exception occurs; the Nothing result
          ' sends the caller to its fallback list.
          TraceErrorComplete(oXPTrace, "GetProduktListe", ex.Message, Err.Number)
        End Try
        Return sRet
      End Function

      ''' <summary>
      ''' Liefert den Zeitpunkt der letzten Aktualisierungskontrolle
      ''' </summary>
      ''' <remarks></remarks>
      Private Sub GetUpdateData(ByRef Zeitpunkt As Date, ByRef UpdFile As String, ByRef ListID As Integer)
        ' Reads the last check date, file name and list number from Internetmarke.ini when that
        ' file exists and IsRMMobilBox returns False, otherwise from the user registry. The
        ' outputs are ByRef: Zeitpunkt is always set, ListID only when a number is stored, and
        ' UpdFile is Nothing unless the named file exists in the base folder.
        Dim sLastUpdate As String = Nothing
        Dim sActFile As String = Nothing
        Dim sActID As String = Nothing
        Dim sFile As String = Nothing
        Dim sDir As String

        sDir = GetBasisPfad()
        If sDir IsNot Nothing Then
          sFile = Path.Combine(sDir, "Internetmarke.ini")
        End If

        If sFile IsNot Nothing AndAlso (RARuntime.Instance.RAFileExist(sFile) <> 0) AndAlso (Not IsRMMobilBox()) Then
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("GetUpdateData", "from INI")
          End If
          sLastUpdate = RARuntime.Instance.RAGetProfile(INISECTION, "LastUpdated", "", sFile)
          sActFile = RARuntime.Instance.RAGetProfile(INISECTION, "ActualFile", "", sFile)
          sActID = RARuntime.Instance.RAGetProfile(INISECTION, "ID", "", sFile)
        Else
          Dim oReg As RAclsRegistry
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("GetUpdateData", "from Registry")
          End If
          ' Wert aus Registry lesen
          oReg = New RAclsRegistry()
          With oReg
            .ProductName = "SELVOLIO"
            .Company = "SELVOLIO"
            .QueryUserInformationString("E-Porto", "Update", sLastUpdate)
            .QueryUserInformationString("E-Porto", "UpdateFile", sActFile)
            .QueryUserInformationString("E-Porto", "Preisliste", sActID)
          End With
        End If

        If String.IsNullOrEmpty(sLastUpdate) Then
          ' A missing stamp becomes yesterday, which makes CheckForUpdates run a check.
          Zeitpunkt = CDate((Now.AddDays(-1)).ToShortDateString())
        Else
          ' The stamp is saved as a short date string in the current culture and is parsed back
          ' with CDate in the same culture.
          Zeitpunkt = CDate(CDate(sLastUpdate).ToShortDateString())

        End If
        If Not String.IsNullOrEmpty(sActID) Then
          ' Val converts the stored text, e.g. 24 gives 24.
          ListID = Val(sActID)
        End If

        ' Pfad zuweisen
        If (sDir IsNot Nothing) AndAlso Not String.IsNullOrEmpty(sActFile) Then
          UpdFile = Path.Combine(sDir, sActFile)
          ' A file that was removed since the last check is treated as absent.
          If RARuntime.Instance.RAFileExist(UpdFile) = 0 Then
            ' File existiert nicht (mehr) - löschen
            UpdFile = Nothing
          End If
        Else
          UpdFile = Nothing
        End If
      End Sub

      ''' <summary>
      ''' Sichert den letzten Aktualisierungszeitpunkt
      ''' </summary>
      ''' <remarks></remarks>
      Private Sub SaveUpdateCheck(ByVal sUpdFile As String)
        ' Writes the check date, file name (empty for Nothing) and the current iPreisliste. The
        ' INI file is used when SetIniEntryFromFile succeeds for the date, otherwise all three
        ' values go to the registry under the keys GetUpdateData reads.
        Dim sFile As String

        sFile = Path.Combine(GetBasisPfad(), "Internetmarke.ini")

        If sUpdFile Is Nothing Then
          sUpdFile = String.Empty
        End If

        If SetIniEntryFromFile(INISECTION, "LastUpdated", Now.ToShortDateString(), sFile) Then
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("SaveUpdateCheck", "to INI")
          End If

          RARuntime.Instance.RAPutProfile(INISECTION, "ActualFile", sUpdFile, sFile)
          ' iPreisliste must already hold the catalog version at this point; GetProduktListePfad
          ' sets it before this is called.
          RARuntime.Instance.RAPutProfile(INISECTION, "ID", iPreisliste.ToString, sFile)

        Else
          Dim oReg As RAclsRegistry
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("SaveUpdateCheck", "to Registry")
          End If
          ' Wert in Registry schreiben
          oReg = New RAclsRegistry()

          With oReg
            .ProductName = "SELVOLIO"
            .Company = "SELVOLIO"

            .WriteUserInformationString("E-Porto", "Update", Now.ToShortDateString())
            .WriteUserInformationString("E-Porto", "UpdateFile", sUpdFile)
            .WriteUserInformationString("E-Porto", "Preisliste", iPreisliste.ToString)
          End With

        End If
      End Sub

      Private Sub AddHTMLHeaderSOAP()
        ' Clearing also drops the user-agent set for downloads, so this must run before every SOAP
        ' post; SOAPAction is sent as a space in quotes.
        oClient.Headers.Clear()
        oClient.BaseAddress = SERVICE_URI
        oClient.Headers.Add("Content-Type: text/xml; charset=utf-8")
        oClient.Headers.Add("SOAPAction: "" """)
      End Sub

      ''' <summary>
      ''' Serialize die Anfrage AuthenticateUserRequest in einen SOAP-Body im Stile eines Strings
      ''' </summary>
      ''' <param name="oObjekt">Objekt AuthenticateUserRequest enthält die Werte nach AuthenticateUserRequest</param>
      ''' <returns>SOAP-Body mit serialisierten Objektinhalt</returns>
      ''' <remarks></remarks>
      Private Function SOAPSerialize(ByVal oObjekt As AuthenticateUserRequest) As String
        ' XmlSerializer writes the request into memory, the bytes are read as ASCII, the ampersand
        ' placeholder from KodiereSonderzeichen is turned back into &, then the XML declaration
        ' and namespace attributes are cut and the listed names get the v3: prefix.
        Dim oStream As MemoryStream
        Dim oSerialize As XmlSerializer
        Dim sBuffer As String
        Dim arr() As Byte
        Dim sUserPass() As String

        SOAPSerialize = String.Empty
        If oObjekt IsNot Nothing Then
          oStream = New MemoryStream()
          oSerialize = New XmlSerializer(oObjekt.GetType)

          oSerialize.Serialize(oStream, oObjekt)
          oStream.Position = 0
          arr = oStream.ToArray
          sBuffer = GetEncodedString(arr)

          ' Only this overload restores the placeholder, because only user name and password pass
          ' through KodiereSonderzeichen.
          sBuffer = sBuffer.Replace("schnupfenDODO", "&")

          oStream.Close()
          oStream = Nothing

          CutSomethingOut(sBuffer)

          ' ErgaenzeV3 replaces every occurrence, so Authenticate also turns
          ' <AuthenticateUserRequest> and </AuthenticateUserRequest> into v3:-prefixed tags.
          sUserPass = New String() {"Authenticate", "username", "password"}
          ErgaenzeV3(sBuffer, sUserPass)
          SOAPSerialize = sBuffer

        End If
      End Function

      ''' <summary>
      ''' ASCII decoding turns every byte above 127 into a question mark, which is why special
      ''' characters are turned into entities before serialization.
      ''' </summary>
      Private Function GetEncodedString(ByVal arrB() As Byte) As String
        Dim oChar As System.Text.Encoding = System.Text.Encoding.ASCII
        Dim oBuffer As String

        oBuffer = oChar.GetString(arrB)
        Return oBuffer
      End Function

      Private Function KodiereSonderzeichen(ByVal sText As String) As String
        ' Turns special characters into XML entities, then every & into the placeholder so
        ' XmlSerializer does not escape the entities a second time. E.g. A&ö becomes A&amp;&#246;,
        ' then AschnupfenDODOamp;schnupfenDODO#246;, and SOAPSerialize restores A&amp;&#246;. The
        ' & replacement must stay last so that it also covers the ampersands of the new entities.
        Return sText.Replace("&", "&amp;").Replace("'", "&apos;"). _
                     Replace("<", "&lt;").Replace(">", "&gt;"). _
                     Replace("""", "&quot;").Replace("§", "&sect;"). _
                     Replace("€", "&euro;").Replace("Ä", "&#196;"). _
                     Replace("Ö", "&#214;").Replace("Ü", "&#220;"). _
                     Replace("ä", "&#228;").Replace("ö", "&#246;"). _
                     Replace("ü", "&#252;").Replace("ß", "&#223;").Replace("&", "schnupfenDODO")
      End Function

      ''' <summary>
      ''' Serialize die Anfrage CheckoutShoppingCartPNGRequest in einen SOAP-Body im Stile eines Strings
      ''' </summary>
      ''' <param name="oObjekt">Objekt CheckoutShoppingCartPNGRequest enthält die Werte nach CheckoutShoppingCartPNG</param>
      ''' <returns>SOAP-Body mit serialisierten Objektinhalt</returns>
      ''' <remarks></remarks>
      Private Function SOAPSerialize(ByVal oObjekt As CheckoutShoppingCartPNGRequest2) As String
        ' Same pipeline as the login overload but without placeholder restore; the XmlRoot and
        ' Order attributes on the request class fix the root name and element order.
        Dim oStream As MemoryStream
        Dim oSerialize As XmlSerializer
        Dim sBuffer As String
        Dim arr() As Byte
        Dim sUserPass() As String

        SOAPSerialize = String.Empty
        If oObjekt IsNot Nothing Then
          oStream = New MemoryStream()
          oSerialize = New XmlSerializer(oObjekt.GetType)

          oSerialize.Serialize(oStream, oObjekt)
          oStream.Position = 0
          arr = oStream.ToArray
          sBuffer = GetEncodedString(arr)

          oStream.Close()
          oStream = Nothing

          CutSomethingOut(sBuffer)

          ' CheckoutShopping also matches the root CheckoutShoppingCartPNGRequest; productCode and
          ' voucherLayout are the child elements of positions.
          sUserPass = New String() {"CheckoutShopping", "userToken", "ppl", "positions", "productCode", "voucherLayout", "total", "shopOrderId"}
          ErgaenzeV3(sBuffer, sUserPass)
          SOAPSerialize = sBuffer

        End If
      End Function

      ''' <summary>
      ''' Serialize die Anfrage RetrievePreviewVoucherPNG in einen SOAP-Body im Stile eines Strings
      ''' </summary>
      ''' <param name="oObjekt">Objekt RetrievePreviewVoucherPNGRequest enthält die Werte nach RetrievePreviewVoucherPNG</param>
      ''' <returns>SOAP-Body mit serialisierten Objektinhalt</returns>
      ''' <remarks></remarks>
      Private Function SOAPSerialize(ByVal oObjekt As RetrievePreviewVoucherPNGRequest) As String
        ' Same pipeline for the preview request; imageID is Nothing from the two-argument
        ' constructor, and XmlSerializer omits elements whose reference value is Nothing.
        Dim oStream As MemoryStream
        Dim oSerialize As XmlSerializer
        Dim sBuffer As String
        Dim arr() As Byte
        Dim sUserPass() As String

        SOAPSerialize = String.Empty
        If oObjekt IsNot Nothing Then
          oStream = New MemoryStream()
          oSerialize = New XmlSerializer(oObjekt.GetType)

          oSerialize.Serialize(oStream, oObjekt)
          oStream.Position = 0
          arr = oStream.ToArray
          sBuffer = GetEncodedString(arr)

          oStream.Close()
          oStream = Nothing

          CutSomethingOut(sBuffer)

          ' Partial names are enough here: product, image and voucher match productCode, imageID
          ' and voucherLayout, and Retrieve matches the root element.
          sUserPass = New String() {"Retrieve", "product", "image", "voucher"}
          ErgaenzeV3(sBuffer, sUserPass)
          SOAPSerialize = sBuffer

        End If
      End Function

      ''' <summary>
      ''' Nimmt die XML-Version und xmlns-Angabe aus dem SOAP-String heraus
      ''' </summary>
      ''' <param name="sContent">Der SOAP-String</param>
      ''' <remarks></remarks>
      Private Sub CutSomethingOut(ByRef sContent As String)
        ' Removes the declaration line, then cuts from the first xmlns up to the next >, which are
        ' the namespace attributes XmlSerializer puts on the root. E.g. <AuthenticateUserRequest
        ' xmlns:xsi=... xmlns:xsd=...> becomes <AuthenticateUserRequest>. The v3 namespace itself
        ' is declared in the envelope from GenerateSOAPHeader.
        Dim iA1 As Integer
        Dim iA2 As Integer

        sContent = sContent.Replace("<?xml version=""1.0""?>" & vbCrLf, String.Empty)

        ' Verpacken wie von DPAG/E-Porto gefordert
        iA1 = sContent.IndexOf("xmlns")
        iA2 = sContent.IndexOf(">", iA1)
        sContent = sContent.Substring(0, iA1).TrimEnd + sContent.Substring(iA2).TrimStart
      End Sub

      ''' <summary>
      ''' Ergänzt die Marker des E-Portos um den v3-Prefix
      ''' </summary>
      ''' <param name="sContent">Enthält den SOAP-Body als Ergebnis</param>
      ''' <param name="arrSubst">Ersetzungsarray</param>
      ''' <remarks></remarks>
      Private Sub ErgaenzeV3(ByRef sContent As String, ByVal arrSubst() As String)
        ' Entries must not contain one another: with both product and productCode listed, the
        ' second replacement would produce v3:v3:productCode.
        For Each sSub In arrSubst
          sContent = sContent.Replace(sSub, "v3:" + sSub)
        Next sSub
      End Sub

      ''' <summary>
      ''' Schreibt/Löscht den User-Token in die Registry
      ''' </summary>
      ''' <param name="sToken">Leer oder kein Token - Löschung</param>
      ''' <remarks></remarks>
      Private Sub SaveTokenInRegistry(ByVal sToken As String)
        ' A token is stored with a validity ten minutes from now, together with the current
        ' balance; an empty token deletes token and validity but keeps the saved balance.
        Dim oReg As RAclsRegistry

        oReg = New RAclsRegistry()
        With oReg
          .Company = "SELVOLIO"
          .ProductName = "SELVOLIO"
          If String.IsNullOrEmpty(sToken) Then
            .DeleteUserInformationValue("E-Porto", "Token")
            .DeleteUserInformationValue("E-Porto", "Valid")

          Else
            .WriteUserInformationString("E-Porto", "Token", sToken)
            .WriteUserInformationString("E-Porto", "Valid", Now.AddMinutes(10.0#).ToString)
            .WriteUserInformationString("E-Porto", "Balance", dblPortokasse.ToString)
          End If
        End With
        oReg = Nothing
      End Sub

      ''' <summary>
      ''' Balance is written with the current culture format that ReadBalance parses; the order id
      ''' is written only when it is above -1.
      ''' </summary>
      Private Sub SaveBalance(ByVal dBalance As Double, ByVal LastOrderId As Long)
        Dim oReg As RAclsRegistry

        oReg = New RAclsRegistry()
        With oReg
          .Company = "SELVOLIO"
          .ProductName = "SELVOLIO"

          .WriteUserInformationString("E-Porto", "Balance", dBalance.ToString)
          If LastOrderId > -1 Then
            .WriteUserInformationString("E-Porto", "LastOrderId", LastOrderId.ToString)
          End If

        End With
        oReg = Nothing
      End Sub

      ''' <summary>
      ''' Liest den User Token aus der Registry
      ''' </summary>
      ''' <remarks></remarks>
      Private Function ReadToken() As String
        ' Returns the cached token only while its stored validity lies in the future, otherwise
        ' Nothing. It also reloads dblPortokasse from the registry as a side effect.
        Dim sToken As String = Nothing
        Dim sValid As String = Nothing
        Dim oReg As RAclsRegistry

        oReg = New RAclsRegistry()
        With oReg
          .Company = "SELVOLIO"
          .ProductName = "SELVOLIO"
          .QueryUserInformationString("E-Porto", "Valid", sValid)
          If IsDate(sValid) Then
            If CDate(sValid) > Now Then
              .QueryUserInformationString("E-Porto", "Token", sToken)
            End If
          End If
        End With
        oReg = Nothing
        dblPortokasse = ReadBalance()
        Return sToken
      End Function

      Private Function ReadFromRegistry(ByVal sNameValue As String) As String
        Dim oReg As RAclsRegistry
        Dim sReg As String = Nothing

        oReg = New RAclsRegistry()
        With oReg
          .Company = "SELVOLIO"
          .ProductName = "SELVOLIO"
          .QueryUserInformationString("E-Porto", sNameValue, sReg)
        End With
        Return sReg
      End Function

      ''' <summary>
      ''' Tries the current culture first and falls back to Val for dot-separated text; a missing
      ''' value gives 0.
      ''' </summary>
      Private Function ReadBalance() As Double
        Dim dBalance As Double = 0.0#
        Dim sBalance As String

        sBalance = ReadFromRegistry("Balance")

        If Double.TryParse(sBalance, dBalance) = False Then
          dBalance = Val(sBalance)
        End If

        Return dBalance
      End Function


      ''' <summary>
      ''' kapselt den Header der Authorisierung
      ''' </summary>
      ''' <param name="oheader">Headerdaten</param>
      ''' <returns>ein SOAP-Header als String</returns>
      ''' <remarks></remarks>
      Private Function GenerateSOAPHeader(ByVal oheader As Header) As String
        ' Returns the opening envelope and the header only; callers append the Body and the
        ' closing Envelope tag. Header values are inserted without XML escaping.
        Dim sSOAPHeader As String

        sSOAPHeader = "<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:v3=""http://oneclickforapp.dpag.de/V3"">" & vbCrLf &
                      "  <soapenv:Header>" & vbCrLf &
                      "    <v3:PARTNER_ID>" & oheader.PARTNER_ID & "</v3:PARTNER_ID>" & vbCrLf &
                      "    <v3:REQUEST_TIMESTAMP>" & oheader.REQUEST_TIMESTAMP() & "</v3:REQUEST_TIMESTAMP>" & vbCrLf &
                      "    <v3:KEY_PHASE>" & oheader.KEY_PHASE.ToString() & "</v3:KEY_PHASE>" & vbCrLf &
                      "    <v3:PARTNER_SIGNATURE>" & oheader.PARTNER_SIGNATURE & "</v3:PARTNER_SIGNATURE>" & vbCrLf &
                      "  </soapenv:Header>" & vbCrLf
        Return sSOAPHeader
      End Function

      ''' <summary>
      ''' Auswertung der Antwort auf eine Anfrage von 
      ''' </summary>
      ''' <param name="sMessage">String mit der Antwort der Gegenseite</param>
      ''' <param name="oFelder">Instanz eines SOAPFelder-Objekts, enthält nach den Rückgabefelder als Feldname, in oFeldWert wird der Wert hinterlegt</param>
      ''' <returns>True = Feldname konnten verarbeitet werden. In Abhängigkeit des Abfragerückgabe müssen die Feldwerte geprüft werden</returns>
      ''' <remarks></remarks>
      Private Function DeSerializeSOAPMessage(ByVal sMessage As String, ByVal oFelder As Dictionary(Of String, SOAPFelder)) As Boolean
        ' Loads the response as XML and stores, for each field, the InnerXml of the first element
        ' whose name matches FeldName; GetElementsByTagName compares against the element's full
        ' qualified name. Returns True whenever parsing succeeded, even if no field was found, so
        ' callers check the values. On a parse error the message goes into a faultstring field
        ' when one was registered.
        Dim oListe As XmlNodeList
        Dim bErg As Boolean = False

        Try
          If sMessage IsNot Nothing Then
            Dim oXMLd As XmlDocument
            oXMLd = New XmlDocument()
            oXMLd.LoadXml(sMessage)
            For Each SF As SOAPFelder In oFelder.Values
              oListe = oXMLd.GetElementsByTagName(SF.FeldName)
              If oListe.Count > 0 Then
                ' InnerXml keeps escapes as written, e.g. &amp; stays five characters.
                SF.FeldWert = oListe.Item(0).InnerXml
              End If
            Next SF
            bErg = True
          End If
        Catch ex As Exception
          If oFelder.ContainsKey("faultstring") Then
            oFelder.Item("faultstring").FeldWert = ex.Message
          End If
        End Try

        Return bErg

      End Function

      ''' <summary>
      ''' Flattens line breaks and writes the message in pieces of 30 plus 44 characters. E.g. an
      ''' 80-character message gives one pair for characters 0 to 73 and one call for the last 6; a
      ''' message of 31 to 73 characters gives one pair.
      ''' </summary>
      Private Sub TraceErrorComplete(ByRef oXPTrace As XPTrace, ByVal sFunction As String, ByVal sExMessage As String, ByVal iErrNumber As Integer)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
          oXPTrace.Monitor(sFunction, "Number " & iErrNumber.ToString & ":")
          sExMessage = sExMessage.Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbCr, "").Replace(vbLf, "")
          While sExMessage.Length >= 74
            oXPTrace.Monitor(sExMessage.Substring(0, 30), sExMessage.Substring(30, 44))
            sExMessage = sExMessage.Substring(74)
          End While
          If sExMessage.Length > 30 Then
            oXPTrace.Monitor(sExMessage.Substring(0, 30), sExMessage.Substring(30))
          Else
            If sExMessage.Length > 0 Then
              oXPTrace.Monitor(sExMessage)
            End If
          End If
        End If
      End Sub

      ''' <summary>
      ''' Erzeugt die neue ShopOrderId 
      ''' - gilt eine Stunde
      ''' - Sie wird auf 1 hochgezählt bei mehrfachen Anforderungen
      ''' - oder bei Buchungsvorgang missglückt
      ''' </summary>
      ''' <param name="oHeader">aufbereiteter Header mit aktuellem Zeitstempel</param>
      ''' <param name="UserToken">fremdes, gültiges Login</param>
      ''' <param name="sError">mögliche Fehlermeldung zur Auswertung</param>
      ''' <returns>gültige neue oder 0 = Fehler</returns>
      ''' <remarks></remarks>
      Private Function CreateShopOrderId(ByVal oHeader As Header, ByVal UserToken As String, ByRef sError As String) As Long
        ' Posts a CreateShopOrderIdRequest with the token and returns the shopOrderId converted
        ' with Val, or 0 on any failure. sError then gets the faultstring from the response or the
        ' exception message; WebClient throws on an error HTTP status, so that case ends in the
        ' Catch.
        Dim sBody As String
        Dim sMessage As String
        Dim sContent As String
        Dim dErg As New Dictionary(Of String, SOAPFelder)
        Dim lOrderID As Long = 0

        sMessage = GenerateSOAPHeader(oHeader)
        sContent = "<v3:CreateShopOrderIdRequest>" & vbCrLf &
                   "<v3:userToken>" & UserToken & "</v3:userToken>" & vbCrLf &
                   "</v3:CreateShopOrderIdRequest>"

        sBody = "  <soapenv:Body>" & vbCrLf &
                sContent & vbCrLf &
                "  </soapenv:Body>" & vbCrLf &
                "</soapenv:Envelope>"
        sMessage = sMessage & sBody

        Try
          Dim sResponse As String

          AddHTMLHeaderSOAP()
          sResponse = oClient.UploadString("/OneClickForAppV3/", sMessage)
          If Not String.IsNullOrEmpty(sResponse) Then
            dErg = New Dictionary(Of String, SOAPFelder)
            ' Keys match the element names, so the lookups below can use the same text.
            dErg.Add("shopOrderId", New SOAPFelder("shopOrderId"))
            dErg.Add("faultstring", New SOAPFelder("faultstring"))
            If DeSerializeSOAPMessage(sResponse, dErg) Then
              sResponse = dErg.Item("shopOrderId").FeldWert
              If Not String.IsNullOrEmpty(sResponse) Then
                lOrderID = Val(sResponse)
              End If
            End If
            If lOrderID = 0 Then
              sError = dErg.Item("faultstring").FeldWert
            End If
          End If
        Catch ex As Exception
          sError = ex.Message
        End Try
        Return lOrderID
      End Function
#End Region


#Region "Portalverbindungen"

      ''' <summary>
      ''' Führt die Anmeldung beim Portal durch
      ''' </summary>
      ''' <param name="oHeader">Kopfdaten mit PartnerID, STimestamp und PartnerSignature</param>
      ''' <param name="sBenutzer">PortalLogin</param>
      ''' <param name="sKennwort">PortalPassword</param>
      ''' <returns>True = Vorgang wurde akzeptiert</returns>
      ''' <remarks>Mögliche Exceptions:
      ''' Fehler bei der Anmeldung. Bitte versuchen Sie es erneut.
      ''' Anmeldung nicht erfolgt. Zugangsdaten fehlerhaft.
      ''' </remarks>
      Public Function AuthenticateOneClick(ByVal oHeader As Header, ByVal sBenutzer As String, ByVal sKennwort As String) As Boolean
        ' With both credentials given it first looks for an unexpired token in the registry and
        ' sends a request only when none is cached. A login response sets token and balance, may
        ' raise OnTermsAndConditions, and the token is then written to the registry with a
        ' ten-minute validity. Network or parse exceptions are rethrown with a server error prefix
        ' and reach the caller of LoginEPorto. If either credential is Nothing nothing is sent and
        ' True is returned.
        Dim oRequest As AuthenticateUserRequest
        Dim sAntwort As String
        Dim sBody As String
        Dim sMessage As String
        Dim bErg As Boolean = False
        Dim dErg As Dictionary(Of String, SOAPFelder)
        Dim bAktionFehlerhaft As Boolean = False

        ' Anfrageobjekt
        oRequest = New AuthenticateUserRequest()

        If sBenutzer IsNot Nothing AndAlso sKennwort IsNot Nothing Then
          ' TokenGültigkeit muss hier berücksichtigt werden
          sUserToken = ReadToken()
          ' Zuerst Versuch mit gültigem Token
          If String.IsNullOrEmpty(sUserToken) Then

            ' Entities and placeholder are applied before serialization; see KodiereSonderzeichen.
            oRequest.username = KodiereSonderzeichen(sBenutzer)
            oRequest.password = KodiereSonderzeichen(sKennwort)

            sMessage = GenerateSOAPHeader(oHeader)
            sBody = "  <soapenv:Body>" & vbCrLf &
                      SOAPSerialize(oRequest) & vbCrLf &
                    "  </soapenv:Body>" & vbCrLf &
                    "</soapenv:Envelope>"
            sMessage = sMessage & sBody

            Try
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Authenticate", "Request: " & Len(sMessage).ToString & " Zeichen")
              End If
              AddHTMLHeaderSOAP()
              sAntwort = oClient.UploadString("/OneClickForAppV3/", sMessage)
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Authenticate", "Result: " & Len(sAntwort).ToString & " Zeichen")
              End If
              '<soapenv:Envelope xmlns:soapenv="http://schemas.xmlsoap.org/soap/envelope/" xmlns:v3="http://oneclickforapp.dpag.de/V3">
              '  <soapenv:Body>
              '    <v3:AuthenticateUserResponse>
              '      <v3:userToken>TestToken</v3:userToken>
              '      <v3:walletBalance>kj328</v3:walletBalance>
              '      <v3:showTermsAndConditions>true</v3:showTermsAndConditions>
              '    </v3:AuthenticateUserResponse>
              '  </soapenv:Body>
              '</soapenv:Envelope> 
              dErg = New Dictionary(Of String, SOAPFelder)
              dErg.Add("userToken", New SOAPFelder("userToken"))
              dErg.Add("walletBalance", New SOAPFelder("walletBalance"))
              dErg.Add("showTermsAndConditions", New SOAPFelder("showTermsAndConditions"))

              If DeSerializeSOAPMessage(sAntwort, dErg) Then
                sUserToken = dErg.Item("userToken").FeldWert
                ' walletBalance comes in cents, e.g. 1234 becomes 12.34 euros.
                dblPortokasse = Val(dErg.Item("walletBalance").FeldWert) / 100
                If CBool(dErg.Item("showTermsAndConditions").FeldWert) Then
                  RaiseEvent OnTermsAndConditions(Me, EventArgs.Empty)
                End If
                bAktionFehlerhaft = True
              Else
                bAktionFehlerhaft = True
                sUserToken = Nothing
                dblPortokasse = 0.0#
              End If
              bErg = True
            Catch ex As Exception
              If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
                oXPTrace.Monitor("Authenticate", "Result:", ex.Message)
              End If
              Throw New Exception("Serverfehler Deutsche Post AG: " + ex.Message)
            End Try
          End If

          If bAktionFehlerhaft Then
            ' Writes the new token with its validity, or removes the cached entries when the token
            ' is Nothing.
            SaveTokenInRegistry(sUserToken)
          End If

        Else
          ' kein Fehler bei Abmeldung
          bErg = True
        End If


        Return bErg

      End Function

      ''' <summary>
      ''' Erzeugt die Vorschau des Frankiervermerks
      ''' </summary>
      ''' <param name="oHeader">Kopfdaten für Authentifizierung</param>
      ''' <returns>True = Datei wurde erzeugt</returns>
      ''' <remarks>Es treten keinerlei Kosten an</remarks>
      Public Function RetrievePreviewVoucher(ByVal oHeader As Header, ByVal iProduktCode As Integer, ByVal Layout As String) As Boolean
        ' Posts a preview request for the product code and layout, takes the image address from
        ' the link element and downloads it to the fixed preview name in the temp folder. Returns
        ' True and stores the path in sPreviewFile only when the file exists afterwards;
        ' exceptions are rethrown with a server error prefix.
        Dim bErg As Boolean = False
        Dim sFile As String
        Dim sMessage As String
        Dim sResponse As String
        Dim oObject As RetrievePreviewVoucherPNGRequest
        Dim sImageID As String = Nothing
        Dim dErg As New Dictionary(Of String, SOAPFelder)
        Dim sImageLink As String = Nothing

        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_FUNCTION) Then
          oXPTrace.Monitor("RetrPrevVoucher")
        End If
        oObject = New RetrievePreviewVoucherPNGRequest(iProduktCode.ToString, Layout)
        sMessage = GenerateSOAPHeader(oHeader)
        sMessage = sMessage & "  <soapenv:Body>" & vbCrLf &
                              SOAPSerialize(oObject) & vbCrLf &
                              "  </soapenv:Body>" & vbCrLf &
                              "</soapenv:Envelope>"
        Try

          AddHTMLHeaderSOAP()
          sResponse = oClient.UploadString("/OneClickForAppV3/", sMessage)
          ' The dictionary key differs from the searched element name; the lookup below uses the
          ' key, the XML search uses link.
          dErg.Add("imageLink", New SOAPFelder("link"))
          If DeSerializeSOAPMessage(sResponse, dErg) Then
            sImageLink = dErg.Item("imageLink").FeldWert
          End If
          If Not String.IsNullOrEmpty(sImageLink) Then
            sFile = System.IO.Path.GetTempPath & FRANKIERVERMERK_DATEI
            If File.Exists(sFile) Then
              Try
                File.Delete(sFile)
              Catch ex As Exception
                If oXPTrace.RADebugFlag Then
                  oXPTrace.Monitor("RetrPrevVoucher", "DeleteOld", ex.Message)
                End If
              End Try
            End If
            ' The SOAP content type must not go with the image request, so headers are cleared and
            ' only a user-agent is set; the next post restores the SOAP headers.
            oClient.Headers.Clear()
            oClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
            oClient.DownloadFile(sImageLink, sFile)
            bErg = File.Exists(sFile)
          End If
        Catch ex As Exception
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("RetrPrevVoucher", "Fehler", ex.Message)
          End If
          Throw New Exception("Serverfehler Deutsche Post AG: " & ex.Message)
        End Try
        If bErg Then
          sPreviewFile = sFile
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_RETURN_VALUES) Then
          oXPTrace.Monitor("RetrPrevVoucher", bErg.ToString)
        End If
        Return bErg

      End Function

      ''' <summary>
      ''' Übernimmt den Vorgang des Buchens in die Portokasse
      ''' </summary>
      ''' <param name="oHeader">Kopfdaten für Authentifizierung</param>
      ''' <param name="iProduktCode"></param>
      ''' <param name="iPreisliste"></param>
      ''' <param name="dWarenwert"></param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function CheckoutShoppingCart(ByVal oHeader As Header, ByVal iProduktCode As Integer, ByVal iPreisliste As Integer, ByVal dWarenwert As Double, ByVal Layout As String, Optional ByVal Aktennummer As String = "") As Boolean
        ' Requires a login token. It fetches a fresh shop order id, posts a checkout with the
        ' price in cents and parses link, balance, order id and fault. Only when the returned
        ' balance is positive and below the previous one does it save that balance, download the
        ' ZIP, unpack its PNG and rename it to the fixed paid-mark name. A journal line is written
        ' for the attempt. The parameter iPreisliste shadows the field, so the caller's list
        ' number is sent, not the one from the update check.
        Dim bErg As Boolean = False
        Dim sMessage As String
        Dim sBody As String
        Dim sAntwort As String
        Dim oRequest As CheckoutShoppingCartPNGRequest2
        Dim oPositions As Positions
        Dim dErg As Dictionary(Of String, SOAPFelder) = Nothing
        Dim sURL As String
        Dim sFile As String
        Dim iKassenwert As Integer
        Dim iOrderID As Long
        Dim sFehlertext As String = Nothing
        Dim sCheck As String = Nothing
        Dim oProtokoll As Protokollierung = Nothing

        If oXPTrace.RADebugFlag Then
          oXPTrace.Monitor("CheckoutShopCart")
        End If
        If Not String.IsNullOrEmpty(sUserToken) Then

          ' Korrektur siehe https://www.deutschepost.de/content/dam/dpag/images/i_i/Internetmarke/technische_downloads/update_internetmarke_neu/Dokumentation_One_Click_http_for_App_V3_0_32.pdf

          ' hier ShopOrderId löschen, die ist nach einer Transaktion immer an der DPAG verbraucht
          miShopOrderID = 0

          iOrderID = CreateShopOrderId(oHeader, sUserToken, sFehlertext)
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("CheckoutShopCart", "ShopOrderID neu = " & iOrderID.ToString)
          End If
          If iOrderID = 0 Then
            If String.IsNullOrEmpty(sFehlertext) Then
              sFehlertext = "unbekannter Fehler"
            End If
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
              oXPTrace.Monitor("CheckoutShopCart", "CreateShopOrderId", sFehlertext)
            End If
            ' Errors at this stage are shown to the user from inside the proxy, and the method
            ' returns False without posting a checkout.
            RARuntime.Instance.RAMsgBoxEx("CreateShopOrderId: " & sFehlertext, "E-Porto - Fehler", Windows.Forms.MessageBoxButtons.OK)
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_RETURN_VALUES) Then
              oXPTrace.Monitor("CheckoutShopCart", bErg.ToString)
            End If
            Return bErg
          End If

          ' Antwort mit Preisberechnung
          oPositions = New Positions(iProduktCode, Layout)
          Try
            ' Euros become whole cents, e.g. 0.85 times 100 gives about 85.00000000000001 and CInt
            ' yields 85. A serialization error leaves the body empty but the envelope is still
            ' built.
            oRequest = New CheckoutShoppingCartPNGRequest2(sUserToken, iPreisliste, oPositions, CInt(dWarenwert * 100.0#), iOrderID)
            ' neue Serialisierung, da "total" und positions" neu eingeordnet werden müssen; kurz und hässlich im Code
            sMessage = SOAPSerialize(oRequest)
          Catch ex As Exception
            TraceErrorComplete(oXPTrace, "SOAPSerialize2", ex.Message, Err.Number)
            sMessage = String.Empty
          End Try
          sBody = GenerateSOAPHeader(oHeader)
          sBody = sBody & "  <soapenv:Body>" & vbCrLf &
                      sMessage & vbCrLf &
                      "  </soapenv:Body>" & vbCrLf &
                      "</soapenv:Envelope>"
          ' Journal entry for this attempt; Betrag stores the price as a negative amount and the
          ' date is the header timestamp.
          oProtokoll = New Protokollierung(GetBasisPfad)
          oProtokoll.Auftragsnr = iOrderID
          oProtokoll.Betrag = dWarenwert
          oProtokoll.Datum = oHeader.TIMESTAMP
          oProtokoll.RA_Aktennummer = Aktennummer
          Try
            ' When the version value of the data file contains the given marker, the full request
            ' is shown in a dialog and edited text is sent if the dialog ends with OK.
            If RARuntime.Instance.RADat(RelativeDatafile.VersionGUID).Contains("MK713t") Then
              Dim Testform As FormTest

              Testform = New FormTest()
              Testform.TextBox1.Text = sBody
              If Testform.ShowDialog = DialogResult.OK Then
                sBody = Testform.TextBox1.Text
              End If
              Testform.Close()
            End If

            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckoutShopCart", "upload request")
            End If

            AddHTMLHeaderSOAP()
            sAntwort = oClient.UploadString("/OneClickForAppV3/", sBody)
            ' Marked as booked as soon as the post returned without an exception, before the
            ' response is checked; the journal status follows this flag.
            oProtokoll.KaufDurchgefuehrt = True

            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckoutShopCart", "PCode: " & iProduktCode.ToString, "Preisliste: " & iPreisliste.ToString, "Wert: " & dWarenwert.ToString)
            End If

            dErg = New Dictionary(Of String, SOAPFelder)
            dErg.Add("link", New SOAPFelder("link"))
            ' FeldName must equal the response element's name character for character, or the
            ' balance stays empty and no download happens.
            dErg.Add("walletBallance", New SOAPFelder("walletBallance"))
            dErg.Add("shopOrderId", New SOAPFelder("shopOrderId"))
            dErg.Add("faultstring", New SOAPFelder("faultstring"))

            If DeSerializeSOAPMessage(sAntwort, dErg) Then
              sURL = dErg.Item("link").FeldWert
              ' Kassenwert in Cent!
              iKassenwert = Val(dErg.Item("walletBallance").FeldWert)
              iOrderID = Val(dErg.Item("shopOrderId").FeldWert)
              If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("CheckoutShopCart", "OrderID used = " & iOrderID.ToString)
              End If
              If (iOrderID > 0) AndAlso (miShopOrderID <> -1) Then
                miShopOrderID = iOrderID
                oProtokoll.Auftragsnr = iOrderID
              End If
              sCheck = dErg.Item("faultstring").FeldWert
              If Not String.IsNullOrEmpty(sCheck) Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
                  oXPTrace.Monitor("CheckoutShopCart", "Result", sCheck)
                End If
                oProtokoll.Errortext = sCheck
              End If
            Else    ' nur Fehlerprotokollierung hier
              If oProtokoll IsNot Nothing Then
                sCheck = dErg.Item("faultstring").FeldWert
                If Not String.IsNullOrEmpty(sCheck) Then
                  oProtokoll.Errortext = sCheck
                Else
                  oProtokoll.Errortext = "Response fehlerhaft"
                End If
              End If
            End If
            ' After any response the order id is treated as used, so the next purchase creates a
            ' new one.
            iOrderID = 0  ' verbrannt

            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckoutShopCart", "Kassenwert (Cent): " & iKassenwert.ToString)
            End If
            ' The purchase must have lowered the balance: e.g. previous 20.00 euros is 2000 cents,
            ' a returned 1915 is accepted and gives 19.15; a returned 0, or 2000 and more, skips
            ' saving, download and image. With no known previous balance the condition cannot
            ' hold.
            If (iKassenwert > 0) AndAlso (iKassenwert < dblPortokasse * 100.0) Then
              ' Betrag zuweisen
              dblPortokasse = iKassenwert / 100.0
              ' Portokassenwert sichern
              SaveBalance(dblPortokasse, miShopOrderID)
              ' Dann URL anfragen und speichern
              If Not String.IsNullOrEmpty(sURL) Then
                ' Datei downloaden
                sFile = GetArchivePath()
                oClient.Headers.Clear()
                oClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
                Try
                  ' Download errors are caught here, journalled with a message box, and leave bErg
                  ' False.
                  oClient.DownloadFile(sURL, sFile)
                  bErg = File.Exists(sFile)
                Catch ex As exception
                  If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("CheckoutShopCart", "DownloadFile", ex.Message)
                  End If
                  If oProtokoll IsNot Nothing Then
                    oProtokoll.Protokolliere(ex.Message, "CheckoutShopCart.DownloadFile")
                  End If
                End Try
                If bErg Then
                  ' Set once the archive arrived, before unpacking succeeds.
                  dblLetzteKaufsumme = dWarenwert
                  ' ok hat geklappt?
                  sCheck = Auspacken(sFile, FRANKIERVERMERK_VDATEI)
                  DeleteFile(sFile)
                  sFile = sCheck
                  bErg = File.Exists(sFile)
                  If (Not bErg) AndAlso (oProtokoll IsNot Nothing) AndAlso (String.IsNullOrEmpty(oProtokoll.Errortext)) Then
                    oProtokoll.Errortext = "Auspacken fehlgeschlagen"
                  End If
                End If
              Else
                If (oProtokoll IsNot Nothing) AndAlso (String.IsNullOrEmpty(oProtokoll.Errortext)) Then
                  oProtokoll.Errortext = "Internetmarke nicht verfügbar"
                End If
              End If
            End If
            ' Writes the journal line with any collected error text; without a second argument no
            ' message box is shown.
            oProtokoll.Protokolliere(Nothing)
          Catch ex As System.Net.WebException
            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckoutShopCart", "WebEx", ex.Message)
            End If
            If oProtokoll IsNot Nothing Then
              oProtokoll.Protokolliere(ex.Message, "CheckoutShopCart.UploadString")
            End If
          Catch ex As Exception
            If oXPTrace.RADebugFlag Then
              oXPTrace.Monitor("CheckoutShopCart", "Fehler", ex.Message)
            End If
            If oProtokoll IsNot Nothing Then
              oProtokoll.Protokolliere(ex.Message, "CheckoutShopCart")
            End If
          End Try
        Else
          If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("CheckoutShopCart", "nicht angemeldet")
          End If
          RARuntime.Instance.RAMsgBoxEx("CheckoutShopCart: Nicht angemeldet", "E-Porto - Fehler", Windows.Forms.MessageBoxButtons.OK)
        End If
        If dErg IsNot Nothing Then
          dErg.Clear()
          dErg = Nothing
        End If

        If bErg Then
          ' sFile holds the renamed PNG path only on success, so sFrankingFile keeps its old value
          ' after a failed purchase.
          sFrankingFile = sFile
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_RETURN_VALUES) Then
          oXPTrace.Monitor("CheckoutShopCart", bErg.ToString)
        End If
        Return bErg

      End Function

      ''' <summary>
      ''' Deletes an existing archive of the fixed name; if deletion fails it moves on to numbered
      ''' names, e.g. RAE_PORTOFV1.ZIP then RAE_PORTOFV2.ZIP, until a name is free or deletable.
      ''' </summary>
      Private Function GetArchivePath() As String
        Dim sRet As String
        Dim i As Integer = 0

        sRet = System.IO.Path.GetTempPath & FRANKIERVERMERK_ARCHIV
        While File.Exists(sRet)
          Try
            File.Delete(sRet)
          Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
              oXPTrace.Monitor("CheckoutShopCart", "DeleteOld", ex.Message)
            End If
            i = i + 1
            sRet = System.IO.Path.GetTempPath & FRANKIERVERMERK_ARCHIV.Replace(".", i.ToString & ".")
          End Try
        End While
        Return sRet
      End Function

      ''' <summary>
      ''' Lists and extracts all archive entries into the temp folder, picks the first PNG, then
      ''' renames it to the target name in the same folder, replacing an existing file. Returns the
      ''' final path, the extracted path if the rename failed, or Nothing when the archive was empty
      ''' or unzipping failed.
      ''' </summary>
      Private Function Auspacken(ByVal sZIPArchiv As String, ByVal sZieldatei As String) As String
        Dim oZIP As RAZip
        Dim sRet As String = Nothing
        Dim oList As List(Of String)

        oZIP = New RAZip()
        ' Liste holen
        oList = oZIP.GetFileList(sZIPArchiv)
        If oList IsNot Nothing AndAlso oList.Count > 0 Then
          ' auspacken
          If oZIP.UnZip(oList, sZIPArchiv, System.IO.Path.GetTempPath) Then
            sRet = HoleFrankiervermerkDateiName(oList)
            If sRet IsNot Nothing Then
              sRet = System.IO.Path.GetTempPath & sRet
            End If
          End If
        End If
        oZIP = Nothing

        ' umbenennen
        If (Not String.IsNullOrEmpty(sZieldatei)) AndAlso File.Exists(sRet) Then
          Try
            Dim sPath As String
            sPath = System.IO.Path.GetDirectoryName(sRet) & System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileName(sZieldatei)
            If File.Exists(sPath) Then
              File.Delete(sPath)
            End If
            File.Move(sRet, sPath)
            sRet = sPath
          Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
              oXPTrace.Monitor("Auspacken", "Delete/Move", ex.Message)
            End If
          End Try
        End If
        Return sRet
      End Function

      ''' <summary>
      ''' Returns Nothing on success or the exception message, so callers can continue after a
      ''' failed delete.
      ''' </summary>
      Private Function DeleteFile(ByVal sFile As String) As String
        Dim sRet As String = Nothing

        Try
          File.Delete(sFile)
        Catch ex As exception
          sRet = ex.Message
        End Try
        Return sRet
      End Function

      ''' <summary>
      ''' Returns the first entry whose extension passes the EQ test against .png; entries seen
      ''' before it are passed to DeleteFile under their names as listed.
      ''' </summary>
      Private Function HoleFrankiervermerkDateiName(ByVal oListe As List(Of String)) As String
        Dim sName As String = Nothing

        For Each sFile In oListe
          ' PNG als passend identifizieren
          If EQ(Path.GetExtension(sFile), ".png") Then
            sName = sFile
            Exit For
          Else
            DeleteFile(sFile)
          End If
        Next

        If sName IsNot Nothing Then
          ' The leading backslash is removed so the name can be appended to the temp path.
          If sName.StartsWith("\") Then
            sName = sName.Substring(1)
          End If
        End If
        Return sName
      End Function

      ''' <summary>
      ''' Zerstört den User Token
      ''' </summary>
      ''' <returns>True = gelungen</returns>
      ''' <remarks></remarks>
      Public Function LogOff() As Boolean
        ' Only removes the cached token and its validity from the registry; no request is sent to
        ' the service.
        Dim bErg As Boolean = False

        Try
          SaveTokenInRegistry(Nothing)
          bErg = True
        Catch ex As Exception
          If oXPTrace.RADebugFlag(XPtraceSysDebug.TVP_AV_SYS_CALL) Then
            oXPTrace.Monitor("LogOff", "Fehler", ex.Message)
          End If

        End Try
        Return bErg
      End Function

#End Region

#Region "SOAP-Klassen und Strukturen"

      ''' <summary>
      ''' Serialisierbare Klasse als Basis für die Serialisierung der /authenticationUser-Anfrage zur Anmeldung beim Portal
      ''' </summary>
      ''' <remarks></remarks>
      <Serializable()> _
      Public Class AuthenticateUserRequest

        ''' <summary>
        ''' XmlSerializer writes these as username and password elements, which ErgaenzeV3 later
        ''' prefixes.
        ''' </summary>
        Private usernameField As String
        Private passwordField As String

        ''' <remarks/>
        Public Property username() As String
          Get
            Return Me.usernameField
          End Get
          Set(ByVal value As String)
            Me.usernameField = value
          End Set
        End Property

        ''' <remarks/>
        Public Property password() As String
          Get
            Return Me.passwordField
          End Get
          Set(ByVal value As String)
            Me.passwordField = value
          End Set
        End Property
      End Class

      ''' <summary>
      ''' Serialisierbare Klasse als Basis für die Erzeugung der /ReteriveVoucher-Anfrage für die Vorschau des Frankierstempels
      ''' </summary>
      ''' <remarks></remarks>
      <Serializable()> _
      Public Class RetrievePreviewVoucherPNGRequest
        Private sProductCode As String
        Private sImageID As String
        Private sVoucherLayout As String

        ''' <remarks/>
        Public Sub New()
          sProductCode = Nothing
          sImageID = Nothing
          sVoucherLayout = Nothing
        End Sub

        ''' <remarks/>
        Public Sub New(ByVal sProdCode As String, ByVal sVoucher As String)
          ' Both values are required; the parameterless constructor exists for XmlSerializer.
          If sProdCode IsNot Nothing AndAlso sVoucher IsNot Nothing Then
            sProductCode = sProdCode
            sVoucherLayout = sVoucher
          Else
            Throw New Exception("Produktcode oder Voucherlayout nicht definiert")
          End If
        End Sub

        ''' <remarks/>
        Public Property productCode() As String
          Get
            Return Me.sProductCode
          End Get
          Set(ByVal value As String)
            sProductCode = value
          End Set
        End Property

        ''' <remarks/>
        Public Property imageID() As String
          Get
            Return Me.sImageID
          End Get
          Set(ByVal value As String)
            sImageID = value
          End Set
        End Property

        ''' <remarks/>
        Public Property voucherLayout() As String
          Get
            Return Me.sVoucherLayout
          End Get
          Set(ByVal value As String)
            Me.sVoucherLayout = value
          End Set
        End Property
      End Class

      ''' <summary>
      ''' Klasse für die Positionen bei der Kaufanforderung
      ''' </summary>
      ''' <remarks></remarks>
      <Serializable()> _
      Public Class Positions
        Private iProduktcode As Integer
        Private sVoucherLayout As String

        ''' <remarks/>
        Public Property productCode() As Integer
          Get
            Return Me.iProduktcode
          End Get
          Set(ByVal value As Integer)
            iProduktcode = value
          End Set
        End Property

        ''' <remarks/>
        Public Property voucherLayout() As String
          Get
            Return Me.sVoucherLayout
          End Get
          Set(ByVal value As String)
            Me.sVoucherLayout = value
          End Set
        End Property

        ''' <remarks/>
        Public Sub New()
        End Sub

        ''' <remarks/>
        Public Sub New(ByVal iProdCode As Integer, ByVal sLayout As String)
          iProduktcode = iProdCode
          ' An empty layout falls back to the franking zone value of the outer class.
          If String.IsNullOrEmpty(sLayout) Then
            sLayout = _FRANKING
          End If
          sVoucherLayout = sLayout
        End Sub
      End Class

      ''' <summary>
      ''' Serialisierbare Klasse als Basis für die Serialisierung der PSS/checkoutShoppingCart-Anfrage zur Anemldung beim Portal - Wie von E-Porto vorgegeben!
      ''' </summary>
      ''' <remarks></remarks>
      <Serializable()> <XmlRoot("CheckoutShoppingCartPNGRequest")> _
      Public Class CheckoutShoppingCartPNGRequest2
        ''' <summary>
        ''' XmlRoot gives the element name the service expects, and the Order values fix the
        ''' sequence userToken, shopOrderId, ppl, positions, total. XmlSerializer requires Order on
        ''' every serialized member once one member uses it.
        ''' </summary>
        Private _userToken As String
        ''' <remarks/>
        <XmlElement(Order:=1)> _
        Public Property userToken() As String
          Get
            Return Me._userToken
          End Get
          Set(ByVal value As String)
            Me._userToken = value
          End Set
        End Property

        Private _shopOrderId As Long
        ''' <remarks/>
        <XmlElement(ElementName:="shopOrderId", Order:=2)> _
        Public Property shopOrderId() As Long
          Get
            Return Me._shopOrderId
          End Get
          Set(ByVal value As Long)
            Me._shopOrderId = value
          End Set
        End Property

        Private _ppl As Integer
        ''' <remarks/>
        <XmlElement(Order:=3)> _
        Public Property ppl() As Integer
          Get
            Return Me._ppl
          End Get
          Set(ByVal value As Integer)
            Me._ppl = value
          End Set
        End Property

        Private _positions As Positions
        ''' <remarks/>
        <XmlElement(Order:=4)> _
        Public Property positions() As Positions
          Get
            Return Me._positions
          End Get
          Set(ByVal value As Positions)
            Me._positions = value
          End Set
        End Property

        Private _total As Integer
        ''' <remarks/>
        <XmlElement(Order:=5)> _
        Public Property total() As Integer
          Get
            Return Me._total
          End Get
          Set(ByVal value As Integer)
            Me._total = value
          End Set
        End Property

        ''' <remarks/>
        Public Sub New()
          userToken = Nothing
          ppl = 0
          positions = Nothing
          total = 0
          shopOrderId = 0
        End Sub

        ''' <remarks/>
        Public Sub New(ByVal sToken As String, ByVal iPreisliste As Integer, ByVal oPos As Positions, ByVal iWarenwert As Integer, ByVal iOrderID As Long)
          userToken = sToken
          ppl = iPreisliste
          positions = oPos
          total = iWarenwert
          shopOrderId = iOrderID
        End Sub
      End Class

      ''' <summary>
      ''' Name and result of one response field; the name must not be blank and the value stays
      ''' Nothing until DeSerializeSOAPMessage finds the element.
      ''' </summary>
      Friend Class SOAPFelder
        Private sFeldName As String
        Private sFeldWert As String

        Public Sub New(ByVal sName As String)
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
      ''' stellt die Protokollierung in einem PDM-Verzeichnis bereit
      ''' </summary>
      ''' <remarks></remarks>
      Private Class Protokollierung
        ''' <summary>
        ''' Nine semicolon-separated columns; GetDataSet fills array slots 0 to 8 in this order.
        ''' </summary>
        Private Const HEADER As String = "Status;Datum;Betrag;Buchungsart;Marktplatz;Auftragsnr.;Belegtext;Aktennummer;Fehlerbeschreibung"
        Private Const BUCHUNGSART As String = "Kauf"
        Private Const MARKTPLATZ As String = "SELVOLIO - selvolio - EPORTO"
        Private Const BELEGTEXT As String = "Portokauf"

        ''' <summary>
        ''' Protokolliere writes a line only when this date is set and Auftragsnr is positive.
        ''' </summary>
        Public Datum As Nullable(Of Date)
        Private mBetrag As Double
        Public Auftragsnr As Long
        Public RA_Aktennummer As String
        Public Errortext As String
        Public KaufDurchgefuehrt As Boolean
        Private mBasisPfad As String

        Public Property Betrag As Double
          Set(value As Double)
            ' Purchases are journalled as negative amounts, e.g. 0.85 is stored as -0.85; zero and
            ' negative values stay unchanged.
            If value > 0.0 Then
              value = value * -1.0
            End If
            mBetrag = value
          End Set
          Get
            Return mBetrag
          End Get
        End Property

        ''' <summary>
        ''' Konstruktion
        ''' </summary>
        ''' <param name="sBasisPfad">Zielverzeichnis der Protokollierungsdateien</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal sBasisPfad As String)
          mBasisPfad = sBasisPfad
          KaufDurchgefuehrt = False
          mBetrag = 0.0
          Errortext = String.Empty
          RA_Aktennummer = String.Empty
        End Sub

        ''' <summary>
        ''' Protokollierungsroutine, bereitet den Satz zusammen und schreibt ihn in die Datei
        ''' </summary>
        ''' <param name="sErrortext">mögliche Fehlermeldung</param>
        ''' <param name="sSlidertext">mögliche Übersetzung der Fehlerroutine</param>
        ''' <remarks></remarks>
        Function Protokolliere(ByVal sErrortext As String, Optional ByVal sSlidertext As String = Nothing) As Boolean
          Dim sLine As String
          Dim bErg As Boolean

          ' A message box appears only when both the text and its context label are given.
          If (Not String.IsNullOrEmpty(sSlidertext)) AndAlso Not String.IsNullOrEmpty(sErrortext) Then
            RARuntime.Instance.RAMsgBoxEx(sSlidertext & ": " & sErrortext, "E-Porto - Fehler", Windows.Forms.MessageBoxButtons.OK)
          End If

          ' WriteDataset resets Auftragsnr to 0, so a second call on the same object writes
          ' nothing and a purchase yields at most one journal line.
          If (Auftragsnr > 0) AndAlso Datum.HasValue Then
            If Not String.IsNullOrEmpty(sErrortext) Then
              Errortext = sErrortext
            End If
            sLine = GetDataSet()
            bErg = WriteDataset(sLine)
          Else
            bErg = False
          End If
          Return bErg
        End Function

        Private Function GetDataSet() As String
          ' E.g. a booked purchase gives verbucht, the time as dd.MM.yyyy HH:mm, -0.85 with the
          ' culture's decimal separator, Kauf, the marketplace text, the order id, Portokauf,
          ' keine Akte and ok.
          Dim arr(8) As String

          ' Status, Datum, Betrag, Buchungsart, Marktplatz, Auftragsnr.,Belegtext,Aktennummer, Fehlerbeschreibung
          arr(3) = BUCHUNGSART
          arr(4) = MARKTPLATZ
          arr(6) = BELEGTEXT
          If KaufDurchgefuehrt Then
            arr(0) = "verbucht"
          Else
            arr(0) = "unbekannt"
          End If
          arr(1) = Datum.Value.ToString("dd.MM.yyyy HH:mm")
          arr(2) = Betrag.ToString("0.00")
          arr(5) = Auftragsnr.ToString
          If String.IsNullOrEmpty(RA_Aktennummer) Then
            arr(7) = "keine Akte"
          Else
            arr(7) = "Akte: " + RA_Aktennummer
          End If
          PrepareErrorText()
          arr(8) = Errortext
          Return Join(arr, ";")
        End Function

        ''' <summary>
        ''' Semicolons become commas so the text stays one CSV field, umlauts and ß are spelled out,
        ''' and empty text becomes ok.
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
        ''' Appends to one file per month named Buchungsjournal_RA_ with year and two-digit month;
        ''' the column header is written only when the file is created. Errors are shown in a
        ''' message box and return False; Auftragsnr is reset in every case.
        ''' </summary>
        Private Function WriteDataset(ByVal sDataset As String) As Boolean
          Dim sFile As String
          Dim bErg As Boolean = False
          Dim fs As System.IO.FileStream = Nothing
          Dim sw As System.IO.StreamWriter = Nothing

          Try
            If Not String.IsNullOrEmpty(mBasisPfad) Then
              sFile = RARuntime.Instance.RAAddBackSlash(mBasisPfad) & "Buchungsjournal_RA_"
              sFile = sFile & Datum.Value.Year.ToString & "_" & Datum.Value.Month.ToString("00") & ".csv"
              If Not File.Exists(sFile) Then
                fs = New System.IO.FileStream(sFile, FileMode.CreateNew, FileAccess.ReadWrite)
                sw = New System.IO.StreamWriter(fs)
                sw.WriteLine(HEADER)
              Else
                fs = New System.IO.FileStream(sFile, FileMode.Append, FileAccess.Write)
                sw = New System.IO.StreamWriter(fs)
              End If
              sw.WriteLine(sDataset)
              bErg = True
            End If
          Catch ex As Exception
            RARuntime.Instance.RAMsgBoxEx("Protokollierung: " + ex.Message, "E-Porto - Fehler", MessageBoxButtons.OK)
          Finally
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
          Auftragsnr = 0
          Return bErg
        End Function
      End Class

#End Region
    End Class

    ''' <summary>
    ''' Klasse für die Produktliste, die der Benutzer bestellen darf.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Produkt

      ''' <summary>
      ''' Filled by LeseProduktliste from CSV columns: code, name text, price in euros and extra
      ''' text.
      ''' </summary>
      Private iProduktcode As Integer
      Private sProdukt As String
      Private sZusatz As String
      Private dProduktpreis As Double

      ''' <summary>
      ''' Liefert oder setzt den Produktcode.
      ''' </summary>
      ''' <value>Produktcode</value>
      ''' <returns>Produktcode</returns>
      ''' <remarks></remarks>
      Public Property Produktcode() As Integer
        Get
          Return Me.iProduktcode
        End Get
        Set(ByVal Value As Integer)
          Me.iProduktcode = Value
        End Set
      End Property

      ''' <summary>
      ''' Liefert oder setzt die Produktbezeichnung.
      ''' </summary>
      ''' <value>Produktbezeichnung</value>
      ''' <returns>Produktbezeichnung</returns>
      ''' <remarks></remarks>
      Public Property hc() As String
        Get
          Return Me.sProdukt
        End Get
        Set(ByVal Value As String)
          Me.sProdukt = Value
        End Set
      End Property

      ''' <summary>
      ''' Liefert oder setzt den Zusatztext des erlaubten Produktes.
      ''' </summary>
      ''' <value>Zusatztext des Produkts</value>
      ''' <returns>Produktzusatz</returns>
      ''' <remarks></remarks>
      Public Property Zusatz() As String
        Get
          Return Me.sZusatz
        End Get
        Set(ByVal Value As String)
          Me.sZusatz = Value
        End Set
      End Property

      ''' <summary>
      ''' Liefert oder setzt den Produktpreis in Euro.
      ''' </summary>
      ''' <value>Produktpreis.</value>
      ''' <returns>Produktpreis.</returns>
      ''' <remarks></remarks>
      Public Property Produktpreis() As Double
        Get
          Return Me.dProduktpreis
        End Get
        Set(ByVal Value As Double)
          Me.dProduktpreis = Value
        End Set
      End Property

      Public Sub New()
        ' Nichts. 
      End Sub

    End Class

    ''' <summary>
    ''' Bereitstellung einer Checksummenfunktion
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class Crc32

      ''' <summary>
      ''' Reflected CRC-32 with polynomial EDB88320: table-driven, starting from all ones and
      ''' inverting the result.
      ''' </summary>
      Public Sub New()
      End Sub

      ''' <summary>
      ''' erzeugt eine interne Richtungstabelle für Summenberechnung
      ''' </summary>
      ''' <returns>die Tabelle als uint-Array</returns>
      ''' <remarks></remarks>
      Private Function GetHelpTable() As UInt32()
        ' Each of the 256 entries is the byte value shifted right eight times, XORed with the
        ' polynomial whenever the low bit was 1.
        Dim arrHelp() As UInt32 = Nothing
        Dim Polynomial As UInt32 = &HEDB88320UI
        Dim w As UInt32
        Dim i As UInt32
        Dim j As Integer

        Try
          ReDim arrHelp(255)
          For i = 0 To arrHelp.Length - 1
            w = i
            For j = 8 To 1 Step -1
              If (w And 1) = 1 Then
                w = (w >> 1) Xor Polynomial
              Else
                w = w >> 1
              End If
            Next j
            arrHelp(CInt(i)) = w          ' hier kann kein Überlauf sein.
          Next i
        Catch ex As Exception
          MsgBox(ex.Message, , "Crc32.GetHelpTable")
        End Try
        Return arrHelp
      End Function

      ''' <summary>
      ''' Berechnet die CheckSumme über alle ASC-Werte eines Strings
      ''' </summary>
      ''' <param name="sInhalt">String mit Inhalt</param>
      ''' <returns>32Bit Wert</returns>
      ''' <remarks></remarks>
      Friend Function GetChecksum(ByVal sInhalt As String) As UInt32
        Dim arrTable() As UInt32
        Dim arrBuffer() As Byte
        Dim bTable As Byte
        ' Starting from all ones and inverting at the end gives the usual CRC-32 values, e.g.
        ' 123456789 gives CBF43926.
        Dim n As UInt32 = &HFFFFFFFFUI
        Dim i As Integer

        Try
          ' The string is hashed as UTF-8 bytes, so ASCII text gives the same result as its
          ' single-byte form.
          arrBuffer = System.Text.Encoding.UTF8.GetBytes(sInhalt)
          arrTable = GetHelpTable()
          For i = 0 To arrBuffer.Length - 1
            ' The table index is the low byte of the running value XORed with the next input byte.
            bTable = CByte((n And &HFFUI) Xor arrBuffer(i))
            n = (n >> 8) Xor arrTable(bTable)
          Next
        Catch ex As Exception
          MsgBox(ex.Message, , "Crc32.GetChecksum")
        End Try
        Return Not n
      End Function
    End Class

#End Region

#Region "Portalfunktionen"

    ''' <summary>
    ''' Berechnet die Prüfsumme aus 4 Inhaltsfeldern
    ''' </summary>
    ''' <param name="sPartnerID">SOAP-Partner ID</param>
    ''' <param name="sReqTimeStamp">Übergibt den Zeitstempel - der Zeitpunkt der eigentlichen Ausführung muss nahe liegen. Differenzen werden zurückgewiesen!
    ''' Format UTC: ddMMyyyy-HHmmss, z.B. 13112008-154724</param>
    ''' <param name="iKeyPhase">Schlüsselphase</param>
    ''' <param name="sKey">Schlüssel</param>
    ''' <returns>MD5 Wert als String</returns>
    ''' <remarks></remarks>
    Private Function BerechnePrüfsumme(ByVal sPartnerID As String, ByVal sReqTimeStamp As String, ByVal iKeyPhase As Integer, ByVal sKey As String) As String
      ' Field order is part of the signature: partner id, timestamp, key phase, key, joined with
      ' :: before hashing.
      Dim arrPrüffeld(3) As String
      arrPrüffeld(0) = sPartnerID
      arrPrüffeld(1) = sReqTimeStamp
      arrPrüffeld(2) = iKeyPhase.ToString
      arrPrüffeld(3) = sKey
      Return BerechnePrüfsummeAusFeld(arrPrüffeld)
    End Function
#End Region

#Region "Schnittstelle TVP <-> AV EPorto"

    ''' <summary>
    ''' Führt den Login zum E-Porto-Portal durch.
    ''' </summary>
    ''' <returns>True, falls Login erfolgreich; sonst False.</returns>
    ''' <remarks></remarks>
    Public Function LoginEPorto(ByVal sBenutzer As String, ByVal sKennwort As String) As Boolean
      ' The handlers forward the proxy's terms request as OnTermsOfConditionRequest only for the
      ' duration of this call.
      Dim oHeader As Header = GenerateHeader()
      Dim bErg As Boolean

      AddHandler oProxy.OnTermsAndConditions, AddressOf AGBRequest
      bErg = oProxy.AuthenticateOneClick(oHeader, sBenutzer, sKennwort)
      RemoveHandler oProxy.OnTermsAndConditions, AddressOf AGBRequest

      Return bErg
    End Function

    ''' <summary>
    ''' Listeners get the outer instance as sender.
    ''' </summary>
    Private Sub AGBRequest(ByVal sender As Object, ByVal e As EventArgs)
      ' Event an Umgebung melden
      RaiseEvent OnTermsOfConditionRequest(Me, EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Builds a header with key phase 1 and signs partner id, this header's timestamp, key phase
    ''' and the decoded key; the signature is tied to the timestamp, so the header is built right
    ''' before each request.
    ''' </summary>
    Private Function GenerateHeader() As Header
      Dim h As New Header()
      With h
        .KEY_PHASE = 1
        .PARTNER_ID = "PARTNER_ID_PLACEHOLDER"
        .PARTNER_SIGNATURE = BerechnePrüfsumme(.PARTNER_ID, .REQUEST_TIMESTAMP, .KEY_PHASE, DeCryptKey(CRYPTKEY_EPORTO))
      End With
      Return h
    End Function

    ''' <summary>
    ''' Führt den Logoff gegenüber der Deutschen Post AG-Schnittstelle durch.
    ''' </summary>
    ''' <returns>True, falls LogOff erfolgreich; sonst False.</returns>
    ''' <remarks></remarks>
    Public Function Logoff() As Boolean
      ' Returns False only when no proxy exists or the registry update failed.
      Dim bErg As Boolean = False

      If oProxy IsNot Nothing Then
        bErg = oProxy.LogOff
      End If
      Return bErg
    End Function

    ''' <summary>
    ''' Holt den Vorschau-Frankiervermerk vom Webserver der Deutschen Post AG
    ''' </summary>
    ''' <param name="iProduktCode">Internetmarke-Produktcode</param>
    ''' <returns>Fehlermeldung oder leer</returns>
    ''' <remarks></remarks>
    Public Function HoleVorschauFrankierVermerk(ByVal iProduktCode As Integer) As String
      ' Returns the path of the preview PNG, or Nothing; errors from the proxy are shown in a
      ' message box instead of being thrown. The current FrankingMode is sent as layout.
      Dim oHeader As Header
      Dim sVorschauFrankierVermerk As String = Nothing

      Try
        oHeader = GenerateHeader()
        If oProxy.RetrievePreviewVoucher(oHeader, iProduktCode, FrankingMode) Then
          sVorschauFrankierVermerk = oProxy.VorschauFrankiervermerk
        End If
      Catch ex As Exception
        RARuntime.Instance.RAMsgBoxEx(ex.Message, "E-Porto - Fehler", MessageBoxButtons.OK)
      End Try
      Return sVorschauFrankierVermerk
    End Function

    ''' <summary>
    ''' Buchungsvorgang durchführen
    ''' </summary>
    ''' <param name="iProduktCode"></param>
    ''' <returns>Leer oder Fehlermeldung</returns>
    ''' <remarks></remarks>
    Public Function HoleFrankierVermerk(ByVal iProduktCode As Integer, ByVal iPreisliste As Integer, Optional ByVal sAktennummer As String = "") As String
      ' The price comes from the loaded product list; an unknown code gives 0 euros and therefore
      ' a total of 0 in the request. Returns the PNG path of the paid mark or Nothing, with errors
      ' shown in a message box.
      Dim oHeader As Header
      Dim sErg As String = Nothing
      Dim dWarenwert As Double

      Try
        oHeader = GenerateHeader()
        ' Wert holen
        dWarenwert = HoleWarenwert(iProduktCode)
        If oProxy.CheckoutShoppingCart(oHeader, iProduktCode, iPreisliste, dWarenwert, FrankingMode, sAktennummer) Then
          sErg = oProxy.Frankiervermerk
        End If
      Catch ex As Exception
        RARuntime.Instance.RAMsgBoxEx(ex.Message, "E-Porto - Fehler", MessageBoxButtons.OK)
      End Try
      Return sErg
    End Function


#End Region

#Region "Interne Hilfsroutinen"

    ''' <summary>
    ''' Replaces Nothing with empty text and trims the others in the caller's array itself, joins
    ''' them with :: and hashes. E.g. A with a trailing space, Nothing, 1 and k give A::::1::k.
    ''' </summary>
    Friend Function BerechnePrüfsummeAusFeld(ByVal sInhalt() As String) As String
      Dim i As Integer
      Dim sRet As String = String.Empty

      If sInhalt IsNot Nothing Then
        For i = 0 To sInhalt.Length - 1
          If sInhalt(i) Is Nothing Then
            sInhalt(i) = String.Empty
          Else
            sInhalt(i) = Trim(sInhalt(i))
          End If
        Next i
        Dim SumString As String
        SumString = Join(sInhalt, "::")
        sRet = BerechneMD5(SumString)
      End If
      Return sRet
    End Function

    ''' <summary>
    ''' Berechnet den verkürzten MD5-Hashwert aus übergebenem Inhalt
    ''' </summary>
    ''' <param name="sInhalt">String mit der Basis der MD5-Prüfsumme</param>
    ''' <returns>Liefert den MD5-Code auf 8 Zeichen gekürzt</returns>
    ''' <remarks></remarks>
    Private Function BerechneMD5(ByVal sInhalt As String) As String
      ' Text is encoded as ISO-8859-1 (code page 28591) before hashing; the first 8 hash bytes
      ' give 16 lowercase hex digits, and the returned 8 characters therefore come from the first
      ' 4 bytes.
      Dim arrB As Byte()
      Dim arrSicher As Byte()
      Dim arrHash(7) As Byte
      Dim sRet As String = String.Empty

      If sInhalt IsNot Nothing Then
        arrB = System.Text.Encoding.GetEncoding(28591).GetBytes(sInhalt)
        Using oH = New MD5CryptoServiceProvider()
          arrSicher = oH.ComputeHash(arrB)
        End Using
        Array.Copy(arrSicher, arrHash, 8)
        sRet = String.Empty
        For i = 0 To arrHash.Length - 1
          sRet = sRet & WandleInHexString(arrHash(i)).ToLower
        Next i
      End If
      Return sRet.Substring(0, 8)
    End Function

    ''' <summary>
    ''' Base64-Dekodierung - liefert den lesbaren Key
    ''' </summary>
    ''' <param name="sKey">Key als Param</param>
    ''' <returns>entschlüsselter Key</returns>
    ''' <remarks></remarks>
    ''' <summary>The partner key of the postage service (Base64) is not part of the code: empty, the service refuses the signature.</summary>
    Private Const CRYPTKEY_EPORTO As String = ""

    ''' <summary>
    ''' Base64 is decoded and the bytes are read with the system default encoding.
    ''' </summary>
    Private Function DeCryptKey(ByVal sKey As String) As String
      Return System.Text.Encoding.Default.GetString(System.Convert.FromBase64String(sKey))
    End Function

    ''' <summary>
    ''' Pads to two digits, e.g. 10 gives A and then 0A; the caller lowercases it.
    ''' </summary>
    Private Function WandleInHexString(ByVal iWert As Integer) As String
      Dim sRet As String
      sRet = Hex(iWert)
      If sRet.Length < 2 Then
        sRet = "0" & sRet
      End If
      Return sRet
    End Function

#End Region

#Region "Eventroutinen"

    ''' <summary>
    ''' Bound through Handles but empty; the forwarding is done by AGBRequest during LoginEPorto.
    ''' </summary>
    Private Sub oProxy_OnTermsAndConditions(ByVal sender As Object, ByVal e As EventArgs) Handles oProxy.OnTermsAndConditions

    End Sub

#End Region

#Region "Allgemeine Routinen"
    ''' <summary>
    ''' Liest die Produktliste ein und speichert nur die online kaufbaren.
    ''' </summary>
    ''' <param name="oListe">Liste, in der die Produkte abgelegt oder geschrieben werden sollen.</param>
    ''' <remarks></remarks>
    Private Sub LeseProduktliste(ByVal oListe As List(Of Produkt))
      ' Reads the CSV named by the proxy and appends products to oProduktListe. If the first line
      ' starts with PROD_GUEAB, header lines starting with it are skipped and the extra text comes
      ' from column 20, otherwise from column 41. Code, name and price come from columns 2, 4 and
      ' 5 in both layouts, and rows whose code is not positive are dropped. Nothing is read when
      ' the proxy found no list.
      Dim sInhalt As String

      Dim sDateiname As String

      sDateiname = oProxy.UpdateFile

      If sDateiname IsNot Nothing Then
        sInhalt = System.IO.File.ReadAllText(sDateiname)
        ' Zeilen umwandeln
        sInhalt = sInhalt.Replace(vbCrLf, vbLf)

        Dim oZeilen() As String = Split(sInhalt, vbLf)
        Dim oSpalten() As String
        Dim oProdukt As Produkt
        Dim bNeu As Boolean

        bNeu = oZeilen(0).StartsWith("PROD_GUEAB")
        For Each sZeile As String In oZeilen
          oSpalten = Split(sZeile, ";")
          ' Lines with no separator, such as the empty last line, are skipped.
          If oSpalten.Length > 1 Then
            If bNeu Then
              ' dann neu ErstenSpalte gleich z.B. 'PROD_GUEAB
              If Not sZeile.StartsWith("PROD_GUEAB") Then
                oProdukt = New Produkt()
                oProdukt.hc = oSpalten(4)
                oProdukt.Produktcode = Val(oSpalten(2))
                ' Commas become dots because Val only reads a dot as decimal separator, e.g. 0,85
                ' gives 0.85.
                oProdukt.Produktpreis = Val(oSpalten(5).Replace(",", "."))
                oProdukt.Zusatz = oSpalten(20)
                If oProdukt.Produktcode > 0 Then
                  oProduktListe.Add(oProdukt)
                End If
              End If
            Else
              ' dann alt 
              oProdukt = New Produkt()
              oProdukt.hc = oSpalten(4)
              oProdukt.Produktcode = Val(oSpalten(2))
              oProdukt.Produktpreis = Val(oSpalten(5).Replace(",", "."))
              oProdukt.Zusatz = oSpalten(41)
              ' In the old layout the header row is not skipped by name; its non-numeric code
              ' gives 0 through Val and the row is dropped here.
              If oProdukt.Produktcode > 0 Then
                oProduktListe.Add(oProdukt)
              End If
            End If
          End If
        Next

      End If
    End Sub

    ''' <summary>
    ''' Holt das Produkt mit der Produktcode.
    ''' </summary>
    ''' <param name="iProduktID">ProduktID (Produktcode)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HoleProdukt(ByVal iProduktID As Integer) As Produkt
      ' Linear search returning the first product with the code, or Nothing.
      Dim oRueckgabeProdukt As Produkt = Nothing

      For Each oProdukt As Produkt In oProduktListe

        If oProdukt.Produktcode = iProduktID Then
          oRueckgabeProdukt = oProdukt
          Exit For

        End If

      Next
      Return oRueckgabeProdukt
    End Function


    ''' <summary>
    ''' Ermittelt den Preis für das Produkt mit der aktuellen ProduktID (Produktcode)
    ''' </summary>
    ''' <param name="iProduktCode">Produktcode</param>
    ''' <returns>Produktpreis</returns>
    ''' <remarks>Funktion wird erst direkt vor dem Drucken benötigt, nicht vor dem Login aufrufen.</remarks>
    Private Function HoleWarenwert(ByVal iProduktCode As Integer) As Double
      ' Returns 0 when the code is not in the list.
      Dim dblWarenwert As Double = 0.0#
      Dim oProdukt As Produkt

      oProdukt = HoleProdukt(iProduktCode)
      If oProdukt IsNot Nothing Then
        dblWarenwert = oProdukt.Produktpreis
      End If

      Return dblWarenwert
    End Function

#End Region

    ''' <summary>
    ''' Uses the franking zone layout.
    ''' </summary>
    Public Sub New()
      MyBase.New
      _New(_FRANKING)

    End Sub

    ''' <summary>
    ''' The layout string is taken as given without checking it against the two constants; an empty
    ''' one falls back to the franking zone.
    ''' </summary>
    Public Sub New(ByVal Layout As String)
      MyBase.New
      _New(Layout)

    End Sub

    ''' <summary>
    ''' Order matters: the proxy is built first, which checks for updates and may download, and
    ''' LeseProduktliste then needs its UpdateFile. The list must exist before it is filled.
    ''' </summary>
    Private Sub _New(ByVal Layout As String)
      If Not String.IsNullOrEmpty(Layout) Then
        FrankingMode = Layout
      Else
        FrankingMode = _FRANKING
      End If

      oProxy = New clsRA_EPorto()

      ' Initialisierungen
      oProduktListe = New List(Of Produkt)

      LeseProduktliste(oProduktListe)

    End Sub

  End Class
End Namespace
