Imports System.Runtime.CompilerServices

''' <summary>Collection helpers that the follow-up list filters and the info text providers call.</summary>
Friend Module StmExtensions
    <Extension>
    Public Function ContainsEx(list As IList(Of String), value As String, comparer As IEqualityComparer(Of String)) As Boolean
        Return list IsNot Nothing AndAlso list.Contains(value, comparer)
    End Function

    <Extension>
    Public Function ToDictionary(Of TKey, TValue)(pairs As IEnumerable(Of KeyValuePair(Of TKey, TValue))) As Dictionary(Of TKey, TValue)
        Return Enumerable.ToDictionary(pairs, Function(p) p.Key, Function(p) p.Value)
    End Function
End Module
