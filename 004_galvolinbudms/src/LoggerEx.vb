' Extends Logger so every message is prefixed with the current user number and with the name and
' file version of the assembly that called the logging method, separated by tabs. Init reads the
' user number once per instance into _LogFormat. Each call merges that with the cached assembly
' text through _logFormat2 into a log4net format string whose only placeholder receives the
' message. Every override repeats Logger's null and level checks, and format arguments are
' expanded with String.Format before they are handed on.
Imports System.Reflection
Imports galvolin.common.ramain

''' <summary>
''' GIC4 logging abstraction.
''' </summary>
Public Class LoggerEx
	Inherits Logger

#Region " Fields"
	Private _LogFormat As String

	Private Shared _logFormat2 As String = ("{0}\t{1}\t{{0}}").Replace("\t", vbTab)

	''' <summary>
	''' Caches the assembly text by simple assembly name so each file version is read once; the
	''' cache is shared by all instances.
	''' </summary>
	Private Shared _AssemblyPatterns As New Dictionary(Of String, String)

#End Region
#Region "Constructors"

	Public Sub New(ByVal logfile As String)
		MyBase.New(logfile)
		Init()
	End Sub

	Public Sub New(ByVal logfile As String, ByVal loggerKey As String)
		MyBase.New(logfile, loggerKey)
		Init()
	End Sub
#End Region

	Private Sub Init()
		Dim userLX As String
		Try
			userLX = RARuntime.Instance.RABenutzer.lNummer.ToString
		Catch ex As Exception
			' A failed lookup still produces a user field, carrying the exception message instead
			' of the number.
			userLX = String.Format("<unbekannt - {0}>", ex.Message)
		End Try


		Me._LogFormat = String.Format("Benutzer={0}".Replace("\t", vbTab), userLX)

	End Sub

	Private Shared Function GetAssemblyPattern(ByVal assembly As System.Reflection.Assembly) As String
		Dim strRet As String
		Try
			strRet = String.Empty
			Dim strAsmName As String = assembly.GetName.Name

			If Not _AssemblyPatterns.TryGetValue(strAsmName, strRet) Then
				' Needs the assembly's file location. Any failure returns an empty text and adds
				' nothing to the cache.
				strRet = String.Format("({0} - Version {1})", strAsmName, FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion)
				_AssemblyPatterns.Add(strAsmName, strRet)
			End If
		Catch ex As Exception
			strRet = String.Empty
		End Try

		Return strRet
	End Function

	''' <summary>
	''' Legt eine Fehlermeldung in der Log-File ab
	''' </summary>
	''' <param name="format"></param>
	''' <param name="args"></param>
	Public Overrides Sub LogError(ByVal format As String, ByVal ParamArray args() As Object)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled Then
				' GetCallingAssembly is evaluated inside this override, so it names the assembly
				' whose code called LogError.
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				' The caller's format is expanded first, so the finished text goes in as an
				' argument and its braces are not parsed again.
				Me._logger.ErrorFormat(versionText, String.Format(format, args))
			End If
		End If
	End Sub
	Public Overrides Sub LogError(ByVal ex As Exception, ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled Then
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				' Without an exception, only a non-empty message is logged. With one, the full
				' exception text follows the message, plus the failing method name when TargetSite
				' is known.
				If ex Is Nothing Then
					If Not String.IsNullOrEmpty(message) Then
						Me._logger.ErrorFormat(versionText, message)
					End If
				Else
					If ex.TargetSite Is Nothing Then
						Me._logger.ErrorFormat(versionText, String.Format("{0}: Message={1}", message, ex.ToString))
					Else
						Me._logger.ErrorFormat(versionText, String.Format("{0}: Target={1}, Message={2}", message, ex.TargetSite.Name, ex.ToString))
					End If
				End If
			End If
		End If
	End Sub
	Public Overrides Sub LogError(ByVal ex As Exception)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled AndAlso ex IsNot Nothing Then
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				If ex.TargetSite Is Nothing Then
					Me._logger.ErrorFormat(versionText, ex.ToString)
				Else
					Me._logger.ErrorFormat(versionText, String.Format("Target={0}, Message={1}", ex.TargetSite.Name, ex.ToString))
				End If
			End If
		End If
	End Sub
	Public Overrides Sub LogError(ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsErrorEnabled Then
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				Me._logger.ErrorFormat(versionText, message)
			End If
		End If
	End Sub

	Public Overrides Sub LogInfo(ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsInfoEnabled Then
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				Me._logger.InfoFormat(versionText, message)
			End If
		End If
	End Sub

	Public Overrides Sub LogInfo(ByVal format As String, ByVal ParamArray args() As Object)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsInfoEnabled Then
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				Me._logger.InfoFormat(versionText, String.Format(format, args))
			End If
		End If
	End Sub

	Public Overrides Sub LogWarning(ByVal message As String)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsWarnEnabled Then
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				Me._logger.WarnFormat(versionText, message)
			End If
		End If
	End Sub

	Public Overrides Sub LogWarning(ByVal format As String, ByVal ParamArray args() As Object)
		If Me._logger IsNot Nothing Then
			If Me._logger.IsWarnEnabled Then
				Dim versionText As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(System.Reflection.Assembly.GetCallingAssembly))
				Me._logger.WarnFormat(versionText, String.Format(format, args))
			End If
		End If

	End Sub

End Class
