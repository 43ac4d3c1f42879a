' Wait dialog that animates a progress bar and polls for a close request. On each Timer1 tick it
' copies the caption from the WaitThread stored in Tag, advances the bar and raises ShouldClose. A
' handler that sets Cancel to True makes the form stop its timer and close itself.
Imports galvolin.ewf.common

Friend Class frmWait
    Inherits galvolin.ui.XPForm

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region

    Public Event ShouldClose As System.ComponentModel.CancelEventHandler

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' Stopping the timer first keeps further ticks from running against a closing form.
            Me.Timer1.Enabled = False
            MyBase.OnClosing(e)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Me.Text = CType(Me.Tag, WaitThread).Caption.Value

            ' The bar loops instead of showing real progress: with Minimum 0 and Maximum 100, a
            ' value of 100 becomes 101, which exceeds Maximum, so it resets to 0.
            Dim nPos As Integer = Me.ProgressBar1.Value + 1
            If nPos > Me.ProgressBar1.Maximum Then
                nPos = Me.ProgressBar1.Minimum
            End If
            Me.ProgressBar1.Value = nPos

            Dim e1 As New System.ComponentModel.CancelEventArgs
            ' Here Cancel = True means "close now", not "cancel closing".
            RaiseEvent ShouldClose(Me, e1)

            If e1.Cancel Then
                Me.Timer1.Enabled = False
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            ' Exceptions from message handling are discarded, so the dialog thread keeps running.
            MyBase.WndProc(m)
        Catch
        End Try
    End Sub

    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        Try
            MyBase.DefWndProc(m)
        Catch
        End Try
    End Sub

End Class
