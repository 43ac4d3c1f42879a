/*
 * Turns a cost-risk calculation into RTF text, with one export for a Kostensatz view model and one
 * for a Quotentabelle view model. Each public ExportToRtf builds a fresh RtfDocument with 1.5 cm
 * side margins, adds a header paragraph, appends tables built by the private helpers and returns
 * the rendered string. The four Style fields are created once by the constructor and shared by
 * every export, so the helpers depend on SetRtfStyles having run first. Sections for out-of-court
 * and court representation, and the instance columns of the quota table, appear only when the
 * matching flags on the basis data are set.
 */
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Rtf;
using Selvolio.Kostenrisiko.Data;
using Selvolio.Kostenrisiko.VM.ViewModel;
using System;
using System.Collections.Generic;
using System.Linq;
using Length = Selvolio.Common.Document.Rtf.Length;

namespace Selvolio.Kostenrisiko.VM.Export
{
    /// <summary> RTF rendering in conjunction with Selvolio.Common.Document.Rtf library. </summary>
    internal class RtfExport
    {
        /// <summary>
        /// Assigned only in SetRtfStyles, which the constructor calls, so all four are set before
        /// any export runs; _boldStyle derives from _normalStyle, and the two header styles derive
        /// from _boldStyle.
        /// </summary>
        private Style _normalStyle;
        private Style _boldStyle;
        private Style _headerStyle;
        private Style _subHeaderStyle;

        public RtfExport()
        {
            // With these arguments normal and bold text are 8 pt Verdana, sub-headers 9 pt and the
            // main header 11 pt.
            SetRtfStyles("Verdana", 8);
        }

        public string ExportToRtf(KostensatzViewModel kostensatzVM)
        {
            // A new document per call, so only the shared styles carry over between exports.
            RtfDocument document = new RtfDocument();
            document.LeftMargin = Length.FromCm(1.5);
            document.RightMargin = Length.FromCm(1.5);
            // Paragraphs and tables that set no style of their own fall back to the normal style.
            document.DefaultStyleToUse = _normalStyle;

            AddHeader(document, kostensatzVM);
            document.AddEmptyRow();

            // "Basisdaten"
            Paragraph basisDatenLbParagraph = new Paragraph()
            {
                Content = "Basisdaten",
                Style = _subHeaderStyle
            };
            document.AddParagraph(basisDatenLbParagraph);
            document.AddEmptyRow();

            // Basisdaten columns and values.
            Table basisTable = GetBasisTable(kostensatzVM.BasisVM);
            document.AddTable(basisTable);

            // The out-of-court section and the column alignment below are added only when this
            // flag is set; otherwise the basis table just fills the page width.
            if (kostensatzVM.Kostensatz.Basis.MitAussergerichtlichenKosten)
            {
                // "Außergerichtliche Vertretung"
                Paragraph aussergerichtlicheVertretungLbParagraph = new Paragraph()
                {
                    Content = "Außergerichtliche Vertretung",
                    Style = _subHeaderStyle
                };
                document.AddParagraph(aussergerichtlicheVertretungLbParagraph);
                document.AddEmptyRow();

                // Aussergerichtliche kosten columns and values.
                Table aussergerichtlichTable = GetAussergerichtlichTable(kostensatzVM.AussergerichtlichVM);
                document.AddTable(aussergerichtlichTable);

                // Streetch tables to have same column sizes.
                Length contentWidth = document.PageWidth - document.LeftMargin - document.RightMargin;
                // Both natural widths are measured and copied into arrays before either table is
                // switched to fixed widths, so the second measurement is not affected by the loop
                // below.
                Length[] basisColumnWidths = basisTable.DetermineColumnWidths(contentWidth).ToArray();
                Length[] aussergerichtlichColumnWidths = aussergerichtlichTable.DetermineColumnWidths(contentWidth).ToArray();
                Table[] tablesToStretch = new[] { basisTable, aussergerichtlichTable}; 
                foreach (Table table in tablesToStretch)
                {
                    table.WidthStyle = Table.ColumnWidthStyle.FromColumnWidths;
                    // Each column gets the wider of the two measured widths so the stacked tables
                    // line up, e.g. label columns of 5 cm and 7 cm both become 7 cm. Indexes 0 and
                    // 1 rely on both tables being built with exactly two columns.
                    table.FixedColumnWidths = new Length[] {
                        Length.Max(basisColumnWidths[0], aussergerichtlichColumnWidths[0]),
                        Length.Max(basisColumnWidths[1], aussergerichtlichColumnWidths[1])
                    };
                }
            }
            else
            {
                // Streetch Basisdaten table if no aussergerichtliche VM is shown.
                basisTable.WidthStyle = Table.ColumnWidthStyle.ContentFill;
            }

            // The court section reads its flag from BasisVM.Basis, while the section above reads
            // Kostensatz.Basis.
            if (kostensatzVM.BasisVM.Basis.MitGerichtlicherVertretung)
            {
                // "Gerichtliche Vertretung"
                Paragraph gerichtlichVertretungLbParagraph = new Paragraph()
                {
                    Content = "Gerichtliche Vertretung",
                    Style = _subHeaderStyle
                };
                document.AddParagraph(gerichtlichVertretungLbParagraph);
                document.AddEmptyRow();

                // Gerichtliche Vertretung table.
                IEnumerable<InstanzViewModel> instanzVMs = Utils.GetInstanzdatenVMs(kostensatzVM);
                Table gerichtlicheVertretungTable = GetGerichtlicheVertretungTable(instanzVMs);
                document.AddTable(gerichtlicheVertretungTable);
            }

            // Rendering comes last, after the column widths of the tables added above have been
            // set.
            return document.RenderToString();
        }

