' Provides a named lock that callers take and release through the public FileLock2 class, while
' the mechanism behind it is chosen once by the shared constructor from the license count: a named
' mutex when the count is 1, an exclusively held lock file otherwise, and a lock that always
' succeeds if reading the license throws. Each FileLock2 instance builds its implementation
' through that shared factory and forwards every Lock, Unlock and property call to it. It also
' re-raises the implementation's WaitingForLock event, so callers can cancel a timed wait. Each
' implementation tracks its own state in a LockType value (Self, Foreign or Unlocked), and the
' file lock also caches the holder's info text that it reads back from the file.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Namespace Locks
Public Class FileLock2
    Implements IDisposable
    Implements ILock

#Region "Lizenz"

    ''' <summary>
    ''' Set on the first access to RALizenz, so that later accesses skip the RAbStartModul attempt
    ''' and only read the license.
    ''' </summary>
    Private Shared _RALizenzInitialized As Boolean = False

    Public Shared ReadOnly Property RALizenz() As LizenzTyp
        Get
            Dim hLizenz As LizenzTyp

            If Not _RALizenzInitialized Then
                ' hLizenz has not been assigned yet at this point, so this check reads the type's
                ' default value rather than the runtime's license. Any exception from the start
                ' call is swallowed, so the property still goes on to fetch
                ' RARuntime.Instance.RALizenz, which happens on every access.
                If hLizenz.Anzahl.Equals(0) Then
                    Try
                        RARuntime.Instance.RAbStartModul(0, 0)
                    Catch ex As Exception
                        ' Oh weh, nicht gut!
                    End Try
                End If
                _RALizenzInitialized = True
            End If
            ' lizenziere direkt
            hLizenz = RARuntime.Instance.RALizenz
            Return hLizenz
        End Get
    End Property

#End Region

