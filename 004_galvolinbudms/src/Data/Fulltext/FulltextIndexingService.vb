' Moves the full-text search between its activation states. OnFulltextActivationStateChanged maps
' an old and new FullTextActivationState to a pair: the state to store and an Action to run,
' chosen from ActivateFulltext, PauseFulltextIndexing, ResumeFulltextIndexing and
' DeleteAllRecentFulltextData. Each decision and each action result is written to one shared
' EWFProtocol that the shared constructor builds for the current user. Index data is deleted
' either by starting 32dms.exe or through DeleteFulltextData, which takes the activation-state
' lock and two archive lock files before ResetData runs its steps in order. Both deletion paths
' share one counter, so an overlapping call in the same process skips its work.
Imports galvolin.bu.dms.Data.DataSources
Imports log4net
Imports System.Threading
Imports galvolin.common.out.Locks
Imports galvolin.common.out.Logging
Imports galvolin.bu.dms.DMSSettings
Imports SELVOLIO.Central.EWF.Protocol
Imports galvolin.common.ramain
Imports System.ComponentModel

Namespace Data.Fulltext
	Public Class FulltextIndexingService

		''' <summary>
		''' Action titles passed as the first argument of every protocol entry, so entries can be
		''' grouped by the kind of change.
		''' </summary>
		Private Const C_Action_ActivatingFulltext = "Aktivierung der Volltextsuche"
		Private Const C_Action_DeleteFulltextData = "Löschen der Daten der Volltextsuche"
		Private Const C_Action_PauseFulltext = "Pausieren der Volltextsuche"
		Private Const C_Action_DeactivateFulltext = "Deaktivieren der Volltextsuche"
		Private Const C_Action_ResumeFulltext = "Fortsetzung der Volltextsuche"
		''' <summary>
		''' Passed unchanged to every protocol write. "E-Akte" is also the first argument of the
		''' Global.ini reads and writes of DsFtUseres.
		''' </summary>
		Private Const ProtocollApllicationSource = "E-Akte"
		Private Const ProtocollDestination = ""

		Private Shared _tracer As New Tracer("FTIndexSvc")

		''' <summary>
		''' Guard shared by DeleteAllRecentFulltextData and DeleteFulltextData. The caller that
		''' raises it from 0 to 1 does the work; any concurrent caller undoes its own increment and
		''' skips.
		''' </summary>
		Private Shared _DeleteAllRecentFulltextData_callCounter As Integer = 0
		Private Shared _ewfProt As EWFProtocol

		''' <summary>
		''' Runs once, before the class is first used. If reading the current user throws, the type
		''' initializer fails and every later use of this class raises TypeInitializationException.
		''' </summary>
		Shared Sub New()
			Dim user = New RABenutzerListe().CurrentRAUser
			_ewfProt = New EWFProtocol(user.Benutzernummer, user.BenutzerKuerzel, "Einstellung Volltextsuche")
		End Sub
		''' <summary>
		''' Returns the new state based on the changes
		''' </summary>
		''' <param name="oldState"></param>
		''' <param name="newState"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function OnFulltextActivationStateChanged(oldState As FullTextActivationState, newState As FullTextActivationState) As Tuple(Of FullTextActivationState, Action)
			_tracer.funcIn("{0}, {1}", oldState, newState)
			' A requested Reset overrides every other flag. The marker file is created first. The
			' stored state then drops Reset_requested, Active and pause_requested but keeps Reset,
			' and the returned action deletes the data.
			If newState.HasFlag(FullTextActivationState.Reset) Then
				_tracer.LogInfo("Resetting")
				createCleanUpFile()

				Return New Tuple(Of FullTextActivationState, Action)(Clean(newState) And Not FullTextActivationState.Reset_requested And Not FullTextActivationState.Active And Not FullTextActivationState.pause_requested, AddressOf DeleteAllRecentFulltextData)
			ElseIf newState = FullTextActivationState.NotActive_autoPause Then
				_tracer.LogInfo("Auto pause?")
				' If pausing is allowed, the stored state becomes exactly Paused and the module is
				' stopped. Otherwise the old data is deleted.
				If ValidatePauseRequirements() Then
					_tracer.LogInfo("Auto pause")
					_ewfProt.Write(C_Action_PauseFulltext, ProtocollApllicationSource, ProtocollDestination, "Automatische Pausierung der Volltextsuche", "?")
					Return New Tuple(Of FullTextActivationState, Action)(FullTextActivationState.Paused, AddressOf PauseFulltextIndexing)
				Else
					_tracer.LogInfo("Reset")
					_ewfProt.Write(C_Action_DeleteFulltextData, ProtocollApllicationSource, ProtocollDestination, "Alte Daten der Volltextsuche werden gelöscht, da diese abgeschaltet ist", "?")
					Return New Tuple(Of FullTextActivationState, Action)(Clean(newState) And Not FullTextActivationState.Reset_requested And Not FullTextActivationState.Active And FullTextActivationState.Reset, AddressOf DeleteAllRecentFulltextData)
				End If
			Else
				' Leaving Paused without becoming Active or Paused again counts as giving up.
				' Reset is added, so the Reset branch further down creates the marker file and
				' deletes the data. The protocol gives the queue's maximum request count as the
				' reason.
				If oldState.HasFlag(FullTextActivationState.Paused) AndAlso Not newState.HasFlag(FullTextActivationState.Active) AndAlso Not newState.HasFlag(FullTextActivationState.Paused) Then
					_tracer.LogInfo("pause->not active")
					newState = Clean(newState) Or FullTextActivationState.Reset
					_ewfProt.Write(C_Action_DeactivateFulltext, ProtocollApllicationSource, ProtocollDestination, String.Format("Seit der Pausierung der Volltextsuche wurde die Anzahl von {0} Dokumente in die E-Akte gespeichert ohne dass die Volltextsuche verwendet oder aktiviert wurde", FulltextQueue.MaximumRequestCount()), "?")
				End If

				' And binds tighter than Or, so the inner test reads (was Active and is no longer
				' Active) or (new state has Paused). It applies only when the old state was not
				' already Paused.
				If Not oldState.HasFlag(FullTextActivationState.Paused) Then
					If oldState.HasFlag(FullTextActivationState.Active) AndAlso Not newState.HasFlag(FullTextActivationState.Active) OrElse
					   newState.HasFlag(FullTextActivationState.Paused) Then

						_tracer.LogInfo("active->pause?")
						If ValidatePauseRequirements() Then
							_tracer.LogInfo("active->pause")
							_ewfProt.Write(C_Action_PauseFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltextsuche wurde abgeschaltet und geht in den pausierten Modus über", "?")
							' Again And binds tighter than Or: (cleaned state without
							' pause_requested) Or Paused. Paused is therefore set in every state
							' returned here.
							Return New Tuple(Of FullTextActivationState, Action)(Clean(newState) And Not FullTextActivationState.pause_requested Or FullTextActivationState.Paused, AddressOf PauseFulltextIndexing)
						Else
							_tracer.LogInfo("active->Reset")
							_ewfProt.Write(C_Action_PauseFulltext, ProtocollApllicationSource, ProtocollDestination, "Deaktivieren der Volltextsuche da die Bedingungen zum Pausieren nicht erfüllt werden", "OK")
							' This step does not return; the added Reset is picked up by the Reset
							' branch below.
							newState = Clean(newState) Or FullTextActivationState.Reset
						End If
					End If
				End If

				' Becoming Active from Paused or Reset restarts the module with the saved user
				' list. Becoming Active from plain inactive runs a first activation. In both cases
				' the stored state loses Reset_requested and pause_requested.
				If Not oldState.HasFlag(FullTextActivationState.Active) AndAlso newState.HasFlag(FullTextActivationState.Active) Then
					Dim action As Action = Nothing
					If oldState.HasFlag(FullTextActivationState.Paused) OrElse oldState.HasFlag(FullTextActivationState.Reset) Then
						_tracer.LogInfo("pause/reset->active")
						action = AddressOf ResumeFulltextIndexing
						_ewfProt.Write(C_Action_ResumeFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltextsuche befand sich im pausierten Modus und wird nun fortgesetzt", "?")
					Else
						_tracer.LogInfo("not active->active")
						_ewfProt.Write(C_Action_ActivatingFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltextsuche wird aktiviert", "?")
						action = AddressOf ActivateFulltext
					End If
					Return New Tuple(Of FullTextActivationState, Action)(Clean(newState) And Not FullTextActivationState.Reset_requested And Not FullTextActivationState.pause_requested, action)
				ElseIf newState.HasFlag(FullTextActivationState.Reset) Then
					_tracer.LogInfo("Resetting")
					createCleanUpFile()
					Return New Tuple(Of FullTextActivationState, Action)(Clean(newState) And Not FullTextActivationState.Reset_requested And Not FullTextActivationState.Active And Not FullTextActivationState.pause_requested, AddressOf DeleteAllRecentFulltextData)
				ElseIf oldState.HasFlag(FullTextActivationState.Reset) AndAlso newState = 0 Then
					Return New Tuple(Of FullTextActivationState, Action)(newState, Nothing)
				Else
					Return New Tuple(Of FullTextActivationState, Action)(oldState, Nothing)
				End If
			End If
		End Function
		''' <summary>
		''' Replaces any negative value (sign bit set) with NotActive and passes non-negative values
		''' through unchanged. For example, -1 becomes NotActive and 5 stays 5.
		''' </summary>
		Private Shared Function Clean(state As FullTextActivationState) As FullTextActivationState
			If state >= 0 Then Return state
			Return FullTextActivationState.NotActive
		End Function
		''' <summary>
		''' Hands the deletion to 32dms.exe in the program directory via the shared file-system
		''' helper. The counter is released as soon as that start call returns or throws, and a call
		''' that overlaps another deletion does nothing.
		''' </summary>
		Private Shared Sub DeleteAllRecentFulltextData()
			If Interlocked.Increment(_DeleteAllRecentFulltextData_callCounter) = 1 Then
				Try
					_tracer.LogInfo("calling 32dms.exe /DeleteAllRecentFulltextData")
					Dim sCmdLine As String = "/DeleteAllRecentFulltextData"
					galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(IO.Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "32dms.exe"), sCmdLine)
				Finally
					Interlocked.Decrement(_DeleteAllRecentFulltextData_callCounter)
				End Try
			Else
				Interlocked.Decrement(_DeleteAllRecentFulltextData_callCounter)
			End If
		End Sub


		''' <summary>
		''' Leaves an empty CleaningFulltext.flg in the archive data folder. ResetData deletes it
		''' only when every step passed and removing the request files reported success, so the flag
		''' stays until a cleanup fully completes. An existing flag is left untouched.
		''' </summary>
		Private Shared Sub createCleanUpFile()
			Using cleaningDS As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Dim sFilename As String = GetCleaningUpFile(cleaningDS)
				If Not IO.File.Exists(sFilename) Then
					IO.File.WriteAllText(sFilename, "")
				End If
			End Using
		End Sub

		''' <summary>
		''' Writes ftidxstart into the archive data folder, starts the service module for the
		''' current user and clears the saved user list. The file holds "SQL" when setting entry 698
		''' contains "A"; otherwise WriteAllText gets Nothing and creates an empty file. Errors are
		''' logged and protocolled, not thrown, so this action does not raise.
		''' </summary>
		Private Shared Sub ActivateFulltext()
			_tracer.funcIn()
			Try
				Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
					_tracer.LogInfo("creating file ""ftidxstart""")
					IO.File.WriteAllText(IO.Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir, "ftidxstart"), If(RARuntime.Instance.RADat(698).Contains("A"), "SQL", Nothing))
					_tracer.LogInfo("Starting module ""Volltextsuche_E_Akte""")
					ra.ewf.Common.StartModule(ra.ewf.Common.ServiceModules.Volltextsuche_E_Akte, RARuntime.Instance.RABenutzer.lNummer.ToString())
					_tracer.LogInfo("saving ft users")
					RARuntime.Instance.RAPutProfile(ProtocollApllicationSource, "DsFtUseres", Nothing, "Global.ini")
				End Using
				_ewfProt.Write(C_Action_ActivatingFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltextsuche wurde erfolgreich aktiviert", "OK")
			Catch ex As Exception
				_tracer.LogErr(ex)
				_ewfProt.Write(C_Action_ActivatingFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltextsuche konnte nicht aktiviert werden", "Fehler")
			End Try
			_tracer.funcOut()
		End Sub

		''' <summary>
		''' returns 
		'''  True: if the process has been completed.
		'''  Throws TimeoutException or other Exception is any error occurs
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function DeleteFulltextData() As Boolean
			' Uses the same counter as DeleteAllRecentFulltextData. If a deletion is already
			' running in this process, True comes back at once without waiting for it to finish.
			If Interlocked.Increment(_DeleteAllRecentFulltextData_callCounter) = 1 Then
				Try
					_tracer.funcIn()
					Dim locked, lockedLocalyByMe As Boolean
					lockedLocalyByMe = FullTextActivationStateLock.LockType <> LockType.PESSIMISTIC_WRITE_LOCK
					If lockedLocalyByMe Then
						locked = FullTextActivationStateLock.Lock(60)
					End If
					Try
						If locked OrElse lockedLocalyByMe Then
							_tracer.LogInfo("Will Reset")
							Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
								' Both VT-ReIndexing.lck and VT-CheckData.lck must be held before
								' any data is touched. They are requested on two tasks at the same
								' time, each with a limit of 2 * 480 = 960, and failing either one
								' ends in TimeoutException.
								Using reIndexingLock As New FileLock(GetReindexingLockfile(ds)),
								 checkDataLock As New FileLock(GetCheckDataLockfile(ds))
									Using stopOperationCts As New CancellationTokenSource()
										' While a lock waits, it raises WaitingForLock, and this
										' handler sets e.Cancel once the token source has been
										' cancelled. Any StopCurrentOperationValueChanged event
										' cancels the source. The same token is then passed to
										' ResetData.
										Dim stopOperationHandler = New CancelEventHandler(Sub(sender, e) e.Cancel = stopOperationCts.IsCancellationRequested)
										Dim cancelChangedHandler = New EventHandler(AddressOf stopOperationCts.Cancel)
										AddHandler reIndexingLock.WaitingForLock, stopOperationHandler
										AddHandler checkDataLock.WaitingForLock, stopOperationHandler
										AddHandler ExternCalls.StopCurrentOperationValueChanged, cancelChangedHandler
										Dim reIndexingLockTask, checkDataLockTask As Task(Of Boolean)
										reIndexingLockTask = Task.Run(Function() reIndexingLock.Lock(2 * 480))
										checkDataLockTask = Task.Run(Function() checkDataLock.Lock(2 * 480))
										' Blocks this thread until both lock attempts have ended,
										' so the check below sees both results.
										Task.WaitAll(reIndexingLockTask, checkDataLockTask)
										Try
											If reIndexingLockTask.Result AndAlso checkDataLockTask.Result Then
												ResetData(ds, stopOperationCts.Token)
											Else
												Throw New TimeoutException()
											End If
											' True is returned even when ResetData yields False.
											' Only exceptions and lock timeouts report a failure
											' to the caller.
											Return True
										Finally
											' The handlers are detached before the Using blocks
											' dispose the locks and the token source.
											RemoveHandler checkDataLock.WaitingForLock, stopOperationHandler
											RemoveHandler reIndexingLock.WaitingForLock, stopOperationHandler
											RemoveHandler ExternCalls.StopCurrentOperationValueChanged, cancelChangedHandler
										End Try
									End Using
								End Using
							End Using
						Else
							_tracer.LogErr("Could not lock")
							Throw New TimeoutException()
						End If
					Finally
						' Only a lock taken by this call is released here.
						If locked Then
							FullTextActivationStateLock.Unlock()
						End If
					End Try
				Finally
					Interlocked.Decrement(_DeleteAllRecentFulltextData_callCounter)
				End Try
			Else
				Interlocked.Decrement(_DeleteAllRecentFulltextData_callCounter)
				Return True
			End If
		End Function
		''' <summary>
		''' Runs four steps in a fixed order: FulltextQueue.DeleteAllRecentFulltextData; switching
		''' the setting off and setting parameter 255 NOVT for all pools; deleting volltext.ver;
		''' removing all request files. Each outcome is protocolled. The first exception is
		''' rethrown, so later steps are skipped. The result comes only from the request-file step,
		''' and when it is True the cleanup flag file is deleted as well.
		''' </summary>
		Private Shared Function ResetData(ds As DMSDocumentDataSourceBase, token As CancellationToken) As Boolean
			Dim allOK As Boolean = False
			Dim commands = {
				New With {.Action = New Action(AddressOf FulltextQueue.DeleteAllRecentFulltextData), .MsgOk = "Datenbank der Volltextsuche wurden gelöscht", .MsgErr = "Datenbank der Volltextsuche konnten nicht vollständig gelöscht werden"},
				New With {.Action = New Action(Sub()
												   DMSSettings.VolltextSucheAktiviert = False
												   DMSSettings.ChangeParameterForAllPools(255, "NOVT", False)
											   End Sub), .MsgOk = "Einstellungen/Parameter der Volltextsuche wurden gelöscht", .MsgErr = "Einstellungen/Parameter der Volltextsuche konnten nicht gelöscht werden"},
				New With {.Action = New Action(Sub()
												   ' File.Delete does not throw when the file is
												   ' already missing, so a repeated reset passes this
												   ' step.
												   IO.File.Delete(IO.Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir, "volltext.ver"))
											   End Sub), .MsgOk = "volltext.ver wurde gelöscht", .MsgErr = "volltext.ver konnte nicht gelöscht werden"},
				New With {.Action = New Action(Sub()
												   ' Assigns the captured local, which is the only way
												   ' the last step reports its result to the check
												   ' below.
												   allOK = FulltextQueue.removeAllRequestFiles(ds, True, token)
											   End Sub), .MsgOk = "Auftragsverzeichnis wurde gelöscht", .MsgErr = "Auftragsverzeichnis konnte nicht gelöscht werden"}
					  }
			For Each cmd In commands
				Try
					cmd.Action.Invoke()
					_ewfProt.Write(C_Action_DeleteFulltextData, ProtocollApllicationSource, ProtocollDestination, cmd.MsgOk, "OK")
					_tracer.LogInfo(cmd.MsgOk)
				Catch ex As Exception
					_tracer.LogError(ex, cmd.MsgErr)
					_ewfProt.Write(C_Action_DeleteFulltextData, ProtocollApllicationSource, ProtocollDestination, cmd.MsgErr, "Fehler")
					Throw
				End Try
			Next

			If allOK Then
				Dim cleaningCompletedFilename As String = GetCleaningUpFile(ds)
				If IO.File.Exists(cleaningCompletedFilename) Then
					Call IO.File.Delete(cleaningCompletedFilename)
				End If
			End If

			Return allOK
		End Function

		''' <summary>
		''' Saves the module's current user list under DsFtUseres in Global.ini before stopping the
		''' module for those users, so that ResumeFulltextIndexing can restart it for the same
		''' users. Errors are logged and protocolled, not thrown.
		''' </summary>
		Private Shared Sub PauseFulltextIndexing()
			_tracer.funcIn()
			Try
				Dim sModuleUserList As String = ra.ewf.Common.GetModuleUsers(ra.ewf.Common.ServiceModules.Volltextsuche_E_Akte)
				RARuntime.Instance.RAPutProfile(ProtocollApllicationSource, "DsFtUseres", sModuleUserList, "Global.ini")
				ra.ewf.Common.StopModule(ra.ewf.Common.ServiceModules.Volltextsuche_E_Akte, sModuleUserList)
				_ewfProt.Write(C_Action_PauseFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltext pausiert", "OK")
			Catch ex As Exception
				_tracer.LogErr(ex)
				_ewfProt.Write(C_Action_PauseFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltext konnte nicht pausiert werden", "Fehler")
			End Try
			_tracer.funcOut()
		End Sub
		''' <summary>
		''' Pausing needs setting entry 255 to lack NOVT and the default data source to have an
		''' engine that is not exactly DummyFullTextEngine. A missing engine or the dummy both lead
		''' the callers to reset instead.
		''' </summary>
		Private Shared Function ValidatePauseRequirements() As Boolean
			Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Return Not RARuntime.Instance.RADat(255).Contains("NOVT") AndAlso ds.FullTextEngine IsNot Nothing AndAlso ds.FullTextEngine.GetType IsNot GetType(DummyFullTextEngine)
			End Using
		End Function
		''' <summary>
		''' Restarts the module after a pause or reset, then clears the saved user list. Errors are
		''' logged and protocolled, not thrown.
		''' </summary>
		Private Shared Sub ResumeFulltextIndexing()
			_tracer.funcIn()
			Try
				' Empty entries and duplicates are dropped, and the current user is appended. For
				' example, saved "12,,7" with current user 7 gives "12,7".
				Dim sModuleUserList As String = String.Join(",", RARuntime.Instance.RAGetProfile(ProtocollApllicationSource, "DsFtUseres", String.Empty, "Global.ini").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Union({RARuntime.Instance.RABenutzer.lNummer.ToString()}))
				Call ra.ewf.Common.StartModule(ra.ewf.Common.ServiceModules.Volltextsuche_E_Akte, sModuleUserList)
				' This is reached only when StartModule did not throw, so after a failure the
				' saved list remains for the next attempt.
				RARuntime.Instance.RAPutProfile(ProtocollApllicationSource, "DsFtUseres", Nothing, "Global.ini")
				_ewfProt.Write(C_Action_ActivatingFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltextsuche aktiviert", "OK")
			Catch ex As Exception
				_tracer.LogErr(ex)
				_ewfProt.Write(C_Action_ActivatingFulltext, ProtocollApllicationSource, ProtocollDestination, "Volltextsuche konnte nicht aktiviert werden", "Fehler")
			End Try
			_tracer.funcOut()
		End Sub

		''' <summary>
		''' The folder sperren under the station's lock path is passed to RACreatePath on every
		''' read, before the lock file name is appended.
		''' </summary>
		Private Shared ReadOnly Property FullTextActivationStateLockfile As String
			Get
				Dim sFName As String = RARuntime.Instance.RAPlatz.LockFilePath.CombinePath("sperren")
				Call RARuntime.Instance.RACreatePath(sFName)
				Return sFName.CombinePath("~FullTextActivationState.lck")
			End Get
		End Property
		''' <summary>
		''' Both lock files and the cleanup flag lie in the same archive data folder: DMSArchivPath
		''' combined with DataArchivRelativeSubDir.
		''' </summary>
		Private Shared Function GetReindexingLockfile(ds As DMSDocumentDataSourceBase) As String
			Return IO.Path.Combine(IO.Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "VT-ReIndexing.lck")
		End Function

		Private Shared Function GetCheckDataLockfile(ds As DMSDocumentDataSourceBase) As String
			Return IO.Path.Combine(IO.Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "VT-CheckData.lck")
		End Function
		Friend Shared Function GetCleaningUpFile(ds As DMSDocumentDataSourceBase) As String
			Return IO.Path.Combine(IO.Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir), "CleaningFulltext.flg")
		End Function

		''' <summary>
		''' ThreadStatic, so each thread lazily builds its own FileLock on the same file. The
		''' LockType checked in DeleteFulltextData is therefore the calling thread's instance.
		''' </summary>
		<ThreadStatic>
		Private Shared _FullTextActivationStateLock As FileLock
		Public Shared ReadOnly Property FullTextActivationStateLock As FileLock
			Get
				If _FullTextActivationStateLock Is Nothing Then
					_FullTextActivationStateLock = New FileLock(FullTextActivationStateLockfile)
				End If
				Return _FullTextActivationStateLock
			End Get
		End Property
	End Class
End Namespace
