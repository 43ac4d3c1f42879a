' Shows a wait dialog on a separate STA thread and lets the creating thread close it. Start passes
' this object to the thread, which places it in the form's Tag so the form's timer can read
' Caption and ask, through ShouldClose, whether to close. Interrupt sets the Cancel flag that
' handler reports, then blocks until the dialog closes.
Imports galvolin.ewf.common

Friend Class WaitThread
    Private m_Thread As System.Threading.Thread
    Private Cancel As Boolean
    Public Caption As New SyncValue(Of String)

    Sub New(ByVal caption As String)
        Me.m_Thread = New System.Threading.Thread(AddressOf ThreadProc)
        ' Must happen before Start, since the apartment state cannot be changed once the thread
        ' runs.
        Me.m_Thread.TrySetApartmentState(System.Threading.ApartmentState.STA)
        Me.Caption.Value = caption
    End Sub

    Public Sub ThreadProc(ByVal Data As Object)
        Try
            System.Windows.Forms.Application.EnableVisualStyles()
            Using frmWait As New frmWait
                ' Data is this WaitThread, so the form can cast its Tag back and read Caption on
                ' each tick.
                frmWait.Tag = Data
                AddHandler frmWait.ShouldClose, AddressOf ShouldCancelEventHandler
                frmWait.ShowDialog()
                RemoveHandler frmWait.ShouldClose, AddressOf ShouldCancelEventHandler
            End Using
        Catch
        End Try
    End Sub

    Private Sub ShouldCancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Runs on the dialog thread at each timer tick.
        e.Cancel = Me.Cancel
    End Sub

    Public Sub Start()
        Me.m_Thread.Start(Me)
    End Sub

    Public Sub Interrupt()
        Try
            If Not (Me.m_Thread Is Nothing) AndAlso Me.m_Thread.IsAlive Then
                galvolin.common.ramain.RARuntime.Instance.RABSleep(80)

                Me.Cancel = True
                ' Waits until the form's next tick reads Cancel as True and the dialog closes.
                Me.m_Thread.Join()
                ' Clearing the thread makes any later Interrupt call do nothing.
                Me.m_Thread = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
