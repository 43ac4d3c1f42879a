' Wraps a PDFTron PDFDoc opened from disk and exposes it through several interfaces: page queries
' and edits, rendering, text and font inspection, PDF/A checks, XMP-style root streams, file
' attachments, text stamps and XFDF annotations. Open loads the file and Close, Dispose and a new
' Open all go through reset, which deletes this instance's temporary EMF files and disposes the
' document. Callers pass 0-based page numbers, which are turned into the library's 1-based numbers
' before each call. Attachments and annotations are queued in lists and written into the document
' only when the public Save runs.
Imports System.Drawing
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.out.Logging
Imports galvolin.common.out.Stamp
Imports pdftron
Imports galvolin.common.out.Annotations

Namespace PDFTronLib

    ''' <summary>
    ''' Holds one PDFDoc at a time in _pdfDoc; most members use it directly, so they need a
    ''' successful Open first, while CountPages and IsLoaded answer 0 and False when nothing is
    ''' loaded.
    ''' </summary>
    Friend Class ExistingPDFFileDocument
        Inherits PDFTronBased
        Implements IExistingPDFFileDocument, IPDFAttachments, IPDFXmp, IPdfACompliance, IPDFStamp, IPdfAnnotations

        ''' <summary>
        ''' One shared tracer for all instances; HasText, ExtractText and MergeAnnotations log
        ''' through it.
        ''' </summary>
        Protected Friend Shared ReadOnly _tracer As Tracer = New Tracer("ExistingPDFFileDocument")
        ''' <summary>
        ''' Is Nothing until Open and again after reset; ThePDFObjectHandle hands it out so
        ''' InsertPages on another instance can read pages from it.
        ''' </summary>
        Friend _pdfDoc As pdftron.PDF.PDFDoc
        ''' <summary>
        ''' Attachments queued by AddFileAttachment; Save turns each one into an annotation on the
        ''' page it names.
        ''' </summary>
        Private _Attachments As New LinkedList(Of IFileAttachment)
        ''' <summary>
        ''' XFDF annotation sets queued by MergeAnnotations; Save merges each into the document in
        ''' the order they were added.
        ''' </summary>
        Private _Annotations As New LinkedList(Of pdftron.FDF.FDFDoc)
        ''' <summary>
        ''' Temp path pattern with a {0} slot for the page number, unique per instance through a new
        ''' GUID, so reset can find and delete only this instance's files.
        ''' </summary>
        Private _TempFileMask As String
        ''' <summary>
        ''' Path of the open file, used in log and error messages; reset clears it to an empty
        ''' string.
        ''' </summary>
        Protected _path As String
        Public Sub New()
            ' The doubled braces survive the first String.Format as a literal {0}, so the mask
            ' ends in "-{0}.emf"; String.Format(mask, 3) later gives "...-3.emf", and
            ' String.Format(mask, "*") gives the wildcard used by reset.
            _TempFileMask = RARuntime.Instance.RATempPath.CombinePath(String.Format("{0}-{{0}}.emf", Guid.NewGuid().ToString()))
        End Sub

        ''' <summary>
        ''' Returns whether the standard security handler accepts the password; this has to succeed
        ''' before the content of an encrypted file can be read.
        ''' </summary>
        Function CheckPassword(ByVal password As String) As Boolean Implements IExistingPDFFileDocument.CheckPassword
            Return _pdfDoc.InitStdSecurityHandler(password)
        End Function

        ''' <summary>
        ''' Strips encryption only when the password is accepted and returns that result; the change
        ''' reaches disk only when Save is called afterwards.
        ''' </summary>
        Function RemoveEncryption(ByVal password As String) As Boolean Implements IExistingPDFFileDocument.RemoveEncryption
            Dim isPasswordCorrect As Boolean
            isPasswordCorrect = CheckPassword(password)
            If isPasswordCorrect Then
                _pdfDoc.RemoveSecurity()
            End If
            Return isPasswordCorrect
        End Function

        Sub Close() Implements IExistingPDFFileDocument.Close
            reset()
        End Sub

        ''' <summary>
        ''' Returns 0 instead of failing when no document is loaded, which is why the attachment and
        ''' stamp members use it as their "is there anything to work on" check.
        ''' </summary>
        Public ReadOnly Property CountPages() As Integer Implements IExistingPDFFileDocument.CountPages
            Get
                If _pdfDoc IsNot Nothing Then
                    Return _pdfDoc.GetPageCount
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Converts the library's rotation value to degrees by multiplying by 90, for example a
        ''' stored value of 1 gives 90 and 3 gives 270; page is 0-based.
        ''' </summary>
        Function GetPageRotation(ByVal page As Integer) As Integer Implements IExistingPDFFileDocument.GetPageRotation
            Dim ppage As pdftron.PDF.Page = _pdfDoc.GetPage(CInt(page + 1))
            Return 90 * ppage.GetRotation
        End Function

        ''' <summary>
        ''' Reports the page width and height in points as whole numbers; CInt rounds to the nearest
        ''' integer with halves going to even, so 595.5 gives 596 and 612.5 gives 612.
        ''' </summary>
        Function GetPageSizePoints(ByVal page As Integer) As Size Implements IExistingPDFFileDocument.GetPageSizePoints
            Dim ppage As pdftron.PDF.Page = _pdfDoc.GetPage(CInt(page + 1))
            Return New Size(CInt(ppage.GetPageWidth), CInt(ppage.GetPageHeight))
        End Function

        Function IsEncrypted() As Boolean Implements IExistingPDFFileDocument.IsEncrypted
            Return _pdfDoc.IsEncrypted
        End Function

        ''' <summary>
        ''' Any document already open, and its temp files, is released first; InitSecurityHandler
        ''' without a password lets files with no user password be read at once, while others need
        ''' CheckPassword afterwards.
        ''' </summary>
        Public Sub Open(ByVal path As String) Implements IExistingPDFFileDocument.Open
            reset()
            _path = path
            _pdfDoc = New pdftron.PDF.PDFDoc(_path)
            _pdfDoc.InitSecurityHandler()
        End Sub

        ''' <summary>
        ''' Only here are queued attachments and XFDF annotations written into _pdfDoc, and only
        ''' just before the file is written; the queues are left as they are afterwards, and the
        ''' base-class Save does the writing with no document info or options.
        ''' </summary>
        Public Overloads Sub Save(ByVal path As String) Implements IExistingPDFFileDocument.Save
            ' Attachments are added through the low-level SDF document because the annotation
            ' factory needs it as its owner.
            If (_Attachments.Count > 0) Then
                Dim sdfDoc As SDF.SDFDoc = _pdfDoc.GetSDFDoc()
                For Each attachment In _Attachments
                    _AddFileAttachment_(sdfDoc, attachment)
                Next
            End If
            ' Each queued FDF document is merged into the page annotations in list order.
            If (_Annotations.Count > 0) Then
                For Each fdf As pdftron.FDF.FDFDoc In _Annotations
                    _pdfDoc.FDFMerge(fdf)
                Next
            End If
            Save(_pdfDoc, Nothing, Nothing, path)
        End Sub

        ''' <summary>
        ''' Saves with the given document info and conversion options, but skips the attachment and
        ''' annotation queues that the single-argument Save applies.
        ''' </summary>
        Private Overloads Sub Save(ByVal path As String, ByVal docInfo As IDocumentInfo, ByVal options As FileConversionTypes.IFileConversionPDFOptions) Implements IExistingPDFFileDocument.Save
            Save(_pdfDoc, docInfo, options, path)
        End Sub

        ''' <summary>
        ''' Accepts degrees and stores them as the library's quarter-turn value: 450 Mod 360 = 90,
        ''' 90 \ 90 = 1, and 270 gives 3; page is 0-based.
        ''' </summary>
        Sub SetPageRotation(ByVal page As Integer, ByVal rotation As Integer) Implements IExistingPDFFileDocument.SetPageRotation
            Dim ppage As pdftron.PDF.Page = _pdfDoc.GetPage(CInt(page + 1))
            ppage.SetRotation(CType((rotation Mod 360) \ 90, pdftron.PDF.Page.Rotate))
        End Sub

        ''' <summary>
        ''' Always draws through the bitmap-based path into the caller's Graphics.
        ''' </summary>
        Public Sub RenderPage(ByVal page As Integer, ByVal graphics As System.Drawing.Graphics, ByVal destinationRectangle As System.Drawing.Rectangle, ByVal renderParametersFlags As PFDFilesRenderer.EnumRenderParametersFlags, ByVal renderTarget As PFDFilesRenderer.EnumRenderTarget) Implements IExistingPDFFileDocument.RenderPage
            RenderPageAsBitmap(page, graphics, destinationRectangle, renderParametersFlags, renderTarget)
        End Sub

        ''' <summary>
        ''' True only while a PDFDoc is held; MergeAnnotations checks this before it queues
        ''' anything.
        ''' </summary>
        Public ReadOnly Property IsLoaded As Boolean Implements IExistingPDFFileDocument.IsLoaded
            Get
                Return (_pdfDoc IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Renders one 0-based page at PDFDraw's default resolution with smoothing and
        ''' anti-aliasing turned off, giving hard-edged output; the returned Image belongs to the
        ''' caller, who has to dispose it.
        ''' </summary>
        Public Function GetBitmap(ByVal iPgNr As Integer) As System.Drawing.Image Implements IExistingPDFFileDocument.GetBitmap
            Dim page As pdftron.PDF.Page = _pdfDoc.GetPage(CInt(iPgNr + 1))
            Dim img As System.Drawing.Image = Nothing
            Using draw As pdftron.PDF.PDFDraw = New pdftron.PDF.PDFDraw
                ' customize your settings here (e.g. DPI, zoom, rotate, etc...)
                draw.SetImageSmoothing(False, False) ' disable smoothing.
                draw.SetAntiAliasing(False)
                img = draw.GetBitmap(page) ' you can save it as a PNG, BMP, etc.
                ' via Bitmap.Save.
            End Using
            ' img was filled inside the Using block; only the PDFDraw is disposed, not the image
            ' it returned.
            Return img
        End Function

        ''' <summary>
        ''' Scans the page content with the element callback isElementAText, which stops the scan at
        ''' the first text element; any exception is logged with the file path and reported as False
        ''' instead of being thrown.
        ''' </summary>
        Function HasText() As Boolean Implements IExistingPDFFileDocument.HasText
            Dim result As Boolean

            Try
                result = ReadOnlyLoopThrough(Of Boolean)(_pdfDoc, AddressOf isElementAText, Nothing)
            Catch ex As Exception
                _tracer.LogErr("Failed: {0}", _path)
                _tracer.LogError(ex)
                result = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Collects the text of every page into one string by passing a StringBuilder through the
        ''' loop's object parameter to extractTextFromElement.
        ''' </summary>
        Function ExtractText() As String Implements IExistingPDFFileDocument.ExtractText
            _tracer.funcIn()
            Dim sb As New System.Text.StringBuilder()
            ' The Boolean result is not used; the text is built up in sb as a side effect of the
            ' callback.
            ReadOnlyLoopThrough(Of Boolean)(_pdfDoc, AddressOf extractTextFromElement, sb)
            _tracer.funcOut()

            Return sb.ToString
        End Function

        Function GetViewerPrefrences() As IPDFViewerPrefrences Implements IExistingPDFFileDocument.GetViewerPrefrences
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses isFontNotEmbedded, which stops the scan at the first element whose font is either
        ''' not embedded or of Type 3.
        ''' </summary>
        Function HasNonEmbeddedOrType3Fonts() As Boolean Implements IExistingPDFFileDocument.HasNonEmbeddedOrType3Fonts
            Return ReadOnlyLoopThrough(Of Boolean)(_pdfDoc, AddressOf isFontNotEmbedded, Nothing)
        End Function

        ''' <summary>
        ''' Uses isAnyFontEmbedded, which stops the scan at the first element whose font is
        ''' embedded.
        ''' </summary>
        Function HasAnyEmbeddedFonts() As Boolean Implements IExistingPDFFileDocument.HasAnyEmbeddedFonts
            Return ReadOnlyLoopThrough(Of Boolean)(_pdfDoc, AddressOf isAnyFontEmbedded, Nothing)
        End Function

        ''' <summary>
        ''' Uses isElementAnImage, which stops the scan at the first element of one of the types it
        ''' lists.
        ''' </summary>
        Function HasImages() As Boolean Implements IExistingPDFFileDocument.HasImages
            Return ReadOnlyLoopThrough(Of Boolean)(_pdfDoc, AddressOf isElementAnImage, Nothing)
        End Function

        ''' <summary>
        ''' Removes the given pages, handing each index straight to GetPageIterator.
        ''' </summary>
        Sub RemovePages(ByVal indexes As System.Collections.Generic.IEnumerable(Of Integer)) Implements IExistingPDFFileDocument.RemovePages
            ' Works from the highest index down so that removing a page never shifts the number of
            ' a page still waiting to be removed; for {2, 5} page 5 goes first, then page 2.
            For Each index In indexes.OrderByDescending(Function(item) item)
                Dim pageIterator As PDF.PageIterator = _pdfDoc.GetPageIterator(index)
                _pdfDoc.PageRemove(pageIterator)
            Next
        End Sub

        Function HasDigitalSignature() As Boolean Implements IExistingPDFFileDocument.HasDigitalSignature
            Return _pdfDoc.HasSignatures()
        End Function

        ''' <summary>
        ''' Opens sourcefile again through the PDF/A checker rather than using _pdfDoc, so it works
        ''' on the saved file on disk and needs its password; returns an empty array when there are
        ''' no errors.
        ''' </summary>
        Public Overloads Function GetPdfAValidationErrors(ByVal sourcefile As String, ByVal password As String, ByVal pdfASpecification As PDFSpecification) As IEnumerable(Of String) Implements IPdfACompliance.GetPdfAValidationErrors
            Using pdfaCompliance = New pdftron.PDF.PDFA.PDFACompliance(False, sourcefile, password, GetPdfAConformance(pdfASpecification), Nothing, 1, False)
                Dim errCount As Integer = pdfaCompliance.GetErrorCount()
                ' Returning inside the Using still disposes the checker before the caller gets the
                ' result.
                If errCount = 0 Then
                    Return (New String() {})
                Else
                    Dim errorList As New List(Of String)(errCount)
                    For i = 0 To errCount - 1
                        Dim errorCode As pdftron.PDF.PDFA.PDFACompliance.ErrorCode = pdfaCompliance.GetError(i)
                        ' Each entry reads "<error code> - <library message>", for example
                        ' "e_PDFA1_2_1 - ..." built from the code enum and the message the library
                        ' gives for it.
                        errorList.Add(String.Format("{0} - {1}", errorCode, pdftron.PDF.PDFA.PDFACompliance.GetPDFAErrorMessage(errorCode)))
                    Next
                    Return errorList
                End If
            End Using
        End Function
        ''' <summary>
        ''' Returns the first PDF/A level in the list below that the file passes with no errors; if
        ''' none passes, falls back to a number taken from the file header, and a wrong password
        ''' there ends in BadPasswordException.
        ''' </summary>
        Public Overloads Function GetSpecification(ByVal sourcefile As String, ByVal password As String) As PDFSpecification? Implements IPdfACompliance.GetSpecification
            Try
                ' The order matters: the loop returns at the first level that passes, so earlier
                ' entries win when a file passes several.
                Dim statesToTest As PDFSpecification() =
                New PDFSpecification() {
                                    PDFSpecification.PDFA_1A,
                                    PDFSpecification.PDFA_1B,
                                    PDFSpecification.PDFA_2A,
                                    PDFSpecification.PDFA_2B,
                                    PDFSpecification.PDFA_2U,
                                    PDFSpecification.PDFA_3A,
                                    PDFSpecification.PDFA_3B,
                                    PDFSpecification.PDFA_3U
                                }

                ' Each check opens and validates the whole file again, so the time grows with the
                ' number of levels tried before a match.
                For Each state As PDFSpecification In statesToTest
                    Using pdfaCompliance = New pdftron.PDF.PDFA.PDFACompliance(False, sourcefile, password, GetPdfAConformance(state), Nothing, 1, False)
                        If pdfaCompliance.GetErrorCount = 0 Then
                            Return state
                        End If
                    End Using
                Next
            Catch ex As pdftron.Common.PDFNetException
                Throw
            End Try

            ' Reached only when no PDF/A level passed; the file is opened at the SDF level just to
            ' read its header line.
            Using sdfDoc As pdftron.SDF.SDFDoc = New pdftron.SDF.SDFDoc(sourcefile)
                sdfDoc.InitSecurityHandler()
                ' The default handler is set up first, then the password is checked; a rejected
                ' password throws instead of returning a value.
                If sdfDoc.InitStdSecurityHandler(password) Then
                    ' The header prefix picks the return value: "%PDF-1.0" and "%PDF-1.1" give 1,
                    ' each later minor version from 1.2 to 1.7 gives its own minor digit, and any
                    ' other header also gives 7.
                    Dim header As String = sdfDoc.GetHeader()
                    '1.0 = PDF 1.0 – Adobe Acrobat 1
                    If header.StartsWith("%PDF-1.0") Then
                        Return 1
                        '1.1 = PDF 1.1 – Adobe Acrobat 2
                    ElseIf header.StartsWith("%PDF-1.1") Then
                        Return 1
                        '1.2 = PDF 1.2 – Adobe Acrobat 3
                    ElseIf header.StartsWith("%PDF-1.2") Then
                        Return 2
                        '1.3 = PDF 1.3 – Adobe Acrobat 4
                    ElseIf header.StartsWith("%PDF-1.3") Then
                        Return 3
                        '1.4 = PDF 1.4 – Adobe Acrobat 5
                    ElseIf header.StartsWith("%PDF-1.4") Then
                        Return 4
                        '1.5 = PDF 1.5 – Adobe Acrobat 6
                    ElseIf header.StartsWith("%PDF-1.5") Then
                        Return 5
                        '1.6 = PDF 1.6 – Adobe Acrobat 7
                    ElseIf header.StartsWith("%PDF-1.6") Then
                        Return 6
                        '1.7 = PDF 1.7 defined as ISO 32000-1
                    ElseIf header.StartsWith("%PDF-1.7") Then
                        Return 7
                    Else
                        Return 7
                    End If
                Else
                    ' The German text reads "Wrong password."
                    Throw New BadPasswordException("Falsches Passwort.")
                End If
            End Using
        End Function

#Region "stuff for RenderPage"
        ''' <summary>
        ''' Takes the MaxPrintDPI setting from section "Allgemein" of the named profile file, using
        ''' the device's horizontal DPI when the setting is missing.
        ''' </summary>
        Private Function getDpi(ByVal graphics As System.Drawing.Graphics) As Double
            Dim dpi As Double = RARuntime.Instance.RAGetProfileDouble("Allgemein", "MaxPrintDPI", graphics.DpiX, "32druck.ini")
            Return dpi
        End Function

        ''' <summary>
        ''' Draws a 0-based page into the caller's Graphics through PDFDraw; PDFNet errors are
        ''' written to the trace and not passed on, so a failed render just leaves the target blank.
        ''' </summary>
        Private Sub RenderPageAsBitmap(ByVal page As Integer, ByVal graphics As System.Drawing.Graphics, ByVal destinationRectangle As System.Drawing.Rectangle, ByVal renderParametersFlags As PFDFilesRenderer.EnumRenderParametersFlags, ByVal renderTarget As PFDFilesRenderer.EnumRenderTarget)
            Try
                Using draw As pdftron.PDF.PDFDraw = New pdftron.PDF.PDFDraw
                    ' customize your settings here (e.g. DPI, zoom, rotate, etc...)
                    Dim pdfPage As pdftron.PDF.Page = _pdfDoc.GetPage(page + 1)
                    ' Converts the destination rectangle from device pixels to points (72 per
                    ' inch): at 96 DPI a Left of 96 pixels becomes 96 / 96 * 72 = 72 points, and a
                    ' Right of 480 becomes 360 points.
                    Dim rect As New pdftron.PDF.Rect(
                            CDbl(destinationRectangle.Left) / CDbl(graphics.DpiX) * 72.0, CDbl(destinationRectangle.Top) / CDbl(graphics.DpiY) * 72.0,
                            CDbl(destinationRectangle.Right) / CDbl(graphics.DpiX) * 72.0, CDbl(destinationRectangle.Bottom) / CDbl(graphics.DpiY) * 72.0)
                    ' The flags are masked with the 90CCW value and the result is compared with
                    ' the three rotation values; a result matching none of them leaves PDFDraw's
                    ' rotation unset.
                    Select Case renderParametersFlags And PFDFilesRenderer.EnumRenderParametersFlags.eRenderParameter_Rotate90CCW
                        Case PFDFilesRenderer.EnumRenderParametersFlags.eRenderParameter_Rotate90CW
                            draw.SetRotate(pdftron.PDF.Page.Rotate.e_90)
                        Case PFDFilesRenderer.EnumRenderParametersFlags.eRenderParameter_Rotate180
                            draw.SetRotate(pdftron.PDF.Page.Rotate.e_180)
                        Case PFDFilesRenderer.EnumRenderParametersFlags.eRenderParameter_Rotate90CCW
                            draw.SetRotate(pdftron.PDF.Page.Rotate.e_270)
                    End Select
                    ' The page background is drawn transparent unless the caller sets the
                    ' NoTransparentBkgnd flag.
                    draw.SetPageTransparent(Not renderParametersFlags.Contains(PFDFilesRenderer.EnumRenderParametersFlags.eRenderParameter_NoTransparentBkgnd))
                    draw.SetPrintMode(renderTarget = PFDFilesRenderer.EnumRenderTarget.eRenderTarget_Printing)
                    ' An unknown target renders at the device's own horizontal DPI; every other
                    ' target uses the limit read by getDpi, which itself falls back to the device
                    ' DPI.
                    Select Case renderTarget
                        Case PFDFilesRenderer.EnumRenderTarget.eRenderTarget_Unknown
                            draw.SetDPI(graphics.DpiX)
                        Case Else
                            draw.SetDPI(getDpi(graphics))
                    End Select

                    ' DrawInRect fits the page into the point rectangle built above on the
                    ' caller's Graphics.
                    draw.DrawInRect(pdfPage, graphics, rect)
                End Using
            Catch ex As pdftron.Common.PDFNetException
                Trace.ErrorMessage(ex, True)
            End Try
        End Sub

        Private Sub RenderPageAsEmf(ByVal page As Integer, ByVal graphics As System.Drawing.Graphics, ByVal destinationRectangle As System.Drawing.Rectangle, ByVal renderParametersFlags As PFDFilesRenderer.EnumRenderParametersFlags, ByVal renderTarget As PFDFilesRenderer.EnumRenderTarget)
            Dim pdfPage As pdftron.PDF.Page = _pdfDoc.GetPage(page + 1)
            Dim tmpFile As String = String.Format(_TempFileMask, page)
            Try
                If Not System.IO.File.Exists(tmpFile) Then
                    pdftron.PDF.Convert.ToEmf(pdfPage, tmpFile)
                End If
                Using img As System.Drawing.Image = System.Drawing.Image.FromFile(tmpFile)
                    graphics.DrawImage(img, destinationRectangle)
                End Using
            Finally
                General.FileSystem.KillFile(tmpFile, False)
            End Try

        End Sub
#End Region

        ''' <summary>
        ''' Element callback: a font counts as missing when it has a backing PDF object and is
        ''' either not embedded or of Type 3, and that first hit stops the scan; elements without a
        ''' graphics state or font are passed over.
        ''' </summary>
        Private Shared Function isFontNotEmbedded(ByVal element As pdftron.PDF.Element, ByVal objParam As Object, ByRef stopLooping As Boolean) As Boolean
            Dim fontMissing As Boolean = False
            Dim pdfFont As PDF.Font = element.GetGState?.GetFont
            If pdfFont IsNot Nothing Then
                If pdfFont.GetSDFObj IsNot Nothing Then
                    ' Fonts with no SDF object are skipped entirely, so they never count as
                    ' missing.
                    If Not pdfFont.IsEmbedded OrElse pdfFont.GetType = PDF.Font.Type.e_Type3 Then
                        fontMissing = True
                        stopLooping = True
                    End If
                End If
            End If
            Return fontMissing
        End Function

        ''' <summary>
        ''' Element callback that stops the scan at the first element with an embedded font that has
        ''' a backing PDF object; elements without a font return False and the scan goes on.
        ''' </summary>
        Private Shared Function isAnyFontEmbedded(ByVal element As pdftron.PDF.Element, ByVal objParam As Object, ByRef stopLooping As Boolean) As Boolean
            Dim fontEmbedded As Boolean = False
            Dim pdfFont As PDF.Font = element.GetGState?.GetFont
            If pdfFont IsNot Nothing Then
                If pdfFont.GetSDFObj IsNot Nothing AndAlso pdfFont.IsEmbedded Then
                    fontEmbedded = True
                    stopLooping = True
                End If
            End If
            Return fontEmbedded
        End Function

        ''' <summary>
        ''' Element callback that returns True and stops the scan for image, inline image and path
        ''' elements alike.
        ''' </summary>
        Private Shared Function isElementAnImage(ByVal element As pdftron.PDF.Element, ByVal objParam As Object, ByRef stopLooping As Boolean) As Boolean
            Dim hasImage As Boolean = False
            Dim elementType As PDF.Element.Type = element.GetType
            Select Case elementType
                Case PDF.Element.Type.e_image, PDF.Element.Type.e_inline_image, PDF.Element.Type.e_path
                    hasImage = True
                    stopLooping = True
            End Select
            Return hasImage
        End Function

        ''' <summary>
        ''' Element callback that returns True and stops the scan at the first text element.
        ''' </summary>
        Private Shared Function isElementAText(ByVal element As pdftron.PDF.Element, ByVal objParam As Object, ByRef stopLooping As Boolean) As Boolean
            Dim hasText As Boolean = False
            Dim elementType As PDF.Element.Type = element.GetType
            Select Case elementType
                Case PDF.Element.Type.e_text
                    hasText = True
                    stopLooping = True
            End Select
            Return hasText
        End Function

        ''' <summary>
        ''' Element callback for ExtractText: appends each text run to the StringBuilder passed in
        ''' objParam and never stops the scan; objParam has to be a StringBuilder or the assignment
        ''' fails.
        ''' </summary>
        Private Shared Function extractTextFromElement(ByVal element As pdftron.PDF.Element, ByVal objParam As Object, ByRef stopLooping As Boolean) As Boolean
            extractTextFromElement = True
            Dim sb As System.Text.StringBuilder = objParam
            Dim elementType As PDF.Element.Type = element.GetType
            Select Case elementType
                Case PDF.Element.Type.e_text
                    Dim str As String = element.GetTextString()
                    sb.Append(str)
                ' A line break is added at the end of each text block, so text from separate BT/ET
                ' blocks ends up on separate lines.
                Case PDF.Element.Type.e_text_end
                    sb.AppendLine()
                Case PDF.Element.Type.e_text_begin
            End Select
        End Function

        ''' <summary>
        ''' Set on the first Dispose so that later calls do nothing.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Managed cleanup runs only when called from Dispose(); reset releases the PDFDoc and
            ' deletes this instance's temp files.
            If Not Me.disposedValue Then
                If disposing Then
                    reset()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Suppressing finalization is enough here, since all the cleanup already ran in
            ' Dispose(True).
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "IPDFAttachments"
        ''' <summary>
        ''' Returns a blank attachment with default flags (printable, everything else off), ready to
        ''' be filled in and passed to AddFileAttachment.
        ''' </summary>
        Public Function CreateAttachment() As IFileAttachment Implements IPDFAttachments.CreateAttachment
            Return New FileAttachment()
        End Function

        ''' <summary>
        ''' Reads the file attachment annotations of the first page only, wrapping each one so its
        ''' flags, file name and position are copied into the wrapper; returns Nothing both when
        ''' there are no pages and when none are found, never an empty list.
        ''' </summary>
        Public Function LoadFileAttachments() As System.Collections.Generic.IEnumerable(Of IFileAttachment) Implements IPDFAttachments.LoadFileAttachments
            If CountPages > 0 Then
                ' Only the first page is scanned; attachments placed on other pages are not
                ' returned.
                Dim firstPage As PDF.Page = _pdfDoc.GetPage(1), pages As LinkedList(Of IFileAttachment)
                pages = New LinkedList(Of IFileAttachment)()
                Dim annot As PDF.Annot
                For a As Integer = 0 To firstPage.GetNumAnnots - 1
                    annot = firstPage.GetAnnot(a)
                    Select Case annot.GetType
                        Case PDF.Annot.Type.e_FileAttachment
                            ' Setting PDFTronFileAttachment runs Init, which copies the
                            ' annotation's data into the wrapper and clears Changed.
                            Dim fa As IFileAttachment = New FileAttachment With {.PDFTronFileAttachment = New PDF.Annots.FileAttachment(annot)}
                            pages.AddLast(fa)
                    End Select
                Next
                If pages.Count = 0 Then
                    Return Nothing
                Else
                    Return pages
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Wrapper for pdftron.PDF.Annots.FileAttachment.Create
        ''' </summary>
        Public Sub AddFileAttachment(ByVal attachment As IFileAttachment) Implements IPDFAttachments.AddFileAttachment
            ' Only queues the attachment; nothing reaches the document until Save. With no
            ' document loaded or no pages, the attachment is silently dropped.
            If CountPages > 0 Then
                _Attachments.AddLast(attachment)
            End If
        End Sub

        ''' <summary>
        ''' Builds one file attachment annotation from an IFileAttachment and adds it to the target
        ''' page; any failure is traced and rethrown as RAOutputException with the file path.
        ''' </summary>
        Private Sub _AddFileAttachment_(ByVal doc As SDF.SDFDoc, ByVal attachment As IFileAttachment)
            If CountPages > 0 Then
                Try
                    ' The annotation gets a zero-size rectangle at the origin, so it takes no room
                    ' on the page; attachment.FileName is the path of the file that gets embedded.
                    Dim fa As PDF.Annots.FileAttachment = PDF.Annots.FileAttachment.Create(doc, New PDF.Rect(0, 0, 0, 0), attachment.FileName)
                    fa.SetFlag(PDF.Annot.Flag.e_hidden, attachment.IsHidden)
                    fa.SetFlag(PDF.Annot.Flag.e_locked_contents, attachment.IsContentLocked)
                    fa.SetFlag(PDF.Annot.Flag.e_invisible, attachment.IsInvisible)
                    fa.SetFlag(PDF.Annot.Flag.e_locked, attachment.IsLocked)
                    fa.SetFlag(PDF.Annot.Flag.e_no_rotate, attachment.IsNoRotate)
                    fa.SetFlag(PDF.Annot.Flag.e_no_view, attachment.IsNoView)
                    fa.SetFlag(PDF.Annot.Flag.e_no_zoom, attachment.IsNoZoom)
                    fa.SetFlag(PDF.Annot.Flag.e_print, attachment.IsPrintable)
                    fa.SetFlag(PDF.Annot.Flag.e_read_only, attachment.IsReadOnly)
                    If Not String.IsNullOrEmpty(attachment.UniqueID) Then
                        fa.SetUniqueID(attachment.UniqueID)
                    End If
                    ' PlacedOnPage is used as a 1-based page number, and 0 (the default of a new
                    ' attachment) is treated as page 1.
                    Dim pageNumber As Integer = attachment.PlacedOnPage
                    If pageNumber = 0 Then
                        pageNumber = 1
                    End If
                    _pdfDoc.GetPage(pageNumber).AnnotPushBack(fa)
                Catch ex As Exception
                    Trace.ErrorMessage(ex, True)
                    Throw New RAOutputException($"Fehler beim hinzufügen einer Dateianlage zur PDF Datei ""{_path}""", ex)
                End Try
            End If
        End Sub

#End Region

#Region "IPDFXmp"

        ''' <summary>
        ''' Stores the bytes as a new indirect stream, tags it with a /Type name equal to the key,
        ''' and replaces any entry under the same key in the document catalog; stored with key
        ''' "Metadata", for example, it becomes the catalog's /Metadata stream.
        ''' </summary>
        Sub AddData(ByVal key As String, ByVal metadataByte() As Byte) Implements IPDFXmp.AddData
            Dim metaDataObj As SDF.Obj = _pdfDoc.CreateIndirectStream(metadataByte)
            metaDataObj.PutName("Type", key)
            ' Erasing first makes sure the old entry is gone before the new stream is put under
            ' the key.
            _pdfDoc.GetRoot().Erase(key)
            _pdfDoc.GetRoot().Put(key, metaDataObj)
        End Sub

        ''' <summary>
        ''' Reads back a catalog stream written by AddData or already in the file, decoded by its
        ''' filters; returns an empty array when the key is not in the catalog.
        ''' </summary>
        Function GetData(ByVal key As String) As Byte() Implements IPDFXmp.GetData
            Dim bufSize As Integer = 256
            Dim Lbuf() As Byte, size As Integer, result As New List(Of Byte)

            Using objData As SDF.Obj = _pdfDoc.GetRoot().FindObj(key)
                If (objData IsNot Nothing) Then
                    ' To read the stream contained in Metadata, use the following code
                    Using decodedStream As Filters.Filter = objData.GetDecodedStream()
                        Using Lfilter As New Filters.FilterReader(decodedStream)
                            ' ReDim takes the upper bound, so the buffer holds bufSize + 1 = 257
                            ' bytes, and each Read fills at most that many.
                            ReDim Lbuf(bufSize)
                            size = Lfilter.Read(Lbuf)
                            ' A read of 0 bytes marks the end of the stream; only the size bytes
                            ' actually read from each chunk are kept.
                            Do While (size <> 0)
                                result.AddRange(Lbuf.Take(size))
                                ReDim Lbuf(bufSize)
                                size = Lfilter.Read(Lbuf)
                            Loop
                        End Using
                    End Using
                End If
            End Using

            Return result.ToArray
        End Function
#End Region

#Region "Stamps"

        ''' <summary>
        ''' Removes stamps from every page from 1 to CountPages.
        ''' </summary>
        Public Sub DeleteAllStamps() Implements IPDFStamp.DeleteAllStamps
            PDF.Stamper.DeleteStamps(_pdfDoc, New PDF.PageSet(1, CountPages))
        End Sub

        ''' <summary>
        ''' Makes a bitmap sized to the measured text, filled with backColor, with an optional
        ''' 2-pixel border and, for underlined fonts, a 1-pixel line near the bottom, all drawn in
        ''' textColor.
        ''' </summary>
        Private Shared Function CreateBitmapImage(ByVal sImageText As String, ByVal font As System.Drawing.Font, ByVal textColor As System.Drawing.Color, ByVal backColor As System.Drawing.Color, ByVal border As Boolean) As System.Drawing.Bitmap
            ' The 1x1 bitmap only supplies a Graphics for measuring; it is replaced by a bitmap of
            ' the measured size.
            Dim img As New System.Drawing.Bitmap(1, 1), intWidth As Integer, intHeight As Integer

            ' Create a new font using the passed font and style and set the GraphicsUnit to pixels.
            Dim drawFont As New System.Drawing.Font(font.Name, font.Size, font.Style, System.Drawing.GraphicsUnit.Pixel)

            ' Create a temporary graphics object to get the width and height of the text.
            Using measureGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(img)
                ' Get int width of drawing area using passed text and font.
                intWidth = Convert.ToInt32(measureGraphics.MeasureString(sImageText, drawFont).Width)
                ' Get int height of drawing area using passed text and font.
                intHeight = Convert.ToInt32(measureGraphics.MeasureString(sImageText, drawFont).Height)
                ' Create a new bitmap using with and height.
                img = New System.Drawing.Bitmap(img, New Size(intWidth, intHeight))
            End Using

            ' Create a new graphics object to draw on by passing the new bitmap.
            Using imageGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(img)
                ' Clear the image and set the background color by passing the BackColor property.
                imageGraphics.Clear(backColor)

                ' Draw a border around image if desired.
                If (border) Then
                    ' Create a new pen to draw on the bitmap.
                    Using pen As New System.Drawing.Pen(textColor, 2)
                        ' Draw a line along the top of the image.
                        imageGraphics.DrawLine(pen, New Point(0, 0), New Point(img.Width, 0))
                        ' Draw a line along the left of the image.
                        imageGraphics.DrawLine(pen, New Point(0, 0), New Point(0, img.Height))
                        ' Draw a line along the right of the image.
                        imageGraphics.DrawLine(pen, New Point(img.Width, 0), New Point(img.Width, img.Height))
                        ' Draw a line along the bottom of the image.
                        imageGraphics.DrawLine(pen, New Point(0, img.Height), New Point(img.Width, img.Height))
                    End Using
                End If

                ' The underline runs from x = 4 to width - 3 at height - 3; for a 100 x 20 bitmap
                ' that is from (4, 17) to (97, 17).
                If font.Underline Then
                    Using pen As New System.Drawing.Pen(textColor, 1)
                        imageGraphics.DrawLine(pen, New Point(4, img.Height - 3), New Point(img.Width - 3, img.Height - 3))
                    End Using
                End If

                ' Set Smooth graphics is better.
                imageGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
                imageGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

                ' Flush all graphics changes to the img.
                imageGraphics.Flush()
            End Using
            Return img
        End Function

        ''' <summary>
        ''' Stamps every page from 1 to CountPages.
        ''' </summary>
        Public Sub AddTextStamp(ByVal stampStyle As StampStyle) Implements IPDFStamp.AddTextStamp
            AddTextStamp(stampStyle, 1, CountPages)
        End Sub

        ''' <summary>
        ''' Stamps a background image and then the text onto pages fromPage to toPage (1-based,
        ''' inclusive), both placed from the top-left or top-right corner by the style's margins;
        ''' missing colours are filled in on the StampStyle object the caller passed.
        ''' </summary>
        Public Sub AddTextStamp(ByVal stampStyle As StampStyle, ByVal fromPage As Integer, ByVal toPage As Integer) Implements IPDFStamp.AddTextStamp
            Dim drawingFontStyle As FontStyle = System.Drawing.FontStyle.Regular, bkgndColor As System.Drawing.Color, drawBorder As Boolean
            If Convert.ToBoolean(stampStyle.FontStyle And StampFontStyle.Bold) Then
                drawingFontStyle = drawingFontStyle Or System.Drawing.FontStyle.Bold
            End If
            If Convert.ToBoolean(stampStyle.FontStyle And StampFontStyle.Italic) Then
                drawingFontStyle = drawingFontStyle Or System.Drawing.FontStyle.Italic
            End If
            If Convert.ToBoolean(stampStyle.FontStyle And StampFontStyle.Underline) Then
                drawingFontStyle = drawingFontStyle Or System.Drawing.FontStyle.Underline
            End If

            ' An empty colour means unset; font and border fall back to black and the background
            ' to light gray.
            If stampStyle.FontColor.IsEmpty Then
                stampStyle.FontColor = System.Drawing.Color.Black
            End If
            If stampStyle.BorderColor.IsEmpty Then
                stampStyle.BorderColor = System.Drawing.Color.Black
            End If
            If stampStyle.BackgroundColor.IsEmpty Then
                stampStyle.BackgroundColor = System.Drawing.Color.LightGray
            End If

            ' The background colour is only used when Background is set; otherwise the image stays
            ' transparent behind the text.
            If stampStyle.Background Then
                bkgndColor = stampStyle.BackgroundColor
            Else
                bkgndColor = System.Drawing.Color.Transparent
            End If

            ' drawBorder is used only as the first flag passed to CreateTrueTypeFont; the stamp's
            ' border is controlled by stampStyle.Border.
            drawBorder = True

            Using stampFont As System.Drawing.Font = New System.Drawing.Font(stampStyle.FontName, CSng(stampStyle.FontSize), drawingFontStyle)
                ' The border colour is passed as the bitmap's drawing colour, so the border and
                ' underline lines take BorderColor, not FontColor.
                Using img As Bitmap = CreateBitmapImage(stampStyle.Text, stampFont, stampStyle.BorderColor, bkgndColor, stampStyle.Border)
                    Using imageSet As New SDF.ObjSet()
                        Using imageArray As SDF.Obj = imageSet.CreateArray()
                            ' The array [/Flate /Level 9] passed to Image.Create asks for Flate
                            ' compression at level 9.
                            imageArray.PushBackName("Flate")
                            imageArray.PushBackName("Level")
                            imageArray.PushBackNumber(9)
                            Using doc As SDF.SDFDoc = _pdfDoc.GetSDFDoc()
                                Using pdfImage As pdftron.PDF.Image = pdftron.PDF.Image.Create(doc, img, imageArray)
                                    ' ********************************************************************
                                    ' **** EXAMINE THE FROWING - LOOKING FOR TROUBLESHOOTING HINTS ******
                                    Using pdfStamper As PDF.Stamper = New pdftron.PDF.Stamper(PDF.Stamper.SizeType.e_absolute_size,
                                                                                          CDbl(pdfImage.GetImageWidth), CDbl(pdfImage.GetImageHeight))

                                        ' RightMargin is a Boolean: True aligns to the top-right
                                        ' corner, False to the top-left, and the margins below
                                        ' count from that corner.
                                        If stampStyle.RightMargin Then
                                            pdfStamper.SetAlignment(PDF.Stamper.HorizontalAlignment.e_horizontal_right,
                                                    pdftron.PDF.Stamper.VerticalAlignment.e_vertical_top)
                                        Else
                                            pdfStamper.SetAlignment(PDF.Stamper.HorizontalAlignment.e_horizontal_left,
                                                                 pdftron.PDF.Stamper.VerticalAlignment.e_vertical_top)
                                        End If

                                        Using toPageSet As PDF.PageSet = New PDF.PageSet(fromPage, toPage)
                                            Using pdftronFont As PDF.Font = pdftron.PDF.Font.CreateTrueTypeFont(_pdfDoc, stampFont, drawBorder, False)
                                                pdfStamper.SetFont(pdftronFont)
                                                ' Margins are in centimetres and are turned into
                                                ' points by * 72 / 2.54, so a margin of 2.54 cm
                                                ' becomes 72 points and 1 cm about 28.35 points.
                                                pdfStamper.SetPosition(stampStyle.BorderMargin * 72.0 / 2.54, stampStyle.TopMargin * 72.0 / 2.54)
                                                pdfStamper.StampImage(_pdfDoc, pdfImage, toPageSet)
                                                ' The text goes 3 points further in from the side
                                                ' than the image, so it starts slightly inside the
                                                ' background box.
                                                pdfStamper.SetPosition(stampStyle.BorderMargin * 72.0 / 2.54 + 3, stampStyle.TopMargin * 72.0 / 2.54)
                                                ' The text is sized by font size, not by the image's
                                                ' absolute size used for the first stamp.
                                                pdfStamper.SetSize(pdftron.PDF.Stamper.SizeType.e_font_size, CDbl(stampStyle.FontSize), CDbl(stampStyle.FontSize))
                                                Using clrrr As pdftron.PDF.ColorPt = New pdftron.PDF.ColorPt
                                                    ' ColorPt takes channels from 0 to 1, so each byte
                                                    ' is divided by 255; R = 255 gives 1.0 and R = 128
                                                    ' about 0.502.
                                                    clrrr.Set(stampStyle.FontColor.R / 255.0, stampStyle.FontColor.G / 255.0, stampStyle.FontColor.B / 255.0)
                                                    pdfStamper.SetFontColor(clrrr)
                                                    pdfStamper.StampText(_pdfDoc, stampStyle.Text, toPageSet)
                                                End Using

                                            End Using
                                        End Using
                                    End Using
                                    ' ********************************************************************
                                End Using
                            End Using
                        End Using
                    End Using
                End Using
            End Using
        End Sub

#End Region

        ''' <summary>
        ''' Parses the XFDF string into an FDF document and queues it for Save; when no document is
        ''' loaded only a warning is logged and the content is dropped.
        ''' </summary>
        Public Sub MergeAnnotations(ByVal annotationsContent As String) Implements IPdfAnnotations.MergeAnnotations
            If Not IsLoaded Then
                _tracer.LogWarning(String.Format("'{0}' could not be loaded", _path))
            Else
                _Annotations.AddLast(New pdftron.FDF.FDFDoc(pdftron.FDF.FDFDoc.CreateFromXFDF(annotationsContent)))
            End If
        End Sub

        ''' <summary>
        ''' Clears the path, deletes every temp file matching this instance's mask, then closes and
        ''' disposes the PDFDoc; Open, Close and Dispose all rely on it.
        ''' </summary>
        Private Sub reset()
            _path = String.Empty
            ' Formatting the mask with "*" gives a wildcard such as "<guid>-*.emf", which matches
            ' the files of every page of this instance only.
            Dim files() As String = IO.Directory.GetFiles(IO.Path.GetDirectoryName(_TempFileMask), IO.Path.GetFileName(String.Format(_TempFileMask, "*")))
            If files IsNot Nothing AndAlso files.Count > 0 Then
                For Each txtFile In files
                    General.FileSystem.KillFile(txtFile, False)
                Next
            End If

            ' The check lets reset run when nothing is open, as it does on the first Open.
            If _pdfDoc IsNot Nothing Then
                _pdfDoc.Close()
                _pdfDoc.Dispose()
                _pdfDoc = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Hands out the raw PDFDoc so another instance can copy pages from it in InsertPages.
        ''' </summary>
        Public ReadOnly Property ThePDFObjectHandle As Object Implements IExistingPDFFileDocument.ThePDFObjectHandle
            Get
                Return _pdfDoc
            End Get
        End Property

        ''' <summary>
        ''' Copies source pages iStartPage to iEndPage (0-based, inclusive) in front of page
        ''' iInsertBefore (0-based), or at the end when iInsertBefore is -1, and returns True.
        ''' </summary>
        Function InsertPages(ByVal epfdSource As IExistingPDFFileDocument, ByVal iInsertBefore As Integer, ByVal iStartPage As Integer, ByVal iEndPage As Integer, ByVal bInserBookmark As Boolean) As Boolean Implements IExistingPDFFileDocument.InsertPages
            Dim beforePageIdx As Integer,
                insertFlags As pdftron.PDF.PDFDoc.InsertFlag = pdftron.PDF.PDFDoc.InsertFlag.e_none

            ' With 4 pages, -1 gives 5 (append after the last page), and iInsertBefore = 2 gives
            ' 3, so the pages land in front of the third page.
            If iInsertBefore = -1 Then
                beforePageIdx = CountPages + 1
            Else
                beforePageIdx = iInsertBefore + 1
            End If
            If bInserBookmark Then
                insertFlags = pdftron.PDF.PDFDoc.InsertFlag.e_insert_bookmark
            End If
            ' The source's handle is cast to PDFDoc, so the source has to be a document of this
            ' kind with an open file.
            _pdfDoc.InsertPages(beforePageIdx, CType(epfdSource.ThePDFObjectHandle, pdftron.PDF.PDFDoc), iStartPage + 1, iEndPage + 1, insertFlags)
            Return True
        End Function

        ''' <summary>
        ''' Copies one 0-based page, with bookmarks, into a new empty document and saves that
        ''' document to sTargetFile; iPageNr 0 copies page 1.
        ''' </summary>
        Function SavePageToFile(ByVal iPageNr As Integer, ByVal sTargetFile As String) As Boolean Implements IExistingPDFFileDocument.SavePageToFile
            Dim ppage As Integer = iPageNr + 1
            Using doc As New PDF.PDFDoc()
                doc.InsertPages(1, Me._pdfDoc, ppage, ppage, PDF.PDFDoc.InsertFlag.e_insert_bookmark)
                Save(doc, Nothing, Nothing, sTargetFile)
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Holds attachment settings in plain properties and records whether any of them changed
        ''' since it was last loaded from an annotation.
        ''' </summary>
        Private Class FileAttachment
            Implements IFileAttachment


            ''' <summary>
            ''' Set by the property setters when a value really changes, and cleared at the end of
            ''' Init.
            ''' </summary>
            Private _Changed As Boolean
            Private _FileName As String
            Private _IsContentLocked As Boolean
            Private _IsHidden As Boolean
            Private _IsInvisible As Boolean
            Private _IsLocked As Boolean
            Private _IsNoRotate As Boolean
            Private _IsNoView As Boolean
            Private _IsNoZoom As Boolean
            Private _IsPrintable As Boolean
            Private _IsReadOnly As Boolean
            Private _PlacedOnPage As Integer
            Private _Size As System.Drawing.SizeF
            Private _Location As System.Drawing.PointF
            Private _PDFTronFileAttachment As PDF.Annots.FileAttachment

            ''' <summary>
            ''' Setting the property to Nothing runs Init, which sets the defaults of a new
            ''' attachment.
            ''' </summary>
            Public Sub New()
                PDFTronFileAttachment = Nothing
            End Sub

            Property Changed As Boolean
                Get
                    Return _Changed
                End Get
                Set(ByVal value As Boolean)
                    _Changed = value
                End Set
            End Property
            Public Property FileName As String Implements IFileAttachment.FileName
                Get
                    Return _FileName
                End Get
                Set(ByVal value As String)
                    ' Changed is raised only when the value differs, so setting the same value
                    ' again leaves it clear.
                    If Not String.Equals(_FileName, value) Then
                        _FileName = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsContentLocked As Boolean Implements IFileAttachment.IsContentLocked
                Get
                    Return _IsContentLocked
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsContentLocked, value) Then
                        _IsContentLocked = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsHidden As Boolean Implements IFileAttachment.IsHidden
                Get
                    Return _IsHidden
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsHidden, value) Then
                        _IsHidden = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsInvisible As Boolean Implements IFileAttachment.IsInvisible
                Get
                    Return _IsInvisible
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsInvisible, value) Then
                        _IsInvisible = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsLocked As Boolean Implements IFileAttachment.IsLocked
                Get
                    Return _IsLocked
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsLocked, value) Then
                        _IsLocked = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsNoRotate As Boolean Implements IFileAttachment.IsNoRotate
                Get
                    Return _IsNoRotate
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsNoRotate, value) Then
                        _IsNoRotate = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsNoView As Boolean Implements IFileAttachment.IsNoView
                Get
                    Return _IsNoView
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsNoView, value) Then
                        _IsNoView = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsNoZoom As Boolean Implements IFileAttachment.IsNoZoom
                Get
                    Return _IsNoZoom
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsNoZoom, value) Then
                        _IsNoZoom = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsPrintable As Boolean Implements IFileAttachment.IsPrintable
                Get
                    Return _IsPrintable
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsPrintable, value) Then
                        _IsPrintable = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property IsReadOnly As Boolean Implements IFileAttachment.IsReadOnly
                Get
                    Return _IsReadOnly
                End Get
                Set(ByVal value As Boolean)
                    If Not Object.Equals(_IsReadOnly, value) Then
                        _IsReadOnly = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property PlacedOnPage As Integer Implements IFileAttachment.PlacedOnPage
                Get
                    Return _PlacedOnPage
                End Get
                Set(ByVal value As Integer)
                    If Not Object.Equals(_PlacedOnPage, value) Then
                        _PlacedOnPage = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property Size As System.Drawing.SizeF Implements IFileAttachment.Size
                Get
                    Return _Size
                End Get
                Set(ByVal value As System.Drawing.SizeF)
                    If Not Object.Equals(_Size, value) Then
                        _Size = value
                        Changed = True
                    End If
                End Set
            End Property
            Public Property Location As PointF Implements IFileAttachment.Location
                Get
                    Return _Location
                End Get
                Set(ByVal value As System.Drawing.PointF)
                    If Not Object.Equals(_Location, value) Then
                        _Location = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Setting this reloads every other property from the annotation, or resets them to
            ''' defaults when set to Nothing.
            ''' </summary>
            Property PDFTronFileAttachment As PDF.Annots.FileAttachment
                Get
                    Return _PDFTronFileAttachment
                End Get
                Set(ByVal value As PDF.Annots.FileAttachment)
                    ' Init has to follow the assignment because it reads _PDFTronFileAttachment.
                    _PDFTronFileAttachment = value
                    Init()
                End Set
            End Property

            ''' <summary>
            ''' Fills the properties from the annotation's flags, file spec and rectangle, or with
            ''' defaults when there is none, and finally clears Changed, because the setters raise
            ''' it while loading.
            ''' </summary>
            Private Sub Init()
                If _PDFTronFileAttachment Is Nothing Then
                    Me.FileName = Nothing
                    Me.IsContentLocked = False
                    Me.IsHidden = False
                    Me.IsInvisible = False
                    Me.IsLocked = False
                    Me.IsNoRotate = False
                    Me.IsNoView = False
                    Me.IsNoZoom = False
                    ' A new attachment is printable by default; all other flags start off and
                    ' PlacedOnPage 0 is later treated as page 1.
                    Me.IsPrintable = True
                    Me.IsReadOnly = False
                    Me.Location = PointF.Empty
                    Me.PlacedOnPage = 0
                    Me.Size = SizeF.Empty
                    Me.UniqueID = Nothing
                Else
                    Dim fs As PDF.FileSpec = _PDFTronFileAttachment.GetFileSpec()
                    ' Only the file name part of the file spec path is kept.
                    Me.FileName = IO.Path.GetFileName(fs.GetFilePath())
                    Me.IsContentLocked = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_locked_contents)
                    Me.IsHidden = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_hidden)
                    Me.IsInvisible = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_invisible)
                    Me.IsLocked = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_locked)
                    Me.IsNoRotate = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_no_rotate)
                    Me.IsNoView = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_no_view)
                    Me.IsNoZoom = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_no_zoom)
                    Me.IsPrintable = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_print)
                    Me.IsReadOnly = _PDFTronFileAttachment.GetFlag(PDF.Annot.Flag.e_read_only)
                    Dim pg As PDF.Page = _PDFTronFileAttachment.GetPage
                    Dim rc As PDF.Rect = _PDFTronFileAttachment.GetRect()
                    Me.Location = New PointF(CSng(rc.x1), CSng(rc.y1))
                    Me.Size = New SizeF(CSng(rc.Width), CSng(rc.Height))
                    ' The page index is read from the page the annotation lives on.
                    Me.PlacedOnPage = _PDFTronFileAttachment.GetPage.GetIndex
                    ' A missing or unreadable unique ID leaves UniqueID as Nothing instead of
                    ' failing the load.
                    Try
                        Dim objB As SDF.Obj = _PDFTronFileAttachment.GetUniqueID
                        If objB IsNot Nothing Then
                            Me.UniqueID = objB.GetAsPDFText
                        End If
                    Catch ex As Exception
                        Me.UniqueID = Nothing
                    End Try
                End If
                ' Loading is not a user change, so Changed ends up False in both branches.
                Me.Changed = False
            End Sub

            Property UniqueID As String Implements IFileAttachment.UniqueID
                Get
                    Return _UniqueID
                End Get
                Set(ByVal value As String)
                    If Not String.Equals(_UniqueID, value) Then
                        _UniqueID = value
                        Changed = True
                    End If
                End Set
            End Property

            Private _UniqueID As String

            ''' <summary>
            ''' Exports the embedded file into targetDirectory under its original file name; nothing
            ''' happens for attachments not loaded from a document, and export errors are traced,
            ''' not thrown.
            ''' </summary>
            Public Sub Save(ByVal targetDirectory As String) Implements IFileAttachment.Save
                If PDFTronFileAttachment IsNot Nothing Then
                    Try
                        Dim fs As PDF.FileSpec = PDFTronFileAttachment.GetFileSpec()
                        ' Only the file name is taken from the stored path, so the file is always
                        ' written directly into targetDirectory.
                        Dim absFilename As String = targetDirectory.CombinePath(IO.Path.GetFileName(fs.GetFilePath()))
                        fs.Export(absFilename)
                    Catch ex As Exception
                        Trace.ErrorMessage(ex, True)
                    End Try
                End If
            End Sub

        End Class


    End Class

End Namespace
