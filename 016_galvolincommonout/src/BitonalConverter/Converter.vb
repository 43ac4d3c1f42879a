' Turns a bitmap of any pixel format into either a 32bpp ARGB copy or a 1-bit black-and-white
' image. ConvertToBitonal first normalizes its input to 32bpp ARGB the same way ConvertToRGB does.
' It then copies the locked pixels into a managed array and thresholds each pixel, packing eight
' results per byte into a second array that is copied into a locked 1bpp bitmap. Callers own the
' returned bitmaps and must dispose them.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

Namespace BitonalConverter
Friend NotInheritable Class Converter

    Private Sub New()

    End Sub

    Public Shared Function ConvertToRGB(ByVal original As Bitmap) As Bitmap
        Dim rgbImage As Bitmap = Nothing
        rgbImage = New Bitmap(original.Width, original.Height, Imaging.PixelFormat.Format32bppArgb)
        ' The resolution is copied because DrawImageUnscaled honors DPI, so matching values keep
        ' source pixels one-to-one with the new canvas.
        rgbImage.SetResolution(original.HorizontalResolution, original.VerticalResolution)
        Using g As Graphics = Graphics.FromImage(rgbImage)
            g.DrawImageUnscaled(original, 0, 0)
        End Using
        Return rgbImage
    End Function

    Public Shared Function ConvertToBitonal(ByVal original As Bitmap) As Bitmap

        Dim source As Bitmap = Nothing

        ' If original bitmap is not already in 32 BPP, ARGB format, then convert
        If (original.PixelFormat <> PixelFormat.Format32bppArgb) Then
            source = New Bitmap(original.Width, original.Height, PixelFormat.Format32bppArgb)
            source.SetResolution(original.HorizontalResolution, original.VerticalResolution)
            Using g As Graphics = Graphics.FromImage(source)
                g.DrawImageUnscaled(original, 0, 0)
            End Using
        Else
            ' The original is used directly, and the identity check before returning relies on
            ' this so that only a copy made here is disposed.
            source = original
        End If

        ' Lock source bits into memory
        Dim sourceData As BitmapData = _
           source.LockBits(New Rectangle(0, 0, source.Width, source.Height), _
           ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)

        Dim bufsize As Integer = sourceData.Stride * sourceData.Height
        Dim sourceBuffer(bufsize - 1) As Byte
        Marshal.Copy(sourceData.Scan0, sourceBuffer, 0, bufsize)
        ' Unlocking right away works because all later reads use sourceBuffer, where each row
        ' starts at row * Stride past any padding.
        source.UnlockBits(sourceData)

        Dim result As New Bitmap(source.Width, source.Height, PixelFormat.Format1bppIndexed)
        result.SetResolution(original.HorizontalResolution, original.VerticalResolution)
        Dim resultData As BitmapData = _
           result.LockBits(New Rectangle(0, 0, result.Width, result.Height), _
           ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed)

        bufsize = resultData.Stride * resultData.Height
        Dim resultBuffer(bufsize - 1) As Byte

        Dim srcIdx As Integer = 0
        Dim destIdx As Integer = 0
        Dim destBits As Byte = 0
        ' destMask is the bit for the current pixel, starting at the most significant bit for the
        ' leftmost pixel of each output byte.
        Dim destMask As Integer = &H80

        For row As Integer = 0 To source.Height - 1

            srcIdx = row * sourceData.Stride
            destIdx = row * resultData.Stride
            destBits = 0
            destMask = &H80

            For col As Integer = 0 To source.Width - 1
                ' In 32bpp ARGB memory order, bytes +0, +1 and +2 are blue, green and red, and
                ' alpha at +3 is ignored. A sum above 500 sets the bit: (200,200,200) gives 600
                ' and sets it, while (160,170,165) gives 495 and leaves it clear.
                If (CInt(sourceBuffer(srcIdx)) _
                  + CInt(sourceBuffer(srcIdx + 1)) _
                  + CInt(sourceBuffer(srcIdx + 2))) > 500 Then
                    destBits = CType(destBits + CType(destMask, Byte), Byte)
                End If
                If (destMask = 1) Then
                    resultBuffer(destIdx) = destBits
                    destIdx += 1
                    destBits = 0
                    destMask = &H80
                Else
                    destMask = destMask >> 1
                End If
                srcIdx += 4
            Next col

            ' This flushes a partial last byte. For width 10, pixels 9 and 10 use bits 0x80 and
            ' 0x40, so destMask ends at 0x20 and the byte is stored with its low six bits zero.
            If (destMask <> &H80) Then
                resultBuffer(destIdx) = destBits
            End If

        Next row

        Marshal.Copy(resultBuffer, 0, resultData.Scan0, bufsize)
        result.UnlockBits(resultData)

        If (source IsNot original) Then
            source.Dispose()
        End If

        Return result

    End Function

End Class
End Namespace
