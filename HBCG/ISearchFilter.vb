' HBCG (no part holds it): a filter over the records a query returns.

''' <summary>Decides for each record whether it belongs to the result.</summary>
Public Interface ISearchFilter(Of T)
    Function Compare(data As T) As Boolean
End Interface
