' Runs a maintenance job that brings document-tray entries in tblElo_Verfuegt into line with
' document status in tblElo_AktenArchiv. Execute takes the single-instance system lock, and DoWork
' then reads the update markers and runs its steps in a fixed order: log the active '?' rows,
' separate dummy rows from real ones once, mark tray rows as done for positive-status documents,
' handle negative-status documents, and delete empty rows. The steps share the Cancel flag, which
' both Progress subscribers and WaitingForLock handlers can set. Batched row changes are written
' through the Verfügung structure's Save.
Imports System.Data.Common
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports Selvolio.EAkte.Library.Utility
Imports galvolin.bu.dms.Data.FileSystem
Imports Selvolio.Utilities.FileIO
Imports Selvolio.Utilities.SystemTray.TrayNotify
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain

Namespace Data.Maintainance.SQL

  ''' <summary>
  ''' The job name attribute and the Name property both use _NAME, so the job is looked up by that
  ''' constant.
  ''' </summary>
  <JobName(CheckPostkorb._NAME)>
  Friend Class CheckPostkorb
    Implements IMaintainanceJob, IProgress
#Region "Fields"
    ''' <summary>
    ''' Reason reported by WhyCannotExecute; it is set when the lock is not obtained or when DoWork
    ''' throws, and is empty until then.
    ''' </summary>
    Private _reason As String
#End Region

    ''' <summary>
    ''' Every step reads and writes through this SQL source; the shared helpers below take it as a
    ''' parameter so they can be called without an instance.
    ''' </summary>
    Protected Friend _dataSource As DataSources.DMSDocumentSource_SQL

    Sub New(ds As DataSources.DMSDocumentSource_SQL)
      _dataSource = ds
    End Sub

    Private _logger As log4net.ILog
    ''' <summary>
    ''' Shared tracer, used both by instance logging and by the Friend Shared helpers.
    ''' </summary>
    Private Shared _tracer As New clsTraceNet(_NAME)
    ''' <summary>
    ''' Cancel reads and writes this value; it is set from Progress subscribers and from the
    ''' lock-wait handler and is checked between steps.
    ''' </summary>
    Private _Cancel As SyncValue(Of Boolean) = New SyncValue(Of Boolean)()

#Region "public Properties and Methods"

    Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJobBase.CanExecute
      Get
        Return True
      End Get
    End Property

    Public Overridable ReadOnly Property DisplayName As String Implements IMaintainanceJobBase.DisplayName
      Get
        Return "Postkorb prüfen"
      End Get
    End Property

    Public Function Execute() As Boolean Implements IMaintainanceJobBase.Execute
      Return Invoke()
    End Function

    Public Overridable ReadOnly Property Name As String Implements IMaintainanceJobBase.Name
      Get
        Return _NAME
      End Get
    End Property

    ''' <summary>
    ''' Empty until Execute has failed once; CanExecute always returns True, so this is only filled
    ''' in after a run.
    ''' </summary>
    Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJobBase.WhyCannotExecute
      Get
        Return _reason
      End Get
    End Property

    ''' <summary>
    ''' The job has no configurable properties: GetProperty always returns Nothing and SetProperty
    ''' ignores its input.
    ''' </summary>
    Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
      Return Nothing
    End Function

    Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
    End Sub

    ''' <summary>
    ''' Forwarded from the data source's system lock while Invoke waits; a handler that sets
    ''' e.Cancel also cancels this job.
    ''' </summary>
    Public Event WaitingForLock(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)


    ''' <summary>
    ''' See "ICancelable".
    ''' </summary>
    Public Property Cancel As Boolean Implements ICancelable.Cancel
      Get
        Return _Cancel.Value
      End Get
      Set(value As Boolean)
        _Cancel.Value = value
      End Set
    End Property

    Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
      Get
        Return Me._dataSource
      End Get
    End Property

    ''' <summary>
    ''' Raised with one ProgressEventArgs per step; a subscriber can set e.Cancel to stop the
    ''' running step and the ones after it.
    ''' </summary>
    Public Event Progress(ByVal sender As Object, ByVal e As ProgressEventArgs) Implements IProgress.Progress

#End Region

