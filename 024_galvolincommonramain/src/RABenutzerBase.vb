' Holds the editable data of one co-user record and implements IRABenutzer on top of it. The
' record covers identity, names, contact fields, encoded credentials, machine and data-pool links
' and a rights dictionary. Nearly every setter compares the new value ordinally, stores it and
' calls NotifyPropertyChanged. That call stamps ChangedAt/ChangedBy from the runtime's current
' user and raises PropertyChanged, and the object listens to its own event to set its dirty flags.
' While IsInitializing is True no notification happens, so loaders should set it before filling
' fields and clear it afterwards. Several getters compute lazily: the dictation sign, EName, a
' fallback RAOKdNr and the data-pool lookup.
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports galvolin.common.contracts
Imports galvolin.common.ramain.Model
Imports galvolin.WinFormsUtility
Imports System.Net

Public Class RABenutzerBase
    Implements IDisposable, IRABenutzer

    Private _disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Subscribing to its own event is what turns each raised notification into the dirty flags;
    ''' changes made while IsInitializing is True never reach OnPropertyChanged because no event is
    ''' raised then.
    ''' </summary>
    Public Sub New()
        AddHandler PropertyChanged, AddressOf OnPropertyChanged
    End Sub

    ''' <summary>
    ''' Sets the general dirty flag for any raised property and the separate Kuerzel flag only for
    ''' the exact name BenutzerKuerzel. The comparison is ordinal, so the string passed to
    ''' NotifyPropertyChanged must match exactly. Neither flag is reset here; only the _Changed
    ''' setter does that.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        _isChanged = True
        If e.PropertyName.Equals("BenutzerKuerzel", StringComparison.Ordinal) Then
            _isKuerzelChanged = True
        End If
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements IRABenutzer.PropertyChanged

    ''' <summary>
    ''' Guard read by NotifyPropertyChanged: when True, setters still store their values but produce
    ''' no timestamp, no ChangedBy and no event, so a freshly loaded record is not marked as
    ''' changed.
    ''' </summary>
    Private _isInitializing As Boolean

    Protected Property IsInitializing() As Boolean
        Get
            Return _isInitializing
        End Get
        Set(value As Boolean)
            _isInitializing = value
        End Set
    End Property

    ''' <summary>
    ''' Written here through the write-only IPPruefung property; kept protected so derived classes
    ''' can read the value.
    ''' </summary>
    Protected m_IPPruefung As Boolean

    Friend WriteOnly Property IPPruefung() As Boolean Implements IRABenutzer.IPPruefung
        Set(value As Boolean)
            m_IPPruefung = value
        End Set
    End Property

    ''' <summary>
    ''' Every notifying setter funnels through here. Outside initialization it writes the backing
    ''' fields of ChangedAt and ChangedBy directly, so overrides of those properties are bypassed.
    ''' It takes the user number from the runtime's current user rather than from this object, then
    ''' raises the event that sets _Changed.
    ''' </summary>
    Public Sub NotifyPropertyChanged(ByVal propertyName As String)
        If Not IsInitializing Then
            _changedAt = DateTime.Now
            _changedBy = RARuntime.Instance.RABenutzer.lNummer
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' When called through Dispose(), drops the references to the rights dictionary, the
        ' online-user file list and the pool collection. The flag is set on every call, so a
        ' second Dispose does nothing. Afterwards Rechte returns Nothing, so the permission
        ' methods must not be called on a disposed instance.
        If Not Me._disposedValue Then
            If disposing Then
                Me._privileges = Nothing
                Me.mRAFileInfo = Nothing
                Me._datenPools = Nothing
            End If
        End If
        Me._disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "Mitbenutzer"

    ''' <summary>
    ''' Liste der angeschlossenen Mitbenutzer. Nachdem neue Mitbenutzerinnen angeschlossen werden, muss RAMoni das richtungweisende Komando cycle! senden
    ''' </summary>
    Friend WriteOnly Property OnlineUserList() As IO.FileInfo()
        Set(value As IO.FileInfo())
            ' Replaces the array reference as given, without raising a change notification.
            mRAFileInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so derived code reading it before
    ''' OnlineUserList is assigned sees zero entries.
    ''' </summary>
    Protected mRAFileInfo As IO.FileInfo() = {}

    ''' <summary>
    ''' Supplies the collection that BenutzerInDatenPool looks pools up in; while it is Nothing,
    ''' that property returns Nothing whatever the pool file says.
    ''' </summary>
    Friend WriteOnly Property DatenPools() As DatenPoolCollection
        Set(value As DatenPoolCollection)
            _datenPools = value
        End Set
    End Property

    ''' <summary>
    ''' File whose text names this user's data pool; BenutzerInDatenPool rereads it on every access,
    ''' so edits to the file take effect without assigning this property again.
    ''' </summary>
    Friend WriteOnly Property Pool() As IO.FileInfo
        Set(value As IO.FileInfo)
            _pool = value
        End Set
    End Property

    Private _mDatPath As String = String.Empty

    ''' <summary>
    ''' Base directory that BenutzerInDatenPool combines with the pool name to build the collection
    ''' key. Unlike most setters here, it notifies even when the same value is assigned again, so
    ''' each assignment marks the record changed.
    ''' </summary>
    Friend Property _DatPath() As String
        Get
            Return _mDatPath
        End Get
        Set(ByVal Value As String)
            _mDatPath = Value
            NotifyPropertyChanged("_DatPath")
        End Set
    End Property

    Private _mPoolPath As String = String.Empty

    ''' <summary>
    ''' Also notifies unconditionally on every assignment; this class stores and returns the value
    ''' but does not read it anywhere else.
    ''' </summary>
    Friend Property _PoolPath() As String
        Get
            Return _mPoolPath
        End Get
        Set(ByVal Value As String)
            _mPoolPath = Value
            NotifyPropertyChanged("_PoolPath")
        End Set
    End Property

    Private _isKuerzelChanged As Boolean
    ''' <summary>
    ''' Becomes True once a BenutzerKuerzel change has been raised and stays True until _Changed is
    ''' set to False. The lazy first read of the sign does not raise a notification, so it does not
    ''' set this flag.
    ''' </summary>
    Friend ReadOnly Property _KuerzelChanged() As Boolean Implements IRABenutzer._KuerzelChanged
        Get
            Return _isKuerzelChanged
        End Get
    End Property

    Private _isAdded As Boolean
    ''' <summary>
    ''' The _Changed setter overwrites this flag with its own value, so clearing _Changed also
    ''' clears _Added.
    ''' </summary>
    Friend Property _Added() As Boolean Implements IRABenutzer._Added
        Get
            Return _isAdded
        End Get
        Set(ByVal Value As Boolean)
            _isAdded = Value
        End Set
    End Property

    Private _isChanged As Boolean
    ''' <summary>
    ''' Writing this sets or clears all three flags together. For example, after a save, setting
    ''' _Changed to False also resets _Added and _KuerzelChanged. Setting it to True marks the
    ''' record as added and its Kuerzel as changed as well.
    ''' </summary>
    Friend Property _Changed() As Boolean Implements IRABenutzer._Changed
        Get
            Return _isChanged
        End Get
        Set(ByVal Value As Boolean)
            _isChanged = Value
            _isAdded = Value
            _isKuerzelChanged = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Remains Date.MinValue until the first notification outside initialization, unless ChangedAt
    ''' is assigned directly, so MinValue means no change has been stamped on this instance.
    ''' </summary>
    Private _changedAt As Date = Date.MinValue
    Private _changedBy As Integer

    ''' <summary>
    ''' These setters do not notify, so stored audit values can be loaded through them without
    ''' stamping a new time or marking the record changed.
    ''' </summary>
    Public Overridable Property ChangedAt() As Date Implements IRABenutzer.ChangedAt
        Get
            Return _changedAt
        End Get
        Set(ByVal Value As Date)
            _changedAt = Value
        End Set
    End Property

    Public Overridable Property ChangedBy() As Integer Implements IRABenutzer.ChangedBy
        Get
            Return _changedBy
        End Get
        Set(ByVal Value As Integer)
            _changedBy = Value
        End Set
    End Property

#Region "Rechtefeld"

    ''' <summary>
    ''' Keyed by strings. The program-rights masks sit under PrivilegesKeyForRechte and
    ''' PrivilegesKeyForRechte2. Per-program function masks sit under the program value as text,
    ''' prefixed with "2_" for the second rights set.
    ''' </summary>
    Private _privileges As Dictionary(Of String, Recht) = New Dictionary(Of String, Recht)
    Friend Property Rechte() As Dictionary(Of String, Recht)
        Get
            Return _privileges
        End Get
        Set(ByVal Value As Dictionary(Of String, Recht))
            ' The dictionary is swapped as a reference and a change is always raised; editing the
            ' existing dictionary in place raises nothing.
            _privileges = Value
            NotifyPropertyChanged("Rechte")
        End Set
    End Property

