' Prints a file by passing page sizes and drawing to a renderer chosen for the file, while the
' base class handles the sheet layout. The constructor fixes the page count and the last printable
' page. The transform overrides apply the base class's translate, rotate and scale steps directly
' to the Graphics, and Dispose releases the renderer.
Imports System.Drawing.Graphics
Imports galvolin.common.interfaces.out.FileConversion.Images
Imports galvolin.common.out.FileConversion.Images
Imports galvolin.common.out.Exceptions

Namespace Printing.PrintDocument
Public Class PrintDocumentUsingRenderer
    Inherits PrintDocument

    Public Shadows Event PrintPage As System.Drawing.Printing.PrintPageEventHandler
    Public Shadows Event BeginPrint As System.Drawing.Printing.PrintEventHandler
    Public Shadows Event EndPrint As System.Drawing.Printing.PrintEventHandler
    ''' <summary>
    ''' Shadowed again so that listeners on this class receive the events the constructor relays
    ''' from the base class.
    ''' </summary>
    Public Shadows Event QueryPageSettings As System.Drawing.Printing.QueryPageSettingsEventHandler

    Private _renderer As IPreviewRenderer

    Private _countPages As Integer = 0


    ''' <summary>
    ''' Throws NoRendererFound when the factory returns no renderer for the file; otherwise caches
    ''' the page count and sets ToPage to the last zero-based index, so a file with no pages gives
    ''' -1.
    ''' </summary>
    Public Sub New(file As String)
        MyBase.New()

        _renderer = PreviewRendererFactory.GetInstance(file)

        If _renderer Is Nothing Then
            Throw New NoRendererFound(String.Format("Für die Datei ""{0}"" wurde kein Renderer gefunden.", file))
        End If
        _countPages = _renderer.CountPages


        Me.PrinterSettings.ToPage = _countPages - 1

        'RaiseEvents from Baseclass
        AddHandler MyBase.BeginPrint, Sub(sender, e) RaiseEvent BeginPrint(sender, e)
        AddHandler MyBase.EndPrint, Sub(sender, e) RaiseEvent EndPrint(sender, e)
        AddHandler MyBase.PrintPage, Sub(sender, e) RaiseEvent PrintPage(sender, e)
        AddHandler MyBase.QueryPageSettings, Sub(sender, e) RaiseEvent QueryPageSettings(sender, e)

    End Sub

    Public ReadOnly Property CountPages() As Integer
        Get
            Return _countPages
        End Get
    End Property
    Protected Friend Overrides Function _GetPageSizeInPoints(page As Integer) As SizeF
        Return _renderer.GetPageSizePoints(page)
    End Function
    ''' <summary>
    ''' Draws into a rectangle at the origin of the already transformed Graphics; the return value
    ''' keeps the base loop going while page is a valid index.
    ''' </summary>
    Protected Friend Overrides Function _PrintPage(page As Integer, e As System.Drawing.Printing.PrintPageEventArgs, SizeInPixels As Size) As Boolean

        _renderer.RenderPage(page, e.Graphics, New Rectangle(Point.Empty, SizeInPixels))
        Return (page < _countPages)

    End Function

    ''' <summary>
    ''' PageScale is set to 1 only while the rotation is applied, and Finally restores it even if
    ''' the rotation throws.
    ''' </summary>
    Protected Friend Overrides Sub Rotate90CCW(Graphics As Drawing.Graphics)

        Dim oldPageScale = Graphics.PageScale
        Try
            Graphics.PageScale = 1.0F
            Graphics.RotateTransform(-90)
        Finally
            Graphics.PageScale = oldPageScale
        End Try
    End Sub

    Protected Friend Overrides Sub Rotate90CW(Graphics As Drawing.Graphics)

        Dim oldPageScale = Graphics.PageScale
        Try
            Graphics.PageScale = 1.0F
            Graphics.RotateTransform(90)
        Finally
            Graphics.PageScale = oldPageScale
        End Try
    End Sub

    Protected Friend Overrides Sub ResetTransform(Graphics As System.Drawing.Graphics)
        Graphics.ResetTransform()
    End Sub

    ''' <summary>
    ''' Translates by the sum of the slot corner and the offset chosen for the page's rotation.
    ''' </summary>
    Protected Friend Overrides Sub SetOrigin(Graphics As Drawing.Graphics, OldOrigin As Point, NewOriginOffset As Point)
        Graphics.TranslateTransform(CSng(OldOrigin.X + NewOriginOffset.X), CSng(OldOrigin.Y + NewOriginOffset.Y))
    End Sub

    Protected Friend Overrides Sub Zoom(Graphics As Drawing.Graphics, value As Single)
        Graphics.ScaleTransform(value, value)
    End Sub

    ''' <summary>
    ''' The renderer is released once and the field cleared, so a second Dispose skips the release.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If _renderer IsNot Nothing Then _renderer.ReleaseInstance()
        _renderer = Nothing

        MyBase.Dispose(disposing)

    End Sub

End Class
End Namespace
