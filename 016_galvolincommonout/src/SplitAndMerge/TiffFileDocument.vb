' Reads and writes multi-page TIFF files for the split-and-merge documents. TiffFileDocument opens
' a file as a multi-frame Bitmap, first converting the file to a temporary TIFF when it is not
' one. It serves the frames as cached TiffSinglePageDoc objects, followed by any pages in the base
' page list. Saving re-encodes a page range into a new multi-frame TIFF with the GDI+ TIFF
' encoder. TiffSinglePageDoc keeps its page image in its own temporary file, hands out a freshly
' loaded Image on each read, and builds a PDF copy on demand. Both classes release their images
' and delete their temporary files in reset, which Dispose calls.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports galvolin.common.xptrace

Namespace SplitAndMerge
    Friend Class TiffFileDocument
        Inherits FileDocument

#Region "members"
#Region "'protected' members"
        ''' <summary>
        ''' Pages already taken from the open Bitmap, keyed by zero-based frame index. Repeated
        ''' requests get the same object, and reset disposes it.
        ''' </summary>
        Protected _dicPageCache As Dictionary(Of Integer, SinglePageDoc) = New Dictionary(Of Integer, SinglePageDoc)
        ''' <summary>
        ''' Set only when a non-TIFF source was converted; reset deletes that temporary TIFF and
        ''' clears both fields.
        ''' </summary>
        Protected _bDeleteAttachedFile As Boolean = False
        Protected _sAttachedFile As String = ""
        ''' <summary>
        ''' The open multi-frame source. It keeps its file in use until reset disposes it.
        ''' </summary>
        Protected _theDocument As Bitmap = Nothing
#End Region
#End Region

        Public Sub New()
            _theDocument = Nothing
            _iPageCount = 0
        End Sub

#Region "properties"

        Public Overrides ReadOnly Property DefaultExt() As String
            Get
                Return ".tif"
            End Get
        End Property

        Public Overrides Property Filename() As String
            Get
                Return MyBase.Filename
            End Get
            Set(ByVal value As String)
                ' Assigning a name reloads the whole document; attachingFile first releases the
                ' previous pages, cache and temporary file.
                attachingFile(value)
            End Set
        End Property

        Public Overrides ReadOnly Property FileType() As contracts.PreviewType
            Get
                Return contracts.PreviewType.TIFF
            End Get
        End Property

        Default Public Overrides ReadOnly Property Page(ByVal iPgNr As Integer) As SinglePageDoc
            Get
                Return extractPage(iPgNr)
            End Get
        End Property

        Public Overrides ReadOnly Property PageCount() As Integer
            Get
                Return _iPageCount
            End Get
        End Property
#End Region

#Region "methods"

#Region "'public' methods"
        Public Overrides Function create() As FileDocument
            Return New TiffFileDocument
        End Function

        Public Overrides Sub saveToFile(ByVal iFromPgNr As Integer, ByVal iToPgNr As Integer, ByVal sFilename As String)
            Try
                CreateTIF(sFilename, iFromPgNr, iToPgNr)
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try
        End Sub

        Public Overrides Sub saveToFile(ByVal sFilename As String)
            Try
                CreateTIF(sFilename, 0, PageCount - 1)
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try
        End Sub

#End Region

#Region "'protected' methods"
        ''' <summary>
        ''' Resets the document, then opens the file and sets the page count to its frame count. An
        ''' empty name stops right after the reset. Any failure is only reported, so the document
        ''' can end up with a Filename but no open pages.
        ''' </summary>
        Protected Sub attachingFile(ByVal sFilename As String)
            Dim sAttachFilename As String = sFilename
            Try
                reset()

                If Len(sFilename) = 0 Then Exit Sub
                ' The caller's name is kept as Filename even when the pages are read from a
                ' converted temporary file.
                MyBase.Filename = sFilename

                'bug 21058
                'it could be that an tif is loaded with extension JPG
                '---->>>> first check if this like this and convert if needed
                If ramain.RAFileHelper.GetFileType(sFilename, "") <> ramain.FileType.TIFF Then
                    'bug 21058
                    'attachingFile method is used to load a stream from another source and is probably not 
                    'causing the usage of temp files so the TEMP for TiffSinglePageDoc is used
                    sAttachFilename = General.FileSystem.GetTempFile(DefaultExt, "TFD")
                    Dim fileConverter As FileConversion = New FileConversion
                    fileConverter.UseTransparentBit = False
                    ' ConvertToTIF returns the path it actually wrote. An empty result means the
                    ' conversion failed; it is raised as NotSupportedException, which the Catch
                    ' below reports.
                    sAttachFilename = fileConverter.ConvertToTIF(sFilename, sAttachFilename)
                    If String.IsNullOrEmpty(sAttachFilename) Then
                        Throw New NotSupportedException(sFilename)
                    End If
                    _bDeleteAttachedFile = True
                    _sAttachedFile = sAttachFilename.ToString
                End If


                ' sAttachFilename is the original path for TIFF input and the converted temporary
                ' file otherwise.
                _theDocument = New Bitmap(sAttachFilename)
                _iPageCount = _theDocument.GetFrameCount(Imaging.FrameDimension.Page)
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Indices below the frame count of the open file map to frames. Higher indices are shifted
        ''' down by that count into _lstSinglePages, so with 3 frames and PageCount 5, page 4 is
        ''' list entry 1. Without an open file the index goes straight into the list, which is how a
        ''' document made by create() and filled by appendPage serves its pages. Indices at or
        ''' beyond PageCount return Nothing.
        ''' </summary>
        Protected Function extractPage(ByVal iPgNr As Integer) As SinglePageDoc
            Dim result As SinglePageDoc = Nothing
            Try
                If iPgNr >= PageCount Then Return result

                If _theDocument IsNot Nothing Then
                    Dim iCountInDoc As Integer = _theDocument.GetFrameCount(Imaging.FrameDimension.Page)
                    If iPgNr < iCountInDoc Then
                        'if found in cache return
                        If _dicPageCache.ContainsKey(iPgNr) Then
                            result = _dicPageCache(iPgNr)
                        Else
                            ' The frame is selected on the shared Bitmap and then copied, so the
                            ' cached page does not change when another frame is selected later.
                            _theDocument.SelectActiveFrame(Imaging.FrameDimension.Page, iPgNr)
                            Dim bmp As New Bitmap(_theDocument)
                            ' The page takes ownership of bmp: its constructor saves it to a
                            ' temporary file and disposes it.
                            result = New TiffSinglePageDoc(iPgNr, bmp)
                            _dicPageCache.Add(iPgNr, result)
                        End If
                        Return result
                    Else
                        iPgNr -= iCountInDoc
                    End If
                End If


                'here the page has to be in list:
                If iPgNr < _lstSinglePages.Count Then
                    'so take it
                    result = _lstSinglePages(iPgNr)
                End If
            Catch ex As Exception
                Helper.ErrorMessage(ex)
            End Try
            Return result
        End Function
#Region "will be outsource to API"

        ''' <summary>
        ''' File.Create overwrites any existing file, and Using closes it even on failure. An empty
        ''' list returns False and leaves an empty file.
        ''' </summary>
        Protected Function CreateTIF(ByVal lstImages As List(Of Image), ByVal sFilename As String) As Boolean
            Dim bResult As Boolean = False

            Using fs As FileStream = File.Create(sFilename)
                bResult = createMultiFrameTIFF(lstImages, DirectCast(fs, Stream))
                fs.Flush()
                fs.Close()

            End Using

            Return bResult
        End Function

        ''' <summary>
        ''' Encodes pages iFromPgNr..iToPgNr inclusive into one multi-frame TIFF. A copy of the
        ''' first page is saved with MultiFrame, each later page is appended with
        ''' FrameDimensionPage, and a final Flush completes the file. For 2..4 this writes pages 2,
        ''' 3 and 4 as three frames. Errors are reported and return False. An empty document returns
        ''' True without creating a file.
        ''' </summary>
        Protected Function CreateTIF(ByVal sFilename As String, ByVal iFromPgNr As Integer, ByVal iToPgNr As Integer) As Boolean
            If PageCount <= 0 Then
                Return True
            End If
            Dim fs As FileStream = Nothing
            Dim ep As EncoderParameters = Nothing
            Dim ic As ImageCodecInfo = Nothing
            Dim i As Integer = 0
            Dim bm As Bitmap = Nothing
            Dim eSaveFlag As EncoderParameter = Nothing
            Dim Img As Image = Nothing
            Try
                fs = File.Create(sFilename)
                ep = New EncoderParameters(1)

                ic = GetEncoderInfo("image/tiff")


                ' AsImage returns a new Image on each call, so each page image is disposed right
                ' after it is written; bm keeps its own copy of the first page for the whole
                ' encoding.
                Img = Page(iFromPgNr).AsImage
                bm = New Bitmap(Img)

                For iPg As Integer = iFromPgNr To iToPgNr
                    If i = 0 Then
                        eSaveFlag = New EncoderParameter(Encoder.SaveFlag, EncoderValue.MultiFrame)
                        ep.Param(0) = eSaveFlag
                        bm.Save(fs, ic, ep)
                        eSaveFlag.Dispose()
                    Else
                        Img = Page(iPg).AsImage
                        eSaveFlag = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                        ep.Param(0) = eSaveFlag
                        bm.SaveAdd(Img, ep)
                        eSaveFlag.Dispose()
                    End If
                    Img.Dispose()
                    i += 1
                Next

                eSaveFlag = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)
                ep.Param(0) = eSaveFlag
                ' The closing Flush must follow the last SaveAdd; the multi-frame file is
                ' completed only by this step.
                bm.SaveAdd(ep)


            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                Return False
            Finally
                If bm IsNot Nothing Then
                    bm.Dispose()
                End If
                If eSaveFlag IsNot Nothing Then
                    eSaveFlag.Dispose()
                End If
                If ep IsNot Nothing Then
                    ep.Dispose()
                End If
                ' The stream is closed in Finally, on success and on failure alike.
                If fs IsNot Nothing Then
                    fs.Flush()
                    fs.Close()
                End If

            End Try
            Return True
        End Function

        ''' <summary>
        ''' Writes every frame of every image, in list order, to the given stream and leaves the
        ''' stream open for the caller. bm is copied from the first image before any frame is
        ''' selected, so that copy supplies the first frame, and all later frames are appended from
        ''' the source images. Images with 2 and 3 frames yield 5 frames. An empty list returns
        ''' False without writing anything.
        ''' </summary>
        Protected Function createMultiFrameTIFF(ByVal lstImages As List(Of Image), ByRef strm As System.IO.Stream) As Boolean
            If lstImages.Count = 0 Then
                Return False
            End If
            Dim ep As EncoderParameters = New EncoderParameters(1)

            Dim ic As ImageCodecInfo = GetEncoderInfo("image/tiff")
            Dim i As Integer = 0
            Dim fs As System.IO.Stream = strm
            Dim bm As System.Drawing.Bitmap = New Bitmap(lstImages(0))
            For Each pg As Image In lstImages
                For j As Integer = 0 To pg.GetFrameCount(Imaging.FrameDimension.Page) - 1
                    pg.SelectActiveFrame(Imaging.FrameDimension.Page, j)

                    Dim eSaveFlag As EncoderParameter
                    If i = 0 Then
                        eSaveFlag = New EncoderParameter(Encoder.SaveFlag, EncoderValue.MultiFrame)
                        ep.Param(0) = eSaveFlag
                        bm.Save(fs, ic, ep)
                        eSaveFlag.Dispose()
                    Else
                        eSaveFlag = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                        ep.Param(0) = eSaveFlag
                        bm.SaveAdd(pg, ep)
                        eSaveFlag.Dispose()
                    End If
                    i += 1

                Next
            Next
            Dim eFlush As EncoderParameter = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)
            ep.Param(0) = eFlush
            bm.SaveAdd(ep)
            bm.Dispose()
            eFlush.Dispose()

            ep.Dispose()
            Return True
        End Function

        ''' <summary>
        ''' Same encoding as the stream overload, but into a new MemoryStream. The stream is
        ''' returned with its position at the end of the written data, so a reader must rewind it
        ''' first. An empty list returns Nothing.
        ''' </summary>
        Public Function createMultiFrameTIFF(ByVal lstImages As List(Of Image)) As MemoryStream
            If lstImages.Count = 0 Then
                Return Nothing
            End If
            Dim ep As EncoderParameters = New EncoderParameters(1)

            Dim ic As ImageCodecInfo = GetEncoderInfo("image/tiff")
            Dim i As Integer = 0
            Dim fs As MemoryStream = New MemoryStream
            Dim bm As Bitmap = New Bitmap(lstImages(0))
            For Each pg As Image In lstImages
                For j As Integer = 0 To pg.GetFrameCount(Imaging.FrameDimension.Page) - 1
                    pg.SelectActiveFrame(Imaging.FrameDimension.Page, j)

                    Dim eSaveFlag As EncoderParameter
                    If i = 0 Then
                        eSaveFlag = New EncoderParameter(Encoder.SaveFlag, EncoderValue.MultiFrame)
                        ep.Param(0) = eSaveFlag
                        bm.Save(fs, ic, ep)
                        eSaveFlag.Dispose()
                    Else
                        eSaveFlag = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                        ep.Param(0) = eSaveFlag
                        bm.SaveAdd(pg, ep)
                        eSaveFlag.Dispose()
                    End If
                    i += 1

                Next
            Next
            Dim eFlush As EncoderParameter = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)
            ep.Param(0) = eFlush
            bm.SaveAdd(ep)
            bm.Dispose()
            eFlush.Dispose()

            ep.Dispose()

            Return fs
        End Function

        ''' <summary>
        ''' Searches the installed GDI+ encoders one by one for the MIME type. Returns Nothing when
        ''' none matches.
        ''' </summary>
        Protected Function GetEncoderInfo(ByVal sMimeType As String) As ImageCodecInfo
            Dim j As Integer = 0
            Dim encoders As ImageCodecInfo()
            encoders = ImageCodecInfo.GetImageEncoders()
            For j = 0 To encoders.Length - 1 Step 1
                If encoders(j).MimeType = sMimeType Then
                    Return encoders(j)
                End If
            Next
            Return Nothing
        End Function

