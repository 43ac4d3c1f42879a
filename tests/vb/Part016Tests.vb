' Tests the output library's split-and-merge, PDF merging and image preview on files made inside
' the test. The shared constructor points the registry at a copied data tree, loads the runtime,
' and keeps the copy's root in Dir as the working folder. Scan writes a multipage 8-bit grey TIFF
' byte by byte, so page content, size and resolution are fixed by the test. The split-and-merge
' fact feeds a three-page scan whose middle page is black through the splitter and then, page by
' page, through the merger.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports galvolin.common.out
Imports galvolin.common.out.SplitAndMerge
Imports galvolin.common.ramain
Imports Xunit

''' <summary>Tests of 016/017_galvolincommonout (one assembly): a scan split into pages and merged back at its separator page, PDFs merged with bookmarks, image pages previewed.</summary>
Public Class Part016Tests

    Private Shared ReadOnly Dir As String

    Shared Sub New()
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        For Each v In {"DatPath=dat", "NetRAPath=dat", "ExePath=exe", "ExeRA=exe"}
            reg.WriteUserInformationString("Global", v.Split("="c)(0), Path.Combine(ra, v.Split("="c)(1)))
        Next
        reg.WriteUserInformationString("Global", "BenutzerNummer", "1")
        RARuntime.Instance.RARefresh()
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini())
        Dir = Path.GetDirectoryName(ra)
    End Sub

    ''' <summary>A scan as a multipage TIFF (8-bit grey, uncompressed, 200 dpi): a black page where given, else a white page with a bar of text.</summary>
    Private Shared Function Scan(name As String, ParamArray black As Boolean()) As String
        ' 100 × 140 pixels at 200 dpi; the renderer fact converts this into a page size in points.
        Const Wd As Integer = 100, H As Integer = 140
        Dim file = Path.Combine(Dir, name)
        Using w As New BinaryWriter(IO.File.Create(file))
            ' The header fills the first four bytes; the zero after it holds the place of the
            ' first directory offset at byte 4, patched once that directory is written.
            w.Write(&H2A4949) : w.Write(0)
            ' Position where the offset of the next page's directory must be written: byte 4 for
            ' the first page, then the end of each directory.
            Dim link = 4L
            For Each b In black
                ' Start of this page's pixel strip, stored in tag 273.
                Dim data = CInt(w.BaseStream.Position)
                For y = 0 To H - 1
                    For x = 0 To Wd - 1
                        ' A black page is all 0; otherwise 255 with a black bar at rows 10–19 and
                        ' columns 10–74.
                        w.Write(If(b OrElse (y >= 10 AndAlso y < 20 AndAlso x >= 10 AndAlso x < 75), CByte(0), CByte(255)))
                    Next
                Next
                ' The rational 200/1 is stored here, before the directory, because tags 282 and
                ' 283 point to it by offset.
                Dim res = CInt(w.BaseStream.Position)
                w.Write(200) : w.Write(1)
                Dim ifd = w.BaseStream.Position
                ' Writes this directory's offset into the previous link, then returns to the end
                ' to write the directory itself.
                w.BaseStream.Position = link : w.Write(CInt(ifd)) : w.BaseStream.Position = ifd
                ' Tag, type (4 long, 5 rational), value: size, 8 bit, uncompressed, grey, strip, 200 dpi.
                Dim tags = {256, 4, Wd, 257, 4, H, 258, 4, 8, 259, 4, 1, 262, 4, 1, 273, 4, data, 277, 4, 1, 278, 4, H, 279, 4, Wd * H, 282, 5, res, 283, 5, res}
                ' 33 values in triples give 11 entries.
                w.Write(CShort(tags.Length \ 3))
                For i = 0 To tags.Length - 1 Step 3
                    ' Each entry is a 2-byte tag, a 2-byte type, a count of 1, and a 4-byte value,
                    ' which is an offset for the two rational tags.
                    w.Write(CShort(tags(i))) : w.Write(CShort(tags(i + 1))) : w.Write(1) : w.Write(tags(i + 2))
                Next
                ' A zero next-offset ends the chain unless another page follows and patches it.
                link = w.BaseStream.Position : w.Write(0)
            Next
        End Using
        Return file
    End Function

    <Fact>
    Public Sub ScanIsSplitIntoPagesAndMergedBackIntoOneDocumentBeforeAndOneAfterTheBlackPage()
        Dim d = Directory.CreateDirectory(Path.Combine(Dir, "scan")).FullName
        Dim splitter As New PageToFileSplitter() With {.TheDestinationPath = d, .ShouldDeleteAfterSplit = False}
        ' One page file per frame: three flags give three files.
        Assert.Equal(3, splitter.splitFileLT(Scan("scan.tif", False, True, False)))
        Using merger As New AutoPageFileMerger() With {.TheDestinationPath = d, .ShouldDeleteAfterMerge = False}
            ' The black page finalizes the document collected before it; the pages on either side
            ' are only collected.
            Dim results = splitter.TheSplittedFileList.ToList().Select(Function(f) merger.addPageFile(f)).ToArray()
            Assert.Equal(New AutoPageFileMerger.TAddPageFileReturn() {AutoPageFileMerger.TAddPageFileReturn.Collected, AutoPageFileMerger.TAddPageFileReturn.Finalized,
                          AutoPageFileMerger.TAddPageFileReturn.Collected}, results)
            Dim first = merger.TheLastFinalizedFilename
            ' Flushes the third page, still collected, into a second document.
            Assert.True(merger.finalizeFileNow())
            Assert.NotEqual(first, merger.TheLastFinalizedFilename)
            For Each doc In {first, merger.TheLastFinalizedFilename}
                Using img = Image.FromFile(doc)
                    ' Each document holds one page, so the black separator page goes into neither.
                    Assert.Equal(1, img.GetFrameCount(FrameDimension.Page))
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PdfsAreMergedWithABookmarkADocument()
        Dim files As New List(Of String)
        For Each pages In {2, 3}
            Dim f = Path.Combine(Dir, "doc" & pages & ".pdf")
            Using doc As New galvolin.fileConversion.pdf.NewPDFDocument() With {.ScaleMode = galvolin.fileConversion.pdf.NewPDFDocument.EnumScaleMode.Millimeters}
                ' A4 in millimetres; the two files have 2 and 3 pages.
                For i = 1 To pages : doc.AddPage(210, 297) : Next
                doc.Save(f)
            End Using
            files.Add(f)
        Next
        Dim merge As New PDFDocumentsMerge(False)
        For Each f In files
            merge.Add(New MergeDocument(f, Path.GetFileNameWithoutExtension(f)))
        Next
        Dim target = Path.Combine(Dir, "merged.pdf")
        Assert.True(merge.Merge(target))
        Using doc As New pdftron.PDF.PDFDoc(target)
            ' 2 + 3 pages, with one bookmark per file, titled by its file name in the order added.
            Assert.Equal(5, doc.GetPageCount())
            Assert.Equal("doc2", doc.GetFirstBookmark().GetTitle())
            Assert.Equal("doc3", doc.GetFirstBookmark().GetNext().GetTitle())
        End Using
    End Sub

    <Fact>
    Public Sub ImageRendererCountsThePagesAndSizesThemFromTheirResolution()
        Dim r = New ImageFilesRendererFactory().GetInstance()
        r.Filename = Scan("preview.tif", False, True)
        Using bmp As New Bitmap(50, 70), g = Graphics.FromImage(bmp)
            r.RenderPage(0, g, New Rectangle(0, 0, 50, 70))
        End Using
        Assert.Equal(2, r.CountPages)
        ' 100 / 200 × 72 = 36 and 140 / 200 × 72 = 50.4, which gives 36 × 50 points.
        Assert.Equal(New Size(36, 50), r.GetPageSizePoints(0))
        r.ReleaseInstance()
    End Sub
End Class
