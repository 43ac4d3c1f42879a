' Runs queued actions one at a time on a single background worker, or directly on the caller when
' InvokeAsync is False, its default. Enqueue and the worker share the queue under its SyncRoot
' lock and signal through an auto-reset event.
Imports System.Threading

Namespace General
    Public Class CQueuedActionsThread
        Public Property InvokeAsync As Boolean

        Public Sub New()
            ' The worker starts at construction and never ends. As a background thread, it doesn't
            ' keep the process alive.
            _worker = New Thread(New ParameterizedThreadStart(AddressOf _WorkerProc))
            _worker.IsBackground = True
            _worker.TrySetApartmentState(ApartmentState.MTA)
            _worker.Start()
        End Sub

        Private _worker As Thread
        Private _Actions As New Queue(Of Action)
        Private _HasData As New AutoResetEvent(False)
        Private _WorkerProcIsWaiting As New ManualResetEvent(False)

        Public Sub Enqueue(action As Action)
            If Me.InvokeAsync Then
                Dim count As Integer

                SyncLock DirectCast(_Actions, ICollection).SyncRoot
                    _Actions.Enqueue(action)
                    count = _Actions.Count
                    _HasData.Set()
                End SyncLock
            Else
                action.Invoke()
            End If
        End Sub

        Private Sub _WorkerProc(state As Object)
            Dim action As Action   ' the action(s) to be performed for this iteration
            Do
                action = Nothing

                SyncLock DirectCast(_Actions, ICollection).SyncRoot
                    If _Actions.Any() Then
                        action = _Actions.Dequeue()
                    End If
                End SyncLock

                ' The worker drains the queue before waiting again, so one Set that covers several
                ' enqueued actions loses none of them. Exceptions from an action are swallowed so
                ' the loop keeps running.
                If action IsNot Nothing Then
                    Try
                        action.Invoke()
                    Catch
                    End Try
                Else
                    ' Waits in 200 ms slices until Enqueue signals.
                    Do While Not _HasData.WaitOne(200)

                    Loop
                End If

            Loop
        End Sub
    End Class
End Namespace