#End Region

        ''' <summary>
        ''' Disposes the cached pages and the open Bitmap, then deletes a converted temporary TIFF.
        ''' Finally clears those fields even when a step throws, so a second reset neither disposes
        ''' the Bitmap nor deletes the file again.
        ''' </summary>
        Public Overrides Sub reset()

            Try
                MyBase.reset()

                For Each objBitmap As KeyValuePair(Of Integer, SinglePageDoc) In _dicPageCache
                    objBitmap.Value.Dispose()
                Next
                _dicPageCache.Clear()

                If _theDocument IsNot Nothing Then
                    _theDocument.Dispose()
                End If


                If _bDeleteAttachedFile = True Then
                    General.FileSystem.KillFile(_sAttachedFile, True)
                End If
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            Finally
                _theDocument = Nothing
                _bDeleteAttachedFile = False
                _sAttachedFile = ""
            End Try

        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Only the first Dispose runs reset; the base Dispose is still called every
                    ' time.
                    reset()
                End If
            End If
            Me.disposedValue = True
            MyBase.Dispose(disposing)
        End Sub

#End Region

#End Region


#End Region
    End Class

    Friend Class TiffSinglePageDoc
        Inherits SinglePageDoc

#Region "members"
        ''' <summary>
        ''' Temporary file that holds the page image; an empty string means the page has no image.
        ''' </summary>
        Private _sFileCache As String = ""
        ''' <summary>
        ''' Every Image handed out by the ThePageVar getter, kept so that all of them can be
        ''' disposed when the page is cleared.
        ''' </summary>
        Private _lstReferredImage As New List(Of Image)
        Private _asPDFDoc As SimplePDFDocument = Nothing
