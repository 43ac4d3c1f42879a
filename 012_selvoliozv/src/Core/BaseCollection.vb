Namespace Core
    ''' <summary>
    ''' Eine Klasse für typsichere Collections aller Art
    ''' </summary>
    Public Class BaseCollection(Of T As ICloneable)
        Implements IEnumerable(Of T)

#Region "Mitglieder"
        ''' <summary>
        ''' Eine Liste für alle möglichen Objekte
        ''' </summary>
        Protected _collection As List(Of T)
#End Region

#Region "Konstrukoren"
        ''' <summary>
        ''' Neue Collection anlegen
        ''' </summary>
        Public Sub New()
            ' The list is created here and never replaced, so _collection is never Nothing in this
            ' class.
            _collection = New List(Of T)
        End Sub
#End Region

#Region "Befüllen"
        ''' <summary>
        ''' Die Collection leeren und mit Kopien der gegebenen Items füllen
        ''' </summary>
        ''' <param name="items">Die zu kopierenden Items</param>
        Public Overridable Sub Assign(items As BaseCollection(Of T))
            ' The target is emptied before copying, so afterwards it holds exactly the copies of
            ' items and nothing from before.
            _collection.Clear()
            For Each item As T In items
                ' Each item is stored as its own clone, so later changes to the source items do
                ' not reach this collection. Clone must return a T, otherwise DirectCast throws
                ' InvalidCastException.
                Dim copy = DirectCast(item.Clone(), T)
                _collection.Add(copy)
            Next
        End Sub

        ''' <summary>
        ''' Eine neue Collection mit Kopien aller Items erzeugen
        ''' </summary>
        ''' <returns>Die kopierte Collection</returns>
        Public Overridable Function Clone() As BaseCollection(Of T)
            ' The result is always a plain BaseCollection(Of T), even when called on a derived
            ' collection, unless the derived class overrides Clone.
            Dim result = New BaseCollection(Of T)
            For Each item As T In Me
                result.Add(DirectCast(item.Clone(), T))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Ein Item an der gegebenen Position einfügen
        ''' </summary>
        ''' <param name="item">Das einzufügende Item</param>
        ''' <param name="index">Die Position</param>
        Public Overridable Sub Insert(item As T, index As Integer)
            ' Arguments come in the order item, index, the reverse of List.Insert. An index equal
            ' to Count appends; a larger or negative index throws ArgumentOutOfRangeException.
            _collection.Insert(index, item)
        End Sub

        ''' <summary>
        ''' Ein Item anhängen
        ''' </summary>
        ''' <param name="item">Das anzuhängende Item</param>
        Public Overridable Sub Add(item As T)
            _collection.Add(item)
        End Sub

        ''' <summary>
        ''' Mehrere Items anhängen
        ''' </summary>
        ''' <param name="items">Die anzuhängenden Items</param>
        Public Overridable Sub AddRange(items As IEnumerable(Of T))
            ' Unlike Assign, the given items are added as they are, not as clones.
            _collection.AddRange(items)
        End Sub
#End Region

