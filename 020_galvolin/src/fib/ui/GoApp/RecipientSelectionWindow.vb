' galvolin.fib.ui.GoApp: dialog to pick the GO app recipient among the manager's valid accounts
' (the manager's default account first and preselected) and the device to send to.
Namespace fib.ui.GoApp

    Public Class RecipientSelectionWindow
        Inherits Form

        ''' <summary>
        ''' IntegralHeight False lets the docked list fill the form exactly instead of shrinking to
        ''' whole item rows.
        ''' </summary>
        Private ReadOnly _lstAccounts As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Private ReadOnly _cboDevice As New ComboBox With {.Dock = DockStyle.Bottom, .DropDownStyle = ComboBoxStyle.DropDownList}

        Public Sub New(manager As IGoAppManager)
            Text = "Empfänger GO-App"
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(360, 260)

            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
            Dim btnCancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel}
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            buttons.Controls.AddRange(New Control() {btnCancel, btnOK})
            AcceptButton = btnOK
            CancelButton = btnCancel

            ' The order matters: GetAccount stores SelectedIndex as SelectedDevice, so index 0
            ' "alle Geräte" means both devices and 1 and 2 the single device.
            _cboDevice.Items.AddRange(New Object() {"alle Geräte", "Gerät 1", "Gerät 2"})
            _cboDevice.SelectedIndex = 0
            ' Docking works in reverse z-order: buttons take the bottom edge first, the combo box
            ' sits above them, and the list added first fills what is left.
            Controls.AddRange(New Control() {_lstAccounts, _cboDevice, buttons})

            ' The default account comes first and is preselected below; if GetValidAccounts also
            ' returns it, it appears twice.
            If manager.DefaultAccount IsNot Nothing Then _lstAccounts.Items.Add(manager.DefaultAccount)
            For Each account In manager.GetValidAccounts()
                _lstAccounts.Items.Add(account)
            Next
            If _lstAccounts.Items.Count > 0 Then _lstAccounts.SelectedIndex = 0
        End Sub

        ''' <summary>The selected account with the chosen device, or Nothing.</summary>
        Public Function GetAccount() As GoAccount
            ' TryCast gives Nothing when nothing is selected; the chosen account object itself is
            ' changed, not a copy.
            Dim account = TryCast(_lstAccounts.SelectedItem, GoAccount)
            If account IsNot Nothing Then account.SelectedDevice = _cboDevice.SelectedIndex
            Return account
        End Function
    End Class

End Namespace
