' Exposes the document-management data layer to other programs through shared and instance entry
' points: process-wide cooperative cancellation, batched copying and final deletion of documents,
' PDF merging, background PDF and OCR creation, access checks on case files, and small dialog and
' launcher helpers. The stop state is a resettable shared Boolean paired with a
' CancellationTokenSource, and the StopCurrentOperationValue setter keeps the two in step. Long
' loops poll that state through ShouldStopCurrentOperation and its underscore-named wrappers,
' which also raise StopCurrentOperation so that subscribers can ask for a stop.
' ggfPDFErstellen107RAW queues background PDF work and lazily starts one worker thread, which
' drains the dispatcher and passes each id to ggfPDFErstellen107RAW_ByNow. The pipe-joined status
' string from that call decides whether the task is completed, failed or requeued. Many helpers
' open a default data source when none is passed and dispose only the ones they created.
#Region "Imports"
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports ra.ewf.common
Imports Selvolio.Central.Ui.Dialogs
Imports Selvolio.Data.Lxb.GoZips

Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.Fulltext
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.contracts
Imports galvolin.common.out
Imports galvolin.common.out.Logging
Imports galvolin.common.ramain
Imports galvolin.common.user.[interface]
Imports galvolin.stm


#End Region

Namespace Data
''' <summary>
''' Most members are shared. The instance members are the Progress event, the methods that relay or
''' raise it, and QueryFullText.
''' </summary>
Public Class ExternCalls

