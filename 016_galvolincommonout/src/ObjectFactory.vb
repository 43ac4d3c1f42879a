''' <summary>
''' Keeps a stack of reusable T instances: Get pops one or builds a new T when the stack is empty,
''' and Push returns an instance for reuse. Once the stack holds maxUnusedInstances items (10 by
''' default), further pushed instances are disposed if they implement IDisposable; Nothing is
''' ignored.
''' </summary>
Public Class ObjectFactory(Of T As New)
    Inherits Stack(Of T)

    Private _maxUnusedInstances As Integer
    Private _lock As New Object()

    Public Sub New(ByVal maxUnusedInstances As Integer)
        MyBase.New(maxUnusedInstances)
        _maxUnusedInstances = maxUnusedInstances
    End Sub

    Public Sub New()
        Me.New(10)
    End Sub

    Public Function [Get]() As T
        If Me.Count = 0 Then
            Return New T()
        Else
            SyncLock _lock
                Return Me.Pop()
            End SyncLock
        End If
    End Function

    Public Shadows Sub Push(ByRef t As T)
        If t IsNot Nothing Then
            If Me.Count < _maxUnusedInstances Then
                SyncLock _lock
                    MyBase.Push(t)
                End SyncLock
            Else
                Dim dispose As IDisposable = TryCast(t, IDisposable)
                If dispose IsNot Nothing Then
                    dispose.Dispose()
                    dispose = Nothing
                End If
            End If
        End If
    End Sub
End Class
