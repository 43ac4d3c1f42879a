''' <summary>
''' Holds a single value of type T whose reads and writes each take a private lock, so no thread
''' sees a half-written value.
''' </summary>
Friend Class SyncValue(Of T)
    Private _Lock As New Object

    Private _Value As T
    Public Property Value() As T
        Get
            SyncLock _Lock
                Return _Value
            End SyncLock
        End Get
        Set(ByVal value As T)
            SyncLock _Lock
                _Value = value
            End SyncLock
        End Set
    End Property

End Class
