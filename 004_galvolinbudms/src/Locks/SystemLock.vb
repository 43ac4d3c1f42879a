' Coordinates processes and workstations through lock files in a "locks" folder of the archive, or
' of the temp folder when no archive path is set. Each multi-instance holder opens its own file
' named after the process ID and a GUID. The single-instance holder opens the one ".single.lck"
' file and then waits until no other multi file is held. Files are opened with DeleteOnClose, so a
' lock ends when its stream is disposed. IsHeld tells a live lock from a left-over one by trying
' to delete the file.
Imports System.ComponentModel
Imports System.IO
Imports galvolin.bu.dms.General

Namespace Locks

    ''' <summary>
    ''' A lock between processes and workstations on lock files of the DMS archive. Many holders may
    ''' share the multi-instance lock (normal work); the single-instance lock (maintenance) is taken
    ''' alone and only when no one else holds the multi-instance lock. While it waits, the lock raises
    ''' WaitingForLock about every second; a handler may cancel the wait.
    ''' </summary>
    Public Class SystemLock
        Implements IDisposable

        Friend Shared _tracer As New CTraceNet("SystemLock")

        Private ReadOnly _name As String
        Private _singleStream As FileStream
        Private _multiStream As FileStream
        Private _multiFile As String

        Public Event WaitingForLock As CancelEventHandler

        Public Sub New(name As String)
            _name = name
        End Sub

        ''' <summary>
        ''' The folder is created on first use. Derived classes may point it elsewhere.
        ''' </summary>
        Protected Overridable ReadOnly Property LockDirectory As String
            Get
                Dim archiv = Main.Settings.sDMSArchivPath
                Dim dir = Path.Combine(If(String.IsNullOrEmpty(archiv), galvolin.bu.Tools.GetTempPath(), archiv), "locks")
                If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
                Return dir
            End Get
        End Property

        Private ReadOnly Property SingleFile As String
            Get
                Return Path.Combine(LockDirectory, _name & ".single.lck")
            End Get
        End Property

        Private Function OtherMultiFiles() As IEnumerable(Of String)
            Dim own = _multiFile
            ' The file pattern matches every holder's multi file, so this holder's own file is
            ' filtered out by its stored path.
            Return Directory.GetFiles(LockDirectory, _name & ".multi.*.lck").Where(
                Function(f) Not String.Equals(f, own, StringComparison.OrdinalIgnoreCase) AndAlso IsHeld(f))
        End Function

        ''' <summary>A lock file is held while its holder keeps it open; a left-over file is removed.</summary>
        Private Shared Function IsHeld(file As String) As Boolean
            ' The result is False only when the delete succeeds and the file is gone. An I/O or
            ' access error counts as held, so a left-over file that cannot be removed still
            ' blocks.
            Try
                IO.File.Delete(file)
                Return IO.File.Exists(file)
            Catch ex As IOException
                Return True
            Catch ex As UnauthorizedAccessException
                Return True
            End Try
        End Function

        Private Shared Function OpenExclusive(file As String) As FileStream
            Try
                ' The stream is opened with FileShare.Delete and DeleteOnClose, and its buffer
                ' size is 1.
                Return New FileStream(file, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Delete, 1, FileOptions.DeleteOnClose)
            Catch ex As IOException
                Return Nothing
            Catch ex As UnauthorizedAccessException
                Return Nothing
            End Try
        End Function

        ''' <summary>Waits up to timeoutMs for condition; False when the time is up or a handler cancels.</summary>
        Private Function WaitFor(condition As Func(Of Boolean), timeoutMs As Integer) As Boolean
            Dim sw = Stopwatch.StartNew
            Do
                ' The condition is tried before the clock is checked, so a timeout of 0 gives
                ' exactly one try and raises no WaitingForLock.
                If condition() Then Return True
                If sw.ElapsedMilliseconds >= timeoutMs Then Return False
                Dim e As New CancelEventArgs
                RaiseEvent WaitingForLock(Me, e)
                If e.Cancel Then Return False
                ' The pause is the remaining time clamped to 50 to 1000 ms. With timeoutMs 2500
                ' and 2000 ms elapsed it sleeps 500 ms; with 2480 elapsed it sleeps 50 ms.
                Threading.Thread.Sleep(CInt(Math.Min(1000, Math.Max(50, timeoutMs - sw.ElapsedMilliseconds))))
            Loop
        End Function

        Public Function SetMultiInstanceLock(Optional timeoutMs As Integer = 0) As Boolean
            If _multiStream IsNot Nothing Then Return True
            Return WaitFor(Function()
                               ' Another holder's single lock blocks new multi holders, but this
                               ' instance's own single lock does not.
                               If _singleStream Is Nothing AndAlso IsHeld(SingleFile) Then Return False
                               Dim file = Path.Combine(LockDirectory, $"{_name}.multi.{Process.GetCurrentProcess.Id}-{Guid.NewGuid:N}.lck")
                               _multiStream = OpenExclusive(file)
                               If _multiStream Is Nothing Then Return False
                               ' The path is stored only after the open succeeds, so a failed try
                               ' leaves no own file for OtherMultiFiles to skip.
                               _multiFile = file
                               Return True
                           End Function, timeoutMs)
        End Function

        Public Sub ReleaseMultiInstanceLock()
            If _multiStream IsNot Nothing Then _multiStream.Dispose()
            _multiStream = Nothing
            _multiFile = Nothing
        End Sub

        Public Function IsMultiInstanceLockSet() As Boolean
            Return _multiStream IsNot Nothing
        End Function

        Public Function SetSingleInstanceLock(Optional timeoutMs As Integer = 0) As Boolean
            If _singleStream Is Nothing Then
                ' In the first phase the single file is claimed, which stops new multi holders
                ' from joining. The phase is skipped when this instance already holds it.
                If Not WaitFor(Function()
                                   If IsHeld(SingleFile) Then Return False
                                   _singleStream = OpenExclusive(SingleFile)
                                   Return _singleStream IsNot Nothing
                               End Function, timeoutMs) Then Return False
            End If
            ' In the second phase the current multi holders are waited out with a fresh timeoutMs,
            ' so the whole call can take up to about twice the timeout.
            If WaitFor(Function() Not OtherMultiFiles().Any, timeoutMs) Then Return True
            ' Giving up releases the single file again, so a failed attempt does not keep others
            ' from taking the multi lock.
            ReleaseSingleInstanceLock()
            Return False
        End Function

        Public Sub ReleaseSingleInstanceLock()
            If _singleStream IsNot Nothing Then _singleStream.Dispose()
            _singleStream = Nothing
        End Sub

        ''' <summary>Takes the single-instance lock without waiting.</summary>
        Public Function Lock() As Boolean
            Return SetSingleInstanceLock(0)
        End Function

        Public ReadOnly Property LockType As Global.galvolin.common.out.Locks.LockType
            Get
                ' IsHeld may delete a left-over single file while the lock type is being read.
                If _singleStream IsNot Nothing Then Return Global.galvolin.common.out.Locks.LockType.Self
                If IsHeld(SingleFile) Then Return Global.galvolin.common.out.Locks.LockType.Foreign
                Return Global.galvolin.common.out.Locks.LockType.Unlocked
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The multi lock is released before the single lock.
            ReleaseMultiInstanceLock()
            ReleaseSingleInstanceLock()
        End Sub

    End Class

    ''' <summary>The system lock of the DMS archive.</summary>
    Public Class DMSSystemLock
        Inherits SystemLock

        ''' <summary>
        ''' Within a process, code that uses this property shares one lock object and therefore one
        ''' set of held streams.
        ''' </summary>
        Public Shared ReadOnly Property SharedInstance As New DMSSystemLock

        Public Sub New()
            ' The name gives the lock files DMSSystem.single.lck and DMSSystem.multi.*.lck.
            MyBase.New("DMSSystem")
        End Sub

    End Class

    ''' <summary>The lock file of a DMS document; it is held while its holder lives.</summary>
    Public Class ALiveFileLock
        Inherits Global.galvolin.common.out.Locks.FileLock

        Public Sub New(sLockFileName As String)
            MyBase.New(sLockFileName)
        End Sub

    End Class

End Namespace