#End Region

#Region "construction"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Takes ownership of thePage: ThePageVar saves it to the cache file and disposes it, so
        ''' the caller must not use it afterwards.
        ''' </summary>
        Public Sub New(ByVal iPgNr As Integer, ByVal thePage As Image)
            _iLogicalPgNr = iPgNr
            ThePageVar = thePage
        End Sub
#End Region


#Region "properties"

        ''' <summary>
        ''' Each read loads a new Image from the cache file. The caller may dispose it, and any left
        ''' undisposed are released when the page is reset.
        ''' </summary>
        Public Overrides ReadOnly Property AsImage() As Image
            Get
                Return ThePageVar
            End Get
        End Property

        ''' <summary>
        ''' The PDF is built on first access and then reused; reset disposes it and deletes its
        ''' file.
        ''' </summary>
        Public Overrides ReadOnly Property AsPDF() As SimplePDFDocument
            Get
                If _asPDFDoc Is Nothing Then
                    _asPDFDoc = convertToPDF()
                End If
                Return _asPDFDoc
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultExt() As String
            Get
                Return ".tif"
            End Get
        End Property

        Public Overrides ReadOnly Property FileType() As contracts.PreviewType
            Get
                Return contracts.PreviewType.TIFF
            End Get
        End Property
#End Region

