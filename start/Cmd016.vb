Imports System.IO
Imports galvolin.common.out
Imports galvolin.common.ramain

''' <summary>Commands of 016/017_galvolincommonout: TIFF merge, image conversion (017's converter), PDF split by bookmarks.</summary>
Public Module Cmd016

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
        Console.WriteLine("Merge: " & merge.Merge(Path.GetFullPath(args(0))) & " | " & args(0) & ": " & Frames(args(0)) & " pages")
        Return 0
    End Function

    <Command("out-image-convert", "<src> <dst> <PDF|MULTIPAGESTIFF|FAXTIFF|PNG|JPG|BMP>  ImageFilesConversion.Convert (24 bpp, 200 dpi)")>
    Public Function ImageConvert(args As String()) As Integer
        Need(args, 3, "out-image-convert <src> <dst> <PDF|MULTIPAGESTIFF|FAXTIFF|PNG|JPG|BMP>")
        Dim type = CType([Enum].Parse(GetType(FileType), args(2), True), FileType)
        Dim bpp = If(type = FileType.FAXTIFF, 1, 24)
        Dim result = New FileConversionTypes.ImageFilesConversion().Convert(Path.GetFullPath(args(0)), Path.GetFullPath(args(1)), type, bpp, 200.0F, galvolin.common.contracts.PDFSpecification.PDFSpecification_1_4)
        Console.WriteLine("Convert: " & If(result, "(nothing)") & If(result Is Nothing, "", " | " & New FileInfo(result).Length & " bytes"))
        Return If(result Is Nothing, 1, 0)
    End Function

    <Command("out-pdf-bookmerge", "<out.pdf> <pdf>...  PDFDocumentsMerge: one PDF with a bookmark a document (named after the file)")>
    Public Function BookmarkMerge(args As String()) As Integer
        Need(args, 2, "out-pdf-bookmerge <out.pdf> <pdf>...")
        Dim merge As New PDFDocumentsMerge(False)
        For Each f In args.Skip(1)
            merge.Add(New MergeDocument(Path.GetFullPath(f), Path.GetFileNameWithoutExtension(f)))
        Next
        Console.WriteLine("Merge: " & merge.Merge(Path.GetFullPath(args(0))))
        Using doc As New pdftron.PDF.PDFDoc(Path.GetFullPath(args(0)))
            Console.WriteLine(args(0) & ": " & doc.GetPageCount() & " pages")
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
        Directory.CreateDirectory(args(1))
        Dim splitter As New CPDFFileSplitterBMBased() With {.spMaxFilePartSize = CLng(args(2))}
        Dim result = splitter.split(Path.GetFullPath(args(0)), Path.GetFullPath(args(1)))
        Console.WriteLine("split: " & result.ToString())
        For Each f In Directory.GetFiles(args(1), "*.pdf").OrderBy(Function(x) x)
            Console.WriteLine("  " & Path.GetFileName(f))
        Next
        Return 0
    End Function
End Module
