/*
 * Builds complete HTML documents as strings, either a cost-risk summary for one Kostensatz view
 * model or a Quotentabelle. Each public ExportToHtml overload writes the head and style block
 * through InitializeHtmlDocument, appends its tables, and closes with FinalizeHtmlDocument, all
 * into one StringBuilder passed down through the helpers. Callers describe each cell as a
 * CellContent object, and AddTableRowToHtml and AddCellToHtml turn those cells into td elements
 * with the cell text HTML-encoded. In the court table the instances sit side by side with two
 * columns each, so every row there has to emit a label cell and an amount cell for each instance
 * or the columns stop lining up.
 */
using Selvolio.Kostenrisiko.VM.ViewModel;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Windows;

namespace Selvolio.Kostenrisiko.VM.Export
{
    internal static class HtmlExporter
    {
        private static char _nonBreakingWS = '\u00A0';

        /// <summary>
        /// Assembles the cost-risk document: the heading with the view model's name, then the
        /// base-data and out-of-court table, then the court table only if the base data enables
        /// court representation.
        /// </summary>
        public static string ExportToHtml(int fontSizeInPt, KostensatzViewModel kostensatzVM)
        {
            var result = new StringBuilder();

            InitializeHtmlDocument(result, fontSizeInPt);

            result.AppendLine("<h1>Kostenrisiko - " + kostensatzVM.LbName + "</h1>");

            AppendKostensatzInfoTable(result, kostensatzVM);

            // When this flag is false the court section is left out entirely and the document ends
            // after the info table.
            if (kostensatzVM.BasisVM.Basis.MitGerichtlicherVertretung)
            {
                var instanzdatenVMs = Utils.GetInstanzdatenVMs(kostensatzVM);
                // If the instance sequence is empty, AddGerichtlicheVertretungToHtml returns at
                // once and no court table is written.
                AddGerichtlicheVertretungToHtml(result, instanzdatenVMs);
            }

            FinalizeHtmlDocument(result);

            return result.ToString();
        }

