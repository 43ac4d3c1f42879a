' Stamps PDF documents through the PDFTron library in two ways. The first draws a styled text box
' onto page content with the Stamper: a GDI bitmap supplies the background and border, and the
' text is stamped over it. The second keeps free-text annotations for receipt, deadline,
' resubmission and an office name on page 1, and exports them to a sidecar XFDF file. When that
' XFDF already exists it is the shared state: its freetext elements are rewritten through LINQ to
' XML and, in CreateStamps, merged back into the document before missing annotations are added.
' The Exists and Get helpers read the same file and find a stamp either by its title attribute or
' by a "SELVOLIO-ID" custom-data entry, which is the same pair of keys GetAnnotation uses inside a
' loaded document. Each method that opens a PDF calls PDFNet.Initialize with the class key first.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports pdftron
Imports pdftron.FDF
Imports pdftron.PDF
Imports pdftron.SDF
Imports galvolin.common.ramain

''' <summary>
''' Holds only shared members and no instance state, so every call opens, changes and releases its
''' own documents, and callers can use it without creating an object.
''' </summary>
Public Class PDFTronLib

    ''' <summary>
    ''' Key passed to PDFNet.Initialize at the start of every method that opens a PDF.
    ''' </summary>
    Private Const PDFTronKey As String = "<PDFTRON_LICENSE_KEY>"
    ''' <summary>
    ''' Separator that StampExists and GetStampValue use to split a flattened custom-data string
    ''' into "key:value" tokens.
    ''' </summary>
    Private Shared splitCharComma() As Char = ","
    ''' <summary>
    ''' Input for CreateTextStamp, passed by value, so the colour defaults filled in there are not
    ''' seen by the caller. Margins are in centimetres and become points through *72/2.54, so a
    ''' margin of 1 gives about 28.35 points.
    ''' </summary>
    Public Structure StampStyle
        Dim TopMargin As Double
        Dim BorderMargin As Double
        ''' <summary>
        ''' True aligns the stamp to the top-right corner, False to the top-left; BorderMargin is
        ''' then the horizontal offset from that edge.
        ''' </summary>
        Dim RightMargin As Boolean

        Dim FontName As String
        Dim FontSize As Integer
        ''' <summary>
        ''' Bit flags of System.Drawing.FontStyle; only Bold, Italic and Underline are read, and any
        ''' other bit is ignored.
        ''' </summary>
        Dim FontStyle As Integer
        ''' <summary>
        ''' An empty Color, meaning the structure's default value, is replaced with black in
        ''' CreateTextStamp.
        ''' </summary>
        Dim FontColor As Color

        Dim Text As String
        Dim Border As Boolean
        ''' <summary>
        ''' Also colours the underline drawn into the bitmap, because CreateBitmapImage receives it
        ''' as its line colour.
        ''' </summary>
        Dim BorderColor As Color
        Dim Background As Boolean
        Dim BackgroundColor As Color

        ''' <summary>
        ''' True stamps page 1 only; False stamps every page from 1 to the page count.
        ''' </summary>
        Dim OnFirstPageOnly As Boolean
    End Structure



    ''' <summary>
    ''' Writes a stamped copy of the source PDF and returns the copy's path; the source file is left
    ''' as it was. The image box is stamped first and the text second, at almost the same anchor, so
    ''' the text lies on top of the box. The path is built by upper-casing the whole source path and
    ''' replacing every ".PDF" with "_TextStamp.PDF", so "c:\docs\a.pdf" becomes
    ''' "C:\DOCS\A_TextStamp.PDF".
    ''' </summary>
    Public Shared Function CreateTextStamp(pdfSourceFileName As String, stampStyle As StampStyle) As String

        Dim backColor As Color
        Dim stampImage As pdftron.PDF.Image
        Dim stampBitmap As Bitmap

        ' Must come before the PDFDoc is created; it is paired with PDFNet.Terminate near the end
        ' of the method.
        PDFNet.Initialize(PDFTronKey)

        'Open first Document
        Dim pdfSourceDocument As New PDFDoc(pdfSourceFileName)
        ' Needed before content is read when the document is encrypted; for an unencrypted file
        ' the call only prepares the document.
        pdfSourceDocument.InitSecurityHandler()

        Dim lIsLinearized As Boolean
        Dim lPageCount As Integer
        Dim lIsBitmap As Boolean
        Dim stampFontStyle As System.Drawing.FontStyle

        ' Read before any stamping, because this original state later decides whether the copy is
        ' saved linearized.
        lIsLinearized = pdfSourceDocument.IsLinearized()

        ' Rebuilds a GDI style from the integer flags. Bold replaces Regular, and Italic and
        ' Underline are OR-ed in; for example, a value of 5 (Bold plus Underline) yields Bold Or
        ' Underline.
        stampFontStyle = FontStyle.Regular
        If Convert.ToBoolean(stampStyle.FontStyle And System.Drawing.FontStyle.Bold) Then stampFontStyle = FontStyle.Bold
        If Convert.ToBoolean(stampStyle.FontStyle And System.Drawing.FontStyle.Italic) Then stampFontStyle = stampFontStyle Or FontStyle.Italic
        If Convert.ToBoolean(stampStyle.FontStyle And System.Drawing.FontStyle.Underline) Then stampFontStyle = stampFontStyle Or FontStyle.Underline

        ' The size is in points, the GDI default unit; CreateBitmapImage later reinterprets the
        ' same number as pixels for its measurement font.
        Dim stampFont As New System.Drawing.Font(stampStyle.FontName, stampStyle.FontSize, stampFontStyle)

        ' Passed as the embed argument of CreateTrueTypeFont and not reassigned afterwards, so at
        ' save time only lIsLinearized decides the save mode.
        lIsBitmap = True
        ' The embedded TrueType font is what StampText uses for the text layer through
        ' stamper.SetFont.
        Dim FontActual As pdftron.PDF.Font = pdftron.PDF.Font.CreateTrueTypeFont(pdfSourceDocument, stampFont, lIsBitmap, False)

        Dim colorPt As New ColorPt

        If stampStyle.FontColor.IsEmpty Then
            stampStyle.FontColor = Color.Black
        End If

        ' ColorPt expects components from 0 to 1, so each 0-255 byte is divided by 255; for
        ' example, R=128 gives about 0.502. VB's "/" operator returns a Double, so no integer
        ' truncation occurs.
        colorPt.Set(stampStyle.FontColor.R / 255, stampStyle.FontColor.G / 255, stampStyle.FontColor.B / 255)

        ' The border colour defaults to black and the background to light grey only when the
        ' fields are unset, so a caller who wants no box must turn Border and Background off
        ' rather than leave the colours empty.
        If stampStyle.BorderColor.IsEmpty Then
            stampStyle.BorderColor = Color.Black
        End If
        If stampStyle.BackgroundColor.IsEmpty Then
            stampStyle.BackgroundColor = Color.LightGray
        End If
        ' With Background off, the bitmap is cleared to transparent, so only the border and
        ' underline lines remain visible.
        If stampStyle.Background = True Then
            backColor = stampStyle.BackgroundColor
        Else
            backColor = Color.Transparent
        End If

        ' The bitmap has the measured size of the text but carries no glyphs; the text itself is
        ' added later with StampText, so the box and the text line up only because both use the
        ' same font and anchor.
        stampBitmap = CreateBitmapImage(stampStyle.Text, stampFont, stampStyle.BorderColor, backColor, stampStyle.Border)

        ' Encoder hints for Image.Create, given as a name array: Flate compression at level 9.
        Dim encoderParams As SDF.Obj = (New pdftron.SDF.ObjSet).CreateArray
        encoderParams.PushBackName("Flate")
        encoderParams.PushBackName("Level")
        encoderParams.PushBackNumber(9)

        ' Creates the image inside the source document so that it can be stamped onto that
        ' document's pages.
        stampImage = pdftron.PDF.Image.Create(pdfSourceDocument, stampBitmap, encoderParams)

        ' In absolute-size mode the stamp takes the bitmap's pixel width and height as its size in
        ' PDF units.
        Using stamper As New pdftron.PDF.Stamper(pdftron.PDF.Stamper.SizeType.e_absolute_size, stampImage.GetImageWidth(), stampImage.GetImageHeight())
            ' Vertical alignment is always top; only the horizontal edge follows RightMargin.
            If stampStyle.RightMargin Then
                stamper.SetAlignment(pdftron.PDF.Stamper.HorizontalAlignment.e_horizontal_right, pdftron.PDF.Stamper.VerticalAlignment.e_vertical_top)
            Else
                stamper.SetAlignment(pdftron.PDF.Stamper.HorizontalAlignment.e_horizontal_left, pdftron.PDF.Stamper.VerticalAlignment.e_vertical_top)
            End If
            lPageCount = pdfSourceDocument.GetPageCount
            stamper.SetFont(FontActual)
            ' The offsets are measured in points from the aligned top corner; for example,
            ' BorderMargin 1.5 and TopMargin 1 give about 42.5 and 28.35 points.
            stamper.SetPosition(stampStyle.BorderMargin * 72 / 2.54, stampStyle.TopMargin * 72 / 2.54)
            If stampStyle.OnFirstPageOnly Then
                ' PageSet(1) selects only page 1, while PageSet(1, n) is the inclusive range from
                ' 1 to n.
                stamper.StampImage(pdfSourceDocument, stampImage, New PageSet(1))
            Else
                stamper.StampImage(pdfSourceDocument, stampImage, New pdftron.PDF.PageSet(1, lPageCount))

            End If
            ' The position is reset before the text pass. For any font whose name does not contain
            ' "calibri" (case-insensitive), the text is moved 3 points further from the aligned
            ' edge than the box.
            If stampStyle.FontName.ToLower.Contains("calibri") Then
                stamper.SetPosition(stampStyle.BorderMargin * 72 / 2.54, stampStyle.TopMargin * 72 / 2.54)
            Else
                stamper.SetPosition(stampStyle.BorderMargin * 72 / 2.54 + 3, stampStyle.TopMargin * 72 / 2.54)
            End If

            ' Switches the Stamper from the image's absolute size to font-size mode, so the text
            ' is drawn at FontSize instead of being scaled to fill the box.
            stamper.SetSize(pdftron.PDF.Stamper.SizeType.e_font_size, stampStyle.FontSize, stampStyle.FontSize)
            ' Uses the ColorPt built from FontColor, which defaults to black when unset.
            stamper.SetFontColor(colorPt)
            If stampStyle.OnFirstPageOnly Then
                stamper.StampText(pdfSourceDocument, stampStyle.Text, New PageSet(1))
            Else
                stamper.StampText(pdfSourceDocument, stampStyle.Text, New PageSet(1, lPageCount))
            End If
        End Using

        ' Assigning to the function name sets the return value and also gives the Save calls below
        ' their target path.
        CreateTextStamp = pdfSourceFileName.ToUpper.Replace(".PDF", "_TextStamp.PDF")

        ' e_linearized writes a web-optimised file; option 0 saves with no special flags. Because
        ' lIsBitmap stays True, this reduces to keeping the source's linearization.
        If lIsLinearized Or Not lIsBitmap Then
            pdfSourceDocument.Save(CreateTextStamp, SDF.SDFDoc.SaveOptions.e_linearized)
        Else
            pdfSourceDocument.Save(CreateTextStamp, 0)
        End If


        ' The document is closed before PDFNet.Terminate, and the GDI bitmap is disposed last,
        ' after the PDF work is finished.
        pdfSourceDocument.Close()

        PDFNet.Terminate()
        stampBitmap.Dispose()

    End Function

    ''' <summary>
    ''' Sets the receipt date on the receipt annotation and returns a path. If the XFDF exists, only
    ''' its XML is edited and the PDF is not opened. Otherwise a FreeText annotation is created on
    ''' page 1 and exported to the XFDF. The PDF file itself is not saved here, so the annotation
    ''' persists only in the XFDF. When xfdf is empty, the value returned is the PDF's own path, and
    ''' the XFDF is written beside it.
    ''' </summary>
    Public Shared Function CreateReceiptStamp(pdfFileName As String, xfdf As String, stampDate As String) As String
        Dim pageIndex As Integer = 1
        ' Default anchor in PDF user space, where the origin is bottom-left, so a larger Y sits
        ' higher on the page; a profile value can override it.
        Dim posX As Double = 380
        Dim posY As Double = 820
        Dim lSplitChar() As Char = ";"
        ' Any value Convert.ToDateTime can parse under the current culture is reformatted as
        ' two-digit day, month and year separated by dots; unparseable or empty input falls back
        ' to today's date.
        If Not String.IsNullOrEmpty(stampDate) Then
            Try
                stampDate = Convert.ToDateTime(stampDate).ToString("dd.MM.yy")
            Catch ex As Exception
                stampDate = Now.ToString("dd.MM.yy")
            End Try
        Else
            stampDate = Now.ToString("dd.MM.yy")
        End If
        ' A non-empty path that does not exist yet takes the creation branch, and the new XFDF is
        ' written to that exact path.
        If (Not String.IsNullOrEmpty(xfdf)) AndAlso System.IO.File.Exists(xfdf) Then
            Dim fdfDoc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(xfdf)
            ' Expects the XFDF layout: an annots element under the root in the XFDF namespace,
            ' holding freetext elements.
            Dim stamps As IEnumerable(Of System.Xml.Linq.XElement) = fdfDoc.Root.Element(System.Xml.Linq.XName.Get("annots", "http://ns.adobe.com/xfdf/")).Elements(System.Xml.Linq.XName.Get("freetext", "http://ns.adobe.com/xfdf/"))

            ' Matches stamps by their title attribute, so every freetext element here is expected
            ' to carry a title.
            For Each stamp As System.Xml.Linq.XElement In stamps.Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                            Return x.Attribute("title").Value = "SELVOLIO_EINGANGSSTEMPEL"
                                                                        End Function)
                For Each g As System.Xml.Linq.XElement In stamp.Descendants().Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                        Return x.Name.LocalName = "contents"
                                                                                    End Function)
                    ' Every contents element under a matching stamp gets the new text, so the date
                    ' of an existing stamp is replaced rather than duplicated.
                    g.Value = "EINGEGANGEN: " & stampDate
                Next
            Next
            ' Overwrites the same XFDF file in place.
            fdfDoc.Save(xfdf)
            CreateReceiptStamp = xfdf
        Else
            PDFNet.Initialize(PDFTronKey)
            Using doc As New pdftron.PDF.PDFDoc(pdfFileName)
                doc.InitSecurityHandler()

                Dim rect As pdftron.PDF.Rect
                ' The document is attached to a WPF viewer and read back through GetDoc; the
                ' annotation is created on that returned document, and the viewer is disposed in
                ' the Finally block.
                Dim pdfView As New pdftron.PDF.PDFViewWPF

                Try
                    'get page 1 from the document
                    Dim page As Page = doc.GetPage(pageIndex)
                    ' The profile value has the form "x;y;..." with the default "380;820;1"; only
                    ' the first two parts are read, and they are parsed with the current culture's
                    ' number format.
                    Dim lStamp As String = RARuntime.Instance.RAGetProfile("E-Akte", "EingStempPosExt", "380;820;1", "Global.ini")
                    If Not String.IsNullOrEmpty(lStamp) AndAlso lStamp.Split(lSplitChar).Count >= 2 Then
                        Dim posXY As String() = lStamp.Split(lSplitChar)
                        posX = Convert.ToDouble(posXY(0))
                        posY = Convert.ToDouble(posXY(1))
                    End If

                    pdfView.SetDoc(doc)
                    Using pDoc As PDF.PDFDoc = pdfView.GetDoc()
                        '' Create  annotations on the page using the pdftron.PDF API
                        rect = New pdftron.PDF.Rect(posX, posY, posX + 200, posY - 20)

                        Dim StampAnnots As New ArrayList

                        ' The rectangle runs from posX to posX+200 and from posY-20 to posY, so
                        ' with the defaults the box covers 380..580 horizontally and 800..820
                        ' vertically, hanging down from the anchor.
                        Using freeText As pdftron.PDF.Annots.FreeText = PDF.Annots.FreeText.Create(pDoc, rect)
                            ' Set the appearance
                            freeText.SetContents("EINGEGANGEN: " & stampDate)

                            ' Annotations generated programmatically will be static by default.
                            ' Call FreeText.RefreshAppearance to generate the appearance
                            ' stream replacing the necessity of calling Page.Flatten.

                            freeText.SetBorderStyle(New pdftron.PDF.Annot.BorderStyle(pdftron.PDF.Annot.BorderStyle.Style.e_solid, 0, 0, 0))


                            ' The last argument is the number of colour components, 3 for RGB.
                            freeText.SetTextColor(New pdftron.PDF.ColorPt(255, 0, 0), 3)
                            freeText.SetFontSize(14)

                            ' The title is what later lookups match on: the XML edit above,
                            ' StampExists, GetStampValue, and GetAnnotation, which copies it into
                            ' custom data.
                            freeText.SetTitle("SELVOLIO_EINGANGSSTEMPEL")
                            ' Must follow every setter, because the appearance stream is generated
                            ' from the contents and styles set at this point.
                            freeText.RefreshAppearance()
                            ' Attaches the annotation to page 1 of the document.
                            page.AnnotPushBack(freeText)

                            StampAnnots.Add(freeText)

                            ' FDFExtract exports only the annotations in the list, so the XFDF
                            ' holds just this new stamp.
                            Dim fdfAnnots As FDFDoc = pDoc.FDFExtract(StampAnnots)
                            ''Save fdf with annotations
                            If String.IsNullOrEmpty(xfdf) Then
                                ' Replaces every occurrence of the extension text in the path, so
                                ' "C:\a\b.pdf" becomes "C:\a\b.xfdf".
                                xfdf = pDoc.GetFileName()
                                fdfAnnots.SaveAsXFDF(pDoc.GetFileName.Replace(System.IO.Path.GetExtension(xfdf), ".xfdf"))
                            Else
                                fdfAnnots.SaveAsXFDF(xfdf)
                            End If

                        End Using
                    End Using
                Finally
                    ' Runs in Finally so the viewer is released even when reading the profile or
                    ' creating the annotation throws.
                    If Not pdfView Is Nothing Then
                        pdfView.Dispose()
                    End If
                End Try
            End Using
            CreateReceiptStamp = xfdf
        End If


    End Function


    ''' <summary>
    ''' Brings the four page-1 stamps (office name, receipt, deadline, resubmission) up to date and
    ''' exports them to XFDF. First, dates in an existing XFDF are rewritten and the file is merged
    ''' into the document. Then, for each stamp type, an annotation already in the document is
    ''' reused, or a new one is created. Finally, all collected annotations are exported. The PDF
    ''' file itself is not saved, and the return value follows the same path rules as
    ''' CreateReceiptStamp.
    ''' </summary>
    Public Shared Function CreateStamps(pdfFileName As String, xfdf As String, receiptStampDate As String, deadlineStampDate As String, resubmissionStampDate As String) As String
        Dim pageIndex As Integer = 1
        Dim posX As Double = 380
        Dim posY As Double = 820
        Dim lSplitChar() As Char = ";"
        Dim lSCComma() As Char = ","
        ' The receipt date falls back to today's date, but the deadline and resubmission dates
        ' fall back to an empty string, so those stamps then read just "FRIST: " or
        ' "WIEDERVORLAGE: ".
        If Not String.IsNullOrEmpty(receiptStampDate) Then
            Try
                receiptStampDate = Convert.ToDateTime(receiptStampDate).ToString("dd.MM.yy")
            Catch ex As Exception
                receiptStampDate = Now.ToString("dd.MM.yy")
            End Try
        Else
            receiptStampDate = Now.ToString("dd.MM.yy")
        End If
        If Not String.IsNullOrEmpty(deadlineStampDate) Then
            Try
                deadlineStampDate = Convert.ToDateTime(deadlineStampDate).ToString("dd.MM.yy")
            Catch ex As Exception
                deadlineStampDate = ""
            End Try
        Else
            deadlineStampDate = ""
        End If
        If Not String.IsNullOrEmpty(resubmissionStampDate) Then
            Try
                resubmissionStampDate = Convert.ToDateTime(resubmissionStampDate).ToString("dd.MM.yy")
            Catch ex As Exception
                resubmissionStampDate = ""
            End Try
        Else
            resubmissionStampDate = ""
        End If
        PDFNet.Initialize(PDFTronKey)

        Dim Pos As String
        Using doc As New pdftron.PDF.PDFDoc(pdfFileName)
            doc.InitSecurityHandler()
            ' Collects every annotation that will go into the exported XFDF, whether it was reused
            ' or newly created.
            Dim StampAnnots As New ArrayList
            Dim rect As pdftron.PDF.Rect
            Dim pdfView As New pdftron.PDF.PDFViewWPF

            Try
                'get page 1 from the document
                Dim page As Page = doc.GetPage(pageIndex)

                ' The office name is read from Stamp.ini under the user data path; a non-empty
                ' value turns on the office stamp and raises the default receipt anchor.
                Dim KzlStamp As String = RARuntime.Instance.RAGetProfile("Allgemein", "Kanzleiname", String.Empty, IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"))

                ' Y 837 leaves room for the office box above the receipt box, which is then
                ' shifted down to about the old 820 anchor.
                If Not String.IsNullOrEmpty(KzlStamp) Then
                    posX = 380
                    posY = 837
                End If
                ' The default "x;y" string is built from the current values, for example "380;837"
                ' when an office name is set, so an empty profile keeps that anchor.
                Pos = RARuntime.Instance.RAGetProfile("Posteingang", "Position", posX & ";" & posY, IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"))
                If Not String.IsNullOrEmpty(Pos) AndAlso Pos.Split(lSplitChar).Count >= 2 Then
                    Dim posXY As String() = Pos.Split(lSplitChar)
                    posX = Convert.ToDouble(posXY(0))
                    posY = Convert.ToDouble(posXY(1))
                End If
                pdfView.SetDoc(doc)
                Using pDoc As PDF.PDFDoc = pdfView.GetDoc()
                    ' Only an existing XFDF is merged; otherwise every stamp is looked up in or
                    ' added to the document alone.
                    If (Not String.IsNullOrEmpty(xfdf)) AndAlso System.IO.File.Exists(xfdf) Then
                        'Abfrage, ob schon ein Annot-Objekt vom Typ FreeText im vorhandenen XFDF-Dokument ist. Es darf auch kein Fremdstempel sein.
                        'Dann muss das Datum nur verändert werden.
                        Dim fdfDoc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(xfdf)
                        Dim stamps As IEnumerable(Of System.Xml.Linq.XElement) = fdfDoc.Root.Element(System.Xml.Linq.XName.Get("annots", "http://ns.adobe.com/xfdf/")).Elements(System.Xml.Linq.XName.Get("freetext", "http://ns.adobe.com/xfdf/"))
                        'Abfrage auf REE-Stempel
                        Dim lBereitsreceipt As Boolean = False
                        ' trn-custom-data elements store custom data as a JSON-like string in
                        ' their bytes attribute. Stripping braces and quotes and splitting on
                        ' commas turns {"SELVOLIO-ID":"SELVOLIO_EINGANGSSTEMPEL"} into the single
                        ' token SELVOLIO-ID:SELVOLIO_EINGANGSSTEMPEL.
                        For Each da2 As System.Xml.Linq.XElement In stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                                                                  Return g.Name.LocalName = "trn-custom-data"
                                                                                              End Function)


                            Dim lstamptype As String() = da2.Attribute("bytes").Value.Replace("{", "").Replace("}", "").Replace("""", "").Split(lSCComma)
                            For Each lBox As String In lstamptype
                                If lBox = "SELVOLIO-ID:SELVOLIO_EINGANGSSTEMPEL" Then
                                    ' The parent of trn-custom-data is the freetext element, so
                                    ' its contents descendants carry the visible text.
                                    For Each g As System.Xml.Linq.XElement In da2.Parent.Descendants().Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                                                 Return x.Name.LocalName = "contents"
                                                                                                             End Function)
                                        g.Value = "EINGEGANGEN: " & receiptStampDate
                                        lBereitsreceipt = True
                                    Next
                                End If
                            Next
                        Next
                        ' Title matching is tried only when no custom-data match was found and at
                        ' least one title element exists somewhere under the freetext elements.
                        If lBereitsreceipt = False Then
                            If stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                            Return g.Name.LocalName = "title"
                                                        End Function).Count > 0 Then
                                For Each stamp As System.Xml.Linq.XElement In stamps.Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                                Return x.Attribute("title").Value = "SELVOLIO_EINGANGSSTEMPEL"
                                                                                            End Function)
                                    For Each g As System.Xml.Linq.XElement In stamp.Descendants().Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                                            Return x.Name.LocalName = "contents"
                                                                                                        End Function)
                                        g.Value = "EINGEGANGEN: " & receiptStampDate
                                    Next
                                Next

                            End If
                        End If

                        ' The deadline stamp goes through the same two steps: custom data first,
                        ' then a fallback to the title attribute.
                        Dim lBereitsdeadLine As Boolean = False
                        'Abfrage auf FRI-Stempel
                        For Each da2 As System.Xml.Linq.XElement In stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                                                                  Return g.Name.LocalName = "trn-custom-data"
                                                                                              End Function)

                            Dim lTypestampdeadLine As String() = da2.Attribute("bytes").Value.Replace("{", "").Replace("}", "").Replace("""", "").Split(lSCComma)
                            For Each lBox As String In lTypestampdeadLine
                                If lBox = "SELVOLIO-ID:SELVOLIO_FRISTSTEMPEL" Then
                                    For Each g4 As System.Xml.Linq.XElement In da2.Parent.Descendants().Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                                                                                  Return g.Name.LocalName = "contents"
                                                                                                              End Function)
                                        g4.Value = "FRIST: " & deadlineStampDate
                                        lBereitsdeadLine = True
                                    Next
                                End If
                            Next
                        Next


                        If lBereitsdeadLine = False Then
                            If stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                            Return g.Name.LocalName = "title"
                                                        End Function).Count > 0 Then
                                For Each stampdeadLine As System.Xml.Linq.XElement In stamps.Where(Function(stamp As System.Xml.Linq.XElement) As Boolean
                                                                                                       Return stamp.Attribute("title").Value = "SELVOLIO_FRISTSTEMPEL"
                                                                                                   End Function)
                                    For Each g As System.Xml.Linq.XElement In stampdeadLine.Descendants().Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                                                    Return x.Name.LocalName = "contents"
                                                                                                                End Function)
                                        g.Value = "FRIST: " & deadlineStampDate
                                    Next
                                Next

                            End If
                        End If

                        'Abfrage auf WDV-Stempel
                        For Each da8 As System.Xml.Linq.XElement In stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                                                                  Return g.Name.LocalName = "trn-custom-data"
                                                                                              End Function)

                            ' Every resubmission stamp found through custom data gets the new
                            ' date, without setting a flag.
                            Dim lTypestampresubmission As String() = da8.Attribute("bytes").Value.Replace("{", "").Replace("}", "").Replace("""", "").Split(lSCComma)
                            For Each lBox As String In lTypestampresubmission
                                If lBox = "SELVOLIO-ID:SELVOLIO_WIEDERVORLAGENSTEMPEL" Then
                                    For Each g8 As System.Xml.Linq.XElement In da8.Parent.Descendants().Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                                                                                  Return g.Name.LocalName = "contents"
                                                                                                              End Function)
                                        g8.Value = "WIEDERVORLAGE: " & resubmissionStampDate
                                    Next
                                End If
                            Next
                        Next

                        If lBereitsreceipt = False Then
                            If stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                            Return g.Name.LocalName = "title"
                                                        End Function).Count > 0 Then
                                For Each stampresubmission As System.Xml.Linq.XElement In stamps.Where(Function(stamp As System.Xml.Linq.XElement) As Boolean
                                                                                                           Return stamp.Attribute("title").Value = "SELVOLIO_WIEDERVORLAGENSTEMPEL"
                                                                                                       End Function)
                                    For Each g As System.Xml.Linq.XElement In stampresubmission.Descendants().Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                                                        Return x.Name.LocalName = "contents"
                                                                                                                    End Function)
                                        g.Value = "WIEDERVORLAGE: " & resubmissionStampDate
                                    Next
                                Next

                            End If
                        End If
                        ' Must be saved before CreateFromXFDF, which reads the file from disk
                        ' rather than the in-memory XML.
                        fdfDoc.Save(xfdf)

                        ' FDFMerge copies the updated annotations into the document, so the
                        ' GetAnnotation calls below find and reuse them instead of creating
                        ' duplicates.
                        Dim StampAnnotNew As pdftron.FDF.FDFDoc = New pdftron.FDF.FDFDoc(pdftron.FDF.FDFDoc.CreateFromXFDF(xfdf))
                        pDoc.FDFMerge(StampAnnotNew)
                    End If

                    '' Create  annotations on the page using the pdftron.PDF API
                    rect = New pdftron.PDF.Rect(posX, posY, posX + 200, posY - 19)

                    ' The office stamp is only added when a name is configured; it carries custom
                    ' data but no title, so GetAnnotation finds it through custom data.
                    If Not String.IsNullOrEmpty(KzlStamp) Then
                        Using freeText As pdftron.PDF.Annots.FreeText = PDF.Annots.FreeText.Create(pDoc, rect)
                            ' Set the appearance
                            freeText.SetBorderEffectIntensity(0)
                            freeText.SetContents(KzlStamp)
                            ' Only the font name comes from the profile, defaulting to Helv; size
                            ' and colours are fixed below.
                            Dim FontName As String = RARuntime.Instance.RAGetProfile("Allgemein", "FontName", "Helv", IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"))
                            Dim FontSize As String = "14.0"
                            Dim FontColor As String = "68,114,196"
                            Dim BorderWidth As Integer = 2
                            Dim BorderColor As String = "68,114,196"

                            Dim BorderColorPT As New pdftron.PDF.ColorPt
                            Dim FontColorPT As New pdftron.PDF.ColorPt
                            freeText.SetBorderStyle(New pdftron.PDF.Annot.BorderStyle(pdftron.PDF.Annot.BorderStyle.Style.e_solid, BorderWidth, BorderWidth, BorderWidth))
                            ' Each colour is a "r,g,b" string of 0-255 values scaled to 0-1;
                            ' "68,114,196" gives about 0.267, 0.447 and 0.769.
                            BorderColorPT.Set(Convert.ToInt32(BorderColor.Split(",")(0)) / 255, Convert.ToInt32(BorderColor.Split(",")(1)) / 255, Convert.ToInt32(BorderColor.Split(",")(2)) / 255)
                            freeText.SetLineColor(BorderColorPT, 3)
                            FontColorPT.Set(Convert.ToInt32(FontColor.Split(",")(0)) / 255, Convert.ToInt32(FontColor.Split(",")(1)) / 255, Convert.ToInt32(FontColor.Split(",")(2)) / 255)
                            freeText.SetTextColor(FontColorPT, 3)
                            freeText.SetFontSize(Convert.ToDouble(FontSize))
                            ' Quadding value 1 centres the text horizontally, following the PDF Q
                            ' convention (0 left, 1 centred, 2 right).
                            freeText.SetQuaddingFormat(1)
                            ' Builds a PDF default-appearance string from BorderColor's
                            ' components, such as "0.266666666666667 0.447058823529412
                            ' 0.768627450980392 rg /Helv 14.0 Tf ". Commas become dots so that
                            ' cultures with a decimal comma still produce valid PDF numbers.
                            freeText.SetDefaultAppearance((Convert.ToInt32(BorderColor.Split(",")(0)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(1)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(2)) / 255).ToString.Replace(",", ".") & " rg /" & FontName & " " & FontSize & " Tf ")
                            ' This custom-data key and value are what StampExists, GetStampValue
                            ' and GetAnnotation look for.
                            freeText.SetCustomData("SELVOLIO-ID", "SELVOLIO_OFFICESTEMPEL")

                            ' Annotations generated programmatically will be static by default.
                            ' Call FreeText.RefreshAppearance to generate the appearance
                            ' stream replacing the necessity of calling Page.Flatten.

                            freeText.RefreshAppearance()
                            page.AnnotPushBack(freeText)
                            ' Re-found through its custom data, so the list holds the annotation
                            ' as stored in the document.
                            StampAnnots.Add(GetAnnotation(pDoc, "SELVOLIO_OFFICESTEMPEL"))
                            ' Moves the next box down 17 points (19 minus 2). With the office box
                            ' at 837..818, the receipt box lands at 820..801, overlapping it by 2
                            ' points.
                            rect = New pdftron.PDF.Rect(rect.x1, rect.y1 - 19 + 2, rect.x2, rect.y2 - 19 + 2)
                        End Using
                    End If

                    ' A receipt stamp already in the document, for example one merged from the
                    ' XFDF, is exported as it is, and its text comes only from the XML edits
                    ' above.
                    Dim receipt As pdftron.PDF.Annot = GetAnnotation(pDoc, "SELVOLIO_EINGANGSSTEMPEL")
                    If Not receipt Is Nothing Then
                        StampAnnots.Add(receipt)
                    Else

                        ' A new receipt box uses the current rectangle: the configured anchor, or
                        ' the shifted one below the office stamp.
                        Using freeText As pdftron.PDF.Annots.FreeText = PDF.Annots.FreeText.Create(pDoc, rect)
                            ' Set the appearance
                            Dim FontName As String = "Helv"
                            Dim FontSize As String = "14.0"
                            ' The receipt text colour is red; the frame uses the same blue tone as
                            ' the other stamps.
                            Dim FontColor As String = "255,0,0"
                            Dim BorderWidth As Integer = 2
                            Dim BorderColor As String = "68,114,196"

                            Dim BorderColorPT As New pdftron.PDF.ColorPt
                            Dim FontColorPT As New pdftron.PDF.ColorPt
                            freeText.SetBorderEffectIntensity(0)
                            freeText.SetContents("EINGEGANGEN: " & receiptStampDate)
                            freeText.SetBorderStyle(New pdftron.PDF.Annot.BorderStyle(pdftron.PDF.Annot.BorderStyle.Style.e_solid, BorderWidth, BorderWidth, BorderWidth))
                            BorderColorPT.Set(Convert.ToInt32(BorderColor.Split(",")(0)) / 255, Convert.ToInt32(BorderColor.Split(",")(1)) / 255, Convert.ToInt32(BorderColor.Split(",")(2)) / 255)
                            freeText.SetLineColor(BorderColorPT, 3)
                            FontColorPT.Set(Convert.ToInt32(FontColor.Split(",")(0)) / 255, Convert.ToInt32(FontColor.Split(",")(1)) / 255, Convert.ToInt32(FontColor.Split(",")(2)) / 255)
                            freeText.SetTextColor(FontColorPT, 3)
                            freeText.SetFontSize(Convert.ToDouble(FontSize))
                            freeText.SetDefaultAppearance((Convert.ToInt32(BorderColor.Split(",")(0)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(1)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(2)) / 255).ToString.Replace(",", ".") & " rg /" & FontName & " " & FontSize & " Tf ")
                            freeText.SetCustomData("SELVOLIO-ID", "SELVOLIO_EINGANGSSTEMPEL")

                            ' Annotations generated programmatically will be static by default.
                            ' Call FreeText.RefreshAppearance to generate the appearance
                            ' stream replacing the necessity of calling Page.Flatten.

                            freeText.RefreshAppearance()
                            page.AnnotPushBack(freeText)
                            StampAnnots.Add(GetAnnotation(pDoc, "SELVOLIO_EINGANGSSTEMPEL"))
                        End Using
                    End If

                    ' The deadline stamp is reused when present; otherwise its position comes from
                    ' the Frist section of Stamp.ini.
                    Dim deadLine As pdftron.PDF.Annot = GetAnnotation(pDoc, "SELVOLIO_FRISTSTEMPEL")

                    If Not deadLine Is Nothing Then
                        StampAnnots.Add(deadLine)
                    Else
                        Pos = RARuntime.Instance.RAGetProfile("Frist", "Position", "380;786", IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"))

                        ' posX and posY keep the values from the receipt anchor when the profile
                        ' value has fewer than two parts.
                        If Not String.IsNullOrEmpty(Pos) And Pos.Split(lSplitChar).Count >= 2 Then
                            posX = Convert.ToDouble(Pos.Split(lSplitChar)(0))
                            posY = Convert.ToDouble(Pos.Split(lSplitChar)(1))
                        End If
                        ' With the defaults, the deadline box covers 786..767, the resubmission
                        ' box 803..784 and the receipt box 820..801, each overlapping its
                        ' neighbour by 2 points.
                        rect = New pdftron.PDF.Rect(posX, posY, posX + 200, posY - 19)


                        Using freeText As pdftron.PDF.Annots.FreeText = PDF.Annots.FreeText.Create(pDoc, rect)
                            ' Set the appearance
                            freeText.SetBorderEffectIntensity(0)
                            freeText.SetContents("FRIST: " & deadlineStampDate)
                            Dim FontName As String = "Helv"
                            Dim FontSize As String = "14.0"
                            Dim FontColor As String = "255,0,0"
                            Dim BorderWidth As Integer = 2
                            Dim BorderColor As String = "68,114,196"

                            Dim BorderColorPT As New pdftron.PDF.ColorPt
                            Dim FontColorPT As New pdftron.PDF.ColorPt
                            freeText.SetBorderStyle(New pdftron.PDF.Annot.BorderStyle(pdftron.PDF.Annot.BorderStyle.Style.e_solid, BorderWidth, BorderWidth, BorderWidth))
                            BorderColorPT.Set(Convert.ToInt32(BorderColor.Split(",")(0)) / 255, Convert.ToInt32(BorderColor.Split(",")(1)) / 255, Convert.ToInt32(BorderColor.Split(",")(2)) / 255)
                            freeText.SetLineColor(BorderColorPT, 3)
                            FontColorPT.Set(Convert.ToInt32(FontColor.Split(",")(0)) / 255, Convert.ToInt32(FontColor.Split(",")(1)) / 255, Convert.ToInt32(FontColor.Split(",")(2)) / 255)
                            freeText.SetTextColor(FontColorPT, 3)
                            freeText.SetFontSize(Convert.ToDouble(FontSize))
                            freeText.SetDefaultAppearance((Convert.ToInt32(BorderColor.Split(",")(0)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(1)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(2)) / 255).ToString.Replace(",", ".") & " rg /" & FontName & " " & FontSize & " Tf ")
                            freeText.SetCustomData("SELVOLIO-ID", "SELVOLIO_FRISTSTEMPEL")

                            ' Annotations generated programmatically will be static by default.
                            ' Call FreeText.RefreshAppearance to generate the appearance
                            ' stream replacing the necessity of calling Page.Flatten.

                            page.AnnotPushBack(freeText)
                            ' Here the appearance is regenerated after the annotation has been
                            ' attached to the page.
                            freeText.RefreshAppearance()
                            StampAnnots.Add(GetAnnotation(pDoc, "SELVOLIO_FRISTSTEMPEL"))
                        End Using
                    End If

                    ' The resubmission stamp is reused when present; otherwise it is created at
                    ' the Wiedervorlage position with blue text.
                    Dim resubmission As pdftron.PDF.Annot = GetAnnotation(pDoc, "SELVOLIO_WIEDERVORLAGENSTEMPEL")
                    If Not resubmission Is Nothing Then
                        StampAnnots.Add(resubmission)
                    Else
                        ' The default "380;803" places this box between the receipt and deadline
                        ' boxes.
                        Pos = RARuntime.Instance.RAGetProfile("Wiedervorlage", "Position", "380;803", IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"))

                        If Not String.IsNullOrEmpty(Pos) AndAlso Pos.Split(lSplitChar).Count >= 2 Then
                            posX = Convert.ToDouble(Pos.Split(lSplitChar)(0))
                            posY = Convert.ToDouble(Pos.Split(lSplitChar)(1))
                        End If
                        rect = New pdftron.PDF.Rect(posX, posY, posX + 200, posY - 19)


                        Using freeText As pdftron.PDF.Annots.FreeText = PDF.Annots.FreeText.Create(pDoc, rect)
                            ' Set the appearance
                            freeText.SetBorderEffectIntensity(0)
                            freeText.SetContents("WIEDERVORLAGE: " & resubmissionStampDate)
                            Dim FontName As String = "Helv"
                            Dim FontSize As String = "14.0"
                            Dim FontColor As String = "68,114,196"
                            Dim BorderWidth As Integer = 2
                            Dim BorderColor As String = "68,114,196"

                            Dim BorderColorPT As New pdftron.PDF.ColorPt
                            Dim FontColorPT As New pdftron.PDF.ColorPt
                            freeText.SetBorderStyle(New pdftron.PDF.Annot.BorderStyle(pdftron.PDF.Annot.BorderStyle.Style.e_solid, BorderWidth, BorderWidth, BorderWidth))
                            BorderColorPT.Set(Convert.ToInt32(BorderColor.Split(",")(0)) / 255, Convert.ToInt32(BorderColor.Split(",")(1)) / 255, Convert.ToInt32(BorderColor.Split(",")(2)) / 255)
                            freeText.SetLineColor(BorderColorPT, 3)
                            FontColorPT.Set(Convert.ToInt32(FontColor.Split(",")(0)) / 255, Convert.ToInt32(FontColor.Split(",")(1)) / 255, Convert.ToInt32(FontColor.Split(",")(2)) / 255)
                            freeText.SetTextColor(FontColorPT, 3)
                            freeText.SetFontSize(Convert.ToDouble(FontSize))
                            freeText.SetDefaultAppearance((Convert.ToInt32(BorderColor.Split(",")(0)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(1)) / 255).ToString.Replace(",", ".") & " " & (Convert.ToInt32(BorderColor.Split(",")(2)) / 255).ToString.Replace(",", ".") & " rg /" & FontName & " " & FontSize & " Tf ")
                            freeText.SetCustomData("SELVOLIO-ID", "SELVOLIO_WIEDERVORLAGENSTEMPEL")

                            ' Annotations generated programmatically will be static by default.
                            ' Call FreeText.RefreshAppearance to generate the appearance
                            ' stream replacing the necessity of calling Page.Flatten.

                            page.AnnotPushBack(freeText)
                            freeText.RefreshAppearance()
                            StampAnnots.Add(GetAnnotation(pDoc, "SELVOLIO_WIEDERVORLAGENSTEMPEL"))
                        End Using
                    End If

                    ''Save fdf with annotations
                    Dim fdfAnnots As FDFDoc = pDoc.FDFExtract(StampAnnots)
                    ' All collected stamps are exported in one XFDF. When xfdf was empty, the file
                    ' is written beside the PDF with the extension replaced, and the PDF path
                    ' becomes the return value.
                    If String.IsNullOrEmpty(xfdf) Then
                        xfdf = pDoc.GetFileName()
                        fdfAnnots.SaveAsXFDF(pDoc.GetFileName.Replace(System.IO.Path.GetExtension(xfdf), ".xfdf"))
                    Else

                        fdfAnnots.SaveAsXFDF(xfdf)
                    End If

                End Using
            Finally
                ' Releases the viewer even if profile reading, the XML edits or annotation
                ' creation throws.
                If Not pdfView Is Nothing Then
                    pdfView.Dispose()
                End If
            End Try
        End Using
        CreateStamps = xfdf

    End Function


    ''' <summary>
    ''' These three wrappers differ only in the identifier they pass to StampExists.
    ''' </summary>
    Public Shared Function ReceiptStampExists(xfdf As String) As Boolean
        ReceiptStampExists = StampExists(xfdf, "SELVOLIO_EINGANGSSTEMPEL")
    End Function

    Public Shared Function DeadlineStampExists(xfdf As String) As Boolean
        DeadlineStampExists = StampExists(xfdf, "SELVOLIO_FRISTSTEMPEL")
    End Function

    Public Shared Function ResubmissionStampExists(xfdf As String) As Boolean
        ResubmissionStampExists = StampExists(xfdf, "SELVOLIO_WIEDERVORLAGENSTEMPEL")
    End Function

    ''' <summary>
    ''' These wrappers return the stamp text with its label removed, for example "EINGEGANGEN: "
    ''' followed by a date yields just the date text.
    ''' </summary>
    Public Shared Function GetReceiptStampValue(xfdf As String) As String
        GetReceiptStampValue = GetStampValue(xfdf, "SELVOLIO_EINGANGSSTEMPEL", "EINGEGANGEN")
    End Function

    Public Shared Function GetResubmissionStampValue(xfdf As String) As String
        GetResubmissionStampValue = GetStampValue(xfdf, "SELVOLIO_WIEDERVORLAGENSTEMPEL", "WIEDERVORLAGE")
    End Function

    Public Shared Function GetDeadlineStampValue(xfdf As String) As String
        GetDeadlineStampValue = GetStampValue(xfdf, "SELVOLIO_FRISTSTEMPEL", "FRIST")
    End Function


    ''' <summary>
    ''' Returns True when a freetext element in the XFDF matches the name, either by its title
    ''' attribute or by a "SELVOLIO-ID:" custom-data token. A missing or empty path returns False
    ''' without reading anything.
    ''' </summary>
    Private Shared Function StampExists(xfdf As String, annotationName As String) As Boolean

        If (Not String.IsNullOrEmpty(xfdf)) AndAlso System.IO.File.Exists(xfdf) Then
            Dim fdfDoc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(xfdf)
            Dim stamps As IEnumerable(Of System.Xml.Linq.XElement) = fdfDoc.Root.Element(System.Xml.Linq.XName.Get("annots", "http://ns.adobe.com/xfdf/")).Elements(System.Xml.Linq.XName.Get("freetext", "http://ns.adobe.com/xfdf/"))
            ' The title pass runs only when some title element exists; if it finds no match, the
            ' custom-data pass below still runs.
            If stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                            Return g.Name.LocalName = "title"
                                        End Function).Count > 0 Then
                For Each stamp As System.Xml.Linq.XElement In stamps.Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                               Return x.Attribute("title").Value = annotationName
                                                                           End Function)
                    ' The loop body runs only for a matching element, so reaching it means the
                    ' first match was found.
                    StampExists = True
                    Exit Function
                Next

            End If
            For Each stamp As System.Xml.Linq.XElement In stamps.Descendants().Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                                                         Return g.Name.LocalName = "trn-custom-data"
                                                                                     End Function)
                ' Parsed the same way as in CreateStamps, by stripping braces and quotes and
                ' splitting on commas into "key:value" tokens.
                Dim st As String() = stamp.Attribute("bytes").Value.Replace("{", "").Replace("}", "").Replace("""", "").Split(splitCharComma)
                For Each lBox As String In st

                    If lBox = "SELVOLIO-ID:" & annotationName Then
                        StampExists = True
                        Exit Function
                    End If

                Next
            Next
        End If
        ' Reached when the file is absent or neither pass matched.
        StampExists = False


    End Function


    ''' <summary>
    ''' Reads the text of a stamp from the XFDF, trying the title attribute first and then custom
    ''' data, and returns the first contents element found. Empty string means no file or no match.
    ''' </summary>
    Private Shared Function GetStampValue(xfdf As String, annotationName As String, annotationText As String) As String

        If (Not String.IsNullOrEmpty(xfdf)) AndAlso System.IO.File.Exists(xfdf) Then
            Dim fdfDoc As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(xfdf)
            Dim stamps As IEnumerable(Of System.Xml.Linq.XElement) = fdfDoc.Root.Element(System.Xml.Linq.XName.Get("annots", "http://ns.adobe.com/xfdf/")).Elements(System.Xml.Linq.XName.Get("freetext", "http://ns.adobe.com/xfdf/"))
            If stamps.Descendants.Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                            Return g.Name.LocalName = "title"
                                        End Function).Count > 0 Then
                For Each stamp As System.Xml.Linq.XElement In stamps.Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                               Return x.Attribute("title").Value = annotationName
                                                                           End Function)
                    For Each g As System.Xml.Linq.XElement In stamp.Descendants().Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                            Return x.Name.LocalName = "contents"
                                                                                        End Function)
                        ' Upper-cases the text, removes every occurrence of the label and every
                        ' colon, then trims; "Frist: x" becomes "X". The label is passed in upper
                        ' case so that it still matches after ToUpper.
                        GetStampValue = g.Value.ToUpper.Replace(annotationText, "").Replace(":", "").Trim
                        Exit Function
                    Next
                Next

            End If

            For Each stamp As System.Xml.Linq.XElement In stamps.Descendants().Where(Function(g As System.Xml.Linq.XElement) As Boolean
                                                                                         Return g.Name.LocalName = "trn-custom-data"
                                                                                     End Function)
                Dim st As String() = stamp.Attribute("bytes").Value.Replace("{", "").Replace("}", "").Replace("""", "").Split(splitCharComma)
                For Each lBox As String In st

                    If lBox = "SELVOLIO-ID:" & annotationName Then
                        ' Walks up to the freetext parent to reach the contents of the element
                        ' whose custom data matched.
                        For Each g As System.Xml.Linq.XElement In stamp.Parent.Descendants().Where(Function(x As System.Xml.Linq.XElement) As Boolean
                                                                                                       Return x.Name.LocalName = "contents"
                                                                                                   End Function)
                            GetStampValue = g.Value.ToUpper.Replace(annotationText, "").Replace(":", "").Trim
                            Exit Function
                        Next
                    End If

                Next
            Next
        End If
        GetStampValue = String.Empty

    End Function

    ''' <summary>
    ''' Scans all pages in order, and their annotations by index, for the first FreeText whose title
    ''' or "SELVOLIO-ID" custom data equals the name; returns Nothing if none match. A title match
    ''' also writes the custom data onto that annotation, so a stamp found by title carries the ID
    ''' when it is exported.
    ''' </summary>
    Private Shared Function GetAnnotation(ByVal doc As PDFDoc, ByVal annotationName As String) As pdftron.PDF.Annot

        Dim pageCount = doc.GetPageCount
        For i = 1 To pageCount
            For j = 0 To doc.GetPage(i).GetNumAnnots - 1
                Dim annot As pdftron.PDF.Annot = doc.GetPage(i).GetAnnot(j)
                If annot.GetType() = pdftron.PDF.Annot.Type.e_FreeText Then
                    ' Wraps the same annotation as FreeText so that its title and custom data can
                    ' be read.
                    Dim freeTextannot As New pdftron.PDF.Annots.FreeText(doc.GetPage(i).GetAnnot(j))
                    If freeTextannot.GetTitle = annotationName Then
                        freeTextannot.SetCustomData("SELVOLIO-ID", annotationName)
                        GetAnnotation = annot
                        Exit Function
                    End If
                    ' Checked only when the title did not match, which covers stamps created with
                    ' SetCustomData and no title.
                    If freeTextannot.GetCustomData("SELVOLIO-ID") = annotationName Then
                        GetAnnotation = annot
                        Exit Function
                    End If
                End If
            Next
        Next
        GetAnnotation = Nothing

    End Function

    ''' <summary>
    ''' Returns a bitmap the size of the measured text, holding only a background fill, an optional
    ''' 2-pixel frame and an optional underline; the text itself is stamped separately. The first
    ''' 1x1 bitmap exists only to get a Graphics object for measuring.
    ''' </summary>
    Private Shared Function CreateBitmapImage(sImageText As String, font As System.Drawing.Font, textColor As Color, backColor As Color, border As Boolean) As Bitmap
        Dim objBmpImage As New Bitmap(1, 1)
        Dim intWidth As Integer
        Dim intHeight As Integer

        ' Create the Font object for the image text drawing.
        Dim media As New System.Drawing.Font(font.Name, font.Size, font.Style, GraphicsUnit.Pixel)

        ' Create a graphics object to measure the text's width and height.
        Dim objGraphics As Graphics = System.Drawing.Graphics.FromImage(objBmpImage)

        ' This is where the bitmap size is determined.
        intWidth = Convert.ToInt32(objGraphics.MeasureString(sImageText, media).Width)
        ' The measurement font uses GraphicsUnit.Pixel, so the point size is read as pixels.
        ' Convert.ToInt32 rounds the measured width and height to the nearest integer, with halves
        ' going to the even number.
        intHeight = Convert.ToInt32(objGraphics.MeasureString(sImageText, media).Height)

        ' Create the bmpImage again with the correct size for the text and font.
        objBmpImage = New Bitmap(objBmpImage, New System.Drawing.Size(intWidth, intHeight))

        ' Add the colors to the new bitmap.
        objGraphics = Graphics.FromImage(objBmpImage)

        ' Set Background color
        objGraphics.Clear(backColor)
        ' Draws the four edges in the line colour, so the frame matches the bitmap's measured
        ' size.
        If border = True Then
            objGraphics.DrawLine(New Pen(textColor, 2), New System.Drawing.Point(0, 0), New System.Drawing.Point(objBmpImage.Width, 0))
            objGraphics.DrawLine(New Pen(textColor, 2), New System.Drawing.Point(0, 0), New System.Drawing.Point(0, objBmpImage.Height))
            objGraphics.DrawLine(New Pen(textColor, 2), New System.Drawing.Point(objBmpImage.Width, 0), New System.Drawing.Point(objBmpImage.Width, objBmpImage.Height))
            objGraphics.DrawLine(New Pen(textColor, 2), New System.Drawing.Point(0, objBmpImage.Height), New System.Drawing.Point(objBmpImage.Width, objBmpImage.Height))
        End If

        ' The underline is driven by the GDI font's Underline flag. It is drawn 3 pixels above the
        ' bottom edge, from x=4 to 3 pixels short of the right edge.
        If font.Underline = True Then
            objGraphics.DrawLine(New Pen(textColor, 1), New System.Drawing.Point(4, objBmpImage.Height - 3), New System.Drawing.Point(objBmpImage.Width - 3, objBmpImage.Height - 3))
        End If

        '' Smooth graphics is nice
        objGraphics.SmoothingMode = SmoothingMode.AntiAlias
        objGraphics.TextRenderingHint = TextRenderingHint.AntiAlias
        objGraphics.Flush()
        Return (objBmpImage)
    End Function

    ''' <summary>
    ''' Removes Stamper-made stamps from every page and overwrites the source file, saved
    ''' linearized. Annotations such as the free-text stamps are not Stamper stamps, so this call
    ''' does not remove them.
    ''' </summary>
    Public Shared Sub DeleteAllStamps(pdfSourceFileName As String)
        PDFNet.Initialize(PDFTronKey)

        Dim pdfSourceDocument As New PDFDoc(pdfSourceFileName)
        pdfSourceDocument.InitSecurityHandler()
        Stamper.DeleteStamps(pdfSourceDocument, New PageSet(1, pdfSourceDocument.GetPageCount()))
        pdfSourceDocument.Save(pdfSourceFileName, SDFDoc.SaveOptions.e_linearized)
        pdfSourceDocument.Close()
        PDFNet.Terminate()
    End Sub

    ''' <summary>
    ''' Saves an encrypted copy in a new temporary folder, named by a GUID in upper-case "N" format,
    ''' and returns the copy's path; the source file is left as it was. Opening the copy then
    ''' requires the given user password, printing is allowed and content extraction is not.
    ''' </summary>
    Public Shared Function EncryptPDF(pdfSourceFileName As String, password As String) As String
        PDFNet.Initialize(PDFTronKey)

        Dim tmpPath As String = System.IO.Path.GetTempPath + "\\" + Guid.NewGuid.ToString("N").ToUpper

        System.IO.Directory.CreateDirectory(tmpPath)

        ' The copy keeps the source's base name with a lower-case ".pdf" extension, so a different
        ' folder for each call prevents name clashes.
        Dim s As String = tmpPath & "\" & System.IO.Path.GetFileNameWithoutExtension(pdfSourceFileName) & ".pdf"
        Using doc As PDFDoc = New PDFDoc(pdfSourceFileName)
            ' A False result means the source's own security could not be initialised, for example
            ' when it needs a password that is not supplied, so the method throws instead of
            ' writing a copy.
            If (Not doc.InitSecurityHandler()) Then
                Throw New Exception("PDFTron InitSecurityHandler error")
            End If

            Dim sh As New SDF.StdSecurityHandler
            ' Sets the password that will be needed to open the saved copy.
            sh.ChangeUserPassword(password)

            sh.SetPermission(SDF.SecurityHandler.Permission.e_print, True)
            sh.SetPermission(SDF.SecurityHandler.Permission.e_extract_content, False)

            ' The new handler replaces any security the source document had before it is written
            ' out.
            doc.SetSecurityHandler(sh)

            ' Encryption is applied when the file is written; option 0 means no further save
            ' flags.
            doc.Save(s, 0)
        End Using

        EncryptPDF = s
    End Function


End Class
