' Runs two maintenance jobs as one: the file move to the new folder structure first, then the
' document file reference reconciliation. Both jobs are looked up by key in the data source's job
' registry. A job missing from the registry is skipped. Readiness, cancellation and the refusal
' reason are all taken from these sub-jobs. While each sub-job runs, its progress events are
' passed on through this job's own Progress event.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Maintainance.FileSystemReconcileTasks
Imports Selvolio.Conversion.Interface

Namespace Data.Maintainance.General

	<JobName("MoveFilesToNewFileSystemStructureAndReconDocFileRef")>
	<JobDependancy("CollectAndHandleLostFiles")>
	Public Class MoveFilesToNewFileSystemStructureAndReconDocFileRef
		Implements IMaintainanceJob
		Implements IProgress

		''' <summary>
		''' Returned by Name and also used as the tracer's name in Execute.
		''' </summary>
		Friend Const _NAME As String = "MoveFilesToNewFileSystemStructureAndReconDocFileRef"

		''' <summary>
		''' Holds the registry both sub-jobs are read from; it is set only by the constructor.
		''' </summary>
		Protected _dataSource As DMSDocumentDataSourceBase
		''' <summary>
		''' Read by WhyCannotExecute; cleared on each CanExecute read and then filled from whichever
		''' sub-job refused or failed.
		''' </summary>
		Protected _reason As String

		''' <summary>
		''' Only set while Execute is running; it is Nothing before and after.
		''' </summary>
		Protected _tracer As clsTraceNet
		''' <summary>
		''' The registry is searched again on every read, so later changes to it are seen; the
		''' result is Nothing when the key is absent.
		''' </summary>
		Protected ReadOnly Property Job_MoveFilesToNewFileSystemStructure As IMaintainanceJob
			Get
				If _dataSource.AvailableMaintainanceJobs.ContainsKey("MoveFilesToNewFileSystemStructure") Then
					Job_MoveFilesToNewFileSystemStructure = _dataSource.AvailableMaintainanceJobs.Item("MoveFilesToNewFileSystemStructure")
				Else
					Job_MoveFilesToNewFileSystemStructure = Nothing
				End If

			End Get
		End Property
		Protected ReadOnly Property Job_ReconDocFileRef As IMaintainanceJob
			Get
				If _dataSource.AvailableMaintainanceJobs.ContainsKey("ReconDocFileRef") Then
					Job_ReconDocFileRef = _dataSource.AvailableMaintainanceJobs.Item("ReconDocFileRef")
				Else
					Job_ReconDocFileRef = Nothing
				End If
			End Get
		End Property


		Public Sub New(ds As DMSDocumentDataSourceBase)
			Me._dataSource = ds
		End Sub

		''' <summary>
		''' Checks the sub-jobs in order and stops at the first refusal. Example: the move job is
		''' ready but the reconcile job refuses, so the result is False with the reconcile job's
		''' reason. If neither job is registered, func stays False and the reason is Nothing.
		''' </summary>
		Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
			Get
				Dim func As Boolean = False
				_reason = Nothing
				If Job_MoveFilesToNewFileSystemStructure IsNot Nothing Then
					func = Job_MoveFilesToNewFileSystemStructure.CanExecute
					If Not func Then
						_reason = Job_MoveFilesToNewFileSystemStructure.WhyCannotExecute
						Return func
					End If
				End If
				If Job_ReconDocFileRef IsNot Nothing Then
					func = Job_ReconDocFileRef.CanExecute
					If Not func Then
						_reason = Job_ReconDocFileRef.WhyCannotExecute
						Return func
					End If
				End If
				Return func
			End Get
		End Property

		Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
			Get
				Return _NAME
			End Get
		End Property

		Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
			Get
				Return "Anpassung der Verzeichnisstruktur"
			End Get
		End Property

		Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
			Get
				Return _reason
			End Get
		End Property

		''' <summary>
		''' Reads True if any registered sub-job is cancelled; setting the value passes it to both
		''' sub-jobs.
		''' </summary>
		Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
			Get
				Dim func As Boolean = False
				If Job_MoveFilesToNewFileSystemStructure IsNot Nothing Then
					func = func OrElse Job_MoveFilesToNewFileSystemStructure.Cancel
				End If
				If Job_ReconDocFileRef IsNot Nothing Then
					func = func OrElse Job_ReconDocFileRef.Cancel
				End If
				Return func
			End Get
			Set(value As Boolean)
				Job_MoveFilesToNewFileSystemStructure.Cancel = value
				Job_ReconDocFileRef.Cancel = value
			End Set
		End Property

		Public Event Progress As ProgressEventHandler Implements IProgress.Progress

		''' <summary>
		''' A False result from the move job returns at once, so the reconcile job does not run. An
		''' exception is logged and the run goes on to the next step. The result is True otherwise,
		''' even when no sub-job is registered.
		''' </summary>
		Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
			Try
				_tracer = New clsTraceNet(_NAME)

				If Job_MoveFilesToNewFileSystemStructure IsNot Nothing Then
					Try
						If TypeOf Job_MoveFilesToNewFileSystemStructure Is IProgress Then
							' The handler is attached only for this run and removed in Finally, so
							' repeated runs do not forward each event more than once.
							AddHandler CType(Job_MoveFilesToNewFileSystemStructure, IProgress).Progress, AddressOf OnProgress
						End If
						If (Job_MoveFilesToNewFileSystemStructure IsNot Nothing) AndAlso Not Job_MoveFilesToNewFileSystemStructure.Execute() Then
							_reason = Job_MoveFilesToNewFileSystemStructure.WhyCannotExecute
							Return False
						End If
					Catch ex As Exception
						_tracer.logErr(ex)
					Finally
						If TypeOf Job_MoveFilesToNewFileSystemStructure Is IProgress Then
							RemoveHandler CType(Job_MoveFilesToNewFileSystemStructure, IProgress).Progress, AddressOf OnProgress
						End If
					End Try
				End If

				If Job_ReconDocFileRef IsNot Nothing Then
					Try
						If TypeOf Job_ReconDocFileRef Is IProgress Then
							AddHandler CType(Job_ReconDocFileRef, IProgress).Progress, AddressOf OnProgress
						End If

						If (Job_ReconDocFileRef IsNot Nothing) AndAlso Not Job_ReconDocFileRef.Execute() Then
							_reason = Job_ReconDocFileRef.WhyCannotExecute
							Return False
						End If
					Catch ex As Exception
						_tracer.logErr(ex)
					Finally
						If TypeOf Job_ReconDocFileRef Is IProgress Then
							RemoveHandler CType(Job_ReconDocFileRef, IProgress).Progress, AddressOf OnProgress
						End If
					End Try
				End If
			Finally
				' This runs on the early Return paths too, so the tracer is always disposed.
				_tracer.Dispose()
				_tracer = Nothing
			End Try

			Return True
		End Function

		''' <summary>
		''' There are no settable properties: this returns Nothing and SetProperty ignores its
		''' input.
		''' </summary>
		Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
			Return Nothing
		End Function

		Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
		End Sub

		Protected Sub OnProgress(sender As Object, e As ProgressEventArgs)
			' The original sender is passed on, so listeners can tell which sub-job reported
			' progress.
			RaiseEvent Progress(sender, e)
		End Sub

	End Class

End Namespace
