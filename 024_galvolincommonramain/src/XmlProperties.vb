' Reads and writes a user list kept as one XML file: a BenutzerListe root whose version and
' lastRmoServiceSettingsRefresh attributes carry list-level info, with a Benutzer element per user
' holding flat text fields and a nested RmoServiceSettings subtree of services, devices and a
' DeSyncEmailAddress flag. WriteUserListXml rebuilds the whole file from the in-memory list, while
' ReadUserListFromXml and ReadUserListInfoFromXml turn it back into RABenutzer objects and
' UserListInfo values. The WriteRmo* and WriteUserListLastRefresh methods load the file through
' GetLoadedDocument, patch one part of the tree with the matching Update* method, then save it
' through SaveXmlDocument. Element literals and child lookups use the default XML namespace
' imported at the top, so elements outside that namespace are not matched. The reading and writing
' methods log errors through RAclsPublic instead of rethrowing, so callers see only an early
' return or an empty result.
Imports System.Collections.Concurrent
Imports System.Linq
Imports System.Xml.Linq
Imports System.Xml
Imports galvolin.common.ramain.WebServiceContext
Imports System.ComponentModel
Imports galvolin.common.ramain.Model
Imports <xmlns="http://vendor.example">


''' <summary>
''' Has no instance state: the single lock field and all methods are Shared, and the helpers build
''' or search XElement trees passed in by the caller.
''' </summary>
Friend NotInheritable Class XmlProperties


#Region "Members"

    ''' <summary>
    ''' Shared by both SaveXmlDocument overloads, so saves from this process run one at a time. It
    ''' is held only around the save itself; the WriteRmo* methods load and patch the document
    ''' before taking it, so the lock does not span the whole load, patch and save sequence, and it
    ''' does not cover other processes.
    ''' </summary>
    Private Shared ReadOnly WriteXmlLockObject As New Object


#End Region


