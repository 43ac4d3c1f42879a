' Text box for entering file numbers. Once created it sets a 3-pixel left margin, and it selects
' all of its text when it gets focus. It turns the numeric keypad's decimal key into "/". It can
' also predict the text a keystroke would produce, mapping "," and "." to "/" in the same way.
Imports System.Runtime.InteropServices

Namespace ui
Friend Class ClsEingabe
    Inherits galvolin.ui.XPTextBox

    Private _left_padding As Integer
    Private Const EM_SETMARGINS As Integer = 211

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function SendMessage(ByVal hWnd As HandleRef, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
    End Function

    ' damit wird der text im textfeld besser angezeigt, sind 3 pixel links rand noetig
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        ' This runs after the base OnCreateControl, so the handle exists when the setter sends its
        ' message to the native edit control.
        Me.LeftPadding = 3
    End Sub

    <System.ComponentModel.Browsable(False),
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property LeftPadding() As Integer
        Get
            Return _left_padding
        End Get
        Set(ByVal value As Integer)
            _left_padding = value
            ' The value is stored and then sent at once to the native control through
            ' EM_SETMARGINS. Reading Me.Handle creates the handle first if it does not exist yet.
            SendMessage(New HandleRef(Me, Me.Handle), EM_SETMARGINS, 3, _left_padding)
        End Set
    End Property

    Protected Overrides Sub OnGotFocus(e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' Selecting everything on focus lets the next number typed replace the previous one.
        MyBase.SelectAll()
    End Sub

    Friend Sub SetFocus()
        If Me.CanFocus Then
            Me.Focus()
        End If
    End Sub

    Friend Function PrecalcText(ByRef KeyAscii As Char) As String

        ' Returns the text as it would read if the key replaced the current selection, without
        ' changing the box. For example, Text "12345" with SelectionStart 2, SelectionLength 1 and
        ' the key "." gives "12/45".
        If KeyAscii = "," Or KeyAscii = "." Then
            PrecalcText = Me.Text.Substring(0, Me.SelectionStart) & "/" & Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)
        Else
            PrecalcText = Me.Text.Substring(0, Me.SelectionStart) & KeyAscii & Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)
        End If

    End Function

    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        ' Ignores proposedSize and always returns the measured size of a fixed sample string in
        ' the current font.
        Return TextRenderer.MeasureText("99999/W9-99", Me.Font)
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Only the keypad decimal key with no modifiers is replaced. The keystroke is suppressed
        ' and "/" is queued through SendKeys, where it arrives as a separate keypress.
        If e.Modifiers = Nothing AndAlso e.KeyData = Keys.Decimal Then
            e.SuppressKeyPress = True
            e.Handled = True
            System.Windows.Forms.SendKeys.Send("/")
            Return
        End If
        MyBase.OnKeyDown(e)
    End Sub

End Class
End Namespace
