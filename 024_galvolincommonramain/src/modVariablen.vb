Imports System.Runtime.InteropServices
Imports galvolin.common.contracts

''' <summary>
''' The runtime's shared state: the parameters dat(n) of the pool and user files, the workstation's
''' and user's settings (mvar*), the customer's licence data (gl*) and the flags RARuntime sets at
''' start (p_*, Is*Intern), plus the Win32 functions the runtime declares once.
''' </summary>
Public Module modVariablen

#Region "Parameter"
    ''' <summary>The parameters 1 to 1000 (records of 20 characters in the files datum and &lt;n&gt;datum).</summary>
    Public dat(1000) As String

    ''' <summary>Parameters kept per user in &lt;n&gt;datum instead of the pool's datum: 116 holds the user's dictation sign.</summary>
    Private ReadOnly LocalUserParameters As Integer() = {116}

    Friend Function IsLocalUserParameter(parameterNumber As Integer) As Boolean
        Return Array.IndexOf(LocalUserParameters, parameterNumber) >= 0
    End Function
#End Region

#Region "Workstation and user"
    Public mvarsDatPath As String = String.Empty
    Public mvarsPoolPath As String = String.Empty
    Public mvarsExePath As String = String.Empty
    Public mvarsNetRAPath As String = String.Empty
    Public mvarlBenutzerNr As Integer
    Public mvarsName As String = String.Empty
    Public mvarsPasswort As String = String.Empty
    Public mvarsDiktatzeichen As String = String.Empty
    Public mvarsLastAkte As String = String.Empty
    Public mvarlRechte As Integer
    Public mvarlKonvertierung As Integer
    Public mvarlLizenz2001 As Integer
    Public mvarlStartLizenz As Integer
    Public mvarsLizenzstring_2001 As String = String.Empty
    Public mvarbBasis_Lizenz As Boolean
    Public mvarbDebugMessages As Boolean
    Public mvarbIsTerminalServer As Boolean
    Public mvarbStrongPassword As Boolean
    Public mvarsEuroZeichen As String = String.Empty
    Public mvarlAppearance As Integer
    Public mvarlHwnd32ra As Integer
    Public mvarsSQLServerName As String = String.Empty
    Public mvarsSQLServerIP As String = String.Empty
    Public mvarlSQLServerPort As Integer
    Public mvarsSQLComputerName As String = String.Empty
    Public mvarsSQLInstanceName As String = String.Empty
    Public mvarsSQLPoolName As String = String.Empty
    Public mvarsSQLServerBenutzer As String = String.Empty
    Public mvarsSQLServerPWD As String = String.Empty
    Public mvarlSQLAuthentifizierung As Integer
    Public mvarPlatz As RAclsPlatz
    Public mvarBenutzer As RAclsBenutzer
    ''' <summary>The main program and screen objects handed to RAclsRAKeys (late bound: EXEName, Path, hInstance).</summary>
    Public mvarMainApp As Object
    Public mvarScreen As Object
    Friend bReadPlatzBenutzerAusgefuehrt As Boolean
    Friend mbMachineInfoGelesen As Boolean
#End Region

#Region "Customer, paths and flags"
    Public glKundenNummer As Integer
    Public glKundenJahrgang As Integer
    Public glUserType As Integer
    Public lExistiertjahrgang As Integer
    Public gbUseRACrypto As Boolean
    Public gclsRACrypto As RAclsCrypto
    Public gsGlobalINIFileName As String = String.Empty
    Public gsLocalInstallDrive As String = String.Empty
    Public gsAppDataRAPath As String = String.Empty
    Public gsAppDataRABenutzerPath As String = String.Empty
    Public gsProjekte As String = String.Empty
    Public RaRuntimeGuid As Guid = Guid.Empty
    Public UseVPNWks As Boolean
    Public UseVPNWksDataPool As Boolean
    Public VPNWksLocalPath As String = String.Empty
    Public VPNWksLocalPoolPath As String = String.Empty
    Public IsMobileBoxIntern As Boolean
    Public IsMobileViewIntern As Boolean
    Public IsvVersionIntern As Boolean
    Public IsAdminWorkStationIntern As Boolean

    Public p_lChangeProperties As RAChangeProperties
    Public p_lRechteII As Integer
    Public p_lUIValue As RAUI
    Public p_bUserIsAdmin As Boolean
    Public p_bUseUNC As Boolean
    Public p_sPoolName As String = String.Empty
    Public p_sHelpPath As String = String.Empty
    Public p_bHelpPathRead As Boolean
    Public p_sNETProgramDir As String = String.Empty
    Public p_bNETProgramDirRead As Boolean
    Public p_sWPath As String = String.Empty
    Public p_bWPathGelesen As Boolean
    Public p_sWWSchnittstelle As String = String.Empty
    Public p_bWWSchnittstelleGelesen As Boolean
    Public p_POINT As POINTAPI
    Public p_lhCBTHook As Integer

    ''' <summary>Buffer of RAGetProfile's kernel32 call.</summary>
    Friend sGetProfileReturn As String = String.Empty

    ''' <summary>IniReader per upper-case file path, shared by RAGetProfile* (locked by IniReaderCacheLockObject).</summary>
    Friend ReadOnly IniReaderCache As New Dictionary(Of String, IniReader)

    ''' <summary>Keys of the program rights and the rights II in a user's Rechte.</summary>
    Friend Const PrivilegesKeyForRechte As String = "RECHTE"
    Friend Const PrivilegesKeyForRechte2 As String = "RECHTEII"

    ''' <summary>Shift masks of the VB6 key events (modRAKeys).</summary>
    Public Const vbCtrlMask As Short = 2
    Public Const vbAltMask As Short = 4

    Public Const GW_HWNDNEXT As Integer = 2
