' Helpers for named mutexes. CreateMutex builds an unowned named mutex that everyone may wait on
' and modify. TryEnter tries to acquire a mutex within a timeout, counts an abandoned mutex as
' acquired, and logs other errors through ProcessLogger instead of throwing.
Imports System.Threading
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports galvolin.common.out.Logging

Public Module MutexExtensions
	Public Function TryEnter(ByVal mutex As Mutex) As Boolean
		Return TryEnter(mutex, 0)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function TryEnter(ByVal mutex As Mutex, ByVal timeoutmilliseconds As Integer) As Boolean
		Dim aquired As Boolean = False
		Try
			' Kehre dann zurück, wenn alles okay, oder auch etwas "DRUNTER" liegt.
			aquired = mutex.WaitOne(timeoutmilliseconds)
		Catch ex As AbandonedMutexException
			' When WaitOne throws for an abandoned mutex, this thread already owns it, so the
			' mutex counts as acquired.
			aquired = True
		Catch ex As Exception
			ProcessLogger.LogError(ex)
		End Try

		Return aquired
	End Function

	Public Function CreateMutex(ByVal id As String) As Mutex
		Dim createdNew As Boolean

		Dim mutexSecurity = New MutexSecurity()
		mutexSecurity.AddAccessRule(New MutexAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), MutexRights.Synchronize Or MutexRights.Modify, AccessControlType.Allow))

		Dim m As Mutex
		Try
			m = New Mutex(False, id, createdNew, mutexSecurity)
		Catch woeEx As WaitHandleCannotBeOpenedException
			Throw
		Catch uaeEx As UnauthorizedAccessException
			Throw
		End Try

		Return m
	End Function

End Module
