' Renders PDF pages for preview through the native viewer library and saves pending page rotations
' through the separate PXCProLib library. The factory creates PFDFilesRenderer instances and
' disposes them on release. A renderer opens its document lazily. Setting Filename resets the page
' count to -1, and the first call to CountPages, LoadFile, GetPageSizePoints or a render calls
' OpenPDF. OpenPDF creates the native handle, reads the file, unlocks it with m_sPassword when
' needed and sizes the per-page rotation array. Rotations exist only in that array, as quarter
' turns, until SaveChangedFile writes them to the given path.
Imports galvolin.common.asfilters
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.ramain.FileType
Imports galvolin.common.out.IDisposeExtennsions
Imports galvolin.common.tracing

''' <summary>
''' Holds no state except the cached type list. Each GetInstance call builds a new renderer that
''' keeps a reference back here, so ReleaseInstance can dispose it.
''' </summary>
Public Class PFDFilesRendererFactory
    Implements IPreviewRendererFactory
    Private _SupportedTypes As FileType()
    Private _SupportedTypes_Initialized_ As Boolean

    Public Function GetInstance() As IPreviewRenderer Implements IPreviewRendererFactory.GetInstance
        Return New PFDFilesRenderer(Me)
    End Function

    ''' <summary>
    ''' Expects a renderer created by GetInstance. Casting any other IPreviewRenderer throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub ReleaseInstance(renderer As IPreviewRenderer)
        CType(renderer, PFDFilesRenderer).Dispose()
    End Sub

    ''' <summary>
    ''' Builds the list once. ReDim with upper bound -1 creates an empty array, so this factory
    ''' reports no file types.
    ''' </summary>
    Public Function SupportedTypes() As FileType() Implements IPreviewRendererFactory.SupportedTypes
        If Not _SupportedTypes_Initialized_ Then
            ReDim _SupportedTypes(-1)
            _SupportedTypes_Initialized_ = True
            _SupportedTypes_Initialized_ = True
        End If

        Return _SupportedTypes
    End Function
End Class

''' <summary>
''' Each instance owns one native document handle, m_Doc, where Nothing means not open. Members that
''' need the document open it on demand, and Dispose or a change of Filename closes it.
''' </summary>
Public Class PFDFilesRenderer
    Implements IPreviewRenderer
    Implements IDisposable


