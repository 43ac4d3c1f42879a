' Console commands that build documents, forms, RTF text and lengths with the document library and
' print the results. BuildDocument produces the document used by doc-build, doc-json and the
' printing commands of Cmd034, and PrintPart walks a document's part tree depth first, one
' indented line per part. doc-json saves that document as JSON or restores one, doc-compare
' restores two files and compares them, and doc-rtf renders a table through RenderRtf. doc-form
' describes a fixed-layout form from BuildForm, printed by PrintElement as it recurses through
' rows, columns and containers. Numbers are parsed with the invariant culture, so '.' is the
' decimal separator.
Imports System.IO
Imports Selvolio.Common.Document
Imports C = Selvolio.Common.Document.Core
Imports D = Selvolio.Common.Document.Document
Imports F = Selvolio.Common.Document.Formular
Imports R = Selvolio.Common.Document.Rtf

''' <summary>Commands of 033_SelvolioCommonDocument: document model, JSON form, comparison, RTF writer, form model and lengths.</summary>
Public Module Cmd033

    <Command("doc-build", "<image-file> <title> [text...]  build a document (header, footer, signet, paragraphs, table, page break, image) and print its parts")>
    Public Function Build(args As String()) As Integer
        Need(args, 2, "doc-build <image-file> <title> [text...]")
        ' Arguments after the second become the texts, each one a body paragraph and a numbered
        ' table row; with none, the table has only its header.
        Dim doc = BuildDocument(args(0), args(1), args.Skip(2).ToArray())
        ' The page break and image are added after BuildDocument returns, so they follow
        ' everything else and appear only in doc-build's output, not in a document saved by
        ' doc-json.
        doc.Body.AddPageBreak()
        doc.Body.AddImage(args(0), C.Length2D.FromMillimeter(40, 20)).HorizontalAlignment = C.Alignment.Center
        PrintPart(doc, 0)
        Return 0
    End Function

    <Command("doc-json", "<save|load> <json-file> [<image-file> <title> [text...]]  save a built document as JSON, or restore one from JSON and print it")>
    Public Function Json(args As String()) As Integer
        Need(args, 2, "doc-json <save|load> <json-file> [<image-file> <title> [text...]]")
        ' Any first word other than 'save' loads; a save needs at least four arguments because the
        ' image and title follow the JSON file name.
        If args(0) = "save" Then
            Need(args, 4, "doc-json save <json-file> <image-file> <title> [text...]")
            Dim text = LibFactory.SerializeAsJson(BuildDocument(args(2), args(3), args.Skip(4).ToArray()))
            File.WriteAllText(args(1), text)
            Console.WriteLine(text)
        Else
            ' The restored document is printed through the same tree walk as doc-build, so a saved
            ' and reloaded document can be compared by eye.
            PrintPart(LibFactory.GetDocumentFromJson(File.ReadAllText(args(1))), 0)
        End If
        Return 0
    End Function

    <Command("doc-compare", "<json-file1> <json-file2>  restore two documents and compare them part by part")>
    Public Function Compare(args As String()) As Integer
        Need(args, 2, "doc-compare <json-file1> <json-file2>")
        Dim doc1 = LibFactory.GetDocumentFromJson(File.ReadAllText(args(0)))
        Dim doc2 = LibFactory.GetDocumentFromJson(File.ReadAllText(args(1)))
        Console.WriteLine("AreEqual: " & C.DocumentComparer.AreEqual(doc1, doc2))
        Return 0
    End Function

    <Command("doc-rtf", "<out-file> <portrait|landscape> <title> <header-cells> [row-cells...]  write an RTF table (cells separated by ';')")>
    Public Function Rtf(args As String()) As Integer
        Need(args, 4, "doc-rtf <out-file> <portrait|landscape> <title> <header-cells> [row-cells...]")
        ' Only the exact word 'landscape' gives a landscape page, and anything else is portrait;
        ' arguments from the fourth on are the rows, the first of them the header.
        Dim text = RenderRtf(If(args(1) = "landscape", R.RtfDocument.PageStyle.A4Landscape, R.RtfDocument.PageStyle.A4Portrait), args(2), args.Skip(3).ToArray())
        File.WriteAllText(args(0), text)
        Console.WriteLine(text)
        Return 0
    End Function

    <Command("doc-form", "<width-mm> <height-mm> <title> [label=value...]  describe a fixed-layout form and print its element tree")>
    Public Function Form(args As String()) As Integer
        Need(args, 3, "doc-form <width-mm> <height-mm> <title> [label=value...]")
        ' Width and height are in millimetres and parsed with the invariant culture, so '170.5'
        ' reads the same under any locale.
        Dim formular = BuildForm(Double.Parse(args(0), Globalization.CultureInfo.InvariantCulture), Double.Parse(args(1), Globalization.CultureInfo.InvariantCulture), args(2), args.Skip(3).ToArray())
        Console.WriteLine("Formular " & formular.PageContent.ToString() & ", page number " & formular.PrintPageNumber)
        PrintElement(formular.Content, 1)
        Return 0
    End Function

    <Command("doc-length", "<value> <unit> [<value> <unit>]  convert a length (Millimeter, Inch, Point, Document, Twip), add a second one, and take it as margins off an A4 page")>
    Public Function LengthJob(args As String()) As Integer
        Need(args, 2, "doc-length <value> <unit> [<value> <unit>]")
        Dim length = ParseLength(args(0), args(1))
        ' Every member of the unit enum is listed, each name padded to 11 characters before its
        ' value.
        For Each unit As C.LengthUnit In [Enum].GetValues(GetType(C.LengthUnit))
            Console.WriteLine(unit.ToString().PadRight(11) & length.GetValue(unit).ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        If args.Length >= 4 Then
            Dim other = ParseLength(args(2), args(3))
            Console.WriteLine("Sum        " & (length + other).ToString() & ", difference " & (length - other).ToString() & ", larger " & C.Length.Max(length, other).ToString())
            ' The two lengths are taken as the coordinates of one point, and its distance from
            ' Length2D.Zero is printed.
            Console.WriteLine("Distance   " & C.Length2DExtensions.DistanceTo(C.Length2D.Zero, New C.Length2D(length, other)).ToString())
        End If
        Dim page = New C.Rectangle(C.Length2D.Zero, C.Length2D.A4)
        ' Only the first length, not the sum, is given to Margins; the reduced A4 rectangle is
        ' then checked for room for a 100 x 100 mm box.
        Dim content = C.RectangleExtensions.RemoveMargins(page, New C.Margins(length))
        Console.WriteLine("A4 content " & content.ToString() & ", fits 100x100 mm: " & C.RectangleExtensions.CanInclude(content, C.Length2D.FromMillimeter(100, 100)))
        Return 0
    End Function

    ''' <summary>The document of doc-build and doc-json: header, footer, signet, settings, metadata, paragraphs and a table.</summary>
    Friend Function BuildDocument(image As String, title As String, texts As String()) As D.IDocument
        Dim doc = LibFactory.CreateDocument()
        doc.Metadata.Title = title
        doc.Metadata.Author = "Kanzlei"
        doc.Settings.ShowWatermark = True
        doc.Settings.UseEvenOddPaging = True
        doc.FontName.Value = "Verdana"
        doc.Header.AddText(C.Alignment.Near, C.Alignment.Center, title)
        doc.Header.AddImage(C.Alignment.Far, C.Alignment.Center, image, C.Length2D.FromMillimeter(20, 10))
        doc.Footer.AddPageNumber(C.Alignment.Far, C.Alignment.Far).Content.PageNumberFormat = "Seite %p"
        doc.AddSignet(image, C.Length2D.FromMillimeter(30, 30))
        Dim heading = doc.Body.AddParagraph()
        heading.AddText(title)
        heading.FontStyle.Value = C.FontStyle.Bold
        heading.FontSize.Set(4, C.ValueSource.Relative)
        heading.Foreground.Value = C.Color.FromArgb(255, 128, 0, 0)
        ' The table gets two columns, matching the two header texts and the two cells each row
        ' receives; rows are numbered from 1 while i counts from 0.
        Dim table = doc.Body.AddTable(2)
        table.ShowHeader = True
        table.Border = C.BorderLocations.All
        table.Header.AddText("Nr.")
        table.Header.AddText("Text")
        For i = 0 To texts.Length - 1
            ' The table was added to the body before this loop, so these paragraphs come after it
            ' in the body even though its rows are filled in the same loop.
            doc.Body.AddParagraph().AddText(texts(i))
            Dim row = table.AddRow()
            row.AddText((i + 1).ToString())
            row.AddText(texts(i))
        Next
        Return doc
    End Function

    ''' <summary>
    ''' Prints one line per part, indented two spaces per level, with the type name cut at the
    ''' backtick of a generic name and the properties of the first kind in the If chain that
    ''' matches, then recurses into the children. ITableCell is tested before ICell, so a part
    ''' matching both gets the table-cell line.
    ''' </summary>
    Private Sub PrintPart(part As D.IDocumentPartBase, depth As Integer)
        Dim info = ""
        If TypeOf part Is D.IDocument Then
            Dim doc = DirectCast(part, D.IDocument)
            info = $"title ""{doc.Metadata.Title}"", author ""{doc.Metadata.Author}"", watermark {doc.Settings.ShowWatermark} ""{doc.Settings.Watermark}"", even/odd {doc.Settings.UseEvenOddPaging}, signet {doc.PrintSignet}"
        ElseIf TypeOf part Is D.IText Then
            info = $"""{DirectCast(part, D.IText).Content}"" {part.FontName.ActualValue} {part.FontSize.ActualValue} {part.FontStyle.ActualValue} {part.Foreground.ActualValue}"
        ElseIf TypeOf part Is D.IImage Then
            Dim image = DirectCast(part, D.IImage)
            ' The bitmap from AsImage is disposed by Using once its size is read; the byte count
            ' comes from the raw data instead.
            Using bitmap = image.AsImage()
                info = $"{image.DesiredSize}, {bitmap.Width}x{bitmap.Height} px, {image.AsRawData().Length} bytes, {image.HorizontalAlignment}"
            End Using
        ElseIf TypeOf part Is D.ITable Then
            Dim table = DirectCast(part, D.ITable)
            info = $"{table.ColumnCount} columns, border {table.Border} {table.BorderThickness}, header {table.ShowHeader}"
        ElseIf TypeOf part Is D.ITableCell Then
            Dim cell = DirectCast(part, D.ITableCell)
            info = $"column {cell.ColumnIndex} span {cell.ColumnSpan}, padding {cell.Padding}"
        ElseIf TypeOf part Is D.ICell Then
            Dim cell = DirectCast(part, D.ICell)
            info = $"{cell.HorizontalContentAlignment}/{cell.VerticalContentAlignment}"
        ElseIf TypeOf part Is D.IPageNumber Then
            info = """" & DirectCast(part, D.IPageNumber).PageNumberFormat & """"
        End If
        Console.WriteLine(New String(" "c, 2 * depth) & part.GetType().Name.Split("`"c)(0) & If(info = "", "", " " & info))
        For Each child In part.Children
            PrintPart(child, depth + 1)
        Next
    End Sub

    ''' <summary>The RTF of doc-rtf: a bold title, an empty row and a table whose first row is the header; column widths come from the measured texts.</summary>
    Friend Function RenderRtf(pageStyle As R.RtfDocument.PageStyle, title As String, rows As String()) As String
        Dim document As New R.RtfDocument(pageStyle)
        Dim bold As New R.Style("Titel") With {.Bold = True, .FontSize = 14, .ForegroundColor = C.Color.FromArgb(255, 0, 0, 128)}
        document.AddParagraph(New R.Paragraph() With {.Content = title, .Style = bold})
        document.AddEmptyRow()
        ' The column count is the largest number of ';'-separated cells in any row: 'a;b' and
        ' 'c;d;e' give 3 columns. Max throws InvalidOperationException when there are no rows.
        Dim columns = rows.Max(Function(r) r.Split(";"c).Length)
        Dim table As New R.Table(columns) With {.Border = C.BorderLocations.All, .WidthStyle = R.Table.ColumnWidthStyle.Determine, .DefaultCellStyle = New R.Style("Zelle")}
        For i = 0 To rows.Length - 1
            ' Only the first row gets IsHeader and the bold style derived from the table's default
            ' cell style; later rows pass Nothing as their style. A row with fewer cells than the
            ' column count is passed on unchanged.
            table.AddRow(New R.Row(rows(i).Split(";"c), If(i = 0, New R.Style("Kopf", table.DefaultCellStyle) With {.Bold = True}, Nothing)) With {.IsHeader = (i = 0)})
        Next
        document.AddTable(table)
        Return document.RenderToString()
    End Function

    ''' <summary>The form of doc-form: a centred title, a row per label=value, check boxes, a line, a labeled column, two columns and a framed container.</summary>
    Friend Function BuildForm(widthMm As Double, heightMm As Double, title As String, fields As String()) As F.Formular
        ' The content area starts 20 mm from the left and top and has the given width and height
        ' in millimetres.
        Dim formular As New F.Formular(New C.Rectangle(C.Length2D.FromMillimeter(20, 20), C.Length.FromMillimeter(widthMm), C.Length.FromMillimeter(heightMm)))
        formular.PrintPageNumber = True
        Dim factory As New F.FormularFactory()
        Dim width = formular.Content.Width
        formular.Content.Add(factory.LabelCentered(width, title, FontStyle.Bold), C.Alignment.Center)
        For Each field In fields
            ' Each field splits at every '=': 'Name=Max' gives label Name and text Max, 'Name'
            ' alone gives an empty text box, and 'a=b=c' shows only 'b'.
            Dim parts = field.Split("="c)
            Dim row As New F.Row()
            row.Add(factory.Label(C.Length.Millimeter * 40, parts(0)))
            row.Add(factory.TextBox(width - C.Length.Millimeter * 40, If(parts.Length > 1, parts(1), "")))
            formular.Content.Add(row)
        Next
        formular.Content.Add(factory.CheckBoxLabel(width, "Rechtsschutz vorhanden", True))
        formular.Content.Add(New F.VerticalSpace(C.Length.Millimeter * 2))
        formular.Content.Add(factory.Line(width))
        Dim labeled = factory.LabeledColumnFromTotalWidth(width, "A")
        labeled.Content.Add(factory.TextBoxRightNoWrap(labeled.Content.Width, "1.234,56 EUR"))
        formular.Content.Add(labeled)
        ' Each fixed column takes half the content width, so together they span it.
        Dim left As New F.FixedWidthColumn(width / 2)
        left.Add(factory.AutoSizeLabel("Links"))
        Dim right As New F.FixedWidthColumn(width / 2)
        right.Add(factory.CheckBoxTextBox(width / 2, "Anlage", False))
        formular.Content.Add(New F.MultiColumn({left, right}))
        formular.Content.Add(factory.AsContainer(factory.AutoSizeLabel("Eingangsstempel"), True))
        Return formular
    End Function

    ''' <summary>
    ''' Prints one line per form element with the properties of every interface or base class it
    ''' matches, since these tests are separate Ifs rather than an ElseIf chain. It then recurses
    ''' through only the first matching container kind, and where carries the alignment or location
    ''' the parent's loop supplies. Column is tested before LabeledColumn and ContainerBase, so a
    ''' type that is several of these is walked as the first.
    ''' </summary>
    Private Sub PrintElement(element As F.IElement, depth As Integer, Optional where As String = "")
        Dim info = where
        If TypeOf element Is F.IWidth Then info &= " width " & DirectCast(element, F.IWidth).Width.ToString()
        If TypeOf element Is F.TextElement Then
            Dim text = DirectCast(element, F.TextElement)
            info &= $" ""{text.Text}"" {text.Font.Name} {text.Font.Size} {text.Font.Style} {text.Color}, padding {text.Padding}"
        End If
        If TypeOf element Is F.CheckBoxBase Then info &= $" checked {DirectCast(element, F.CheckBoxBase).IsChecked}, check {DirectCast(element, F.CheckBoxBase).CheckSize}"
        If TypeOf element Is F.HorizontalLine Then info &= " size " & DirectCast(element, F.HorizontalLine).Size.ToString()
        If TypeOf element Is F.VerticalSpace Then info &= " size " & DirectCast(element, F.VerticalSpace).Size.ToString()
        If TypeOf element Is F.LabeledColumn Then info &= $" label ""{DirectCast(element, F.LabeledColumn).LabelText}"" {DirectCast(element, F.LabeledColumn).LabelWidth}"
        If TypeOf element Is F.ContainerBase Then info &= " border " & DirectCast(element, F.ContainerBase).Border.Thickness.ToString()
        Console.WriteLine(New String(" "c, 2 * depth) & element.GetType().Name & info)
        If TypeOf element Is F.Column Then
            For Each e In DirectCast(element, F.Column).Elements
                PrintElement(e.Element, depth + 1, " [" & e.HorizontalAlignment.ToString() & "]")
            Next
        ElseIf TypeOf element Is F.Row Then
            For Each e In DirectCast(element, F.Row).Elements
                PrintElement(e.Element, depth + 1, " [" & e.VerticalAlignment.ToString() & "]")
            Next
        ElseIf TypeOf element Is F.MultiColumn Then
            For Each column In DirectCast(element, F.MultiColumn).Columns
                PrintElement(column, depth + 1)
            Next
        ElseIf TypeOf element Is F.LabeledColumn Then
            PrintElement(DirectCast(element, F.LabeledColumn).Content, depth + 1)
        ElseIf TypeOf element Is F.ContainerBase Then
            For Each e In DirectCast(element, F.ContainerBase).Content
                PrintElement(e.Element, depth + 1, " at " & e.Location.ToString())
            Next
        ElseIf TypeOf element Is F.CheckBoxBase Then
            PrintElement(DirectCast(element, F.CheckBoxBase).TextElement, depth + 1)
        End If
    End Sub

    Private Function ParseLength(value As String, unit As String) As C.Length
        ' The unit is matched against the enum names ignoring case, so 'inch' and 'Inch' both
        ' work; an unknown name throws ArgumentException.
        Return New C.Length(Double.Parse(value, Globalization.CultureInfo.InvariantCulture), DirectCast([Enum].Parse(GetType(C.LengthUnit), unit, True), C.LengthUnit))
    End Function
End Module
