/*
 * Decides whether two document trees are equal. It walks each tree depth-first into a flat list of
 * parts and compares the two lists position by position with a nested equality comparer. For each
 * pair, the comparer first checks the shared formatting properties, then picks a type-specific
 * comparison by pattern matching on the part's interface. That comparison goes on through cells,
 * tables, text containers, images and document-level settings. A part's children are not compared
 * inside the part; they appear later in the flattened list, so the list comparison covers them.
 * All comparisons are static and keep no state, so no call order is needed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Core
{
    public class DocumentComparer
    {
        /// <summary>
        /// Returns true only when both documents flatten to lists of equal length whose parts match
        /// pairwise in order; lists of different length are unequal.
        /// </summary>
        public static bool AreEqual(IDocument document1, IDocument document2)
        {
            // ToList runs the lazy recursive walk to completion, so each tree is fully enumerated
            // before any pair is compared.
            List<IDocumentPartBase> parts1 = Flatten(document1).ToList();
            List<IDocumentPartBase> parts2 = Flatten(document2).ToList();

            // Example: if one document flattens to [document, body, paragraph, text], the other
            // must also yield four parts that match in exactly that order.
            return parts1.SequenceEqual(parts2, new DocumentPartBaseComparer());
        }

        /// <summary>
        /// Yields a part before its descendants and recurses into children in the order Children
        /// returns them, so siblings keep their order and each subtree is emitted contiguously.
        /// </summary>
        static IEnumerable<IDocumentPartBase> Flatten(IDocumentPartBase documentPartBase)
        {
            yield return documentPartBase;

            foreach (IDocumentPartBase child in documentPartBase.Children)
            {
                foreach (IDocumentPartBase flattenChild in Flatten(child))
                {
                    yield return flattenChild;
                }
            }
        }

        /// <summary>
        /// Compares one pair of parts on their own attributes only; descendants are compared as
        /// later elements of the flattened lists.
        /// </summary>
        class DocumentPartBaseComparer : IEqualityComparer<IDocumentPartBase>
        {
            public bool Equals(IDocumentPartBase x, IDocumentPartBase y)
            {
                // Shared formatting is checked first, so a mismatch there rejects the pair before
                // any type test.
                if (!ArePropertiesEqual(x, y))
                {
                    return false;
                }

                // Each kind pairs a positive case with a catch-all for the same kind, so a part of
                // one kind never equals a part of another; the case order decides the branch for
                // an object implementing several of these interfaces.
                switch (x)
                {
                    case IText x1 when y is IText y1:
                        return string.Equals(x1.Content, y1.Content);
                    case IText _:
                        return false;
                    // Resolves to the nested IDocument overload below, which compares header and
                    // footer flags, paper margins, metadata and settings rather than flattening
                    // again.
                    case IDocument document when y is IDocument document1:
                        return AreEqual(document, document1);
                    case IDocument _:
                        return false;
                    case IDocumentPart part when y is IDocumentPart documentPart:
                        return AreEqual(part, documentPart);
                    // A part that is neither text, document nor document part is never equal to
                    // anything, even to itself.
                    default:
                        return false;
                }
            }

            /// <summary>
            /// Returns one constant for every part, which keeps equal parts hashing alike;
            /// SequenceEqual compares through Equals.
            /// </summary>
            public int GetHashCode(IDocumentPartBase obj)
            {
                return 0;
            }

            /// <summary>
            /// The nine properties are joined with short-circuit evaluation, so comparison stops at
            /// the first one that differs.
            /// </summary>
            static bool ArePropertiesEqual(IDocumentPartBase part1, IDocumentPartBase part2)
            {
                return AreEqual(part1.FontSize, part2.FontSize) &&
                       AreEqual(part1.FontName, part2.FontName) &&
                       AreEqual(part1.FontStyle, part2.FontStyle) &&
                       AreEqual(part1.UnderlineStyle, part2.UnderlineStyle) &&
                       AreEqual(part1.StrikeoutStyle, part2.StrikeoutStyle) &&
                       AreEqual(part1.TextAlignment, part2.TextAlignment) &&
                       AreEqual(part1.Foreground, part2.Foreground) &&
                       AreEqual(part1.Background, part2.Background) &&
                       AreEqual(part1.DefaultTabulator, part2.DefaultTabulator);
            }

            /// <summary>
            /// Example: the same font size held by two parts with different value sources counts as
            /// different; object.Equals treats two null values as equal.
            /// </summary>
            static bool AreEqual<T>(IProperty<T> property1, IProperty<T> property2)
            {
                // The value source has to be equal.
                // However the property value has to be equal as well.

                return property1.ValueSource == property2.ValueSource &&
                       object.Equals(property1.Value, property2.Value);
            }

            static bool AreEqual(IDocumentPart x, IDocumentPart y)
            {
                // Margins and padding are compared before the type dispatch, so every kind of
                // layout part needs both to match.
                if (!Margins.Equals(x.Margins, y.Margins) || !Margins.Equals(x.Padding, y.Padding))
                {
                    return false;
                }

                // The first interface x implements picks the branch, and the test on y then
                // requires the same kind.
                switch (x)
                {
                    case ICell x1 when y is ICell y1:
                        return AreEqual(x1, y1);
                    case ICell _:
                        return false;
                    case ITable x1 when y is ITable y1:
                        return AreEqual(x1, y1);
                    case ITable _:
                        return false;
                    // Float containers, table rows, empty parts and document bodies are matched by
                    // kind alone; their contents are compared as the children that follow them in
                    // the flattened list.
                    case IFloatContainer _:
                        return y is IFloatContainer;
                    case ITextContainer x1 when y is ITextContainer y1:
                        return AreEqual(x1, y1);
                    case ITextContainer _:
                        return false;
                    case IPageNumber x1 when y is IPageNumber y1:
                        return x1.PageNumberFormat == y1.PageNumberFormat;
                    case IPageNumber _:
                        return false;
                    case IImage x1 when y is IImage y1:
                        return AreEqual(x1, y1);
                    case IImage _:
                        return false;
                    case ITableRow _:
                        return y is ITableRow;
                    case IEmpty _:
                        return y is IEmpty;
                    case IDocumentBody _:
                        return y is IDocumentBody;
                    default:
                        return false;
                }
            }

            /// <summary>
            /// Both content alignments must match before the cell kind is examined; a cell that is
            /// neither floating nor a table cell is never equal.
            /// </summary>
            static bool AreEqual(ICell x, ICell y)
            {
                if (x.HorizontalContentAlignment != y.HorizontalContentAlignment ||
                    x.VerticalContentAlignment != y.VerticalContentAlignment)
                {
                    return false;
                }

                switch (x)
                {
                    case IFloatingCell _:
                        return y is IFloatingCell;
                    case ITableCell x1 when y is ITableCell y1:
                        return AreEqual(x1, y1);
                    default:
                        return false;
                }
            }

            static bool AreEqual(ITableCell x, ITableCell y)
            {
                return x.ColumnIndex == y.ColumnIndex &&
                       x.ColumnSpan == y.ColumnSpan &&
                       x.Border == y.Border;
            }

            static bool AreEqual(ITable x, ITable y)
            {
                bool areTableDefaultPropertiesEqual = x.ColumnCount == y.ColumnCount &&
                                                      x.ShowHeader == y.ShowHeader &&
                                                      x.Border == y.Border &&
                                                      x.BorderThickness == y.BorderThickness &&
                                                      x.TableAlignment == y.TableAlignment &&
                                                      x.StretchToFullWidth == y.StretchToFullWidth &&
                                                      x.ColumnWidthStyle == y.ColumnWidthStyle &&
                                                      x.DefaultVerticalContentAlignment ==
                                                      y.DefaultVerticalContentAlignment &&
                                                      x.DefaultHorizontalContentAlignment ==
                                                      y.DefaultHorizontalContentAlignment &&
                                                      Margins.Equals(x.DefaultCellMargins, y.DefaultCellMargins) &&
                                                      Margins.Equals(x.DefaultCellPadding, y.DefaultCellPadding);

                // The loop keeps running after a mismatch; the flag only records whether any
                // column setup differed.
                bool areColumnSetupsEqual = true;

                // Column setups are compared by index for x's ColumnCount entries, using
                // ColumnSetup.AreEqual.
                for (int i = 0; i < x.ColumnCount; i++)
                {
                    if (!ColumnSetup.AreEqual(x.ColumnSetup[i], y.ColumnSetup[i]))
                    {
                        areColumnSetupsEqual = false;
                    }
                }

                // Column widths must match element by element in the same order, by the elements'
                // default equality.
                return areTableDefaultPropertiesEqual && areColumnSetupsEqual &&
                       x.ColumnWidthsProperties.SequenceEqual(y.ColumnWidthsProperties);
            }

            static bool AreEqual(ITextContainer x, ITextContainer y)
            {
                // Tab stops must match pairwise in order, so the same stops listed in another
                // order are unequal.
                if (!x.TabStops.SequenceEqual(y.TabStops, new TabstopComparer()))
                {
                    return false;
                }

                // Two text containers also differ when only one of them is a paragraph.
                return (x is IParagraph) == (y is IParagraph);
            }

            static bool AreEqual(IImage x, IImage y)
            {
                // Short-circuiting means the raw image data is only walked element by element
                // after sizes, aspect flag and alignment all matched.
                return x.DesiredSize == y.DesiredSize &&
                       x.MinimalSize == y.MinimalSize &&
                       x.ForceAspectRatio == y.ForceAspectRatio &&
                       x.HorizontalAlignment == y.HorizontalAlignment &&
                       x.AsRawData().SequenceEqual(y.AsRawData());
            }

            static bool AreEqual(IDocument x, IDocument y)
            {
                // Covers document-level settings only; the document's parts are compared through
                // the flattened list.
                return x.ShowHeader == y.ShowHeader &&
                       x.ShowFooter == y.ShowFooter &&
                       AreEqual(x.PaperMargins, y.PaperMargins) &&
                       AreEqual(x.Metadata, y.Metadata) &&
                       AreEqual(x.Settings, y.Settings);
            }

            static bool AreEqual(IDocumentSettings x, IDocumentSettings y)
            {
                // Static string.Equals is ordinal and case-sensitive, and two null watermarks
                // count as equal; the same holds for author and title below.
                return x.ShowWatermark == y.ShowWatermark &&
                       string.Equals(x.Watermark, y.Watermark) &&
                       x.WatermarkFontSize == y.WatermarkFontSize &&
                       x.UseEvenOddPaging == y.UseEvenOddPaging;
            }

            static bool AreEqual(IMetadata x, IMetadata y)
            {
                return string.Equals(x.Author, y.Author) &&
                       string.Equals(x.Title, y.Title);
            }

            static bool AreEqual(PaperMargins x, PaperMargins y)
            {
                // Every margin, both header and footer heights and the orientation must match.
                return x.LeftPaperMargin == y.LeftPaperMargin &&
                       x.TopPaperMargin == y.TopPaperMargin &&
                       x.RightPaperMargin == y.RightPaperMargin &&
                       x.BottomPaperMargin == y.BottomPaperMargin &&
                       x.HeaderHeight == y.HeaderHeight &&
                       x.FooterHeight == y.FooterHeight &&
                       x.IsLandscape == y.IsLandscape;
            }

            /// <summary>
            /// Tab stops are equal when location and style agree; the constant hash follows the
            /// same reasoning as the outer comparer.
            /// </summary>
            class TabstopComparer : IEqualityComparer<TabStop>
            {
                public bool Equals(TabStop x, TabStop y)
                {
                    return x.Location == y.Location &&
                           x.Style == y.Style;
                }

                public int GetHashCode(TabStop obj)
                {
                    return 0;
                }
            }
        }
    }
}
