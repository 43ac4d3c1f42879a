' Shared base for maintenance jobs. It holds the job's name and display name, and it reads
' simulation flags from a runtime configuration entry once, at construction. Log calls go to a
' lazily created log4net logger when one exists, and always to the clsTraceNet tracer. Protocol
' messages go to a built-in EWF protocol and, when one is assigned, to the external EWFProtocol.
' The logger is created on first use from AppenderName, Level and a timestamped file path that
' stays fixed for the object's lifetime, so subclasses must set those properties before the first
' log call.
Imports galvolin.bu.dms.Data
Imports System.ComponentModel
Imports galvolin.bu.dms.Locks
Imports Selvolio.EAkte.Lucene
Imports galvolin.bu.dms.Data.DataSources.DMSDocument
Imports galvolin.bu.dms.Data.Lucene
Imports galvolin.common.ramain
Imports log4net

Namespace Data.Maintainance.General
Public Class CRAWEAkteMaintananceBase
    Implements ISupportsEWFProtocolLog

    ''' <summary>
    ''' Built-in protocol that LogToEWFProtocol writes to on every call, whether or not the
    ''' EWFProtocol property is assigned.
    ''' </summary>
    Protected Property EWFProtocolBen0 As SELVOLIO.Central.EWF.Protocol.EWFProtocol = New SELVOLIO.Central.EWF.Protocol.EWFProtocol(0, "", "E-Akte Wartung")

    ''' <summary>
    ''' Each entry carries the display name as its first value; source and state default to empty
    ''' strings.
    ''' </summary>
    Protected Sub LogToEWFProtocol(ByVal infoText As String, Optional state As String = "", Optional source As String = "")
        EWFProtocolBen0.Write(_sDisplayName, source, "", infoText, state)
        If Not (EWFProtocol Is Nothing) Then
            EWFProtocol.Write(_sDisplayName, source, "", infoText, state)
        End If

    End Sub

    Public Property EWFProtocol As SELVOLIO.Central.EWF.Protocol.EWFProtocol Implements ISupportsEWFProtocolLog.EWFProtocol

    Sub New(sName As String, sDisplayName As String)
        ' Both flags come from substring checks on one runtime configuration entry. _bRDDSimu2 is
        ' only ever set together with _bSimulation, because any value containing "RDDSimu>2" also
        ' contains "RDDSimu".
        If RARuntime.Instance.RADat(684).Contains("RDDSimu") OrElse RARuntime.Instance.RADat(684).Contains("SupportEXSimu") Then
            _bSimulation = True
            If RARuntime.Instance.RADat(684).Contains("RDDSimu>2") Then _bRDDSimu2 = True
        End If

        _sName = sName
        _sDisplayName = sDisplayName
        'wird in LogToEWF-Protokolleinträgen eingetragen
        _tracer = New clsTraceNet(sName)

    End Sub

    Protected ReadOnly Property TheName As String
        Get
            Return _sName
        End Get
    End Property

    Protected ReadOnly Property TheDisplayName As String
        Get
            Return _sDisplayName
        End Get
    End Property

    Public ReadOnly Property isSimulation As Boolean
        Get
            Return _bSimulation
        End Get
    End Property

    Public ReadOnly Property isRDDSimu2 As Boolean
        Get
            Return _bRDDSimu2
        End Get
    End Property

    Protected Property DoNotUseLogger As Boolean = False
    Private __logger As ILog = Nothing

    Protected ReadOnly Property _logger As ILog
        Get
            ' With DoNotUseLogger set, callers get Nothing and the Log methods write to the tracer
            ' alone, so no logger file is created.
            If DoNotUseLogger Then Return Nothing
            ' If creation fails, __logger stays Nothing and the next access tries again.
            If (__logger Is Nothing) Then
                initLogger(TheName)
            End If
            Return __logger
        End Get
    End Property

    Protected _tracer As clsTraceNet

    Private _sLogFile As String = String.Empty

    Protected Overridable ReadOnly Property _LogFileFullPath As String
        Get
            ' Resolved once against Tools.LogfilePath and cached, so every logger created by this
            ' object uses the same path.
            If String.IsNullOrEmpty(_sLogFile) Then
                _sLogFile = Tools.LogfilePath.CombinePath(_Logfile)
            End If
            Return _sLogFile
        End Get
    End Property

    Private _sCurrentLogFile As String = String.Empty

    Protected ReadOnly Property _Logfile As String
        Get
            If String.IsNullOrEmpty(_sCurrentLogFile) Then
                Dim dtNow As Date = Now
                ' Name plus creation time, with day, month, hour, minute and second padded to two
                ' digits and milliseconds to four. For TheName "X" at 14:07:09.042 on the 5th of
                ' March, this gives "X#05-03-<year>#14-07-09-0042.log".
                _sCurrentLogFile = String.Format("{0}#{1:00}-{2:00}-{3}#{4:00}-{5:00}-{6:00}-{7:0000}.log", TheName, dtNow.Day, dtNow.Month, dtNow.Year, dtNow.Hour, dtNow.Minute, dtNow.Second, dtNow.Millisecond)
            End If
            Return _sCurrentLogFile
        End Get
    End Property

    Private Sub initLogger(ByVal sName As String)
        Try
            ' Re-checks the field so an existing logger is never replaced; exceptions are only
            ' traced and leave the logger unset.
            If Not __logger Is Nothing Then Return
            _tracer.funcIn("creating logger: {0}", _LogFileFullPath)
            __logger = Logger.CreateLogger(_LogFileFullPath, AppenderName, Level)
            _tracer.funcIn("Created: {0}, logger: {1}", System.IO.File.Exists(_LogFileFullPath), _LogFileFullPath)
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    Protected Sub LogInfo(ByVal message As String)
        If Not _logger Is Nothing Then
            _logger.Info(message)
        End If
        _tracer.logInfo(message)
    End Sub
    Protected Sub LogInfo(ByVal format As String, ByVal ParamArray parameters() As Object)
        Dim message As String = String.Format(format, parameters)
        If Not _logger Is Nothing Then
            _logger.Info(message)
        End If
        _tracer.logInfo(message)
    End Sub
    Protected Sub LogError(ByVal message As String)
        If Not _logger Is Nothing Then
            _logger.[Error](message)
        End If
        _tracer.logErr(message)
    End Sub

    Protected Sub LogError(ByVal ex As Exception)
        If Not _logger Is Nothing Then
            _logger.[Error](ex)
        End If
        _tracer.logErr(ex)
    End Sub

    ''' <summary>
    ''' Read only when the logger is first created, so changing this or Level afterwards does not
    ''' affect an existing logger.
    ''' </summary>
    Protected Property AppenderName As String = "RollingLogAppender"

    Protected Property Level As log4net.Core.Level = log4net.Core.Level.All

    Private _bSimulation As Boolean = False

    Private _bRDDSimu2 As Boolean = False

    Private _sName As String

    Private _sDisplayName As String

End Class
End Namespace
