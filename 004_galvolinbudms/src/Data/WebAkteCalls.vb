Imports System.Xml

Namespace Data
    ''' <summary>
    ''' Calls of the WebAkte server besides sending documents (WebAkteSend), through the same client.
    ''' The server answers in XML and reports failures as an error element.
    ''' </summary>
    Friend Class WebAkteCalls
        Private Const XMLISO As String = "<?xml version=""1.0"" encoding=""iso-8859-1""?>"

        ''' <summary>
        ''' Whether the login is an administrator of the office on the server: a login request whose
        ''' answer holds no error and an admin element with 1.
        ''' </summary>
        Public Function IsAdminLogin(server As String, url As String, ssl As Boolean, login As String, pwd As String, kanzleiID As Integer) As Boolean
            Dim client As New RAWebakteClient.WebAkteClient With {
                .Server = server, .Url = url, .SSL = ssl, .Login = login, .PWD = pwd, .KanzleiID = kanzleiID,
                .Request = XMLISO & "<xml><login/></xml>"}
            client.Sync()
            Dim xDoc As New XmlDocument()
            xDoc.LoadXml(client.Response)
            If xDoc.GetElementsByTagName("error").Count > 0 Then Return False
            Dim admin = xDoc.GetElementsByTagName("admin")
            Return admin.Count > 0 AndAlso admin(0).InnerText.Trim() = "1"
        End Function
    End Class
End Namespace
