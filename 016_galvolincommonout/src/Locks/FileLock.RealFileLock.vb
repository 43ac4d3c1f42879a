' Implements ILock with a lock file whose open handle is the lock. Lock(info) deletes any leftover
' file, then creates it, writes the info as UTF-8 and keeps the stream open with read-only
' sharing, so another instance's delete or create fails with an IOException and reports False. The
' parameterless and timeout-only overloads build the info from the current RARuntime user, and the
' timeout overload retries Lock(info) once per second, raising WaitingForLock between attempts.
' Unlock closes the stream and deletes the file, and Dispose and the finalizer both go through
' Unlock.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace Locks
    Partial Public Class FileLock

        ''' <summary>
        ''' Implementierung des ILock-Interfaces als richtige File-Lock
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class RealFileLock
            Implements ILock

            ''' <summary>
            ''' Path of the lock file. A null or empty name skips the reentrancy check and the
            ''' delete in Lock(info), then ends in its general catch, which returns False.
            ''' </summary>
            Dim m_sFileName As String
            ''' <summary>
            ''' Non-Nothing only while this instance holds the lock. Lock(info) treats it as proof
            ''' of ownership, and Unlock does nothing without it.
            ''' </summary>
            Dim m_FileStream As System.IO.FileStream
            ''' <summary>
            ''' Konstruktor.
            ''' </summary>
            ''' <param name="sLockFileName">der Name der File</param>
            ''' <remarks>Beachten Sie, dass sich unter Umständen der effektive Name je nach Implementierung von ILock unterscheidet,
            ''' wenn z.B. parallel auf verschiedenen Rechnern an verschiedenen Prozessorgruppen mittels See eine RALock abgearbeitet
            ''' wird. Es kann somit nicht darauf vertraut werden, dass der Name bereits die exakte Datei bezeichnet, sondern vielmehr
            ''' wird mit Hilfe des Sperrnamens ein ILock-resource ausgewählt</remarks>
            Public Sub New(ByVal sLockFileName As String)
                m_sFileName = sLockFileName
            End Sub

            ''' <summary>
            ''' lock the server
            ''' </summary>
            ''' <returns>false if already locked</returns>
            ''' <remarks></remarks>
            Public Function Lock() As Boolean Implements ILock.Lock
                ' Identifies the current user by name and number, e.g. Benutzer 'X (42)', so a
                ' blocked caller can trace who holds the file.
                With RARuntime.Instance.RABenutzer
                    Dim lockinfo = String.Format("Benutzer '{0} ({1})'", .sName, .lNummer.ToString())
                    Dim result As Boolean = Lock(lockinfo)

                    ' Lock(info) has already set _LockType the same way, and this keeps LockType
                    ' in step with the returned result.
                    If result Then
                        _LockType = LockType.Self
                        Return result
                    Else

                        _LockType = LockType.Foreign
                        Return result
                    End If
                End With
            End Function

            ''' <summary>
            ''' lock the server
            ''' </summary>
            ''' <returns>false if already locked</returns>
            ''' <remarks></remarks>
            Public Function Lock(ByVal info As String) As Boolean Implements ILock.Lock
                Try
                    If Not String.IsNullOrEmpty(m_sFileName) Then
                        Try
                            ' Reentrant: a second Lock on the same instance returns True without
                            ' rewriting the file, so the stored info stays that of the first call.
                            If Me.LockType = LockType.Self OrElse Not m_FileStream Is Nothing Then
                                _LockType = LockType.Self
                                Return True
                            Else
                                ' Succeeds if the file is absent or was left by a holder that no
                                ' longer has it open. While another stream keeps it open without
                                ' delete sharing, this throws IOException, which is how an
                                ' existing lock is detected.
                                IO.File.Delete(m_sFileName)
                            End If
                        Catch ioe As IOException

                            If Not ioe Is Nothing Then Console.WriteLine(ioe.Message)
                            If Not ioe Is Nothing Then Console.WriteLine(ioe.GetType.ToString)

                            ' Reading LockInfo can itself throw, e.g. if the file vanished
                            ' meanwhile, so the trace falls back to a placeholder text.
                            Dim strLockInfo As String = Nothing
                            Try
                                strLockInfo = LockInfo
                            Catch ex As Exception
                                strLockInfo = "<Unbekannt>"
                            End Try

                            clsDebug.Trace(XPtraceSysDebug.TRACERROR, "Lock", String.Format("Die Sperrdatei {0} ist durch {2} gesperrt worden und kann nicht gelöscht werden: {1}",
                                          m_sFileName, ioe.Message, strLockInfo))

                            ' Held by someone else, so this reports failure and leaves LockType at
                            ' its previous value.
                            Return False
                        Catch ex As Exception

                            Helper.ErrorMessage(ex, True)
                            Return False
                        End Try
                    End If

                    ' Creates a missing parent folder so the first locker on a fresh path can
                    ' create the file.
                    Dim basedir As String = IO.Path.GetDirectoryName(m_sFileName)
                    If Not IO.Directory.Exists(basedir) Then IO.Directory.CreateDirectory(basedir)

                    ' FileMode.Create truncates old content. FileShare.Read lets others read the
                    ' info through LockInfo but blocks their writes and deletes for as long as
                    ' this stream stays open.
                    m_FileStream = New IO.FileStream(m_sFileName, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Read)
                    Dim info__1 As Byte() = System.Text.Encoding.UTF8.GetBytes(info)
                    m_FileStream.Write(info__1, 0, info__1.Length)
                    ' Flushing makes the info visible to a reader even though the stream stays
                    ' open.
                    m_FileStream.Flush()
                    ' Reaching this line means the stream exists, so locked is True here; failures
                    ' arrive in the catch blocks instead.
                    Dim locked As Boolean = Not m_FileStream Is Nothing
                    If locked Then
                        _LockType = LockType.Self
                    Else
                        _LockType = LockType.Foreign
                    End If
                    Return locked
                Catch DirNotFound As System.IO.DirectoryNotFoundException
                    Helper.ErrorMessage(DirNotFound, True)
                    Return False
                Catch ex As System.IO.IOException
                    Dim strLockInfo As String = Nothing
                    Try
                        strLockInfo = LockInfo
                    Catch exlocklocklock As Exception
                        strLockInfo = "<Unbekannt>"
                    End Try

                    clsDebug.Trace(XPtraceSysDebug.TRACERROR, "Lock",
                                  String.Format("Die Sperrdatei {0} wurde bereits durch {2} gesperrt und kann daher duch {3} nicht gepsperrt werden: {1}",
                                                m_sFileName, ex.Message, strLockInfo, info))

                    Return False
                Catch ex As Exception

                    Helper.ErrorMessage(ex, True)
                End Try

                ' Reached only after the general catch, so unexpected errors count as not locked.
                Return False
            End Function

            ''' <summary>
            ''' lock the server
            ''' </summary>
            ''' <param name="timeout_seconds">time in seconds once before giving up locking. if -1, the default timeout is used.</param>
            ''' <returns>false if already locked or timeout</returns>
            ''' <remarks>
            ''' </remarks>
            Public Function Lock(ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
                With RARuntime.Instance.RABenutzer
                    Dim lockinfo = String.Format("Benutzer '{0} ({1})'", .sName, .lNummer.ToString())
                    Dim result As Boolean = Lock(lockinfo, timeout_seconds)

                    If result Then
                        _LockType = LockType.Self
                        Return result
                    Else
                        _LockType = LockType.Foreign
                        Return result
                    End If
                End With
            End Function
            ''' <summary>
            ''' lock the server
            ''' </summary>
            ''' <param name="timeout_seconds">time in seconds once before giving up locking. if -1, the default timeout is used.</param>
            ''' <returns>false if already locked or timeout</returns>
            ''' <remarks>
            ''' </remarks>
            Public Function Lock(ByVal info As String, ByVal timeout_seconds As Integer) As Boolean Implements ILock.Lock
                ' Makes one immediate attempt, then up to timeout_seconds more, each failed one
                ' followed by a one-second sleep and the WaitingForLock event. For example,
                ' timeout_seconds = 3 gives at most four attempts and about three seconds of
                ' waiting. Zero or negative values give a single attempt, and a handler that sets
                ' Cancel ends the loop early.
                Dim bRet As Boolean = False
                bRet = Lock(info)
                If Not bRet Then
                    For _i As Integer = 1 To timeout_seconds
                        bRet = Lock(info)
                        If bRet Then Return True

                        If _WaitingForLock(1000) Then
                            Exit For
                        End If
                    Next
                End If

                Return bRet
            End Function


            ''' <summary>
            ''' Entsperrung des Listenservers
            ''' </summary>
            ''' <returns>false wenn bereits entsperrt</returns>
            ''' <remarks></remarks>
            Public Function Unlock() As Boolean Implements ILock.Unlock

                Dim bUnlocked As Boolean = False
                ' Only the instance that opened the stream can unlock. Without a stream this
                ' returns False and never deletes a file someone else holds.
                If Not m_FileStream Is Nothing Then
                    Try
                        ' The stream must be closed before the delete, otherwise this instance's
                        ' own handle would block it.
                        m_FileStream.Close()
                        m_FileStream.Dispose()
                        m_FileStream = Nothing
                        ' Clears the cached text so the next LockInfo read goes back to the file.
                        _LockInfo = Nothing

                        If Not String.IsNullOrEmpty(m_sFileName) AndAlso IO.File.Exists(m_sFileName) Then
                            Try
                                IO.File.Delete(m_sFileName)
                            Catch ex As Exception
                                ' By now the stream is already closed, so other instances can take
                                ' the lock even though False is returned.
                                clsDebug.Trace(XPtraceSysDebug.TRACERROR, "Lock", String.Format("Die Sperrdatei {0} kann nicht gelöscht und damit entsperrt werden: {1}", m_sFileName, ex.Message))
                                Return False
                            End Try
                        End If
                        bUnlocked = True
                    Catch ex As Exception
                        bUnlocked = False
                    End Try
                Else
                    Return False
                End If

                If bUnlocked Then
                    _LockType = LockType.Unlocked
                Else
                    _LockType = LockType.Foreign
                End If
                Return bUnlocked
            End Function

            Dim _LockInfo As String = Nothing
            Dim _LockInfoTimeStamp As DateTime
            Public ReadOnly Property LockInfo As String Implements ILock.LockInfo
                Get
                    ' Rereads the file when nothing is cached or the cache is at least one second
                    ' old. For example, two reads 400 ms apart return the same text without
                    ' opening the file again.
                    If _LockInfo Is Nothing OrElse (DateTime.Now - _LockInfoTimeStamp).TotalMilliseconds >= 1000 Then

                        ' ReadWrite sharing is needed because the holder already has the file open
                        ' for writing. A missing file throws here, which is why the callers in
                        ' Lock wrap this property.
                        Using fs = System.IO.File.Open(m_sFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                            Using sr = New IO.StreamReader(fs)
                                _LockInfo = sr.ReadToEnd()
                                _LockInfoTimeStamp = DateTime.Now
                            End Using
                        End Using
                    End If
                    Return _LockInfo
                End Get
            End Property

            Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

            ''' <summary>
            ''' Also runs Dispose(True), so an undisposed instance still goes through Unlock when it
            ''' is collected.
            ''' </summary>
            Protected Overrides Sub Finalize()
                Dispose(True)
            End Sub

            ' This code added by Visual Basic to correctly implement the disposable pattern.
            Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                        Unlock()
                    End If
                End If
                Me.disposedValue = True
            End Sub

            ' This code added by Visual Basic to correctly implement the disposable pattern.
            Public Overloads Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                ' Suppresses finalization so collection does not call Dispose(True) again after an
                ' explicit Dispose.
                GC.SuppressFinalize(Me)
            End Sub

            Shared Function CreateInstance(sLockFileName As String) As ILock
                Return New RealFileLock(sLockFileName)
            End Function

            Public Shadows Event WaitingForLock As CancelEventHandler Implements ILock.WaitingForLock

            ''' <summary>
            ''' Sleeps first, then asks subscribers. True means a handler set Cancel and the retry
            ''' loop in Lock(info, timeout_seconds) should stop; FileLock forwards this event to its
            ''' own subscribers.
            ''' </summary>
            Private Function _WaitingForLock(ByVal timeSliceInMilliseconds As Int32) As Boolean
                Thread.Sleep(timeSliceInMilliseconds)


                Dim CancelEventArgs As New CancelEventArgs
                RaiseEvent WaitingForLock(Me, CancelEventArgs)
                Return CancelEventArgs.Cancel
            End Function

            Dim _LockType As LockType = LockType.Unlocked
            Public ReadOnly Property LockType As LockType Implements ILock.LockType
                Get
                    Return _LockType
                End Get
            End Property
        End Class

    End Class

End Namespace
