' The runtime's resources (Resources.resx; the pictures ramain.ico and ramain.bmp embedded beside it).
Imports System.Drawing

Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("galvolin.common.ramain.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property str104() As String
            Get
                Return ResourceManager.GetString("str104", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str118() As String
            Get
                Return ResourceManager.GetString("str118", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str119() As String
            Get
                Return ResourceManager.GetString("str119", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str120() As String
            Get
                Return ResourceManager.GetString("str120", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str121() As String
            Get
                Return ResourceManager.GetString("str121", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str124() As String
            Get
                Return ResourceManager.GetString("str124", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str125() As String
            Get
                Return ResourceManager.GetString("str125", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str126() As String
            Get
                Return ResourceManager.GetString("str126", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str127() As String
            Get
                Return ResourceManager.GetString("str127", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str131() As String
            Get
                Return ResourceManager.GetString("str131", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str135() As String
            Get
                Return ResourceManager.GetString("str135", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str140() As String
            Get
                Return ResourceManager.GetString("str140", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str141() As String
            Get
                Return ResourceManager.GetString("str141", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str142() As String
            Get
                Return ResourceManager.GetString("str142", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str143() As String
            Get
                Return ResourceManager.GetString("str143", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str144() As String
            Get
                Return ResourceManager.GetString("str144", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str152() As String
            Get
                Return ResourceManager.GetString("str152", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str153() As String
            Get
                Return ResourceManager.GetString("str153", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str154() As String
            Get
                Return ResourceManager.GetString("str154", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str155() As String
            Get
                Return ResourceManager.GetString("str155", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str156() As String
            Get
                Return ResourceManager.GetString("str156", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str158() As String
            Get
                Return ResourceManager.GetString("str158", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property logConfigRelease() As String
            Get
                Return ResourceManager.GetString("logConfigRelease", resourceCulture)
            End Get
        End Property

        Private Function Picture(name As String) As Global.System.IO.Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream("galvolin.common.ramain." & name)
        End Function

        Friend ReadOnly Property ico301() As Icon
            Get
                Return New Icon(Picture("ramain.ico"))
            End Get
        End Property

        Friend ReadOnly Property cur101() As Icon
            Get
                Return New Icon(Picture("ramain.ico"))
            End Get
        End Property

        Friend ReadOnly Property cur102() As Icon
            Get
                Return New Icon(Picture("ramain.ico"))
            End Get
        End Property

        Friend ReadOnly Property bmp201() As Bitmap
            Get
                Return New Bitmap(Picture("ramain.bmp"))
            End Get
        End Property

        Friend ReadOnly Property bmp202() As Bitmap
            Get
                Return New Bitmap(Picture("ramain.bmp"))
            End Get
        End Property
    End Module
End Namespace
