' Maintenance job that creates PDF previews through CAllAktenPreviewCreator, guarded by a named
' SystemLock; when the lock is taken elsewhere, the job reports REASON_LOCK_ISLOCKED. Execute goes
' through Invoke, which holds the single-instance lock around ki. ki runs either one creator
' without a year or one creator per year of a range, and RunAktenPreviewCreator wires each
' creator's events to this job for the length of its run. Creator errors and completions go to the
' optional EWF protocol, and progress is re-raised as Progress. A cancel from a Progress
' subscriber also answers the lock's wait notifications.
Imports System.ComponentModel
Imports galvolin.common.ramain
Imports galvolin.bu.dms.DMSPreviewCreation
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.DataSources.DMSDocument
Imports galvolin.bu.dms.Locks
Imports log4net

Namespace Data.Maintainance.General
<JobName("CreateDmsPdfFiles")>
Public Class CreateDmsPdfFiles
    Implements IMaintainanceJob, IProgress, ISupportsEWFProtocolLog

    Friend Const _NAME As String = "CreateDmsPdfFiles"

    Public Const REASON_LOCK_ISLOCKED As String = "Die Pdf-Erstellung wird bereits an einem anderen AP ausgeführt."
    Public Const REASON_WORD_ISRUNNING As String = "Microsoft Word wird noch ausgeführt"
    Public Const REASON_WORD_ISUSED As String = "Microsoft Word wird gerade durch einen anderen Vorgang verwendet"
    Public Const REASON_WORD_UNKNOWN As String = "Unbekannter Fehler beim verwenden von Microsoft Word"
    Public Const REASON_UNKNOWN As String = "Unbekannter Fehler bei der PDF-Erstellung"


    ''' <summary>
    ''' Holder shared by the Cancel property, OnProgress and the lock-wait handler.
    ''' </summary>
    Private _cancel As New SyncValue(Of Boolean)()
    ''' <summary>
    ''' Named after the job; CanExecute and Invoke both acquire it and release it again.
    ''' </summary>
    Protected _lock As SystemLock = New SystemLock(_NAME)
    Protected _reason As String

    Private _tracer As clsTraceNet

    Private _DataSource As DMSDocumentDataSourceBase
    Protected ReadOnly Property DataSource As DMSDocumentDataSourceBase
        Get
            Return _DataSource
        End Get
    End Property

    Public Property ForceCloseWordApplications As Boolean

    Protected ReadOnly Property Tracer As clsTraceNet
        Get
            If _tracer Is Nothing Then
                _tracer = New clsTraceNet(_NAME)
            End If
            Return _tracer
        End Get
    End Property

    Public Property StartYear As Integer
    Public Property EndYear As Integer
    Public Property IsFilterByYearEnabled As Boolean

    Public Property TryUsingOCR As Boolean = False

    Public Sub New(ByVal dataSource As DMSDocumentDataSourceBase)
        _DataSource = dataSource
    End Sub

    Public ReadOnly Property CanExecute() As Boolean Implements IMaintainanceJob.CanExecute
        Get
            Tracer.funcIn()
            Dim result As Boolean = False
            Try
                ' Probes the lock by taking it and releasing it in Finally, so True only means the
                ' lock was free at that moment; Invoke must acquire it again.
                result = _lock.SetSingleInstanceLock()
                If Not result Then
                    _reason = REASON_LOCK_ISLOCKED
                End If
            Catch ex As Exception
                _reason = REASON_UNKNOWN
                Tracer.logErr(ex)
            Finally
                _lock.ReleaseSingleInstanceLock()
            End Try
            Tracer.funcOut("result = " & result.ToString)
            Return result
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IMaintainanceJob.Name
        Get
            Return _NAME
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String Implements IMaintainanceJob.DisplayName
        Get
            Return "PDF-Dateien erstellen"
        End Get
    End Property

    Public ReadOnly Property WhyCannotExecute() As String Implements IMaintainanceJob.WhyCannotExecute
        Get
            Return _reason

        End Get
    End Property

    Public Property Cancel() As Boolean Implements IMaintainanceJob.Cancel
        Get
            Return _cancel.Value
        End Get
        Set(ByVal value As Boolean)
            _cancel.Value = value
        End Set
    End Property

    Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
        Return Invoke()
    End Function

    Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJobProperties.GetProperty
        ' Only the exact name "ForceCloseWordApplications" is recognised, compared
        ' case-sensitively. Other names return Nothing here and are ignored by SetProperty, where
        ' CBool throws if the value cannot be converted.
        If "ForceCloseWordApplications".Equals(propertyName) Then
            Return Me.ForceCloseWordApplications
        End If
        Return Nothing
    End Function

    Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJobProperties.SetProperty
        If "ForceCloseWordApplications".Equals(propertyName) Then
            Me.ForceCloseWordApplications = CBool(value)
        End If
    End Sub

    Public Event Progress(sender As Object, e As ProgressEventArgs) Implements IProgress.Progress

    Public Property EWFProtocol As SELVOLIO.Central.EWF.Protocol.EWFProtocol Implements ISupportsEWFProtocolLog.EWFProtocol

