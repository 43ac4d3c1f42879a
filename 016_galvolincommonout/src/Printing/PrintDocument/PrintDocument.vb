' Lays one, two or four source pages onto each printed sheet and leaves page drawing and
' coordinate transforms to derived classes through the abstract members. OnBeginPrint sets
' CurrentPage to FromPage. Before each sheet, OnQueryPageSettings picks its orientation.
' OnPrintPage then converts the sheet size to pixels, places each page in its slot with reset,
' translate, rotate and zoom calls, calls _PrintPage and advances CurrentPage. The shadowed events
' are raised by these overrides only when the step was not cancelled, and a Disposed handler sets
' the flag that makes a later print job cancel itself.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Threading
Imports galvolin.common.out.Exceptions
Imports galvolin.common.out.FileConversion.Images
Imports galvolin.common.out.FileConversion.Pdf
imports galvolin.common.interfaces.out.FileConversion
Imports galvolin.common.interfaces.out.FileConversion.Images
Imports galvolin.common.out.RenderingMode
Imports galvolin.common.contracts

Imports Helper = galvolin.common.out.Printing.Helper



Namespace Printing.PrintDocument
Public MustInherit Class PrintDocument
    Inherits System.Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Converts points (1/72 inch) to device pixels along X, including the page scale; for example
    ''' 72 points at 600 DPI and PageScale 1 give 600 pixels.
    ''' </summary>
    Friend Function PointsToPixelsX(g As Graphics, points As Double) As Integer
        Return CInt(points / 72 * g.DpiX * g.PageScale)
    End Function

    Friend Function PointsToPixelsY(g As Graphics, points As Double) As Integer
        Return CInt(points / 72 * g.DpiY * g.PageScale)
    End Function

    ''' <summary>
    ''' OnPrintPage calls these in order for each page: ResetTransform, SetOrigin, optionally a
    ''' rotation, Zoom, then _PrintPage; _PrintPage returning False ends the sheet and cancels the
    ''' job.
    ''' </summary>
    Protected Friend MustOverride Sub Zoom(Graphics As Graphics, value As Single)
    Protected Friend MustOverride Sub Rotate90CW(Graphics As Graphics)
    Protected Friend MustOverride Sub Rotate90CCW(Graphics As Graphics)
    Protected Friend MustOverride Sub SetOrigin(Graphics As Graphics, OldOrigin As Point, NewOriginOffset As Point)
    Protected Friend MustOverride Function _GetPageSizeInPoints(page As Integer) As SizeF
    Protected Friend MustOverride Function _PrintPage(page As Integer, e As PrintPageEventArgs, SizeInPixels As Size) As Boolean
    Protected Friend MustOverride Sub ResetTransform(Graphics As Graphics)

    ''' <summary>
    ''' Selects whether OnPrintPage sizes the sheet from the printer's printable area or, with
    ''' PrintingBounds.PageBounds, from the full page bounds.
    ''' </summary>
    Dim _PrintingBounds As PrintingBounds
    Property PrintingBounds As PrintingBounds
        Get
            Return _PrintingBounds
        End Get
        Set(value As PrintingBounds)
            _PrintingBounds = value
        End Set
    End Property

    ''' <summary>
    ''' Pages per sheet; OnPrintPage also uses its numeric value as the number of pages on a sheet
    ''' and as the step for CurrentPage.
    ''' </summary>
    Private m_PagesPerPage As PagesPerPage = PagesPerPage.PageCount1
    Public Property PagesPerPage() As PagesPerPage
        Get
            Return m_PagesPerPage
        End Get
        Set(ByVal value As PagesPerPage)
            m_PagesPerPage = value
        End Set
    End Property


    ''' <summary>
    ''' These shadow the base events, so listeners are called only from the overrides below and only
    ''' after their cancellation checks.
    ''' </summary>
    Public Shadows Event PrintPage As PrintPageEventHandler
    Public Shadows Event BeginPrint As PrintEventHandler
    Public Shadows Event EndPrint As PrintEventHandler
    Public Shadows Event QueryPageSettings As QueryPageSettingsEventHandler

    ''' <summary>
    ''' Zero-based index of the first page on the next sheet; it is set from FromPage when printing
    ''' starts and advanced by the pages-per-sheet value after each sheet.
    ''' </summary>
    Private m_CurrentPage As Integer = 0
    Protected Friend Property CurrentPage() As Integer
        Get
            Return m_CurrentPage
        End Get
        Set(ByVal value As Integer)
            m_CurrentPage = value
        End Set
    End Property

    ''' <summary>
    ''' Swaps Width and Height of SizeToChange when its orientation differs from that of
    ''' SizeToCompareWith; equal width and height count as portrait.
    ''' </summary>
    Friend Shared Sub SetLandscape(SizeToChange As SizeF, SizeToCompareWith As SizeF)
        If IsPageLandscape(SizeToChange) Then
            If Not IsPageLandscape(SizeToCompareWith) Then
                Dim heigth As Single = SizeToChange.Width
                SizeToChange.Width = SizeToChange.Height
                SizeToChange.Height = heigth
            End If
        Else
            If IsPageLandscape(SizeToCompareWith) Then
                Dim width As Single = SizeToChange.Width
                SizeToChange.Width = SizeToChange.Height
                SizeToChange.Height = width
            End If
        End If

    End Sub

    ''' <summary>
    ''' Restarts page numbering at FromPage for each print job; a disposed document cancels the job
    ''' and BeginPrint is not raised.
    ''' </summary>
    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)

        If Not IsDisposed Then
            CurrentPage = PrinterSettings.FromPage
            e.Cancel = False
        Else
            e.Cancel = True
        End If

        If Not e.Cancel Then
            RaiseEvent BeginPrint(Me, e)
        End If

    End Sub
    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)

        ' PageUnit auf Pixel einstellen
        Dim oldPageUnit As GraphicsUnit = e.Graphics.PageUnit
        ' Working in pixels lets the slot sizes and origins below be computed in device pixels;
        ' the original unit is restored at the end.
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        Dim bPrintPage = False

        Dim oPageBounds As Rectangle

        Dim oPrintableArea As RectangleF

        ' PrintableArea and PageBounds are in hundredths of an inch, so multiplying by 0.72 gives
        ' points; for example 850 becomes 612 points, which PointsToPixelsX turns into 5100 pixels
        ' at 600 DPI.
        Dim dInchesInPoints As Double = 0.72 'Faktor um Angaben in Zoll in Punkt umzurechnen

        'Die bedruckbare Fläche ist kein Rechteck. Wir begrenzen auf die Fläche, die von allen Druckern gedruckt werden kann.

        oPrintableArea = e.PageSettings.PrintableArea

        If clsDebug.RADebugFlag(XPtraceSysDebug.DebugNiveau8) Then clsDebug.Monitor("PrintDocument", "OnPrintPage")

        'Wir gehen davon aus, dass die untere linke Ecke der Printable Area (0/0) ist.
        'Die PageBounds setzen also auf die Größe der printable Area
        If _PrintingBounds = PrintingBounds.PageBounds Then
            oPrintableArea = e.PageBounds
            SetLandscape(oPrintableArea.Size, e.PageSettings.PrintableArea.Size)
        End If

        'PageBounds (Maße in Punkt!) nach Pixeln umrechnen und Hochformat voraussetzen. Sonst funktioniert MeasureString so irgendwie nicht.
        If e.PageSettings.Landscape Then
            ' The pixel rectangle always starts at (0,0); these branches only order its sides, so
            ' a landscape sheet gets the longer side as width and a portrait sheet gets it as
            ' height.
            oPageBounds = New Rectangle(0, 0, PointsToPixelsX(e.Graphics, oPrintableArea.Height * dInchesInPoints), PointsToPixelsX(e.Graphics, oPrintableArea.Width * dInchesInPoints))
            If Not IsPageLandscape(oPageBounds.Size) Then
                oPageBounds = New Rectangle(0, 0, PointsToPixelsX(e.Graphics, oPrintableArea.Width * dInchesInPoints), PointsToPixelsX(e.Graphics, oPrintableArea.Height * dInchesInPoints))
            End If
        Else
            oPageBounds = New Rectangle(0, 0, PointsToPixelsX(e.Graphics, oPrintableArea.Width * dInchesInPoints), PointsToPixelsX(e.Graphics, oPrintableArea.Height * dInchesInPoints))
            If IsPageLandscape(oPageBounds.Size) Then
                oPageBounds = New Rectangle(0, 0, PointsToPixelsX(e.Graphics, oPrintableArea.Height * dInchesInPoints), PointsToPixelsX(e.Graphics, oPrintableArea.Width * dInchesInPoints))
            End If
        End If

        Dim oPageSize As New Size(oPageBounds.Size.Width, oPageBounds.Size.Height)

        ' Slot size for one source page: with two per sheet the long side is split (side by side
        ' in landscape, stacked in portrait), and with four both sides are halved; for example
        ' 5100 x 6600 pixels in portrait gives 5100 x 3300 for two and 2550 x 3300 for four.
        Select Case m_PagesPerPage
            Case PagesPerPage.PageCount2
                If e.PageSettings.Landscape Then
                    oPageSize = New Size(oPageSize.Width \ 2, oPageSize.Height)
                Else
                    oPageSize = New Size(oPageSize.Width, oPageSize.Height \ 2)
                End If
            Case PagesPerPage.PageCount4
                oPageSize = New Size(oPageSize.Width \ 2, oPageSize.Height \ 2)
        End Select


        ' Last page on this sheet, clipped to ToPage; with a pages-per-sheet value of 2, FromPage
        ' 0 and ToPage 4, the sheets take pages 0-1, 2-3 and 4.
        Dim LastPageNumber As Integer = Math.Min(CurrentPage + m_PagesPerPage - 1, e.PageSettings.PrinterSettings.ToPage)

        Dim currentPageNumberNumber As Integer = 0 'Zähler
        ' Top-left corner of the current slot; it is moved after each page.
        Dim dest As New Point(oPageBounds.X, oPageBounds.Y)



        If clsDebug.RADebugFlag Then clsDebug.Monitor("Seiten: " & CurrentPage.ToString & " bis " & LastPageNumber.ToString, "Zoom = " & m_PagesPerPage.ToString)

        Dim i As Integer
        For i = CurrentPage To LastPageNumber

            Try
                If clsDebug.RADebugFlag Then clsDebug.Monitor("X:" & dest.X.ToString & " / Y:" & dest.Y.ToString)

                'Reset Transformation
                ResetTransform(e.Graphics)

                Dim sizeOfCurrentPage = _GetPageSizeInPoints(i)
                Dim nPageSize = New Size(oPageBounds.Width, oPageBounds.Height)
                ' Paper height over width, inverted when above 1 so the factor never enlarges; A4
                ' paper (827 x 1169 hundredths of an inch) gives about 0.707, which is the zoom
                ' for two per sheet, and its square, about 0.5, is the zoom for four.
                Dim zoomFactor As Double = e.PageSettings.PaperSize.Height / e.PageSettings.PaperSize.Width
                'Als factor sollte der kleinere paper/page sein --> Immer "nach unten skalieren" damit immer alles gedruckt wird.
                If zoomFactor > 1 Then
                    zoomFactor = 1 / zoomFactor
                End If

                ' When page and sheet orientation differ, the target size handed to _PrintPage is
                ' turned, and each side is converted by the DPI ratio so that unequal X and Y
                ' resolutions keep the physical size.
                If IsPageLandscape(sizeOfCurrentPage) <> IsPageLandscape(nPageSize) Then
                    Dim d As Integer = CInt(nPageSize.Width / e.Graphics.DpiX * e.Graphics.DpiY)
                    nPageSize.Width = CInt(nPageSize.Height / e.Graphics.DpiY * e.Graphics.DpiX)
                    nPageSize.Height = d
                End If

                ' The slot orientation decides how the page is placed: a portrait page in a
                ' landscape slot is turned counterclockwise after the origin is shifted by the
                ' slot width, and a landscape page in a portrait slot is turned clockwise after a
                ' shift by the slot height.
                If IsPageLandscape(oPageSize) Then

                    If IsPageLandscape(sizeOfCurrentPage) Then
                        'Page SizeIn Quer
                        'Target "quer"
                        If clsDebug.RADebugFlag Then clsDebug.Monitor("Quer / Quer")

                        SetOrigin(e.Graphics, dest, Point.Empty)
                    Else
                        'Page SizeIn Hoch
                        'Target "quer"
                        If clsDebug.RADebugFlag Then clsDebug.Monitor("Quer / Hoch", "Rotate90CCW")
                        ' With two per sheet, the first page moves the slot down by one slot
                        ' height and the second page returns it to the top edge.
                        If m_PagesPerPage = PagesPerPage.PageCount2 Then
                            If currentPageNumberNumber = 0 Then
                                dest.Y += oPageSize.Height
                            Else
                                dest.Y = oPageBounds.Y
                            End If
                            If clsDebug.RADebugFlag Then clsDebug.Monitor("Zoom 2", "Y korrigiert: " & dest.Y.ToString)
                        End If

                        SetOrigin(e.Graphics, dest, New Point(oPageSize.Width, 0))
                        Rotate90CCW(e.Graphics)

                    End If

                Else
                    If IsPageLandscape(sizeOfCurrentPage) Then
                        'Page SizeIn Quer "quer"
                        'Target Hoch
                        If clsDebug.RADebugFlag Then clsDebug.Monitor("Hoch / Quer", "Rotate90CW")
                        SetOrigin(e.Graphics, dest, New Point(0, oPageSize.Height))
                        Rotate90CW(e.Graphics)
                    Else
                        'Page SizeIn Hoch
                        'Target Hoch
                        If clsDebug.RADebugFlag Then clsDebug.Monitor("Hoch / Hoch")
                        SetOrigin(e.Graphics, dest, Point.Empty)
                    End If
                End If

                Select Case m_PagesPerPage
                    Case PagesPerPage.PageCount2
                        Zoom(e.Graphics, CSng(zoomFactor))
                    Case PagesPerPage.PageCount4
                        Zoom(e.Graphics, CSng(zoomFactor * zoomFactor))
                    Case Else
                        Zoom(e.Graphics, 1)
                End Select

                bPrintPage = _PrintPage(i, e, nPageSize)

                ' Moves dest to the next slot. With two per sheet it moves right in landscape or
                ' down in portrait. With four it moves right, except after the second page, where
                ' it wraps to the next row, giving slots at (0,0), (w,0), (0,h) and (w,h).
                Select Case m_PagesPerPage
                    Case PagesPerPage.PageCount2
                        If e.PageSettings.Landscape Then
                            dest.X = dest.X + oPageSize.Width
                        Else
                            dest.Y = dest.Y + oPageSize.Height
                        End If
                    Case PagesPerPage.PageCount4
                        If currentPageNumberNumber = 1 Then
                            dest.X = oPageBounds.X
                            dest.Y = dest.Y + oPageSize.Height
                        Else
                            dest.X = dest.X + oPageSize.Width
                        End If
                End Select

                If bPrintPage = False Then Exit For
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                If clsDebug.RADebugFlag(XPtraceSysDebug.DebugNiveau4) Then clsDebug.Monitor("PrintDocument", "OnPrintPage", ex.Message)
                bPrintPage = False
                Exit For
            End Try
            currentPageNumberNumber = (currentPageNumberNumber + 1)
        Next

        ' Skips the whole sheet's page range even when the loop stopped early.
        CurrentPage += m_PagesPerPage

        'Reset Transformation
        ResetTransform(e.Graphics)

        'PageUnit wieder zurücksetzen
        e.Graphics.PageUnit = oldPageUnit

        ' More sheets follow only if the last page drew and pages remain up to ToPage; a failed or
        ' refused page cancels printing, and PrintPage listeners are then not called.
        e.HasMorePages = bPrintPage And (CurrentPage <= e.PageSettings.PrinterSettings.ToPage)
        e.Cancel = Not bPrintPage

        If Not e.Cancel Then
            RaiseEvent PrintPage(Me, e)
        End If

        If clsDebug.RADebugFlag(XPtraceSysDebug.DebugNiveau16) Then clsDebug.Monitor("PrintDocument", "OnPrintPage")

    End Sub

    ''' <summary>
    ''' Sets each sheet's orientation from the page about to print: with one page per sheet it
    ''' follows that page's size, and with several it is always portrait because OnPrintPage lays
    ''' out the slots itself.
    ''' </summary>
    Protected Overrides Sub OnQueryPageSettings(ByVal e As QueryPageSettingsEventArgs)

        ' Wenn mehrere Seiten auf einer gedruckt dann braucht man kein landscape oder portrait zu ändern
        If m_PagesPerPage = PagesPerPage.PageCount1 Then
            e.PageSettings.Landscape = (Me.IsPageLandscape(Me.CurrentPage))
        Else
            e.PageSettings.Landscape = False
        End If

        If e.Cancel Then Return

        RaiseEvent QueryPageSettings(Me, e)

    End Sub

    ''' <summary>
    ''' Unlike the other overrides, this calls the base handler first and then raises the shadowed
    ''' EndPrint unless the job was cancelled.
    ''' </summary>
    Protected Overrides Sub OnEndPrint(ByVal e As PrintEventArgs)
        MyBase.OnEndPrint(e)

        If e.Cancel Then Return

        RaiseEvent EndPrint(Me, e)

    End Sub

    ''' <summary>
    ''' Reports whether a page is wider than tall; an error while getting its size is shown through
    ''' Helper.ErrorMessage and the page is treated as portrait, while thread aborts are rethrown.
    ''' </summary>
    Private Function IsPageLandscape(ByVal iPage As Integer) As Boolean
        Dim bPageLandscape As Boolean = False
        Try
            bPageLandscape = IsPageLandscape(_GetPageSizeInPoints(iPage))
        Catch ex As ThreadAbortException
            Throw
        Catch ex As Exception
            Helper.ErrorMessage(ex, True)
        End Try
        Return bPageLandscape
    End Function

    Friend Shared Function IsPageLandscape(size As Size) As Boolean
        Return size.Width > size.Height
    End Function

    Friend Shared Function IsPageLandscape(size As SizeF) As Boolean
        Return size.Width > size.Height
    End Function


    ''' <summary>
    ''' Set once by the Disposed handler, which then unhooks itself; OnBeginPrint reads it through
    ''' IsDisposed.
    ''' </summary>
    Private _disposed As Boolean
    Public Sub New()
        MyBase.New()
        AddHandler Disposed, AddressOf DisposedEvent
    End Sub
    Protected ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposed
        End Get
    End Property
    Private Sub DisposedEvent(sender As Object, e As EventArgs)
        _disposed = True
        RemoveHandler Disposed, AddressOf DisposedEvent
    End Sub
End Class
End Namespace
