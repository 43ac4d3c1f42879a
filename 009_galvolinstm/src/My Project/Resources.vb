Namespace My.Resources
    ''' <summary>
    ''' The images of the context menus of XPAdressNr and XPAktenNr. The part's .resx files are absent:
    ''' plain stand-in images of the same size and kind.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property selvolio20 As Bitmap
            Get
                Return New Bitmap(20, 20)
            End Get
        End Property

        Friend ReadOnly Property Gridform_Picture1 As Icon
            Get
                Return SystemIcons.Application
            End Get
        End Property
    End Module
End Namespace
