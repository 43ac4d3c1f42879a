Imports System.Runtime.InteropServices
Imports galvolin.common.asfilters

Partial Class PXCVLib

    ''' <summary>
    ''' Raw result of PXCV_ReadDocumentW for an encrypted file. OpenPDF compares against it
    ''' directly. Its high bit is set, so IS_DS_FAILED treats it as a failure. Written as an 8-digit
    ''' hex literal, it is a negative Integer, which lets it match the Integer result.
    ''' </summary>
    Friend Const PS_ERR_DocEncrypted = &H820F27AD

    ''' <summary>
    ''' *****************************************************************************************
    ''' * All strings shall be in UTF8 format
    ''' 
    ''' * Initialize for App Developers - can be used before Initialization of DLL only!!!
    ''' * Notice!!!
    ''' * The recommended serialization scheme is:
    ''' * PXCV_ infix means to be serialized by App Developer as for GCLib (EX_ prefix)
    ''' * PXV_  infix is for the types not needed to serialize
    ''' '********************************************************************************************
    ''' </summary>
    ''' 
    ''' <remarks></remarks>
    ''' Doc Doc info will be written to output dir with filename_doc.out
    ''' fname Name of file to be previewed
    ''' pp_search_path This parameter is nil.
    ''' key programm key
    ''' devcode programmkey
    ''' flags Flags are not used in this function.
    ''' 
    ''' <returns></returns>
    ''' 
    ''' <remarks></remarks>

    Friend Const DevKey As String = "YOUR-PDFXCHANGE-VIEWER-DEV-KEY"
    Friend Const DevCode As String = "YOUR-PDFXCHANGE-DEV-CODE"
    ''' <summary>
    ''' Doc receives the library handle. OpenPDF keeps it in m_Doc, and ClosePDF hands it to
    ''' PXCV_Delete. With VBByRefStr, Key and DevCode are passed by reference as ANSI strings, so
    ''' the native side may write back into them. A constant passed here is copied into a temporary
    ''' first.
    ''' </summary>
    <DllImport("pxcview", EntryPoint:="PXCV_Init", exactspelling:=True, _
    CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_Init(ByRef Doc As System.IntPtr, _
                                     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Key As String, _
                                     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef DevCode As String) _
                                     As Integer
    End Function

    '*************************************************************************************************
    '
    ' PXCV_Uninit      
    '
    ' Description:
    ' * Unitializes library. Must be called once for every successful call of PXCV_Init.
    ' * 
    ' Input Parameters:
    ' * [in, out] Doc - from PXCV_Init
    ' * Doc Doc info will be written to output dir with filename_doc.out
    '
    ' Return:
    ' * If succeeds, the function returns DS_SUCCESS.
    ' Otherwise, it returns error code
    ' 
    '***********************************************************************************************

    <DllImport("pxcview", EntryPoint:="PXCV_Delete", exactspelling:=True, _
    CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_Delete(ByVal Doc As IntPtr) As Integer
    End Function


    '*************************************************************************************************
    ' * Reading functions 
    '**********************************************************************************************



    ' Reads PDF document from file
    ' Filename SHALL be passed as \\?\<filename>
    ' fname Name of file to be previewed

    <DllImport("pxcview", EntryPoint:="PXCV_ReadDocumentW", exactspelling:=True, _
    SetLastError:=True, CharSet:=CharSet.Ansi)> _
    Public Shared Function PXCV_ReadDocumentW(ByVal Doc As IntPtr, _
                                               <MarshalAs(UnmanagedType.LPWStr)> ByVal fname As String, _
                                               ByVal flags As Integer) _
                                               As Integer
    End Function

    ' Check password for encrypted documents
    <DllImport("pxcview", EntryPoint:="PXCV_CheckPassword", exactspelling:=True, _
    CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_CheckPassword(ByVal Doc As IntPtr, _
                                                ByVal password As Byte(), _
                                                ByVal passlen As Integer) As Integer
    End Function

    ' Finished reading process
    ' Doc Doc info will be written to output dir with filename_doc.out
    ' flags Flags are not used in this function.

    <DllImport("pxcview", EntryPoint:="PXCV_FinishReadDocument", exactspelling:=True, _
    CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_FinishReadDocument(ByVal Doc As IntPtr, ByVal flags As Integer) _
                    As Integer
    End Function

    '*************************************************************************************************
    ' * Reading functions for working with document pages
    '**********************************************************************************************
    ' * Function description:
    ' * Get number of pages in the document.
    ' * Input Parameters:
    ' * Doc Doc info will be written to output dir with filename_doc.out
    ' * Output Parameters:
    ' * count of pages in document.
    '************************************************************************************************

    <DllImport("pxcview", EntryPoint:="PXCV_GetPagesCount", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_GetPagesCount(ByVal Doc As IntPtr, ByRef count As Integer) _
    As Integer
    ' * If succeeds, the function returns DS_SUCCESS.
    End Function


    ' * Function description:
    ' * Get dimensions of a page
    ' * Input Parameters:
    ' * Doc Doc info will be written to output dir with filename_doc.out
    ' * page_num Page number
    ' * Output Parameters:
    ' * the width and height of a page. The units are points (72 pts == 1 inch)
    '************************************************************************************************
    <DllImport("pxcview", EntryPoint:="PXCV_GetPageDimensions", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_GetPageDimensions(ByVal Doc As IntPtr, _
                                                  ByVal page_num As Integer, _
                                                  ByRef width As Double, _
                                                  ByRef height As Double) As Integer
    ' * If succeeds, the function returns DS_SUCCESS.
    End Function


    ' * Function description:
    ' * Get page rotation.
    '   See: pxvrpf_Rotate_ constants
    '   PXVRPF_ROTATE_NORotate_ = 0, * no rotate or rotation by 0 degree
    '   PXVRPF_ROTATE_NORotate_Rotate90CW, * rotate 90 degrees clockwise
    '   PXVRPF_ROTATE_NORotate_Rotate180, * rotation by 180 degrees
    '   PXVRPF_ROTATE_NORotate_Rotate90CCW, * rotate 90 degrees counter clockwise
    '   PXVRPF_ROTATE_NORotate_RotateMask = PXVRPF_ROTATE_NORotate_Rotate90CCW 'instead of unsupported |= operator
    ' * Input Parameters:
    ' * Doc 
    ' * page_num Page number
    ' * Output Parameters:
    ' * the page rotation in degrees.
    '************************************************************************************************
    <DllImport("pxcview", EntryPoint:="PXCV_GetPageRotation", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_GetPageRotation(ByVal Doc As IntPtr, ByVal page_num As Integer, _
                                                ByRef angle As Integer) As Integer
    ' * If succeeds, the function returns DS_SUCCESS.
    End Function


    ' * Function description:
    ' * Draw page to DC of the given page.
    ' * Input Parameters:
    ' * Doc 
    ' * page_num Page number
    ' * hdc HDC to draw to
    ' * parameters, these are the most important ones
    ' * parameters.WholePageRect -- the rectangle of the fixed size (agreed upon with Cognition node)
    ' * parameters.DrawRect -- the rectangle accessed by viewport (from zoom and page scroll). This is
    ' * the portion of page that is rescaled to fit into DC at index {0,0}
    ' * e.g. drawing rectangle of { {500,500}, {1000,1000} } from a page of size { {0,0}, {1000,1000} }
    ' * to a DC of size { {0,0}, {500,500} } will do the following:
    '   - first the page will be rescaled to { {0,0}, {2000,2000} } size
    '   - then the rectangle { {1000, 1000}, {1500, 1500} } will be cut out of the big page image
    '   - then this rectangle will be put into the DC at {0,0} index as is.
    ' *
    ' * Returns:
    ' * If succeeds, the function returns DS_SUCCESS.
    '************************************************************************************************
    <DllImport("pxcview", EntryPoint:="PXCV_DrawPageToDC", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_DrawPageToDC(ByVal Doc As IntPtr, _
                                             ByVal page_num As Integer, _
                                             ByVal hdc As IntPtr, _
                                             ByRef parameters As PXCVLib.PXV_CommonRenderParameters) _
                                             As Integer
    End Function

    ' PXCV_DrawPageToDIBSection(HVDOC Doc, int32 page_num,
    '* const PXV_CommonRenderParameters *parameters,
    '* HDC hBaseDC, /* HDC with which the resulting DIB will be compatible (CreateCompatibleDC(NULL)) */
    '* int32 backcolor, /* 0xffbbggrr */
    '* HBITMAP* pResDIBSection, int32 hSection, int32 dwOffset);

    <DllImport("pxcview", EntryPoint:="PXCV_DrawPageToDIBSection", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_DrawPageToDIBSection(ByVal Doc As IntPtr, _
                                                     ByVal page_num As Integer, _
                                                     ByRef parameters As PXCVLib.PXV_CommonRenderParameters, _
                                                     ByVal hBaseDC As IntPtr, _
                                                     ByVal backcolor As Integer, _
                                                     ByRef pResDIBSection As IntPtr, _
                                                     ByVal hSection As Integer, _
                                                     ByVal dwOffset As Integer) As Integer
    End Function

    ' * Function description:
    ' * Release page's cached data specified from it's PageDef's
    ' * Input Parameters:
    ' * Doc 
    ' * page_num Page number to release data from
    ' * flags -- combination of the PXVRCD_ flags, below.
    ' *
    ' * Returns:
    ' * If succeeds, the function returns DS_SUCCESS.
    '************************************************************************************************
    <DllImport("pxcview", EntryPoint:="PXCV_ReleasePageCachedData", exactspelling:=True, _
           CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_ReleasePageCachedData(ByVal Doc As IntPtr, _
                                                      ByVal page_num As Integer, _
                                                      ByVal flags As Integer) As Integer
    End Function

    ' * Function description:
    ' * Release cached data
    ' * Input Parameters:
    ' * Doc Doc info will be written to output dir with filename_doc.out
    ' * flags -- combination of the PXVRCD_ flags, below.
    ' *
    ' * Returns:
    ' * If succeeds, the function returns DS_SUCCESS.
    '************************************************************************************************
    <DllImport("pxcview", EntryPoint:="PXCV_ReleaseCachedData", exactspelling:=True, _
           CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_ReleaseCachedData(ByVal Doc As IntPtr, _
                                                  ByVal flags As Integer) As Integer
    End Function

    ''' <summary>
    ''' PDFErrorBase.ErrorMessage calls this twice. The first call, with a Nothing buffer and maxlen
    ''' 0, returns the length needed. The second call fills a buffer of that length. A result of 0
    ''' or less means no text was written.
    ''' </summary>
    <DllImport("pxcview", EntryPoint:="PXCV_Err_FormatSeverity", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function PXCV_Err_FormatSeverity(ByVal errorcode As Integer, _
                                                   ByVal buf As Byte(), _
                                                   ByVal maxlen As Integer) As Integer
    End Function


    ''' <summary>
    ''' Same two-call length and buffer pattern as PXCV_Err_FormatSeverity; this one gives the
    ''' facility part of the code.
    ''' </summary>
    <DllImport("pxcview", EntryPoint:="PXCV_Err_FormatFacility", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Public Shared Function PXCV_Err_FormatFacility(ByVal errorcode As Integer, _
                                                       ByVal buf As Byte(), _
                                                       ByVal maxlen As Integer) As Integer
    End Function

    ''' <summary>
    ''' Same two-call pattern; this one gives the error code text, which ErrorMessage places after
    ''' the facility.
    ''' </summary>
    <DllImport("pxcview", EntryPoint:="PXCV_Err_FormatErrorCode", exactspelling:=True, _
        CharSet:=CharSet.Ansi, SetLastError:=True)> _
        Public Shared Function PXCV_Err_FormatErrorCode(ByVal errorcode As Integer, _
                                                        ByVal buf As Byte(), _
                                                        ByVal maxlen As Integer) As Integer
    End Function


    ''' <summary>
    ''' One shared instance serves every caller. PDFError and its base declare no fields, so sharing
    ''' keeps no per-document state.
    ''' </summary>
    Private Shared m_Error As New PDFError

    ''' <summary>
    ''' Reached as PXCVLib.PXError for result checks, for example IS_DS_FAILED, and for building
    ''' error text.
    ''' </summary>
    Public Shared ReadOnly Property PXError() As PXCVLib.PDFError
        Get
            Return m_Error
        End Get
    End Property


    ''' <summary>
    ''' The low two bits hold the rotation as quarter turns (0 to 3). Every other flag starts at
    ''' &amp;H4, so rotation and options can be combined with Or. For example, Rotate90CW Or
    ''' RenderAsGray = 1 Or 8 = 9.
    ''' </summary>
    Friend Enum PXV_CommonRenderParametersFlags As Integer
        pxvrpf_None = 0
        ''' <summary>
        ''' None and NoRotate are both 0. The next three members get 1, 2 and 3 by auto-increment.
        ''' </summary>
        pxvrpf_Rotate_NoRotate = 0
        pxvrpf_Rotate_Rotate90CW
        pxvrpf_Rotate_Rotate180
        pxvrpf_Rotate_Rotate90CCW
        ''' <summary>
        ''' RotateMask is 3, so flags And RotateMask extracts the rotation.
        ''' </summary>
        pxvrpf_Rotate_RotateMask = pxvrpf_Rotate_Rotate90CCW
        pxvrpf_UseVectorRenderer = &H4       '* use vector rendering instead of raster renedring
        pxvrpf_RenderAsGray = &H8            '* render page in gray RGB (R = G = B)
        pxvrpf_EmbeddedFontAsCurves = &H10     '* Embedded fonts are rendered as curves (by default: used font from computer is shown in preview)
        ''' <summary>
        ''' &amp;H30 is &amp;H10 Or &amp;H20, so this value also sets the EmbeddedFontAsCurves bit.
        ''' </summary>
        pxvrpf_AllFontsAsCurves = &H30         '* all fonts are rendered as curves (by default: rendering as text if not embedded)
        pxvrpf_NoTransparentBkgnd = &H40        '* fill background by white color
    End Enum

    ''' <summary>
    ''' Values 0, 1 and 2 must stay equal to EnumRenderTarget in PFDFilesRenderer, because that
    ''' value is passed through as a plain Integer.
    ''' </summary>
    Friend Enum PXCV_RenderMode As Integer
        pxvrm_Viewing = 0  'for normal rendering
        pxvrm_Printing
        pxvrm_Exporting
    End Enum

    ''' <summary>
    ''' These are bit flags. The renderer passes ReleaseDocumentImages Or ReleaseDocumentFonts (=
    ''' &amp;H3) after every page.
    ''' </summary>
    Friend Enum PXCV_ReleaseCachedDataFlags As Integer
        pxvrcd_ReleaseDocumentImages = &H1      '* SHOULD be called after every page rendering operation or at least before next RenderPage call!
        pxvrcd_ReleaseDocumentFonts = &H2       '* Removes font mappings from PDF Font handles to application-generated handles of any type
        pxvrcd_ReleaseGlobalFonts = &H4         '* Frees global font cache
    End Enum

    ''' <summary>
    ''' Field order and packing must match the native structure read by PXCV_DrawPageToDC and
    ''' PXCV_DrawPageToDIBSection. Pack 1 removes padding, so the size is two pointers plus two
    ''' Int32: 24 bytes in a 64-bit process and 16 bytes in a 32-bit one.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Friend Structure PXV_CommonRenderParameters
        ''' <summary>
        ''' Points to an unmanaged RECT. The caller allocates it with AllocHGlobal and must keep it
        ''' alive until the draw call returns, then free it.
        ''' </summary>
        Public WholePageRect As IntPtr ' rectangle to fit current page into in device independent units. (see also DrawRect) 
        ''' <summary>
        ''' In the renderer this holds the Graphics clip bounds, so only the visible part of the
        ''' page is drawn.
        ''' </summary>
        Public DrawRect As IntPtr ' rectangle to be filled by render procedure (see also WholePageRect) 
        ''' <summary>
        ''' The renderer copies its EnumRenderParametersFlags value here unchanged. The rotation
        ''' bits (0 to 3), &amp;H4 and &amp;H8 have the same meaning in both enums.
        ''' </summary>
        Public flags As Integer 'See: PXV_CommonRenderParametersFlags enum 
        ''' <summary>
        ''' Holds a PXCV_RenderMode value. The renderer assigns its EnumRenderTarget here as an
        ''' Integer.
        ''' </summary>
        Public RenderTarget As Integer 'See: PXCV_RenderMode enum 
    End Structure

End Class
