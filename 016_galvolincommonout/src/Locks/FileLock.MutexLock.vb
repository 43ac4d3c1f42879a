Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports galvolin.common.ramain

Namespace Locks
    Partial Public Class FileLock

        ''' <summary>
        ''' Implementierung des ILock-Interfaces M/ Benutzung der Klasse .Net Mutex
        ''' </summary>
        ''' <remarks></remarks>
        Private Class MutexLock
            Implements ILock

            Dim _mutexName As String
            Dim _mutex As Threading.Mutex
            ''' <summary>
            ''' Konstruktor.
            ''' </summary>
            ''' <param name="sLockFileName">der Name der File, der abgebildet wird in den Namen des Mutexe, denn sie für den Lock verwendet. Sämtliche
            ''' Zeichen > 8 Bit werden entfernt.
            ''' Beachten Sie, dass sich unter Umständen der effektive Name je nach Implementierung von ILock unterscheidet,
            ''' wenn z.B. parallel auf verschiedenen Rechnern an verschiedenen Prozessorgruppen mittels See eine RALock abgearbeitet
            ''' wird. Es kann somit nicht darauf vertraut werden, dass der Name bereits die exakte Datei bezeichnet, sondern vielmehr
            ''' wird mit Hilfe des Sperrnamens ein ILock-resource ausgewählt</remarks>
            Public Sub New(ByVal sLockFileName As String)
                ' ToLower makes file names that differ only in case map to the same mutex. A name
                ' without a Global\ prefix lives in the current session's namespace.
                _mutexName = sLockFileName.RAReplace(New Char() {IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar, IO.Path.VolumeSeparatorChar}, "_") _
                    .ToLower()
                ' initiallyOwned False: creating or opening the named mutex does not acquire it.
                _mutex = New Mutex(False, _mutexName)
            End Sub

            ''' <summary>
            ''' lock the server
            ''' </summary>
            ''' <returns>false if already locked</returns>
            ''' <remarks></remarks>
            Public Function Lock() As Boolean Implements ILock.Lock
                ' A single attempt with no retry loop.
                Return Lock(0)
            End Function
            ''' <summary>
            ''' lock the server
            ''' </summary>
            ''' <param name="timeout_seconds">time in seconds once before giving up locking. if -1, the default timeout is used.</param>
            ''' <returns>false if already locked or timeout</returns>
            ''' <remarks>
            ''' </remarks>
            Public Function Lock(ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
                Dim result As Boolean = False
                Try
                    ' Without this check, the owning thread would acquire the mutex again. The
                    ' recursion count would then rise and need one more ReleaseMutex.
                    If Me.LockType = LockType.Self Then
                        Return True
                    End If

                    result = _mutex.WaitOne(timeout_seconds)
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    result = False
                End Try

                If result Then
                    _LockType = LockType.Self
                Else
                    _LockType = LockType.Foreign
                End If
                Return result
            End Function

            ''' <summary>
            ''' The info is ignored: a mutex carries no holder text, and LockInfo returns Nothing.
            ''' </summary>
            Function Lock(ByVal info As String) As Boolean Implements ILock.Lock
                Return Lock(0)
            End Function

            Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
                If Me.LockType = LockType.Self Then
                    Return True
                End If

                ' Waits 1 s, then up to timeout_seconds further 1 s waits, raising WaitingForLock
                ' after each failed one. E.g. 3 waits up to about 4 s. A value of 0 or less gives
                ' only the first 1 s wait.
                If Not _mutex.WaitOne(1000) Then
                    For _i As Integer = 1 To timeout_seconds
                        If _mutex.WaitOne(1000) Then
                            _LockType = LockType.Self
                            Return True
                        End If

                        ' A subscriber setting Cancel stops waiting, and Lock returns False.
                        If _WaitingForLock() Then
                            Exit For
                        End If
                    Next
                Else
                    _LockType = LockType.Self
                    Return True
                End If


                _LockType = LockType.Foreign
                Return False
            End Function

            ReadOnly Property LockInfo As String Implements ILock.LockInfo
                Get
                    Return Nothing
                End Get
            End Property

            Function Unlock() As Boolean Implements ILock.Unlock
                Dim bResult As Boolean = False
                Try
                    ' A mutex is owned by a thread: ReleaseMutex throws if the calling thread does
                    ' not own it, and that ends in False and Foreign.
                    _mutex.ReleaseMutex()
                    bResult = True
                Catch
                    bResult = False
                End Try

                If bResult Then
                    _LockType = LockType.Unlocked
                Else
                    _LockType = LockType.Foreign
                End If

                Return bResult
            End Function

            ' IDisposable
            Private disposedValue As Boolean ' so ermitteln Sie überflüssige Aufrufe
            Protected Overridable Sub Dispose(disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                        If Not _mutex Is Nothing Then
                            ' Unlock's result is ignored, so Dispose does not throw when the mutex
                            ' was not held.
                            Unlock()
                            _mutex = Nothing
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

            Dim _LockType As LockType = LockType.Unlocked

            ReadOnly Property LockType As LockType Implements ILock.LockType
                Get
                    Return _LockType
                End Get
            End Property

            Shared Function CreateInstance(sLockFileName As String) As ILock
                Return New MutexLock(sLockFileName)
            End Function
            Public Shadows Event WaitingForLock As CancelEventHandler Implements ILock.WaitingForLock

            Private Function _WaitingForLock() As Boolean
                Dim CancelEventArgs As New CancelEventArgs
                RaiseEvent WaitingForLock(Me, CancelEventArgs)
                Return CancelEventArgs.Cancel
            End Function
        End Class

    End Class

End Namespace
