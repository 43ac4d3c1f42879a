Namespace Locks
    ''' <summary>
    ''' Unlocked is 0, so an unset LockType reads as Unlocked.
    ''' </summary>
    Public Enum LockType
        Unlocked = 0        'No lock
        Self = 1          'we have a lock
        Foreign = 2         'someone other has a lock
    End Enum


End Namespace