#Region "Events"
    ''' <summary>
    ''' Wir melden den Fortschritt eines Vorgangs!
    ''' </summary>
    Public Event Progress As ProgressEventHandler


    ''' <summary>
    ''' Let's the Code Request if the executing Routines should be stopped.
    ''' </summary>
    ''' <param name="terminate"></param>
    Public Shared Event StopCurrentOperation(ByRef terminate As Boolean)

    ''' <summary>
    ''' Raised after StopCurrentOperation value changed.
    ''' </summary>
    Public Shared Event StopCurrentOperationValueChanged As EventHandler

    ''' <summary>
    ''' Process-wide stop flag, read and written only through StopCurrentOperationValue. Its
    ''' SyncObject serialises the changes the setter makes.
    ''' </summary>
    Private Shared __ShouldStopCurrentOperation__ As New General.ResetableSharedObject(Of Boolean)
    ''' <summary>
    ''' Source behind ProcessCancelationToken. It is created on the first token read, cancelled and
    ''' dropped when the stop flag turns True, and replaced by a fresh one when the flag turns
    ''' False.
    ''' </summary>
    Private Shared _ProcessCancelationTokenSource As CancellationTokenSource = Nothing
    ''' <summary>
    ''' Cached token handed out by ProcessCancelationToken. A stop request resets it to Nothing, so
    ''' the next read builds a new, uncancelled source. Code that starts after a stop must therefore
    ''' also poll StopCurrentOperationValue to see that stop.
    ''' </summary>
    Public Shared _CancelationToken As Nullable(Of CancellationToken)

    ''' <summary>
    ''' Ties the stop flag to process exit: the registered action sets it True, which cancels the
    ''' token and raises StopCurrentOperationValueChanged for any listener still attached.
    ''' </summary>
    Shared Sub New()
        galvolin.common.out.General.OnProcessExit.AddAction(Sub() StopCurrentOperationValue = True)
    End Sub

    ''' <summary>
    ''' Creates the source on the first read and caches its token in _CancelationToken. Later reads
    ''' return that same token until a stop request clears it.
    ''' </summary>
    Public Shared ReadOnly Property ProcessCancelationToken As CancellationToken
        Get
            If Not _CancelationToken.HasValue Then
                If _ProcessCancelationTokenSource Is Nothing Then
                    _ProcessCancelationTokenSource = New CancellationTokenSource()
                End If
                _CancelationToken = _ProcessCancelationTokenSource.Token
            End If
            Return _CancelationToken.Value
        End Get
    End Property


    ''' <summary>
    ''' The setter acts only on a real change, so setting the same value twice raises no event and
    ''' leaves the token alone. StopCurrentOperationValueChanged is raised inside the lock and
    ''' before the token is cancelled, so handlers see the new flag value while the old token is
    ''' still uncancelled.
    ''' </summary>
    Shared Property StopCurrentOperationValue As Boolean
        Get
            Return __ShouldStopCurrentOperation__.Value
        End Get
        Set(ByVal value As Boolean)
            SyncLock __ShouldStopCurrentOperation__.SyncObject
                If __ShouldStopCurrentOperation__.Value <> value Then
                    __ShouldStopCurrentOperation__.Value = value
                    RaiseEvent StopCurrentOperationValueChanged(Nothing, EventArgs.Empty)
                    If value Then
                        ' Cancel runs before Dispose so that callbacks registered on the token
                        ' still run. Both fields are then cleared, so the next token read starts
                        ' over.
                        _ProcessCancelationTokenSource?.Cancel()
                        _ProcessCancelationTokenSource?.Dispose()
                        _ProcessCancelationTokenSource = Nothing
                        _CancelationToken = Nothing

                        _tracer.logInfo("Process is terminating")
                    Else
                        ' Resuming after a stop disposes any existing source and installs a new
                        ' one, so tokens created from then on start uncancelled.
                        _ProcessCancelationTokenSource?.Dispose()
                        _ProcessCancelationTokenSource = New CancellationTokenSource()
                    End If
                End If
            End SyncLock
        End Set
    End Property


    ''' <summary>
    ''' Polls for a stop with an optional pause. If the flag is already set, it returns True at once
    ''' without sleeping or asking subscribers. Otherwise ShouldStopCurrentOperation raises
    ''' StopCurrentOperation and sleeps only when work continues. The answer is written back to the
    ''' flag, which does nothing when the value is unchanged.
    ''' </summary>
    Friend Shared Function _ShouldStopCurrentOperation_(ByVal sleepMilliseconds As Integer) As Boolean
        If StopCurrentOperationValue Then
            Return True
        Else
            Dim terminate As Boolean = False
            If Not terminate Then
                terminate = ShouldStopCurrentOperation(sleepMilliseconds)
            Else
                Trace(clsDebug(), "ShouldTerminateProcess", "True")
            End If
            StopCurrentOperationValue = terminate

            Return terminate
        End If
    End Function

    ''' <summary>
    ''' The data source argument is not used; this overload polls without any pause.
    ''' </summary>
    Friend Shared Function _ShouldStopCurrentOperation_(ByVal datasource As DMSDocumentDataSourceBase) As Boolean
        Return _ShouldStopCurrentOperation_(0)
    End Function

    ''' <summary>
    ''' Asks subscribers whether to stop. In this branch the flag is False, so terminate starts
    ''' False and is passed ByRef through StopCurrentOperation. If a handler sets it True, the
    ''' setter flips the global flag, raises StopCurrentOperationValueChanged and cancels the token,
    ''' and the method returns True. With no handlers it returns False.
    ''' </summary>
    Friend Shared Function _ShouldStopCurrentOperation_() As Boolean
        If StopCurrentOperationValue Then
            Trace(clsDebug(), "ShouldStopCurrentOperation", "True")
            Return True
        Else
            Dim terminate As Boolean = StopCurrentOperationValue
            RaiseEvent StopCurrentOperation(terminate)
            StopCurrentOperationValue = terminate
            Return StopCurrentOperationValue
        End If
    End Function

    ''' <summary>
    ''' Sleeps only when the operation continues, so a stop request returns at once.
    ''' </summary>
    ''' <summary>Waits of ShouldStopCurrentOperation by what is waited for (milliseconds; a DB lock as in the full-text export).</summary>
    Friend Enum Operations
        DbLock = 1000
    End Enum

    ''' <summary>
    ''' Example: SimpleExportDMSDocuments passes 2000, so after each committed batch the thread
    ''' pauses two seconds when no stop was requested. A value of zero or less never sleeps.
    ''' </summary>
    Friend Shared Function ShouldStopCurrentOperation(ByVal sleepMilliseconds As Integer) As Boolean
        Dim retVal As Boolean = _ShouldStopCurrentOperation_()
        If Not retVal AndAlso sleepMilliseconds > 0 Then
            Threading.Thread.Sleep(sleepMilliseconds)
        End If
        Return retVal
    End Function

#End Region

    ''' <summary>
    ''' Relays progress of the full-text index build to this instance's Progress event. The handler
    ''' is removed in Finally, so an exception or repeated calls leave no extra subscriptions on
    ''' FulltextConversion.Progress.
    ''' </summary>
    Public Function ExportFromSQLToExternFullText() As Boolean
        AddHandler FulltextConversion.Progress, AddressOf FireEvent_Progress
        Try
            Return FulltextConversion.CreateFulltextIndex()
        Finally
            RemoveHandler FulltextConversion.Progress, AddressOf FireEvent_Progress
        End Try
    End Function

    ''' <summary>
    ''' Re-raises with this instance as sender, so listeners never see the original sender.
    ''' </summary>
    Private Sub FireEvent_Progress(ByVal Sender As Object, ByVal e As ProgressEventArgs)
        RaiseEvent Progress(Me, e)
    End Sub

    ''' <summary>
    ''' Callback signature for SimpleExportDMSDocuments. It receives the caller's own state object,
    ''' the source document and the destination document after it was saved.
    ''' </summary>
    Friend Delegate Sub DMSDocumentFieldsExportLog(ByVal data As Object, ByVal docSrc As DMSDocumentFields, ByVal docDest As DMSDocumentFields)

    ''' <summary>
    ''' Copies every listed document into destinationDataSource through one reused DMSDocument,
    ''' committing in batches and polling for a stop after each commit. On error, the failure is
    ''' reported, the open batch is rolled back and the exception is not rethrown. Batches committed
    ''' before the failure remain, and the caller learns of it only through the logger calls made so
    ''' far.
    ''' </summary>
    Friend Shared Sub SimpleExportDMSDocuments(ByVal list As DMSDocumentList, ByVal destinationDataSource As DMSDocumentDataSourceBase, ByVal logger As DMSDocumentFieldsExportLog, ByVal logData As Object)
        Using New WriteConnection(destinationDataSource)
            ' Batch counter: a transaction begins when it is 0 and is committed when it has
            ' reached commitSize before incrementing. Trace: documents 1 to 10 raise it from 0 to
            ' 10; document 11 finds 10, is saved and committed, and the counter returns to 0. Each
            ' full transaction therefore holds 11 documents.
            Dim counter As Integer = 0
            Dim commitSize As Integer = 10
            ' Tracks whether a transaction is open. This lets the trailing partial batch be
            ' committed, and the error path rolls back only when something is open.
            Dim inTransaction As Boolean = False
            Try
                Using destDoc As New DMSDocument(destinationDataSource)
                    For Each srcDoc In list
                        If counter = 0 Then
                            destinationDataSource.BeginTransaction()
                            inTransaction = True
                        End If
                        destDoc.Copy(srcDoc)
                        ' Clears the id copied from the source before saving, so the saved copy
                        ' does not carry the source document's record id.
                        destDoc.RecordID = 0
                        destDoc.Save(False, False, True)
                        If counter = commitSize Then
                            counter = 0
                            destinationDataSource.Commit()
                            inTransaction = False
                            ' The stop check runs only at batch boundaries, after the commit, so
                            ' leaving the loop here never leaves a transaction open.
                            If _ShouldStopCurrentOperation_(2000) Then
                                Exit For
                            End If
                        Else
                            counter += 1
                        End If
                        ' The logger runs after every document's save, including the one that
                        ' closed a batch.
                        If logger IsNot Nothing Then
                            logger.Invoke(logData, srcDoc, destDoc)
                        End If
                    Next
                    ' Commits the documents saved since the last full batch. With an empty list no
                    ' transaction was started and nothing happens.
                    If inTransaction Then
                        destinationDataSource.Commit()
                        inTransaction = False
                    End If
                End Using
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Try
                    ' Rollback failures are swallowed so the original error stays the one
                    ' reported.
                    If inTransaction Then
                        destinationDataSource.Rollback()
                    End If
                Catch
                End Try
            End Try
        End Using
    End Sub


    ''' <summary>
    ''' Alle Akten, die Dokumente enthalten, wurden ausgelesen
    ''' </summary>
    Public Shared Function GetAktenWithDocuments() As List(Of Aktennummer)
        ' Opens a default data source just for this query and holds MySysLock while it runs. The
        ' Using blocks dispose the lock and then the data source once the list has been obtained.
        Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            Using _lock = New DataSources.MySysLock(ds)
                Return ds.GetAktenWithDocuments()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same query on the caller's data source, which stays open; only the lock is released here.
    ''' </summary>
    Public Shared Function GetAktenWithDocuments(ByVal ds As DMSDocumentDataSourceBase) As List(Of Aktennummer)
        Using _lock = New DataSources.MySysLock(ds)
            Return ds.GetAktenWithDocuments()
        End Using
    End Function


    ''' <summary>
    ''' The lock covers only the call to the data source; the returned sequence is handed back after
    ''' the lock is disposed.
    ''' </summary>
    Public Shared Function QueryCaseFilesWithVertrauensstellung(ByVal ds As DMSDocumentDataSourceBase) As IEnumerable(Of Aktennummer)
        Using _lock = New DataSources.MySysLock(ds)
            Return ds.QueryCaseFilesWithVertrauensstellung()
        End Using
    End Function

    ''' <summary>
    ''' Same locking pattern as QueryCaseFilesWithVertrauensstellung, returning the data source's
    ''' Boolean answer for one case file.
    ''' </summary>
    Public Shared Function HasCaseFilesAnyDocWithVertrauensstellung(ByVal ds As DMSDocumentDataSourceBase, ByVal cAkte As Aktennummer) As Boolean
        Using _lock = New DataSources.MySysLock(ds)
            Return ds.HasCaseFilesAnyDocWithVertrauensstellung(cAkte)
        End Using
    End Function

    ''' <summary>
    ''' Result of checkVSXStatusForUser. Fine is also returned when the check throws before any
    ''' denial was found.
    ''' </summary>
    Public Enum TUserVSXStatus
        Fine = 0
        CaseFileAccessDenied = 1
        AtLeastOneDocumentAccessDenied = 2
    End Enum

    ''' <summary>
    ''' Two-stage access check. When aktenNr.IsInVertrauensStellung is False, the case file itself
    ''' is denied. Otherwise, when HasVertrauensStellung is False, the documents from
    ''' QueryDocsWithVertrauensstellung are checked for the current user. When both are True, the
    ''' status stays Fine without any document query. Exceptions are logged, and the status reached
    ''' so far is returned.
    ''' </summary>
    Public Shared Function checkVSXStatusForUser(ByVal aktenNr As Aktennummer, Optional ByVal bShowMsgOnAccesDenied As Boolean = True, Optional ByVal sMsg As String = Nothing) As TUserVSXStatus
        Dim statusForUser As TUserVSXStatus = TUserVSXStatus.Fine
        Dim vsDocList As List(Of DMSDocumentFields) = Nothing
        Try
            _tracer.funcIn("Akte: {0}, ShowMessage: {1}", aktenNr.Akte(False), bShowMsgOnAccesDenied)
            If Not aktenNr.IsInVertrauensStellung Then
                ' die Akte ist in einer Vertrauenstellung und darf nicht bearbeitet werden:
                If String.IsNullOrEmpty(sMsg) Then
                    ' A caller-supplied message takes precedence; the default text is used only
                    ' when sMsg is Nothing or empty.
                    sMsg = "Akte wurde gesperrt."
                End If
                statusForUser = TUserVSXStatus.CaseFileAccessDenied
            ElseIf Not aktenNr.HasVertrauensStellung Then
                'Akte frei, Dokumente kontrollieren:
                Using dmsDS = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                    ' A Nothing result or an empty list leaves the status Fine.
                    vsDocList = dmsDS.QueryDocsWithVertrauensstellung(aktenNr)
                    If vsDocList IsNot Nothing AndAlso vsDocList.Count > 0 Then
                        For Each doc In vsDocList
                            ' A document denies access when HasVertrauensStellung is set and the
                            ' current user's lNummer is not among its user ids. The first such
                            ' document ends the scan.
                            If doc.HasVertrauensStellung AndAlso Not doc.VertrauenstellungUserIds.Contains(RARuntime.Instance.RABenutzer.lNummer) Then
                                If String.IsNullOrEmpty(sMsg) Then
                                    sMsg = "Dokument wurde gesperrt."
                                End If
                                statusForUser = TUserVSXStatus.AtLeastOneDocumentAccessDenied
                                Exit For
                            End If
                        Next
                        vsDocList.Clear()
                    End If
                End Using
            End If
            If bShowMsgOnAccesDenied AndAlso statusForUser <> TUserVSXStatus.Fine Then
                ' The message is shown only after the whole check, so at most one box appears per
                ' call, and only when requested and the status is not Fine.
                RARuntime.Instance.RAMsgBoxEx(sMsg, "Gesperrt", System.Windows.Forms.MessageBoxButtons.OK)
            End If
            _tracer.funcOut("Akte: {0}, Result: {1}", statusForUser.ToString(), statusForUser)
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
        Return statusForUser
    End Function

    ''' <summary>
    ''' Erslleung der Volltext-Dateien in $eaTMP für Textviewer Refresh
    ''' und Testfall für Volltextsuche
    ''' </summary>
    ''' <param name="DMSDocumentRecordIDs"></param>
    Public Sub QueryFullText(ByVal DMSDocumentRecordIDs() As String)

        ' Writes the full text of each given record to its own file in the temp path, using one
        ' reused DMSDocument to load them in turn. Ids that do not parse to a positive integer are
        ' skipped, as are records whose Load fails. An existing file for the same id is
        ' overwritten.
        Using doc = New DMSDocument()
            For Each id In DMSDocumentRecordIDs
                Dim iRecId As Integer = id.RAToInteger(0)
                If iRecId > 0 Then
                    If doc.Load(iRecId) Then
                        ' Characters listed in Chars0To31 are removed before writing.
                        Dim FullText As String = doc.Fulltext.RAReplace(Chars0To31, String.Empty)

                        ' The file name embeds the record id, so record 42 gives $ea&vt_42.txt.
                        ' Encoding.Default is used, so the written bytes follow the runtime's
                        ' default encoding.
                        IO.File.WriteAllText(RARuntime.Instance.RATempPath.CombinePath($"$ea&vt_{iRecId}.txt"), FullText, System.Text.Encoding.Default)


                    End If
                End If
            Next
        End Using

    End Sub


    ''' <summary>
    ''' Alle zur Löschung vorgemerkte Dokument physikalisch finale löschen
    ''' </summary>
    Public Sub FinalDeleteMarkedDocuments()
        ' Removes, batch by batch, every document the data source reports as deleted, logging each
        ' to a monthly file and reporting progress. A Progress subscriber can stop the run by
        ' setting e.Cancel. An exception logs the entry of the last document reached, is reported
        ' and is rethrown. The closing progress event is therefore raised only after a normal or
        ' cancelled end.
        Dim docList As New DMSDocumentList
        Dim logfilePath As String = Tools.LogfilePath.
            CombinePath(docList.DataSource.DataArchivRelativeSubDir)
        ' One log file per calendar month: the yyyy_MM value is inserted into delete_{0}.log. All
        ' runs in the same month append to the same file under the archive sub-directory of
        ' LogfilePath.
        Dim logfileName = "delete_{0}.log"
        Dim today As DateTime = Date.Now
        Dim _log As log4net.ILog = Logger.CreateLogger(
                logfilePath.CombinePath(String.Format(logfileName, today.ToString("yyyy_MM"))))
        Dim dataExportForLogging As New List(Of String)()

        ' A single ProgressEventArgs is reused for all notifications, so a Cancel set by a
        ' subscriber persists and every later check sees it.
        Dim e As New ProgressEventArgs
        e.Cancel = False
        Dim ndx = 0


        Tools.EA_DeBug("FinalDeleteMarkedDocuments", "Connection")
        Using notLocked = New WriteConnection(docList.DataSource)

            ' solange Updates vorliegen: 100-er Pakete aus dem Datenpool holen 
            ' und löschen
            While docList.QueryDocumentsDeleted(100) > 0
                ' Each pass fetches up to 100 deleted documents, and the loop continues while the
                ' query returns any. It ends when a pass finds none or the run is cancelled. ndx
                ' restarts at 0 each pass, so ProgressCurrent counts within the current batch
                ' against a maximum of 100, not across the whole run.
                ndx = 0
                Try
                    For Each doc In docList
                        ' Entries without the Deleted flag are skipped but still advance ndx.
                        If doc.Deleted Then
                            e.DMSDocumentFields = doc
                            e.ProgressMax = 100
                            e.ProgressMin = 0
                            e.ProgressCurrent = ndx
                            e.InfoText = $"Datensatz ({doc.RecordID}) wird gelöscht"

                            RaiseEvent Progress(Me, e)

                            ' Checked after notifying and before deleting, so the document named
                            ' in the cancelled notification is not removed.
                            If e.Cancel Then Exit For

                            ' The entry is collected before FinalDelete. If deletion throws, the
                            ' last entry names the failing document for the error log.
                            dataExportForLogging.Add(
                                $"Computer={Environment.MachineName}, User={Main.Settings.sRABenutzer}, " &
                                $"ID={doc.RecordID}, " &
                                $"Dateiname={doc.Dateiname}, Bemerkung={doc.Bemerkung}, Dateidatum={doc.Dokumentdatum}")

                            Using docFields = New DMSDocument(docList.DataSource, doc)
                                docFields.FinalDelete()
                            End Using
                        End If
                        ndx = ndx + 1
                    Next
                    ' Entries are written only after the whole batch succeeded. On cancel, the
                    ' collected entries are dropped and only the abort line is logged.
                    If Not e.Cancel Then
                        For Each item In dataExportForLogging
                            _log.Info(item)
                        Next
                    Else
                        _log.Info("Löschvorgang abgebrochen")
                    End If
                Catch ex As Exception
                    Tools.ErrorMessage(ex, True)
                    _log.Error(dataExportForLogging(dataExportForLogging.Count - 1))

                    Throw

                End Try

                ' Both lists are emptied before the next query, so entries and documents from one
                ' batch never mix with the next.
                dataExportForLogging.Clear()
                docList.Clear()

                If e.Cancel Then Exit While
            End While

        End Using


        ' Closing notification at 100 with no document, raised after the write connection is
        ' released.
        e.DMSDocumentFields = Nothing
        e.ProgressMax = 100
        e.ProgressMin = 0
        e.ProgressCurrent = 100
        e.InfoText = String.Empty

        RaiseEvent Progress(Me, e)

    End Sub

    ''' <summary>
    ''' Same relay as FireEvent_Progress: the incoming sender is replaced by this instance.
    ''' </summary>
    Private Sub RaiseEventProgress(ByVal Sender As Object, ByVal e As ProgressEventArgs)
        RaiseEvent Progress(Me, e)
    End Sub


    Public Shared Sub ResetDLLInternals()
        General.ResetableSharedObject(Of Object).ResetAllSharedObjects()

    End Sub


    <System.ComponentModel.DescriptionAttribute(
  "liefert 0 zurück, falls DMS-Programme (E-Akte/E-Postkorb/E-Postfach) " &
  "gestartet werden können." &
  "anderenfalls einen Fehlercode (zur Zeit nicht weiter spezifiziert)." &
  "sParam wird zur Zeit nicht weiter ausgewertet." &
  "Achtung: Die Funktion prüft keine Lizenzen!")>
    Public Shared Function canStartDMS(Optional ByVal sParam As String = "") As Integer
        ' In a SQL Server setup the archive file check is skipped and 0 is returned. Otherwise the
        ' ar folder under the configured archive path, and aarchiv.mdb inside it, must both exist.
        ' Either missing item yields -1, so the two cases are not distinguished.
        Dim ret As Integer = 0

        If Main.Settings.bSQLServer Then
            ret = 0 ' OK
        Else
            ' Die Programme haben Konzeptionsbedingt bei Fehlern des DMS keinen Start-/Stopp Mechanismus 

            Dim sDMSArchivDir As String = Main.Settings.sDMSArchivPath.CombinePath("ar")
            Dim sDMSArchivFile As String = sDMSArchivDir.CombinePath("aarchiv.mdb")

            If IO.Directory.Exists(sDMSArchivDir) Then
                If Not IO.File.Exists(sDMSArchivFile) Then
                    ret = -1 'file missing
                End If
            Else
                ret = -1 'directory missing
            End If
        End If
        Return ret
    End Function

    <Obsolete()>
    Public Shared Sub ExportDMSDocumentsAsArchiv(ByVal documentList As DMSDocumentListBase, ByVal destDataSource As DataSources.DMSDocumentDataSourceBase)
        ' Passes the list's own ExportDMSDocumentAsArchiv as the per-document action to
        ' ExportWithFolderCreation, targeting destDataSource.
        documentList.ExportWithFolderCreation(AddressOf documentList.ExportDMSDocumentAsArchiv, destDataSource)
    End Sub

    ''' <summary>
    ''' Wartungsfunktion zum Neuschreiben von alle AAKTE.XML 
    ''' je Akte einer aus SQL
    ''' Datenübernahme aus Altdaten fehlerhafter XML
    ''' </summary>
    ''' <param name="aktennummer"></param>
    <Obsolete()>
    Public Shared Sub UpdateAktenXML(ByVal aktennummer As Aktennummer)

    End Sub

    ''' <summary>
    ''' Wartungsfunktion zum Neuschreiben von alle AAKTE.XML 
    ''' je Akte einer aus SQL
    ''' Datenübernahme aus Altdaten fehlerhafter XML
    ''' </summary>
    ''' <param name="commaSepAktenList"></param>
    <Obsolete()>
    Public Shared Sub UpdateAktenXML(ByVal commaSepAktenList As String)

    End Sub


    ''' <summary>
    ''' EPastkorb einen User Anzeigen
    ''' </summary>
    ''' <param name="userID"></param>
    <Obsolete()>
    Public Shared Sub UpdatePostkorbPDF(ByVal userID As Integer)

    End Sub

    ''' <summary>
    ''' Merges the PDF copies of the listed documents into sDestFile, with bookmarks shown. A tracer
    ''' and a data source are created only when not supplied, and Finally disposes only those
    ''' created here.
    ''' </summary>
    Public Shared Function mergePDFs_ByNow(docList As DMSDocumentList,
            sDestFile As String,
            Optional dataSource As DMSDocumentDataSourceBase = Nothing,
            Optional tracer As clsTraceNet = Nothing) As Boolean
        Dim bTracer_Disposable = False
        Dim DataSource_Disposable = False
        Dim _tracer As clsTraceNet
        Dim _dataSource As DMSDocumentDataSourceBase
        Dim ret As Boolean = False

        If tracer Is Nothing Then
            _tracer = New clsTraceNet("ExternCalls")
            bTracer_Disposable = True
        Else
            _tracer = tracer
        End If

        If dataSource Is Nothing Then
            _dataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            DataSource_Disposable = True
        Else
            _dataSource = dataSource
        End If

        _tracer.funcIn("{0}", sDestFile)

        Try
            ' An empty list returns False without touching sDestFile.
            If docList.Count > 0 Then

                Dim pdfMerge As New PDFDocumentsMerge
                Dim sPDDDocFile As String
                Dim lstTempPDFFiles As New List(Of String)
                Dim sName As String

                ' Wir wollen vor allem auch die Anhänge dabei haben
                Using doc As New DMSDocument(_dataSource)

                    pdfMerge.IncludeItemsBookmarks = True
                    ' Zeige PDFs auch mit Lesezeichen, wenn Adobe Reader auf Vollbildmodus
                    pdfMerge.ViewerOption_BookmarkVisible = True

                    ' One DMSDocument bound to the data source is reused: each field set is copied
                    ' in, and GetDMSFile asks for its PDF copy. A document that throws is logged
                    ' and skipped, so the merge goes ahead with the rest.
                    For Each fld In docList

                        Try
                            _tracer.logInfo("docID: {0}", fld.RecordID)
                            doc.Copy(fld)
                            sPDDDocFile = doc.GetDMSFile(DMSDocument.FileCopyType.PDF)

                            If IO.File.Exists(sPDDDocFile) Then
                                lstTempPDFFiles.Add(sPDDDocFile)
                                ' Bookmark title per item, built from Aktennummer and Bemerkung
                                ' joined by spaced dashes.
                                sName = $"{fld.Aktennummer}  -   {fld.Bemerkung}"
                                pdfMerge.Add(New MergeDocument(sPDDDocFile, sName))

                            End If

                        Catch ex As Exception
                            _tracer.logErr(ex)
                        End Try

                    Next
                End Using

                ' MERGE !
                Try

                    If pdfMerge.Count > 0 Then
                        _tracer.logInfo("merge to {0}", sDestFile)
                        pdfMerge.Merge(sDestFile)

                    Else
                        _tracer.logInfo("no pdfs to merge for {0}", sDestFile)
                    End If
                    ' The result reflects only whether sDestFile exists after the attempt, so a
                    ' file already present from before also gives True when nothing was merged.
                    ret = IO.File.Exists(sDestFile)

                Catch ex As Exception
                    _tracer.logErr(ex)

                End Try

                ' Alle temp Files löschen:
                For Each F In lstTempPDFFiles
                    ' The PDF copies collected above are deleted after the merge attempt, whether
                    ' or not it succeeded.
                    MyFile.KillFile(F, False)
                Next
                lstTempPDFFiles.Clear()

            End If

        Catch ex As Exception
            _tracer.logErr(ex)

        Finally
            _tracer.funcOut("{0} {1}", sDestFile, ret)

            If bTracer_Disposable Then
                _tracer.Dispose()
            End If
            If DataSource_Disposable Then
                _dataSource.Dispose()
            End If

        End Try

        Return ret

    End Function

#Region "ExternCalls - Neu für 121"
    Public Shared ReadOnly Property IsEABuchActive() As Boolean
        Get
            Return EABuch.clsEABuch.isEABuchActive
        End Get
    End Property

    ''' <summary>
    ''' Deletes the root directory and its contents, with up to five attempts one second apart. A
    ''' missing directory is the normal case and returns at once. If all attempts fail, the failure
    ''' is only logged and the method returns normally, so a later call tries again.
    ''' </summary>
    Public Shared Sub purgeEABuchDirectories()
        _tracer.funcIn()
        Try
            Dim instDir As String = EABuch.clsEABuch.TheEABuchRootDir
            If Not IO.Directory.Exists(instDir) Then
                _tracer.logInfo("OK, EABuch root direactory {0} does not exist anymore.", instDir)
                Exit Sub 'der Standardfall, es gibt das Verzeichnis nicht mehr.
            End If
            Dim maxAttempts As Int16 = 5
            For attempt As Int32 = 1 To maxAttempts
                Try
                    _tracer.logInfo("{0}. Attempt of deleting EABuch root directory: {1}", attempt, instDir)
                    IO.Directory.Delete(instDir, True)
                    _tracer.logInfo("{0}. Attempt SUCCESS, EABuch root directory: {1} was deleted.", attempt, instDir)
                    Exit For
                Catch ex As Exception
                    _tracer.logErr(ex)
                    _tracer.logInfo("{0} Attempts failed, repeat up to {1} times. Attempt continued at the next run.", attempt, maxAttempts)
                    ' The pause also follows the fifth failed attempt, so a fully failing run
                    ' spends about five seconds here.
                    Call Threading.Thread.Sleep(1000) 'sleep one second
                End Try
            Next
        Catch ex As Exception
            _tracer.logErr(ex)
        Finally
            _tracer.funcOut()
        End Try
    End Sub

    ''' <summary>
    ''' erzeugt eine Ersatz-PDF, mit dokumentspezifischen Metadaten, als 'Ersatz' zum Öffnen der Datei mit verschlüsselten Nutzdaten.
    ''' </summary>
    ''' <param name="dmsDoc">Das Ziel-DMSDokument</param>
    ''' <param name="sHauptText">freigestaltbarer Hauptext der PDF, typischerweise Hinweistext</param>
    ''' <param name="sDestFile">Die erzeugte Datei. Die ErsatzPDF, ohne Nutzdaten</param>
    ''' <returns>String.empty falls Fehler, ansonsten ist der relative Pfad zur Datei, relativ zum Dokumenten-Pool des übergebenen dmsDocs.</returns>
    Public Shared Function createErsatzPDF(dmsDoc As DMSDocumentFields, sHauptText As String, sDestFile As String) As String
        ' Builds a text sheet from the document's metadata, writes it to a temp .txt file and
        ' converts that file to a PDF 1.4 at sDestFile. Errors while building the text and errors
        ' during conversion are both reported and leave the result empty. Once the temp name was
        ' obtained, Finally schedules the text file for deletion in every case.
        Dim retVal As String = String.Empty
        Dim sTmpTxtFile As String = String.Empty
        Dim oContText As Text.StringBuilder
        Try
            sTmpTxtFile = GetTempFile(".txt", "$eaErsatzPDF")
            oContText = New Text.StringBuilder()
            oContText.AppendLine(sHauptText)
            oContText.AppendFormat("Datensatznr.: {0}", dmsDoc.RecordID) : oContText.AppendLine()
            oContText.AppendFormat("Dokumentdatei: {0}", dmsDoc.Dateiname) : oContText.AppendLine()
            oContText.AppendFormat("Datenpool: {0}", dmsDoc.PoolPath) : oContText.AppendLine()
            oContText.AppendFormat("Aktennummer: {0}", dmsDoc.Aktennummer) : oContText.AppendLine()
            oContText.AppendFormat("Bemerkung: {0}", dmsDoc.Bemerkung) : oContText.AppendLine()
            oContText.AppendFormat("Dokumentdatum: {0}", dmsDoc.Dokumentdatum) : oContText.AppendLine()
            oContText.AppendFormat("Schlagwort: {0}", dmsDoc.Schlagwort) : oContText.AppendLine()
            Dim rubrik As RubrikItem = Nothing
            ' The Rubrik line includes the RubrikItem text only when RubrikCollection knows the
            ' code; otherwise only the raw code is printed.
            If RubrikCollection.Instance.TryGetValue(dmsDoc.Rubrik, rubrik) Then
                oContText.AppendFormat("Rubrik: {0} {1}", dmsDoc.Rubrik, rubrik.Text)
            Else
                oContText.AppendFormat("Rubrik: {0}", dmsDoc.Rubrik)
            End If
            oContText.AppendLine()
            oContText.AppendFormat("DK: {0}", dmsDoc.DKSVonAnObject.TheDisplayValue) : oContText.AppendLine()
            Dim sMsgText = oContText.ToString()
            WritePlainAnsiText(sTmpTxtFile, sMsgText)
            Try
                Using conversion = New galvolin.common.out.FileConversion()
                    ' Conversion may run inside the calling process when possible. A Nothing
                    ' result becomes an empty string through RANoNothing.
                    conversion.RunConvertInTheCallerProcessIfPossible = True
                    conversion.PDFSpecification = PDFSpecification.PDF_14
                    retVal = (conversion.Convert(sTmpTxtFile, sDestFile,
                                                PreviewType.OnlyHashRequest)).RANoNothing()
                End Using
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try

        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            If Not String.IsNullOrEmpty(sTmpTxtFile) Then
                KillFileSilentlyEvenOnProcessEnd(sTmpTxtFile)
            End If
        End Try

        Return retVal

    End Function
#End Region

#Region "OnTheFly-PDF-Creation"

    Private Shared _pdfCreationQueueSyncLock As Object = New Object
    Private Shared _pdfCreationQueue As Queue(Of Int32) = New Queue(Of Int32)
    ''' <summary>
    ''' The single worker running threadGgfPDFErstellen107RAW. ggfPDFErstellen107RAW replaces it
    ''' when it has ended.
    ''' </summary>
    Private Shared _pdfCreationThread As Thread = Nothing
    ''' <summary>
    ''' Manual-reset event set at process exit. The worker waits on it for one second between polls,
    ''' so setting it ends the wait and the loop at once.
    ''' </summary>
    Private Shared _pdfCreationSyncEvent As ManualResetEvent = New ManualResetEvent(False)
    ''' <summary>
    ''' Dispatcher shared by the enqueuing side and the worker: tasks are added with
    ''' pctAddNewTaskOnDispatch and taken with pctNextNewTaskToDispatch.
    ''' </summary>
    Private Shared _pdfCreationTask As clsPreviewCreationTask = New clsPreviewCreationTask()
    ''' <summary>
    ''' The thread that first requested a PDF; the worker ends once that thread is no longer alive.
    ''' </summary>
    Private Shared _pdfCreationMainProcessThread As Thread = Nothing
    Private Shared _tracerOnTheFly As clsTraceNet = New clsTraceNet("OnTheFlyPDFCreation")

    ''' <summary>
    ''' Created on the first document with an invalid case file and reused afterwards.
    ''' </summary>
    Private Shared _ShouldCreatePDFFor_Logger As ILogger = Nothing

#Region "BGTask with Dispatching"
    ''' <summary>
    ''' Worker loop: takes the next task id, runs ggfPDFErstellen107RAW_ByNow, classifies the status
    ''' string and marks the task complete, failed or requeued. It ends after ten consecutive empty
    ''' polls, when the shutdown event is set, or when the main thread recorded by the enqueuing
    ''' side has ended.
    ''' </summary>
    Private Shared Sub threadGgfPDFErstellen107RAW()
        Try
            Dim nextTaskID As Int32 = 0
            Dim shutDownRequested As Boolean = False
            Dim queueEmptySince As Int32 = 0
            _tracerOnTheFly.funcIn("gestartet...")
            ' The exit condition at the bottom runs after every pass, including passes that
            ' processed a task, so WaitOne(1000) adds up to one second between tasks. Ten empty
            ' passes in a row end the worker after about ten idle seconds.
            Do
                nextTaskID = _pdfCreationTask.pctNextNewTaskToDispatch()
                If nextTaskID > 0 Then
                    queueEmptySince = 0
                    Dim bOCR As Boolean = _pdfCreationTask.pctCurrentTaskIsOCRTask()
                    Dim dispatchResult As Integer = 0
                    Dim bOCR_success As String = String.Empty
                    Try
                        _tracerOnTheFly.logInfo("start dispatching: {0}, OCR: {1}", nextTaskID, bOCR)
                        bOCR_success = ggfPDFErstellen107RAW_ByNow(nextTaskID, bOCR)
                        bOCR_success = bOCR_success.RANoNothing()
                        _tracerOnTheFly.logInfo("end Dispatching: {0}, OCR: {1}, Result: {2}", nextTaskID, bOCR, bOCR_success)
                        ' Classification by substring of the pipe-joined status. A non-OCR task is
                        ' always 0; 'ocr_failed|success' is 1; 'ocr_local_unavailable' is 2. An
                        ' empty string, as returned when creation is disabled or the case file is
                        ' invalid, matches nothing and stays 0, as does an exception from the
                        ' call.
                        If Not bOCR Then
                            dispatchResult = 0
                        ElseIf bOCR_success.IndexOf(PDF_OCRCreationSuccess) >= 0 OrElse
                           bOCR_success.IndexOf(PDF_OCRNotRequired) >= 0 OrElse
                           bOCR_success.IndexOf(PDF_OCRGlobalUnavailable) >= 0 Then
                            dispatchResult = 0
                        ElseIf bOCR_success.IndexOf(PDF_OCRCreationFailed) >= 0 Then
                            dispatchResult = 1
                        ElseIf bOCR_success.IndexOf(PDF_OCRLocalUnavailable) >= 0 Then
                            dispatchResult = 2
                        End If
                    Catch ex As Exception
                        Tools.ErrorMessage(ex)
                    End Try
                    Select Case dispatchResult
                        Case 0
                            _tracerOnTheFly.logInfo("Task complete: {0}, OCR: {1}, Result: {2}", nextTaskID, bOCR, bOCR_success)
                        Case 1
                            _pdfCreationTask.pctCurrentTaskFailed(True)
                            _tracerOnTheFly.logInfo("Task moved to failed folder: {0}, OCR: {1}, Result: {2}", nextTaskID, bOCR, bOCR_success)
                        Case 2
                            _pdfCreationTask.pctRequeueCurrentTask(True)
                            _tracerOnTheFly.logInfo("Task moved to OCR queue folder: {0}, OCR: {1}, Result: {2}", nextTaskID, bOCR, bOCR_success)
                    End Select
                    ' Completion is reported for every dispatched id, including ones just marked
                    ' failed or requeued.
                    _pdfCreationTask.pctCompleteNewTaskToDispatch(nextTaskID, True)
                Else
                    ' Counts consecutive empty polls; any task resets it to 0.
                    queueEmptySince += 1
                End If
            Loop While Not shutDownRequested AndAlso queueEmptySince < 10 AndAlso Not _pdfCreationSyncEvent.WaitOne(1000) AndAlso
                (_pdfCreationMainProcessThread Is Nothing OrElse _pdfCreationMainProcessThread.IsAlive)
            ' Clearing the recorded thread lets the next enqueue record its own thread, which a
            ' restarted worker then watches.
            _pdfCreationMainProcessThread = Nothing
            _tracerOnTheFly.funcOut("beendet.")
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs at process exit: it signals the event so the worker leaves its wait, then blocks until
    ''' the task in progress and the loop have finished.
    ''' </summary>
    Private Shared Sub shutDownHandler107RAW(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Tools.EA_DeBug("shutDownHandler107RAW", "Warten auf threadGgfPDFErstellen107RAW...")
            _pdfCreationSyncEvent.Set()
            If _pdfCreationThread IsNot Nothing Then
                _pdfCreationThread.Join()
                _pdfCreationThread = Nothing
            End If
            Tools.EA_DeBug("shutDownHandler107RAW", "threadGgfPDFErstellen107RAW ist abgeschlossen.")
        Catch ex As Exception
            Tools.ErrorMessageWithMessagebox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Plain PDF request without OCR.
    ''' </summary>
    Public Shared Sub ggfPDFErstellen107RAW(ByVal iRecID As Integer)
        ggfPDFErstellen107RAW(iRecID, False)
    End Sub

    ''' <summary>
    ''' Enqueues a record id for background creation when the feature is on. The caller's thread is
    ''' recorded on first use, the worker is started if none is running, and the exit handler is
    ''' added once per process. The task is added after the worker starts, which does no harm
    ''' because the worker keeps polling for up to ten seconds.
    ''' </summary>
    Public Shared Sub ggfPDFErstellen107RAW(ByVal iRecID As Integer, bOCR As Boolean)
        Try
            If Not Tools.IsGgfPDFErstellen107RAW Then
                Tools.EA_DeBug("ggfPDFErstellen107RAW", iRecID.ToString & " - obligatorische PDF-Erstellung ausgeschaltet!")
                Exit Sub
            End If
            If _pdfCreationMainProcessThread Is Nothing Then
                'MainProzess PID einfangen, um im Server feststellen zu können, wann er endet und wir uns beenden müssen.
                _pdfCreationMainProcessThread = Thread.CurrentThread
            End If

            If _pdfCreationThread Is Nothing OrElse Not _pdfCreationThread.IsAlive Then
                ' Thread zur background PDF-Erstellung starten:
                Static bShutDownRegistered As Boolean = False
                If Not bShutDownRegistered Then
                    AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf shutDownHandler107RAW
                End If
                bShutDownRegistered = True

                _pdfCreationThread = New Thread(New ThreadStart(AddressOf threadGgfPDFErstellen107RAW))
                ' A foreground thread keeps the process running until the loop ends, for example
                ' once the recorded main thread has died.
                _pdfCreationThread.IsBackground = False
                _pdfCreationThread.TrySetApartmentState(ApartmentState.MTA)
                _pdfCreationThread.Start()
            End If
            Tools.EA_DeBug("ggfPDFErstellen107RAW", iRecID.ToString & " - PDF wird ggf. im Hintergrund erstellt.")
            _pdfCreationTask.pctAddNewTaskOnDispatch(iRecID, bOCR)
        Catch ex As Exception
            Tools.ErrorMessageWithMessagebox(ex)
            Return
        End Try
    End Sub

