' Event data that adds a combinable action flags value to ErrorEventArgs, for handlers of a
' blacklist case.
Namespace DMSBlacklist

	Public Class CBlackListCaseEventArgs
		Inherits ErrorEventArgs
		<Flags>
		Public Enum TActionEnum
			None = 0

			Break = 1
			AddDocToBlackList = 2
			AddAkteToBlackList = 4
		End Enum
		Private _TheActionLock As New Object
		Private _theAction As TActionEnum = TActionEnum.None
		''' <summary>
		''' Reads and writes are serialized on a per-instance lock; flags combine with Or, so
		''' AddDocToBlackList Or AddAkteToBlackList gives 6.
		''' </summary>
		Public Property TheAction As TActionEnum
			Get
				SyncLock _TheActionLock
					Return _theAction
				End SyncLock
			End Get
			Set(value As TActionEnum)
				SyncLock _TheActionLock
					_theAction = value
				End SyncLock
			End Set
		End Property

	End Class


End Namespace