#Region "Rendering of Pages"
    ''' <summary>
    ''' The low two bits hold the rotation (0-3) in the same order as the native pxvrpf_Rotate_
    ''' values. All bits, including UseDIBExport (&amp;H10000), are copied unchanged into the native
    ''' flags field. _RenderPage_ also reads UseDIBExport to choose the DIB path.
    ''' </summary>
    <FlagsAttribute()> _
    Public Enum EnumRenderParametersFlags As Integer
        eRenderParameter_None = 0
        eRenderParameter_NoRotate = 0
        eRenderParameter_Rotate90CW
        eRenderParameter_Rotate180
        eRenderParameter_Rotate90CCW
        eRenderParameter_RotateMask = eRenderParameter_Rotate90CCW
        eRenderParameter_UseVectorRenderer = &H4       '* use vector rendering instead of raster renedring
        eRenderParameter_RenderAsGray = &H8            '* render page in gray RGB (R = G = B)
        eRenderParameter_NoTransparentBkgnd = &H44        '* fill background by white color
        eRenderParameter_AllFontsAsCurves = &H34          '* all fonts are rendered as curves (by default: rendering as text if not embedded)
        eRenderParameter_EmbeddedFontAsCurves = &H14      '* Embedded fonts are rendered as curves (by default: used font from computer is shown in preview)
        eRenderParameter_UseDIBExport = &H10000        '* export page to DIB section and render the DIB into VB.Image (helpful to speed up service calls)
    End Enum

    ''' <summary>
    ''' The first three values follow PXCV_RenderMode (0 viewing, 1 printing, 2 exporting) and are
    ''' passed to the native call as integers. eRenderTarget_Unknown, value 3, has no counterpart
    ''' there.
    ''' </summary>
    Public Enum EnumRenderTarget
        eRenderTarget_Viewing = 0  'for normal rendering
        eRenderTarget_Printing
        eRenderTarget_Exporting
        eRenderTarget_Unknown
    End Enum

    ''' <summary>
    ''' The constructor sets RenderTarget to printing. RenderPage overwrites RenderParametersFlags
    ''' on every call, so a value set from outside lasts only until the next RenderPage.
    ''' </summary>
    Public Property RenderTarget() As EnumRenderTarget
    Public Property RenderParametersFlags() As EnumRenderParametersFlags

    Private m_Doc As System.IntPtr
    ''' <summary>
    ''' -1 means the count must be fetched again. The count starts at 0 and becomes -1 whenever
    ''' Filename is assigned.
    ''' </summary>
    Private m_iPagesCount As Integer = 0
    Private m_sFileName As String
    Private m_sPassword As String
    ''' <summary>
    ''' Scales the destination width and height. It stays 1 in this class, so Zoom returns its
    ''' argument unchanged.
    ''' </summary>
    Private m_Zoom As Single = 1

    Private ReadOnly Property DefaultFlags() As EnumRenderParametersFlags
        Get
            Return EnumRenderParametersFlags.eRenderParameter_None
        End Get
    End Property
    ''' <summary>
    ''' Deletes the handle once and clears it, so later calls do nothing until OpenPDF runs again.
    ''' </summary>
    Private Sub ClosePDF()
        If m_Doc <> Nothing Then
            PXCVLib.PXCV_Delete(m_Doc)
            m_Doc = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when init, read and, for encrypted files, the password check and finishing
    ''' read all succeed. A failure after init releases the handle through ClosePDF. Every failure
    ''' is traced through ErrorMessage with bReport set.
    ''' </summary>
    Private Function OpenPDF() As Boolean
        Const sRADevKey As String = PXCVLib.DevKey
        Const sRADevCode As String = PXCVLib.DevCode

        Dim bRet As Boolean = False
        Dim lRet As Integer

        ' Any existing native document is released before a new handle is created.
        ClosePDF()
        lRet = PXCVLib.PXCV_Init(m_Doc, sRADevKey, sRADevCode)
        If (PXCVLib.PXError.IS_DS_FAILED(lRet)) Then
            PXCVLib.PXError.ErrorMessage(lRet, True)
        Else
            lRet = PXCVLib.PXCV_ReadDocumentW(m_Doc, m_sFileName, 0)
            ' Only this specific encrypted-document code triggers the password path.
            ' FinishReadDocument runs only after CheckPassword succeeds, and lRet holds the result
            ' of whichever call ran last for the failure test below.
            If (lRet = PXCVLib.PS_ERR_DocEncrypted) Then
                Dim lPassLen As Integer = 0
                Dim aPass(255) As Byte

                ' The password bytes come from Helper.StringToBytes. The length passed is the
                ' string's character count, and Len returns 0 for Nothing.
                aPass = Helper.StringToBytes(m_sPassword)
                lPassLen = Len(m_sPassword)
                lRet = PXCVLib.PXCV_CheckPassword(m_Doc, aPass, lPassLen)
                If (PXCVLib.PXError.IS_DS_SUCCESSFUL(lRet)) Then
                    lRet = PXCVLib.PXCV_FinishReadDocument(m_Doc, 0)
                End If
            End If

            If (PXCVLib.PXError.IS_DS_FAILED(lRet)) Then
                ClosePDF()
                PXCVLib.PXError.ErrorMessage(lRet, True)
            Else
                ' One byte per page holds the pending quarter-turn count (0-3), all zero after
                ' opening. CountPages runs here while m_Doc is already set, so it does not call
                ' OpenPDF again.
                _pageRotation = Array.CreateInstance(GetType(Byte), CountPages)
                bRet = True
                Return bRet 'true
            End If
        End If
        Return bRet 'false
    End Function

    Private Function Zoom(value As Integer) As Integer
        Return CInt(value * m_Zoom)
    End Function

    ''' <summary>
    ''' The native count is fetched only while m_iPagesCount is -1. If the document cannot be opened
    ''' or the query fails, 0 is cached and returned until Filename is assigned again.
    ''' </summary>
    Public ReadOnly Property CountPages() As Integer Implements IPreviewRenderer.CountPages
        Get
            If m_iPagesCount = -1 Then
                Dim iRes As Integer
                Dim lCount As Integer = 0

                If m_Doc = Nothing Then
                    OpenPDF()
                End If

                If m_Doc <> Nothing Then
                    iRes = PXCVLib.PXCV_GetPagesCount(m_Doc, lCount)
                    If (PXCVLib.PXError.IS_DS_FAILED(iRes)) Then
                        lCount = 0
                    End If
                End If

                m_iPagesCount = lCount
            End If

            Return m_iPagesCount
        End Get
    End Property

    Public Property Filename() As String Implements IPreviewRenderer.Filename
        Get
            Return m_sFileName
        End Get
        Set(ByVal Value As String)
            ' A different name closes the open handle, while the same name keeps it. Either way
            ' the page count is reset to -1 and fetched again on next use. Setting Nothing after a
            ' real name also closes the handle.
            If Not String.IsNullOrEmpty(m_sFileName) AndAlso Not m_sFileName.Equals(Value) Then
                ClosePDF()
            End If
            m_sFileName = Value
            m_iPagesCount = -1
        End Set
    End Property

    ''' <summary>
    ''' The native call returns width and height in points as doubles, which CInt rounds to the
    ''' nearest integer. For a pending 90-degree turn (1 or 3) they are swapped, so 595 x 842
    ''' becomes 842 x 595. A native failure raises ApplicationException.
    ''' </summary>
    Public Function GetPageSizePoints(page As Integer) As Drawing.Size Implements IPreviewRenderer.GetPageSizePoints
        Dim lHeight As Double = 0, lWidth As Double = 0

        If m_Doc = Nothing Then
            OpenPDF()
        End If

        Dim lRet As Integer
        lRet = PXCVLib.PXCV_GetPageDimensions(m_Doc, CInt(page), lWidth, lHeight)
        If PXCVLib.PXError.IS_DS_SUCCESSFUL(lRet) Then
            ' page is a zero-based index into the rotation array, the same index SaveFile loops
            ' over.
            Select Case _pageRotation(page)
                Case 1, 3
                    Dim t As Double = lWidth
                    lWidth = lHeight
                    lHeight = t
                Case Else
            End Select
            Return New System.Drawing.Size(CInt(lWidth), CInt(lHeight))
        Else
            Throw New ApplicationException
        End If
    End Function

    ''' <summary>
    ''' Converts the stored quarter-turn count into the rotation flag with the same value (0-3) and
    ''' replaces RenderParametersFlags with it. The preview therefore shows pending rotations
    ''' without changing the file.
    ''' </summary>
    Public Sub RenderPage(page As Integer, graphics As System.Drawing.Graphics, destinationRectangle As System.Drawing.Rectangle) Implements IPreviewRenderer.RenderPage
        Dim rotateFlag As EnumRenderParametersFlags
        Select Case _pageRotation(page)
            Case 0
                rotateFlag = EnumRenderParametersFlags.eRenderParameter_None
            Case 1
                rotateFlag = EnumRenderParametersFlags.eRenderParameter_Rotate90CW
            Case 2
                rotateFlag = EnumRenderParametersFlags.eRenderParameter_Rotate180
            Case 3
                rotateFlag = EnumRenderParametersFlags.eRenderParameter_Rotate90CCW
        End Select

        RenderParametersFlags = DefaultFlags Or rotateFlag
        _RenderPage_(page, graphics, destinationRectangle)
    End Sub

    ''' <summary>
    ''' Builds the native render parameters from two RECTs in unmanaged memory. It then draws either
    ''' through a DIB section or directly into the Graphics device context, and afterwards releases
    ''' the page's cached images and fonts. Any exception is traced and rethrown as
    ''' RAOutputException.
    ''' </summary>
    Private Sub _RenderPage_(page As Integer, graphics As System.Drawing.Graphics, destinationRectangle As System.Drawing.Rectangle)
        If Trace.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.PERFORMANCE) Then Trace.clsDebug.Monitor("RenderPage")
        Try
            If m_Doc = Nothing Then
                OpenPDF()
            End If

            Dim iRes As Integer
            ' The location is kept and only the size is scaled. With m_Zoom at 1.5, a 100x200
            ' rectangle at (10,20) becomes 150x300 at (10,20).
            Dim destinationRect = New Rectangle(destinationRectangle.Location.X,
                                                destinationRectangle.Location.Y,
                                                Zoom(destinationRectangle.Width),
                                                Zoom(destinationRectangle.Height))
            ' Converts to left/top/right/bottom form, so (10,20) with size 150x300 gives Right 160
            ' and Bottom 320. This RECT becomes WholePageRect, the area the whole page is fitted
            ' into.
            Dim extendedRect = New galvolin.common.ramain.RECT With {.Left = destinationRect.Left,
                                                                     .Top = destinationRect.Top,
                                                                     .Right = destinationRect.Left + destinationRect.Width,
                                                                     .Bottom = destinationRect.Top + destinationRect.Height}
            ' The current clip bounds become DrawRect, so only the part of the page area inside
            ' the clip is requested.
            Dim rClip = New galvolin.common.ramain.RECT With {.Left = CInt(graphics.ClipBounds.Left),
                                                              .Top = CInt(graphics.ClipBounds.Top),
                                                              .Right = CInt(graphics.ClipBounds.Right),
                                                              .Bottom = CInt(graphics.ClipBounds.Bottom)}

            Dim parameters As PXCVLib.PXV_CommonRenderParameters
            Dim flags As EnumRenderParametersFlags = RenderParametersFlags
            parameters.flags = flags
            parameters.RenderTarget = RenderTarget
            ' The native structure holds pointers, not RECT values, so both RECTs are copied into
            ' unmanaged blocks. These blocks must stay valid during the native call and are freed
            ' in the Finally below.
            Dim size As Integer = Marshal.SizeOf(Of galvolin.common.ramain.RECT)(extendedRect)
            parameters.DrawRect = Marshal.AllocHGlobal(size)
            parameters.WholePageRect = Marshal.AllocHGlobal(size)
            ' Only the blocks marked True here are freed in the Finally.
            Dim allocHWholePageRect As Boolean = False
            Dim allocHDrawRect As Boolean = False
            Try
                Marshal.StructureToPtr(Of galvolin.common.ramain.RECT)(extendedRect, parameters.WholePageRect, False)
                allocHWholePageRect = True
                Marshal.StructureToPtr(Of galvolin.common.ramain.RECT)(rClip, parameters.DrawRect, False)
                allocHDrawRect = True
                'eRenderParameter_UseDIBExport
                If flags.Contains(EnumRenderParametersFlags.eRenderParameter_UseDIBExport) Then
                    Dim pDIB As IntPtr = IntPtr.Zero
                    iRes = PXCVLib.PXCV_DrawPageToDIBSection(m_Doc, page, parameters, IntPtr.Zero, 0,
                                                             pDIB, 0, 0)
                    ' On failure nothing is drawn, and iRes is reported after the cleanup below.
                    If PXCVLib.PXError.IS_DS_FAILED(iRes) Then
                    Else
                        Try
                            Using imgOut = Image.FromHbitmap(pDIB)
                                Dim currentScale = graphics.PageScale
                                Try
                                    ' PageScale is set to 1 so the bitmap is drawn at its pixel
                                    ' size, then restored in the Finally even if DrawImage throws.
                                    graphics.PageScale = 1
                                    graphics.DrawImage(imgOut, New Rectangle(destinationRect.Location, destinationRect.Size))
                                Finally
                                    graphics.PageScale = currentScale
                                End Try
                            End Using
                        Finally
                            Helper.DeleteObject(pDIB)
                        End Try
                    End If
                Else
                    If Trace.clsDebug.RADebugFlag() Then Trace.clsDebug.Monitor("_RenderPage_", "Rendering ...")
                    ' The HDC must be released before the Graphics is used again, and the Finally
                    ' does this even when the native call throws.
                    Dim hdc As IntPtr = graphics.GetHdc()
                    Try
                        iRes = PXCVLib.PXCV_DrawPageToDC(m_Doc, page, hdc, parameters)
                    Finally
                        graphics.ReleaseHdc(hdc)
                    End Try
                    If Trace.clsDebug.RADebugFlag() Then Trace.clsDebug.Monitor("_RenderPage_", "... Rendering")
                End If
            Finally
                If allocHWholePageRect Then
                    Marshal.FreeHGlobal(parameters.WholePageRect)
                End If
                If allocHDrawRect Then
                    Marshal.FreeHGlobal(parameters.DrawRect)
                End If
            End Try
            ' A native rendering failure is traced but not thrown, so the caller gets no exception
            ' for it.
            If PXCVLib.PXError.IS_DS_FAILED(iRes) Then
                PXCVLib.PXError.ErrorMessage(iRes, True)
            End If

            ' Document images and font mappings for this page are released after every render,
            ' whether or not it succeeded.
            PXCVLib.PXCV_ReleasePageCachedData(m_Doc, page, PXCVLib.PXCV_ReleaseCachedDataFlags.pxvrcd_ReleaseDocumentImages Or PXCVLib.PXCV_ReleaseCachedDataFlags.pxvrcd_ReleaseDocumentFonts)
        Catch ex As Exception
            Trace.ErrorMessage(ex, True)
            ' The original exception is kept as the inner exception.
            Throw New common.contracts.Exceptions.RAOutputException(ex.Message, ex)
        Finally
            If Trace.clsDebug.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.DS_MONITOR) Then Trace.clsDebug.Monitor("RenderPage")
        End Try
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the explicit Dispose path closes the native handle, and calls after the first do
        ' nothing.
        If Not Me.disposedValue Then
            If disposing Then
                ClosePDF()

            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Um diesen Code richtig zu implementieren, muss die Public Sub Dispose(ByVal disposing As Boolean)-Routine
    ' überschrieben sein und einen Bereinigungscode für unmanaged Resources enthalten.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Lassen Sie diesen Code nicht ändern. Fügen Sie den obigen Bereinigungscode nur in die
        ' Public Sub Dispose(ByVal disposing As Boolean)-Routine ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Reading Of PDFFile"

    Public Event ExtractFile As IPreviewRenderer.ExtractFileEventHandler Implements IPreviewRenderer.ExtractFile

    ''' <summary>
    ''' True while at least one page has a non-zero pending rotation, because _countChanges counts
    ''' exactly those pages.
    ''' </summary>
    Public ReadOnly Property Changed As Boolean Implements IPreviewRenderer.Changed
        Get
            Return If(_countChanges = 0, False, True)
        End Get
    End Property

    ''' <summary>
    ''' Opens the document if it is not yet open. OpenPDF traces failures without reporting them to
    ''' the caller.
    ''' </summary>
    Public Sub LoadFile() Implements IPreviewRenderer.LoadFile
        If m_Doc = Nothing Then
            OpenPDF()
        End If
    End Sub


