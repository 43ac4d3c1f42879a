' Builds a PDF page by page with PDFsharp. AddPage sets the current page, and the Add methods and
' the device-context pair draw onto that page only, so each must follow an AddPage. Sizes and
' positions are in ScaleMode units and are turned into points by ToPoints; every image, whether
' bitmap, rasterized metafile or drawn page canvas, passes through DrawImage, which re-encodes it
' as PNG and draws it onto the page. Save sets the PDF version from PDFSpecification before
' writing.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports galvolin.common.contracts
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace fileConversion.pdf

    ''' <summary>
    ''' PDF writer of the output library (galvolin.common.out): pages of a given size in the current
    ''' ScaleMode, with bitmaps and enhanced metafiles placed on them, saved as one PDF (PDFsharp).
    ''' </summary>
    Public Class NewPDFDocument
        Implements IDisposable

        ''' <summary>Unit of sizes and positions: NoScaling is inches.</summary>
        Public Enum EnumScaleMode
            NoScaling
            Millimeters
            OneHundredthsOfInch
        End Enum

        ''' <summary>
        ''' Used by the parameterless constructor; a change affects only instances created
        ''' afterwards.
        ''' </summary>
        Public Shared Property DefaultPDFSpecification As PDFSpecification = PDFSpecification.PDFSpecification_1_4

        Public Property PDFSpecification As PDFSpecification
        Public Property ScaleMode As EnumScaleMode = EnumScaleMode.NoScaling

        Private ReadOnly _doc As New PdfDocument()
        Private _page As PdfPage
        Private _canvas As Bitmap
        Private _canvasGraphics As Graphics
        ''' <summary>
        ''' Metafiles and the page canvas are rasterized at this resolution: an A4 width of 595
        ''' points becomes 1240 pixels.
        ''' </summary>
        Private Const CanvasDpi As Single = 150.0F

        Public Sub New()
            Me.New(DefaultPDFSpecification)
        End Sub

        Public Sub New(ByVal pdfSpecification As PDFSpecification)
            Me.PDFSpecification = pdfSpecification
        End Sub

        ''' <summary>
        ''' Converts a length to PDF points (72 per inch): 210 millimeters gives 595.3, 850
        ''' hundredths of an inch gives 612, and 8.5 inches gives 612.
        ''' </summary>
        Private Function ToPoints(ByVal value As Double) As Double
            Select Case ScaleMode
                Case EnumScaleMode.Millimeters
                    Return value * 72.0 / 25.4
                Case EnumScaleMode.OneHundredthsOfInch
                    Return value * 0.72
                Case Else
                    Return value * 72.0
            End Select
        End Function

        Public ReadOnly Property PageCount As Integer
            Get
                Return _doc.PageCount
            End Get
        End Property

        Public Sub AddPage(ByVal width As Double, ByVal height As Double)
            ' The new page becomes the target of all later drawing; earlier pages are not drawn on
            ' again.
            _page = _doc.AddPage()
            _page.Width = XUnit.FromPoint(ToPoints(width))
            _page.Height = XUnit.FromPoint(ToPoints(height))
        End Sub

        ''' <summary>Places a GDI bitmap (a handle from Bitmap.GetHbitmap) at x, y in width x height.</summary>
        Public Sub AddBitmapHandle(ByVal hBitmap As IntPtr, ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            ' FromHbitmap copies the pixels into a new Image, so disposing it here leaves the GDI
            ' handle with the caller.
            Using img As Image = Image.FromHbitmap(hBitmap)
                DrawImage(img, ToPoints(x), ToPoints(y), ToPoints(width), ToPoints(height))
            End Using
        End Sub

        ''' <summary>Places an enhanced metafile (handle) at x, y in width x height; the handle stays the caller's.</summary>
        Public Sub AddEnhMetaFileHandle(ByVal hEmf As IntPtr, ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            ' False means the Metafile does not delete the handle when disposed.
            Using mf As New Metafile(hEmf, False)
                Dim w = ToPoints(width), h = ToPoints(height)
                ' A 2-inch target (144 points) becomes 300 pixels at CanvasDpi; Max(1, …) keeps a
                ' zero size from creating an invalid bitmap.
                Using bmp As New Bitmap(Math.Max(1, CInt(w / 72.0 * CanvasDpi)), Math.Max(1, CInt(h / 72.0 * CanvasDpi)))
                    bmp.SetResolution(CanvasDpi, CanvasDpi)
                    Using g = Graphics.FromImage(bmp)
                        ' The new bitmap starts transparent; white keeps empty metafile areas
                        ' opaque in the PNG.
                        g.Clear(Color.White)
                        g.DrawImage(mf, 0, 0, bmp.Width, bmp.Height)
                    End Using
                    ' w and h are already points and go in unchanged, while x and y are converted
                    ' here.
                    DrawImage(bmp, ToPoints(x), ToPoints(y), w, h)
                End Using
            End Using
        End Sub

        ''' <summary>A device context covering the current page; what is drawn on it lands on the page at ReleaseCurrentPageDC.</summary>
        Public Function GetCurrentPageDC() As IntPtr
            ' The canvas takes the current page's size at CanvasDpi, so AddPage must come first.
            _canvas = New Bitmap(Math.Max(1, CInt(_page.Width.Point / 72.0 * CanvasDpi)), Math.Max(1, CInt(_page.Height.Point / 72.0 * CanvasDpi)))
            _canvas.SetResolution(CanvasDpi, CanvasDpi)
            _canvasGraphics = Graphics.FromImage(_canvas)
            _canvasGraphics.Clear(Color.White)
            Return _canvasGraphics.GetHdc()
        End Function

        Public Sub ReleaseCurrentPageDC(ByVal hDC As IntPtr)
            ' Does nothing without a preceding GetCurrentPageDC.
            If _canvasGraphics Is Nothing Then Return
            ' ReleaseHdc must come before Dispose and before the canvas is drawn, since GDI output
            ' on the HDC is merged into the bitmap only then.
            _canvasGraphics.ReleaseHdc(hDC)
            _canvasGraphics.Dispose()
            _canvasGraphics = Nothing
            ' The canvas covers the whole page, so it is drawn at 0,0 in page points without
            ' ToPoints.
            DrawImage(_canvas, 0, 0, _page.Width.Point, _page.Height.Point)
            _canvas.Dispose()
            _canvas = Nothing
        End Sub

        Private Sub DrawImage(ByVal img As Image, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
            ' Catches Add calls made before any AddPage.
            If _page Is Nothing Then Throw New InvalidOperationException("AddPage first")
            Using ms As New MemoryStream()
                ' PNG keeps the pixels lossless and gives XImage a format it can read from a
                ' stream.
                img.Save(ms, ImageFormat.Png)
                ms.Position = 0
                ' An XGraphics is opened for each image and appends to the page content, so images
                ' drawn later lie on top of earlier ones.
                Using xi = XImage.FromStream(ms), g = XGraphics.FromPdfPage(_page)
                    g.DrawImage(xi, x, y, w, h)
                End Using
            End Using
        End Sub

        ''' <summary>The PDF version written for a specification (1.4 where it names none).</summary>
        Public Shared Function PdfVersionOf(ByVal spec As PDFSpecification) As Integer
            ' Both naming styles map to PDFsharp's version number, major times ten plus minor:
            ' PDFSpecification_1_5 and PDF15 give 15, and any other value gives 14.
            Select Case spec
                Case PDFSpecification.PDFSpecification_1_3, PDFSpecification.PDF13 : Return 13
                Case PDFSpecification.PDFSpecification_1_5, PDFSpecification.PDF15 : Return 15
                Case PDFSpecification.PDFSpecification_1_6 : Return 16
                Case PDFSpecification.PDFSpecification_1_7 : Return 17
                Case Else : Return 14
            End Select
        End Function

        Public Sub Save(ByVal path As String)
            ' The version is set only at save time, so a PDFSpecification changed after
            ' construction still applies.
            _doc.Version = PdfVersionOf(PDFSpecification)
            _doc.Save(path)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Frees a canvas left by a GetCurrentPageDC that had no matching ReleaseCurrentPageDC.
            If _canvasGraphics IsNot Nothing Then _canvasGraphics.Dispose()
            If _canvas IsNot Nothing Then _canvas.Dispose()
            _doc.Dispose()
        End Sub
    End Class
End Namespace
