' talrevik.business.documentmanager.Interfaces (no part holds it): what the DMS's jobs and import sources offer.

''' <summary>A job that can be run by name, e.g. a maintenance job of the DMS.</summary>
Public Interface IProvider
    ''' <summary>The job's key, as job lists name it.</summary>
    ReadOnly Property Name As String
    ReadOnly Property DisplayName As String
    ReadOnly Property CanExecute As Boolean
    ''' <summary>Why the job cannot run (or why its last run failed).</summary>
    ReadOnly Property WhyCannotExecute As String
    Function Execute() As Boolean
    Function GetProperty(propertyName As String) As Object
    Sub SetProperty(propertyName As String, value As Object)
End Interface

''' <summary>A data source that imports Go exports and remembers when each export file was imported.</summary>
Public Interface IGoImport
    Function GetImportedFileDate(path As String) As Date
    Sub SetImportedFileDate(path As String, importdate As Date)
End Interface

Namespace Global.System.ComponentModel
    ''' <summary>A job the user can stop, and that asks before it waits for a lock.</summary>
    Public Interface ICancelableComponent
        Event WaitingForLock As CancelEventHandler
        Property Cancel As Boolean
    End Interface
End Namespace
