' Represents a PDF document opened for splitting and merging, converting other formats to a
' temporary PDF when a file is attached. Setting Filename calls attachingFile, which resets the
' object, converts when needed and opens a SimplePDFDocument whose page count is cached. Pages are
' handed out as PDFSinglePageDoc objects through extractPage. saveToFile writes either a page
' range, by copying pages into a fresh PDFFileDocument, or the whole content, by merging the
' opened document with the appended pages. reset releases the open document and deletes the
' converted temporary file; Dispose calls it once.
Imports System.IO
Imports PDFNet

Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.fileConversion.pdf

Namespace SplitAndMerge

    ''' <summary>
    ''' This class defines an object, where a PDF filedocument might be used for all operations within the
    ''' splitting process.
    ''' </summary>
    Public Class PDFFileDocument
        Inherits FileDocument

        ''' <summary>
        ''' True only when attachingFile created a converted temporary file, which reset then
        ''' deletes; the attached original is never deleted.
        ''' </summary>
        Protected _bDeleteAttachedFile As Boolean = False
        Protected _sAttachedFile As String = ""
        Protected _theDocument As SimplePDFDocument = Nothing

        Public Sub New()
            MyBase.New()
            _theDocument = Nothing
            _sAttachedFile = ""
            _iPageCount = 0
        End Sub

#Region "Public properties"
        Public Overrides ReadOnly Property DefaultExt As String
            Get
                Return ".pdf"
            End Get
        End Property

        ''' <summary>
        ''' Setting the name does more than store it: it discards the current document and opens the
        ''' new file, so assigning the same name again reloads it.
        ''' </summary>
        Public Overrides Property Filename As String
            Get
                Return MyBase.Filename
            End Get
            Set(newFilename As String)
                Call attachingFile(newFilename)
            End Set
        End Property

        Public Overrides ReadOnly Property FileType As PreviewType
            Get
                Return contracts.PreviewType.Text
            End Get
        End Property

        ''' <summary>
        ''' Each access builds a new page object through extractPage and may return Nothing.
        ''' </summary>
        Default Public Overrides ReadOnly Property Page(iPgNr As Integer) As SinglePageDoc
            Get
                Return extractPage(iPgNr)
            End Get
        End Property

        ''' <summary>
        ''' Refreshes the cached count from the open document; with nothing open it returns the last
        ''' cached value, which is 0 after construction or a failed attach.
        ''' </summary>
        Public Overrides ReadOnly Property PageCount() As Integer
            Get
                If _theDocument IsNot Nothing Then
                    _iPageCount = _theDocument.ThePageCount
                End If
                Return _iPageCount
            End Get
        End Property
#End Region

#Region "Public functions"
        ''' <summary>
        ''' Creating and returning a new document object.
        ''' </summary>
        Public Overrides Function create() As FileDocument
            Return New PDFFileDocument
        End Function

        Public Overrides Sub saveToFile(ByVal iFromPgNr As Integer, ByVal iToPgNr As Integer, ByVal sFilename As String)

            Try
                If _theDocument Is Nothing Then Exit Sub

                ' A fresh document with nothing attached, so only the copied pages end up in the
                ' output through the single-file saveToFile.
                Dim pdfUtil As New PDFFileDocument

                ' Both ends are inclusive, and page numbers are passed unchanged to extractPage;
                ' pages that cannot be extracted are skipped.
                For iPgNr As Integer = iFromPgNr To iToPgNr
                    Dim thePDF As SinglePageDoc = Me.Page(iPgNr)
                    If thePDF IsNot Nothing Then
                        pdfUtil.appendPage(thePDF)
                    End If
                Next

                ' Errors are reported and swallowed, so callers get no exception when this
                ' overload fails.
                pdfUtil.saveToFile(sFilename)
            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
                Exit Sub
            End Try
        End Sub

        ''' <summary>
        ''' Saves the in memory content into a new file.
        ''' </summary>
        ''' <param name="sFilename">The full path and filename for the output.</param>
        Public Overrides Sub saveToFile(ByVal sFilename As String)
            Try
                Dim isFilename As String = ""
                Dim lstOriginalFiles As New List(Of String)

                Dim pdfMerger As New PDFDocumentsMerge
                pdfMerger.PDFSpecification = contracts.PDFSpecification.PDF1_7

                ' The opened document is saved to a temporary file first so that it becomes the
                ' first input of the merge, ahead of any appended pages.
                If _theDocument IsNot Nothing Then
                    isFilename = General.FileSystem.GetTempFile(Me.DefaultExt, "PFD")
                    _theDocument.saveToFile(isFilename)
                    lstOriginalFiles.Add(isFilename)
                    pdfMerger.Add(New MergeDocument(isFilename))
                End If

                Dim onlyPDFs As New List(Of SimplePDFDocument)
                For Each pgDoc In TheAppendedPages
                    ' Each appended page contributes the file behind its PDF form; pages without a
                    ' PDF form are left out.
                    Dim pdfDoc As SimplePDFDocument = pgDoc.AsPDF

                    If pdfDoc IsNot Nothing Then
                        pdfMerger.Add(New MergeDocument(pdfDoc.TheOriginalFilename))
                        onlyPDFs.Add(pdfDoc)
                    End If
                Next

                ' Nothing is written when neither an opened document nor any PDF page is
                ' available.
                If pdfMerger.Count > 0 Then
                    pdfMerger.merge(sFilename)
                End If

                ' The page PDFs are disposed before their files are deleted, then the temporary
                ' copy of the opened document is removed.
                For Each pdfToKill In onlyPDFs
                    isFilename = pdfToKill.TheOriginalFilename
                    pdfToKill.Dispose()
                    General.FileSystem.KillFile(isFilename, False)
                Next
                onlyPDFs.Clear()

                For Each origFile In lstOriginalFiles
                    General.FileSystem.KillFile(origFile, False)
                Next
                lstOriginalFiles.Clear()

                pdfMerger.Clear()

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
                ' Unlike the page-range overload, failures here are rethrown after being reported.
                Throw

            End Try
        End Sub
