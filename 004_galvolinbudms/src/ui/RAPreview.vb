' Shows a file as a grid of page previews, one Panel per cell, each showing a page drawn from a
' PrintDocument as its background bitmap. Setting Filename calls LoadFile, which picks an image,
' text or PDF print document by file type, or converts other types to a temporary PDF first.
' Setting ActivePage then calls InitializePages, which rebuilds the panel grid, tags panels with
' page info and derives a common cell size from the printer's default page bounds. SetPageLayout
' then sizes and centres each panel for the current zoom and calls SetBackgroundImage, which
' prints the requested page through a metafile print controller and scales it into a bitmap. Rows,
' Columns, ActivePage and Zoom each trigger a rebuild or relayout when set.
Option Explicit On

Imports System.Drawing.Printing
Imports galvolin.common.out
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.out.Printing
Imports galvolin.common.out.Printing.PrintController


Namespace ui
Public Class RAPreview

    ''' <summary>
    ''' Owns a rows-by-columns set of hidden panels placed directly in the container's Controls.
    ''' Panels are found again by name, not by reference, so the indexer returns Nothing for a cell
    ''' whose panel is no longer in the container.
    ''' </summary>
    Private Class PanelMatrix
        Implements IDisposable

        Private _Container As Control
        Private _Rows As Integer
        Private _Columns As Integer

        Public ReadOnly Property Rows As Integer
            Get
                Return _Rows
            End Get
        End Property

        Public ReadOnly Property Columns As Integer
            Get
                Return _Columns
            End Get
        End Property

        Private ReadOnly Property PanelName(row As Integer, col As Integer) As String
            Get
                ' Builds the key from the container's name plus row and column. For example,
                ' container "preview", row 1, column 2 gives "preview_1_2".
                Return String.Format("{0}_{1}_{2}", _Container.Name, row, col)
            End Get
        End Property

        Public Sub New(container As Control, rows As Integer, cols As Integer)
            _Container = container
            _Rows = rows
            _Columns = cols
            For r As Integer = 0 To rows - 1
                For c As Integer = 0 To cols - 1
                    Dim pan As New Panel
                    pan.Name = PanelName(r, c)
                    pan.Visible = False
                    pan.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                    pan.BackgroundImageLayout = ImageLayout.None
                    pan.BackColor = Color.White
                    container.Controls.Add(pan)
                Next
            Next
        End Sub

        Default Public ReadOnly Property Panel(row As Integer, col As Integer) As Panel
            Get
                Return CType(_Container.Controls.Item(PanelName(row, col)), Panel)
            End Get
        End Property

#Region "IDisposable Support"
        ' Dieser Code wird hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Private disposedValue As Boolean = False ' Dient zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Removes each panel from the container before disposing it, so the container keeps no
            ' disposed children. The flag makes later calls do nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    For r As Integer = 0 To _Rows - 1
                        For c As Integer = 0 To _Columns - 1
                            Dim pan As Panel = Panel(r, c)
                            _Container.Controls.Remove(pan)
                            pan.Dispose()
                        Next
                    Next
                End If

            End If
            Me.disposedValue = True
        End Sub


        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in der Überladung von Dispose(disposing As Boolean) ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    Public Enum ZoomSettings
        PageWidth
        Percentage
        WholePage
        MultiPage
    End Enum

    Private Enum PrintDocumentTypes
        Image
        PDF
        Text
    End Enum

    ''' <summary>
    ''' Per-panel data kept in Panel.Tag: the zero-based page index, its page size as reported by
    ''' the document, and an optional cached rendered image.
    ''' </summary>
    Private Class PanelInfo
        Public PageSize As SizeF
        Public Page As Integer
        Public Image As Image
        Public Sub New(page As Integer, pagesize As SizeF)
            Me.Page = page
            Me.PageSize = pagesize
        End Sub
    End Class


    Public Event FileLoaded(sender As Object, e As EventArgs)

    Private m_File As MyFile
    Private m_OrigFile As String
    Private m_Zoom As Single = 100
    Private m_ZoomMode As ZoomSettings
    Private m_ActivePage As Integer
    Private m_CountPages As Integer

    Private m_RAPreviewNavigationBar As RAPreviewNavigationBar

    ''' <summary>
    ''' Spacing in pixels between cells and around the outer edge of the grid.
    ''' </summary>
    Private _Gap As Integer = 10

    ''' <summary>
    ''' Cell size before zoom, built in InitializePages from the paper bounds times 100, so every
    ''' cell can hold a page of either orientation.
    ''' </summary>
    Private _maxPanelsize As SizeF
    Private _papermaxlength As Double
    Private _paperminlength As Double

    Private _Pages As PanelMatrix
    Private _previewsize As Size

    Private _FileConversion As Global.galvolin.common.out.FileConversion
    Private ReadOnly Property FileConversion As Global.galvolin.common.out.FileConversion
        Get
            ' Created lazily on first use and then reused for every later conversion.
            If _FileConversion Is Nothing Then
                _FileConversion = New galvolin.common.out.FileConversion
            End If
            Return _FileConversion
        End Get
    End Property

    Public Property PreviewNavigationBar As RAPreviewNavigationBar
        Get
            Return m_RAPreviewNavigationBar
        End Get
        Set(value As RAPreviewNavigationBar)
            ' Detaches the previous bar only when it points at a control other than this one. The
            ' bar is then given this control only when it does not already point here.
            If Me.m_RAPreviewNavigationBar IsNot value Then
                If m_RAPreviewNavigationBar IsNot Nothing AndAlso m_RAPreviewNavigationBar.PreviewControl IsNot Me Then
                    m_RAPreviewNavigationBar.PreviewControl = Nothing
                End If
                m_RAPreviewNavigationBar = value
            End If
            If m_RAPreviewNavigationBar IsNot Nothing AndAlso m_RAPreviewNavigationBar.PreviewControl IsNot Me Then
                m_RAPreviewNavigationBar.PreviewControl = Me
            End If
        End Set
    End Property


    Public Property Filename As String
        Get
            Return m_OrigFile.RANoNothing
        End Get
        Set(value As String)
            Try
                Using New MyWaitCursor(ParentForm)
                    ' Compares without case, so reassigning the same path with different casing
                    ' does not reload anything.
                    If Not (m_OrigFile.RANoNothing.ToLower.Equals(value.RANoNothing.ToLower)) Then
                        If (m_File IsNot Nothing) Then m_File.Dispose()

                        ' An empty value clears both the panels and the print document.
                        If (String.IsNullOrEmpty(value)) Then
                            ClearPreview()
                        Else
                            ' When the file does not exist, nothing is loaded, but the new name is
                            ' still stored below.
                            If RARuntime.Instance.RAFileExist(value) Then
                                'Clear + With File loaded
                                m_File = New MyFile(value, True)
                                LoadFile()
                            End If
                        End If
                        ' Stored after LoadFile, so during a conversion reload, a nested
                        ' assignment made by LoadFile sees the previous name here.
                        m_OrigFile = value
                    End If
                End Using
            Catch ex As Exception
                Tools.ErrorMessageWithMessagebox(ex)
            End Try
        End Set
    End Property

    Public ReadOnly Property CountPages As Integer
        Get
            Return m_CountPages
        End Get
    End Property

    Private m_Rows As Integer
    Public Property Rows As Integer
        Get
            Return m_Rows
        End Get
        Set(value As Integer)
            ' Values of zero or less are raised to 1, so the grid always has at least one cell.
            ' Each change rebuilds all panels.
            If (value <= 0) Then value = 1
            m_Rows = value
            InitializePages()
        End Set
    End Property

    Private m_Columns As Integer
    Public Property Columns As Integer
        Get
            Return m_Columns
        End Get
        Set(value As Integer)
            If (value <= 0) Then value = 1
            m_Columns = value
            InitializePages()
        End Set
    End Property

    Public Property Zoom As Single
        Get
            Return m_Zoom
        End Get
        Set(value As Single)
            ' Takes a percentage, so 100 means unscaled. The layout is redone, and pages that have
            ' no cached image are re-rendered.
            m_Zoom = value
            Me.SetPageLayout()
        End Set
    End Property

    Public Property ZoomMode As ZoomSettings
        Get
            Return m_ZoomMode
        End Get
        Set(value As ZoomSettings)
            ' Only stores the mode; nothing in this control reads it back to change the layout.
            m_ZoomMode = value
        End Set
    End Property

    Private Function InchesToPixelsX(g As Graphics, points As Double) As Integer
        ' Divides the value by the horizontal DPI and rounds to an integer. For example, 116900 at
        ' 96 DPI gives 1217.7, which rounds to 1218.
        Return points / g.DpiX
    End Function

    Private Function InchesToPixelsY(g As Graphics, points As Double) As Integer
        Return points / g.DpiY
    End Function

    ''' <summary>
    ''' Scales both dimensions by zoomfactor before converting. At 50% zoom, 116900 becomes 58450,
    ''' which at 96 DPI gives 609.
    ''' </summary>
    Private Function GetZoomedSizeInPixelsFromInch(g As Graphics, size As SizeF, zoomfactor As Single) As Size
        Return New Size(InchesToPixelsX(g, size.Width * zoomfactor), InchesToPixelsY(g, size.Height * zoomfactor))
    End Function

    ''' <summary>
    ''' Disposes each cached page image and unhooks each mouse handler before the matrix disposes
    ''' the panels themselves. Layout is suspended so the control does not relayout as every panel
    ''' is removed.
    ''' </summary>
    Private Sub DisposePanels()
        If (_Pages IsNot Nothing) Then
            SuspendLayout()
            For r As Integer = 0 To Rows - 1
                For c As Integer = 0 To Columns - 1
                    Dim pan As Panel = _Pages.Panel(r, c)
                    Dim meta As PanelInfo = CType(pan.Tag, PanelInfo)
                    If (meta IsNot Nothing) Then
                        If (meta.Image IsNot Nothing) Then
                            meta.Image.Dispose()
                            meta.Image = Nothing
                        End If
                    End If
                    RemoveHandler pan.MouseDown, AddressOf PanelMouseDown
                Next
            Next
            _Pages.Dispose()
            _Pages = Nothing

            ResumeLayout(True)
        End If
    End Sub

    Private Sub InitializePages()
        ' Screen updates are locked so the teardown and rebuild appear as one repaint.
        Using New MyLockWindowUpdate(Me)
            'Dispose current Pages and their Images
            Me.DisposePanels()

            ' Without a print document no panels are created, so the constructor call and an empty
            ' preview leave the control blank.
            If (_PrintDocument IsNot Nothing) Then
                'Create new Pages
                _Pages = New PanelMatrix(Me, m_Rows, m_Columns)

                ' Picks a window of up to Rows*Columns pages starting at the active page, and
                ' shifts it back when it would pass the end. With a 2x2 grid and 10 pages: active
                ' 0 gives pages 0..3, and active 8 gives lastPage 9 and firstPage 6.
                Dim lastPage = Math.Min(Rows * Columns + m_ActivePage, m_CountPages) - 1
                Dim firstPage = Math.Max(0, lastPage - Rows * Columns + 1)
                Dim containsLandscapeOriented As Boolean = False
                Dim containsPortraitOriented As Boolean = False

                For r As Integer = 0 To Rows - 1
                    For c As Integer = 0 To Columns - 1
                        Dim pan As Panel = _Pages.Panel(r, c)
                        AddHandler pan.MouseDown, AddressOf PanelMouseDown

                        ' With zero pages, lastPage is -1, so no panel is tagged. Untagged panels
                        ' stay hidden because SetPageLayout only shows tagged ones.
                        If (firstPage <= lastPage) Then
                            'Load first page
                            pan.Tag = New PanelInfo(firstPage, DirectCast(_PrintDocument, galvolin.common.out.Printing.IDocumentInfo).GetPageSizeInPoints(firstPage))

                            Dim pi = CType(pan.Tag, PanelInfo)
                            ' A square page counts as portrait.
                            If (pi.PageSize.Width > pi.PageSize.Height) Then
                                containsLandscapeOriented = True
                            Else
                                containsPortraitOriented = True
                            End If
                        End If
                    Next
                Next

                ' Page bounds come from the printer's default page settings, not from the
                ' document's own pages. Only the long and short sides are kept.
                Dim bounds = _PrintDocument.PrinterSettings.DefaultPageSettings.Bounds.Size
                _papermaxlength = Math.Max(bounds.Width, bounds.Height) * 100
                _paperminlength = Math.Min(bounds.Width, bounds.Height) * 100
                ' Starts as a square of the short side and is stretched to the long side in each
                ' direction where that orientation occurs. For bounds 827 by 1169 with mixed
                ' pages, the cell becomes 116900 by 116900.
                _maxPanelsize = New SizeF(_paperminlength, _paperminlength)
                If containsPortraitOriented Then
                    _maxPanelsize.Height = _papermaxlength
                End If
                If containsLandscapeOriented Then
                    _maxPanelsize.Width = _papermaxlength
                End If
                SetPageLayout()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Forwards panel clicks to this control so that it gets focus and raises MouseDown. The event
    ''' args pass through unchanged, so their coordinates are relative to the clicked panel.
    ''' </summary>
    Private Sub PanelMouseDown(sender As Object, e As MouseEventArgs)
        MyBase.OnEnter(e)
        If (Me.CanFocus) Then Me.Focus()
        Me.OnMouseDown(e)
    End Sub

    Private _SetPageLayout_IsRunning As Boolean = False
    Private Sub SetPageLayout()
        Tools.clsDebug.Trace(XPtraceSysDebug.trace_Begin, "SetPageLayout", "RAPreview")
        Try
            ' Guards against re-entry, because resizing panels and setting background images can
            ' raise events that lead back here.
            If _SetPageLayout_IsRunning Then Exit Sub
            _SetPageLayout_IsRunning = True
            If (_Pages IsNot Nothing) Then
                Using New MyLockWindowUpdate(Me)
                    SuspendLayout()
                    Using grap As Graphics = Graphics.FromHwnd(Me.Handle)
                        ' Berechnet Größe eines Panels
                        _previewsize = GetZoomedSizeInPixelsFromInch(grap, _maxPanelsize, m_Zoom / 100)
                        Dim psize As New Size(_previewsize.Width, _previewsize.Height)

                        psize += New Size(_Gap, _Gap)

                        'Berechnet die Größe der Vorschau
                        _previewsize.Width *= m_Columns
                        _previewsize.Height *= m_Rows
                        ' The total grid size adds a gap before, between and after the cells. For
                        ' example, two columns of 1218 give 2436 + 3 * 10 = 2466.
                        _previewsize += New Size((m_Columns + 1) * _Gap, (m_Rows + 1) * _Gap)


                        Dim loc As New Point(_Gap, _Gap)

                        ' Centres the grid when the client area is larger. Otherwise the grid
                        ' starts at the gap offset and AutoScroll handles the overflow.
                        If (Me.ClientSize.Width - _previewsize.Width) > 0 Then
                            loc.X = (Me.ClientSize.Width - _previewsize.Width) \ 2
                        End If
                        If (Me.ClientSize.Height - _previewsize.Height) > 0 Then
                            loc.Y = (Me.ClientSize.Height - _previewsize.Height) \ 2
                        End If
                        Dim locOuter As New Point(loc.X, loc.Y)
                        For r As Integer = 0 To Rows - 1
                            loc = New Point(locOuter.X, locOuter.Y)
                            For c As Integer = 0 To Columns - 1
                                Dim pan = _Pages.Panel(r, c)
                                If (pan IsNot Nothing) Then
                                    With pan
                                        If (.Tag IsNot Nothing) Then
                                            ' Each panel takes the paper shape of its own
                                            ' orientation, not the cell shape. Landscape panels
                                            ' use the long side as width.
                                            If CType(.Tag, PanelInfo).PageSize.Width > CType(.Tag, PanelInfo).PageSize.Height Then
                                                .Size = GetZoomedSizeInPixelsFromInch(grap, New SizeF(_papermaxlength, _paperminlength), m_Zoom / 100)
                                            Else
                                                .Size = GetZoomedSizeInPixelsFromInch(grap, New SizeF(_paperminlength, _papermaxlength), m_Zoom / 100)
                                            End If
                                            ' Centres the panel in its cell. For example, a
                                            ' portrait panel 861 wide in a 1228 cell is offset by
                                            ' (1228 - 10 - 861) \ 2 = 178.
                                            .Location = loc + New Size(
                        (psize.Width - _Gap - .Size.Width) \ 2,
                        (psize.Height - _Gap - .Size.Height) \ 2)

                                            Using g As Graphics = Graphics.FromHwnd(pan.Handle)
                                                ' During a resize only the positions change. The
                                                ' existing bitmaps are kept rather than re-rendered.
                                                If Not _InOnSizeChanged Then
                                                    SetBackgroundImage(pan) ' Show Image with new size
                                                End If
                                            End Using
                                            If Not .Visible Then .Visible = True
                                            .Enabled = True
                                        End If
                                    End With
                                End If
                                ' Steps one cell plus the gap to the right, and after each row
                                ' steps down by the same amount.
                                loc.X += psize.Width
                            Next
                            locOuter.Y += psize.Height
                        Next
                        AutoScrollMargin = New Size(_Gap, _Gap)
                    End Using
                    ResumeLayout(True)
                End Using
            End If
            _SetPageLayout_IsRunning = False
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            Tools.clsDebug.Trace(XPtraceSysDebug.trace_End, "SetPageLayout", "RAPreview")
        End Try
    End Sub

    Private Sub ClearPreview()
        DisposePanels()
        DisposePrintDocument()
    End Sub

    Private Sub SetBackgroundImage(p As Panel)
        Tools.clsDebug.Trace(XPtraceSysDebug.trace_Begin, "SetBackgroundImage", "RAPreview")
        Try
            If (p.Tag IsNot Nothing AndAlso _PrintDocument IsNot Nothing) Then
                ' When RADat(288) contains "C", an image document is rebuilt from the file before
                ' each render.
                If RARuntime.Instance.RADat(288).Contains("C") AndAlso _PrintDocument.GetType().Equals(GetType(Printing.PrintDocument.ImagePrintDocument)) Then
                    ' Bereits geladenes Preview Document löschen und neu instanzieren
                    DisposePrintDocument()
                    _PrintDocument = GetImagePrintDocument()
                End If

                Dim mi = DirectCast(p.Tag, PanelInfo)
                ' Limits printing to this panel's page alone.
                _PrintDocument.PrinterSettings.FromPage = mi.Page
                _PrintDocument.PrinterSettings.ToPage = _PrintDocument.PrinterSettings.FromPage

                If (p.BackgroundImage IsNot Nothing) Then
                    p.BackgroundImage.Dispose()
                    p.BackgroundImage = Nothing
                End If

                Dim img As Image = Nothing
                ' A cached image is reused without printing again. Otherwise the page is printed
                ' into metafiles at the current zoom scale, using the margin bounds.
                If (mi.Image Is Nothing) Then
                    Using printController As New MetafileCollectionPrintController
                        printController.PrintingBounds = Printing.PrintingBounds.Margins
                        printController.PageScale = CSng(m_Zoom / 100)
                        _PrintDocument.PrintController = printController
                        _PrintDocument.Print()
                        ' The controller is removed from the document before the Using block
                        ' disposes it, so the document does not keep a disposed controller.
                        _PrintDocument.PrintController = Nothing
                        Dim cntPages As Integer = printController.PagesMetafilesCollection.Count
                        ' If only one metafile comes back, it is used as the page. Otherwise the
                        ' page index selects one, and if neither case applies, img stays Nothing.
                        If (cntPages = 1) Then
                            img = printController.PagesMetafilesCollection(0)
                        ElseIf (cntPages > mi.Page) Then
                            img = printController.PagesMetafilesCollection(mi.Page)
                        End If
                    End Using
                    ' Only image documents cache their render. Text and PDF documents are printed
                    ' again on every layout pass so they match the zoom.
                    If (Not _GetNewImageOnZoom) Then mi.Image = img
                Else
                    img = mi.Image
                End If


                ' The bitmap matches the panel size exactly and becomes the panel's
                ' BackgroundImage. It is disposed on the next call for this panel.
                Dim bmp As New Bitmap(p.Size.Width, p.Size.Height)
                Try
                    Using grap2 As Graphics = Graphics.FromImage(bmp)
                        grap2.Clear(Color.White)
                        ' For PDF documents on Windows versions below 9, a thumbnail at 99% of the
                        ' panel size is drawn with high-quality interpolation instead of the image
                        ' itself.
                        If (RARuntime.Instance.RAWindowsVersion < 9) And (TypeOf _PrintDocument Is Printing.PrintDocument.PDFPrintDocument) Then
                            grap2.InterpolationMode = Drawing2D.InterpolationMode.High
                            grap2.DrawImage(img.GetThumbnailImage(p.Width * 0.99, p.Height * 0.99, Nothing, IntPtr.Zero), New Rectangle(New Point(0, 0), bmp.Size))
                        Else
                            grap2.DrawImage(img, New Rectangle(New Point(0, 0), bmp.Size))
                        End If
                    End Using

                    p.BackgroundImage = bmp
                Catch
                    If (bmp IsNot Nothing) Then
                        bmp.Dispose()
                    End If
                    Throw
                End Try

            End If
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            Tools.clsDebug.Trace(XPtraceSysDebug.trace_End, "SetBackgroundImage", "RAPreview")
        End Try

    End Sub


    Public Property ActivePage As Integer
        Get
            Return m_ActivePage
        End Get
        Set(pagenumber As Integer)
            ' No range check is done. InitializePages clamps the shown window using the page
            ' count.
            m_ActivePage = pagenumber
            InitializePages()
        End Set
    End Property

    Private Sub LoadFile()
        Tools.clsDebug.Trace(XPtraceSysDebug.trace_Begin, "RAPreview.LoadFile", m_File.File)
        Dim isNewPrintdoc As Boolean
        Try
            If (m_File IsNot Nothing) AndAlso Not String.IsNullOrEmpty(m_File.File) Then
                DisposePrintDocument()

                Dim printdoc As PrintDocument = Nothing

                ' Reset before the document is chosen, so a failed or skipped load leaves zero
                ' pages.
                m_ActivePage = -1
                m_CountPages = 0

                Select Case RAFileHelper.GetFileType(m_File.File, "")
                    Case FileType.TIF, FileType.GIF, FileType.PNG, FileType.JPG, FileType.BMP
                        printdoc = GetImagePrintDocument()
                        isNewPrintdoc = True

                    Case FileType.HTML
                        ' The HTML file is converted, and m_File is replaced by the converted
                        ' file, which is deleted when m_File is disposed. That converted file is
                        ' then loaded as an image.
                        Dim file = FileConversion.Convert(m_File.File, PreviewType.ImagePrintDocument)
                        Extensions.Trace(Tools.clsDebug(), "RAPreview.LoadFile", "< " & file)
                        If Not String.IsNullOrEmpty(file) Then
                            m_File = New MyFile(file, True)
                            m_File.DeleteOnDispose = True
                        Else
                            m_File = Nothing
                        End If
                        printdoc = GetImagePrintDocument()
                        isNewPrintdoc = True

                    Case FileType.DOC, FileType.DOCX, FileType.DOT, FileType.XLS, FileType.RTF, FileType.XLSX
                        ' A single text document instance is reused for every Office-type file.
                        ' DisposePrintDocument never disposes it.
                        If (_TextPrintDocument Is Nothing) Then
                            printdoc = New Printing.PrintDocument.TextPrintDocument
                            _TextPrintDocument = printdoc
                        Else
                            printdoc = _TextPrintDocument
                        End If
                        DirectCast(printdoc, Printing.PrintDocument.TextPrintDocument).FileName = m_File.File
                        isNewPrintdoc = True
                        _GetNewImageOnZoom = True

                    Case FileType.PDF
                        Dim p As New galvolin.common.out.Printing.PrintDocument.PDFPrintDocument(Printing.PrintDocument.PDFPrintDocument.EnumRenderTarget.GDI)
                        p.FileName = m_File.File
                        ' Windows versions below 9 get a wider set of render flags.
                        If RARuntime.Instance.RAWindowsVersion < 9 Then
                            p.RenderParametersFlags = Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.Render_GenerateEmptyImage Or Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.Render_IgnoreBinaryPdfImagesOnly Or Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.Render_IgnoreReturnedImageSize Or Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.Render_ScaleImagesToSize
                        Else
                            p.RenderParametersFlags = Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.Render_GenerateEmptyImage Or Printing.PrintDocument.PDFPrintDocument.EnumRenderParametersFlags.Render_IgnoreReturnedImageSize
                        End If
                        printdoc = p
                        _GetNewImageOnZoom = True
                        isNewPrintdoc = True

                    Case Else
                        ' Any other type is converted to a temporary PDF and loaded through the
                        ' Filename setter, which re-enters LoadFile on the PDF branch and replaces
                        ' m_File. The next line then marks that temporary PDF for deletion.
                        ' FileLoaded is raised both by the nested load and by this one.
                        Dim tmp = Tools.GetTempFile(".pdf", "$ea")
                        Me.Filename = FileConversion.Convert(m_File.File, tmp, PreviewType.PdfPrintdocument)
                        m_File.DeleteOnDispose = True
                End Select

                ' Setting ActivePage through the property, not the field, is what builds the
                ' panels for the new document.
                If (isNewPrintdoc) Then
                    If _PrintDocument IsNot Nothing Then _PrintDocument.Dispose()
                    _PrintDocument = printdoc
                    If _PrintDocument IsNot Nothing Then
                        m_CountPages = DirectCast(_PrintDocument, galvolin.common.out.Printing.IDocumentInfo).CountPages
                        ActivePage = 0
                    End If
                End If
            End If

            ' Raised after any load that does not throw, including one where no document was
            ' created.
            RaiseEvent FileLoaded(Me, EventArgs.Empty)

            Me.Refresh()
        Catch ex As Exception
            Tools.ErrorMessageWithMessagebox(ex)
        Finally
            Tools.clsDebug.Trace(XPtraceSysDebug.trace_End, "LoadFile", "RAPreview")
        End Try
    End Sub

    Private Function GetImagePrintDocument() As Printing.PrintDocument.ImagePrintDocument
        Dim img As New Printing.PrintDocument.ImagePrintDocument()
        ' Image.FromFile keeps the file open until the image is disposed. DisposePrintDocument
        ' releases it.
        img.Image = Drawing.Image.FromFile(m_File.File)
        img.ImageFileName = m_File.File
        ' Marks image documents as cacheable, so each page is rendered only once per panel build.
        _GetNewImageOnZoom = False
        Return img
    End Function


    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Me.m_Rows = 1
        Me.m_Columns = 1
        Me.m_ActivePage = -1
        Me.AutoScroll = True
        ' No print document exists yet, so this creates no panels and only sets up the empty
        ' state.
        Me.InitializePages()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub


    Private _PrintDocument As PrintDocument
    Private _TextPrintDocument As Printing.PrintDocument.TextPrintDocument
    Private _GetNewImageOnZoom As Boolean
    ''' <summary>
    ''' Disposes the image held by an image document, then the document itself unless it is the
    ''' shared text document. The field is then cleared.
    ''' </summary>
    Private Sub DisposePrintDocument()
        If _PrintDocument IsNot Nothing Then
            If (TypeOf _PrintDocument Is Printing.PrintDocument.ImagePrintDocument) Then
                Dim p As Printing.PrintDocument.ImagePrintDocument = DirectCast(_PrintDocument, Printing.PrintDocument.ImagePrintDocument)
                If (p.Image IsNot Nothing) Then
                    p.Image.Dispose()
                    p.Image = Nothing
                End If
            End If
            If _PrintDocument IsNot _TextPrintDocument Then _PrintDocument.Dispose()
            _PrintDocument = Nothing
        End If
    End Sub


    Private _InOnSizeChanged As Boolean
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' The flag makes SetPageLayout skip re-rendering images during a resize, and it keeps
        ' nested size changes from relayouting again.
        If Not _InOnSizeChanged Then
            _InOnSizeChanged = True
            SetPageLayout()
            _InOnSizeChanged = False
        End If
    End Sub


End Class
End Namespace
