' Saves and restores a WinForms window's placement, along with free key/value settings, as an XML
' file in a folder per user number. The form-based constructor hooks the form's Load and
' FormClosing events. On load, _load finds the file, reads a stored copy of this class, copies its
' fields in, and takes the position from the saved monitor layout that matches the current one. On
' closing, the form's state is captured, the matching layout is updated or a new one is appended,
' and _save writes the object back. RAScreenConfiguration and RAScreenInfo hold one layout and one
' monitor entry, while the helper does the screen and scaling checks.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' XmlSerializer writes instances of this class with their public read/write properties, so any
''' property added here becomes part of the stored file.
''' </summary>
<Serializable()> _
Public Class RAAnwendungsBenutzerEinstellungen
    Private _benutzerNr As Integer
    Private _anwendungsname As String
    Private _workStationName As String
    ''' <summary>
    ''' Created at declaration so SetValue and GetAnwendungsBenutzerEinstellung work before anything
    ''' is loaded; _load replaces it with the stored list.
    ''' </summary>
    Private _rAAnwendungsCustomEinstellungnListe As New List(Of RAAnwendungsCustomEinstellung)
    ''' <summary>
    ''' Every constructor sets this to an empty list, and _load may replace it with the stored one.
    ''' </summary>
    Private _rAScreenConfigurationListe As List(Of RAScreenConfiguration)
    Private _helper As New RAAnwendungsEinstellungenHelper
    Private _iniFilePath As String
    ''' <summary>
    ''' Holds the last error text; _load clears it first, and both _load and _save fill it instead
    ''' of throwing.
    ''' </summary>
    Private _error As String
    Private _startPosition As FormStartPosition
    Private _location As Point
    Private _windowState As FormWindowState
    Private _size As Size

    Public Property BenutzerNr() As Integer
        Get
            Return _benutzerNr
        End Get
        Set(ByVal value As Integer)
            _benutzerNr = value
        End Set
    End Property

    Public Property Anwendungsname() As String
        Get
            Return _anwendungsname
        End Get
        Set(ByVal value As String)
            _anwendungsname = value
        End Set
    End Property

    ''' <summary>
    ''' Set only in _load, from Environment.MachineName; being read-only, XmlSerializer does not
    ''' write it.
    ''' </summary>
    Public ReadOnly Property WorkStationName() As String
        Get
            Return _workStationName
        End Get
    End Property
    Public Property RAAnwendungsCustomEinstellungnListe() As List(Of RAAnwendungsCustomEinstellung)
        Get
            Return _rAAnwendungsCustomEinstellungnListe
        End Get
        Set(ByVal value As List(Of RAAnwendungsCustomEinstellung))
            _rAAnwendungsCustomEinstellungnListe = value
        End Set
    End Property

    Public Property Size() As Size
        Get
            Return _size
        End Get
        Set(ByVal value As Size)
            _size = value
        End Set
    End Property

    Public Property RAScreenConfigurationListe() As List(Of RAScreenConfiguration)
        Get
            Return _rAScreenConfigurationListe
        End Get
        Set(ByVal value As List(Of RAScreenConfiguration))
            _rAScreenConfigurationListe = value
        End Set
    End Property

    Public Property StartPosition() As FormStartPosition
        Get
            Return _startPosition
        End Get
        Set(ByVal value As FormStartPosition)
            _startPosition = value
        End Set
    End Property

    Public Property Location() As Point
        Get
            Return _location
        End Get
        Set(ByVal value As Point)
            _location = value
        End Set
    End Property

    Public Property WindowState() As FormWindowState
        Get
            Return _windowState
        End Get
        Set(ByVal value As FormWindowState)
            _windowState = value
        End Set
    End Property

    ''' <summary>
    ''' The getter rebuilds the path on every read, so a value given to the setter is overwritten.
    ''' For example, with Anwendungsname "App_Main", user 7 and a pool name without "hauptpool", it
    ''' returns sPoolPath\Benutzer\7\App_Main.config.
    ''' </summary>
    Public Property IniFilePath() As String
        Get
            Dim iniFileName As String = Anwendungsname & ".config"
            Dim path As String

            If Not RARuntime.Instance.RAPlatz.sPoolName.ToLower.Contains("hauptpool") Then
                path = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer", _benutzerNr.ToString)
            Else
                path = IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", _benutzerNr.ToString)
            End If

            _iniFilePath = IO.Path.Combine(path, iniFileName)

            Return _iniFilePath
        End Get
        Set(ByVal value As String)
            _iniFilePath = value
        End Set
    End Property

    Public Property [Error]() As String
        Get
            Return _error
        End Get
        Set(ByVal value As String)
            _error = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer needs this constructor to deserialize, so RARuntime must already be set up
    ''' whenever a settings file is read.
    ''' </summary>
    Sub New()
        _benutzerNr = RARuntime.Instance.RABenutzer.lNummer
        _rAScreenConfigurationListe = New List(Of RAScreenConfiguration)
    End Sub

    ''' <summary>
    ''' Registers no form events, so a caller using this constructor has to call Load and Save
    ''' itself.
    ''' </summary>
    Sub New(ByVal aname As String)
        _benutzerNr = RARuntime.Instance.RABenutzer.lNummer
        Dim version As String = Application.ProductVersion

        _anwendungsname = aname
        _rAScreenConfigurationListe = New List(Of RAScreenConfiguration)
    End Sub

    ''' <summary>
    ''' The form's events keep this object reachable, so the caller does not need to hold a
    ''' reference to it.
    ''' </summary>
    Sub New(ByVal ownerForm As Form)
        _benutzerNr = RARuntime.Instance.RABenutzer.lNummer
        _rAScreenConfigurationListe = New List(Of RAScreenConfiguration)

        AddHandler ownerForm.Load, AddressOf ownerForm_Load
        AddHandler ownerForm.FormClosing, AddressOf ownerForm_FormClosing
    End Sub

    ''' <summary>
    ''' Runs when the form loads: resolves the file name, loads the stored settings, then applies
    ''' size, location and window state to the form.
    ''' </summary>
    Private Sub ownerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ownerForm As Form = CType(sender, Form)

        ' The name must be set before _load, because the file name is derived from it; for a form
        ' "Form1" this gives "<ProductName>_Form1.config".
        If String.IsNullOrEmpty(Anwendungsname) Then
            _anwendungsname = Application.ProductName & "_" & ownerForm.Name
        End If

        _load()

        ' A zero width or height means no size was stored, so the form keeps its designed size,
        ' and that size is captured for the visibility test and the next save.
        If _size.Width = 0 Or _size.Height = 0 Then
            _size = ownerForm.Size
        Else
            ownerForm.Size = _size
        End If

        ' Only the two top corners are tested, against every screen's working area. For example,
        ' location (-2000, 50) with width 800 on a single 1920-wide screen leaves both -2000 and
        ' -1200 outside, so the form goes to (10, 10).
        If _helper.IsVisible(_location.X, _location.Y, _location.X + ownerForm.Size.Width) Then
            ownerForm.Location = _location
        Else
            ownerForm.Location = New Point(10, 10)
        End If

        ownerForm.WindowState = _windowState
    End Sub

    ''' <summary>
    ''' Captures the form's current state; for a maximized form, Size and Location are the maximized
    ''' bounds rather than the restore bounds.
    ''' </summary>
    Private Sub ownerForm_FormClosing(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim closingForm As Form = CType(sender, Form)
        _windowState = closingForm.WindowState
        _size = closingForm.Size
        _location = closingForm.Location
        _save()
    End Sub

    ''' <summary>
    ''' The first save stores a snapshot of the current monitors. Later saves update every stored
    ''' layout whose monitor count matches, mark the monitor now holding the form, and append a new
    ''' snapshot if no monitor was marked. The file is then written to the pool or data folder.
    ''' </summary>
    Private Sub _save()
        Dim savedPath As String = String.Empty
        Try
            If RAScreenConfigurationListe.Count = 0 Then
                Dim screenConfig As New RAScreenConfiguration
                screenConfig.SetScreenInfos(Location.X, Location.Y, Size)
                RAScreenConfigurationListe.Add(screenConfig)
            Else
                Dim idExists As Boolean = False

                For Each configuration As RAScreenConfiguration In RAScreenConfigurationListe
                    Dim iid As String = String.Empty

                    ' Layouts with a different monitor count are left untouched, so layouts from
                    ' other desks survive in the file.
                    If Screen.AllScreens.Length = configuration.RAScreenInfosListe.Count Then
                        For Each screenInfo As RAScreenInfo In configuration.RAScreenInfosListe
                            ' Start flags are reset for each entry so that only the monitor now
                            ' holding the form carries the saved placement.
                            screenInfo.IsStartScreen = False

                            For Each sc As Screen In Screen.AllScreens
                                iid &= sc.DeviceName & "/" & sc.Bounds.X & "/" & sc.Bounds.Y & ";"
                                If sc.DeviceName = screenInfo.DeviceNameField Then
                                    screenInfo.PrimaryField = sc.Primary

                                    ' IsOnScreen marks the entry only when this device is the one
                                    ' Screen.FromRectangle picks for the form's rectangle.
                                    If _helper.IsOnScreen(sc, Location.X, Location.Y, Size) Then
                                        screenInfo.IsStartScreen = True
                                        screenInfo.Bounds = sc.Bounds
                                        idExists = True

                                        screenInfo.Location = Location
                                        screenInfo.Size = Size
                                        screenInfo.FormWindowState = WindowState
                                        Exit For
                                    End If
                                End If
                            Next
                        Next

                        ' The Id built here is stored only when the layout has none yet; an
                        ' existing Id is never replaced.
                        If String.IsNullOrEmpty(configuration.Id) Then
                            configuration.Id = iid
                        End If
                    End If
                Next

                ' No matching layout holds the form, so a fresh snapshot is added; the list grows
                ' by one entry for each unseen layout.
                If Not idExists Then
                    Dim screenConfig As New RAScreenConfiguration

                    screenConfig.SetScreenInfos(Location.X, Location.Y, Size)
                    RAScreenConfigurationListe.Add(screenConfig)
                End If
            End If

            ' Refreshed from the runtime, so the file lands in the folder of the user now logged
            ' in, even if the loaded file carried another number.
            _benutzerNr = RARuntime.Instance.RABenutzer.lNummer
            Dim path As String = String.Empty
            Dim iniFileName As String = Anwendungsname & ".config"

            If Not RARuntime.Instance.RAPlatz.sPoolName.ToLower.Contains("hauptpool") Then
                path = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer", _benutzerNr.ToString)
                ' Serialize reports failures through its ByRef argument, so savedPath receives an
                ' error message here, not a path.
                Serialize(path, iniFileName, Me, savedPath)
                If Not String.IsNullOrEmpty(savedPath) Then
                    _error = savedPath
                End If
            Else
                path = IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", _benutzerNr.ToString)
                Serialize(path, iniFileName, Me, savedPath)
                If Not String.IsNullOrEmpty(savedPath) Then
                    _error = savedPath
                End If
            End If

        Catch ex As Exception
            ' Any exception, for example a missing runtime object, ends up in _error, so a failed
            ' save does not escape the FormClosing handler.
            _error = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Reads the stored settings into this object and then decides where the window goes. If the
    ''' exact file is missing, it uses the newest "&lt;assembly name&gt;*.config" file in the same
    ''' folder. If nothing can be read, the window state is reset to Normal.
    ''' </summary>
    Private Sub _load()
        Dim errorStr As String = String.Empty

        _error = String.Empty
        _workStationName = Environment.MachineName
        Dim datpath As String = RARuntime.Instance.RAPlatz.sDatPath
        Dim bnr As Integer = RARuntime.Instance.RABenutzer.lNummer

        ' The default folder uses the runtime user number; outside a "hauptpool" pool it is
        ' replaced by the pool folder, built with _benutzerNr.
        Dim path As String = IO.Path.Combine(datpath, "Benutzer", bnr.ToString)

        Dim iniFileName As String = Anwendungsname & ".config"

        If Not RARuntime.Instance.RAPlatz.sPoolName.ToLower.Contains("hauptpool") Then
            path = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer", _benutzerNr.ToString)
        End If

        ' Fallback for a missing file. For example, with X_A.config created before X_B.config,
        ' where X is the executing assembly's name, X_B.config is chosen.
        If Not IO.File.Exists(IO.Path.Combine(path, iniFileName)) Then
            ' If no candidate turns up, the empty name leaves only the folder path, the read
            ' fails, and the Else branch below applies.
            iniFileName = ""
            Dim dir As New DirectoryInfo(path)

            If dir.Exists Then
                Dim assemblyName As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
                Dim configFiles As FileInfo() = dir.GetFiles(assemblyName & "*.config")

                If configFiles.Length > 0 Then
                    ' The comparer takes f2 before f1, which sorts by creation time with the
                    ' newest first.
                    Array.Sort(configFiles, Function(f1, f2) f2.CreationTime.CompareTo(f1.CreationTime))
                    iniFileName = configFiles(0).Name
                End If
            End If
        End If

        Dim einstellungen = Desirialize(path, iniFileName, errorStr)

        If einstellungen IsNot Nothing Then
            ' The stored name only survives if no name was set, because Desirialize writes the
            ' current _anwendungsname back into the loaded object.
            _rAAnwendungsCustomEinstellungnListe = einstellungen._rAAnwendungsCustomEinstellungnListe
            _anwendungsname = einstellungen.Anwendungsname
            _benutzerNr = einstellungen.BenutzerNr

            _size = einstellungen.Size
            _location = einstellungen.Location
            _windowState = einstellungen.WindowState
            _startPosition = einstellungen.StartPosition
            _rAScreenConfigurationListe = einstellungen.RAScreenConfigurationListe
        Else
            ' Size and location stay untouched here, so ownerForm_Load falls back to the form's
            ' own size when nothing was stored.
            _windowState = System.Windows.Forms.FormWindowState.Normal
            _error = "Is Nothing " & errorStr
        End If

        Dim left As Integer = 10
        Dim top As Integer = 10

        ' (10, 10) is the default position, kept when no stored layout matches.
        Location = New Point(left, top)
        Dim id As String = String.Empty

        ' Builds the same layout key as SetScreenInfos, "DeviceName/X/Y;" for each monitor in
        ' AllScreens order. Two monitors at 0,0 and 1920,0 give two such segments, the second
        ' ending "/1920/0;".
        For Each scr As Screen In Screen.AllScreens
            id &= scr.DeviceName & "/" & scr.Bounds.X & "/" & scr.Bounds.Y & ";"
        Next

        If Me._rAScreenConfigurationListe IsNot Nothing Then
            For Each scconf As RAScreenConfiguration In Me._rAScreenConfigurationListe
                ' A layout is used only when both the monitor count and the full key match, so
                ' moving a monitor's origin makes the stored layout unusable.
                If Screen.AllScreens.Length = scconf.RAScreenInfosListe.Count And scconf.Id = id Then
                    For Each screeninfo As RAScreenInfo In scconf.RAScreenInfosListe
                        For Each scn As Screen In Screen.AllScreens
                            If scn.DeviceName = screeninfo.DeviceNameField Then
                                If screeninfo.IsStartScreen Then
                                    top = screeninfo.Location.Y
                                    left = screeninfo.Location.X

                                    ' WindowState here is the value just loaded; a maximized
                                    ' window is placed at the top-left of that monitor's working
                                    ' area so it maximizes there.
                                    If WindowState = FormWindowState.Maximized Then
                                        top = scn.WorkingArea.Y
                                        left = scn.WorkingArea.X
                                    End If

                                    ' Exit For leaves only the monitor loop, so if several layouts
                                    ' match, the last one processed sets the placement.
                                    _location = New Point(left, top)
                                    _size = screeninfo.Size
                                    _windowState = screeninfo.FormWindowState
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                End If
            Next
        End If

        ' left and top stay 10 when nothing matched, and the right edge uses the stored size.
        If Not _helper.IsVisible(left, top, left + Me.Size.Width) Then
            Location = New Point(10, 10)
        End If
    End Sub

    ''' <summary>
    ''' Public wrappers around _save and _load, for callers that did not pass a form.
    ''' </summary>
    <Obsolete("This sub is obsolete. Don't use ist anymore", False)>
    Public Sub Save()
        _save()
    End Sub

    <Obsolete("This sub is obsolete. Don't use ist anymore", False)>
    Public Sub Load()
        _load()
    End Sub
    ''' <summary>
    ''' Updates the first entry with the given key or appends a new one, so this method never
    ''' creates duplicate keys; type holds a type name such as "System.Int32".
    ''' </summary>
    Public Sub SetValue(ByVal key As String, ByVal value As String, ByVal type As String)
        Dim einstellung As RAAnwendungsCustomEinstellung = _rAAnwendungsCustomEinstellungnListe.Find(Function(l) l.Key = key)
        If einstellung IsNot Nothing Then
            einstellung.Value = value
            einstellung.Type = type
        Else
            _rAAnwendungsCustomEinstellungnListe.Add(New RAAnwendungsCustomEinstellung With {.Key = key, .Value = value, .Type = type})
        End If
    End Sub

    Public Sub SetValue(ByVal key As String, ByVal value As String)
        ' GetType(String).ToString gives "System.String".
        SetValue(key, value, GetType(String).ToString)
    End Sub
    Public Sub SetValue(ByVal key As String, ByVal value As Integer)
        SetValue(key, value.ToString, GetType(Integer).ToString)
    End Sub
    Public Sub SetValue(ByVal key As String, ByVal value As Boolean)
        SetValue(key, value.ToString, GetType(Boolean).ToString)
    End Sub
    Public Sub SetValue(ByVal location As Point)
        ' Stored under the fixed key "Location" as "X,Y"; for example, (100, -20) becomes
        ' "100,-20".
        SetValue("Location", CStr(location.X) & "," & CStr(location.Y), GetType(Point).ToString)
    End Sub
    Public Sub SetValue(ByVal startPosition As System.Windows.Forms.FormStartPosition)
        ' Enums are stored by member name, for example "CenterScreen", together with the enum's
        ' full type name.
        SetValue("StartPosition", startPosition.ToString(), GetType(System.Windows.Forms.FormStartPosition).ToString)
    End Sub
    Public Sub SetValue(ByVal windowState As System.Windows.Forms.FormWindowState)
        SetValue("WindowState", windowState.ToString(), GetType(System.Windows.Forms.FormWindowState).ToString)
    End Sub


    ''' <summary>
    ''' returnValue is overwritten for every stored layout and every entry. The result therefore
    ''' reflects the last layout in the list: True only if its count matches and its last entry's
    ''' device name appears in the given layout. An empty list returns False.
    ''' </summary>
    Public Function FindScreenConfiguration(ByVal screenConfiguration As RAScreenConfiguration) As Boolean
        Dim returnValue As Boolean = False

        For Each config As RAScreenConfiguration In Me.RAScreenConfigurationListe
            If screenConfiguration.RAScreenInfosListe.Count = config.RAScreenInfosListe.Count Then
                For Each screeninfo As RAScreenInfo In config.RAScreenInfosListe

                    If screenConfiguration.RAScreenInfosListe.Find(Function(x) x.DeviceNameField = screeninfo.DeviceNameField) IsNot Nothing Then
                        returnValue = True
                    Else
                        returnValue = False
                    End If
                Next
            Else
                returnValue = False
            End If
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns Nothing when no entry has the key.
    ''' </summary>
    Public Function GetAnwendungsBenutzerEinstellung(ByVal key As String) As RAAnwendungsCustomEinstellung
        Return _rAAnwendungsCustomEinstellungnListe.Find(Function(d) d.Key = key)
    End Function

    ''' <summary>
    ''' Creates the folder if needed and writes the object over any existing file. The full path is
    ''' returned in every case that reaches a Return, and errors go only into errorStr.
    ''' </summary>
    Private Function Serialize(ByVal folderPath As String,
                              ByVal fileInfoName As String,
                              ByVal einstellungen As RAAnwendungsBenutzerEinstellungen,
                              ByRef errorStr As String) As String
        Dim savedFilePath As String

        errorStr = ""
        Dim filePath As String = IO.Path.Combine(folderPath, fileInfoName)

        Dim targetFile As IO.FileInfo = New IO.FileInfo(filePath)

        If Not IO.Directory.Exists(targetFile.Directory.FullName) Then
            IO.Directory.CreateDirectory(targetFile.Directory.FullName)
        End If

        If String.IsNullOrEmpty(filePath) Then
            errorStr = "Kein kanzleiXMLfile angegeben."
            savedFilePath = filePath

            Return savedFilePath
        End If

        'File wird geschrieben.
        Try
            Dim xmlSerialize As XmlSerializer = New XmlSerializer(GetType(RAAnwendungsBenutzerEinstellungen))
            Dim writer As FileStream = Nothing
            ' FileMode.Create truncates an existing file, so the file holds only the latest save.
            writer = New FileStream(filePath, FileMode.Create)
            xmlSerialize.Serialize(writer, einstellungen)
            writer.Close()

        Catch ex As Exception
            errorStr = ex.Message
            savedFilePath = filePath

            Return savedFilePath
        End Try
        savedFilePath = filePath
        Return savedFilePath
    End Function

    ''' <summary>
    ''' Reads one stored object from the file and returns Nothing on any failure, with message and
    ''' stack trace in errorStr. Deserializing runs the parameterless constructor, which reads the
    ''' current user from RARuntime.
    ''' </summary>
    Private Function Desirialize(ByVal folderPath As String,
                                ByVal fileInfoName As String,
                                ByRef errorStr As String) As RAAnwendungsBenutzerEinstellungen

        Dim einstellungen As RAAnwendungsBenutzerEinstellungen = Nothing

        errorStr = ""

        Dim fullPath As String = IO.Path.Combine(folderPath, fileInfoName)

        Dim name As String = String.Empty

        If Not String.IsNullOrEmpty(name) Then
            _anwendungsname = name
        End If

        Try
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(RAAnwendungsBenutzerEinstellungen))
            Dim reader As New StreamReader(fullPath)

            Dim app As RAAnwendungsBenutzerEinstellungen = CType(serializer.Deserialize(reader), RAAnwendungsBenutzerEinstellungen)

            einstellungen = app

            ' Keeps the name the caller set over the stored one, so later saves still use the
            ' current file name.
            If Not String.IsNullOrEmpty(_anwendungsname) Then
                einstellungen.Anwendungsname = _anwendungsname
            End If

            reader.Close()
        Catch ex As Exception
            errorStr = ex.Message & ex.StackTrace
        End Try

        Return einstellungen
    End Function
