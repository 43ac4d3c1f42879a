' Wraps a log4net logger in helpers that check for a missing logger and for the active level, and
' builds one logger per log file from a shared XML configuration. CreateLogger first calls
' InitLogger, which strips the file path from every appender definition and configures the default
' repository. Then _CreateLogger finds the named appender there, clones it, points the clone at
' the requested file and attaches it to the root of a repository keyed by that file path. All
' creation runs under one shared lock. The constructors keep the resulting ILog, which is Nothing
' when the appender name is not found, and every Log method tests for that.
Imports System.IO
Imports System.Xml
Imports log4net
Imports log4net.Repository.Hierarchy

Imports log4net.Appender
Imports log4net.Layout
Imports log4net.Core
Imports System.Reflection

''' <summary>
''' GIC4 logging abstraction.
''' </summary>
Public Class Logger
#Region " Fields"
	Protected _logger As log4net.ILog

	Private _LogFilename As String
	''' <summary>
	''' Shared by all CreateLogger overloads, so reloading the default configuration and building
	''' the per-file repository happen as one step per call.
	''' </summary>
	Private Shared _CreateLoggerSyncObject As New Object
#End Region
#Region "Properties"
	Public ReadOnly Property LogFilename() As String
		Get
			Return Me._LogFilename
		End Get
	End Property
#End Region
#Region "Constructors"

	Public Sub New(ByVal logfile As String)
		Me._LogFilename = logfile

		Me._logger = CreateLogger(logfile)
	End Sub

	''' <summary>
	''' The key is passed on as the name of the appender to look up, and the threshold is fixed at
	''' Level.All.
	''' </summary>
	Public Sub New(ByVal logfile As String, ByVal loggerKey As String)
		Me._LogFilename = logfile

		Me._logger = CreateLogger(logfile, loggerKey, log4net.Core.Level.All)
	End Sub

#End Region
#Region "Functions"
	Public Overridable Sub LogError(ByVal format As String, ByVal ParamArray args() As Object)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled Then
				Me._logger.ErrorFormat(format, args)
			End If
		End If
	End Sub
	Public Overridable Sub LogError(ByVal ex As Exception, ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled Then
				Me._logger.Error(message)
			Else
				Me._logger.Error(message, ex)
			End If
		End If
	End Sub
	Public Overridable Sub LogError(ByVal ex As Exception)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled AndAlso ex IsNot Nothing Then
				Me._logger.Error(Nothing, ex)
			End If
		End If
	End Sub
	Public Overridable Sub LogError(ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled Then
				Me._logger.Error(message)
			End If
		End If
	End Sub

	Public Overridable Sub LogInfo(ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsInfoEnabled Then
				Me._logger.Info(message)
			End If
		End If
	End Sub

	Public Overridable Sub LogInfo(ByVal format As String, ByVal ParamArray args() As Object)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsInfoEnabled Then
				Me._logger.InfoFormat(format, args)
			End If
		End If
	End Sub

	Public Overridable Sub LogWarning(ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsWarnEnabled Then
				Me._logger.Warn(message)
			End If
		End If
	End Sub

	Public Overridable Sub LogWarning(ByVal format As String, ByVal ParamArray args() As Object)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsWarnEnabled Then
				Me._logger.WarnFormat(format, args)
			End If
		End If

	End Sub

	Public Sub Flush()
		' Only buffering appenders hold pending events, so other appender types are skipped. The
		' repository is reached through the ILoggerWrapper that LogImpl provides.
		For Each apd As IAppender In CType(Me._logger, log4net.Core.ILoggerWrapper).Logger.Repository.GetAppenders

			Dim buff As BufferingAppenderSkeleton = TryCast(apd, BufferingAppenderSkeleton)
			If buff IsNot Nothing Then
				buff.Flush()
			End If
		Next
	End Sub


	''' <summary>
	''' Legt neuen Logger an (muss im main-projekt aufgerufen werden).
	''' Ist der Appender nicht definiert, so wird Nothing geliefert.
	''' </summary>
       Public Shared Function CreateLogger(ByVal logfile As String, ByVal level As log4net.Core.Level) As log4net.ILog
           Return CreateLogger(logfile, "RollingLogAppender", level)
       End Function
       Public Shared Function CreateLogger(ByVal logfile As String) As log4net.ILog
           Return CreateLogger(logfile, "RollingLogAppender", Level.All)
       End Function
       Public Shared Function CreateLogger(ByVal logfile As String, ByVal appenderName As String, ByVal level As log4net.Core.Level) As log4net.ILog


           SyncLock _CreateLoggerSyncObject

               ' Every call reloads the built-in configuration resource into the default
               ' repository before the per-file logger is built.
               InitLogger(My.Resources.Log4NetDebug)

               Return _CreateLogger(logfile, appenderName, level)
           End SyncLock
	End Function
	Public Shared Function CreateLogger(ByVal xmlConfigFileContents As String, ByVal logfile As String, ByVal appenderName As String, ByVal level As log4net.Core.Level) As log4net.ILog

		SyncLock _CreateLoggerSyncObject

			InitLogger(xmlConfigFileContents)


			Return _CreateLogger(logfile, appenderName, level)
		End SyncLock
	End Function

       Private Shared Function _CreateLogger(ByVal logfile As String, ByVal appenderName As String, ByVal level As log4net.Core.Level) As log4net.ILog

           Dim directory As String = IO.Path.GetDirectoryName(logfile)

           If Not IO.Directory.Exists(directory) Then
               IO.Directory.CreateDirectory(directory)
           End If

           Call Tools.RemoveOldLogs(logfile)

           Dim rep As log4net.Repository.ILoggerRepository = Nothing
           ' GetRepository throws when no repository has this name yet, so the first call for a
           ' file creates it and later calls reuse it.
           Try
               rep = log4net.LogManager.GetRepository(logfile)
           Catch
               rep = log4net.LogManager.CreateRepository(logfile)
           End Try
           Dim repHierarchy As Hierarchy
           ' The repository must be a log4net Hierarchy; this assignment converts it implicitly
           ' and fails for any other repository type.
           repHierarchy = rep

           ' The template comes from the default repository that InitLogger configured, not from
           ' the per-file one, and the name must match exactly, including case.
           Dim tmp As log4net.Appender.IAppender = log4net.LogManager.GetRepository.GetAppenders().FirstOrDefault(Function(a) a.Name.Equals(appenderName))

           If tmp IsNot Nothing Then

               ' change file name
               Dim appender As log4net.Appender.IAppender = CloneAppender(tmp)
               Dim fileApp As FileAppender = TryCast(appender, FileAppender)
               If fileApp IsNot Nothing Then
                   ' The path is set on the clone, and ActivateOptions makes the file appender
                   ' open that file. Appenders that are not file appenders are attached unchanged.
                   fileApp.File = logfile
                   fileApp.ActivateOptions()
               End If

               '' Add appender to root logger
               repHierarchy.Root.AddAppender(appender)
               repHierarchy.Configured = True

               'Get logger
               Dim log As log4net.Core.ILogger = repHierarchy.GetLogger(logfile)

               ' The threshold covers the whole per-file repository. For example, Level.Warn here
               ' suppresses Info calls made through this logger.
               repHierarchy.Threshold = level

               Return New LogImpl(log)
           End If

           Return Nothing
       End Function

       Private Shared Function CloneAppender(ByVal appender As log4net.Appender.IAppender) As log4net.Appender.IAppender
           Dim myT As Type = appender.GetType
           ' The appender type needs a public parameterless constructor. Only writable public
           ' properties are copied, so state held only in fields is not carried over.
           Dim ret As log4net.Appender.IAppender = Activator.CreateInstance(myT)

           Dim props As PropertyInfo() = myT.GetProperties()
           For Each myProp As PropertyInfo In props
               If myProp.CanWrite Then
                   myProp.SetValue(ret, myProp.GetValue(appender, Nothing), Nothing)
               End If
           Next

           Return ret
       End Function

	''' <summary>
	''' Loading of the log4net configuration
	''' </summary>
	Public Shared Sub InitLogger(ByVal xmlConfigFileContents As String)

		Dim cfgDefinition As String = xmlConfigFileContents

		Dim doc As New XmlDocument()
		doc.LoadXml(cfgDefinition)

		' Each file child of an appender loses its value attribute, so no template appender is
		' bound to a path; _CreateLogger sets the path for each logger.
		Dim items As XmlNodeList = doc.DocumentElement.SelectNodes("//appender")
		If items IsNot Nothing Then
			For Each item As XmlElement In items
				Dim test As XmlNode = item.SelectSingleNode("file")
				If test IsNot Nothing Then
					Try
						test.Attributes.RemoveNamedItem("value")
					Catch
						'Nix machen . . .
					End Try
				End If
			Next
		End If

		' Set before Configure, so layouts in the configuration can read it as the WindowsUser
		' property.
		GlobalContext.Properties("WindowsUser") = System.Environment.UserName

		'' XML-Teildefinition
		log4net.Config.XmlConfigurator.Configure(doc.DocumentElement)
	End Sub

#End Region
End Class
