Imports System.Net

''' <summary>
''' WebClient that keeps cookies between its requests (a new container when Nothing is given) and
''' follows redirects or not, for the downloads of the E-Porto price lists.
''' </summary>
Public Class WebClientEx
    Inherits WebClient

    Public ReadOnly Property CookieContainer As CookieContainer
    Public ReadOnly Property AllowAutoRedirect As Boolean

    Public Sub New(ByVal container As CookieContainer, ByVal allowAutoRedirect As Boolean)
        Me.CookieContainer = If(container, New CookieContainer())
        Me.AllowAutoRedirect = allowAutoRedirect
    End Sub

    Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
        Dim request As WebRequest = MyBase.GetWebRequest(address)
        Dim http = TryCast(request, HttpWebRequest)
        If http IsNot Nothing Then
            http.CookieContainer = Me.CookieContainer
            http.AllowAutoRedirect = Me.AllowAutoRedirect
        End If
        Return request
    End Function
End Class