End Class

''' <summary>
''' One free setting, stored as strings: the key, the value text, and the name of the value's
''' original type.
''' </summary>
Public Class RAAnwendungsCustomEinstellung
    Private _key As String
    Private _value As String
    Private _type As String

    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            ' VB's <> on strings treats Nothing and "" as equal, so assigning "" to a Value that
            ' is Nothing leaves it Nothing.
            If value <> Me.Value Then
                _value = value
            End If
        End Set
    End Property

    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property
End Class

''' <summary>
''' One monitor layout: an entry per monitor, plus an Id key in the same format that _load builds.
''' _formWindowState is never assigned here, so SetScreenInfos stores its default, Normal.
''' </summary>
Public Class RAScreenConfiguration
    Private _id As String
    Private _raScreenInfosListe As List(Of RAScreenInfo)
    Private _helper As New RAAnwendungsEinstellungenHelper
    Private _formSize As Size
    Private _formLocation As Point
    Private _formWindowState As FormWindowState

    Public Property RAScreenInfosListe() As List(Of RAScreenInfo)
        Get
            Return _raScreenInfosListe
        End Get
        Set(ByVal value As List(Of RAScreenInfo))
            _raScreenInfosListe = value
        End Set
    End Property

    Public Property Id() As String
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property

    ''' <summary>
    ''' Replaces the entry list with one entry per current monitor. The monitor Screen.FromRectangle
    ''' picks for the given rectangle is marked as the start screen with the form's placement. The
    ''' Id is set so that an unchanged layout matches on the next _load.
    ''' </summary>
    Public Sub SetScreenInfos(ByVal left As Integer, ByVal top As Integer, ByVal size As Size)
        Me.RAScreenInfosListe = New List(Of RAScreenInfo)
        Dim iid As String = String.Empty

        For Each s As Screen In Screen.AllScreens
            Dim x As Integer = s.Bounds.X
            Dim y As Integer = s.Bounds.Y
            Dim w As Integer = s.Bounds.Width
            Dim h As Integer = s.Bounds.Height

            Dim screenInfo As New RAScreenInfo
            screenInfo.DeviceNameField = s.DeviceName
            screenInfo.PrimaryField = s.Primary
            ' Stored as a percentage, so a factor of 1.25 is stored as 125.
            screenInfo.ScalingFactorField = _helper.GetWindowsScreenScalingFactor(True)
            iid &= screenInfo.DeviceNameField & "/" & s.Bounds.X & "/" & s.Bounds.Y & ";"
            If _helper.IsOnScreen(s, left, top, size) Then
                screenInfo.IsStartScreen = True
                screenInfo.Bounds = s.Bounds
                screenInfo.Location = New Point(left, top)
                screenInfo.Size = size
                screenInfo.FormWindowState = _formWindowState
            End If
            Me.RAScreenInfosListe.Add(screenInfo)
        Next
        Me._id = iid
    End Sub
End Class

''' <summary>
''' One monitor's entry in a layout; only the start-screen entry carries the form's location, size
''' and window state.
''' </summary>
Public Class RAScreenInfo
    Public Sub New()
        ' The helper field's initializer runs before this constructor body, so helper is already
        ' created here.
        _scalingFactorField = helper.GetWindowsScreenScalingFactor(True)
    End Sub

    Public Sub New(ByVal scalingFactorInPercent As Boolean)
        _scalingFactorField = helper.GetWindowsScreenScalingFactor(scalingFactorInPercent)
    End Sub

    Private _deviceNameField As String
    Private _primaryField As Boolean
    Private _isStartScreen As Boolean
    Private _bounds As Rectangle
    Private _scalingFactorField As Double
    Private _location As Point
    Private _formSize As Size
    Private _formWindowState As FormWindowState
    Private helper As New RAAnwendungsEinstellungenHelper


    Public Property DeviceNameField() As String
        Get
            Return _deviceNameField
        End Get
        Set(ByVal value As String)
            _deviceNameField = value
        End Set
    End Property

    Public Property PrimaryField() As Boolean
        Get
            Return _primaryField
        End Get
        Set(ByVal value As Boolean)
            _primaryField = value
        End Set
    End Property

    Public Property IsStartScreen() As Boolean
        Get
            Return _isStartScreen
        End Get
        Set(ByVal value As Boolean)
            _isStartScreen = value
        End Set
    End Property

    Public Property ScalingFactorField() As Double
        Get
            Return _scalingFactorField
        End Get
        Set(ByVal value As Double)
            _scalingFactorField = value
        End Set
    End Property

    Public Property Bounds() As Rectangle
        Get
            Return _bounds
        End Get
        Set(ByVal value As Rectangle)
            _bounds = value
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return _formSize
        End Get
        Set(ByVal value As Size)
            _formSize = value
        End Set
    End Property
    Public Property Location() As Point
        Get
            Return _location
        End Get
        Set(ByVal value As Point)
            _location = value
        End Set
    End Property

    Public Property FormWindowState() As FormWindowState
        Get
            Return _formWindowState
        End Get
        Set(ByVal value As FormWindowState)
            _formWindowState = value
        End Set
    End Property

End Class
''' <summary>
''' Screen checks used during save, load and placement.
''' </summary>
Public Class RAAnwendungsEinstellungenHelper
    ''' <summary>
    ''' GDI GetDeviceCaps indexes: 10 gives the logical vertical resolution, 117 the physical
    ''' desktop one.
    ''' </summary>
    Private Const VERTRES As Integer = 10
    Private Const DESKTOPVERTRES As Integer = 117

    Private Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' Divides the physical height by the logical height, rounded to two places, and multiplies by
    ''' 100 when percentage is True. For example, 1080 / 864 gives 1.25, or 125.
    ''' </summary>
    Public Function GetWindowsScreenScalingFactor(
 ByVal percentage As Boolean) As Double

        ' Create a Graphics object & get the DC
        Dim g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
        ' The handle from GetHdc must be released with ReleaseHdc before the Graphics object is
        ' disposed.
        Dim desktop As IntPtr = g.GetHdc()

        ' Get the size of the screen in pixels and in
        ' logical inches (this depends on the DPI setting)
        Dim LogicalScreenHeight As Integer = GetDeviceCaps(desktop, VERTRES)

        Dim PhysicalScreenHeight As Integer = GetDeviceCaps(desktop, DESKTOPVERTRES)

        ' The scaling factor is the ratio of the two:
        Dim ScreenScalingFactor As Double = Math.Round(PhysicalScreenHeight / Convert.ToDouble(LogicalScreenHeight), 2)

        ' With percentage=true the scaling factor is returned in %
        If (percentage = True) Then
            ScreenScalingFactor = ScreenScalingFactor * 100
        End If

        ' Release the DC & dispose of the Graphics (g) object
        g.ReleaseHdc(desktop)
        g.Dispose()

        Return ScreenScalingFactor

    End Function

    ''' <summary>
    ''' Screen.FromRectangle returns the screen holding the largest part of the rectangle, or the
    ''' nearest screen if none holds any. For example, a 400-wide form at x=1800 with a monitor
    ''' boundary at 1920 has 120 pixels on the first monitor and 280 on the second, so only the
    ''' second matches.
    ''' </summary>
    Public Function IsOnScreen(ByVal screen As Screen, ByVal left As Integer, ByVal top As Integer, ByVal size As Size) As Boolean
        Dim formRectangle As New Rectangle(left, top, size.Width, size.Height)

        If screen.DeviceName = System.Windows.Forms.Screen.FromRectangle(New Rectangle(left, top, size.Width, size.Height)).DeviceName Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when the top-left or top-right point lies in any working area; the bottom edge is not
    ''' checked. Rectangle.Contains excludes the right edge, so on a screen 0 to 1920, x = 1920
    ''' counts as outside.
    ''' </summary>
    Public Function IsVisible(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer) As Boolean
        For Each scr As Screen In Screen.AllScreens
            If scr.WorkingArea.Contains(left, top) Then Return True
            If scr.WorkingArea.Contains(right, top) Then Return True
        Next
        Return False
    End Function

End Class
