Imports System.Net

Namespace E_Porto
    ''' <summary>A WebClient that keeps cookies between requests and may follow redirects (price list downloads).</summary>
    Public Class WebClientEx
        Inherits WebClient

        Private ReadOnly _cookies As CookieContainer
        Private ReadOnly _bRedirect As Boolean

        Public Sub New(ByVal cookies As CookieContainer, ByVal bAutoRedirect As Boolean)
            _cookies = If(cookies, New CookieContainer)
            _bRedirect = bAutoRedirect
        End Sub

        Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
            Dim request As WebRequest = MyBase.GetWebRequest(address)
            Dim http As HttpWebRequest = TryCast(request, HttpWebRequest)
            If http IsNot Nothing Then
                http.CookieContainer = _cookies
                http.AllowAutoRedirect = _bRedirect
            End If
            Return request
        End Function
    End Class
End Namespace
