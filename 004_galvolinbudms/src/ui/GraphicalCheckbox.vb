' Subclass of galvolin.ui.XPCheckButton that adds no members of its own.
Namespace ui
Public Class GraphicalCheckbox
    Inherits galvolin.ui.XPCheckButton

End Class
End Namespace
