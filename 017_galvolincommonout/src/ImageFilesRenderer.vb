' Provides preview rendering for raster image files through LEADTOOLS RasterCodecs: a renderer is
' pointed at a file through Filename, loads its pages asynchronously, paints or measures requested
' pages, rotates pages in 90-degree steps and saves the changed image. Setting Filename resets all
' state, cancelling and waiting for any running load and disposing the image and the wrapped file,
' then wraps the new file through an extraction step. LoadFile starts the async load once per
' file; LoadPage events record the last finished page, and LoadAsyncCompleted unhooks the handlers
' and signals the ManualResetEvent that Reset waits on. RenderPage and GetPageSizePoints take
' _SyncLockFilename before _ImagesLock, and that order should be kept wherever both are needed.
' ImageFilesRendererFactory hands out instances from a shared stack and takes them back on
' ReleaseInstance, which clears the filename before pushing.
Imports Leadtools.Codecs
Imports System.Threading
Imports Leadtools
Imports Leadtools.Drawing
Imports galvolin.common.out.FileConversionTypes
Imports galvolin.common.out.Trace
Imports System.Threading.Thread
Imports System.Drawing
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.platformbase
Public Class ImageFilesRenderer
    Implements IPreviewRenderer, IDisposable


    Private _codecs As RasterCodecs
    Private _rasterImage As RasterImage

    Protected _ImagesLock As New Object()
    ''' <summary>
    ''' -1 means not yet counted; CountPages fills it lazily and Reset sets it back to -1.
    ''' </summary>
    Private _countPages As Integer = -1
    ''' <summary>
    ''' Zero-based index of the last page the async load has finished, or -1 before any page is
    ''' done; RenderPage and GetPageSizePoints only use pages up to this index.
    ''' </summary>
    Private _pageLoaded As Integer
    Private _factory As ImageFilesRendererFactory
    ''' <summary>
    ''' One entry per page holding the rotation in clockwise quarter turns, 0 to 3; LoadFile sizes
    ''' it to the page count.
    ''' </summary>
    Private _pageRotation As Byte()
    ''' <summary>
    ''' Number of pages whose rotation is currently non-zero; Changed is True while this is not
    ''' zero, and a successful save sets it to 0.
    ''' </summary>
    Private _countChanges As Integer
    ''' <summary>
    ''' Set once LoadFile has run for the current file, even when no file was set, so later calls do
    ''' nothing until Reset clears it.
    ''' </summary>
    Private _loaded As Boolean = False
    ''' <summary>
    ''' Starts signalled, so Reset does not block when no load has ever run; LoadFile resets it and
    ''' LoadAsyncCompleted sets it again.
    ''' </summary>
    Private _loadCompleted As New ManualResetEvent(True)
    ''' <summary>
    ''' True between starting an async load and its completion; Reset only cancels and waits when
    ''' this is set.
    ''' </summary>
    Private _bloadStarted As Boolean


#Region "Filename and sync with others instances"
    Private _SyncLockFilename As New Object

    ''' <summary>
    ''' Runs when the async load ends, whether it finished, was cancelled or failed. The handlers
    ''' are removed so the next LoadFile can add them again without duplicate callbacks, errors are
    ''' logged, and the event is set so a Reset blocked in WaitOne can continue.
    ''' </summary>
    Private Sub LoadAsyncCompleted(ByVal sender As System.Object, ByVal e As Leadtools.Codecs.CodecsLoadAsyncCompletedEventArgs)
        Dim lclCodec As Leadtools.Codecs.RasterCodecs = sender
        RemoveHandler lclCodec.LoadPage, AddressOf LoadPage
        RemoveHandler lclCodec.LoadAsyncCompleted, AddressOf LoadAsyncCompleted
        If e.Cancelled AndAlso clsDebug.RADebugFlag Then
            clsDebug.Monitor("LoadAsyncCompleted", "Cancelled")
        End If

        If Not (e.Error Is Nothing) Then Trace.ErrorMessage(e.Error, True)
        If clsDebug.RADebugFlag Then clsDebug.Monitor("LoadFile", "Before _loadCompleted.Set")
        _loadCompleted.Set()
        If clsDebug.RADebugFlag Then clsDebug.Monitor("LoadFile", "After _loadCompleted.Set")
        _bloadStarted = False
    End Sub

    Private Sub LoadPage(ByVal sender As System.Object, ByVal e As Leadtools.Codecs.CodecsPageEventArgs)
        If e.State = CodecsPageEventState.[After] Then
            ' e.Page is one-based, so page 3 finishing stores index 2.
            _pageLoaded = e.Page - 1
        End If
    End Sub

    ReadOnly Property CountPages() As Integer Implements IPreviewRenderer.CountPages
        Get
            SyncLock _SyncLockFilename
                ' Counted once per file from the file's information; with no filename the count is
                ' 0.
                If _countPages < 0 Then
                    Dim fn As String = Filename
                    If Not String.IsNullOrEmpty(fn) Then
                        Using t = _codecs.GetInformation(fn, True)
                            _countPages = t.TotalPages
                        End Using
                    Else
                        _countPages = 0
                    End If
                End If
                Return _countPages
            End SyncLock
        End Get

    End Property

    Dim _myFile As MyFile
    Dim _orgFile As String

    Property Filename() As String Implements IPreviewRenderer.Filename
        Get
            SyncLock _SyncLockFilename
                If _myFile Is Nothing Then Return Nothing
                Return _myFile.File
            End SyncLock
        End Get
        Set(ByVal value As String)
            Extensions.Trace(clsDebug, "set_Filename", value.RANoNothing)
            SyncLock _SyncLockFilename
                ' Reset runs under the filename lock before the new name is stored, so a load
                ' still running for the old file is cancelled and its image and wrapped file are
                ' disposed first.
                Reset()
                _orgFile = value
                ' An empty or Nothing value leaves _myFile cleared, so Filename then returns
                ' Nothing.
                If Not String.IsNullOrEmpty(value) Then
                    _myFile = createMyFileObject(value)
                End If
            End SyncLock
        End Set
    End Property

    Private Function createMyFileObject(ByVal s4File As String) As MyFile

        Dim myf As MyFile = Nothing
        Dim s As String = FileConversionTypes.ImageFilesConversion.extractFileIfNecessary(s4File)

        myf = New MyFile(s, True)
        ' If the wrapper is not already marked for deletion, it is marked only when the extraction
        ' step returned a different path than the one given.
        If Not myf.DeleteOnDispose Then
            myf.DeleteOnDispose = Not s.Equals(s4File)
        End If

        Return myf
    End Function

    ''' <summary>
    ''' Brings the renderer back to the no-file state. A running async load is cancelled, and the
    ''' thread waits until LoadAsyncCompleted signals, so the image is not disposed while the codec
    ''' is still filling it. Errors from this step are swallowed so the rest of the cleanup still
    ''' happens.
    ''' </summary>
    Private Sub Reset()
        If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("Reset")
        Try


            If Not _codecs Is Nothing Then
                Try
                    If _bloadStarted Then
                        Try
                            If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("Reset", "_bloadStarted=true")
                            _codecs.CancelAsync()
                            If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("Reset", "Before _loadCompleted.WaitOne")
                            _loadCompleted.WaitOne()
                            If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("Reset", "After _loadCompleted.WaitOne")
                        Catch
                        End Try
                    Else
                        If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("Reset", "_bloadStarted=False")
                    End If
                Catch
                End Try
            End If
            If Not _rasterImage Is Nothing Then
                Try
                    _rasterImage.Dispose()
                    _rasterImage = Nothing
                Catch
                End Try
            End If
            If Not _myFile Is Nothing Then
                _myFile.Dispose()
                _myFile = Nothing
            End If
            ' Cleared so the next CountPages and LoadFile work from the new file.
            _countPages = -1
            _pageLoaded = -1
            _loaded = False
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Function) Then clsDebug.Monitor("Reset")
        End Try
    End Sub