#End Region
    ''' <summary>
    ''' Keeps the factory so ReleaseInstance can hand this renderer back. Sets the target to
    ''' printing and the flags to none.
    ''' </summary>
    Public Sub New(factory As PFDFilesRendererFactory)
        _factory = factory
        Me.RenderTarget = EnumRenderTarget.eRenderTarget_Printing
        RenderParametersFlags = DefaultFlags Or EnumRenderParametersFlags.eRenderParameter_None
    End Sub


#Region "Rotate and Save PDFs"
    ''' <summary>
    ''' Keeps a value of 0-3 per page and wraps around: clockwise from 3 gives 0, counter-clockwise
    ''' from 0 gives 3. _countChanges rises when a page leaves 0 and falls when it returns to 0. For
    ''' example, two clockwise turns on one page add 1 and then leave the count unchanged.
    ''' </summary>
    Public Sub RotatePage(page As Integer, clockWise As Boolean) Implements IPreviewRenderer.RotatePage
        ' 0 NONE
        ' 1 90 cw
        ' 2 180
        ' 3 90 ccw
        Dim val As Integer = _pageRotation(page)
        If clockWise Then
            val += 1
            If val = 4 Then val = 0
        Else
            val -= 1
            If val < 0 Then val = 3
        End If
        If _pageRotation(page) = 0 And val <> 0 Then
            _countChanges += 1
        End If
        If _pageRotation(page) <> 0 And val = 0 Then
            _countChanges -= 1
        End If
        _pageRotation(page) = CByte(val)
    End Sub

    ''' <summary>
    ''' If saving to the given path throws IOException, the file is saved to a new temporary file
    ''' instead and that path is returned. Exceptions from that second attempt propagate. Pending
    ''' changes are cleared only after a save returns.
    ''' </summary>
    Public Function SaveChangedFile(path As String) As String Implements IPreviewRenderer.SaveChangedFile
        Dim success As Boolean = False
        Try
            SaveFile(path)
            success = True
        Catch ex As System.IO.IOException
            'file locked
            Trace.ErrorMessage(ex)
            'create temp file
            path = System.IO.Path.GetTempFileName()
            SaveFile(path)
            success = True
        End Try

        If success Then
            _countChanges = 0
            Return path
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses its own local handle, which shadows the field m_Doc, to reopen Filename with the
    ''' professional library. Each page's pending turn is added to its existing rotation (1 adds 90,
    ''' 2 adds 180, 3 adds -90), so an existing 90 with pending 3 becomes 0. The file at path is
    ''' overwritten only when success was set, that is, when at least one page had a turn and every
    ''' rotation call succeeded. A native failure throws RAOutputException with the formatted
    ''' message.
    ''' </summary>
    Private Sub SaveFile(path As String)
        Dim m_Doc As IntPtr = Nothing
        Dim res As Integer
        Dim success As Boolean = False
        res = PXCProLib.PXCp_Initialize(m_Doc, "YOUR-PDFXCHANGE-PRO-DEV-KEY", "YOUR-PDFXCHANGE-DEV-CODE")
        If PXCProLib.PXError.IS_DS_SUCCESSFUL(res) Then
            res = PXCProLib.PXCp_ReadDocumentW(m_Doc, Filename, 0)
            If PXCProLib.PXError.IS_DS_SUCCESSFUL(res) Then
                ' The page count comes from the viewer handle, and the loop stops at the first
                ' failed get or set of a rotation.
                For x As Integer = 0 To CountPages - 1
                    Dim rotate As Integer = 0
                    Select Case _pageRotation(x)
                        Case 1
                            rotate = 90
                        Case 2
                            rotate = 180
                        Case 3
                            rotate = -90
                        Case 0
                    End Select
                    If rotate <> 0 Then
                        Dim bbox As Integer = 0
                        res = PXCProLib.PXCp_PageGetRotate(m_Doc, x, bbox)
                        If PXCProLib.PXError.IS_DS_SUCCESSFUL(res) Then
                            res = PXCProLib.PXCp_PageSetRotate(m_Doc, x, bbox + rotate)
                            If PXCProLib.PXError.IS_DS_SUCCESSFUL(res) Then
                                success = True
                            Else
                                success = False
                                Exit For
                            End If
                        Else
                            success = False
                            Exit For
                        End If
                    End If
                Next
                If success Then
                    res = PXCProLib.PXCp_WriteDocumentW(m_Doc, path, PXCProLib.PXCp_CreationDisposition.PXCp_CreationDisposition_Overwrite, 0)
                End If
            End If
        End If
        If PXCProLib.PXError.IS_DS_FAILED(res) Then
            Throw New common.contracts.Exceptions.RAOutputException(PXCProLib.PXError.ErrorMessage(res, True))
        End If
    End Sub


#End Region

    Public ReadOnly Property SupportsRotation As Boolean Implements IPreviewRenderer.SupportsRotation
        Get
            Return True
        End Get
    End Property

    Private _factory As PFDFilesRendererFactory
    ''' <summary>
    ''' Holds one quarter-turn count per zero-based page and stays Nothing until OpenPDF succeeds.
    ''' </summary>
    Private _pageRotation() As Byte
    Private _countChanges As Integer

    Public Function GetFactory() As IPreviewRendererFactory Implements IPreviewRenderer.GetFactory
        Return _factory
    End Function

    ''' <summary>
    ''' Setting Filename to Nothing closes the native document when a name was set, before the
    ''' factory disposes this renderer.
    ''' </summary>
    Public Sub ReleaseInstance() Implements IPreviewRenderer.ReleaseInstance
        Filename = Nothing
        _factory.ReleaseInstance(Me)
    End Sub
End Class