#Region "Private Properties and Methods"

    ''' <summary>
    ''' Returns False when the lock cannot be taken or when DoWork throws. In both cases _reason
    ''' explains why, and a reason that is already set is kept over the exception text.
    ''' </summary>
    Private Function Invoke() As Boolean
      ' The handler is attached before locking so that lock-wait notifications raised during
      ' SetSingleInstanceLock reach this job's listeners.
      AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
      ' All maintenance work runs only under the single-instance lock; the argument is passed
      ' through to the lock unchanged.
      If DataSource.SystemLock.SetSingleInstanceLock(600000) Then
        Try
          Return DoWork()

        Catch ex As Exception
          ' Errors are logged here and turned into a False result instead of being passed on to
          ' the caller.
          LogError(ex)
          If String.IsNullOrEmpty(_reason) Then
            _reason = Tools.GetMessegesFromException(ex)
          End If
          Return False
        Finally
          ' The lock is released and the handler detached whether DoWork succeeded, returned or
          ' threw.
          DataSource.SystemLock.ReleaseSingleInstanceLock()
          RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
        End Try
      Else
        _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"
        Return False
      End If

    End Function

    ''' <summary>
    ''' Passes the lock-wait event on to this job's subscribers, then takes their decision so later
    ''' steps see Cancel.
    ''' </summary>
    Private Sub CancelEventHandler(sender As Object, e As System.ComponentModel.CancelEventArgs)
      RaiseEvent WaitingForLock(sender, e)
      Me.Cancel = e.Cancel
    End Sub


    ''' <summary>
    ''' The update markers decide which one-time steps run. CheckDataUpdate with one argument reads
    ''' a marker, and with True it records it. The function returns True whenever no exception
    ''' occurs, including after a cancel.
    ''' </summary>
    Private Function DoWork() As Boolean
      _migratedToDummyVerf = _dataSource.CheckDataUpdate("D1.04")
      _hasUpdatedMarch2022 = _dataSource.CheckDataUpdate("V2203")
      _hasUpdatedApril2022 = _dataSource.CheckDataUpdate("V2204")
      ' Example: if the V2203 marker is missing, conversion is allowed only when D1.04 is also
      ' missing; if V2203 is set but V2204 is not, it is allowed; if both are set, it is not.
      If Not _hasUpdatedMarch2022 Then
        _allowConvertingNegStatusToDummies = Not _migratedToDummyVerf
      Else
        If Not _hasUpdatedApril2022 Then
          _allowConvertingNegStatusToDummies = True
        Else
          _allowConvertingNegStatusToDummies = False
        End If
      End If

      ' Runs before any change so that the protocol shows the '?' rows as they were before this
      ' run.
      HTH_Protokoll_AlleAktivenVerfügungen()

      ' All write steps share one write connection scope; the helpers open nested WriteConnection
      ' scopes on the same source.
      Using New WriteConnection(DataSource)
        ' Separation runs once. Its marker is recorded straight after, so a later failure or
        ' cancel in this run does not repeat it.
        If Not _hasUpdatedMarch2022 Then
          Me._SeperateDummiesFromReal()
          _dataSource.CheckDataUpdate("V2203", True)
        End If
        ' Each later step checks Cancel, because the step before may have been stopped by a
        ' Progress subscriber.
        If Not Me.Cancel Then
          SetAllPostkorbVerfügungenAsErledigtForPositiveStatus()
        End If

        If Not Me.Cancel Then
          HandleAllNegativeStatusDocumentsAndCreatePostkorbVerf()
        End If

        If Not Me.Cancel Then
          DeleteEmptyVerfuegungen()
        End If
      End Using

      ' These markers are recorded after the steps, so the checks at the top of DoWork see them as
      ' done on the next run.
      If Not _migratedToDummyVerf Then
        _dataSource.CheckDataUpdate("D1.04", True)
      End If
      If Not _hasUpdatedApril2022 Then
        _dataSource.CheckDataUpdate("V2204", True)
      End If

      Return True
    End Function

    Private Sub DeleteEmptyVerfuegungen()
      DeleteEmptyVerfuegungen(Me._dataSource)
    End Sub

    ''' <summary>
    ''' Returns the number of rows removed in two passes. For example, 3 rows deleted by SQL plus 2
    ''' deleted through the document object returns 5.
    ''' </summary>
    Friend Shared Function DeleteEmptyVerfuegungen(ds As DataSources.DMSDocumentSource_SQL) As Integer
      _tracer.funcIn()
      Dim cntUpdate% = 0

      Using New WriteConnection(ds)
        Using Sql = ds.Connection.CreateCommand
          Sql.Transaction = ds.m_Transaction
          Sql.CommandTimeout = 1 * 60 * 60 ' 1 Stunde
          ' First pass: rows that have neither a file name nor text, with Art between -999 and
          ' 999, are deleted directly in SQL.
          Sql.CommandText = "DELETE FROM tblElo_Verfuegt WHERE ((DATEINAME='') OR (DATEINAME IS NULL)) AND ((tblElo_Verfuegt.Text = '') OR (tblElo_Verfuegt.Text IS NULL)) AND (Art<1000) AND (Art>-1000);"
          Dim lResult = Sql.ExecuteNonQuery()
          cntUpdate += lResult
          _tracer.logInfo("Es wurden {0} Datensätze mit leeren Texten und leeren Dateinamen gelöscht", lResult)
        End Using

        ' Second pass: rows that do have a file (not '?') but empty text are collected first and
        ' deleted after the reader is closed.
        Dim DeleteListe = New LinkedList(Of DMSDocumentVefuegungFields)
        Using factory = ds.CreatConnectionCreator
          Using Sql = factory.CreateCommand
            Sql.Transaction = ds.m_Transaction
            Sql.CommandTimeout = Main.Settings.iCommandTimeout
            ' Art is limited to the same range as the first pass; the '?' placeholder rows are
            ' left out here.
            Sql.CommandText = "SELECT * From tblElo_Verfuegt WHERE (Art<1000) AND (Art>-1000) AND (DATEINAME<>'?') AND Not (DATEINAME IS NULL) AND ((tblElo_Verfuegt.Text = '') OR (tblElo_Verfuegt.Text IS NULL));"
            Using rdr = Sql.ExecuteReader()
              Dim drr = New DataRowReaderForDatareader
              Do While rdr.Read
                drr.DataReader = rdr
                Dim verf = ds.VerfuegungFieldsFromDatarow(drr)
                ' Checked again with IsNullOrWhiteSpace, so text made only of blanks is also
                ' deleted even though the SQL only matched '' or NULL.
                If String.IsNullOrWhiteSpace(verf.Text) Then
                  DeleteListe.AddLast(verf)
                End If
              Loop
            End Using
          End Using
        End Using
        If DeleteListe.Any Then
          For Each item In DeleteListe
            ' These rows are deleted through DMSDocumentVerfuegung instead of SQL, with IsDeleted
            ' set before calling Delete.
            Using DMSVerf As New DMSDocumentVerfuegung(ds, item)
              DMSVerf.IsDeleted = True
              DMSVerf.Delete()
            End Using
          Next
          _tracer.logInfo("Es wurden {0} Datensätze mit leeren Texten mit vorhandenen Dateien gelöscht", DeleteListe.Count)
          cntUpdate += DeleteListe.Count
        End If

      End Using
      _tracer.funcOut("result={0}", cntUpdate)
      Return cntUpdate
    End Function

    ''' <summary>
    ''' Runs only while the V2203 marker is missing and adds up the rows changed by both separation
    ''' passes for the trace.
    ''' </summary>
    Private Sub _SeperateDummiesFromReal()
      _tracer.funcIn()

      Dim UpdateCount = SeperateActiveDummiesFromReal(_dataSource)

      UpdateCount += SeperateNonActiveDummiesFromReal(_dataSource)

      _tracer.funcOut("Count updated = {0}", UpdateCount)

    End Sub

    ''' <summary>
    ''' Clears the file name of '?' rows created on or after the date passed as Erstellt whose text
    ''' is not empty and not one of the listed short codes, so these rows count as real entries
    ''' rather than dummies. Returns the number of rows updated.
    ''' </summary>
    Friend Shared Function SeperateActiveDummiesFromReal(ds As DataSources.DMSDocumentSource_SQL) As Integer

      Using WriteConnection As New WriteConnection(ds)
        Try
          Dim listOfVerfuegungWithFile As CommandBuilder.CommandParameter() = {
            New CommandBuilder.CommandParameter("DATEINAME", "?"),
            New CommandBuilder.CommandParameter("Erstellt", ds.DateToSqlDBStringDate(New Date(2022, 3, 1))) With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.GreaterThaOrEqual},
            New CommandBuilder.CommandParameter("(Art<1000) And (Art > -1000) And (NOT tblElo_Verfuegt.TEXT IS NULL) And (tblElo_Verfuegt.TEXT Not IN ('', 'ck', 'nkb', 'nka', 'nz', 'dk'))", "") With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.AsIs}
          }
          ' The SET clause and the third WHERE parameter use AsIs, so their text is placed in the
          ' SQL as written and the empty value is not used.
          Using UpdateCommand = ds.CreateUpdateCommand("tblElo_Verfuegt",
                                                      {New CommandBuilder.CommandParameter("DATEINAME=''", "") With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.AsIs}},
                                                      listOfVerfuegungWithFile)
            UpdateCommand.CommandTimeout = 1 * 60 * 60 ' 1 Stunde
            Return UpdateCommand.ExecuteNonQuery()
          End Using
        Catch ex As Exception
          Throw
        End Try
      End Using
    End Function

    ''' <summary>
    ''' Turns negative-Art rows with a real file and text starting with NZ, DK, CK, NKA or NKB into
    ''' '?' dummy rows and deletes their files. Returns the number of rows updated.
    ''' </summary>
    Friend Shared Function SeperateNonActiveDummiesFromReal(ds As DataSources.DMSDocumentSource_SQL) As Integer
      Using WriteConnection As New WriteConnection(ds)
        ' Nr and file name are read in full before any update, because the reader's command must
        ' be finished before batches are written.
        Dim tblMigrateingList As New LinkedList(Of (Nr%, Dateiname$))
        Using factory = ds.CreatConnectionCreator()
          Using cmd = factory.CreateCommand
            cmd.CommandText = "SELECT tblElo_Verfuegt.NR, tblElo_Verfuegt.DATEINAME FROM tblElo_Verfuegt WHERE (tblElo_Verfuegt.Art<0) AND (tblElo_Verfuegt.Art>-1000) AND (tblElo_Verfuegt.DATEINAME <> '?') AND ((tblElo_Verfuegt.TEXT Like 'NZ%') OR (tblElo_Verfuegt.TEXT Like 'DK%') OR (tblElo_Verfuegt.TEXT Like 'CK%') OR (tblElo_Verfuegt.TEXT Like 'NKA%') OR (tblElo_Verfuegt.TEXT Like 'NKB%')) "
            cmd.CommandTimeout = 1800
            Using rdr = cmd.ExecuteReader
              Do While rdr?.Read
                tblMigrateingList.AddLast((rdr.GetInt32(0), rdr.GetString(1)))
              Loop
            End Using
          End Using
        End Using
        Try
          Dim cnt As Integer = 0
          ' Each group from ToSlices(50) is updated in its own transaction, so a failure rolls
          ' back only the group in progress; groups already committed stay written.
          For Each listOfData In tblMigrateingList.ToSlices(50)
            ds.BeginTransaction()
            Using UpdateCommand = ds.CreateUpdateCommand("tblElo_Verfuegt",
                                                        {New CommandBuilder.CommandParameter("Dateiname", "?")},
                                                        {New CommandBuilder.CommandParameter(String.Format("(tblElo_Verfuegt.Nr IN ({0}))", String.Join(",", listOfData.Select(Function(item) item.Nr))), "") With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.AsIs}})
              UpdateCommand.CommandTimeout = Main.Settings.iCommandTimeout
              cnt += UpdateCommand.ExecuteNonQuery()
            End Using
            ' Files are deleted only after their rows are committed, so a rolled-back group keeps
            ' its files.
            ds.Commit()
            For Each item In listOfData
              Dim verfName = IO.Path.Combine(ds.TheVerfFileDir, item.Dateiname)
              If ds.IoFile.Exists(verfName) Then
                Try
                  ds.IoFile.Delete(verfName)
                Catch ex As Exception
                  ' A file that cannot be deleted is only logged; the row stays a dummy and the
                  ' loop moves on.
                  TraceLogger.LogError(ex)
                End Try
              End If
            Next
          Next
          Return cnt
        Catch ex As Exception
          ds.Rollback()
          Throw
        End Try
      End Using
    End Function

