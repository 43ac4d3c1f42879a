Imports System.ComponentModel
Imports galvolin.bu.dms.Data.DataSources

Namespace Interfaces

    ''' <summary>A job that reports progress and how many steps it has.</summary>
    Public Interface IProgressEx
        Event Progress As ProgressEventHandler
        ReadOnly Property ProgressCount As Integer
    End Interface

    ''' <summary>A maintenance job as CheckIndexes implements it.</summary>
    Public Interface IMaintainanceJob
        Inherits IMaintainanceJobBase, ILongRunningJob
        Event WaitingForLock As CancelEventHandler
    End Interface

    Public Interface IMaintainanceJobBase
        ReadOnly Property Name As String
        ReadOnly Property DisplayName As String
        ReadOnly Property CanExecute As Boolean
        ReadOnly Property WhyCannotExecute As String
        Function Execute() As Boolean
    End Interface

    Public Interface IMaintainanceJobProperties
        Function GetProperty(propertyName As String) As Object
        Sub SetProperty(propertyName As String, value As Object)
    End Interface

    Public Interface ICancelable
        Property Cancel As Boolean
    End Interface

    ''' <summary>A job with properties that can be cancelled.</summary>
    Public Interface ILongRunningJob
        Inherits IMaintainanceJobProperties, ICancelable
    End Interface

    ''' <summary>The parts of a maintenance job that the service calls.</summary>
    Public Interface IJob
        Inherits IMaintainanceJobBase, ILongRunningJob
    End Interface

End Namespace

Namespace Data.Maintainance

    ''' <summary>A job that writes the EWF protocol it is handed.</summary>
    Public Interface ISupportsEWFProtocolLog
        WriteOnly Property EWFProtocol As SELVOLIO.Central.EWF.Protocol.EWFProtocol
    End Interface

End Namespace

Namespace Data.Maintainance.General

    ''' <summary>Progress of a general maintenance job.</summary>
    Public Interface IProgress
        Event Progress As ProgressEventHandler
    End Interface

End Namespace
