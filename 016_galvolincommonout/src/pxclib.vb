Imports System.Runtime.InteropServices

''' <summary>
''' Thin shared wrapper over the pxclib40 exports. Each wrapper returns the library status code
''' unchanged, so callers check it themselves. Only GetPageDC tests a status, using
''' PXError.IS_DS_FAILED.
''' </summary>
Friend Class PXCLib

    ''' <summary>
    ''' Values passed as the bEmbedd argument of PXC_SetFontEmbeddA through SetFontEmbedd. The
    ''' numeric values are part of the native contract and must not be renumbered.
    ''' </summary>
    Friend Enum PXC_EmbeddType As Integer
        NeverEmbedd = 1
        ForceEmbedd = 2
    End Enum

    ''' <summary>
    ''' Four 32-bit integers in left, top, right, bottom order. This struct is passed ByRef to
    ''' PXC_GetContentDC and PXC_CropImage, so the field order must not change.
    ''' </summary>
    Friend Structure RECT
        Public iLeft As Int32
        Public iTop As Int32
        Public iRight As Int32
        Public iBottom As Int32
    End Structure

    ''' <summary>
    ''' Four doubles need no padding, so Pack:=1 does not move any field. The left, top, right,
    ''' bottom order is what the native side reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Friend Structure PXC_RectF
        Public left As Double
        Public top As Double
        Public right As Double
        Public bottom As Double
    End Structure

    ''' <summary>
    ''' Each read builds a new string instance with the same text.
    ''' </summary>
    Public Shared ReadOnly Property DevKey As String
        Get
            Return (New System.Text.StringBuilder("<PXC_DEVELOPER_KEY>").ToString())
        End Get
    End Property

    ''' <summary>
    ''' These are GetDeviceCaps index values, not pixel counts.
    ''' </summary>
    Private Const LOGPIXELSX As Int64 = 88 ' Logical pixels/inch in X
    Private Const LOGPIXELSY As Int64 = 90 ' Logical pixels/inch in Y

    ''' <summary>
    ''' Signature of the progress callback accepted by PXC_SetCallback. A delegate handed to
    ''' native code must stay referenced for as long as the library may call it.
    ''' </summary>
    Private Delegate Function CALLBACK_FUNC(state As Int32, level As Int32, param As Int32) As Boolean


    ' - Enables the link analyzer for the specified document - //
    <DllImport("pxclib40", EntryPoint:="PXC_EnableLinkAnalyzer")>
    Private Shared Function PXC_EnableLinkAnalyzer(pdf As IntPtr, bEnable As Boolean) As Int32
    End Function

    ' - Enables encryption for the specified document - //
    <DllImport("pxclib40", EntryPoint:="PXC_EnableSecurity")>
    Private Shared Function PXC_EnableSecurity(pdf As IntPtr, bEnable As Boolean, <MarshalAs(UnmanagedType.LPStr)> UserPwd As String, <MarshalAs(UnmanagedType.LPStr)> OwnerPwd As String) As Int32
    End Function

    ' - Creates a new PDF document and returns its access handle - //
    <DllImport("pxclib40", EntryPoint:="PXC_NewDocument")>
    Public Shared Function PXC_NewDocument(ByRef pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> key As String, <MarshalAs(UnmanagedType.LPStr)> devCode As String) As Int32
    End Function

    ' - Releases an existing document object opend with PxclibOpenDocument or created with PxclibNewDocument. - //
    <DllImport("pxclib40", EntryPoint:="PXC_ReleaseDocument")>
    Private Shared Function PXC_ReleaseDocument(pdf As IntPtr) As Int32
    End Function

    ' - Function can be used to pass sub level callback events to an upper level such as a dialog box or an application during a specified PXCLIB function processing. Some functions, which require longer processing time such as image compression,... - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetCallback")>
    Private Shared Function PXC_SetCallback(pdf As IntPtr, clbFn As CALLBACK_FUNC, clbParam As Int32) As Int32
    End Function

    ' - Defines the compression options that should be used when a PDF document is created with PXCLib   - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetCompression")>
    Private Shared Function PXC_SetCompression(pdf As IntPtr, bText As Boolean, bAscii As Boolean, cColor As Int32, jpegQual As Int32, cIndexed As Int32, cMono As Int32) As Int32
    End Function

    ' - Assigns a specify Info data field of an opened PDF document, (ANSI variant). - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetDocumentInfoA")>
    Private Shared Function PXC_SetDocumentInfoA(pdf As IntPtr, field As Int32, <MarshalAs(UnmanagedType.LPStr)> val As String) As Int32
    End Function

    ' - Assigns additional Info items (Custom document info dictionary) to an opened PDF document - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetDocumentInfoExA")>
    Private Shared Function PXC_SetDocumentInfoExA(pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> key As String, <MarshalAs(UnmanagedType.LPStr)> val As String) As Int32
    End Function

    ' - Assigns additional Info items (Custom document info dictionary) to an opened PDF document - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetDocumentInfoExW")>
    Private Shared Function PXC_SetDocumentInfoExW(pdf As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> key As String, <MarshalAs(UnmanagedType.LPWStr)> val As String) As Int32
    End Function

    ' - Assigns a specify Info data field of an opened PDF document (UNICODE) - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetDocumentInfoW")>
    Private Shared Function PXC_SetDocumentInfoW(pdf As IntPtr, field As Int32, <MarshalAs(UnmanagedType.LPWStr)> val As String) As Int32
    End Function

    ' - Sets the PDF specification version to use when the document is written to a file or stream - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetSpecVersion")>
    Public Shared Function PXC_SetSpecVersion(pdf As IntPtr, ver As Int32, bCompatMode As Boolean) As Int32
    End Function

    ' - Sets how the document should be displayed when it is opened in Acrobat Reader - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetViewerPreferences")>
    Private Shared Function PXC_SetViewerPreferences(pdf As IntPtr, vprefs As Int32) As Int32
    End Function

    ' - Writes the document to a file (ANSI path) - //
    <DllImport("pxclib40", EntryPoint:="PXC_WriteDocumentA")>
    Private Shared Function PXC_WriteDocumentA(pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> fName As String) As Int32
    End Function
    ' - Writes the document to a file (ANSI path) (extended) - //
    <DllImport("pxclib40", EntryPoint:="PXC_WriteDocumentExA")>
    Private Shared Function PXC_WriteDocumentExA(pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> lpszFileName As String, dwFileNameLen As Int32, dwFlags As Int32, <MarshalAs(UnmanagedType.LPStr)> appname As String) As Int32
    End Function

    ' - Writes the document to a file (Unicode path) - //
    <DllImport("pxclib40", EntryPoint:="PXC_WriteDocumentW")>
    Private Shared Function PXC_WriteDocumentW(pdf As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> fName As String) As Int32
    End Function
    ' - Writes the document to a file (UNICODE path) (extended) - //
    <DllImport("pxclib40", EntryPoint:="PXC_WriteDocumentExW")>
    Private Shared Function PXC_WriteDocumentExW(pdf As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> lpszFileName As String, dwFileNameLen As Int32, dwFlags As Int32, <MarshalAs(UnmanagedType.LPWStr)> appname As String) As Int32
    End Function

    ' - Adds a new page to the document - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddPage")>
    Private Shared Function PXC_AddPage(pdf As IntPtr, width As Double, height As Double, ByRef page As IntPtr) As Int32
    End Function

    ' - Returns the Nth page object handle (scanning pages in document order) - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetPage")>
    Private Shared Function PXC_GetPage(pdf As IntPtr, index As Int32, ByRef page As Int32) As Int32
    End Function

    ' - Returns the index of the specified page within the document's page list - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetPageIndex")>
    Private Shared Function PXC_GetPageIndex(pdf As IntPtr, page As Int32, ByRef index As Int32) As Int32
    End Function
    ' - Retrieves the page rotation angle - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetPageRotation")>
    Private Shared Function PXC_GetPageRotation(page As IntPtr, ByRef angle As Int32) As Int32
    End Function

    ' - Returns the number of pages in a opened document - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetPagesCount")>
    Private Shared Function PXC_GetPagesCount(pdf As IntPtr, ByRef count As Int32) As Int32
    End Function

    ' - Retrieves the page width and height - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetPageSize")>
    Private Shared Function PXC_GetPageSize(page As Int32, ByRef width As Double, ByRef height As Double) As Int32
    End Function

    ' - Sets the page rotation angle (multiple of 90° i.e. 0, 90, 180, 270) - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetPageRotation")>
    Private Shared Function PXC_SetPageRotation(page As Int32, angle As Int32) As Int32
    End Function

    ' - Sets document flags to allow or enforce - embedding fonts in the output file - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetEmbeddingOptions")>
    Private Shared Function PXC_SetEmbeddingOptions(pdf As IntPtr, bAllowEmbedding As Boolean, bForceEmbedding As Boolean, bToUnicode As Boolean) As Int32
    End Function

    ' - Sets the global embedding flag for a specified font. - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetFontEmbeddA")>
    Private Shared Function PXC_SetFontEmbeddA(pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> lpszFontName As String, bEmbedd As PXC_EmbeddType) As Int32
    End Function

    ' - Adds a Windows Enhanced metafile to a document as an image object - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddEnhMetafile")>
    Private Shared Function PXC_AddEnhMetafile(pdf As IntPtr, metafile As IntPtr, ByRef image As Int32) As Int32
    End Function

    ' - Adds an image file to a document - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddImageA")>
    Private Shared Function PXC_AddImageA(pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> filename As String, ByRef image As Int32) As Int32
    End Function

    ' - Adds an image file (multipage image) to a document - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddImageExA")>
    Private Shared Function PXC_AddImageExA(pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> filename As String, ByRef image As Int32, pages As Int32) As Int32
    End Function
    ' - Adds an image file (multipage image) to a document - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddImageExW")>
    Private Shared Function PXC_AddImageExW(pdf As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> filename As String, ByRef image As Int32, pages As Int32) As Int32
    End Function

    ' - Adds an image which is available as a Windows HBITMAP object - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddImageFromHBITMAP")>
    Private Shared Function PXC_AddImageFromHBITMAP(pdf As IntPtr, hbm As IntPtr, hpal As IntPtr, ByRef img As Int32) As Int32
    End Function

    ' - Adds an image which is available as a ImageXChange page (i.e. they are passed through from the ImageXpress control), not supported by PXCpro - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddImageFromImageXChangePage")>
    Private Shared Function PXC_AddImageFromImageXChangePage(pdf As IntPtr, page As IntPtr, bClone As Boolean, ByRef img As Int32) As Int32
    End Function

    ' - Adds an image file to a document - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddImageW")>
    Private Shared Function PXC_AddImageW(pdf As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> filename As String, ByRef image As Int32) As Int32
    End Function

    ' - Adds a Windows Enhanced metafile to a document as an image object - //
    <DllImport("pxclib40", EntryPoint:="PXC_AddStdMetafile")>
    Private Shared Function PXC_AddStdMetafile(pdf As IntPtr, metafile As IntPtr, ByRef image As Int32) As Int32
    End Function

    ' - Closes the specified image and frees any related system resources - //
    <DllImport("pxclib40", EntryPoint:="PXC_CloseImage")>
    Private Shared Function PXC_CloseImage(pdf As IntPtr, image As Int32) As Int32
    End Function
    ' - Sets the crop rectangle of an image, the image will be cropped if the next write the output file - //
    <DllImport("pxclib40", EntryPoint:="PXC_CropImage")>
    Private Shared Function PXC_CropImage(pdf As IntPtr, image As Int32, ByRef croprect As RECT) As Int32
    End Function
    ' - Returns the number of colors inthe image object - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetImageColors")>
    Private Shared Function PXC_GetImageColors(pdf As IntPtr, image As Int32) As Int32
    End Function
    ' - Retrieves dimensional information about an image object - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetImageDimension")>
    Private Shared Function PXC_GetImageDimension(pdf As IntPtr, image As Int32, ByRef width As Double, ByRef height As Double) As Int32
    End Function
    ' - Retrieves the horizontal and vertical resolution of an image - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetImageDPI")>
    Private Shared Function PXC_GetImageDPI(pdf As IntPtr, image As Int32, ByRef xdpi As Int32, ByRef ydpi As Int32) As Int32
    End Function
    ' - Places an image on a page and defines its location and size. - //
    <DllImport("pxclib40", EntryPoint:="PXC_PlaceImage")>
    Private Shared Function PXC_PlaceImage(content As IntPtr, image As Int32, x As Double, y As Double, width As Double, height As Double) As Int32
    End Function
    ' - Decreases the number of colors of an image. PXCLib supports paletted images where each pixel is in an image is stored using a the color references from a datatable (so-called color table or colormap data). - //
    <DllImport("pxclib40", EntryPoint:="PXC_ReduceImageColors")>
    Private Shared Function PXC_ReduceImageColors(pdf As IntPtr, image As Int32, depth As Int32, bGrayscale As Boolean, dither As Boolean, optimal As Boolean) As Int32
    End Function
    ' - Resizes an already opened image to the specified width and height in points. - //
    <DllImport("pxclib40", EntryPoint:="PXC_ScaleImage")>
    Private Shared Function PXC_ScaleImage(pdf As IntPtr, image As Int32, width As Int32, height As Int32, bProp As Int32, method As Int32) As Int32
    End Function
    ' - Sets a separate image handle which defines the content of the transparent areas of the original image - //
    <DllImport("pxclib40", EntryPoint:="PXC_SetImageMask")>
    Private Shared Function PXC_SetImageMask(pdf As IntPtr, image As Int32, mask As Int32) As Int32
    End Function
    ' - Returns the device-context for a given content for drawing - //
    <DllImport("pxclib40", EntryPoint:="PXC_GetContentDC")>
    Private Shared Function PXC_GetContentDC(content As Int32, refDC As IntPtr, ByRef drawRect As RECT, ByRef crect As PXC_RectF, ByRef cdc As IntPtr) As Int32
    End Function
    ' - Releases the device-context of a given content - //
    <DllImport("pxclib40", EntryPoint:="PXC_ReleaseContentDC")>
    Private Shared Function PXC_ReleaseContentDC(content As Int32, bCancel As Boolean) As Int32
    End Function

    ''' <summary>
    ''' Each formatter fills the caller's byte buffer up to maxlen. These exports are reached
    ''' only through the PDFError overrides below.
    ''' </summary>
    <DllImport("pxclib40", EntryPoint:="PXC_Err_FormatSeverity")>
    Private Shared Function PXC_Err_FormatSeverity(errorcode As Int32, buf As Byte(), maxlen As Int32) As Int32
    End Function
    <DllImport("pxclib40", EntryPoint:="PXC_Err_FormatFacility")>
    Private Shared Function PXC_Err_FormatFacility(errorcode As Int32, buf As Byte(), maxlen As Int32) As Int32
    End Function
    <DllImport("pxclib40", EntryPoint:="PXC_Err_FormatErrorCode")>
    Private Shared Function PXC_Err_FormatErrorCode(errorcode As Int32, buf As Byte(), maxlen As Int32) As Int32
    End Function

    ''' <summary>
    ''' One shared instance serves every caller, and PXError always returns this same object.
    ''' </summary>
    Private Shared m_Error As PDFError = New PDFError()
    ' - Retrieves device specific information about a specified device - //
    <DllImport("gdi32", EntryPoint:="GetDeviceCaps", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function GetDeviceCaps(hdc As IntPtr, nIndex As Int32) As Int32
    End Function

    ''' <summary>
    ''' Builds the content rectangle in doubles from the integer page area, then asks the
    ''' library for a drawing DC on that page. The y axis runs upward: top holds iBottom and
    ''' bottom is 0 or below.
    ''' </summary>
    Public Shared Function GetPageDC(page As IntPtr, ByRef rectArea As PXCLib.RECT) As IntPtr
        Dim crect As New PXC_RectF()
        ' Installations whose RADat(684) text contains "#-80190" get shifted and enlarged
        ' content rectangles. All other installations map rectArea one to one.
        If ramain.RARuntime.Instance.RADat(684).Contains("#-80190") Then
            ' Width greater than height selects the first branch. A square area takes the
            ' second branch.
            If rectArea.iRight > rectArea.iBottom Then
                ' Example: rectArea right=842, bottom=595 gives left 3.685, bottom -59.528,
                ' top 591.315 and right 912.866.
                crect.left = 3.6850359000000004
                crect.bottom = -59.527503
                crect.top = rectArea.iBottom - 3.6850359000000004
                crect.right = rectArea.iRight + 70.86607500000001
            Else
                ' Example: rectArea right=595, bottom=842 gives left 2.835, bottom -65.197,
                ' top 839.165 and right 660.197.
                crect.left = 2.8346430000000002
                crect.bottom = -65.196789
                crect.top = rectArea.iBottom - 2.8346430000000002
                crect.right = rectArea.iRight + 65.196789
            End If
        Else
            ' Example: rectArea right=595, bottom=842 gives left 0, bottom 0, top 842 and
            ' right 595.
            crect.left = 0.0R
            crect.top = rectArea.iBottom
            crect.right = rectArea.iRight
            crect.bottom = 0
        End If


        ' Keeps IntPtr.Zero unless PXC_GetContentDC writes a handle. A failed status does not
        ' raise an exception from this method.
        Dim hdcDraw As IntPtr = IntPtr.Zero
        ' The reference DC lives only for the call and is disposed at End Using. The drawing
        ' DC returned to the caller is separate and is released through ReleasePageDC.
        Using dc As New DefaultPrinterCompatibleDC()
            ' ToInt32 throws OverflowException if the handle value does not fit in 32 bits.
            ' rectArea and crect are passed ByRef, so the library may adjust them.
            Dim lRet As Int32 = PXC_GetContentDC(page.ToInt32(), dc.Hdc, rectArea, crect, hdcDraw)
            If PXError.IS_DS_FAILED(lRet) = True Then
                Dim err As New PDFError()
            End If

        End Using

        Return hdcDraw

    End Function

    ''' <summary>
    ''' Release goes by page, not by the hdc argument. bCancelOP is forwarded as the library's
    ''' cancel flag. Call this once for each successful GetPageDC on the same page.
    ''' </summary>
    Public Shared Sub ReleasePageDC(page As IntPtr, ByRef hdc As IntPtr, bCancelOP As Boolean)
        PXC_ReleaseContentDC(page.ToInt32(), bCancelOP)
    End Sub

    Public Shared Function GetPageSize(page As IntPtr, ByRef width As Double, ByRef height As Double) As Int32
        ' ToInt32 throws OverflowException if the page handle exceeds 32 bits. width and
        ' height hold whatever the library wrote, so check the returned status before using
        ' them.
        Dim i As Integer = PXC_GetPageSize(page.ToInt32(), width, height)

        Return i
    End Function

    ' - Adds a Windows Enhanced metafile to a document as an image object - //
    Public Shared Function AddEnhMetafile(pdf As IntPtr, metafile As IntPtr, ByRef image As Int32) As Int32
        Return PXC_AddEnhMetafile(pdf, metafile, image)
    End Function

    ' - Adds an image file to a document - //
    Public Shared Function AddImage(pdf As IntPtr, filename As String, ByRef image As Int32) As Int32
        ' Uses the ANSI entry point. LPStr marshaling converts the path with the system ANSI
        ' code page, so characters outside it do not arrive unchanged.
        Return PXC_AddImageA(pdf, filename, image)
    End Function

    ' - Adds an image which is available as a Windows HBITMAP object - //
    Public Shared Function AddImageFromHBITMAP(pdf As IntPtr, hbm As IntPtr, hpal As IntPtr, ByRef img As Int32) As Int32
        ' The HBITMAP and palette handles are only passed through. Their lifetime stays with
        ' the caller.
        Return PXC_AddImageFromHBITMAP(pdf, hbm, hpal, img)
    End Function

    ' - Adds a new page to the document - //
    Public Shared Function AddPage(pdf As IntPtr, width As Double, height As Double, ByRef Page As IntPtr) As Int32
        ' Page receives the new page handle, which is the value GetPageDC, GetPageSize and
        ' ReleasePageDC expect.
        Return PXC_AddPage(pdf, width, height, Page)
    End Function

    ' - Adds a Windows Enhanced metafile to a document as an image object - //
    Public Shared Function AddStdMetafile(pdf As IntPtr, metafile As IntPtr, ByRef image As Int32) As Int32
        ' Forwards to PXC_AddStdMetafile; the metafile handle is passed through as is.
        Return PXC_AddStdMetafile(pdf, metafile, image)
    End Function

    ' - Enables the link analyzer for the specified document - //
    Public Shared Function EnableLinkAnalyzer(pdf As IntPtr, bEnable As Boolean) As Int32
        Return PXC_EnableLinkAnalyzer(pdf, bEnable)
    End Function

    ' - Creates a new PDF document and returns its access handle - //
    Public Shared Function NewDocument(ByRef pdf As IntPtr, Key As String, DevCode As String) As Int32
        ' pdf receives the document handle that every other wrapper takes as its first
        ' argument. Key and DevCode are marshaled as ANSI strings.
        Return PXC_NewDocument(pdf, Key, DevCode)
    End Function

    ' - Places an image on a page and defines its location and size. - //
    Public Shared Function PlaceImage(content As IntPtr, image As Int32, x As Double, y As Double, width As Double, height As Double) As Int32
        Return PXC_PlaceImage(content, image, x, y, width, height)
    End Function


    ' - Releases an existing document object opend with PxclibOpenDocument or created with PxclibNewDocument. - //
    Public Shared Function ReleaseDocument(pdf As IntPtr) As Int32
        ' After this call the pdf handle must not be passed to any other wrapper.
        Dim iRet As Int32 = PXC_ReleaseDocument(pdf)
        Return iRet
    End Function

    ' - Defines the compression options that should be used when a PDF document is created with PXCLib - //
    Public Shared Function SetCompression(pdf As IntPtr, bText As Boolean, bAscii As Boolean, cColor As Int32, jpegQual As Int32, cIndexed As Int32,
                                          cMono As Int32) As Int32
        ' All six options are forwarded exactly as given, with no range checks on jpegQual or
        ' the compression codes.
        Return PXC_SetCompression(pdf, bText, bAscii, cColor, jpegQual, cIndexed, cMono)
    End Function

    ' - Sets document flags to allow or enforce - embedding fonts in the output file - //
    Public Shared Function SetEmbeddingOptions(pdf As IntPtr, bAllowEmbedding As Boolean, bForceEmbedding As Boolean,
                                               bToUnicode As Boolean) As Int32
        Return PXC_SetEmbeddingOptions(pdf, bAllowEmbedding, bForceEmbedding, bToUnicode)
    End Function

    ' - Sets the PDF specification version to use when the document is written to a file or stream - //
    Public Shared Function SetSpecVersion(pdf As IntPtr, ver As Int32, bCompatMode As Boolean) As Int32
        ' Forwarded without checking ver. bCompatMode is passed straight through.
        Return PXC_SetSpecVersion(pdf, ver, bCompatMode)
    End Function

    ' - Writes the document to a file (extended - ANSI path) - //
    Public Shared Function WriteDocument(pdf As IntPtr, FileName As String, FileNameLen As Int32, flags As Int32, appname As String) As Int32
        ' Uses the ANSI extended writer. FileNameLen is passed exactly as given and is not
        ' derived from FileName, so the caller must keep the two consistent.
        Return PXC_WriteDocumentExA(pdf, FileName, FileNameLen, flags, appname)
    End Function
    Public Shared Function SetDocumentInfo(pdf As IntPtr, field As Int32, val As String) As Int32
        ' ANSI variant, so val reaches the library converted through the system code page.
        ' field is passed through unchecked.
        Return PXC_SetDocumentInfoA(pdf, field, val)
    End Function

    ' - Sets the global embedding font flag for a specified font. - //
    Public Shared Function SetFontEmbedd(pdf As IntPtr, <MarshalAs(UnmanagedType.LPStr)> lpszFontName As String, bEmbedd As PXC_EmbeddType) As Int32
        ' The ANSI font name and the PXC_EmbeddType value go to the library unchanged.
        Return PXC_SetFontEmbeddA(pdf, lpszFontName, bEmbedd)
    End Function

    ' - Closes the specified image and frees any related system resources - //
    Public Shared Function CloseImage(pdf As IntPtr, image As Int32) As Int32
        ' Frees the image object, so the image id must not be placed or closed again
        ' afterwards.
        Return PXC_CloseImage(pdf, image)
    End Function

    ''' <summary>
    ''' Every read returns the single shared instance created at type initialization.
    ''' </summary>
    Public Shared ReadOnly Property PXError As PDFError
        Get
            Return m_Error
        End Get
    End Property

    ''' <summary>
    ''' Maps the three formatting hooks of PDFErrorBase onto the library's exports. buf and
    ''' maxlen are passed through unchanged, and the return value is the library's own result.
    ''' </summary>
    Public Class PDFError
        Inherits PDFErrorBase

        Public Overrides Function FormatErrorCode(errorcode As Integer, buf As Byte(), maxlen As Integer) As Integer
            Return PXCLib.PXC_Err_FormatErrorCode(errorcode, buf, maxlen)
        End Function

        Public Overrides Function FormatFacility(errorcode As Integer, buf As Byte(), maxlen As Integer) As Integer
            Return PXCLib.PXC_Err_FormatFacility(errorcode, buf, maxlen)
        End Function

        Public Overrides Function FormatSeverity(errorcode As Integer, buf As Byte(), maxlen As Integer) As Integer
            Return PXCLib.PXC_Err_FormatSeverity(errorcode, buf, maxlen)
        End Function
    End Class
End Class
