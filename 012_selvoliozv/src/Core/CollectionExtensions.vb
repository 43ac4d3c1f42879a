' Extension methods that copy a sequence into any ICollection: FillFrom replaces the target's
' contents, while AddRange appends to them. Both pass both arguments through ThrowIfNull before
' the target is touched.
Imports System.Runtime.CompilerServices

Namespace Core
Public Module CollectionExtensions

    <Extension()>
    Public Sub FillFrom(Of T)(
                         ByVal toFill As ICollection(Of T),
                         ByVal source As IEnumerable(Of T)
                     )
        toFill.ThrowIfNull(NameOf(toFill))
        source.ThrowIfNull(NameOf(source))
        ' Clearing comes before the source is read, so passing the target as its own source leaves
        ' it empty.
        toFill.Clear()
        For Each item In source
            toFill.Add(item)
        Next
    End Sub

    <Extension()>
    Public Sub AddRange(Of T)(
                         ByVal toFill As ICollection(Of T),
                         ByVal source As IEnumerable(Of T)
                     )
        toFill.ThrowIfNull(NameOf(toFill))
        source.ThrowIfNull(NameOf(source))
        For Each item In source
            toFill.Add(item)
        Next
    End Sub


End Module
End Namespace