#End Region

#Region "Notizenfeld"

    Private _dictationSign As String = String.Empty
    ''' <summary>
    ''' Makes the first getter call fetch the sign from the runtime; later reads return the cached
    ''' or assigned value.
    ''' </summary>
    Private _hasReadDictationSignInitially As Boolean = False
    Public Property BenutzerKuerzel() As String Implements IRABenutzer.BenutzerKuerzel
        Get
            ' The lazy read uses _userNumber as it is at the first get, so Benutzernummer must be
            ' set before BenutzerKuerzel is first read; changing the number later does not reload
            ' the sign. The read itself raises no notification.
            If Not _hasReadDictationSignInitially Then
                _hasReadDictationSignInitially = True
                _dictationSign = ReadBenutzerKuerzel(_userNumber)
            End If

            ' A stored Nothing is handed out as an empty string.
            Return If(_dictationSign, String.Empty)
        End Get
        Set(ByVal Value As String)
            If Not _dictationSign.Equals(Value, StringComparison.Ordinal) Then
                _dictationSign = Value
                NotifyPropertyChanged("BenutzerKuerzel")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Calls RADatDollarEx with the fixed selector 116 for the given user number. A return value of
    ''' 0 counts as success and the text is passed through ConvertToAnsi; any other return value
    ''' yields an empty string.
    ''' </summary>
    Public Function ReadBenutzerKuerzel(userNr As Integer) As String
        Dim dictationSign As String = ""
        If RARuntime.Instance.RADatDollarEx(116, dictationSign, userNr) = 0 Then
            Return ConvertToAnsi(dictationSign)
        End If

        Return String.Empty
    End Function

    Private _note As String = String.Empty
    Public Property Notiz() As String Implements IRABenutzer.Notiz
        Get
            Return _note
        End Get
        Set(ByVal Value As String)
            ' Same ordinal compare-then-notify pattern as the other string fields, so assigning an
            ' identical value does not mark the record changed.
            If Not _note.Equals(Value, StringComparison.Ordinal) Then
                _note = Value
                NotifyPropertyChanged("Notiz")
            End If
        End Set
    End Property
#End Region

#Region "RAOKennung"

    Private _raoKennung As String = String.Empty
    Public Property RAOKennung() As String Implements IRABenutzer.RAOKennung
        Get
            Return _raoKennung
        End Get
        Set(ByVal Value As String)
            If Not _raoKennung.Equals(Value, StringComparison.Ordinal) Then
                _raoKennung = Value
                NotifyPropertyChanged("RAOKennung")
            End If
        End Set
    End Property
#End Region

#Region "RAOC2COAR"

    Private _mRaoc2Coar As String = String.Empty

    ''' <summary>
    ''' Raw encoded form. An empty backing value is reported as the runtime's encoding of an empty
    ''' string, so callers always get an encoded value while the field itself stays empty.
    ''' </summary>
    Friend Property _RAOC2COAR() As String Implements IRABenutzer._RAOC2COAR
        Get
            If String.IsNullOrEmpty(_mRaoc2Coar) Then
                Return RARuntime.Instance.RACodier(String.Empty)
            End If
            Return _mRaoc2Coar
        End Get
        Set(ByVal Value As String)
            If Not _mRaoc2Coar.Equals(Value, StringComparison.Ordinal) Then
                _mRaoc2Coar = Value
                NotifyPropertyChanged("_RAOC2COAR")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shares its backing field with _RAOC2COAR but returns it exactly as stored, empty included.
    ''' Each of the two setters raises only its own name, and either one sets _Changed.
    ''' </summary>
    Public Overridable Property RAOC2COAR() As String Implements IRABenutzer.RAOC2COAR
        Get
            Return _mRaoc2Coar
        End Get
        Set(ByVal Value As String)
            If Not _mRaoc2Coar.Equals(Value, StringComparison.Ordinal) Then
                _mRaoc2Coar = Value
                NotifyPropertyChanged("RAOC2COAR")
            End If
        End Set
    End Property

    Private _lastAktenNr As String = String.Empty
    ''' <summary>
    ''' Ordinal compare-then-notify like the other text fields.
    ''' </summary>
    Property LastAktenNr() As String Implements IRABenutzer.LastAktenNr
        Get
            Return _lastAktenNr
        End Get
        Set(ByVal Value As String)
            If Not _lastAktenNr.Equals(Value, StringComparison.Ordinal) Then
                _lastAktenNr = Value
                NotifyPropertyChanged("LastAktenNr")
            End If
        End Set
    End Property
