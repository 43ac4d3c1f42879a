Imports System.ComponentModel
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Maintainance

    ''' <summary>
    ''' A maintenance job. InitJobs builds implementations through a constructor that takes the data
    ''' source, and stores them under Name.
    ''' </summary>
    Public Interface IMaintainanceJob

        ReadOnly Property Name() As String
        ReadOnly Property DisplayName() As String
        ReadOnly Property CanExecute() As Boolean
        ReadOnly Property WhyCannotExecute() As String
        ReadOnly Property DataSource() As DMSDocumentDataSourceBase

        Function Execute() As Boolean
        Function GetProperty(ByVal propertyName As String) As Object
        Sub SetProperty(ByVal propertyName As String, ByVal value As Object)
        Property Cancel() As Boolean

        ''' <summary>
        ''' In the shown jobs, a handler that sets e.Cancel here also sets the job's Cancel.
        ''' </summary>
        Event WaitingForLock As CancelEventHandler

    End Interface

End Namespace
