Imports System.ComponentModel

Namespace Locks
    Partial Public Class FileLock

        ''' <summary>
        ''' Daten und Methoden, um eine Verarbeitung zu blockieren, die auf die selbe Ressource angewiesen ist.
        ''' </summary>
        ''' <remarks>Die Sperre bezieht sich auf eine bestimmte Operation, die, unabhängig von der Instanz, die sie ausführt
        ''' nicht parallel bearbeitet werden kann: z.B. das Drucken einer Seite auf dem Drucker A, das Update auf der Datenbank B oder ähnliches.
        ''' Die RALock könnte parallel .NET-motexe, spezielle Proxies, Files u.v.a.m. verwenden.
        ''' Über Dispose() sollte auch immer die Sperre aufgehoben werden.
        ''' </remarks>
        Friend Interface ILock
            Inherits IDisposable
            ''' <summary>
            ''' Setzt die Sperre. 
            ''' </summary>
            ''' <returns>true, wenn erfolgreich; false, wenn die Sperre bereits besteht.</returns>
            ''' <remarks></remarks>
            Function Lock() As Boolean
            ''' <summary>
            ''' Setzt die Sperre. 
            ''' </summary>
            ''' <param name="info">Info bez. des Grundes der Sperre, z.B. zum Debugging o.ä.</param>
            ''' <returns>true, wenn erfolgreich; false, wenn die Sperre bereits besteht.</returns>
            ''' <remarks>Je nachdem, welche Mechanismen zur Implementierung verwendet werden, kann darin eine Info abgelegt werden</remarks>
            Function Lock(info As String) As Boolean
            ''' <summary>
            ''' Setzt die Sperre mit einem Timeout.
            ''' </summary>
            ''' <param name="timeout_seconds">Anzahl Sekunden, die auf evt. bestehende Sperren gewartet wird, bevor geht gibt.</param>
            ''' <returns>true, wenn erfolgreich; false, wenn die Sperre bereits besteht.</returns>
            ''' <remarks></remarks>
            Function Lock(timeout_seconds As Integer) As Boolean
            ''' <summary>
            ''' Setzt die Sperre mit einem Timeout.
            ''' </summary>
            ''' <param name="info">Info bez. des Grundes der Sperre, z.B. zum Debugging o.ä.</param>
            ''' <param name="timeout_seconds">Anzahl Sekunden, die auf evt. bestehende Sperren gewartet wird, bevor geht gibt.</param>
            ''' <returns>true, wenn erfolgreich; false, wenn die Sperre bereits besteht.</returns>
            ''' <remarks></remarks>
            Function Lock(info As String, timeout_seconds As Integer) As Boolean
            ''' <summary>
            ''' Hebt die Sperre auf.
            ''' </summary>
            ''' <returns>true, wenn erfolgreich; false, wenn die sperre nicht aufgehoben werden kann.</returns>
            ''' <remarks></remarks>
            Function Unlock() As Boolean
            ''' <summary>
            ''' Text stored by the holder, or Nothing where the implementation stores none, as
            ''' MutexLock and EmptyLock do. In RealFileLock reading it throws when no lock file
            ''' exists.
            ''' </summary>
            ReadOnly Property LockInfo As String
            ''' <summary>
            ''' Self after an own successful Lock, Foreign after a failed Lock or Unlock, Unlocked
            ''' before the first call and after a successful Unlock.
            ''' </summary>
            ReadOnly Property LockType As LockType
            ''' <summary>
            ''' Raised between attempts of a timed Lock. Setting Cancel to True ends the wait, and
            ''' Lock returns False.
            ''' </summary>
            Event WaitingForLock As ComponentModel.CancelEventHandler

        End Interface

    End Class

End Namespace
