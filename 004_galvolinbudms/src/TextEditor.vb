' Shows a modal dialog for editing a short note text. The caller sets Content, SelectionStart and
' SelectionLength before showing it. The dialog puts these into the Notiz box on load, and it
' copies them back only when the user confirms with OK. The window's position, size and state are
' kept in a per-user registry value between sessions. Enter and Escape style keys are routed to
' the same OK and Cancel paths as the buttons.
Option Strict Off
Option Explicit On

Imports galvolin.common.ramain

Partial Friend Class TextEditor

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Input and output of the dialog; after a Cancel these keep the values the caller passed in.
    ''' </summary>
    Public Property Content() As String
    Public Property SelectionStart As Integer
    Public Property SelectionLength As Integer

    Private _RAclsRAKeys As RAclsRAKeys = New RAclsRAKeys

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Dim oReg As RAclsRegistry = New RAclsRegistry
        Dim pvarBuf As String = ""
        oReg.Company = "SELVOLIO"
        oReg.ProductName = "SELVOLIO"

        oReg.QueryUserInformationString("DMS", "KurzbriefNotiz2", pvarBuf)
        Dim bDefRect As Boolean
        ' The stored value has the form Left,Top,Width,Height,State as written in OnClosing. An
        ' empty value still splits into one empty element, so only Left is assigned.
        Dim PosSize() As String = pvarBuf.Split(","c)
        If PosSize.GetUpperBound(0) >= 0 Then
            Me.Left = PosSize(0).RAToInteger(0)
        Else
            ' If either Left or Top is missing, the form is centered instead. For example, "100"
            ' is centered, while "100,50" is placed at 100/50 and keeps its designer size.
            bDefRect = True
        End If
        If PosSize.GetUpperBound(0) >= 1 Then
            Me.Top = PosSize(1).RAToInteger(0)
        Else
            bDefRect = True
        End If
        If PosSize.GetUpperBound(0) >= 2 Then
            Me.Width = PosSize(2).RAToInteger(0)
        End If
        If PosSize.GetUpperBound(0) >= 3 Then
            Me.Height = PosSize(3).RAToInteger(0)
        End If
        If PosSize.GetUpperBound(0) >= 4 Then
            ' The integer round-trips the FormWindowState that OnClosing stored with CInt.
            Me.WindowState = CType(PosSize(4).RAToInteger(0), System.Windows.Forms.FormWindowState)
        End If

        If bDefRect Then
            RARuntime.Instance.RACenterForm(Me, True)
        End If

        If Me.Notiz.CanFocus Then
            Me.Notiz.Focus()
        End If

        ' The selection is set after the text, because assigning Text replaces the content the
        ' selection refers to.
        Me.Notiz.Text = Content
        Me.Notiz.SelectionStart = SelectionStart
        Me.Notiz.SelectionLength = SelectionLength
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        With New RAclsRegistry With {.Company = "SELVOLIO", .ProductName = "SELVOLIO"}
            ' Runs on every close, including Cancel, so the last window placement is always saved.
            .WriteUserInformationString("DMS", "KurzbriefNotiz2", String.Join(",", {Me.Left.ToString, Me.Top.ToString, Me.Width.ToString, Me.Height.ToString, CInt(Me.WindowState).ToString}))
        End With
        MyBase.OnClosing(e)
    End Sub
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' RA_Keys turns the key event into a dialog result. Ok and Cancel are marked handled but
        ' act only if the matching button is enabled, so keys cannot bypass a disabled button.
        Select Case _RAclsRAKeys.RA_Keys(False, e)
            Case MsgBoxResult.Ok
                e.Handled = True
                If Me.XpsAbschluss1.ButtonOKEnabled Then
                    Me.ButtonOKClick()
                End If
            Case MsgBoxResult.Cancel
                e.Handled = True
                If Me.XpsAbschluss1.ButtonCancelEnabled Then
                    Me.ButtonAbbruchClick()
                End If
        End Select
        ' The base handler is still called even when the key was handled above.
        MyBase.OnKeyDown(e)
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.ButtonAbbruchClick()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.ButtonOKClick()
    End Sub
    Private Sub ButtonAbbruchClick()
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
    Private Sub ButtonOKClick()
        ' The edited text and selection are copied back before Close, so the caller can read them
        ' after ShowDialog returns OK.
        Content = Notiz.Text
        SelectionStart = Notiz.SelectionStart
        SelectionLength = Notiz.SelectionLength
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub
End Class
