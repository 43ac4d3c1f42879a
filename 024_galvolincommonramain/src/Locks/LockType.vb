' Holds the LockType enum; Unlocked is its default zero value.
Namespace Locks
	Public Enum LockType
		Unlocked
		Self
		Foreign
	End Enum

End Namespace
