' Reads filtered log entries and writes single entries, reporting failures through errorText and
' progress through OnProgress.
Namespace Protokoll
Public Interface IProtokollManager

    Event OnProgress(pos As Integer, max As Integer, info As String)

    Function GetProtokoll(filter As ProtokollFilter, ByRef errorText As String) As IList(Of ProtokollItem)

    Function WriteProtokoll(item As ProtokollItem, ByRef errorText As String) As Boolean

End Interface
End Namespace
