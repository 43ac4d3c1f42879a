''' <summary>
''' Carries a form as event data: the constructor stores it, and Dialog hands it back read-only.
''' </summary>
Public Class CenterFormEventArgs
    Inherits System.EventArgs

    Private oForm As System.Windows.Forms.Form

    Public ReadOnly Property Dialog() As System.Windows.Forms.Form
        Get
            Return oForm
        End Get
    End Property

    Public Sub New(ByVal oDialog As System.Windows.Forms.Form)
        oForm = oDialog
    End Sub

End Class
