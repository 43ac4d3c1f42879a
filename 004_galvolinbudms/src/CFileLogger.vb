' Writes text lines at Info level through a log4net logger and flushes buffering appenders every
' few lines. Setting LogFilename flushes first, then swaps in a new logger. logLine skips empty
' text, logs only once a logger exists, and calls logFlush when its count exceeds Counter2Flush.
' logFlush resets the count. One lock guards both the logger and the counter.
Imports log4net.Core
Imports log4net.Appender

Public Class CFileLogger
    Private _logger As log4net.ILog = Nothing
    Private _LineCounter As Integer
    Private _LogFilename As String
    Private _loggerSyncObject As New Object


    Public Property LogFilename As String
        Get
            Return _LogFilename
        End Get
        Set(value As String)
            SyncLock _loggerSyncObject
                ' Flushes lines still buffered for the previous file before the logger is
                ' replaced.
                logFlush()

                _LogFilename = value
                _logger = Global.galvolin.bu.dms.Logger.CreateLogger(value, "SimpleFileAppender", log4net.Core.Level.Info)
            End SyncLock

        End Set
    End Property

    Public Sub logLine(sText As String)
        If String.IsNullOrEmpty(sText) Then
            Exit Sub
        End If
        SyncLock _loggerSyncObject

            If _logger IsNot Nothing Then
                _logger.Info(sText)
                _LineCounter += 1

                ' The test is strictly greater, so with the default of 10 the eleventh line
                ' triggers the flush.
                If _LineCounter > Counter2Flush Then
                    logFlush()

                End If
            End If
        End SyncLock
    End Sub
    
    Public Sub logFlush()
        SyncLock _loggerSyncObject

            If _logger IsNot Nothing Then
                Dim logger As log4net.Core.ILogger = CType(_logger, log4net.Core.ILoggerWrapper).Logger
                If logger IsNot Nothing Then
                    For Each appender In logger.Repository.GetAppenders()
                        Dim bufferedAppender = TryCast(appender, log4net.Appender.BufferingAppenderSkeleton)
                        If bufferedAppender IsNot Nothing Then
                            bufferedAppender.Flush()
                        End If
                    Next
                End If

            End If
            _LineCounter = 0
        End SyncLock
    End Sub

    Public Property Counter2Flush As Integer = 10
End Class