#Region "Constructor"

    ''' <summary>
    ''' Private so the class cannot be instantiated; every member is reached through the type.
    ''' </summary>
    Private Sub New()
    End Sub


#End Region


#Region "Methods"


    ''' <summary>
    ''' Schreibt die Benutzerliste vollständig in eine XML Datei ohne Berücksichtigung der CheckIP-Optionen des Nutzers.
    ''' </summary>
    Friend Shared Sub WriteUserListXml(userList As BindingList(Of IRABenutzer),
                                       xmlFile As String)
        ' A fresh UserListInfo supplies the version and refresh attributes, and passing no Network
        ' with checkIpAddresses False means MachineName is derived without the IP check.
        WriteUserListXml(userList, xmlFile, New UserListInfo, Nothing, False)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole file from userList. Users rejected by CanSaveUser are left out, so a list
    ''' made only of such users still produces a root with no Benutzer children, while an empty list
    ''' returns before any file work. Any exception is logged as ERR and not rethrown.
    ''' </summary>
    Friend Shared Sub WriteUserListXml(userList As BindingList(Of IRABenutzer),
                                       xmlFile As String,
                                       userListInfo As UserListInfo,
                                       ipTest As Network,
                                       checkIpAddresses As Boolean)
        Try
            ' The IN entry is logged on every call, but the OUT entry below is reached only when
            ' the save path ran, not on the early returns.
            RAclsPublic.Instance.TryMonitorInLogFile("WriteUserListXml",
                                                     {"IN", xmlFile})


            ' Returning here keeps the existing file instead of overwriting it with an empty list.
            If userList.Count = 0 Then
                Return
            End If


            ' Prüfen, ob die XML-Datei geschrieben werden kann
            Dim oMyFile As New IO.FileInfo(xmlFile)
            ' Only the directory must exist; a file that does not exist yet is created by the
            ' save.
            If Not oMyFile.Directory.Exists Then
                RAclsPublic.Instance.TryMonitorInLogFile("WriteUserListXml",
                                                         {"WARN", "missing user main directory"})
                Return
            End If


            ' The declaration fixes version 1.0, UTF-8 and standalone for the saved file; the
            ' content starts as Nothing and the root is added below.
            Dim xUserList As XDocument = New XDocument(New XDeclaration("1.0", "utf-8", "yes"), Nothing)

            With xUserList
                ' Each field becomes an empty element when its value is null or empty, so every
                ' Benutzer carries the same children in the same order and the reader can treat
                ' missing and empty alike: Titel "" is written as <Titel/> and read back as
                ' String.Empty. _Passwort, _OCP101PCP and _RAOC2COAR also become empty when equal
                ' to a fixed marker literal, and _OCP101PCP is stored under the element name
                ' OCP101PCO. ChangedAt uses Date.MinValue as its empty value and ToString in the
                ' current culture otherwise.
                Dim xUsers As XElement = <BenutzerListe version=<%= userListInfo.GetNextXmlDataVersion %> lastRmoServiceSettingsRefresh=<%= userListInfo.LastRmoServiceSettingsRefresh %>>
                                                 <%= userList.Where(Function(user) CanSaveUser(user)).Select(Function(user) <Benutzer id=<%= user.Benutzernummer %>>
                                                                                                                                <%= If(user.BenutzerGUID.Equals(Guid.Empty), <BenutzerGuid/>, <BenutzerGuid><%= user.BenutzerGUID %></BenutzerGuid>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.SName), <Name/>, <Name><%= user.SName %></Name>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.Titel), <Titel/>, <Titel><%= user.Titel %></Titel>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.Vorname), <Vorname/>, <Vorname><%= user.Vorname %></Vorname>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.Nachname), <Nachname/>, <Nachname><%= user.Nachname %></Nachname>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.EName), <EName/>, <EName><%= user.EName %></EName>) %>
                                                                                                                                <%= If(user._Passwort Is Nothing OrElse user._Passwort = "!""", <Passwort/>, <Passwort><%= user._Passwort %></Passwort>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.EMail), <EMail/>, <EMail><%= user.EMail %></EMail>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.Standort), <Standort/>, <Standort><%= user.Standort %></Standort>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.Durchwahl), <Durchwahl/>, <Durchwahl><%= user.Durchwahl %></Durchwahl>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.VidyoDurchwahl), <VidyoDurchwahl/>, <VidyoDurchwahl><%= user.VidyoDurchwahl %></VidyoDurchwahl>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.AdressNr), <AdressNr/>, <AdressNr><%= user.AdressNr %></AdressNr>) %>
                                                                                                                                <%= If(user.ChangedAt = Date.MinValue, <ChangedAt/>, <ChangedAt><%= user.ChangedAt.ToString %></ChangedAt>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.RAOKdNr), <RAOKdNr/>, <RAOKdNr><%= user.RAOKdNr %></RAOKdNr>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.BenutzerKuerzel), <BenutzerKuerzel/>, <BenutzerKuerzel><%= user.BenutzerKuerzel %></BenutzerKuerzel>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.OKennung), <OKennung/>, <OKennung><%= user.OKennung %></OKennung>) %>
                                                                                                                                <%= If(user._OCP101PCP Is Nothing OrElse user._OCP101PCP = "!""", <OCP101PCO/>, <OCP101PCO><%= user._OCP101PCP %></OCP101PCO>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.RAOKennung), <RAOKennung/>, <RAOKennung><%= user.RAOKennung %></RAOKennung>) %>
                                                                                                                                <%= If(user._RAOC2COAR Is Nothing OrElse user._RAOC2COAR = "!""", <RAOC2COAR/>, <RAOC2COAR><%= user._RAOC2COAR %></RAOC2COAR>) %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.Notiz), <Notiz/>, <Notiz><%= user.Notiz %></Notiz>) %>
                                                                                                                                <%= <OfficeAnwaltsAp><%= user.bOfficeAAP %></OfficeAnwaltsAp> %>
                                                                                                                                <%= If(String.IsNullOrEmpty(user.sRAEName), <RAEName/>, <RAEName><%= user.sRAEName %></RAEName>) %>
                                                                                                                                <%= <Typ><%= RABenutzerListe.GetUserTypeForIni(user) %></Typ> %>
                                                                                                                                <%= <MachineName><%= RABenutzerListe.GetMachineNameForIni(user, ipTest, checkIpAddresses) %></MachineName> %>
                                                                                                                                <%= CreateXmlRmoServiceSettingsElement(user.RmoServiceSettings) %>
                                                                                                                            </Benutzer>) %>
                                             </BenutzerListe>
                .Add(xUsers)
            End With

            ' Goes through the XDocument overload, which takes the shared write lock.
            SaveXmlDocument(xUserList,
                            xmlFile)

            RAclsPublic.Instance.TryMonitorInLogFile("WriteUserListXml",
                                                     {"OUT"})

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("WriteUserListXml",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Liefert bei der Angabe einer validen RmoServiceSettings ein gefülltes XElement-Objekt ansonsten ein leeres Element.
    ''' </summary>
    ''' <param name="serviceSettings"></param>
    ''' <returns>Ein Rmo Servicesettings Xml Element. Bei einen referenzierten null-Objekt ein leeres Settings-Element.</returns>
    Private Shared Function CreateXmlRmoServiceSettingsElement(serviceSettings As RmoServiceSettings) As XElement
        ' A user without settings still gets an empty RmoServiceSettings element, so a later
        ' UpdateRmoService call finds a parent to append a service to.
        If serviceSettings Is Nothing Then
            Return <RmoServiceSettings/>
        End If

        ' Children follow a fixed order: one RmoService per entry in Services, then RmoDevices,
        ' then DeSyncEmailAddress. Because those last two helpers return an empty element for
        ' Nothing, both are present in every settings element built here. lastRefresh is written
        ' with ToString, so its text follows the current culture.
        Return <RmoServiceSettings lastRefresh=<%= serviceSettings.LastRefresh.ToString %>>
                       <%= serviceSettings.Services.Select(Function(service) CreateXmlRmoServiceElement(service)) %>
                       <%= CreateXmlRmoDevicesElement(serviceSettings.RegisteredDevices) %>
                       <%= CreateXmlDeSyncEmailAddressElement(serviceSettings.DeSyncEmailAddress) %>
                   </RmoServiceSettings>
    End Function

    ''' <summary>
    ''' Liefert bei der Angabe einer validen RmoServiceRegisteredDevices ein RmoServiceSettings-Element mit den Geräten, ansonsten ein leeres Settings-Element.
    ''' </summary>
    ''' <param name="devices"></param>
    ''' <returns>Ein Rmo Servicesettings Xml Element mit dem RmoDevices Element. Bei einen referenzierten null-Objekt ein leeres Settings-Element.</returns>
    Private Shared Function CreateXmlRmoServiceSettingsElement(devices As RmoServiceRegisteredDevices) As XElement
        ' Used by UpdateRmoDevices when a user has no RmoDevices element: wraps just the devices
        ' in a new RmoServiceSettings element that has no lastRefresh, services or
        ' DeSyncEmailAddress.
        If devices Is Nothing Then
            Return <RmoServiceSettings/>
        End If

        Return <RmoServiceSettings>
                       <%= CreateXmlRmoDevicesElement(devices) %>
                   </RmoServiceSettings>
    End Function

    ''' <summary>
    ''' Liefert bei der Angabe eines validen RmoService ein gefülltes XElement-Objekt ansonsten ein leeres Element.
    ''' </summary>
    ''' <param name="service"></param>
    ''' <returns>Ein RmoService Xml Element. Bei einen referenzierten null-Objekt ein leeres Service-Element.</returns>
    ''' <remarks>
    ''' Wir unterstützen zwei verschiedene Service-Arten.
    ''' Im Falle der SecumoCount Service Definition schreiben wir anstatt des Service-Status die Zählvariable.
    ''' </remarks>
    Private Shared Function CreateXmlRmoServiceElement(service As RmoService) As XElement
        If service Is Nothing Then
            Return <RmoService/>
        End If

        ' Ordinary services store active and locked, count services store only count, so one
        ' element never carries both shapes. Name is read through RmoServiceBase, and
        ' GetXmlRmoServiceBranch later finds the element again by this name.
        If service.IsCountService = False Then
            Return <RmoService name=<%= DirectCast(service, RmoServiceBase).Name %> active=<%= service.Active %> locked=<%= service.Locked %>/>
        End If

        Return <RmoService name=<%= DirectCast(service, RmoServiceBase).Name %> count=<%= service.Count %>/>
    End Function

    ''' <summary>
    ''' Liefert bei der Angabe einer validen RmoServiceRegisteredDevices ein gefülltes XElement-Objekt ansonsten ein leeres Element.
    ''' </summary>
    ''' <param name="devices"></param>
    ''' <returns>Ein RmoDevices Xml Element. Bei einen referenzierten null-Objekt ein leeres Devices-Element.</returns>
    Private Shared Function CreateXmlRmoDevicesElement(devices As RmoServiceRegisteredDevices) As XElement
        If devices Is Nothing Then
            Return <RmoDevices/>
        End If

        ' One RmoDevice per entry of Devices in list order; an empty list gives a bare RmoDevices
        ' element.
        Return <RmoDevices>
                       <%= devices.Devices.Select(Function(device) CreateXmlRmoDeviceElement(device)) %>
                   </RmoDevices>
    End Function

    ''' <summary>
    ''' Liefert bei der Angabe eines validen RmoDevice ein gefülltes XElement-Objekt ansonsten ein leeres Element.
    ''' </summary>
    ''' <param name="device"></param>
    ''' <returns>Ein RmoDevice Xml Element. Bei einen referenzierten null-Objekt ein leeres Device-Element.</returns>
    Private Shared Function CreateXmlRmoDeviceElement(device As RmoMobileDevice) As XElement
        If device Is Nothing Then
            Return <RmoDevice/>
        End If

        ' verified holds IsEnabledByAdmin, and registeredAt is written with ToString, so its text
        ' follows the current culture.
        Return <RmoDevice id=<%= device.Id %> name=<%= device.Name %> type=<%= device.Type %> verified=<%= device.IsEnabledByAdmin %> registeredAt=<%= device.RegistrationDate.ToString %>/>
    End Function

    ''' <summary>
    ''' Liefert bei der Angabe einer validen RmoServiceDeSyncEmailAddress ein gefülltes XElement-Objekt ansonsten ein leeres Element.
    ''' </summary>
    ''' <param name="deSyncEmailAddress"></param>
    ''' <returns>Ein DeSyncEmailAddress Xml Element. Bei einen referenzierten null-Objekt ein leeres Element.</returns>
    Private Shared Function CreateXmlDeSyncEmailAddressElement(deSyncEmailAddress As RmoServiceDeSyncEmailAddress) As XElement
        If deSyncEmailAddress Is Nothing Then
            Return <DeSyncEmailAddress/>
        End If

        ' Only whether the address exists is stored, not the address itself.
        Return <DeSyncEmailAddress exists=<%= deSyncEmailAddress.Exists %>/>
    End Function

    ''' <summary>
    ''' Decides which users WriteUserListXml keeps: a user passes when at least one of the ten
    ''' listed text fields is non-empty, so a user with only Nachname "x" is kept. Name, EName,
    ''' Passwort and the other written fields are not consulted, so a user holding only those is not
    ''' written. Nothing is rejected.
    ''' </summary>
    Private Shared Function CanSaveUser(user As IRABenutzer) As Boolean
        If user Is Nothing Then
            Return False
        End If

        With user
            Return Not String.IsNullOrEmpty(.Vorname) OrElse
            Not String.IsNullOrEmpty(.Nachname) OrElse
            Not String.IsNullOrEmpty(.EMail) OrElse
            Not String.IsNullOrEmpty(.Standort) OrElse
            Not String.IsNullOrEmpty(.Titel) OrElse
            Not String.IsNullOrEmpty(.VidyoDurchwahl) OrElse
            Not String.IsNullOrEmpty(.AdressNr) OrElse
            Not String.IsNullOrEmpty(.SecumonNr) OrElse
            Not String.IsNullOrEmpty(.SecumonPath) OrElse
            Not String.IsNullOrEmpty(.RAOKdNr)
        End With
    End Function

    ''' <summary>
    ''' Liest die Benutzerliste ein.
    ''' </summary>
    Friend Shared Function ReadUserListFromXml(xmlUserFile As String) As List(Of RABenutzer)
        ' Returns one RABenutzer per Benutzer element at any depth below the root, in document
        ' order. A missing path or file gives an empty list, and any failure while reading, such
        ' as a Benutzer whose id is missing or not an integer, is logged and also gives an empty
        ' list, so one bad entry discards every user.
        Try
            If String.IsNullOrEmpty(xmlUserFile) OrElse Not IO.File.Exists(xmlUserFile) Then
                Return New List(Of RABenutzer)
            End If

            RAclsPublic.Instance.TryMonitorInLogFile("ReadUserListFromXml",
                                                     {xmlUserFile})

            ' GetLoadedDocument returns Nothing when the directory is missing or loading fails;
            ' the descendant lookup on Nothing then throws and ends in the catch with an empty
            ' list.
            Dim xUserList = GetLoadedDocument(xmlUserFile)

            Return xUserList...<Benutzer>.Select(Function(user) As RABenutzer
                                                     ' Integer.Parse throws for a missing or non-numeric
                                                     ' id, which aborts the whole read rather than
                                                     ' skipping this user.
                                                     Dim userID = Integer.Parse(user.@id)
                                                     ' userGuid is passed as empty; the GUID text travels
                                                     ' in userProps under the key BenutzerGUID instead.
                                                     Dim userGuid = String.Empty
                                                     ' Keys are the property names handed to RABenutzer.
                                                     ' Value yields Nothing when the element is missing,
                                                     ' and both that and an empty element read as
                                                     ' String.Empty, mirroring the empty elements
                                                     ' WriteUserListXml writes.
                                                     Dim userProps As New Dictionary(Of String, String) From {
                                                        {"BenutzerGUID", If(Not String.IsNullOrEmpty(user.<BenutzerGuid>.Value), user.<BenutzerGuid>.Value, String.Empty)},
                                                        {"Name", If(Not String.IsNullOrEmpty(user.<Name>.Value), user.<Name>.Value, String.Empty)},
                                                        {"Titel", If(Not String.IsNullOrEmpty(user.<Titel>.Value), user.<Titel>.Value, String.Empty)},
                                                        {"Vorname", If(Not String.IsNullOrEmpty(user.<Vorname>.Value), user.<Vorname>.Value, String.Empty)},
                                                        {"Nachname", If(Not String.IsNullOrEmpty(user.<Nachname>.Value), user.<Nachname>.Value, String.Empty)},
                                                        {"EName", If(Not String.IsNullOrEmpty(user.<EName>.Value), user.<EName>.Value, String.Empty)},
                                                        {"Passwort", If(Not String.IsNullOrEmpty(user.<Passwort>.Value), user.<Passwort>.Value, String.Empty)},
                                                        {"EMail", If(Not String.IsNullOrEmpty(user.<EMail>.Value), user.<EMail>.Value, String.Empty)},
                                                        {"Standort", If(Not String.IsNullOrEmpty(user.<Standort>.Value), user.<Standort>.Value, String.Empty)},
                                                        {"Durchwahl", If(Not String.IsNullOrEmpty(user.<Durchwahl>.Value), user.<Durchwahl>.Value, String.Empty)},
                                                        {"VidyoDurchwahl", If(Not String.IsNullOrEmpty(user.<VidyoDurchwahl>.Value), user.<VidyoDurchwahl>.Value, String.Empty)},
                                                        {"AdressNr", If(Not String.IsNullOrEmpty(user.<AdressNr>.Value), user.<AdressNr>.Value, String.Empty)}
                                                     }
                                                     ' An empty ChangedAt reads back as
                                                     ' Date.MinValue.ToString, matching the writer, which
                                                     ' stores Date.MinValue as an empty element.
                                                     userProps.Add("ChangedAt", If(String.IsNullOrEmpty(user.<ChangedAt>.Value), Date.MinValue.ToString, user.<ChangedAt>.Value))
                                                     ' SecumonNr and SecumonPath are read when present,
                                                     ' though WriteUserListXml does not write these
                                                     ' elements.
                                                     userProps.Add("SecumonNr", If(Not String.IsNullOrEmpty(user.<SecumonNr>.Value), user.<SecumonNr>.Value, String.Empty))
                                                     userProps.Add("SecumonPath", If(Not String.IsNullOrEmpty(user.<SecumonPath>.Value), user.<SecumonPath>.Value, String.Empty))
                                                     userProps.Add("RAOKdNr", If(Not String.IsNullOrEmpty(user.<RAOKdNr>.Value), user.<RAOKdNr>.Value, String.Empty))
                                                     userProps.Add("BenutzerKuerzel", If(Not String.IsNullOrEmpty(user.<BenutzerKuerzel>.Value), user.<BenutzerKuerzel>.Value, String.Empty))
                                                     userProps.Add("OKennung", If(Not String.IsNullOrEmpty(user.<OKennung>.Value), user.<OKennung>.Value, String.Empty))
                                                     ' Reads element OCP101PCO into the key of the same
                                                     ' name; the writer fills that element from
                                                     ' _OCP101PCP.
                                                     userProps.Add("OCP101PCO", If(Not String.IsNullOrEmpty(user.<OCP101PCO>.Value), user.<OCP101PCO>.Value, String.Empty))
                                                     userProps.Add("RAOKennung", If(Not String.IsNullOrEmpty(user.<RAOKennung>.Value), user.<RAOKennung>.Value, String.Empty))
                                                     userProps.Add("RAOC2COAR", If(Not String.IsNullOrEmpty(user.<RAOC2COAR>.Value), user.<RAOC2COAR>.Value, String.Empty))
                                                     userProps.Add("Notiz", If(Not String.IsNullOrEmpty(user.<Notiz>.Value), user.<Notiz>.Value, String.Empty))
                                                     ' The key contains a space, unlike the element name
                                                     ' OfficeAnwaltsAp; a missing or empty value defaults
                                                     ' to "False".
                                                     userProps.Add("Office AnwaltsAP", If(Not String.IsNullOrEmpty(user.<OfficeAnwaltsAp>.Value), user.<OfficeAnwaltsAp>.Value, "False"))
                                                     userProps.Add("RAEName", If(Not String.IsNullOrEmpty(user.<RAEName>.Value), user.<RAEName>.Value, String.Empty))
                                                     ' Typ defaults to "0" when missing or empty.
                                                     userProps.Add("Typ", If(Not String.IsNullOrEmpty(user.<Typ>.Value), user.<Typ>.Value, "0"))
                                                     userProps.Add("MachineName", If(Not String.IsNullOrEmpty(user.<MachineName>.Value), user.<MachineName>.Value, String.Empty))
                                                     ' Stores the user's first RmoServiceSettings element
                                                     ' as XML text, including its own tag, or
                                                     ' String.Empty when the user has none.
                                                     userProps.Add("RmoServiceSettings", If(user.<RmoServiceSettings> IsNot Nothing,
                                                                                            GetRmoServiceSettingsBranch(user.<RmoServiceSettings>),
                                                                                            String.Empty))
                                                     Return New RABenutzer(userID,
                                                                           userGuid,
                                                                           userProps,
                                                                           Nothing,
                                                                           Nothing,
                                                                           Nothing,
                                                                           Nothing)
                                                 End Function).ToList()
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("ReadUserListFromXml",
                                                     {"ERR", ex.Message})
            Return New List(Of RABenutzer)
        End Try
    End Function

    ''' <summary>
    ''' Liefert den Inhalt eines existierenden RmoServiceSettings-Astes, ansonsten eine leere Zeichenkette.
    ''' </summary>
    Private Shared Function GetRmoServiceSettingsBranch(rmoServiceSettingElement As IEnumerable(Of XElement)) As String
        ' Turns the first element of the sequence into its XML text; Nothing, an empty sequence or
        ' any error gives String.Empty.
        Try
            If rmoServiceSettingElement Is Nothing Then
                Return String.Empty
            End If

            Dim serviceSettingsElement = rmoServiceSettingElement.FirstOrDefault
            If serviceSettingsElement Is Nothing Then
                Return String.Empty
            End If

            Return serviceSettingsElement.ToString
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("GetRmoServiceSettingsBranch",
                                                     {"ERR", ex.Message})
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Liest Informationen aus um sie im UserListInfo Objekt verfügbar zu machen.
    ''' </summary>
    Friend Shared Sub ReadUserListInfoFromXml(pathToXml As String,
                                              ByRef listInfo As UserListInfo)
        ' Fills DataVersion and LastRmoServiceSettingsRefresh of the given listInfo object in
        ' place. A null listInfo, an empty path or a missing file returns without change.
        Try
            If listInfo Is Nothing OrElse
               String.IsNullOrEmpty(pathToXml) OrElse
               Not IO.File.Exists(pathToXml) Then

                Return
            End If

            ' Loads only the root element, through FileSystemAccessor.TryAccess as
            ' GetLoadedDocument does.
            Dim docElement = DirectCast(FileSystemAccessor.TryAccess(Function(o) XElement.Load(DirectCast(o, String)), pathToXml, 30), XElement)

            ' Each attribute is applied only when present and non-empty, so a file without it
            ' leaves listInfo's current value. XmlConvert.ToSingle expects invariant XML number
            ' text such as 3.5, not 3,5.
            If Not String.IsNullOrEmpty(docElement.@version) Then

                listInfo.DataVersion = XmlConvert.ToSingle(docElement.@version)
            End If

            If Not String.IsNullOrEmpty(docElement.@lastRmoServiceSettingsRefresh) Then

                ' Date.Parse uses the current culture; text it cannot parse throws and is logged,
                ' but a version already set just above stays applied.
                listInfo.LastRmoServiceSettingsRefresh = Date.Parse(docElement.@lastRmoServiceSettingsRefresh)
            End If

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("ReadUserListInfoFromXml",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Liefert den Benutzer-Xml-Ast des Benutzers, ansonsten nothing.
    ''' </summary>
    Private Shared Function GetXmlUserBranch(xParentElement As XElement,
                                             user As IRABenutzer) As XElement
        ' Compares each Benutzer's parsed id with Benutzernummer, searching all depths. Elements
        ' with an empty id are skipped, a non-numeric id throws to the caller's catch, and with
        ' duplicate ids the first in document order wins.
        If xParentElement Is Nothing OrElse user Is Nothing Then
            Return Nothing
        End If

        Return xParentElement...<Benutzer>.Where(Function(xUser) Not String.IsNullOrEmpty(xUser.@id) AndAlso
                                                                 user.Benutzernummer.Equals(Integer.Parse(xUser.@id))).Select(Function(xUser) xUser).FirstOrDefault
    End Function

    ''' <summary>
    ''' Ermittelt den Servicesettingsast.
    ''' </summary>
    Private Shared Function GetXmlRmoServiceSettingsBranch(xParentElement As XElement) As XElement
        If xParentElement Is Nothing Then
            Return Nothing
        End If

        ' Takes the first RmoServiceSettings at any depth below the given element, so with several
        ' only the first is found and patched.
        Return xParentElement...<RmoServiceSettings>.Select(Function(xServiceSettings) xServiceSettings).FirstOrDefault
    End Function

    ''' <summary>
    ''' Ermittelt den Service Ast.
    ''' </summary>
    Friend Shared Function GetXmlRmoServiceBranch(xParentElement As XElement,
                                                  service As RmoServiceBase) As XElement
        If xParentElement Is Nothing OrElse
           service Is Nothing Then

            Return Nothing
        End If

        ' Names match case-insensitively, so a service named "Mail" finds name="mail"; elements
        ' without a name are skipped and the first match wins. The search covers every descendant
        ' of xParentElement, so it must be given the user's Benutzer element rather than the root.
        Return xParentElement...<RmoService>.Where(Function(xService) Not String.IsNullOrEmpty(xService.@name) AndAlso
                                                                      service.Name.Equals(xService.@name,
                                                                                          StringComparison.OrdinalIgnoreCase)).Select(Function(xService) xService).FirstOrDefault
    End Function

    ''' <summary>
    ''' Liefert den Rmo Devices Ast.
    ''' </summary>
    Friend Shared Function GetXmlRmoDevicesBranch(xParentElement As XElement) As XElement
        If xParentElement Is Nothing Then
            Return Nothing
        End If

        ' First RmoDevices at any depth below the given element, or Nothing when there is none.
        Return xParentElement...<RmoDevices>.Select(Function(xDevices) xDevices).FirstOrDefault
    End Function

    ''' <summary>
    ''' Liefert RmoDevice Elemente, falls vorhanden ansonsten nothing.
    ''' </summary>
    Friend Shared Function GetXmlRmoDevices(xParentElement As XElement) As IEnumerable(Of XElement)
        If xParentElement Is Nothing Then
            Return Nothing
        End If

        ' Returns a lazy sequence evaluated on enumeration; it is empty when no devices exist and
        ' Nothing only for a Nothing parent.
        Return xParentElement...<RmoDevice>.Select(Function(xDevice) xDevice)
    End Function

    ''' <summary>
    ''' Liefert die DeSync E-Mail Adresse Element, falls vorhanden ansonsten nothing.
    ''' </summary>
    Friend Shared Function GetXmlRmoDeSyncEmailAddressBranch(xParentElement As XElement) As XElement
        If xParentElement Is Nothing Then
            Return Nothing
        End If

        ' First DeSyncEmailAddress at any depth, or Nothing when absent.
        Return xParentElement...<DeSyncEmailAddress>.Select(Function(xDeSyncEmailAddress) xDeSyncEmailAddress).FirstOrDefault
    End Function

    ''' <summary>
    ''' Liefert ein gefülltes Xml-Dokument.
    ''' </summary>
    Private Shared Function GetLoadedDocument(xmlUserFile As String) As XElement
        ' Returns the root element rather than an XDocument so the Update* methods can patch it
        ' directly. A missing directory or any read error gives Nothing after logging, and every
        ' WriteRmo* caller and WriteUserListLastRefresh treat Nothing as a reason to skip saving.
        Try
            If String.IsNullOrEmpty(xmlUserFile) Then
                Return Nothing
            End If

            ' Prüfen, ob die Berechtigungsdatei gelesen werden kann
            Dim oMyFile As New IO.FileInfo(xmlUserFile)
            If Not oMyFile.Directory.Exists Then
                RAclsPublic.Instance.TryMonitorInLogFile("GetLoadedDocument",
                                                         {"WARN", "missing user main directory"})
                Return Nothing
            End If

            Return DirectCast(FileSystemAccessor.TryAccess(Function(o) XElement.Load(DirectCast(o, String)),
                                                           xmlUserFile,
                                                           30), XElement)
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("GetLoadedDocument",
                                                     {"ERR", ex.Message})
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Schreibt über einen exklusiven Dateizugriff das übergeben XElement-Objekt in die xmlUserFile.
    ''' </summary>
    Private Shared Sub SaveXmlDocument(xDocument As XElement,
                                       xmlUserFile As String)
        ' Saves a patched root through FileSystemAccessor.TryAccess under the shared lock; a
        ' Nothing element or an empty path returns without writing, and an exception is logged
        ' rather than rethrown.
        Try
            If xDocument Is Nothing OrElse
               String.IsNullOrEmpty(xmlUserFile) Then

                Return
            End If

            SyncLock WriteXmlLockObject
                RAclsPublic.Instance.TryMonitorInLogFile("SaveXmlDocument",
                                                         {xmlUserFile})


                FileSystemAccessor.TryAccess(Sub(o) xDocument.Save(o),
                                             xmlUserFile,
                                             20)
            End SyncLock
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("SaveXmlDocument",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Schreibt über einen exklusiven Dateizugriff das übergeben XDocument-Objekt in die xmlUserFile.
    ''' </summary>
    Private Shared Sub SaveXmlDocument(xDocument As XDocument, xmlUserFile As String)
        ' Counterpart of the XElement overload for the complete document built by
        ' WriteUserListXml; both take the same WriteXmlLockObject.
        Try
            If xDocument Is Nothing OrElse
               String.IsNullOrEmpty(xmlUserFile) Then

                Return
            End If

            SyncLock WriteXmlLockObject
                RAclsPublic.Instance.TryMonitorInLogFile("SaveXmlDocument",
                                                         {xmlUserFile})

                FileSystemAccessor.TryAccess(Sub(o) xDocument.Save(o),
                                             xmlUserFile,
                                             20)
            End SyncLock
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("SaveXmlDocument",
                                                     {"ERR", ex.Message})
        End Try
    End Sub


    Friend Shared Sub WriteRmoService(xmlUserFile As String,
                                      user As IRABenutzer,
                                      service As RmoService)
        ' Loads the file, patches one RmoService of the user and saves. When the user or a place
        ' for the service cannot be found, UpdateRmoService changes nothing and the document is
        ' still saved as loaded.
        Try
            If user Is Nothing OrElse
               service Is Nothing Then

                Return
            End If


            ' Übergeordneten Prüfen
            Dim prRet = GetLoadedDocument(xmlUserFile)
            If prRet Is Nothing Then
                Return
            End If

            UpdateRmoService(prRet, user, service)

            SaveXmlDocument(prRet,
                            xmlUserFile)
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("WriteRmoService",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Updated die Rmo Service Einträge. Update-Konzept: Replace bei Existent, Add bei nicht existent.
    ''' </summary>
    Friend Shared Sub UpdateRmoService(xDocument As XElement,
                                       user As IRABenutzer,
                                       service As RmoService)
        ' Looks up the user's Benutzer element, then a RmoService with the same name below it. An
        ' existing one is replaced by a freshly built element, otherwise the new element is
        ' appended to the user's first RmoServiceSettings; with no settings element nothing is
        ' added. Changes stay in memory on xDocument until the caller saves.
        Try
            If xDocument Is Nothing OrElse
               user Is Nothing OrElse
               service Is Nothing Then

                Return
            End If

            Dim benutzerast = GetXmlUserBranch(xDocument, user)
            If benutzerast Is Nothing Then
                Return
            End If

            Dim serviceast = GetXmlRmoServiceBranch(benutzerast, service)
            Dim astroService = CreateXmlRmoServiceElement(service)

            If astroService Is Nothing Then
                Return
            End If

            If serviceast Is Nothing Then
                Dim servicesettings = GetXmlRmoServiceSettingsBranch(benutzerast)
                If servicesettings Is Nothing Then
                    Return
                End If
                servicesettings.Add(astroService)
                Return
            End If

            ' ReplaceWith keeps the element's position among its siblings, so service order in the
            ' file is preserved.
            serviceast.ReplaceWith(astroService)
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoService",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Schreibt die RmoServiceSettings des Benutzers in die Datei "xmlUserFile".
    ''' </summary>
    Friend Shared Sub WriteRmoServiceSettings(xmlUserFile As String,
                                              serviceSettings As RmoServiceSettings)
        ' The user is taken from serviceSettings.User; settings without one return before the file
        ' is read.
        Try
            If serviceSettings Is Nothing OrElse
               serviceSettings.User Is Nothing Then

                Return
            End If


            Dim prRet = GetLoadedDocument(xmlUserFile)
            If prRet Is Nothing Then
                Return
            End If

            UpdateRmoServiceSettings(prRet, serviceSettings)

            SaveXmlDocument(prRet, xmlUserFile)

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("WriteRmoServiceSettings",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    Friend Shared Sub WriteRmoServiceSettings(xmlUserFile As String,
                                              users As RABenutzerListe)
        ' Patches every user's settings and then the root attributes in one loaded document and
        ' saves once, so n users cost one read and one write. Users whose RmoServiceSettings or
        ' its User is Nothing are passed over inside UpdateRmoServiceSettings.
        Try
            If users Is Nothing Then
                Return
            End If


            Dim xDocument = GetLoadedDocument(xmlUserFile)
            If xDocument Is Nothing Then
                Return
            End If

            For Each user In users
                UpdateRmoServiceSettings(xDocument, user.RmoServiceSettings)
            Next

            ' Runs after the per-user updates and before the save, so the new version and refresh
            ' date land in the same write.
            UpdateUserListLastRefresh(xDocument, users.UserListInfo)

            SaveXmlDocument(xDocument, xmlUserFile)

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("WriteRmoServiceSettings",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Updated die vorhandenen RmoServiceSettings. Update-Konzept: Replace bei Existent, Add bei nicht existent.
    ''' </summary>
    Friend Shared Sub UpdateRmoServiceSettings(xDocument As XElement,
                                               serviceSettings As RmoServiceSettings)
        ' Replaces the user's whole RmoServiceSettings subtree, services, devices and DeSync flag
        ' included, so anything written earlier by UpdateRmoService, UpdateRmoDevices or
        ' UpdateRmoServiceDeSyncEmailAddress is overwritten with what serviceSettings holds. A
        ' user without the element gets it appended to the Benutzer element.
        Try
            If xDocument Is Nothing OrElse
               serviceSettings Is Nothing OrElse
               serviceSettings.User Is Nothing Then

                Return
            End If

            Dim benutzerast = GetXmlUserBranch(xDocument,
                                               serviceSettings.User)
            If benutzerast Is Nothing Then
                Return
            End If

            Dim astroServiceSettings = CreateXmlRmoServiceSettingsElement(serviceSettings)
            If astroServiceSettings Is Nothing Then
                Return
            End If

            Dim servicesettingsast = GetXmlRmoServiceSettingsBranch(benutzerast)
            If servicesettingsast Is Nothing Then
                benutzerast.Add(astroServiceSettings)
                Return
            End If

            servicesettingsast.ReplaceWith(astroServiceSettings)
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoServiceSettings",
                                                     {"ERR", ex.Message})
        End Try
    End Sub


    Friend Shared Sub WriteRmoDevices(xmlUserFile As String,
                                      user As IRABenutzer,
                                      devices As RmoServiceRegisteredDevices)
        ' Loads the file, replaces or adds the user's device list and saves.
        Try
            If user Is Nothing OrElse
               devices Is Nothing Then

                Return
            End If


            Dim xDocument = GetLoadedDocument(xmlUserFile)
            ' Übergeordneten Prüfen
            If xDocument Is Nothing Then
                Return
            End If

            UpdateRmoDevices(xDocument, user, devices)

            SaveXmlDocument(xDocument, xmlUserFile)

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("WriteRmoDevices",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Updated die Geräte Einträge. Update-Konzept: Replace bei Existent, Add bei nicht existent.
    ''' </summary>
    Friend Shared Sub UpdateRmoDevices(xDocument As XElement,
                                       user As IRABenutzer,
                                       devices As RmoServiceRegisteredDevices)
        ' An existing RmoDevices element is replaced in place. Without one, a new
        ' RmoServiceSettings holding only the devices is appended to the Benutzer element, built
        ' by the devices overload of CreateXmlRmoServiceSettingsElement.
        Try
            If xDocument Is Nothing OrElse
               user Is Nothing OrElse
               devices Is Nothing Then

                Return
            End If

            Dim benutzerast = GetXmlUserBranch(xDocument, user)
            If benutzerast Is Nothing Then
                Return
            End If

            Dim devicesittenast = GetXmlRmoDevicesBranch(benutzerast)
            Dim astroDevices = CreateXmlRmoDevicesElement(devices)

            If astroDevices Is Nothing Then
                Return
            End If

            If devicesittenast Is Nothing Then
                benutzerast.Add(CreateXmlRmoServiceSettingsElement(devices))
                Return
            End If

            devicesittenast.ReplaceWith(astroDevices)
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoDevices",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Schreibt die ObjectProperty für den RmoServiceDeSync "DeSyncEmailAddress" in die Datei "xmlUserFile".
    ''' </summary>
    Friend Shared Sub WriteRmoServiceDeSyncEmailAddress(xmlUserFile As String,
                                                        user As IRABenutzer,
                                                        deSyncEmailAddress As RmoServiceDeSyncEmailAddress)
        ' Same load, patch and save sequence, applied to the DeSyncEmailAddress flag.
        Try
            If user Is Nothing OrElse
               deSyncEmailAddress Is Nothing Then

                Return
            End If


            Dim xDocument = GetLoadedDocument(xmlUserFile)
            ' Übergeordneten Prüfen
            If xDocument Is Nothing Then
                Return
            End If

            UpdateRmoServiceDeSyncEmailAddress(xDocument,
                                               user,
                                               deSyncEmailAddress)

            SaveXmlDocument(xDocument,
                            xmlUserFile)

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("WriteRmoServiceDeSyncEmailAddress",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Updated die DeSync E-Mail Adress Eintrag. Update-Konzept: Replace bei Existent, Add bei nicht existent.
    ''' </summary>
    Friend Shared Sub UpdateRmoServiceDeSyncEmailAddress(xDocument As XElement,
                                                         user As IRABenutzer,
                                                         deSyncEmailAddress As RmoServiceDeSyncEmailAddress)
        ' An existing DeSyncEmailAddress anywhere below the user is replaced in place; a missing
        ' one is appended directly to the Benutzer element, not inside RmoServiceSettings, unlike
        ' UpdateRmoService.
        Try
            If xDocument Is Nothing OrElse
               user Is Nothing OrElse
               deSyncEmailAddress Is Nothing Then

                Return
            End If

            Dim benutzerast = GetXmlUserBranch(xDocument, user)
            If benutzerast Is Nothing Then
                Return
            End If

            Dim deSyncast = GetXmlRmoDeSyncEmailAddressBranch(benutzerast)
            Dim astroDeSync = CreateXmlDeSyncEmailAddressElement(deSyncEmailAddress)

            If astroDeSync Is Nothing Then
                Return
            End If

            If deSyncast Is Nothing Then
                benutzerast.Add(astroDeSync)
                Return
            End If

            deSyncast.ReplaceWith(astroDeSync)
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("UpdateRmoServiceDeSyncEmailAddress",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Schreibt die Userlist Info Werte ein.
    ''' </summary>
    Friend Shared Sub WriteUserListLastRefresh(xmlUserFile As String, info As UserListInfo)
        ' Rewrites only the root attributes from info and saves; Benutzer elements are left as
        ' loaded.
        Try
            If info Is Nothing Then
                Return
            End If


            Dim xDocument = GetLoadedDocument(xmlUserFile)
            ' Übergeordneten Prüfen
            If xDocument Is Nothing Then
                Return
            End If

            UpdateUserListLastRefresh(xDocument, info)

            SaveXmlDocument(xDocument, xmlUserFile)

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("WriteUserListLastRefresh",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Updated die Userlist Info Werte ein.  Update-Konzept: Replace bei Existent, Add bei nicht existent.
    ''' </summary>
    Friend Shared Sub UpdateUserListLastRefresh(xDocument As XElement,
                                                info As UserListInfo)
        Try
            If xDocument Is Nothing OrElse
               info Is Nothing Then

                Return
            End If

            ' ReplaceAttributes removes every attribute on the root and sets exactly these two, so
            ' any other root attribute is dropped. version takes the value GetNextXmlDataVersion
            ' returns now and is read back by ReadUserListInfoFromXml with XmlConvert.ToSingle;
            ' lastRmoServiceSettingsRefresh is written with ToString in the current culture and
            ' read back with Date.Parse.
            xDocument.ReplaceAttributes(New XAttribute(XName.Get("version"),
                                                       info.GetNextXmlDataVersion),
                                        New XAttribute(XName.Get("lastRmoServiceSettingsRefresh"),
                                                       info.LastRmoServiceSettingsRefresh.ToString))

        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile("UpdateUserListLastRefresh",
                                                     {"ERR", ex.Message})
        End Try
    End Sub

#End Region

End Class