#End Region


#Region "BGTask with direct processing"

    ' Anpassungen an 107.Raw, PDF-Erstellung beim Import
    Public Shared ReadOnly Property PDF_CreationSuccess As String
        Get
            ' Status tokens are joined with '|' by ggfPDFErstellen107RAW_ByNow and matched by
            ' substring in the worker. 'ocr_success' contains 'success' and 'ocr_failed' contains
            ' 'failed', so a substring test for these two plain tokens would also match the OCR
            ' ones.
            Return "success"
        End Get
    End Property

    Public Shared ReadOnly Property PDF_CreationFailed As String
        Get
            Return "failed"
        End Get
    End Property



    Public Shared ReadOnly Property PDF_OCRCreationSuccess As String
        Get
            Return "ocr_success"
        End Get
    End Property

    Public Shared ReadOnly Property PDF_OCRCreationFailed As String
        Get
            Return "ocr_failed"
        End Get
    End Property

    Public Shared ReadOnly Property PDF_OCRGlobalUnavailable As String
        Get
            Return "ocr_global_unavailable"
        End Get
    End Property

    Public Shared ReadOnly Property PDF_OCRLocalUnavailable As String
        Get
            Return "ocr_local_unavailable"
        End Get
    End Property

    Public Shared ReadOnly Property PDF_OCRNotRequired As String
        Get
            Return "ocr_not_required"
        End Get
    End Property

    ''' <summary>
    ''' Shared tracer for the class; the stop-flag setter and several shared methods log through it.
    ''' </summary>
    Private Shared _tracer As clsTraceNet = New clsTraceNet("ExternCalls")

    ''' <summary>
    ''' Anpassungen an 107.Raw, PDF-Erstellung beim Import
    ''' Erstellt PDF je DMSDocument, wenn unterstüzte Datei
    ''' </summary>
    ''' <param name="iRecID">DMSDocument.RecordID</param>
    ''' <param name="bConsiderOCR">Default ist false</param>
    Public Shared Function ggfPDFErstellen107RAW_ByNow(ByVal iRecID As Integer, ByVal bConsiderOCR As Boolean) As String
        ' Creates the PDF for one record and returns the steps taken as tokens joined with '|'. An
        ' empty string means nothing was attempted: the feature is off, the record did not load,
        ' or the case file is missing or invalid. It can also mean an exception ended the run
        ' before any token was added.
        Dim result As String = String.Empty
        _tracer.funcIn("{0}, OCR: {1}", iRecID, bConsiderOCR)
        Try
            If Not Tools.IsGgfPDFErstellen107RAW Then
                Return String.Empty
            End If
            Dim stepDelemiter As String = String.Empty
            Dim bCreate_ONPerform As Boolean = False
            Dim bCreate_OnDissallowedButPerformIfAnyUserOCR As Boolean = False
            Dim PDFFileCreated As String
            Dim bRetryPreview As Boolean = False
            '
            ' Perform Normal Create
            '
            Dim bEnforce As Boolean = Not bConsiderOCR   'Not important if needs OCR or not, Perform normally, but if OCR shall be considered, then Perform allways only for documents that don't need dose
            ' OCR is attempted when DMSSettings.OCREngine is not Nothing or, failing that, when
            ' any user has OCR. HasAnyUserOCR is read only when no engine is set.
            If bConsiderOCR Then
                bCreate_ONPerform = DMSSettings.OCREngine <> Nothing
                If Not bCreate_ONPerform Then
                    bCreate_OnDissallowedButPerformIfAnyUserOCR = DMSSettings.HasAnyUserOCR
                    bCreate_ONPerform = bCreate_OnDissallowedButPerformIfAnyUserOCR
                End If
            End If
            Using doc As New DMSDocument
                If doc.Load(iRecID) > 0 Then
                    ' A Nothing from ShouldCreatePDFFor, meaning no case file, counts as False,
                    ' like an invalid one.
                    If ShouldCreatePDFFor(doc).GetValueOrDefault() Then
                        If bConsiderOCR Then
                            ' 'ocr_not_required' is recorded first; the OCR branch below then
                            ' falls through to normal creation for such documents.
                            If Not doc.OriginFileNeedOCR Then
                                result &= stepDelemiter & PDF_OCRNotRequired
                                stepDelemiter = "|"
                            End If
                            If bCreate_ONPerform Then
                                '
                                ' OCR PDF Erstellung bei Importvorgang
                                '
                                Dim psOcr As Boolean = False
                                If doc.OriginFileNeedOCR Then
                                    Try
                                        _tracer.logInfo("{0}: PDF über OCR wird ggf. erstellt", iRecID)
                                        ' An exception from DoOCRPDFCreation leaves psOcr False
                                        ' and is treated as a failed OCR.
                                        psOcr = doc.DoOCRPDFCreation(True)
                                    Catch ex As Exception
                                        Tools.ErrorMessage(ex)
                                    End Try
                                    ' OCR success gives 'ocr_success' and no normal creation. OCR
                                    ' failure sets bEnforce so normal creation follows, giving
                                    ' 'ocr_failed|success' or 'ocr_failed|failed'.
                                    If Not psOcr Then
                                        _tracer.logInfo("{0}: PDF über OCR ist fehlgeschlagen! --> Fallback normale PDFErstellung...", iRecID)
                                        result &= stepDelemiter & PDF_OCRCreationFailed
                                        stepDelemiter = "|"
                                        bEnforce = True
                                        bRetryPreview = True
                                    Else
                                        _tracer.logInfo("{0}: PDF über OCR war erfolgreich.", iRecID)
                                        result &= stepDelemiter & PDF_OCRCreationSuccess
                                        stepDelemiter = "|"
                                        bEnforce = False
                                    End If
                                Else
                                    ' Reached for documents already marked 'ocr_not_required', so
                                    ' the result becomes 'ocr_not_required|success' or
                                    ' 'ocr_not_required|failed'.
                                    _tracer.logInfo("{0}, OCR: {1}, But OCR ist not required!", iRecID, bConsiderOCR)
                                    bEnforce = True
                                End If

                            ElseIf bCreate_OnDissallowedButPerformIfAnyUserOCR Then
                                result &= stepDelemiter & PDF_OCRLocalUnavailable
                                stepDelemiter = "|"
                                bEnforce = True

                            Else
                                ' Without an engine and without user OCR, the result reads
                                ' 'ocr_global_unavailable' followed by the outcome of normal
                                ' creation.
                                result &= stepDelemiter & PDF_OCRGlobalUnavailable
                                stepDelemiter = "|"
                                bEnforce = True
                            End If
                        End If
                        If bEnforce Then
                            If bRetryPreview Then
                                _tracer.logInfo("{0}: OCR Fallback, PDF wird ggf. erstellt.", iRecID)
                            Else
                                _tracer.logInfo("{0}: PDF wird ggf. erstellt.", iRecID)
                            End If
                            ' An empty or Nothing path from CreatePDFIfNecessary is recorded as
                            ' 'failed'. With bConsiderOCR False this is the only step, so the
                            ' result is just 'success' or 'failed'.
                            PDFFileCreated = doc.CreatePDFIfNecessary()
                            If String.IsNullOrEmpty(PDFFileCreated) Then
                                result &= stepDelemiter & PDF_CreationFailed
                                stepDelemiter = "|"
                                _tracer.logInfo("{0}: PDF Erstellung ist fehlgeschlagen!", iRecID)
                            Else
                                result &= stepDelemiter & PDF_CreationSuccess
                                stepDelemiter = "|"
                                _tracer.logInfo("{0}: PDF Erstellung war erfolgreich: {1}", iRecID, PDFFileCreated)
                            End If
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
        _tracer.funcOut("{0}, OCR: {1}, Result: {2}", iRecID, bConsiderOCR, result)
        Return result
    End Function

    ''' <summary>
    ''' Three-valued answer: Nothing when the document has no case file, False when the case file is
    ''' invalid (which is also logged), True when it is valid. The null-conditional comparison
    ''' yields Nothing for a missing case file, which the If treats as not True, so no log entry is
    ''' written then.
    ''' </summary>
    Public Shared Function ShouldCreatePDFFor(dmsDoc As DMSDocumentFields) As Boolean?
        Dim ak = dmsDoc.Akte
        If ak?.IsValid = False Then
            If _ShouldCreatePDFFor_Logger Is Nothing Then
                ' The log goes to the central log path. If that path's root does not exist, a
                ' folder under the user profile is used instead, or, without a profile variable,
                ' one under the local install drive. The folder is created when missing.
                Dim sLogfilePath = RARuntime.Instance.RAPlatz.LogfilePathCentral
                If Not Directory.Exists(IO.Path.GetPathRoot(sLogfilePath)) Then
                    Dim sUserProfilePath = Environment.GetEnvironmentVariable("UserProfile")
                    If Not String.IsNullOrEmpty(sUserProfilePath) Then
                        sLogfilePath = sUserProfilePath.CombinePath("SELVOLIO\logfiles")
                    Else
                        sLogfilePath = RARuntime.Instance.RAPlatz.sLocalInstallDrive.CombinePath("ra\logfiles")
                    End If
                End If
                If Not Directory.Exists(sLogfilePath) Then
                    Directory.CreateDirectory(sLogfilePath)
                End If
                sLogfilePath = Path.Combine(sLogfilePath, "PDFCreationInvalidDocs.log")
                _ShouldCreatePDFFor_Logger = New LoggerEx(sLogfilePath)
            End If
            ' The entry includes the process command line, so the log shows which program
            ' attempted the creation.
            _ShouldCreatePDFFor_Logger.LogInfo("PDF Erstellung für das Dokument mit der ID={0} wird unterbunden: Akte '{1}' ist ungültig. Prozess = {2}", dmsDoc.RecordID, dmsDoc.Akte.Akte(False), Environment.CommandLine)
        End If

        Return ak?.IsValid
    End Function

    ''' <summary>
    ''' Alternative to the worker thread: hands the id straight to
    ''' clsPreviewCreationTask.pctCreateFor. Errors go only to the debug trace.
    ''' </summary>
    Public Shared Sub ggfPDFErstellen107RAW_ByTask(ByVal iRecID As Integer, ByVal bOCR As Boolean)
        Try
            If Not Tools.IsGgfPDFErstellen107RAW Then
                Exit Sub
            End If

            clsPreviewCreationTask.pctCreateFor(iRecID, True, bOCR)
        Catch ex As Exception
            Tools.EA_DeBug(ex.Message)
        End Try
    End Sub


#End Region

#End Region

#Region "App2App"

    Public Shared ReadOnly Property isReadOnlyUser() As Boolean

        Get
            Return Main.Settings.IsReadOnlyUser
        End Get

    End Property

    ''' <summary>
    ''' Die SmartClients können sich fragen ob Sie DKS-Funktionen anbieten sollen.
    ''' </summary>
    Public Shared ReadOnly Property IsDKSActive() As Boolean
        Get
            Return Tools.IsDKSActive
        End Get
    End Property

