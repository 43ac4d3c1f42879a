Namespace ui

Partial Friend Class AktennotizIndicator
    Inherits AktennotizBildchen

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

End Class

End Namespace
