' Starts a process from a thread in the single-threaded COM apartment instead of from the caller's
' thread. Start hands the process to a pooled worker. Each worker owns a background thread with
' STA requested, which waits on an event, starts the process, stores the result and signals back.
' Workers are kept on a shared stack under a lock and reused. A new worker and thread are created
' only when the stack is empty, so the number of threads grows to the highest number of concurrent
' starts.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Threading
Imports galvolin.common.contracts
Imports galvolin.common.xptrace

Public Class STAProcess
    Inherits System.Diagnostics.Process

    ''' <summary>
    ''' Declared with the same name, so it hides the base Process.Start when called through an
    ''' STAProcess reference.
    ''' </summary>
    Public Function Start() As Boolean
        Return STAThreadProcessStarter.StartProcess(Me)
    End Function

    Private Class STAThreadProcessStarter

        Private _ProcessStarterSTAThread As Thread
        Private _Converted As New AutoResetEvent(False)
        Private _HasNewFile2Convert As New AutoResetEvent(False)
        Private _Process As Process = Nothing
        Private _Result As Boolean

        Public Sub New()
            _ProcessStarterSTAThread = New Thread(AddressOf _StartProcessThreadProc)
            _ProcessStarterSTAThread.Name = Me.GetType.ToString
            _ProcessStarterSTAThread.IsBackground = True
            ' The apartment must be requested before the thread starts; the Boolean result of
            ' TrySetApartmentState is not checked.
            _ProcessStarterSTAThread.TrySetApartmentState(ApartmentState.STA)
            _ProcessStarterSTAThread.Start()
        End Sub

        Private Sub _StartProcessThreadProc(state As Object)
            ' The loop never ends; the thread is a background thread, so it does not keep the
            ' application from exiting.
            While (True)

                '--- Auf neue Files warten
                _HasNewFile2Convert.WaitOne()

                If _Process IsNot Nothing Then
                    ' Runs on the STA thread; the result is kept in a field for the waiting caller
                    ' to read.
                    _Result = _Process.Start
                    Trace.clsDebug.Trace(XPtraceSysDebug.jCode, "_StartProcessThreadProc", $"{_Result} {{{_Process.StartInfo.FileName}}}")
                End If
                _Converted.Set()
            End While
        End Sub

        ''' <summary>
        ''' Blocks the caller until the worker thread signals. Each instance serves only one caller
        ''' at a time because it is popped from the stack before use.
        ''' </summary>
        Public Function InstanceStartProcess(ByVal p As Process) As Boolean
            _Process = p
            '--- Neue Datei übergeben 
            _HasNewFile2Convert.Set()
            '--- Auf konvertierung warten
            _Converted.WaitOne()
            Trace.clsDebug.Trace(XPtraceSysDebug.jCode, "StartProcess", $"{_Result} {{{p.StartInfo.FileName}}}")
            Return _Result
        End Function

        Private Shared _StarterStack As New Stack(Of STAThreadProcessStarter)
        Public Shared Function StartProcess(ByVal p As Process) As Boolean
            Dim processStarter As STAThreadProcessStarter = Nothing

            '--- Convert Stack SyncLock
            SyncLock CType(_StarterStack, ICollection).SyncRoot
                ' Reuses an idle worker if one exists, otherwise creates a new worker, which also
                ' starts a new thread.
                If _StarterStack.Any Then
                    Trace.clsDebug.Trace("StartProcess", "STAThreadProcessStarter pop from stack")
                    processStarter = _StarterStack.Pop
                Else
                    Trace.clsDebug.Trace("StartProcess", "STAThreadProcessStarter create new")
                    processStarter = New STAThreadProcessStarter
                End If
            End SyncLock

            Dim result As Boolean
            Try
                ' The worker is pushed back in Finally, so it returns to the pool even if this
                ' call throws.
                result = processStarter.InstanceStartProcess(p)
            Finally
                '--- Convert Stack SyncLock
                SyncLock CType(_StarterStack, ICollection).SyncRoot

                    '--- processStarter into Stack
                    _StarterStack.Push(processStarter)

                End SyncLock

            End Try
            Return result
        End Function

    End Class

End Class