#End Region

#Region "Online Status"
    Private _userOnlineIcon As String = String.Empty
    Friend ReadOnly Property _BenutzerOnlineString() As String
        Get
            Return _userOnlineIcon
        End Get
    End Property

    ''' <summary>
    ''' returns online status
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property BenutzerOnlineIcon() As System.Drawing.Icon Implements IRABenutzer.BenutzerOnlineIcon
        Get
            ' Overridable base answers: no icon here and offline in IsBenutzerOnline; derived
            ' classes supply the real status.
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property IsBenutzerOnline() As Boolean Implements IRABenutzer.IsBenutzerOnline
        Get
            Return False
        End Get
    End Property

    Public Overloads ReadOnly Property IsClipperOnline() As Boolean Implements IRABenutzer.IsClipperOnline
        Get
            ' Checks the lock file in the runtime workstation's data path.
            Return IsClipperOnline(RARuntime.Instance.RAPlatz.sDatPath)
        End Get
    End Property

    Public Overloads ReadOnly Property IsClipperOnline(path As String) As Boolean Implements IRABenutzer.IsClipperOnline
        Get
            ' The result is what LockFile.Exists reports for the name "KURZ" plus the user number
            ' in that directory, so user 12 is looked up as "KURZ12". The check depends on
            ' Benutzernummer having been set.
            Return LockFile.Exists(path, "KURZ" + _userNumber.ToString)
        End Get
    End Property
#End Region

