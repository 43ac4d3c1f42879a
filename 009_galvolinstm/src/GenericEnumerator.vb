''' <summary>Typed enumerator over an untyped one (the CollectionBase lists of the stm, e.g. ColAktenkennzeichen).</summary>
Public Class GenericEnumerator(Of T)
    Implements IEnumerator(Of T)

    Private ReadOnly _inner As IEnumerator

    Public Sub New(inner As IEnumerator)
        _inner = inner
    End Sub

    Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
        Get
            ' Each element is cast with DirectCast, so an element of another type throws
            ' InvalidCastException here rather than in MoveNext.
            Return DirectCast(_inner.Current, T)
        End Get
    End Property

    ''' <summary>
    ''' Serves the non-generic IEnumerator.Current and returns the element uncast.
    ''' </summary>
    Private ReadOnly Property CurrentObject As Object Implements IEnumerator.Current
        Get
            Return _inner.Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Return _inner.MoveNext()
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        _inner.Reset()
    End Sub

    ''' <summary>
    ''' Empty: the wrapped enumerator is not disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
