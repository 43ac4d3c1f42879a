' Runs as a maintenance job that walks every Akte the data source reports as having documents,
' ordered by SortKey, and checks each document record against DataSource.GetFilePath. It loads the
' records of each Akte, deleted ones included, in batches of 1000 IDs. Records whose file name
' resolves to an empty path are queued for removal of their database entry. Records whose paths or
' archive source changed are queued for saving. Both queues are written in one transaction once
' they hold 100 entries together, and again at the end of each Akte. Per-Akte and per-document
' progress events, the Cancel property and the lock-wait handler all share one cancel flag, which
' stops the loops.
Imports System.ComponentModel
Imports galvolin.common.ramain

Namespace Data.Maintainance.General

    ''' <summary>
    ''' Job, um Pfade in der Datenbank mit aktuellen Pfaden, nach einem Umzug des DMS, zu bereinigen.
    ''' </summary>
    <JobNameAttribute(CheckFilesInDatabase._NAME)>
    Public Class CheckFilesInDatabase
        Implements IMaintainanceJob
        Implements IProgress

#Region "Constants"
        Private Const _Logfile As String = "CheckFilesInDatabase.log"
        Private Const _LockFile As String = "CheckFilesInDatabase.lck"

        Private _lock As FileLock
        ''' <summary>
        ''' Set only from the first exception's messages and returned through WhyCannotExecute, so
        ''' it stays empty after a successful run.
        ''' </summary>
        Private _reason As String
        Private _dataSource As DataSources.DMSDocumentDataSourceBase
        Private Const REASON As String = "Dienst ist bereits durch einen anderen Prozess gesperrt"

        ''' <summary>
        ''' Created in Invoke and left Nothing if creation fails, which is why the LogInfo and
        ''' LogError helpers test it before use.
        ''' </summary>
        Private _logger As log4net.ILog
        ''' <summary>
        ''' Created at the start of Invoke, before anything can log; every log helper calls it
        ''' without a check, so they all depend on Invoke having run.
        ''' </summary>
        Private _tracer As clsTraceNet
#End Region

        Friend Const _NAME As String = NameOf(CheckFilesInDatabase)

        ''' <summary>
        ''' Shared cancel flag, checked before each Akte and each document; progress handlers, the
        ''' Cancel property and CancelEventHandler all write it.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)
        Public Event DocumentProgress As ProgressEventHandler
        ''' <summary>
        ''' Private, but exposed as IProgress.Progress, so interface subscribers receive the
        ''' per-Akte reports.
        ''' </summary>
        Private Event AktenProgress As ProgressEventHandler Implements IProgress.Progress
        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

