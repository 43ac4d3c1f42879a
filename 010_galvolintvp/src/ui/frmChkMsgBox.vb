' Modal prompt showing text and a check box, returning OK or Abort via DialogResult, with an info
' button and context help.
Namespace ui
Public Class frmChkMsgBox


    Public Property TextBoxText() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the control's check state directly, so callers can preset it and read it
    ''' back after the dialog.
    ''' </summary>
    Public Property CheckBox() As Boolean
        Get
            Return XpCheckButton1.Checked
        End Get
        Set(ByVal value As Boolean)
            XpCheckButton1.Checked = value
        End Set
    End Property
    Public WriteOnly Property CheckBoxText() As String
        Set(ByVal value As String)
            XpCheckButton1.Text = value
        End Set
    End Property

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Without the main menu flag set, the info button does nothing.
        If Helper.HauptmenueGestartet Then
            Dim clskeys As New galvolin.common.ramain.RAclsRAKeys
            Dim x$ = "32word"
            clskeys.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F1), x)
        End If
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        DialogResult = System.Windows.Forms.DialogResult.Abort
        ' Hiding keeps the instance alive, so callers can still read TextBoxText and CheckBox
        ' afterwards.
        Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        DialogResult = System.Windows.Forms.DialogResult.OK
        Hide()
    End Sub

    Private Sub frmChkMsgBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RaHelpProvider1.HelpNamespace = "CHKMSG"
        ' Topic-ID navigation with help enabled on the form ties its F1 help to the CHKMSG
        ' namespace.
        RaHelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
        RaHelpProvider1.SetShowHelp(Me, True)
    End Sub
End Class
End Namespace