#Region "Indexer & Eigenschaften"
        ''' <summary>
        ''' Ein Item der Collection
        ''' </summary>
        ''' <param name="index">Der Index des Items</param>
        ''' <value>Das neue Item</value>
        Public Default Property Item(index As Integer) As T
            Get
                Return _collection(index)
            End Get
            Set(value As T)
                ' Writing at an index at or beyond Count, or into a slot that holds Nothing,
                ' changes nothing and raises no error. A negative index still throws from the
                ' list.
                If _collection.Count > index Then
                    If _collection(index) IsNot Nothing Then _collection(index) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Den index des Items zurückgeben
        ''' </summary>
        ''' <param name="item">Das Item, dessen Index zurückgegeben werden soll</param>
        ''' <returns>index des Items</returns>
        Public ReadOnly Property IndexOf(item As T) As Integer
            Get
                ' Uses the default equality of T and returns -1 when the item is absent.
                Return _collection.IndexOf(item)
            End Get
        End Property

        ''' <summary>
        ''' Die Anzahl der Elemente zurückgeben
        ''' </summary>
        ''' <returns>Anzahl der Items</returns>
        Public ReadOnly Property Count() As Integer
            Get
                Return _collection.Count
            End Get
        End Property

        ''' <summary>
        ''' Collection leer machen
        ''' </summary>
        Public Sub Clear()
            _collection.Clear()
        End Sub

        ''' <summary>
        ''' Die Liste stabil (üblicherweise dann, wenn mehrere Sortierungen vorausgegangen sind) nach
        ''' <paramref name="comparer">comparer</paramref> sortieren.
        ''' </summary>
        ''' <param name="comparer">Eine Sortiereinheit analog <see cref="List(Of T).Sort" /></param>
        Public Sub StableSort(comparer As IComparer(Of T))
            ' Stable: elements the comparer treats as equal keep their current relative order. So
            ' sorting by a secondary key first and by the primary key afterwards gives an order by
            ' both keys.
            MergeSort(_collection, comparer)
        End Sub

        ''' <summary>
        ''' Sortierung stabilisieren.
        ''' Der Mergesort-Algorithmus wird bevorzugt, da i.d.R. globale Sortierungen vorausgegangen sind. 
        ''' </summary>
        ''' <param name="list">Die zu sortierende Liste.</param>
        ''' <param name="comparer">Die Sortiereinheit analog <see cref="List(Of T).Sort">List.Sort</see></param>
        ''' <remarks>
        ''' <see cref="List(Of T).Sort">List.Sort</see> sortiert nicht stabil, deshalb wird hier Mergesort verwendet.
        ''' </remarks>
        Private Sub MergeSort(ByVal list As List(Of T), ByVal comparer As IComparer(Of T))
            ' An empty list gives high = -1 and returns at once.
            DoMergeSort(list, comparer, 0, list.Count - 1)
        End Sub

        ''' <summary>
        ''' Das Intervall von <paramref name="low"/> bis <paramref name="high"/> der Liste stabil per Mergesort sortieren.
        ''' </summary>
        ''' <param name="list">Die zu sortierende Liste.</param>
        ''' <param name="comparer">Die Sortiereinheit analog <see cref="List(Of T).Sort">List.Sort</see></param>
        ''' <param name="low">Der niedrigste Index im zu sortierenden Intervall.</param>
        ''' <param name="high">Der höchste Index im zu sortierenden Intervall.</param>
        Private Sub DoMergeSort(ByVal list As List(Of T), ByVal comparer As IComparer(Of T), ByVal low As Integer, ByVal high As Integer)
            ' Ranges of zero or one element are already sorted.
            If low >= high Then Return

            Dim wrkLenght = high - low + 1
            ' Integer division gives the left half the extra element, e.g. low 0 and high 4 give
            ' halves 0..2 and 3..4.
            Dim mediumIndex = (low + high) \ 2
            DoMergeSort(list, comparer, low, mediumIndex)
            DoMergeSort(list, comparer, mediumIndex + 1, high)

            ' Kopieren und dabei gleich sortieren...
            Dim wrkArray(list.Count - 1) As T
            Dim lowCopyIndex As Integer
            Dim highCopyIndex As Integer
            ' wrkArray(0 .. wrkLenght-1) mirrors list(low .. high), so the merge below works with
            ' offsets relative to low.
            For mergeIndex = 0 To wrkLenght - 1
                wrkArray(mergeIndex) = list(low + mergeIndex)
            Next
            lowCopyIndex = 0
            ' Offset of the first element of the right half, e.g. 3 for low 0 and high 4.
            highCopyIndex = mediumIndex - low + 1
            For mergeIndex = 0 To wrkLenght - 1
                ' The right half still has elements left.
                If highCopyIndex <= high - low Then
                    If lowCopyIndex <= mediumIndex - low Then
                        ' The right element is taken only when strictly greater; on a tie the left
                        ' element wins, which keeps the sort stable.
                        If comparer.Compare(wrkArray(lowCopyIndex), wrkArray(highCopyIndex)) > 0 Then
                            list(mergeIndex + low) = wrkArray(highCopyIndex)
                            highCopyIndex += 1
                        Else
                            list(mergeIndex + low) = wrkArray(lowCopyIndex)
                            lowCopyIndex += 1
                        End If
                    Else
                        list(mergeIndex + low) = wrkArray(highCopyIndex)
                        highCopyIndex += 1
                    End If
                Else
                    ' The right half is used up, so the rest comes from the left half.
                    list(mergeIndex + low) = wrkArray(lowCopyIndex)
                    lowCopyIndex += 1
                End If
            Next
        End Sub
#End Region

#Region "Methoden"
        ''' <summary>
        ''' Ein Item aus der Collection entfernen
        ''' </summary>
        ''' <param name="item">Das zu entfernende Item</param>
        Public Sub Remove(item As T)
            _collection.Remove(item)
        End Sub

        ''' <summary>
        ''' Das Item mit dem gegebenen Index entfernen
        ''' </summary>
        ''' <param name="index">Der index des zu löschenden Items</param>
        Public Sub RemoveAt(index As Integer)
            _collection.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Enumerator für die Collection holen
        ''' </summary>
        ''' <returns>Lister der Collection</returns>
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            ' Follows List semantics: changing the collection while enumerating throws
            ' InvalidOperationException.
            Return DirectCast(_collection.GetEnumerator(), IEnumerator(Of T))
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return DirectCast(_collection.GetEnumerator(), IEnumerator)
        End Function
#End Region
    End Class
End Namespace
