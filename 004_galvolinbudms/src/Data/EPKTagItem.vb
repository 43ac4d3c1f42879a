Namespace Data
''' <summary>
''' Metadata-Klasse für EPostkorbkürzel (EPKTags)
''' </summary>
Public Class EPKTagItem
    Inherits ColoredDataItem(Of String)

#Region "properties"
    Friend Overrides ReadOnly Property KeyDefaultValue As String
        Get
            Return String.Empty
        End Get
    End Property
#End Region
    Friend Overrides Sub Initialize(id As String, text As String, color As System.Drawing.Color)
        'per default soll die ID bei einer nicht vorhanden Farbe in E-Akte mit 255,255,255,255 gerendert und aussehen
        If color.A = 0 AndAlso color.R = 0 AndAlso color.G = 0 AndAlso color.B = 0 Then
            color = Color.FromArgb(0, 255, 255, 255)
        End If
        MyBase.Initialize(id, text, color)
    End Sub


    ''' <summary>
    ''' nochnicht wirklich in benutzung
    ''' </summary>
    Protected Overrides Function ConvertString(value As String) As String
        Return value
    End Function

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region
End Class
End Namespace