#Region "Hauptbenutzer"
    ''' <summary>
    ''' Defaults to True; only the getter can lower it to False.
    ''' </summary>
    Private _isMainUser As Boolean = True
    Public Property IsHauptbenutzer As Boolean Implements IRABenutzer.IsHauptbenutzer
        Get
            ' The checks run only while the cached value is True. Once the getter has switched it
            ' to False it stays False, without notifying, until the setter assigns True; the next
            ' read then repeats the checks.
            If _isMainUser Then
                ' An active mobile box always makes the user non-main. In a cloud box this happens
                ' only when the rights file exists.
                If SystemInfo.IsMobileBoxActive Then
                    _isMainUser = False
                ElseIf SystemInfo.IsCloudBoxActive Then ' Cloudbox
                    If SystemInfo.IsNbRechteFileExisting Then
                        _isMainUser = False
                    End If
                Else
                    ' On Windows versions newer than 7, or on Windows 7 when entry 667 of
                    ' modVariablen.dat contains "C", a mobile user with a rights file is
                    ' downgraded. Because IsMobilerBenutzer defaults to True, the rights file
                    ' alone decides here unless that flag has been set to False.
                    If p_xWindowsVersion > RAWindowsVersion.Windows7 OrElse (p_xWindowsVersion = RAWindowsVersion.Windows7 AndAlso InStr(modVariablen.dat(667), "C") > 0) Then
                        'Remote Desktop Services
                        If _isMainUser AndAlso IsMobilerBenutzer AndAlso SystemInfo.IsNbRechteFileExisting Then
                            ' Benutzerdefinierte Nutzerrechte für Remote nutzer
                            _isMainUser = False
                        End If
                    End If
                End If

            End If

            Return _isMainUser
        End Get
        Set(value As Boolean)
            If Not _isMainUser = value Then
                _isMainUser = value
                NotifyPropertyChanged("IsHauptbenutzer")
            End If
        End Set
    End Property
#End Region

#Region "Mobiler Benutzer"
    ''' <summary>
    ''' Defaults to True and feeds the IsHauptbenutzer check until it is assigned otherwise.
    ''' </summary>
    Private _isMobileUser As Boolean = True
    Public Property IsMobilerBenutzer() As Boolean Implements IRABenutzer.IsMobilerBenutzer
        Get
            Return _isMobileUser
        End Get
        Set(value As Boolean)
            If Not _isMobileUser = value Then
                _isMobileUser = value
                NotifyPropertyChanged("IsMobilerBenutzer")
            End If
        End Set
    End Property
#End Region

#Region "Durchwahl"
    ''' <summary>
    ''' Plain stored text with ordinal change detection.
    ''' </summary>
    Private _phone As String = String.Empty
    Public Property Durchwahl() As String Implements IRABenutzer.Durchwahl
        Get
            Return _phone
        End Get
        Set(value As String)
            If Not _phone.Equals(value, StringComparison.Ordinal) Then
                _phone = value
                NotifyPropertyChanged("Durchwahl")
            End If
        End Set
    End Property
#End Region

#Region "Passwort"
    Private _startPassword As String = String.Empty
    ''' <summary>
    ''' Encoded password as persisted; the setter expects already-encoded text. As with _RAOC2COAR,
    ''' an empty field is reported as the runtime's encoding of an empty string.
    ''' </summary>
    Friend Property _Passwort() As String Implements IRABenutzer._Passwort
        Get
            If String.IsNullOrEmpty(_startPassword) Then
                Return RARuntime.Instance.RACodier(String.Empty)
            End If
            Return _startPassword
        End Get
        Set(value As String)
            If Not _startPassword.Equals(value, StringComparison.Ordinal) Then
                _startPassword = value
                NotifyPropertyChanged("_Passwort")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain-text view of the same field: the getter decodes it and the setter encodes before
    ''' storing.
    ''' </summary>
    Public Property Passwort() As String Implements IRABenutzer.Passwort
        Get
            Return RARuntime.Instance.RADecodier(_startPassword)
        End Get
        Set(value As String)
            ' The change test checks the new value both encoded and as given. Assigning the same
            ' plain text, or the already-stored encoded string, therefore leaves the field and the
            ' dirty flags untouched.
            If Not _startPassword.Equals(RARuntime.Instance.RACodier(value), StringComparison.Ordinal) AndAlso _
                _startPassword <> value Then
                _startPassword = RARuntime.Instance.RACodier(value)
                NotifyPropertyChanged("Passwort")
            End If
        End Set
    End Property
#End Region

#Region "Mitbenutzernummer"
    ''' <summary>
    ''' Key for the dictation-sign read, the lock-file name and ToString; a value below 1 makes
    ''' ToString return an empty string.
    ''' </summary>
    Private _userNumber As Integer
    Public Property Benutzernummer() As Integer Implements IRABenutzer.Benutzernummer
        Get
            Return _userNumber
        End Get
        Set(ByVal Value As Integer)
            If Not _userNumber.Equals(Value) Then
                _userNumber = Value
                NotifyPropertyChanged("Benutzernummer")
            End If
        End Set
    End Property
#End Region

#Region "BenutzerPfad"
    ''' <summary>
    ''' Stored and compared ordinally; no path normalisation happens here.
    ''' </summary>
    Private _userPath As String = String.Empty
    Public Property BenutzerPfad() As String Implements IRABenutzer.BenutzerPfad
        Get
            Return _userPath
        End Get
        Set(ByVal Value As String)
            If Not _userPath.Equals(Value, StringComparison.Ordinal) Then
                _userPath = Value
                NotifyPropertyChanged("BenutzerPfad")
            End If
        End Set
    End Property
#End Region

#Region "S-Nummer"
    Private _sName As String = String.Empty
    Public Property SName() As String Implements IRABenutzer.SName
        Get
            Return _sName
        End Get
        Set(ByVal Value As String)
            If Not _sName.Equals(Value, StringComparison.Ordinal) Then
                _sName = Value
                NotifyPropertyChanged("SName")
            End If
        End Set
    End Property
#End Region

#Region "O-Kennung"
    Private _oKennung As String = String.Empty
    Public Property OKennung() As String Implements IRABenutzer.OKennung
        Get
            Return _oKennung
        End Get
        Set(ByVal Value As String)
            If Not _oKennung.Equals(Value, StringComparison.Ordinal) Then
                _oKennung = Value
                NotifyPropertyChanged("OKennung")
            End If
        End Set
    End Property
