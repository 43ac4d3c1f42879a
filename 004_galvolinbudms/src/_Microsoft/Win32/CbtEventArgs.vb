' Carries a window handle, title, class name and dialog flag as event data.
Namespace _Microsoft.Win32

    Public Class CbtEventArgs
        Inherits System.EventArgs

        Public Handle As IntPtr
        Public Title As String
        Public ClassName As String
        Public IsDialogWindow As Boolean
    End Class
End Namespace
