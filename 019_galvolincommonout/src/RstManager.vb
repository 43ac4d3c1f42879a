' Asks the Windows Restart Manager which processes hold a given file open. GetProcessesUsingFile
' starts a session, registers the single file, reads the affected processes into a fixed array of
' 100 entries and ends the session in Finally. The nested structures and enum mirror the native
' layouts that rstrtmgr.dll fills in.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Class RstManager
''' <summary>
''' Sequential layout with fixed-length inline strings makes each element match the native size;
''' each length is the native maximum plus one for the terminator.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
Private Structure RM_PROCESS_INFO
Public Process As RM_UNIQUE_PROCESS
<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=(CCH_RM_MAX_APP_NAME + 1))>
Public strAppName As String
<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=(CCH_RM_MAX_SVC_NAME + 1))>
Public strServiceShortName As String

Public ApplicationType As RM_APP_TYPE
Public AppStatus As UInt32
Public TSSessionId As UInt32
<MarshalAs(UnmanagedType.Bool)>
Public bRestartable As Boolean
End Structure

Private Structure RM_UNIQUE_PROCESS
Public dwProcessId As Int32
Public ProcessStartTime As System.Runtime.InteropServices.ComTypes.FILETIME
End Structure

Private Const RmRebootReasonNone As Integer = 0
Private Const CCH_RM_MAX_APP_NAME As Integer = 255
Private Const CCH_RM_MAX_SVC_NAME As Integer = 63

<DllImport("rstrtmgr.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
Private Shared Function RmRegisterResources(pSessionHandle As UInt32, nFiles As UInt32, rgsFilenames As String(), nApplications As UInt32, <[In]> rgApplications As RM_UNIQUE_PROCESS(), nServices As UInt32, rgsServiceNames As String()) As Integer
End Function

<DllImport("rstrtmgr.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
Private Shared Function RmStartSession(ByRef pSessionHandle As UInt32, dwSessionFlags As Int32, strSessionKey As String) As Integer
End Function

<DllImport("rstrtmgr.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
Private Shared Function RmEndSession(pSessionHandle As UInt32) As Int32
End Function

<DllImport("rstrtmgr.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
Private Shared Function RmGetList(dwSessionHandle As UInt32, ByRef pnProcInfoNeeded As UInt32, ByRef pnProcInfo As UInt32, <[In], Out> rgAffectedApps As RM_PROCESS_INFO(), ByRef lpdwRebootReasons As UInt32) As Integer
End Function

Private Enum RM_APP_TYPE
RmUnknownApp = 0
RmMainWindow = 1
RmOtherWindow = 2
RmService = 3
RmExplorer = 4
RmConsole = 5
RmCritical = 1000
End Enum

Public Shared Function GetProcessesUsingFile([file] As String) As IEnumerable(Of Process)
Dim handle As UInt32
Dim key As String = Guid.NewGuid().ToString()
Dim processes As List(Of Process) = New List(Of Process)

Dim res As Int32 = RmStartSession(handle, 0, key)

If res <> 0 Then
Throw New Exception("Could not begin restart session.")
End If

Try
Dim pnProcInfoNeeded As UInt32 = 0
' Capacity of the array passed in; RmGetList overwrites it with the number of entries it filled.
Dim pnProcInfo As UInt32 = 100
Dim lpdwRebootReasons As UInt32 = RmRebootReasonNone

Dim resources As String() = New String() {[file]}

Dim processInfo As RM_PROCESS_INFO() = New RM_PROCESS_INFO(pnProcInfo - 1) {}

res = RmRegisterResources(handle, CUInt(resources.Length), resources, 0, Nothing, 0, Nothing)

If res <> 0 Then
	Throw New Exception("Could not register resource.")
End If

' If more than 100 processes use the file, RmGetList returns non-zero, which ends in the
' Win32Exception below.
res = RmGetList(handle, pnProcInfoNeeded, pnProcInfo, processInfo, lpdwRebootReasons)

If res = 0 Then
	If pnProcInfo = 0 Then
		Return New Process(-1) {}
	Else
		' Unfilled slots keep id 0 and are dropped. The query is lazy, so GetProcessById runs when
		' the caller enumerates, after the session has ended, and throws if a process has exited
		' by then.
		Return processInfo.Where(Function(item) item.Process.dwProcessId <> 0).[Select](Function(item) Process.GetProcessById(item.Process.dwProcessId))
	End If
Else
	Throw New Win32Exception(Marshal.GetLastWin32Error())
End If
Finally
' Runs whenever a session was started, including when the code above throws.
RmEndSession(handle)
End Try
End Function
End Class