#Region "Create Word-Pdfs"

    Protected Function Invoke() As Boolean
        Tracer.funcIn()
        Dim result As Boolean = False
        ' Clears any reason left by CanExecute or an earlier run, so WhyCannotExecute reports only
        ' this run's failure.
        _reason = Nothing
        Try
            ' Attached before acquiring, so the lock sees a Cancel set by a Progress subscriber or
            ' the Cancel property while it waits.
            AddHandler _lock.WaitingForLock, AddressOf _lock_WaitingForLock
            If _lock.SetSingleInstanceLock Then
                result = ki()
            Else
                _reason = REASON_LOCK_ISLOCKED
            End If
        Catch ex As Exception
            _reason = REASON_UNKNOWN
            Tracer.logErr(ex)
        Finally
            ' Release and handler removal run even when acquisition failed or ki threw; an
            ' exception becomes REASON_UNKNOWN with a False result.
            _lock.ReleaseSingleInstanceLock()
            RemoveHandler _lock.WaitingForLock, AddressOf _lock_WaitingForLock
            Tracer.funcOut()
        End Try
        Return result
    End Function

    Protected Function ki() As Boolean
        Dim bResult As Boolean = False
        Dim pdfCreator As CAllAktenPreviewCreator = Nothing
        ' Without a year filter, one creator runs with the fixed value -9999 in place of a year.
        ' With the filter, each year from StartYear to EndYear inclusive gets its own creator.
        If (Not IsFilterByYearEnabled) Then
            pdfCreator = New CAllAktenPreviewCreator(CAllAktenPreviewCreator.TAktenStatusOption.ohne_geloeschte_und_abgelegte, -9999)
            pdfCreator.UseOCR = Me.TryUsingOCR
            bResult = RunAktenPreviewCreator(pdfCreator)
        Else
            bResult = True
            ' Every year is processed even after a failure, and any failure makes the overall
            ' result False. StartYear equal to EndYear gives one run; StartYear above EndYear
            ' gives none and returns True.
            For i As Integer = Me.StartYear To Me.EndYear
                pdfCreator = New CAllAktenPreviewCreator(CAllAktenPreviewCreator.TAktenStatusOption.ohne_geloeschte_und_abgelegte, i)
                pdfCreator.UseOCR = Me.TryUsingOCR
                If (Not RunAktenPreviewCreator(pdfCreator)) Then
                    bResult = False
                End If
            Next
        End If
        Return bResult
    End Function

    Private Function RunAktenPreviewCreator(ByVal pdfCreator As CAllAktenPreviewCreator) As Boolean
        Dim result As Boolean = False
        ' When this runtime configuration entry contains "zzz", the per-document timeout is set to
        ' 0 before the run.
        If galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("zzz") Then
            pdfCreator.TheTimeOutPerDocInSec = 0
        End If

        ' Handlers are removed in Finally, so they do not stay attached to a creator after its
        ' run, including when startSync throws.
        AddHandler pdfCreator.OnError, AddressOf pdfCreator_OnError
        AddHandler pdfCreator.OnProAkteTaskComplete, AddressOf pdfCreator_OnProAkteTaskComplete
        AddHandler pdfCreator.OnProgress, AddressOf pdfCreator_OnProgress
        AddHandler pdfCreator.OnTaskComplete, AddressOf pdfCreator_OnTaskComplete
        Try
            result = pdfCreator.startSync()
        Finally
            RemoveHandler pdfCreator.OnError, AddressOf pdfCreator_OnError
            RemoveHandler pdfCreator.OnProAkteTaskComplete, AddressOf pdfCreator_OnProAkteTaskComplete
            RemoveHandler pdfCreator.OnProgress, AddressOf pdfCreator_OnProgress
            RemoveHandler pdfCreator.OnTaskComplete, AddressOf pdfCreator_OnTaskComplete
        End Try
        Return result
    End Function

    Protected Sub OnProgress(e As ProgressEventArgs)
        RaiseEvent Progress(Me, e)
        ' Cancellation only ever turns on here; a later event with Cancel False does not reset it.
        If (e.Cancel) Then Cancel = True
    End Sub

    Protected Sub LogToEWFProtocol(ByVal infoText As String, Optional state As String = "", Optional source As String = "")
        ' Without an assigned protocol the entry is dropped; the display name fills the first
        ' value.
        If Not (EWFProtocol Is Nothing) Then
            EWFProtocol.Write(DisplayName, source, "", infoText, state)
        End If

    End Sub

    Protected Function PathToHref(fullPath As String) As String
        ' Builds an HTML link for protocol text: "X:\dir\a.pdf" becomes <a
        ' href="X:\dir\a.pdf">a.pdf</a>.
        Return String.Format("<a href=""{0}"">{1}</a>", fullPath, System.IO.Path.GetFileName(fullPath))
    End Function

    Protected Sub _lock_WaitingForLock(sender As Object, e As CancelEventArgs)
        ' Answers each wait notification with the job's current cancel state.
        e.Cancel = Cancel
    End Sub

    Protected Sub pdfCreator_OnError(Sender As Object, e As ErrorEventArgs)
        ' With document fields, the entry links the file under the data source's archive path and
        ' uses the Aktennummer as its source; otherwise only the creator's info text is logged.
        ' Both cases use state "Fehler".
        If Not (e.DMSDocumentFields Is Nothing) Then
            LogToEWFProtocol(String.Format("PDF-Erstellung fehlgeschlagen. Datei: {0}", PathToHref(System.IO.Path.Combine(DataSource.DMSArchivPath, e.DMSDocumentFields.Dateiname))), "Fehler", e.DMSDocumentFields.Aktennummer)
        Else
            LogToEWFProtocol(e.InfoText, "Fehler")
        End If

    End Sub

    Protected Sub pdfCreator_OnProgress(Sender As Object, e As ProgressEventArgs)
        OnProgress(e)
    End Sub

    ''' <summary>
    ''' Per-Akte completion and overall completion are both logged with state "OK", using the
    ''' creator's info text.
    ''' </summary>
    Private Sub pdfCreator_OnProAkteTaskComplete(Sender As Object, e As InfoEventArgs)
        LogToEWFProtocol(e.InfoText, "OK")
    End Sub

    Private Sub pdfCreator_OnTaskComplete(Sender As Object, e As InfoEventArgs)
        LogToEWFProtocol(e.InfoText, "OK")
    End Sub
#End Region

End Class
End Namespace
