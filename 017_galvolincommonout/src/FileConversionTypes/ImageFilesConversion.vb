' Converts an image file into BMP, PNG, TIFF, JPEG or PDF output and returns the destination path
' only when that file exists afterwards. Each Convert overload first checks the source with
' canProceed, then uses extractFileIfNecessary to unpack a gzip source into a temporary file, and
' deletes that temporary file once the conversion is done. Non-PDF targets are loaded and saved
' through a LEADTOOLS RasterCodecs instance. PDF targets are instead built page by page:
' ForEachImagePage calls AddImageToPDF for every page image, and an AddImageToPDFData object
' carries the document and default page size between those calls.
Imports System.Runtime.InteropServices
Imports System.Diagnostics.Debug
Imports System.IO
Imports System.IO.Compression
Imports System.Drawing

Imports galvolin.common.contracts
Imports galvolin.common.[out]
Imports galvolin.common.[out].Trace
Imports galvolin.common.ramain

Imports Leadtools
Imports Leadtools.Codecs
Imports Leadtools.Drawing


Namespace FileConversionTypes

    Public NotInheritable Class ImageFilesConversion
        Implements IFileConversion
        Implements IFileConversionBitmapProperties
        Implements IFileConversionPDFOptions

        ''' <summary>
        ''' Frees the GDI bitmap handle that GetHbitmap creates in AddImageToPDF_org; the garbage
        ''' collector does not reclaim such handles.
        ''' </summary>
        <DllImport("gdi32.dll", EntryPoint:="DeleteObject")>
        Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
        End Function

