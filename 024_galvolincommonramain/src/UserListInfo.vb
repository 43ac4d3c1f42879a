''' <summary>
''' Holds a data version and a refresh time; GetNextXmlDataVersion returns at least 0.1, so a new
''' instance (version 0) yields 0.1.
''' </summary>
Public Class UserListInfo

    Public Sub New()
        DataVersion = 0.0F
        LastRmoServiceSettingsRefresh = DateTime.MinValue
    End Sub

    Public Property DataVersion As Single

    Public Property LastRmoServiceSettingsRefresh As DateTime

    Public Function GetNextXmlDataVersion() As Single
        If DataVersion < 0.1 Then
            Return 0.1F
        Else
            Return DataVersion
        End If
    End Function
End Class
