' Pairs a display text with an image loaded from the DMS image resources by enum value, and maps
' that enum value to an in/out mode. ToString returns the text, so a control showing the item
' shows it.
Imports galvolin.common.ramain

Namespace ui

Class PfeileCboItem
    Private _Image As Image
    Private m_ImagePic As EnumEingangAusgangPics
    Private m_Text As String
    Public ReadOnly Property Image As Image
        Get
            Return _Image
        End Get
    End Property
    Public ReadOnly Property Text As String
        Get
            Return m_Text
         End Get
    End Property
    Public ReadOnly Property ImagePic As EnumEingangAusgangPics
        Get
            Return m_ImagePic
         End Get
    End Property
    Public Sub New(text As String, ImagePic As EnumEingangAusgangPics)
        Me.m_ImagePic = ImagePic
        ' The enum is turned into its number for the key, so 71 looks up "DMS_71". ResourceManager
        ' gives Nothing when the key is missing.
        Me._Image = My.Resources.DMSImages.ResourceManager.GetObject("DMS_" & ImagePic, My.Application.Culture)
        Me.m_Text = text
    End Sub
    Public Sub New()

    End Sub
    Public Overrides Function ToString() As String
        Return m_Text.RANoNothing
    End Function
    ''' <summary>
    ''' 71–74 give Ausgang and 75–78 give Eingang. Every other value, such as 0 or 79, gives
    ''' Postausgang.
    ''' </summary>
    Shared Function EingangAusgangsPicsToEingangAusgang(eap As EnumEingangAusgangPics) As EingangAusgangModi
        Select Case CInt(eap)
            Case 71 To 74
                Return EingangAusgangModi.Ausgang
            Case 75 To 78
                Return EingangAusgangModi.Eingang
            Case Else
                Return EingangAusgangModi.Postausgang
        End Select
    End Function
End Class
End Namespace