#Region "Factory"

    Private Shared Factory As Func(Of String, ILock)
    ''' <summary>
    ''' Runs once, before the first use of FileLock2, so every instance shares the same
    ''' implementation. For example, Anzahl 1 selects MutexLock, while 0 or 5 select RealFileLock.
    ''' Any exception while reading RALizenz, including one from RARuntime.Instance, selects
    ''' EmptyLock instead.
    ''' </summary>
    Shared Sub New()

        Try
            Select Case RALizenz.Anzahl
                Case 1
                    Factory = AddressOf MutexLock.CreateInstance
                Case Else
                    Factory = AddressOf RealFileLock.CreateInstance
            End Select
        Catch ex As Exception
            Factory = AddressOf EmptyLock.CreateInstance
        End Try

    End Sub

    ''' <summary>
    ''' sLockFileName is the lock file path for RealFileLock and the source of the mutex name for
    ''' MutexLock; EmptyLock ignores it.
    ''' </summary>
    Public Sub New(ByVal sLockFileName As String)
        MyBase.New
        ' Send events to the locking class, if occuring.
        _lock = Factory(sLockFileName)

        ' The inner lock raises WaitingForLock during timed waits; CancelEventHandler relays it to
        ' this object's subscribers.
        AddHandler _lock.WaitingForLock, AddressOf CancelEventHandler

    End Sub

    ''' <summary>
    ''' All Lock overloads pass straight through, so what info and timeout mean depends on the
    ''' selected implementation; MutexLock, for instance, ignores info in the single-argument
    ''' overload.
    ''' </summary>
    Public Function Lock() As Boolean Implements ILock.Lock
        Return _lock.Lock()
    End Function


    Public Function Lock(ByVal info As String) As Boolean Implements ILock.Lock
        Return _lock.Lock(info)
    End Function

    Public Function Lock(ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
        Return _lock.Lock(timeout_seconds)
    End Function

    Public Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
        Return _lock.Lock(info, timeout_seconds)
    End Function

    Public Function Unlock() As Boolean Implements ILock.Unlock
        Return _lock.Unlock()
    End Function

    ReadOnly Property LockInfo As String Implements ILock.LockInfo
        Get
            Return _lock.LockInfo
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Appends the inner lock's text; the nested implementations do not override ToString, so
        ' this shows which implementation the factory picked, e.g. a name ending in "FileLock2
        ' (…FileLock2+MutexLock)".
        Return Me.GetType.ToString & String.Format(" ({0})", _lock.ToString())
    End Function

    ReadOnly Property LockType As LockType Implements ILock.LockType
        Get
            Return _lock.LockType
        End Get
    End Property

    Private _lock As ILock

#Region "IDisposable Support"

    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' Releases the resource if disposing.
    ''' </summary>
    ''' <param name="disposing">True if disposing managed ressources</param>
    Protected Overridable Sub Dispose(disposing As Boolean)

        ' The handler is detached before the inner lock is disposed, so this wrapper holds no
        ' subscription to it afterwards. Disposing the inner lock unlocks it: the file is closed
        ' and deleted, or the mutex is released.
        If (Not Me.disposedValue) Then
            If (disposing) Then
                If _lock IsNot Nothing Then
                    RemoveHandler _lock.WaitingForLock, AddressOf CancelEventHandler
                    _lock.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Any resources must be disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Event WaitingForLock As System.ComponentModel.CancelEventHandler Implements ILock.WaitingForLock
    ''' <summary>
    ''' Passes the same CancelEventArgs on, so a Cancel set by this object's subscribers is exactly
    ''' what the inner wait loop reads; only the sender is replaced by the wrapper.
    ''' </summary>
    Private Sub CancelEventHandler(sender As Object, e As System.ComponentModel.CancelEventArgs)
        RaiseEvent WaitingForLock(Me, e)
    End Sub

#End Region

#End Region

#Region "Interface"

    ''' <summary>
    ''' Contract shared by the three implementations. A Lock call returns True when this instance
    ''' already held the lock or has just obtained it; EmptyLock returns True unconditionally.
    ''' </summary>
    Friend Interface ILock
        Inherits IDisposable

        Event WaitingForLock As CancelEventHandler
        Function Lock() As Boolean
        Function Lock(ByVal info As String) As Boolean
        Function Lock(ByVal timeout_seconds As Integer) As Boolean
        Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean
        Function Unlock() As Boolean
        ReadOnly Property LockInfo As String
        ReadOnly Property LockType() As LockType
    End Interface

#End Region

#Region "Realfile locking"

    ''' <summary>
    ''' Exclusion comes from keeping the lock file open for writing with FileShare.Read. While it is
    ''' open, other processes can read the holder text but cannot delete or recreate the file.
    ''' </summary>
    Friend Class RealFileLock

        Implements ILock

        Private m_sFileName As String
        ''' <summary>
        ''' Assigned when Lock creates the file and cleared by Unlock; while it is set, further Lock
        ''' calls return True at once.
        ''' </summary>
        Private m_FileStream As FileStream

        Public Sub New(ByVal sLockFileName As String)
            MyBase.New()
            m_sFileName = sLockFileName
        End Sub

        Public Function Lock() As Boolean Implements ILock.Lock
            Dim aBenutzer As RAclsBenutzer = RARuntime.Instance.RABenutzer

            Dim bSuccess As Boolean = Lock(String.Format("Benutzer '{0} ({1})'", aBenutzer.sName, aBenutzer.lNummer.ToString))
            ' Lock(info) returns False from its exception handlers without touching _LockType, so
            ' this overload sets Foreign itself on every failure.
            If bSuccess Then
                _LockType = LockType.Self
            Else
                _LockType = LockType.Foreign
            End If
            Return bSuccess

        End Function

        Public Function Lock(ByVal info As String) As Boolean Implements ILock.Lock
            ' Try to lock the lock file. The LockInfo can be used for debugging
            ' purposes.

            Try
                If Not (String.IsNullOrEmpty(m_sFileName)) Then
                    Try
                        ' Re-entrant: a lock this instance already holds is reported as taken
                        ' without touching the file again.
                        If LockType = LockType.Self OrElse m_FileStream IsNot Nothing Then : _LockType = LockType.Self : Return True
                        Else
                            ' Deleting first removes a leftover file from a holder that no longer
                            ' has it open. File.Delete does nothing when the file is missing, and
                            ' throws IOException when another holder still has it open; that
                            ' exception is how contention is detected here.
                            System.IO.File.Delete(m_sFileName)
                        End If
                    Catch ioe As IOException
                        If Not ioe Is Nothing Then
                            Console.WriteLine(ioe.Message)
                        End If
                        If Not ioe Is Nothing Then
                            Console.WriteLine(ioe.GetType().ToString())
                        End If
                        Try
                            ' Reading LockInfo refreshes the cached holder text, so a caller can
                            ' show who holds the lock. Errors from this read are ignored because
                            ' the result is False either way.
                            Dim ukJunk = LockInfo

                        Catch

                        End Try
                        Return False
                    Catch ex9 As Exception
                        Return False
                    End Try

                End If

                ' The lock file's directory is created on demand so that the first lock on a fresh
                ' path can succeed.
                Dim sPathOnly As String = Path.GetDirectoryName(m_sFileName)
                If Not Directory.Exists(sPathOnly) Then
                    Directory.CreateDirectory(sPathOnly)
                End If

                ' FileMode.Create creates or truncates the file. If another process creates it
                ' between the delete above and this line, the constructor throws IOException,
                ' which the handler below turns into False.
                m_FileStream = New FileStream(m_sFileName, FileMode.Create, FileAccess.Write, FileShare.Read)

                ' The holder text is written as UTF-8 and flushed while the stream stays open, so
                ' LockInfo readers in other processes see it. A Nothing info makes GetBytes throw,
                ' which ends in the general handler with False.
                Dim byteStream As Byte() = System.Text.Encoding.UTF8.GetBytes(info)
                m_FileStream.Write(byteStream, 0, byteStream.Length)
                m_FileStream.Flush()

                Dim bSuccess As Boolean = m_FileStream IsNot Nothing
                If bSuccess Then : _LockType = LockType.Self
                Else : _LockType = LockType.Foreign
                End If
                Return bSuccess

            Catch exc As DirectoryNotFoundException
                ' DirectoryNotFoundException derives from IOException, so it is caught first and
                ' returns False without trying to read LockInfo.
                Return False
            Catch exc As IOException
                Try
                    Dim ukJunk = LockInfo
                Catch

                End Try
                Return False

            Catch ex As Exception

            End Try
            ' Reached only after the general handler has swallowed an exception.
            Return False
        End Function

        Public Function Lock(ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            Dim aBenutzer As RAclsBenutzer = RARuntime.Instance.RABenutzer

            Dim bSuccess As Boolean = Lock(String.Format("Benutzer '{0} ({1})'", aBenutzer.sName, aBenutzer.lNummer.ToString), timeout_seconds)
            If bSuccess Then
                _LockType = LockType.Self
            Else
                _LockType = LockType.Foreign
            End If
            Return bSuccess


        End Function

        ''' <summary>
        ''' One attempt is made first, then up to timeout_seconds more, each followed by a
        ''' one-second sleep and a WaitingForLock query. With timeout 3 and a holder that never
        ''' releases: 4 attempts, 3 events and about 3 seconds in total. Zero or a negative value
        ''' gives the single first attempt.
        ''' </summary>
        Public Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            Dim bSuccess As Boolean = False
            ' Iteration = Timeout
            bSuccess = Lock(info)

            If Not bSuccess Then

                Dim m_iterations As Integer = timeout_seconds

                For i = 1 To m_iterations

                    bSuccess = Lock(info)

                    ' Lock erfolgt
                    If bSuccess Then
                        Return True
                    End If
                    ' Waits one second, then asks the listeners whether to cancel
                    If _WaitingForLock(1000) Then
                        ' Abbruch 
                        Exit For
                    End If
                Next i
            End If
            Return bSuccess
        End Function

        ''' <summary>
        ''' Only the instance that opened the stream can unlock. Without a stream it returns False
        ''' and leaves LockType unchanged.
        ''' </summary>
        Public Function Unlock() As Boolean Implements ILock.Unlock
            ' Versuch überzähliges Lockobjekt zu entfernen
            Dim bSuccess As Boolean = False

            If Not (m_FileStream Is Nothing) Then

                Try
                    ' Close and dispose of the object 
                    m_FileStream.Close()
                    m_FileStream.Dispose()
                    m_FileStream = Nothing
                    ' Clearing the cache makes the next LockInfo read go back to the file.
                    _LockInfo = Nothing

                    If Not String.IsNullOrEmpty(m_sFileName) Then
                        If System.IO.File.Exists(m_sFileName) Then
                            Try
                                ' If the delete throws, False is returned before the state update
                                ' below, so LockType keeps its previous value even though the
                                ' stream is already closed.
                                System.IO.File.Delete(m_sFileName)
                            Catch ex As Exception
                                Return False
                            End Try
                        End If
                    End If
                    bSuccess = True
                Catch exc As Exception
                    ' Problem!
                    bSuccess = False

                End Try
            Else
                Return False
            End If

            ' Foreign here means closing the stream threw.
            If bSuccess Then : _LockType = LockType.Unlocked
            Else : _LockType = LockType.Foreign
            End If

            Return bSuccess

        End Function

        Private _LockInfo As String = Nothing
        Private _LockInfoTimeStamp As DateTime

        ReadOnly Property LockInfo() As String Implements ILock.LockInfo
            ' Reads the lock info from the lock object
            Get
                ' The file is re-read when there is no cached text or the cached text is at least
                ' one second old. For example, a read at 0 s loads the file, a read at 0.5 s
                ' returns the cached text, and a read at 1.2 s loads it again. FileShare.ReadWrite
                ' is needed because the holder keeps the file open for writing; File.Open throws
                ' when the file does not exist.
                If _LockInfo Is Nothing OrElse (DateTime.Now - _LockInfoTimeStamp).TotalMilliseconds >= 1000.0 Then
                    ' Der Aufruf der LockInfo verwendet im Moment des Zugriffs das File stream und liest
                    ' Calls to the 'Lock'-Function set the File_stream to a specific value

                    Using FileStream = File.Open(m_sFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Using reader As New StreamReader(FileStream)
                            _LockInfo = reader.ReadToEnd()
                            _LockInfoTimeStamp = DateTime.Now
                            Return _LockInfo
                        End Using
                    End Using

                End If
                Return _LockInfo
            End Get
        End Property

        ''' <summary>
        ''' Starts as Unlocked; only Lock and Unlock change it.
        ''' </summary>
        Private _LockType As LockType = LockType.Unlocked

        ReadOnly Property LockType As LockType Implements ILock.LockType
            Get
                Return _LockType

            End Get
        End Property

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' This code added by Visual Basic to correctly implement the disposable pattern.


        Protected Overrides Sub Finalize()
            ' Finalization runs the same Dispose(True) path, so an instance that was never
            ' disposed still passes through Unlock when it is collected.
            Dispose(True)
            MyBase.Finalize()
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' disposedValue limits Unlock to the first Dispose call.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Dispose call does nothing if we already released all resources.
                    Unlock()
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Shared Function CreateInstance(sLockFileName As String) As ILock
            Return New RealFileLock(sLockFileName)
        End Function

