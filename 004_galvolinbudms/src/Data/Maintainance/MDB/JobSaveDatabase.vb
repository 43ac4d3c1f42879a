' Backs up and compacts a Jet database file as two maintenance jobs that share one contract: the
' caller checks CanExecute, reads WhyCannotExecute when it is False, then calls Execute.
' SaveDatabase copies the source file into a "sik" folder, first moving any earlier backup aside
' under a timestamped name. JetCompactDatabase compacts into a temporary file, retrying while an
' MSysCompactError table is still present. It then compares total row counts before and after, and
' copies the result back over the original. Both jobs take their file paths from a string-keyed
' property dictionary and hold a DMSSystemLock around the file operations.
Imports galvolin.common.ramain
Imports galvolin.common.out.General
Imports galvolin.bu.dms.Locks
Imports System.Data.OleDb
Imports System.Windows.Forms


Namespace Data.Maintainance.MDB
    ''' <summary>
    ''' Maintenance job that copies the database file to a backup path. The paths are stored under
    ''' the "SourceFile" and "DestinationFile" keys, which Execute and CanExecute read back.
    ''' </summary>
    <JobName("SaveDatabase")>
    Friend Class SaveDatabase
        Implements IMaintainanceJob

#Region "Variables"
        ''' <summary>
        ''' User-facing message returned through WhyCannotExecute when the database file is still
        ''' reported as locked.
        ''' </summary>
        Const DBISLOCKED As String = "Die E-Akte oder der Postkorb ist noch an einem Arbeitsplatz oder an mehreren Arbeitsplätzen geöffnet. Zur Ausführung dieser Programmfunktion ist die E-Akte und ist der Postkorb an allen Arbeitsplätzen zu beenden."
        ''' <summary>
        ''' Reason for the last refusal or failure. CanExecute and Execute set it, and a successful
        ''' check clears it to Nothing.
        ''' </summary>
        Protected _WhyCannotExecute As String = Nothing
        Protected Friend _dataSource As DataSources.DMSDocumentSource_MDB = Nothing
        ''' <summary>
        ''' Backing store for GetProperty and SetProperty. Each job instance has its own dictionary,
        ''' filled by the constructors.
        ''' </summary>
        Private _Properties As New Dictionary(Of String, Object)
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Derives both paths from the data source. The source is DMSArchivPath +
        ''' DataArchivRelativeSubDir + DatabaseName, and the destination sits in a "sik" subfolder
        ''' of that same directory.
        ''' </summary>
        Public Sub New(ds As DataSources.DMSDocumentSource_MDB)
            If ds Is Nothing Then Throw New NullReferenceException("ds darf nich Null sein")
            _dataSource = ds
            If _dataSource IsNot Nothing Then
                Dim sSource As String = StringExtensions.CombinePath(
                   StringExtensions.CombinePath(
                   _dataSource.DMSArchivPath, _dataSource.DataArchivRelativeSubDir),
                   _dataSource.DatabaseName)
                SetProperty("SourceFile", sSource)
                ' The backup name joins RALeft(DatabaseName, 2), the source file's last write time
                ' as two-digit day, month and year, and the lower-case extension. Backups of the
                ' same source made on the same day therefore get the same name, and Execute moves
                ' the earlier one aside.
                SetProperty("DestinationFile",
                            StringExtensions.CombinePath(
                   StringExtensions.CombinePath(
                   StringExtensions.CombinePath(
                   _dataSource.DMSArchivPath,
                   _dataSource.DataArchivRelativeSubDir), "sik"),
                   String.Format("{0}{1:ddMMyy}{2}",
                   StringExtensions.RALeft(_dataSource.DatabaseName, 2),
                   System.IO.File.GetLastWriteTime(sSource),
                   RAFileHelper.GetFileExtensionLCase(_dataSource.DatabaseName)
                   )))
            End If
        End Sub

        ''' <summary>
        ''' Takes explicit paths instead of a data source; _dataSource stays Nothing in this case.
        ''' Null or empty arguments are rejected before anything is stored.
        ''' </summary>
        Public Sub New(sourceFilename As String, destinationFilename As String)
            If String.IsNullOrEmpty(sourceFilename) Then Throw New NullReferenceException("databaseFile darf nicht Null oder leer sein")
            SetProperty("SourceFile", sourceFilename.ToString)

            If String.IsNullOrEmpty(destinationFilename) Then Throw New NullReferenceException("destinationFilename darf nicht Null oder leer sein")
            SetProperty("DestinationFile", destinationFilename.ToString)

        End Sub
#End Region

#Region "Functions"
        Friend Const _NAME As String = "SaveDatabase"

        ''' <summary>
        ''' Refuses to run when the source is locked. Otherwise, under the single-instance lock, it
        ''' moves any existing backup into a timestamped history file and then copies the source to
        ''' the destination.
        ''' </summary>
        Public Overridable Function Execute() As Boolean Implements IMaintainanceJob.Execute
            _WhyCannotExecute = Nothing
            Dim sourceDB As String = CStr(GetProperty("SourceFile"))
            Dim destinationDB As String = CStr(GetProperty("DestinationFile"))
            ' The lock test comes before the system lock is taken, so a busy database never waits
            ' up to the lock timeout.
            If DataSources.JetEngine.IsDatabaseLocked(sourceDB) Then
                _WhyCannotExecute = DBISLOCKED
                Return False
            End If
            Dim lockObj As New DMSSystemLock()
            SystemLock._tracer.logInfo("SetSingleInstanceLock")
            ' The timeout argument computes to 600000. If the lock cannot be set, nothing is
            ' copied, and the result below only reflects whether a destination file already
            ' exists.
            If lockObj.SetSingleInstanceLock(10 * 60 * 1000) Then
                Try
                    'Nur BK löschen
                    If System.IO.File.Exists(destinationDB) Then
                        Try
                            ' The history name is "aa" plus the old backup's last write time (day,
                            ' month, year, then hour, minute, second) plus the source extension.
                            ' It is placed in a "sik" folder next to the source, which can differ
                            ' from the destination's folder when the path constructor was used.
                            Dim historySaveDB As String = StringExtensions.CombinePath(
                                StringExtensions.CombinePath(System.IO.Path.GetDirectoryName(sourceDB), "sik"),
                                String.Format("aa{0:ddMMyy_HHmmss}{1}", System.IO.File.GetLastWriteTime(destinationDB), System.IO.Path.GetExtension(sourceDB)))

                            ' The history path is passed to KillFile first because File.Move
                            ' throws when its target already exists.
                            galvolin.common.out.General.FileSystem.KillFile(historySaveDB, True)
                            System.IO.File.Move(destinationDB, historySaveDB)
                        Catch ex As Exception
                            ' A failure to move the old backup ends the job with False and a
                            ' message, so the existing backup is never overwritten.
                            Tools.ErrorMessage(ex, True)
                            _WhyCannotExecute = $"Zieldatenbank ist bereits vorhanden und kann nicht gelöscht werden: {ex.Message}"
                            Return False
                        End Try
                    Else
                        ' With no earlier backup, the target folder may not exist yet.
                        ' CreateDirectory does nothing when the folder is already there.
                        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(destinationDB))
                    End If

                    ' Copy is called without overwrite. It succeeds because the destination was
                    ' either just moved away or never existed.
                    System.IO.File.Copy(sourceDB, destinationDB)

                Catch ex As Exception
                    ' The reason is recorded before rethrowing, and the Finally block still
                    ' releases the system lock.
                    _WhyCannotExecute = ex.Message
                    Throw
                Finally
                    lockObj.ReleaseSingleInstanceLock()
                End Try
            End If
            Return System.IO.File.Exists(destinationDB)
        End Function

        Public Overridable ReadOnly Property Name() As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property
        Public Overridable ReadOnly Property DisplayName() As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Datenbank sichern"
            End Get
        End Property
        ''' <summary>
        ''' Allows execution only if the source file exists, at most one user is online, and the
        ''' file is not locked. For example, 3 online users give the refusal message with the number
        ''' 3.
        ''' </summary>
        Public ReadOnly Property CanExecute() As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Dim databaseFile As String = CStr(GetProperty("SourceFile"))
                If System.IO.File.Exists(databaseFile) Then
                    ' RABenutzerListe is disposed by the Using block on every return path inside
                    ' it.
                    Using ba As New RABenutzerListe(True)
                        Dim number = ba.Where(Function(b As IRABenutzer) b.IsBenutzerOnline).Count()
                        If number <= 1 Then
                            If DataSources.JetEngine.IsDatabaseLocked(databaseFile) Then
                                _WhyCannotExecute = DBISLOCKED
                                Return False
                            End If
                            _WhyCannotExecute = Nothing
                            Return True
                        End If
                        _WhyCannotExecute = String.Format("SELVOLIO wird an {0} Arbeitsplätzen ausgeführt.", number)
                        Return False
                    End Using
                End If
                _WhyCannotExecute = "Datenbankdatei existiert nicht"
                Return False
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute() As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _WhyCannotExecute
            End Get
        End Property

#End Region


#Region "IMaintainanceJobProperty"
        ''' <summary>
        ''' Returns Nothing for an unknown key, so CStr of a missing path yields Nothing rather than
        ''' throwing.
        ''' </summary>
        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Dim property_value As Object = Nothing
            _Properties.TryGetValue(propertyName, property_value)
            Return property_value
        End Function

        ''' <summary>
        ''' Removing before adding turns Add into a replace, so setting the same key twice keeps
        ''' only the last value.
        ''' </summary>
        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
            If _Properties.ContainsKey(propertyName) Then
                _Properties.Remove(propertyName)
            End If
            _Properties.Add(propertyName, value)
        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
#End Region

    End Class


    ''' <summary>
    ''' Maintenance job that compacts a Jet database in place. It verifies the result by comparing
    ''' row counts and asks the user what to do when the counts differ.
    ''' </summary>
    <JobName("JETCompactDatabase")>
    Friend Class JetCompactDatabase
        Implements IMaintainanceJob

#Region "Variables"
        Friend Const _NAME As String = "JETCompactDatabase"
        Private Const _MSG_NOTEQUALRECORDS_ As String = "Gesamtanzahl der Datensätze vor der Reorganisation entspricht nicht die Anzahl danach."
        Const DBISLOCKED As String = "Die E-Akte oder der Postkorb ist noch an einem Arbeitsplatz oder an mehreren Arbeitsplätzen geöffnet. Zur Ausführung dieser Programmfunktion ist die E-Akte und ist der Postkorb an allen Arbeitsplätzen zu beenden."
        Protected _WhyCannotExecute As String = Nothing
        Protected Friend _dataSource As DataSources.DMSDocumentSource_MDB = Nothing
        Private _Properties As New Dictionary(Of String, Object)
#End Region

#Region "Constructors"
        ''' <summary>
        ''' With a data source, the path is resolved later through GetDatabaseFullpath and the data
        ''' source's SecurityToken is used. With a plain path, the path is stored under
        ''' "DatabaseFile" and the token stays Nothing.
        ''' </summary>
        Public Sub New(ds As DataSources.DMSDocumentSource_MDB)
            If ds Is Nothing Then Throw New NullReferenceException("ds darf nich Null sein")
            _dataSource = ds
        End Sub
        Public Sub New(databaseFile As String)
            If String.IsNullOrEmpty(databaseFile) Then Throw New NullReferenceException("databaseFile darf nicht Null oder leer sein")
            SetProperty("DatabaseFile", databaseFile)
        End Sub
