Namespace My.Resources
    ''' <summary>
    ''' The assembly's resources (My Project\Resources.resx): AGL_AdobeGlyphList is the Adobe Glyph
    ''' List that PDFTronLib.AdobeGlyphList reads.
    ''' </summary>
    Friend Module Resources
        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New Global.System.Resources.ResourceManager("galvolin.common.out.Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property
    End Module
End Namespace