#Region "IMaintainanceJob-Members"
        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Dateien prüfen"
            End Get
        End Property

        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return Invoke()
        End Function

        Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property

        ''' <summary>
        ''' Reports _reason, which holds text only after DoWork has failed; CanExecute itself always
        ''' returns True.
        ''' </summary>
        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        ''' <summary>
        ''' The job takes no settings: GetProperty always returns Nothing and SetProperty ignores
        ''' its input.
        ''' </summary>
        Public Function GetProperty(ByVal propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(ByVal propertyName As String, ByVal value As Object) Implements IMaintainanceJob.SetProperty

        End Sub
#End Region

        Public Sub New(ds As DataSources.DMSDocumentDataSourceBase)
            _dataSource = ds
        End Sub

        ''' <summary>
        ''' Seeds e.Cancel with the current flag so a handler sees a pending cancel, then stores the
        ''' handler's answer. A handler can therefore also clear a cancel request.
        ''' </summary>
        Private Sub OnDocumentProgress(ByVal e As ProgressEventArgs)
            e.Cancel = _Cancel.Value
            RaiseEvent DocumentProgress(Me, e)
            _Cancel.Value = e.Cancel
        End Sub

        Private Sub OnAktenProgress(ByVal e As ProgressEventArgs)
            e.Cancel = _Cancel.Value
            RaiseEvent AktenProgress(Me, e)
            _Cancel.Value = e.Cancel
        End Sub

        ''' <summary>
        ''' The tracer is created before the logger because the logger's catch block logs through
        ''' it. The lock handler is removed in Finally so repeated runs do not stack handlers. Any
        ''' exception from DoWork is logged and turned into False.
        ''' </summary>
        Private Function Invoke() As Boolean

            Dim path As String = StringExtensions.CombinePath(Tools.LogfilePath, _Logfile)
            _tracer = New clsTraceNet(_NAME)

            Try
                _logger = Logger.CreateLogger(path)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try


            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            Try
                Return DoWork()
            Catch ex As Exception
                LogError(ex)
                Return False
            Finally
                RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            End Try

        End Function

        ''' <summary>
        ''' Returns True when it finishes and rethrows otherwise. DoWork(akte) either returns True
        ''' or throws, so the loop ends early only on cancel or on an exception.
        ''' </summary>
        Private Function DoWork() As Boolean

            Try

                LogInfo("CheckFilesInDatabase: start ...")

                Dim OldDmsArchivPath As String = StringExtensions.CombinePath(StringExtensions.CombinePath(_dataSource.DMSArchivPath, _dataSource.DataArchivRelativeSubDir), "MoveFilesToNewFSS.ini")
                Dim Aktennummern = _dataSource.GetAktenWithDocuments()
                Dim liste = Aktennummern.OrderBy(Function(item) item.SortKey)

                Dim result As Boolean = True

                ' One args instance is reused for every Akte. ProgressCurrent advances only after
                ' an Akte is done, so with 5 Akten the third report shows 2 of 5.
                Dim args As New ProgressEventArgs With {
                        .ProgressMax = liste.Count,
                        .DMSDocumentFields = New DMSDocumentFields
                        }

                LogInfo("CheckFilesInDatabase: Bearbeite Akten Anzahl=" & CStr(liste.Count))

                For Each akte As Aktennummer In liste

                    LogInfo("CheckFilesInDatabase: Bearbeite Akte ""{0}""", akte.Akte)
                    args.DMSDocumentFields.Akte = akte
                    args.InfoText = String.Format("Prüfe Dateien der Akte {0}", akte.Akte)

                    OnAktenProgress(args)

                    If _Cancel.Value Then Exit For

                    result = result And DoWork(akte)

                    If Not result Then Exit For

                    args.ProgressCurrent += 1
                Next

            Catch ex As Exception
                LogError(ex)
                ' Keeps the first failure's text for WhyCannotExecute; the rethrow lets Invoke log
                ' it and return False.
                If String.IsNullOrEmpty(_reason) Then _reason = Tools.GetMessegesFromException(ex)
                Throw
            Finally
                LogInfo("CheckFilesInDatabase: beendet.")
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Processes one Akte: it loads record IDs, loads the documents batch by batch, checks each
        ''' one and flushes the queues at the end.
        ''' </summary>
        Private Function DoWork(ByVal akte As Aktennummer) As Boolean

            LogInfo("DoWork In Pool={0}, Akte={1}", akte.PoolPath, akte.Akte)

            Try
                Using documents = New DMSDocumentList(_dataSource)

                    ' ORs the IncludeDeletedDocs flag into the data source's mode, so the flag
                    ' stays set there for the rest of the run and after it.
                    _dataSource.Modeflags = _dataSource.Modeflags Or DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs

                    Dim list As List(Of Integer) = _dataSource.QueryDocumentRecordIDs(Nothing, akte)

                    ' A Nothing ID list means the Akte has nothing to check.
                    If list Is Nothing Then Return True

                    Dim eof As Boolean = list.Count <= 0
                    Dim result As Boolean = True
                    Dim args As New ProgressEventArgs With {
                            .ProgressMax = list.Count
                            }

                    ' Loads IDs in batches. For example, 2500 IDs give batches of 1000, 1000 and
                    ' 500; eof becomes True once the third batch has emptied the list.
                    While Not eof

                        Dim reclist As List(Of Integer) = getNextDocIDs(list, 1000)

                        eof = list.Count <= 0

                        ' Inside the loop reclist always has entries, because the loop only runs
                        ' while list still holds IDs.
                        If reclist IsNot Nothing And reclist.Count > 0 Then

                            documents.QueryDocuments(reclist.ToArray)
                            reclist.Clear()

                            For Each doc As DMSDocumentFields In documents
                                args.DMSDocumentFields = doc
                                OnDocumentProgress(args)

                                If _Cancel.Value Then Exit For

                                result = result And DoWork(doc)
                                ' Flushes once the two queues hold 100 entries together, which
                                ' limits memory use and transaction size.
                                If _documents2BeSaved.Count + _documents2BeDeleted.Count >= 100 Then SaveDocuments()

                                If Not result Then Exit For
                                args.ProgressCurrent += 1
                            Next
                            ' Empties the loaded batch so the next QueryDocuments call starts
                            ' fresh.
                            documents.Clear()
                        End If

                    End While

                    ' Final flush for this Akte, which also runs after a cancel so already queued
                    ' changes are still written.
                    SaveDocuments()

                End Using

            Catch ex As Exception
                LogError(ex)
                If String.IsNullOrEmpty(_reason) Then _reason = Tools.GetMessegesFromException(ex)
                Throw
            Finally
                LogInfo("DoWork Out Pool={0}, Akte={1}", akte.PoolPath, akte.Akte)
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Takes up to iAmount IDs from the front of comulatedIDList and removes them from it. With
        ''' 1200 IDs and iAmount 1000, it returns the first 1000 and leaves 200; the next call
        ''' returns those 200 and clears the list. It returns Nothing for a Nothing or empty list.
        ''' </summary>
        Private Function getNextDocIDs(comulatedIDList As List(Of Integer), iAmount As Integer) As List(Of Integer)
            Dim retlist As List(Of Integer)
            If comulatedIDList Is Nothing OrElse comulatedIDList.Count = 0 Then

                retlist = Nothing

            Else

                retlist = New List(Of Integer)

                If comulatedIDList.Count > iAmount Then

                    retlist.AddRange(comulatedIDList.GetRange(0, iAmount))
                    comulatedIDList.RemoveRange(0, iAmount)

                Else

                    retlist.AddRange(comulatedIDList)
                    comulatedIDList.Clear()

                End If

            End If

            Return retlist

        End Function

        ''' <summary>
        ''' Queues filled by DoWork(document) and handed off by SaveDocuments, which replaces them
        ''' rather than clearing them.
        ''' </summary>
        Private _documents2BeSaved As New LinkedList(Of DMSDocumentFields)
        Private _documents2BeDeleted As New LinkedList(Of DMSDocumentFields)

        ''' <summary>
        ''' Queues at most one action per document and always returns True. Documents without a
        ''' Dateiname are left alone.
        ''' </summary>
        Private Function DoWork(ByVal document As DMSDocumentFields) As Boolean

            If document Is Nothing Then Return True

            If Not String.IsNullOrEmpty(document.Dateiname) Then

                Dim newName As String = DataSource.GetFilePath(document.Dateiname.RANoNothing, document.PoolPath, False, "")

                ' An empty resolved path queues the record for removal of its database entry only.
                If String.IsNullOrEmpty(newName) Then
                    _documents2BeDeleted.AddLast(document)
                Else

                    Dim correkte As Boolean = False

                    ' The comparison ignores case, so a path that differs only in letter case does
                    ' not trigger a save.
                    If Not String.Equals(newName, document.Dateiname, StringComparison.OrdinalIgnoreCase) Then

                        document.Dateiname = newName
                        correkte = True

                    End If

                    ' The print file name is resolved the same way and updated independently of
                    ' Dateiname.
                    newName = DataSource.GetFilePath(document.DateinameDruck.RANoNothing, document.PoolPath, False, "")
                    If Not String.Equals(newName, document.DateinameDruck, StringComparison.OrdinalIgnoreCase) Then

                        document.DateinameDruck = newName
                        correkte = True

                    End If

                    ' Checks the archive source against Dateiname, which may have just been
                    ' updated above.
                    If DataSource.IstImArchiv(document.Dateiname) Then
                        Dim itemQuelle As DMSDocumentFields.EnumQuelle = document.GetArchivQuelleIfArchived()
                        If Not document.Quelle = itemQuelle Then
                            document.Quelle = itemQuelle
                            correkte = True
                        End If
                    End If

                    If correkte Then

                        ' DateinameOrg is normalised only when the record is saved anyway. For
                        ' example, " Brief.PDF" becomes "brief.pdf".
                        Dim OriginalName As String = document.DateinameOrg.RANoNothing.Trim.ToLower

                        If Not String.Equals(document.DateinameOrg, OriginalName) Then
                            document.DateinameOrg = OriginalName
                        End If
                        _documents2BeSaved.AddLast(document)
                    End If

                End If

            End If

            Return True

        End Function

        ''' <summary>
        ''' Hands the current queues off and starts new ones, passing Nothing for any queue that is
        ''' empty.
        ''' </summary>
        Private Sub SaveDocuments()

            Dim toBeSaved As LinkedList(Of DMSDocumentFields) = Nothing
            If _documents2BeSaved.Count > 0 Then
                toBeSaved = _documents2BeSaved
                _documents2BeSaved = New LinkedList(Of DMSDocumentFields)
            End If

            Dim toBeDeleted As LinkedList(Of DMSDocumentFields) = Nothing
            If _documents2BeDeleted.Count > 0 Then
                toBeDeleted = _documents2BeDeleted
                _documents2BeDeleted = New LinkedList(Of DMSDocumentFields)
            End If
            SaveDocuments(toBeSaved, toBeDeleted)

        End Sub

        Private Sub SaveDocuments(ByVal list2BSaved As IEnumerable(Of DMSDocumentFields),
                                  ByVal list2BDeleted As IEnumerable(Of DMSDocumentFields))


            If Not list2BSaved.IsNullOrEmpty OrElse
               Not list2BDeleted.IsNullOrEmpty Then

                Dim wasConnected As Boolean = False
                ' wasConnected is True only when this call opened the connection, so only then
                ' does Finally close it; a connection that was already open stays open.
                If Not DataSource.WriteConnectionIsConnected Then wasConnected = DataSource.WriteConnectionConnect()

                If DataSource.WriteConnectionIsConnected Then

                    Try

                        ' All saves run before all deletes in one transaction. Any exception rolls
                        ' back the whole batch and is swallowed, so the run continues. Because the
                        ' queues were already replaced, those documents are not queued again.
                        DataSource.BeginTransaction()

                        Try

                            If list2BSaved IsNot Nothing Then
                                For Each doc As DMSDocumentFields In list2BSaved
                                    Using d As New DMSDocument(DataSource, doc)
                                        d.Save(False, False, True)
                                        _logger.InfoFormat("Document ID={0} Korrigiert", doc.RecordID)
                                    End Using
                                Next
                            End If

                            If list2BDeleted IsNot Nothing Then
                                For Each doc As DMSDocumentFields In list2BDeleted
                                    Using d As New DMSDocument(DataSource, doc)
                                        d.Delete(DMSDocument.DeleteMode.DBEintragloeschen, False)
                                        _logger.InfoFormat("Document ID={0} gelöscht", doc.RecordID)
                                    End Using
                                Next
                            End If

                            DataSource.Commit()

                        Catch ex As Exception
                            DataSource.Rollback()
                        End Try

                    Finally

                        If wasConnected Then DataSource.WriteConnectionDisconnect()

                    End Try

                End If
            End If


        End Sub

        ''' <summary>
        ''' Passes the system lock's wait notification on to WaitingForLock subscribers. Their
        ''' answer also sets Cancel, so refusing to wait stops the whole job.
        ''' </summary>
        Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Cancel = e.Cancel
        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property

        ''' <summary>
        ''' These helpers write to the file logger when one exists and always to the tracer.
        ''' </summary>
        Private Sub LogInfo(ByVal message As String)
            If _logger IsNot Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub

        Private Sub LogInfo(ByVal format As String, ByVal ParamArray parameters() As Object)
            Dim message As String = String.Format(format, parameters)
            If _logger IsNot Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub

        Private Sub LogError(ByVal message As String)
            If _logger IsNot Nothing Then _logger.Error(message)
            _tracer.logErr(message)
        End Sub

        Private Sub LogError(ByVal ex As Exception)
            If _logger IsNot Nothing Then _logger.Error(ex)
            _tracer.logErr(ex)
        End Sub

        Public ReadOnly Property DataSource As DataSources.DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

    End Class

End Namespace
