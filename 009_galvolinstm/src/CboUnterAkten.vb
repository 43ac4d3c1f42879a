''' <summary>
''' A combo box that opens, closes and steps through its list on request, with validation events
''' switched off in the constructor. MoveNextPrevious does nothing on an empty list and selects
''' index 0 when nothing is selected. Otherwise it moves one step and stops at either end. The list
''' drops down only while MitUnteraktenAnzeige is True and the control has an enabled Parent; with
''' no Parent the check returns the default False. ToggleUnteraktenDropDownState opens a closed list
''' holding more than one item and raises DoSetFocus if the list still stays closed. In every other
''' case it closes the list and leaves the control visible.
''' </summary>
Friend Class CboUnterAkten
    Inherits galvolin.ui.XPComfoBase

    Friend Delegate Sub DoSetFocusEventHandler()

    Friend Shadows Event DoSetFocus As DoSetFocusEventHandler

    Friend Delegate Sub DoSetFeatureButtonEventHandler()

    Friend Shadows Event DoSetFeatureButton As DoSetFeatureButtonEventHandler

    Friend MitUnteraktenAnzeige As Boolean = True

    Friend Sub New()
        CausesValidation = False 'do not fire the Control Validation Events 
    End Sub

    Friend Sub CloseAndHideDropDown(ByVal hide As Boolean)
        If hide Then
            Visible = False
        Else
            Visible = True
        End If

        If DroppedDown Then DroppedDown = False
    End Sub

    Friend Sub MoveNextPrevious(ByVal previous As Boolean)
        Dim lItemIndex As Integer

        If Items.Count = 0 Then Exit Sub

        lItemIndex = SelectedIndex

        If lItemIndex = -1 Then
            SelectedIndex = 0
            Exit Sub
        End If

        If previous Then
            If lItemIndex > 0 Then SelectedIndex = lItemIndex - 1
        Else
            If lItemIndex < Items.Count - 1 Then SelectedIndex = lItemIndex + 1
        End If
    End Sub

    Friend Sub UnteraktenDropDown()

        If MitUnteraktenAnzeige Then
            If canPerformDropDown() Then
                If Not DroppedDown Then DroppedDown = True
            End If
        End If
    End Sub
    Friend Sub ToggleUnteraktenDropDownState()

        If MitUnteraktenAnzeige Then
            If Items.Count > 1 And Not DroppedDown Then
                UnteraktenDropDown()

                If Not DroppedDown Then RaiseEvent DoSetFocus()
            Else
                CloseAndHideDropDown(False)
            End If
        End If
    End Sub

    Private Function canPerformDropDown() As Boolean
        If Parent IsNot Nothing Then
            canPerformDropDown = IIf(Parent.Enabled, True, False)
        End If
    End Function
End Class