#Region "dms.app.dirServer"

    ''' <summary>
    ''' Writes an XML request naming the case file and the comma-joined record ids into a temp file,
    ''' then starts 32dms.exe with /P: and that file's path. The file is left in place for the
    ''' started process. Errors are reported and not rethrown, and an empty docList yields an empty
    ''' id parameter.
    ''' </summary>
    Public Shared Sub send2GoMandantApp(ByVal sAkte As String, ByVal docList As IEnumerable(Of DMSDocumentFields))
        Dim xmlContent As New Text.StringBuilder
        Dim commaSeperatedListWidthIDs As String = String.Empty

        Try

            Dim xmlFile As String = Tools.GetTempFile(".xml", "$eaSGMA")
            Dim listWidthIDs As New List(Of String)

            ' Container Liste Aufbauen
            For Each doc In docList
                listWidthIDs.Add(doc.RecordID.ToString())
            Next

            ' Example: records 12, 15 and 20 give 12,15,20.
            commaSeperatedListWidthIDs = String.Join(",", listWidthIDs.ToArray())

            xmlContent.AppendLine("<?xml version=""1.0"" encoding=""iso-8859-1"" ?>")
            xmlContent.AppendLine("<file type=""sendto"">")
            xmlContent.AppendLine("  <target name=""send2goapp_mandant"">")
            xmlContent.AppendLine("    <parameters>")
            xmlContent.AppendLine($"      <parameter name=""akte"">{sAkte}</parameter>")
            xmlContent.AppendLine($"      <parameter name=""commaSeperatedListWidthIDs"">{commaSeperatedListWidthIDs}</parameter>")
            xmlContent.AppendLine("    </parameters>")
            xmlContent.AppendLine("  </target>")
            xmlContent.AppendLine("</file>")

            ' Datei im TEMP Pfad anlegen
            IO.File.WriteAllText(xmlFile, xmlContent.ToString())

            ' 32dms mit der Datei starten
            MyFile.StartExecutableInSpoonEnvironment(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("32dms.exe"), "/P:" + xmlFile)

        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' docEndfassung and pdfEndfassung act as both requests and outputs. A value that is not
    ''' Nothing on entry, even an empty string, asks for that file and receives its path; a Nothing
    ''' value causes the produced file to be deleted. bCreatePDF depends on pdfEndfassung alone.
    ''' </summary>
    Friend Shared Function createEndfassungFor(inputFile As String, sAbsoluteOrgFilepath As String, ByRef docEndfassung As String, ByRef pdfEndfassung As String) As Boolean
        Dim result As Boolean = False
        Dim bCreatePDF As Boolean = pdfEndfassung IsNot Nothing
        Dim startTV As galvolin.tvp.clsStartRaTextverarbeitung
        Try
            _tracer.logInfo("creating clsStartRaTextverarbeitung")
            startTV = New galvolin.tvp.clsStartRaTextverarbeitung()

            _tracer.logInfo("calling startTV.ErstelleEndfassung({0}, {1})", inputFile, bCreatePDF)
            'gleichzeitig auch schreiben
            Dim filePaths() = startTV.ErstelleEndfassung(inputFile, sAbsoluteOrgFilepath, Date.Today.ToShortDateString(), bCreatePDF)
            ' The first path is the document version and the second, when present, the PDF. Any
            ' non-empty array counts as success, even if only one path came back.
            If filePaths IsNot Nothing AndAlso filePaths.Length > 0 Then
                _tracer.logInfo("retval: startTV.ErstelleEndfassung(0): {0}", filePaths(0))
                If docEndfassung IsNot Nothing Then
                    docEndfassung = filePaths(0)
                Else
                    'Datei wird nicht benötigt...
                    KillFileSilentlyEvenOnProcessEnd(filePaths(0))
                End If
                If filePaths.Length > 1 Then
                    _tracer.logInfo("retval: startTV.ErstelleEndfassung(1): {0}", filePaths(1))
                    If pdfEndfassung IsNot Nothing Then
                        pdfEndfassung = filePaths(1)
                    Else
                        'Datei wird nicht benötigt...
                        KillFileSilentlyEvenOnProcessEnd(filePaths(1))
                    End If
                End If
                result = True
            Else
                _tracer.logInfo("retval: startTV.ErstelleEndfassung() is nothing or count = 0")
            End If

        Catch ex As Exception
            _tracer.logErr(ex)
            Tools.ErrorMessage(ex, False)
            ' Errors are traced and reported, then rethrown to the caller.
            Throw
        Finally
            startTV = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Searches each active user's case file, built from the user number and a fixed suffix, for a
    ''' document whose Bemerkung contains sGuid (compared in lower case), and moves it to sToAkte.
    ''' Exit For leaves only the inner loop, so the search continues in the remaining users' files
    ''' and can move one match per user. The result is True after any successful save.
    ''' </summary>
    Public Shared Function ompAcceptDocToAkte(ByVal sGuid As String, ByVal sToAkte As String) As Boolean
        Dim result As Boolean = False
        Dim iRecNr As Integer = 0
        _tracer.funcIn("GUID: {0}  |  Akte: {1}", sGuid, sToAkte)
        Try
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Using list = New DMSDocumentList(ds)
                    Dim cAkte As New Aktennummer()
                    Dim aBenutzer = Main.Settings.arBenutzer()
                    sGuid = sGuid.ToLower()
                    For Each b In aBenutzer
                        If Not b.Value.IsActive Then
                            Continue For
                        End If
                        cAkte.Akte(False) = $"{b.Value.BenutzerNummer}/50)"
                        If list.QueryDocuments(cAkte) > 0 Then
                            For Each d In list
                                If d.Bemerkung.ToLower.Contains(sGuid) Then
                                    iRecNr = d.RecordID
                                    _tracer.logInfo("Document found: {0}, trying to move it from: {1} to {2}", d.RecordID, d.Aktennummer, sToAkte)
                                    Try
                                        Using doc As New DMSDocument(ds, d)
                                            doc.Aktennummer = sToAkte
                                            doc.Save()
                                            result = True
                                        End Using

                                    Catch ex As Exception
                                        _tracer.logErr(ex)
                                        Tools.ErrorMessage(ex)
                                        ' A failed save is rethrown here, then logged and reported
                                        ' a second time by the outer handler.
                                        Throw
                                    End Try
                                    _tracer.logInfo("Document: {0} has been moved from: {1} to {2}", d.RecordID, d.Aktennummer, sToAkte)
                                    Exit For
                                End If
                            Next
                        End If
                        list.Clear()
                    Next
                End Using
            End Using
        Catch ex As Exception
            _tracer.logErr(ex)
            Tools.ErrorMessage(ex)
            Throw
        End Try
        _tracer.funcOut("RecID: {0} | Akte: {1}  |  GUID: {2}", iRecNr, sToAkte, sGuid)
        Return result
    End Function

    Public Shared Function GetDMSDocFileLockPath() As String
        Return Factories.GetDMSDocFileLockPath()
    End Function

#Region "DMSDokumentBearbeiten"

    ''' <summary>
    ''' Öffnet den Datendialog und liefer das Dialogresultat zurück
    ''' </summary>
    ''' <param name="dmsdoc"></param>
    Public Shared Function editMetaDataDialog(ByVal dmsdoc As DMSDocumentFields) As DialogResult
        Dim _dialog As New galvolin.bu.dms.View.DMSDocumentMetaDatenDialog(dmsdoc)
        Return _dialog.showDialog()
    End Function


    ''' <summary>
    ''' Daten Dialog
    ''' </summary>
    ''' <param name="iRecID"></param>
    ''' <returns>Rückgabe DialogResult des Dialogfensters Metadaten Dokumente</returns>
    Public Shared Function editMetaDataDialog(ByVal iRecID As Integer) As DialogResult
        ' The document is loaded into a temporary DMSDocument, which is disposed after the modal
        ' dialog closes.
        Using doc As New DMSDocument()
            doc.Load(iRecID)
            Return editMetaDataDialog(doc)
        End Using
    End Function

