' Groups nested helper types of DMSDocumentSource_SQL with file-system transactions. The helpers
' are reader event arguments, a column descriptor that builds command parameters, a filter joiner
' that adds parentheses and several enums. The transactions create a directory, delete a file and
' copy a file, and a move transaction is built on the copy. Each transaction uses Interlocked to
' count BeginTransaction calls against WriteChanges calls, does its file work only on the first
' BeginTransaction, and lets Commit finalise only once the count is back to zero. Before a file is
' overwritten or removed, the old file is moved to a backup name; Commit deletes that backup and
' Rollback moves it back.
Imports System.IO

Namespace Data.DataSources

 Partial Friend Class DMSDocumentSource_SQL
  Inherits DMSDocumentDataSourceBase

    Partial Friend Class ReaderEventArgs
    Inherits ProgressEventArgs

        ''' <summary>
        ''' Backing fields for the reader and the skip flag, which the class adds to the progress
        ''' data of ProgressEventArgs.
        ''' </summary>
        Private _Reader As IDataReader
        Private _SkipCurrentItem As Boolean

        Public Property Reader As IDataReader
            Get
                Return _Reader
            End Get
            Set(value As IDataReader)
                _Reader = value
            End Set
        End Property

        Public Property SkipCurrentItem As Boolean
            Get
                Return _SkipCurrentItem
            End Get
            Set(value As Boolean)
                _SkipCurrentItem = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' As a Dictionary, Add rejects a duplicate command name and the indexer throws on a missing
    ''' one.
    ''' </summary>
    Private Class CommandCollection
        Inherits Dictionary(Of String, System.Data.Common.DbCommand)


    End Class

    Protected Class TableColumnProperties

        ''' <summary>
        ''' Set by the constructor; CreateCommandParameter passes it the data source plus this
        ''' column's Name and DataType, so the column decides how its parameter is built.
        ''' </summary>
        Dim _commandParameterFactory As Func(Of DMSDocumentSource_SQL, String, DbType, Object, CommandBuilder.CommandParameter)

        ''' <summary>
        ''' Size is kept for callers only; it is not handed to the parameter factory.
        ''' </summary>
        Public ReadOnly Property Size As Integer
        Public ReadOnly Property DataType As DbType
        Public ReadOnly Property Name As String

        ''' <summary>
        ''' erzeugt die Komponenten aus dem Aufbau der SQL-DB-Instanz
        ''' </summary>
        ''' <param name="dataType">der Datentyp der Spalte</param>
        ''' <param name="name">der Spaltenname </param>
        ''' <param name="size">Die Breite der Spalte</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal dataType As DbType, ByVal name As String, ByVal size As Integer, ByVal commandParameterFactory As Func(Of DMSDocumentSource_SQL, String, DbType, Object, CommandBuilder.CommandParameter))
            _commandParameterFactory = commandParameterFactory
            Me.Name = name
            Me.DataType = dataType
            Me.Size = size
        End Sub

        ''' <summary>
        ''' The factory must be set, since Invoke is called on it directly.
        ''' </summary>
        Public Function CreateCommandParameter(ByVal ds As DMSDocumentSource_SQL, ByVal value As Object) As CommandBuilder.CommandParameter
            Return _commandParameterFactory.Invoke(ds, Name, DataType, value)
        End Function
    End Class

    Private Class SQLFilterBuilder
        Inherits LinkedList(Of Object)

        Public ReadOnly Seperator As String

        Sub New(ByVal sep As String)
            Seperator = sep
        End Sub

        ''' <summary>
        ''' Items are wrapped in parentheses only when there are two or more. With Seperator " AND "
        ''' and items "a=1" and "b=2" the result is "(a=1) AND (b=2)"; a single "a=1" stays "a=1",
        ''' and an empty list gives an empty string. Every item must be non-Nothing because ToString
        ''' is called on each.
        ''' </summary>
        Function Join() As String
            Dim amt As String
            If Count > 1 Then
                amt = "({0})"
            Else
                amt = "{0}"
            End If
            Return String.Join(Seperator, Array.ConvertAll(Of Object, String)(Me.ToArray(), Function(obj As Object) String.Format(amt, obj.ToString)))
        End Function

        ''' <summary>
        ''' Because ToString returns Join, a builder added as an item of another builder is rendered
        ''' as its own parenthesised group.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Join()
        End Function
    End Class

    ''' <summary>
    ''' Values combine by bitwise Or; apart from Keine and DB_Abgelegt_ArchivLW each value is a
    ''' single bit. DB_Abgelegt_ArchivLW is 98304 = 32768 + 65536, so it holds the Abgelegt_ArchivLW
    ''' bit plus 65536, and a test with (x And Abgelegt_ArchivLW) is also true for it.
    ''' </summary>
    <Flags>
    Friend Enum EnumArchivID As Integer
        Keine = 0
        GesendetAn_WebAkte = 1
        EmpfangenVon_WebAkte = 2
        Archiviert = 8
        Archiviert_Gebrannt = 16
        IstLink = 32
        HatLink = 64
        GesendetAn_Schadenmanager = 128
        GesendetAn_RechtsschutzManager = 256
        ''' <summary>
        ''' These attributes hide the member from designers, IntelliSense and XML serialisation, and
        ''' any use in code raises the Obsolete warning.
        ''' </summary>
        <Obsolete("Wird noch nicht verwendet")>
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        <System.Xml.Serialization.XmlIgnore>
        GesendetAls_EMail = 512
        <Obsolete("Wird noch nicht verwendet")>
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        <System.Xml.Serialization.XmlIgnore>
        GesendetAls_Fax = 1024
        WasCrypted = 2048
        GesendetAls_Sofortnachricht = 4096
        <Obsolete("Wird nicht mehr verwendet")>
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        <System.Xml.Serialization.XmlIgnore>
        GesendetAn_GBK = 8192
        GesendetAn_beA = 16384
        Abgelegt_ArchivLW = 32768
        DB_Abgelegt_ArchivLW = 98304
    End Enum

    ''' <summary>
    ''' Eingang values run from 71 to 74, and each Ausgang value is the Eingang value for the same
    ''' party plus 4, e.g. Eingang_Mandant 72 and Ausgang_Mandant 76.
    ''' </summary>
    Private Enum EnumEingangAusgangPics As Integer
        Unknown = 0
        Eingang_Dritte = 71
        Eingang_Mandant = 72
        Eingang_Gericht = 73
        Eingang_GegnerBevollmaechtigten = 74
        Ausgang_Dritte = 75
        Ausgang_Mandant = 76
        Ausgang_Gericht = 77
        Ausgang_GegnerBevollmaechtigten = 78
        Intern = 121
    End Enum

    ''' <summary>
    ''' Zero means found nowhere, so a default-initialised value reads as DoNotExists.
    ''' </summary>
    Private Enum FileExistingPlace As Integer
        DoNotExists = 0
        InFileSystem = 1
        InZipFile = 2
    End Enum
 End Class
End Namespace

Namespace Data.DataSources

 ''' <summary>
 ''' Creates one directory as an undoable step; missing ancestors are created through a chain of
 ''' nested instances, one per missing level.
 ''' </summary>
 Friend Class CreateDirectoryTransaction
  Implements ITransaction

  Dim _Directory As String
  ''' <summary>
  ''' Number of BeginTransaction calls minus WriteChanges calls, changed only through Interlocked.
  ''' </summary>
  Dim _TranactionCounter As Long
  Dim _DirectoryCreated As Boolean
  ''' <summary>
  ''' Set only when the parent directory was missing at begin; Rollback walks this chain upward.
  ''' </summary>
  Dim _ParentDirectoryTransaction As CreateDirectoryTransaction = Nothing
  Dim _Tracer As clsTraceNet = New clsTraceNet("CreateDirectoryTransaction")

  Public Sub BeginTransaction() Implements ITransaction.BeginTransaction

   ' Only the outermost begin, taking the count from 0 to 1, creates anything; nested begins only
   ' raise the count.
   If Threading.Interlocked.Increment(_TranactionCounter) = 1 Then

    Dim dir = Path.GetDirectoryName(Directory)

    If Not IO.Directory.Exists(dir) Then
     'Wird benötigt falls parent alreadt gelöscht ist
     _ParentDirectoryTransaction = New CreateDirectoryTransaction With {.Directory = dir}
     _ParentDirectoryTransaction.BeginTransaction()
     _ParentDirectoryTransaction.Commit()
    End If
    ' Directory.CreateDirectory also succeeds when the directory already exists.
    IO.Directory.CreateDirectory(Directory)
    _DirectoryCreated = True
   End If
  End Sub

  ''' <summary>
  ''' Nothing to finalise, since BeginTransaction already created the directory.
  ''' </summary>
  Public Overridable Sub Commit() Implements ITransaction.Commit
  End Sub

  Public Function IsInTransaction() As Boolean Implements ITransaction.IsInTransaction
   Return Threading.Interlocked.Read(_TranactionCounter) > 0
  End Function

  Public Overridable Sub Rollback() Implements ITransaction.Rollback

   _Tracer.funcIn("{0}", Directory)

   ' Rollback ignores nesting and clears the count in one step.
   Threading.Interlocked.Exchange(_TranactionCounter, 0)

   ' Directory.Delete is not recursive, so it fails on a directory that still has content; that
   ' failure is swallowed and the directory stays.
   If _DirectoryCreated Then
    Try
     IO.Directory.Delete(Directory)
    Catch generatedExceptionName As Exception
    End Try
   End If

   ' The parent is rolled back after this directory is deleted, because a parent that still
   ' contains it could not be removed.
   If _ParentDirectoryTransaction IsNot Nothing Then
    _ParentDirectoryTransaction.Rollback()
    _ParentDirectoryTransaction = Nothing
   End If

   _Tracer.funcOut()
  End Sub

  Public Overridable Sub WriteChanges() Implements ITransaction.WriteChanges
   Threading.Interlocked.Decrement(_TranactionCounter)
  End Sub

  Public Property Directory As String
   Get
    Return _Directory
   End Get
   Set(value As String)
    _Directory = value
   End Set
  End Property

 End Class