#End Region

#Region "waiting for a file"
        Public Event WaitingForLock As CancelEventHandler Implements ILock.WaitingForLock

        ''' <summary>
        ''' Sleeps first, then asks listeners whether to stop. With no subscribers Cancel stays
        ''' False, so the timed loop runs its full count.
        ''' </summary>
        Private Function _WaitingForLock(ByVal timeSliceInMilliseconds As Integer) As Boolean
            Thread.Sleep(timeSliceInMilliseconds)

            Dim args As New System.ComponentModel.CancelEventArgs()

            RaiseEvent WaitingForLock(Me, args)

            Return args.Cancel

        End Function
#End Region

    End Class
#End Region

#Region "Mutex Lock Class"
    ''' <summary>
    ''' Uses a named system mutex, so every process that opens the same name contends for it. Mutex
    ''' ownership belongs to a thread: Unlock must run on the thread that locked, otherwise
    ''' ReleaseMutex throws and Unlock returns False with LockType Foreign.
    ''' </summary>
    Private Class MutexLock

        Implements ILock

        Public Sub New(ByVal sLockFileName As String)

            ' The mutex name is derived from the path. Lowercasing makes paths that differ only in
            ' case share one mutex. The mutex is created unowned and is acquired only inside Lock.
            _mutexName = sLockFileName.RAReplace({IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar, IO.Path.VolumeSeparatorChar}, "_").ToLower
            _mutex = New System.Threading.Mutex(False, _mutexName)

        End Sub

        Public Function Lock() As Boolean Implements ILock.Lock
            ' A timeout of 0 makes this a single attempt that does not block.
            Return Lock(0)
        End Function

        Public Function Lock(ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            Dim bSuccess As Boolean = False
            Try
                ' Skipping a second WaitOne while already holding the mutex keeps the mutex's
                ' recursion count at one, so a single Unlock releases it.
                If LockType = LockType.Self Then Return True
                ' Any exception from WaitOne is turned into a failed attempt and LockType Foreign.
                bSuccess = _mutex.WaitOne(timeout_seconds) ' milliseconds Timeout
            Catch ex As Exception
                bSuccess = False
            End Try

            If bSuccess Then : _LockType = LockType.Self
            Else : _LockType = LockType.Foreign
            End If

            Return bSuccess
        End Function

        ReadOnly Property LockInfo As String Implements ILock.LockInfo
            Get
                ' A mutex carries no holder text, so no info is available.
                Return Nothing


            End Get
        End Property
        Public Function Lock(ByVal info As String) As Boolean Implements ILock.Lock
            ' info is ignored; this behaves exactly like Lock().
            Return Lock(0)
        End Function

        ''' <summary>
        ''' The first wait lasts one second. After that, up to timeout_seconds further one-second
        ''' waits follow, each failure followed by a WaitingForLock query. With timeout 2 the call
        ''' waits at most about 3 seconds; with zero or less, only the first second. WaitOne does
        ''' the waiting here, so there is no separate sleep.
        ''' </summary>
        Public Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            If LockType = LockType.Self Then Return True
            If Not _mutex.WaitOne(1000) Then
                For i = 1 To timeout_seconds
                    If _mutex.WaitOne(1000) Then : _LockType = LockType.Self : Return True
                    End If
                    If _WaitingForLock() Then : Exit For : End If
                Next
            Else
                _LockType = LockType.Self

                Return True
            End If
            _LockType = LockType.Foreign

            Return False
        End Function

        Public Function Unlock() As Boolean Implements ILock.Unlock
            Dim bSuccess As Boolean = False
            Try
                ' ReleaseMutex throws when the calling thread does not own the mutex, for example
                ' when Unlock is called without a preceding successful Lock.
                _mutex.ReleaseMutex()
                bSuccess = True
            Catch ex As Exception
                bSuccess = False
            End Try

            If bSuccess Then : _LockType = LockType.Unlocked
            Else : _LockType = LockType.Foreign
            End If

            Return bSuccess

        End Function

#Region "IDisposable Support"
        ' This code added by Visual Basic to correctly implement the disposable pattern.

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                ' Unlock is called even if the lock was never taken; it then simply returns False.
                ' Afterwards the reference is dropped.
                If disposing AndAlso Not _mutex Is Nothing Then
                    Unlock()

                    _mutex = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Dim _mutexName As String
        Dim _mutex As System.Threading.Mutex

        Dim _LockType As LockType = LockType.Unlocked

        ReadOnly Property LockType() As LockType Implements ILock.LockType
            Get
                Return _LockType
            End Get
        End Property

        ' To detect redundant calls
        Private disposedValue As Boolean
#Region "Befriend Factory"
        Public Shared Function CreateInstance(sLockFileName As String) As ILock
            Return New MutexLock(sLockFileName)
        End Function
#End Region


#Region "waiting"

        Public Event WaitingForLock As CancelEventHandler Implements ILock.WaitingForLock

        Private Function _WaitingForLock() As Boolean

            Dim args As New System.ComponentModel.CancelEventArgs()

            RaiseEvent WaitingForLock(Me, args)

            Return args.Cancel

        End Function

#End Region

    End Class
#End Region

#Region "EmptyLock"
    ''' <summary>
    ''' Fallback used when choosing the implementation failed. Every Lock and Unlock returns True
    ''' without excluding anyone, LockType stays Unlocked, LockInfo is Nothing and WaitingForLock is
    ''' never raised.
    ''' </summary>
    Private Class EmptyLock
        Implements ILock

        Public Function Lock() As Boolean Implements ILock.Lock
            Return True
        End Function

        Public Function Lock(ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            Return True

        End Function

        Public Function Lock(ByVal info As String) As Boolean Implements ILock.Lock
            Return True
        End Function

        Public Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            Return True
        End Function

        ReadOnly Property LockInfo As String Implements ILock.LockInfo
            Get
                Return Nothing
            End Get
        End Property

        Public Function Unlock() As Boolean Implements ILock.Unlock
            Return True
        End Function

#Region "IDisposable Overrides"
        ' To detect redundant calls
        Private disposedValue As Boolean
        ' This code added by Visual Basic to correctly implement the disposable pattern.

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' No managed state to release.
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
        Dim _LockType As LockType = LockType.Unlocked

        ReadOnly Property LockType() As LockType Implements ILock.LockType
            Get
                Return _LockType
            End Get
        End Property

        Public Event WaitingForLock As CancelEventHandler Implements ILock.WaitingForLock
#Region "Befriend Factory"
        Public Shared Function CreateInstance(sLockFileName As String) As ILock
            ' The lock name is ignored because this implementation holds no resource.
            Return New EmptyLock
        End Function
#End Region

    End Class


#End Region

End Class
End Namespace
