''' <summary>
''' Ein Label mit einzeiligem Text, der länger als die Breite des darstellenden Elements sein darf und dann gekürzt wird.
''' </summary>
Friend Class TextRect
    Inherits System.Windows.Forms.Control

    Public Sub New()
        SetStyle(ControlStyles.UserPaint, True)
        ' The label is not selectable, so it never takes focus.
        SetStyle(ControlStyles.Selectable, False)
        Margin = New Padding(0)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' GenericTypographic avoids extra padding. NoWrap keeps one line, and an ellipsis marks
        ' where text too wide for the bounds is cut. The line is centred vertically.
        Dim strFormat As New StringFormat(StringFormat.GenericTypographic) With {
            .FormatFlags = StringFormatFlags.NoWrap,
            .LineAlignment = StringAlignment.Center,
            .Trimming = StringTrimming.EllipsisCharacter
        }
        Dim bounds As New Rectangle(Padding.Left, Padding.Top, Width - Padding.Horizontal, Height - Padding.Vertical)
        e.Graphics.DrawString(Text, Font, New SolidBrush(ForeColor), bounds, strFormat)
    End Sub
End Class
