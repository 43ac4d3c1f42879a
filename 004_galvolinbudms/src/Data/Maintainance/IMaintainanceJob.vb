Imports System.ComponentModel
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Maintainance

    ''' <summary>
    ''' A maintenance job. InitJobs builds implementations through a constructor that takes the data
    ''' source, and stores them under Name.
    ''' </summary>
    Public Interface IMaintainanceJob

        Inherits Interfaces.IJob

        ReadOnly Property DataSource() As DMSDocumentDataSourceBase

        ''' <summary>
        ''' In the shown jobs, a handler that sets e.Cancel here also sets the job's Cancel.
        ''' </summary>
        Event WaitingForLock As CancelEventHandler

    End Interface

End Namespace
