' Maintenance jobs that run under the data source's multi-instance system lock.
' SimpleMaintainanceJob wraps each run: Execute creates a trace named after the job, forwards
' WaitingForLock from the source's SystemLock and takes the lock. It then calls the subclass's
' DoWork and turns any exception into a logged error and a WhyCannotExecute text. DoWork calls
' ReportProgress between steps and stops once a cancel is reported, still returning True.
' CheckVerfügungen aligns document Status signs with open Verfügungen by three SQL updates, and
' clsKorrigiereFileAusErsatzPDF walks every case's documents to restore missing originals from
' their substitute PDF.
Imports System.ComponentModel
Imports System.IO
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.out

Namespace Data.Maintainance

    ''' <summary>
    ''' What the jobs below share: name, data source, cancel flag, waiting for the lock, progress and
    ''' the trace of what they did.
    ''' </summary>
    Friend MustInherit Class SimpleMaintainanceJob
        Implements IMaintainanceJob, General.IProgress

        Protected ReadOnly _dataSource As DMSDocumentDataSourceBase
        ''' <summary>
        ''' _reason backs WhyCannotExecute and is set only by Execute, on a failed lock or an
        ''' exception.
        ''' </summary>
        Protected _reason As String
        ''' <summary>
        ''' A new tracer is created at the start of each Execute, so DoWork and RestoreOriginal can
        ''' log only once Execute has begun.
        ''' </summary>
        Protected _tracer As clsTraceNet

        Public Event WaitingForLock As CancelEventHandler
        Public Event Progress As ProgressEventHandler Implements General.IProgress.Progress

        Protected Sub New(ds As DMSDocumentDataSourceBase)
            _dataSource = ds
        End Sub

        Public MustOverride ReadOnly Property Name As String Implements IMaintainanceJob.Name
        Public MustOverride ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
        Protected MustOverride Function DoWork() As Boolean

        ''' <summary>
        ''' The base check needs only a source; CheckVerfügungen narrows it to the SQL source.
        ''' </summary>
        Public Overridable ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return _dataSource IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel

        ''' <summary>
        ''' Jobs of this family have no settable properties: GetProperty always returns Nothing and
        ''' SetProperty ignores its arguments.
        ''' </summary>
        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
        End Sub

        ''' <summary>Runs DoWork while the source's multi-instance lock is held; a failure is traced and kept as the reason.</summary>
        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            _tracer = New clsTraceNet(Name)
            ' The handler is attached before the lock is requested, so listeners hear about the
            ' wait, and removed in the outer Finally, so repeated runs do not stack handlers.
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf OnWaitingForLock
            Try
                ' If the lock is not obtained with the value 60000, DoWork never runs and the job
                ' fails with the lock reason.
                If Not _dataSource.SystemLock.SetMultiInstanceLock(60000) Then
                    _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"
                    Return False
                End If
                ' The inner Try releases the lock even when DoWork throws; the exception then
                ' reaches the outer Catch.
                Try
                    Return DoWork()
                Finally
                    _dataSource.SystemLock.ReleaseMultiInstanceLock()
                End Try
            Catch ex As Exception
                ' Any exception, including one thrown while taking the lock, is logged and its
                ' messages kept as WhyCannotExecute, and Execute returns False instead of
                ' throwing.
                _tracer.logErr(ex)
                _reason = Tools.GetMessegesFromException(ex)
                Return False
            Finally
                RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf OnWaitingForLock
            End Try
        End Function

        Private Sub OnWaitingForLock(sender As Object, e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            ' Cancel takes e.Cancel as it is, so listeners that leave it False also reset an
            ' earlier Cancel.
            Cancel = e.Cancel
        End Sub

        ''' <summary>Reports progress; False when the job is to stop.</summary>
        Protected Function ReportProgress(e As ProgressEventArgs) As Boolean
            RaiseEvent Progress(Me, e)
            ' A cancel from a progress listener only ever sets Cancel and never clears it, so once
            ' it is True every later ReportProgress returns False.
            If e.Cancel Then Cancel = True
            Return Not Cancel
        End Function
    End Class

End Namespace

Namespace Data.Maintainance.SQL

    ''' <summary>
    ''' Makes each document's mark of open Verfügungen (a negative Status in tblElo_AktenArchiv) agree
    ''' with its Verfügungen in tblElo_Verfuegt: open ones have a positive Art, done ones a negative.
    ''' </summary>
    <JobName(CheckVerfügungen._NAME)>
    Friend Class CheckVerfügungen
        Inherits SimpleMaintainanceJob

        Friend Const _NAME As String = "CheckVerfuegungen"
        ''' <summary>
        ''' Correlated subquery: true when the document's Nr has at least one Verfügung row with Art
        ''' above 0.
        ''' </summary>
        Private Const OpenVerf As String = "EXISTS (SELECT 1 FROM tblElo_Verfuegt WHERE tblElo_Verfuegt.DokumentID = tblElo_AktenArchiv.Nr AND tblElo_Verfuegt.Art > 0)"

        Public Sub New(ds As DMSDocumentDataSourceBase)
            MyBase.New(ds)
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return _NAME
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Verfügungen prüfen"
            End Get
        End Property

        Public Overrides ReadOnly Property CanExecute As Boolean
            Get
                Return TypeOf _dataSource Is DMSDocumentSource_SQL
            End Get
        End Property

        Protected Overrides Function DoWork() As Boolean
            ' The three updates touch disjoint rows, and no row is changed twice: the first makes
            ' a negative Status positive when nothing is open, the second marks Status 0 with open
            ' Verfügungen as -1 (negating 0 would leave 0), and the third negates a positive
            ' Status with open ones. Example: 5 with an open Art 3 becomes -5, -5 with none open
            ' becomes 5, and 0 with none open stays 0.
            Dim statements = {
                "UPDATE tblElo_AktenArchiv SET Status = -Status WHERE Status < 0 AND NOT " & OpenVerf,
                "UPDATE tblElo_AktenArchiv SET Status = -1 WHERE Status = 0 AND " & OpenVerf,
                "UPDATE tblElo_AktenArchiv SET Status = -Status WHERE Status > 0 AND " & OpenVerf}
            ' ProgressMax is 3, one step per statement; ProgressCurrent counts the statements
            ' already run.
            Dim e As New ProgressEventArgs With {.InfoText = DisplayName, .ProgressMax = statements.Length}
            ' One connection creator serves all three statements; DirectCast throws for any other
            ' source, and Execute then catches it and reports the message.
            Using cc = DirectCast(_dataSource, DMSDocumentSource_SQL).CreatConnectionCreator()
                For Each statement In statements
                    ' A cancel before a statement returns True: statements already run stay
                    ' applied and the job does not count as failed.
                    If Not ReportProgress(e) Then Return True
                    Using cmd = cc.CreateCommand()
                        cmd.CommandText = statement
                        ' The number of rows changed, as returned by ExecuteNonQuery, is traced
                        ' next to the statement.
                        _tracer.logInfo("{0}: {1} Dokumente", statement, cmd.ExecuteNonQuery())
                    End Using
                    e.ProgressCurrent += 1
                Next
            End Using
            ' The final report shows 3 of 3; its cancel answer no longer changes the result.
            ReportProgress(e)
            Return True
        End Function
    End Class

End Namespace

Namespace Data.Maintainance.General

    ''' <summary>
    ''' Gets back original files that are missing while their preview is a substitute PDF
    ''' (createErsatzPDFAndAttach) that carries the original as attachment "EAKTE_ID_[RecordID]".
    ''' </summary>
    <JobName(clsKorrigiereFileAusErsatzPDF._NAME)>
    Friend Class clsKorrigiereFileAusErsatzPDF
        Inherits SimpleMaintainanceJob

        Friend Const _NAME As String = "KorrigiereFileAusErsatzPDF"

        Public Sub New(ds As DMSDocumentDataSourceBase)
            MyBase.New(ds)
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return _NAME
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Fehlende Originaldateien aus Ersatz-PDF wiederherstellen"
            End Get
        End Property

        Protected Overrides Function DoWork() As Boolean
            ' There is one progress step per case; each case's documents are queried into a list
            ' that is disposed before the next case.
            Dim akten = _dataSource.GetAktenWithDocuments()
            Dim e As New ProgressEventArgs With {.InfoText = DisplayName, .ProgressMax = akten.Count}
            For Each akte In akten
                If Not ReportProgress(e) Then Return True
                Using docs As New DMSDocumentList(_dataSource)
                    docs.QueryDocuments(akte)
                    For Each doc In docs
                        ' The Boolean from RestoreOriginal is not used here; each successful
                        ' restore is traced inside it.
                        RestoreOriginal(doc)
                    Next
                End Using
                e.ProgressCurrent += 1
            Next
            ReportProgress(e)
            Return True
        End Function

        ''' <summary>True when the original was missing and could be taken out of the preview.</summary>
        Friend Function RestoreOriginal(doc As DMSDocumentFields) As Boolean
            ' Both the original and the preview file name are needed; a document lacking either is
            ' skipped.
            If String.IsNullOrEmpty(doc.Dateiname) OrElse String.IsNullOrEmpty(doc.DateinameDruck) Then Return False
            Dim original = _dataSource.GetFilePath(doc.Dateiname, bAbsolutPath:=True)
            Dim preview = _dataSource.GetFilePath(doc.DateinameDruck, bAbsolutPath:=True)
            ' Work is done only when the original is missing and the preview exists, so an
            ' existing original is never overwritten.
            If File.Exists(original) OrElse Not File.Exists(preview) Then Return False
            Using pdf As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance
                Dim attachments = TryCast(pdf, IPDFAttachments)
                ' A PDF instance without IPDFAttachments cannot give the original back, so the
                ' document is left as it is.
                If attachments Is Nothing Then Return False
                pdf.Open(preview)
                ' The attachment is found by its UniqueID; for RecordID 1234 that is
                ' "EAKTE_ID_1234", and the first match is used.
                Dim att = attachments.LoadFileAttachments().FirstOrDefault(Function(a) a.UniqueID = "EAKTE_ID_" & doc.RecordID)
                If att Is Nothing Then Return False
                Dim dir = Path.GetDirectoryName(original)
                att.Save(dir)
                ' The saved file is expected in the original's folder under the attachment's own
                ' file name, with any folder part dropped; if that differs from the original name,
                ' ignoring case, it is moved there, e.g. dir\scan.pdf to dir\Brief.docx.
                Dim saved = Path.Combine(dir, Path.GetFileName(att.FileName))
                If Not String.Equals(saved, original, StringComparison.OrdinalIgnoreCase) Then File.Move(saved, original)
            End Using
            ' The trace entry is written only after a successful restore, with the absolute path
            ' of the original.
            _tracer.logInfo("Originaldatei {0} des Dokuments {1} aus dem Ersatz-PDF wiederhergestellt", original, doc.RecordID)
            Return True
        End Function
    End Class

End Namespace