        /// <summary>
        /// Builds a two-column label/value table of the base data; the Streitwert is formatted by
        /// Utils.AsEuro, while the VAT rate and the counts of clients, opponents and opposing
        /// lawyers use plain ToString. All values are right-aligned.
        /// </summary>
        private Table GetBasisTable(BasisViewModel basisVM)
        {
            Table basisTable = new Table(2);
            basisTable.DefaultCellStyle = _normalStyle;
            // The flags are OR-combined so one assignment draws outer, side and inner borders; the
            // other tables use the same set.
            basisTable.Border =
                BorderLocations.Left |
                BorderLocations.Right |
                BorderLocations.Inside |
                BorderLocations.Outside;

            basisTable.AddRow(
                new Row(
                    new Cell[] { new Cell(basisVM.LbStreitwert), new Cell(Utils.AsEuro(basisVM.Basis.Streitwert), 1, Style.TextAlignment.Right) }));
            basisTable.AddRow(
                new Row(
                    new Cell[] { new Cell(basisVM.LbUmsatzsteuer), new Cell(basisVM.Basis.Umsatzsteuersatz.ToString(), 1, Style.TextAlignment.Right) }));
            basisTable.AddRow(
                new Row(
                    new Cell[] { new Cell(basisVM.LbAnzahlMandanten), new Cell(basisVM.Basis.AnzahlMandanten.ToString(), 1, Style.TextAlignment.Right) }));
            basisTable.AddRow(
                new Row(
                    new Cell[] { new Cell(basisVM.LbAnzahlGegner), new Cell(basisVM.Basis.AnzahlGegner.ToString(), 1, Style.TextAlignment.Right) }));
            basisTable.AddRow(
                new Row(
                    new Cell[] { new Cell(basisVM.LbAnzahlGegnerRA), new Cell(basisVM.Basis.AnzahlGegnerischeRA.ToString(), 1, Style.TextAlignment.Right) }));

            return basisTable;
        }

