''' <summary>
''' A transparent control that frames the area it covers with a dashed line: the rubber band with which pages are
''' marked in a page view. _enScrollContainer holds the control whose contents it lies over.
''' </summary>
Public Class RubberBand
    Inherits Control

    Public Property _enScrollContainer As ScrollableControl

    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using pen As New Pen(ForeColor) With {.DashStyle = Drawing2D.DashStyle.Dash}
            e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1)
        End Using
    End Sub
End Class
