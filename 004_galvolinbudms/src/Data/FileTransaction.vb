' Guards one file on disk for the length of a transaction. The first BeginTransaction opens the
' file for exclusive read/write and copies its current bytes to a sibling ".bak" file, which is
' the restore point. A counter lets calls nest: WriteChanges decrements it and flushes at zero,
' then Commit closes the stream and removes the backup. Rollback instead writes the backup back
' into the still-open stream before closing. Callers work through ReadWriteStream in between, and
' a file left empty at close is deleted.
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.out
Imports galvolin.bu.dms.Data.DataSources

Namespace Data
Class FileTransaction
  Implements ITransaction

  Protected _path As String
  ''' <summary>
  ''' Open exclusive handle on _path. It is Nothing before the first BeginTransaction and again
  ''' after Commit or Rollback.
  ''' </summary>
  Private _streamPath As System.IO.Stream

  Protected _backupFile As String
  ''' <summary>
  ''' When set before BeginTransaction, the file is opened with FileOptions.DeleteOnClose, so the OS
  ''' removes it once CloseStreams releases the handle.
  ''' </summary>
  Private _DeleteOnClose As Boolean

  'Counter for nested usage
  Friend _TransactionCounter As Int64 = 0

  ''' <summary>
  ''' Only stores the path; nothing is opened until BeginTransaction. The folder is created up front
  ''' so the file stream and the backup beside it can be created later.
  ''' </summary>
  Public Sub New(ByVal path As String)
    _path = path

    'Assure that the directories exist 
    Call galvolin.common.ramain.RARuntime.Instance.RACreatePath(System.IO.Path.GetDirectoryName(path))
  End Sub

  Public Property DeleteOnClose As Boolean
    Get
      Return _DeleteOnClose
    End Get
    Set(value As Boolean)
      _DeleteOnClose = value
    End Set
  End Property

  ''' <summary>
  ''' Positioned at byte 0 once the backup copy has been taken.
  ''' </summary>
  Public ReadOnly Property ReadWriteStream As System.IO.Stream
    Get
      Return _streamPath
    End Get
  End Property

  Public Overridable Sub BeginTransaction() Implements ITransaction.BeginTransaction
    ' Interlocked makes the 0→1 step unique, so only the outermost BeginTransaction opens and
    ' backs up the file; nested calls just count.
    If Threading.Interlocked.Increment(_TransactionCounter) = 1 Then
      LockFiles()
    End If
  End Sub

  Private Sub LockFiles()
    Try
      'Try to lock the file and make a backup copy
      _backupFile = _path & ".bak"


      Dim _options As System.IO.FileOptions = System.IO.FileOptions.None
      If DeleteOnClose Then _options = _options Or System.IO.FileOptions.DeleteOnClose

      ' Checked before the stream is opened, so it tells whether there was earlier content worth
      ' copying.
      Dim fileExists As Boolean = System.IO.File.Exists(_path)

      ' FileShare.None keeps every other handle out of the file until CloseStreams.
      _streamPath = galvolin.common.Streams.CreateFileStream(_path, 4096, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None, _options, _path, "Dokument Speichern")

      If _streamPath IsNot Nothing Then
        'Only make a backup if the file exists
        Using _backupStream As System.IO.FileStream = galvolin.common.Streams.CreateFileStream(_backupFile, 4096, System.IO.FileAccess.Write, System.IO.FileShare.Read, System.IO.FileOptions.WriteThrough, _backupFile, "Dokument Lesen")
          If fileExists Then
            ' For a 10,000-byte file the buffer is 4096 bytes and the loop copies 4096, 4096 and
            ' 1808 bytes. For an empty file the buffer has length zero and the first Read returns
            ' 0.
            Dim buffsize = Math.Min(_streamPath.Length, 4096)
            Dim _buff(buffsize - 1) As Byte
            Dim _bytesRead As Int32 = 0
            Do
              _bytesRead = _streamPath.Read(_buff, 0, _buff.Length)
              If _bytesRead > 0 Then _backupStream.Write(_buff, 0, _bytesRead)
            Loop While _bytesRead <> 0
            _backupStream.Flush()
          End If
        End Using
        ' Copying read the stream to its end, so it is rewound for the callers of ReadWriteStream.
        _streamPath.Seek(0, System.IO.SeekOrigin.Begin)
      End If
    Catch ex As Exception
      ' The error is reported and then rethrown to the caller of BeginTransaction.
      Call galvolin.bu.Tools.ErrorMessage(ex, True)
      Throw
    End Try
  End Sub


  Private Sub DeleteFile(ByVal file As String)
    ' FileShare.Delete lets File.Delete succeed while this check stream is still open. Only a
    ' zero-length file is removed, and delete errors are reported, not thrown.
    Using _fs As System.IO.FileStream = galvolin.common.Streams.CreateFileStream(file, 4096, System.IO.FileAccess.Read, System.IO.FileShare.Delete, System.IO.FileOptions.None, file, "Dokumentlöschüberprüfung")
      If _fs.Length = 0 Then
        Try
          System.IO.File.Delete(file)
        Catch ex As Exception
          Tools.ErrorMessage(ex, True)
        End Try
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Acts only when the counter is back at zero, so each BeginTransaction must be matched by
  ''' WriteChanges before Commit. Inside a nested level, Commit does nothing. Errors deleting the
  ''' backup are swallowed.
  ''' </summary>
  Public Overridable Sub Commit() Implements ITransaction.Commit
    If Threading.Interlocked.Read(_TransactionCounter).Equals(0) Then

      CloseStreams()
      If System.IO.File.Exists(_backupFile) Then
        Try
          galvolin.common.out.MyFile.KillFile(_backupFile, True)
        Catch ex As Exception
        End Try
      End If
    End If
  End Sub

  Private Sub CloseStreams()
    If _streamPath IsNot Nothing Then
      ' Length is read while the stream is still open. The empty file can only be deleted after
      ' the exclusive handle is closed.
      Dim _isEmpty As Boolean = False
      Try
        _isEmpty = _streamPath.Length.Equals(0)
      Catch ex As Exception
        Tools.ErrorMessage(ex, True)
      End Try

      _streamPath.Flush()
      _streamPath.Close()
      _streamPath.Dispose()
      _streamPath = Nothing

      If _isEmpty Then DeleteFile(_path)
    End If
  End Sub

  Public Overridable Sub WriteChanges() Implements ITransaction.WriteChanges
    ' Decrements on every call; only the call that brings the count to zero flushes.
    If Threading.Interlocked.Decrement(_TransactionCounter) = 0 AndAlso _streamPath IsNot Nothing AndAlso _streamPath.CanWrite Then
      _streamPath.Flush()
    End If
  End Sub

  Public Overridable Sub Rollback() Implements ITransaction.Rollback
    ' Resets the count regardless of nesting depth, so one Rollback ends every level.
    System.Threading.Interlocked.Exchange(_TransactionCounter, 0)

    If _streamPath IsNot Nothing AndAlso _streamPath.CanSeek AndAlso _streamPath.CanWrite AndAlso System.IO.File.Exists(_backupFile) Then
      Try
        'When reverting the file, we need to save the content into the original file path
        Using _backupStream As System.IO.FileStream = galvolin.common.Streams.CreateFileStream(_backupFile, 4096, System.IO.FileAccess.Read, System.IO.FileShare.Read, System.IO.FileOptions.SequentialScan, _backupFile, "Dokument Lesen")
          ' Same chunking as the backup copy: at most 4096 bytes per read.
          Dim buffsize = Math.Min(_backupStream.Length, 4096)
          Dim _buff(buffsize - 1) As Byte
          Dim _bytesRead As Int32 = 0
          If _streamPath IsNot Nothing Then
            _streamPath.Seek(0, System.IO.SeekOrigin.Begin)
            Do
              _bytesRead = _backupStream.Read(_buff, 0, _buff.Length)
              If _bytesRead > 0 Then
                _streamPath.Write(_buff, 0, _bytesRead)
              End If
            Loop While _bytesRead <> 0
            ' The file may have grown during the transaction. Truncating to the backup length
            ' drops the extra tail; a 100-byte backup copied over 150 written bytes leaves exactly
            ' 100.
            _streamPath.SetLength(_backupStream.Length)
            _streamPath.Flush()
          End If
        End Using

      Catch ex As Exception
        Tools.ErrorMessage(ex, True)
        ' Read or write failures are reported and then rethrown wrapped with the file path.
        Throw New galvolin.common.contracts.Exceptions.RADMSException(String.Format("Rollback für die Datei {0} ist fehlgeschlagen:", _path), ex)
      End Try
    End If

    ' Runs whether or not a backup was restored; a file that ends up empty is deleted here.
    CloseStreams()

  End Sub

  Public Function IsInTransaction() As Boolean Implements ITransaction.IsInTransaction
    Return Threading.Interlocked.Read(_TransactionCounter) > 0
  End Function
End Class
End Namespace
