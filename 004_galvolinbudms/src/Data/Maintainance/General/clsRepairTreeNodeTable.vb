' Maintenance job that walks the EA tree entries of a DMS data source in batches and shortens
' parent folder paths that have too many segments. Execute takes a file lock in the runtime lock
' directory, then uses either the supplied data source or a temporary default one. It runs
' startSync, which pages through entries by FolderID, corrects root-parented items via
' ggfCorrectParentFolderID and saves each corrected item as a DMSDocumentFolder. Cancel state
' lives in a SyncValue shared by the Cancel property, OnProgress and the lock-wait handler.
' Failures end up as text in WhyCannotExecute.
Imports Selvolio.EAkte.Lucene
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.DataSources.DMSDocument
Imports galvolin.bu.dms.Data.Lucene
Imports log4net
Imports galvolin.common

Namespace Data.Maintainance.General
<JobName("RepairTreeNodeTable")>
Public Class clsRepairTreeNodeTable
    Implements IMaintainanceJob
    Implements IProgress
    Public Event Progress(sender As Object, e As ProgressEventArgs) Implements IProgress.Progress


    ''' <summary>
    ''' Re-raised from the data source's SystemLock while startSync runs; whatever subscribers leave
    ''' in e.Cancel is copied into this job's Cancel.
    ''' </summary>
    Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

    Private _lock As galvolin.common.out.Locks.FileLock
    Private Const _LockFile As String = "RepairTreeNodeTable.lck"

    Private _reason As String = "?"
    Private _dataSource As DMSDocumentDataSourceBase
    Private Const REASON As String = "Dienst ist bereits durch einen anderen Prozess gesperrt"
    Dim _logger As ILog = Nothing
    Private _Cancel As New SyncValue(Of Boolean)
    Private _bCheckOnly As Boolean = False

    ''' <summary>
    ''' Shared across instances and created by the first constructor call.
    ''' </summary>
    Private Shared _tracer As clsTraceNet = Nothing
    Friend Const _NAME As String = "RepairTreeNodeTable"


    Public Sub New(ByVal ds As DMSDocumentDataSourceBase)
        _dataSource = ds
        If _tracer Is Nothing Then
            _tracer = New clsTraceNet(_NAME)
        End If
        ' The lock file sits in a "sperren" subfolder of the runtime's lock file path, so
        ' instances using that path contend for the same file.
        Dim LockPath As String = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LockFilePath, "sperren")
        Dim lock As String = System.IO.Path.Combine(LockPath, _LockFile)
        _lock = New galvolin.common.out.Locks.FileLock(lock)
    End Sub

    Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String Implements IMaintainanceJob.DisplayName
        Get
            Return "Unterordnerspeicherformat prüfen"
        End Get
    End Property

    Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
        Dim result As Boolean = False
        Try
            ' If the lock cannot be taken, only the reason is set and False is returned; Unlock in
            ' Finally still runs in that case.
            If _lock.Lock() Then
                If _dataSource Is Nothing Then
                    ' The default data source exists only for this run and is disposed by Using.
                    ' The field is reset in Finally so a later run creates a fresh source instead
                    ' of touching a disposed one.
                    Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                        _dataSource = ds
                        Try
                            result = startSync()
                        Finally
                            _dataSource = Nothing
                        End Try
                    End Using
                Else
                    result = startSync()
                End If
            Else
                _reason = REASON
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
            _reason = ex.Message
        Finally
            _lock.Unlock()
        End Try
        Return result
    End Function

    Public ReadOnly Property Name() As String Implements IMaintainanceJob.Name
        Get
            Return _NAME
        End Get
    End Property

    Public ReadOnly Property WhyCannotExecute() As String Implements IMaintainanceJob.WhyCannotExecute
        Get
            Return _reason
        End Get
    End Property

    Public Property Cancel() As Boolean Implements IMaintainanceJob.Cancel
        Get
            Return _Cancel.Value
        End Get
        Set(ByVal value As Boolean)
            _Cancel.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False for any property name, and SetProperty ignores its input.
    ''' </summary>
    Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJobProperties.GetProperty
        Return False
    End Function

    Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJobProperties.SetProperty

    End Sub

