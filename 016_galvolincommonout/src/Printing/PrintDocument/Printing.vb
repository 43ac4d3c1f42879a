' Prints either a multi-frame image or a text file through the printing pipeline, exposing page
' count and per-page size in points through IDocumentInfo. ImagePrintDocument selects one image
' frame per page, scales it to fit the printable area, and may swap the source for a converted
' temporary file for the length of a print job. TextPrintDocument has a FileConversion render each
' requested text page into a metafile, keeping only the current page in memory. Both classes
' re-raise the base print events through shadowing events, and only when the argument was not
' cancelled.
Imports System.Drawing.Printing
Imports System.Drawing


Namespace Printing.PrintDocument


    ''' <summary>
    ''' Prints the frames of one image as pages, caching each page's size in points and remembering
    ''' which frame is currently selected.
    ''' </summary>
    Public Class ImagePrintDocument
        Inherits PrintDocument
        Implements IDocumentInfo

        ''' <summary>
        ''' Each overridden On* method calls the base first and raises these shadowing events only
        ''' if e.Cancel is still False afterwards.
        ''' </summary>
        Public Shadows Event PrintPage As PrintPageEventHandler
        Public Shadows Event BeginPrint As PrintEventHandler
        Public Shadows Event EndPrint As PrintEventHandler
        Public Shadows Event QueryPageSettings As QueryPageSettingsEventHandler

        ''' <summary>
        ''' The image being printed; it is disposed here only when _MyImage marks it as loaded by
        ''' this class.
        ''' </summary>
        Private m_Image As Image = Nothing
        Private _MyImage As Boolean = False
        ''' <summary>
        ''' -1 means the count is not known yet; CountPages recomputes it on the next call.
        ''' </summary>
        Private m_iPagesCount As Int32 = 0
        '
        ' benötigt für print processing
        '
        Private _ImageFile As String
        ''' <summary>
        ''' True only when OnBeginPrint created a converted temporary file, which OnEndPrint then
        ''' deletes.
        ''' </summary>
        Private _ImageFileIsTemp As Boolean = False


        ''' <summary>
        ''' Array enthält die Größe in Points der Seiten 0-basierend 
        ''' </summary>
        ''' <remarks></remarks>
        Protected Friend _PageSizeArray As SizeF()
        ''' <summary>
        ''' Frame index currently selected in m_Image; -1 forces GetPageImage to reselect the frame.
        ''' </summary>
        Private _GetImagePageLastPage As Integer = -1
        Private _Size As SizeF

        Public Property Image() As Image
            Get
                Image = m_Image
            End Get
            Set(ByVal value As Image)

                ' Releases the previous image only if this class loaded it; an image supplied by
                ' the caller is never disposed here.
                DisposeImage()
                _GetImagePageLastPage = -1
                m_Image = value
                m_iPagesCount = -1
                PrinterSettings.FromPage = 0

                If m_Image Is Nothing Then
                    PrinterSettings.ToPage = 0
                Else
                    ' ToPage is zero-based, so an image with 3 frames gives pages 0 to 2.
                    PrinterSettings.ToPage = CountPages() - 1  ' 20.08.2009
                End If
            End Set
        End Property


        Public Overridable Function CountPages() As Integer Implements IDocumentInfo.CountPages
            ' And evaluates both operands, but neither operand dereferences m_Image, so a Nothing
            ' image leaves the count at its current value.
            If m_iPagesCount = -1 And Not m_Image Is Nothing Then
                Dim Dim1 As New Imaging.FrameDimension(m_Image.FrameDimensionsList(0))
                m_iPagesCount = Image.GetFrameCount(Dim1)
                '
                ReDim _PageSizeArray(m_iPagesCount - 1)
                For i As Integer = 0 To m_iPagesCount - 1
                    ' (-1, -1) marks a page size as not yet measured; _GetPageSizeInPoints fills
                    ' it in on first request.
                    _PageSizeArray(i) = New SizeF(-1, -1)
                Next i
                '
            End If

            CountPages = m_iPagesCount
        End Function

        Public Sub New()

        End Sub

        Public Function GetPageSizeInPoints(ByVal page As Integer) As SizeF Implements IDocumentInfo.GetPageSizeInPoints
            Return _GetPageSizeInPoints(page)
        End Function

        Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
            If Not Me.IsDisposed Then
                MyBase.OnBeginPrint(e)
                '
                ' Text-Datei
                '
                ' hier prüfen, ob convertiert werden muss --> TiFF 
                '
                _ImageFile = ImageFileName
                ' When the runtime setting at index 288 contains "C", an existing source file is
                ' replaced by a converted temporary copy for this job, and it is flagged for
                ' deletion in OnEndPrint.
                If galvolin.common.ramain.RARuntime.Instance.RADat(288).Contains("C") Then
                    If Not String.IsNullOrEmpty(_ImageFile) Then
                        If IO.File.Exists(_ImageFile) Then
                            _ImageFile = FileConversion.GetConvertedTmpFile(_ImageFile)
                            _ImageFileIsTemp = True
                        End If
                    End If
                End If
                '
                If Not e.Cancel Then RaiseEvent BeginPrint(Me, e)
            Else
                ' A disposed document cancels the job before any file is touched or any event is
                ' raised.
                e.Cancel = True
            End If
        End Sub
        Protected Overrides Sub OnPrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            If Not e.Cancel Then RaiseEvent PrintPage(Me, e)

        End Sub
        ''' <summary>
        ''' Selects and returns the frame for the given page, keeping it as the active frame of the
        ''' shared m_Image. The work is skipped when the page is already selected. Errors are
        ''' reported and then rethrown to the caller.
        ''' </summary>
        Protected Friend Overridable Function GetPageImage(ByVal page As Integer) As Image
            Try
                'REMARK: PDF wird im Image-Modus als 1-seitige Bitmap ausgegeben. 
                Dim RetVal As Image
                If _GetImagePageLastPage <> page Then
                    '
                    Dim Dim1 As New Imaging.FrameDimension(m_Image.FrameDimensionsList(0))
                    '
                    If galvolin.common.ramain.RARuntime.Instance.RADat(288).Contains("C") Then
                        If Not String.IsNullOrEmpty(_ImageFile) Then
                            If IO.File.Exists(_ImageFile) Then
                                ' The image loaded from the file replaces the current one and
                                ' becomes owned, so DisposeImage and Dispose release it later.
                                DisposeImage()
                                Dim im As Bitmap = Image.FromFile(_ImageFile)
                                im.MakeTransparent()
                                m_Image = im
                                _MyImage = True
                            End If
                        End If
                    End If
                    '
                    m_Image.SelectActiveFrame(Dim1, page)
                    _GetImagePageLastPage = page
                End If
                '
                RetVal = m_Image
                '
                Return RetVal
                '
            Catch ex As Exception
                ' Shows the error first and then rethrows, so the caller still sees the exception.
                Helper.ErrorMessage(ex, True)
                Throw
            End Try
        End Function

        Protected Overrides Sub OnQueryPageSettings(ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs)
            ' Loads the frame for CurrentPage before the base handler and subscribers see the page
            ' settings.
            GetPageImage(CurrentPage) ' setzt CurrentPage bereits auf die nächste Seite
            MyBase.OnQueryPageSettings(e)
            If Not e.Cancel Then RaiseEvent QueryPageSettings(Me, e)

        End Sub

        Protected Overrides Sub OnEndPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
            MyBase.OnEndPrint(e)
            '
            If _ImageFileIsTemp Then
                If Not String.IsNullOrEmpty(_ImageFile) Then
                    ' Clears the path and the flag so that the next print job converts again from
                    ' ImageFileName.
                    General.FileSystem.KillFile(_ImageFile, False)
                    _ImageFile = Nothing
                    _ImageFileIsTemp = False
                End If
            End If
            '
            If Not e.Cancel Then RaiseEvent EndPrint(Me, e)
        End Sub
        ''' <summary>
        ''' Draws the page frame centred and aspect-correct inside SizeInPixels. Example: a frame of
        ''' 2000x1000 px at 200 dpi on both axes gives a ratio of 2. In an area of 800x1000, 1000*2
        ''' &gt; 800, so the height becomes 400 and Origin.Y becomes (1000-400)/2 = 300. The method
        ''' returns False only when an exception was caught and reported.
        ''' </summary>
        Protected Friend Overrides Function _PrintPage(ByVal page As Integer, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal SizeInPixels As System.Drawing.Size) As Boolean
            Dim Units As GraphicsUnit
            Units = e.Graphics.PageUnit
            Try
                Dim Image As Image = GetPageImage(page)
                Dim Bounds As RectangleF = Image.GetBounds(GraphicsUnit.Pixel)
                Dim Origin As Point = Nothing
                '
                ' Achtung! Wird das Bild aus irgendwelchen Gründen nicht innerhalb der Ränder (DrawRectangle) 
                ' gedruckt dann wird unter W2K zwar kein Fehler geworfen, sondern lediglich ArgumentExceptionen.
                ' unter NT wird aber beim Drucken von Bildern (z.B. größer Seitengröße)
                ' ein GPF in der Grafikkarte verursacht.		
                ' damit wird ein Bild immer auf die gesamte Seite gedruckt.
                ' ---> deshalb anscheinend kein Raum für Verbesserungen.

                Dim Scale As New Size(SizeInPixels.Width, SizeInPixels.Height)

                ' A frame with zero size or zero resolution draws nothing, but the method still
                ' returns True.
                If Bounds.Height > 0 And Bounds.Width > 0 And Image.HorizontalResolution > 0 Then

                    ' Uses the physical aspect ratio, so unequal DPI is taken into account. For
                    ' example, 1000x1000 px at 100 horizontal and 200 vertical dpi gives a ratio
                    ' of 2.
                    Dim ASpectRatio As Single = (Bounds.Width / Bounds.Height) * Image.VerticalResolution / Image.HorizontalResolution

                    If SizeInPixels.Height * ASpectRatio > SizeInPixels.Width Then
                        Origin.Y = (SizeInPixels.Height - SizeInPixels.Width / ASpectRatio) / 2
                        Scale.Height = SizeInPixels.Width / ASpectRatio
                    Else
                        Origin.X = (SizeInPixels.Width - SizeInPixels.Height * ASpectRatio) / 2
                        Scale.Width = SizeInPixels.Height * ASpectRatio
                    End If


                    Dim oldScale As Single = e.Graphics.PageScale
                    Try
                        ' The destination rectangle is computed without any page scale, so the
                        ' scale is set to 1 and then restored in Finally, even if drawing throws.
                        e.Graphics.PageScale = 1.0

                        e.Graphics.DrawImage(Image, _
                                                New Rectangle(Origin, Scale), _
                                        Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height, _
                                        GraphicsUnit.Pixel)
                    Finally
                        e.Graphics.PageScale = oldScale
                    End Try
                End If
                Return True
            Catch ex As Exception
                Helper.ErrorMessage(ex, True)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Precondition: CountPages must already have sized _PageSizeArray to cover the page. The
        ''' size is measured once from the frame's pixels and DPI, then cached. Example: 1700 px at
        ''' 200 dpi is 8.5 in, which is 612 pt.
        ''' </summary>
        Protected Friend Overrides Function _GetPageSizeInPoints(ByVal page As Integer) As SizeF
            Dim Retval As SizeF = _PageSizeArray(page)
            If Retval.Width < 0 Then
                Dim Image As Image = GetPageImage(page)
                Retval = New SizeF(Image.Size.Width / Image.HorizontalResolution * 72, Image.Size.Height / Image.VerticalResolution * 72)
                _PageSizeArray(page) = Retval
            End If
            Return Retval
        End Function
        Protected Friend Overrides Sub Rotate90CCW(ByVal Graphics As System.Drawing.Graphics)
            ' Rotates with the page scale set to 1 and restores the caller's scale afterwards,
            ' even on error.
            Dim oldScale As Single = Graphics.PageScale
            Try
                Graphics.PageScale = 1.0
                Graphics.RotateTransform(-90)
            Finally
                Graphics.PageScale = oldScale
            End Try
        End Sub
        Protected Friend Overrides Sub Rotate90CW(ByVal Graphics As System.Drawing.Graphics)
            Dim oldScale As Single = Graphics.PageScale
            Try
                Graphics.PageScale = 1.0
                Graphics.RotateTransform(90)
            Finally
                Graphics.PageScale = oldScale
            End Try
        End Sub
        Protected Friend Overrides Sub ResetTransform(ByVal Graphics As System.Drawing.Graphics)
            Graphics.ResetTransform()
        End Sub
        Protected Friend Overrides Sub SetOrigin(ByVal Graphics As System.Drawing.Graphics, ByVal OldOrigin As System.Drawing.Point, ByVal NewOriginOffset As System.Drawing.Point)
            ' Adds to the existing transform rather than replacing it, so callers usually call
            ' ResetTransform first.
            Graphics.TranslateTransform(OldOrigin.X + NewOriginOffset.X, OldOrigin.Y + NewOriginOffset.Y)
        End Sub
        Protected Friend Overrides Sub Zoom(ByVal Graphics As System.Drawing.Graphics, ByVal value As Single)
            Graphics.ScaleTransform(value, value)
        End Sub
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Releases the base resources first, then only the image this class loaded itself.
            MyBase.Dispose(disposing)
            DisposeImage()
        End Sub
        Private Sub DisposeImage()
            If _MyImage AndAlso Not m_Image Is Nothing Then
                m_Image.Dispose()
                m_Image = Nothing
                _MyImage = False
            End If
        End Sub

        Private _ImageFileName As String
        ''' <summary>
        ''' Wenn nicht Null, dann wird das Image von dieser Datei geladen. Ansonsten direkte Image-Property verwenden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property ImageFileName() As String
            Get
                Return _ImageFileName
            End Get
            Set(ByVal value As String)
                ' Invalidates the selected frame so that the next GetPageImage reselects it, which
                ' can also reload the image.
                _GetImagePageLastPage = -1
                _ImageFileName = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Prints a text file page by page by having FileConversion render each requested page into a
    ''' single metafile.
    ''' </summary>
    Public Class TextPrintDocument
        Inherits System.Drawing.Printing.PrintDocument
        Implements IDocumentInfo
        Public Shadows Event PrintPage As PrintPageEventHandler
        Public Shadows Event BeginPrint As PrintEventHandler
        Public Shadows Event EndPrint As PrintEventHandler
        Public Shadows Event QueryPageSettings As QueryPageSettingsEventHandler
        Private m_FileName As String
        ''' <summary>
        ''' Zero-based index of the page being printed; OnQueryPageSettings advances it before each
        ''' page.
        ''' </summary>
        Private m_PageIndex As Integer
        ''' <summary>
        ''' -1 means the page count has not been computed yet.
        ''' </summary>
        Private _CountPages As Integer = -1
        '
        ' direct text print vars
        '
        Private _FileConversion As FileConversion
        Private _PageSizes As SizeF() = Nothing
        ''' <summary>
        ''' Metafile of the page most recently converted; it is replaced and disposed on every
        ''' GetMetafiles call.
        ''' </summary>
        Private _MetafilePage As Imaging.Metafile

        Public Sub New()
            MyBase.new()
        End Sub

        Public Property FileName() As String
            Get
                Return m_FileName
            End Get
            Set(ByVal Value As String)
                Dim PageCount As Integer
                m_FileName = Value
                ' Resets the cached count, so the CountPages call below converts the new file
                ' again.
                _CountPages = -1
                PrinterSettings.FromPage = 0
                If Not _PageSizes Is Nothing Then
                    For i As Integer = 0 To _PageSizes.Length - 1
                        _PageSizes(i) = Nothing
                    Next i
                End If
                PageCount = CountPages()
                ' When no pages are counted, ToPage and the size cache keep their previous state.
                If PageCount > 0 Then
                    PrinterSettings.ToPage = PageCount - 1
                    ' Resizes the cache to one entry per page, each set to (-1, -1) meaning not
                    ' yet measured.
                    ReDim _PageSizes(_CountPages - 1)
                    For i As Integer = 0 To _PageSizes.Length - 1
                        _PageSizes(i) = New SizeF(-1, -1)
                    Next i
                End If
            End Set
        End Property
        ''' <summary>
        ''' Converts the pages frompage to topage into metafiles through a FileConversion created
        ''' once and then reused. Only the first returned frame is kept, as _MetafilePage. The count
        ''' written by ConvertTextTo is returned, and CountPages uses it as the page count.
        ''' </summary>
        Private Function GetMetafiles(ByVal frompage As Integer, ByVal topage As Integer) As Integer
            Try

                Dim sTemp As String
                sTemp = General.FileSystem.GetTempFile(".emf", "GM")
                mMain.clsDebug.Trace("TextPrintDocument", "GetMetafiles: Tempfile=" & sTemp)

                Dim iTemp As Integer = 0
                Dim frames As List(Of Imaging.Metafile) = Nothing
                If _FileConversion Is Nothing Then
                    _FileConversion = New FileConversion
                End If
                _FileConversion.ConvertTextTo(m_FileName, sTemp, StreamType.MetaFiles, frompage, topage, iTemp, frames)
                '
                If Not _MetafilePage Is Nothing Then
                    ' Disposes the previous page's metafile before replacing it, so only one page
                    ' is held at a time.
                    _MetafilePage.Dispose()
                    _MetafilePage = Nothing
                End If
                If Not frames Is Nothing Then
                    _MetafilePage = frames(0)
                End If
                '
                GetMetafiles = iTemp
                '
            Catch ex As Exception
                Throw
            End Try
        End Function
        Public Function CountPages() As Integer Implements IDocumentInfo.CountPages
            If _CountPages < 0 Then
                ' Converting page 0 gives the count and also leaves page 0 loaded as the current
                ' metafile.
                _CountPages = GetMetafiles(0, 0)
            End If
            Return _CountPages
        End Function

        Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
            If Not disposedValue Then
                CountPages()
                ' Starts one page before FromPage because OnQueryPageSettings increments the index
                ' before each page. Example: FromPage 2 gives index 1, and the first query loads
                ' page 2.
                m_PageIndex = PrinterSettings.FromPage - 1

                If Not e.Cancel Then RaiseEvent BeginPrint(Me, e)
            Else
                e.Cancel = True
            End If
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            Dim sCurLine As String = String.Empty    'hold 1 Line from Stream

            If m_PageIndex < CountPages() Then
                '
                ' Drucken
                ' ==================================================================================
                '
                Try
                    ' Stretches the current metafile over the full page bounds; any drawing error
                    ' is reported and then rethrown.
                    e.Graphics.DrawImage(_MetafilePage, e.PageSettings.Bounds)
                Catch ex As Exception
                    Helper.ErrorMessage(ex, True)
                    Throw
                End Try
                '

                MyBase.OnPrintPage(e)
                ' Printing continues while the index is below ToPage. With FromPage 0 and ToPage
                ' 2, pages 0, 1 and 2 print and then printing stops.
                e.HasMorePages = HasMorePages()
                If Not e.Cancel Then RaiseEvent PrintPage(Me, e)
            Else
                ' An index past the page count cancels the job instead of printing.
                e.Cancel = True
            End If
        End Sub
        ''' <summary>
        ''' Compares against ToPage, not the page count, so the user's page range limits the output.
        ''' </summary>
        Private Function HasMorePages() As Boolean
            Return m_PageIndex < PrinterSettings.ToPage
        End Function
        Protected Overrides Sub OnEndPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
            MyBase.OnEndPrint(e)
            If Not e.Cancel Then RaiseEvent EndPrint(Me, e)
        End Sub
        Protected Overrides Sub OnQueryPageSettings(ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs)
            MyBase.OnQueryPageSettings(e)
            ' Runs before each OnPrintPage: advances to the next page and converts only that
            ' single page.
            m_PageIndex += 1
            If m_PageIndex < CountPages() Then
                If m_PageIndex >= 0 Then GetMetafiles(m_PageIndex, m_PageIndex)
            Else
                e.Cancel = True
            End If
            If _MetafilePage Is Nothing Then
                ' Without a rendered metafile there is nothing to print, so the job is cancelled.
                e.Cancel = True
            Else
                ' Chooses landscape orientation whenever the page metafile is wider than it is
                ' tall.
                e.PageSettings.Landscape = (_MetafilePage.Size.Width > _MetafilePage.Size.Height)
            End If
            If Not e.Cancel Then RaiseEvent QueryPageSettings(Me, e)
        End Sub

        Public Function GetPageSizeInPoints(ByVal page As Integer) As System.Drawing.SizeF Implements IDocumentInfo.GetPageSizeInPoints
            Dim RetVal As SizeF
            Dim Calc As Boolean = False
            ' A missing cache or an index outside it is treated the same as an unmeasured entry,
            ' so the size is computed.
            Try

                RetVal = _PageSizes(page)
                If RetVal.Width < 0 Then
                    Calc = True
                End If
            Catch ex As Exception
                Calc = True
            End Try
            If Calc Then

                ' Converts the page only if it is not the one being printed; this replaces the
                ' current metafile.
                If Me.m_PageIndex <> page Then
                    GetMetafiles(page, page)
                End If
                ' Width times 0.72 divided by the resolution; for example, 2100 at 96 gives 15.75.
                RetVal = New SizeF(_MetafilePage.Width * 0.72 / _MetafilePage.HorizontalResolution, _MetafilePage.Height * 0.72 / _MetafilePage.VerticalResolution)
                _PageSizes(page) = RetVal
            End If
            Return RetVal
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean = False

        ''' <summary>
        ''' Releases the converter and the current metafile only when disposing. It always sets
        ''' disposedValue, so OnBeginPrint cancels any later print job.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If Not Me._FileConversion Is Nothing Then
                        Me._FileConversion.Dispose()
                        Me._FileConversion = Nothing
                    End If
                    If Not Me._MetafilePage Is Nothing Then
                        Me._MetafilePage.Dispose()
                        Me._MetafilePage = Nothing
                    End If
                    MyBase.Dispose(disposing)
                End If
            End If
            Me.disposedValue = True
        End Sub

#End Region

    End Class

End Namespace