        /// <summary>
        /// Same two-column layout as the basis table, filled with the out-of-court fees and their
        /// sum, each value passed through Utils.AsEuro.
        /// </summary>
        private Table GetAussergerichtlichTable(AussergerichtlichViewModel aussergerichtlichVM)
        {
            Table aussergerichtlichTable = new Table(2);
            aussergerichtlichTable.DefaultCellStyle = _normalStyle;
            aussergerichtlichTable.Border =
                BorderLocations.Left |
                BorderLocations.Right |
                BorderLocations.Inside |
                BorderLocations.Outside;

            AussergerichtlicheKostenDaten aussergerichtlich = aussergerichtlichVM.Aussergerichtlich;
            aussergerichtlichTable.AddRow(
                new Row(
                    new Cell[] { new Cell(aussergerichtlichVM.LbGeschaeftsgebuehr + " (" + aussergerichtlichVM.Aussergerichtlich.QuoteGeschaeftsgebuehr.ToString("f1") + ")", 1, Style.TextAlignment.Left), new Cell(Utils.AsEuro(aussergerichtlich.Geschaeftsgebuehr), 1, Style.TextAlignment.Right) }));
            aussergerichtlichTable.AddRow(
                new Row(
                    new Cell[] { new Cell(aussergerichtlichVM.LbEinigungsgebuehr, 1, Style.TextAlignment.Left), new Cell(Utils.AsEuro(aussergerichtlich.Einigungsgebuehr), 1, Style.TextAlignment.Right) }));
            aussergerichtlichTable.AddRow(
                new Row(
                    new Cell[] { new Cell(aussergerichtlichVM.LbAuslagenpauschale, 1, Style.TextAlignment.Left), new Cell(Utils.AsEuro(aussergerichtlich.Auslagen), 1, Style.TextAlignment.Right) }));
            aussergerichtlichTable.AddRow(
                new Row(
                    new Cell[] { new Cell(aussergerichtlichVM.LbUmsatzsteuer, 1, Style.TextAlignment.Left), new Cell(Utils.AsEuro(aussergerichtlich.Umsatzsteuer), 1, Style.TextAlignment.Right) }));
            aussergerichtlichTable.AddRow(
                new Row(
                    new Cell[] { new Cell(aussergerichtlichVM.LbSumme, 1, Style.TextAlignment.Left), new Cell(Utils.AsEuro(aussergerichtlich.Summe), 1, Style.TextAlignment.Right) }));

            return aussergerichtlichTable;
        }

        /// <summary>
        /// Places the instances side by side: instance i owns columns 2i (label) and 2i+1 (value),
        /// so three instances give six columns.
        /// </summary>
        private Table GetGerichtlicheVertretungTable(IEnumerable<InstanzViewModel> instanzen)
        {
            // The column count is fixed here from the instance count; every row below must supply
            // exactly that many cells, which is why each row uses either one two-column cell or
            // one label/value pair per instance.
            Table gerichtlicheVertretungTable = new Table(2 * instanzen.Count());
            gerichtlicheVertretungTable.WidthStyle = Table.ColumnWidthStyle.ContentFill;
            gerichtlicheVertretungTable.Border =
                BorderLocations.Left |
                BorderLocations.Right |
                BorderLocations.Inside |
                BorderLocations.Outside;
            // Priorities are the odd indexes, i.e. the value columns; for three instances the
            // array is 1, 3, 5.
            gerichtlicheVertretungTable.ColumnPriorities = instanzen.Select((vm, index) => 2 * index + 1).ToArray();
            gerichtlicheVertretungTable.DefaultCellStyle = _normalStyle;

            // Instanz title.
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.Select(vm => new Cell(vm.LbInstanzHeader, 2, Style.TextAlignment.Center)), _boldStyle));

