using System.Collections.Generic;

using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Shared;
using System.Windows.Forms;


namespace SELVOLIO.SA.Core.UI
{
    /// <summary>
    /// Grid selection strategy: Ctrl toggles one row, Shift selects a contiguous range across all
    /// bands; other clicks use the default behavior.
    /// </summary>
    public class MyCustomSelectionStrategy : SelectionStrategyExtended, ISelectionStrategyFilter
    {
        #region Methods
        internal MyCustomSelectionStrategy(ISelectionManager manager)
            : base(manager)
        {
        }

        private readonly bool _allowMultiselect = true;

        /// <summary>Without multiselect the grid's own single selection applies.</summary>
        public MyCustomSelectionStrategy(ISelectionManager manager, bool allowMultiselect)
            : base(manager)
        {
            _allowMultiselect = allowMultiselect;
        }

        public override bool OnMouseDown(ISelectableItem item, ref MouseMessageInfo msginfo)
        {
            bool bRetVal = false;
            bool bFinded = false;
            UltraGrid g = this.SelectionManager as UltraGrid;
            UltraGridRow row = item as UltraGridRow;
            UltraGridRow activeRow = null;
            List<UltraGridRow> gridRows = null;
            List<UltraGridRow> rows = new List<UltraGridRow>();

            if (row != null && g != null)
            {
                // Exact match: Ctrl+Shift or Ctrl+Alt fall through to the default behavior.
                if (Control.ModifierKeys == Keys.Control)
                {
                    // If row is not selected then select it. Otherwise deselect it.
                    //
                    if (!row.Selected)
                    {
                        g.Selected.Rows.Add(row);
                        bRetVal = true;
                    }
                    else
                    {
                        // The remaining selection is rebuilt row by row from a full flattened
                        // walk, minus the clicked row.
                        gridRows = GetAllRowsHelper(g);
                        foreach (UltraGridRow gridRow in gridRows)
                        {
                            if (gridRow.Selected && gridRow != row)
                                rows.Add(gridRow);
                        }

                        g.Selected.Rows.Clear();
                        if (rows != null && rows.Count > 0)
                        {
                            foreach (UltraGridRow r in rows)
                            {
                                g.Selected.Rows.Add(r);
                            }
                        }

                        bRetVal = true;
                    }
                }

                else if (Control.ModifierKeys == Keys.Shift)
                {
                    // Select all rows between active row and the 
                    // mouse pointed row.
                    //
                    activeRow = g.ActiveRow;
                    // With no active row, or clicking the active row itself, the selection is left
                    // unchanged yet the click is still reported as handled.
                    if (activeRow != null && activeRow != row)
                    {
                        // The range follows display order of the flattened list, including
                        // child-band rows, so a Shift range can span parent and child rows.
                        gridRows = GetAllRowsHelper(g);
                        g.Selected.Rows.Clear();

                        // Walk through all the rows of the grid and select each row. Do it from active
                        // row index to the index of the row under the mouse, or vice versa, depending
                        // on whether ActiveRowIndex is less that the index of the row under the mouse 
                        // or vice versa.
                        //
                        foreach (UltraGridRow r in gridRows)
                        {
                            if (rows.Count == 0)
                            {
                                // This is to ensure that we start selection from the activer row and regardless of the
                                // direction of the selection stop at either activer row or the row under the mouse.
                                //
                                if (r != activeRow && r != row)
                                    continue;

                                // This will be true if we need to check for the end of the selection run only with the 
                                // activer row. Otherwise we need to stop at the row under the mouse. We'll check for
                                // the end of the run at the bottom of the loop.
                                //
                                bFinded = r == activeRow;
                            }

                            rows.Add(r);

                            // The break conditons are either that we reached the row under the mouse, or in this
                            // case we reached our activer row again.
                            //
                            if ((bFinded && r == row) || (!bFinded && r == activeRow))
                                break;
                        }

                        if (rows != null && rows.Count > 0)
                        {
                            foreach (UltraGridRow r in rows)
                            {
                                g.Selected.Rows.Add(r);
                            }
                        }
                    }

                    bRetVal = true;
                }
                else
                {
                    bRetVal = base.OnMouseDown(item, ref msginfo);
                }
            }

            return bRetVal;
        }

        #region ISelectionStrategyFilter Members

        public ISelectionStrategy GetSelectionStrategy(ISelectableItem item)
        {
            // Cells are routed here too, but OnMouseDown only acts when the item is a row; a cell
            // click returns false.
            return _allowMultiselect && (item is UltraGridCell || item is UltraGridRow) ? this : null;
        }

        private List<UltraGridRow> GetAllRowsHelper(UltraGrid grid)
        {
            return GetAllRowsHelper(grid.Rows);
        }

        /// <summary>
        /// Depth-first: each row is followed by all rows of its child bands, recursively.
        /// </summary>
        private List<UltraGridRow> GetAllRowsHelper(RowsCollection rows)
        {
            List<UltraGridRow> l = new List<UltraGridRow>();

            if (rows != null)
            {
                foreach (UltraGridRow row in rows)
                {
                    l.Add(row);

                    if (row.ChildBands != null)
                    {
                        foreach (UltraGridChildBand band in row.ChildBands)
                        {
                            l.AddRange(GetAllRowsHelper(band.Rows));
                        }
                    }
                }
            }

            return l;
        }

        #endregion

        #endregion
    }
}
