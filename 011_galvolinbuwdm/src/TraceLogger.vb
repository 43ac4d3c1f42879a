' Exposes one shared LoggerEx through shared forwarding methods guarded by _loggerSyncLock. The
' shared constructor builds the log file path from the configured LogfilePath, passes it to
' modMainWDM.PrepareLogFile, and assigns OutputFilename; that setter creates the LoggerEx. Because
' every forwarder and the setter hold the same lock, writes from several threads are serialized,
' and replacing the logger cannot interleave with a write.
Imports System.IO
Imports galvolin.common.ramain
Public Class TraceLogger
    Shared Sub New()
        ' The fixed file name is appended to the configured folder directly; the fallback logic in
        ' LogfilePath below is not used here.
        Dim logfile As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.LogfilePath) & "rm.bu.windowsdatamanager.log"
        modMainWDM.PrepareLogFile(logfile)
        OutputFilename = logfile
    End Sub
    Private Shared _logger As LoggerEx
    ''' <summary>
    ''' This lock guards both _logger and _File.
    ''' </summary>
    Private Shared _loggerSyncLock As Object = New Object()
    ''' <summary>
    ''' Each forwarder relies on the shared constructor having created _logger, which the type
    ''' initializer does before the first call.
    ''' </summary>
    Public Shared Sub LogError(format As String, ParamArray args() As Object)
        SyncLock _loggerSyncLock
            _logger.LogError(format, args)
        End SyncLock
    End Sub
    Public Shared Sub LogError(ex As Exception, message As String)
        SyncLock _loggerSyncLock
            _logger.LogError(ex, message)
        End SyncLock
    End Sub
    Public Shared Sub LogError(ex As Exception)
        SyncLock _loggerSyncLock
            _logger.LogError(ex)
        End SyncLock
    End Sub
    Public Shared Sub LogError(message As String)
        SyncLock _loggerSyncLock
            _logger.LogError(message)
        End SyncLock
    End Sub
    Public Shared Sub LogInfo(message As String)
        SyncLock _loggerSyncLock
            _logger.LogInfo(message)
        End SyncLock
    End Sub
    Public Shared Sub LogInfo(format As String, ParamArray args() As Object)
        SyncLock _loggerSyncLock
            _logger.LogInfo(format, args)
        End SyncLock
    End Sub
    Public Shared Sub LogWarning(message As String)
        SyncLock _loggerSyncLock
            _logger.LogWarning(message)
        End SyncLock
    End Sub
    Public Shared Sub LogWarning(format As String, ParamArray args() As Object)
        SyncLock _loggerSyncLock
            _logger.LogWarning(format, args)
        End SyncLock
    End Sub
    ''' <summary>
    ''' This method does nothing; only setting OutputFilename replaces the logger.
    ''' </summary>
    <Obsolete("Die Eigenschaft ""OutputFilename"" nutzen")>
    Public Shared Sub OutputToFile(logfile As String)

    End Sub
    Private Shared _File As String
    Public Shared Property OutputFilename As String
        Get
            SyncLock _loggerSyncLock
                Return _File
            End SyncLock
        End Get
        Set(value As String)
            SyncLock _loggerSyncLock
                _File = value
                ' Each assignment creates a fresh LoggerEx, so its user prefix is rebuilt from the
                ' current runtime.
                _logger = New LoggerEx(value)
            End SyncLock
        End Set
    End Property
    ''' <summary>
    ''' Falls back when the drive of the configured folder is missing: it uses
    ''' UserProfile\SELVOLIO\logfiles, or, without a profile, ra\logfiles on the local install
    ''' drive. The chosen folder is created if it does not exist.
    ''' </summary>
    Public Shared ReadOnly Property LogfilePath As String
        Get
            Dim logFolder As String = RARuntime.Instance.RAPlatz.LogfilePath
            ' GetPathRoot turns a path such as "D:\logs" into "D:\", so this test checks whether
            ' the drive exists rather than the folder.
            If Not Directory.Exists(Path.GetPathRoot(logFolder)) Then
                Dim userProfile As String = Environment.GetEnvironmentVariable("UserProfile")
                If Not String.IsNullOrEmpty(userProfile) Then
                    logFolder = userProfile.CombinePath("SELVOLIO\logfiles")
                Else
                    logFolder = RARuntime.Instance.RAPlatz.sLocalInstallDrive.CombinePath("ra\logfiles")
                End If
            End If
            If Not Directory.Exists(logFolder) Then
                Directory.CreateDirectory(logFolder)
            End If
            Return logFolder
        End Get
    End Property
End Class
