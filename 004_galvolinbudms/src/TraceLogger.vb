' Sends every error, warning and info of the DMS to one shared LoggerEx, with all access
' serialized by a single lock. The shared constructor assigns OutputFilename before any other
' shared member can run, so _logger already exists when the first Log method is called. Assigning
' OutputFilename later builds a new LoggerEx for that file, and every call after that writes
' there.
Imports System.IO

''' <summary>
''' The log file of the DMS that clsTraceNet writes errors, warnings and infos to (through LoggerEx).
''' Setting OutputFilename switches to another file.
''' </summary>
Public Class TraceLogger

    ''' <summary>
    ''' Guards _File and _logger together, so a log call never pairs one logger with another file
    ''' name. A change of file also waits until any write in progress has finished.
    ''' </summary>
    Private Shared ReadOnly _loggerSyncLock As New Object
    Private Shared _logger As LoggerEx
    Private Shared _File As String

    Shared Sub New()
        ' Runs once, before the first use of any shared member, so no Log method can find _logger
        ' unset.
        OutputFilename = Path.Combine(galvolin.bu.Tools.LogfilePath.RANoNothing, "talrevik.business.documentmanager.log")
    End Sub

    Public Shared Property OutputFilename As String
        Get
            SyncLock _loggerSyncLock
                Return _File
            End SyncLock
        End Get
        Set(value As String)
            SyncLock _loggerSyncLock
                _File = value
                ' Each assignment creates a fresh LoggerEx, even if value names the current file.
                _logger = New LoggerEx(value)
            End SyncLock
        End Set
    End Property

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

    Public Shared Sub LogError(ex As Exception, message As String)
        SyncLock _loggerSyncLock
            _logger.LogError(ex, message)
        End SyncLock
    End Sub

    Public Shared Sub LogError(format As String, ParamArray args() As Object)
        SyncLock _loggerSyncLock
            _logger.LogError(format, args)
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

End Class
