' Search filter that accepts a document when the given Aktennummer reports itself equal to the
' document's Akte.
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.Data.Fulltext

Namespace Data.DataSources
    Friend Class FilterAkte
        Implements ISearchFilter(Of DMSDocumentFields)

        Private _akte As Aktennummer
        Public Sub New(ByVal akte As Aktennummer)
            _akte = akte
        End Sub

        Public Function Compare(data As DMSDocumentFields) As Boolean Implements ISearchFilter(Of DMSDocumentFields).Compare
            Return _akte.Equals(data.Akte)
        End Function
    End Class
End Namespace