End Namespace

Namespace Data.DataSources

 ''' <summary>
 ''' Deletes a file in an undoable way by moving it to a backup name instead of removing it.
 ''' </summary>
 Friend Class FileDeleteTransaction
  Implements ITransaction

  Dim _FileToDelete As String


  Dim _TranactionCounter As Long
  Dim _TargetBackup As String
  Protected _Tracer As clsTraceNet
   Public Sub BeginTransaction() Implements ITransaction.BeginTransaction
    ' Only the outermost begin takes the backup. If the file is missing then, _TargetBackup stays
    ' empty, and Commit and Rollback touch no files.
    If Threading.Interlocked.Increment(_TranactionCounter).Equals(1L) Then
     If IO.File.Exists(Me.FileToDelete) Then
      _TargetBackup = Tools.GetUniqueFilename(Me.FileToDelete, False)
      _Tracer.logInfo("Cretaing backup => {0}", _TargetBackup)
      Try
       galvolin.common.[out].General.FileSystem.MoveFile(Me.FileToDelete, _TargetBackup)
      Catch ex As Exception
       ' The error is reported through Tools.ErrorMessage, then rethrown as RADMSException with
       ' the original as inner exception.
       Tools.ErrorMessage(ex, True)
       Throw New galvolin.common.contracts.Exceptions.RADMSException(String.Format("Die Datei '{0}' konnte nicht gelöscht werden", Me.FileToDelete), ex)
      End Try
     End If
    End If
   End Sub

  Public Overridable Sub Commit() Implements ITransaction.Commit
   ' The backup is destroyed only once every begin has been matched by WriteChanges. For example,
   ' Begin, Begin, WriteChanges, Commit leaves the count at 1 and keeps the backup.
   If Threading.Interlocked.Read(_TranactionCounter).Equals(0L) AndAlso Not String.IsNullOrEmpty(_TargetBackup) Then
    galvolin.common.[out].General.FileSystem.KillFile(_TargetBackup, False)
    ' Clearing the name makes a later Commit or Rollback skip the file.
    _TargetBackup = Nothing
   End If
  End Sub

  Public Function IsInTransaction() As Boolean Implements ITransaction.IsInTransaction
   Return Threading.Interlocked.Read(_TranactionCounter) > 0
  End Function

  Public Overridable Sub Rollback() Implements ITransaction.Rollback

   _Tracer.funcIn("{0}", Me.FileToDelete)

   ' The count is reset first, so IsInTransaction is False even if the restore below throws.
   Threading.Interlocked.Exchange(_TranactionCounter, 0L)

   If Not String.IsNullOrEmpty(_TargetBackup) Then
      _Tracer.logInfo("restore from backup => {0}", _TargetBackup)
      galvolin.common.[out].General.FileSystem.MoveFile(_TargetBackup, Me.FileToDelete)
      _TargetBackup = Nothing
   End If

   _Tracer.funcOut()
  End Sub

  Public Overridable Sub WriteChanges() Implements ITransaction.WriteChanges
   Threading.Interlocked.Decrement(_TranactionCounter)
  End Sub

  Public Property FileToDelete As String
   Get
    Return _FileToDelete
   End Get
   Set(value As String)
    _FileToDelete = value
   End Set
  End Property

  Public Sub New()
   ' Here the tracer belongs to each instance, unlike the shared tracers of the copy and move
   ' transactions.
   _Tracer = New clsTraceNet("DeleteFileTransaction")
  End Sub

 End Class
End Namespace

Namespace Data.DataSources

 ''' <summary>
 ''' Copies SourceFile to TargetFile in an undoable way: an existing target is first moved to a
 ''' backup, and a missing target directory is handed to the inner queue.
 ''' </summary>
 Friend Class FileCopyTransaction
  Implements ITransaction

  Dim _SourceFile As String
  Dim _TargetFile As String


  ''' <summary>
  ''' Protected so that FileMoveTransaction can run its rename path with the same count.
  ''' </summary>
  Protected _TranactionCounter As Long
  Dim _TargetBackup As String
  Private Shared __Tracer As clsTraceNet = New clsTraceNet("FileCopyTransaction")
  ''' <summary>
  ''' Holds dependent steps, here the directory creation. Begin, WriteChanges and Rollback are
  ''' forwarded to it, and Commit only at count zero.
  ''' </summary>
  Protected _Transactions As New TransactionQueue

  Public Overridable Sub BeginTransaction() Implements ITransaction.BeginTransaction

   ' The queue is begun before the count check, so nested calls begin it too.
   _Transactions.BeginTransaction()

   If Threading.Interlocked.Increment(_TranactionCounter).Equals(1L) Then

    ' Moving the existing target away lets File.Copy below run without overwrite.
    If (New FileInfo(TargetFile)).Exists Then
     _TargetBackup = Tools.GetUniqueFilename(Me.TargetFile, False)
     _Tracer.logInfo("Cretaing backup => {0}", _TargetBackup)
     Try
      galvolin.common.[out].General.FileSystem.MoveFile(Me.TargetFile, _TargetBackup)
     Catch ex1 As Exception
      Tools.ErrorMessage(ex1, True)
      Throw New galvolin.common.contracts.Exceptions.RADMSException(String.Format("Die Datei '{0}' konnte nicht nach '{1}' kopiert werden", SourceFile, TargetFile), ex1)
     End Try
    Else
     Dim targetDir As String = Path.GetDirectoryName(TargetFile)
     If Not Directory.Exists(targetDir) Then
      ' Only a directory missing at begin is handed over, so rolling back the queue does not
      ' target a folder that already existed.
      _Transactions.Add(New CreateDirectoryTransaction With {.Directory = targetDir})
     End If
    End If
    ' File.Copy without overwrite throws if TargetFile exists; the exception propagates and the
    ' count stays at 1 until Rollback resets it.
    File.Copy(SourceFile, TargetFile)
   End If
  End Sub

  Public Overridable Sub Commit() Implements ITransaction.Commit
   If Threading.Interlocked.Read(_TranactionCounter).Equals(0L) Then
    If Not String.IsNullOrEmpty(_TargetBackup) Then
     Tools.KillFileSilentlyEvenOnProcessEnd(Me._TargetBackup)
     _TargetBackup = Nothing
    End If
    ' The queue is committed and emptied, so a later Rollback has no directory steps left to undo.
    _Transactions.Commit()
    _Transactions.Clear()
   End If
  End Sub

  Public Function IsInTransaction() As Boolean Implements ITransaction.IsInTransaction
   Return Threading.Interlocked.Read(_TranactionCounter) > 0
  End Function

  Public Overridable Sub Rollback() Implements ITransaction.Rollback

   _Tracer.funcIn("{0} => {1}", SourceFile, TargetFile)

   Threading.Interlocked.Exchange(_TranactionCounter, 0L)

   Try
    ' The copied target is removed before the backup returns, because the backup is moved onto the
    ' same path.
    Tools.KillFileSilentlyEvenOnProcessEnd(Me.TargetFile)

    If Not String.IsNullOrEmpty(_TargetBackup) Then
     _Tracer.logInfo("restore from backup => {0}", _TargetBackup)
     galvolin.common.[out].General.FileSystem.MoveFile(_TargetBackup, Me.TargetFile)
     _TargetBackup = Nothing
    End If

   Catch ex As Exception
    'Kann trotzdem noch klappen
   End Try

   ' The queue is rolled back after the file is gone, so a directory created for it is empty when
   ' it is removed.
   _Transactions.Rollback()
   _Tracer.funcOut()
  End Sub

  Public Overridable Sub WriteChanges() Implements ITransaction.WriteChanges
   Threading.Interlocked.Decrement(_TranactionCounter)
   _Transactions.WriteChanges()
  End Sub

  Public Property SourceFile As String
   Get
    Return _SourceFile
   End Get
   Set(value As String)
    _SourceFile = value
   End Set
  End Property

  Public Property TargetFile As String
   Get
    Return _TargetFile
   End Get
   Set(value As String)
    _TargetFile = value
   End Set
  End Property

  ''' <summary>
  ''' Overridable so that a subclass can log the base-class steps under its own tracer.
  ''' </summary>
  Protected Overridable ReadOnly Property _Tracer As clsTraceNet
   Get
    Return __Tracer
   End Get
  End Property

 End Class
End Namespace

Namespace Data.DataSources

 ''' <summary>
 ''' Moves a file: within one directory it renames it, otherwise it copies through the base class
 ''' and then deletes the source.
 ''' </summary>
 Friend Class FileMoveTransaction
  Inherits FileCopyTransaction
   Dim _originalName As String = Nothing

  Public Overrides Sub BeginTransaction()
   ' The directory parts are compared case-insensitively, so C:\A\x.doc to c:\a\y.doc takes the
   ' rename path.
   If String.Equals(Path.GetDirectoryName(SourceFile), Path.GetDirectoryName(TargetFile), StringComparison.OrdinalIgnoreCase) Then
    _Tracer.logInfo("renaming file")
    _Transactions.BeginTransaction()
    If Threading.Interlocked.Increment(_TranactionCounter).Equals(1L) Then
     ' A non-Nothing _originalName marks the rename path for Commit and Rollback.
     _originalName = SourceFile
     IO.File.Move(SourceFile, TargetFile)
    End If
   Else
    MyBase.BeginTransaction()
    ' The count is 1 only after the outermost begin, so the source is deleted once, after the
    ' copy.
    If Threading.Interlocked.Read(_TranactionCounter).Equals(1L) Then
		 galvolin.common.[out].General.FileSystem.DeleteFileEvenIfProtectedWithRightsChecking(SourceFile)
    End If
   End If
  End Sub

  Public Overrides Sub Commit()
   ' On the copy path, the base Commit also deletes the target backup; the rename path made no
   ' backup, so only the queue is finalised at count zero.
   If _originalName Is Nothing Then
    MyBase.Commit()
   Else
    If Threading.Interlocked.Read(_TranactionCounter).Equals(0L) Then
     _Transactions.Commit()
     _Transactions.Clear()
    End If
   End If
  End Sub

  Public Overrides Sub Rollback()
   If _originalName Is Nothing Then
    MyBase.Rollback()
   Else
    _Tracer.funcIn("{0} => {1}", SourceFile, TargetFile)

    Threading.Interlocked.Exchange(_TranactionCounter, 0L)

    Try
     ' Renames the target back; any exception is swallowed and the queue is still rolled back.
     IO.File.Move(TargetFile, Me._originalName)
    Catch ex As Exception
     '... kann eigentlich nicht passieren
    End Try

    _Transactions.Rollback()
    _Tracer.funcOut()
   End If
  End Sub

  ''' <summary>
  ''' Shared per class; through the _Tracer override, base methods also log under this name.
  ''' </summary>
  Private Shared __Tracer As clsTraceNet = New clsTraceNet("FileMoveTransaction")

  Protected Overrides ReadOnly Property _Tracer As clsTraceNet
   Get
    Return __Tracer
   End Get
  End Property

 End Class
End Namespace
