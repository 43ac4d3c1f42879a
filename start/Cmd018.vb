' Console commands on PDF files. NewPdf writes blank pages with NewPDFDocument, and the others
' open files through OpenPdf to print information, merge, split and rotate. The library calls
' count pages from 0, while Rotate takes its page number from 1 and subtracts one. Merge and
' Rotate open the file they wrote once more to print the result.
Imports System.IO
Imports galvolin.common.out

''' <summary>Commands of 018_galvolincommonout: existing PDFs (info, merge, split, rotate) through GeneralPDFLib's document (PDFTron stand-in).</summary>
Public Module Cmd018

    ''' <summary>
    ''' Returns the document already opened; the caller owns it and disposes it.
    ''' </summary>
    Private Function OpenPdf(file As String) As IExistingPDFFileDocument
        Dim doc = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
        doc.Open(file)
        Return doc
    End Function

    <Command("out-pdf-new", "<out.pdf> <pages> [width-mm height-mm]  NewPDFDocument (the output library's PDF writer): blank pages, default A4")>
    Public Function NewPdf(args As String()) As Integer
        Need(args, 2, "out-pdf-new <out.pdf> <pages> [width-mm height-mm]")
        Using doc As New galvolin.fileConversion.pdf.NewPDFDocument()
            ' Page sizes are in millimetres, so the default 210 x 297 is A4.
            doc.ScaleMode = galvolin.fileConversion.pdf.NewPDFDocument.EnumScaleMode.Millimeters
            For i = 1 To CInt(args(1))
                ' Width and height apply only when both are given; with only a width, A4 is used.
                doc.AddPage(If(args.Length > 3, CDbl(args(2)), 210.0), If(args.Length > 3, CDbl(args(3)), 297.0))
            Next
            doc.Save(args(0))
        End Using
        Console.WriteLine(args(0) & ": " & New FileInfo(args(0)).Length & " bytes")
        Return 0
    End Function

    <Command("out-pdf-info", "<pdf>  IExistingPDFFileDocument: pages, page 1 size and rotation, encryption, text")>
    Public Function Info(args As String()) As Integer
        Need(args, 1, "out-pdf-info <pdf>")
        Using doc = OpenPdf(args(0))
            Dim size = doc.GetPageSizePoints(0)
            Console.WriteLine("Pages: " & doc.CountPages & " | page 1: " & size.Width & " x " & size.Height & " pt, rotation " & doc.GetPageRotation(0) &
                              " | encrypted: " & doc.IsEncrypted() & " | text: " & doc.HasText())
        End Using
        Return 0
    End Function

    <Command("out-pdf-merge", "<out.pdf> <first.pdf> <more.pdf>...  InsertPages of every further PDF behind the first, then Save")>
    Public Function Merge(args As String()) As Integer
        Need(args, 3, "out-pdf-merge <out.pdf> <first.pdf> <more.pdf>...")
        Using target = OpenPdf(args(1))
            For Each f In args.Skip(2)
                Using src = OpenPdf(f)
                    ' Copies pages 0 through the last of each further file into the open first
                    ' document, in argument order.
                    target.InsertPages(src, -1, 0, src.CountPages - 1, True)
                End Using
            Next
            target.Save(args(0))
        End Using
        Using merged = OpenPdf(args(0))
            Console.WriteLine(args(0) & ": " & merged.CountPages & " pages")
        End Using
        Return 0
    End Function

    <Command("out-pdf-split", "<pdf> <dir>  SavePageToFile: one PDF a page (page_1.pdf, ...)")>
    Public Function Split(args As String()) As Integer
        Need(args, 2, "out-pdf-split <pdf> <dir>")
        Directory.CreateDirectory(args(1))
        Using doc = OpenPdf(args(0))
            For i = 0 To doc.CountPages - 1
                ' File names count from 1, e.g. page index 0 becomes page_1.pdf.
                Dim target = Path.Combine(args(1), "page_" & (i + 1) & ".pdf")
                doc.SavePageToFile(i, target)
                Console.WriteLine(target & ": " & New FileInfo(target).Length & " bytes")
            Next
        End Using
        Return 0
    End Function

    <Command("out-pdf-rotate", "<pdf> <page> <degrees> <out.pdf>  SetPageRotation (page from 1), then Save")>
    Public Function Rotate(args As String()) As Integer
        Need(args, 4, "out-pdf-rotate <pdf> <page> <degrees> <out.pdf>")
        Using doc = OpenPdf(args(0))
            ' The page number counts from 1 on the command line, so page 1 is index 0.
            doc.SetPageRotation(CInt(args(1)) - 1, CInt(args(2)))
            doc.Save(args(3))
        End Using
        Using doc = OpenPdf(args(3))
            ' The rotation is read back from the saved file.
            Console.WriteLine("page " & args(1) & " rotation: " & doc.GetPageRotation(CInt(args(1)) - 1))
        End Using
        Return 0
    End Function
End Module
