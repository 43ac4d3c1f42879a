' Collects callbacks to run when the process exits, in the order they were added. The shared
' constructor subscribes to the AppDomain ProcessExit event the first time the class is used, and
' ProcessExit then drains the queue.
Namespace General
Public Class OnProcessExit

    Private Shared _Actions As New Queue(Of Action)

    Shared Sub New()

        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf _OnProcessExit

    End Sub

    Private Shared Sub _OnProcessExit(ByVal sender As Object,
                ByVal e As EventArgs)
        ProcessExit()
    End Sub

    Public Shared Sub AddAction(ByVal action As Action)
        SyncLock CType(_Actions, System.Collections.ICollection).SyncRoot
            _Actions.Enqueue(action)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Gest aufgerufen, wenn der Prozess beendet wird. Per ProcessExit-Event eines AppDomain-Objektes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ProcessExit()
        Dim action As Action
        While HasActions()
            SyncLock CType(_Actions, System.Collections.ICollection).SyncRoot
                action = _Actions.Dequeue()
            End SyncLock

            Try
                ' Exceptions are swallowed so one failing action does not stop the rest. Actions
                ' added while draining also run, because the loop checks the queue again on each
                ' pass.
                action.Invoke()
            Catch
            End Try
        End While
    End Sub

    Private Shared Function HasActions() As Boolean
        SyncLock CType(_Actions, System.Collections.ICollection).SyncRoot
            Return _Actions.Any()
        End SyncLock
    End Function


End Class
End Namespace