#End Region

#Region "Hilfsfunktionen"

    ''' <summary>
    ''' Writes one protocol line for each active '?' row (Art between -999 and 999) to
    ''' prot_Verf.txt, and does nothing when the protocol is switched off.
    ''' </summary>
    Private Sub HTH_Protokoll_AlleAktivenVerfügungen()
      Dim HTHLogger = InitHTHLogger(StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "ar\prot_Verf.txt"))
      If HTHLogger Is Nothing Then
        Exit Sub
      End If
      Dim sql = "SELECT * FROM tblElo_Verfuegt WHERE tblElo_Verfuegt.Art<1000 AND tblElo_Verfuegt.Art>-1000 AND tblElo_Verfuegt.dateiname='?';"

      ' Reading uses a separate read-only connection, which is closed in Finally even if a row
      ' fails to convert.
      Dim cnn = _dataSource.OpenReadOnlyConnection
      Try
        Using cmd = cnn.CreateCommand
          cmd.CommandText = sql
          cmd.CommandType = CommandType.Text
          cmd.CommandTimeout = Main.Settings.iCommandTimeout
          Using rdr As DbDataReader = cmd.ExecuteReader
            Do While rdr.Read
              HTH_WriteLogLine(HTHLogger, rdr("Art"), rdr("Erstellt"), rdr("DokumentID"), rdr("vonBenutzer"), rdr("text"))
            Loop
          End Using
        End Using
      Finally
        ' Flushed in Finally so that lines written before an error still reach the file.
        HTHLogger.logFlush()
        _dataSource.CloseConnection(cnn)
      End Try
    End Sub

    ''' <summary>
    ''' For documents whose QUELLE and Status are both non-negative, every open '?' row with Art
    ''' from 0 to 999 is marked done by making its Art negative.
    ''' </summary>
    Private Sub SetAllPostkorbVerfügungenAsErledigtForPositiveStatus()
      Dim sqlSelect = "select v.NR, v.Art from tblElo_AktenArchiv as a, tblElo_Verfuegt as v Where a.Nr=v.DokumentID AND a.QUELLE > -1 AND a.Status > -1 And v.Art < 1000  And v.Art > -1 AND v.Dateiname='?'"
      Dim tblUpdate As New LinkedList(Of Verfügung)()
      Dim cnn = _dataSource.OpenReadOnlyConnection
      Try
        ' The count sets ProgressMax; when it is zero the reader and its events are skipped
        ' entirely.
        Dim count = _dataSource.GetCount(cnn, sqlSelect)
        If count > 0 Then
          Dim e = New ProgressEventArgs With {.ProgressMax = count, .InfoText = "Prüfe auf Postkorb ohne Verfügung"}
          Using Sql = cnn.CreateCommand
            Sql.CommandText = sqlSelect
            Sql.CommandType = CommandType.Text
            Sql.CommandTimeout = Main.Settings.iCommandTimeout
            Using rdr As DbDataReader = Sql.ExecuteReader
              Do While rdr.Read
                ' Progress is raised before each row is handled, so ProgressCurrent gives the
                ' number of rows already finished.
                RaiseEvent Progress(Me, e)
                ' A cancel from either the event arguments or the shared flag ends the step and
                ' stores the cancel in Cancel for DoWork's later checks.
                If e.Cancel Or Cancel Then
                  Cancel = True
                  Exit Sub
                End If
                ' Example: Art 5 becomes -5. Art 0 cannot be negated, so it becomes -499 instead.
                Dim lArt% = rdr("Art")
                If lArt > 0 Then
                  tblUpdate.AddLast(New Verfügung With {.Nr = CType(rdr("Nr"), Integer),
                                                        .Art = -lArt})
                ElseIf lArt = 0 Then
                  tblUpdate.AddLast(New Verfügung With {.Nr = CType(rdr("Nr"), Integer),
                                                        .Art = -499})
                End If
                ' Writes and clears the batch once it exceeds 100 rows, which happens at 101, so
                ' each Save transaction stays small.
                If tblUpdate.Count > 100 Then
                  saveVerfuegungen(_dataSource, tblUpdate)
                  tblUpdate.Clear()
                End If
                e.ProgressCurrent += 1
              Loop
              ' Whatever is left after the loop is written before the final Progress event.
              If tblUpdate.Any Then
                saveVerfuegungen(_dataSource, tblUpdate)
                tblUpdate.Clear()
              End If
              RaiseEvent Progress(Me, e)
              If e.Cancel Or Cancel Then
                Cancel = True
                Exit Sub
              End If
            End Using
          End Using
        End If
      Finally
        _dataSource.CloseConnection(cnn)
      End Try
    End Sub

    ''' <summary>
    ''' Writes a batch through Verfügung.Save on ds.Clone() rather than on the passed source, and
    ''' disposes the clone and its connection creator afterwards.
    ''' </summary>
    Private Sub saveVerfuegungen(ds As DMSDocumentSource_SQL, items As IEnumerable(Of Verfügung))
      Using ds1 As DMSDocumentSource_SQL = ds.Clone(), factory = ds1.CreatConnectionCreator
        Verfügung.Save(ds1, items)
      End Using
    End Sub

    ''' <summary>
    ''' Goes through every document with Status below 0 and decides, from its tray rows, whether to
    ''' insert a '?' row, close open ones, flip the status to positive, or leave it as it is.
    ''' </summary>
    Private Sub HandleAllNegativeStatusDocumentsAndCreatePostkorbVerf()
      Dim HTHLogger = InitHTHLogger(StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, "ar\prot_VerfK.txt"))
      Dim sql = "SELECT tblElo_AktenArchiv.NR, tblElo_AktenArchiv.Benutzer, tblElo_AktenArchiv.Version, tblElo_AktenArchiv.AktenNr , tblElo_AktenArchiv.Jahrgang, tblElo_AktenArchiv.UAKTE, tblElo_AktenArchiv.pool, tblElo_AktenArchiv.Bemerkung, tblElo_AktenArchiv.dateiname FROM tblElo_AktenArchiv WHERE tblElo_AktenArchiv.Status < 0;"
      ' Filled in per document through String.Format with its integer Nr.
      Dim sqlLoadVerf = "SELECT * FROM tblElo_Verfuegt WHERE tblElo_Verfuegt.Art<1000 AND tblElo_Verfuegt.Art>-1000 AND tblElo_Verfuegt.DokumentID = {0};"
      Dim tblUpdate As New LinkedList(Of Verfügung)()
      Dim StatusToPositive As New LinkedList(Of Integer)()

      Dim cnn = _dataSource.OpenReadOnlyConnection
      Try
        ' Counts the same rows as the main query, so ProgressMax matches the number of loop
        ' passes.
        Dim count = _dataSource.GetCount(cnn, "SELECT NR FROM tblElo_AktenArchiv WHERE tblElo_AktenArchiv.Status < 0")

        If count > 0 Then
          Dim e = New ProgressEventArgs With {.ProgressMax = count, .InfoText = "Prüfe auf Postkorb ohne Verfügung"}
          Using SqlDocument = cnn.CreateCommand

            SqlDocument.CommandText = sql
            SqlDocument.CommandType = CommandType.Text
            SqlDocument.CommandTimeout = Main.Settings.iCommandTimeout

            Using rdrDocument As DbDataReader = SqlDocument.ExecuteReader
              ' A second read-only connection serves the per-document queries, because the first
              ' one is still busy with the open document reader.
              Dim cnnSubQuery = _dataSource.OpenReadOnlyConnection
              Try

                Do While rdrDocument.Read

                  RaiseEvent Progress(Me, e)
                  If e.Cancel Or Cancel Then
                    Cancel = True
                    Exit Sub
                  End If

                  Using SqlloadVerfügungen = cnnSubQuery.CreateCommand
                    Dim IDofCurrentDocument = CType(rdrDocument("Nr"), Integer)
                    SqlloadVerfügungen.CommandText = String.Format(sqlLoadVerf, IDofCurrentDocument)
                    SqlloadVerfügungen.CommandType = CommandType.Text
                    SqlloadVerfügungen.CommandTimeout = Main.Settings.iCommandTimeout
                    Using dataTblForVerfügungen As DataTable = _dataSource.GetDataTable(SqlloadVerfügungen)
                      ' Set when a row with a real file has Art above 0.
                      Dim bEPKVerfuegungVorhanden As Boolean = False
                      ' Stays True only while no '?' row exists for the document.
                      Dim bUnerledigterDokumentBezogenerEPK As Boolean = True
                      ' Takes the Art of the last '?' row read: True when it is 0 or above, that
                      ' is, the row is still open.
                      Dim bPostkorbverfuegtFound As Boolean = False
                      If dataTblForVerfügungen.Rows.Count > 0 Then
                        For Each rowInVerfuegung As DataRow In dataTblForVerfügungen.Rows
                          ' Each row counts either as a '?' tray placeholder or as a row with a
                          ' real file; real-file rows count only when their Art is positive.
                          If rowInVerfuegung.Field(Of String)("Dateiname") = "?" Then
                            bUnerledigterDokumentBezogenerEPK = False
                            'WennEinePostkorbVerfuegt(positiv) = EPKPostkorb(negativ) dann soll für EPKPostkorb  eine Erledigungsverfuegung geschrieben werden
                            bPostkorbverfuegtFound = (rowInVerfuegung.Field(Of Short)("Art") >= 0)
                          Else
                            If rowInVerfuegung.Field(Of Short)("Art") > 0 Then
                              bEPKVerfuegungVorhanden = True
                            End If
                          End If
                        Next
                        ' With no '?' row at all: a positive real-file row leaves the document as
                        ' it is; otherwise its status is flipped to positive.
                        If bUnerledigterDokumentBezogenerEPK Then
                          If bEPKVerfuegungVorhanden Then
                          Else
                            'Wenn alle verfügungen (egal ob neg oder pos) Erledigung 
                            StatusToPositive.AddLast(IDofCurrentDocument)
                          End If
                        Else
                          ' With '?' rows: a positive real-file row leads to closing all open '?'
                          ' rows; otherwise the status is flipped only when the last '?' row is
                          ' already closed (negative Art).
                          If bEPKVerfuegungVorhanden Then
                            'Erlediguerng EPKWennmehrereEPK und eine ist positiv
                            ErledigeAlleEPKVerfWennMindEineNichtErledigtIst(rdrDocument, dataTblForVerfügungen, tblUpdate, HTHLogger)
                          Else
                            If bPostkorbverfuegtFound Then
                              ' alle verfügungen (egal ob neg oder pos) Erledigung 
                            Else
                              StatusToPositive.AddLast(IDofCurrentDocument)
                            End If
                          End If
                        End If
                      Else
                        ' A negative-status document with no tray rows gets a new '?' row only
                        ' while conversion is allowed; otherwise its status is flipped.
                        If Me._allowConvertingNegStatusToDummies Then
                          'Wenn Vorher keine Verfügung nicht gab dann neu für den Postkob erzeugen
                          InsertPostkorbVerf(rdrDocument, tblUpdate, HTHLogger)
                        Else
                          'convert status to positive
                          StatusToPositive.AddLast(IDofCurrentDocument)
                        End If
                      End If
                    End Using
                  End Using
                  e.ProgressCurrent += 1
                Loop

              Finally
                _dataSource.CloseConnection(cnnSubQuery)
              End Try
            End Using
          End Using

          ' Rows still queued below the batch limit in AddVerfügung are written here.
          If tblUpdate.Any Then
            saveVerfuegungen(_dataSource, tblUpdate)
            tblUpdate.Clear()
          End If
          ' Status flips run after all row writes have been saved.
          If StatusToPositive.Any Then
            SetStatusToPositive(_dataSource, StatusToPositive)
          End If

          'Es ist ganz wichtig alle Verfügungen geschrieben zu haben bevor man den Status auf Positiv setzt da das sonst zu fehlern bei den Verfügungnen führt.
          RaiseEvent Progress(Me, e)
          If e.Cancel Or Cancel Then
            Cancel = True
          End If
        End If
      Finally
        ' The logger is Nothing when the protocol is switched off, so it is flushed only when it
        ' was created.
        If HTHLogger IsNot Nothing Then
          HTHLogger.logFlush()
        End If
        _dataSource.CloseConnection(cnn)
      End Try
    End Sub

    ''' <summary>
    ''' Negates Status for the given document numbers in groups from ToSlices(50), each group in its
    ''' own transaction; for example, Status -3 becomes 3.
    ''' </summary>
    Friend Shared Sub SetStatusToPositive(ds As DataSources.DMSDocumentSource_SQL, listOfDocsToSetPosStatus As IEnumerable(Of Integer))
      Using WriteConnection As New WriteConnection(ds)
        Try
          For Each listOfData In listOfDocsToSetPosStatus.ToSlices(50)
            ds.BeginTransaction()
            ' The extra WHERE condition Status<0 means a document that is already positive is not
            ' flipped back, even if it appears in the list.
            Using UpdateCommand = CommandBuilder.CreateUpdateCommand(ds.Connection, ds.m_Transaction,
                                                                     "tblElo_AktenArchiv",
                                                                     {New CommandBuilder.CommandParameter("[Status]=-[Status]", "") With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.AsIs}},
                                                                     {New CommandBuilder.CommandParameter("[Status]<0", "") With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.AsIs}},
                                                                     String.Format("(Nr IN ({0}))", String.Join(",", listOfData)))
              UpdateCommand.CommandTimeout = Main.Settings.iCommandTimeout
              UpdateCommand.ExecuteNonQuery()
            End Using
            ds.Commit()
          Next
        Catch ex As Exception
          ds.Rollback()
          Throw
        End Try
      End Using
    End Sub

    ''' <summary>
    ''' Queues a closing update for each '?' row of the document that is still open (Art 0 or
    ''' above), and writes a KorrC protocol line for each one when logging is on.
    ''' </summary>
    Private Sub ErledigeAlleEPKVerfWennMindEineNichtErledigtIst(rdrDocuments As DbDataReader, tblDocumentVerfügungen As DataTable, ListOfValues As LinkedList(Of Verfügung), logger As CFileLogger)
      ''Wenn eine Dmsverfügung von EPKPostkorb irgendwie erledigt wurde also positiv(alt:-1799) dann soll für EPKPostkorb  eine Erledigungsverfuegung geschrieben werden
      For Each rowNegativeVerfuegung As DataRow In tblDocumentVerfügungen.Rows
        Dim lArt As Short = rowNegativeVerfuegung.Field(Of Short)("Art")
        ' Only open '?' rows qualify; rows with a real file and rows that are already negative are
        ' left as they are.
        If rowNegativeVerfuegung.Field(Of String)("Dateiname") = "?" AndAlso lArt > -1 Then 'positive Dummyverfügung= einen negative0, -499
          Dim deletingVerf As New Verfügung
          deletingVerf.Nr = rowNegativeVerfuegung.Field(Of Integer)("Nr")
          ' The same mapping as in SetAllPostkorbVerfügungenAsErledigtForPositiveStatus: 0 becomes
          ' -499 and n becomes -n.
          If lArt = 0 Then
            deletingVerf.Art = -499
          Else
            deletingVerf.Art = CType(-lArt, Short)
          End If
          ' Text is set to empty, so Save also clears the row's text; DocumentID stays unset, so
          ' Save runs an update by Nr.
          deletingVerf.Text = String.Empty

          AddVerfügung(ListOfValues, deletingVerf)

          If logger IsNot Nothing Then
            HTH_WriteLogLine(logger, deletingVerf.Art, rowNegativeVerfuegung("erstellt"), rowNegativeVerfuegung("DokumentID"), rowNegativeVerfuegung("vonBenutzer"), deletingVerf.Text,
                                     rdrDocuments("Pool"), rdrDocuments("AktenNr"), rdrDocuments("Jahrgang"), rdrDocuments("UAkte"), rdrDocuments("Bemerkung"), rdrDocuments("Dateiname"), "KorrC")
          End If
        End If
      Next
    End Sub

    ''' <summary>
    ''' Queues a new '?' row for the current document; DocumentID is set, so Save inserts it instead
    ''' of updating an existing row.
    ''' </summary>
    Private Sub InsertPostkorbVerf(rdrDocuments As DbDataReader, ListOfValues As LinkedList(Of Verfügung), logger As CFileLogger)
      Dim lVonBenutzer = CType(rdrDocuments("Benutzer"), Integer)

      Dim neueVerfuegung As New Verfügung
      neueVerfuegung.DocumentID = CType(rdrDocuments("Nr"), Integer)
      neueVerfuegung.Dateiname = "?"
      neueVerfuegung.Text = String.Empty
      neueVerfuegung.Erstellt = Date.Now
      ' Benutzer -1 gives Art 0. Any other value, for example 7, gives both Art and VonBenutzer
      ' the value 7.
      If lVonBenutzer.Equals(-1) Then
        neueVerfuegung.Art = 0
        neueVerfuegung.VonBenutzer = 0
      Else
        neueVerfuegung.Art = lVonBenutzer
        neueVerfuegung.VonBenutzer = lVonBenutzer
      End If

      ' VonBenutzer 0, which comes from Benutzer -1 or 0, is replaced with the number of the
      ' current runtime user.
      If (neueVerfuegung.VonBenutzer.Equals(0)) Then neueVerfuegung.VonBenutzer = RARuntime.Instance.RABenutzer.lNummer

      AddVerfügung(ListOfValues, neueVerfuegung)

      If logger IsNot Nothing Then
        HTH_WriteLogLine(logger, neueVerfuegung.Art, neueVerfuegung.Erstellt, neueVerfuegung.DocumentID, neueVerfuegung.VonBenutzer, neueVerfuegung.Text,
                                     rdrDocuments("Pool"), rdrDocuments("AktenNr"), rdrDocuments("Jahrgang"), rdrDocuments("UAkte"), rdrDocuments("Bemerkung"), rdrDocuments("Dateiname"), "KorrA")
      End If
    End Sub

    ''' <summary>
    ''' Queues a row and writes the queue as soon as it holds more than 100 entries, then clears it
    ''' so it can be refilled.
    ''' </summary>
    Private Sub AddVerfügung(ListOfValues As LinkedList(Of Verfügung), v As Verfügung)
      ListOfValues.AddLast(v)
      If ListOfValues.Count > 100 Then
        saveVerfuegungen(_dataSource, ListOfValues)
        ListOfValues.Clear()
      End If
    End Sub

    ''' <summary>
    ''' Read once when the instance is created; it decides whether InitHTHLogger creates protocol
    ''' files.
    ''' </summary>
    Private _HTHProtocol As Boolean = RARuntime.Instance.RADat(644).Contains("HTH")
    ''' <summary>
    ''' The \t placeholders are replaced with real tab characters, so the protocol lines are
    ''' tab-separated.
    ''' </summary>
    Private _HTHLogLineFormat As String = "{0}\t{1:yy.MM.dd HH.mm}\t{2}\t{3}\t{4}".Replace("\t", vbTab)
    Private _HTHLogLineFormat2 As String = "{0}\t{1:yy.MM.dd HH.mm}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}".Replace("\t", vbTab)

    ''' <summary>
    ''' Each Object argument is cast to its column type before formatting, so a NULL database value
    ''' here throws.
    ''' </summary>
    Private Sub HTH_WriteLogLine(logger As CFileLogger, art As Object, erstellt As Object, documentID As Object, vonBenutzer As Object, verfText As Object)
      logger.logLine(String.Format(_HTHLogLineFormat, CType(art, Integer), CType(erstellt, Date), CType(documentID, Integer), CType(vonBenutzer, Integer), verfText.ToString))
    End Sub

    Private Sub HTH_WriteLogLine(logger As CFileLogger, art As Object, erstellt As Object, documentID As Object, vonBenutzer As Object, verfText As Object, Pool As Object, aktenNr As Object, AktenJahrgang As Object, UAkte As Object, bemerkung As Object, dateiname As Object, info As String)
      ' Builds the file number from pool, file number, year and sub-file so the line shows it as
      ' pool.file.
      Dim a = New Aktennummer(Main.GetPoolPathFromShort(CType(Pool, String)), CType(aktenNr, Integer), CType(AktenJahrgang, Short), CType(UAkte, Byte))
      logger.logLine(String.Format(_HTHLogLineFormat2, CType(art, Integer), CType(erstellt, Date), CType(documentID, Integer), CType(vonBenutzer, Integer), CType(verfText, String), $"{a.ShortDatenpool}.{a.Akte}", CType(bemerkung, String), CType(dateiname, String), info))
    End Sub

    ''' <summary>
    ''' Returns Nothing when the protocol is off; otherwise it deletes an existing file of the same
    ''' name, so each run writes a fresh protocol.
    ''' </summary>
    Private Function InitHTHLogger(logfilename As String) As CFileLogger
      Dim logger As CFileLogger = Nothing
      If Me._HTHProtocol AndAlso Me._HTHProtocol Then
        IO.File.Delete(logfilename)
        logger = New CFileLogger
        logger.LogFilename = logfilename
      End If
      Return logger
    End Function

    ''' <summary>
    ''' Writes to the instance logger when one is set, and always writes to the tracer.
    ''' </summary>
    Private Sub LogInfo(ByVal message As String)
      If _logger IsNot Nothing Then
        _logger.Info(message)
      End If
      _tracer.logInfo(message)
    End Sub

    Private Sub LogInfo(ByVal format As String, ByVal ParamArray parameters() As Object)
      Dim msg = String.Format(format, parameters)
      If _logger IsNot Nothing Then
        _logger.Info(msg)
      End If
      _tracer.logInfo(msg)
    End Sub

    Private Sub LogError(ByVal message As String)
      If _logger IsNot Nothing Then
        _logger.Error(message)
      End If
      _tracer.logErr(message)
    End Sub

    Private Sub LogError(ByVal ex As Exception)
      If _logger IsNot Nothing Then
        _logger.Error(ex)
      End If
      _tracer.logErr(ex)
    End Sub

#End Region

#Region "Inner Types"

    ''' <summary>
    ''' A pending row change. Nullable fields and Nothing strings mean "not set", and Save leaves
    ''' them out of the SQL.
    ''' </summary>
    Private Structure Verfügung
      Public Property Nr As Integer
      Public Property Art As Integer?
      Public Property Text As String
      Public Property Dateiname As String

      Public Property VonBenutzer As Integer?
      Public Property DocumentID As Integer?
      Public Property Erstellt As Date?

      ''' <summary>
      ''' Writes all items in one transaction on ds. Any failure rolls back the whole batch and is
      ''' thrown again.
      ''' </summary>
      Public Shared Sub Save(ds As DMSDocumentSource_SQL, items As IEnumerable(Of Verfügung))


#Disable Warning BC42016 ' Konvertierung von "Object" in "Short".
#Disable Warning BC42016 ' Konvertierung von "Object" in "Integer".
#Disable Warning BC42016 ' Konvertierung von "Object" in "Date".
        ds.BeginTransaction()
        Try
          For Each item In items
            Dim params = New List(Of CommandBuilder.CommandParameter)
            ' Only the fields that have a value become columns; for example, an item with only Nr
            ' and Art produces SET Art=… WHERE Nr=….
            If item.DocumentID.HasValue Then
              params.Add(New CommandBuilder.CommandParameter("DokumentID", item.DocumentID.Value))
            End If
            If item.Art.HasValue Then
              params.Add(New CommandBuilder.CommandParameter("Art", item.Art.Value))
            End If
            If item.Text IsNot Nothing Then
              params.Add(New CommandBuilder.CommandParameter("Text", item.Text))
            End If
            If item.Dateiname IsNot Nothing Then
              params.Add(New CommandBuilder.CommandParameter("Dateiname", item.Dateiname))
            End If
            If item.VonBenutzer.HasValue Then
              params.Add(New CommandBuilder.CommandParameter("VonBenutzer", item.VonBenutzer.Value))
            End If
            If item.Erstellt.HasValue Then
              params.Add(New CommandBuilder.CommandParameter("Erstellt", ds.DateToSqlDBStringDate(item.Erstellt.Value)))
            End If
            ' An item with no field set produces no command and is skipped.
            If params.Any Then
              ' DocumentID decides the action: with a value, a new row is inserted; without one,
              ' the existing row with the same Nr is updated.
              If item.DocumentID.HasValue Then
                Using InsertCmd = ds.CreateInsertCommand("tblElo_Verfuegt", params.ToArray)
                  InsertCmd.ExecuteNonQuery()
                End Using
              Else
                Using Upadate = ds.CreateUpdateCommand("tblElo_Verfuegt",
                                                       params.ToArray,
                                                       {New CommandBuilder.CommandParameter("Nr", item.Nr)})
                  Upadate.ExecuteNonQuery()
                End Using
              End If
            End If
          Next
          ' Committed only after every item has been written, so no partial batch remains.
          ds.Commit()
        Catch ex As Exception
          ds.Rollback()
          Throw
        End Try
#Enable Warning BC42016 ' Konvertierung von "Object" in "Date".
#Enable Warning BC42016 ' Konvertierung von "Object" in "Integer".
#Enable Warning BC42016 ' Konvertierung von "Object" in "Short".
      End Sub
    End Structure

#End Region

    ''' <summary>
    ''' Read from the D1.04 marker in DoWork; False means the dummy migration has not been recorded
    ''' yet.
    ''' </summary>
    Private _migratedToDummyVerf As Boolean = False
    ''' <summary>
    ''' Worked out in DoWork from the three markers and used by the negative-status step when a
    ''' document has no tray rows.
    ''' </summary>
    Private _allowConvertingNegStatusToDummies As Boolean = False
    Private _hasUpdatedMarch2022 As Boolean
    Private _hasUpdatedApril2022 As Boolean
    Friend Const _NAME As String = "CheckPostkorb"
  End Class


End Namespace

' EOF