#End Region

#Region "Dokumentenmanagement"

    ''' <summary>
    ''' Test einzelner Wartungstasks
    ''' </summary>
    ''' <param name="sWartung"></param>
    Public Shared Sub xxxWartungTest(ByVal sWartung As String, ByVal xxx As Object)
        ' Runs one maintenance job looked up by name in the data source's
        ' AvailableMaintainanceJobs; the second parameter is not used.
        Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            ds.AvailableMaintainanceJobs.Item(sWartung).Execute()
        End Using
    End Sub


    Public Shared Function getEPKDocIDsForAkte(ByVal sPoolpath As String, ByVal sAkte As String) As IEnumerable(Of Integer)
        ' An empty sAkte leaves the case-file filter Nothing. -1 is passed as the user number and
        ' Nothing for the remaining filters of QueryEPostkorbDSNrOnly, and the ids are returned
        ' after the data source is disposed.
        Dim result As IEnumerable(Of Integer) = Nothing
        Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            Dim cAkte As Aktennummer = Nothing
            If Not String.IsNullOrEmpty(sAkte) Then
                cAkte = New Aktennummer(sPoolpath, sAkte)
            End If
            result = ds.QueryEPostkorbDSNrOnly(-1, cAkte, Nothing, Nothing, Nothing)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Neue Dokument in Akte mit Anzahl aus dem Postkorb, welche noch nicht Relevant gesetzt sind.
    ''' </summary>
    ''' <param name="sAkte"></param>
    Public Shared Function getEPKDocCounterForAkte(ByVal sAkte As String) As Integer
        ' Uses RAPlatz.sPoolPath as the pool path. A Nothing id list counts as 0; otherwise
        ' Count() enumerates the ids.
        Dim result As Integer
        Dim docIDs = getEPKDocIDsForAkte(RARuntime.Instance.RAPlatz.sPoolPath, sAkte)
        If docIDs IsNot Nothing Then
            result = docIDs.Count()
        Else
            result = 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same count for an explicit pool path.
    ''' </summary>
    Public Shared Function getEPKDocCounterForAkte(ByVal sPoolpath As String, ByVal sAkte As String) As Integer
        Dim result As Integer
        Dim docIDs = getEPKDocIDsForAkte(sPoolpath, sAkte)
        If docIDs IsNot Nothing Then
            result = docIDs.Count()
        Else
            result = 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Uses the caller's data source as it is, without changing its pool path.
    ''' </summary>
    Public Shared Function getPostkorbUserForAkte(ByVal ds As DMSDocumentDataSourceBase, ByVal akte As Aktennummer) As IEnumerable(Of galvolin.bu.dms.Data.Postkorb.EPKUser4AkteResultItem)
        Return ds.QueryPostkorbUserForAkte(akte)
    End Function
    Public Shared Function getPostkorbUserForAkte(ByVal akte As Aktennummer) As IEnumerable(Of galvolin.bu.dms.Data.Postkorb.EPKUser4AkteResultItem)
        Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            ' The data source's pool path is switched to the case file's pool before querying.
            ds.PoolPath = akte.PoolPath
            Return ds.QueryPostkorbUserForAkte(akte)
        End Using
    End Function
    Public Shared Function getPostkorbUserForAkte(ByVal sPoolpath As String, ByVal sAkte As String) As IEnumerable(Of galvolin.bu.dms.Data.Postkorb.EPKUser4AkteResultItem)
        Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            ds.PoolPath = sPoolpath
            Dim cAkte As Aktennummer = New Aktennummer(sPoolpath, sAkte)
            Return ds.QueryPostkorbUserForAkte(cAkte)
        End Using
    End Function

    Public Shared Function queryEPKDocIDsForUser(ByVal iBenNr As Integer) As IEnumerable(Of Integer)
        Dim result As IEnumerable(Of Integer) = Nothing
        Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
            ' CShort throws an OverflowException for user numbers outside the Int16 range.
            result = ds.QueryEPostkorbDSNrOnly(CShort(iBenNr), Nothing, Nothing, Nothing, Nothing)
        End Using
        Return result
    End Function

