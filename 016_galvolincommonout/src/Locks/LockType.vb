Namespace Locks
    ''' <summary>
    ''' Unlocked is 0, so an unset LockType reads as Unlocked.
    ''' </summary>
    Public Enum LockType
        Unlocked = 0        'No lock
        Self = 1          'we have a lock
        Foreign = 2         'someone other has a lock
        ' Names the DMS (004) reads the state under: free, held by this process (as its document,
        ' local, multi-instance or pessimistic write lock), or held by the system update.
        FreeForLock = Unlocked
        LockedByMe = Self
        LocalLock = Self
        MultiInstaceLock = Self
        PESSIMISTIC_WRITE_LOCK = Self
        sysUpdateDMS = Foreign
    End Enum


End Namespace
