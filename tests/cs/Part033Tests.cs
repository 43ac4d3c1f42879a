/*
 * Tests the document model of Selvolio.Common.Document. LibFactory builds documents of paragraphs,
 * tables, images and page breaks and serializes them to JSON and back, with a binder limited to
 * one assembly. DocumentComparer compares two documents part by part. Further tests cover the RTF
 * writer, the form builder, Core.Length unit arithmetic, and the rules tables and images keep on
 * columns and sizes. NewDocument builds the same small document on each call and differs only in
 * its text and one pixel, so each comparison isolates one difference.
 */
using System;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Serialization;
using Xunit;
using Core = Selvolio.Common.Document.Core;
using Formular = Selvolio.Common.Document.Formular;
using Rtf = Selvolio.Common.Document.Rtf;

namespace Tests.Cs
{
    public class Part033Tests
    {
        private static IDocument NewDocument(string text, Color pixel)
        {
            IDocument document = LibFactory.CreateDocument();
            document.Metadata.Title = "Akte 12/26";
            document.Settings.UseEvenOddPaging = true;
            document.Footer.AddPageNumber(Core.Alignment.Far, Core.Alignment.Far);
            IParagraph paragraph = document.Body.AddParagraph();
            paragraph.AddText(text);
            // The size is set as relative; the test expects the resulting ActualValue of 12
            // together with the inherited font name Arial.
            paragraph.FontSize.Set(2, Core.ValueSource.Relative);
            // The table has three columns, and the text cell in its row spans two of them.
            ITableRow row = document.Body.AddTable(3).AddRow();
            row.AddText("Betrag", 2);
            // The bitmap is disposed after AddImage, yet the image read back later still has its 3
            // × 2 size, so the document keeps its own image data.
            using (var bitmap = new Bitmap(3, 2))
            {
                bitmap.SetPixel(0, 0, pixel);
                document.Body.AddImage(bitmap, Core.Length2D.FromMillimeter(30, 20));
            }
            return document;
        }

        [Fact]
        public void BuildsTheDocumentTreeInOrderWithInheritedFormats()
        {
            IDocument document = NewDocument("Klage", Color.Red);
            // The page break is appended after the image; the order of parts checked below follows
            // the order of the Add calls.
            document.Body.AddPageBreak();

            Assert.Equal(new[] { "Paragraph", "Table", "Image", "PageBreak" }, document.Body.DocumentParts.Select(p => p.GetType().Name));
            IText text = document.Body.Paragraphs.Single().Texts.Single();
            Assert.Equal(12f, text.FontSize.ActualValue);
            Assert.Equal("Arial", text.FontName.ActualValue);
            Assert.Same(document, text.ParentDocument);
            using (var image = document.Body.Images.Single().AsImage())
            {
                Assert.Equal(new Size(3, 2), image.Size);
            }
            // The footer's only cell holds the page number added in NewDocument.
            Assert.IsAssignableFrom<IPageNumber>(document.Footer.Cells.Single().Content);
        }

        [Fact]
        public void JsonRoundTripGivesTheSameDocument()
        {
            IDocument document = NewDocument("Klage", Color.Red);
            string json = LibFactory.SerializeAsJson(document);
            IDocument restored = LibFactory.GetDocumentFromJson(json);

            Assert.True(Core.DocumentComparer.AreEqual(document, restored));
            // Serializing the restored document gives the same string, so a second round trip
            // changes nothing.
            Assert.Equal(json, LibFactory.SerializeAsJson(restored));
        }

        [Fact]
        public void BinderBindsOnlyTypesOfTheGivenAssembly()
        {
            var binder = new DocumentJsonSerializationBinder(typeof(LibFactory).Assembly);
            // Both names come back through out parameters; the assembly name is the library's
            // short name.
            binder.BindToName(typeof(LibFactory), out string assemblyName, out string typeName);

            Assert.Equal("Selvolio.Common.Document", assemblyName);
            // When binding, the assembly name is ignored, and the type is looked up in the
            // binder's own assembly.
            Assert.Same(typeof(LibFactory), binder.BindToType("other", typeName));
            // A type outside that assembly is not bound, and the result is null.
            Assert.Null(binder.BindToType(assemblyName, "System.IO.File"));
        }

        [Fact]
        public void ComparerFindsDifferentTextsAndImageBytes()
        {
            IDocument document = NewDocument("Klage", Color.Red);

            Assert.True(Core.DocumentComparer.AreEqual(document, NewDocument("Klage", Color.Red)));
            Assert.False(Core.DocumentComparer.AreEqual(document, NewDocument("Antrag", Color.Red)));
            // The documents differ only in one pixel, so the comparison covers the image bytes.
            Assert.False(Core.DocumentComparer.AreEqual(document, NewDocument("Klage", Color.Blue)));
        }

        [Fact]
        public void RtfHasColourAndFontTablesEscapesAndColumnEdges()
        {
            var document = new Rtf.RtfDocument(Rtf.RtfDocument.PageStyle.A4Landscape);
            document.AddParagraph(new Rtf.Paragraph { Content = "Kostenübersicht", Style = new Rtf.Style { ForegroundColor = Core.Color.FromArgb(255, 0, 0, 128) } });
            var table = new Rtf.Table(3) { Border = Core.BorderLocations.All };
            table.AddRow(new Rtf.Row(new[] { "A", "B", "C" }));
            document.AddTable(table);
            string rtf = document.RenderToString();

            // A4 landscape in twips (1440 per inch): 297 mm gives 16838 wide and 210 mm gives
            // 11906 high.
            Assert.Contains(@"\paperh11906\paperw16838", rtf);
            // The colour table starts with black, followed by the style's colour 0, 0, 128.
            Assert.Contains(@"{\colortbl\red0\green0\blue0;\red0\green0\blue128;}", rtf);
            Assert.Contains(@"{\f1\fnil\fcharset1 Arial;}", rtf);
            Assert.Contains(@"Kosten\uc1\u252übersicht", rtf);
            // 16838 - 2 * 1134 = 14570 twips over three columns: 4857, 4857, 4856.
            Assert.Contains(@"\cellx4857", rtf);
            // \cellx values are cumulative right edges: 4857, then 4857 + 4857 = 9714, then 9714 +
            // 4856 = 14570.
            Assert.Contains(@"\cellx9714", rtf);
            Assert.Contains(@"\cellx14570", rtf);
        }

