Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Namespace Locks
    ''' <summary>
    ''' Implementierung des ILock-Interfaces M/ Benutzung der Klasse .Net Mutex
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class FileLock
        Implements IDisposable, ILock

#Region "Statische Eigenschaften"

        ''' <summary>
        ''' Chosen once per process in the shared constructor, so every FileLock uses the same
        ''' implementation until the process ends.
        ''' </summary>
        Private Shared Factory As Func(Of String, ILock)

        ''' <summary>
        ''' A failure while reading Help.RALizenz is not rethrown. The fallback is EmptyLock, whose
        ''' Lock always succeeds, so there is then no exclusion at all.
        ''' </summary>
        Shared Sub New()

            Try
                With Help.RALizenz
                    ' Only an Anzahl of exactly 1 selects the named mutex. Any other value,
                    ' including 0, selects the lock file.
                    If .Anzahl.Equals(1) Then 'Anzahl=1 ==> globaler Mutex
                        Factory = AddressOf MutexLock.CreateInstance

                    Else 'ansonsten File mit Existenz der Datei als lock-Info
                        Factory = AddressOf RealFileLock.CreateInstance
                    End If
                End With

            Catch ex As Exception

                Factory = AddressOf EmptyLock.CreateInstance
            End Try
        End Sub


#End Region


#Region "Instanz-Eigenschaften"

        Dim _lock As ILock

        ''' <summary>
        ''' Konstruktor.
        ''' </summary>
        ''' <param name="sLockFileName">der Name der File</param>
        ''' <remarks>Beachten Sie, dass sich unter Umständen der effektive Name je nach Implementierung von ILock unterscheidet,</remarks>
        Public Sub New(ByVal sLockFileName As String)

            ' The name is passed through unchanged. MutexLock derives a mutex name from it, so the
            ' effective resource name depends on the implementation.
            _lock = Factory.Invoke(sLockFileName)

            ' Forwards the inner event with this wrapper as sender. The handler is removed again
            ' in Dispose.
            AddHandler _lock.WaitingForLock, AddressOf CancelEventHandler
        End Sub

        ''' <summary>
        ''' lock the server
        ''' </summary>
        ''' <returns>false if already locked</returns>
        ''' <remarks></remarks>
        Public Function Lock() As Boolean Implements ILock.Lock
            Return _lock.Lock()
        End Function

        ''' <summary>
        ''' lock the server
        ''' </summary>
        ''' <returns>false if already locked</returns>
        ''' <remarks></remarks>
        Public Function Lock(ByVal info As String) As Boolean Implements ILock.Lock
            Return _lock.Lock(info)
        End Function

        ''' <summary>
        ''' lock the server
        ''' </summary>
        ''' <param name="timeout_seconds">time in seconds once before giving up locking. if -1, the default timeout is used.</param>
        ''' <returns>false if already locked or timeout</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function Lock(ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            Return _lock.Lock(timeout_seconds)
        End Function

        ''' <summary>
        ''' lock the server
        ''' </summary>
        ''' <param name="timeout_seconds">time in seconds once before giving up locking. if -1, the default timeout is used.</param>
        ''' <returns>false if already locked or timeout</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
            Return _lock.Lock(info, timeout_seconds)
        End Function

        ''' <summary>
        ''' unlock the server
        ''' </summary>
        ''' <returns>false if already unlocked</returns>
        ''' <remarks></remarks>
        Public Function Unlock() As Boolean Implements ILock.Unlock
            Return _lock.Unlock()
        End Function

        Public ReadOnly Property LockInfo As String Implements ILock.LockInfo
            Get
                Return _lock.LockInfo
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.GetType.ToString &
                String.Format(" ({0})", _lock.ToString())
        End Function

        Public ReadOnly Property LockType As LockType Implements ILock.LockType
            Get
                Return _lock.LockType
            End Get
        End Property
#End Region

#Region "Events"

        Public Event WaitingForLock As CancelEventHandler Implements ILock.WaitingForLock

        ''' <summary>
        ''' The same CancelEventArgs object is passed on, so a Cancel set by a subscriber reaches
        ''' the inner lock's wait loop.
        ''' </summary>
        Private Sub CancelEventHandler(sender As Object, e As CancelEventArgs)
            RaiseEvent WaitingForLock(Me, e)
        End Sub

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If Not _lock Is Nothing Then
                        ' Unhook before disposing the inner lock, so its Unlock during Dispose
                        ' cannot raise events into this wrapper.
                        RemoveHandler _lock.WaitingForLock, AddressOf CancelEventHandler

                        _lock.Dispose()
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' So fügen Sie Code hinzu, der Dispose(disposing As Boolean) korrekt implementiert.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region


    End Class


End Namespace