#Region " *** Implements IFileConversion *** "

        Public ReadOnly Property SupportedFileTypePairs() As FileTypePair() Implements IFileConversion.SupportedFileTypePairs
            Get
                ' Returns the shared array held by the factory, so every instance reports the same
                ' pairs.
                Return ImageFilesConverisonFactory._SupportedFileTypePairs
            End Get
        End Property

        ''' <summary>
        ''' Settings come from the arguments here; the second overload reads them from the instance
        ''' properties. Only this overload applies DefaultPageOrientation. Returns Nothing when the
        ''' source is missing or empty, or when no destination file exists afterwards.
        ''' </summary>
        Public Function Convert(srcfile As String, destfile As String, destConversionType As ramain.FileType, bitsPerPixelValue As Integer, resolutionValue As Single, pdfSpecificationValue As PDFSpecification) As String Implements IFileConversion.Convert

            Dim format As RasterImageFormat
            ' Only the PDF branch sets rca, which sends the work to NewPDFDocument instead of
            ' codec.Save.
            Dim rca As Boolean = False 'RequiresConverstionAgent

            If Not canProceed(srcfile, destfile, destConversionType) Then
                Return Nothing
            End If

            ' When the source is gzip this becomes a temporary path; the check near the end
            ' deletes it.
            Dim sOrgUncompressedSrcFile As String = extractFileIfNecessary(srcfile)

            Select Case destConversionType
                Case FileType.BMP
                    format = CType(84, RasterImageFormat)
                Case FileType.PDF
                    format = CType(116, RasterImageFormat)
                    rca = True
                Case FileType.PNG
                    format = RasterImageFormat.Png
                Case FileType.MULTIPAGESTIFF
                    format = RasterImageFormat.TifLzw
                Case FileType.JPG
                    format = RasterImageFormat.Jpeg
                Case FileType.FAXTIFF
                    format = CType(116, RasterImageFormat)
                Case FileType.GIF
                Case FileType.FMF
            End Select

            'PERFORMANCE STATUS LEADTOOLS:
            'getting a rastercodec is performance relevant, the 1st call penalty take around 6 seconds

            Using codec As New RasterCodecs
                If rca Then
                    'generische Lösung ohne Leadtools
                    Using oNewPDFDocument As New NewPDFDocument(pdfSpecificationValue)
                        Dim objpdf As New AddImageToPDFData With {.pdfDocument = oNewPDFDocument}
                        'bestimmen des systemeinstellungen 'papiergroesse'
                        Try
                            Using pd As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument()
                                ' PaperSize reports hundredths of an inch, so dividing by 100
                                ' gives inches; a Letter default of 850x1100 becomes 8.5x11.
                                objpdf.DefaultPageSizeInches = New System.Drawing.SizeF(pd.DefaultPageSettings.PaperSize.Width / 100.0, pd.DefaultPageSettings.PaperSize.Height / 100.0)
                            End Using
                        Catch ex As Exception
                        End Try
                        ' Covers a failed printer query, which is swallowed above and leaves both
                        ' sides at zero.
                        If objpdf.DefaultPageSizeInches.Height = 0.0F Or objpdf.DefaultPageSizeInches.Width = 0.0F Then
                            objpdf.DefaultPageSizeInches = New System.Drawing.SizeF(11.69, 8.27)                       'default DIN A4
                        End If
                        With objpdf.DefaultPageSizeInches
                            ' Landscape puts the longer side in Width and Portrait puts it in
                            ' Height; 8.27x11.69 with Landscape becomes 11.69x8.27. Any other
                            ' value keeps the size as read.
                            Select Case DefaultPageOrientation
                                Case PageOrientation.Landscape
                                    objpdf.DefaultPageSizeInches = New System.Drawing.SizeF(Math.Max(.Width, .Height), Math.Min(.Width, .Height))
                                Case PageOrientation.Portrait
                                    objpdf.DefaultPageSizeInches = New System.Drawing.SizeF(Math.Min(.Width, .Height), Math.Max(.Width, .Height))
                                Case Else
                                    'keep native page size
                            End Select
                        End With
                        ' Adds one PDF page per page image of the source; the document is saved
                        ' only after every page has been added.
                        ForEachImagePage.InvokeForEachPageImage(sOrgUncompressedSrcFile, AddressOf AddImageToPDF, objpdf)
                        oNewPDFDocument.Save(destfile)
                    End Using
                Else
                    Using ri As RasterImage = codec.Load(sOrgUncompressedSrcFile)
                        ' One-bit output uses ordered dithering together with grayscale save
                        ' options.
                        If bitsPerPixelValue = 1 Then
                            'DIN A4 Standard: Thresholding is fastest but not the best
                            ri.DitheringMethod = RasterDitheringMethod.Ordered
                            With codec.Options.Save
                                .UseImageDitheringMethod = True
                                .GrayOutput = True
                                .InitAlpha = False
                            End With
                        End If
                        ' CInt rounds to the nearest integer (ties to even), so 150.6 becomes 151;
                        ' X and Y are given the same value.
                        ri.XResolution = CInt(resolutionValue)
                        ri.YResolution = ri.XResolution

                        codec.Save(ri, destfile, format, bitsPerPixelValue)
                    End Using
                End If
            End Using

            ' The paths differ only when extractFileIfNecessary unpacked a gzip source, so the
            ' caller's own file is never deleted.
            If Not srcfile.Equals(sOrgUncompressedSrcFile) Then
                MyFile.KillFile(sOrgUncompressedSrcFile, False)
            End If

            If File.Exists(destfile) Then Return destfile
            Return Nothing
        End Function

        ''' <summary>
        ''' Behaves like the other overload, but BitsPerPixel, Resolution and PDFSpecification come
        ''' from properties and no orientation is enforced, so the printer or A4 page size is used
        ''' unchanged.
        ''' </summary>
        Public Function Convert(srcfile As String, destfile As String, destConversionType As ramain.FileType) As String Implements IFileConversion.Convert

            Dim format As RasterImageFormat
            Dim rca As Boolean = False 'RequiresConverstionAgent

            If Not canProceed(srcfile, destfile, destConversionType) Then
                Return Nothing
            End If


            Select Case destConversionType
                Case FileType.BMP
                    format = CType(84, RasterImageFormat)
                Case FileType.PDF
                    format = CType(116, RasterImageFormat)
                    rca = True
                Case FileType.PNG
                    format = RasterImageFormat.Png
                Case FileType.MULTIPAGESTIFF
                    format = RasterImageFormat.TifLzw
                Case FileType.JPG
                    format = RasterImageFormat.Jpeg
                Case FileType.FAXTIFF
                    format = CType(116, RasterImageFormat)
                Case FileType.GIF
                Case FileType.FMF
            End Select

            ' Extraction happens after the format is chosen here; in the other overload it comes
            ' before.
            Dim sOrgUncompressedSrcFile As String = extractFileIfNecessary(srcfile)

            'PERFORMANCE STATUS LEADTOOLS:
            'getting a rastercodec is performance relevant, the 1st call penalty take around 6 seconds

            Using codec As New RasterCodecs
                If rca Then
                    'generische Lösung ohne Leadtools
                    Using oNewPDFDocument As New NewPDFDocument(PDFSpecification)
                        Dim objpdf As New AddImageToPDFData With {.pdfDocument = oNewPDFDocument}
                        'bestimmen des systemeinstellungen 'papiergroesse'
                        Try
                            Using pd As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument()
                                objpdf.DefaultPageSizeInches = New System.Drawing.SizeF(pd.DefaultPageSettings.PaperSize.Width / 100.0, pd.DefaultPageSettings.PaperSize.Height / 100.0)
                            End Using
                        Catch ex As Exception
                        End Try
                        If objpdf.DefaultPageSizeInches.Height = 0.0F Or objpdf.DefaultPageSizeInches.Width = 0.0F Then
                            objpdf.DefaultPageSizeInches = New System.Drawing.SizeF(11.69, 8.27)                       'default DIN A4
                        End If

                        ForEachImagePage.InvokeForEachPageImage(sOrgUncompressedSrcFile, AddressOf AddImageToPDF, objpdf)
                        oNewPDFDocument.Save(destfile)
                    End Using
                Else
                    Using ri As RasterImage = codec.Load(sOrgUncompressedSrcFile)
                        ' Reads the property; when it was never set it is 0, not 1, so no
                        ' dithering is set up.
                        If BitsPerPixel = 1 Then
                            'DIN A4 Standard: Thresholding is fastest but not the best
                            ri.DitheringMethod = RasterDitheringMethod.Ordered
                            With codec.Options.Save
                                .UseImageDitheringMethod = True
                                .GrayOutput = True
                                .InitAlpha = False
                            End With
                        End If
                        ri.XResolution = CInt(Resolution)
                        ri.YResolution = ri.XResolution

                        codec.Save(ri, destfile, format, BitsPerPixel)
                    End Using
                End If
            End Using

            If Not srcfile.Equals(sOrgUncompressedSrcFile) Then
                MyFile.KillFile(sOrgUncompressedSrcFile, False)
            End If

            If File.Exists(destfile) Then Return destfile
            Return Nothing
        End Function

