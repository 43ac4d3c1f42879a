/*
 * Lays out styled text runs into lines and draws them into rectangular areas through the printer
 * held in the shared PrintState. Content pairs of text and document part are broken into words,
 * spaces, tabs and newlines by the print state's text decomposer. GetLine packs these into Line
 * objects, recursing at each tab so the text after it is placed against the next tab stop and then
 * realigned left, right, centered or on a decimal comma. Content must be set, which rewinds, and
 * Initialize called with a non-zero size before GetTotalSize or Proceed; Proceed then prints as
 * many lines as fit per call and advances a shared read index until IsDone. GetMinimalWidth and
 * GetMaximalWidth measure the separate MeasureStrings set, and word splits made while laying out
 * Content are written back into its element list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation
{
    /// <summary>
    /// Holds one decomposed element list and a read position into it; the nested Line and
    /// LineElement objects are rebuilt each time a line is computed and live only within one call.
    /// </summary>
    internal class TextPrinterBase : IDocumentPartPrinter
    {
        /// <summary>
        /// Supplies the TextDecomposer used by Decompose and the Printer used for every measurement
        /// and drawing call, so layout and output use the same font metrics.
        /// </summary>
        private readonly PrintState _printState;
        /// <summary>
        /// Index into _textElements of the first element not yet printed; Proceed advances it by
        /// the consumed count of each printed or skipped line, and Reset sets it back to zero.
        /// </summary>
        private int _currentIndex;
        /// <summary>
        /// Built by DecomposeContent from Content; GetLine may replace a word in it with two split
        /// parts, which raises its Count and persists until the next Reset.
        /// </summary>
        private List<ITextElement> _textElements;
        private IEnumerable<KeyValuePair<string, IDocumentPartBase>> _content;

        /// <summary>
        /// Explicit tab stops, searched in ascending order of location by GetNextValidTabstop;
        /// while empty, only the default tabulator grid of the document part applies.
        /// </summary>
        public IEnumerable<TabStop> TabStops { get; set; } = Enumerable.Empty<TabStop>();

        public TextPrinterBase(PrintState printState, IDocumentPart documentPart)
        {
            this._printState = printState ?? throw new ArgumentNullException(nameof(printState));
            this.DocumentPart = documentPart ?? throw new ArgumentNullException(nameof(documentPart));
        }

        /// <summary>
        /// Setting the content decomposes it at once and rewinds printing to the first element, so
        /// a new value discards any progress and earlier word splits.
        /// </summary>
        public IEnumerable<KeyValuePair<string, IDocumentPartBase>> Content
        {
            get => this._content;
            set
            {
                this._content = value;
                this.Reset();
            }
        }

        /// <summary>
        /// Sets of content measured only by GetMinimalWidth and GetMaximalWidth; they are
        /// decomposed afresh on each call and are not what Proceed prints.
        /// </summary>
        public IEnumerable<IEnumerable<KeyValuePair<string, IDocumentPartBase>>> MeasureStrings { get; set; }

        public IDocumentPart DocumentPart { get; private set; }

        /// <summary>
        /// Passed into every FontInfoDocumentPart built here, so sizes measured during layout match
        /// those used when drawing.
        /// </summary>
        public float FontSizeCorrection { get; private set; }

        /// <summary>
        /// A zero value means not initialized to GetTotalSize and Proceed, so an Initialize call
        /// with a zero size leaves the printer in that state.
        /// </summary>
        public Length2D InitializationSize { get; private set; }

        /// <summary>
        /// True once the read position reaches the end of the element list; that list exists only
        /// after Content has been set.
        /// </summary>
        public bool IsDone => this._currentIndex == this._textElements.Count;

        public void Dispose()
        {
        }

        /// <summary>
        ///     Returns the width required to print the widest line.
        /// </summary>
        /// <param name="graphics"></param>
        /// <param name="availableWidth"></param>
        /// <returns></returns>
        public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
        {
            // Lays out each measure string at the given width without splitting words, so a word
            // wider than the width sits on its own line at full width and can push the result
            // above the width; the widest line plus horizontal padding is returned.
            if (graphics == null) throw new ArgumentNullException(nameof(graphics));
            // Small negative widths within Length.Nano are accepted as rounding noise; anything
            // lower is rejected.
            if (availableWidth < -Length.Nano) throw new ArgumentException(nameof(availableWidth));

            var availableTextWidth = availableWidth - this.DocumentPart.Padding.Horizontal;
            Length maxWidth = Length.Zero;
            foreach (var textToMeasureKvp in this.MeasureStrings)
            {
                // A fresh list per set keeps this measurement separate from _textElements and the
                // read position.
                var textElements = this.Decompose(textToMeasureKvp).ToList();
                for (var index = 0; index < textElements.Count;)
                {
                    // The loop advances by the consumed count; a line that wraps before a word
                    // leaves that word for the next pass.
                    var line = this.GetLineToPrint(graphics, textElements, index, availableTextWidth, false);
                    var lineWidth = line.Width;
                    maxWidth = Length.Max(maxWidth, lineWidth);
                    index += line.ConsumedElements;
                }
            }

            return maxWidth + this.DocumentPart.Padding.Horizontal;
        }

        /// <summary>
        ///     Returns the width of the widest word
        /// </summary>
        /// <param name="graphics"></param>
        /// <returns></returns>
        public Length GetMinimalWidth(Graphics graphics)
        {
            if (graphics == null) throw new ArgumentNullException(nameof(graphics));

            Length minimalWidth = Length.Zero;
            // Only Word elements are measured, each at its default size, so the result is the
            // widest single word plus horizontal padding.
            foreach (var textElement in this.MeasureStrings.Select(
                    kvp => this.Decompose(kvp))
                .SelectMany(
                    decomposition => decomposition.Where(
                        (Func<ITextElement, bool>) (element => element is Word))))
            {
                var width = this.GetDefaultSize(graphics, textElement).X;
                minimalWidth = Length.Max(minimalWidth, width);
            }

            return minimalWidth + this.DocumentPart.Padding.Horizontal;
        }

        /// <summary>
        /// Lays out all elements from the start at the initialized width and returns the widest
        /// line and the summed line heights, each with padding added; it ignores the read position
        /// and does not advance it.
        /// </summary>
        public Length2D GetTotalSize(Graphics graphics)
        {
            if (graphics == null) throw new ArgumentNullException(nameof(graphics));

            if (this.InitializationSize == Length2D.Zero)
            {
                throw new InvalidOperationException("Not initialized");
            }

            var index = 0;
            Length totalWidth = Length.Zero;
            Length totalHeight = Length.Zero;
            Length availableTextWidth = this.InitializationSize.X - this.DocumentPart.Padding.Horizontal;
            while (index < this._textElements.Count)
            {
                // Word breaking is on here, so splits made for words too wide for the width are
                // written into _textElements and seen by later Proceed calls.
                var line = this.GetLineToPrint(graphics, this._textElements, index, availableTextWidth);
                var lineWidth = line.Width;

                totalWidth = Length.Max(totalWidth, lineWidth);
                totalHeight += line.Height;
                index += line.ConsumedElements;
            }

            return new Length2D(totalWidth + this.DocumentPart.Padding.Horizontal, totalHeight + this.DocumentPart.Padding.Vertical);
        }

        /// <summary>
        /// Stores the size and font correction used by later layout and returns false when some
        /// word, plus horizontal padding, is wider than the available width.
        /// </summary>
        public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            if (maximalAvailableSize.X < Length.Zero || maximalAvailableSize.Y < Length.Zero)
            {
                throw new ArgumentException(nameof(maximalAvailableSize));
            }

            this.InitializationSize = maximalAvailableSize;
            this.FontSizeCorrection = fontSizeCorrection;

            return this.GetMinimalWidth(graphics) <= this.InitializationSize.X;
        }

        /// <summary>
        /// Prints the next run of lines that fit in availableArea, starting at the read position,
        /// and returns the rectangle it covered. Lines are laid out at the area's own width, which
        /// can differ from the initialized width.
        /// </summary>
        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            if (availableArea == null)
            {
                throw new ArgumentNullException(nameof(availableArea));
            }

            if (this.InitializationSize == Length2D.Zero)
            {
                throw new InvalidOperationException("Not initialized.");
            }

            var availableTextWidth = availableArea.Width - this.DocumentPart.Padding.Horizontal;
            // Vertical padding is charged up front, so a line is only taken if it fits together
            // with top and bottom padding.
            Length usedHeight = this.DocumentPart.Padding.Vertical;
            var firstElement = isFirstElement;
            var lines = new List<Line>();
            var startIndex = this._currentIndex;
            var consumedElements = 0;
            while (startIndex + consumedElements < this._textElements.Count)
            {
                var line = this.GetLineToPrint(graphics, this._textElements, startIndex + consumedElements, availableTextWidth);

                // While nothing has been placed and the caller marks this as the first element of
                // the area, lines with no word (blank lines, lone spaces or tabs) are consumed
                // without printing, so the area does not open with empty space.
                if (firstElement)
                {
                    var hasWord = line.Elements.Any(element => element.TextElement is Word);

                    if (!hasWord)
                    {
                        consumedElements += line.ConsumedElements;
                        continue;
                    }
                }

                // Length.Nano absorbs rounding so a line that exactly fills the rest is still
                // taken. Example: available 50, used 40: a line of 10 fits, a line of 10.1 stops
                // the loop and waits for the next call.
                if (usedHeight + line.Height > availableArea.Height + Length.Nano)
                {
                    break;
                }

                usedHeight += line.Height;
                lines.Add(line);
                firstElement = false;
                consumedElements += line.ConsumedElements;
            }

            // Skipped blank lines are counted here too, so they stay consumed even when no line
            // fitted.
            this._currentIndex += consumedElements;

            // No line fitted: nothing is drawn and an empty rectangle at the area's top-left is
            // returned.
            if (!lines.Any())
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            // The background spans the full area width but only the height used, padding included.
            var backgroundSize = new Rectangle(availableArea.TopLeft, availableArea.Width, usedHeight);

            this._printState.Printer.DrawBackground(graphics, this.DocumentPart.Background.ActualValue, backgroundSize, default);

            // Text starts inside the padding; each line then moves down by its own height, which
            // already includes line spacing.
            Length2D textTopLeft = backgroundSize.TopLeft;
            textTopLeft = textTopLeft.TranslateX(this.DocumentPart.Padding.Left);
            textTopLeft = textTopLeft.TranslateY(this.DocumentPart.Padding.Top);

            foreach (var line in lines)
            {
                this.PrintLine(graphics, line, textTopLeft, availableTextWidth);

                textTopLeft = textTopLeft.TranslateY(line.Height);
            }

            return backgroundSize;
        }

        /// <summary>
        /// Rebuilds the element list from Content and restarts at its first element, undoing any
        /// word splits.
        /// </summary>
        public void Reset()
        {
            this.DecomposeContent();
            this._currentIndex = 0;
        }

        private void DecomposeContent()
        {
            this._textElements = this.Decompose(this.Content).ToList();
        }

        /// <summary>
        /// Entries whose text is null or empty are dropped; each remaining text is decomposed with
        /// its own document part, which later supplies its font and background.
        /// </summary>
        private IEnumerable<ITextElement> Decompose(IEnumerable<KeyValuePair<string, IDocumentPartBase>> input)
        {
            return
                input.Where(t => !string.IsNullOrEmpty(t.Key))
                    .SelectMany(t => this._printState.TextDecomposer.DecomposeText(t.Key, t.Value));
        }

        /// <summary>
        /// Draws one laid-out line. Element positions are horizontal offsets from textTopLeft;
        /// vertically each element is lowered by the difference between the line's largest baseline
        /// and its own, so mixed font sizes share one baseline. Example: line baseline 4, element
        /// baseline 3, element drawn 1 lower.
        /// </summary>
        private void PrintLine(Graphics graphics, Line line, Length2D textTopLeft, Length widthForText)
        {
            var baseLine = line.GetBaseLine();
            foreach (var element in line.Elements)
            {
                var position = textTopLeft.TranslateX(element.Position);
                var rectangle = new Rectangle(position.TranslateY(baseLine - element.BaseLine), element.Size);

                this._printState.Printer.DrawBackground(graphics, element.TextElement.DocumentPart.Background.ActualValue, rectangle, default);

                var fontInfo = new FontInfoDocumentPart(element.TextElement.DocumentPart, this.FontSizeCorrection);

                switch (element.TextElement)
                {
                    case Word word:
                        this._printState.Printer.DrawString(graphics, word, fontInfo, rectangle);
                        break;

                    case Whitespace _:
                    case Tabulator _:
                        this._printState.Printer.DrawSpace(graphics, fontInfo, rectangle);

                        break;

                    // Newline elements only give the line its height and draw nothing.
                    case Newline _:

                        break;

                    default:

                        throw new NotSupportedException();
                }
            }
        }

        /// <summary>
        /// Lays out one line from indexToStart within widthForText, choosing the starting tab stop
        /// from the text alignment, then stretches spaces for block justification. With
        /// breakWordIfNecessary false (measuring) no word is split and no overreach tolerance is
        /// allowed.
        /// </summary>
        private Line GetLineToPrint(Graphics graphics, List<ITextElement> textElements, int indexToStart,
            Length widthForText, bool breakWordIfNecessary = true)
        {
            // True at the start of a paragraph (first element or right after a newline) and passed
            // negated, so leading spaces are kept there as indentation but skipped at the start of
            // lines continued by wrapping.
            var skipInitialSpace = indexToStart == 0 || textElements[indexToStart - 1] is Newline;

            TabStop defaultTabStop = null;
            // Alignment is expressed as the initial tab stop: left at zero, right at the full
            // width, centered at half the width; Justified is laid out like Left here.
            switch (this.DocumentPart.TextAlignment.ActualValue)
            {
                case TextAlignment.Left:
                case TextAlignment.Justified:
                case TextAlignment.BlockJustified:
                    defaultTabStop = new TabStop(Length.Zero, TabulatorStyle.Left);
                    break;

                case TextAlignment.Right:
                    defaultTabStop = new TabStop(widthForText, TabulatorStyle.Right);
                    break;

                case TextAlignment.Center:
                    defaultTabStop = new TabStop(0.5 * widthForText, TabulatorStyle.Center);
                    break;
            }

            var line = this.GetLine(graphics, textElements, indexToStart, Length.Zero, widthForText, defaultTabStop,
                !skipInitialSpace, true, breakWordIfNecessary, true);

            // Only lines ended by wrapping are stretched; a line ending at a real newline or at
            // the end of content keeps natural spacing, because GetLine marks those
            // IsNewlineExplicit.
            if (this.DocumentPart.TextAlignment.ActualValue == TextAlignment.BlockJustified && !line.IsNewlineExplicit)
            {
                // Only spaces after the first non-space element and after the last tab are
                // stretched, so indentation and tab-aligned columns keep their positions; when
                // nothing is found the OrDefault call gives null, IndexOf then gives -1, and
                // Math.Max ignores it.
                var lastTabIndex =
                    line.Elements.IndexOf(line.Elements.LastOrDefault(element => element.TextElement is Tabulator));
                var firstWordIndex = line.Elements.IndexOf(
                    line.Elements.FirstOrDefault(element => !(element.TextElement is Whitespace)));
                var relevantWhiteSpaces = line.Elements.Skip(Math.Max(lastTabIndex, firstWordIndex))
                    .Where(element => element.TextElement is Whitespace);
                if (relevantWhiteSpaces.Any())
                {
                    var howMuchIsEndMissing = widthForText - line.Width;
                    var whiteSpaceWidths = relevantWhiteSpaces.Select(s => s.Size.X).Sum();
                    var newSpaceWidth = (howMuchIsEndMissing + whiteSpaceWidths) / relevantWhiteSpaces.Count();
                    foreach (var whitespace in relevantWhiteSpaces)
                    {
                        whitespace.Size = new Length2D(newSpaceWidth, whitespace.Size.Y);
                    }
                }

                // Widths were changed in place, so each element is moved to start where the
                // previous one ends, keeping the first element's position.
                for (var index = 1; index < line.Elements.Count; index++)
                {
                    line.Elements[index].Position = line.Elements[index - 1].End;
                }
            }

            return line;
        }

        /// <summary>
        /// Core line builder. Consumes elements from startIndex and places them between start and
        /// end according to tabStop, ending with a synthetic Newline element at a newline, a word
        /// that does not fit, an unplaceable tab or the end of the list. requireWord forces at
        /// least one word per line by splitting or overflowing; the tab recursion passes false for
        /// it and for the last two flags. ConsumedElements tells the caller how far to advance.
        /// </summary>
        private Line GetLine(Graphics graphics, List<ITextElement> textElements, int startIndex, Length start,
            Length end, TabStop tabStop, bool skipInitialSpace, bool requireWord = true,
            bool breakWordIfNecessary = true, bool toName_ConsumeInitialTabIfNothingCouldBeAdded = true)
        {
            var availableWidth = end - start;

            // When splitting is allowed a Length.Nano overreach absorbs rounding in the fit test;
            // measuring uses an exact comparison.
            var overreachTolerance = breakWordIfNecessary ? Length.Nano : Length.Zero;

            var line = new Line(this);

            for (var i = startIndex; i < textElements.Count; i++)
            {
                // Elements are placed from the end of the last one, or from the line start when
                // empty; RealignElements later moves them to their final positions.
                var currentStart = line.CurrentEnd ?? start;
                var textElement = textElements[i];
                switch (textElement)
                {
                    case Whitespace whiteSpace:
                        // Leading spaces are consumed but not placed when skipInitialSpace is set,
                        // so ConsumedElements can exceed the placed count.
                        if (line.Elements.Any() || !skipInitialSpace)
                        {
                            line.Elements.Add(new LineElement(whiteSpace, currentStart,
                                this.GetDefaultSize(graphics, whiteSpace), this.BaseLine(graphics, whiteSpace)));
                        }

                        line.ConsumedElements++;

                        break;

                    // A source newline is consumed and replaced by the synthetic one that EndLine
                    // appends; IsNewlineExplicit keeps block justification off this line.
                    case Newline newline:
                        line.EndLine(graphics, newline.DocumentPart, start, end, tabStop);
                        line.ConsumedElements++;
                        line.IsNewlineExplicit = true;

                        break;

                    case Word word:
                        var wordSize = this.GetDefaultSize(graphics, word);
                        var length = line.Width;
                        // The fit test compares the summed widths, tab gaps included, against end
                        // minus start.
                        if (length + wordSize.X <= availableWidth + overreachTolerance)
                        {
                            line.Elements.Add(new LineElement(word, currentStart, wordSize,
                                this.BaseLine(graphics, word)));
                            line.ConsumedElements++;
                        }
                        else if (line.Elements.Any(e => e.TextElement is Word) || !requireWord)
                        {
                            // The word wraps to the next line unconsumed, because the line already
                            // has a word or because this is text after a tab where no word is
                            // required.
                            line.EndLine(graphics, textElement.DocumentPart, start, end, tabStop);
                        }
                        else
                        {
                            Tuple<Word, Word> brokenWord;
                            // add at least one character
                            if (breakWordIfNecessary && word.Content.Length > 1)
                            {
                                brokenWord = this.BreakUpWordToFit(graphics, word, availableWidth - length);
                                line.Elements.Add(new LineElement(brokenWord.Item1, currentStart,
                                    this.GetDefaultSize(graphics, brokenWord.Item1),
                                    this.BaseLine(graphics, brokenWord.Item1)));
                                line.ConsumedElements++;
                                // The split is written back: the first part replaces the word at i
                                // and the rest is inserted after it, so the next line starts with
                                // the rest and callers see one more element.
                                this.ReplaceTextElement(textElements, i, brokenWord);
                                line.EndLine(graphics, textElement.DocumentPart, start, end, tabStop);
                            }
                            else
                            {
                                // Measuring mode or a single character: the word overflows the
                                // width on a line of its own, which is how GetMaximalWidth sees
                                // its real width.
                                line.Elements.Add(new LineElement(word, currentStart, wordSize,
                                    this.BaseLine(graphics, word)));
                                line.ConsumedElements++;
                                line.EndLine(graphics, textElement.DocumentPart, start, end, tabStop);
                            }
                        }

                        break;

                    case Tabulator tabulator:
                        // Text before the tab is aligned to the current tab stop first, so the
                        // anchor reflects its final end.
                        line.RealignElements(graphics, start, end, tabStop);
                        var anchor = line.CurrentEnd ?? tabStop.Location;
                        var nextTabStop = this.GetNextValidTabstop(anchor, end);
                        if (nextTabStop == null)
                        {
                            // No stop lies within the line: a tab at the very start is consumed
                            // and ignored when allowed, otherwise the line ends before it.
                            if (!line.Elements.Any() & toName_ConsumeInitialTabIfNothingCouldBeAdded)
                            {
                                line.ConsumedElements++;
                                break;
                            }

                            line.EndLine(graphics, textElement.DocumentPart, start, end, tabStop);
                            break;
                        }

                        // Left and default-grid stops place the following text at the stop itself;
                        // Right, Center and Decimal start it at the anchor and let the recursive
                        // call's EndLine realign it against the stop.
                        var startForTextAfterTabulator = nextTabStop.Style == TabulatorStyle.Left ||
                                                         nextTabStop.Style == TabulatorStyle.Null
                            ? nextTabStop.Location
                            : anchor;
                        // The rest of the line is laid out recursively with no required word, no
                        // splitting and no skipping of leading spaces; its result always ends with
                        // a Newline element, which ends this loop once merged.
                        var textsAfterTabulator = this.GetLine(graphics, textElements, i + 1,
                            startForTextAfterTabulator, end, nextTabStop, false, false, false, false);
                        if (textsAfterTabulator.ConsumedElements > 0)
                        {
                            var tabulatorSize = this.GetDefaultSize(graphics, tabulator);
                            // The tab element gets the gap from the anchor to the first element
                            // placed after it, so positions and Width stay contiguous.
                            var lengthBetweenOldEndAndNewEnd = textsAfterTabulator.Elements.First().Position - anchor;
                            line.Elements.Add(new LineElement(tabulator, anchor,
                                new Length2D(lengthBetweenOldEndAndNewEnd, tabulatorSize.Y),
                                this.BaseLine(graphics, tabulator)));
                            line.ConsumedElements++;
                            this.MergeLine(line, textsAfterTabulator);
                            break;
                        }

                        // Nothing after the tab fits: an initial tab is dropped when allowed,
                        // otherwise the line ends and the tab opens the next line.
                        if (!line.Elements.Any() & toName_ConsumeInitialTabIfNothingCouldBeAdded)
                        {
                            line.ConsumedElements++;
                        }
                        else
                        {
                            line.EndLine(graphics, textElement.DocumentPart, start, end, tabStop);
                        }

                        break;
                    default:
                        throw new NotSupportedException();
                }

                // A Newline as the last element means EndLine ran, directly or inside a merged tab
                // line, so the line is complete.
                if (line.Elements.LastOrDefault()?.TextElement is Newline)
                {
                    break;
                }
            }

            // Running out of elements also ends the line, styled by the last element of the whole
            // list or the printer's own part; it counts as explicit so a paragraph's final line is
            // not block justified.
            if (!(line.Elements.LastOrDefault()?.TextElement is Newline))
            {
                line.EndLine(graphics, textElements.LastOrDefault()?.DocumentPart ?? this.DocumentPart, start, end, tabStop);
                line.IsNewlineExplicit = true;
            }

            return line;
        }

        /// <summary>
        /// Appends a line laid out after a tab; positions stay as the recursive call computed them,
        /// consumed counts add up, and an explicit newline in either marks the result explicit.
        /// </summary>
        private void MergeLine(Line baseLine, Line toAdd)
        {
            baseLine.Elements.AddRange(toAdd.Elements);
            baseLine.ConsumedElements += toAdd.ConsumedElements;
            baseLine.IsNewlineExplicit |= toAdd.IsNewlineExplicit;
        }

        /// <summary>
        /// Measures with the element's own document part font and the font correction: words by
        /// their text, spaces and tabs by the printer's whitespace size, newlines as zero width
        /// with the newline height so an empty line still has a height.
        /// </summary>
        private Length2D GetDefaultSize(Graphics graphics, ITextElement textElement)
        {
            var fontInfo = new FontInfoDocumentPart(textElement.DocumentPart, this.FontSizeCorrection);

            switch (textElement)
            {
                case Word word:
                    return this._printState.Printer.RequiredSize(graphics, word, fontInfo);

                case Whitespace _:
                case Tabulator _:
                    return this._printState.Printer.WhiteSpaceSize(graphics, fontInfo);

                case Newline _:
                    return new Length2D(Length.Zero, this._printState.Printer.NewLineHeight(graphics, fontInfo));

                default:
                    throw new InvalidOperationException();
            }
        }

        /// <summary>
        /// Baseline height of the element's font, used to line up mixed fonts in PrintLine and
        /// Line.
        /// </summary>
        private Length BaseLine(Graphics graphics, ITextElement textElement)
        {
            return this._printState.Printer.BaseLineHeight(graphics,
                new FontInfoDocumentPart(textElement.DocumentPart, this.FontSizeCorrection));
        }

        /// <summary>
        /// Grows the first part one character at a time while its measured width stays within
        /// maxWidthsForFirstPart; the first character is kept even when too wide alone, so each
        /// split makes progress. Example: for "Printing" where "Prin" fits but "Print" does not,
        /// the parts are "Prin" and "ting". The second part is null only when the whole word fits.
        /// </summary>
        private Tuple<Word, Word> BreakUpWordToFit(Graphics graphics, Word original, Length maxWidthsForFirstPart)
        {
            var originalFontInfo = new FontInfoDocumentPart(original.DocumentPart, this.FontSizeCorrection);
            var originalText = original.Content;
            var textFirstPart = new Word(original.DocumentPart, new string(originalText[0], 1));

            while (textFirstPart.Content.Length < originalText.Length)
            {
                var separatedWords = new Word(original.DocumentPart, textFirstPart.Content + originalText[textFirstPart.Content.Length]);
                var length = this._printState.Printer.RequiredSize(graphics, separatedWords, originalFontInfo);
                if (!(length.X <= maxWidthsForFirstPart))
                {
                    break;
                }

                textFirstPart = separatedWords;
            }

            var textSecondPart =
                textFirstPart.Content.Length < originalText.Length
                    ? new Word(original.DocumentPart, originalText.Substring(textFirstPart.Content.Length))
                    : null;

            return Tuple.Create(textFirstPart, textSecondPart);
        }

        /// <summary>
        /// List order is kept, so the second part is the element right after the first.
        /// </summary>
        private void ReplaceTextElement(List<ITextElement> textElements, int index,
            Tuple<Word, Word> brokenWord)
        {
            textElements[index] = brokenWord.Item1;
            textElements.Insert(index + 1, brokenWord.Item2);
        }

        /// <summary>
        /// Returns the first explicit stop, by ascending location, with exclusiveLowerBound &lt;
        /// location &lt;= inclusiveUpperEnd; else the next default-tabulator multiple strictly
        /// above the bound if within the upper end; else null. Example: default 12.5 and bound 20
        /// give 25; bound 25 gives 37.5.
        /// </summary>
        private TabStop GetNextValidTabstop(Length exclusiveLowerBound, Length inclusiveUpperEnd)
        {
            var next = this.TabStops.OrderBy(t => t.Location).FirstOrDefault(
                t => t.Location > exclusiveLowerBound && t.Location <= inclusiveUpperEnd);
            if (next == null)
            {
                // Rounds the bound up to the grid; an exact grid hit is moved one step further so
                // the tab advances.
                var test = this.DocumentPart.DefaultTabulator.ActualValue *
                           Math.Ceiling(exclusiveLowerBound / this.DocumentPart.DefaultTabulator.ActualValue);
                if (test == exclusiveLowerBound)
                {
                    test += this.DocumentPart.DefaultTabulator.ActualValue;
                }

                if (test <= inclusiveUpperEnd)
                {
                    // Default grid stops carry the Null style, which RealignElements treats like
                    // Left.
                    next = new TabStop(test, TabulatorStyle.Null);
                }
            }

            return next;
        }

        /// <summary>
        /// One placed element: Position is its horizontal offset from the text area's left edge,
        /// Size its measured size (width changed by block justification), BaseLine its font's
        /// baseline height.
        /// </summary>
        private class LineElement
        {
            public LineElement(ITextElement textElement, Length position, Length2D size, Length baseLine)
            {
                this.TextElement = textElement ?? throw new ArgumentNullException(nameof(textElement));
                this.Position = position;
                this.Size = size;
                this.BaseLine = baseLine;
            }

            public ITextElement TextElement { get; }
            public Length Position { get; set; }
            public Length2D Size { get; set; }
            public Length BaseLine { get; }

            /// <summary>
            /// Right edge, used to chain the next element's position.
            /// </summary>
            public Length End => this.Position + this.Size.X;

            public override string ToString()
            {
                return string.Format("{0} {1} {2}", this.TextElement, this.Position, this.Size);
            }
        }

        /// <summary>
        /// A line under construction: placed elements, how many source elements were consumed, and
        /// whether it ended at a real newline or the end of content rather than by wrapping. The
        /// parent supplies measurements and the line spacing.
        /// </summary>
        private class Line
        {
            private const string _decimalTabSeparator = ",";
            private readonly TextPrinterBase _parent;

            public Line(TextPrinterBase parent)
            {
                this._parent = parent;
            }

            public List<LineElement> Elements { get; private set; } = new List<LineElement>();

            /// <summary>
            /// Can differ from Elements.Count: skipped spaces count without being placed, the
            /// synthetic Newline is placed without counting, and a wrapped word counts for neither.
            /// </summary>
            public int ConsumedElements { get; set; }

            public bool IsNewlineExplicit { get; set; }

            /// <summary>
            /// Sum of element widths; tab elements carry their gap, so this is the extent from
            /// first to last element when they are contiguous, not counting any offset of the first
            /// one.
            /// </summary>
            public Length Width => this.Elements.Select(e => e.Size.X).Sum();

            public Length Height
            {
                get
                {
                    if (!this.Elements.Any())
                    {
                        return Length.Zero;
                    }

                    var baseLine = this.GetBaseLine();

                    // Works out to the tallest element's height scaled by the absolute line
                    // spacing. Example: tallest element 5 with spacing 1.5 gives 7.5; a negative
                    // spacing acts as positive.
                    return (this.Elements.Max(element => element.Size.Y - baseLine) + baseLine) *
                           Math.Abs(this._parent.DocumentPart.LineSpacing.ActualValue);
                }
            }

            /// <summary>
            /// Null on an empty line, so callers fall back to the line start or the tab stop
            /// location.
            /// </summary>
            public Length? CurrentEnd => this.Elements.Any() ? this.Elements.Last().End : default(Length?);

            public Length GetBaseLine()
            {
                return this.Elements.Any() ? this.Elements.Max(element => element.BaseLine) : Length.Zero;
            }

            /// <summary>
            /// Finishes a line: trailing spaces and tabs after the last word go, the rest is
            /// realigned to the tab stop, and a Newline styled by documentPart is appended at the
            /// current end, or at the stop on an empty line, so every finished line has a height.
            /// </summary>
            public void EndLine(Graphics graphics, IDocumentPartBase documentPart, Length lineStart, Length lineEnd,
                TabStop tabStop)
            {
                this.RemoveTailingWhiteSpaces();
                this.RealignElements(graphics, lineStart, lineEnd, tabStop);

                var newline = new Newline(documentPart);

                this.Elements.Add(new LineElement(newline,
                    this.CurrentEnd ?? tabStop.Location, this._parent.GetDefaultSize(graphics, newline),
                    this._parent.BaseLine(graphics, newline)));
            }

            /// <summary>
            /// Keeps everything up to the last word plus any Newline elements; with no word the
            /// index is -1, so only Newlines remain and lone spaces or tabs are dropped.
            /// </summary>
            public void RemoveTailingWhiteSpaces()
            {
                var lastWord = this.Elements.LastOrDefault(element => element.TextElement is Word);

                var lastWordIndex = lastWord != null ? this.Elements.IndexOf(lastWord) : -1;

                this.Elements = this.Elements
                    .Where((element, index) => index <= lastWordIndex || element.TextElement is Newline).ToList();
            }

            /// <summary>
            /// Rebuilds positions for the tab style within lineStart and lineEnd, each aligner
            /// creating new LineElement objects; an empty line is left alone and an unknown style
            /// keeps the current positions.
            /// </summary>
            public void RealignElements(Graphics graphics, Length lineStart, Length lineEnd, TabStop tabStop)
            {
                if (!this.Elements.Any())
                {
                    return;
                }

                switch (tabStop.Style)
                {
                    case TabulatorStyle.Null:
                    case TabulatorStyle.Left:
                        this.Elements = this.GetLeftAligned(lineStart);
                        break;

                    case TabulatorStyle.Right:
                        this.Elements = this.GetRightAligned(lineStart, tabStop.Location);
                        break;

                    case TabulatorStyle.Center:
                        this.Elements = this.GetCenterAligned(lineStart, lineEnd, tabStop.Location);
                        break;

                    case TabulatorStyle.Decimal:
                        this.Elements = this.GetDecimalAligned(graphics, lineStart, lineEnd, tabStop.Location);
                        break;

                    default:
                        return;
                }
            }

            /// <summary>
            /// Aligns on the first comma in a word. Without one the text is right-aligned at the
            /// stop; a word holding the comma among other characters is first split so the comma
            /// becomes an element of its own.
            /// </summary>
            private List<LineElement> GetDecimalAligned(Graphics graphics, Length lineStart, Length lineEnd,
                Length location)
            {
                var decimalElement = this.Elements.FirstOrDefault(e =>
                    (e.TextElement as Word)?.Content.Contains(_decimalTabSeparator) ?? false);
                if (decimalElement == null)
                {
                    return this.GetRightAligned(lineStart, location);
                }

                var content = (decimalElement.TextElement as Word).Content;

                if (!content.Equals(_decimalTabSeparator))
                {
                    var newElements = new List<LineElement>();
                    var index = content.IndexOf(_decimalTabSeparator);
                    // Comma first gives the comma and the rest; comma last gives the rest and the
                    // comma; otherwise prefix, comma and suffix. Positions set here are replaced
                    // by the loop below.
                    if (index == 0)
                    {
                        var beginning = new Word(decimalElement.TextElement.DocumentPart,
                            _decimalTabSeparator);
                        newElements.Add(new LineElement(beginning, decimalElement.Position,
                            this._parent.GetDefaultSize(graphics, beginning),
                            this._parent.BaseLine(graphics, beginning)));

                        var ending = new Word(decimalElement.TextElement.DocumentPart,
                            content.Substring(1));
                        newElements.Add(new LineElement(ending, newElements[0].End,
                            this._parent.GetDefaultSize(graphics, ending),
                            this._parent.BaseLine(graphics, ending)));
                    }
                    else if (index == content.Length - 1)
                    {
                        var beginning = new Word(decimalElement.TextElement.DocumentPart,
                            content.Substring(0, index));
                        newElements.Add(new LineElement(beginning, decimalElement.Position,
                            this._parent.GetDefaultSize(graphics, beginning),
                            this._parent.BaseLine(graphics, beginning)));

                        var ending = new Word(decimalElement.TextElement.DocumentPart,
                            _decimalTabSeparator);
                        newElements.Add(new LineElement(ending, newElements[0].End,
                            this._parent.GetDefaultSize(graphics, ending),
                            this._parent.BaseLine(graphics, ending)));
                    }
                    else
                    {
                        var beginning = new Word(decimalElement.TextElement.DocumentPart,
                            content.Substring(0, index));
                        newElements.Add(new LineElement(beginning, decimalElement.Position,
                            this._parent.GetDefaultSize(graphics, beginning),
                            this._parent.BaseLine(graphics, beginning)));

                        var middle = new Word(decimalElement.TextElement.DocumentPart,
                            _decimalTabSeparator);
                        newElements.Add(new LineElement(middle, newElements[0].End,
                            this._parent.GetDefaultSize(graphics, middle),
                            this._parent.BaseLine(graphics, middle)));

                        var end = new Word(decimalElement.TextElement.DocumentPart, content.Substring(index + 1));
                        newElements.Add(new LineElement(end, newElements[0].End,
                            this._parent.GetDefaultSize(graphics, end),
                            this._parent.BaseLine(graphics, end)));
                    }

                    var decimalIndex = this.Elements.IndexOf(decimalElement);
                    this.Elements.RemoveAt(decimalIndex);
                    this.Elements.InsertRange(decimalIndex, newElements);

                    // The prefix cannot hold a comma, since the split was at the first one, so
                    // this finds the comma element itself.
                    decimalElement = this.Elements.FirstOrDefault(e =>
                        (e.TextElement as Word)?.Content.Contains(_decimalTabSeparator) ?? false);
                }

                var decimalIndex2 = this.Elements.IndexOf(decimalElement);
                var aligned = new List<LineElement>();
                // Element widths are summed in two parts around the comma element to decide where
                // the text begins.
                var lengthBeforeDecimal =
                    this.Elements.Select(e => e.Size.X).Sum(0, decimalIndex2);
                var lengthFromDecimalOnwards = this.Elements.Select(e => e.Size.X).Sum(decimalIndex2);

                Length begin = lineStart;
                // If the text before the comma fits left of the stop and the rest fits right of
                // it, the comma's left edge lands on the stop; if only the left part fits, the
                // text ends flush at lineEnd; otherwise it starts at lineStart. Example: start 0,
                // end 100, stop 60, 20 before and 15 from the comma gives begin 40 and the comma
                // at 60.
                if ((lengthBeforeDecimal <= location - lineStart) &&
                    (lengthFromDecimalOnwards <= lineEnd - location))
                {
                    begin = location - lengthBeforeDecimal;
                }
                else if (lengthBeforeDecimal <= location - lineStart)
                {
                    begin = lineEnd - (lengthBeforeDecimal + lengthFromDecimalOnwards);
                }

                foreach (var element in this.Elements)
                {
                    aligned.Add(new LineElement(element.TextElement, begin, element.Size, element.BaseLine));
                    begin += element.Size.X;
                }

                return aligned;
            }

            /// <summary>
            /// Centers on the stop when half the width fits on both sides; if only the left side
            /// has room the text ends at lineEnd, otherwise it starts at lineStart. Example: start
            /// 0, end 100, width 40: stop 50 gives begin 30, stop 90 gives begin 60.
            /// </summary>
            private List<LineElement> GetCenterAligned(Length lineStart, Length lineEnd, Length location)
            {
                var length = this.Width;
                Length begin = lineStart;
                if (0.5 * length <= location - lineStart && 0.5 * length <= lineEnd - location)
                {
                    begin = location - 0.5 * length;
                }
                else if (0.5 * length <= location - lineStart)
                {
                    begin = lineEnd - length;
                }

                var aligned = new List<LineElement>();
                foreach (var element in this.Elements)
                {
                    aligned.Add(new LineElement(element.TextElement, begin, element.Size, element.BaseLine));
                    begin += element.Size.X;
                }

                return aligned;
            }

            private List<LineElement> GetRightAligned(Length lineStart, Length location)
            {
                var aligned = new List<LineElement>();

                var length = this.Width;

                // The text ends at the stop but never starts before lineStart, so wider text
                // overflows to the right. Example: stop 100, width 30 gives begin 70; width 120
                // with start 0 gives begin 0.
                Length begin = Length.Max(lineStart, location - length);
                foreach (var element in this.Elements)
                {
                    aligned.Add(new LineElement(element.TextElement, begin, element.Size, element.BaseLine));
                    begin += element.Size.X;
                }

                return aligned;
            }

            /// <summary>
            /// Packs elements back to back from lineStart, closing any gaps between them.
            /// </summary>
            private List<LineElement> GetLeftAligned(Length lineStart)
            {
                Length begin = lineStart;
                var aligned = new List<LineElement>();
                foreach (var element in this.Elements)
                {
                    aligned.Add(new LineElement(element.TextElement, begin, element.Size, element.BaseLine));
                    begin += element.Size.X;
                }

                return aligned;
            }

            public override string ToString()
            {
                return string.Join("; ", this.Elements.Select(e => string.Format("[{0}]", e)));
            }
        }
    }
}