#End Region

#Region "OCP101PCP"
    Private _mOCP101PCP As String = String.Empty
    ''' <summary>
    ''' Same encoded/raw pair as _RAOC2COAR. Here both setters raise both property names, so
    ''' listeners of either name see every change.
    ''' </summary>
    Friend Property _OCP101PCP() As String Implements IRABenutzer._OCP101PCP
        Get
            If String.IsNullOrEmpty(_mOCP101PCP) Then
                Return RARuntime.Instance.RACodier(String.Empty)
            End If
            Return _mOCP101PCP
        End Get
        Set(ByVal Value As String)
            If Not _mOCP101PCP.Equals(Value, StringComparison.Ordinal) Then
                _mOCP101PCP = Value
                NotifyPropertyChanged("_OCP101PCP")
                NotifyPropertyChanged("OCP101PCP")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the field as stored, without the empty-value encoding done by _OCP101PCP.
    ''' </summary>
    Public Overridable Property OCP101PCP() As String Implements IRABenutzer.OCP101PCP
        Get
            Return _mOCP101PCP
        End Get
        Set(ByVal Value As String)
            If Not _mOCP101PCP.Equals(Value, StringComparison.Ordinal) Then
                _mOCP101PCP = Value
                NotifyPropertyChanged("OCP101PCP")
                NotifyPropertyChanged("_OCP101PCP")
            End If
        End Set
    End Property
#End Region

#Region "DatenPoolName"

    Private _datenPools As DatenPoolCollection
    Private _pool As IO.FileInfo
    Private _datenPoolName As String = String.Empty
    ''' <summary>
    ''' Resolves the pool entry on every read. The pool file's text, with line breaks removed, is
    ''' the pool name, and the lookup key is _DatPath combined with it. For example, _DatPath
    ''' "D:\Dat" and file text "Pool1" plus a newline give "D:\Dat\Pool1". Without a pool file, or
    ''' when its text is empty, the key is _DatPath combined with a blank and then trimmed, e.g.
    ''' "D:\Dat\".
    ''' </summary>
    Public ReadOnly Property BenutzerInDatenPool() As IDatenPoolInfo Implements IRABenutzer.BenutzerInDatenPool
        Get
            Dim datenPoolInfo As IDatenPoolInfo = Nothing
            If _pool IsNot Nothing Then
                Try
                    ' A failed read is swallowed. The name from the previous successful read is
                    ' then used, or the empty initial value if there was none.
                    _datenPoolName = IO.File.ReadAllText(_pool.FullName)
                    _datenPoolName = _datenPoolName.Replace(Environment.NewLine, "")
                Catch ex As Exception
                End Try

                If _datenPools IsNot Nothing Then
                    If Not String.IsNullOrEmpty(_datenPoolName) Then
                        datenPoolInfo = _datenPools.Item(IO.Path.Combine(_mDatPath, _datenPoolName))
                    Else
                        datenPoolInfo = _datenPools.Item(IO.Path.Combine(_mDatPath, " ").Trim())
                    End If
                End If
            Else
                If _datenPools IsNot Nothing Then
                    datenPoolInfo = _datenPools.Item(IO.Path.Combine(_mDatPath, " ").Trim())
                End If
            End If
            Return datenPoolInfo
        End Get
    End Property

#End Region

#Region "MachineName"
    Private _mMachineInfo As String() = {}
    Friend Overridable Property _MachineInfo() As String()
        Get
            Return _mMachineInfo
        End Get
        Set(ByVal Value As String())
            ' Stores the array and copies its first element into MachineName, which notifies only
            ' if the name differs. A null or empty array leaves MachineName as it was, and the
            ' array itself raises no notification.
            _mMachineInfo = Value
            If Value IsNot Nothing AndAlso Value.Length > 0 Then
                MachineName = Value(0)
            End If
        End Set
    End Property

    Private _machineName As String = String.Empty
    Public Overridable Property MachineName() As String Implements IRABenutzer.MachineName
        Get
            Return _machineName
        End Get
        Set(ByVal Value As String)
            If Not _machineName.Equals(Value, StringComparison.Ordinal) Then
                _machineName = Value
                NotifyPropertyChanged("MachineName")
            End If
        End Set
    End Property

    Private _machineIp As Net.IPAddress()
    Public Overridable Property MachineIP() As Net.IPAddress() Implements IRABenutzer.MachineIP
        Get
            Return _machineIp
        End Get
        Set(ByVal Value As Net.IPAddress())
            ' Object.Equals compares arrays by reference, so assigning a new array holding the
            ' same addresses still counts as a change and notifies.
            If Not Object.Equals(_machineIp, Value) Then
                _machineIp = Value
                NotifyPropertyChanged("MachineIP")
            End If
        End Set
    End Property
#End Region

