' Starts the runtime on a copy of start data, builds blank PDFs of given millimetre sizes with
' NewPDFDocument, and checks merging, range insertion, single-page saving, rotation and library
' lookup through the interface GeneralPDFLib returns for existing files. Every test saves its
' result and opens it again, so the assertions check what reached the file and not the open
' document. Page indexes are zero-based and sizes come back in whole points, rounded: 210 × 297 mm
' is 595.3 × 841.9 pt, so 595 × 842, and 100 × 150 mm is 283.5 × 425.2 pt, so 283 × 425.
Imports System.IO
Imports galvolin.common.out
Imports galvolin.common.ramain
Imports galvolin.fileConversion.pdf
Imports Xunit

''' <summary>Tests of 018_galvolincommonout: existing PDFs merged, split and rotated through GeneralPDFLib's document.</summary>
Public Class Part018Tests

    Private Shared ReadOnly Dir As String

    Shared Sub New()
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        ' Each entry is split at the equals sign into a registry value name and a folder under ra,
        ' so DatPath points at ra\dat.
        For Each v In {"DatPath=dat", "NetRAPath=dat", "ExePath=exe", "ExeRA=exe"}
            reg.WriteUserInformationString("Global", v.Split("="c)(0), Path.Combine(ra, v.Split("="c)(1)))
        Next
        reg.WriteUserInformationString("Global", "BenutzerNummer", "1")
        RARuntime.Instance.RARefresh()
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini())
        ' Dir is the copy's root, the parent of ra, where all test PDFs are written.
        Dir = Path.GetDirectoryName(ra)
    End Sub

    ''' <summary>A PDF of blank pages of the given sizes in millimetres, written by the output library's PDF writer.</summary>
    Private Shared Function Pdf(name As String, ParamArray sizesMm As Integer()) As String
        Dim file = Path.Combine(Dir, name)
        Using doc As New NewPDFDocument()
            doc.ScaleMode = NewPDFDocument.EnumScaleMode.Millimeters
            ' Sizes come as width, height pairs; an odd count makes sizesMm(i + 1) run past the
            ' end on the last step.
            For i = 0 To sizesMm.Length - 1 Step 2
                doc.AddPage(sizesMm(i), sizesMm(i + 1))
            Next
            doc.Save(file)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' The opened document goes to the caller, which disposes it with Using.
    ''' </summary>
    Private Shared Function Open(file As String) As IExistingPDFFileDocument
        Dim doc = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
        doc.Open(file)
        Return doc
    End Function

    <Fact>
    Public Sub Merge_AppendsThePagesOfTheSecondDocumentInOrder()
        Dim target = Path.Combine(Dir, "merged.pdf")
        Using first = Open(Pdf("a.pdf", 210, 297, 210, 297)), second = Open(Pdf("b.pdf", 100, 150, 148, 210))
            ' Position -1 appends after the last page, and 0 to CountPages - 1 takes the whole
            ' second document, so the result has 2 + 2 pages.
            Assert.True(first.InsertPages(second, -1, 0, second.CountPages - 1, True))
            first.Save(target)
        End Using
        Using merged = Open(target)
            Assert.Equal(4, merged.CountPages)
            Assert.Equal(New Drawing.Size(595, 842), merged.GetPageSizePoints(1))
            Assert.Equal(New Drawing.Size(283, 425), merged.GetPageSizePoints(2))
            Assert.Equal(New Drawing.Size(420, 595), merged.GetPageSizePoints(3))
        End Using
    End Sub

    <Fact>
    Public Sub InsertPages_BeforeAPageAndOnlyTheRangeGiven()
        Dim target = Path.Combine(Dir, "inserted.pdf")
        Using first = Open(Pdf("c.pdf", 210, 297, 210, 297)), second = Open(Pdf("d.pdf", 100, 150, 148, 210, 50, 50))
            ' Second's pages 1 to 2 (148 × 210 and 50 × 50 mm) go in before first's page 1, giving
            ' A4, 420 × 595, 142 × 142, A4; 50 mm is 141.7 pt, so 142.
            first.InsertPages(second, 1, 1, 2, False)
            first.Save(target)
        End Using
        Using merged = Open(target)
            Assert.Equal(4, merged.CountPages)
            Assert.Equal(New Drawing.Size(420, 595), merged.GetPageSizePoints(1))
            Assert.Equal(New Drawing.Size(142, 142), merged.GetPageSizePoints(2))
            Assert.Equal(New Drawing.Size(595, 842), merged.GetPageSizePoints(3))
        End Using
    End Sub

    <Fact>
    Public Sub Split_SavesOnePageAFileFromZeroBasedNumbers()
        Dim target = Path.Combine(Dir, "page2.pdf")
        Using doc = Open(Pdf("e.pdf", 210, 297, 100, 150))
            ' Index 1 is the second page, the 100 × 150 mm one.
            Assert.True(doc.SavePageToFile(1, target))
        End Using
        Using page = Open(target)
            Assert.Equal(1, page.CountPages)
            Assert.Equal(New Drawing.Size(283, 425), page.GetPageSizePoints(0))
        End Using
    End Sub

    <Fact>
    Public Sub Rotation_IsKeptModulo360AndSaved()
        Dim target = Path.Combine(Dir, "rotated.pdf")
        Using doc = Open(Pdf("f.pdf", 210, 297, 210, 297))
            ' 450 degrees is kept as 90, that is 450 mod 360; page 0 is not touched and stays at
            ' 0.
            doc.SetPageRotation(1, 450)
            doc.Save(target)
        End Using
        Using doc = Open(target)
            Assert.Equal(0, doc.GetPageRotation(0))
            Assert.Equal(90, doc.GetPageRotation(1))
        End Using
    End Sub

    <Fact>
    Public Sub LibraryName_MustMatchExactly()
        ' The name is compared case-sensitively, and a name without a library gives Nothing.
        Assert.NotNull(GeneralPDFLib.CreateExistingPDFFileDocInstFor("PDFTron"))
        Assert.Null(GeneralPDFLib.CreateExistingPDFFileDocInstFor("pdftron"))
        Assert.Null(GeneralPDFLib.CreateExistingPDFFileDocInstFor("Ghostscript"))
    End Sub
End Class
