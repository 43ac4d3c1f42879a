' getKonstante returns a new TVP_Konstanten on each call, whose guiPath starts as a fixed local
' folder and can be changed per instance.
Namespace Konstanten
Public Class Konstanten
    Public Shared Function getKonstante() As TVP_Konstanten
        Return New TVP_Konstanten
    End Function

    Public Class TVP_Konstanten
        Public Property guiPath() As String = "C:\_app.aktuell\Projekte\app.central\Sonstige_Projekte\TVP_gui_dev"
    End Class
End Class
End Namespace
