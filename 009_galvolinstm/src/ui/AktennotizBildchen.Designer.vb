Namespace ui

Partial Friend Class AktennotizBildchen
    Inherits Control

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

End Class

End Namespace
