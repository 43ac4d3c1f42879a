' Declares the member set of a user object: identity and contact strings, online and role flags,
' change tracking, machine data and four rights checks. It inherits IDisposable and
' INotifyPropertyChanged, so every implementation must provide Dispose and a PropertyChanged
' event.
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain

Namespace common.ramain
''' <summary>
''' Makes IsClipperOnline the default member; only its overload taking a path has a parameter, so
''' that is the one index-style access such as user(path) can reach.
''' </summary>
<Reflection.DefaultMember("IsClipperOnline")>
Public Interface IRABenutzer
    Inherits IDisposable, ComponentModel.INotifyPropertyChanged

    Property BenutzerKuerzel As String
    Property Notiz As String
    Property RAOKennung As String
    Property RAOC2COAR As String
    Property LastAktenNr As String
    ReadOnly Property BenutzerOnlineIcon As Drawing.Icon
    ReadOnly Property IsBenutzerOnline As Boolean
    ReadOnly Property IsClipperOnline As Boolean
    ReadOnly Property IsClipperOnline(path As String) As Boolean
    Property IsHauptbenutzer As Boolean
    Property IsMobilerBenutzer As Boolean
    ''' <summary>
    ''' Write-only: callers can set the flag, but no member of this interface reads it back.
    ''' </summary>
    WriteOnly Property IPPruefung As Boolean
    Property _Added As Boolean
    Property _Changed As Boolean
    Property ChangedAt As Date
    Property ChangedBy As Integer
    Property Durchwahl As String
    ''' <summary>
    ''' _Passwort and Passwort, like _OCP101PCP and _RAOC2COAR with their unprefixed twins, are
    ''' separate read-write members; nothing in the interface ties one to the other.
    ''' </summary>
    Property _Passwort As String
    Property Passwort As String
    Property Benutzernummer As Integer
    Property BenutzerPfad As String
    Property SName As String          'Urb2szv
    'compatibility Urwin2szv
    Property OKennung As String


    Property _OCP101PCP As String


    Property OCP101PCP As String
    Property _RAOC2COAR As String
    ReadOnly Property _KuerzelChanged As Boolean
    ReadOnly Property BenutzerInDatenPool As IDatenPoolInfo
    Property MachineName As String
    Property MachineIP As Net.IPAddress()
    Property BenutzerGUID As Guid
    Property bOfficeAAP As Boolean
    Property sRAEName As String
    Function HatFunktionsRechtI(ByVal programmRecht As common.contracts.Rechtvariable, ByVal funktionsRecht As Integer) As Boolean

    Function HatProgrammRechtI(ByVal programmRecht As common.contracts.Rechtvariable) As Boolean

    Function HatFunktionsRechtII(ByVal programmRecht As common.contracts.RARechteII, ByVal funktionsRecht As Integer) As Boolean

    Function HatProgrammRechtII(ByVal programmRecht As common.contracts.RARechteII) As Boolean
    Overloads Function ToString() As String

    Property Titel As String
    Property Vorname As String
    Property Nachname As String
    Property EName As String
    Property EMail As String
    Property Standort As String
    Property VidyoDurchwahl As String
    Property AdressNr As String
    Property SecumonNr As String
    Property SecumonPath As String
    Property IsCloudBox As Boolean
    Property RAOKdNr As String

    Property RmoServiceSettings() As Model.RmoServiceSettings
End Interface
End Namespace
