' Draws a short text, optionally preceded by a small image, centered on a new fixed-size bitmap.
' The font-based createImageI sizes and clears the bitmap, measures the text, places prefix and
' text as one centered block, and returns the bitmap, or Nothing after reporting an error. The
' name-based overload builds a Font, delegates with antialiasing off, then disposes the font, so
' the caller owns only the returned image.
Imports System.Drawing
Imports System.Drawing.Text

Imports galvolin.common.ramain


Namespace Data
Friend Class CDKSHelper

#Region "create-Image"

    Public Shared Function createImageI(ByVal imgPrefix As Image, ByVal sTextToDraw As String, _
                                       ByVal clTextColor As Color, ByVal ckBkGrColor As Color, _
                                       ByVal xDim As Integer, ByVal yDim As Integer, _
                                       ByVal fnt As Font, ByVal bWithAA As Boolean) As Image

        Dim TheImage As Image = Nothing
        Dim gx As Graphics = Nothing
        Dim br As Brush = Nothing
        Dim imageBitmap As Image = Nothing

        Try
            Dim x As Single = 0.0F
            Dim y As Single = 0.0F

            ' Non-positive dimensions fall back to 16 pixels each, so passing 0 and 0 yields a
            ' 16x16 bitmap.
            Dim _xDim As Integer = 16
            Dim _yDim As Integer = 16

            If (xDim > 0) Then
                _xDim = xDim
            End If
            If (yDim > 0) Then
                _yDim = yDim
            End If

            imageBitmap = New Bitmap(_xDim, _yDim)

            gx = Graphics.FromImage(imageBitmap)
            gx.PageUnit = GraphicsUnit.Pixel

            gx.Clear(ckBkGrColor)           'Bildhintergrundfarbe festlegen

            br = New SolidBrush(clTextColor)

            Dim sizeMeasured As SizeF = gx.MeasureString(sTextToDraw, fnt)

            ' Vertical placement centers the measured text height and is combined with 0 through
            ' RAMaximum; a 16-pixel-high image with 12-pixel text gives y = 2.
            y = CSng(RARuntime.Instance.RAMaximum((_yDim - sizeMeasured.Height) / 2, 0))

            ' Prefix and text are centered as one block: width 40, an 8x8 prefix and 20-pixel text
            ' give x = (40 - 28) / 2 = 6, so the prefix is drawn at (6, 4) and the text starts at
            ' 14.
            If (imgPrefix Is Nothing) Then        'make sure the pixel-display sizes are always the same!
                x = CSng((_xDim - sizeMeasured.Width) / 2.0)
            Else
                x = CSng((_xDim - (imgPrefix.Width + sizeMeasured.Width)) / 2.0)
                Dim yImage As Single = CSng(RARuntime.Instance.RAMaximum((_yDim - imgPrefix.Height) / 2, 0))
                gx.DrawImage(imgPrefix, x, yImage, CSng(imgPrefix.Width), CSng(imgPrefix.Height))
                x += imgPrefix.Width
            End If

            If Not bWithAA Then
                gx.TextRenderingHint = Text.TextRenderingHint.SingleBitPerPixelGridFit
                ' Doubling plus one turns a contrast of 4 into 9.
                gx.TextContrast = (gx.TextContrast * 2) + 1       'https://msdn.microsoft.com/de-de/library/system.drawing.graphics.textcontrast(v=vs.110).aspx
            End If
            gx.DrawString(sTextToDraw, fnt, br, x, y)
            TheImage = imageBitmap
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        Finally
            ' Graphics and brush are released in every case; the bitmap is disposed only if an
            ' exception came before it was handed to TheImage.
            If (gx IsNot Nothing) Then
                gx.Dispose()
            End If

            If (br IsNot Nothing) Then
                br.Dispose()
            End If

            If ((TheImage Is Nothing) And (imageBitmap IsNot Nothing)) Then
                imageBitmap.Dispose()
            End If
        End Try


        createImageI = TheImage
    End Function


    Public Shared Function createImageI(ByVal imgPrefix As Image, ByVal sTextToDraw As String, _
                                       ByVal clTextColor As Color, ByVal ckBkGrColor As Color, _
                                       ByVal xDim As Integer, ByVal yDim As Integer, ByVal sFontname As String, _
                                       ByVal dFontSize As Single, ByVal iStyle As Integer) As Image

        Dim fnt As Font = Nothing
        Dim TheImage As Image = Nothing

        Dim _ffname As String = "MS Sans Serif"

        If Not String.IsNullOrEmpty(sFontname) Then
            _ffname = sFontname
        End If

        ' iStyle is cast straight to FontStyle, so callers pass combined flag values, e.g. 1 for
        ' bold or 3 for bold and italic.
        fnt = New Font(_ffname, dFontSize, CType(iStyle, FontStyle))

        TheImage = CDKSHelper.createImageI(imgPrefix, sTextToDraw, _
                                           clTextColor, ckBkGrColor, _
                                           xDim, yDim, fnt, False)

        fnt.Dispose()

        Return TheImage
    End Function

#End Region 'create-Image

End Class
End Namespace
