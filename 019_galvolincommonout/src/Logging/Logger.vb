' Wraps log4net so that each log file gets its own logger repository. Creating a logger first
' applies an XML configuration to the default log4net repository, with its file paths removed. It
' then copies a named appender from there by reflection, points the copy at the requested file and
' attaches it to a repository named after that file. Logger passes each ILogger call on only when
' a log4net logger exists and the level is enabled. LoggerEx overrides every call to prefix the
' text with the user number and the calling assembly's name and file version, separated by tabs.
Imports log4net
Imports System.Xml
Imports System.Reflection
Imports System.IO

Namespace Logging
	Public Class Logger
		Implements ILogger

		''' <summary>
		''' Nothing when no appender with the requested name was found in the configuration; every
		''' log method then does nothing.
		''' </summary>
		Protected _logger As ILog
		Private _LogFilename As String
		''' <summary>
		''' Shared by all CreateLogger overloads because each call reconfigures the process-wide
		''' default repository before copying an appender from it, so configuring and copying must
		''' not interleave between threads.
		''' </summary>
		Private Shared _CreateLoggerSyncObject As New Object()

		Public ReadOnly Property LogFilename As String
			Get
				Return _LogFilename
			End Get
		End Property


		Public Sub New(ByVal logfile As String)
			_LogFilename = logfile

			' Logger instanzieren
			_logger = CreateLogger(logfile)
		End Sub

		''' <summary>
		''' loggerKey is passed on as the name of the template appender to copy, with threshold All;
		''' an unknown name leaves the logger Nothing.
		''' </summary>
		Public Sub New(ByVal logfile As String, ByVal loggerKey As String)
			_LogFilename = logfile

			' Logger instanzieren
			_logger = CreateLogger(logfile, loggerKey, Core.Level.All)
		End Sub

		''' <summary>
		''' Returns without formatting when no logger exists or the repository threshold disables
		''' the level; each method below uses the same guard.
		''' </summary>
		Public Overridable Sub LogError(ByVal format As String, ByVal ParamArray args() As Object) Implements ILogger.LogError
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
				_logger.ErrorFormat(format, args)
			End If
		End Sub

		''' <summary>
		''' A Nothing exception logs only the message; otherwise log4net receives the exception
		''' object and renders it after the message.
		''' </summary>
		Public Overridable Sub LogError(ByVal ex As System.Exception, ByVal message As String) Implements ILogger.LogError
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
				If ex Is Nothing Then
					_logger.Error(message) ' OneWay-Ausgabe ohne Exeption in try-catch
				Else
					_logger.Error(message,
				  ex)
				End If
			End If
		End Sub

		Public Overridable Sub LogError(ByVal ex As System.Exception) Implements ILogger.LogError
			' A Nothing exception logs nothing; the message is passed as Nothing so only the
			' exception is rendered.
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled AndAlso ex IsNot Nothing Then
				_logger.Error(Nothing, ex)
			End If
		End Sub

		Public Overridable Sub LogError(ByVal message As String) Implements ILogger.LogError
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
				_logger.Error(message)
			End If
		End Sub

		Public Overridable Sub LogInfo(ByVal message As String) Implements ILogger.LogInfo
			If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
				_logger.Info(message)
			End If
		End Sub

		Public Overridable Sub LogInfo(format As String, ParamArray args() As Object) Implements ILogger.LogInfo
			If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
				_logger.InfoFormat(format, args)
			End If
		End Sub

		Public Overridable Sub LogWarning(ByVal message As String) Implements ILogger.LogWarning
			If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
				_logger.Warn(message)
			End If
		End Sub


		Public Overridable Sub LogWarning(format As String, ParamArray args() As Object) Implements ILogger.LogWarning
			If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
				_logger.WarnFormat(format, args)
			End If
		End Sub

		''' <summary>
		''' Pushes out events held by buffering appenders in this logger's repository; other
		''' appenders write directly and are skipped. The cast expects the LogImpl built in
		''' _CreateLogger, so a logger must have been created.
		''' </summary>
		Public Sub Flush()
			' Flushen des Loggers
			For Each appender As log4net.Appender.IAppender In CType(_logger, log4net.Core.ILoggerWrapper).Logger.Repository.GetAppenders()
				Dim bufferingAppender = TryCast(appender, log4net.Appender.BufferingAppenderSkeleton)
				If bufferingAppender IsNot Nothing Then
					bufferingAppender.Flush()
				End If
			Next
		End Sub

		''' <summary>
		''' Both of these overloads use the appender named RollingLogAppender from the embedded
		''' configuration as template; the second one also uses level All.
		''' </summary>
		Public Shared Function CreateLogger(ByVal logfile As String, ByVal level As Core.Level) As ILog
			Return CreateLogger(logfile, "RollingLogAppender", level)
		End Function

		Public Shared Function CreateLogger(ByVal logfile As String) As ILog
			Return CreateLogger(logfile, "RollingLogAppender", Core.Level.All)
		End Function

		''' <summary>
		''' Applies the embedded configuration and builds the logger under the shared lock, so the
		''' templates read in _CreateLogger are the ones just configured.
		''' </summary>
		Public Shared Function CreateLogger(ByVal logfile As String, ByVal appenderName As String, ByVal level As Core.Level) As ILog
			SyncLock _CreateLoggerSyncObject
				' #Beim Create des Log4Net-Loggers den verpflichtenden eingebetteten Defaultlogconfig als Vorlage benutzen
				InitLogger(My.Resources.Log4NetDebug)
				Return _CreateLogger(logfile, appenderName, level)
			End SyncLock
		End Function

		''' <summary>
		''' Like the overload above, but the template configuration is the caller's XML text;
		''' LoadXml in InitLogger throws if it is malformed.
		''' </summary>
		Public Shared Function CreateLogger(ByVal xmlConfigFileContents As String, ByVal logfile As String, ByVal appenderName As String, ByVal level As Core.Level) As ILog
			SyncLock _CreateLoggerSyncObject
				' #Beim Create des Log4Net-Loggers die übergebene XML-Config als Vorlage für einen neuen Logger verwenden
				InitLogger(xmlConfigFileContents)
				Return _CreateLogger(logfile, appenderName, level)
			End SyncLock
		End Function

		Private Shared Function _CreateLogger(ByVal logfile As String, ByVal appenderName As String, ByVal level As Core.Level) As ILog
			' Creates the target file's folder first; a bare file name yields an empty folder, and
			' nothing is created.
			Dim dir As String = Path.GetDirectoryName(logfile)
			If (Not String.IsNullOrEmpty(dir)) AndAlso (Not Directory.Exists(dir)) Then
				Directory.CreateDirectory(dir)
			End If

			Dim repo As log4net.Repository.ILoggerRepository = Nothing
			' One repository per full logfile path. GetRepository throws for a name it does not
			' know yet, and the catch then creates it, so later calls with the same path reuse it.
			Try
				repo = log4net.LogManager.GetRepository(logfile)
			Catch
				repo = LogManager.CreateRepository(logfile)
			End Try

			Dim h = CType(repo, log4net.Repository.Hierarchy.Hierarchy)

			' The template is found by exact, case-sensitive name in the default repository that
			' InitLogger just configured, not in the per-file one.
			Dim rollingAppender = log4net.LogManager.GetRepository().GetAppenders().FirstOrDefault(Function(a) a.Name.Equals(appenderName))
			If rollingAppender IsNot Nothing Then
				Dim clonedAppender As log4net.Appender.IAppender = CloneAppender(rollingAppender)
				' Only file appenders are redirected to the new path; any other appender type is
				' attached with its copied settings unchanged, and the template stays in the
				' default repository.
				Dim fileAppender = TryCast(clonedAppender, log4net.Appender.FileAppender)
				If fileAppender IsNot Nothing Then
					fileAppender.File = logfile
					' ActivateOptions applies the changed File property so the copy opens the new
					' file.
					fileAppender.ActivateOptions()
				End If
				h.Root.AddAppender(clonedAppender)

				' Marks the per-file hierarchy as configured even though no XML was applied to it
				' directly.
				CType(h, log4net.Repository.LoggerRepositorySkeleton).Configured = True

				' The named logger inherits the root's appender. The threshold on the whole
				' hierarchy decides which levels the Is*Enabled checks accept; Level.All lets
				' every call through.
				Dim repoLogger = h.GetLogger(logfile)
				h.Threshold = level
				Return New log4net.Core.LogImpl(repoLogger)
			Else
				' Callers get Nothing when the named appender is absent, and Logger then drops all
				' messages.
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Shallow copy: a new instance of the same concrete type, which needs a public
		''' parameterless constructor, receives each writable public property value of the template.
		''' Objects held by those properties are shared, not duplicated, and state kept only in
		''' fields is not carried over.
		''' </summary>
		Private Shared Function CloneAppender(ByVal appender As log4net.Appender.IAppender) As log4net.Appender.IAppender
			Dim appenderType As Type = appender.[GetType]()
			Dim clonedAppender As log4net.Appender.IAppender = DirectCast(Activator.CreateInstance(appenderType), log4net.Appender.IAppender)
			Dim properties = appenderType.GetProperties()
			For Each propertyInfo As PropertyInfo In properties
				If propertyInfo.CanWrite Then
					propertyInfo.SetValue(clonedAppender, propertyInfo.GetValue(appender, Nothing), Nothing)
				End If
			Next
			Return clonedAppender
		End Function

		''' <summary>
		''' Parses the XML and removes the value attribute from the file child of every appender
		''' anywhere in the document, so the template appenders get no file path of their own. It
		''' then configures the default log4net repository with the result.
		''' </summary>
		Public Shared Sub InitLogger(ByVal xmlConfigFileContents As String)
			Dim xmlContent As String = xmlConfigFileContents
			Dim xmlFact As New XmlDocument()
			xmlFact.LoadXml(xmlContent)

			Dim appenderNodes As XmlNodeList = xmlFact.DocumentElement.SelectNodes("//appender")
			If appenderNodes IsNot Nothing Then
				For Each xnappender As XmlElement In appenderNodes
					Dim fileNode As XmlNode = xnappender.SelectSingleNode("file")
					If fileNode IsNot Nothing Then

						Try
							' Failures here are ignored and the node is left as it is.
							fileNode.Attributes.RemoveNamedItem("value")
						Catch
						End Try
					End If
				Next
			End If

			' Set before configuring so layouts in the XML can refer to the current Windows user
			' name as a global property.
			GlobalContext.Properties("WindowsUser") = Environment.UserName
			log4net.Config.XmlConfigurator.Configure(xmlFact.DocumentElement)
		End Sub

	End Class

	''' <summary>
	''' Each entry reads user prefix, tab, calling assembly with version, tab, then the message.
	''' </summary>
	Public Class LoggerEx
		Inherits Logger

		''' <summary>
		''' User prefix built once per instance in Init, for example Benutzer=42.
		''' </summary>
		Private _LogFormat As String

		Private Shared _logFormat2 As String = "{0}\t{1}\t{{0}}".Replace("\t", vbTab)

		Public Sub New(ByVal logfile As String)
			MyBase.New(logfile)
			Init()
		End Sub

		Public Sub New(ByVal logfile As String, ByVal loggerKey As String)
			MyBase.New(logfile, loggerKey)
			Init()
		End Sub

		''' <summary>
		''' The user number comes from the runtime singleton. If reading it throws, the prefix holds
		''' the exception message instead, so construction does not fail on it.
		''' </summary>
		Private Sub Init()
			Dim sUserId As String
			Try
				sUserId = galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer.ToString()
			Catch ex As Exception
				sUserId = String.Format("<unbekannt - {0}>", ex.Message)
			End Try

			_LogFormat = String.Format("Benutzer={0}".Replace("\t", vbTab), sUserId)
		End Sub

		''' <summary>
		''' Caches the assembly segment under the assembly's simple name, so version info is read
		''' from disk once per assembly.
		''' </summary>
		Private Shared _AssemblyPatterns As New Dictionary(Of String, String)

		Private Shared Function GetAssemblyPattern(assembly As Assembly) As String
			Try
				Dim pattern As String = String.Empty
				Dim assemblyName As String = assembly.GetName().Name
				If Not _AssemblyPatterns.TryGetValue(assemblyName, pattern) Then
					Dim fileVersion = FileVersionInfo.GetVersionInfo(assembly.Location)
					pattern = String.Format("({0} - Version {1})", assemblyName, fileVersion.FileVersion)
					_AssemblyPatterns.Add(assemblyName, pattern)
				End If
				Return pattern
			Catch
				' Any failure gives an empty segment that is not cached, so the next call tries
				' again.
				Return String.Empty
			End Try
		End Function

		Public Overrides Sub LogError(ByVal format As String, ByVal ParamArray args() As Object)
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
				' GetCallingAssembly reports the assembly of the code that called this method;
				' calls routed through a wrapper inside this library report this library.
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)
				' The caller's format is expanded first, and the result enters the prefixed format
				' only as an argument, so braces in the finished message are not read as
				' placeholders again.
				_logger.ErrorFormat(logFormat, String.Format(format, args))
			End If
		End Sub

		Public Overrides Sub LogError(ByVal ex As System.Exception, ByVal message As String)
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)

				' Unlike the base class, a Nothing exception with an empty message writes nothing.
				If ex Is Nothing Then
					If Not String.IsNullOrEmpty(message) Then
						' OneWay message Ausgabe ohne Exception
						_logger.ErrorFormat(logFormat, message)
					End If
				Else
					' The exception is written into the text rather than handed to log4net.
					' ToString supplies type, message and stack trace, and the failing method's
					' name is added when TargetSite is known, e.g. Save failed: Target=Write,
					' Message=System.IO.IOException: ...
					If ex.TargetSite Is Nothing Then
						_logger.ErrorFormat(logFormat, String.Format("{0}: Message={1}", message, ex.ToString()))
					Else
						_logger.ErrorFormat(logFormat, String.Format("{0}: Target={1}, Message={2}", message, ex.TargetSite.Name, ex.ToString()))
					End If
				End If
			End If
		End Sub

		Public Overrides Sub LogError(ByVal ex As System.Exception)
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled AndAlso ex IsNot Nothing Then
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)
				If ex.TargetSite Is Nothing Then
					_logger.ErrorFormat(logFormat, ex.ToString())
				Else
					_logger.ErrorFormat(logFormat, String.Format("Target={0}, Message={1}", ex.TargetSite.Name, ex.ToString()))
				End If
			End If
		End Sub

		Public Overrides Sub LogError(ByVal message As String)
			If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)
				_logger.ErrorFormat(logFormat, message)

			End If
		End Sub

		''' <summary>
		''' The info and warning overrides build the same prefix; only the level check and the
		''' log4net call differ.
		''' </summary>
		Public Overrides Sub LogInfo(ByVal message As String)
			If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)
				_logger.InfoFormat(logFormat, message)
			End If
		End Sub

		Public Overrides Sub LogInfo(ByVal format As String, ByVal ParamArray args() As Object)
			If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)
				_logger.InfoFormat(logFormat, String.Format(format, args))
			End If
		End Sub

		Public Overrides Sub LogWarning(ByVal message As String)
			If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)
				_logger.WarnFormat(logFormat, message)
			End If
		End Sub

		Public Overrides Sub LogWarning(ByVal format As String, ByVal ParamArray args() As Object)
			If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
				Dim assemblyPattern As String = GetAssemblyPattern(Assembly.GetCallingAssembly())
				Dim logFormat As String = String.Format(_logFormat2, _LogFormat, assemblyPattern)
				_logger.WarnFormat(logFormat, String.Format(format, args))
			End If
		End Sub
	End Class

End Namespace
