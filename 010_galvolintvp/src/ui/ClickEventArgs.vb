Namespace ui
    ''' <summary>Event data of SliderMessage.OnClick: the control clicked and the mouse buttons held.</summary>
    Public Class ClickEventArgs
        Inherits EventArgs

        Public ReadOnly Property Control As Control
        Public ReadOnly Property Buttons As MouseButtons

        Public Sub New(ByVal oControl As Control, ByVal eButtons As MouseButtons)
            Control = oControl
            Buttons = eButtons
        End Sub
    End Class
End Namespace
