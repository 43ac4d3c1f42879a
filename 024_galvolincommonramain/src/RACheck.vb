' Counts the users currently active for one application type by probing per-user lock files in the
' data directory. GetActiveUsers picks a file-name infix from the requested type and lists the
' matching lock files. It then tries to delete each one: a file that gets deleted is not counted,
' while a failed delete, or a file that survives and whose pool file matches the pool path, marks
' that user as active. A CheckProgress event is raised after each file, and the result is the
' distinct user numbers parsed from the file names.
Imports System.ComponentModel.Composition
Imports System.IO
Imports System.Security.Permissions
Imports galvolin.common.common.rapublic
Imports galvolin.common.common.stringhandling
Imports galvolin.common.common.rapath

Public Class RACheck
    Implements IDisposable

    ''' <summary>
    ''' Each lock file name is this prefix followed by one of the four infixes below; together they
    ''' form the search pattern, for example "ra" + "wm" + "*.l0*".
    ''' </summary>
    Private Const LockFilePrefix As String = "ra"
    Private Const LockFileInfixSelvolio As String = "wm"
    Private Const LockFileInfixWordInterface As String = "ww"
    Private Const LockFileInfixDragonDictate As String = "dd"
    Private Const LockFileInfixDictanet As String = "dn"

#Region "IDisposable Support"
    Friend disposedValue As Boolean = False
    ''' <summary>
    ''' Only sets the disposed flag; no resources are released.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Raised once per lock file with a percentage from 0 to 100.
    ''' </summary>
    Public Event CheckProgress(sender As Object, e As CheckProgressEventArgs)

    ''' <summary>
    ''' Returns the distinct user numbers, not a count; callers take the array length. Unknown types
    ''' fall back to the same infix as eAUTypeRA.
    ''' </summary>
    Public Function GetActiveUsers(Optional activeType As ActiveUserType = ActiveUserType.eAUTypeRA, Optional checkPool As Boolean = False) As Integer()
        RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {"IN",
                                                                                       $"type={activeType.ToString}, checkPool={checkPool.ToString}"})
        Dim lockFile As String
        Select Case activeType
            Case ActiveUserType.eAUTypeRA
                lockFile = LockFileInfixSelvolio
            Case ActiveUserType.eAUTypeDNT
                lockFile = LockFileInfixDictanet
            Case ActiveUserType.eAUTypeWW
                lockFile = LockFileInfixWordInterface
            Case ActiveUserType.eAUTypeDD
                lockFile = LockFileInfixDragonDictate
            Case Else
                lockFile = LockFileInfixSelvolio
        End Select
        Dim _activeUsers As New List(Of FileInfo)
        Dim pla = RARuntime.Instance.RAPlatz
        ' The pool check only runs when the data path and the pool path differ, ignoring case.
        checkPool = checkPool AndAlso
                    Not pla.sDatPath.Equals(pla.sPoolPath, StringComparison.OrdinalIgnoreCase)
        RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {$"pattern='{LockFilePrefix}{lockFile}*.l0*'"})
        Dim _files As FileInfo() = New DirectoryInfo(pla.sDatPath).GetFiles($"{LockFilePrefix}{lockFile}*.l0*")
        Dim idx As Integer
        For Each _file As FileInfo In _files
            idx += 1
            Try
                RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {$"file='{_file.FullName}'"})
                ' A delete that works means nobody holds the file, so that user is not counted. A
                ' file that is still present afterwards is examined further.
                If _file.Exists Then
                    _file.Delete()
                    Dim checkFile As New FileInfo(_file.FullName)
                    If checkFile.Exists Then
                        RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {$"file='{checkFile.FullName}' still exists"})
                        ' The pool file is named after the user number followed by "pool". Its
                        ' content must match the end of the pool path: pool "Pool1" matches pool
                        ' path "D:\Daten\Pool1". Without a pool check, a lock file that survives
                        ' is not counted.
                        Dim poolFileName As String = Path.Combine(pla.sDatPath, $"{GetUserNumberFromFileInfo(_file)}pool")
                        Dim poolFile As New FileInfo(poolFileName)
                        If checkPool AndAlso poolFile.Exists Then
                            Dim pool As String = File.ReadAllText(poolFile.FullName)
                            RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {$"pool='{pool}'"})
                            If pla.sPoolPath.RARight(pool.Length).Equals(pool, StringComparison.OrdinalIgnoreCase) AndAlso
                               Not _activeUsers.Contains(_file) Then
                                _activeUsers.Add(_file)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {"ERR", ex.Message})
                If Not _activeUsers.Contains(_file) Then
                    _activeUsers.Add(_file)
                End If
            End Try
            ' The floating-point percentage is rounded by Convert.ToInt32: with 3 files this gives
            ' 33, 67 and 100. With no files the loop never runs, so there is no division by zero.
            RaiseEvent CheckProgress(Me, New CheckProgressEventArgs(Convert.ToInt32(100 * idx / _files.Length)))
        Next
        RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {$"count={_activeUsers.Count}"})
        ' Several lock files of the same user collapse to one entry.
        Dim counts = _activeUsers.Select(Function(user) GetUserNumberFromFileInfo(user)).Distinct().ToArray()
        RAclsPublic.Instance.TryMonitorInLogFile("RACheck.GetActiveUsers", New String() {$"OUT", $"{counts.Count}"})
        Return counts
    End Function

    Private Shared Function GetUserNumberFromFileInfo(fileInfo As FileSystemInfo) As Integer
        ' Val reads only a leading number from the three characters RAMid returns and gives 0 when
        ' there is none.
        Return Convert.ToInt32(Val(fileInfo.Name.RAMid(4, 3)))
    End Function
End Class
