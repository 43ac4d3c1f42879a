' Runs the PDF helpers from the command line: pdf-html converts HTML to a PDF file or to bytes,
' pdf-check reports encryption and PDF/A state, pdf-open loads a file through CreatePDFDocObject
' and counts its pages, and pdf-unlock opens a protected document with or without a password. The
' two document commands each create a document object, query it and hand it to ClosePDFDoc before
' they return.
Imports System.IO
Imports SELVOLIO.SA.Central.Data.PDF

''' <summary>Commands of 048_PDF: HTML to PDF/A, PDF checks, opening files as PDF documents, unlocking protected PDFs.</summary>
Public Module Cmd048

    <Command("pdf-html", "<file|text|bytes> <html-file-or-text> [out.pdf]  PDFHelper: HTML to a PDF/A-1b file (or its bytes)")>
    Public Function Html(args As String()) As Integer
        Need(args, 2, "pdf-html <file|text|bytes> <html-file-or-text> [out.pdf]")
        ' Any first argument other than bytes or text falls to the file branch, so a mistyped mode
        ' still converts an HTML file.
        Select Case args(0)
            Case "bytes"
                Dim data = PDFHelper.HtmlFileToPDFBytes(args(1))
                ' The bytes mode writes no file and returns here, before the size and PDF/A report
                ' below that reads the output path in args(2).
                Console.WriteLine("HtmlFileToPDFBytes: " & data.Length & " bytes, " & System.Text.Encoding.ASCII.GetString(data, 0, 8))
                Return 0
            Case "text"
                Need(args, 3, "pdf-html text <html-text> <out.pdf>")
                Console.WriteLine("HtmlTextToPDFFile: " & PDFHelper.HtmlTextToPDFFile(args(1), args(2)))
            Case Else
                Need(args, 3, "pdf-html file <html-file> <out.pdf>")
                Console.WriteLine("HtmlFileToPDFFile: " & PDFHelper.HtmlFileToPDFFile(args(1), args(2)))
        End Select
        Console.WriteLine(args(2) & ": " & New FileInfo(args(2)).Length & " bytes | IsPDF_A: " & PDFHelper.IsPDF_A(args(2), Nothing))
        Return 0
    End Function

    <Command("pdf-check", "<pdf> [password]  PDFHelper.IsEncrypted and IsPDF_A")>
    Public Function Check(args As String()) As Integer
        Need(args, 1, "pdf-check <pdf> [password]")
        ' The optional second argument is the password for the PDF/A check; without it Nothing is
        ' passed.
        Console.WriteLine("IsEncrypted: " & PDFHelper.IsEncrypted(args(0)) & " | IsPDF_A: " & PDFHelper.IsPDF_A(args(0), If(args.Length > 1, args(1), Nothing)))
        Return 0
    End Function

    <Command("pdf-open", "<file>  PDFTronHelper.CreatePDFDocObject (.pdf, .tif/.tiff, .jpg/.png/.bmp/.gif/.exif): pages and encryption")>
    Public Function Open(args As String()) As Integer
        Need(args, 1, "pdf-open <file>")
        Dim doc = PDFTronHelper.CreatePDFDocObject(args(0))
        If doc Is Nothing Then
            Console.WriteLine("CreatePDFDocObject: null")
            Return 1
        End If
        Dim encrypted = PDFTronHelper.IsEncrypted(doc)
        ' The page count is read only when InitSecurityHandler returns True; otherwise the word
        ' locked is printed in its place.
        Console.WriteLine("Pages: " & If(PDFTronHelper.InitSecurityHandler(doc), CStr(doc.GetPageCount()), "locked") & " | IsEncrypted: " & encrypted)
        PDFTronHelper.ClosePDFDoc(doc)
        Return 0
    End Function

    <Command("pdf-unlock", "<pdf> [password]  PDFTronHelper.InitStdSecurityHandler (InitSecurityHandler without a password)")>
    Public Function Unlock(args As String()) As Integer
        Need(args, 1, "pdf-unlock <pdf> [password]")
        Dim doc = PDFTronHelper.CreatePDFDocObject(args(0))
        ' With a password the standard security handler gets it; without one the plain handler is
        ' tried, and the page count is printed only when the chosen call returns True.
        Dim opened = If(args.Length > 1, PDFTronHelper.InitStdSecurityHandler(doc, args(1)), PDFTronHelper.InitSecurityHandler(doc))
        Console.WriteLine("IsEncrypted: " & PDFTronHelper.IsEncrypted(doc) & " | opened: " & opened & If(opened, " | Pages: " & doc.GetPageCount(), ""))
        PDFTronHelper.ClosePDFDoc(doc)
        Return 0
    End Function
End Module
