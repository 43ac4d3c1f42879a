' Provides shared, retried access to a file of fixed-length text records. Each open and record
' call wraps its file operation in a RetryOnIOExceptionExecutor (10 attempts, 100 ms apart). When
' those attempts run out, a system-modal dialog asks whether to start another round, and
' cancelling rethrows the TimeoutException. Streams are opened with FileShare.ReadWrite so other
' processes can use the file at the same time, and byte-range locks on one record coordinate
' writers. ReadAndLockRecord leaves its lock held for a following WriteAndUnlockRecord on the same
' record; the other record methods lock and unlock within the call.
Imports System.IO
Imports System.Text

Public Class FileIOWrapper
    ''' <summary>
    ''' Set by each Open call and used as the dialog title by every later retry prompt on this
    ''' instance, including prompts raised by the record methods.
    ''' </summary>
    Private _moduleName As String = ""

    ''' <summary>
    ''' Opens the file for reading and writing, creating it if it is absent; the returned stream
    ''' belongs to the caller, who must dispose it.
    ''' </summary>
    Public Function OpenOrCreateFileStream(filename As String, Optional ByVal usedByModuleOrFunction As String = "") As FileStream

        _moduleName = usedByModuleOrFunction
        Dim usedFileStream As FileStream = Nothing
        Dim success As Boolean

        ' Repeats only after the user chooses Retry, and each pass gets a fresh executor with
        ' another 10 attempts; exceptions other than the timeout propagate unchanged.
        Do
            Try
                ' 10 Retry mit 100 ms Wartezeit
                Dim exe As New RetryOnIOExceptionExecutor(10, 100)
                exe.Execute(Sub()
                                usedFileStream = New FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                                success = True
                            End Sub)
            Catch ex As TimeoutException
                If Not ShowDoRetryDialog(filename, ex) Then
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop Until success

        Return usedFileStream
    End Function

    ''' <summary>
    ''' Opens an existing file for reading only, while FileShare.ReadWrite still lets other
    ''' processes write to it. A missing file raises FileNotFoundException, which is an IOException,
    ''' so it too is retried ten times before the dialog appears.
    ''' </summary>
    Public Function OpenFileStreamReadOnly(filename As String, Optional usedByModuleOrFunction As String = "") As FileStream
        _moduleName = usedByModuleOrFunction
        Dim usedFileStream As FileStream = Nothing
        Dim success As Boolean

        Do
            Try
                ' 10 Retry mit 100 ms Wartezeit
                Dim exe As New RetryOnIOExceptionExecutor(10, 100)
                exe.Execute(Sub()
                                usedFileStream = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                success = True
                            End Sub)
            Catch ex As TimeoutException
                If Not ShowDoRetryDialog(filename, ex) Then
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop Until success

        Return usedFileStream
    End Function

    ''' <summary>
    ''' Reads one record at a zero-based offset: recordNumber 3 with recordLength 128 starts at byte
    ''' 384, while the other record methods place record 3 at byte 256. A recordNumber beyond the
    ''' computed count yields String.Empty without touching the file.
    ''' </summary>
    Public Function ReadRecord(ByVal fs As FileStream, recordNumber As Integer, recordLength As Integer) As String
        Dim exe As New RetryOnIOExceptionExecutor(10, 100)
        Dim value As String = String.Empty
        Dim success As Boolean
        Do
            Try
                ' 10 Retry mit 100 ms Wartezeit
                exe.Execute(Sub()
                                ' The / operator divides as Double, and the conversion to Long
                                ' rounds to nearest with ties to even. A 250-byte file with
                                ' 100-byte records gives 2, and a 350-byte file gives 4.
                                Dim lastRecordNr As Long = fs.Length / recordLength
                                If recordNumber <= lastRecordNr Then
                                    'Lock record for writing
                                    Dim pos As Long = (recordNumber * recordLength)
                                    Dim lockSuccess As Boolean = False
                                    ' This nested retry covers only the lock. If it runs out, its
                                    ' TimeoutException is not an IOException, so the outer
                                    ' executor passes it straight to the dialog handling instead
                                    ' of retrying.
                                    exe.Execute(Sub()
                                                    fs.Lock(pos, recordLength)
                                                    lockSuccess = True
                                                End Sub)
                                    If lockSuccess Then
                                        Try
                                            fs.Seek(pos, SeekOrigin.Begin)
                                            Dim buffer(0 To recordLength - 1) As Byte
                                            fs.Read(buffer, 0, recordLength)
                                            value = Encoding.Default.GetString(buffer)
                                        Finally
                                            ' Released in Finally so the range is freed even when
                                            ' Seek or Read fails; an IOException from those calls
                                            ' then makes the outer executor rerun the whole read.
                                            fs.Unlock(pos, recordLength)
                                        End Try
                                    End If
                                End If
                                success = True
                            End Sub)
            Catch ex As TimeoutException
                If Not ShowDoRetryDialog(fs.Name, ex) Then
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop Until success
        Return value
    End Function

    ''' <summary>
    ''' Works like ReadRecord but is one-based, with record 1 at byte 0. The lock stays held after a
    ''' successful read so the caller can rewrite the record through WriteAndUnlockRecord with the
    ''' same number and length.
    ''' </summary>
    Public Function ReadAndLockRecord(ByVal fs As FileStream, recordNumber As Integer, recordLength As Integer) As String
        Dim exe As New RetryOnIOExceptionExecutor(10, 100)
        Dim value As String = String.Empty
        Dim success As Boolean
        Do
            Try
                ' 10 Retry mit 100 ms Wartezeit
                exe.Execute(Sub()
                                Dim lastRecordNr As Long = fs.Length / recordLength
                                If recordNumber <= lastRecordNr Then
                                    'Lock record for writing
                                    Dim pos As Long = ((recordNumber - 1) * recordLength)
                                    Dim lockSuccess As Boolean = False
                                    exe.Execute(Sub()
                                                    fs.Lock(pos, recordLength)
                                                    lockSuccess = True
                                                End Sub)
                                    If lockSuccess Then
                                        Try
                                            fs.Seek(pos, SeekOrigin.Begin)
                                            Dim buffer(0 To recordLength - 1) As Byte
                                            fs.Read(buffer, 0, recordLength)
                                            value = Encoding.Default.GetString(buffer)
                                        Catch ex As Exception
                                            ' The lock is dropped only when the read fails, and
                                            ' the exception is not rethrown, so the call still
                                            ' completes and returns whatever value holds by then.
                                            fs.Unlock(pos, recordLength)
                                        End Try
                                    End If
                                End If
                                success = True
                            End Sub)
            Catch ex As TimeoutException
                If Not ShowDoRetryDialog(fs.Name, ex) Then
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop Until success
        Return value
    End Function

    ''' <summary>
    ''' Reads a record through a StreamReader without any lock; disposing the reader also closes fs,
    ''' so the stream cannot be used after this call.
    ''' </summary>
    Public Function ReadOnlyRecord(ByVal fs As FileStream, recordNumber As Integer, recordLength As Integer) As String
        Dim exe As New RetryOnIOExceptionExecutor(10, 100)
        Dim value As String = String.Empty
        Dim success As Boolean
        Do
            Try
                ' 10 Retry mit 100 ms Wartezeit
                exe.Execute(Sub()
                                Using sr As StreamReader = New StreamReader(fs)
                                    Dim pos As Long = ((recordNumber - 1) * recordLength)
                                    Dim buffer(0 To recordLength - 1) As Char
                                    ' Seeking the base stream works because the new reader has not
                                    ' buffered anything yet. Characters are decoded with
                                    ' StreamReader's default UTF-8 rather than Encoding.Default,
                                    ' and unread positions at end of file stay as null characters.
                                    sr.BaseStream.Seek(pos, SeekOrigin.Begin)
                                    sr.ReadBlock(buffer, 0, buffer.Length)
                                    value = New String(buffer)
                                    success = True
                                End Using
                            End Sub)
            Catch ex As TimeoutException
                If Not ShowDoRetryDialog(fs.Name, ex) Then
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop Until success
        Return value
    End Function

    ''' <summary>
    ''' Writes one record at a one-based offset under a lock that is taken and released within the
    ''' call, and returns True once the write has run.
    ''' </summary>
    Public Function WriteRecord(ByVal fs As FileStream, value As String, recordNumber As Integer, recordLength As Integer) As Boolean
        Dim exe As New RetryOnIOExceptionExecutor(10, 100)
        Dim success As Boolean

        Do
            Try
                ' 10 Retry mit 100 ms Wartezeit
                exe.Execute(Sub()
                                'Lock record for writing
                                Dim pos As Long = ((recordNumber - 1) * recordLength)
                                Dim lockSuccess As Boolean = False
                                exe.Execute(Sub()
                                                fs.Lock(pos, recordLength)
                                                lockSuccess = True
                                            End Sub)
                                If lockSuccess Then
                                    Try
                                        fs.Seek(pos, SeekOrigin.Begin)
                                        ' PadRight fills short values with spaces, and only the
                                        ' first recordLength bytes are written. With recordLength
                                        ' 5, "AB" becomes "AB   " and "ABCDEFG" is cut to "ABCDE".
                                        fs.Write(Encoding.Default.GetBytes(value.PadRight(recordLength)), 0, recordLength)
                                    Finally
                                        fs.Unlock(pos, recordLength)
                                        success = True
                                    End Try
                                End If
                            End Sub)
            Catch ex As TimeoutException
                If Not ShowDoRetryDialog(fs.Name, ex) Then
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop Until success

        Return success
    End Function

    ''' <summary>
    ''' Requires the record's lock to be held already, normally from ReadAndLockRecord with the same
    ''' recordNumber and recordLength, because this method only unlocks and never locks. The unlock
    ''' runs in Finally even when the write fails.
    ''' </summary>
    Public Function WriteAndUnlockRecord(ByVal fs As FileStream, value As String, recordNumber As Integer, recordLength As Integer) As Boolean
        Dim exe As New RetryOnIOExceptionExecutor(10, 100)
        Dim success As Boolean

        Do
            Try
                ' 10 Retry mit 100 ms Wartezeit
                exe.Execute(Sub()
                                Dim pos As Long = ((recordNumber - 1) * recordLength)
                                Try
                                    fs.Seek(pos, SeekOrigin.Begin)
                                    fs.Write(Encoding.Default.GetBytes(value.PadRight(recordLength)), 0, recordLength)
                                Finally
                                    fs.Unlock(pos, recordLength)
                                    success = True
                                End Try

                            End Sub)
            Catch ex As TimeoutException
                If Not ShowDoRetryDialog(fs.Name, ex) Then
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop Until success

        Return success
    End Function

    Private Function ShowDoRetryDialog(filename As String, ex As Exception) As Boolean
        Dim returnValue As MsgBoxResult = MsgBox($"Die Datei {filename} wird gerade von einem anderen Benutzer bearbeitet.",
                                                 MsgBoxStyle.SystemModal Or MsgBoxStyle.YesNo Or MsgBoxStyle.OkCancel,
                                                 IIf(String.IsNullOrEmpty(_moduleName), "Dateisperre", $"Funktion: {_moduleName}"))

        ' YesNo (4) combined with OkCancel (1) gives style 5, the Retry/Cancel button set, so
        ' Retry is the only answer that returns True.
        If returnValue = MsgBoxResult.Retry Then
            Return True
        End If

        Return False

    End Function
End Class
