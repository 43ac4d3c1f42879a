' Splits an existing PDF with PDFsharp. SimplePDFDocument loads the whole file into memory, and
' SimplePDFPage holds only its document and a zero-based page number. Both ways of saving go
' through SavePages, which copies an inclusive page range into a new PdfDocument with the source's
' version and writes it. A page can only be saved while its document is still undisposed.
Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace fileConversion.pdf

    ''' <summary>
    ''' An existing PDF read for splitting (galvolin.common.out.SplitAndMerge): its pages (zero-based)
    ''' can be saved, alone or all, as new files (PDFsharp).
    ''' </summary>
    Public Class SimplePDFDocument
        Implements IDisposable

        Private _doc As PdfDocument
        Public ReadOnly Property TheOriginalFilename As String

        Public Sub New(ByVal filename As String)
            TheOriginalFilename = filename
            ' The bytes are read first, so the PDF comes from a memory stream rather than the
            ' file; Import mode lets AddPage copy its pages into other documents.
            _doc = PdfReader.Open(New MemoryStream(File.ReadAllBytes(filename)), PdfDocumentOpenMode.Import)
        End Sub

        Public ReadOnly Property ThePageCount As Integer
            Get
                Return _doc.PageCount
            End Get
        End Property

        ''' <summary>The page iPgNr (zero-based); Nothing outside the document.</summary>
        Public Function getPage(ByVal iPgNr As Integer) As SimplePDFPage
            If iPgNr < 0 OrElse iPgNr >= _doc.PageCount Then Return Nothing
            Return New SimplePDFPage(Me, iPgNr)
        End Function

        Public Sub saveToFile(ByVal sFilename As String)
            ' For a 3-page document this copies pages 0 to 2.
            SavePages(0, _doc.PageCount - 1, sFilename)
        End Sub

        ''' <summary>
        ''' The range is inclusive and not checked: SavePages(2, 2, name) writes page 2 alone.
        ''' </summary>
        Friend Sub SavePages(ByVal iFrom As Integer, ByVal iTo As Integer, ByVal sFilename As String)
            Using target As New PdfDocument()
                target.Version = _doc.Version
                For i = iFrom To iTo
                    target.AddPage(_doc.Pages(i))
                Next
                target.Save(sFilename)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _doc IsNot Nothing Then _doc.Dispose()
            ' Afterwards ThePageCount, getPage and SavePages fail on the Nothing document.
            _doc = Nothing
        End Sub
    End Class

    ''' <summary>One page of a SimplePDFDocument.</summary>
    Public Class SimplePDFPage
        Implements IDisposable

        Public ReadOnly Property ThePDFDocument As SimplePDFDocument
        Public ReadOnly Property ThePageNumber As Integer

        Public Sub New(ByVal document As SimplePDFDocument, ByVal iPgNr As Integer)
            ThePDFDocument = document
            ThePageNumber = iPgNr
        End Sub

        ''' <summary>Writes this page alone as a PDF file.</summary>
        Public Sub saveToFile(ByVal sFilename As String)
            ThePDFDocument.SavePages(ThePageNumber, ThePageNumber, sFilename)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
