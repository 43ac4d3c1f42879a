' Runs an action over a sequence on the thread pool in batches of at most 64 items, blocking the
' caller until a batch is done before starting the next. EachParallel packs each item, the action
' and a per-item event into an object array, and ThreadProc unpacks it, runs the action and
' signals the event.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports System.Threading

''' <summary>
''' Extension-Methods für allgemeine IEnumerable-Aktivitäten.
''' </summary>
Friend Module IEnumerableExtensions

#Disable Warning IDE0060 ' Entfernen Sie den nicht verwendeten Parameter.
    <MTAThread()>
    Public Sub EachParallel(Of T)(list As IEnumerable(Of T), action As Action(Of T))
        list = list.ToArray

        Dim listCount = list.Count
        If listCount = 0 Then
            Return
        End If

        If listCount = 1 Then
            action.Invoke(list.First)
            Return
        End If


        ' Batches are 64 wide because WaitHandle.WaitAll accepts at most 64 handles.
        ' Convert.ToInt32 rounds rather than truncates, so the loop runs up to this value
        ' inclusive: 100 items gives 1.5625 → 2, and passes 0 and 1 cover all items.
        Dim numberOfRuns = Convert.ToInt32(listCount / 64),
            take As IEnumerable(Of T),
            [handles]() As ManualResetEvent

        For i = 0 To numberOfRuns ' bewusst <=

            ' nächste 64 Elemente
            take = list.Skip(i * 64).Take(64)
            ' An extra pass finds nothing; with 100 items, pass 2 skips 128 and stops here.
            If Not take.Any() Then
                Exit For
            End If
            ReDim [handles](take.Count - 1)

            Dim index = 0
            For Each element In take
                [handles](index) = New ManualResetEvent(False)

                ' The element order here must match the indices ThreadProc reads.
                Dim opti() As Object = {element, action, [handles](index)}

                ThreadPool.QueueUserWorkItem(AddressOf ThreadProc(Of T), opti)

                index += 1

            Next

            ' Auf die Fertigstellung warten
            WaitHandle.WaitAll([handles])

        Next

    End Sub

    ''' <summary>
    ''' The Boolean result is not used; completion is reported only through the event.
    ''' </summary>
    Private Function ThreadProc(Of T)(data As Object) As Boolean

        Dim arr() As Object = CType(data, Object())

        Dim value As T = CType(arr(0), T)
        Dim action As Action(Of T) = CType(arr(1), Action(Of T))
        Dim handle As ManualResetEvent = CType(arr(2), ManualResetEvent)

        ' Eigentliche Operation:
        action.Invoke(value)

        ' sagen, dass wir fertig sind.
        handle.Set()

        Return True

    End Function
#Enable Warning IDE0060 ' Entfernen Sie den nicht verwendeten Parameter.

End Module
