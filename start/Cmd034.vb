' Console commands that print the document and form built by Cmd033 to one of three targets chosen
' by Output: page images in an existing folder, a PDF file, or a named printer. Each command
' passes three delegates, one per target, and Output runs only the one its target selects; a
' PrintingException ends the command with 1 instead of 0. For images, PrintPages installs
' PageImagePrintController on a new PrintDocument, lets the prepare delegate configure it, prints,
' and saves the bitmaps the controller collected.
Imports System.Drawing.Printing
Imports System.IO
Imports Selvolio.Common.Document.Printing
Imports P = Selvolio.Common.Document.Printing.Core

''' <summary>Commands of 034_SelvolioCommonDocumentPrinting: print 033's documents and forms on a printer, into a PDF file, or into page images (the preview hook).</summary>
Public Module Cmd034

    <Command("print-doc", "<printer|folder|file.pdf> <title> [text...]  print the document of doc-build (logo data/doc033-logo.png, header and footer on all pages) on a printer, as page images into a folder, or to PDF")>
    Public Function PrintDoc(args As String()) As Integer
        Need(args, 2, "print-doc <printer|folder|file.pdf> <title> [text...]")
        ' The logo is read from the data folder beside the executable and serves as the header
        ' image, the signet and the body image.
        Dim logo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "doc033-logo.png")
        Dim doc = Cmd033.BuildDocument(logo, args(1), args.Skip(2).ToArray())
        ' Header and footer are shown on all pages here, which BuildDocument itself does not set.
        doc.ShowHeader = Selvolio.Common.Document.Core.ShowInDocument.AllPages
        doc.ShowFooter = Selvolio.Common.Document.Core.ShowInDocument.AllPages
        ' As in doc-build, a page break and a centred image follow the body, so the output has a
        ' second page.
        doc.Body.AddPageBreak()
        doc.Body.AddImage(logo, Selvolio.Common.Document.Core.Length2D.FromMillimeter(40, 20)).HorizontalAlignment = Selvolio.Common.Document.Core.Alignment.Center
        Return Output(args(0), Sub(pd) DocumentPrinter.PreparePrintDocumentForPrint(pd, doc),
                      Sub(file) DocumentPrinter.PrintToPdf(doc, file),
                      Sub(settings) DocumentPrinter.PrintDocument(doc, settings))
    End Function

    <Command("print-form", "<printer|folder|file.pdf> <title> [label=value...]  print the form of doc-form (170 x 250 mm, watermark ENTWURF) on a printer, as page images into a folder, or to PDF")>
    Public Function PrintForm(args As String()) As Integer
        Need(args, 2, "print-form <printer|folder|file.pdf> <title> [label=value...]")
        ' The form size is fixed at 170 x 250 mm instead of coming from arguments.
        Dim formular = Cmd033.BuildForm(170, 250, args(1), args.Skip(2).ToArray())
        Dim printer As New FormularPrinter() With {.WatermarkText = "ENTWURF"}
        Return Output(args(0), Sub(pd) printer.PreparePrintDocumentForPrint(pd, formular),
                      Sub(file) printer.PrintToPdf(formular, file),
                      Sub(settings) printer.Print(formular, settings))
    End Function

    ''' <summary>A folder gets the pages as PNG images (PreviewPrintController), a .pdf name the PDF, anything else is a printer name.</summary>
    Private Function Output(target As String, prepare As Action(Of PrintDocument), toPdf As Action(Of String), toPrinter As Action(Of P.PrinterSettings)) As Integer
        Try
            ' The folder test comes first, so an existing folder whose name ends in .pdf still
            ' gets images; a .pdf name that is not a folder goes to PDF, and anything else is
            ' taken as a printer name.
            If Directory.Exists(target) Then
                Dim files = PrintPages(prepare, target)
                Console.WriteLine(files.Count & " page(s): " & String.Join(", ", files))
            ElseIf target.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) Then
                toPdf(target)
                Console.WriteLine("PDF " & target & ", " & New FileInfo(target).Length & " bytes")
            Else
                toPrinter(New P.PrinterSettings() With {.PrinterName = target})
                Console.WriteLine("printed on " & target)
            End If
            Return 0
        Catch ex As Exceptions.PrintingException
            Console.WriteLine(ex.GetType().Name & ": " & ex.Message & If(ex.InnerException Is Nothing, "", " (" & ex.InnerException.Message & ")"))
            Return 1
        End Try
    End Function

    ''' <summary>Renders the prepared PrintDocument page by page into images, as a print preview does, and saves them as page1.png, page2.png, ...</summary>
    Friend Function PrintPages(prepare As Action(Of PrintDocument), folder As String) As List(Of String)
        Dim files As New List(Of String)
        Using pd As New PrintDocument()
            Dim controller As New PageImagePrintController()
            pd.PrintController = controller
            ' The controller is assigned before prepare and Print run, so the pages are drawn into
            ' bitmaps instead of being sent to a printer.
            prepare(pd)
            pd.Print()
            For i = 0 To controller.Pages.Count - 1
                Dim file = Path.Combine(folder, "page" & (i + 1) & ".png")
                controller.Pages(i).Save(file, Imaging.ImageFormat.Png)
                ' Each bitmap is disposed right after it is saved, while the controller's list
                ' still holds the disposed objects.
                controller.Pages(i).Dispose()
                files.Add(file)
            Next
        End Using
        Return files
    End Function

    ''' <summary>Draws every page into a white 96 dpi image of the page's size (Mono measures text at 96 dpi), in pixels.</summary>
    Friend Class PageImagePrintController
        Inherits PrintController

        Public ReadOnly Pages As New List(Of Bitmap)
        Private _graphics As Graphics

        Public Overrides Function OnStartPage(document As PrintDocument, e As PrintPageEventArgs) As Graphics
            ' PageBounds is in hundredths of an inch, so multiplying by 0.96 gives pixels at 96
            ' dpi: an A4 page of about 827 x 1169 hundredths becomes a 794 x 1122 pixel bitmap.
            Dim page As New Bitmap(CInt(e.PageBounds.Width * 0.96), CInt(e.PageBounds.Height * 0.96))
            page.SetResolution(96, 96)
            Pages.Add(page)
            ' The Graphics is kept in a field so OnEndPage can dispose it, while the bitmap stays
            ' in Pages.
            _graphics = Graphics.FromImage(page)
            _graphics.Clear(Color.White)
            _graphics.PageUnit = GraphicsUnit.Pixel
            Return _graphics
        End Function

        Public Overrides Sub OnEndPage(document As PrintDocument, e As PrintPageEventArgs)
            _graphics.Dispose()
            MyBase.OnEndPage(document, e)
        End Sub
    End Class
End Module
