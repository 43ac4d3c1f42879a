' Declares an empty frmBDG class in the ui namespace.
Namespace ui
Public Class frmBDG

End Class
End Namespace
