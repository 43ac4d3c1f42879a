Imports log4net
Imports galvolin.common.ramain
Imports System.Threading
Imports galvolin.common

Namespace Core

Public Class FokoLocker
	Implements IDisposable

	''' <summary>
	''' Must match the strings built by GetLockString, where the "uk" part may be empty. Change both
	''' together.
	''' </summary>
	Private Const _zvNummerPattern As String = "l\d+y\d\dua\d+uk\d*"

	Private _internalLocker As LockerBase
	Private _logger As Lazy(Of ILog)
	Private ReadOnly _userID As Integer
	Private _disposeLock As Object
	Private _disposeStarted As Boolean

	Public Sub New()
		' Lock files are placed under RAPlatz.LockFilePath and carry the RABenutzer.lNummer of the
		' running RARuntime.
		_internalLocker = New LockerBase(_zvNummerPattern, RARuntime.Instance.RAPlatz.LockFilePath, RARuntime.Instance.RABenutzer.lNummer)
		' The logger is only created when an error path first writes to it.
		_logger = New Lazy(Of ILog)(Function() LibFactory.GetLogger())
		_disposeLock = New Object()
		_disposeStarted = False
	End Sub
	''' <summary>
	''' Der Logger der Klasse
	''' </summary>
	Private ReadOnly Property Logger As ILog
		Get
			Return _logger.Value
		End Get
	End Property

	''' <summary>
	''' Die Nummer des aktuell sperrenden Benutzers
	''' </summary>
	Public ReadOnly Property UserID As Integer
		Get
			Return _userID
		End Get
	End Property

	''' <summary>
	''' Versucht, das Foko mit der gegebenen Aktennummer zu sperren
	''' </summary>
	''' <param name="zvNummer">Die Aktennummer des Forderungskontos</param>
	''' <param name="info">Eine Info zu Prgrammteil, von der aus der Lock gesetzt wird</param>
	''' <returns>Ein OperationResult</returns>
	Public Function TryLock(zvNummer As Akten.ZvAktennummer, Optional info As String = "") As OperationResult
		zvNummer.ThrowIfNull("zvNummer")

		Dim internalLockResult = _internalLocker.TryLock(GetLockString(zvNummer), info)

		Dim lockResult As OperationResult = Nothing

		' Every state except SuccessfullyLocked returns ResultState.Exception with a German
		' message. Callers must check the result, because nothing is thrown.
		Select Case internalLockResult.State
			Case LockAttemptResult.LockResultState.SuccessfullyLocked
				lockResult = New OperationResult(ResultState.Success, "")
			Case LockAttemptResult.LockResultState.LockedByUser
				' The lock info is appended in parentheses only when it is not blank.
				Dim lockmsg As String = String.Format("Das Forderderungskonto {0} ist derzeit durch den Benutzer {1}{2} gesperrt.", zvNummer.AsAnzeige, internalLockResult.UserID, If(IsNullOrWhiteSpace(internalLockResult.Info), "", String.Format(" ({0}) ", internalLockResult.Info)))
				lockResult = New OperationResult(ResultState.Exception, lockmsg)
			Case LockAttemptResult.LockResultState.LockedByUnknown, LockAttemptResult.LockResultState.ConcurrentLock
				Dim lockmsg As String = String.Format("Das Forderderungskonto {0} ist derzeit gesperrt.", zvNummer.AsAnzeige)
				lockResult = New OperationResult(ResultState.Exception, lockmsg)
			Case LockAttemptResult.LockResultState.WriteError
				Dim lockmsg As String = String.Format("Die Sperrdatei für das Forderungskonto {0} konnte nicht angelegt werden.", zvNummer.AsAnzeige)
				lockResult = New OperationResult(ResultState.Exception, lockmsg)
			Case LockAttemptResult.LockResultState.ProgramError, LockAttemptResult.LockResultState.WriteErrorWithoutException
				Logger.Error("Unexpected internalLockResult")
				Dim lockmsg As String = String.Format("Die Sperrdatei für das Forderungskonto {0} konnte nicht angelegt werden.", zvNummer.AsAnzeige)
				lockResult = New OperationResult(ResultState.Exception, lockmsg)
			' A lock already held by the current user also counts as a failure, so calling TryLock
			' twice never succeeds twice.
			Case LockAttemptResult.LockResultState.LockedByMe
				Dim lockmsg As String = "Das Forderungskonto ist bereits durch den aktuellen Benutzer gesperrt."
				lockResult = New OperationResult(ResultState.Exception, lockmsg)
			Case Else
				Logger.Error("Unhandled Case internalLockResult")
				Dim lockmsg As String = String.Format("Die Sperrdatei für das Forderungskonto {0} konnte nicht angelegt werden.", zvNummer.AsAnzeige)
				lockResult = New OperationResult(ResultState.Exception, lockmsg)
		End Select

		Return lockResult
	End Function

	''' <summary>
	''' Versucht, den Lock zur gegebenen Aktennummer zu entfernen
	''' </summary>
	''' <param name="zvNummer"></param>
	''' <returns>Ein OperationResult</returns>
	Public Function RemoveLock(zvNummer As Akten.ZvAktennummer) As OperationResult
		zvNummer.ThrowIfNull("zvNummer")
		Return _internalLocker.RemoveLock(GetLockString(zvNummer))
	End Function

	''' <summary>
	''' Ermittelt den LockStatus zur gegebenen Aktennummer
	''' </summary>
	''' <param name="zvNummer"></param>
	''' <returns></returns>
	Public Function GetLockStatus(zvNummer As Akten.ZvAktennummer) As LockStatus
		zvNummer.ThrowIfNull("zvNummer")
		Return _internalLocker.GetLockStatus(GetLockString(zvNummer))
	End Function

	Private Function GetLockString(zvNummer As Akten.ZvAktennummer) As String
		' Example: LaufendeNummer 123, Jahrgang 2007, Unteraktennummer 2, Unterkonto 5 gives
		' "l123y07ua2uk5". Jahrgang keeps only two digits, so 1907 and 2007 produce the same lock
		' string.
		Return String.Format("l{0}y{1:00}ua{2}uk{3}", zvNummer.LaufendeNummer, zvNummer.Jahrgang Mod 100, zvNummer.Unteraktennummer, zvNummer.Unterkonto)
	End Function
#Region "IDisposable"
	''' <summary>
	''' Dispose des File - Locks
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose

		Dispose(True)

		GC.SuppressFinalize(Me)

	End Sub
	''' <summary>
	''' Standard Disposable Pattern, siehe http://msdn.microsoft.com/en-us/library/b1yfkh5e.aspx
	''' </summary>
	''' <param name="disposing"></param>
	''' <remarks>Anmerkung zur Sync.lock: Es soll eine "Re-Disposal" vermieden werden, aber nicht für alle denkbaren Szenarien. Die Lock soll vielmehr nur verhindern, dass ein DoppelPingPong den Dispose wiederum überspult</remarks>
	Private Sub Dispose(ByVal disposing As Boolean)
		' The flag is set under the lock so that repeated or overlapping Dispose calls release the
		' internal locker only once. The release itself runs outside the lock.
		SyncLock _disposeLock
			If _disposeStarted Then
				Return
			End If
			_disposeStarted = True
		End SyncLock

		_internalLocker.Dispose()
	End Sub
#End Region
End Class

End Namespace
