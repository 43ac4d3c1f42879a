' A progress dialog that shows a wait cursor while open and has a button that aborts a running
' worker thread supplied by the caller.
Namespace textauswahl.ui
Friend Class frmFortschritt
    Private myWorker As Threading.Thread
    ''' <summary>
    ''' If the caller never sets this, the button does nothing.
    ''' </summary>
    Public Property WorkerThread() As Threading.Thread
        Get
            Return myWorker
        End Get
        Set(value As Threading.Thread)
            myWorker = value
        End Set
    End Property
    Private Sub frmFortschritt_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        XpButton1.Focus()
    End Sub
    Private Sub frmFortschritt_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Restores the cursor set on Load.
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub frmFortschritt_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.Cursor = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' The button aborts only a set, still-running thread; this handler does not close the dialog.
    ''' </summary>
    Private Sub XpButton1_Click(sender As Object, e As System.EventArgs) Handles XpButton1.Click
        If myWorker IsNot Nothing AndAlso myWorker.IsAlive Then
            Try
                myWorker.Abort()
            Catch

            End Try
        End If
    End Sub
End Class
End Namespace
