' Finds archive case files that contain documents with a signature file extension and, inside each
' one, pairs every signature document with the main document it belongs to. For each pair it
' attaches the signature's archive file to the main document, copies the signature's Verfügung and
' Notiz records over, deletes the signature record and may flag a shared parent as a container of
' signed documents. Execute runs Invoke, which sets up logging, then DoWork, which holds the
' system lock and one connection while checkForCaseFiles walks the case files through
' DoWork_ForCaseFile. Every progress event is followed by a check of ep.Cancel and the shared
' Cancel flag, so a listener can stop the run between steps.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.central.global.Definitions
Imports galvolin.common.commonExtensions
Imports galvolin.common.Extensions
Imports galvolin.common.out.Logging
Imports galvolin.common.ramain

Namespace Data.Maintainance.SQL

    <JobName("CheckSignatures")>
    Friend Class CheckSignatures
        Implements IMaintainanceJob, IProgressEx


        Friend Const _NAME = "CheckSignatures"
        ''' <summary>
        ''' Largest gap in insertion time, in minutes, that still lets two documents belong
        ''' together; both _doccomparer and the parent check in _lock use it.
        ''' </summary>
        Private Const MAX_TIMESAPN_BETWEEN_DOCS_Minutes As Integer = 2
        Dim _reason As String
        Private _dataSource As DMSDocumentSource_SQL
        Private _logger As ILogger
        Private _tracer As clsTraceNet
        ''' <summary>
        ''' Cancellation state shared by the Cancel property, the lock-wait handler and every loop
        ''' that checks for cancellation.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)
        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler
        Public Event Progress(sender As Object, e As ProgressEventArgs) Implements IProgressEx.Progress
        ''' <summary>
        ''' Holds the number of case files found in DoWork, which is also the progress maximum.
        ''' </summary>
        Private _ProgressCount As Integer
        ''' <summary>
        ''' Treats two documents as matching when they were inserted at most two minutes apart and
        ''' have the same ParentDocRecordID and OrdnerID; for example 10:00 and 10:02 match (2 &lt;=
        ''' 2), while 10:00 and 10:03 do not.
        ''' </summary>
        Private Shared _doccomparer As New GenericComparer(Of DMSDocumentFields)(New GenericComparer(Of DMSDocumentFields).EqualityDelegate(
            Function(item1 As DMSDocumentFields, item2 As DMSDocumentFields) Math.Abs((item1.EinfuegeDatum - item2.EinfuegeDatum).TotalMinutes) <= MAX_TIMESAPN_BETWEEN_DOCS_Minutes AndAlso
                (item1.ParentDocRecordID = item2.ParentDocRecordID AndAlso String.Equals(item1.OrdnerID, item2.OrdnerID))))

        ''' <summary>
        ''' Only stores the source; no work is done until Execute.
        ''' </summary>
        Public Sub New(ds As DMSDocumentSource_SQL)
            _dataSource = ds
        End Sub

        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "eEB Signaturen prüfen"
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

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property

        ReadOnly Property DataSource As DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

        Public ReadOnly Property ProgressCount As Integer Implements IProgressEx.ProgressCount
            Get
                Return _ProgressCount
            End Get
        End Property

        ''' <summary>
        ''' The log file name takes a month and two-digit year suffix, so each month gets its own
        ''' file. If the logger cannot be created, the error is only traced and the Log helpers fall
        ''' back to the tracer alone.
        ''' </summary>
        Private Function Invoke() As Boolean
            _tracer = New clsTraceNet(_NAME)
            Dim logFilePath = Tools.LogfilePath.CombinePath($"{_NAME}{System.DateTime.Now:_MM-yy}.log")
            Try
                _logger = New Logger(logFilePath)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            ' Passes the system lock's waiting notifications through to this job's listeners; the
            ' handler is removed in Finally so that repeated runs do not stack handlers on the
            ' shared source.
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
        ''' Listeners see the lock wait first, and the job's Cancel then takes whatever value they
        ''' left in e.Cancel.
        ''' </summary>
        Private Sub CancelEventHandler(sender As Object, e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Cancel = e.Cancel
        End Sub

        ''' <summary>
        ''' The first progress event carries only the maximum, so a listener can cancel before any
        ''' case file is touched; the last one sets current to maximum to signal completion.
        ''' </summary>
        Private Function DoWork() As Boolean
            Dim ep As New ProgressEventArgs
            Using mysyslock As New MySysLock(DataSource)
                Using con = _dataSource.CreatConnectionCreator()
                    ep.ProgressMax = GetCaseFilesWithSignatureDocsCount(con)
                    _ProgressCount = ep.ProgressMax
                    RaiseEvent Progress(Me, ep)
                    If ep.Cancel Or Cancel Then Return False

                    Call checkForCaseFiles(ep, con)
                    If ep.Cancel Or Cancel Then Return False

                    ep.ProgressCurrent = ep.ProgressMax
                    RaiseEvent Progress(Me, ep)
                    If ep.Cancel Or Cancel Then Return False
                End Using
                Return True
            End Using

        End Function

        ''' <summary>
        ''' Each case file advances ProgressCurrent by one; the events raised inside
        ''' DoWork_ForCaseFile repeat the same value without advancing it.
        ''' </summary>
        Private Sub checkForCaseFiles(ep As ProgressEventArgs, con As DataSources.SQL.IConnectionCreator)
            For Each caseFile In GetCaseFilesWithSignatureDocs(con)
                DoWork_ForCaseFile(caseFile, ep)
                ep.ProgressCurrent += 1
                RaiseEvent Progress(Me, ep)
                If ep.Cancel Or Cancel Then Return
            Next
        End Sub

        ''' <summary>
        ''' Uses the same statement as GetCaseFilesWithSignatureDocs, so the progress maximum
        ''' matches the number of case files iterated. For extensions e1 and e2 the filter becomes
        ''' ((Dateiname like '%e1') OR (Dateiname like '%e2')).
        ''' </summary>
        Private Function GetCaseFilesWithSignatureDocsCount(con As DataSources.SQL.IConnectionCreator) As Integer
            Const stmt = "SELECT DISTINCT AktenNr, Jahrgang, UAkte, Pool FROM tblElo_Aktenarchiv WHERE ({0});"
            Const OR_SEPARATOR = " OR "
            Dim whereClause = String.Format(stmt, String.Join(OR_SEPARATOR, DMSDocumentDataSourceBase.SignatureFileExtensions.Select(Function(ext) $"(Dateiname like '%{ext}')")))
            Return DMSDocumentSource_SQL.GetCount(con.Connection, whereClause)
        End Function

        ''' <summary>
        ''' Does nothing further when the case file query returns no rows. parentDocIds is built
        ''' from the parent IDs of every document in the case file, and _lock consumes it.
        ''' </summary>
        Private Sub DoWork_ForCaseFile(caseFile As Aktennummer, ep As ProgressEventArgs)
            Dim signatureDocs As IEnumerable(Of IGrouping(Of String, DMSDocumentFields)) = Enumerable.Empty(Of IGrouping(Of String, DMSDocumentFields))()
            Dim nonSignatureDocs As IEnumerable(Of IGrouping(Of String, DMSDocumentFields)) = Enumerable.Empty(Of IGrouping(Of String, DMSDocumentFields))()
            Dim parentDocIds As HashSet(Of Integer) = Nothing
            Dim querySucceeded = False 'maybe int count == 0 ==> no success
            Using docs As New DMSDocumentList(DataSource)
                If docs.QueryDocuments(caseFile) > 0 Then
                    parentDocIds = (From item In docs
                                    Select item.ParentDocRecordID).Distinct.ToHashSet
                    Call splitToSignituresAndNon(docs, signatureDocs, nonSignatureDocs, ep)
                    querySucceeded = True
                End If
            End Using

            If ep.Cancel Or Cancel Then Return

            If querySucceeded Then
                ' Matches signature groups to main-document groups by lowercased name. A signature
                ' whose DateinameOrg is Brief.pdf.p7s has key brief.pdf, and a main document
                ' Brief.pdf is listed under both brief.pdf and brief, so Brief.pdf.p7s and
                ' Brief.p7s both find it.
                Dim mapping = (From sig In signatureDocs
                               Join doc In nonSignatureDocs
                               On sig.Key Equals doc.Key
                               Select MainDocs = doc, SigDocs = sig).ToArray

                RaiseEvent Progress(Me, ep)
                If ep.Cancel Or Cancel Then Return

                For Each m In mapping
                    Dim mainDocs = m.MainDocs
                    Dim sigDocs = m.SigDocs
                    ' Within one name match, each main document takes the first signature document
                    ' that _doccomparer accepts and that has the same Quelle; main documents
                    ' without such a signature are dropped.
                    Dim mapped = mainDocs.GroupJoin(sigDocs,
                                                    Function(item) item,
                                                    Function(item) item,
                                                    Function(item, sigGroup) New With {.Main = item, .Sig = sigGroup.FirstOrDefault(Function(doc) doc.Quelle = item.Quelle)},
                                                    _doccomparer).
                                         Where(Function(item) item.Sig IsNot Nothing).ToArray

                    For Each mm In mapped
                        Dim parentDoc As DMSDocument = Nothing
                        ' A parent is only considered when both documents point to the same
                        ' positive parent; otherwise 0 is passed.
                        Dim parentRecID = If(mm.Main.ParentDocRecordID > 0 AndAlso mm.Main.ParentDocRecordID = mm.Sig.ParentDocRecordID, mm.Main.ParentDocRecordID, 0)
                        Try
                            ' The Finally below runs whether or not the locks were taken, so the
                            ' locks on the pair and on any parent are released before the next
                            ' pair.
                            If _lock(mm.Main, mm.Sig, parentDocIds, parentRecID, parentDoc) Then
                                Try
                                    DataSource.BeginTransaction()
                                    save(mm.Main, mm.Sig, parentDoc)
                                    DataSource.Commit()
                                Catch ex As Exception
                                    ' A failure rolls back only this pair, and the loop goes on
                                    ' with the next one.
                                    DataSource.Rollback()
                                End Try
                            End If
                        Finally
                            mm.Main.Unlock()
                            mm.Sig.Unlock()
                            parentDoc?.Unlock()
                            parentDoc?.Dispose()
                        End Try

                        RaiseEvent Progress(Me, ep)
                        If ep.Cancel Or Cancel Then Return
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Splits the case file's documents on whether the lowercased extension of Dateiname is one
        ''' of the signature extensions, then groups each side by a lowercased key taken from
        ''' DateinameOrg. Progress is raised between the two halves so that cancellation can stop
        ''' the split early.
        ''' </summary>
        Private Sub splitToSignituresAndNon(documents As DMSDocumentList, ByRef signatureDocs As IEnumerable(Of IGrouping(Of String, DMSDocumentFields)), ByRef nonSignatureDocs As IEnumerable(Of IGrouping(Of String, DMSDocumentFields)), ep As ProgressEventArgs)
            'signatureDocs wird record
            Dim group1 = documents.GroupBy(Function(doc) DMSDocumentDataSourceBase.SignatureFileExtensions.Contains(System.IO.Path.GetExtension(doc.Dateiname).ToLower()))

            ' Signature documents are keyed by DateinameOrg without its last extension.
            signatureDocs = group1.FirstOrDefault(Function(item) item.Key).
                                 GroupBy(Function(doc) System.IO.Path.GetFileNameWithoutExtension(doc.DateinameOrg).ToLower()).ToArray

            RaiseEvent Progress(Me, ep)
            If ep.Cancel Or Cancel Then Return

            'nonSignatureDocs wird record
            Dim nonSigBase As IEnumerable(Of DMSDocumentFields) = If(group1.FirstOrDefault(Function(item) Not item.Key), Enumerable.Empty(Of DMSDocumentFields)())
            ' Each non-signature document is indexed twice, once under its full file name and once
            ' without its extension, so signature names built either way can join to it.
            Dim unsimple = nonSigBase.Select(Function(doc) New With {.Key = System.IO.Path.GetFileName(doc.DateinameOrg).ToLower(), .Doc = doc})
            Dim simple = nonSigBase.Select(Function(doc) New With {.Key = System.IO.Path.GetFileNameWithoutExtension(doc.DateinameOrg).ToLower(), .Doc = doc})
            Dim all = unsimple.Concat(simple)

            nonSignatureDocs = all.GroupBy(Function(item) item.Key, Function(item) item.Doc).ToArray
        End Sub

        ''' <summary>
        ''' The whole result is loaded into a DataTable before the first Yield, and the table lives
        ''' until the iteration ends. Null columns fall back to 0, 0, 0 and a blank pool code.
        ''' </summary>
        Private Iterator Function GetCaseFilesWithSignatureDocs(con As DataSources.SQL.IConnectionCreator) As IEnumerable(Of Aktennummer)
            Const stmt = "SELECT DISTINCT AktenNr, Jahrgang, UAkte, Pool FROM tblElo_Aktenarchiv WHERE ({0});"
            Const OR_SEPARATOR = " OR "
            Dim whereClause = String.Format(stmt, String.Join(OR_SEPARATOR, DMSDocumentDataSourceBase.SignatureFileExtensions.Select(Function(ext) $"(Dateiname like '%{ext}')")))
            Dim caseFileNumbers As New List(Of Aktennummer)
            Using dt As New DataTable
                Using cmd = con.CreateCommand()
                    With cmd
                        .Parameters.Clear()
                        .CommandText = whereClause
                        .CommandType = CommandType.Text
                        _dataSource.FillDataTable(cmd, dt)
                    End With
                End Using

                For Each row As DataRow In dt.Rows
                    Dim number = row.GetValue("AktenNr", 0)
                    Dim jahr = row.GetValue("Jahrgang", CShort(0))
                    Dim uAkte = row.GetValue("UAkte", CByte(0))
                    ' The stored pool code is turned into the pool path that Aktennummer needs.
                    Dim pool = Main.GetPoolPathFromShort(row.GetValue("Pool", " "))
                    Yield New Aktennummer(pool, number, jahr, uAkte)
                Next

            End Using
        End Function

        ''' <summary>
        ''' Returns True once main and signature are locked, with parentDoc set only when the parent
        ''' can be locked, loads and was inserted within two minutes of both. The parent ID is
        ''' removed from the set before any attempt, so each parent is tried at most once per case
        ''' file. If the parent lock fails, False skips the pair. A parent that loads but is too far
        ''' in time is dropped, and the pair is still saved. For example, with the parent at 10:00,
        ''' the main document at 10:01 and the signature at 10:03, the gap of 3 is over 2, so the
        ''' parent is not flagged.
        ''' </summary>
        Private Function _lock(main As DMSDocumentFields, sig As DMSDocumentFields, parentIds As HashSet(Of Integer), parentId As Integer, ByRef parentDoc As DMSDocument) As Boolean
            If main.Lock() AndAlso sig.Lock() Then
                If parentIds.Contains(parentId) Then
                    parentIds.Remove(parentId)
                    parentDoc = New DMSDocument(DataSource) With {.RecordID = parentId}
                    If parentDoc.Lock() Then
                        If parentDoc.Load(parentId) > 0 Then
                            'Bedingung erfüllt?
                            If Math.Abs((parentDoc.EinfuegeDatum - main.EinfuegeDatum).TotalMinutes) <= MAX_TIMESAPN_BETWEEN_DOCS_Minutes AndAlso
                                Math.Abs((parentDoc.EinfuegeDatum - sig.EinfuegeDatum).TotalMinutes) <= MAX_TIMESAPN_BETWEEN_DOCS_Minutes Then
                                'ja
                            Else
                                parentDoc.Unlock()
                                parentDoc.Dispose()
                                parentDoc = Nothing
                            End If
                        Else
                            parentDoc.Unlock()
                            parentDoc.Dispose()
                            parentDoc = Nothing
                        End If
                        Return True
                    Else
                        parentDoc.Dispose()
                        parentDoc = Nothing
                        Return False
                    End If
                End If
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Reloads both records from the source. The archive file, Verfügung records and Notiz
        ''' records move to the main document only when the signature's file exists. The signature
        ''' record and its file are deleted whenever both loads succeed, whether or not a file was
        ''' attached.
        ''' </summary>
        Private Sub save(main As DMSDocumentFields, sig As DMSDocumentFields, parentDoc As DMSDocument)
            Using doc As New DMSDocument(DataSource, main),
                  sigDoc As New DMSDocument(DataSource, sig)
                If doc.Load(doc.RecordID) > 0 AndAlso sigDoc.Load(sigDoc.RecordID) > 0 Then
                    Dim filePath = sigDoc.GetDMSFile(DMSDocument.FileCopyType.ArchivFile)
                    If Not String.IsNullOrEmpty(filePath) AndAlso System.IO.File.Exists(filePath) Then
                        doc.addAttributeFile(filePath)
                        doc.Save()
                        LogInfo("Dokument {0} wurde als signiert gekennzeichnet", doc.RecordID)

                        For Each verfuegungsFields In sigDoc.QueryVerfuegungen()
                            Using oldverf As New DMSDocumentVerfuegung(DataSource, verfuegungsFields)
                                oldverf.Save(doc)
                            End Using
                            LogInfo("Verfügung {0} des Dokuments {1} wurde zum Dokument {2} gespeichert", verfuegungsFields.RecordID, sigDoc.RecordID, doc.RecordID)
                        Next

                        For Each notizenFields In sigDoc.QueryNotizen()
                            Using note As New DMSDocumentNotiz(DataSource, notizenFields)
                                note.Save(doc)
                            End Using
                            LogInfo("Notiz {0} des Dokuments {1} wurde zum Dokument {2} gespeichert", notizenFields.RecordID, sigDoc.RecordID, doc.RecordID)
                        Next
                    End If
                    sigDoc.VerfuegungCollection = Nothing
                    sigDoc.NotizenCollection = Nothing
                    sigDoc.Deleted = True
                    sigDoc.Delete(DMSDocument.DeleteMode.DBEintragUndDateiloeschen, bAskBeforeDel:=False)
                    LogInfo("Signaturdatensatz {0} wurde gelöscht", sigDoc.RecordID)

                    ' The parent is saved with ELO transfer and file copying both turned off.
                    If parentDoc IsNot Nothing Then
                        parentDoc.IsContainerOfSignedDocs = True
                        parentDoc.Save(bInElo:=False, bcopyfiles:=False)
                        LogInfo("Haupdokument {0} wurde als Container einer Signatur gekennzeichnet", parentDoc.RecordID)
                    End If
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Each Log helper writes to the monthly logger when it exists and always writes to the
        ''' tracer.
        ''' </summary>
        Private Sub LogInfo(message As String)
            If _logger IsNot Nothing Then
                _logger.LogInfo(message)
            End If
            _tracer.logInfo(message)
        End Sub

        Private Sub LogInfo(format As String, ParamArray parameters As Object())
            If _logger IsNot Nothing Then
                _logger.LogInfo(format, parameters)
            End If
            _tracer.logInfo(format, parameters)
        End Sub

        Private Sub LogError(message As String)
            If _logger IsNot Nothing Then
                _logger.LogError(message)
            End If
            _tracer.logErr(message)
        End Sub

        Private Sub LogError(ex As Exception)
            If _logger IsNot Nothing Then
                _logger.LogError(ex)
            End If
            _tracer.logErr(ex)
        End Sub
    End Class
End Namespace
