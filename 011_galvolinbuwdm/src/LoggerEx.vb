' Extends Logger so that each error, info and warning entry is prefixed with the current user
' number and the calling assembly's name and file version. The constructors call Init, which
' builds the user part once per instance. Each log method then fills the shared two-level template
' _logFormat2 with that user part and a cached assembly string, and passes the finished message to
' the inner _logger's *Format call. Each method checks that _logger exists and that the matching
' level is enabled, so nothing is formatted when that level is off.
Imports System.Reflection
Imports galvolin.common.ramain
Friend Class LoggerEx : Inherits Logger
#Region "Fields"
    ''' <summary>
    ''' This is a template for a template. After the tabs are substituted, formatting it with the
    ''' user part and the assembly part gives, for example, "Benutzer=42&lt;TAB&gt;(Asm - Version
    ''' x)&lt;TAB&gt;{0}". The escaped {{0}} survives as the placeholder for the message.
    ''' </summary>
    Private Shared _logFormat2 As String = "{0}\t{1}\t{{0}}".Replace("\t", ControlChars.Tab)
    ''' <summary>
    ''' Holds the user part for this instance, for example "Benutzer=42", and is set once by Init.
    ''' </summary>
    Private _LogFormat As String
#End Region

#Region "Constructor & Destructor"
    Public Sub New(logfile As String)
        MyBase.New(logfile)
        ' Init runs after the base constructor, so _LogFormat is filled before any log method can
        ' use it.
        Init()
    End Sub
    'Use only for unittest
    Public Sub New(logfile As String, loggerKey As String)
        MyBase.New(logfile, loggerKey)
        Init()
    End Sub
#End Region


    Private Sub Init()
        Dim benutzerID As String
        ' If the user number cannot be read, the exception message is written into the prefix
        ' instead, so creating the logger still succeeds.
        Try
            benutzerID = RARuntime.Instance.RABenutzer.lNummer.ToString
        Catch ex As Exception
            benutzerID = String.Format("<unbekannt - {0}>", ex.Message)
        End Try
        _LogFormat = String.Format("Benutzer={0}".Replace("\t", ControlChars.Tab), benutzerID)
    End Sub

    ''' <summary>
    ''' This cache is filled lazily and shared by all instances, so each assembly's file version is
    ''' looked up only once per simple name.
    ''' </summary>
    Private Shared _AssemblyPatterns As New Dictionary(Of String, String)
    Private Shared Function GetAssemblyPattern(assembly As System.Reflection.Assembly) As String
        Try
            Dim pattern = String.Empty
            Dim assemblyName As String = assembly.GetName().Name
            If Not _AssemblyPatterns.TryGetValue(assemblyName, pattern) Then
                ' For an assembly named Asm, this produces "(Asm - Version x)", where x is the
                ' FileVersion of the file at assembly.Location.
                pattern = String.Format("({0} - Version {1})", assemblyName, FileVersionInfo.GetVersionInfo(assembly.Location).FileVersion)
                _AssemblyPatterns.Add(assemblyName, pattern)
            End If
            Return pattern
        Catch
            Return String.Empty
        End Try
    End Function

    Public Overrides Sub LogError(format As String, ParamArray args() As Object)
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
            ' GetCallingAssembly reports the assembly whose code invoked this method, so calls
            ' routed through TraceLogger report TraceLogger's assembly.
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            ' The message is fully formatted first and then passed as the single argument, so
            ' braces inside it are not parsed as placeholders.
            _logger.ErrorFormat(pattern, String.Format(format, args))
        End If
    End Sub

    Public Overrides Sub LogError(ex As Exception, message As String)
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            ' When there is no exception, only a non-empty message is written; if both are
            ' missing, nothing is logged.
            If ex Is Nothing Then
                If Not String.IsNullOrEmpty(message) Then
                    _logger.ErrorFormat(pattern, message)
                End If
            Else
                ' TargetSite can be Nothing, for example for an exception object that was never
                ' thrown. In that case the target name is left out.
                If ex.TargetSite Is Nothing Then
                    _logger.ErrorFormat(pattern, String.Format("{0}: Message={1}", message, ex.ToString()))
                Else
                    _logger.ErrorFormat(pattern, String.Format("{0}: Target={1}, Message={2}", message, ex.TargetSite.Name, ex.ToString()))
                End If
            End If
        End If
    End Sub

    Public Overrides Sub LogError(ex As Exception)
        ' A null exception writes nothing in this overload.
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled AndAlso ex IsNot Nothing Then
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            If ex.TargetSite Is Nothing Then
                _logger.ErrorFormat(pattern, ex.ToString())
            Else
                _logger.ErrorFormat(pattern, String.Format("Target={0}, Message={1}", ex.TargetSite.Name, ex.ToString()))
            End If
        End If
    End Sub

    Public Overrides Sub LogError(message As String)
        If _logger IsNot Nothing AndAlso _logger.IsErrorEnabled Then
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            _logger.ErrorFormat(pattern, message)
        End If
    End Sub

    Public Overrides Sub LogInfo(message As String)
        If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            _logger.InfoFormat(pattern, message)
        End If
    End Sub

    ''' <summary>
    ''' This works like the LogError overloads, but at info level; the LogWarning overloads below do
    ''' the same at warn level.
    ''' </summary>
    Public Overrides Sub LogInfo(format As String, ParamArray args() As Object)
        If _logger IsNot Nothing AndAlso _logger.IsInfoEnabled Then
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            _logger.InfoFormat(pattern, String.Format(format, args))
        End If
    End Sub

    Public Overrides Sub LogWarning(message As String)
        If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            _logger.WarnFormat(pattern, message)
        End If
    End Sub

    Public Overrides Sub LogWarning(format As String, ParamArray args() As Object)
        If _logger IsNot Nothing AndAlso _logger.IsWarnEnabled Then
            Dim pattern As String = String.Format(_logFormat2, _LogFormat, GetAssemblyPattern(Assembly.GetCallingAssembly()))
            _logger.WarnFormat(pattern, String.Format(format, args))
        End If
    End Sub
End Class