#End Region

#Region "Functions"

        ''' <summary>
        ''' Same checks as SaveDatabase.CanExecute: the file exists, at most one user is online, and
        ''' the file is not locked. Only the way the path is resolved differs.
        ''' </summary>
        Public ReadOnly Overridable Property CanExecute() As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Dim databaseFile As String
                If _dataSource IsNot Nothing Then
                    databaseFile = _dataSource.GetDatabaseFullpath()
                Else
                    databaseFile = CStr(GetProperty("DatabaseFile"))
                End If
                If System.IO.File.Exists(databaseFile) Then
                    Using ba As New RABenutzerListe(True)
                        Dim number = ba.Where(Function(b As IRABenutzer) b.IsBenutzerOnline).Count()
                        If number <= 1 Then
                            If DataSources.JetEngine.IsDatabaseLocked(databaseFile) Then
                                _WhyCannotExecute = DBISLOCKED
                                Return False
                            End If
                            _WhyCannotExecute = Nothing
                            Return True
                        End If
                        _WhyCannotExecute = String.Format("SELVOLIO wird an {0} Arbeitsplätzen ausgeführt.", number)
                        Return False
                    End Using
                End If
                _WhyCannotExecute = "Datenbankdatei existiert nicht"
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Flow: count rows, take the system lock, compact into a temporary file, count rows again,
        ''' then replace the original, keep it, or cancel. The temporary file is deleted and the
        ''' lock released in every case after the lock was obtained.
        ''' </summary>
        Public Overridable Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Dim lockObj As New DMSSystemLock()
            ' While the lock is being waited for, each WaitingForLock event asks
            ' ShouldStopCurrentOperation(1) whether to give up the wait.
            Dim waitingHandler As System.ComponentModel.CancelEventHandler =
                Sub(sender As Object, e As System.ComponentModel.CancelEventArgs)
                    e.Cancel = ExternCalls.ShouldStopCurrentOperation(1)
                End Sub
            AddHandler lockObj.WaitingForLock, waitingHandler

            _WhyCannotExecute = Nothing

            Dim srcfile As String
            If _dataSource IsNot Nothing Then
                srcfile = _dataSource.GetDatabaseFullpath()
            Else
                srcfile = CStr(GetProperty("DatabaseFile"))
            End If
            ' The size is recorded under a property key so callers can compare it with
            ' "DatabaseFile.SizeAfterCompact", which tryCompactDatabase sets. FileInfo.Length
            ' throws if the file does not exist.
            Me.SetProperty("DatabaseFile.SizeBeforeCompact", New System.IO.FileInfo(srcfile).Length)
            Dim destfile As String = Tools.GetTempFile(".mdb", "M1")

            Tools.EA_DeBug("JetCompactDatabase.Execute", "Before ->")
            Dim securityToken As Object = Nothing
            If _dataSource IsNot Nothing Then
                securityToken = _dataSource.SecurityToken
            End If
            ' The rows are counted before the lock is taken. A result of -1 means counting failed,
            ' and the later comparison is then skipped.
            Dim numberBefore = CountDataRowsInTables(srcfile, securityToken)
            Tools.EA_DeBug("JetCompactDatabase.Execute", "Before <-")

            Tools.EA_DeBug("JetCompactDatabase.Execute", "Compacting")
            If (lockObj.SetSingleInstanceLock(10 * 60 * 1000)) Then
                Try
                    ' a) compacting
                    Try
                        ' No cancellation token is passed, so a compaction started here runs
                        ' through all of its attempts.
                        Me.tryCompactDatabase(srcfile, destfile, securityToken, System.Threading.CancellationToken.None)
                    Catch ex As Exception
                        Throw
                    End Try
                    Tools.EA_DeBug("JetCompactDatabase.Execute", "After ->")
                    Dim numberAfter = CountDataRowsInTables(destfile, securityToken)
                    Tools.EA_DeBug("JetCompactDatabase.Execute", "After <-")

                    Tools.EA_DeBug("JetCompactDatabase.Execute", "Compare:", numberBefore.ToString(), numberAfter.ToString())
                    Dim dlgresult As DialogResult = DialogResult.Yes
                    ' A mismatch opens a Yes/No/Cancel prompt with No as the default button. For
                    ' example, 1200 rows before and 1198 after opens the prompt, while a failed
                    ' count (-1) before skips it and dlgresult stays Yes.
                    If Not numberBefore < 0 Then
                        If Not numberBefore.Equals(numberAfter) Then
                            dlgresult = MessageBox.Show(String.Format("{0}. Wollen Sie trotzdem die reorganisierte Datenbank verwenden?", _MSG_NOTEQUALRECORDS_), Me.DisplayName, MessageBoxButtons.YesNoCancel,
                                  MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification)
                        End If
                    End If
                    ' Yes replaces the original, No keeps the original but still reports success,
                    ' and Cancel reports failure with the mismatch message.
                    Select Case dlgresult
                        Case DialogResult.Yes
                            ' The original is removed first because the Copy below does not
                            ' overwrite.
                            Tools.KillFileEvenOnProcessEnd(srcfile)
                            System.IO.File.Copy(destfile, srcfile)
                            Return True

                        Case DialogResult.No
                            Return True

                        Case DialogResult.Cancel
                            _WhyCannotExecute = _MSG_NOTEQUALRECORDS_
                            Return False
                    End Select
                Catch ex As Exception
                    ' A reason already set by tryCompactDatabase, which is more specific, is kept
                    ' instead of the raw exception message.
                    If String.IsNullOrEmpty(_WhyCannotExecute) Then
                        _WhyCannotExecute = ex.Message
                    End If
                    Throw
                Finally
                    ' The compacted temporary file is discarded on every exit path. By then it has
                    ' either been copied over the original or rejected.
                    Tools.KillFileSilentlyEvenOnProcessEnd(destfile)
                    lockObj.ReleaseSingleInstanceLock()
                End Try
            Else
                _WhyCannotExecute = "Exklusivsperre konnte nicht gesetzt werden"
                Tools.EA_DeBug("JetCompactDatabase.Execute", _WhyCannotExecute)
            End If
            RemoveHandler lockObj.WaitingForLock, waitingHandler
            Return False
        End Function

        ''' <summary>
        ''' Makes up to six compaction passes. A pass whose output still contains MSysCompactError
        ''' feeds that output into the next pass. The first clean output is moved to
        ''' dbDestinationFilename, and its size is stored in the properties.
        ''' </summary>
        Friend Sub tryCompactDatabase(sbSourceFilename As String, dbDestinationFilename As String, securityToken As Object, token As System.Threading.CancellationToken)
            Dim maxCounter = 6
            ' This first check only writes a debug entry and does not change the flow.
            If checkMSysCompactError(sbSourceFilename, securityToken, token, False) Then
                Tools.EA_DeBug(NameOf(tryCompactDatabase), $"MSysCompactError exists!!!, Input: [{sbSourceFilename}]")
            Else
                Tools.EA_DeBug(NameOf(tryCompactDatabase), $"MSysCompactError does not exist. Input: [{sbSourceFilename}]")
            End If

            Dim source = sbSourceFilename
            Dim destination As String
            Dim listTempDBtoDrop As New List(Of String)
            Try
                For attempt = 1 To maxCounter
                    ' The cancellation check sits outside the inner Try, so a cancellation here
                    ' leaves the loop instead of being treated as a failed attempt.
                    token.ThrowIfCancellationRequested()
                    Try
                        Tools.EA_DeBug(NameOf(tryCompactDatabase), $"{attempt}. Try")
                        ' Each pass writes to its own file, for example "<dest>.1-Try" and then
                        ' "<dest>.2-Try", so a pass never overwrites its own input.
                        destination = dbDestinationFilename & $".{attempt}-Try"
                        Using eng As New DataSources.JetEngine
                            eng.CompactDatabase(source, destination, securityToken)
                        End Using

                        If checkMSysCompactError(destination, securityToken, token, False) Then
                            token.ThrowIfCancellationRequested()
                            Tools.EA_DeBug(NameOf(tryCompactDatabase), $"After {attempt}. Try: MSysCompactError still exists!!!")

                            ' After the sixth pass still shows the table, a TimeoutException is
                            ' thrown. The inner Catch receives it, replaces the reason with the
                            ' general compaction message, and rethrows it.
                            If (attempt = maxCounter) Then
                                _WhyCannotExecute = $"Fehler nach {attempt}. Versuch die Datenbank zu reparieren und zu komprimieren."
                                Throw New TimeoutException(_WhyCannotExecute)
                            Else
                                ' Before the final pass, the table is dropped from the fifth
                                ' output, so the sixth pass compacts a file without it.
                                If (attempt = maxCounter - 1) Then
                                    Tools.EA_DeBug(NameOf(tryCompactDatabase), $"After {attempt}. Try: MSysCompactError forced dropping...")
                                    dropMSysCompactError(destination, securityToken)
                                    Tools.EA_DeBug(NameOf(tryCompactDatabase), $"After {attempt}. Try: MSysCompactError forced dropped!!!")
                                End If
                            End If
                            ' The flawed output becomes the next input and is queued for deletion.
                            ' For example, if pass 1 is flawed and pass 2 is clean, "<dest>.1-Try"
                            ' is deleted in Finally and "<dest>.2-Try" is moved to dest.
                            source = destination
                            listTempDBtoDrop.Add(source)
                            Continue For
                        End If
                        ' File.Move throws when its target exists, so any earlier destination file
                        ' is deleted first.
                        If IO.File.Exists(dbDestinationFilename) Then
                            'Remove destination
                            IO.File.Delete(dbDestinationFilename)
                        End If
                        IO.File.Move(destination, dbDestinationFilename)
                        Me.SetProperty("DatabaseFile.SizeAfterCompact", New System.IO.FileInfo(dbDestinationFilename).Length)
                        Return
                    Catch ex As Exception
                        Tools.EA_DeBug(NameOf(tryCompactDatabase), $"{attempt}. Try Error", ex.Message)
                        If (attempt = maxCounter) Then
                            _WhyCannotExecute = $"Fehler beim Versuch die Datenbank zu reparieren und zu komprimieren: {Tools.GetMessegesFromException(ex)}"
                            Throw ex
                        End If
                    End Try
                Next
            Finally
                ' Removes only the intermediate outputs that were recorded. The input file and the
                ' moved final file are not in this list.
                For Each tempDB In listTempDBtoDrop
                    Tools.KillFileSilentlyEvenOnProcessEnd(tempDB)
                Next
            End Try
        End Sub

        ''' <summary>
        ''' Scans the schema's "Tables" rows of type "TABLE" for MSysCompactError, comparing names
        ''' case-insensitively. With bAutoDropTable set, it drops the table over the same open
        ''' connection. A cancellation stops the scan and returns whatever was found so far.
        ''' </summary>
        Friend Function checkMSysCompactError(sDBFile As String, securityToken As Object, token As Threading.CancellationToken, Optional bAutoDropTable As Boolean = False) As Boolean
            Dim bFound As Boolean = False
            Using connection = New OleDbConnection(DataSources.JetEngine.GetConnectionString(sDBFile, securityToken))
                connection.Open()
                Using table As DataTable = connection.GetSchema("Tables")
                    For Each row As DataRow In table.Rows
                        If token.IsCancellationRequested Then Exit For
                        If row(table.Columns.IndexOf("TABLE_TYPE")).Equals("TABLE") Then
                            If row(table.Columns.IndexOf("TABLE_NAME")).ToString.Equals("MSysCompactError", StringComparison.CurrentCultureIgnoreCase) Then
                                bFound = True
                                If Not bAutoDropTable Then
                                    Exit For
                                Else
                                    Me.dropMSysCompactError(connection, sDBFile)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End Using
                connection.Close()
            End Using
            Return bFound
        End Function

        ''' <summary>
        ''' Opens its own connection for the path and delegates to the overload that takes a
        ''' connection.
        ''' </summary>
        Friend Sub dropMSysCompactError(sDBFile As String, securityToken As Object)
            Using connection = New OleDbConnection(DataSources.JetEngine.GetConnectionString(sDBFile, securityToken))
                connection.Open()
                Me.dropMSysCompactError(connection, sDBFile)
                connection.Close()
            End Using
        End Sub
        ''' <summary>
        ''' Runs DROP TABLE MSysCompactError on an already open connection, which is why
        ''' checkMSysCompactError can call it inside its schema scan.
        ''' </summary>
        Friend Sub dropMSysCompactError(con As OleDbConnection, sDBFile As String)
            Using cmd As OleDbCommand = con.CreateCommand
                cmd.CommandText = "DROP TABLE MSysCompactError"
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Sums count(*) over every schema row of type "TABLE". For example, tables with 100 and
        ''' 250 rows give 350. Any error shows a message and returns -1, which Execute reads as "no
        ''' comparison possible".
        ''' </summary>
        Private Function CountDataRowsInTables(dbFilename As String, securityToken As Object) As Long
            Dim res As Long = 0
            Try
                Using connection = New OleDbConnection(DataSources.JetEngine.GetConnectionString(dbFilename, securityToken))
                    connection.Open()
                    Using table As DataTable = connection.GetSchema("Tables")
                        For Each row As DataRow In table.Rows
                            If row(table.Columns.IndexOf("TABLE_TYPE")).Equals("TABLE") Then
                                Using command As OleDbCommand = connection.CreateCommand
                                    command.CommandType = CommandType.Text
                                    Dim tn As String = row(table.Columns.IndexOf("TABLE_NAME")).ToString
                                    ' The brackets allow table names that contain spaces or
                                    ' reserved words.
                                    command.CommandText = $"select count(*) from [{tn}];"
                                    Dim count = CLng(command.ExecuteScalar)
                                    Tools.EA_DeBug("CountDataRowsInTables", tn, count.ToString)
                                    res += count
                                End Using
                            End If
                        Next
                    End Using
                    connection.Close()
                End Using
            Catch ex As Exception
                Tools.ErrorMessage(ex)
                res = -1
            End Try
            Return res
        End Function
        ''' <summary>
        ''' Writes each row of the table to the console as column = value pairs, followed by a
        ''' separator line.
        ''' </summary>
        Private Sub DisplayData(table As DataTable)
            For Each row As DataRow In table.Rows
                For Each col As DataColumn In table.Columns
                    Console.WriteLine("{0} = {1}", col.ColumnName, row(col))
                Next
                Console.WriteLine("============================")
            Next
        End Sub

        Public Overridable ReadOnly Property Name() As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property


        Public Overridable ReadOnly Property DisplayName() As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Datenbank reorganisieren"
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute() As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _WhyCannotExecute
            End Get
        End Property


        ''' <summary>
        ''' Same replace-on-set dictionary pattern as in SaveDatabase. The keys used here are
        ''' "DatabaseFile", "DatabaseFile.SizeBeforeCompact" and "DatabaseFile.SizeAfterCompact".
        ''' </summary>
        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Dim property_value As Object = Nothing
            _Properties.TryGetValue(propertyName, property_value)
            Return property_value
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
            If _Properties.ContainsKey(propertyName) Then
                _Properties.Remove(propertyName)
            End If
            _Properties.Add(propertyName, value)
        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
#End Region

    End Class
End Namespace
