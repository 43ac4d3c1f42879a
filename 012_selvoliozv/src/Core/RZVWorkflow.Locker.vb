' Implements advisory locks shared between processes through marker files in one directory: each
' lock is a file named from the lock string and this instance's random 32-hex key, with the user
' ID on its first line and free text on the second. TryLock writes that file, then lists the
' directory again and keeps the lock only if its own file is the sole live one; RemoveLock and
' Dispose delete it. While any lock is held, a timer refreshes the files' last access time every
' 20 s, and a file whose access time lags the clock by more than 60 s counts as abandoned and is
' queued for deletion. A clock offset, measured once at construction, aligns the local clock with
' the directory's timestamps. Option Compare Text makes the path comparison with <>
' case-insensitive.
Option Compare Text
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices
Imports talrevik.central.global.definitions
Imports Selvolio.Central.Core

Namespace Core
Friend Class LockerBase
    Implements IDisposable
    ''' <summary>
    ''' Thirty-two single-character wildcards for GetFiles, one per hex digit of a key formatted
    ''' with "N".
    ''' </summary>
    Private Const _allGuidWildcard As String = "????????????????????????????????"
    Private Const _extension As String = "lck"
    Private Const _groupLockString As String = "lockString"
    Private Const _groupKey As String = "key"
    ''' <summary>
    ''' Matches the key part of a lock file name, the same 32 hex digits that _key.ToString("N")
    ''' produces.
    ''' </summary>
    Private Const _keyPattern As String = "[0123456789abcdefABCDEF]{32}"


    Private _lockStringRegex As Regex
    Private _lockFileRegex As Regex
    Private _testFileRegex As Regex

    ''' <summary>
    ''' Writing and reading must use the same encoding, or the user ID on the first line would not
    ''' parse back.
    ''' </summary>
    Private ReadOnly _encoding As Text.Encoding = Text.Encoding.Unicode
    Private Const _maxRetry As Integer = 3
    ''' <summary>
    ''' The 20 s heartbeat leaves three refreshes inside each 60 s expiry window, so a live holder's
    ''' file stays under the limit even if one refresh fails.
    ''' </summary>
    Private Const _heartbeatInMilliSeconds As Long = 20000
    Private Const _expiratuionTimeInMilliSeconds As Long = 60000
    Private Const _sleepTimeForRetryInMilliSeconds As Integer = 10

    ''' <summary>
    ''' Offset in milliseconds added to DateTime.UtcNow before comparing with file timestamps; it
    ''' stays 0 if the test file cannot be created.
    ''' </summary>
    Private _timeDeltaInMs As Double = 0

    Private _lockDirectoryInfo As IO.DirectoryInfo
    Private _timer As System.Threading.Timer
    ''' <summary>
    ''' Guards _createdLockFiles and _filesToDelete, which the timer thread and callers' threads
    ''' both use.
    ''' </summary>
    Private _listLock As New Object
    ''' <summary>
    ''' Maps each lock string this instance holds to the full path of its own lock file; an entry is
    ''' what makes GetCurrentLockStatus report LockedByMe without touching the disk.
    ''' </summary>
    Private _createdLockFiles As New Dictionary(Of String, String)
    ''' <summary>
    ''' Paths of expired, failed or foreign files still to be removed; only the heartbeat and
    ''' Dispose actually delete them, failures staying in the list for the next pass.
    ''' </summary>
    Private _filesToDelete As New List(Of String)
    Private _logger As New Lazy(Of log4net.ILog)(Function() LibFactory.GetLogger())
    Private ReadOnly Property Logger As log4net.ILog
        Get
            Return _logger.Value
        End Get
    End Property

    ''' <summary>
    ''' Random per instance, so two lockers on the same lock string never write the same file name.
    ''' </summary>
    Private _key As Guid
    Private ReadOnly _userID As Integer
    Public ReadOnly Property UserID As Integer
        Get
            Return _userID
        End Get
    End Property

    Public Sub New(lockStringPattern As String, lockDirectory As String, userID As Integer)
        If lockDirectory Is Nothing Then Throw New ArgumentException(String.Format("{0} must noch be empty", NameOf(lockDirectory)))
        _key = Guid.NewGuid
        _userID = userID
        _lockDirectoryInfo = New IO.DirectoryInfo(lockDirectory)
        If Not _lockDirectoryInfo.Exists Then Throw New IO.DirectoryNotFoundException(String.Format("Directory {0} does not exist.", _lockDirectoryInfo.FullName))
        Init(lockStringPattern)
    End Sub


    ''' <summary>
    ''' The time delta must be measured before CollectExpiredFiles, since IsExpired reads it; the
    ''' timer is created last and stays dormant until the first successful lock calls StartTimer.
    ''' </summary>
    Private Sub Init(lockStringPattern As String)
        _lockStringRegex = New Regex(String.Format("^{0}$", lockStringPattern))
        ' Yields groups lockString and key for names like "<lockString>_<32 hex>.lck"; the lock
        ' string pattern is inserted as given, so it must be valid regex.
        Dim pattern As String = String.Format("^(?<{0}>{1})_(?<{2}>{3}).{4}$", _groupLockString, lockStringPattern, _groupKey, _keyPattern, _extension)
        _lockFileRegex = New Regex(pattern)
        _testFileRegex = New Regex(String.Format("^test_{0}.{1}", _keyPattern, _extension))

        DetermineTimeDelta()
        CollectExpiredFiles()
        InitTimer()
    End Sub

    ''' <summary>
    ''' Runs once at construction: it scans for abandoned lock files of any lock string matching the
    ''' pattern, plus abandoned test files, and only queues them; nothing is deleted until a
    ''' heartbeat or Dispose.
    ''' </summary>
    Private Sub CollectExpiredFiles()
        Dim pattern As String = String.Format("*_{0}.{1}", _allGuidWildcard, _extension)
        Dim lockFiles() As IO.FileInfo = _lockDirectoryInfo.GetFiles(pattern)
        Dim validLockFiles As IEnumerable(Of IO.FileInfo) = lockFiles.Where(Function(info) _lockFileRegex.IsMatch(info.Name))
        Dim expiredLockFileNames As List(Of String) = validLockFiles.Where(Function(info) IsExpired(info)).Select(Function(info) info.FullName).ToList()

        Dim validTestFiles As IEnumerable(Of IO.FileInfo) = lockFiles.Where(Function(info) _testFileRegex.IsMatch(info.Name))
        Dim expiredTestFileNames As List(Of String) = validTestFiles.Where(Function(info) IsExpired(info)).Select(Function(info) info.FullName).ToList()

        If expiredLockFileNames.Any Then
            SyncLock _listLock
                _filesToDelete.AddRange(expiredLockFileNames)
            End SyncLock
        End If
        If expiredTestFileNames.Any Then
            SyncLock _listLock
                _filesToDelete.AddRange(expiredTestFileNames)
            End SyncLock
        End If

    End Sub

    ''' <summary>
    ''' Measures how far the directory's clock is ahead of the local one: the local UTC time just
    ''' before creating a file is subtracted from the creation time the file system records.
    ''' Example: local time 10:00:00.000 and recorded creation 10:00:02.500 give a delta of 2500 ms,
    ''' added to every later local reading.
    ''' </summary>
    Private Sub DetermineTimeDelta()
        Dim tmpFilePath As String = IO.Path.Combine(_lockDirectoryInfo.FullName, String.Format("test_{0}.{1}", _key.ToString("N"), _extension))
        Dim dtBefore As DateTime = DateTime.UtcNow
        Try
            Using test As IO.FileStream = IO.File.Create(tmpFilePath)
            End Using
        Catch ex As Exception
            Logger.Error("Exception during creation of testFile", ex)
            Return
        End Try

        Try
            Dim testFileInfo As New IO.FileInfo(tmpFilePath)
            Dim dtAfter As DateTime = testFileInfo.CreationTimeUtc
            ' Rounded to whole milliseconds by CLng before being stored in the Double field.
            _timeDeltaInMs = CLng((dtAfter - dtBefore).TotalMilliseconds)
            Logger.Debug(String.Format("timeDelta: {0} ms", _timeDeltaInMs))
        Catch ex As Exception
            Logger.Error("Exception determining timeshift", ex)
        End Try

        If IO.File.Exists(tmpFilePath) Then
            Try
                IO.File.Delete(tmpFilePath)
            Catch ex As Exception
                Logger.Error("Exception deleting testFile", ex)
                ' The test file matches _testFileRegex, so if it cannot be removed now it is
                ' queued rather than left behind.
                SyncLock _listLock
                    _filesToDelete.Add(tmpFilePath)
                End SyncLock
            End Try
        End If

    End Sub

    Public Function TryLock(lockString As String, Optional info As String = "") As LockAttemptResult
        Logger.Debug(String.Format("{0}({1}, ""{2}"")", NameOf(TryLock), lockString, info))
        If lockString.IsNullOrWhiteSpace() Then Throw New ArgumentException(String.Format("{0} must not be empty", _groupLockString))
        ' The lock string becomes part of a file name, so characters the file system rejects are
        ' refused up front instead of failing in WriteAllText.
        If IO.Path.GetInvalidFileNameChars.Any(Function(c) lockString.Contains(c)) Then Throw New ArgumentException(String.Format("{0} contains invalid characters.", _groupLockString))
        If Not _lockStringRegex.IsMatch(lockString) Then Throw New ArgumentException(String.Format("{0} does not match initially provided pattern.", _groupLockString))
        Dim res As LockAttemptResult = TryLockInternal(lockString, info)
        Logger.Debug(String.Format("done {0}({1}, ""{2}""); result.State: {3}", NameOf(TryLock), lockString, info, res.State))
        Return res
    End Function

    Public Function RemoveLock(lockString As String) As OperationResult
        Logger.Debug(String.Format("{0}({1})", NameOf(RemoveLock), lockString))
        If lockString.IsNullOrWhiteSpace() Then Throw New ArgumentException(String.Format("{0} must not be empty", _groupLockString))

        Dim result As OperationResult = Nothing
        ' Starts at level 0; RemoveLockInternal counts retries upward from there.
        result = RemoveLockInternal(lockString, 0)
        SyncLock _listLock
            ' With no locks left there is nothing to refresh, so the heartbeat is paused until the
            ' next successful TryLock.
            If Not _createdLockFiles.Any Then
                StopTimer()
            End If
        End SyncLock

        Logger.Debug(String.Format("done  {0}({1}), resultState: {2}", NameOf(RemoveLock), lockString, result))
        Return result

    End Function

    Public Function GetLockStatus(lockString As String) As LockStatus
        Logger.Debug(String.Format("{0}({1})", NameOf(GetLockStatus), lockString))
        If lockString.IsNullOrWhiteSpace() Then Throw New ArgumentException(String.Format("{0} must not be empty", _groupLockString))
        Dim status As LockStatus = GetCurrentLockStatus(lockString)
        Logger.Debug(String.Format("done  {0}({1}), resultState: {2}", NameOf(GetLockStatus), lockString, status))
        Return status
    End Function

    ''' <summary>
    ''' Check, write, recheck: the own file is written, then all live files for the lock string are
    ''' listed again. If two processes write at the same moment, each sees two files, removes its
    ''' own and reports ConcurrentLock, so neither holds the lock.
    ''' </summary>
    Private Function TryLockInternal(lockString As String, info As String) As LockAttemptResult
        Dim attemptResult As LockAttemptResult
        Dim currentState As LockStatus = GetCurrentLockStatus(lockString)

        ' Another holder's user ID and info are passed through; the ID is 0 when the owner could
        ' not be identified.
        If currentState.State = LockStatus.LockState.LockedByOther Then
            attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.LockedByUser) _
                            With {.UserID = currentState.LockedBy, .Info = currentState.LockedInfo}
        ElseIf currentState.State = LockStatus.LockState.LockedByMe Then
            attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.LockedByMe)
        ElseIf currentState.State = LockStatus.LockState.Unlocked Then
            Dim tmpInfo As String = String.Format("{0}{1}{2}", Me.UserID, Environment.NewLine, info)
            Dim fileName As String = GetOwnLockFile(lockString)
            Dim lockFiles As String()
            Try
                IO.File.WriteAllText(fileName, tmpInfo, _encoding)
            Catch ex As Exception
                Logger.Error("Error creating lock file", ex)
                attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.WriteError)
                Return attemptResult
            End Try

            lockFiles = GetAllValidLockFiles(lockString)
            If lockFiles.Length = 1 Then
                ' Option Compare Text makes this path comparison case-insensitive.
                If lockFiles(0) <> fileName Then
                    Logger.Error("Unexpectedly, the own lock file is missing")
                    attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.WriteErrorWithoutException)
                Else
                    ' Registering the file before StartTimer ensures the first heartbeat already
                    ' refreshes it.
                    SyncLock _listLock
                        _createdLockFiles.Add(lockString, fileName)
                    End SyncLock
                    StartTimer()
                    attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.SuccessfullyLocked)
                End If
            ElseIf lockFiles.Length = 0 Then
                Logger.Error("Unexpectedly, the own lock file is missing")
                attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.WriteErrorWithoutException)
            Else
                Logger.Warn("More than one lockfiles after creation of own lockfile.")
                Try
                    ' Own file is removed so the competing holder may keep its lock; if deletion
                    ' fails, the file is queued and will also expire once no heartbeat touches it.
                    IO.File.Delete(fileName)
                Catch ex As Exception
                    Logger.Error("Exception deleting lockfile.", ex)
                    SyncLock _listLock
                        _filesToDelete.Add(fileName)
                    End SyncLock

                End Try
                attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.ConcurrentLock)
            End If
        Else
            Logger.Error("Error, determining the currentLockState")
            attemptResult = New LockAttemptResult(LockAttemptResult.LockResultState.ProgramError)
        End If
        Return attemptResult

    End Function

    ''' <summary>
    ''' Retries recursively with a 10 ms pause: levels 0, 1 and 2 retry and level 3 gives up, so at
    ''' most four delete attempts. On giving up, the path leaves _createdLockFiles, so it is no
    ''' longer refreshed and will expire for other processes, and it is queued for a later delete.
    ''' </summary>
    Private Function RemoveLockInternal(lockString As String, iterationLevel As Integer) As OperationResult
        Dim result As OperationResult = Nothing
        Dim needsRetry As Boolean = False

        SyncLock _listLock
            If _createdLockFiles.ContainsKey(lockString) Then
                Try
                    IO.File.Delete(_createdLockFiles(lockString))
                    result = New OperationResult(ResultState.OK, "")
                    _createdLockFiles.Remove(lockString)
                Catch ex As Exception
                    Logger.Error("Exception deleting lock file", ex)
                    If iterationLevel < _maxRetry Then
                        needsRetry = True
                    Else
                        result = New OperationResult(ResultState.ProgramError, "Sperrdatei konnte nicht entfernt werden.")
                        _filesToDelete.Add(_createdLockFiles(lockString))
                        _createdLockFiles.Remove(lockString)
                    End If
                End Try
            Else
                result = New OperationResult(ResultState.ProgramError, "Es wurde keine Sperrdatei erzeugt.")

            End If
        End SyncLock

        ' Sleeping happens outside the SyncLock so the heartbeat is not blocked during the pause.
        If needsRetry Then
            Threading.Thread.Sleep(_sleepTimeForRetryInMilliSeconds)
            result = RemoveLockInternal(lockString, iterationLevel + 1)
        End If
        Return result
    End Function

    Private Sub StartTimer()
        _timer.Change(_heartbeatInMilliSeconds, _heartbeatInMilliSeconds)
    End Sub

    Private Sub StopTimer()
        ' An infinite due time disables the timer; the period argument then has no effect.
        _timer.Change(Threading.Timeout.Infinite, _heartbeatInMilliSeconds)
    End Sub

    Private Sub InitTimer()
        ' This constructor creates the timer without a schedule; it first fires after StartTimer.
        _timer = New System.Threading.Timer(Sub(o) LockerHeartbeat())
    End Sub

    Private Sub LockerHeartbeat()
        TouchActiveFiles()
        DeleteExpiredFiles()
    End Sub

    Private Sub TouchActiveFiles()
        SyncLock _listLock
            For Each fileName As String In _createdLockFiles.Values
                ' Uses the same adjusted clock as IsExpired, so a file touched now has an age of
                ' about zero for every locker sharing the directory.
                Dim newDT As DateTime = DateTime.UtcNow.AddMilliseconds(_timeDeltaInMs)
                Try
                    IO.File.SetLastAccessTimeUtc(fileName, newDT)
                Catch ex As Exception
                    Logger.Error("Exception setting access time", ex)
                End Try
            Next

        End SyncLock

    End Sub

    Private Sub DeleteExpiredFiles()
        ' Paths are collected first and removed after the loop because the list cannot change
        ' during For Each; a path that fails to delete stays for the next heartbeat.
        Dim deletedFiles As New List(Of String)
        SyncLock _listLock
            For Each filePath As String In _filesToDelete
                Try
                    If IO.File.Exists(filePath) Then
                        IO.File.Delete(filePath)
                        deletedFiles.Add(filePath)
                    End If
                Catch ex As Exception
                    Logger.Error("Exception in deletion during TouchActiveFiles()", ex)
                End Try
            Next
            For Each filePath In deletedFiles
                _filesToDelete.Remove(filePath)
            Next
        End SyncLock

    End Sub


    ''' <summary>
    ''' Lists every file for this lock string regardless of key; expired ones are queued for
    ''' deletion and left out, so an abandoned lock no longer blocks TryLock.
    ''' </summary>
    Private Function GetAllValidLockFiles(lockString As String) As String()
        Dim pattern As String = String.Format("{0}_{1}.{2}", lockString, _allGuidWildcard, _extension)
        Dim allFiles() As IO.FileInfo = _lockDirectoryInfo.GetFiles(pattern)
        Dim needsDeletion As New List(Of String)
        Dim retValue As New List(Of String)
        For Each info As IO.FileInfo In allFiles
            If IsExpired(info) Then
                needsDeletion.Add(info.FullName)
            Else
                retValue.Add(info.FullName)
            End If
        Next

        SyncLock _listLock
            _filesToDelete.AddRange(needsDeletion)
        End SyncLock

        Return retValue.ToArray

    End Function

    ''' <summary>
    ''' Compares against the offset-corrected clock. Example: delta 2500 ms, local 10:01:00.000
    ''' becomes 10:01:02.500; a last access of 10:00:02.000 is 60.5 s old and therefore expired,
    ''' while exactly 60 s is still live.
    ''' </summary>
    Private Function IsExpired(info As IO.FileInfo) As Boolean
        Dim utcNow As DateTime = DateTime.UtcNow.AddMilliseconds(_timeDeltaInMs)
        Dim lastAccess As DateTime = info.LastAccessTimeUtc
        Dim dtDiff As TimeSpan = utcNow - info.LastAccessTimeUtc
        Return dtDiff.TotalMilliseconds > _expiratuionTimeInMilliSeconds
    End Function

    Private Function GetOwnLockFile(lockString As String) As String
        Dim fileName As String = String.Format("{0}_{1}.{2}", lockString, _key.ToString("N"), _extension)
        Return IO.Path.Combine(_lockDirectoryInfo.FullName, fileName)
    End Function


    ''' <summary>
    ''' Own locks are answered from memory. Otherwise up to three rounds, 10 ms apart: no live file
    ''' means unlocked, several live files mean locked by user 0, and one file is read for its
    ''' owner. An empty or unparsable first line, a file deleted in between, or a read error
    ''' triggers another round, so a file still being written is given time.
    ''' </summary>
    Private Function GetCurrentLockStatus(lockString As String) As LockStatus
        SyncLock _listLock
            If _createdLockFiles.ContainsKey(lockString) Then
                Return LockStatus.GetLockedByMe
            End If
        End SyncLock


        For i As Integer = 1 To _maxRetry
            If i > 1 Then
                Threading.Thread.Sleep(_sleepTimeForRetryInMilliSeconds)
            End If
            Dim lockFiles() As String = GetAllValidLockFiles(lockString)
            If lockFiles.Length = 0 Then
                Return LockStatus.GetUnlockedState
            ElseIf lockFiles.Length = 1 Then
                Try
                    Dim fileContent() As String = IO.File.ReadAllLines(lockFiles(0), _encoding)
                    If fileContent.Length >= 1 Then
                        Dim lockedBy As Integer = 0
                        If Integer.TryParse(fileContent(0), lockedBy) Then
                            Dim msg As String = If(fileContent.Length > 1, fileContent(1), "")
                            Return LockStatus.GetLockedState(lockedBy, msg)
                        End If
                    End If
                Catch ex As IO.FileNotFoundException
                    '  try again...
                Catch ex As IO.IOException
                    Logger.Error("IOException reading lockfile content.", ex)
                Catch ex As Exception
                    Logger.Error("Exception reading lockfile content.", ex)
                End Try
            Else
                Return LockStatus.GetLockedState(0)
            End If
        Next
        ' After three unreadable rounds, the lock is treated as held by an unknown user 0 rather
        ' than free.
        Return LockStatus.GetLockedState(0)
    End Function

    Private _disposeLock As New Object
    Private _disposeStarted As Boolean = False

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)

        ' Only the first call proceeds; concurrent or repeated Dispose calls return immediately.
        SyncLock _disposeLock
            If _disposeStarted Then
                Exit Sub
            Else
                _disposeStarted = True
            End If
        End SyncLock

        ' Stopping the timer before deleting keeps new heartbeats from refreshing files that are
        ' about to be deleted.
        If _timer IsNot Nothing Then
            StopTimer()
            _timer.Dispose()
        End If

        SyncLock _listLock
            For Each filePath As String In _createdLockFiles.Values
                Try
                    IO.File.Delete(filePath)
                Catch ex As Exception
                    Logger.Error("Exception in deletion during dispose", ex)
                End Try
            Next

            For Each filePath In _filesToDelete
                Try
                    IO.File.Delete(filePath)
                Catch ex As Exception
                    Logger.Error("Exception in deletion during dispose", ex)
                End Try
            Next
        End SyncLock

    End Sub

End Class

''' <summary>
''' Outcome of TryLock; UserID and Info are filled only for LockedByUser, where they describe the
''' other holder.
''' </summary>
Friend Class LockAttemptResult


    Public Property State As LockResultState
    Public Property UserID As Integer?
    Public Property Info As String
    Sub New(ByVal state As LockResultState)
        Me.State = state
    End Sub

    Public Enum LockResultState
        None
        SuccessfullyLocked
        LockedByUser
        LockedByMe
        LockedByUnknown
        ProgramError
        WriteError
        WriteErrorWithoutException
        ConcurrentLock
    End Enum
End Class

''' <summary>
''' Immutable result of a lock query, built only through the shared factories; LockedBy is Nothing
''' for Unlocked and LockedByMe.
''' </summary>
Public Class LockStatus
    Private _state As LockState
    Private _lockedBy As Integer?
    Private ReadOnly Property _lockedInfo As String

    Public ReadOnly Property State As LockState
        Get
            Return _state
        End Get
    End Property

    Public ReadOnly Property LockedBy As Integer?
        Get
            Return _lockedBy
        End Get
    End Property

    Public ReadOnly Property LockedInfo As String
        Get
            Return _lockedInfo
        End Get
    End Property

    Private Sub New(ByVal state As LockState, ByVal userID As Integer?, ByVal info As String)
        _state = state
        _lockedBy = userID
        _lockedInfo = info
    End Sub

    Public Shared Function GetUnlockedState() As LockStatus
        Return New LockStatus(LockState.Unlocked, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Also used with userID 0 when the owner is unknown, because several files exist or none could
    ''' be read.
    ''' </summary>
    Public Shared Function GetLockedState(ByVal userID As Integer, Optional ByVal info As String = "") As LockStatus
        Return New LockStatus(LockState.LockedByOther, userID, info)
    End Function
    Public Shared Function GetLockedByMe() As LockStatus
        Return New LockStatus(LockState.LockedByMe, Nothing, Nothing)
    End Function

    Public Enum LockState
        None
        Unlocked
        LockedByMe
        LockedByOther
    End Enum

End Class


End Namespace
