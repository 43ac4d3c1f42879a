' Locks ZV files across processes by holding each lock file open for writing while other processes
' may only read it. The current user's number is written into the file so that a blocked caller
' can show who holds the lock. Held locks are kept in one map, and every method reads or changes
' that map under a single monitor. A lock file that exists but can still be deleted is treated as
' stale and taken over. Dispose releases and deletes every lock that is still held.
Imports System.Text
Imports log4net
Imports Selvolio.ZV.Akten
Imports selvolio.zv.Core

Namespace Foko.IO.File
Class ZFileLocker
    Implements IDisposable
    Private ReadOnly _lock As New Object()
    Private ReadOnly _logger As log4net.ILog = LibFactory.GetLogger()
    ''' <summary>
    ''' Maps the key from GetKey to the lock file path and the writer whose open stream keeps the
    ''' lock; an entry is added only after the stream is open.
    ''' </summary>
    Private ReadOnly _lockedZFiles As IDictionary(Of String, Tuple(Of String, System.IO.StreamWriter)) = New Dictionary(Of String, Tuple(Of String, System.IO.StreamWriter))()
    Private ReadOnly _encoding As Encoding = System.Text.Encoding.GetEncoding(858)
    Private disposedValue As Boolean

    Public Function LockFokoFile(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean
        errorText = String.Empty
        Dim rt As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance
        SyncLock _lock
            ' A lock this instance already holds counts as success, so repeated calls for the same
            ' number do nothing more.
            If _lockedZFiles.ContainsKey(GetKey(zvAktennummer)) Then
                Return True
            End If
            Dim f_lock = GetFokoLockfileName(zvAktennummer)
            ' The delete is the test for a foreign lock: it succeeds only if no process keeps the
            ' file open, and an IOException means the holder's stream is open, so its user number
            ' is read and reported.
            If System.IO.File.Exists(f_lock) Then
                Try
                    System.IO.File.Delete(f_lock)
                    ' continue here => file has been unlocked automatically
                Catch ex As System.IO.IOException
                    Dim lockHolder = GetLockHolder(f_lock)
                    errorText = $"Fehler beim Erstellen der Sperrdatei {f_lock}.{vbCrLf} Gesperrt durch Benutzer {lockHolder}."
                    _logger.Error(errorText, ex)
                    Return False

                Catch ex As UnauthorizedAccessException
                    errorText = $"Sie verfügen nicht über genügend Rechte zum Erstellen der Sperrdatei {f_lock}."
                    _logger.Error(errorText, ex)
                    Return False
                End Try
            End If

            Try
                Dim fs As System.IO.FileStream
                ' FileShare.Read lets others read the user number but blocks their writes and
                ' deletes, which is what makes the open stream act as the lock.
                fs = New System.IO.FileStream(f_lock, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.Read)
                Dim sw = New System.IO.StreamWriter(fs, _encoding)

                sw.Write(rt.RABenutzer.lNummer)
                ' Flushing makes the number readable at once for other processes; the writer stays
                ' open because closing it would release the lock.
                sw.Flush()


                _lockedZFiles.Add(GetKey(zvAktennummer), New Tuple(Of String, System.IO.StreamWriter)(f_lock, sw))
            Catch ex As System.IO.IOException
                _logger.Error(ex.Message, ex)
                Return False
            End Try
            _logger.Debug("LockFokoFile..ok")
        End SyncLock

        Return True
    End Function

    Public Sub UnlockFokoFile(zvAktennummer As ZvAktennummer)
        SyncLock _lock
            Dim key = GetKey(zvAktennummer)
            If Not _lockedZFiles.ContainsKey(key) Then
                Return
            End If

            UnlockInternal(key)

            _logger.Debug("UnlockFokoFile..ok")
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns True both for locks held here and for files another process keeps open; a stale lock
    ''' file is deleted as a side effect.
    ''' </summary>
    Public Function IsLocked(zvAktennummer As ZvAktennummer) As Boolean
        SyncLock _lock
            If _lockedZFiles.ContainsKey(GetKey(zvAktennummer)) Then
                Return True
            End If
            Dim fokoLockfile = GetFokoLockfileName(zvAktennummer)
            If System.IO.File.Exists(fokoLockfile) Then
                Try
                    System.IO.File.Delete(fokoLockfile)
                    Return False
                Catch ex As System.IO.IOException
                    Return True
                End Try
            End If
            Return False
        End SyncLock

    End Function

    Private Sub UnlockInternal(key As String)
        Dim lockfilename As String = String.Empty

        Try
            Dim item As Tuple(Of String, System.IO.StreamWriter) = Nothing
            If _lockedZFiles.TryGetValue(key, item) Then
                lockfilename = item.Item1

                ' The entry is removed before the writer is disposed, so a failing Dispose still
                ' frees the key for a new lock.
                Dim sw As System.IO.StreamWriter = item.Item2
                _lockedZFiles.Remove(key)
                sw.Dispose()
            End If
        Catch ex As Exception
            _logger.Error("Fehler beim Schließen des Lockfiles.", ex)
        End Try

        ' Deletion has to follow the close because the open stream does not share delete access;
        ' the separate handler means the delete is still attempted after a failed close.
        Try
            If Not String.IsNullOrEmpty(lockfilename) Then
                System.IO.File.Delete(lockfilename)
            End If
        Catch ex As Exception
            _logger.Error("Fehler beim Löschen des Lockfiles.", ex)
        End Try
    End Sub

    Private Function GetLockHolder(lockFile As String) As String
        Dim logger = LibFactory.GetLogger()
        Try
            Dim fsSource As System.IO.FileStream
            ' Asks only for read rights and shares ReadWrite, so the open can coexist with the
            ' holder's read-write stream; any failure yields an empty user.
            fsSource = New System.IO.FileStream(lockFile, System.IO.FileMode.Open, System.Security.AccessControl.FileSystemRights.Read, System.IO.FileShare.ReadWrite, 32, System.IO.FileOptions.None)
            Using sr As New System.IO.StreamReader(fsSource)
                Return sr.ReadToEnd
            End Using
        Catch ex As Exception
            logger.Error("Fehler beim Auslesen des Benutzers aus Lockfile " & lockFile, ex)
            Return String.Empty
        End Try

    End Function

    Private Shared Function GetFokoLockfileName(kontonummer As ZvAktennummer) As String
        ' Adding 10000 pads the number to at least four digits: LaufendeNummer 123 gives 10123,
        ' whose last four characters are 0123.
        Dim znummer As String = Right(kontonummer.LaufendeNummer + 10000, 4)
        Dim uknr As String
        If Len(kontonummer.Unterkonto) > 0 Then
            uknr = "-" & kontonummer.Unterkonto
        Else
            uknr = ""
        End If
        Dim rt As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance
        Dim lfpath = rt.RAAddBackSlash(rt.RAPlatz.LockFilePath)
        ' With ZVT_Neu set and a data path containing zvt, the first two digits become a prefix:
        ' 123 with Unterkonto 2 gives 01_23z-2.lvm, otherwise 23z-2.lvm.
        If selvolio.zv.Core.Parameter.IsSet(ZvEinstellungenKonstante.ZVT_Neu, CompareMethod.Text) AndAlso InStr(1, Utils.GetDataPath(ZvTypes.ZvDatenSpeicherOrtEnum.Default), "zvt") > 0 Then
            lfpath = lfpath & Mid(znummer, 1, 2) & "_"
        End If

        Return lfpath & Right(znummer, 2) & "z" & uknr & ".lvm"
    End Function

    Private Shared Function GetKey(zvAktennummer As ZvAktennummer) As String
        Return zvAktennummer.AsFileControlFormat
    End Function

    Protected Overridable Sub Dispose(disposing As Boolean)
        SyncLock _lock
            If Not disposedValue Then
                ' Runs backwards because UnlockInternal removes each entry from the map while the
                ' loop walks it.
                For i = _lockedZFiles.Count - 1 To 0 Step -1
                    Dim key = _lockedZFiles.Keys(i)
                    UnlockInternal(key)
                Next
            End If
        End SyncLock
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dieser Code darf nicht geändert werden. Fügen Sie oben in der Dispose(disposing As Boolean)-Methode Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
