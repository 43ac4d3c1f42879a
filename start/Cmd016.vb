' Console commands over the output library's document tools: TIFF and PDF merging, image
' conversion, splitting a PDF by its bookmarks, splitting and merging scanned pages, and a page
' preview. Each command turns its file arguments into full paths before handing them on. It then
' prints what the tool returned together with a check of the output, such as a page count, a file
' size or a list of file names.
Imports System.IO
Imports galvolin.common.out
Imports galvolin.common.ramain

''' <summary>Commands of 016/017_galvolincommonout: TIFF merge, image conversion (017's converter), PDF split by bookmarks, scan split/merge, page preview.</summary>
Public Module Cmd016

    ''' <summary>
    ''' Counts the pages along the page dimension; the image is disposed before returning, so the
    ''' file is released.
    ''' </summary>
    Private Function Frames(file As String) As Integer
        Using img = Drawing.Image.FromFile(file)
            Return img.GetFrameCount(Drawing.Imaging.FrameDimension.Page)
        End Using
    End Function

    <Command("out-tiff-merge", "<out.tif> <image>...  TiffDocumentsMerge: every page of the images into one multipage TIFF (LZW, 200 dpi)")>
    Public Function TiffMerge(args As String()) As Integer
        Need(args, 2, "out-tiff-merge <out.tif> <image>...")
        Dim merge As New TiffDocumentsMerge(New TiffDocumentProperties())
        For Each f In args.Skip(1)
            merge.Add(New MergeDocument(Path.GetFullPath(f)))
        Next
        ' After the merge result, the written file is opened again through Frames to count its
        ' pages.
        Console.WriteLine("Merge: " & merge.Merge(Path.GetFullPath(args(0))) & " | " & args(0) & ": " & Frames(args(0)) & " pages")
        Return 0
    End Function

    <Command("out-image-convert", "<src> <dst> <PDF|MULTIPAGESTIFF|FAXTIFF|PNG|JPG|BMP>  ImageFilesConversion.Convert (24 bpp, 200 dpi)")>
    Public Function ImageConvert(args As String()) As Integer
        Need(args, 3, "out-image-convert <src> <dst> <PDF|MULTIPAGESTIFF|FAXTIFF|PNG|JPG|BMP>")
        ' The type name is matched to FileType without regard to case, and an unknown name throws.
        Dim type = CType([Enum].Parse(GetType(FileType), args(2), True), FileType)
        ' Fax TIFF is written with 1 bit per pixel and every other type with 24.
        Dim bpp = If(type = FileType.FAXTIFF, 1, 24)
        Dim result = New FileConversionTypes.ImageFilesConversion().Convert(Path.GetFullPath(args(0)), Path.GetFullPath(args(1)), type, bpp, 200.0F, galvolin.common.contracts.PDFSpecification.PDFSpecification_1_4)
        ' Nothing from Convert means failure: "(nothing)" is printed and the exit code is 1;
        ' otherwise the size of the returned file is shown.
        Console.WriteLine("Convert: " & If(result, "(nothing)") & If(result Is Nothing, "", " | " & New FileInfo(result).Length & " bytes"))
        Return If(result Is Nothing, 1, 0)
    End Function

    <Command("out-pdf-bookmerge", "<out.pdf> <pdf>...  PDFDocumentsMerge: one PDF with a bookmark a document (named after the file)")>
    Public Function BookmarkMerge(args As String()) As Integer
        Need(args, 2, "out-pdf-bookmerge <out.pdf> <pdf>...")
        Dim merge As New PDFDocumentsMerge(False)
        For Each f In args.Skip(1)
            ' Each bookmark is named after its file without the extension, e.g. a.pdf gives "a".
            merge.Add(New MergeDocument(Path.GetFullPath(f), Path.GetFileNameWithoutExtension(f)))
        Next
        Console.WriteLine("Merge: " & merge.Merge(Path.GetFullPath(args(0))))
        Using doc As New pdftron.PDF.PDFDoc(Path.GetFullPath(args(0)))
            Console.WriteLine(args(0) & ": " & doc.GetPageCount() & " pages")
            ' Walks the top-level bookmarks with GetNext until there is none or it is no longer
            ' valid.
            Dim bm = doc.GetFirstBookmark()
            While bm IsNot Nothing AndAlso bm.IsValid()
                Console.WriteLine("  bookmark " & bm.GetTitle())
                bm = bm.GetNext()
            End While
        End Using
        Return 0
    End Function

    <Command("out-pdf-bmsplit", "<pdf> <dir> <max-bytes>  CPDFFileSplitterBMBased.split: parts along the bookmarks, each at most max-bytes")>
    Public Function BookmarkSplit(args As String()) As Integer
        Need(args, 3, "out-pdf-bmsplit <pdf> <dir> <max-bytes>")
        ' The target folder is created first; an existing folder is kept.
        Directory.CreateDirectory(args(1))
        Dim splitter As New CPDFFileSplitterBMBased() With {.spMaxFilePartSize = CLng(args(2))}
        Dim result = splitter.split(Path.GetFullPath(args(0)), Path.GetFullPath(args(1)))
        Console.WriteLine("split: " & result.ToString())
        ' Every PDF in the folder is listed, sorted by name, including any that were already
        ' there.
        For Each f In Directory.GetFiles(args(1), "*.pdf").OrderBy(Function(x) x)
            Console.WriteLine("  " & Path.GetFileName(f))
        Next
        Return 0
    End Function

    <Command("out-scan-split", "<image|pdf> <dir>  PageToFileSplitter.splitFileLT: one file a page (images through 017's splitter, as TIFF)")>
    Public Function ScanSplit(args As String()) As Integer
        Need(args, 2, "out-scan-split <image|pdf> <dir>")
        ' The source file is kept because ShouldDeleteAfterSplit is False.
        Dim splitter As New SplitAndMerge.PageToFileSplitter() With {.TheDestinationPath = Path.GetFullPath(args(1)), .ShouldDeleteAfterSplit = False}
        Console.WriteLine("pages: " & splitter.splitFileLT(Path.GetFullPath(args(0))))
        For Each f In splitter.TheSplittedFileList
            Console.WriteLine("  " & Path.GetFileName(f))
        Next
        ' Exit code 1 when the splitter produced no file.
        Return If(splitter.TheSplittedFileList.Count > 0, 0, 1)
    End Function

    <Command("out-scan-merge", "<dir> <page-file>...  AutoPageFileMerger: pages into documents of the pages' type, a black separator page (or a dummy separator file) closes one")>
    Public Function ScanMerge(args As String()) As Integer
        Need(args, 2, "out-scan-merge <dir> <page-file>...")
        ' The page files are kept because ShouldDeleteAfterMerge is False.
        Using merger As New SplitAndMerge.AutoPageFileMerger() With {.TheDestinationPath = Path.GetFullPath(args(0)), .ShouldDeleteAfterMerge = False}
            For Each f In args.Skip(1)
                Dim r = merger.addPageFile(Path.GetFullPath(f))
                ' A page that closes a document reports Finalized, and the name of the file just
                ' written is shown.
                Console.WriteLine(Path.GetFileName(f) & ": " & r.ToString() & If(r = SplitAndMerge.AutoPageFileMerger.TAddPageFileReturn.Finalized, " -> " & Path.GetFileName(merger.TheLastFinalizedFilename), ""))
            Next
            ' Closes the document still open after the last page file.
            Console.WriteLine("finalize: " & merger.finalizeFileNow() & " -> " & Path.GetFileName(merger.TheLastFinalizedFilename))
        End Using
        Return 0
    End Function

    <Command("out-image-preview", "<image> <out.png>  017's image renderer (ImageFilesRenderer): pages, page 1 size, page 1 drawn into a PNG")>
    Public Function Preview(args As String()) As Integer
        Need(args, 2, "out-image-preview <image> <out.png>")
        ' 017 is built into galvolin.common.out, which PreviewRendererFactory's plug-in scan (talrevik.central.generic.output.fileconversion.*.dll) does not take.
        Dim r = New ImageFilesRendererFactory().GetInstance()
        r.Filename = Path.GetFullPath(args(0))
        ' As the preview does: draw page 1 (RenderPage waits for the background load), then ask for its size.
        Using bmp As New Drawing.Bitmap(210, 297), g = Drawing.Graphics.FromImage(bmp)
            g.Clear(Drawing.Color.White)
            r.RenderPage(0, g, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
            bmp.Save(args(1), Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim size = r.GetPageSizePoints(0)
        Console.WriteLine(r.GetType().Name & ": " & r.CountPages & " page(s), page 1 " & size.Width & "x" & size.Height & " pt -> " & args(1))
        ' The renderer is released after its last use.
        r.ReleaseInstance()
        Return 0
    End Function
End Module
