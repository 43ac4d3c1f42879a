' Search filter that accepts a document when the data source's DMS mode evaluation for it shares
' at least one flag with the requested modes. For example, requesting A Or B accepts a document
' evaluated as B.
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.Data.Fulltext

Namespace Data.DataSources
    ''' <summary>
    ''' Filter für digitale Dokumente nach DMS-Modus, für Dokumente.
    ''' </summary>
    Friend Class DMSModesFilter
        Implements ISearchFilter(Of DMSDocumentFields)

        Private _modes As DMSModes
        Private _dataSource As DMSDocumentDataSourceBase
        Public Sub New(dataSource As DMSDocumentDataSourceBase, modes As DMSModes)
            _modes = modes
            _dataSource = dataSource
        End Sub

        Public Function Compare(data As DMSDocumentFields) As Boolean Implements ISearchFilter(Of DMSDocumentFields).Compare
            Return (_dataSource.IsOfDMSModes(_modes, data) And _modes) > 0
        End Function
    End Class
End Namespace
