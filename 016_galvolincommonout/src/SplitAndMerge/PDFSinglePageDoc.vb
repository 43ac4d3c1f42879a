' Wraps one page of a PDF, together with its logical page number, as a SinglePageDoc. The page can
' be saved on its own, rendered as an image, or exposed as a standalone PDF that is created lazily
' in a temporary file and cached. reset and Dispose release both the page and that cached PDF and
' delete the PDF's temporary file.
Imports System.IO
Imports PDFNet
Imports System.Drawing
Imports System.Drawing.Bitmap

Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.fileConversion.pdf
Imports galvolin.common.fileConversion.pdf

Namespace SplitAndMerge

    ''' <summary>
    ''' This class will define an object for a single page. The according base document must be an PDF type.
    ''' </summary>
    Public Class PDFSinglePageDoc
        Inherits SinglePageDoc

        ''' <summary>
        ''' Cached standalone PDF of this page, created on first AsPDF access; its file is temporary
        ''' and removed by reset.
        ''' </summary>
        Private _asPDFDoc As SimplePDFDocument = Nothing
        Private _thePage As SimplePDFPage = Nothing


        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Keeps the given page and number as they are; the page is disposed later by reset.
        ''' </summary>
        Public Sub New(ByVal iPgNr As Integer, ByRef thePage As SimplePDFPage)
            MyBase.New()
            Me._iLogicalPgNr = iPgNr
            Me._thePage = thePage
        End Sub


#Region "Public properties & functions"
        Public Overrides ReadOnly Property AsImage() As Image
            Get
                ' No caching: every access renders the page again.
                Return convertToImage()
            End Get
        End Property

        Public Overrides ReadOnly Property AsPDF() As SimplePDFDocument
            Get
                ' The first access writes the page to a temporary PDF; later accesses return the
                ' same object until reset.
                If _asPDFDoc Is Nothing Then
                    _asPDFDoc = convertToSimplePDFDocument()
                End If
                Return _asPDFDoc
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultExt As String
            Get
                Return ".pdf"
            End Get
        End Property

        Public Overrides ReadOnly Property FileType() As PreviewType
            Get
                Return contracts.PreviewType.Text
            End Get
        End Property

        Public Overrides Sub saveToFile(ByVal sFilename As String)
            Call _thePage.saveToFile(sFilename)
        End Sub

        Public Overrides Function create() As SinglePageDoc
            Return New PDFSinglePageDoc()
        End Function
#End Region

#Region "Public auxilaries"
        ''' <summary>
        ''' Releases the current page and cached PDF before taking over the new page.
        ''' </summary>
        Public Overridable Sub init(ByVal iPgNr As Integer, ByVal thePage As SimplePDFPage)
            Call reset()

            _thePage = thePage
            _iLogicalPgNr = iPgNr
        End Sub

        Public Overridable Sub reset()
            If _asPDFDoc IsNot Nothing Then
                ' The file name is read before Dispose so the temporary file can still be deleted
                ' afterwards.
                Dim sFilename As String = _asPDFDoc.TheOriginalFilename.ToString
                _asPDFDoc.Dispose()

                General.FileSystem.KillFile(sFilename, False)
            End If

            If _thePage IsNot Nothing Then
                _thePage.Dispose()
            End If

            ' -1 marks an object without a page.
            _iLogicalPgNr = -1
            _thePage = Nothing
            _asPDFDoc = Nothing
        End Sub

        Public Function convertToSimplePDFDocument() As SimplePDFDocument
            Dim thePDFDoc As SimplePDFDocument = Nothing
            ' Returns Nothing when saving produced no file or an error occurred.
            Dim theDestFile As String = General.FileSystem.GetTempFile(".pdf", "PDFD")

            Try
                Call saveToFile(theDestFile)
                If File.Exists(theDestFile) Then
                    thePDFDoc = New SimplePDFDocument(theDestFile)
                End If

            Catch ex As Exception
                Call Helper.ErrorMessage(ex)
            End Try

            Return thePDFDoc
        End Function

        Public Function convertToImage() As Image
            Dim thePic As Image = Nothing

            Try
                Dim sOriginFilename As String
                ' A single-page source file is rendered directly; otherwise the page is first
                ' written to its own temporary PDF.
                If _thePage.ThePDFDocument.ThePageCount = 1 Then
                    sOriginFilename = _thePage.ThePDFDocument.TheOriginalFilename
                Else
                    sOriginFilename = General.FileSystem.GetTempFile(".pdf", "PDFD")
                    Call saveToFile(sOriginFilename)
                End If

                Using pdfDoc As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
                    pdfDoc.Open(sOriginFilename)

                    ' The logical page number is passed unchanged as the page index for rendering;
                    ' errors leave the result Nothing.
                    thePic = pdfDoc.GetBitmap(_iLogicalPgNr)
                End Using

            Catch ex As Exception
                Call Helper.ErrorMessage(ex)
            End Try

            Return thePic
        End Function

#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' reset runs only on the first explicit disposal, before the base class is disposed.
            If Not Me.disposedValue Then
                If disposing Then
                    reset()

                End If
            End If
            Me.disposedValue = True
            MyBase.Dispose(disposing)

        End Sub

#End Region

    End Class

End Namespace