#End Region

#Region "EMail C2C Collaboration"

    ''' <summary>
    ''' Erzeugt, falls eingestellt, einen E-Mail-Betreff aus Akten- und Beteiligtendaten.
    ''' </summary>
    ''' <param name="lReceipientAddrNr">int</param>
    ''' <param name="aktenNr"></param>
    ''' <param name="sDefSubject">default Subject string</param>
    ''' <returns>Overriden betreff, or default</returns>
    Public Shared Function createCustomEMailSubject(ByVal lReceipientAddrNr As Integer,
                                                    ByVal aktenNr As Aktennummer,
                                                    ByVal sDefSubject As String) As String
        ' When global.ini enables the feature, builds the subject from an ordered, comma-separated
        ' placeholder list; otherwise, or on any error, sDefSubject is returned. Codes: 0 adds
        ' nothing, 1 and 2 the short and long designation, 3 the case number, 4 to 6 the
        ' participant's subject lines after placeholder replacement. Unknown codes are ignored,
        ' including ones with spaces such as ' 2'.
        Dim _lReceipientAddrNr = lReceipientAddrNr
        Dim retVal = sDefSubject
        Try
            Dim sSetupIni As String
            Dim bCuSubjectActive As Boolean
            sSetupIni = RARuntime.Instance.RAPlatz.sDatPath.CombinePath("benutzer\global.ini")
            bCuSubjectActive = RARuntime.Instance.RAGetProfileBoolean("A-Postfach", "IsCustomSubjectActive", False, sSetupIni)
            If bCuSubjectActive Then
                Dim sPlaceholderOrder = RARuntime.Instance.RAGetProfile("A-Postfach", "SubjectPlaceholderOrder", "", sSetupIni)
                If Not String.IsNullOrEmpty(sPlaceholderOrder) Then
                    _tracer.logInfo("SubjectPlaceholderOrder: {0}", sPlaceholderOrder)
                    Dim betreff As String = String.Empty
                    Dim beteiligter As clsAktenbeteiligter = Nothing
                    Dim delemiter As String = String.Empty
                    ' The participant is looked up only for a positive address number, reading the
                    ' case file without a record lock from its own pool. Without a match, codes 4
                    ' to 6 add nothing.
                    If _lReceipientAddrNr > 0 Then
                        Dim akte As clsAkte = New clsAktenroutinen() With {
                        .AktenDLL_KeinenDatensatzLock = True,
                        .sAlternativerPool = aktenNr.PoolPath
                        }.getakte_net(aktenNr.Akte(False), clsAktenroutinen.raEnumlleseart.standartlesen, True)

                        beteiligter = akte.colAktenbeteiligte?.Find(Function(c) c.lAdressnummer = _lReceipientAddrNr)
                        If beteiligter IsNot Nothing Then
                            _tracer.logInfo("Beteiligter: {0}, Name: {1}", beteiligter.lAdressnummer, beteiligter.sNameFuerAktenregister.RANoNothing())
                        Else
                            _tracer.logInfo("Beteiligter: {0} kein Beteiligter der Akte {1}", _lReceipientAddrNr, aktenNr.Akte(False).RANoNothing())
                        End If
                    End If
                    For Each c In sPlaceholderOrder.Split(",")
                        Select Case c
                            Case "0"
                            Case "1"
                                betreff &= delemiter & aktenNr.AktenBezeichnungKurz.RANoNothing()
                            Case "2"
                                betreff &= delemiter & aktenNr.AktenBezeichnungLang.RANoNothing()
                            Case "3"
                                betreff &= delemiter & aktenNr.Akte(False).RANoNothing()
                            Case "4", "5", "6"
                                If beteiligter IsNot Nothing Then
                                    Select Case c
                                        Case "4"
                                            Dim betreffzeile1 As String = beteiligter.sBetreffzeile1.RANoNothing()
                                            Tools.PlatzhalterErsetzen(aktenNr.Akte(False), betreffzeile1)
                                            betreff &= delemiter & betreffzeile1
                                        Case "5"
                                            Dim betreffzeile2 As String = beteiligter.sBetreffzeile2.RANoNothing()
                                            Tools.PlatzhalterErsetzen(aktenNr.Akte(False), betreffzeile2)
                                            betreff &= delemiter & betreffzeile2
                                        Case "6"
                                            Dim betreffzeile3 As String = beteiligter.sBetreffzeile3.RANoNothing()
                                            Tools.PlatzhalterErsetzen(aktenNr.Akte(False), betreffzeile3)
                                            betreff &= delemiter & betreffzeile3

                                    End Select

                                End If

                        End Select
                        ' The separator switches on after the first non-empty piece, so leading
                        ' empty pieces add no comma. Every later piece adds ', ' before its text,
                        ' even when the text is empty. Example: order '3,1' gives the case number,
                        ' a comma, then the short designation.
                        If delemiter.Length = 0 AndAlso betreff.Length > 0 Then
                            delemiter = ", "
                        End If
                    Next
                    If Not String.IsNullOrEmpty(betreff) Then
                        _tracer.logInfo("CustomSubject: {0}, Len: {1}", betreff, betreff.Length)
                        ' Cut to 117 characters plus '...', so a shortened subject is exactly 120
                        ' characters long. Subjects of 120 characters or fewer stay unchanged.
                        If betreff.Length > 120 Then
                            retVal = betreff.Substring(0, 117)
                            retVal &= "..."
                            _tracer.logInfo("CustomSubject cut to: {0}, Len: {1}", betreff, betreff.Length)
                        Else
                            retVal = betreff
                        End If

                    End If
                End If
            Else
                _tracer.logInfo("CustomSubject not Active, Default: {0}", retVal)
            End If

        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
        Return retVal
    End Function

#End Region


    ''' <summary>
    ''' Opens the annotation editor on a copy of an XFDF file and returns the edited file's path.
    ''' The temp name prefix depends on the attribute type, and other types throw. Result: the temp
    ''' path when it exists afterwards, an empty string when it does not but the original sXFDFFile
    ''' exists, otherwise Nothing.
    ''' </summary>
    Public Shared Function dummyXFDFEditor(sPDFFile As String, eType As DMSDocument.TAttributeFileType, Optional sXFDFFile As String = Nothing,
            Optional title As String = Nothing, Optional sDate As String = Nothing) As String
        'dummy Methode für editMetaData. 
        Dim retVal As String = Nothing
        Dim sTargetXFDF As String = Nothing

        Select Case eType
            Case DMSDocument.TAttributeFileType.eXFDF
                sTargetXFDF = Tools.GetTempFile(".xfdf", "$XFDF_")
            Case DMSDocument.TAttributeFileType.eXFDF_Private
                sTargetXFDF = Tools.GetTempFile(".xfdf", "$Private_")
            Case DMSDocument.TAttributeFileType.eXFDF_ReceiptStamp
                sTargetXFDF = Tools.GetTempFile(".xfdf", "$ReceiptStamp_")
            Case Else
                Throw New InvalidOperationException($"Der Typ {eType} ist nicht editierbar")
        End Select
        If Not String.IsNullOrEmpty(sXFDFFile) Then
            ' Copying the existing annotations into the temp file lets the editor start from them;
            ' without sXFDFFile the editor gets no existing file.
            IO.File.Copy(sXFDFFile, sTargetXFDF)
        End If
        Dim sProgram As String = RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("Selvolio.Central.PdfAnnotationEditor.exe")
        ' Double quotes become apostrophes and trailing backslashes are removed, so the title
        ' cannot close or escape the quoted -Title argument.
        Dim sTitle As String = title.RANoNothing().Replace(ControlChars.Quote, "'").TrimEnd("\"c)
        Dim sCommandline As String =
            $"-PDF=""{sPDFFile}"" -XFDF=""{sTargetXFDF}"" -Mode=ReceiptStamp -Title=""{sTitle}"" -Date={sDate.RANoNothing()}"
        _tracer.logInfo(sProgram)
        _tracer.logInfo(sCommandline)
        galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(sProgram, sCommandline, True)
        If IO.File.Exists(sTargetXFDF) Then
            retVal = sTargetXFDF
        ElseIf IO.File.Exists(sXFDFFile.RANoNothing) Then
            retVal = String.Empty
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Fristen/Wiedervorlagedatum Dialog aufrufen und bei OK gesetzte Werte ausgeben
    ''' </summary>
    ''' <param name="aktenNr">die CyC Aktennummer</param>
    ''' <param name="sdtFrist">Rückgabe: Fristdatum, oder leer falls kein Datum gewählt</param>
    ''' <param name="sdtWVorlage">Rückgabe: Wiedervorlagedatum, oder leer falls kein Datum gewählt</param>
    ''' <returns>true = OK, false = Cancel</returns>
    Public Shared Function dlgDatumFristenWiedervorlagen(ByVal aktenNr As Aktennummer, ByRef sdtFrist As String, ByRef sdtWVorlage As String) As Boolean
        ' The ByRef values are set only when the dialog returns True; otherwise they keep the
        ' caller's values.
        Dim retVal As Boolean
        Using dlg As galvolin.bu.dms.ui.FristenWiedervorlageDTAuswahl = New galvolin.bu.dms.ui.FristenWiedervorlageDTAuswahl()
            Dim now = Date.Now
            _tracer.logInfo("Calling FristenService.ShowDialog({0}, {1}, {2}, {3}, {4})", aktenNr.Akte(False), aktenNr.PoolPath, String.Empty, Assembly.GetCallingAssembly().GetName().Name, now)
            retVal = dlg.ShowDialog(aktenNr, String.Empty, Assembly.GetCallingAssembly().GetName().Name, Date.Now)
            If retVal Then
                sdtFrist = dlg.sDTFrist
                sdtWVorlage = dlg.sDTWV
            End If
            _tracer.logInfo("Returning FristenService.ShowDialog({0}, {1}, {2}, {3}, {4}) = {5}, FR({6}), WV({7})", aktenNr.Akte(False), aktenNr.PoolPath, String.Empty, Assembly.GetCallingAssembly().GetName().Name, now, retVal, dlg.sDTFrist, dlg.sDTWV)
        End Using
        Return retVal
    End Function

    ''' <summary>
    ''' Prüft Vorhandensein vom Archivdrive.
    ''' Bei Aufruf mit 3 oder 4 auch Prüfung des LXB-Archivlaufwerks (AblagePfad)
    ''' </summary>
    ''' <param name="iForWhat"> 0=immer, 1=Ablage, 2=Rückholung, 3=Ablage LXB, 4=Rückholung LXB </param>
    ''' <returns>True wenn erreichbar</returns>
    Public Shared Function isArchiveDriveAccessible(ByVal iForWhat As Integer) As Boolean
        ' Checks access by writing and reading back a uniquely named check file; any exception
        ' counts as not accessible. For 3 and 4, AblagePfad is checked the same way when it
        ' differs from ArchivLW (ignoring case), and its result replaces the first. Example: with
        ' 4, ArchivLW reachable and AblagePfad missing, the message for index 2 names AblagePfad's
        ' drive.
        Static msgTexts As String() = {
            "Eine Verbindung zum eingestellten Archivlaufwerk ({0}) ist nicht möglich.<br>Zur Ablage von Akten ist eine Verbindung zum Archivlaufwerk herzustellen oder der Systemadministrator zu kontaktieren.",
            "Eine Verbindung zum eingestellten Archivlaufwerk ({0}) ist nicht möglich.<br>Zur Reaktivierung von archivierten Akten ist eine Verbindung zum Archivlaufwerk herzustellen oder der Systemadministrator zu kontaktieren.",
            "Eine Verbindung zum eingestellten Archivlaufwerk ({0}) ist nicht möglich.<br>Zur Anzeige von archivierten Akten ist eine Verbindung zum Archivlaufwerk herzustellen oder der Systemadministrator zu kontaktieren."}
        Dim result As Boolean = False
        Dim sArchivLW As String = String.Empty
        Dim sCheckFile As String = String.Empty
        Try
            sArchivLW = GoContainerFile.ArchivLW
            Dim iWhat As Integer = iForWhat
            ' Maps 3 to 1 and 4 to 2 so the three-entry message array can be indexed, while iWhat
            ' keeps the original value for the second-path test. A value outside 0 to 4 makes the
            ' lookup throw, and the second Try only logs it.
            iForWhat = CInt(IIf(iWhat = 3, 1, iWhat))
            iForWhat = CInt(IIf(iWhat = 4, 2, iForWhat))
            TraceLogger.LogInfo("ArchivLW: {0}, checking...", sArchivLW)
            result = IO.Directory.Exists(sArchivLW)
            If result Then
                sCheckFile = sArchivLW.CombinePath(Guid.NewGuid().ToString() & ".check")
                IO.File.WriteAllText(sCheckFile, "-- Archivlaufwerk Zugriffscheck --")
                IO.File.ReadAllText(sCheckFile)
                TraceLogger.LogInfo("ArchivLW: {0}, check passed", sArchivLW)
                If (iWhat = 3 OrElse iWhat = 4) AndAlso Not GoContainerFile.AblagePfad.Equals(sArchivLW, StringComparison.CurrentCultureIgnoreCase) Then
                    ' The first check file is removed before sCheckFile is reused for the second
                    ' path, since Finally deletes only the last one.
                    galvolin.common.out.General.FileSystem.KillFile(sCheckFile, False)
                    sArchivLW = GoContainerFile.AblagePfad
                    TraceLogger.LogInfo("LXB ArchivLW: {0}, checking...", sArchivLW)
                    result = IO.Directory.Exists(sArchivLW)
                    If result Then
                        sCheckFile = sArchivLW.CombinePath(Guid.NewGuid().ToString() & ".check")
                        IO.File.WriteAllText(sCheckFile, "-- Archivlaufwerk Zugriffscheck --")
                        IO.File.ReadAllText(sCheckFile)
                        TraceLogger.LogInfo("LXB ArchivLW: {0}, check passed", sArchivLW)
                    Else
                        TraceLogger.LogInfo("LXB ArchivLW: {0}, does not exist!!!", sArchivLW)
                    End If
                End If
            Else
                TraceLogger.LogInfo("ArchivLW: {0}, does not exist!!!", sArchivLW)
            End If
        Catch ex As Exception
            TraceLogger.LogError(ex)
            result = False
        Finally
            ' Removes the check file even when reading it back failed.
            If Not String.IsNullOrEmpty(sCheckFile) AndAlso IO.File.Exists(sCheckFile) Then
                galvolin.common.out.General.FileSystem.KillFile(sCheckFile, False)
            End If
        End Try
        Try
            If Not result Then
                ' Shows the first two characters of the failing path in upper case; for a path
                ' such as x:\archiv this gives X:.
                Dim sMsg As String = String.Format(msgTexts(iForWhat), sArchivLW.Substring(0, 2).ToUpper())
                sMsg = "<html><head><style type=""text/css"">*{margin:0px; padding:0px;}</style></head><body style=""font-family: Segoe UI; font-size: 11pt;"">" & sMsg & "</body></html>"
                Dim sTitle As String = "Archivlaufwerk"
                ' The shared dialog settings are set right before Show, so this message uses them.
                SharedProperties.Width = 600
                SharedProperties.ShowAsync = True
                SharedProperties.ImageSource = "Warning"
                MessageDialog.Show(sMsg, sTitle)
            End If
        Catch ex As Exception
            TraceLogger.LogError(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Asks the data source, through IAkteChangeInfo, whether the case file should be outsourced. A
    ''' data source without that interface throws InvalidCastException, which is logged and yields
    ''' False. A data source created here is disposed; the caller's is left open.
    ''' </summary>
    Public Shared Function needAccess2ArchiveDrive(ByVal aktenNr As Aktennummer, Optional ByVal ds As DMSDocumentDataSourceBase = Nothing) As Boolean
        Dim ret As Boolean = False
        Dim _ds As DMSDocumentDataSourceBase = ds
        Try
            If _ds Is Nothing Then _ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource
            ret = DirectCast(_ds, IAkteChangeInfo).shouldBeOutsourced(aktenNr)
        Catch ex As Exception
            _tracer.logErr(ex)
        Finally
            If ds Is Nothing AndAlso _ds IsNot Nothing Then
                _ds.Dispose()
            End If
            _ds = Nothing
        End Try
        Return ret
    End Function


End Class
End Namespace