#End Region

#Region "Licence"
    ''' <summary>Whether an additional module is licensed: its bit in the module string (dat(231)).</summary>
    Friend Function bModul_ist_lizenziert_intern(sModule As String, iZusatzmodul As Integer) As Boolean
        Return TestBit(sModule, iZusatzmodul)
    End Function
#End Region

#Region "Win32"
    ''' <summary>user32's OemToCharA, which Mono lacks: the text up to its null as OEM (850) bytes, read as ANSI (1252).</summary>
    Public Function OemToChar(ByVal lpszSrc As String, ByRef lpszDst As String) As Integer
        lpszDst = Text.Encoding.GetEncoding(850).GetString(Text.Encoding.GetEncoding(1252).GetBytes(lpszSrc.Split(ChrW(0))(0)))
        Return 1
    End Function
    ''' <summary>user32's CharToOemA: the text up to its null as ANSI (1252) bytes, read as OEM (850).</summary>
    Public Function CharToOem(ByVal lpszSrc As String, ByRef lpszDst As String) As Integer
        lpszDst = Text.Encoding.GetEncoding(1252).GetString(Text.Encoding.GetEncoding(850).GetBytes(lpszSrc.Split(ChrW(0))(0)))
        Return 1
    End Function
    ''' <summary>kernel32's WritePrivateProfileStringA, which Mono lacks, through the runtime's IniReader: no key deletes the section, no value the key.</summary>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Using ini As New IniReader(lpFileName)
            Dim ok As Boolean = If(lpKeyName Is Nothing, ini.DeleteSection(lpApplicationName),
                                   If(lpString Is Nothing, ini.DeleteEntry(lpApplicationName, lpKeyName), ini.SetEntry(lpApplicationName, lpKeyName, lpString)))
            Return If(ok AndAlso ini.Save(), 1, 0)
        End Using
    End Function
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Public Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As IntPtr, ByVal lpFileName As String, ByVal nSize As Integer) As Integer
    Public Declare Function GetWindow Lib "user32" (ByVal hWnd As Integer, ByVal wCmd As Integer) As Integer
    Public Declare Function GetTopWindow Lib "user32" (ByVal hWnd As Integer) As Integer
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hWnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hWnd As Integer) As Integer
    Public Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hWnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer
    Public Declare Function SetWindowPos Lib "user32" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function GetWindowRect Lib "user32" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer
    Public Declare Function SetCursorPos Lib "user32" (ByVal x As Integer, ByVal y As Integer) As Integer
    Public Declare Function GetUserNameA Lib "advapi32" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    Public Declare Function GetComputerNameA Lib "kernel32" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    Public Declare Function GetDiskFreeSpace Lib "kernel32" Alias "GetDiskFreeSpaceA" (ByVal lpRootPathName As String, ByRef lpSectorsPerCluster As Integer, ByRef lpBytesPerSector As Integer, ByRef lpNumberOfFreeClusters As Integer, ByRef lpTotalNumberOfClusters As Integer) As Integer
    Public Declare Function GetDiskFreeSpaceEx Lib "kernel32" Alias "GetDiskFreeSpaceExA" (ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailable As Long, ByRef lpTotalNumberOfBytes As Long, ByRef lpTotalNumberOfFreeBytes As Long) As Boolean
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    ''' <summary>A value of an INI file, read through the runtime's IniReader.</summary>
    Friend Function GetPrivateProfileStringEx(section As String, key As String, defaultValue As String, fileName As String) As String
        Return New IniReader(fileName).Entry(section, key, defaultValue).Value
    End Function
#End Region

End Module
