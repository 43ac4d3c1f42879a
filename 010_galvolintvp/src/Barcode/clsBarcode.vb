' Renders linear barcodes as GDI+ bitmaps, and packs or unpacks a fixed-width digit string used as
' barcode content. The hand-drawn encoders (EAN-13, Code 39 and four Code 128 routines) each
' create a white bitmap. They then walk the input one character at a time, read a bit pattern from
' a constant table, and draw one vertical line per set bit while moving an x position forward. Two
' further encoders pass the work to iTextSharp and convert its SkiaSharp image through ToBitmap.
' FormatBarcodeString and DecodeBarcode are inverses over the same field layout, and
' ErgaenzeGgfFuehrendeNull pads input to even length for the pair-based encoders.
#Region "Imports"
Imports System.Drawing
Imports iTextSharp.text.pdf
#End Region

Namespace Barcode
Public Class clsBarcode
    ''' <summary>
    ''' The Protected constructor stops code outside derived classes from creating instances. All
    ''' functionality is reached through Shared methods, and the class keeps no state.
    ''' </summary>
    Protected Sub New()
    End Sub
    ''' <summary>
    ''' Expects exactly 12 digits, computes and appends the 13th check digit, and draws a
    ''' 95-pixel-wide symbol. Guard bars run the full height and data bars are shortened to the
    ''' lower 70%. An empty string returns the unpainted 11-pixel-wide bitmap; any other invalid
    ''' input raises an exception.
    ''' </summary>
    Public Shared Function BarCodeEAN13(ByVal Input As String, ByVal height As Integer) As System.Drawing.Bitmap
        Dim ff As Boolean = False
        Dim ch As Integer = 0
        Const nums As String = "0123456789"
        ' Each of the three pattern tables holds ten 7-character slices, one per digit, selected
        ' at (digit * 7) + 1. odd and evn1 serve the left half and rev serves the right half.
        Const odd As String = "0001101001100100100110111101010001101100010101111011101101101110001011"
        Const evn1 As String = "0100111011001100110110100001001110101110010000101001000100010010010111"
        Const rev As String = "1110010110011011011001000010101110010011101010000100010010010001110100"
        ' types holds ten 6-letter groups, one per leading digit. The leading digit is never
        ' drawn; it only decides which left-half digits read evn1 ("B") and which read odd.
        Const types As String = "AAAAAAAABABBAABBABAABBBAABAABBABBAABABBBAAABABABABABBAABBABA"
        ' The width is computed from the input before validation; for a valid 12-character input
        ' it is 12 * 7 + 11 = 95, which covers exactly the columns 0 to 94 drawn below.
        Dim tmp As Bitmap = New Bitmap(Input.Length * 7 + 11, height)
        Dim g As Graphics
        Dim j As Integer = 0
        Dim i, n, tall As Integer
        Dim p As Pen
        Dim typ As String
        Dim suppcolor As Color = Color.Black
        If Input.Length > 0 Then
            Try
                If Input.Length <> 12 Then Throw New Exception("Input string must have 12 characters without checksum")
                For n = 1 To Input.Length
                    ' InStr returns 0 for a non-digit character, and the Or keeps ff True once any
                    ' character fails.
                    ff = ff Or (InStr(1, nums, Mid(Input, n, 1)) = 0)
                Next n
                If ff Then Throw New Exception("incorrect character in input string")
                ' Digits at even positions weigh 3 and digits at odd positions weigh 1. For
                ' 123456789012, the even digits 2,4,6,8,0,2 give 22 * 3 = 66 and the odd digits
                ' give 26, for a total of 92. Then 92 Mod 10 = 2, so the check digit is 10 - 2 =
                ' 8.
                For n = 2 To Input.Length Step 2
                    ch = CInt(ch + (Val(Mid(Input, n, 1)) * 3))
                Next n
                For n = 1 To Input.Length Step 2
                    ch = CInt(ch + Val(Mid(Input, n, 1)))
                Next n
                ch = ch Mod 10
                ' A remainder of 0 keeps the check digit at 0 rather than 10, so exactly one
                ' character is appended.
                If ch > 0 Then ch = 10 - ch
                Input = Input + ch.ToString
                ' With height 50, tall is 35, so data bars run from y = 15 to 50 while guard bars
                ' span the full height.
                tall = height * 70 / 100
                Dim Codegruppe As String = Mid(types, (Val(Mid(Input, 1, 1)) * 6) + 1, 6)
                g = Graphics.FromImage(tmp)
                g.FillRectangle(New SolidBrush(Color.White), 0, 0, (Input.Length + 4) * 7 + 10, height)
                p = New Pen(suppcolor, 1)
                ' The left guard puts lines at x = 0 and 2, leaving j = 3 where the first data
                ' digit begins.
                g.DrawLine(p, j, 0, j, height)
                j = j + 2
                g.DrawLine(p, j, 0, j, height)
                j = j + 1
                ' Positions 2 to 7 form the left half, and letter n - 1 of Codegruppe chooses the
                ' table for digit n.
                For n = 2 To 7
                    If Mid(Codegruppe, n - 1, 1) = "B" Then
                        typ = Mid(evn1, ((InStr(1, nums, Mid(Input, n, 1)) - 1) * 7) + 1, 7)
                    Else
                        typ = Mid(odd, ((InStr(1, nums, Mid(Input, n, 1)) - 1) * 7) + 1, 7)
                    End If
                    ' Each "1" becomes a bar in column j. j advances for every module, drawn or
                    ' not, so each digit takes exactly 7 columns.
                    For i = 1 To 7
                        If Mid(typ, i, 1) = "1" Then
                            g.DrawLine(p, j, height - tall, j, height)
                        End If
                        j = j + 1
                    Next i
                Next n
                ' After six left digits j is 45, so the centre guard is drawn at 46 and 48 and the
                ' right half starts at 50.
                j = j + 1
                g.DrawLine(p, j, 0, j, height)
                j = j + 2
                g.DrawLine(p, j, 0, j, height)
                j = j + 2
                ' Positions 8 to 13, including the appended check digit, all use rev. The right
                ' half ends at j = 92, and the closing guard is drawn at 92 and 94.
                For n = 8 To 13
                    typ = Mid(rev, ((InStr(1, nums, Mid(Input, n, 1)) - 1) * 7) + 1, 7)
                    For i = 1 To 7
                        If Mid(typ, i, 1) = "1" Then
                            g.DrawLine(p, j, height - tall, j, height)
                        End If
                        j = j + 1
                    Next i
                Next n
                g.DrawLine(p, j, 0, j, height)
                j = j + 2
                g.DrawLine(p, j, 0, j, height)
            Catch ex As Exception
                ' Any failure, including the validation throws above, is rethrown as a plain
                ' Exception carrying only the message.
                Throw New Exception(ex.Message)
            End Try
        End If
        Return tmp
    End Function
    ''' <summary>
    ''' Adds leading and trailing asterisks if missing, uppercases the text, and gives 16 pixel
    ''' columns to each character. Errors inside the Try blocks are not raised. Instead, the first
    ''' message goes into sErrortext, prefixed "1:" for a per-character failure or "2:" for an outer
    ''' one, and later errors leave it unchanged. Empty input returns a 1x1 bitmap.
    ''' </summary>
    Public Shared Function BarCode39(ByVal Input As String, ByVal height As Integer, Optional ByRef sErrortext As String = "") As System.Drawing.Bitmap
        'please note that according to the definitions in the code-39 format
        'an asterisk symbol (*) also needs display at the beginning and end
        'of the printed message, even though it is not derived from the input
        Const types As String = "*0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%"
        ' codes holds one 4-digit decimal number per character of types, in the same order. A
        ' character at 1-based position p reads from (p - 1) * 4 + 1, so "A" at position 12 reads
        ' from offset 45.
        Const codes As String = "24132669337128593477266733812869265133732861340328913493276368582917271534052893276534112899349727713433292127393417290527773243247532852411325324852395324524772341234523772633"
        Dim tmp As Bitmap = Nothing
        Dim n2, code As Integer
        Dim bp As Pen
        Dim j As Short
        Dim i As Integer = 0
        Dim g As Graphics
        Dim suppcolor As Color = Color.Black
        If Input.Length > 0 Then
            Try
                If Not Input.StartsWith("*") Then Input = "*" & Input
                If Not Input.EndsWith("*") Then Input &= "*"
                Input = Input.ToUpper
                ' After wrapping, "AB" becomes "*AB*", so the bitmap is 4 * 16 = 64 pixels wide.
                tmp = New Bitmap(Input.Length * 16, height)
                g = Graphics.FromImage(tmp)
                g.FillRectangle(New SolidBrush(Color.White), 0, 0, Input.Length * 16, height)
                bp = New Pen(suppcolor, 1)
                For n2 = 1 To Input.Length
                    Try
                        ' A character missing from types makes InStr return 0, which gives a start
                        ' of -3, and Mid raises an error. The inner Catch records it without
                        ' advancing i, so later characters shift left and the unused columns on
                        ' the right stay white.
                        code = Val(Mid(codes, ((InStr(1, types, Mid(Input, n2, 1)) - 1) * 4) + 1, 4))
                        ' A slice that reads as zero is replaced by the fixed value below, so that
                        ' something is still drawn for it.
                        If code = 0 Then
                            code = 36538
                        End If
                        ' The number is drawn as 16 bits from most to least significant, with a
                        ' bar for each set bit. i advances per bit.
                        For j = 15 To 0 Step -1
                            If code >= (2 ^ j) Then
                                g.DrawLine(bp, i, 0, i, height)
                                code = code - (2 ^ j)
                            End If
                            i = i + 1
                        Next j
                    Catch ex As Exception
                        If String.IsNullOrEmpty(sErrortext) Then sErrortext = "1:" & ex.Message
                    End Try
                Next n2
                g.Dispose()
                Return tmp
            Catch ex As Exception
                If String.IsNullOrEmpty(sErrortext) Then sErrortext = "2:" & ex.Message
                Return tmp
            End Try
        End If
        ' Empty input skips drawing and returns a 1x1 bitmap instead of Nothing.
        Return New Bitmap(1, 1)
    End Function
    ''' <summary>
    ''' Uppercases the input, appends a check character and a terminator, and draws 11 columns per
    ''' character plus 13 for the last one. Every exception is swallowed. Empty input, or a failure
    ''' before the bitmap exists, returns Nothing.
    ''' </summary>
    Public Shared Function BarCode128a(ByVal Input As String, ByVal height As Integer) As System.Drawing.Bitmap
        Dim tmp As Bitmap = Nothing
        Dim j, n2, code As Integer
        Dim g As Graphics
        Dim i As Integer = 0
        Dim bp As Pen
        Dim k As Short
        Dim unitext As String = String.Empty
        'please note that the chars coded are: Chr(32) through Chr(127)
        '                  plus Chr(9), Chr(10) and Chr(255), exactly in this order
        Const codes As String = "174016441638117611641100122412201124160816041572143612441230148412601254165016281614176416521902186818361830189218441842175217341590130411121094141611281122167215761570146414221134149614781142191016781582176817621774188018621814189618901818191416021930132812921200115810681062142414121232121810761074155416161978155611461340121211821508126812661956194019381758178219741400131011181512166816926379"
        ' The checksum starts at 103 and adds each character's position times its index in
        ' unitext.
        Dim checksum As Integer = 103
        Dim suppcolor As Color = Color.Black
        If Input.Length > 0 Then
            Try
                ' unitext is the lookup alphabet: Chr(32) to Chr(127) at indexes 0 to 95, then
                ' Chr(9), Chr(10) and Chr(255) at 96, 97 and 98. A character's index picks its
                ' 4-digit entry in codes.
                For j = 32 To 127
                    unitext &= Chr(j)
                Next j
                unitext &= Chr(9) & Chr(10) & Chr(255)
                Input = Input.ToUpper
                For n2 = 1 To Input.Length
                    ' A character not in unitext gets an index of -1, which subtracts its position
                    ' from the sum.
                    checksum = checksum + (n2 * (InStr(1, unitext, Mid(Input, n2, 1)) - 1))
                Next n2
                checksum = checksum Mod 103
                ' checksum Mod 103 is used as an index back into unitext and appended as a
                ' character. The Chr(9) prefix and the Chr(255) suffix then go through the same
                ' table lookup as the data.
                Input = vbTab & Input & Mid(unitext, checksum + 1, 1) & Chr(255)
                ' The extra 2 columns hold the two additional modules of the final 13-bit pattern.
                tmp = New Bitmap(Input.Length * 11 + 2, height)
                g = Graphics.FromImage(tmp)
                g.FillRectangle(New SolidBrush(Color.White), 0, 0, Input.Length * 11 + 2, height)
                bp = New Pen(suppcolor, 1)
                For n2 = 1 To Input.Length
                    Try
                        ' j is reused here as the table index after serving as a loop counter
                        ' above.
                        j = unitext.IndexOf(Input.Substring(n2 - 1, 1))
                        If j >= 0 Then
                            ' The 4-character substring is converted implicitly to Integer. An
                            ' index past the end of the table throws, and the empty Catch skips
                            ' that character without advancing i.
                            code = codes.Substring(j * 4, 4)
                        Else
                            code = 0
                        End If
                        If code > 0 Then
                            ' Patterns are drawn as 11 bits starting at bit 10, except the last
                            ' character, which uses 13 bits starting at bit 12.
                            k = 10 : If n2 = Input.Length Then k = 12
                            For k = k To 0 Step -1
                                If code >= (2 ^ k) Then
                                    g.DrawLine(bp, i, 0, i, height)
                                    code = code - (2 ^ k)
                                End If
                                i = i + 1
                            Next k
                        End If
                    Catch ex As Exception
                    End Try
                Next n2
                g.Dispose()
            Catch ex As Exception
            End Try
        End If

        Return tmp
    End Function
    ''' <summary>
    ''' Follows the same path as BarCode128a, but the checksum starts at 104 and the input keeps its
    ''' case, so lower-case letters are looked up as themselves.
    ''' </summary>
    Public Shared Function BarCode128b(ByVal Input As String, ByVal height As Integer) As System.Drawing.Bitmap
        Dim n2, code As Integer
        Dim g As Graphics
        Dim i As Integer = 0
        Dim bp As Pen
        Dim k As Short
        Dim tmp As Bitmap = Nothing
        Dim unitext As String
        Const codes As String = "174016441638117611641100122412201124160816041572143612441230148412601254165016281614176416521902186818361830189218441842175217341590130411121094141611281122167215761570146414221134149614781142191016781582176817621774188018621814189618901818191416021930132812921200115810681062142414121232121810761074155416161978155611461340121211821508126812661956194019381758178219741400131011181512168016926379"
        Dim j As Integer
        Dim checksum As Integer = 104
        Dim EndChar As String
        Dim suppcolor As Color = Color.Black
        If Input.Length > 0 Then
            unitext = String.Empty
            For j = 32 To 127
                unitext &= Chr(j)
            Next j
            unitext &= Chr(9) & Chr(10) & Chr(255)
            Try
                For n2 = 1 To Input.Length
                    ' For input "A" (index 33) the checksum is (104 + 1 * 33) Mod 103 = 34, so
                    ' EndChar is Mid(unitext, 35, 1), which is Chr(66), "B".
                    checksum = checksum + (n2 * (InStr(1, unitext, Mid(Input, n2, 1)) - 1))
                Next n2
                checksum = checksum Mod 103
                EndChar = Mid(unitext, checksum + 1, 1)
                Input = vbTab & Input & EndChar & Chr(255)
                tmp = New Bitmap(Input.Length * 11 + 2, height)
                g = Graphics.FromImage(tmp)
                g.FillRectangle(New SolidBrush(Color.White), 0, 0, Input.Length * 11 + 2, height)
                bp = New Pen(suppcolor, 1)
                ' Each character's table entry is drawn bit by bit as in BarCode128a; characters
                ' that fail are skipped without moving i.
                For n2 = 1 To Input.Length
                    Try
                        j = unitext.IndexOf(Input.Substring(n2 - 1, 1))
                        If j >= 0 Then
                            code = codes.Substring(j * 4, 4)
                        Else
                            code = 0
                        End If
                        If code > 0 Then
                            k = 10 : If n2 = Input.Length Then k = 12
                            For k = k To 0 Step -1
                                If code >= (2 ^ k) Then
                                    g.DrawLine(bp, i, 0, i, height)
                                    code = code - (2 ^ k)
                                End If
                                i = i + 1
                            Next k
                        End If
                    Catch ex As Exception
                    End Try
                Next n2
                g.Dispose()
            Catch ex As Exception
            End Try
        End If

        Return tmp
    End Function
    ''' <summary>
    ''' Encodes a digit string as pairs, padding it to even length first, and scales the output from
    ''' AnzeigeDPI. The bitmap height is unitlength and each module is one twentieth of it. Errors
    ''' are reported through sErrortext as in BarCode39. Empty or non-numeric input returns Nothing.
    ''' </summary>
    Public Shared Function BarCode128d(ByVal Input As String, ByVal AnzeigeDPI As Integer, Optional ByRef sErrortext As String = "") As System.Drawing.Bitmap
        Dim z As Integer
        Dim i As Short
        Dim xpos As Single = 0
        Dim real_z As Integer
        Dim unitlength As Integer
        Dim g As Graphics
        Dim bp As Pen
        Dim tmp As Bitmap = Nothing
        Const codes As String = "1740164416381176116411001224122011241608160415721436124412301484126012541650162816141764165219021868183618301892184418421752173415901304111210941416112811221672157615701464142211341496147811421910167815821768176217741880186218141896189018181914160219301328129212001158106810621424141212321218107610741554161619781556114613401212118215081268126619561940193817581782197414001310111815121506196019541502169218861966        16926379"
        'please note: this is an implementation of CODE C - it's only allowed use case is to code number strings.
        Dim checksum As Integer = 105
        Dim suppcolor As Color = Color.Black

        ' This routine checks IsNumeric before padding, while BarCode128c pads first.
        If Input.Length > 0 AndAlso IsNumeric(Input) Then

            Try
                ErgaenzeGgfFuehrendeNull(Input)
                Dim unitext As String = String.Empty
                ' Each two-digit pair becomes one character whose code is the pair's value, 0 to
                ' 99; "1234" gives Chr(12) and Chr(34).
                For z = 0 To (Input.Length / 2) - 1
                    unitext &= Chr(Val(Input.Substring(z * 2, 2)))
                Next z
                For z = 1 To unitext.Length
                    ' For "1234" the checksum is 105 + 1 * 12 + 2 * 34 = 185, and 185 Mod 103 =
                    ' 82, which is appended as Chr(82).
                    checksum = checksum + (z * Asc(unitext.Substring(z - 1, 1)))
                Next z
                checksum = checksum Mod 103

                ' "i" and "j" have character codes 105 and 106. Like the pair characters, they
                ' index codes at their code times 4.
                Input = "i" & unitext & Chr(checksum) & "j"

                ' For AnzeigeDPI 96, 96 * 0.208 = 19.968 rounds to 20, giving a module width of
                ' 1.0. A five-character encoded string then needs (5 * 11 + 3) * 1.0 = 58 pixels.
                unitlength = Math.Round(AnzeigeDPI * 0.208, MidpointRounding.AwayFromZero)

                Dim UnitLengthExact As Single = unitlength * 0.05

                Dim imagewidth As Integer = Math.Round((Input.Length * 11 + 3) * UnitLengthExact, MidpointRounding.AwayFromZero)
                tmp = New Bitmap(imagewidth, unitlength)
                g = Graphics.FromImage(tmp)
                g.FillRectangle(New SolidBrush(Color.White), 0, 0, imagewidth, unitlength)
                ' The pen is as wide as one module, so each set bit fills its module. xpos is a
                ' Single, so fractional module widths add up without per-bar rounding.
                bp = New Pen(suppcolor, UnitLengthExact)

                For z = 0 To Input.Length - 1
                    Try
                        real_z = Asc(Input.Substring(z, 1))
                        ' real_z holds the character code first and is then reused for the pattern
                        ' number read from offset code * 4.
                        real_z = Val(codes.Substring(real_z * 4, 4))
                        ' checksum is reused here as the highest bit number: 12 for the last
                        ' character, 10 for all others.
                        If z = Input.Length - 1 Then checksum = 12 Else checksum = 10  'set the last position as stop bit and length to 13 instead or 11
                        For i = checksum To 0 Step -1
                            If real_z >= (2 ^ i) Then
                                g.DrawLine(bp, xpos, 0, xpos, unitlength)
                                real_z = real_z - (2 ^ i)
                            End If
                            xpos = xpos + UnitLengthExact
                        Next i
                    Catch ex As Exception
                        If String.IsNullOrEmpty(sErrortext) Then sErrortext = "1:" & ex.Message
                    End Try
                Next z
                g.Dispose()
            Catch ex As Exception
                If String.IsNullOrEmpty(sErrortext) Then sErrortext = "2:" & ex.Message
            End Try
        End If

        Return tmp
    End Function
    ''' <summary>
    ''' Uses the same pair encoding, checksum and "i"/"j" framing as BarCode128d, but with fixed
    ''' 1-pixel modules and a caller-given height. The width is the encoded length * 11 + 2.
    ''' </summary>
    Public Shared Function BarCode128c(ByVal Input As String, ByVal height As Integer, Optional ByRef sErrortext As String = "") As System.Drawing.Bitmap
        Dim z, real_z, xpos As Integer, i As Short
        Dim g As Graphics
        Dim bp As Pen
        Dim tmp As Bitmap = Nothing
        Const codes As String = "1740164416381176116411001224122011241608160415721436124412301484126012541650162816141764165219021868183618301892184418421752173415901304111210941416112811221672157615701464142211341496147811421910167815821768176217741880186218141896189018181914160219301328129212001158106810621424141212321218107610741554161619781556114613401212118215081268126619561940193817581782197414001310111815121506196019541502169218861966        16926379"
        'please note that type C encodes only pairs of digits (00-99)
        ErgaenzeGgfFuehrendeNull(Input)

        ' Padding has already run, so "123" arrives here as "0123". Empty input stays empty and
        ' returns Nothing.
        If IsNumeric(Input) AndAlso (Input.Length > 0) Then

            Try
                Dim unitext As String = String.Empty
                For z = 0 To (Input.Length / 2) - 1
                    unitext &= Chr(Val(Input.Substring(z * 2, 2)))
                Next z
                Dim checksum As Integer = 105
                For z = 1 To unitext.Length
                    checksum = checksum + (z * Asc(unitext.Substring(z - 1, 1)))
                Next z
                checksum = checksum Mod 103
                Input = "i" & unitext & Chr(checksum) & "j"
                tmp = New Bitmap(Input.Length * 11 + 2, height)
                g = Graphics.FromImage(tmp)
                g.FillRectangle(New SolidBrush(Color.White), 0, 0, Input.Length * 11 + 2, height)
                bp = New Pen(Color.Black, 1)
                For z = 0 To Input.Length - 1
                    Try
                        real_z = Asc(Input.Substring(z, 1))
                        real_z = Val(codes.Substring(real_z * 4, 4))
                        ' The final character is drawn with 13 bits and all others with 11, so
                        ' xpos advances 11 or 13 pixels per character.
                        If z = Input.Length - 1 Then checksum = 12 Else checksum = 10  'set the last position as stop bit and length to 13
                        For i = checksum To 0 Step -1
                            If real_z >= (2 ^ i) Then
                                g.DrawLine(bp, xpos, 0, xpos, height)
                                real_z = real_z - (2 ^ i)
                            End If
                            xpos = xpos + 1
                        Next i
                    Catch ex As Exception
                        If String.IsNullOrEmpty(sErrortext) Then sErrortext = "1:" & ex.Message
                    End Try
                Next z
                g.Dispose()
            Catch ex As Exception
                If String.IsNullOrEmpty(sErrortext) Then sErrortext = "2:" & ex.Message
            End Try
        End If

        Return tmp
    End Function
    ''' <summary>The library draws with SkiaSharp: its bitmap as a System.Drawing bitmap (through PNG).</summary>
    Private Shared Function ToBitmap(ByVal img As SkiaSharp.SKBitmap) As Bitmap
        ' The SkiaSharp pixels are encoded as PNG and decoded by GDI+. Copying into a new Bitmap
        ' lets the result live after the stream is disposed, since a GDI+ bitmap loaded from a
        ' stream needs that stream to stay open.
        Using data As SkiaSharp.SKData = img.Encode(SkiaSharp.SKEncodedImageFormat.Png, 100), ms As New IO.MemoryStream(data.ToArray())
            Using png As New Bitmap(ms)
                Return New Bitmap(png)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Pads to even length and lets iTextSharp build a Code 128 symbol with its own checksum. The
    ''' rendered image is then resized to the padded length * 11 + 2 by height; "123" becomes
    ''' "0123", giving 46 pixels wide.
    ''' </summary>
    Public Shared Function BarCode128c_itextsharp(ByVal Input As String, ByVal height As Integer) As Bitmap
        Dim bar As Barcode128
        ErgaenzeGgfFuehrendeNull(Input)
        bar = New iTextSharp.text.pdf.Barcode128
        bar.CodeType = iTextSharp.text.pdf.Barcode.CODE128
        bar.ChecksumText = True
        bar.GenerateChecksum = True
        bar.Code = Input

        Dim img = bar.CreateDrawingImage(Color.Black, Color.White)
        ' The resize stretches or squeezes the library's image to the target size, so its own
        ' module width is not kept.
        Dim bmp = New Bitmap(ToBitmap(img), New Size(Input.Length * 11 + 2, height))

        Return bmp
    End Function
    ''' <summary>
    ''' Pads to even length, adds asterisks if missing, uppercases the text, and returns
    ''' iTextSharp's rendering at the size the library produces.
    ''' </summary>
    Public Shared Function BarCode39_itextsharp(ByVal Input As String, ByVal height As Integer) As Bitmap
        Dim bar As Barcode39 = New iTextSharp.text.pdf.Barcode39()
        ErgaenzeGgfFuehrendeNull(Input)
        If Not Input.StartsWith("*") Then Input = "*" & Input
        If Not Input.EndsWith("*") Then Input &= "*"
        Input = Input.ToUpper
        bar.ChecksumText = True
        bar.GenerateChecksum = True
        bar.Code = Input
        Dim tmp As Bitmap = ToBitmap(bar.CreateDrawingImage(Color.Black, Color.White))
        Return tmp
    End Function
    ''' <summary>
    ''' Splits a digit string laid out by FormatBarcodeString into its parts. It returns False and
    ''' leaves all ByRef outputs unchanged when sBarcode is empty or shorter than 20 characters.
    ''' Non-digit content makes CInt throw.
    ''' </summary>
    Public Shared Function DecodeBarcode(ByVal sBarcode As String, ByRef sAktenNr As String, ByRef sAdressNr As String, ByRef sAP As String) As Boolean
        Dim sJahr As String = ""
        Dim sMonat As String = ""
        Dim sDay As String = ""
        Dim sSeq As String = ""

        DecodeBarcode = False

        If Not String.IsNullOrEmpty(sBarcode) AndAlso sBarcode.Length >= 20 Then
            ' The fixed head is 17 characters and every trailing group is 3, so aligned lengths
            ' are 20, 23, 26 and so on. Any other length loses its first character.
            If (sBarcode.Length - 20) Mod 3 > 0 Then
                'anscheinend hat der Etikettendruck links abgeschnitten
                sBarcode = sBarcode.Substring(1)
            End If

            ' The layout is 6 characters for sJahr, 2 for sMonat, 2 for sDay and 7 for sSeq, with
            ' the rest holding 3-digit groups.
            sJahr = sBarcode.Substring(0, 6)
            sMonat = sBarcode.Substring(6, 2)
            sDay = sBarcode.Substring(8, 2)
            sSeq = sBarcode.Substring(10, 7)
            sAP = sBarcode.Substring(17)

            ' "00034507030000042007013" yields sAktenNr "345/07-3" and sAdressNr "0000042", with
            ' its leading zeros kept. A day field of 00 omits the "-" part.
            sAktenNr = CInt(sJahr).ToString & "/" & CInt(sMonat).ToString("00") & IIf(CInt(sDay) > 0, "-" & CInt(sDay).ToString, "").ToString
            sAdressNr = sSeq

            Dim sTemp As String = sAP
            sAP = String.Empty
            Do
                ' Each 3-digit group becomes its integer value followed by ";", so "007013"
                ' becomes "7;13" once the trailing separator is removed.
                sAP &= CInt(Val(sTemp.Substring(0, 3))).ToString & ";"
                sTemp = sTemp.Substring(3)
            Loop While sTemp.Length > 0
            If sAP.EndsWith(";") Then sAP = sAP.Substring(0, sAP.Length - 1)

            DecodeBarcode = True
        End If
    End Function
    ''' <summary>
    ''' Inverse of DecodeBarcode. sAktNr must contain "/" with integers around it; otherwise
    ''' Substring or CInt throws. "345/07-3" with sAdrNr "42" and sAP "7;13" gives
    ''' "00034507030000042007013".
    ''' </summary>
    Public Shared Function FormatBarcodeString(ByVal sAktNr As String, ByVal sAdrNr As String, ByVal sAP As String) As String
        Dim iPosJahr As Integer
        Dim iPosDay As Integer
        Dim sBarcode As String
        Dim sTeilnummer As String
        Dim iJahr As Integer
        Dim iMonat As Integer
        Dim iDay As Integer

        iPosJahr = sAktNr.IndexOf("/")
        iPosDay = sAktNr.IndexOf("-")
        ' Without a "-", the month runs to the end of the string and the day is encoded as 00.
        If iPosDay < 0 Then iPosDay = sAktNr.Length 'kein Tag angegeben

        iJahr = CInt(sAktNr.Substring(0, iPosJahr))
        iMonat = CInt(sAktNr.Substring(iPosJahr + 1, iPosDay - iPosJahr - 1))
        If iPosDay <> sAktNr.Length Then
            iDay = CInt(sAktNr.Substring(iPosDay + 1))
        Else 'kein Tag angegeben, daher als 00 codieren
            iDay = 0
        End If
        sBarcode = iJahr.ToString("000000")
        sBarcode &= iMonat.ToString("00")
        sBarcode &= iDay.ToString("00")
        sBarcode &= CInt(sAdrNr).ToString("0000000")

        'etwaige Teilnummer anhaengen
        'wenn keine Teilnummer angegeben, daher als 0 codieren...
        If String.IsNullOrEmpty(sAP) Then sAP = "0"
        ' Empty and "-1" both become a single "000" group, so the output always reaches the 20
        ' characters DecodeBarcode requires.
        If sAP = "-1" Then
            sAP = "0"
        End If
        If sAP.EndsWith(";") Then sAP = sAP.Substring(0, sAP.Length - 1)

        ' Each part number must lie between 0 and 999 to keep the 3-digit grouping that
        ' DecodeBarcode splits on.
        For Each sTeilnummer In Split(sAP, ";")
            sBarcode &= CInt(sTeilnummer).ToString("000")
        Next

        Return sBarcode
    End Function
    ''' <summary>
    ''' Pair-based encoders split the input two digits at a time, so an odd length gets one leading
    ''' zero: "123" becomes "0123".
    ''' </summary>
    Private Shared Sub ErgaenzeGgfFuehrendeNull(ByRef Input As String)
        If Input.Length Mod 2 <> 0 Then Input = "0" & Input
    End Sub

End Class
End Namespace
