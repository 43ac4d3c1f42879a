/*
 * Builds printable documents for two views of a cost-risk calculation, a quote table and a full
 * cost statement, and sends them either to the default printer or to a PDF file. Each of the four
 * public entry points builds an IDocument through GetQuotentabelleDocument or
 * GetKostensatzDocument and hands it to DocumentPrinter; the Kostensatz entry points also set
 * landscape or portrait first. Both builders start from GetPlainDocument, add a page header with
 * logo and title, and then fill nested ITable objects whose rows come from CellContent
 * descriptions passed through the AddCells overloads. Money values are formatted by AsEuro, and
 * sections covering several court instances place the instances side by side, two columns each.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Document;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing;
using Selvolio.Common.Document.Printing.Core;
using Selvolio.Kostenrisiko.Data;
using Selvolio.Kostenrisiko.VM.ViewModel;

namespace Selvolio.Kostenrisiko.VM.Export {
    /// <summary>
    /// Stateless helper: every member is static and only reads its view models, so building and
    /// printing can be called repeatedly without setup or ordering constraints.
    /// </summary>
    internal static class KostensatzPrinter {
        /// <summary>
        /// Describes one table cell before it is created, so row layouts can be written as arrays
        /// or LINQ projections and rendered in one pass by AddCells.
        /// </summary>
        private class CellContent {
            public string PlainContent { get; set; }
            public Alignment HorizontalContentAlignment { get; set; }
            /// <summary>
            /// Null means the cell keeps the font style inherited from its table or document;
            /// AddCells only sets it when a value is given.
            /// </summary>
            public FontStyle? Style { get; set; }
            /// <summary>
            /// Null is treated as a span of 1 by AddCells; a span of 2 is used for labels that
            /// cover both the label and value column of one block.
            /// </summary>
            public int? ColumnSpan { get; set; }

            public CellContent(string plainContent = "", Alignment horizontalContentAlignment = Alignment.Near) {
                // Content must not be null: passing null throws ArgumentNullException here, which
                // is why several callers coalesce labels with ?? "" before constructing a cell.
                PlainContent = plainContent ?? throw new ArgumentNullException(nameof(plainContent));
                HorizontalContentAlignment = horizontalContentAlignment;
            }
        }
        
        /// <summary>
        /// Character 160 is the Unicode no-break space, used in AsEuro so an amount and its € sign
        /// are never split across lines in narrow cells.
        /// </summary>
        private const char _nonBreakingWS = (char) 160;

        public static void PrintQuotentabelle(QuotentabelleViewModel quotenVM) {
            // Builds the quote table document and sends it to the default printer via
            // PrintDocument.
            PrintDocument(GetQuotentabelleDocument(quotenVM));
        }

        public static void PrintKostensatz(KostensatzViewModel kostensatzVM, bool isLandscape) {
            // The orientation is applied after the whole document is built but before printing, so
            // it affects the page layout of all content at once.
            IDocument document = GetKostensatzDocument(kostensatzVM);
            document.PaperMargins.IsLandscape = isLandscape;
            PrintDocument(document);
        }

        public static void CreateQuotentabellePdf(string targetFile, QuotentabelleViewModel quotenVM) {
            // Same document as PrintQuotentabelle, but written to targetFile as PDF instead of
            // being printed; the orientation is left at the document default.
            DocumentPrinter.PrintToPdf(GetQuotentabelleDocument(quotenVM), targetFile);
        }

        public static void CreateKostensatzPdf(string targetFile, KostensatzViewModel kostensatzVM, bool isLandscape) {
            // Builds the same document as PrintKostensatz; only the output target differs.
            IDocument document = GetKostensatzDocument(kostensatzVM);
            document.PaperMargins.IsLandscape = isLandscape;
            DocumentPrinter.PrintToPdf(document, targetFile);
        }

        /// <summary>
        /// Produces a document with two tables: a two-column info table (values in use) and a quote
        /// table with one row per entry of the Quotentabelle, highlighting break-even values.
        /// </summary>
        private static IDocument GetQuotentabelleDocument(QuotentabelleViewModel quotenVM) {
            IDocument document = GetPlainDocument();
            SetHeaderQuotentabelle(document);

            // quoteninformationen
            ITable infoTable = document.AddTable(2);
            // Draws the outer frame and the vertical lines between columns; horizontal lines
            // between rows are not part of the chosen border set.
            infoTable.Border = BorderLocations.LeftRight | BorderLocations.TopBottom | BorderLocations.VerticalInside;
            infoTable.DefaultCellPadding.Set(_defaultHorizontalPadding, _defaultVerticalPadding);
            infoTable.ColumnWidthStyle = ColumnWidthStyle.Proportional;
            infoTable.TableAlignment = Alignment.Near;

            // Each AddCells call here creates one row: a left-aligned label and a right-aligned
            // euro amount.
            AddCells(infoTable,
                     new CellContent("Streitwert", Alignment.Near),
                     new CellContent(AsEuro(quotenVM.KostensatzDaten.Basis.Streitwert), Alignment.Far));

            // The instance map drives both the extra Streitwert rows below and the column count of
            // the quote table.
            IDictionary<int, InstanzDaten> instanzMap = Utils.GetInstanzMap(quotenVM.KostensatzDaten);
            
            // Only instances whose Streitwert differs from the base value get their own row.
            // Example: base 10,000 € and a second instance at 8,000 € gives the row "Abweichender
            // Streitwert 2. Instanz" with 8,000.00 €, while an instance also at 10,000 € adds
            // nothing.
            foreach (KeyValuePair<int, InstanzDaten> entry in instanzMap.Where(kvp => kvp.Value.Streitwert != quotenVM.KostensatzDaten.Basis.Streitwert)) {
                AddCells(infoTable,
                         new CellContent($"Abweichender Streitwert {entry.Key}. Instanz", Alignment.Near),
                         new CellContent(AsEuro(entry.Value.Streitwert), Alignment.Far));
            }
            
            // Either a single spanning note or a labelled AlternativeKlageforderung amount is
            // shown, so the row count differs by case but the table keeps two columns.
            if (quotenVM.KostensatzDaten.Quotentabelle.StreitwertIstKlageforderung) {
                AddCells(infoTable,
                         new CellContent("Streitwert ist Klageforderung", Alignment.Near){ ColumnSpan = 2 });
            }
            else {
                AddCells(infoTable,
                         new CellContent("Klageforderung", Alignment.Near),
                         new CellContent(AsEuro(quotenVM.KostensatzDaten.Quotentabelle.AlternativeKlageforderung), Alignment.Far));
            }

            // Mit or Ohne is chosen from MitAussergerichtlichenKosten; the text spans both columns
            // so the row has no empty value cell.
            AddCells(infoTable,
                     new CellContent((quotenVM.KostensatzDaten.Basis.MitAussergerichtlichenKosten ? "Mit" : "Ohne") + " außergerichtlicher Vertretung", Alignment.Near) {
                         ColumnSpan = 2
                     });

            // quote
            ITable quotenTable = document.AddTable(1 + 2 * instanzMap.Count());
            // Leaves 5 mm between the info table and the quote table, whose column count is one
            // quote column plus two columns per entry of the instance map.
            quotenTable.Margins.Top = Length.FromMillimeter(5);
            quotenTable.Border = BorderLocations.LeftRight | BorderLocations.TopBottom | BorderLocations.VerticalInside;
            quotenTable.DefaultCellPadding.Set(_defaultHorizontalPadding, _defaultVerticalPadding);
            quotenTable.ColumnWidthStyle = ColumnWidthStyle.Proportional;
            quotenTable.TableAlignment = Alignment.Near;
            quotenTable.ShowHeader = true;
            // Header cells are added in the same order the data cells are added per row below:
            // quote, then all enabled Kläger columns in instance order, then all enabled Gegner
            // columns; changing one order without the other misaligns the columns.
            quotenTable.Header.AddText(quotenVM.LbQuote);
            // Uses the same tag-based header size as AsMainHeaderCell.
            quotenTable.Header.FontSize.Set(1, ValueSource.Tag);
            quotenTable.Header.FontStyle.Set(FontStyle.Bold);
            if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) {
                quotenTable.Header.AddText(quotenVM.LbErsteInstanzKlaeger);
            }

            if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) {
                quotenTable.Header.AddText(quotenVM.LbZweiteInstanzKlaeger);
            }

            if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) {
                quotenTable.Header.AddText(quotenVM.LbDritteInstanzKlaeger);
            }

            if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) {
                quotenTable.Header.AddText(quotenVM.LbErsteInstanzGegner);
            }

            if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) {
                quotenTable.Header.AddText(quotenVM.LbZweiteInstanzGegner);
            }

            if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) {
                quotenTable.Header.AddText(quotenVM.LbDritteInstanzGegner);
            }

            // Centers the header labels after all of them exist, overriding the right alignment
            // set for data cells just below.
            foreach (ITableCell headerCell in quotenTable.Header.Cells) {
                headerCell.HorizontalContentAlignment = Alignment.Center;
            }

            // Set after the header is filled, so it applies to the data rows, which are added next
            // without an explicit alignment.
            quotenTable.DefaultHorizontalContentAlignment = Alignment.Far;
            
            // One row per Quotentabelle entry, in the order the entries are stored.
            foreach (EintragQuotentabelle entry in quotenVM.KostensatzDaten.Quotentabelle.Eintraege) {
                ITableRow row = quotenTable.AddRow();

                // The stored quote is scaled by Quotelung and shown with two decimals. Example:
                // Quote 0.25 with Quotelung 100 prints 25.00 (decimal separator follows the
                // current culture).
                ITableCell<ITextContainer> cell = row.AddText((entry.Quote * (decimal)quotenVM.KostensatzDaten.Quotentabelle.Quotelung).ToString("f2"));
                // The quote cell is marked by the entry's own IsBreakEvenQuote flag, independently
                // of the per-instance comparisons below.
                if (entry.IsBreakEvenQuote) {
                    cell.Background.Value = _breakEvenColor;
                }

                if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) {
                    cell = row.AddText(AsEuro(entry.ErsteInstanzKlaeger));
                    // A Kläger cell is highlighted when this entry's quote equals that instance's
                    // break-even quote, so each instance column can mark a different row.
                    if (entry.Quote == quotenVM.KostensatzDaten.Quotentabelle.BreakEvenQuoteErsteInstanz) {
                        cell.Background.Value = _breakEvenColor;
                    }
                }

                if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) {
                    cell = row.AddText(AsEuro(entry.ZweiteInstanzKlaeger));
                    if (entry.Quote == quotenVM.KostensatzDaten.Quotentabelle.BreakEvenQuoteZweiteInstanz) {
                        cell.Background.Value = _breakEvenColor;
                    }
                }

                if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) {
                    cell = row.AddText(AsEuro(entry.DritteInstanzKlaeger));
                    if (entry.Quote == quotenVM.KostensatzDaten.Quotentabelle.BreakEvenQuoteDritteInstanz) {
                        cell.Background.Value = _breakEvenColor;
                    }
                }

                // Gegner columns are filled the same way but are never highlighted.
                if (quotenVM.KostensatzDaten.Basis.MitErsterInstanz) {
                    row.AddText(AsEuro(entry.ErsteInstanzGegner));
                }

                if (quotenVM.KostensatzDaten.Basis.MitZweiterInstanz) {
                    row.AddText(AsEuro(entry.ZweiteInstanzGegner));
                }

                if (quotenVM.KostensatzDaten.Basis.MitDritterInstanz) {
                    row.AddText(AsEuro(entry.DritteInstanzGegner));
                }
            }

            return document;
        }

        /// <summary>
        /// Lays out the cost statement as nested tables: a full-width page table holds a hideable
        /// container, which holds a two-cell result row (Basisdaten left, out-of-court costs right)
        /// and, when enabled, the court representation section below it.
        /// </summary>
        private static IDocument GetKostensatzDocument(KostensatzViewModel kostensatzVM) {
            IDocument document = GetPlainDocument();
            SetHeaderKostensatz(document, kostensatzVM);

            ITable pageTable = document.AddTable(1);
            // The wrapper tables use zero padding so only the inner data tables contribute spacing
            // and borders.
            pageTable.DefaultCellPadding.Set(Length.Zero);
            pageTable.StretchToFullWidth = true;

            ITable previewHideableTable = pageTable.AddRow().AddTable(1, 1).Content;
            previewHideableTable.DefaultCellPadding.Set(Length.Zero);
            previewHideableTable.StretchToFullWidth = true;

            // A two-column table with a 5 mm bottom margin separating it from the court
            // representation block that may follow.
            ITable ergebnisTable = previewHideableTable.AddRow().AddTable(2, 1).Content;
            ergebnisTable.Margins.Bottom = Length.FromMillimeter(5);
            ergebnisTable.StretchToFullWidth = true;

            ITableRow ergebnisRow = ergebnisTable.AddRow();

            // The Basisdaten cell is always added; it is anchored top-left so it lines up with the
            // optional out-of-court cell when the two differ in height.
            ITableCell<ITable> basisCell = ergebnisRow.AddTable(1, 1);
            basisCell.HorizontalContentAlignment = Alignment.Near;
            basisCell.VerticalContentAlignment = Alignment.Near;

            ITable basisTable = basisCell.Content;
            basisTable.ColumnWidthStyle = ColumnWidthStyle.Proportional;
            basisTable.ShowHeader = true;
            AsMainHeaderCell(basisTable.Header.AddText("Basisdaten"));
            // The data rows sit in a nested two-column table inside one row below the header, so
            // the header centers over the whole block.
            FillBasisTableData(basisTable.AddRow().AddTable(2, 1).Content, kostensatzVM.BasisVM);

            // The second cell of the result row exists only with out-of-court costs; otherwise the
            // row contains just the Basisdaten cell.
            if (kostensatzVM.Kostensatz.Basis.MitAussergerichtlichenKosten) {
                ITableCell<ITable> aussergerichtlichCell = ergebnisRow.AddTable(1, 1);
                aussergerichtlichCell.HorizontalContentAlignment = Alignment.Far;
                aussergerichtlichCell.VerticalContentAlignment = Alignment.Near;

                ITable aussergerichtlicheKostenTable = aussergerichtlichCell.Content;
                aussergerichtlicheKostenTable.ColumnWidthStyle = ColumnWidthStyle.Proportional;
                aussergerichtlicheKostenTable.ShowHeader = true;
                AsMainHeaderCell(aussergerichtlicheKostenTable.Header.AddText("Außergerichtliche Vertretung"));
                FillAussergerichtlichTableData(aussergerichtlicheKostenTable.AddRow().AddTable(2, 1).Content, kostensatzVM.AussergerichtlichVM);
            }

            // Only enabled instances are collected, in first, second, third order, which fixes
            // their left-to-right column order in the document.
            if (kostensatzVM.BasisVM.Basis.MitGerichtlicherVertretung) {
                List<InstanzViewModel> instanzVMs = new List<InstanzViewModel>();

                if (kostensatzVM.BasisVM.Basis.MitErsterInstanz) {
                    instanzVMs.Add(kostensatzVM.ErsteInstanzVM);
                }

                if (kostensatzVM.BasisVM.Basis.MitZweiterInstanz) {
                    instanzVMs.Add(kostensatzVM.ZweiteInstanzVM);
                }

                if (kostensatzVM.BasisVM.Basis.MitDritterInstanz) {
                    instanzVMs.Add(kostensatzVM.DritteInstanzVM);
                }

                // The section goes into the hideable container, after the result row, so it
                // appears below the Basisdaten and out-of-court tables.
                AddGerichtlicheVertretung(previewHideableTable, instanzVMs);
            }

            return document;
        }

        /// <summary>
        /// Every document starts with Verdana at 9.2 pt, regular style and centered text; tables
        /// and cells override these defaults where needed.
        /// </summary>
        private static IDocument GetPlainDocument() {
            IDocument document = LibFactory.CreateDocument();
            document.FontSize.Value = 9.2f;
            document.FontName.Value = "Verdana";
            document.FontStyle.Value = FontStyle.Regular;
            document.TextAlignment.Value = TextAlignment.Center;
            return document;
        }

        /// <summary>
        /// Renders all given instances side by side, two columns each (label and amount), and
        /// writes one table row per cost line across all instances.
        /// </summary>
        private static void AddGerichtlicheVertretung(ITable contentTable, IEnumerable<InstanzViewModel> instanzVMs) {
            // With no instances nothing is added, not even the section header.
            if (!instanzVMs.Any()) {
                return;
            }

            ITable innerTable = contentTable.AddRow().AddTable(1, 1).Content;
            innerTable.ShowHeader = true;
            innerTable.StretchToFullWidth = true;
            AsMainHeaderCell(innerTable.Header.AddText("Gerichtliche Vertretung"));

            // Two columns per instance, e.g. three instances produce a six-column table.
            int count = instanzVMs.Count() * 2;

            ITable multiInstanzTable = innerTable.AddRow().AddTable(count, 1).Content;
            multiInstanzTable.ColumnWidthStyle = ColumnWidthStyle.Proportional;
            multiInstanzTable.StretchToFullWidth = true;
            multiInstanzTable.Border = BorderLocations.LeftRight | BorderLocations.TopBottom | BorderLocations.VerticalInside;
            multiInstanzTable.ShowHeader = true;
            multiInstanzTable.DefaultCellPadding.Set(_defaultHorizontalPadding, _defaultVerticalPadding);
            // Header row: one bold, centered cell per instance spanning its two columns.
            AddCells(multiInstanzTable.Header, instanzVMs.Select(inst => new CellContent(inst.LbInstanzHeader, Alignment.Center) {
                                                                                              Style = FontStyle.Bold,
                                                                                              ColumnSpan = 2
                                                                                          }));
            // Each SelectMany flattens the label/amount pairs of all instances into one row, so
            // cell order is instance 1 label, instance 1 amount, instance 2 label, and so on.
            AddCells(multiInstanzTable, instanzVMs.SelectMany(inst => new[] {
                                                                                new CellContent(inst.LbStreitwert, Alignment.Near),
                                                                                new CellContent(AsEuro(inst.Instanz.Streitwert), Alignment.Far)
                                                                            }));
            AddCells(multiInstanzTable, instanzVMs.SelectMany(inst => new[] {
                                                                                new CellContent(inst.LbVergleichsmehrwertbetrag, Alignment.Near),
                                                                                new CellContent(AsEuro(inst.Instanz.Vergleichsmehrwertbetrag), Alignment.Far)
                                                                            }));
            // Bold subheading spanning both columns of each instance, followed by that instance's
            // own lawyer cost rows.
            AddCells(multiInstanzTable, instanzVMs.Select(inst => new CellContent(inst.LbVertretungHeader, Alignment.Near) {
                                                                                              Style = FontStyle.Bold,
                                                                                              ColumnSpan = 2
                                                                                          }));
            // The lawyer costs come from each instance's VertretungVM; the same AddAnwaltskosten
            // layout is reused for the opposing side just below.
            AddAnwaltskosten(multiInstanzTable, instanzVMs.Select(inst => inst.VertretungVM));
            AddCells(multiInstanzTable, instanzVMs.Select(inst => new CellContent(inst.LbGegnerHeader, Alignment.Near) {
                                                                                              Style = FontStyle.Bold,
                                                                                              ColumnSpan = 2
                                                                                          }));
            AddAnwaltskosten(multiInstanzTable, instanzVMs.Select(inst => inst.GegnerVM));
            // Court costs, per-instance sum, further costs and cumulative sum close the table; the
            // bold rows stand out from the plain per-instance sum.
            AddCells(multiInstanzTable, instanzVMs.SelectMany(inst => new[] {
                                                                                new CellContent(inst.LbGerichtskosten, Alignment.Near) { Style = FontStyle.Bold }, 
                                                                                new CellContent(AsEuro(inst.Instanz.Gerichtskosten), Alignment.Far) { Style = FontStyle.Bold }
                                                                            }));
            AddCells(multiInstanzTable, instanzVMs.SelectMany(inst => new[] {
                                                                                new CellContent(inst.LbSummeInstanz, Alignment.Near), 
                                                                                new CellContent(AsEuro(inst.Instanz.Summe), Alignment.Far)
                                                                            }));
            AddCells(multiInstanzTable, instanzVMs.SelectMany(inst => new[] {
                                                                                new CellContent(inst.LbWeitereKosten, Alignment.Near) { Style = FontStyle.Bold }, 
                                                                                new CellContent(AsEuro(inst.Instanz.WeitereKosten), Alignment.Far) { Style = FontStyle.Bold } 
                                                                            }));
            AddCells(multiInstanzTable, instanzVMs.SelectMany(inst => new[] {
                                                                                new CellContent(inst.LbKummulierteSumme, Alignment.Near) { Style = FontStyle.Bold },
                                                                                new CellContent(AsEuro(inst.Instanz.KumulierteSumme), Alignment.Far) { Style = FontStyle.Bold }
                                                                            }));
        }

        /// <summary>
        /// Adds one row per fee type for all given lawyer-cost view models side by side. The first
        /// view model gets the long label, every later one the short label, so only the leftmost
        /// column is fully described.
        /// </summary>
        private static void AddAnwaltskosten(ITable table, IEnumerable<AnwaltskostenViewModel> anwaltskostenVMs) {
            if (!anwaltskostenVMs.Any()) {
                return;
            }

            // The (vm, index) overload of SelectMany supplies the position used to pick the long
            // or short label.
            AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                 new CellContent(index > 0 ? vm.LbVerfahrensgebuehrShort : vm.LbVerfahrensgebuehrLong,
                                                                                                 Alignment.Near), 
                                                                                 new CellContent(AsEuro(vm.Anwaltskosten.Verfahrensgebuehr), Alignment.Far), 
                                                                             }));
            // Whether the Einigung-related rows appear is decided by the first view model alone.
            if (anwaltskostenVMs.First().ShowEinigung) {
                AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                     new CellContent(index > 0 ? vm.LbDifferenzVerfahrensgebuehrShort : vm.LbDifferenzVerfahrensgebuehrLong,
                                                                                                     Alignment.Near),
                                                                                     new CellContent(AsEuro(vm.Anwaltskosten.DifferenzVerfahrensgebuehr), Alignment.Far)
                                                                                 }));
            }

            // The Anrechenbare Gebühr row is added when at least one view model requests it; the
            // others then show their own amount in that row.
            if (anwaltskostenVMs.Any(anwaltskostenVM => anwaltskostenVM.ShowAnrechenbareGebuehr)) {
                AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                     new CellContent(index > 0 ? vm.LbAnrechenbareGebuehrShort : vm.LbAnrechenbareGebuehrLong,
                                                                                                     Alignment.Near),
                                                                                     new CellContent(AsEuro(vm.Anwaltskosten.AnrechenbareGebuehr), Alignment.Far)
                                                                                 }));
            }

            AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                 new CellContent(index > 0 ? vm.LbTerminsgebuehrShort : vm.LbTerminsgebuehrLong,
                                                                                                 Alignment.Near), 
                                                                                 new CellContent(AsEuro(vm.Anwaltskosten.Terminsgebuehr), Alignment.Far)
                                                                             }));
            // Einigungsgebühr and Differenz-Einigungsgebühr each use the same first-view-model
            // check as the Differenz-Verfahrensgebühr row.
            if (anwaltskostenVMs.First().ShowEinigung) {
                AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                     new CellContent(index > 0 ? vm.LbEinigungsgebuehrShort : vm.LbEinigungsgebuehrLong,
                                                                                                     Alignment.Near),
                                                                                     new CellContent(AsEuro(vm.Anwaltskosten.Einigungsgebuehr), Alignment.Far)
                                                                                 }));
            }

            if (anwaltskostenVMs.First().ShowEinigung) {
                AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                     new CellContent(index > 0 ? vm.LbDifferenzEinigungsgebuehrShort : vm.LbDifferenzEinigungsgebuehrLong,
                                                                                                     Alignment.Near),
                                                                                     new CellContent(AsEuro(vm.Anwaltskosten.DifferenzEinigungsgebuehr), Alignment.Far)
                                                                                 }));
            }

            // Auslagen, sonstige Kosten, Umsatzsteuer and Summe rows are always added, in this
            // order, for every view model.
            AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                 new CellContent(index > 0 ? vm.LbAuslagenShort : vm.LbAuslagenLong, Alignment.Near),
                                                                                 new CellContent(AsEuro(vm.Anwaltskosten.Auslagen), Alignment.Far)
                                                                             }));
            AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                 new CellContent(index > 0 ? vm.LbSonstigeKostenShort : vm.LbSonstigeKostenLong,
                                                                                                 Alignment.Near),
                                                                                 new CellContent(AsEuro(vm.Anwaltskosten.SonstigeKosten), Alignment.Far)
                                                                             }));
            AddCells(table, anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                                 new CellContent(index > 0 ? vm.LbUmsatzsteuerShort : vm.LbUmsatzsteuerLong,
                                                                                                 Alignment.Near), 
                                                                                 new CellContent(AsEuro(vm.Anwaltskosten.Umsatzsteuer), Alignment.Far)
                                                                             }));
            AddCells(table,
                     anwaltskostenVMs.SelectMany((vm, index) => new[] {
                                                                          new CellContent(index > 0 ? vm.LbSummeShort : vm.LbSummeLong, Alignment.Near),
                                                                          new CellContent(AsEuro(vm.Anwaltskosten.Summe), Alignment.Far)
                                                                      }));
        }

        /// <summary>
        /// Fills the two-column out-of-court table: one label/amount row per fee, ending with a
        /// bold sum row.
        /// </summary>
        private static void FillAussergerichtlichTableData(ITable aussergerichtlichDataTable, AussergerichtlichViewModel aussergerichtlichVM) {
            AussergerichtlicheKostenDaten k = aussergerichtlichVM.Aussergerichtlich;
            aussergerichtlichDataTable.ColumnWidthStyle = ColumnWidthStyle.Proportional;
            aussergerichtlichDataTable.Border = BorderLocations.LeftRight | BorderLocations.TopBottom | BorderLocations.VerticalInside;
            aussergerichtlichDataTable.DefaultCellPadding.Set(_defaultHorizontalPadding, _defaultVerticalPadding);
            // The label carries the fee rate with one decimal, e.g. a rate of 1.3 appends " (1.3)"
            // to the Geschäftsgebühr label.
            AddCells(aussergerichtlichDataTable,
                     new CellContent(aussergerichtlichVM.LbGeschaeftsgebuehr + " (" + k.QuoteGeschaeftsgebuehr.ToString("f1") + ")", Alignment.Near),
                     new CellContent(AsEuro(k.Geschaeftsgebuehr), Alignment.Far));
            // The ?? "" guards keep a missing label from reaching CellContent, whose constructor
            // rejects null.
            AddCells(aussergerichtlichDataTable, new CellContent(aussergerichtlichVM.LbEinigungsgebuehr ?? "", Alignment.Near), new CellContent(AsEuro(k.Einigungsgebuehr), Alignment.Far));
            AddCells(aussergerichtlichDataTable, new CellContent(aussergerichtlichVM.LbAuslagenpauschale ?? "", Alignment.Near), new CellContent(AsEuro(k.Auslagen), Alignment.Far));
            AddCells(aussergerichtlichDataTable, new CellContent(aussergerichtlichVM.LbUmsatzsteuer ?? "", Alignment.Near), new CellContent(AsEuro(k.Umsatzsteuer), Alignment.Far));
            AddCells(aussergerichtlichDataTable,
                     new CellContent(aussergerichtlichVM.LbSumme ?? "", Alignment.Near) { Style = FontStyle.Bold },
                     new CellContent(AsEuro(k.Summe), Alignment.Far) { Style = FontStyle.Bold });
        }
        
        /// <summary>
        /// Fills the two-column Basisdaten table: Streitwert as euro amount, then tax rate and
        /// party counts as plain numbers.
        /// </summary>
        private static void FillBasisTableData(ITable basisDataTable, BasisViewModel basisVM) {
            basisDataTable.ColumnWidthStyle = ColumnWidthStyle.Proportional;
            basisDataTable.Border = BorderLocations.LeftRight | BorderLocations.TopBottom | BorderLocations.VerticalInside;
            basisDataTable.DefaultCellPadding.Set(_defaultHorizontalPadding, _defaultVerticalPadding);
            
            AddCells(basisDataTable, new CellContent(basisVM.LbStreitwert, Alignment.Near), new CellContent(AsEuro(basisVM.Basis.Streitwert), Alignment.Far));
            // The tax rate is printed with its default ToString, without a percent sign or fixed
            // decimals.
            AddCells(basisDataTable, new CellContent(basisVM.LbUmsatzsteuer, Alignment.Near), new CellContent(basisVM.Basis.Umsatzsteuersatz.ToString(), Alignment.Far));
            AddCells(basisDataTable, new CellContent(basisVM.LbAnzahlMandanten, Alignment.Near), new CellContent(basisVM.Basis.AnzahlMandanten.ToString(), Alignment.Far));
            AddCells(basisDataTable, new CellContent(basisVM.LbAnzahlGegner, Alignment.Near), new CellContent(basisVM.Basis.AnzahlGegner.ToString(), Alignment.Far));
            AddCells(basisDataTable, new CellContent(basisVM.LbAnzahlGegnerRA, Alignment.Near), new CellContent(basisVM.Basis.AnzahlGegnerischeRA.ToString(), Alignment.Far));
        }
        
        /// <summary>
        /// Shows the header on every page with the logo on the left and a bold, centered title.
        /// </summary>
        private static void SetHeaderQuotentabelle(IDocument document) {
            document.ShowHeader = ShowInDocument.AllPages;
            Length headerHeight = document.PaperMargins.HeaderHeight;
            // The logo is drawn as a square whose side equals the header height, so it always fits
            // the header band.
            document.Header.AddImage(Alignment.Near, Alignment.Center, Properties.Resources.ram_logo_128, new Length2D(headerHeight, headerHeight));
            var headerText = document.Header.AddText(Alignment.Center, Alignment.Center, "SELVOLIO Quotentabelle");
            // Uses tag size 3.0, larger than the 1.0 used for table headers.
            headerText.FontSize.Set(3.0f, ValueSource.Tag);
            headerText.FontStyle.Set(FontStyle.Bold);
        }

        /// <summary>
        /// Same header layout as the quote table, with the calculation's name appended to the
        /// title.
        /// </summary>
        private static void SetHeaderKostensatz(IDocument document, KostensatzViewModel kostensatzVM) {
            document.ShowHeader = ShowInDocument.AllPages;
            Length headerHeight = document.PaperMargins.HeaderHeight;
            document.Header.AddImage(Alignment.Near, Alignment.Center, Properties.Resources.ram_logo_128, new Length2D(headerHeight, headerHeight));
            var headerText = document.Header.AddText(Alignment.Center, Alignment.Center, "SELVOLIO Kostenrisiko - " + kostensatzVM.LbName);
            headerText.FontSize.Set(3.0f, ValueSource.Tag);
            headerText.FontStyle.Value = FontStyle.Bold;
        }

        /// <summary>
        /// Shared style for section headings: bold, centered, tag size 1.0.
        /// </summary>
        private static void AsMainHeaderCell(ICell cell) {
            cell.FontStyle.Value = FontStyle.Bold;
            cell.HorizontalContentAlignment = Alignment.Center;
            cell.FontSize.Set(1.0f, ValueSource.Tag);
        }

        /// <summary>
        /// Padding used by every bordered data table so their cells line up across sections.
        /// </summary>
        private static readonly Length _defaultHorizontalPadding = Length.FromMillimeter(1.0);
        private static readonly Length _defaultVerticalPadding = Length.FromMillimeter(0.7);

        /// <summary>
        /// Background used for the break-even highlighting in the quote table.
        /// </summary>
        private static readonly Color _breakEvenColor = Color.LightCoral;

        #region Convert to string

        /// <summary>
        /// Formats with a thousands separator and exactly two decimals using the current culture,
        /// e.g. 1234.5 becomes 1.234,50 € under a German culture or 1,234.50 € under an English
        /// one.
        /// </summary>
        private static string AsEuro(decimal value) {
            return $"{value:#,0.00}{_nonBreakingWS}€";
        }

        #endregion

        #region Add a row

        /// <summary>
        /// Convenience overload for fixed cell lists; each call creates exactly one new row.
        /// </summary>
        private static void AddCells(ITable table, params CellContent[] cells) {
            AddCells(table, cells.AsEnumerable());
        }

        /// <summary>
        /// Adds a new row to the table and fills it; an empty sequence still leaves an empty row
        /// behind.
        /// </summary>
        private static void AddCells(ITable table, IEnumerable<CellContent> cells) {
            AddCells(table.AddRow(), cells);
        }

        /// <summary>
        /// Cells are appended in sequence order; column positions result from the cumulative spans,
        /// so a span of 2 advances by two columns.
        /// </summary>
        private static void AddCells(ITableRow row, IEnumerable<CellContent> cells) {
            foreach (CellContent cellContent in cells) {
                // A missing ColumnSpan is rendered as a single column.
                ITableCell<ITextContainer> cell = row.AddText(cellContent.PlainContent, cellContent.ColumnSpan ?? 1);
                // Font style is only set when specified, so unstyled cells keep the inherited
                // style.
                if (cellContent.Style != null) {
                    cell.FontStyle.Value = cellContent.Style.Value;
                }

                // Alignment is always applied, since CellContent defaults it to Near.
                cell.HorizontalContentAlignment = cellContent.HorizontalContentAlignment;
            }
        }

        #endregion

        #region Print

        /// <summary>
        /// A new System.Drawing PrinterSettings instance refers to the system's default printer, so
        /// its name is that printer's name.
        /// </summary>
        private static string GetDefaultPrinter() {
            var settings = new System.Drawing.Printing.PrinterSettings();
            return settings.PrinterName;
        }

        private static void PrintDocument(IDocument document) {
            // This PrinterSettings is the document library's own type, distinct from the
            // System.Drawing one used only to read the default printer name.
            var printerSettings = new PrinterSettings {
                                                          PrinterName = GetDefaultPrinter()
                                                      };
            DocumentPrinter.PrintDocument(document, printerSettings);
        }

        #endregion
    }
}
