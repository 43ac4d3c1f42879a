' Builds one shared Log4NetAdapter on the first read of Logger, using double-checked locking and
' tracing each step through XPTrace. If logConfig.xml exists in the log directory, that file
' configures the adapter and its RollingFileAppender is pointed at ramain.log. Otherwise the
' embedded release configuration is used, with its {#path#} placeholder replaced by the log
' directory. The directory comes from Factory.LogInfo.LogPath and is cached in _configPath.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.IO
Imports galvolin.common.logging
Imports galvolin.common.contracts
Imports galvolin.common.xptrace

''' <summary>
''' Logging-Funktionalität.
''' </summary>
Friend NotInheritable Class Logging
    ' !!ACHTUNG!! Diese Klasse nur über .NET abbilden!

#Region "Members"
    ''' <summary>
    ''' Stays Nothing until the first Logger read and is never reset afterwards.
    ''' </summary>
    Private Shared _logger As Log4NetAdapter = Nothing
    Private Shared _xpTrace As xptrace.XPTrace
    ''' <summary>
    ''' An empty value means the directory has not been looked up yet.
    ''' </summary>
    Private Shared _configPath As String = String.Empty

    Private Shared ReadOnly InitLockObject As New Object

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Singleton für Log4NET-Instanz.
    ''' </summary>
    ''' <value>The logger.</value>
    ''' <remarks>Initialisiert <see cref="Log4NetAdapter"/>.</remarks>
    Public Shared ReadOnly Property Logger As Log4NetAdapter
        Get
            ' Fast path without the lock once the adapter exists.
            If _logger IsNot Nothing Then
                Return _logger
            End If

            SyncLock (InitLockObject)
                ' Checked again because another thread may have finished initialisation while this
                ' one waited for the lock.
                If _logger IsNot Nothing Then
                    Return _logger
                End If

                _xpTrace = New xptrace.XPTrace(Logname:="RAMAIN", AssemblyDebug:=XPtraceAssemblyDebug.Global)
                If _xpTrace IsNot Nothing Then
                    If _xpTrace.RADebugFlag(XPtraceSysDebug.Params) Then
                        _xpTrace.Monitor("Logging", "Logger", "Initialisierung", "Log4NetAdapter")
                    End If
                End If

                _logger = New Log4NetAdapter(_xpTrace)

                If _xpTrace IsNot Nothing Then
                    If _xpTrace.RADebugFlag Then
                        _xpTrace.Monitor("Logging", "Logger", "Log4NetAdapter", "initialisiert")
                    End If
                End If

                Dim logConfig As String = GetLogConfigFile()

                If _xpTrace IsNot Nothing Then
                    If _xpTrace.RADebugFlag Then
                        _xpTrace.Monitor("Logging", "Logger", "GetLogConfigFile", logConfig, logConfig.Length.ToString)
                    End If
                End If

                If Not String.IsNullOrEmpty(logConfig) Then
                    _logger.ConfigurationFile = logConfig
                    SetPathForLogFile()
                Else
                    ' The path goes into XML text, so it is normalised first. For example, C:\A&B
                    ' becomes C:\A&amp;B\, which keeps the placeholder replacement a directory and
                    ' the ampersand valid XML.
                    Dim relPath As String = ConfigPath
                    If Not relPath.EndsWith("\") Then
                        relPath &= "\"
                    End If
                    If relPath.Contains("&") Then
                        relPath = relPath.Replace("&", "&amp;")
                    End If
                    _logger.ConfigurationXml = My.Resources.logConfigRelease.Replace("{#path#}", relPath)
                End If

                If _xpTrace IsNot Nothing Then
                    If _xpTrace.RADebugFlag(XPtraceSysDebug.Result) Then
                        _xpTrace.Monitor("Logging", "Logger")
                    End If
                End If
            End SyncLock


            Return _logger
        End Get
    End Property

    ''' <summary>
    ''' Ermittelt die Log-Konfigurationsdatei.
    ''' </summary>
    ''' <returns>Datei-Name.</returns>
    Private Shared Function GetLogConfigFile() As String

        ' Only a file named logConfig.xml directly in the log directory is considered. If it is
        ' missing, the result is empty, and the caller falls back to the embedded configuration.
        Dim logConfig As String = Path.Combine(Logging.ConfigPath, "logConfig.xml")

        If File.Exists(logConfig) Then
            Return logConfig
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Ermittelt und initialisiert Pfad für Consolidation.log und ConsolidationNet.log bzw. Konfigurations- und Log-Dateien. 
    ''' </summary>
    ''' <value>The config path.</value>
    ''' <returns>Pfad.</returns>
    Private Shared ReadOnly Property ConfigPath As String
        Get
            ' An empty result from GetLogBaseDir is not cached, so it is looked up again on the
            ' next read.
            If String.IsNullOrEmpty(_configPath) Then
                _configPath = GetLogBaseDir()
            End If

            Return _configPath
        End Get
    End Property


    Private Shared Sub SetPathForLogFile()
        ' Called only on the external-file branch; it sets the file path of the appender named
        ' RollingFileAppender to ramain.log in the log directory.
        _logger.SetFilePathForFileAppender("RollingFileAppender", Path.Combine(ConfigPath, "ramain.log"))
    End Sub


#End Region

#Region "Methods"
    ''' <summary>
    ''' Liefert Pfad für Log-Dateien.
    ''' </summary>
    ''' <returns>Pfad.</returns>
    Private Shared Function GetLogBaseDir() As String
        ' The same directory serves both for looking up logConfig.xml and for writing log files.
        Return Factory.LogInfo.LogPath
    End Function

#End Region

End Class
