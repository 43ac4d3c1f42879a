' Dialog through which the user either sends documents or saves them to a ZIP archive, with the
' EGVP1 control doing the work. Load adds the Zip and Send buttons to the XPSAbschluss1 bar and
' centres the form. Each button passes an action code to EGVP1.DoAction: 1 for OK, 2 for Send and
' 3 for Zip. OK and Send close the form only when DoAction returns True. Closing the form disposes
' EGVP1.
Imports System.Windows.Forms
Imports galvolin.ui
Imports galvolin.common.ramain

Friend Class frmDocuments
    Inherits Form

    Private btnSendIndex As Integer
    Private btnZipIndex As Integer

    Private Sub frmDocuments_KeyDown(eventSender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Shift is always added to the key code before it is mapped; a result of 1 triggers OK, 2
        ' triggers Cancel, and any other value does nothing.
        Dim keyData As Keys = e.KeyCode Or Keys.Shift

        Select Case New RAclsRAKeys().RA_Keys(True, New KeyEventArgs(keyData))
            Case 1 ' OK-Button
                XPSAbschluss1_ButtonOKClick(eventSender, e)
            Case 2 ' Abbruch-Button
                XPSAbschluss1_ButtonAbbruchClick(eventSender, e)
        End Select

    End Sub


    Private Sub frmDocuments_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load

        With Me.XPSAbschluss1
            btnZipIndex = .Add(XPButton.BtnStdType.User, False, False, "&Zip", "In Zip-Archiv speichern", My.Resources.bmp135, AddressOf XPSAbschluss1_ButtonZipClick)
            btnSendIndex = .Add(XPButton.BtnStdType.Okay, True, True, "&Senden", "An EGVP senden", AddressOf XPSAbschluss1_ButtonEmailClick)
        End With

        RARuntime.Instance.RACenterForm(CType(Me, Object), True)

    End Sub

    Private Sub frmDocuments_FormClosed(eventSender As Object, eventArgs As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.EGVP1.Dispose()
    End Sub

    Private Sub XPSAbschluss1_ButtonOKClick(eventSender As Object, eventArgs As EventArgs) Handles XPSAbschluss1.ButtonOKClick

        EGVP1.Documents.ForEach(Sub(doc)

                                End Sub)

        ' When DoAction returns False, the dialog stays open so the user can retry or cancel.
        If EGVP1.DoAction(1, "") Then Me.Close()


    End Sub
    Private Sub XPSAbschluss1_ButtonAbbruchClick(eventSender As Object, eventArgs As EventArgs) Handles XPSAbschluss1.ButtonAbbruchClick

        Me.Close()

    End Sub
    Private Sub XPSAbschluss1_ButtonEmailClick(eventSender As Object, eventArgs As EventArgs) Handles XPSAbschluss1.ButtonEMailClick
        If Me.EGVP1.DoAction(2, "") Then Me.Close()

    End Sub


    Private Sub XPSAbschluss1_ButtonZipClick(eventSender As Object, eventArgs As EventArgs) Handles XPSAbschluss1.ButtonÜbernehmenClick

        ' The form stays open whatever the result, so Send can still follow.
        EGVP1.DoAction(3, "")

    End Sub


End Class
