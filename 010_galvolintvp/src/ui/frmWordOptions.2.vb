Namespace ui

    Partial Friend Class frmWordOptions
        Inherits System.Windows.Forms.Form

#Region "Windows Form-Editor generierter Code"
#End Region

    End Class
End Namespace
