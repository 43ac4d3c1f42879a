''' <summary>
''' Plain settable data holder for a court notice, with a notification type that starts as an empty
''' string and a court file reference that starts as Nothing.
''' </summary>
<Obsolete("Verwende talrevik.rae.communication.elrev.dll")>
Public Class clsEGVP_Gericht

    Private mitteilungsart As String = String.Empty
    Private aktenzeichenGericht As String

    Public Property sMitteilungsart() As String
        Get
            Return mitteilungsart
        End Get
        Set(value As String)
            mitteilungsart = value
        End Set
    End Property

    Public Property sAktenZeichenGericht() As String
        Get
            Return aktenzeichenGericht
        End Get
        Set(value As String)
            aktenzeichenGericht = value
        End Set
    End Property

End Class