#End Region

#Region "Protected stuff"
        Protected Sub attachingFile(ByVal sFilename As String)
            Dim sConverted As String = sFilename
            Try
                ' Resetting first releases any earlier document and its temporary file before the
                ' new one is opened.
                Call reset()

                ' An empty name leaves the object empty, with no document and no base file name.
                If Len(sFilename) = 0 Then Exit Sub

                MyBase.Filename = sFilename

                Dim theExt As String = Path.GetExtension(sFilename).ToLower
                ' Only the extension decides whether conversion is needed; a non-PDF input is
                ' converted into a temporary PDF that this object then owns.
                If theExt <> ".pdf" Then
                    sConverted = General.FileSystem.GetTempFile(Me.DefaultExt, "PFD")
                    Using fctToFile As New FileConversion()
                        sConverted = fctToFile.ConvertToPDF(sFilename, sConverted)
                    End Using

                    If String.IsNullOrEmpty(sConverted) Then
                        ' Thrown when conversion yields no file; the Catch below reports it, so
                        ' the Filename setter itself does not throw and no document is opened.
                        Throw New System.NotSupportedException(sFilename)
                    Else
                        _sAttachedFile = sConverted.ToString
                        _bDeleteAttachedFile = True
                    End If
                End If

                _theDocument = New SimplePDFDocument(sConverted)
                _iPageCount = _theDocument.ThePageCount

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
                Exit Sub
            End Try
        End Sub

        Protected Function extractPage(ByVal iPgNr As Integer) As SinglePageDoc
            Dim thePage As SinglePageDoc = Nothing

            Try
                ' Without an opened document, or when the page cannot be found, Nothing is
                ' returned.
                If _theDocument Is Nothing Then Return thePage

                Dim pdfPage As SimplePDFPage = _theDocument.getPage(iPgNr)
                If pdfPage IsNot Nothing Then
                    thePage = New PDFSinglePageDoc(iPgNr, pdfPage)
                End If
            Catch ex As Exception
                Call Helper.ErrorMessage(ex)
            End Try

            Return thePage
        End Function

        Public Overrides Sub reset()
            Try
                MyBase.reset()

                ' Fields are cleared in Finally, so the object ends up empty even when disposing
                ' or deleting fails.
                If _theDocument IsNot Nothing Then _theDocument.Dispose()
                If _bDeleteAttachedFile Then
                    General.FileSystem.KillFile(_sAttachedFile, False)
                End If

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
                Exit Sub
            Finally
                _theDocument = Nothing
                _bDeleteAttachedFile = False
                _sAttachedFile = ""
            End Try
        End Sub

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