            // Streitwert.
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.SelectMany(vm =>
                new Cell[]{
                    new Cell( vm.LbStreitwert, 1, Style.TextAlignment.Left),
                    new Cell( Utils.AsEuro(vm.Instanz.Streitwert), 1, Style.TextAlignment.Right)
                })));

            // Vergleichsmehrwert.
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.SelectMany(vm =>
                new Cell[]{
                    new Cell(vm.LbVergleichsmehrwertbetrag, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Instanz.Vergleichsmehrwertbetrag), 1, Style.TextAlignment.Right)
                })));

            // "Klägervertretung"
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.Select(vm => new Cell(vm.LbVertretungHeader, 2, Style.TextAlignment.Left)), _boldStyle));
            // The claimant lawyer's fee rows take one AnwaltskostenViewModel per instance, in the
            // same order as the columns.
            AddAnwaltskosten(gerichtlicheVertretungTable, instanzen.Select(i => i.VertretungVM));

            // "Gegnervertretung"
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.Select(vm => new Cell(vm.LbGegnerHeader, 2, Style.TextAlignment.Left)), _boldStyle));
            // The opponent lawyer's rows follow the same layout, taken from each instance's
            // GegnerVM.
            AddAnwaltskosten(gerichtlicheVertretungTable, instanzen.Select(i => i.GegnerVM));

            // Gerichtskosten.
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.SelectMany(vm =>
                new Cell[] {
                    new Cell(vm.LbGerichtskosten, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Instanz.Gerichtskosten), 1, Style.TextAlignment.Right)
                }), _boldStyle));

            // Summe Instanz.
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.SelectMany(vm =>
                new Cell[] {
                    new Cell(vm.LbSummeInstanz, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Instanz.Summe), 1, Style.TextAlignment.Right)
                })));

            // Weitere Kosten.
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.SelectMany(vm =>
                new Cell[] {
                    new Cell(vm.LbWeitereKosten, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Instanz.WeitereKosten), 1, Style.TextAlignment.Right)
                }), _boldStyle));

            // Kumulierte Summe.
            gerichtlicheVertretungTable.AddRow(new Row(instanzen.SelectMany(vm =>
                new Cell[] {
                    new Cell(vm.LbKummulierteSumme, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Instanz.KumulierteSumme), 1, Style.TextAlignment.Right)
                }), _boldStyle));

            // Rows appear in the order they were added: title, amounts, claimant block, opponent
            // block, court costs and the sums.
            return gerichtlicheVertretungTable;
        }

        /// <summary>
        /// Adds one row per fee type, with each view model giving a label/value pair in its
        /// instance's columns. The first view model (index 0) uses the long label and later ones
        /// the short label, so full wording appears only in the leftmost columns.
        /// </summary>
        private void AddAnwaltskosten(Table table, IEnumerable<AnwaltskostenViewModel> anwaltskostenVMs)
        {
            // Nothing is added for an empty sequence, which also keeps the First() calls below
            // from throwing.
            if (!anwaltskostenVMs.Any())
            {
                return;
            }

            // Verfahrensgebuehr.
            table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                new Cell[] {
                    new Cell(index > 0 ? vm.LbVerfahrensgebuehrShort : vm.LbVerfahrensgebuehrLong, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Anwaltskosten.Verfahrensgebuehr), 1, Style.TextAlignment.Right)})));

            // Whether the two difference rows appear is decided by the first view model's
            // ShowEinigung alone, and the decision applies to every instance's columns.
            if (anwaltskostenVMs.First().ShowEinigung)
            {
                // Differenz Verfahrensgebuehr.
                table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                    new Cell[] {
                        new Cell(index > 0 ? vm.LbDifferenzVerfahrensgebuehrShort : vm.LbDifferenzVerfahrensgebuehrLong, 1, Style.TextAlignment.Left),
                        new Cell(Utils.AsEuro(vm.Anwaltskosten.DifferenzVerfahrensgebuehr), 1, Style.TextAlignment.Right)
                    })));
            }

            // This row is added if any view model asks for it; then every instance gets cells,
            // including those whose own flag is false.
            if (anwaltskostenVMs.Any(anwaltskostenVM => anwaltskostenVM.ShowAnrechenbareGebuehr))
            {
                // Anrechenbare Gebuehr.
                table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                    new Cell[] {
                        new Cell(index > 0 ? vm.LbAnrechenbareGebuehrShort : vm.LbAnrechenbareGebuehrLong, 1, Style.TextAlignment.Left),
                        new Cell(Utils.AsEuro(vm.Anwaltskosten.AnrechenbareGebuehr), 1, Style.TextAlignment.Right)
                    })));
            }

            // Terminsgebuehr.
            table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                new Cell[] {
                    new Cell(index > 0 ? vm.LbTerminsgebuehrShort : vm.LbTerminsgebuehrLong, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Anwaltskosten.Terminsgebuehr), 1, Style.TextAlignment.Right)
                })));

            // Uses the same first-view-model check as the Verfahrensgebuehr difference row, so
            // both difference rows appear or are left out together.
            if (anwaltskostenVMs.First().ShowEinigung)
            {
                // Differenz Einigungsgebuehr.
                table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                    new Cell[] {
                        new Cell(index > 0 ? vm.LbDifferenzEinigungsgebuehrShort : vm.LbDifferenzEinigungsgebuehrLong, 1, Style.TextAlignment.Left),
                        new Cell(Utils.AsEuro(vm.Anwaltskosten.DifferenzEinigungsgebuehr), 1, Style.TextAlignment.Right)
                    })));
            }

            // Auslagenpauschale.
            table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                new Cell[] {
                    new Cell(index > 0 ? vm.LbAuslagenShort : vm.LbAuslagenLong, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Anwaltskosten.Auslagen), 1, Style.TextAlignment.Right)
                })));

            // Sonstige Kosten.
            table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                new Cell[] {
                    new Cell(index > 0 ? vm.LbSonstigeKostenShort : vm.LbSonstigeKostenLong, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Anwaltskosten.SonstigeKosten), 1, Style.TextAlignment.Right)
                })));

            // Umsatzsteuer.
            table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                new Cell[] {
                    new Cell(index > 0 ? vm.LbUmsatzsteuerShort : vm.LbUmsatzsteuerLong, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Anwaltskosten.Umsatzsteuer), 1, Style.TextAlignment.Right)
                })));

            // Summe.
            table.AddRow(new Row(anwaltskostenVMs.SelectMany((vm, index) =>
                new Cell[] {
                    new Cell(index > 0 ? vm.LbSummeShort : vm.LbSummeLong, 1, Style.TextAlignment.Left),
                    new Cell(Utils.AsEuro(vm.Anwaltskosten.Summe), 1, Style.TextAlignment.Right)
                })));
        }

        /// <summary>
        /// The header text is "Kostenrisiko - " followed by the view model's name label.
        /// </summary>
        private void AddHeader(RtfDocument document, KostensatzViewModel kostensatzVM)
        {
            AddHeader(document, "Kostenrisiko - " + kostensatzVM.LbName);
        }

        /// <summary>
        /// Same page setup as the Kostensatz export: header, blank row, info table, blank row, then
        /// the quota table.
        /// </summary>
        public string ExportToRtf(QuotentabelleViewModel quotenVM)
        {
            RtfDocument document = new RtfDocument();
            document.LeftMargin = Length.FromCm(1.5);
            document.RightMargin = Length.FromCm(1.5);
            document.DefaultStyleToUse = _normalStyle;

            AddHeader(document, "SELVOLIO Quotentabelle");
            document.AddEmptyRow();

            Table infoTable = GetQuotentabelleInfoTable(quotenVM);
            document.AddTable(infoTable);
            document.AddEmptyRow();

            Table quotenTable = GetQuotentabelleMainTable(quotenVM);
            document.AddTable(quotenTable);

            return document.RenderToString();
        }

        /// <summary>
        /// Summary table above the quotas: the base Streitwert, any instance Streitwerte that
        /// differ from it, the claim amount or a note that it equals the Streitwert, and whether
        /// out-of-court representation is included.
        /// </summary>
        private Table GetQuotentabelleInfoTable(QuotentabelleViewModel quotenVM)
        {
            Table infoTable = new Table(2);
            infoTable.DefaultCellStyle = _normalStyle;
            infoTable.Border =
                BorderLocations.Left |
                BorderLocations.Right |
                BorderLocations.Inside |
                BorderLocations.Outside;
            infoTable.WidthStyle = Table.ColumnWidthStyle.ContentFill;

            infoTable.AddRow(new Row(new Cell[] { new Cell("Streitwert"), AsEuroCell(quotenVM.KostensatzDaten.Basis.Streitwert) }));
            // Only instances whose Streitwert differs from the base value get a row, and the map
            // key is printed as the instance number, e.g. key 2 gives "Abweichender Streitwert 2.
            // Instanz".
            foreach (KeyValuePair<int, InstanzDaten> instanzKvp in Utils.GetInstanzMap(quotenVM.KostensatzDaten).Where(kvp => kvp.Value.Streitwert != quotenVM.KostensatzDaten.Basis.Streitwert))
            {
                infoTable.AddRow(new Row(new Cell[] { new Cell($"Abweichender Streitwert {instanzKvp.Key}. Instanz"), AsEuroCell(instanzKvp.Value.Streitwert) }));
            }
            Quotentabelle quotentabelle = quotenVM.KostensatzDaten.Quotentabelle;
            if (quotentabelle.StreitwertIstKlageforderung)
            {
                // The note spans both columns, so the row still has the table's full width with a
                // single cell.
                infoTable.AddRow(new Row(new Cell[] { new Cell("Streitwert ist Klageforderung", 2, default(Style.TextAlignment)) }));
            }
            else
            {
                infoTable.AddRow(new Row(new Cell[] { new Cell("Klageforderung"), AsEuroCell(quotentabelle.AlternativeKlageforderung) }));
            }
            // One spanning row that starts with "Mit" or "Ohne" depending on the out-of-court
            // flag.
            infoTable.AddRow(new Row(new Cell[] { new Cell((quotenVM.KostensatzDaten.Basis.MitAussergerichtlichenKosten ? "Mit" : "Ohne") + " außergerichtlicher Vertretung", 2, default(Style.TextAlignment)) }));

            return infoTable;
        }

        /// <summary>
        /// Columns are the quote, then the claimant columns of each enabled instance (first,
        /// second, third), then the opponent columns in the same order; with the first two
        /// instances enabled that gives five columns.
        /// </summary>
        private Table GetQuotentabelleMainTable(QuotentabelleViewModel quotenVM)
        {
            // Table header.
            List<string> headerEntries = new List<string>();
            headerEntries.Add(quotenVM.LbQuote);
            if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz)
            {
                headerEntries.Add(quotenVM.LbErsteInstanzKlaeger);
            }
            if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz)
            {
                headerEntries.Add(quotenVM.LbZweiteInstanzKlaeger);
            }
            if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz)
            {
                headerEntries.Add(quotenVM.LbDritteInstanzKlaeger);
            }
            if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz)
            {
                headerEntries.Add(quotenVM.LbErsteInstanzGegner);
            }
            if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz)
            {
                headerEntries.Add(quotenVM.LbZweiteInstanzGegner);
            }
            if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz)
            {
                headerEntries.Add(quotenVM.LbDritteInstanzGegner);
            }

            // The column count comes from the header list, so the per-row checks below must test
            // the same flags in the same order or the rows would not match the header.
            Table quotenTable = new Table(headerEntries.Count);
            quotenTable.WidthStyle = Table.ColumnWidthStyle.ContentFill;
            quotenTable.DefaultCellStyle = _normalStyle;
            quotenTable.Border =
                BorderLocations.Left |
                BorderLocations.Right |
                BorderLocations.Inside |
                BorderLocations.Outside;

            // Header cells are centred and the whole header row is bold.
            quotenTable.AddRow(new Row(headerEntries.Select(entry => new Cell(entry, 1, Style.TextAlignment.Center)), _boldStyle));

            Quotentabelle quotentabelle = quotenVM.KostensatzDaten.Quotentabelle;
            foreach (EintragQuotentabelle eintrag in quotentabelle.Eintraege)
            {
                List<Cell> cells = new List<Cell>();
                // The quote shown is the entry's Quote multiplied by Quotelung, with two decimals
                // under the current culture, e.g. 0.25 times 100 gives 25.00.
                cells.Add(new Cell((eintrag.Quote * quotentabelle.Quotelung).ToString("f2")));
                if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz)
                {
                    cells.Add(AsEuroCell(eintrag.ErsteInstanzKlaeger));
                }
                if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz)
                {
                    cells.Add(AsEuroCell(eintrag.ZweiteInstanzKlaeger));
                }
                if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz)
                {
                    cells.Add(AsEuroCell(eintrag.DritteInstanzKlaeger));
                }
                if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz)
                {
                    cells.Add(AsEuroCell(eintrag.ErsteInstanzGegner));
                }
                if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz)
                {
                    cells.Add(AsEuroCell(eintrag.ZweiteInstanzGegner));
                }
                if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz)
                {
                    cells.Add(AsEuroCell(eintrag.DritteInstanzGegner));
                }

                // The break-even entry is set in bold so it stands out from the other rows.
                Style rowStyle = eintrag.IsBreakEvenQuote ? _boldStyle : _normalStyle;
                quotenTable.AddRow(new Row(cells, rowStyle));
            }

            return quotenTable;
        }

        /// <summary>
        /// Single-column, right-aligned euro cell shared by both quota tables.
        /// </summary>
        private static Cell AsEuroCell(decimal value)
        {
            return new Cell(Utils.AsEuro(value), 1, Style.TextAlignment.Right);
        }

        /// <summary>
        /// Adds a paragraph in the largest style; both exports start with this.
        /// </summary>
        private void AddHeader(RtfDocument document, string content)
        {
            Paragraph paragraph = new Paragraph();
            paragraph.Content = content;
            paragraph.Style = _headerStyle;
            document.AddParagraph(paragraph);
        }

        /// <summary>
        /// Builds the style chain: bold copies normal and sets Bold, and the two header styles
        /// start from bold and only raise the size, by one and three points.
        /// </summary>
        private void SetRtfStyles(string font, double fontSize)
        {
            _normalStyle = new Style("normalStyle");
            _normalStyle.FontName = font;
            _normalStyle.FontSize = fontSize;
            _normalStyle.Alignment = Style.TextAlignment.Left;

            // Passing _normalStyle as the base gives bold text the same font, size and left
            // alignment.
            _boldStyle = new Style("boldStyle", _normalStyle);
            _boldStyle.Bold = true;

            _subHeaderStyle = new Style("subHeaderStyle", _boldStyle);
            _subHeaderStyle.FontSize = fontSize + 1;

            _headerStyle = new Style("headerStyle", _boldStyle);
            _headerStyle.FontSize = fontSize + 3;
        }
    }
}
