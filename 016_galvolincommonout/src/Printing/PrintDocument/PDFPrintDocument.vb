' Prints PDF files through the PrintDocument pipeline, drawing each page either with a
' PDFTron-based IPreviewRenderer or, when that mode is off, through a PXCVLib native document
' handle. Setting FileName loads the file, resets the cached page count and sets the printer page
' range. The print events then open the native handle at BeginPrint, draw one page per PrintPage
' and close the handle at EndPrint. The SetOrigin, Zoom and rotate overrides store an origin, a
' scale factor and rotation bits, which _PrintPage reads to size the target rectangle and turn the
' page. Rotation bits added for a page are rolled back by ResetTransform and by OnPrintPage.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace Printing.PrintDocument

Public Class PDFPrintDocument
    Inherits PrintDocument
    Implements IDocumentInfo
    Public Enum EnumPDFVersion
        PDFVersion_1_3 = 19
        PDFVersion_1_4 = 20
        PDFVersion_1_5 = 21
    End Enum

    Public Enum EnumRenderTarget
        eRenderTarget_Viewing = 0
        eRenderTarget_Printing = 1
        eRenderTarget_Exporting = 2
        ' The preview (004's RAPreview) renders for viewing through GDI.
        GDI = eRenderTarget_Viewing
    End Enum

    ''' <summary>
    ''' The two lowest bits hold a rotation from 0 to 3, read by masking with RotateMask or with
    ''' Rotate90CCW, which has the same value; the other members are independent bits that are ORed
    ''' on top.
    ''' </summary>
    <Flags()> _
    Public Enum EnumRenderParametersFlags
        eRenderParameter_None = 0
        eRenderParameter_NoRotate = 0
        eRenderParameter_Rotate90CW = 1
        eRenderParameter_Rotate180 = 2
        eRenderParameter_Rotate90CCW = 3
        eRenderParameter_RotateMask = 3
        eRenderParameter_UseVectorRenderer = 4
        eRenderParameter_RenderAsGray = 8
        eRenderParameter_NoTransparentBkgnd = 68
        eRenderParameter_AllFontsAsCurves = 52
        eRenderParameter_EmbeddedFontAsCurves = 20
        eRenderParameter_UseDIBExport = 65536
        ' Image rendering options the preview (004's RAPreview) sets; bits above the others, so they leave the rotation alone.
        Render_GenerateEmptyImage = &H20000
        Render_IgnoreBinaryPdfImagesOnly = &H40000
        Render_IgnoreReturnedImageSize = &H80000
        Render_ScaleImagesToSize = &H100000
    End Enum

#Region "Events"

    ''' <summary>
    ''' These events are re-declared so subscribers of this class get them from the overrides below,
    ''' which raise each one after the base handling and only when the event was not cancelled.
    ''' </summary>
    Public Shadows Event PrintPage As PrintPageEventHandler
    Public Shadows Event BeginPrint As PrintEventHandler
    Public Shadows Event EndPrint As PrintEventHandler

    Public Shadows Event QueryPageSettings As QueryPageSettingsEventHandler

#End Region

    ''' <summary>
    ''' Native PXCVLib document handle; Nothing means no document is open, and every native call
    ''' site tests this before use.
    ''' </summary>
    Private m_Doc As System.IntPtr 'PDFDoc

    ''' <summary>
    ''' Shared by all instances and created by the first constructor that runs while UseRenderer is
    ''' True; each renderer made in the FileName setter is built from it.
    ''' </summary>
    Private Shared _PDFRendererFactory As galvolin.common.out.PDFTronLib.PFDFilesRendererFactory

    ''' <summary>
    ''' Replaced each time FileName is set; the previous instance is released first, and Dispose
    ''' releases the last one.
    ''' </summary>
    Private _renderer As IPreviewRenderer

    Private m_sFileName As String
    Private m_sPassword As String
    Private m_eRenderTarget As EnumRenderTarget = EnumRenderTarget.eRenderTarget_Printing
    Private m_eRenderParametersFlags As EnumRenderParametersFlags = _
        EnumRenderParametersFlags.eRenderParameter_UseVectorRenderer

    ''' <summary>
    ''' Page count cache: 0 until a file is set, -1 after FileName changes to force a recount,
    ''' otherwise the counted value.
    ''' </summary>
    Private m_iLastPage As Integer = 0
    Private m_iPagesCount As Integer = 0
    Private m_tag As Object

    Public Overridable Property Tag() As Object
        Get
            Return m_tag
        End Get
        Set(ByVal Value As Object)
            m_tag = Value
        End Set
    End Property

    Private _UseRenderer As Boolean?
    ''' <summary>
    ''' Chooses between the IPreviewRenderer path and the native PXCVLib path throughout the class;
    ''' on first read it is fixed to True.
    ''' </summary>
    Private ReadOnly Property UseRenderer As Boolean
        Get
            If Not _UseRenderer.HasValue Then
                _UseRenderer = True
            End If

            Return _UseRenderer.Value
        End Get
    End Property

    ''' <summary>
    ''' Unlike the parameterless constructor, this one takes the render target from the caller and
    ''' resets the flags to the vector renderer bit alone.
    ''' </summary>
    Public Sub New(ByVal eRenderTarget As EnumRenderTarget)
        MyBase.New()
        If _PDFRendererFactory Is Nothing Then
            If UseRenderer Then
                _PDFRendererFactory = New PDFTronLib.PFDFilesRendererFactory()
            End If
        End If
        m_eRenderTarget = eRenderTarget
        m_eRenderParametersFlags = _
            EnumRenderParametersFlags.eRenderParameter_UseVectorRenderer
    End Sub

    ''' <summary>
    ''' Keeps the field defaults: Printing as render target and the vector renderer flag.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        If _PDFRendererFactory Is Nothing Then
            If UseRenderer Then
                _PDFRendererFactory = New PDFTronLib.PFDFilesRendererFactory()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts only once per file: the -1 sentinel from the FileName setter triggers a recount, and
    ''' the result is cached. In renderer mode without a renderer it returns 0 and does not cache,
    ''' so a later call can still count.
    ''' </summary>
    Public Function CountPages() As Integer Implements IDocumentInfo.CountPages
        If m_iPagesCount = -1 Then
            If UseRenderer Then
                If Not _renderer Is Nothing Then
                    m_iPagesCount = _renderer.CountPages
                Else
                    Return 0
                End If
            Else

                ' Native path: opens the document on demand, and a failed open or failed count
                ' caches 0 pages.
                Dim iCount As Integer = 0
                Dim iErr As Integer

                If m_Doc = Nothing Then
                    OpenPDF()
                End If

                If Not m_Doc = Nothing Then
                    iErr = PXCVLib.PXCV_GetPagesCount(m_Doc, iCount)
                    If PXCVLib.PXError.IS_DS_SUCCESSFUL(iErr) = False Then
                        iCount = 0
                    End If
                End If

                m_iPagesCount = iCount
            End If
        End If
        Return m_iPagesCount
    End Function

    Public Function GetPageSizeInPoints(ByVal page As Integer) As SizeF Implements IDocumentInfo.GetPageSizeInPoints
        Return _GetPageSizeInPoints(page)
    End Function


    Public Overridable Property FileName() As String
        Get
            Return m_sFileName
        End Get
        Set(ByVal Value As String)
            ' An empty name closes the native handle; the renderer below is still rebuilt with the
            ' empty name.
            If Value = "" Then
                ClosePDF()
            End If
            m_sFileName = Value
            m_iPagesCount = -1

            If UseRenderer Then
                If Not _renderer Is Nothing Then _renderer.ReleaseInstance()
                ' The renderer is always created for printing, regardless of m_eRenderTarget.
                _renderer = New PDFTronLib.PDFFilesRenderer(_PDFRendererFactory) With {.RenderTarget = PFDFilesRenderer.EnumRenderTarget.eRenderTarget_Printing}
                _renderer.Filename = Value
                _renderer.LoadFile()
            End If

            ' Page numbers are zero-based here: a 5-page file gives FromPage 0 and ToPage 4, and
            ' an empty or unreadable file gives 0 and 0 through the Max clamp.
            PrinterSettings.FromPage = 0
            PrinterSettings.ToPage = System.Math.Max(0, CountPages() - 1)
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_sPassword
        End Get
        Set(ByVal Value As String)
            ' Stored passwords are cut to 255 characters, matching the 256-byte buffer in OpenPDF;
            ' the value must not be Nothing because its Length is read.
            m_sPassword = If(Value.Length > 255, Value.Substring(0, 255), Value)
        End Set
    End Property
    Public Property RenderTarget() As EnumRenderTarget
        Get
            RenderTarget = m_eRenderTarget
        End Get
        Set(ByVal Value As EnumRenderTarget)
            m_eRenderTarget = Value
        End Set
    End Property


    Public Property RenderParametersFlags() As EnumRenderParametersFlags
        Get
            Return m_eRenderParametersFlags
        End Get
        Set(ByVal Value As EnumRenderParametersFlags)
            m_eRenderParametersFlags = Value
        End Set
    End Property

    Private Sub ClosePDF()
        If Not m_Doc = Nothing Then
            PXCVLib.PXCV_Delete(m_Doc)
            m_Doc = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Always closes any open handle first, then initialises a new one and reads the file. Every
    ''' failure shows an error and leaves m_Doc as Nothing, which is what the callers test.
    ''' </summary>
    Private Function OpenPDF() As Boolean
        Dim sPwd(255) As Byte
        Dim iLen As Integer
        Dim iError As Integer

        OpenPDF = False

        iError = 0
        ClosePDF()
        iError = PXCVLib.PXCV_Init(m_Doc, "<PXCV_LICENSE_KEY>", "<PXCV_DEVELOPER_CODE>")
        If PXCVLib.PXError.IS_DS_FAILED(iError) Then
            PXCVLib.PXError.ErrorMessage(iError, True)
            Exit Function
        End If

        iError = PXCVLib.PXCV_ReadDocumentW(m_Doc, m_sFileName, 0)
        ' For this one error result from the read, the stored password is sent as bytes with its
        ' character count, and reading is finished only if the password check succeeds.
        If iError = -2112936019 Then
            iLen = 0
            sPwd = Helper.StringToBytes(m_sPassword)
            iLen = Len(m_sPassword)

            iError = PXCVLib.PXCV_CheckPassword(m_Doc, sPwd, iLen)
            If PXCVLib.PXError.IS_DS_SUCCESSFUL(iError) Then
                iError = PXCVLib.PXCV_FinishReadDocument(m_Doc, 0)
            End If
        End If

        ' iError now holds the last step's result, so a failed init, read, password check or
        ' finish closes the handle again.
        If PXCVLib.PXError.IS_DS_FAILED(iError) Then
            ClosePDF()
            PXCVLib.PXError.ErrorMessage(iError, True)
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Scales a pixel value by the factor from the Zoom override; m_Zoom is 0 until that override
    ''' runs, so every scaled size is 0 before then.
    ''' </summary>
    Private Overloads Function Zoom(ByVal value As Integer) As Integer
        Return value * m_Zoom
    End Function

    Protected Friend Overrides Function _PrintPage(ByVal page As Integer, ByVal e As PrintPageEventArgs, ByVal SizeInPixels As Size) As Boolean

        If clsDebug.RADebugFlag(XPtraceSysDebug.sysDbgPrinting) Then clsDebug.Monitor("PDFPrintDocument._Print")

        Try

            Dim rect2print As Rectangle
            ' Any rotation bit swaps width and height, converted through the DPI ratio. Example:
            ' 800x1000 pixels at 600x600 dpi with zoom 1 gives a 1000-wide, 800-high rectangle.
            If m_eRenderParametersFlags And EnumRenderParametersFlags.eRenderParameter_Rotate90CCW Then
                rect2print = New Rectangle(m_OriginInPixels.X _
                    , m_OriginInPixels.Y _
                    , Zoom(SizeInPixels.Height / e.Graphics.DpiY * e.Graphics.DpiX) _
                    , Zoom(SizeInPixels.Width / e.Graphics.DpiX * e.Graphics.DpiY))
            Else
                rect2print = New Rectangle(m_OriginInPixels.X _
                    , m_OriginInPixels.Y _
                    , Zoom(SizeInPixels.Width) _
                    , Zoom(SizeInPixels.Height))
            End If

            If UseRenderer = True Then

                ' Masking with the value 3 leaves only the rotation; for example, flags 6 (vector
                ' renderer plus Rotate180) give 2, so the page is turned clockwise twice.
                Select Case m_eRenderParametersFlags And EnumRenderParametersFlags.eRenderParameter_Rotate90CCW
                    Case EnumRenderParametersFlags.eRenderParameter_Rotate180
                        _renderer.RotatePage(page, True)
                        _renderer.RotatePage(page, True)
                    Case EnumRenderParametersFlags.eRenderParameter_Rotate90CW
                        _renderer.RotatePage(page, True)
                    Case EnumRenderParametersFlags.eRenderParameter_Rotate90CCW
                        _renderer.RotatePage(page, False)
                End Select

                _renderer.RenderPage(page, e.Graphics, rect2print)

            Else

                Dim iError As Integer

                Dim cr As New PXCVLib.PXV_CommonRenderParameters

                ' The native call takes the target as a Win32 RECT with right and bottom edges, so
                ' they are derived from the rectangle's width and height.
                Dim WholePageRect As New RECT With {.Left = rect2print.Left _
                , .Top = rect2print.Top _
                , .Right = rect2print.Left + rect2print.Width _
                , .Bottom = rect2print.Top + rect2print.Height}

                cr.flags = m_eRenderParametersFlags
                cr.RenderTarget = m_eRenderTarget

                Dim nSize As Integer = Marshal.SizeOf(WholePageRect)

                cr.DrawRect = IntPtr.Zero
                ' The RECT is copied into unmanaged memory for the native call and freed in the
                ' Finally below, once the copy has been made.
                cr.WholePageRect = Marshal.AllocHGlobal(nSize)

                Dim WholePageRect_Ptr_created As Boolean = False
                Try
                    Marshal.StructureToPtr(WholePageRect, cr.WholePageRect, False)
                    WholePageRect_Ptr_created = True

                    ' DIB export renders into a bitmap that is then drawn onto the page; otherwise
                    ' the page is drawn straight onto the printer device context.
                    If m_eRenderParametersFlags.Contains(EnumRenderParametersFlags.eRenderParameter_UseDIBExport) Then

                        Dim hBitmap As IntPtr = IntPtr.Zero

                        iError = PXCVLib.PXCV_DrawPageToDIBSection(m_Doc, page, cr, IntPtr.Zero, 0, hBitmap, 0, 0)

                        If Not PXCVLib.PXError.IS_DS_FAILED(iError) Then
                            Try
                                Using bmp As Bitmap = Bitmap.FromHbitmap(hBitmap)
                                    Dim PageScale As Single = e.Graphics.PageScale
                                    Try
                                        ' PageScale is set to 1 so the pixel rectangle is not
                                        ' scaled a second time by the page scale, and it is
                                        ' restored even if drawing fails.
                                        e.Graphics.PageScale = 1
                                        e.Graphics.DrawImage(bmp, New Rectangle(rect2print.Location, rect2print.Size))
                                    Finally
                                        e.Graphics.PageScale = PageScale
                                    End Try
                                End Using
                            Finally
                                ' Bitmap.FromHbitmap makes its own copy, so the GDI bitmap from
                                ' the native call must still be deleted here.
                                Helper.DeleteObject(hBitmap)
                            End Try
                        End If

                    Else

                        ' While the HDC is held the Graphics object must not be used, so
                        ' ReleaseHdc runs in a Finally.
                        Dim hDC As IntPtr = e.Graphics.GetHdc()
                        Try
                            Try
                                iError = PXCVLib.PXCV_DrawPageToDC(m_Doc, page, hDC, cr)
                            Catch ex As Exception
                                Helper.ErrorMessage(ex, True)
                            End Try
                        Finally
                            e.Graphics.ReleaseHdc(hDC)
                        End Try
                    End If

                Finally
                    If WholePageRect_Ptr_created Then
                        Marshal.FreeHGlobal(cr.WholePageRect)
                    End If
                End Try

                If PXCVLib.PXError.IS_DS_FAILED(iError) Then
                    PXCVLib.PXError.ErrorMessage(iError, True)
                End If

                'Use only if your clients don't like print cache
                ' ... _RenderPage (on) actually don't build up print cache
                PXCVLib.PXCV_ReleasePageCachedData(m_Doc, page, PXCVLib.PXCV_ReleaseCachedDataFlags.pxvrcd_ReleaseDocumentImages Or PXCVLib.PXCV_ReleaseCachedDataFlags.pxvrcd_ReleaseDocumentFonts)
            End If

            ' True means the page was handled; native draw errors are only reported, and
            ' exceptions are shown and give False.
            Return True
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
            Return False
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.sysDbgPrinting_out) Then clsDebug.Monitor("PDFPrintDocument._Print")
        End Try

    End Function

    ''' <summary>
    ''' A disposed document cancels the job. Otherwise BeginPrint subscribers run before the base
    ''' handler, and either can cancel; the native handle is opened even after a cancel.
    ''' </summary>
    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        If Not IsDisposed Then
            If Not e.Cancel Then RaiseEvent BeginPrint(Me, e)
            If Not e.Cancel Then MyBase.OnBeginPrint(e)
            If UseRenderer = False Then
                If m_Doc = Nothing Then
                    OpenPDF()
                End If
            End If
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Snapshot of the flags taken just before the base page handling, which ResetTransform
    ''' restores.
    ''' </summary>
    Private m_temp_RenderParametersFlags As EnumRenderParametersFlags

    ''' <summary>
    ''' Flags changed for the page, such as the vector bit for a PDF print controller and rotation
    ''' bits added during base handling, are put back to their earlier value once the base handler
    ''' returns.
    ''' </summary>
    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        Try
            Dim old_RenderParametersFlags As EnumRenderParametersFlags = Me.RenderParametersFlags

            If TypeOf Me.PrintController Is Printing.PrintController.PDFPrintController Then
                Me.RenderParametersFlags = (Me.RenderParametersFlags Or EnumRenderParametersFlags.eRenderParameter_UseVectorRenderer)
            End If
            m_temp_RenderParametersFlags = Me.RenderParametersFlags
            MyBase.OnPrintPage(e)
            Me.RenderParametersFlags = old_RenderParametersFlags

            If Not e.Cancel Then
                RaiseEvent PrintPage(Me, e)
            End If
            Return
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
        End Try
    End Sub

    Protected Overrides Sub OnQueryPageSettings(ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs)
        MyBase.OnQueryPageSettings(e)
        If Not e.Cancel Then
            RaiseEvent QueryPageSettings(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' The native handle is closed before subscribers are told, so they cannot rely on it being
    ''' open.
    ''' </summary>
    Protected Overrides Sub OnEndPrint(ByVal e As PrintEventArgs)
        ClosePDF()
        If Not e.Cancel Then RaiseEvent EndPrint(Me, e)
    End Sub

    ''' <summary>
    ''' Sizes come from the renderer or the native handle, which is opened on demand; a missing
    ''' renderer or a failed size query throws ApplicationException.
    ''' </summary>
    Protected Friend Overrides Function _GetPageSizeInPoints(ByVal page As Integer) As SizeF
        If UseRenderer = True Then
            If Not _renderer Is Nothing Then
                Return _renderer.GetPageSizePoints(page)
            Else
                Throw New ApplicationException
            End If
        Else

            Dim iError As Integer
            Dim pdWidth As Double = 0
            Dim pdHeight As Double = 0

            If m_Doc = Nothing Then
                OpenPDF()
            End If

            iError = PXCVLib.PXCV_GetPageDimensions(m_Doc, page, pdWidth, pdHeight)
            If PXCVLib.PXError.IS_DS_SUCCESSFUL(iError) Then
                Return New SizeF(pdWidth, pdHeight)
            Else
                Throw New ApplicationException
            End If
        End If
    End Function

    Protected Friend Overrides Sub Rotate90CCW(Graphics As System.Drawing.Graphics)
        ' Bits are ORed in, so earlier rotation bits are not cleared; ResetTransform restores the
        ' snapshot taken in OnPrintPage.
        m_eRenderParametersFlags = m_eRenderParametersFlags Or EnumRenderParametersFlags.eRenderParameter_Rotate90CCW
    End Sub

    Protected Friend Overrides Sub Rotate90CW(Graphics As System.Drawing.Graphics)
        m_eRenderParametersFlags = m_eRenderParametersFlags Or EnumRenderParametersFlags.eRenderParameter_Rotate90CW
    End Sub

    Protected Friend Overrides Sub ResetTransform(Graphics As System.Drawing.Graphics)
        Me.m_eRenderParametersFlags = m_temp_RenderParametersFlags
    End Sub


    Private m_OriginInPixels As Point ' Liegt Doc_MediaBox.top/Left und Plotter_DrawingBounds.top/left aufeinander drauf...
    Protected Friend Overrides Sub SetOrigin(Graphics As System.Drawing.Graphics, OldOrigin As Drawing.Point, NewOriginOffset As Point)
        ' The old origin becomes the top-left of the print rectangle in _PrintPage.
        m_OriginInPixels = OldOrigin
    End Sub

    Private m_Zoom As Single
    Protected Friend Overrides Sub Zoom(Graphics As System.Drawing.Graphics, value As Single)
        m_Zoom = value
    End Sub
  
    ''' <summary>
    ''' In renderer mode, disposing before FileName has created a renderer throws
    ''' ApplicationException.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If UseRenderer = True Then
            If Not _renderer Is Nothing Then
                _renderer.ReleaseInstance()
            Else
                Throw New ApplicationException
            End If
        Else
            ClosePDF()
        End If

        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
