Imports galvolin.common.out.Locks.FileLock
Imports galvolin.common.out.Locks
Imports System.Reflection
Imports System.Threading
Imports galvolin.common.out.Exceptions
Imports galvolin.common.ramain
Imports System.IO

Namespace ConversionHelper

    ''' <summary>
    ''' Hilfsklasse um ungültige Zustände in Microsoft Word zuverhindern.
    ''' Es sind immer nur Operationen von EINER Assembly gestattet.
    ''' Versuche von 2 Assemblies stürzen Microsoft Word ab.
    ''' </summary>
    Public Class WordSpecialMode
        Implements IDisposable

        Private Const PROCESSNAME As String = "winword"

        Private Shared _lock As RealFileLock
        ''' <summary>
        ''' Die Lock des Microsoft Word auf der Festplatte
        ''' </summary>
        Private Const _LockFilename As String = ".~wordspecialmode{0}~.lck"

        ''' <summary>
        ''' Pfad zum Sperr-Ordner
        ''' </summary>
        Private Shared _LockFilepath As String


        Public Shared Sub _closeWordSession()

        End Sub

        Public Sub New()

        End Sub

        'Ist noch ein Runtimetoken so hat die aufrufende Assembly noch die Lock
        ''' <param name="forceEnter">Sich in den Modus versetzen des vernichtens</param>
        ''' <remarks>
        ''' <para>
        ''' 1) kein word-process, kein file-lock -> ok, file-sperre umgsetzt  (create)
        ''' 2) kein word-process, file-lock      -> ok, file-sperre umgsetzt  (create)
        ''' 3) word-process, kein Lock           -> failure, muss fremd-instanz abbrechen -> call closeApplication      
        ''' 4) word-process, own-lock            -> 
        ''' 5) word-process, fremd-lock          -> 
        ''' </para>        
        ''' </remarks>
        Public Sub Enter(ByVal forceEnter As Boolean, timeoutMilliseconds As Integer)
            'Bereits Gestartet ist je nach Startart:

            'Eine Assembly und
            Dim alreadyStarted = System.Diagnostics.Process.GetProcessesByName(PROCESSNAME)

            ' Any running winword process counts, whoever started it.
            If If(alreadyStarted IsNot Nothing, alreadyStarted.Length > 0, False) Then

                ' Without forceEnter a running Word always makes the call fail.
                If Not forceEnter Then
                    Throw New ApplicationAlreadyStartetException("Microsfot Word ist bereits gestaretet")
                End If

                ' _lock is Shared: one lock object per process, created on first use and used by
                ' every instance.
                If _lock Is Nothing Then
                    _lock = New RealFileLock(GetLockFileName())
                End If

                If _lock.Lock(timeoutMilliseconds) Then
                    TeminateProcesses()
                Else
                    ' The lock was not obtained within timeoutMilliseconds.
                    Throw New FileAlreadyLockedException("Sperre bereits angelegt")
                End If

            Else
                'Kein WordProcess äusst so oder so. Konvertierungsroutine ist in der gleichen Instanz abgekapselt
                If (_lock Is Nothing) Then
                    _lock = New RealFileLock(GetLockFileName())
                End If


                If Not _lock.Lock(timeoutMilliseconds) Then
                    Throw New FileAlreadyLockedException("Sperre bereits angelegt")
                End If


            End If

        End Sub

        ''' <summary>
        '''   Die Sperre von Microsoft Word wieder aufheben
        ''' </summary>
        Public Sub [Exit]()
            ' _lock is read without a check, so Enter must have run and Dispose must not have run
            ' yet. Only a lock held by this process is released.
            If _lock.LockType = Locks.LockType.Self Then
                TeminateProcesses()
                _lock.Unlock()
            End If

        End Sub

        ''' <summary>
        ''' One lock file per user. The folder is taken from the user profile, otherwise from the
        ''' platform lock path. The user number goes into the file name: user 42 gives
        ''' ".~wordspecialmode42~.lck".
        ''' </summary>
        Shared Sub New()
            ' wenn irgendwie gelingt, mit dem USERPROFILE des angemeldeten Benutzers ein Sperrverzeichnis zu schaffen, 
            ' darf der Main-Benutzer auf diese Sperren lesend schreibend zugreifen

            Dim sUserProfile As String = Environment.GetEnvironmentVariable("UserProfile")
            If Not String.IsNullOrEmpty(sUserProfile) Then
                _LockFilepath = sUserProfile.CombinePath("SELVOLIO\sperren")
            Else
                _LockFilepath = RARuntime.Instance.RAPlatz.LockFilePath.CombinePath("sperren")
            End If

            ' The folder is created before the file name is appended to the path.
            RARuntime.Instance.RACreatePath(_LockFilepath)

            _LockFilepath = _LockFilepath.CombinePath(String.Format(_LockFilename, RARuntime.Instance.RABenutzer.lNummer))

        End Sub
        ''' <summary>
        ''' Der Dateiname der zum Speren verwendet wird
        ''' </summary>
        ''' <returns></returns>
        Private Shared Function GetLockFileName() As String

            Return _LockFilepath
        End Function

        Private Sub TeminateProcesses()


        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing any instance releases the shared lock for all instances in the process.
            If _lock IsNot Nothing Then
                _lock.Dispose()
                _lock = Nothing
            End If
            GC.SuppressFinalize(Me)
        End Sub

    End Class
End Namespace
