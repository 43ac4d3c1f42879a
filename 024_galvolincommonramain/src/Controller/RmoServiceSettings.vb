' Keeps each user's state for a set of RMO services, registered mobile devices and a desync e-mail
' flag. It reads that state from an XML user file, refreshes it from the abo_funcs SOAP web
' service and writes it back through XmlProperties. One shared instance loads a map from service
' names to product keys out of an ini-style file when it is built; UpdateService uses that map to
' turn the products the web service reports as active into per-service Locked flags or counts. The
' update methods take a named lock through LockFile, query the web service, merge the answer into
' the user's Model.RmoServiceSettings, and save either the changed part or the whole user list. A
' bulk refresh can run on a background thread while IsUpdating is set, and a user-triggered save
' can stop it early through a shared flag.
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports galvolin.common.ramain.Model
Imports galvolin.common.wsadapter
Imports galvolin.common.wsadapter.abo_funcs

Namespace Controller
Public Class RmoServiceSettings
    ''' <summary>
    ''' Created on first access to Instance; the constructor is private, so callers outside the
    ''' class reach the object only through that property.
    ''' </summary>
    Private Shared _instance As RmoServiceSettings

    ''' <summary>
    ''' Both constants evaluate to the same string, RmoServiceSettings, so the list-wide lock taken
    ''' by UpdateServiceSettingsAsync and the one taken by UpdateServiceSettings(users) are one and
    ''' the same, and the unlock in OnServiceSettingsUpdated or OnServiceSettingsUpdateError
    ''' releases whichever of them took it.
    ''' </summary>
    Private Const FileLock As String = NameOf(RmoServiceSettings)
    ''' <summary>
    ''' Per-user locks append OKennung to this name, for example OKennung 4711 gives
    ''' RmoServiceSettings4711, so they do not collide with the list-wide lock of the same base
    ''' name.
    ''' </summary>
    Private Const FileLockServiceSettings As String = NameOf(RmoServiceSettings)
    ''' <summary>
    ''' File name, in the Benutzer folder under the data path, from which LoadServiceMappings reads
    ''' the service-to-product mapping; see GetRmoServiceMappingIniFile.
    ''' </summary>
    Private Const FileServiceMapping = "rmoservicemap.dat"

    ''' <summary>
    ''' Maps a service name (the ini section name, after the renames in LoadServiceMappings) to the
    ''' product keys that unlock it; keys are compared ignoring case, so a service named goap finds
    ''' the GoAp entry.
    ''' </summary>
    Private _rmoServiceMappings As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' True while UpdateServiceSettingsInternal runs; while it is set, LoadServiceMappings returns
    ''' without changes, UpdateServiceSettingsAsync does nothing, and UpdateServiceSettings(users)
    ''' waits for it to clear.
    ''' </summary>
    Private _isUpdating As Boolean

    ''' <summary>
    ''' Path of the XML user file that every Save method writes to; GetXmlFile sets it once during
    ''' construction.
    ''' </summary>
    Private _xmlUserFile As String = String.Empty
    ''' <summary>
    ''' Request to stop a running bulk update. Save(settings, cancel) can only raise it, and the
    ''' loop in UpdateServiceSettingsInternal lowers it again when it acts on it.
    ''' </summary>
    Private _cancelAutoUpdate As Boolean = False

    Public Shared ReadOnly Property Instance() As RmoServiceSettings
        Get
            If _instance Is Nothing Then
                _instance = New RmoServiceSettings()
            End If

            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Read by UpdateService; only Initialize replaces the dictionary, and LoadServiceMappings
    ''' clears and refills it in place.
    ''' </summary>
    Friend Property RmoServiceMappings As Dictionary(Of String, List(Of String))
        Get
            Return _rmoServiceMappings
        End Get
        Private Set(value As Dictionary(Of String, List(Of String)))
            _rmoServiceMappings = value
        End Set
    End Property

    Protected Property IsUpdating As Boolean
        Set(value As Boolean)
            _isUpdating = value
        End Set
        Get
            Return _isUpdating
        End Get
    End Property

    ''' <summary>
    ''' Prevents a default instance of the <see cref="RmoServiceSettings"/> class from being created.
    ''' </summary>
    Private Sub New()
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' Order matters here: the dictionary must exist before LoadServiceMappings calls Clear and Add
    ''' on it.
    ''' </summary>
    Private Sub Initialize()
        Me.RmoServiceMappings = New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Me.GetXmlFile()
        Me.LoadServiceMappings()
    End Sub

    Private Sub LoadServiceMappings()
        ' Skipped during a bulk update so that UpdateService, running on the background thread,
        ' does not see the map cleared and half refilled.
        If (Me.IsUpdating) Then
            Return
        End If

        ' Clearing comes first, so a missing file leaves the map empty; UpdateService then logs
        ' every service as unknown and resets it to unlocked or to a count of zero.
        Me.RmoServiceMappings.Clear()

        Dim iniFile As String = GetRmoServiceMappingIniFile()

        If (Not IO.File.Exists(iniFile)) Then
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(Me.LoadServiceMappings)}", $"mappings file missing: {iniFile}")

            Return
        End If


        ' Each section is one service; sections with an empty name or without a Values entry are
        ' skipped.
        Dim sectionNames As String() = RARuntime.Instance.RAGetIniSectionNames(iniFile)

        For Each section As String In sectionNames
            If (String.IsNullOrEmpty(section)) Then
                Continue For
            End If

            Dim productKeys As String = RARuntime.Instance.RAGetProfile(section, "Values", String.Empty, iniFile)

            If (String.IsNullOrEmpty(productKeys)) Then
                Continue For
            End If

            ' Two section names are stored under other service names, MobileAP as GoAp and RaBox
            ' as GoApp, and UpdateService looks them up by those names.
            If (section.Equals("MobileAP", StringComparison.OrdinalIgnoreCase)) Then
                ' RMO mobile access
                section = "GoAp"
            End If

            If (section.Equals("RaBox", StringComparison.OrdinalIgnoreCase)) Then
                ' RA-Box
                section = "GoApp"
            End If

            ' Values is split on semicolons with empty entries dropped, so A1;B2;;C3 gives A1, B2
            ' and C3. Dictionary.Add throws when the key already exists, compared ignoring case,
            ' so a file with both a MobileAP and a GoAp section ends the load with an exception
            ' that this method does not catch.
            Me.RmoServiceMappings.Add(section, New List(Of String)(productKeys.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)))
        Next
    End Sub

    ''' <summary>
    ''' Loads the rmo service settings.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="xmlRmoServiceSettings">The XML rmo service settings.</param>
    Friend Shared Sub LoadServiceSettings(user As IRABenutzer, xmlRmoServiceSettings As String)
        ' Any existing settings object is reset before parsing, so an empty XML string leaves the
        ' user with reset settings rather than the old ones; parse errors and all other exceptions
        ' are logged and swallowed.
        Try
            If (user Is Nothing) Then
                Return
            End If

            If (user.RmoServiceSettings Is Nothing) Then
                user.RmoServiceSettings = New Model.RmoServiceSettings(user)
            Else
                ' remove cached settings to force reload from file
                user.RmoServiceSettings.Reset()
            End If

            If (String.IsNullOrEmpty(xmlRmoServiceSettings)) Then
                Return
            End If

            ' Hands the parsed element to the XElement overload, which resets the settings once
            ' more before it reads them.
            LoadServiceSettings(user, XElement.Parse(xmlRmoServiceSettings))
        Catch ex As Exception
            ' silent!
            RAclsPublic.Instance.TryMonitorInLogFile(NameOf(LoadServiceSettings), "ERR", user.SName, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the rmo service settings.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="xRmoServiceSettings">The XML rmo service settings.</param>
    Friend Shared Sub LoadServiceSettings(user As IRABenutzer, xRmoServiceSettings As XElement)
        ' Fills the user's Model.RmoServiceSettings from one settings element; the helper calls
        ' each catch their own errors, so a bad part is logged and the rest is still read.
        Try
            If (user Is Nothing) Then
                Return
            End If

            If (user.RmoServiceSettings Is Nothing) Then
                user.RmoServiceSettings = New Model.RmoServiceSettings(user)
            Else
                ' remove cached settings to force reload from file
                user.RmoServiceSettings.Reset()
            End If

            If (xRmoServiceSettings Is Nothing OrElse xRmoServiceSettings.IsEmpty) Then
                Return
            End If

            ' A missing lastRefresh attribute gives DateTime.MinValue, which
            ' HaveToUpdateServiceSettings treats as never refreshed and therefore due.
            ' DateTime.Parse reads the text with the current culture.
            user.RmoServiceSettings.LastRefresh =
                If(String.IsNullOrEmpty(xRmoServiceSettings.@lastRefresh),
                    DateTime.MinValue,
                    DateTime.Parse(xRmoServiceSettings.@lastRefresh))

            ' Only services already present in the model are read; XML branches for any other
            ' services are ignored.
            For Each service As RmoService In user.RmoServiceSettings.Services
                LoadServiceSetting(service, xRmoServiceSettings)
            Next

            LoadRegisteredDevices(user.RmoServiceSettings.RegisteredDevices, xRmoServiceSettings)
            LoadDeSyncEmailAddress(user.RmoServiceSettings.DeSyncEmailAddress, xRmoServiceSettings)

            ' Cleared after loading so that values just read from the file do not count as
            ' changes.
            user.RmoServiceSettings.IsChanged = False
        Catch ex As Exception
            ' silent!
            RAclsPublic.Instance.TryMonitorInLogFile(NameOf(LoadServiceSettings), "ERR", user.SName, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the service setting.
    ''' </summary>
    ''' <param name="service">The service.</param>
    ''' <param name="xRmoServiceSettings">The XML RMO service settings.</param>
    Private Shared Sub LoadServiceSetting(service As RmoService, xRmoServiceSettings As XElement)
        ' A branch without its marker value (count for count services, locked for the others) only
        ' sets IsNew and leaves the service's other values as Reset left them.
        Try
            If (service Is Nothing OrElse xRmoServiceSettings Is Nothing OrElse xRmoServiceSettings.IsEmpty) Then
                Return
            End If

            Dim xRmoServiceBranch = xmlProperties.GetXmlRmoServiceBranch(xRmoServiceSettings, service)

            If (xRmoServiceBranch Is Nothing) Then
                Return
            End If

            If (service.IsCountService) Then
                Dim serviceCount As String = If(String.IsNullOrEmpty(xRmoServiceBranch.@count), String.Empty, xRmoServiceBranch.@count)

                If (String.IsNullOrEmpty(serviceCount)) Then
                    service.IsNew = True
                Else
                    ' Integer.Parse throws on a non-numeric count; the Catch below logs it and the
                    ' service keeps its current values.
                    service.Count = Integer.Parse(serviceCount)
                End If
            Else
                Dim serviceLocked As String = If(String.IsNullOrEmpty(xRmoServiceBranch.@locked), String.Empty, xRmoServiceBranch.@locked)

                If (String.IsNullOrEmpty(serviceLocked)) Then
                    service.IsNew = True
                Else
                    ' An attribute counts as true only when it is present and Boolean.Parse reads
                    ' it as True: active="true" gives Active True, a missing active gives False,
                    ' and a value such as yes makes Boolean.Parse throw into the Catch.
                    service.Active = Not (String.IsNullOrEmpty(xRmoServiceBranch.@active) OrElse Boolean.Parse(xRmoServiceBranch.@active) = False)
                    service.Locked = Not (String.IsNullOrEmpty(xRmoServiceBranch.@locked) OrElse Boolean.Parse(xRmoServiceBranch.@locked) = False)
                End If
            End If
        Catch ex As Exception
            ' silent!
            RAclsPublic.Instance.TryMonitorInLogFile(NameOf(LoadServiceSetting), service.Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the registered devices.
    ''' </summary>
    ''' <param name="devices">The devices. </param>
    ''' <param name="xRmoServiceSettings">The XML RMO service settings.</param>
    Private Shared Sub LoadRegisteredDevices(devices As RmoServiceRegisteredDevices, xRmoServiceSettings As XElement)
        Try
            ' Devices becomes an empty list first and the parsed list replaces it only at the end,
            ' so an exception partway through leaves it empty rather than half filled.
            devices.Devices = New List(Of RmoMobileDevice)()

            If (devices Is Nothing OrElse xRmoServiceSettings Is Nothing OrElse xRmoServiceSettings.IsEmpty) Then
                Return
            End If

            Dim xRmoDevicesBranch = xmlProperties.GetXmlRmoDevicesBranch(xRmoServiceSettings)

            ' A missing or empty devices branch marks the list as new, meaning it was never
            ' written to the file.
            If (xRmoDevicesBranch Is Nothing OrElse xRmoDevicesBranch.IsEmpty) Then
                devices.IsNew = True
                Return
            End If

            Dim xRmoDevices = xmlProperties.GetXmlRmoDevices(xRmoDevicesBranch)

            If (xRmoDevices Is Nothing) Then
                devices.IsNew = True
                Return
            End If

            Dim rmoDevices As List(Of RmoMobileDevice) = New List(Of RmoMobileDevice)()

            ' Missing attributes fall back to empty text, DateTime.MinValue or False;
            ' IsEnabledByAdmin comes from the verified attribute, read the same way as active and
            ' locked in LoadServiceSetting.
            For Each xDevice As XElement In xRmoDevices
                rmoDevices.Add(New RmoMobileDevice() With
                               {
                               .Id = If(String.IsNullOrEmpty(xDevice.@id), String.Empty, xDevice.@id),
                               .Name = If(String.IsNullOrEmpty(xDevice.@name), String.Empty, xDevice.@name),
                               .RegistrationDate = If(String.IsNullOrEmpty(xDevice.@registeredAt), DateTime.MinValue, DateTime.Parse(xDevice.@registeredAt)),
                               .Type = If(String.IsNullOrEmpty(xDevice.@<type>), String.Empty, xDevice.@<type>),
                               .IsEnabledByAdmin = Not (String.IsNullOrEmpty(xDevice.@verified) OrElse Boolean.Parse(xDevice.@verified) = False)
                               })
            Next

            devices.Devices = rmoDevices
        Catch ex As Exception
            ' silent!
            RAclsPublic.Instance.TryMonitorInLogFile(NameOf(LoadRegisteredDevices), String.Empty, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the desync email address.
    ''' </summary>
    ''' <param name="emailAddress">The email address.</param>
    ''' <param name="xRmoServiceSettings">The XML rmo service settings.</param>
    Private Shared Sub LoadDeSyncEmailAddress(emailAddress As RmoServiceDeSyncEmailAddress, xRmoServiceSettings As XElement)
        Try
            If (emailAddress Is Nothing OrElse xRmoServiceSettings Is Nothing OrElse xRmoServiceSettings.IsEmpty) Then
                Return
            End If

            ' A missing branch marks the address as new; otherwise Exists is True only when the
            ' exists attribute is present and parses as True.
            Dim xEmailBranch = xmlProperties.GetXmlRmoDeSyncEmailAddressBranch(xRmoServiceSettings)

            If (xEmailBranch Is Nothing) Then
                emailAddress.IsNew = True

                Return
            End If

            emailAddress.Exists = Not (String.IsNullOrEmpty(xEmailBranch.@exists) OrElse Boolean.Parse(xEmailBranch.@exists) = False)
        Catch ex As Exception
            ' silent!
            RAclsPublic.Instance.TryMonitorInLogFile(NameOf(LoadDeSyncEmailAddress), String.Empty, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the specified users.
    ''' </summary>
    ''' <param name="users">The users.</param>
    Public Sub Save(users As RABenutzerListe)
        ' Writes every user in the list in one call; a missing or empty list writes nothing.
        If (users Is Nothing OrElse users.Count = 0) Then
            Return
        End If

        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(RmoServiceSettings.Save)}", "entire list")

        XmlProperties.WriteRmoServiceSettings(Me._xmlUserFile, users)
    End Sub

    ''' <summary>
    ''' Saves thespecified service settings.
    ''' </summary>
    ''' <param name="serviceSettings">The service settings.</param>
    Public Sub Save(serviceSettings As Model.RmoServiceSettings)
        ' This public overload passes True as cancelAutoUpdate, so every call to it asks a running
        ' bulk update to stop.
        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(RmoServiceSettings.Save)}", "settings")

        Me.Save(serviceSettings, True)
    End Sub

    ''' <summary>
    ''' Saves thespecified service settings.
    ''' </summary>
    ''' <param name="serviceSettings">The service settings.</param>
    ''' <param name="cancelAutoUpdate">if set to <c>true</c> [cancel automatic update].</param>
    Public Sub Save(serviceSettings As Model.RmoServiceSettings, cancelAutoUpdate As Boolean)
        If (serviceSettings Is Nothing) Then
            Return
        End If

        ' The flag can be raised here but never lowered: passing False, as UpdateServiceSettings
        ' does for its intermediate saves, keeps an earlier request in place instead of
        ' withdrawing it.
        If (Not _cancelAutoUpdate) Then
            _cancelAutoUpdate = cancelAutoUpdate
        End If

        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(RmoServiceSettings.Save)}", "raBenutzer=" & serviceSettings.User.Benutzernummer)

        ' Writes only this user's settings into the shared XML file.
        XmlProperties.WriteRmoServiceSettings(Me._xmlUserFile, serviceSettings)
    End Sub

    ''' <summary>
    ''' Saves the service setting.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="service">The service.</param>
    Private Sub SaveServiceSetting(user As IRABenutzer, service As RmoService)
        ' Writes one service of one user; UpdateServiceSetting calls this when its saveSetting
        ' argument is True.
        If (user Is Nothing OrElse service Is Nothing) Then
            Return
        End If

        XmlProperties.WriteRmoService(Me._xmlUserFile, user, service)
    End Sub

    ''' <summary>
    ''' Saves the registered devices.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="devices">The devices.</param>
    Private Sub SaveRegisteredDevices(user As IRABenutzer, devices As RmoServiceRegisteredDevices)
        ' Writes only the device list of one user; UpdateRegisteredDevices calls this when its
        ' save argument is True.
        If (user Is Nothing OrElse devices Is Nothing) Then
            Return
        End If

        XmlProperties.WriteRmoDevices(Me._xmlUserFile, user, devices)
    End Sub

    ''' <summary>
    ''' Saves the desync email address.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="deSyncEmailAddress">The desync email address.</param>
    Private Sub SaveDeSyncEmailAddress(user As IRABenutzer, deSyncEmailAddress As RmoServiceDeSyncEmailAddress)
        ' Writes only the desync address state of one user; UpdateDeSyncEmailAddress calls this
        ' when its save argument is True.
        If (user Is Nothing OrElse deSyncEmailAddress Is Nothing) Then
            Return
        End If

        XmlProperties.WriteRmoServiceDeSyncEmailAddress(_xmlUserFile, user, deSyncEmailAddress)
    End Sub

    ''' <summary>
    ''' Starts a bulk refresh on a background thread and returns at once. On success the list-wide
    ''' lock taken here stays held after this method returns; the thread releases it through
    ''' OnServiceSettingsUpdated or OnServiceSettingsUpdateError when it finishes.
    ''' </summary>
    Public Sub UpdateServiceSettingsAsync(users As RABenutzerListe)
        If (Me.IsUpdating OrElse
            users Is Nothing OrElse
            users.Count = 0) Then
            Return
        End If

        ' When the lock is not obtained, no thread is started and only a log entry records it.
        If (Not LockFile.Lock(FileLock, 1000)) Then
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(RmoServiceSettings.UpdateServiceSettingsAsync)}", $"LOCKED={FileLock}")
        Else
            Try
                Dim t As Threading.Thread = New Threading.Thread(Sub() UpdateServiceSettingsInternal(users, False))
                ' A background thread does not keep the process alive, so closing the application
                ' can end the refresh before its final save.
                t.IsBackground = True

                t.Start()
            Catch ex As Exception
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(RmoServiceSettings.UpdateServiceSettingsAsync)}", "ERR", ex.Message)
                ' If creating or starting the thread fails, the lock is released here, since there
                ' is no thread to release it.
                Me.OnServiceSettingsUpdateError()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Runs the refresh for every user, either on the caller's thread or on the thread from
    ''' UpdateServiceSettingsAsync. Both callers pass False for saveIntermediate, so nothing is
    ''' written per user and the single Save(users) at the end writes the whole list.
    ''' </summary>
    Private Sub UpdateServiceSettingsInternal(users As RABenutzerListe, saveIntermediate As Boolean)
        If (users Is Nothing OrElse
            users.Count = 0) Then
            Return
        End If

        Try
            ' Set before the loop and cleared in Finally, so IsUpdating returns to False even when
            ' an exception ends the run.
            Me.IsUpdating = True

            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettingsInternal)}", "IN")

            For Each user As IRABenutzer In users
                ' Checked before each user: a request from a user-triggered Save ends the loop
                ' before the next user, and the flag is lowered so the next run starts
                ' uncancelled. Users already processed keep their refreshed values and are still
                ' saved below.
                If (_cancelAutoUpdate) Then
                    _cancelAutoUpdate = False
                    RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettingsInternal)}", "cancellation requested")

                    Exit For
                End If

                UpdateServiceSettings(user.RmoServiceSettings, saveIntermediate)
            Next

            If (Not _cancelAutoUpdate) Then
                ' HaveToUpdateServiceSettings(users) checks this list-wide timestamp before the
                ' per-user ones.
                users.UserListInfo.LastRmoServiceSettingsRefresh = DateTime.Now
            End If

            ' Saves the whole list and then calls OnServiceSettingsUpdated, which releases the
            ' list-wide lock, once every user is processed or the loop is cancelled.
            Me.Save(users)
            Me.OnServiceSettingsUpdated()

            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettingsInternal)}", "OUT")
        Catch ex As Exception
            ' silent
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettingsInternal)}", "ERR", ex.Message)
            ' Releases the same lock on the error path; without this call, later calls to
            ' UpdateServiceSettingsAsync would find the lock held.
            Me.OnServiceSettingsUpdateError()
        Finally
            Me.IsUpdating = False
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes one user and saves right away, because the overload chain passes True for
    ''' saveIntermediate.
    ''' </summary>
    Public Sub UpdateServiceSettings(user As IRABenutzer)
        If (user Is Nothing) Then
            Return
        End If

        Me.UpdateServiceSettings(user.RmoServiceSettings)
    End Sub

    ''' <summary>
    ''' Updates the service settings.
    ''' </summary>
    ''' <param name="serviceSettings">The service settings.</param>
    Public Sub UpdateServiceSettings(serviceSettings As Model.RmoServiceSettings)
        Me.UpdateServiceSettings(serviceSettings, True)
    End Sub

    ''' <summary>
    ''' Updates the service settings.
    ''' </summary>
    ''' <param name="serviceSettings">The service settings.</param>
    ''' <param name="saveIntermediate">if set to <c>true</c> save intermediate status.</param>
    Friend Sub UpdateServiceSettings(serviceSettings As Model.RmoServiceSettings, saveIntermediate As Boolean)
        ' Users for which IsUserValid fails are left untouched, and nothing is saved for them.
        If (Not CanUpdateServiceSettings(serviceSettings.User)) Then
            Return
        End If

        Try
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "IN", "raBenutzer=" & serviceSettings.User.Benutzernummer, "saveIntermediate=" & saveIntermediate)

            ' The per-user lock keeps two updates for the same user from running at once.
            ' Returning here still runs the Finally block below, which saves when saveIntermediate
            ' is set and calls Unlock.
            If (Not LockFile.Lock($"{FileLockServiceSettings}{serviceSettings.User.OKennung}")) Then
                Return
            End If

            ' Web service or XML errors thrown from here go to the Catch below, so services,
            ' devices and the desync address are then not refreshed.
            Dim activeRmoProducts As String() = GetActiveRmoProducts(serviceSettings.User)

            ' An empty product list leaves all services as they were, whether the account has no
            ' active products or the answer had no AKTIVEPRODUKTE element; devices and the desync
            ' address are still refreshed.
            If (activeRmoProducts.Length > 0) Then
                For Each rmoService As RmoService In serviceSettings.Services
                    UpdateService(rmoService, serviceSettings.User, activeRmoProducts)
                Next
            End If

            ' Merges the server's device list into the stored one; MergeRmoDevices keeps
            ' local-only data such as IsEnabledByAdmin for devices the server still reports.
            serviceSettings.RegisteredDevices.Devices =
                MergeRmoDevices(serviceSettings.RegisteredDevices.Devices,
                                       GetRegisteredRmoDevices(serviceSettings.User))

            serviceSettings.DeSyncEmailAddress.Exists = GetDeSyncEmailAddress(serviceSettings.User)

            serviceSettings.RegisteredDevices.IsNew = False
            ' Reached only when every call above succeeded; with LastRefresh set to now, this
            ' user's own timestamp is no longer due in HaveToUpdateServiceSettings for more than
            ' 30 days.
            serviceSettings.LastRefresh = DateTime.Now

            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "OUT")
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "ERR", ex.Message)
            ' Resetting LastRefresh to MinValue makes HaveToUpdateServiceSettings report this user
            ' as due, so the next check retries.
            serviceSettings.LastRefresh = DateTime.MinValue
        Finally
            Try
                If (saveIntermediate) Then
                    ' Passes False as cancelAutoUpdate so that this intermediate save does not
                    ' stop a running bulk update.
                    Me.Save(serviceSettings, False)
                End If
            Catch ex As Exception
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "ERR", ex.Message)
            End Try

            LockFile.Unlock($"{FileLockServiceSettings}{serviceSettings.User.OKennung}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the service settings.
    ''' </summary>
    ''' <param name="service">The service.</param>
    ''' <param name="user">The user.</param>
    ''' <param name="activeProducts">The active products.</param>
    Private Sub UpdateService(service As RmoService, user As IRABenutzer, activeProducts As IEnumerable(Of String))
        ' Sets either Count or Locked for one service. For a service mapped to keys A1 and B2, the
        ' active products B2 and C3 share B2, so Locked becomes False; active products C3 alone
        ' give Locked True. Intersect compares the keys case-sensitively.
        If (service Is Nothing OrElse
            user Is Nothing OrElse
            activeProducts Is Nothing) Then
            Return
        End If

        If (RmoServiceMappings.ContainsKey(service.Name)) Then
            service.IsNew = False

            If (service.IsCountService) Then
                ' A count service queries the web service only for the first product key in its
                ' mapping; any further keys are not queried.
                service.Count = GetCountRmoProduct(user, Me.RmoServiceMappings(service.Name).First())
            Else
                service.Locked = (Not Me.RmoServiceMappings(service.Name).Intersect(activeProducts).Any())
            End If
        Else
            ' A service without a mapping is never left blocked: it is unlocked, or its count is
            ' set to zero, and IsNew keeps its current value.
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(RmoServiceSettings.UpdateService)}", "WARN", $"service mapping unknown: {service.Name}")

            If (service.IsCountService) Then
                service.Count = 0
            Else
                service.Locked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the service settings.
    ''' </summary>
    ''' <param name="users">The users.</param>
    Public Sub UpdateServiceSettings(users As RABenutzerListe)
        ' Synchronous bulk refresh. If a background refresh is already running, this call only
        ' waits for it to finish and then returns, without refreshing on its own.
        If (users Is Nothing OrElse users.Count = 0) Then
            Return
        End If

        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "IN")

        If (Me.IsUpdating) Then
            ' wait until user list is updated
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "update is still in progress")

            ' Polls every 100 ms and pumps the Windows Forms message queue meanwhile, so a UI
            ' thread that calls this keeps handling events, including other queued UI actions,
            ' during the wait.
            While (Me.IsUpdating)
                Threading.Thread.Sleep(100)
                Windows.Forms.Application.DoEvents()
            End While

            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "OUT", "Update was done by another process.")

            Return
        End If

        ' Takes the list-wide lock, which UpdateServiceSettingsInternal releases through
        ' OnServiceSettingsUpdated or OnServiceSettingsUpdateError when it ends.
        If (Not LockFile.Lock(FileLockServiceSettings, 1000)) Then
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "OUT", "Locked by another process.")

            Return
        End If

        Try
            Me.UpdateServiceSettingsInternal(users, False)
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "ERR", ex.Message)
            Me.OnServiceSettingsUpdateError()
        End Try

        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSettings)}", "OUT")
    End Sub

    ''' <summary>
    ''' Updates the rmo service setting status and the service settings file.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="rmoService">The rmo service.</param>
    ''' <param name="activateService">if set to <c>true</c> [activate service].</param>
    Public Sub UpdateServiceSetting(user As IRABenutzer, rmoService As RmoService, activateService As Boolean)
        ' Same as the four-argument overload, with saving turned on.
        Me.UpdateServiceSetting(user, rmoService, activateService, True)
    End Sub

    ''' <summary>
    ''' Updates the rmo service setting status and the service settings file.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="service">The rmo service.</param>
    ''' <param name="activateService">if set to <c>true</c> [activate service].</param>
    ''' <param name="saveSetting">if set to <c>true</c> [save setting].</param>
    Public Sub UpdateServiceSetting(user As IRABenutzer, service As RmoService, activateService As Boolean, saveSetting As Boolean)
        ' Refreshes one service of one user and, when activateService is True, switches the
        ' service on unless it turns out to be locked.
        If (Not CanUpdateServiceSettings(user)) Then
            Return
        End If

        Try
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSetting)}", "IN", $"raBenutzer={user.Benutzernummer}, activate={activateService}, save={saveSetting}")

            ' As in the other per-user updates, returning here still runs Finally, which saves if
            ' requested and unlocks.
            If (Not LockFile.Lock($"{FileLockServiceSettings}{user.OKennung}")) Then
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSetting)}", "OUT", "Locked by another process.")

                Return
            End If

            Dim activeRmoProducts As String() = GetActiveRmoProducts(user)

            If (activeRmoProducts.Length > 0) Then
                UpdateService(service, user, activeRmoProducts)

                ' Count services have no Active state to set. For the others Active follows
                ' Locked, so a locked service is switched off even when activation was asked for;
                ' none of this happens when no active products were returned.
                If (activateService AndAlso Not service.IsCountService) Then
                    service.Active = (Not service.Locked)
                End If
            End If

            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSetting)}", "OUT")
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSetting)}", "ERR", ex.Message)
        Finally
            Try
                If (saveSetting) Then
                    ' Only this one service is written, not the user's whole settings.
                    Me.SaveServiceSetting(user, service)
                End If
            Catch ex As Exception
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateServiceSetting)}", "ERR", ex.Message)
            End Try

            LockFile.Unlock($"{FileLockServiceSettings}{user.OKennung}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the registered rmo devices and saves the result.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="rmoDevices">The rmo devices.</param>
    ''' <param name="save">set to <c>true</c> to save result, <c>false</c>for in-memory update only.</param>
    Public Sub UpdateRegisteredDevices(user As IRABenutzer, rmoDevices As RmoServiceRegisteredDevices, save As Boolean)
        ' Refreshes one user's device list from the server and optionally saves only that list.
        If (Not CanUpdateServiceSettings(user)) Then
            Return
        End If

        Try
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateRegisteredDevices)}", "IN", "raBenutzer=" & user.Benutzernummer, "save=" & save)

            If (Not LockFile.Lock($"{FileLockServiceSettings}{user.OKennung}")) Then
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateRegisteredDevices)}", "OUT", "Locked by another process.")

                Return
            End If

            ' When the web call fails, GetRegisteredRmoDevices returns Nothing and the merge keeps
            ' the stored list; IsNew is still cleared on the next line.
            rmoDevices.Devices = MergeRmoDevices(rmoDevices.Devices, GetRegisteredRmoDevices(user))
            rmoDevices.IsNew = False

            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateRegisteredDevices)}", "OUT")
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateRegisteredDevices)}", "ERR", ex.Message)
        Finally
            Try
                If (save) Then
                    Me.SaveRegisteredDevices(user, rmoDevices)
                End If
            Catch ex As Exception
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateRegisteredDevices)}", "ERR", ex.Message)
            End Try

            LockFile.Unlock($"{FileLockServiceSettings}{user.OKennung}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the de synchronize email address and the settings file.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="deSyncEmailAddress">The de synchronize email address.</param>
    ''' <param name="save">set to <c>true</c> to save result, <c>false</c>for in-memory update only.</param>
    Public Sub UpdateDeSyncEmailAddress(user As IRABenutzer, deSyncEmailAddress As RmoServiceDeSyncEmailAddress, save As Boolean)
        ' Looks up the address without creating one if it is missing.
        Me.UpdateDeSyncEmailAddress(user, deSyncEmailAddress, False, save)
    End Sub

    ''' <summary>
    ''' Updates the de synchronize email address and the settings file.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="deSyncEmailAddress">The de synchronize email address.</param>
    Public Sub UpdateDeSyncEmailAddress(user As IRABenutzer, deSyncEmailAddress As RmoServiceDeSyncEmailAddress, createEmail As Boolean, save As Boolean)
        If (Not CanUpdateServiceSettings(user)) Then
            Return
        End If

        Try
            If (Not LockFile.Lock($"{FileLockServiceSettings}{user.OKennung}")) Then
                Return
            End If

            ' The address is looked up first; only when none exists and createEmail is True is one
            ' created, and Exists then shows whether creation succeeded.
            deSyncEmailAddress.Exists = GetDeSyncEmailAddress(user)

            If (Not deSyncEmailAddress.Exists AndAlso
            createEmail) Then
                deSyncEmailAddress.Exists = SetDeSyncEmailAddress(user)
            End If

            ' IsNew is cleared only when no exception occurred above.
            deSyncEmailAddress.IsNew = False
        Catch ex As Exception
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateDeSyncEmailAddress)}", "ERR", ex.Message)
        Finally
            Try
                If (save) Then
                    SaveDeSyncEmailAddress(user, deSyncEmailAddress)
                End If
            Catch ex As Exception
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(UpdateDeSyncEmailAddress)}", "ERR", ex.Message)
            End Try

            LockFile.Unlock($"{FileLockServiceSettings}{user.OKennung}")
        End Try
    End Sub

    ''' <summary>
    ''' Called when rmo service settings were updated.
    ''' </summary>
    Protected Overridable Sub OnServiceSettingsUpdated()
        ' Releases the list-wide lock taken by UpdateServiceSettingsAsync or
        ' UpdateServiceSettings(users). An override must still release it, for example by calling
        ' this base method, or later bulk refreshes cannot take the lock.
        LockFile.Unlock(FileLock)
    End Sub

    ''' <summary>
    ''' Called when rmo service settings are not updated due to an error.
    ''' </summary>
    Protected Overridable Sub OnServiceSettingsUpdateError()
        ' Same release on the error path; an override has the same duty to release the lock.
        LockFile.Unlock(FileLock)
    End Sub

    Private Sub GetXmlFile()
        Dim userFile As String = RAclsPublic.Instance.RestoreBenutzerIni()
        Dim fiu As IO.FileInfo = New IO.FileInfo(userFile)

        Me._xmlUserFile = fiu.FullName.Replace(fiu.Extension, ".xml")
    End Sub

    Private Shared Function GetRmoServiceMappingIniFile() As String
        ' Combines RAPlatz.sDatPath with the Benutzer subfolder and the file name
        ' rmoservicemap.dat.
        Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, IO.Path.Combine("Benutzer", FileServiceMapping))
    End Function

    ''' <summary>
    ''' Determines whether the specified users have to be updated.
    ''' </summary>
    ''' <returns>
    '''   <c>true</c> Yes, the specified users have to be updated
    ''' </returns>
    Public Function HaveToUpdateServiceSettings(users As RABenutzerListe) As Boolean
        ' True when the list as a whole was never refreshed or is overdue; otherwise True if any
        ' valid user has its own LastRefresh overdue or unset. Invalid users are ignored because
        ' the update methods skip them anyway.
        If (users Is Nothing OrElse users.Count < 1) Then
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(RmoServiceSettings.HaveToUpdateServiceSettings)}", "no users")

            Return False
        End If

        If (HaveToUpdateServiceSettings(users.UserListInfo.LastRmoServiceSettingsRefresh)) Then
            Return True
        End If


        Return users.Any(Function(user As IRABenutzer) IsUserValid(user) AndAlso
                                                       HaveToUpdateServiceSettings(user.RmoServiceSettings.LastRefresh))
    End Function

    ''' <summary>
    ''' Determines whether the specified dateTime is older than now minus 30 days, but only when today is or past the 15th.
    ''' </summary>
    ''' <param name="lastRefresh">The dateTime.</param>
    ''' <returns>
    '''   <c>true</c> Yes, dateTime is older than now minus 30 days.
    ''' </returns>
    Private Shared Function HaveToUpdateServiceSettings(lastRefresh As DateTime) As Boolean
        ' MinValue marks a settings object that was never refreshed or whose last refresh failed,
        ' and in that case an update is always due.
        If (lastRefresh.Equals(DateTime.MinValue)) Then
            Return True
        End If

        ' Refreshes fall due only from the 15th of the month on. On the 20th, a refresh 31 days
        ' old gives True; on the 10th, even a refresh 60 days old gives False until the 15th
        ' arrives.
        Return DateTime.Now.Day >= 15 AndAlso DateTime.Now.Subtract(lastRefresh).TotalDays > 30
    End Function

    ''' <summary>
    ''' Determines whether the specified user's service settings can be updated.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <returns>
    '''   <c>true</c> Yes, the specified user's service settings can be updated.
    ''' </returns>
    Private Shared Function CanUpdateServiceSettings(user As IRABenutzer) As Boolean
        ' Every public update method starts with this check.
        Return IsUserValid(user)
    End Function

    ''' <summary>
    ''' Determines whether the specified user is valid.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <returns>
    '''   <c>true</c> Yes, the specified user is valid.
    ''' </returns>
    Private Shared Function IsUserValid(user As IRABenutzer) As Boolean
        ' OKennung and _OCP101PCP are both passed to the web service calls below, so a user
        ' missing either one counts as not valid.
        If (user Is Nothing) Then
            Return False
        End If

        If (String.IsNullOrEmpty(user.OKennung) OrElse
            String.IsNullOrEmpty(user._OCP101PCP)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Gets the active rmo products.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <returns>An array of active products keys</returns>
    Private Shared Function GetActiveRmoProducts(user As IRABenutzer) As String()
        ' Returns an empty array for invalid users; exceptions from the web call or from parsing
        ' its answer are not caught here and reach the caller.
        If (Not IsUserValid(user)) Then
            Return {}
        End If

        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetActiveRmoProducts)}", $"raBenutzer={user.SName}, rmo={user.OKennung}")

        Dim activeProductKeys As List(Of String) = New List(Of String)()

        Dim password As String = RARuntime.Instance.RADecodier(user._OCP101PCP)

        Using wsClient As abo_funcsSoapClient = AboFuncsFactory.CreateClient()
            Dim wsResult As String = wsClient.LeseNutzerInfos(user.OKennung, password)

            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetActiveRmoProducts)}", $"wsResult=
{wsResult}")

            ' The first AKTIVEPRODUKTE element at any depth holds the active product keys
            ' separated by semicolons, and empty entries are dropped; without that element the
            ' result is an empty array.
            Dim xActiveProductKeys As XElement = XDocument.Parse(wsResult).Descendants(XName.Get("AKTIVEPRODUKTE")).FirstOrDefault()

            If (xActiveProductKeys IsNot Nothing) Then
                activeProductKeys.AddRange(xActiveProductKeys.Value.Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
            End If
        End Using

        Return activeProductKeys.ToArray()
    End Function

    ''' <summary>
    ''' Gets the count rmo product.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="rmoProductKey">The rmo product key.</param>
    ''' <returns>Number indicating quantity</returns>
    Private Shared Function GetCountRmoProduct(user As IRABenutzer, rmoProductKey As String) As Integer
        Dim count As Integer = 0
        Dim password As String = RARuntime.Instance.RADecodier(user._OCP101PCP)

        Using wsClient As abo_funcsSoapClient = AboFuncsFactory.CreateClient()
            ' OKennung must parse as an Integer for this call, otherwise Integer.Parse throws to
            ' the caller. A missing or empty ANZAHL_ABOS_PRO_KUNDE element gives a count of 0, and
            ' a non-numeric one throws.
            Dim wsResult As String = wsClient.IstProduktAktiv(rmoProductKey, Integer.Parse(user.OKennung), password)
            Dim xCountNode As XElement = XDocument.Parse(wsResult).Descendants(XName.Get("ANZAHL_ABOS_PRO_KUNDE")).FirstOrDefault()

            If (xCountNode IsNot Nothing AndAlso
                Not String.IsNullOrEmpty(xCountNode.Value)) Then
                count = Integer.Parse(xCountNode.Value)
            End If
        End Using

        Return count
    End Function

    ''' <summary>
    ''' Gets the registered rmo devices.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <returns>List of mobile devices.</returns>
    Private Shared Function GetRegisteredRmoDevices(user As IRABenutzer) As IEnumerable(Of RmoMobileDevice)
        ' Returns Nothing when the call fails or answers empty, and otherwise a list that may be
        ' empty; MergeRmoDevices relies on this difference, keeping the stored devices for Nothing
        ' and removing all of them for an empty list.
        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetRegisteredRmoDevices)}", $"user={user.OKennung}")

        Dim rmoDevices As List(Of RmoMobileDevice) = New List(Of RmoMobileDevice)()
        Dim password As String = RARuntime.Instance.RADecodier(user._OCP101PCP)

        Dim wsResult As String = String.Empty

        Try
            Using wsClient As abo_funcsSoapClient = AboFuncsFactory.CreateClient()
                wsResult = wsClient.LeseNutzerInfosMitKdNr(user.OKennung, password, user.RAOKdNr)
            End Using
        Catch ex As Exception
            ' silent - error is logged and treated same as empty response
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetRegisteredRmoDevices)}", "ERR", ex.Message)
        End Try

        If (String.IsNullOrEmpty(wsResult)) Then
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetRegisteredRmoDevices)}", "ws empty response")

            Return Nothing
        End If

        ' Reads each GERAET inside the first GERAETE element found at any depth. A device is
        ' skipped when any of its four child elements is missing, or when parsing fails, for
        ' example a REGZEITPUNKT that DateTime.Parse cannot read; the other devices are still
        ' added.
        Dim xDevices As XElement = XDocument.Parse(wsResult).Descendants(XName.Get("GERAETE")).FirstOrDefault()

        If (xDevices IsNot Nothing) Then
            For Each device As XElement In xDevices.Descendants(XName.Get("GERAET"))
                Try
                    Dim xDeviceId As XElement = device.Element(XName.Get("GERAETEID"))
                    Dim xDeviceName As XElement = device.Element(XName.Get("GERAETENAME"))
                    Dim xRegistrationDate As XElement = device.Element(XName.Get("REGZEITPUNKT"))
                    Dim xDeviceType As XElement = device.Element(XName.Get("GERAETETYP"))

                    If (xDeviceId Is Nothing OrElse
                        xDeviceName Is Nothing OrElse
                        xRegistrationDate Is Nothing OrElse
                        xDeviceType Is Nothing) Then
                        Continue For
                    End If

                    rmoDevices.Add(New RmoMobileDevice() With
                               {
                               .Id = xDeviceId.Value,
                               .Name = xDeviceName.Value,
                               .RegistrationDate = DateTime.Parse(xRegistrationDate.Value),
                               .Type = xDeviceType.Value
                               })
                Catch ex As Exception
                    ' silent
                    RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetRegisteredRmoDevices)}", "ERR", ex.Message)
                End Try
            Next
        Else
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetRegisteredRmoDevices)}", "no devices node")
        End If

        Return rmoDevices
    End Function

    ''' <summary>
    ''' Merges the rmo devices.
    ''' </summary>
    ''' <param name="currentRmoDevices">The current rmo devices.</param>
    ''' <param name="registeredRmoDevices">The registered rmo devices.</param>
    ''' <returns>An enumeration of rmo devices.</returns>
    Private Shared Function MergeRmoDevices(currentRmoDevices As IEnumerable(Of RmoMobileDevice), registeredRmoDevices As IEnumerable(Of RmoMobileDevice)) As IEnumerable(Of RmoMobileDevice)
        ' Starts from a copy of the current list. With current devices A and B and registered
        ' devices B and C, A is removed, B keeps its own object but takes name, date and type from
        ' the server, and C is added, giving B and C; fields that are not copied, such as
        ' IsEnabledByAdmin, survive on B.
        Dim rmoDevices As List(Of RmoMobileDevice) = New List(Of RmoMobileDevice)(currentRmoDevices)

        ' Nothing from the server comes from a failed or empty query, so the current devices are
        ' returned unchanged.
        If (registeredRmoDevices Is Nothing) Then
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(MergeRmoDevices)}", "Missing registeredRmoDevices!")

            Return rmoDevices
        End If

        ' Ids are compared ordinally, so case differences count as different devices.
        rmoDevices.RemoveAll(Function(rmoDevice As RmoMobileDevice) Not registeredRmoDevices.Any(Function(r As RmoMobileDevice) r.Id.Equals(rmoDevice.Id, StringComparison.Ordinal)))

        For Each registeredRmoDevice As RmoMobileDevice In registeredRmoDevices
            Dim rmoDevice As RmoMobileDevice = rmoDevices.FirstOrDefault(Function(d As RmoMobileDevice) d.Id.Equals(registeredRmoDevice.Id, StringComparison.Ordinal))

            If (rmoDevice IsNot Nothing) Then
                rmoDevice.Name = registeredRmoDevice.Name
                rmoDevice.RegistrationDate = registeredRmoDevice.RegistrationDate
                rmoDevice.Type = registeredRmoDevice.Type
            Else
                ' The object from the server list itself is added to the result.
                rmoDevices.Add(registeredRmoDevice)
            End If
        Next

        Return rmoDevices
    End Function

    ''' <summary>
    ''' Gets the desync email address.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <returns><c>true</c> Email exists, <c>false</c> no email found.</returns>
    Private Shared Function GetDeSyncEmailAddress(user As IRABenutzer) As Boolean
        ' Returns True only when an EMAILDESYNC element directly under the ANTWORT root has
        ' non-empty text; a failed call, an empty answer or a missing element all give False.
        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetDeSyncEmailAddress)}", $"user={user.OKennung}")

        Dim emailExists As Boolean = False
        Dim password As String = RARuntime.Instance.RADecodier(user._OCP101PCP)

        Dim wsResult As String = String.Empty

        Try
            Using wsClient As abo_funcsSoapClient = AboFuncsFactory.CreateClient()
                ' OKennung is parsed as an Integer inside the Try, so a non-numeric value is
                ' logged and treated like a failed call.
                wsResult = wsClient.DeSync(1, String.Empty, Integer.Parse(user.OKennung), password)
            End Using
        Catch ex As Exception
            ' silent - error is logged and treated same as empty response
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetDeSyncEmailAddress)}", "ERR", ex.Message)
        End Try

        If (Not String.IsNullOrEmpty(wsResult)) Then
            ' The XPath ./ANTWORT/EMAILDESYNC is evaluated from the document node, so ANTWORT must
            ' be the root element.
            Dim xEmailNode As XElement = XDocument.Parse(wsResult).XPathSelectElement("./ANTWORT/EMAILDESYNC")

            If (xEmailNode IsNot Nothing) Then
                emailExists = Not String.IsNullOrEmpty(xEmailNode.Value)
            Else
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetDeSyncEmailAddress)}", "no email node")
            End If
        Else
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(GetDeSyncEmailAddress)}", "ws empty response")
        End If

        Return emailExists
    End Function

    ''' <summary>
    ''' Sets or Renews the desync email address.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <returns><c>true</c> success, <c>false</c> something went wrong.</returns>
    Private Shared Function SetDeSyncEmailAddress(user As IRABenutzer) As Boolean
        ' Asks the web service to create the address. A FEHLER_CODE of 0 under the ANTWORT root
        ' gives True, any other number False, and an answer without that element counts as
        ' success; a failed call or empty answer gives False.
        RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(SetDeSyncEmailAddress)}", $"user={user.OKennung}")

        Dim success As Boolean = False
        Dim password As String = RARuntime.Instance.RADecodier(user._OCP101PCP)

        Dim wsResult As String = String.Empty

        Try
            Using wsClient As abo_funcsSoapClient = AboFuncsFactory.CreateClient()
                wsResult = wsClient.EMailKonto(Integer.Parse(user.OKennung), password, String.Empty, "create")
            End Using
        Catch ex As Exception
            ' silent error is logged and treated same as errorcode 0
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(SetDeSyncEmailAddress)}", "ERR", ex.Message)
        End Try

        If (Not String.IsNullOrEmpty(wsResult)) Then
            Dim xErrorCodeNode As XElement = XDocument.Parse(wsResult).XPathSelectElement("./ANTWORT/FEHLER_CODE")

            If (xErrorCodeNode IsNot Nothing) Then
                ' A non-numeric FEHLER_CODE makes Integer.Parse throw here, outside the Try, so
                ' the exception reaches UpdateDeSyncEmailAddress, which logs it.
                success = Integer.Parse(xErrorCodeNode.Value).Equals(0)
            Else
                RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(SetDeSyncEmailAddress)}", "no error node")

                success = True
            End If
        Else
            RAclsPublic.Instance.TryMonitorInLogFile($"{NameOf(RmoServiceSettings)}.{NameOf(SetDeSyncEmailAddress)}", "ws empty response")
        End If

        Return success
    End Function
End Class
End Namespace
