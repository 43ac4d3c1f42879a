' Deletes a file on disposal. The constructor only stores the data source and the path, and
' Dispose removes the file through the data source's IoFile, so a Using block deletes it when the
' block ends.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.FileSystem

Namespace Data
    Friend Class FileDeleter
        Implements IDisposable

        Private _dataSource As DMSDocumentDataSourceBase
        Private _fileToDelete As String

        Public Sub New(dataSource As DMSDocumentDataSourceBase, fileToDelete As String)
            _dataSource = dataSource
            _fileToDelete = fileToDelete
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _dataSource.IoFile.Delete(_fileToDelete)
        End Sub
    End Class
End Namespace