#Region "create lucene-index"

    Private Sub OnProgress(ByVal e As ProgressEventArgs)
        Try
            ' Copies the current cancel state into the event so handlers see it, then stores
            ' whatever they leave, so any subscriber can request cancellation.
            e.Cancel = _Cancel.Value
            RaiseEvent Progress(Me, e)
            _Cancel.Value = e.Cancel
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    Private Sub LogInfo(ByVal message As String)
        If Not _logger Is Nothing Then
            _logger.Info(message)
        End If
        _tracer.logInfo(message)
    End Sub
    Private Sub LogInfo(ByVal format As String, ByVal ParamArray parameters() As Object)
        Dim message As String = String.Format(format, parameters)
        If Not _logger Is Nothing Then
            _logger.Info(message)
        End If
        _tracer.logInfo(message)
    End Sub
    Private Sub LogError(ByVal message As String)
        If Not _logger Is Nothing Then
            _logger.[Error](message)
        End If
        _tracer.logErr(message)
    End Sub

    Private Sub LogError(ByVal ex As Exception)
        If Not _logger Is Nothing Then
            _logger.[Error](ex)
        End If
        _tracer.logErr(ex)
    End Sub

    Private Function startSync() As Boolean
        Dim result As Boolean = False
        _tracer.funcIn()
        LogInfo("RepairTreeNodeTable: start ...")
        Try
            Dim e As ProgressEventArgs = New ProgressEventArgs()
            Dim Ds As DMSDocumentDataSourceBase = _dataSource
            ' Forwards lock-wait notifications to this job's WaitingForLock subscribers. The
            ' Finally removes the handler through the field, which still refers to the same data
            ' source.
            AddHandler Ds.SystemLock.WaitingForLock, AddressOf CancelEventHandler

            ' The total count sets both the progress maximum and the loop end. With 1200 entries,
            ' batches of 500, 500 and 200 bring In_uebertrag to 1200 and the loop stops; an empty
            ' or missing batch stops it earlier.
            e.ProgressMax = Ds.CountEATreeEntries
            e.DMSDocumentFields = Nothing
            OnProgress(e)

            Dim id As Integer = 0
            Dim In_uebertrag As Integer = 0
            Do
                Dim list As EATreeNodeItemCollection = Ds.GetEATreeTopNEntry(500, id)
                If list Is Nothing OrElse list.Count = 0 Then Exit Do
                For Each item In list
                    Dim eatreeItem As EATreeNodeItem = item.Value
                    ' Only items whose parent is a root folder are examined. ParentUNCpath holds
                    ' the value read before the correction call and becomes the folder's UNC
                    ' parent path.
                    If Ds.IsRootFolder(eatreeItem.ParentFolderID) Then
                        Dim ParentUNCpath As String = eatreeItem.ParentFolderID
                        If ggfCorrectParentFolderID(item.Value) Then
                            Dim fld As New DMSDocumentFolder(eatreeItem.FolderID.ToString, eatreeItem.FolderName,
                                                             ParentUNCpath) With {.ParentID = eatreeItem.ParentFolderID}
                            fld.Update(Ds)
                        End If
                    End If
                    eatreeItem = Nothing
                    e.ProgressCurrent += 1
                Next
                Dim LastEatreeItem = list.LastOrDefault
                ' The next request passes one past the last FolderID of this batch; for example, a
                ' batch ending at FolderID 740 makes the next call use 741.
                id = LastEatreeItem.Value.FolderID + 1
                In_uebertrag += list.Count
            Loop While ((e.ProgressMax > In_uebertrag))
            result = True
        Catch ex As Exception
            LogError(ex)
            _reason = ex.Message
        Finally
            RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            LogInfo("RepairTreeNodeTable: beendet.")
        End Try
        _tracer.funcOut("Result: {0}", result)
        Return result
    End Function
    Private Function ggfCorrectParentFolderID(ByVal eatreeItem As EATreeNodeItem) As Boolean
        Dim bAktualisiert As Boolean = False
        _tracer.funcIn("IDParenNode: {0}, Name: {1}", eatreeItem.ParentFolderID, eatreeItem.FolderName)
        Try
            ' Splits on backslash, and only paths with more than five segments change. For
            ' example, "A\B\C\D\E\F" becomes "A\C\D\E\F": the second segment and anything after
            ' the sixth are dropped. The result has exactly five segments, so a second pass leaves
            ' it unchanged.
            Dim partsNode1 As String() = eatreeItem.ParentFolderID.Split(New Char() {"\"c})
            If partsNode1.Count > 5 Then
                Dim correctIDParenNode As String = String.Format("{0}\{1}\{2}\{3}\{4}", partsNode1(0), partsNode1(2), partsNode1(3), partsNode1(4), partsNode1(5))
                eatreeItem.ParentFolderID = correctIDParenNode
                bAktualisiert = True
            End If
        Catch ex As Exception
            _tracer.logErr("IDParenNode: {0}, Name: {1}", eatreeItem.ParentFolderID, eatreeItem.FolderName)
            LogError(ex)
            _reason = ex.Message
        End Try
        _tracer.funcIn("IDParenNode: {0}, Name: {1}, korrigiert: {2}", eatreeItem.ParentFolderID, eatreeItem.FolderName, bAktualisiert)
        Return bAktualisiert
    End Function

    ''' <summary>
    ''' Passes the data source's lock-wait event on to this job's subscribers and adopts their
    ''' cancel decision as this job's Cancel.
    ''' </summary>
    Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        RaiseEvent WaitingForLock(sender, e)
        Cancel = e.Cancel
    End Sub

#End Region

End Class
End Namespace
