' Provides an ILock that never blocks. Every Lock overload and Unlock return True without touching
' any resource, and LockInfo is always Nothing. LockType stays Unlocked because nothing changes
' its backing field. FileLock's shared constructor picks this CreateInstance as its factory when
' reading the license throws, so locking then succeeds for every caller.
Imports System.ComponentModel

Namespace Locks
    Partial Public Class FileLock
        Private Class EmptyLock
            Implements ILock

            Public Function Lock() As Boolean Implements ILock.Lock
                Return True
            End Function

            Public Function Lock(timeout_seconds As Integer) As Boolean Implements ILock.Lock
                Return True
            End Function

            Public Function Lock(info As String) As Boolean Implements ILock.Lock
                Return True
            End Function

            Public Function Lock(info As String, timeout_seconds As Integer) As Boolean Implements ILock.Lock
                Return True
            End Function

            Public ReadOnly Property LockInfo As String Implements ILock.LockInfo
                Get
                    Return Nothing
                End Get
            End Property

            Public Function Unlock() As Boolean Implements ILock.Unlock
                Return True
            End Function

            ' IDisposable
            Private disposedValue As Boolean ' so ermitteln Sie überflüssige Aufrufe
            ''' <summary>
            ''' Holds no resources, so disposing only sets the flag, and repeated calls do nothing
            ''' more.
            ''' </summary>
            Protected Overridable Sub Dispose(disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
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

            ''' <summary>
            ''' Never assigned after initialization, so a caller that checks for Self after a
            ''' successful Lock still sees Unlocked.
            ''' </summary>
            Dim _LockType As LockType = LockType.Unlocked

            ReadOnly Property LockType As LockType Implements ILock.LockType
                Get
                    Return _LockType
                End Get
            End Property

            ''' <summary>
            ''' Ignores the lock name and exists only to match the Func(Of String, ILock) factory
            ''' signature that FileLock stores.
            ''' </summary>
            Shared Function CreateInstance(sLockFileName As String) As ILock
                Return New EmptyLock()
            End Function
            Public Event WaitingForLock As CancelEventHandler Implements ILock.WaitingForLock

        End Class

    End Class
End Namespace
