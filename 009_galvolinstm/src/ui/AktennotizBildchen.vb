' Paints a 16×16 resource bitmap, unscaled, at the control's top-left corner. When disabled, it
' fills the whole control light grey and draws a separate disabled bitmap instead. It always
' finishes with a solid one-pixel border in BorderColor. Both constructors run initCtrl, which
' makes the white pixels of the enabled bitmap transparent so the BackColor shows through.
' OnSizeChanged keeps the height at 16 or more so the image is never cut off vertically.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Resources

Namespace ui

''' <summary>
''' Zeichnet das AktennotizBild-[von RESX geladen].
''' </summary>
Partial Friend Class AktennotizBildchen

#Region "Constructor & Control Initialization"
    Public Sub New()
        initCtrl()
    End Sub


    Public Sub New(ByVal container As IContainer)
        initCtrl()

        ' Registering with the container ties this control's disposal to the container's.
        container.Add(Me)
    End Sub

    Private _bmpToShow As Bitmap = ResUIAkten.Aktennotiz
    Private _bmpToShow_disabled As Bitmap = ResUIAkten.Aktennotiz_disabled
    ''' <summary>
    ''' The image is drawn at the origin at its own size whatever the control's size; only the
    ''' height is held to at least 16.
    ''' </summary>
    Private _rectBmpToShow As Rectangle = New Rectangle(0, 0, 16, 16)
    Private _clDisabled As Color = Color.FromArgb(231, 231, 231)

    ''' <summary>
    ''' Initialisiert das Control.
    ''' </summary>
    Private Sub initCtrl()
        ' Only the enabled bitmap gets transparency; the disabled bitmap is drawn with all its
        ' pixels.
        _bmpToShow.MakeTransparent(Color.FromArgb(255, 255, 255))
    End Sub

#End Region

#Region "Behaviors and Properties"

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        ' Setting Height here raises another size change, and that second pass sees 16 and stops.
        If Me.Height < 16 Then
            Me.Height = 16
        End If
        MyBase.OnSizeChanged(e)
    End Sub
#End Region

#Region "Rendering"
    Private _border_color As Color

    Public Property BorderColor As Color
        Get
            Return _border_color
        End Get
        Set(value As Color)
            _border_color = value
        End Set
    End Property

    ''' <summary>
    ''' Bild malen!
    ''' </summary>
    ''' <param name="e">Informationen über das Neuzeichenereignis</param>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim BoundaryRect As New Rectangle(Point.Empty, Me.Size)

        If Me.Enabled Then
            e.Graphics.DrawImageUnscaled(_bmpToShow, _rectBmpToShow)
        Else
            ' This fill paints over the BackColor, so a disabled swatch always looks grey.
            e.Graphics.FillRectangle(New SolidBrush(_clDisabled), BoundaryRect)
            e.Graphics.DrawImageUnscaled(_bmpToShow_disabled, _rectBmpToShow)
        End If

        ' Zeichnen des Rahmens.
        ControlPaint.DrawBorder(e.Graphics, _
                                BoundaryRect, _
                                _border_color, _
                                ButtonBorderStyle.Solid)

    End Sub
#End Region

End Class

End Namespace