        /// <summary>
        /// Writes one outer full-width table with a single row: the left cell holds the base data,
        /// and the right cell, which is present only with out-of-court costs, holds the
        /// out-of-court fees.
        /// </summary>
        private static void AppendKostensatzInfoTable(StringBuilder builder, KostensatzViewModel kostensatzVM)
        {
            builder.AppendLine("<table width=\"100%\" >");
            builder.AppendLine("<tr>");
            
            builder.AppendLine("<td style=\"padding-left:0px; padding-bottom:15px;\"><div>");
            builder.AppendLine("<table border=\"1\">");
            // A cell with ColumnSpan 2 and NoBorderAndH2 becomes a borderless h2 caption spanning
            // both the label and the value column of the inner table.
            AddTableRowToHtml(builder,
                new CellContent("Basisdaten", TextAlignment.Left) { ColumnSpan = 2, NoBorderAndH2 = true });
            AddTableRowToHtml(builder,
                new CellContent(kostensatzVM.BasisVM.LbStreitwert, TextAlignment.Left),
                CellContent.AsEuro(kostensatzVM.BasisVM.Basis.Streitwert));
            // The tax rate goes through string.Format with no format specifier, so it is printed
            // with the current culture's default number format and no percent sign.
            AddTableRowToHtml(builder,
                new CellContent(kostensatzVM.BasisVM.LbUmsatzsteuer, TextAlignment.Left),
                new CellContent(string.Format("{0}", kostensatzVM.BasisVM.Basis.Umsatzsteuersatz), TextAlignment.Right));
            AddTableRowToHtml(builder,
                new CellContent(kostensatzVM.BasisVM.LbAnzahlMandanten, TextAlignment.Left),
                new CellContent(kostensatzVM.BasisVM.Basis.AnzahlMandanten.ToString(), TextAlignment.Right));
            AddTableRowToHtml(builder,
                new CellContent(kostensatzVM.BasisVM.LbAnzahlGegner, TextAlignment.Left),
                new CellContent(kostensatzVM.BasisVM.Basis.AnzahlGegner.ToString(), TextAlignment.Right));
            AddTableRowToHtml(builder,
                new CellContent(kostensatzVM.BasisVM.LbAnzahlGegnerRA, TextAlignment.Left),
                new CellContent(kostensatzVM.BasisVM.Basis.AnzahlGegnerischeRA.ToString(), TextAlignment.Right));
            builder.AppendLine("</table>");
            builder.AppendLine("</div></td>");

            // Without out-of-court costs the outer row keeps only its left cell.
            if (kostensatzVM.BasisVM.Basis.MitAussergerichtlichenKosten)
            {
                builder.AppendLine("<td style=\"padding-right:0px; padding-bottom:15px;\" align=\"right\">");
                builder.AppendLine("<table  border=\"1\">");
                AddTableRowToHtml(builder,
                    new CellContent("Außergerichtliche Vertretung", TextAlignment.Left) { ColumnSpan = 2, NoBorderAndH2 = true });
                // The fee quota is appended to the label with one decimal place in the current
                // culture, so a quota of 1.3 shows as "1,3" under de-DE.
                AddTableRowToHtml(builder,
                    new CellContent(kostensatzVM.AussergerichtlichVM.LbGeschaeftsgebuehr + " (" + kostensatzVM.AussergerichtlichVM.Aussergerichtlich.QuoteGeschaeftsgebuehr.ToString("f1") + ")" , TextAlignment.Left), 
                    CellContent.AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Geschaeftsgebuehr));
                AddTableRowToHtml(builder,
                    new CellContent(kostensatzVM.AussergerichtlichVM.LbEinigungsgebuehr, TextAlignment.Left), 
                    CellContent.AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Einigungsgebuehr));
                AddTableRowToHtml(builder,
                    new CellContent(kostensatzVM.AussergerichtlichVM.LbAuslagenpauschale, TextAlignment.Left),
                    CellContent.AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Auslagen));
                AddTableRowToHtml(builder,
                    new CellContent(kostensatzVM.AussergerichtlichVM.LbUmsatzsteuer, TextAlignment.Left),
                    CellContent.AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Umsatzsteuer));
                AddTableRowToHtml(builder,
                    new CellContent(kostensatzVM.AussergerichtlichVM.LbSumme, TextAlignment.Left), 
                    CellContent.AsEuro(kostensatzVM.AussergerichtlichVM.Aussergerichtlich.Summe));
                builder.AppendLine("</table>");
                builder.AppendLine("</td>");
            }

            builder.AppendLine("</tr>");
            builder.AppendLine("</table>");
        }

        /// <summary>
        /// Writes the court table with two columns per instance. Each row helper builds one cell
        /// pair per instance in the same order as instanzVMs. The sequence is enumerated again for
        /// every row, so it has to yield the same items in the same order each time.
        /// </summary>
        private static void AddGerichtlicheVertretungToHtml(StringBuilder builder, IEnumerable<InstanzViewModel> instanzVMs)
        {
            // Returning early avoids an empty table and a header colspan of zero.
            if (!instanzVMs.Any())
            {
                return;
            }

            builder.AppendLine("<table width=\"100%\" border=\"1\">");

            // The caption spans every column. With three instances that is colspan 6.
            AddTableRowToHtml(builder,
                new CellContent("Gerichtliche Vertretung", TextAlignment.Left) { ColumnSpan = instanzVMs.Count() * 2, NoBorderAndH2 = true });
            // One bold, centred header per instance, each spanning that instance's label and
            // amount columns.
            AddTableRowToHtml(builder, instanzVMs.Select(inst => new CellContent(inst.LbInstanzHeader, TextAlignment.Center) { Bold = true, ColumnSpan = 2 })); // Erste Instanz
            // SelectMany flattens each instance's label/amount pair into a single row, giving
            // label1, amount1, label2, amount2 and so on.
            AddTableRowToHtml(builder, instanzVMs.SelectMany(inst => new[] {
                    new CellContent(inst.LbStreitwert, TextAlignment.Left),
                    CellContent.AsEuro(inst.Instanz.Streitwert) }));
            AddTableRowToHtml(builder, instanzVMs.SelectMany(inst => new[] {
                    new CellContent(inst.LbVergleichsmehrwertbetrag, TextAlignment.Left),
                    CellContent.AsEuro(inst.Instanz.Vergleichsmehrwertbetrag) }));
            AddTableRowToHtml(builder, instanzVMs.Select(inst => new CellContent(inst.LbVertretungHeader, TextAlignment.Center) { Bold = true, ColumnSpan = 2 })); // Erste Instanz - Vertretung
            // Passes one representation cost view model per instance, in instance order, so the
            // fee rows line up under the matching instance header.
            AddAnwaltskostenToHtml(builder, instanzVMs.Select(inst => inst.VertretungVM));
            // Same layout as the representation block above, but for the opposing side's lawyer
            // costs.
            AddTableRowToHtml(builder, instanzVMs.Select(inst => new CellContent(inst.LbGegnerHeader, TextAlignment.Center) { Bold = true, ColumnSpan = 2 })); // Erste Instanz - Gegner
            AddAnwaltskostenToHtml(builder, instanzVMs.Select(inst => inst.GegnerVM));
            // The total rows bold both the label and the amount, because AsEuro is called with
            // bold set to true.
            AddTableRowToHtml(builder, instanzVMs.SelectMany(inst => new[] {
                    new CellContent(inst.LbGerichtskosten, TextAlignment.Left) {Bold = true},
                    CellContent.AsEuro(inst.Instanz.Gerichtskosten, true) }));
            AddTableRowToHtml(builder, instanzVMs.SelectMany(inst => new[] {
                    new CellContent(inst.LbSummeInstanz, TextAlignment.Left) {Bold = true},
                    CellContent.AsEuro(inst.Instanz.Summe, true) }));
            AddTableRowToHtml(builder, instanzVMs.SelectMany(inst => new[] {
                    new CellContent(inst.LbWeitereKosten, TextAlignment.Left) {Bold = true},
                    CellContent.AsEuro(inst.Instanz.WeitereKosten, true) }));
            AddTableRowToHtml(builder, instanzVMs.SelectMany(inst => new[] {
                    new CellContent(inst.LbKummulierteSumme, TextAlignment.Left) {Bold = true},
                    CellContent.AsEuro(inst.Instanz.KumulierteSumme, true) }));

            builder.AppendLine("</table>");
        }

        /// <summary>
        /// Emits the fee rows for one party across all instances, two cells per instance per row.
        /// The first instance gets the long label and every later one the short label, so three
        /// instances give Long, Short, Short in each row.
        /// </summary>
        private static void AddAnwaltskostenToHtml(StringBuilder builder, IEnumerable<AnwaltskostenViewModel> anwaltskostenVMs)
        {
            // With no view models nothing is written, not even an empty row.
            if (!anwaltskostenVMs.Any())
            {
                return;
            }

            AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbVerfahrensgebuehrShort : vm.LbVerfahrensgebuehrLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.Verfahrensgebuehr) }));
            // An optional row appears for all instances as soon as any instance sets the flag.
            // This keeps the column count constant, and instances without the flag still show
            // their own amount in that row.
            if (anwaltskostenVMs.Any(vm => vm.ShowEinigung))
            {
                AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbDifferenzVerfahrensgebuehrShort : vm.LbDifferenzVerfahrensgebuehrLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.DifferenzVerfahrensgebuehr) }));
            }
            // The crediting-fee row follows the same rule as the other optional rows, driven by
            // ShowAnrechenbareGebuehr instead of ShowEinigung.
            if (anwaltskostenVMs.Any(anwaltskostenVM => anwaltskostenVM.ShowAnrechenbareGebuehr))
            {
                AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbAnrechenbareGebuehrShort : vm.LbAnrechenbareGebuehrLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.AnrechenbareGebuehr) }));
            }
            AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbTerminsgebuehrShort : vm.LbTerminsgebuehrLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.Terminsgebuehr) }));
            // The settlement fee row and the settlement difference row below it share the
            // ShowEinigung test, as does the procedure-fee difference row above.
            if (anwaltskostenVMs.Any(vm => vm.ShowEinigung))
            {
                AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                        new CellContent(index > 0 ? vm.LbEinigungsgebuehrShort : vm.LbEinigungsgebuehrLong, TextAlignment.Left),
                        CellContent.AsEuro(vm.Anwaltskosten.Einigungsgebuehr) }));
            }
            if (anwaltskostenVMs.Any(vm => vm.ShowEinigung))
            {
                AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbDifferenzEinigungsgebuehrShort : vm.LbDifferenzEinigungsgebuehrLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.DifferenzEinigungsgebuehr) }));
            }
            AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbAuslagenShort : vm.LbAuslagenLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.Auslagen) }));
            AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbSonstigeKostenShort : vm.LbSonstigeKostenLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.SonstigeKosten) }));
            AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbUmsatzsteuerShort : vm.LbUmsatzsteuerLong, TextAlignment.Left),
                    CellContent.AsEuro(vm.Anwaltskosten.Umsatzsteuer) }));
            // The sum row is bold in both the label and the amount, matching the total rows of the
            // court table.
            AddTableRowToHtml(builder, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                    new CellContent(index > 0 ? vm.LbSummeShort : vm.LbSummeLong, TextAlignment.Left) {Bold = true},
                    CellContent.AsEuro(vm.Anwaltskosten.Summe, true) }));
        }

        /// <summary>
        /// Builds the Quotentabelle document: a fixed heading, the info table, a line break, then
        /// the main quota table, framed by the same head and closing as the cost-risk export.
        /// </summary>
        public static string ExportToHtml(int fontSizeInPt, QuotentabelleViewModel quotenVM)
        {
            var result = new StringBuilder();

            InitializeHtmlDocument(result, fontSizeInPt);

            result.AppendLine("<h1>SELVOLIO Quotentabelle</h1>");

            AppendQuotentabelleInfoTable(result, quotenVM);

            result.AppendLine("<br>");

            AppendQuotentabelleMainTable(result, quotenVM);

            FinalizeHtmlDocument(result);

            return result.ToString();
        }

        /// <summary>
        /// Writes a two-column table with the base amount in dispute, any instance amounts that
        /// differ from it, the claim amount, and whether out-of-court representation is included.
        /// </summary>
        private static void AppendQuotentabelleInfoTable(StringBuilder builder, QuotentabelleViewModel quotenVM)
        {
            builder.AppendLine("<table border=\"1\">");
            AddTableRowToHtml(builder,
                new CellContent("Streitwert", TextAlignment.Left),
                CellContent.AsEuro(quotenVM.KostensatzDaten.Basis.Streitwert));

            // The map key is used as the instance number in the label. If the base amount is 10000
            // and the second instance has 8000, a row "Abweichender Streitwert 2. Instanz" with
            // 8000 is added, while instances equal to the base get no row.
            var instanzMap = Utils.GetInstanzMap(quotenVM.KostensatzDaten);
            foreach (var kvp in instanzMap.Where(kvp => kvp.Value.Streitwert != quotenVM.KostensatzDaten.Basis.Streitwert))
            {
                AddTableRowToHtml(builder,
                    new CellContent($"Abweichender Streitwert {kvp.Key}. Instanz", TextAlignment.Left),
                    CellContent.AsEuro(kvp.Value.Streitwert));
            }

            var quotentabelle = quotenVM.KostensatzDaten.Quotentabelle;
            // Either a single spanning row states that the amount in dispute equals the claim, or
            // a labelled row shows the separately entered claim amount.
            if (quotentabelle.StreitwertIstKlageforderung)
            {
                AddTableRowToHtml(builder, new CellContent("Streitwert ist Klageforderung", TextAlignment.Left) { ColumnSpan = 2 });
            }
            else
            {
                AddTableRowToHtml(builder,
                    new CellContent("Klageforderung", TextAlignment.Left),
                    CellContent.AsEuro(quotentabelle.AlternativeKlageforderung));
            }
            // The row text switches between "Mit" and "Ohne" on the out-of-court flag and spans
            // both columns.
            AddTableRowToHtml(builder,
                new CellContent((quotenVM.KostensatzDaten.Basis.MitAussergerichtlichenKosten ? "Mit" : "Ohne") + " außergerichtlicher Vertretung", TextAlignment.Left)
                { ColumnSpan = 2 });
            builder.AppendLine("</table>");
        }

        /// <summary>
        /// Writes the quota table: a quota column, then one claimant column per enabled instance,
        /// then one opponent column per enabled instance in the same order.
        /// </summary>
        private static void AppendQuotentabelleMainTable(StringBuilder builder, QuotentabelleViewModel quotenVM)
        {
            builder.AppendLine("<table border=\"1\">");
            var headers = new List<string>();
            headers.Add(quotenVM.LbQuote);
            // The header conditions and their order here must match the cell conditions in the row
            // loop below, or the values shift under the wrong headers.
            if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) { headers.Add(quotenVM.LbErsteInstanzKlaeger); }
            if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) { headers.Add(quotenVM.LbZweiteInstanzKlaeger); }
            if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) { headers.Add(quotenVM.LbDritteInstanzKlaeger); }
            if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) { headers.Add(quotenVM.LbErsteInstanzGegner); }
            if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) { headers.Add(quotenVM.LbZweiteInstanzGegner); }
            if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) { headers.Add(quotenVM.LbDritteInstanzGegner); }
            // The object initializer sets Alignment after the constructor has run, so these
            // headers end up centred despite the Left argument.
            AddTableRowToHtml(builder, headers.Select(entry => new CellContent(entry, TextAlignment.Left) { Bold = true, Alignment = TextAlignment.Center }));

            var quotentabelle = quotenVM.KostensatzDaten.Quotentabelle;
            foreach (var eintrag in quotentabelle.Eintraege)
            {
                var rowCells = new List<CellContent>();
                // The shown quote is Quote times Quotelung with two decimals. For example, 0.25
                // times 100 gives "25,00" under de-DE. The break-even row is bold in this cell and
                // in its claimant cells, but not in its opponent cells.
                rowCells.Add(new CellContent((eintrag.Quote * quotentabelle.Quotelung).ToString("f2"), TextAlignment.Left) { Bold = eintrag.IsBreakEvenQuote });
                if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) { rowCells.Add(CellContent.AsEuro(eintrag.ErsteInstanzKlaeger, eintrag.IsBreakEvenQuote)); }
                if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) { rowCells.Add(CellContent.AsEuro(eintrag.ZweiteInstanzKlaeger, eintrag.IsBreakEvenQuote)); }
                if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) { rowCells.Add(CellContent.AsEuro(eintrag.DritteInstanzKlaeger, eintrag.IsBreakEvenQuote)); }
                if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) { rowCells.Add(CellContent.AsEuro(eintrag.ErsteInstanzGegner)); }
                if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) { rowCells.Add(CellContent.AsEuro(eintrag.ZweiteInstanzGegner)); }
                if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) { rowCells.Add(CellContent.AsEuro(eintrag.DritteInstanzGegner)); }
                AddTableRowToHtml(builder, rowCells);
            }

            builder.AppendLine("</table>");
        }

        /// <summary>
        /// Writes the doctype, the head with inline CSS scaled from the font size, and the opening
        /// body. With 10 pt the body is 10 pt, h1 is 14 pt and h2 is 12 pt.
        /// </summary>
        private static void InitializeHtmlDocument(StringBuilder builder, int fontSizeInPt)
        {
            builder.AppendLine("<!DOCTYPE html>");
            builder.AppendLine("<html xmlns=\"http://www.w3.org/1999/xhtml\" lang='de-DE'>");
            builder.AppendLine("<head>");
            builder.AppendLine("<meta charset=\"utf-8\">");
            builder.AppendLine("<title>Kostenrisiko</title>");
            builder.AppendLine("<style type=\"text/css\">");
            // The doubled braces in the interpolated string produce literal CSS braces around the
            // interpolated size.
            builder.AppendLine($"body {{font: {fontSizeInPt}pt verdana, sans-serif; }}");
            builder.AppendLine($"h1 {{font: {fontSizeInPt + 4}pt verdana, sans-serif; font-weight: bold;}}");
            builder.AppendLine($"h2 {{font: {fontSizeInPt + 2}pt verdana, sans-serif; font-weight: bold;}}");
            builder.AppendLine("table {border-collapse: collapse; cellpadding: 10;}");
            builder.AppendLine("th { font-weight: bold; }");
            builder.AppendLine("td {padding-left: 5px; padding-right: 5px; padding-top: 2px; padding-bottom: 2px}");
            builder.AppendLine("</style>");
            builder.AppendLine("</head>");
            builder.AppendLine("<body>");
            // This start marker opens the body content as a fragment. FinalizeHtmlDocument writes
            // the matching end marker, so the two methods are always called as a pair around the
            // content.
            builder.AppendLine("<!--StartFragment-->");
        }

        /// <summary>
        /// Closes what InitializeHtmlDocument opened, in reverse order: the fragment marker, then
        /// body, then html.
        /// </summary>
        private static void FinalizeHtmlDocument(StringBuilder builder)
        {
            builder.AppendLine("<!--EndFragment-->");
            builder.AppendLine("</body>");
            builder.AppendLine("</html>");
        }

        /// <summary>
        /// The params overload lets callers list fixed cells inline and forwards them to the
        /// enumerable overload.
        /// </summary>
        private static void AddTableRowToHtml(StringBuilder builder, params CellContent[] cells)
        {
            AddTableRowToHtml(builder, cells.AsEnumerable());
        }

        /// <summary>
        /// Wraps whatever cells the sequence yields in one tr. An empty sequence still produces an
        /// empty tr element.
        /// </summary>
        private static void AddTableRowToHtml(StringBuilder builder, IEnumerable<CellContent> cells)
        {
            builder.AppendLine("<tr>");
            foreach (var cell in cells)
            {
                AddCellToHtml(builder, cell);
            }

            builder.AppendLine("</tr>");
        }

        /// <summary>
        /// Writes one td. The align attribute always comes first, then the optional style, col and
        /// colspan attributes. The text is nested inside h2 and then b when those flags are set,
        /// and the closing tags are written in reverse order.
        /// </summary>
        private static void AddCellToHtml(StringBuilder builder, CellContent cell)
        {
            builder.Append("<td align=\"" + AlignmentString(cell.Alignment) + "\"");
            if (cell.NoBorderAndH2)
            {
                // The caption cell drops its border and keeps only bottom padding, so it reads as
                // a heading above the bordered table.
                builder.Append(" style=\"border: none; padding:0px 0px 10px 0px;\"");
            }
            if (cell.Column.HasValue)
            {
                builder.Append($" col=\"{cell.Column}\"");
            }
            if (cell.ColumnSpan.HasValue)
            {
                builder.Append($" colspan=\"{cell.ColumnSpan}\"");
            }
            builder.AppendLine(">");
            if (cell.NoBorderAndH2)
            {
                builder.AppendLine(" <h2>");
            }
            if (cell.Bold)
            {
                builder.AppendLine("<b>");
            }

            // Cell text is HTML-encoded here, so characters such as less-than signs and ampersands
            // in labels or amounts show as text instead of being read as markup.
            builder.AppendLine(HttpUtility.HtmlEncode(cell.PlainContent));

            if (cell.Bold)
            {
                builder.AppendLine("</b>");
            }
            if (cell.NoBorderAndH2)
            {
                builder.AppendLine(" </h2>");
            }
            builder.AppendLine("</td >");
        }

        /// <summary>
        /// Maps the four TextAlignment values to HTML align keywords. Any other value throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        private static string AlignmentString(TextAlignment alignment)
        {
            switch (alignment)
            {
                case TextAlignment.Left: return "left";
                case TextAlignment.Right: return "right";
                case TextAlignment.Center: return "center";
                case TextAlignment.Justify: return "justify";
            }

            throw new ArgumentOutOfRangeException(nameof(alignment));
        }

        /// <summary>
        /// Describes one table cell: the raw text, its alignment, bold, an optional col value, an
        /// optional colspan, and the borderless h2 caption style.
        /// </summary>
        private class CellContent
        {
            public string PlainContent { get; set; }
            public TextAlignment Alignment { get; set; }
            public bool Bold { get; set; }
            public int? Column { get; set; }
            public int? ColumnSpan { get; set; }

            /// <summary>
            /// Both parameters are optional and default to an empty, left-aligned cell. An explicit
            /// null for the text throws ArgumentNullException.
            /// </summary>
            public CellContent(string plainContent = "", TextAlignment alignment = TextAlignment.Left)
            {
                PlainContent = plainContent ?? throw new ArgumentNullException(nameof(plainContent));
                Alignment = alignment;
            }

            /// <summary>
            /// When set, AddCellToHtml removes the cell border and wraps the text in h2.
            /// </summary>
            public bool NoBorderAndH2 { get; set; }

            /// <summary>
            /// Creates a right-aligned cell whose text comes from Utils.AsEuro, so all currency
            /// columns share the same formatting and alignment. Bold is off unless requested.
            /// </summary>
            public static CellContent AsEuro(decimal value, bool bold = false)
            {
                return new CellContent(Utils.AsEuro(value), TextAlignment.Right) { Bold = bold };
            }
        }
    }
}
