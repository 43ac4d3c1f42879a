' Registers the lost-file maintenance job for MDB databases. It reuses the SQL implementation
' unchanged. The attributes name the job and list three jobs it depends on.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.FileSystem

Namespace Data.Maintainance.MDB
    <JobName("CollectAndHandleLostFiles")>
    <JobDependancy("SaveAndCompactDatabase")>
    <JobDependancy("InitDBNullFields")>
    <JobDependancy("CheckFilesInDatabase")>
    Friend Class CollectAndHandleLostFiles
        'Wir erben für die Implementierung von der SQL-Version
        Inherits galvolin.bu.dms.Data.Maintainance.SQL.CollectAndHandleLostFiles

        ''' <summary>
        ''' Hands the data source to the SQL implementation, which does all the work.
        ''' </summary>
        Public Sub New(ds As DMSDocumentDataSourceBase)
            MyBase.New(ds)
        End Sub
    End Class

End Namespace