#End Region

#Region " *** Implements IFileConversionBitmapProperties *** "

        Public Property BitsPerPixel As Int32 Implements IFileConversionBitmapProperties.BitsPerPixel
        Public Property Resolution As Single Implements IFileConversionBitmapProperties.Resolution

#End Region
#Region " *** Implements IFileConversionPDFOptions *** "

        Public Property EmbedFonts As Boolean Implements IFileConversionPDFOptions.EmbedFonts
        Public Property PDFSpecification As PDFSpecification Implements IFileConversionPDFOptions.PDFSpecification
        Public Property DefaultPageOrientation As PageOrientation Implements IFileConversionPDFOptions.DefaultPageOrientation

#End Region

        ''' <summary>
        ''' Returns False for a null or empty path, a missing file, a zero-length file, or any
        ''' exception while reading file info; a debug trace is written only when the debug flag is
        ''' set.
        ''' </summary>
        Private Function canProceed(srcfile As String, destfile As String, destConversionType As ramain.FileType) As Boolean

            Dim zResult As Boolean = True

            Try
                If String.IsNullOrEmpty(srcfile) OrElse Not File.Exists(srcfile) Then
                    zResult = False
                    If clsDebug.RADebugFlag Then clsDebug.Monitor("ImageFileConversion", $"CanProceed: Image {srcfile} existiert nicht!")
                    Exit Try
                End If

                Dim fi As New FileInfo(srcfile)
                If clsDebug.RADebugFlag Then
                    clsDebug.Monitor("ImageFileConversion", $"CanProceed: Image {fi.Name}, Size:{fi.Length}")
                End If
                If (fi.Length <= 0) Then
                    zResult = False
                    Exit Try
                End If
            Catch ex As Exception
                zResult = False
                If clsDebug.RADebugFlag Then clsDebug.Monitor("ImageFileConversion", ex.Message)
            End Try

            Return zResult

        End Function

        ''' <summary>
        ''' Places one page image in the PDF at its natural size in inches, shrinking it only to fit
        ''' the page. The page is turned to match the image's orientation.
        ''' </summary>
        Private Sub AddImageToPDF_org(ByVal e As ImagePageOperationArgs, ByVal userdata As Object)
            Dim objpdf As AddImageToPDFData = CType(userdata, AddImageToPDFData)
            Dim imageBitmap As System.Drawing.Bitmap = CType(e.Image, System.Drawing.Bitmap)
            Dim oImage As System.Drawing.Image = e.Image
            Dim imageHandle As IntPtr

            ' Up to four attempts: each out-of-memory or GDI failure halves both dimensions before
            ' the next try. Any other exception is rethrown.
            Dim i As Integer = 0
            For i = 0 To 3
                Try
                    imageHandle = imageBitmap.GetHbitmap(Color.White)
                    Exit For
                Catch ex As Exception
                    If TypeOf ex Is OutOfMemoryException OrElse TypeOf ex Is ExternalException Then
                        If clsDebug.RADebugFlag Then
                            clsDebug.Monitor("AddImageToPDF", $"Image {oImage.Width}x{oImage.Height} ist zu groß und wird verkleinert...")
                        End If

                        Dim s1 As System.Drawing.Image = oImage.GetThumbnailImage(CInt(oImage.Width / 2), CInt(oImage.Height / 2), Nothing, (IntPtr.Zero))
                        oImage.Dispose()
                        oImage = s1
                        imageBitmap = CType(oImage, System.Drawing.Bitmap)

                        If clsDebug.RADebugFlag Then
                            clsDebug.Monitor("AddImageToPDF", $"Image wurde auf {oImage.Width}x{oImage.Height} verkleinert.")
                        End If

                    Else
                        Throw
                    End If
                    Continue For
                End Try
            Next 'ggfs wiederholen

            ' i reaches 4 only when all four attempts failed, and in that case the page is skipped
            ' without any error.
            If (i > 3) Then
                Exit Sub                                        'Retrycounter war zu hoch
            End If

            Dim imageSizeInInch As Double = oImage.Width
            Dim imageSizeInInch_2 As Double = oImage.Height
            ' Pixel count divided by DPI gives the physical size: 2480x3508 pixels at 300 DPI is
            ' about 8.27x11.69 inches.
            Dim sngInch2CdrW As Double = oImage.Width / oImage.HorizontalResolution
            Dim sngInch2CdrH As Double = oImage.Height / oImage.VerticalResolution
            If sngInch2CdrH = 0 Then sngInch2CdrH = 1
            If sngInch2CdrW = 0 Then sngInch2CdrW = 1
            Dim DefaultPageSizeInches As System.Drawing.SizeF = objpdf.DefaultPageSizeInches
            Dim pnlh As Double = objpdf.DefaultPageSizeInches.Width / objpdf.DefaultPageSizeInches.Height
            Dim decPnlBitmapScaleRatio As Double = sngInch2CdrW / sngInch2CdrH

            ' A portrait image on an 11.69x8.27 default page gives pnlh about 1.41, so the else
            ' branch swaps the page to 8.27x11.69. The page therefore always follows the image's
            ' orientation.
            If decPnlBitmapScaleRatio > 1.0 Then    'landscape
                If pnlh < 1.0 Then  'und es ist nicht landscape
                    pnlh = 1.0 / pnlh
                    DefaultPageSizeInches = New System.Drawing.SizeF(objpdf.DefaultPageSizeInches.Height, objpdf.DefaultPageSizeInches.Width)
                End If
            Else 'und es ist portrait
                If pnlh > 1.0 Then
                    'panel ist aber landscape
                    pnlh = 1.0 / pnlh
                    DefaultPageSizeInches = New System.Drawing.SizeF(objpdf.DefaultPageSizeInches.Height, objpdf.DefaultPageSizeInches.Width)
                End If
            End If
            objpdf.pdfDocument.ScaleMode = NewPDFDocument.EnumScaleMode.NoScaling
            objpdf.pdfDocument.AddPage(DefaultPageSizeInches.Width, DefaultPageSizeInches.Height)
            'erstmal in inch formatieren für pdf
            If sngInch2CdrW > DefaultPageSizeInches.Width Or sngInch2CdrH > DefaultPageSizeInches.Height Then
                imageSizeInInch = DefaultPageSizeInches.Width
                imageSizeInInch_2 = imageSizeInInch / decPnlBitmapScaleRatio

                If imageSizeInInch_2 > DefaultPageSizeInches.Height Then
                    imageSizeInInch_2 = DefaultPageSizeInches.Height
                    imageSizeInInch = imageSizeInInch_2 * decPnlBitmapScaleRatio
                End If
            Else
                imageSizeInInch = sngInch2CdrW
                imageSizeInInch_2 = sngInch2CdrH
            End If

            Try
                objpdf.pdfDocument.AddBitmapHandle(imageHandle, 0.0, 0.0, imageSizeInInch, imageSizeInInch_2)
            Catch ex As Exception
                Throw
            Finally
                ' The handle is released and any shrunken copy is disposed even if AddBitmapHandle
                ' throws. The caller's original image is left for its owner.
                DeleteObject(imageHandle)
                If Not oImage Is e.Image Then
                    oImage.Dispose()
                End If
            End Try
        End Sub

        Private Sub AddImageToPDF(ByVal e As ImagePageOperationArgs, ByVal userdata As Object)
            ' This is the callback passed to InvokeForEachPageImage; it only forwards to
            ' AddImageToPDF_org.
            AddImageToPDF_org(e, userdata)
        End Sub

        ''' <summary>
        ''' Passed as the untyped userdata argument, so state reaches each page callback without
        ''' using fields.
        ''' </summary>
        Private Class AddImageToPDFData
            Public pdfDocument As NewPDFDocument
            Public DefaultPageSizeInches As System.Drawing.SizeF
        End Class

        ''' <summary>
        ''' Returns the original path unchanged unless the file is recognised as gzip. A gzip file
        ''' is decompressed to a new temporary path ending in the TIFF extension. If decompression
        ''' fails, the error is traced and the original path is returned, so the callers will not
        ''' delete anything.
        ''' </summary>
        Friend Shared Function extractFileIfNecessary(sOrgSrcFile As String) As String
            If clsDebug.RADebugFlag(XPtraceSysDebug.TestCode) Then clsDebug.Monitor("extractFileIfNecessary")

            'precondition is zip
            Dim sUnpackedIntermediateFile As String = sOrgSrcFile

            If RAFileHelper.GetFileType(sOrgSrcFile, "") = FileType.Gzip Then
                Dim sTempNewIntermediateFile As String = IO.Path.GetTempFileName() & RAFileHelper.GetFileExtension(FileType.TIFF)
                Try
                    'archiv konverter auswerten
                    gzipFileDecompress(New FileInfo(sOrgSrcFile), sTempNewIntermediateFile)
                    sUnpackedIntermediateFile = sTempNewIntermediateFile
                Catch ex As Exception
                    If clsDebug.RADebugFlag(XPtraceSysDebug.Errors) Then galvolin.common.[out].Extensions.Trace(clsDebug, XPtraceSysDebug.Errors, "extractFileIfNecessary", ex.StackTrace)
                End Try
            End If

            If clsDebug.RADebugFlag(XPtraceSysDebug.Functions) Then clsDebug.Monitor("extractFileIfNecessary")
            Return sUnpackedIntermediateFile

        End Function

        ''' <summary>
        ''' Streams the decompressed bytes into sDestFilename, which is created or overwritten.
        ''' </summary>
        Friend Shared Sub gzipFileDecompress(fileToDecompress As System.IO.FileInfo, sDestFilename As String)
            Using originalFileStream As FileStream = fileToDecompress.OpenRead()

                ' Get the stream of the source file.
                Dim sOrgName As String = fileToDecompress.FullName

                ' Create the decompressed file.
                Using decompressedFileStream As FileStream = File.Create(sDestFilename)
                    ' Decompress
                    Using decompressionStream As New GZipStream(originalFileStream, CompressionMode.Decompress)
                        ' The buffer is three times the compressed size, so a 1000-byte archive
                        ' reads in chunks of up to 3000 bytes. A zero-length archive gives an
                        ' empty buffer, the first read returns 0, and the output file stays empty.
                        Dim buffer As Byte() = CType(Array.CreateInstance(GetType(Byte), originalFileStream.Length * 3), Byte())

                        Dim numRead As Integer
                        Do
                            ' Read may return fewer bytes than requested, so the loop repeats
                            ' until it returns 0 at the end of the stream.
                            numRead = decompressionStream.Read(buffer, 0, buffer.Length)
                            If numRead > 0 Then
                                decompressedFileStream.Write(buffer, 0, numRead)
                            End If
                        Loop While numRead > 0
                    End Using
                End Using
            End Using
        End Sub

    End Class

End Namespace
