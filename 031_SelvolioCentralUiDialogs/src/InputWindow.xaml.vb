' Code-behind for the modal chiffre entry window. OK checks the entry through BeforeOKClick before
' closing, while Cancel, Escape and the link close the window without a True result.
Imports System.Windows

Partial Public Class InputWindow
    Implements IDisposable

    Public Event BeforeOKClick(chiffre As String, ByRef cancel As Boolean)
    Public Event LinkClicked(href As String)
    Private disposedValue As Boolean

    ''' <summary>
    ''' Handles both buttons; OK with an empty password is treated as Cancel.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click, btnCancel.Click
        If sender.Equals(btnOK) Then
            If Me.ChiffreBox.Password.Length = 0 Then
                sender = Me.btnCancel
            Else
                Dim cancel = False
                RaiseEvent BeforeOKClick(Me.ChiffreBox.Password, cancel)
                If cancel Then
                    ' Clearing the password fires PasswordChanged, which hides ErrorText, so the
                    ' error is shown only after clearing; the window stays open for another try.
                    Me.ChiffreBox.Password = String.Empty
                    Me.ErrorText.Visibility = Visibility.Visible
                    Me.ChiffreBox.Focus()
                    Return
                End If
            End If
        End If
        ' DialogResult is True only for an accepted OK.
        Me.DialogResult = Not (sender.Equals(Me.btnCancel))
        Me.Close()
    End Sub

    Private Sub InputWindow_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Topmost = False
    End Sub

    Private Sub DialogWindow_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If (e.Key.Equals(Input.Key.Escape)) Then
            e.Handled = True
            Me.Close()
        ElseIf (e.Key.Equals(Input.Key.Enter) AndAlso Me.ChiffreBox.IsFocused) Then
            If (Me.btnOK.IsEnabled) Then
                Me.btnOK.Focus()
            ElseIf (Me.btnCancel.IsEnabled()) Then
                Me.btnCancel.Focus()
            End If
        End If
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Holds no resources; it only records that disposal ran.
        If Not Me.disposedValue Then
        End If

        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der Methode "Dispose(disposing As Boolean)" ein.
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub ChiffreBox_PasswordChanged(sender As Object, e As RoutedEventArgs) Handles ChiffreBox.PasswordChanged
        Me.ErrorText.Visibility = Visibility.Hidden
    End Sub

    Private Sub hyperlink_Click(sender As Object, e As RoutedEventArgs) Handles hyperlink.Click
        ' The result is set to False first so the caller gets Cancel, and the window is hidden
        ' before the LinkClicked handlers run.
        Me.DialogResult = False
        Me.Hide()
        RaiseEvent LinkClicked(Me.LinkText.Text)
        Me.Close()
    End Sub

End Class