#Region "Mitbenutzer GUID"
    Private _userGuid As Guid = Guid.Empty
    ''' <summary>
    ''' Guid.Empty marks a user without an assigned GUID.
    ''' </summary>
    Public Property BenutzerGUID() As Guid Implements IRABenutzer.BenutzerGUID
        Get
            Return _userGuid
        End Get
        Set(ByVal Value As Guid)
            If Not _userGuid.Equals(Value) Then
                _userGuid = Value
                NotifyPropertyChanged("BenutzerGUID")
            End If
        End Set
    End Property
#End Region

#Region "Office"
    Private _isOfficeAap As Boolean
    ''' <summary>
    ''' Value comparison, so reassigning the same flag does not notify.
    ''' </summary>
    Public Property bOfficeAAP() As Boolean Implements IRABenutzer.bOfficeAAP
        Get
            Return _isOfficeAap
        End Get
        Set(ByVal Value As Boolean)
            If Not _isOfficeAap.Equals(Value) Then
                _isOfficeAap = Value
                NotifyPropertyChanged("bOfficeAAP")
            End If
        End Set
    End Property
#End Region

#Region "RaeName"
    Private _raeName As String = String.Empty
    Public Property sRAEName() As String Implements IRABenutzer.sRAEName
        Get
            Return _raeName
        End Get
        Set(ByVal Value As String)
            ' Ordinal comparison like the other text fields.
            If Not _raeName.Equals(Value, StringComparison.Ordinal) Then
                _raeName = Value
                NotifyPropertyChanged("sRAEName")
            End If
        End Set
    End Property

#End Region

    Private _title As String = String.Empty
    Public Property Titel() As String Implements IRABenutzer.Titel
        Get
            Return _title
        End Get
        Set(value As String)
            ' Changing Titel, Vorname or Nachname does not reset a cached EName.
            If Not _title.Equals(value, StringComparison.Ordinal) Then
                _title = value
                NotifyPropertyChanged("Titel")
            End If
        End Set
    End Property

    Private _firstName As String = String.Empty
    Public Property Vorname() As String Implements IRABenutzer.Vorname
        Get
            Return _firstName
        End Get
        Set(value As String)
            If Not _firstName.Equals(value, StringComparison.Ordinal) Then
                _firstName = value
                NotifyPropertyChanged("Vorname")
            End If
        End Set
    End Property

    Private _lastName As String = String.Empty
    Public Property Nachname() As String Implements IRABenutzer.Nachname
        Get
            Return _lastName
        End Get
        Set(value As String)
            If Not _lastName.Equals(value, StringComparison.Ordinal) Then
                _lastName = value
                NotifyPropertyChanged("Nachname")
            End If
        End Set
    End Property

    Private _eName As String = String.Empty
    ''' <summary>
    ''' Holds either an explicitly assigned name or the value the getter composed and cached.
    ''' </summary>
    Public Property EName() As String Implements IRABenutzer.EName
        Get
            ' When no name is stored, the getter builds Titel.Vorname.Nachname and caches it
            ' without notifying. Trailing dots are trimmed from each part and empty parts are
            ' skipped. For example, Titel "Dr.", Vorname "Anna" and Nachname "" give "Dr.Anna".
            If String.IsNullOrEmpty(_eName) Then
                _eName = ConcatEName(Vorname, Nachname)
                _eName = ConcatEName(Titel, _eName)
            End If
            Return _eName
        End Get
        Set(value As String)
            If Not _eName.Equals(value, StringComparison.Ordinal) Then
                _eName = value
                NotifyPropertyChanged("EName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Puts addThis in front of addTo with a single dot after stripping trailing dots from both. If
    ''' one part is empty after trimming, the other is returned alone; two empty parts give an empty
    ''' string.
    ''' </summary>
    Private Shared Function ConcatEName(addThis As String, addTo As String) As String
        Dim uphillConcat As String = If(String.IsNullOrEmpty(TrimRightDot(addTo)), String.Empty, TrimRightDot(addTo))
        uphillConcat = If(String.IsNullOrEmpty(TrimRightDot(addThis)), uphillConcat, String.Concat(TrimRightDot(addThis), If(String.IsNullOrEmpty(uphillConcat), String.Empty, String.Concat(".", uphillConcat))))
        Return uphillConcat
    End Function

    ''' <summary>
    ''' Removes every trailing dot one character at a time, so "Dr.." becomes "Dr".
    ''' </summary>
    Private Shared Function TrimRightDot(text As String) As String
        Dim trimmed As String = text
        While trimmed.RASubString(trimmed.Length - 1, 1).Equals(".")
            trimmed = trimmed.RASubString(0, trimmed.Length - 1)
        End While
        Return trimmed
    End Function

    Private _email As String = String.Empty
    Public Property EMail() As String Implements IRABenutzer.EMail
        Get
            Return _email
        End Get
        Set(value As String)
            ' Nothing is normalised to an empty string first, so the ordinal comparison and later
            ' assignments always work on a string.
            If String.IsNullOrEmpty(value) Then value = String.Empty
            If Not _email.Equals(value, StringComparison.Ordinal) Then
                _email = value
                NotifyPropertyChanged("EMail")
            End If
        End Set
    End Property

    Private _location As String = String.Empty
    Public Property Standort() As String Implements IRABenutzer.Standort
        Get
            Return _location
        End Get
        Set(value As String)
            ' Ordinal compare-then-notify like the other text fields.
            If Not _location.Equals(value, StringComparison.Ordinal) Then
                _location = value
                NotifyPropertyChanged("Standort")
            End If
        End Set
    End Property

    Private _vidyoDurchwahl As String = String.Empty
    Public Property VidyoDurchwahl() As String Implements IRABenutzer.VidyoDurchwahl
        Get
            Return _vidyoDurchwahl
        End Get
        Set(value As String)
            If Not _vidyoDurchwahl.Equals(value, StringComparison.Ordinal) Then
                _vidyoDurchwahl = value
                NotifyPropertyChanged("VidyoDurchwahl")
            End If
        End Set
    End Property

    Private _addressNumber As String = String.Empty
    Public Property AdressNr() As String Implements IRABenutzer.AdressNr
        Get
            Return _addressNumber
        End Get
        Set(value As String)
            If Not _addressNumber.Equals(value, StringComparison.Ordinal) Then
                _addressNumber = value
                NotifyPropertyChanged("AdressNr")
            End If
        End Set
    End Property

#Region "Secumon Konten"
    ''' <summary>
    ''' Stored as text; ordinal change detection as elsewhere.
    ''' </summary>
    Private _secumonNr As String = String.Empty

    Public Property SecumonNr() As String Implements IRABenutzer.SecumonNr
        Get
            Return _secumonNr
        End Get
        Set(ByVal Value As String)
            If Not _secumonNr.Equals(Value, StringComparison.Ordinal) Then
                _secumonNr = Value
                NotifyPropertyChanged("SecumonNr")
            End If
        End Set
    End Property

    Private _secumonPath As String = String.Empty
    Public Property SecumonPath() As String Implements IRABenutzer.SecumonPath
        Get
            Return _secumonPath
        End Get
        Set(ByVal Value As String)
            If Not _secumonPath.Equals(Value, StringComparison.Ordinal) Then
                _secumonPath = Value
                NotifyPropertyChanged("SecumonPath")
            End If
        End Set
    End Property
