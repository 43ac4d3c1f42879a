' Result of a bulk account read: one overall outcome plus per-account results.
Namespace Core
Public Interface IFokoCollectionIOResult

    ReadOnly Property OverallResult As OperationResult

    ReadOnly Property FokoIOResults As IEnumerable(Of FokoIOResult)

End Interface
End Namespace