#End Region

    Public Sub ReleaseInstance() Implements IPreviewRenderer.ReleaseInstance
        SyncLock ImageFilesRendererFactory._FactoryLock
            ' Clearing Filename resets and frees the current file before the instance goes back to
            ' the factory's pool.
            Filename = Nothing
            _factory.ReleaseInstance(Me)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Loads the file if needed, then paints the zero-based page into the rectangle. It polls up to
    ''' 1000 times at 100 ms, about 100 seconds, for the first page to finish. A requested page that
    ''' has not loaded yet is skipped and nothing is painted.
    ''' </summary>
    Public Sub RenderPage(ByVal page As Integer, ByVal graphics As System.Drawing.Graphics, ByVal destinationRectangle As System.Drawing.Rectangle) Implements IPreviewRenderer.RenderPage
        If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("RenderPage")
        Try

            SyncLock Me._SyncLockFilename
                LoadFile()

                SyncLock Me._ImagesLock

                    If Not Me._rasterImage Is Nothing Then

                        For i As Integer = 1 To 1000
                            If Me._pageLoaded >= 0 Then Exit For
                            Sleep(100)
                        Next

                        If page <= Me._pageLoaded Then

                            Dim pprops As RasterPaintProperties
                            pprops = New RasterPaintProperties
                            pprops.PaintDisplayMode = RasterPaintDisplayModeFlags.Resample
                            pprops.RasterOperation = RasterPaintProperties.SourceCopy

                            ' the first page in LEADTOOLS imaging is 1 not 0
                            Me._rasterImage.Page = page + 1

                            ' save the state
                            Dim s As Drawing2D.GraphicsState = graphics.Save()

                            ' call the painter
                            Leadtools.Drawing.RasterImagePainter.Paint(Me._rasterImage, graphics, New LeadRect(destinationRectangle.Left, destinationRectangle.Top, _
                                                                                    destinationRectangle.Width, destinationRectangle.Height), pprops)

                            ' restore the state to prevent coordinate issues
                            graphics.Restore(s)

                        End If

                    End If

                End SyncLock
            End SyncLock
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Function) Then clsDebug.Monitor("RenderPage")
        End Try
    End Sub


    ''' <summary>
    ''' Unlike RenderPage, this does not wait for loading. It returns Size.Empty when there is no
    ''' image and (-1, -1) for a page past the last loaded one.
    ''' </summary>
    Public Function GetPageSizePoints(ByVal page As Integer) As System.Drawing.Size Implements IPreviewRenderer.GetPageSizePoints
        If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("GetPageSizePoints")

        Try
            SyncLock Me._SyncLockFilename
                LoadFile()
                SyncLock Me._ImagesLock

                    If Not Me._rasterImage Is Nothing Then

                        If page <= Me._pageLoaded Then
                            ' the first page in LEADTOOLS imaging is 1 not 0
                            Me._rasterImage.Page = page + 1

                            ' Pixels are converted to points at 72 per inch. Example: 2480 by 3508
                            ' pixels at 300 dpi gives 2480/300*72 = 595.2, stored as 595, and
                            ' 3508/300*72 = 841.9, stored as 842.
                            Dim w As Integer = CSng((Me._rasterImage.Width / Me._rasterImage.XResolution) * 72.0F)
                            Dim h As Integer = CSng((Me._rasterImage.Height / Me._rasterImage.YResolution) * 72.0F)

                            Return New Size(w, h)
                        Else
                            'kann so nicht mehr vorkommen
                            Return New Size(-1, -1)
                        End If

                    End If

                End SyncLock
                Return Size.Empty
            End SyncLock
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Function) Then clsDebug.Monitor("GetPageSizePoints")
        End Try
    End Function

    Public Function GetFactory() As IPreviewRendererFactory Implements IPreviewRenderer.GetFactory
        Return _factory
    End Function

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Private disposedValue As Boolean ' Ermittelt, ob Objekt bereits freigegeben

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("ImageFilsRendere.Reset")
        Try
            ' Reset cancels any pending load and frees the image and the file before the codec
            ' itself is disposed; later calls skip the cleanup.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Anderen Zustand freigeben (verwaltete Objekte).
                    Reset()

                    If Not _codecs Is Nothing Then
                        _codecs.Dispose()
                    End If
                End If

                ' Eigenen Zustand freigeben (nicht verwaltete Objekte).
            End If
            Me.disposedValue = True
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Function) Then clsDebug.Monitor("ImageFilsRendere.Reset")
        End Try
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Löschen Sie diese Codezeile nicht. Fügen Sie oben Code zum Bereinigen ein.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
    Friend Sub New(ByVal factory As ImageFilesRendererFactory)
        ' The factory is kept so ReleaseInstance can return this instance to it; each renderer
        ' owns its own RasterCodecs.
        _factory = factory

        _codecs = New RasterCodecs
    End Sub

    Public Event ExtractFile As IPreviewRenderer.ExtractFileEventHandler Implements IPreviewRenderer.ExtractFile

    Public ReadOnly Property Changed() As Boolean Implements IPreviewRenderer.Changed
        Get
            If _countChanges <> 0 Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Starts loading the file only once per file. The handlers are attached before LoadAsync so
    ''' page progress and completion are caught, and the event is reset so Reset will wait for
    ''' completion. LoadAsync hands back the image object before loading finishes, which is why
    ''' readers check _pageLoaded.
    ''' </summary>
    Public Sub LoadFile() Implements IPreviewRenderer.LoadFile
        If clsDebug.RADebugFlag(XPtraceSysDebug.Critical) Then clsDebug.Monitor("LoadFile")
        Try
            SyncLock Me._SyncLockFilename
                If Not _loaded Then
                    Dim fn As String = Filename
                    If Not String.IsNullOrEmpty(fn) Then
                        AddHandler Me._codecs.LoadAsyncCompleted, AddressOf LoadAsyncCompleted
                        AddHandler Me._codecs.LoadPage, AddressOf LoadPage
                        _loadCompleted.Reset()
                        _bloadStarted = True
                        If clsDebug.RADebugFlag Then clsDebug.Monitor("LoadFile", "_loadCompleted.Reset")
                        ' Requests one-based pages 1 through CountPages in RGB byte order.
                        Me._rasterImage = _codecs.LoadAsync(fn, 0, CodecsLoadByteOrder.Rgb, 1, Me.CountPages, Nothing)

                        ' One rotation slot per page, all starting at 0.
                        ReDim _pageRotation(CountPages - 1)
                    End If
                    _loaded = True
                End If
            End SyncLock
        Finally
            If clsDebug.RADebugFlag(XPtraceSysDebug.Function) Then clsDebug.Monitor("LoadFile")
        End Try
    End Sub


    ''' <summary>
    ''' Sets the page rotation list for that page
    ''' </summary>
    ''' <param name="page">0 based - page to be changed</param>
    ''' <param name="clockWise">Rotate the current page True-means Clockwise False counter clockwise</param>
    ''' <remarks></remarks>
    Public Sub RotatePage(ByVal page As Integer, ByVal clockWise As Boolean) Implements IPreviewRenderer.RotatePage

        ' Rotation steps wrap within 0 to 3: clockwise from 3 gives 0, and counter-clockwise from
        ' 0 gives 3. _countChanges rises when a page leaves 0 and falls when it returns, so four
        ' clockwise turns of one page bring Changed back to False.
        SyncLock Me._SyncLockFilename
            Dim pr As Integer = _pageRotation(page)
            If clockWise Then
                pr += 1
                If pr = 4 Then pr = 0
            Else
                pr -= 1
                If pr < 0 Then pr = 3
            End If
            If _pageRotation(page) = 0 And pr <> 0 Then
                _countChanges += 1
            End If
            If _pageRotation(page) <> 0 And pr = 0 Then
                _countChanges -= 1
            End If
            _pageRotation(page) = pr

            Dim r As New ImageProcessing.RotateCommand
            _rasterImage.Page = page + 1
            ' The angle is in hundredths of a degree, so 9000 is 90 degrees; Resize lets the
            ' canvas grow to fit, and uncovered areas are filled with white.
            r.Angle = If(clockWise, 90 * 100, -90 * 100)
            r.FillColor = Leadtools.RasterColor.FromKnownColor(RasterKnownColor.White)
            r.Flags = ImageProcessing.RotateCommandFlags.Resize
            r.Run(_rasterImage)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Saves in the image's original format and bit depth. If writing to the given path throws an
    ''' IOException, the image is saved to a new temporary file, and that path is returned instead.
    ''' Other exceptions from the first save are not caught here. Returns Nothing when the fallback
    ''' also fails, and clears the change count only after a save succeeds.
    ''' </summary>
    Public Function SaveChangedFile(ByVal path As String) As String Implements IPreviewRenderer.SaveChangedFile

        SyncLock Me._SyncLockFilename
            Dim bsaved As Boolean = False
            Try
                Me._codecs.Save(Me._rasterImage, path, Me._rasterImage.OriginalFormat, Me._rasterImage.BitsPerPixel)
                bsaved = True
            Catch ex As System.IO.IOException
                Try
                    path = System.IO.Path.GetTempFileName
                    Me._codecs.Save(Me._rasterImage, path, Me._rasterImage.OriginalFormat, Me._rasterImage.BitsPerPixel)
                    bsaved = True
                Catch ex2 As Exception
                    Trace.ErrorMessage(ex2)
                End Try
            End Try
            If bsaved Then
                _countChanges = 0
                Return path
            End If

            Return Nothing
        End SyncLock
    End Function

    ReadOnly Property SupportsRotation() As Boolean Implements IPreviewRenderer.SupportsRotation
        Get
            Return True
        End Get
    End Property
End Class


''' <summary>
''' Pools renderers on a stack shared by all factory instances; GetInstance pops one or creates a
''' new one bound to this factory.
''' </summary>
Public Class ImageFilesRendererFactory
    Implements IPreviewRendererFactory

    Private _SupportedTypes_Initialized_ As Boolean
    Private _SupportedTypes() As FileType

    Private Shared _Factory As New Stack(Of ImageFilesRenderer)
    Friend Shared _FactoryLock As New Object()


    Public Function GetInstance() As IPreviewRenderer Implements IPreviewRendererFactory.GetInstance
        SyncLock _FactoryLock
            If _Factory.Count() = 0 Then
                Return New ImageFilesRenderer(Me)
            End If
            Return _Factory.Pop
        End SyncLock
    End Function

    Friend Sub ReleaseInstance(ByVal provider As ImageFilesRenderer)
        ' Called from ImageFilesRenderer.ReleaseInstance while that method holds _FactoryLock.
        _Factory.Push(provider)
    End Sub



    Public Function SupportedTypes() As FileType() Implements IPreviewRendererFactory.SupportedTypes
        ' The list is built on the first call, and the same array is returned afterwards.
        If Not _SupportedTypes_Initialized_ Then
            _SupportedTypes = New FileType() {FileType.BMP, FileType.JPEG, FileType.TIFF, FileType.GIF, FileType.PNG, FileType.PSD, FileType.JPG, FileType.PCX, FileType.PDF, FileType.PDFX}
            _SupportedTypes_Initialized_ = True
        End If
        Return _SupportedTypes
    End Function
End Class
