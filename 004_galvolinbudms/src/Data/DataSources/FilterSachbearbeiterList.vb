' Search filter that accepts a document whose Sachbearbeiter appears in a given list. The list is
' copied and sorted once, so the caller's array stays untouched and BinarySearch can be used for
' each test.
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.Data.Fulltext

Namespace Data.DataSources
    Friend Class FilterSachbearbeiterList
        Implements ISearchFilter(Of DMSDocumentFields)

        Private _sbFilter() As String

        Public Sub New(ByVal sbFilter() As String)
            _sbFilter = DirectCast(sbFilter.Clone(), String())
            Array.Sort(_sbFilter)
        End Sub
        Public Function Compare(data As DMSDocumentFields) As Boolean Implements ISearchFilter(Of DMSDocumentFields).Compare
            Return Array.BinarySearch(Of String)(_sbFilter, data.Sachbearbeiter) >= 0
        End Function
    End Class
End Namespace
