' Provides a dialog in which four radio-button groups assemble a marker string of the form "<@…>"
' in lblEndung, which the OK button inserts into a caller-supplied RichTextBox. The groups are
' gathered into arrays on Load, and each CheckedChanged handler rewrites only its own part of the
' label text: OptPlatz and OptGK set the prefix before the last three characters, OptFall sets the
' third character from the end, and OptAP sets the closing two. Closing the form by any route
' raises Unloading.
Namespace textauswahl.ui
Public Class frmEndungPlatz

    Public Event Unloading(ByVal sender As Object, ByVal e As System.EventArgs)
    Private oXPTrace As common.xptrace.XPTrace
    Private sAufrufer As String = String.Empty
    ''' <summary>
    ''' Chooses between the two help topics in the constructor and the object name passed by the
    ''' Info button.
    ''' </summary>
    Protected bAusWord As Boolean
    ''' <summary>
    ''' Target of the OK button; when Nothing, OK only closes the dialog.
    ''' </summary>
    Protected oRTF As RichTextBox

#Region "Arrays für RadioButtongruppen"
    Private OptAP() As galvolin.ui.XPRadioButton
    Private OptGK() As galvolin.ui.XPRadioButton
    Private OptFall() As galvolin.ui.XPRadioButton
    Private OptPlatz() As galvolin.ui.XPRadioButton
#End Region

    Private Sub frmEndungPlatz_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RaiseEvent Unloading(Me, New System.EventArgs)
    End Sub

    Private Sub frmEndungPlatz_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Marks the Enter character as handled so it is not processed any further.
        If e.KeyChar = ControlChars.Cr Then e.Handled = True
    End Sub

    Public Sub New(ByVal sHilfedatei As String, _
                   ByVal bAufrufAusWord As Boolean, _
                   ByVal RTFCtrl As RichTextBox, _
                   Optional ByVal sAufrufInstanz As String = Nothing)

        InitializeComponent() '' This call is required for the designer.
        ' Without an instance name, sAufrufer keeps String.Empty, which is what the trace call
        ' then records.
        If Not sAufrufInstanz Is Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        oXPTrace = New common.xptrace.XPTrace(Me.Name, common.contracts.XPtraceAssemblyDebug.MAX)
        If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.SPRACHFRAMEWORK_TA) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        bAusWord = bAufrufAusWord
        oRTF = RTFCtrl

        With RaHelpProvider1
            .HelpNamespace = sHilfedatei
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            ' The help topic id depends only on whether the dialog was called from Word.
            .SetHelpString(Me, CStr(IIf(bAufrufAusWord, "1823", "340")))
            .SetShowHelp(Me, True)
        End With

        ' Keeps the dialog above other windows.
        Me.TopMost = True
    End Sub

    Private Sub frmEndungPlatz_Load(ByVal sender As Object, _
               ByVal e As System.EventArgs) Handles MyBase.Load

        ' Array order fixes the index each handler gets from Array.IndexOf. Until these arrays
        ' exist, the handlers ignore CheckedChanged events.
        OptAP = {OptAP0, OptAP1}
        OptFall = {OptFall0, OptFall1, OptFall2, OptFall3}
        OptGK = {OptGK0, OptGK1}
        OptPlatz = {OptPlatz0, OptPlatz1, OptPlatz2, OptPlatz3}

    End Sub

    Private Sub OptAP_CheckedChanged(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles OptAP0.CheckedChanged, OptAP1.CheckedChanged
        Dim idx As Integer

        If Not OptAP Is Nothing Then
            idx = Array.IndexOf(OptAP, sender)
            Select Case idx
                Case 0
                    ' Replaces the last two characters, for example "<@A1P>" becomes "<@A1A>".
                    ' Text shorter than two characters would make Len minus 2 negative.
                    lblEndung.Text = Strings.Left(lblEndung.Text, Len(lblEndung.Text) - 2) & "A>"
                Case 1
                    lblEndung.Text = Strings.Left(lblEndung.Text, Len(lblEndung.Text) - 2) & "P>"
            End Select
        End If
    End Sub

    Private Sub OptGK_CheckedChanged(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles OptGK0.CheckedChanged, OptGK1.CheckedChanged
        Dim idx As Integer

        If Not OptGK Is Nothing Then
            idx = Array.IndexOf(OptGK, sender)
            Select Case idx
                Case 0
                    ' The prefix also depends on the OptPlatz choice: OptPlatz0 gives "A" or "a",
                    ' and every other OptPlatz choice gives "PP" or "pp".
                    If OptPlatz0.Checked = True Then
                        lblEndung.Text = "<@A" & Strings.Right(lblEndung.Text, 3)
                    Else
                        lblEndung.Text = "<@PP" & Strings.Right(lblEndung.Text, 3)
                    End If
                Case 1
                    If OptPlatz0.Checked = True Then
                        lblEndung.Text = "<@a" & Strings.Right(lblEndung.Text, 3)
                    Else
                        lblEndung.Text = "<@pp" & Strings.Right(lblEndung.Text, 3)
                    End If
            End Select
        End If
    End Sub

    Private Sub OptFall_CheckedChanged(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles OptFall0.CheckedChanged, _
                OptFall1.CheckedChanged, OptFall2.CheckedChanged, OptFall3.CheckedChanged
        Dim idx As Integer

        If Not OptFall Is Nothing Then
            idx = Array.IndexOf(OptFall, sender)
            ' Only the third character from the end changes, and it becomes the index plus one.
            ' For example, with "<@A1A>" and OptFall2 selected, Left keeps "<@A", "3" is added,
            ' then "A>", giving "<@A3A>".
            lblEndung.Text = Strings.Left(lblEndung.Text, Len(lblEndung.Text) - 3) & (idx + 1).ToString & Strings.Right(lblEndung.Text, 2)
        End If
    End Sub

    Private Sub OptPlatz_CheckedChanged(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles OptPlatz0.CheckedChanged, _
                OptPlatz1.CheckedChanged, OptPlatz2.CheckedChanged, _
                OptPlatz3.CheckedChanged
        Dim idx As Integer

        If Not OptPlatz Is Nothing Then
            idx = Array.IndexOf(OptPlatz, sender)
            ' The first two choices show XpFrame4, and their prefix case follows OptGK0 in the
            ' same way as in OptGK_CheckedChanged. The last two choices hide XpFrame4 and use a
            ' fixed "S" or "P" whatever OptGK holds.
            Select Case idx
                Case 0
                    XpFrame4.Visible = True
                    If OptGK0.Checked = True Then
                        lblEndung.Text = "<@A" & Strings.Right(lblEndung.Text, 3)
                    Else
                        lblEndung.Text = "<@a" & Strings.Right(lblEndung.Text, 3)
                    End If
                Case 1
                    XpFrame4.Visible = True
                    If OptGK0.Checked = True Then
                        ' For example, "<@A3A>" with OptGK0 checked becomes "<@PP" plus "3A>",
                        ' giving "<@PP3A>".
                        lblEndung.Text = "<@PP" & Strings.Right(lblEndung.Text, 3)
                    Else
                        lblEndung.Text = "<@pp" & Strings.Right(lblEndung.Text, 3)
                    End If
                Case 2
                    XpFrame4.Visible = False
                    lblEndung.Text = "<@S" & Strings.Right(lblEndung.Text, 3)
                Case 3
                    XpFrame4.Visible = False
                    lblEndung.Text = "<@P" & Strings.Right(lblEndung.Text, 3)
            End Select
        End If
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If Not oRTF Is Nothing Then
            ' Replaces the current selection in the RichTextBox, or inserts at the caret if
            ' nothing is selected. Setting SelectionLength to 0 afterwards leaves no text
            ' selected.
            oRTF.SelectedText = lblEndung.Text
            oRTF.SelectionLength = 0
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Does nothing unless Helper.HauptmenueGestartet() returns True. Otherwise it builds a
        ' Ctrl+Alt+F1 key event and passes it to RA_Keys, along with an object name that depends
        ' on bAusWord.
        If Helper.HauptmenueGestartet() Then
            Dim keys As New galvolin.common.ramain.RAclsRAKeys
            Dim sObjName As String
            If bAusWord Then
                sObjName = "32word"
            Else
                sObjName = "Writer"
            End If
            keys.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.F1 Or System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt), sObjName)
        End If
    End Sub

End Class
End Namespace
