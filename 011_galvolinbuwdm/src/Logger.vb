' Wraps a log4net ILog behind level-checked logging methods and builds one logger per log file.
' Under a shared lock, each public CreateLogger first loads an XML configuration into log4net's
' default repository with the appenders' file values removed. It then clones the named appender,
' points a file-based clone at the given path and attaches it to a repository named after that
' path. When no appender of that name exists the logger is Nothing, and the instance methods then
' log nothing.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports log4net
Imports log4net.Appender
Imports log4net.Config
Imports log4net.Repository
Imports log4net.Repository.Hierarchy

Friend Class Logger
    ''' <summary>
    ''' Nothing when _CreateLogger finds no matching appender, which is why every logging method
    ''' checks it first.
    ''' </summary>
    Protected _logger As ILog

#Region " Properties "

    Private _LogFilename As String

    Public ReadOnly Property LogFilename() As String
        Get
            Return _LogFilename
        End Get
    End Property

#End Region

    Public Sub New(logfile As String)
        _LogFilename = logfile
        _logger = Logger.CreateLogger(logfile)
    End Sub

    ''' <summary>
    ''' loggerKey becomes the appender name looked up in the configuration.
    ''' </summary>
    Public Sub New(logfile As String, loggerKey As String)
        _LogFilename = logfile
        _logger = Logger.CreateLogger(logfile, loggerKey, log4net.Core.Level.All)
    End Sub

    Public Overridable Sub LogError(format As String, ParamArray args As Object())
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
            _logger.ErrorFormat(format, args)
        End If
    End Sub

    Public Overridable Sub LogError(ex As Exception, message As String)
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
            _logger.Error(message, ex)
        End If
    End Sub

    Public Overridable Sub LogError(ex As Exception)
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled AndAlso ex IsNot Nothing Then
            ' A Nothing exception is skipped entirely; otherwise it is logged with a Nothing
            ' message.
            _logger.Error(Nothing, ex)
        End If
    End Sub

    Public Overridable Sub LogError(message As String)
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
            _logger.Error(message)
        End If
    End Sub

    Public Overridable Sub LogInfo(message As String)
        If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
            _logger.Info(message)
        End If
    End Sub

    Public Overridable Sub LogInfo(format As String, ParamArray args As Object())
        If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
            _logger.InfoFormat(format, args)
        End If
    End Sub

    Public Overridable Sub LogWarning(message As String)
        If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
            _logger.Warn(message)
        End If
    End Sub

    Public Overridable Sub LogWarning(format As String, ParamArray args As Object())
        If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
            _logger.WarnFormat(format, args)
        End If
    End Sub

    ''' <summary>
    ''' Flushes only buffering appenders in this logger's repository. Unlike the logging methods it
    ''' casts _logger without a Nothing check, so it needs a logger that was actually created.
    ''' </summary>
    Public Sub Flush()
        For Each appender As log4net.Appender.IAppender In DirectCast(_logger, Core.ILoggerWrapper).Logger.Repository.GetAppenders()
            Dim bufferingAppender As log4net.Appender.BufferingAppenderSkeleton = TryCast(appender, log4net.Appender.BufferingAppenderSkeleton)
            If bufferingAppender IsNot Nothing Then
                bufferingAppender.Flush()
            End If
        Next
    End Sub

    Public Shared Function CreateLogger(logfile As String, level As log4net.Core.Level) As log4net.ILog
        Return Logger.CreateLogger(logfile, "RollingLogAppender", level)
    End Function

    Public Shared Function CreateLogger(logfile As String) As log4net.ILog
        Return Logger.CreateLogger(logfile, "RollingLogAppender", log4net.Core.Level.All)
    End Function

    Shared _CreateLoggerSyncObject As Object = New Object
    Public Shared Function CreateLogger(logfile As String, appenderName As String, level As log4net.Core.Level) As log4net.ILog

        ' InitLogger reconfigures log4net globally and _CreateLogger then reads that
        ' configuration, so the lock keeps another thread's configuration from landing between the
        ' two steps.
        SyncLock _CreateLoggerSyncObject
            'Initialize the logging subsystem.
            Logger.InitLogger(My.Resources.Log4NetDebug)

            Return Logger._CreateLogger(logfile, appenderName, level)
        End SyncLock

    End Function

    Public Shared Function CreateLogger(xmlConfigFileContents As String, logfile As String, appenderName As String, level As log4net.Core.Level) As log4net.ILog

        SyncLock _CreateLoggerSyncObject
            'Initialize the logging subsystem.
            Logger.InitLogger(xmlConfigFileContents)

            Return Logger._CreateLogger(logfile, appenderName, level)
        End SyncLock

    End Function

    Private Shared Function _CreateLogger(logfile As String, appenderName As String, level As log4net.Core.Level) As log4net.ILog
        'Get a logging repository.
        Dim directoryName As String = Path.GetDirectoryName(logfile)
        If Not String.IsNullOrEmpty(directoryName) AndAlso Not Directory.Exists(directoryName) Then
            Directory.CreateDirectory(directoryName)
        End If

        Dim rep As ILoggerRepository = Nothing
        ' The repository is named by the log file path; when the lookup throws, a repository of
        ' that name is created instead.
        Try
            rep = log4net.LogManager.GetRepository(logfile)
        Catch
            rep = log4net.LogManager.CreateRepository(logfile)
        End Try

        Dim repH As log4net.Repository.Hierarchy.Hierarchy = DirectCast(rep, log4net.Repository.Hierarchy.Hierarchy)

        'Find the logger appender.
        Dim rollingFileAppender As log4net.Appender.IAppender
        ' Appenders are searched in the default repository configured by InitLogger, not in rep,
        ' by exact case-sensitive name.
        Dim allRollingFileAppender As log4net.Appender.IAppender() = log4net.LogManager.GetRepository().GetAppenders()

        rollingFileAppender = allRollingFileAppender.FirstOrDefault(Function(a) a.Name.Equals(appenderName))

        If rollingFileAppender IsNot Nothing Then

            ' The configured appender stays untouched while the copy is redirected to this file.
            Dim clonedRollingFileAppender As IAppender = Logger.CloneAppender(rollingFileAppender)
            'This is a log file appender and required by other processes. Accessing the log files by
            'other processes is not safe.
            'http://logging.apache.org/log4net/release/faq.html#how-do-i-share-a-log-file-with-another-process
            If TypeOf (clonedRollingFileAppender) Is FileAppender Then
                Dim fileAppd As FileAppender = TryCast(clonedRollingFileAppender, FileAppender)
                fileAppd.File = logfile
                ' A changed File takes effect only after ActivateOptions; clones that are not
                ' FileAppenders are attached without activation.
                fileAppd.ActivateOptions()
            End If
            repH.Root.AddAppender(clonedRollingFileAppender)

            repH.Configured = True

            'Getting a logger objekt.
            Dim repositoryLogger As log4net.Core.ILogger = repH.GetLogger(logfile)

            ' The threshold applies to the whole repository, not just this logger.
            repH.Threshold = level
            Return New log4net.Core.LogImpl(repositoryLogger)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Clone appender to bypass reinitialization.
    ''' </summary>
    ''' <param name="appender">The appender to clone.</param>
    ''' <remarks>Bypass needed because of the workaround in
    ''' <see cref="Logger._CreateLogger"/>.
    ''' </remarks>
    Private Shared Function CloneAppender(appender As IAppender) As IAppender
        ' Creates the copy through the parameterless constructor and copies each public writable
        ' property by reflection, including a FileAppender's File, which _CreateLogger then
        ' overwrites.
        Dim type As Type = appender.[GetType]()
        Dim clonedRollingFileAppender As IAppender = DirectCast(Activator.CreateInstance(type), IAppender)
        For Each prop As PropertyInfo In type.GetProperties()
            If prop.CanWrite Then
                prop.SetValue(clonedRollingFileAppender, prop.GetValue(appender, Nothing), Nothing)
            End If
        Next

        Return clonedRollingFileAppender
    End Function

    Public Shared Sub InitLogger(xmlConfigFileContents As String)

        Dim loggerconfig As String = xmlConfigFileContents

        Dim config As New XmlDocument
        ' With no resolver, external entities and DTDs in the configuration text are not fetched.
        config.XmlResolver = Nothing
        config.LoadXml(loggerconfig)
        ' Each appender element at any depth loses the value attribute of its direct file child,
        ' so no configured path reaches log4net.
        Dim nl As XmlNodeList = config.DocumentElement.SelectNodes("//appender")

        If nl IsNot Nothing Then
            For Each xe As XmlElement In nl
                Dim node As XmlNode = xe.SelectSingleNode("file")
                If node IsNot Nothing Then
                    Try
                        'Deleting the 'Value' attribute
                        node.Attributes.RemoveNamedItem("value")
                    Catch

                    End Try
                End If
            Next
        End If

        ' Set before Configure so layouts can read the Windows user name as the WindowsUser
        ' property.
        log4net.GlobalContext.Properties("WindowsUser") = Environment.UserName

        log4net.Config.XmlConfigurator.Configure(config.DocumentElement)

    End Sub

End Class