#Region "methods"
        ''' <summary>
        ''' Saves a freshly loaded copy as TIFF and then disposes that copy, leaving the cache file
        ''' as it was.
        ''' </summary>
        Public Overrides Sub saveToFile(ByVal sFilename As String)
            Dim img As Image = Nothing
            Try
                img = ThePageVar
                If img IsNot Nothing Then
                    img.Save(sFilename, ImageFormat.Tiff)
                End If
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
            Finally
                If img IsNot Nothing Then
                    img.Dispose()
                End If
            End Try
        End Sub

        Public Overrides Function create() As SinglePageDoc
            Return New TiffSinglePageDoc
        End Function

        ''' <summary>
        ''' Releases the current image, PDF and cache file before taking the new page.
        ''' </summary>
        Public Sub init(ByVal iPgNr As Integer, ByVal thePage As Image)
            reset()
            ThePageVar = thePage
            _iLogicalPgNr = iPgNr
        End Sub

        ''' <summary>
        ''' The PDF's file name is read before Dispose so that the file can still be deleted
        ''' afterwards.
        ''' </summary>
        Public Sub reset()
            If _asPDFDoc IsNot Nothing Then
                Dim sPDFDocFilename As String = _asPDFDoc.TheOriginalFilename.ToString
                _asPDFDoc.Dispose()
                General.FileSystem.KillFile(sPDFDocFilename, False)
            End If
            _asPDFDoc = Nothing

            ' Setting Nothing disposes every handed-out image and deletes the cache file; page
            ' number -1 marks the page as empty.
            ThePageVar = Nothing
            _iLogicalPgNr = -1
        End Sub
#End Region

#Region "'protected' members, methods & properties"
        ''' <summary>
        ''' Backs the page with a temporary file instead of a Bitmap kept in memory. The getter
        ''' returns Nothing when no file is set, and otherwise a new Image on each call, which it
        ''' records. The setter creates the temporary file on first use, saves the given image there
        ''' and disposes that image.
        ''' </summary>
        Protected Property ThePageVar() As Image
            Get
                If _sFileCache = "" Then Return Nothing
                Dim img As Image = Nothing

                Try
                    ' Image.FromFile keeps the cache file in use until the returned Image is
                    ' disposed, which is why every returned image is tracked.
                    img = Image.FromFile(_sFileCache)
                    _lstReferredImage.Add(img)
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                End Try
                Return img
            End Get
            Set(ByVal value As Image)
                If value Is Nothing Then
                    If _sFileCache <> "" Then
                        For Each img As Image In _lstReferredImage
                            img.Dispose()

                        Next
                        ' The images are disposed before the delete because they hold the file
                        ' open.
                        General.FileSystem.KillFile(_sFileCache, False)
                    End If
                    _sFileCache = ""
                    _lstReferredImage.Clear()
                Else
                    If _sFileCache = "" Then
                        _sFileCache = General.FileSystem.GetTempFile(DefaultExt, "pgCache")
                    End If
                    value.Save(_sFileCache)
                    value.Dispose()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Writes the page to a temporary TIFF and assigns it to a PDFFileDocument's Filename. It
        ''' then deletes the TIFF and saves the PDF at the same path with the PDF document's
        ''' DefaultExt appended, then wraps that file. If the TIFF was not written, or any step
        ''' fails, the result is Nothing.
        ''' </summary>
        Protected Function convertToPDF() As SimplePDFDocument
            Dim spdfResult As SimplePDFDocument = Nothing

            Dim sTempFile As String = General.FileSystem.GetTempFile(DefaultExt, "TFD")

            Try
                saveToFile(sTempFile)

                If File.Exists(sTempFile) Then
                    Dim pdfDoc As New PDFFileDocument
                    pdfDoc.Filename = sTempFile
                    General.FileSystem.KillFile(sTempFile, False)

                    pdfDoc.saveToFile(sTempFile + pdfDoc.DefaultExt)
                    pdfDoc.Dispose()
                    spdfResult = New SimplePDFDocument(sTempFile + pdfDoc.DefaultExt)
                End If

            Catch ex As Exception
                Helper.ErrorMessage(ex)
            End Try
            Return spdfResult
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Only the first Dispose runs reset, which releases the page image, cache file
                    ' and PDF.
                    reset()
                End If
            End If
            Me.disposedValue = True
            MyBase.Dispose(disposing)
        End Sub

#End Region
#End Region
    End Class
End Namespace
