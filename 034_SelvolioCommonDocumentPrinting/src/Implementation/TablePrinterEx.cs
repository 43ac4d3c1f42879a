/*
 * Lays out a table document part and prints it across one or more areas, typically page by page.
 * The constructor wraps the header and body rows in Row objects that each hold one
 * TableCellPrinter per cell. Initialize must run first: it works out the column widths from the
 * per-column setup (absolute, relative or auto) and from the cells' minimal and maximal content
 * widths, stores them, and initializes every cell against its span width. Each Proceed call then
 * prints as many complete body rows as fit in the given area, repeating the header where
 * requested, and advances _currentIndex until IsDone. Reset rewinds to the first body row.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using log4net;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Color = Selvolio.Common.Document.Core.Color;
using Range = Selvolio.Common.Document.Printing.Core.Range;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation
{
    /// <summary>
    /// Implements IDocumentPartPrinter for an ITable. Column widths are computed once per
    /// Initialize call and reused by GetTotalSize, Proceed and the grid drawing. Row progress is
    /// kept in _currentIndex between Proceed calls.
    /// </summary>
    internal class TablePrinterEx : IDocumentPartPrinter
    {
        private readonly PrintState _printState;
        private readonly ITable _table;
        /// <summary>
        /// Stays null unless the table shows a header; the header is printed separately and never
        /// counts towards _currentIndex.
        /// </summary>
        private readonly Row _headerRow;

        /// <summary>
        /// Body rows in table order; the cell printers in them are created once and reused by every
        /// Initialize and Proceed call.
        /// </summary>
        private readonly List<Row> _rows;

        /// <summary>
        /// One width per column, without padding or borders. It is null until Initialize has run,
        /// and Proceed and GetTotalSize depend on it being set.
        /// </summary>
        private List<Length> _completeColumnWidths;

        /// <summary>
        /// Index into _rows of the next body row to print; it equals _rows.Count once every body
        /// row has been printed.
        /// </summary>
        private int _currentIndex;
        /// <summary>
        /// Lazily computed caches for the outer border widths; once set they are not recomputed,
        /// even after a later Initialize.
        /// </summary>
        private Length? _leftBorderThickness;
        private Length? _rightBorderThickness;
        private readonly ILog _logger = DebugUtils.GetLogger();

        /// <summary>
        /// Header first, when shown, followed by the body rows; the first and last entries are used
        /// for the outer top and bottom border thickness.
        /// </summary>
        private IEnumerable<Row> AllRows => _table.ShowHeader ? new[] { _headerRow }.Concat(_rows) : _rows;

        private IEnumerable<TableCellPrinter> AllContentCellPrinters => _rows.SelectMany(r => r.CellPrinters);

        /// <summary>
        /// Empty when no header row was created, so callers need no ShowHeader check.
        /// </summary>
        private IEnumerable<TableCellPrinter> HeaderCellPrinters => _headerRow?.CellPrinters ?? Enumerable.Empty<TableCellPrinter>();

        private IEnumerable<TableCellPrinter> AllCellPrinters => HeaderCellPrinters.Concat(AllContentCellPrinters);


        /// <summary>
        /// Column indices grouped by width style; these three properties recompute from ColumnSetup
        /// on every access.
        /// </summary>
        private IEnumerable<int> AbsoluteColumns => _table
            .ColumnSetup.Select((setup, index) => new { setup, index })
            .Where(si => si.setup.ColumnWidthStyle == ColumnWidthStyle.Absolute)
            .Select(si => si.index);

        /// <summary>
        /// Default-style columns count as relative columns, so every relative calculation treats
        /// them like KeepRelativeRatio columns.
        /// </summary>
        private IEnumerable<int> RelativeColumns => _table
            .ColumnSetup.Select((setup, index) => new { setup, index })
            .Where(si => si.setup.ColumnWidthStyle == ColumnWidthStyle.KeepRelativeRatio || si.setup.ColumnWidthStyle == ColumnWidthStyle.Default)
            .Select(si => si.index);

        private IEnumerable<int> AutoColumns => _table
            .ColumnSetup.Select((setup, index) => new { setup, index })
            .Where(si => si.setup.ColumnWidthStyle == ColumnWidthStyle.Auto)
            .Select(si => si.index);

        /// <summary>
        /// One entry per auto column, duplicates included; callers apply Distinct where they
        /// iterate over priority levels.
        /// </summary>
        private IEnumerable<double> Priorities => _table
            .ColumnSetup.Where(setup => setup.ColumnWidthStyle == ColumnWidthStyle.Auto)
            .Select(setup => setup.Priority);


        public TablePrinterEx(PrintState printState, ITable table)
        {
            // Runs before the field assignments, so the per-column setup is already filled in from
            // the table-level settings when the rows and cells are built.
            SetupColumnSetupIfNecessary(table);

            _printState = printState ?? throw new ArgumentNullException(nameof(printState));
            _table = table ?? throw new ArgumentNullException(nameof(table));

            if (_table.ShowHeader)
            {
                // The header is wrapped like any other row, so its cells take part in width
                // measuring, initialization and disposal.
                _headerRow = new Row(_printState, _table.Header);
            }

            _rows = _table.Rows.Select(r => new Row(_printState, r)).ToList();
        }

        private void ValidateColumnSetup()
        {
            var columnSetups = _table.ColumnSetup;

            bool isAnyAbsolute = columnSetups.Any(setup => setup.ColumnWidthStyle == ColumnWidthStyle.Absolute);
            bool isAnyAutoOrRelative = columnSetups.Any(setup => setup.ColumnWidthStyle == ColumnWidthStyle.KeepRelativeRatio || setup.ColumnWidthStyle == ColumnWidthStyle.Default);

            if (columnSetups.Any(setup => setup.ColumnWidthStyle == ColumnWidthStyle.Auto) && isAnyAutoOrRelative)
            {
                throw new NotSupportedException("Die gleichzeitige Verwendung von automatischer und relativer Spaltenbreitenbestimmung wird nicht unterstützt.");
            }
        }


        public IDocumentPart DocumentPart => _table;

        /// <summary>
        /// Stored by Initialize and passed unchanged to each cell printer's Initialize.
        /// </summary>
        public float FontSizeCorrection { get; private set; }

        /// <summary>
        /// Doubles as the "initialized" marker: GetTotalSize refuses to run while this is still
        /// Length2D.Zero.
        /// </summary>
        public Length2D InitializationSize { get; private set; }

        /// <summary>
        /// True right away for a table with no body rows.
        /// </summary>
        public bool IsDone => _currentIndex == _rows.Count;

        /// <summary>
        /// Disposes the header cell printers as well as the body ones.
        /// </summary>
        public void Dispose()
        {
            foreach (var cp in AllCellPrinters)
            {
                cp.Dispose();
            }
        }

        public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            if (availableWidth < Length.Zero)
            {
                throw new ArgumentException(nameof(availableWidth));
            }

            // Padding and the outer borders are taken off first, so the column algorithms only see
            // the space the columns themselves can use, and the same amounts are added back to the
            // result.
            var widthForColumns = availableWidth - _table.Padding.Horizontal - LeftBorderThickness() - RightBorderThickness();

            // Called without stretching, so the result is the width the content prefers, which may
            // be less than availableWidth.
            var columnWidths = DetermineColumnWidths(graphics, widthForColumns, false);

            return columnWidths.Sum() + _table.Padding.Horizontal + LeftBorderThickness() + RightBorderThickness();
        }

        /// <summary>
        /// Reports the narrowest width the table can take: the configured column minima raised to
        /// what each cell's content needs at its smallest.
        /// </summary>
        public Length GetMinimalWidth(Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            var minimalLengths = _table.ColumnSetup.Select(s => s.ActualMinWidth()).ToArray();

            // Columns without a configured maximum are capped at one kilometre, which acts as an
            // effectively unbounded limit.
            var maximalLengths = _table.ColumnSetup.Select(s => s.ActualMaximumOrDefault(Length.Kilometer)).ToArray();


            // Produces, for each column range a cell spans, the width that range needs;
            // GetColumnWidthsFromRanges then spreads those needs over single columns.
            var requirements = GetMinimalColumnWidthsRanges(graphics, minimalLengths);

            var widths = GetColumnWidthsFromRanges(requirements, maximalLengths);

            // Relative columns are raised so they keep their configured ratios while none of them
            // drops below its minimum.
            if (RelativeColumns.Any())
            {
                widths = IncreaseToAllowRelativeColumns(widths);
            }

            return widths.Sum() + _table.Padding.Horizontal + LeftBorderThickness() + RightBorderThickness();
        }

        /// <summary>
        /// Builds the preferred width for every column range used by a cell, keyed by (first
        /// column, span). Single-column ranges are seeded with the configured minima so every
        /// column has an entry even when no cell starts in it.
        /// </summary>
        private Dictionary<Range, Length> GetMaximalColumnWidthsRanges(Graphics graphics, Length[] minimalLengths, Length[] maximalLengths)
        {
            var requirements = Enumerable
                .Range(0, _table.ColumnCount)
                .ToDictionary(r => new Range(r, 1), r => minimalLengths[r]);

            foreach (var tableCellPrinter in AllCellPrinters)
            {
                // A cell may not prefer more than the combined maximum of the columns it spans;
                // its margins are taken off before asking the cell and added back afterwards.
                var availableLength = maximalLengths.Sum(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);

                var availableWidth = availableLength - tableCellPrinter.DocumentPart.Margins.Horizontal;

                var minimalWidth = tableCellPrinter.GetMaximalWidth(graphics, availableWidth) +
                                   tableCellPrinter.DocumentPart.Margins.Horizontal;

                // Clamped so a range never asks for more than its columns are allowed to reach.
                if (minimalWidth > availableLength)
                {
                    minimalWidth = availableLength;
                }

                var range = new Range(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);

                // Key muss existieren, please note, dass die minimalen Breiten bereits requirements gesetzt sind.
                if (!requirements.ContainsKey(range))
                {
                    // A multi-column range seen for the first time starts from the sum of its
                    // columns' minima, so the requirement never falls below that sum.
                    requirements[range] = minimalLengths.Sum(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);
                }

                requirements[range] = Length.Max(requirements[range], minimalWidth);
            }

            return requirements;
        }

        /// <summary>
        /// Same layout as GetMaximalColumnWidthsRanges but based on each cell's minimal width, and
        /// without clamping to any maximum.
        /// </summary>
        private Dictionary<Range, Length> GetMinimalColumnWidthsRanges(Graphics graphics, Length[] minimalLengths)
        {
            var requirements = Enumerable
                .Range(0, _table.ColumnCount)
                .ToDictionary(r => new Range(r, 1), r => minimalLengths[r]);


            foreach (var tableCellPrinter in AllCellPrinters)
            {
                // The cell's margins are part of what its columns must provide.
                var minimalWidth = tableCellPrinter.GetMinimalWidth(graphics) + tableCellPrinter.DocumentPart.Margins.Horizontal;

                var range = new Range(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);

                // Key muss existieren, please note, dass die minimalen Breiten bereits requirements gesetzt sind.
                if (!requirements.ContainsKey(range))
                {
                    requirements[range] = minimalLengths.Sum(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);
                }

                requirements[range] = Length.Max(requirements[range], minimalWidth);
            }

            return requirements;
        }

        /// <summary>
        /// Turns range requirements into one width per column. It starts from the single-column
        /// requirements and keeps adding width to the column shared by the most unsatisfied ranges
        /// until every range is met or its columns reach their maxima.
        /// </summary>
        private Length[] GetColumnWidthsFromRanges(IDictionary<Range, Length> requirements, Length[] maximalLengths)
        {
            // The highest column end found in any range gives the number of columns to size.
            var maximalColumn = requirements.Keys.Max(r => r.Index + r.Count);
            // Start values: a column's own single-column requirement, cut to its maximum, or zero
            // if it has no such entry.
            var minima =
                Enumerable.Range(0, maximalColumn).Select(index => Length
                    .Min(requirements.TryGetValue(new Range(index, 1), out var minimum) ? minimum : Length.Zero,
                        maximalLengths[index])).ToArray();


            // Relative columns are brought into ratio before any spanning range is looked at.
            minima = IncreaseToAllowRelativeColumns(minima);

            while (true)
            {
                // Open ranges are those whose requirement exceeds the current sum of their columns
                // while those columns still have headroom; the value is the shortfall. Example:
                // requirement 30 over columns of 10 and 10 with large maxima leaves a shortfall of
                // 10.
                var remainingWidths = requirements
                    .Where(kvp => kvp.Value > minima.Sum(kvp.Key.Index, kvp.Key.Count))
                    .Where(kvp => SumOfRange(kvp.Key, minima) < SumOfRange(kvp.Key, maximalLengths))
                    .ToDictionary(kvp => kvp.Key, kvp => kvp.Value - minima.Sum(kvp.Key.Index, kvp.Key.Count));

                if (!remainingWidths.Any())
                {
                    break;
                }

                // Among the columns still below their maximum, picks the one that appears in the
                // most open ranges; on a tie the highest index wins because of Last. Example: with
                // one open range over columns 0 and 1, both appear once and column 1 is chosen.
                var maxAppearingIndexCount = Enumerable.Range(0, maximalColumn)
                    .Where(index => minima[index] < maximalLengths[index]).Select(index => remainingWidths.Keys.Count(r => r.Contains(index))).Max();
                var maxAppearingIndex = Enumerable.Range(0, maximalColumn)
                    .Where(index => minima[index] < maximalLengths[index]).Last(index => remainingWidths.Keys.Count(r => r.Contains(index)) == maxAppearingIndexCount);

                // Relative columns cannot grow alone without breaking their ratios, so all of them
                // are grown together.
                if (RelativeColumns.Contains(maxAppearingIndex))
                {
                    // Every open range that touches any relative column.
                    var ranges = RelativeColumns.SelectMany(index => remainingWidths.Keys.Where(r => r.Contains(index))).Distinct();
                    var sumOfRelativeContributions = _table.ColumnSetup.SumOfRelativeContributions();
                    var lengths = ranges
                        .Select(range =>
                        {
                            // Scales a range's shortfall up to the total relative growth needed
                            // for the relative columns inside it to supply it. Example: if
                            // SumOfRelativeContributions() gives 4 for ratios 1 and 3, a shortfall
                            // of 5 in the ratio-1 column needs 5 * 4 / 1 = 20 in total.
                            return remainingWidths[range] * (sumOfRelativeContributions / RelativeColumns.Where(index => range.Contains(index)).Sum(index => _table.ColumnSetup[index].ActualRelativeRatio()));
                        });
                    // The smallest such growth is applied, so no range receives more than it asked
                    // for in this step.
                    var minimumLength = lengths.Min();


                    foreach (var columnIndex in RelativeColumns)
                    {
                        // Splits the growth by ratio: with a growth of 20 and ratios 1 and 3
                        // summing to 4, the columns gain 5 and 15.
                        var length = minimumLength * _table.ColumnSetup[columnIndex].ActualRelativeRatio() / sumOfRelativeContributions;
                        // A zero increase would leave the loop with nothing changed, so at least
                        // Length.Eps is added.
                        if (length == Length.Zero)
                        {
                            length = Length.Eps;
                        }

                        minima[columnIndex] += length;
                    }
                }
                else
                {
                    // Adds the smallest shortfall among the open ranges containing the chosen
                    // column, so the next loop pass re-evaluates the others.
                    var missing = remainingWidths.Where(kvp => kvp.Key.Contains(maxAppearingIndex)).Min(kvp => kvp.Value);

                    // Limited by the column's headroom; in the example above column 1 gains 10 and
                    // the spanning range is then satisfied.
                    missing = Length.Min(missing, maximalLengths[maxAppearingIndex] - minima[maxAppearingIndex]);

                    minima[maxAppearingIndex] += missing;
                }
            }


            return minima;
        }

        // DO NOT CALL AGAIN, because minima will be huge when relative columns only
        private Length[] IncreaseToAllowRelativeColumns(Length[] candidates)
        {
            // Works on a copy so the caller's array stays unchanged. Each relative column is set
            // to the same width-per-ratio, the largest found, so the ratios hold and no column
            // shrinks. Example: widths 30 and 10 with ratios 1 and 2 give per-ratio values 30 and
            // 5, so the result is 30 and 60.
            var minimumWidths = candidates.ToArray();

            if (RelativeColumns.Any())
            {
                var minimum = RelativeColumns.Select(index => candidates[index] / _table.ColumnSetup[index].ActualRelativeRatio()).Max();
                foreach (var index in RelativeColumns)
                {
                    minimumWidths[index] = minimum * _table.ColumnSetup[index].ActualRelativeRatio();
                }
            }

            return minimumWidths;
        }

        /// <summary>
        /// Sizes auto columns in stages: fall back to scaled minima when even those do not fit, use
        /// the preferred widths when they all fit, and otherwise grow from the content minima
        /// towards the preferred widths, one priority level at a time from the highest.
        /// </summary>
        private Length[] GetColumnWidthsAuto(Graphics graphics, Length availableWidthForColumns, bool stretchToFullWidth)
        {
            _logger.Debug($"GetColumnWidthsAuto(..., {nameof(availableWidthForColumns)}: {availableWidthForColumns}");

            var minimalLengths = _table.ColumnSetup.Select(s => s.ActualMinWidth()).ToArray();

            var sum = minimalLengths.Sum();
            // Configured minima that already overflow are scaled down proportionally: minima of 40
            // and 60 in an available 80 are scaled by 0.8 to 32 and 48.
            if (sum > availableWidthForColumns)
            {
                var rescaleFactor = availableWidthForColumns / sum;
                var rescaled = minimalLengths.Select(l => l * rescaleFactor);
                _logger.Debug($"Return minimalLength rescaled by {rescaleFactor}. rescaled:{string.Join(", ", rescaled.Select(x => x.ToString()))}");
                return rescaled.ToArray();
            }

            // Missing maxima become one kilometre, that is effectively unbounded.
            var maximalLengths = _table.ColumnSetup.Select(s => s.ActualMaximumOrDefault(Length.Kilometer)).ToArray();

            // Content-based minimal widths, already spread over single columns.
            var minimalWidths = GetColumnWidthsFromRanges(GetMinimalColumnWidthsRanges(graphics, minimalLengths), maximalLengths);

            // If the content minima do not fit either, they are scaled down the same way, so
            // content may be clipped but the table keeps the available width.
            var sum2 = minimalWidths.Sum();
            if (sum2 > availableWidthForColumns)
            {
                var rescaleFactor = availableWidthForColumns / sum2;
                var rescaled = minimalWidths.Select(l => l * rescaleFactor);
                _logger.Debug($"Return minimalLength rescaled by {rescaleFactor}. rescaled:{string.Join(", ", rescaled.Select(x => x.ToString()))}");
                return rescaled.ToArray();
            }

            // Preferred widths from the cells' maximal widths, capped per column by the configured
            // maxima.
            var maximalWidths = GetColumnWidthsFromRanges(GetMaximalColumnWidthsRanges(graphics, minimalLengths, maximalLengths), maximalLengths);


            // If every column can have its preferred width, no priority handling is needed.
            if (maximalWidths.Sum() < availableWidthForColumns)
            {
                _logger.Debug("Return maximalWidths: " + string.Join(", ", maximalWidths.Select(x => x.ToString())));
                var widths = maximalWidths.ToArray();
                // Any width left over goes out through StretchColumnsAuto only when full width was
                // requested.
                if (stretchToFullWidth)
                {
                    widths = StretchColumnsAuto(availableWidthForColumns, maximalLengths, widths);
                }

                return widths;
            }



            // Growth starts from the content minima, which are known to fit.
            var lastWidths = minimalWidths;


            // Higher priority values are served first; each level loops until its widths stop
            // changing.
            foreach (var currentPriority in Priorities.OrderByDescending(x => x).Distinct().ToArray())
            {
                _logger.Debug($"   priority: {currentPriority}");
                while (true)
                {
                    var currentWidths = lastWidths.ToArray();
                    _logger.Debug($"       lastWidths: {string.Join(", ", currentWidths.Select(x => x.ToString()))}; Sum: {currentWidths.Sum()}");
                    // Spends the free space on columns of this priority, and on lower ones if this
                    // level is already at its preferred widths.
                    var newCandidates = GetNewCandidatesAutoSizing(availableWidthForColumns, maximalWidths, lastWidths, currentPriority);

                    // No free space could be spent, so this priority level is finished.
                    if (currentWidths.SequenceEqual(newCandidates)) break;
                    _logger.Debug($"       newCandidates: {string.Join(", ", newCandidates.Select(x => x.ToString()))}; Sum: {newCandidates.Sum()}");

                    // Update maximalWidths, delta may result from relative width sizing
                    var maximalWidthsRanges = GetMaximalColumnWidthsRanges(graphics, minimalLengths, newCandidates);
                    // The maxima ranges are rebuilt with the new candidates as caps, because a
                    // cell's preferred width can depend on how much room it is offered.
                    _logger.Debug($"       maxRanges: " + string.Join(", ", maximalWidthsRanges.Select(kvp => kvp.Key.ToString() + " " + kvp.Value.ToString())));

                    // Re-spreads the rebuilt ranges so spanning cells and relative ratios are
                    // honoured again.
                    lastWidths = GetColumnWidthsFromRanges(maximalWidthsRanges, newCandidates);

                    _logger.Debug($"       new Widths: {string.Join(", ", lastWidths.Select(x => x.ToString()))}; Sum: {lastWidths.Sum()}");

                    bool stop = false;

                    // A column narrower than before ends this level, with an error in the log, so
                    // the loop cannot oscillate.
                    for (int i = 0; i < currentWidths.Length; i++)
                    {
                        if (lastWidths[i] < currentWidths[i])
                        {
                            _logger.Error("Unerwartete Reduzierung der Spaltenbreite");
                            stop = true;
                        }
                    }

                    // Also stops once a full pass changes nothing.
                    if (stop || lastWidths.SequenceEqual(currentWidths))
                    {
                        break;
                    }
                }
            }


            // Stretching happens last, after all priority levels have been handled.
            if (stretchToFullWidth)
            {
                lastWidths = StretchColumnsAuto(availableWidthForColumns, maximalLengths, lastWidths);
            }

            _logger.Debug("Done GetColumnWidthsAuto");
            return lastWidths;
        }

        /// <summary>
        /// Hands free space to auto columns below their required maximum, starting at
        /// initialPriority and falling to the next lower priority whenever no column at the current
        /// level can grow. It stops when the space is used or no lower priority is left.
        /// </summary>
        private Length[] GetNewCandidatesAutoSizing(Length availableWidthForColumns, Length[] maximalWidthsRequired, Length[] currentWidths, double initialPriority)
        {
            var newCandidates = currentWidths.ToArray();

            double? priority = initialPriority;

            // Space still left inside the available width; it is zero or negative when the current
            // widths already fill it.
            var freeSpace = availableWidthForColumns - newCandidates.Sum();

            while (freeSpace > Length.Zero && priority != null)
            {
                // Columns that can still grow at this level: auto style, the current priority and
                // below their required maximum.
                var indices = Enumerable.Range(0, _table.ColumnCount)
                    .Where(index => newCandidates[index] < maximalWidthsRequired[index] &&
                                     _table.ColumnSetup[index].ColumnWidthStyle == ColumnWidthStyle.Auto &&
                                     _table.ColumnSetup[index].Priority == priority.Value).ToArray();
                if (indices.Any())
                {
                    // An equal share per column, never below Length.Eps, so very small remainders
                    // still get used up.
                    var increase = Length.Max(freeSpace / indices.Length, Length.Eps);

                    // Only increase in indices

                    for (int index = 0; index < _table.ColumnCount; index++)
                    {
                        if (indices.Contains(index))
                        {
                            // Each column takes the smallest of its share, its headroom and the
                            // space left. Example: 30 free over headrooms 5, 20 and 20 gives 5, 10
                            // and 10; the next pass splits the remaining 5 between the last two.
                            var newValue =
                                new[] {increase, maximalWidthsRequired[index] - newCandidates[index], freeSpace}
                                    .Min();
                            newCandidates[index] += newValue;
                            freeSpace -= newValue;
                        }
                    }
                }
                else
                {
                    // Moves to the next lower distinct priority; null ends the loop when there is
                    // none.
                    priority = Priorities.Where(prio => prio < priority.Value).Distinct().OrderByDescending(x => x).Select(x => (double?) x)
                        .FirstOrDefault();
                }
            }

            return newCandidates;
        }


        /// <summary>
        /// Fills the remaining width after auto sizing. A chosen auto column takes the entire rest;
        /// otherwise every column below its configured maximum, whatever its style, grows in
        /// proportion to its current width, capped at that maximum.
        /// </summary>
        private Length[] StretchColumnsAuto(Length availableWidthForColumns, Length[] maximalLengths, Length[] initialWidths)
        {
            var widthAfterAutoSizing = initialWidths.ToArray();

            if (widthAfterAutoSizing.Sum() < availableWidthForColumns)
            {
                // IndexToStretch counts only when it points at an auto column; otherwise the
                // proportional branch runs.
                if (_table.IndexToStretch != null &&
                    _table.ColumnSetup[_table.IndexToStretch.Value].ColumnWidthStyle == ColumnWidthStyle.Auto)
                {
                    // Ausgewählt, füge alles hinzu
                    var missing = availableWidthForColumns - widthAfterAutoSizing.Sum();

                    widthAfterAutoSizing[_table.IndexToStretch.Value] += missing;
                }
                else
                {
                    // Nicht ausgewählt, stretch alle auto columns
                    var missing = availableWidthForColumns - widthAfterAutoSizing.Sum();
                    // Only columns that are still below their maximum share in the growth.
                    var stretchableLength = widthAfterAutoSizing.Where((length, index) => length < maximalLengths[index]).Sum();


                    // Repeats because columns hitting their maximum free up space for the others;
                    // it ends when nothing is missing, no column can grow, or a pass changes
                    // nothing.
                    while (missing > Length.Zero && stretchableLength > Length.Zero)
                    {
                        for (int index = 0; index < _table.ColumnCount; index++)
                        {
                            if (widthAfterAutoSizing[index] < maximalLengths[index])
                            {
                                // Example: widths 20 and 30, 50 missing and both below their
                                // maxima give 20 + 50 * 20 / 50 = 40 and 30 + 50 * 30 / 50 = 60,
                                // filling all 100.
                                var value = widthAfterAutoSizing[index] +
                                            missing * (widthAfterAutoSizing[index] / stretchableLength);
                                widthAfterAutoSizing[index] = Length.Min(maximalLengths[index], value);
                            }
                        }


                        var newMissing = availableWidthForColumns - widthAfterAutoSizing.Sum();

                        // A pass without any change would repeat forever, so the loop is ended
                        // this way.
                        if (newMissing == missing)
                        {
                            missing = Length.Zero;
                        }
                        else
                        {
                            missing = newMissing;
                        }

                        stretchableLength = widthAfterAutoSizing.Where((length, index) => length < maximalLengths[index]).Sum();
                    }
                }
            }

            return widthAfterAutoSizing;
        }

        /// <summary>
        /// Returns the size of the whole table printed in one piece: column widths plus side
        /// borders, and the content heights of all rows plus the outer top and bottom borders, with
        /// padding added.
        /// </summary>
        public Length2D GetTotalSize(Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            // Initializing with a zero size also counts as not initialized here.
            if (InitializationSize == Length2D.Zero)
            {
                throw new InvalidOperationException("Not initialized");
            }

            var width = _completeColumnWidths.Sum();
            width += LeftBorderThickness() + RightBorderThickness();

            var height = Length.Zero;
            foreach (var row in AllRows)
            {
                height += GetContentHeight(graphics, row);
            }

            // Only the first and last rows contribute outer border thickness; the lines between
            // rows are not added to the height.
            height += TopBorderThickness(AllRows.FirstOrDefault()) + BottomBorderThickness(AllRows.LastOrDefault());

            return new Length2D(width, height) + _table.Padding.Size;
        }

        /// <summary>
        /// Must run before Proceed and GetTotalSize. Returns false if any cell printer failed to
        /// initialize within the given size.
        /// </summary>
        public bool Initialize(
            Graphics graphics,
            Length2D maximalAvailableSize,
            float fontSizeCorrection)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            if (maximalAvailableSize.X < Length.Zero || maximalAvailableSize.Y < Length.Zero)
            {
                throw new ArgumentException(nameof(maximalAvailableSize));
            }

            // Stored before the widths are computed, because InitializeCellsAndColumnSizesEx and
            // InitializeCells read it.
            InitializationSize = maximalAvailableSize;
            FontSizeCorrection = fontSizeCorrection;
            // Cleared so the first cell initialization in InitializeCellsAndColumnSizesEx uses the
            // full inner width rather than widths from an earlier call.
            _completeColumnWidths = null;

            return InitializeCellsAndColumnSizesEx(graphics);
        }

        /// <summary>
        /// Prints the next part of the table into availableArea and returns the area it used; an
        /// empty rectangle means nothing was printed. Only complete rows are printed, and the
        /// header is repeated where requested.
        /// </summary>
        public Rectangle Proceed(
            Graphics graphics,
            Rectangle availableArea,
            bool isFirstElement)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            if (availableArea == null)
            {
                throw new ArgumentNullException(nameof(availableArea));
            }

            // Gesamtbreite berechnen
            var requiredWidth = _table.Padding.Horizontal + _completeColumnWidths.Sum() + LeftBorderThickness() + RightBorderThickness();

            // Length.Nano absorbs rounding, so an area exactly as wide as the table is accepted.
            if (requiredWidth > availableArea.Width + Length.Nano)
            {
                throw new InvalidOperationException("availableArea is incompatible with required width");
            }

            // Once all body rows are printed, further calls use no space.
            if (IsDone)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            var rowCandidates = new List<Tuple<Row, Length>>();

            // Running height: padding, the top border, the header if printed, then each body row
            // that fits.
            var currentHeight = _table.Padding.Vertical;

            // The header is printed on the first call and again whenever the caller marks this as
            // the first element of an area.
            var shouldPrintFirst = _table.ShowHeader && (_currentIndex == 0 || isFirstElement);

            // The top border comes from whichever row ends up on top: the header or the next body
            // row.
            currentHeight += TopBorderThickness(shouldPrintFirst ? _headerRow : _rows[_currentIndex]);

            if (shouldPrintFirst)
            {
                // Höhe mindestens anhand des Headers definieren
                var thisHeight = GetContentHeight(graphics, _headerRow);

                currentHeight += thisHeight;

                rowCandidates.Add(Tuple.Create(_headerRow, thisHeight));
            }

            // Dieser Ansatz druckt nur aus, wenn wirklich eine Zeile reinpasst
            var lastBottom = Length.Zero;
            var anyAdded = false;
            // Body rows are taken in order from _currentIndex and the loop stops at the first one
            // that does not fit, so rows are never skipped.
            for (int index = _currentIndex; index < _rows.Count; index++)
            {
                var row = _rows[index];
                var thisHeight = GetContentHeight(graphics, row);

                var thisBottom = BottomBorderThickness(row);


                // The row's own bottom border must fit too, since it may be the last row. Example:
                // height 100, padding 10, border 0.5, header 20 give 30.5; two rows of 30 reach
                // 90.5, and a third would need 121.
                if (thisHeight + currentHeight + thisBottom < availableArea.Height + Length.Nano)
                {
                    rowCandidates.Add(Tuple.Create(row, thisHeight));
                    currentHeight += thisHeight;
                    lastBottom = thisBottom;
                    anyAdded = true;
                }
                else
                {
                    break;
                }
            }

            // Only the bottom border of the last row added is counted.
            currentHeight += lastBottom;

            // If no body row fits, nothing is printed (not even the header) and _currentIndex
            // stays put, so a later call with more room starts at the same row.
            if (!anyAdded)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            // The table is aligned horizontally inside the area using its own alignment setting.
            var alignment = _printState.AsHorizontalAlignment(_table.TableAlignment);

            var size = new Length2D(requiredWidth, currentHeight);

            // The area is only as wide as the table and as high as the rows taken, and the
            // background is filled over all of it.
            var result = availableArea.GetAlignedArea(size, alignment, Alignment.Left);

            // Hintergrund
            _printState.Printer.DrawBackground(graphics, _table.Background.ActualValue, result);

            // A zero-height strip whose bottom edge moves down as padding, the border and rows are
            // placed; its bottom gives each row's top.
            var innerArea = new Rectangle(availableArea.TopLeft, availableArea.Width, Length.Zero);


            // The first row starts below the top padding and the outer top border.
            innerArea = innerArea.GetChangedBottom(_table.Padding.Top);
            innerArea = innerArea.GetChangedBottom(TopBorderThickness(rowCandidates.First().Item1));

            // Rows start at the aligned left edge, inset by padding and the left border.
            var left = result.Left + _table.Padding.Left + LeftBorderThickness();

            // Starts false and is set after the first candidate; through the negation below, only
            // the first printed row is passed as the first row, and the last candidate as the last
            // row.
            var isFirstRow = false;

            foreach (var candidate in rowCandidates)
            {
                var row = candidate.Item1;

                var rowHeight = candidate.Item2;

                // The tuple's reference identity marks the last candidate, so the bottom-edge
                // borders go only on the last printed row.
                PrintRowAndGridLines(graphics, row, new Length2D(left, innerArea.BottomLeft.Y), rowHeight, !isFirstRow, ReferenceEquals(candidate, rowCandidates.Last()));

                isFirstRow = true;

                innerArea = innerArea.GetChangedBottom(rowHeight);

                // Only body rows advance progress; the header can repeat any number of times.
                if (row != _headerRow)
                {
                    _currentIndex++;
                }
            }


            innerArea = innerArea.GetChangedBottom(TopBorderThickness(rowCandidates.Last().Item1));


            return result;
        }

        /// <summary>
        /// Rewinds printing to the first body row and resets every cell printer, header included.
        /// </summary>
        public void Reset()
        {
            foreach (var cp in AllCellPrinters)
            {
                cp.Reset();
            }

            _currentIndex = 0;
        }

        /// <summary>
        /// Computes and stores the column widths, then initializes every cell against them. The
        /// returned value reports whether all cells initialized.
        /// </summary>
        private bool InitializeCellsAndColumnSizesEx(Graphics graphics)
        {
            // Auto sizing queries each cell's minimal and maximal width, so with auto columns the
            // cells are first initialized against the full inner width, since the widths list is
            // still null here.
            if (AutoColumns.Any())
            {
                InitializeCells(graphics);
            }

            // Column space is the initialization width minus padding and both outer borders.
            var widthForColumns = InitializationSize.X - _table.Padding.Horizontal - LeftBorderThickness() - RightBorderThickness();

            // Stretching here follows the table's own StretchToFullWidth setting, unlike
            // GetMaximalWidth, which never stretches.
            var widths = DetermineColumnWidths(graphics, widthForColumns, _table.StretchToFullWidth);


            _completeColumnWidths = widths.ToList();


            // Cells are initialized again now that each has its final span width.
            return InitializeCells(graphics);
        }

        /// <summary>
        /// Sums lengths[Index] through lengths[Index + Count - 1]; a zero count gives the sum of an
        /// empty sequence.
        /// </summary>
        internal static Length SumOfRange(Range r, IList<Length> lengths)
        {
            return Enumerable.Range(r.Index, r.Count).Select(i => lengths[i]).Sum();
        }

        /// <summary>
        /// Chooses the width strategy by style: scaled minima when even those overflow, plain
        /// minima for absolute-only tables, the auto algorithm when any auto column exists, and
        /// ratio-based widths for relative columns.
        /// </summary>
        private Length[] DetermineColumnWidths(Graphics graphics, Length widthForColumns, bool stretchToFullWidth)
        {
            var minimalRequirement = _table.ColumnSetup.Select(s => s.ActualMinWidth()).ToArray();
            var minimalValue = minimalRequirement.Sum();

            // Example: minima of 30 and 90 in 60 of column space are scaled by 0.5 to 15 and 45.
            if (minimalValue > widthForColumns)
            {
                var rescaleFactor = widthForColumns / minimalValue;
                return minimalRequirement.Select(l => l * rescaleFactor).ToArray();
            }
            else if (!AutoColumns.Any() && !RelativeColumns.Any())
            {
                // With only absolute columns, each column gets its ActualMinWidth.
                return _table.ColumnSetup.Select(s => s.ActualMinWidth()).ToArray();
            }

            // Auto columns take priority; any relative columns in the same table are then handled
            // only by the auto path.
            if (AutoColumns.Any())
            {
                return GetColumnWidthsAuto(graphics, widthForColumns, stretchToFullWidth).ToArray();
            }

            if (RelativeColumns.Any())
            {
                // Remaining width ist der max. Anteil, den die Spalten einnehmen dürfen
                var absoluteWidth = AbsoluteColumns.Select(index => _table.ColumnSetup[index].Width).Sum();
                // Relative columns share whatever the absolute columns leave over.
                var remainingWidth = widthForColumns - absoluteWidth;

                var sumOfContributions = _table.ColumnSetup.SumOfRelativeContributions();

                // Absolute columns keep their Width; KeepRelativeRatio columns get remainingWidth
                // * RelativeRatio / sum, Default columns remainingWidth * 1 / sum. Example: 100
                // remaining and ratios 1 and 3 with a sum of 4 give 25 and 75.
                var candidates = _table.ColumnSetup.Select(s => s.ColumnWidthStyle == ColumnWidthStyle.Absolute ? s.Width :
                    (s.ColumnWidthStyle == ColumnWidthStyle.KeepRelativeRatio ? remainingWidth * (s.RelativeRatio / sumOfContributions) : remainingWidth * (1 / sumOfContributions))).ToArray();

                // When stretching, the ratio-based split is used as it is.
                if (stretchToFullWidth)
                {
                    return candidates;
                }

                // We need to make sure that each column can fit in principle
                var requirements = GetMaximalColumnWidthsRanges(graphics, minimalRequirement, candidates);

                // Content-based widths, with the ratio-based candidates serving as each column's
                // maximum.
                var widths = GetColumnWidthsFromRanges(requirements, candidates.ToArray());

                decimal value = default;

                // The largest fill fraction among relative columns; a zero candidate counts as 0
                // to avoid dividing by zero.
                value = RelativeColumns
                    .Max(index => candidates[index] > Length.Zero ? widths[index] / candidates[index] : 0);

                // Every relative column is scaled by that fraction, so the ratios hold and the
                // fullest column keeps its content width. Example: candidates 50 and 50 with
                // content needs 20 and 35 give 0.7, so both become 35.
                foreach (var columnIndex in RelativeColumns)
                {
                    widths[columnIndex] = candidates[columnIndex] * value;
                }

                return widths;
            }

            throw new NotSupportedException();
        }

        /// <summary>
        /// Initializes every cell printer with its span width and the remaining height, header
        /// first. It returns false if any cell failed, yet keeps going because the compound AND
        /// still calls Initialize on every cell.
        /// </summary>
        private bool InitializeCells(Graphics graphics)
        {
            var result = true;

            // Height available to rows: the initialization height minus vertical padding and the
            // outer top and bottom borders.
            var height = InitializationSize.Y - _table.Padding.Vertical -
                         TopBorderThickness(AllRows.FirstOrDefault()) - BottomBorderThickness(AllRows.LastOrDefault());

            if (_table.ShowHeader)
            {
                foreach (var tableCellPrinter in HeaderCellPrinters)
                {
                    // Before the widths are known, each cell is offered the full inner table
                    // width; afterwards it gets the sum of the columns it spans.
                    var width = _completeColumnWidths == null ? InitializationSize.X - _table.Padding.Horizontal - LeftBorderThickness() - RightBorderThickness() :
                        _completeColumnWidths.Sum(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);


                    var availableWidth = width - tableCellPrinter.DocumentPart.Margins.Horizontal;

                    // Margins are taken off both directions before the cell is initialized.
                    result &= tableCellPrinter.Initialize(graphics,
                        new Length2D(availableWidth, height - tableCellPrinter.DocumentPart.Margins.Vertical),
                        FontSizeCorrection);
                }

                // The header's height is subtracted only when all header cells initialized,
                // leaving body cells the space below the header.
                if (result) /* Do not initialize if header can't be initialized */
                {
                    height -= GetContentHeight(graphics, _headerRow);
                }
            }



            // Every body cell gets the same height limit, which is what remains for one row below
            // the header.
            foreach (var tableCellPrinter in AllContentCellPrinters)
            {
                var width = _completeColumnWidths == null ? InitializationSize.X - _table.Padding.Horizontal - LeftBorderThickness() - RightBorderThickness() :
                    _completeColumnWidths.Sum(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);


                var availableWidth = width - tableCellPrinter.DocumentPart.Margins.Horizontal;


                result &= tableCellPrinter.Initialize(graphics,
                    new Length2D(availableWidth, height - tableCellPrinter.DocumentPart.Margins.Vertical),
                    FontSizeCorrection);
            }

            return result;
        }

        /// <summary>
        /// A row is as tall as its tallest cell including that cell's vertical margins; a row
        /// without cells has height zero.
        /// </summary>
        private Length GetContentHeight(
            Graphics graphics,
            Row row)
        {
            var result = Length.Zero;
            foreach (var tableCellPrinter in row.CellPrinters)
            {
                var height = tableCellPrinter.GetTotalSize(graphics).Y +
                             tableCellPrinter.DocumentPart.Margins.Vertical;
                result = Length.Max(result, height);
            }

            return result;
        }

        /// <summary>
        /// Cached after the first call. It becomes half the table border thickness if, in any row,
        /// the first cell covering column 0 has a left border, and zero otherwise.
        /// </summary>
        private Length LeftBorderThickness()
        {
            if (_leftBorderThickness == null)
            {
                // A row with no cell covering column 0 counts as having no border.
                var hasBorder = AllRows.Any(row => row.CellPrinters.FirstOrDefault(cell => cell.HasOverlap(0))?.HasBorderLeft() ?? false);
                _leftBorderThickness = hasBorder ? 0.5 * _table.BorderThickness : Length.Zero;
            }

            return _leftBorderThickness.Value;
        }

        /// <summary>
        /// Computed once and cached in _rightBorderThickness; the value is either zero or half of
        /// the table's border thickness.
        /// </summary>
        private Length RightBorderThickness()
        {
            if (_rightBorderThickness == null)
            {
                var hasBorder = AllRows.Any(row => row.CellPrinters.FirstOrDefault(cell => cell.HasOverlap(0))?.HasBorderLeft() ?? false);
                _rightBorderThickness = hasBorder ? 0.5 * _table.BorderThickness : Length.Zero;
            }

            return _rightBorderThickness.Value;
        }

        /// <summary>
        /// Half the border thickness when any cell in the row draws a top border, zero otherwise; a
        /// null row (an empty table) also gives zero.
        /// </summary>
        private Length TopBorderThickness(Row topRow)
        {
            if (topRow == null)
            {
                return Length.Zero;
            }

            // True is passed to HasBorderTop, as it is to HasBorderBottom below.
            if (!topRow.CellPrinters.Any(cell => cell.HasBorderTop(true)))
            {
                return Length.Zero;
            }

            return 0.5 * _table.BorderThickness;
        }

        /// <summary>
        /// Mirror of TopBorderThickness for the bottom edge of the given row.
        /// </summary>
        private Length BottomBorderThickness(Row bottomRow)
        {
            if (bottomRow == null)
            {
                return Length.Zero;
            }
            if (!bottomRow.CellPrinters.Any(cell => cell.HasBorderBottom(true)))
            {
                return Length.Zero;
            }

            return 0.5 * _table.BorderThickness;
        }


        /// <summary>
        /// Prints every cell of one row at its column offset, then draws the grid lines that cell
        /// asks for. Horizontal lines reach into the neighbouring border so corners meet; vertical
        /// lines do the same above and below.
        /// </summary>
        private void PrintRowAndGridLines(Graphics graphics, Row row, Length2D rowTopLeft, Length rowHeight, bool isFirstRow, bool isLastRow)
        {
            foreach (var tableCellPrinter in row.CellPrinters)
            {
                // Each cell is reset first, so its content prints from the start every time its
                // row is printed.
                tableCellPrinter.Reset();

                // The width a cell spans is the sum of the widths of the columns it covers.
                var cellActuallyRequiredWidth = _completeColumnWidths.Sum(tableCellPrinter.ColumnIndex, tableCellPrinter.ColumnSpan);

                var availableWidth = cellActuallyRequiredWidth - tableCellPrinter.DocumentPart.Margins.Horizontal;


                var availableHeight = rowHeight - tableCellPrinter.DocumentPart.Margins.Vertical;


                // The cell's x offset is the sum of all column widths to its left, followed by its
                // left margin.
                var topLeft = rowTopLeft.TranslateX(_completeColumnWidths.Sum(0, tableCellPrinter.ColumnIndex));
                topLeft = topLeft.TranslateX(tableCellPrinter.DocumentPart.Margins.Left);

                var availableRect = new Rectangle(topLeft.TranslateY(tableCellPrinter.DocumentPart.Margins.Top), availableWidth, availableHeight);

                tableCellPrinter.Proceed(graphics, availableRect, false);

                // Grid
                var drawBorders = tableCellPrinter.GetBorders(isFirstRow, isLastRow);

                // GetBorders decides per cell which edges to draw, based on whether this is the
                // first or last printed row.
                if (drawBorders != BorderLocations.None)
                {
                    var cellTopLeft = rowTopLeft.TranslateX(_completeColumnWidths.Sum(0, tableCellPrinter.ColumnIndex));
                    var cellWidth = _completeColumnWidths.Sum(tableCellPrinter.ColumnIndex,
                        tableCellPrinter.ColumnSpan);
                    if (drawBorders.HasFlag(BorderLocations.Top))
                    {
                        // Inner cells extend the line half a border thickness to the left, and
                        // column 0 extends it by the outer left border, so the line reaches the
                        // vertical line it meets.
                        var left = cellTopLeft.TranslateX(tableCellPrinter.ColumnIndex > 0
                            ? -0.5 * _table.BorderThickness
                            : -LeftBorderThickness());

                        topLeft = cellTopLeft.TranslateX(cellWidth);
                        // The right end is extended the same way: by half a thickness inside the
                        // table and by the outer right border at the last column.
                        var right = topLeft.TranslateX(!tableCellPrinter.HasOverlap(_table.ColumnCount - 1)
                            ? 0.5 * _table.BorderThickness
                            : RightBorderThickness());

                        _printState.Printer.DrawLine(graphics, _table.BorderColor, left, right, _table.BorderThickness);
                    }

                    if (drawBorders.HasFlag(BorderLocations.Bottom))
                    {
                        var left = cellTopLeft.TranslateX(tableCellPrinter.ColumnIndex > 0
                            ? -0.5 * _table.BorderThickness
                            : -LeftBorderThickness());

                        // The bottom line sits one row height below the top, with the same
                        // horizontal extensions as the top line.
                        var rowBottomLeft = left.TranslateY(rowHeight);

                        topLeft = cellTopLeft.TranslateX(cellWidth);

                        topLeft = topLeft.TranslateX(!tableCellPrinter.HasOverlap(_table.ColumnCount - 1)
                            ? 0.5 * _table.BorderThickness
                            : RightBorderThickness());

                        var rowBottomRight = topLeft.TranslateY(rowHeight);

                        _printState.Printer.DrawLine(graphics, _table.BorderColor, rowBottomLeft, rowBottomRight,
                            _table.BorderThickness);
                    }

                    if (drawBorders.HasFlag(BorderLocations.Left))
                    {
                        // Vertical lines start half a thickness above the row, or at the first
                        // printed row by that row's top border thickness.
                        var left = cellTopLeft.TranslateY(!isFirstRow
                            ? -0.5 * _table.BorderThickness
                            : -TopBorderThickness(row));
                        topLeft = cellTopLeft.TranslateY(rowHeight);

                        // They end half a thickness below the row, or at the last printed row by
                        // that row's bottom border thickness.
                        var right = topLeft.TranslateY(!isLastRow
                            ? 0.5 * _table.BorderThickness
                            : BottomBorderThickness(row));

                        _printState.Printer.DrawLine(graphics, _table.BorderColor, left, right,
                            _table.BorderThickness);
                    }

                    if (drawBorders.HasFlag(BorderLocations.Right))
                    {
                        // The right line uses the same vertical extensions as the left line,
                        // shifted right by the cell's width.
                        var left = cellTopLeft.TranslateY(!isFirstRow
                            ? -0.5 * _table.BorderThickness
                            : -TopBorderThickness(row));
                        var right = left.TranslateX(cellWidth);

                        topLeft = cellTopLeft.TranslateY(rowHeight);

                        var rowBottomLeft = topLeft.TranslateY(!isLastRow
                            ? 0.5 * _table.BorderThickness
                            : BottomBorderThickness(row));

                        var rowBottomRight = rowBottomLeft.TranslateX(cellWidth);


                        _printState.Printer.DrawLine(
                            graphics, _table.BorderColor, right, rowBottomRight, _table.BorderThickness);
                    }
                }
            }
        }

        /// <summary>
        /// Pairs a table row with the printers for its cells, created once and kept for the
        /// lifetime of the table printer.
        /// </summary>
        private class Row
        {
            public ITableRow TableRow { get; }

            public IList<TableCellPrinter> CellPrinters { get; }

            public Row(PrintState printState, ITableRow tableRow)
            {
                TableRow = tableRow;

                // One printer per cell, in the row's cell order.
                CellPrinters = tableRow.Cells.Select(cell => new TableCellPrinter(printState, cell)).ToList();
            }
        }

        /// <summary>
        /// Converts the table-level width style and ColumnWidthsProperties into per-column setups,
        /// writing into table.ColumnSetup. It does this only while every column setup still has
        /// all-default values, so explicitly configured columns are left untouched.
        /// </summary>
        private static void SetupColumnSetupIfNecessary(ITable table)
        {
            // A column counts as unconfigured only if its style, min, max, width, priority and
            // ratio are all at their defaults.
            if (table.ColumnSetup.All(setup => setup.ColumnWidthStyle == ColumnWidthStyle.Default && setup.MinWidth == null && setup.MaxWidth == null && setup.Width == Length.Zero && setup.Priority == 0 && setup.RelativeRatio == 1))
            {

                switch (table.ColumnWidthStyle)
                {
                    // Default becomes equal relative ratios of 1 for every column.
                    case ColumnWidthStyle.Default:
                        for (int index = 0; index < table.ColumnCount; index++)
                        {
                            table.ColumnSetup[index].ColumnWidthStyle = ColumnWidthStyle.KeepRelativeRatio;
                            table.ColumnSetup[index].RelativeRatio = 1.0;
                        }
                        break;

                    case ColumnWidthStyle.Absolute:
                        for (int index = 0; index < table.ColumnCount; index++)
                        {
                            table.ColumnSetup[index].ColumnWidthStyle = ColumnWidthStyle.Absolute;
                            // ColumnWidthsProperties values are read as millimetres for absolute
                            // widths.
                            table.ColumnSetup[index].Width = Length.FromMillimeter(table.ColumnWidthsProperties[index]);
                        }

                        break;

                    // The properties are used directly as ratios; relative calculations divide by
                    // the ratio sum.
                    case ColumnWidthStyle.KeepRelativeRatio:
                        var totalLength = table.ColumnWidthsProperties.Sum();

                        for (int index = 0; index < table.ColumnCount; index++)
                        {
                            table.ColumnSetup[index].ColumnWidthStyle = ColumnWidthStyle.KeepRelativeRatio;
                            table.ColumnSetup[index].RelativeRatio = table.ColumnWidthsProperties[index];
                        }

                        break;

                    // For auto sizing the properties become priorities, where higher values
                    // receive free space first.
                    case ColumnWidthStyle.Auto:
                        for (int index = 0; index < table.ColumnCount; index++)
                        {
                            table.ColumnSetup[index].ColumnWidthStyle = ColumnWidthStyle.Auto;
                            table.ColumnSetup[index].Priority = table.ColumnWidthsProperties[index];
                        }

                        break;

                    // Any other style leaves the column setups as they are.
                    default:
                        break;
                }
            }
        }
    }
}