#End Region

#Region "Cloud-Konten"
    Private _isCloudBox As Boolean = False

    ''' <summary>
    ''' Instance flag only; IsHauptbenutzer consults SystemInfo rather than this value.
    ''' </summary>
    Public Property IsCloudBox() As Boolean Implements IRABenutzer.IsCloudBox
        Get
            Return _isCloudBox
        End Get
        Set(ByVal value As Boolean)
            If Not _isCloudBox.Equals(value) Then
                _isCloudBox = value
                NotifyPropertyChanged("IsCloudBox")
            End If
        End Set
    End Property
#End Region

#Region "MobileBox-Kundennummer"
    Private _raoKdNr As String = String.Empty

    ''' <summary>
    ''' Holt oder Setzt die eindeutige Kundennummer eines Mitbenutzers innerhalb einer MobileBox.
    ''' </summary>
    ''' <value>
    ''' Die eindeutige Kundennummer eines Mitbenutzers innerhalb einer MobileBox.
    ''' </value>
    ''' <returns>
    ''' Die eindeutige Kundennummer eines Mitbenutzers innerhalb einer MobileBox.
    ''' </returns>
    ''' <remarks>
    ''' Die eindeutige Kundennummer eines Mitbenutzers ist jene Rechtsanwaltskundennummer, die aus der Rechtsanwaltskanzleikennung und 
    ''' der Benutzernummer eines Mitbenutzers gebildet wird. Jeder Mitbenutzer wird damit immer mit seiner Rechtsanwaltskundennummer 
    ''' identifiziert, wenn er sich gegen einen zentralen Server anmeldet.
    ''' Die zentralen Publish- und Subscriptionmechanismen stellen in ramain damit sicher, dass alle Mitbenutzer nur die für sie ggf. 
    ''' relevanten Objekte erhalten. Wenn etwa ein neuer Mitbenutzer in der RAZENTRAL angemeldet wird, so darf dieser nur die Objekte 
    ''' erhalten, welche für ihn, und nur für ihn, bestimmt sind. Entscheidend dabei ist der Schlüssel mit dem die ramain veröffentlichten 
    ''' Objekte versehen sein müssen. Dieser Schlüssel richtet sich nach der Rechtsanwaltskundennummer, welcher zum anmeldezeitpunkt
    ''' eines Mitbenutzers bestimmt wurde. Das macht die Rechtsanwaltskundennummer damit zur eindeutigen Kundennummer eines Mitbenutzers.
    ''' </remarks>
    Public Property RAOKdNr() As String Implements IRABenutzer.RAOKdNr
        Get
            ' An unset number is not cached, so every read generates a fresh one from the runtime
            ' until a value is assigned.
            If Not String.IsNullOrEmpty(_raoKdNr) Then Return _raoKdNr
            Return GetNewKdNr()
        End Get
        Set(ByVal Value As String)
            If Not _raoKdNr.Equals(Value, StringComparison.Ordinal) Then
                _raoKdNr = Value
                NotifyPropertyChanged("RAOKdNr")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has the runtime build a customer number from RADat(199), then formats the returned office
    ''' and user numbers as "office/user". The first two digits of a user number longer than two
    ''' digits are dropped: office 4711 with user 10023 gives "4711/023", and user 7 gives "4711/7".
    ''' </summary>
    Private Shared Function GetNewKdNr() As String
        Dim kanzleiNummer As Integer, userNumber As Integer
        Dim kdNrText As String = ""
        Dim kdNrSuffix As String = ""
        RARuntime.Instance.RAErzeuge_KdNr(RARuntime.Instance.RADat(199), kdNrText, kdNrSuffix, kanzleiNummer, userNumber)
        Return kanzleiNummer.ToString & "/" & If(userNumber.ToString.Length > 2, userNumber.ToString.Substring(2), userNumber.ToString)
    End Function
#End Region

#Region "RmoServiceSettings"
    ''' <summary>
    ''' Created with a reference to this object during field initialisation, before the constructor
    ''' attaches the PropertyChanged handler.
    ''' </summary>
    Public Property RmoServiceSettings As Model.RmoServiceSettings = New Model.RmoServiceSettings(Me) Implements IRABenutzer.RmoServiceSettings
#End Region

#Region "Rechtemanagement"
    ''' <summary>
    ''' A function right holds only when three tests pass. The program right must be contained in
    ''' the mask under PrivilegesKeyForRechte, and an entry must exist under the program value as
    ''' text. Every bit of funktionsRecht must also be set in that entry: entry 6 with
    ''' funktionsRecht 4 passes, while 5 fails because 6 And 5 is 4. Each outcome is logged.
    ''' </summary>
    Public Function HatFunktionsRechtI(ByVal programmRecht As Rechtvariable, funktionsRecht As Integer) As Boolean Implements IRABenutzer.HatFunktionsRechtI
        If Rechte.Count = 0 Then
            RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatFunktionsRechtI", {"False", "no rights"})
            Return False
        End If
        If Not Rechte.ContainsKey(PrivilegesKeyForRechte) Then
            RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatFunktionsRechtI", {"False", "no key RECHTE"})
            Return False
        End If

        Dim rights As Integer = Rechte.Item(PrivilegesKeyForRechte).Value
        Dim sProgramRecht As String = CInt(programmRecht).ToString
        Dim bSuccess As Boolean = CType(rights, Rechtvariable).Contains(programmRecht) AndAlso
                                      Rechte.ContainsKey(sProgramRecht) AndAlso
                                      (Rechte.Item(sProgramRecht).Value And funktionsRecht) = funktionsRecht

        RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatFunktionsRechtI",
                                                 {bSuccess.ToString, programmRecht.ToString & ", " & funktionsRecht.ToString})

        Return bSuccess
    End Function

    ''' <summary>
    ''' Checks only the program mask under PrivilegesKeyForRechte; an empty dictionary returns False
    ''' before any lookup, and the outcome is logged.
    ''' </summary>
    Public Function HatProgrammRechtI(ByVal programmRecht As Rechtvariable) As Boolean Implements IRABenutzer.HatProgrammRechtI
        If Rechte.Count = 0 Then
            RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatProgrammRechtI", {"False", "no rights"})
            Return False
        End If

        Dim rights As Integer = Rechte.Item(PrivilegesKeyForRechte).Value
        Dim bSuccess As Boolean = CType(rights, Rechtvariable).Contains(programmRecht)

        RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatProgrammRechtI",
                                                 {bSuccess.ToString, programmRecht.ToString})

        Return bSuccess
    End Function

    ''' <summary>
    ''' Same three-part test for the second rights set. The mask is under PrivilegesKeyForRechte2
    ''' and the per-program entry under "2_" plus the value, so program value 3 is looked up as
    ''' "2_3".
    ''' </summary>
    Public Function HatFunktionsRechtII(ByVal programmRecht As RARechteII, funktionsRecht As Integer) As Boolean Implements IRABenutzer.HatFunktionsRechtII
        If Rechte.Count = 0 Then
            RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatFunktionsRechtI", {"False", "no rights"})
            Return False
        End If
        If Not Rechte.ContainsKey(PrivilegesKeyForRechte2) Then
            RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatFunktionsRechtI", {"False", "no key RECHTEII"})
            Return False
        End If

        Dim rights As Integer = Rechte.Item(PrivilegesKeyForRechte2).Value
        Dim sProgramRecht As String = "2_" & CInt(programmRecht).ToString
        Dim bSuccess As Boolean = CType(rights, RARechteII).Contains(programmRecht) AndAlso
            Rechte.ContainsKey(sProgramRecht) AndAlso
            (Rechte.Item(sProgramRecht).Value And funktionsRecht) = funktionsRecht

        RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatFunktionsRechtI",
                                                 {bSuccess.ToString, programmRecht.ToString & ", " & funktionsRecht.ToString})

        Return bSuccess
    End Function

    ''' <summary>
    ''' Checks only whether the program right is contained in the second program mask; an empty
    ''' dictionary returns False first.
    ''' </summary>
    Public Function HatProgrammRechtII(ByVal programmRecht As RARechteII) As Boolean Implements IRABenutzer.HatProgrammRechtII
        If Rechte.Count = 0 Then
            RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatProgrammRechtII", {"False", "no rights"})
            Return False
        End If

        Dim rights As Integer = Rechte.Item(PrivilegesKeyForRechte2).Value
        Dim bSuccess As Boolean = CType(rights, RARechteII).Contains(programmRecht)

        RAclsPublic.Instance.TryMonitorInLogFile("RABenutzer.HatProgrammRechtII",
            {bSuccess.ToString, programmRecht.ToString})

        Return bSuccess
    End Function
#End Region

    ''' <summary>
    ''' Formats as number, colon, tab, SName and a trailing tab, e.g. "5: " + tab + "S05" + tab; an
    ''' unset or non-positive number yields an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IRABenutzer.ToString
        If _userNumber < 1 Then Return String.Empty
        Return _userNumber.ToString & ": " & vbTab & _sName & vbTab
    End Function
End Class