        [Fact]
        public void RtfMeasuredWidthsWorkWithoutADefaultCellStyle()
        {
            // Determine measures the cell contents; no default cell style is set.
            var table = new Rtf.Table(2) { WidthStyle = Rtf.Table.ColumnWidthStyle.Determine };
            table.AddRow(new Rtf.Row(new[] { "kurz", "ein deutlich längerer Text" }));
            // 20000 twips are available for both columns, and the longer text gets the wider
            // column.
            Rtf.Length[] widths = table.GetColumnWidth(Rtf.Length.FromTwips(20000)).ToArray();

            Assert.True(widths[1] > widths[0]);
            // A column span below one is rejected.
            Assert.Throws<ArgumentException>(() => new Rtf.Cell("x") { ColumnSpan = 0 });
        }

        [Fact]
        public void FormularFactoryBuildsTheElementTree()
        {
            // The form starts at the origin and is 170 mm wide and 250 mm high.
            var formular = new Formular.Formular(new Core.Rectangle(Core.Length2D.Zero, Core.Length.FromMillimeter(170), Core.Length.FromMillimeter(250)));
            var factory = new Formular.FormularFactory();
            var row = new Formular.Row();
            row.Add(factory.Label(Core.Length.Millimeter * 40, "Name"));
            row.Add(factory.TextBox(Core.Length.Millimeter * 130, "Erika"));
            formular.Content.Add(row);
            // Content.Width is the full 170 mm, so the check box spans the row, and its label
            // stays narrower to leave room for the box.
            Formular.CheckBoxLabel checkBox = factory.CheckBoxLabel(formular.Content.Width, "Rechtsschutz", true);
            formular.Content.Add(checkBox);

            Assert.Equal(Core.Length.FromMillimeter(170), formular.Content.Width);
            var textBox = (Formular.TextBox)row.Elements.Last().Element;
            // A text box made by the factory gets the Control colour as its background.
            Assert.Equal(Core.Color.Control, textBox.Background);
            Assert.Equal(Core.Length.FromMillimeter(170), checkBox.Width);
            Assert.True(checkBox.Label.Width < checkBox.Width);
            // A null rectangle is rejected.
            Assert.Throws<ArgumentNullException>(() => new Formular.Formular(null));
        }

        [Fact]
        public void LengthsConvertBetweenUnitsAndRoundToTenPlaces()
        {
            Assert.Equal(25.4m, new Core.Length(1, Core.LengthUnit.Inch).InMillimeter);
            // 1440 twips make one inch, which is 25.4 mm.
            Assert.Equal(Core.Length.FromMillimeter(25.4), Core.Length.FromTwip(1440));
            // One third of a millimetre is rounded to ten decimal places.
            Assert.Equal(0.3333333333m, (Core.Length.Millimeter / 3).InMillimeter);
            // A4 is 210 × 297 mm; removing 20 mm on each side gives 170 × 257.
            var content = Core.RectangleExtensions.RemoveMargins(new Core.Rectangle(Core.Length2D.Zero, Core.Length2D.A4), new Core.Margins(Core.Length.Centimeter * 2));
            Assert.Equal(Core.Length2D.FromMillimeter(170, 257), content.Size);
            // Assert.Throws needs exactly ArithmeticException for a division by zero.
            Assert.Throws<ArithmeticException>(() => Core.Length.Millimeter / 0);
        }

        [Fact]
        public void TableRowsKeepEveryColumnCoveredAndRejectOverlaps()
        {
            ITableRow row = LibFactory.CreateTable(3).AddRow();
            // The outcomes below fit "x" covering columns 1 and 2. "y" then overlaps column 2, "z"
            // takes the free column 0, and "voll" finds no free column.
            ITableCell cell = row.AddText("x", 2, 1);

            Assert.Throws<ArgumentOutOfRangeException>(() => row.AddText("y", 1, 2));
            Assert.Equal(0, row.AddText("z").ColumnIndex);
            Assert.Throws<ArgumentOutOfRangeException>(() => row.AddText("voll"));
            row.RemoveCell(cell);
            // After the spanning cell is removed, the row again has one cell for each of the three
            // columns.
            Assert.Equal(new[] { 0, 1, 2 }, row.Cells.Select(c => c.ColumnIndex));
        }

        [Fact]
        public void ImagesRejectNonPositiveOrTooLargeSizes()
        {
            using (var bitmap = new Bitmap(2, 2))
            {
                // A zero width is rejected.
                Assert.Throws<ArgumentException>(() => LibFactory.CreateImage(bitmap, Core.Length2D.FromMillimeter(0, 10)));
                IImage image = LibFactory.CreateImage(bitmap, Core.Length2D.FromMillimeter(10, 10));
                // A minimal size wider than the image's 10 mm is rejected.
                Assert.Throws<ArgumentException>(() => image.MinimalSize = Core.Length2D.FromMillimeter(11, 5));
            }
        }
    }
}
