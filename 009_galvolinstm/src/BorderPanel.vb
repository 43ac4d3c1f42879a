Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Just a standard Panel with a Border
''' </summary>
Friend Class BorderPanel
    Inherits Panel
    Private _BorderColor As Color

    ''' <summary>
    ''' Create a Panel, with Margin=0 and Padding=1
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        ' All painting happens in OnPaint, which avoids flicker from a separate background erase.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        ' Padding 1 keeps docked children off the 1-pixel border.
        Padding = New Padding(1)
        Margin = New Padding(0)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Drawn after the base paint so the border stays on top.
        ControlPaint.DrawBorder(e.Graphics, ClientRectangle, BorderColor, ButtonBorderStyle.Solid)
    End Sub

    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get

        Set(ByVal Value As Color)
            ' A new colour appears only at the next repaint.
            _BorderColor = Value
        End Set
    End Property
End Class
