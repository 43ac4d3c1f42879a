Namespace ui
    ''' <summary>The participant tree inside XPABTree.</summary>
    Public Class ABTreeView
        Inherits TreeView
    End Class
End Namespace
