/*
 * Wraps Infragistics WinForms controls in static helpers, grouped into nested classes by control
 * type. It replaces built-in library resource strings with German texts, toggles text editor
 * buttons and clamps dates to a date editor's range. For UltraGrid it activates, selects and finds
 * rows, locates cells at screen points, applies default band and column layouts, and stores column
 * widths in a JSON file. UToolTip keeps one tracked tooltip in a static field, and each
 * ShowToolTip call hides and replaces the previous one. Column widths are saved as one entry per
 * caller-chosen key, which SaveColumnWidths replaces and LoadColumnWidths reads back onto any
 * matching columns.
 */
#region Using Directives

using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SELVOLIO.SA.Core.Collections;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;


#endregion Using Directives

namespace SELVOLIO.SA.Core.UI
{
    /// <summary>
    /// Outer container for the nested helper classes; every member is static, and the nested
    /// classes reach the private GetMaxDate and GetMinDate below when clamping editor dates.
    /// </summary>
    public class InfragisticsHelper
    {
        #region Constants

        public const string DEFAULT_DATEFORMAT = "dd.MM.yyyy";
        public const string DEFAULT_TIMEFORMAT = "HH:mm";
        /// <summary>
        /// Joined with one space into "dd.MM.yyyy HH:mm", a 24-hour format; it is the format used
        /// by the SetDefProps_Band overload that takes no explicit format.
        /// </summary>
        public const string DEFAULT_DATETIMEFORMAT = DEFAULT_DATEFORMAT + " " + DEFAULT_TIMEFORMAT;

        #endregion Constants

        #region GetMaxDate / GetMinDate

        /// <summary>
        /// DateTime.Compare compares tick counts only, ignoring Kind; because of the &gt;= test, a
        /// tie returns date1.
        /// </summary>
        private static DateTime GetMaxDate(DateTime date1, DateTime date2)
        {
            return (DateTime.Compare(date1, date2) >= 0) ? date1 : date2;
        }

        /// <summary>
        /// Mirror of GetMaxDate with &lt;=, so on equal values date1 is again the one returned.
        /// </summary>
        private static DateTime GetMinDate(DateTime date1, DateTime date2)
        {
            return (DateTime.Compare(date1, date2) <= 0) ? date1 : date2;
        }

        #endregion GetMaxDate / GetMinDate
        
        #region Misc

        public static class Misc
        {
            #region InitializeInfragisticsResourceStrings

            /// <summary>
            /// Each of the three customizers is null-checked on its own, so a missing one only
            /// skips its own group. The whole body sits in one try with an empty catch, so an
            /// exception from any SetCustomizedString silently stops the remaining assignments.
            /// </summary>
            public static void InitializeInfragisticsResourceStrings()
            {
                try
                {
                    var cust = Infragistics.Win.Misc.Resources.Customizer;
                    if (null != cust)
                    {
                        // Sets the desktop alert caption and text link tooltip strings for the
                        // Office2007 style to empty strings.
                        cust.SetCustomizedString("DesktopAlertLinkUIElement_Caption_ToolTipText_Office2007", string.Empty);
                        cust.SetCustomizedString("DesktopAlertLinkUIElement_Text_ToolTipText_Office2007", string.Empty);
                    }

                    cust = Infragistics.Win.UltraWinToolbars.Resources.Customizer;
                    if (null != cust)
                    {
                        // German texts for the ribbon's quick access toolbar menu, minimize,
                        // display-option and pin-button strings.
                        cust.SetCustomizedString("QuickAccessToolbarAboveRibbon", "Schnellzugriffmenü über der Toolbar anzeigen");
                        cust.SetCustomizedString("QuickAccessToolbarAboveRibbonCustomize", "Über der Toolbar anzeigen");
                        cust.SetCustomizedString("QuickAccessToolbarBelowRibbon", "Schnellzugriffmenü unter der Toolbar anzeigen");
                        cust.SetCustomizedString("QuickAccessToolbarBelowRibbonCustomize", "Unter der Toolbar anzeigen");
                        cust.SetCustomizedString("MinimizeRibbon", "Toolbar minimieren");
                        cust.SetCustomizedString("AddToQuickAccessToolbar", "Zum Schnellzugriffmenü zufügen");
                        cust.SetCustomizedString("RemoveFromQuickAccessToolbar", "Vom Schnellzugriffmenü entfernen");
                        cust.SetCustomizedString("RibbonDisplayOptions", "Menüband-Anzeigeoptionen");
                        cust.SetCustomizedString("RibbonDisplayOptions_AutoHide_Title", "Menüband automatisch ausblenden");
                        // Description strings embed <br /> tags to break the text across lines.
                        cust.SetCustomizedString("RibbonDisplayOptions_AutoHide_Description", "Menüband ausblenden. Klicken Sie an den<br />oberen Rand der Anwendung, um es anzuzeigen.");
                        cust.SetCustomizedString("RibbonDisplayOptions_TabsOnly_Title", "Registerkarten anzeigen");
                        cust.SetCustomizedString("RibbonDisplayOptions_TabsOnly_Description", "Zeigt nur die Registerkarten an. Tippen Sie auf<br />eine Registerkarte, um die Befehle anzuzeigen.");
                        cust.SetCustomizedString("RibbonDisplayOptions_Full_Title", "Registerkarten und Befehle anzeigen");
                        cust.SetCustomizedString("RibbonDisplayOptions_Full_Description", "Zeigt die Registerkarten und Befehle des<br />Menübands ständig an.");
                        cust.SetCustomizedString("RibbonPinButton_Expand_TooltipText", "Menüband anheften (Strg+F1)");
                        cust.SetCustomizedString("RibbonPinButton_Minimize_TooltipText", "Menüband lösen (Strg+F1)");
                        // The {0}, {1} and {2} placeholders are format slots: the single-row
                        // string takes two values and the range string takes three.
                        cust.SetCustomizedString("GalleryPreviewButton_Row", "Zeile {0} von {1}");
                        cust.SetCustomizedString("GalleryPreviewButton_RowRange", "Zeilen {0}-{1} von {2}");
                        cust.SetCustomizedString("GalleryPreviewDropDown_ToolTipTitle", "");
                    }

                    // The base Infragistics.Win customizer covers the color picker's automatic and
                    // more-colors entries.
                    cust = Infragistics.Win.Resources.Customizer;
                    if (null != cust)
                    {
                        cust.SetCustomizedString("LDR_CustomColorBoxUIElement_Automatic", "Automatisch");
                        cust.SetCustomizedString("LDR_CustomColorBoxUIElement_MoreColors", "Mehr Farben...");
                    }
                }
                catch { }
            }

            #endregion InitializeInfragisticsResourceStrings
        }

        #endregion Misc

        #region UTextEditor

        public class UTextEditor
        {
            #region GetTextBoxRightButton

            /// <summary>
            /// Checks Exists before the indexer so an unknown key yields null rather than a lookup
            /// on a missing key. textBox must not be null here, because it is dereferenced without
            /// a check; ShowTextBoxRightButton performs that check.
            /// </summary>
            public static EditorButtonBase GetTextBoxRightButton(UltraTextEditor textBox, string buttonKey)
            {
                EditorButtonBase ret = null;
                if (textBox.ButtonsRight.Exists(buttonKey)) ret = textBox.ButtonsRight[buttonKey];
                return ret;
            }

            #endregion GetTextBoxRightButton

            #region ShowTextBoxRightButton

            /// <summary>
            /// A null text box or an unknown key makes this a no-op. Visible is only written when
            /// it differs from the requested state, so repeat calls with the same value change
            /// nothing.
            /// </summary>
            public static void ShowTextBoxRightButton(UltraTextEditor textBox, string buttonKey, bool show)
            {
                if (null != textBox)
                {
                    var btn = GetTextBoxRightButton(textBox, buttonKey);
                    if (null != btn)
                        if (btn.Visible != show) btn.Visible = show;
                }
            }

            #endregion ShowTextBoxRightButton
        }

        #endregion UTextEditor

        #region UDateTimeEditor

        public class UDateTimeEditor
        {
            #region AdjustDateTimeForDateTimeEditor
            /// <summary>
            /// Clamps into [MinDate, MaxDate]: first raised to MinDate, then lowered to MaxDate. A
            /// value below MinDate returns MinDate, one above MaxDate returns MaxDate, one in
            /// between returns unchanged. If MinDate were later than MaxDate, the second step would
            /// win and MaxDate would be returned. A null editor returns the input untouched.
            /// </summary>
            public static DateTime AdjustDateTimeForDateTimeEditor(UltraDateTimeEditor dtEditor, DateTime dateTime)
            {
                if (null != dtEditor)
                {
                    dateTime = GetMaxDate(dateTime, dtEditor.MinDate);
                    dateTime = GetMinDate(dateTime, dtEditor.MaxDate);
                }
                return dateTime;
            }
            #endregion AdjustDateTimeForDateTimeEditor
        }

        #endregion UDateTimeEditor
        
        #region UToolTip

        public class UToolTip
        {
            #region Constants & Consts

            /// <summary>
            /// Public mutable defaults that ShowToolTip reads on every call, so a change affects
            /// only tooltips shown afterwards. A null font leaves the tooltip's own font in place.
            /// </summary>
            public static ToolTipDisplayStyle TTStyle = ToolTipDisplayStyle.Office2007;
            public static System.Drawing.Font TTFont = null;
            public static System.Drawing.Font TTTitleFont = null;
            public static System.Drawing.Color TTForeColor = System.Drawing.Color.Empty;

            /// <summary>
            /// Delay in milliseconds used by the overloads that take no delay.
            /// </summary>
            public const int DEFAULT_AUTOPOPUPDELAY = 2500;

            #endregion Constants & Consts

            #region Fields

            /// <summary>
            /// The one tooltip created by the ShowToolTip chain; Hide and IsVisible work only on
            /// it, while ShowImageToolTip creates its own untracked tooltip.
            /// </summary>
            private static Infragistics.Win.ToolTip _currentToolTip = null;

            #endregion Fields

            #region Hide

            /// <summary>
            /// Does nothing unless IsVisible is true. It hides before disposing and then clears the
            /// field, so IsVisible reports false afterwards.
            /// </summary>
            public static void Hide()
            {
                if (IsVisible())
                {
                    _currentToolTip.Hide();
                    _currentToolTip.Dispose();
                    _currentToolTip = null;
                }
            }

            #endregion Hide

            #region IsVisible

            /// <summary>
            /// The null check comes first so the short-circuit &amp;&amp; never reads IsVisible
            /// from a missing tooltip.
            /// </summary>
            public static bool IsVisible()
            {
                return (null != _currentToolTip && _currentToolTip.IsVisible);
            }

            #endregion IsVisible

            #region ShowImageToolTip

            /// <summary>
            /// A null image returns without showing anything. An image taller or wider than 1000
            /// pixels is passed to ImageHelper.GetThumbnailFromImage with 1000. For example,
            /// 1200x800 is replaced, while 800x1000 is kept because the test is strictly greater.
            /// This tooltip is a local object, never stored in _currentToolTip, so Hide cannot
            /// close it. It always uses the Office2013 style instead of TTStyle, and autoPopDelay
            /// is used as given without the 1000 ms floor.
            /// </summary>
            public static void ShowImageToolTip(System.Drawing.Point ttLocation, System.Drawing.Image image
                , string text, int autoPopDelay)
            {
                if (null == image) return;
                if (image.Height > 1000 || image.Width > 1000) image = ImageHelper.GetThumbnailFromImage(image, 1000);

                var tt = new Infragistics.Win.ToolTip(null);
                tt.AutoPopDelay = autoPopDelay;
                tt.CustomToolTipImage = image;
                tt.DisplayShadow = true;
                tt.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Office2013;
                tt.ToolTipImage = Infragistics.Win.ToolTipImage.Custom;
                tt.ToolTipText = text;
                tt.UseAppStyling = true;
                tt.Show(ttLocation, false);
            }

            #endregion ShowImageToolTip

            #region ShowInfoToolTip

            /// <summary>
            /// Uses the caption "Information" and DEFAULT_AUTOPOPUPDELAY.
            /// </summary>
            public static void ShowInfoToolTip(System.Windows.Forms.Control ctrl, string text)
            {
                UToolTip.ShowInfoToolTip(ctrl, text, UToolTip.DEFAULT_AUTOPOPUPDELAY);
            }

            public static void ShowInfoToolTip(System.Windows.Forms.Control ctrl, string text, int autoPopDelayMS)
            {
                UToolTip.ShowToolTip(ctrl, text, "Information", autoPopDelayMS);
            }

            /// <summary>
            /// Shows the info tooltip only when condition is true; otherwise nothing happens and
            /// any current tooltip stays.
            /// </summary>
            public static void ShowInfoToolTipIf(bool condition, System.Windows.Forms.Control ctrl, string text, int autoPopDelayMS)
            {
                if (condition)
                {
                    UToolTip.ShowToolTip(ctrl, text, "Information", autoPopDelayMS);
                }
            }

            #endregion ShowInfoToolTip

            #region ShowToolTip - ctrl

            public static void ShowToolTip(System.Windows.Forms.Control ctrl, string text, string caption)
            {
                UToolTip.ShowToolTip(ctrl, text, caption, UToolTip.DEFAULT_AUTOPOPUPDELAY);
            }

            /// <summary>
            /// ctrl.Location is in its parent's client coordinates, so the point is converted
            /// through ctrl.Parent: one pixel past the right edge and one pixel below the top. For
            /// a control at (10, 20) with width 100, that is (111, 21) in the parent, then mapped
            /// to screen. A non-null ctrl therefore needs a parent. A null ctrl places the tooltip
            /// at the cursor.
            /// </summary>
            public static void ShowToolTip(System.Windows.Forms.Control ctrl, string text, string caption, int autoPopDelayMS)
            {
                var ttLoc = (ctrl != null) 
                    ? ctrl.Parent.PointToScreen(new System.Drawing.Point(ctrl.Location.X + ctrl.Width + 1, ctrl.Location.Y + 1))
                    : Cursor.Position;
                
                UToolTip.ShowToolTip(ttLoc, text, caption, autoPopDelayMS);
            }

            #endregion ShowToolTip - ctrl

            #region ShowToolTip - point

            /// <summary>
            /// Defaults to unformatted text.
            /// </summary>
            public static void ShowToolTip(System.Drawing.Point ttLocation, string text, string caption, int autoPopDelayMS)
            {
                UToolTip.ShowToolTip(ttLocation, text, caption, autoPopDelayMS, false);
            }

            /// <summary>
            /// Passes an empty exclusion rectangle and false for both exclusion axes.
            /// </summary>
            public static void ShowToolTip(System.Drawing.Point ttLocation, string text, string caption, int autoPopDelayMS, bool formatted)
            {
                UToolTip.ShowToolTip(ttLocation, text, caption, autoPopDelayMS, formatted, System.Drawing.Rectangle.Empty, false, false);
            }

            /// <summary>
            /// All other ShowToolTip overloads end here.
            /// </summary>
            public static void ShowToolTip(System.Drawing.Point ttLocation, string text, string caption, int autoPopDelayMS, bool formatted
                , System.Drawing.Rectangle exclusionRect, bool excludeX, bool excludeY)
            {
                // Delays under one second are raised to 1000 ms; for example 300 becomes 1000,
                // while 2500 stays.
                if (autoPopDelayMS < 1000) autoPopDelayMS = 1000;

                // Hides and disposes any visible tracked tooltip first, so only one tracked
                // tooltip is shown at a time.
                UToolTip.Hide();

                _currentToolTip = new Infragistics.Win.ToolTip(null);
                _currentToolTip.ToolTipText = text;
                _currentToolTip.AutoPopDelay = autoPopDelayMS;
                _currentToolTip.DisplayShadow = true;
                _currentToolTip.DisplayStyle = TTStyle;
                _currentToolTip.ToolTipTitle = caption;
                _currentToolTip.UseAppStyling = true;

                // When formatted is true, text is interpreted as formatted text rather than plain
                // text.
                _currentToolTip.ToolTipTextStyle = formatted ? Infragistics.Win.ToolTipTextStyle.Formatted : Infragistics.Win.ToolTipTextStyle.Default;
                if (null != TTFont) _currentToolTip.Font = TTFont;
                if (null != TTTitleFont) _currentToolTip.TitleFont = TTTitleFont;

                // The exclusion rectangle and axis flags go straight through; GetCellRect gives a
                // screen rectangle suited to this argument.
                _currentToolTip.Show(ttLocation, 500, true, true, true
                    , exclusionRect, excludeX, excludeY);
            }

            #endregion ShowToolTip - point
        }

        #endregion UToolTip

        #region UGrid

        public class UGrid
        {
            #region ActivateFirstRow

            [Obsolete("Probleme mit neuen Zeilen; nutze stattdessen ActivateFirstRow")]
            public static void ActivateFirstRow_OLD(UltraGrid grid, bool onlyIfNoActiveRow)
            {
                if (!onlyIfNoActiveRow
                    || null == grid.ActiveRow)
                {
                    grid.ActiveRow = grid.Rows[0];
                    bool actSuccess = grid.PerformAction(UltraGridAction.FirstRowInGrid);
                    if (!actSuccess) grid.ActiveRow = grid.ActiveRowScrollRegion.FirstRow;
                }
            }

            /// <summary>
            /// Acts when onlyIfNoActiveRow is false, when there is no active row, or when the
            /// active row is a group-by header. It takes the first row from
            /// GetFilteredInNonGroupByRows, so filtered-out rows and group-by headers are skipped.
            /// The selection is cleared before activation, so that row ends up the only selected
            /// row. With no qualifying row, activation and selection stay as they were.
            /// </summary>
            public static void ActivateFirstRow(UltraGrid grid, bool onlyIfNoActiveRow)
            {
                if (!onlyIfNoActiveRow
                    || null == grid.ActiveRow
                    || grid.ActiveRow is UltraGridGroupByRow)
                {
                    var rows = grid.Rows.GetFilteredInNonGroupByRows();
                    if (rows != null && rows.Length > 0)
                    {
						grid.Selected.Rows.Clear();
                        grid.ActiveRow = rows[0];
                        grid.Selected.Rows.Add(rows[0]);
                    }
                }
            }

            #endregion ActivateFirstRow

            #region ActivateRow

            /// <summary>
            /// Same clear, activate and select sequence as ActivateFirstRow, leaving row as the
            /// sole selection. A null row leaves the grid unchanged.
            /// </summary>
            public static void ActivateRow(UltraGrid grid, UltraGridRow row)
            {
                if (null != row)
                {
                    grid.Selected.Rows.Clear();
                    grid.ActiveRow = row;
					grid.Selected.Rows.Add(row);
                }
            }

            #endregion ActivateRow

            #region AddUnboundColumn

            /// <summary>
            /// Passes width -1, which the overload below treats as keeping the column's default
            /// width.
            /// </summary>
            public static UltraGridColumn AddUnboundColumn(UltraGridBand band, string columnKey, string columnCaption
                , System.Type dataType)
            {
                return AddUnboundColumn(band, columnKey, columnCaption, dataType, -1);
            }

            /// <summary>
            /// Any exception is swallowed. If Add succeeded but a later setting threw, the new
            /// column is still returned; if Add itself threw, null is returned. A null dataType
            /// keeps the column's default type, and any width of 0 or more is applied.
            /// </summary>
            public static UltraGridColumn AddUnboundColumn(UltraGridBand band, string columnKey, string columnCaption
                , System.Type dataType, int width)
            {
                UltraGridColumn column = null;

                try
                {
                    column = band.Columns.Add(columnKey, columnCaption);
                    if (dataType != null) column.DataType = dataType;
                    if (width > -1) column.Width = width;
                }
                catch { }

                return column;
            }

            #endregion AddUnboundColumn

            #region EnterEditMode

            /// <summary>
            /// Needs a non-null cell that is not already editing and reports CanEnterEditMode. The
            /// grid is reached through the cell's band layout. It returns true once the edit-mode
            /// action has been requested, without checking the result of PerformAction.
            /// </summary>
            public static bool EnterEditMode(UltraGridCell cell)
            {
                if (null != cell
                    && !cell.IsInEditMode
                    && cell.CanEnterEditMode)
                {
                    UltraGrid grid = cell.Band.Layout.Grid as UltraGrid;
                    if (null != grid) // null means no events
                    {
                        grid.ActiveCell = cell;
                        grid.PerformAction(UltraGridAction.EnterEditMode);
                        return true;
                    }
                }
                return false;
            }

            /// <summary>
            /// Searches every band for the row bound to listObject, then enters edit mode on its
            /// cell named columnName. Exceptions, such as a column name the row lacks, are
            /// swallowed, and the method returns false.
            /// </summary>
            public static bool EnterEditMode(UltraGrid grid, object listObject, string columnName)
            {
                try
                {
                    var row = UGrid.FindRowByListObject(grid, listObject);
                    if (null != row)
                    {
                        return EnterEditMode(row.Cells[columnName]);
                    }
                }
                catch { }
                return false;
            }
            #endregion EnterEditMode

            #region FindRow(ByListObject
            /// <summary>
            /// Depth-first, pre-order search. Each row is tested first; only when it fails and deep
            /// is true are its child bands searched, before moving on to its next sibling. The
            /// first match found this way is returned. A null collection or no match gives null.
            /// </summary>
            public static UltraGridRow FindRow(RowsCollection rows, Func<UltraGridRow, bool> predicate, bool deep)
            {
                UltraGridRow ret = null;

                if (null != rows)
                {
                    foreach (UltraGridRow row in rows)
                    {
                        if (predicate(row))
                        {
                            return row;
                        }
                        else if (deep &&
                            row.ChildBands != null)
                        {
                            foreach (UltraGridChildBand band in row.ChildBands)
                            {
                                ret = FindRow(band.Rows, predicate, deep);
                                if (null != ret)
                                {
                                    return ret;
                                }
                            }
                        }
                    }
                }
                return null;
            }

            public static UltraGridRow FindRowByListObject(UltraGrid grid, object listObject)
            {
                // Both operands are typed object, so == compares references: the grid row must
                // hold the same instance, and two equal but separate objects or boxed values never
                // match.
                return FindRow(grid.Rows, (n) => n.ListObject == listObject, true);
            }
            #endregion FindRow(ByListObject

            #region GetActiveListObject

            public static object GetActiveListObject(UltraGrid grid, bool showNoItemSelectedMessageAndFocus)
            {
                // Reads the list object of the grid's current active row; with no active row, the
                // row passed on is null.
                return GetRowListObject(grid, grid.ActiveRow, showNoItemSelectedMessageAndFocus);
            }

            public static object GetActiveListObject(UltraGrid grid, out UltraGridRow activeRow, bool showNoItemSelectedMessageAndFocus)
            {
                // Also hands back the active row through the out parameter, so callers get both
                // the row and its bound object.
                activeRow = grid.ActiveRow;
                return GetRowListObject(grid, activeRow, showNoItemSelectedMessageAndFocus);
            }

            #endregion GetActiveListObject

            #region GetActiveRowAfterDelete
            /// <summary>
            /// Chooses the row to activate once rowsToDelete are removed. A null or empty sequence,
            /// or a null first element, returns null. Scanning starts at the smallest VisibleIndex
            /// among them and moves forward to the first row that is neither selected nor active.
            /// If none is found, it continues from where the forward scan stopped and walks down to
            /// index 0. Rows to delete are recognised only by their Selected or active state, not
            /// by membership in the sequence. For example, with selected rows at visible indexes 3
            /// and 4, the forward scan skips both and returns the row at index 5.
            /// </summary>
            public static UltraGridRow GetActiveRowAfterDelete(System.Collections.Generic.IEnumerable<UltraGridRow> rowsToDelete)
            {
                if ((rowsToDelete == null || rowsToDelete.Count() == 0)
                    || rowsToDelete.ElementAt(0) == null) return null;

                UltraGridRow ret = null;

                UltraGridRow row = null;
                // The grid is taken from the first row's band layout, so all rows are assumed to
                // belong to that grid.
                UltraGrid grid = rowsToDelete.ElementAt(0).Band.Layout.Grid as UltraGrid;
                var minVisibleIndex = rowsToDelete.Min((n) => n.VisibleIndex);

                //after row
                int i = minVisibleIndex;
                int ubound = grid.Rows.Count - 1;
                while (i <= ubound)
                {
                    row = grid.Rows.GetRowAtVisibleIndex(i++);
                    if (row != null && !row.Selected && !row.IsActiveRow)
                    {
                        ret = row;
                        break;
                    }
                }

                if (ret == null)
                {
                    //before row
                    while (i >= 0)
                    {
                        row = grid.Rows.GetRowAtVisibleIndex(i--);
                        if (row != null && !row.Selected && !row.IsActiveRow)
                        {
                            ret = row;
                            break;
                        }
                    }
                }

                return ret;
            }
            #endregion GetActiveRowAfterDelete

            #region GetActiveRowCell

            /// <summary>
            /// Returns null when no row is active; otherwise the named cell of the active row.
            /// </summary>
            public static UltraGridCell GetActiveRowCell(UltraGrid grid, string cellName)
            {
                return (grid.ActiveRow != null) ? grid.ActiveRow.Cells[cellName] : null;
            }

            #endregion GetActiveRowCell

            #region GetAllSelectedRows

            /// <summary>
            /// Builds a new list: the selected rows in their selection order, then the active row
            /// appended only if it is not selected, so it never appears twice. For example,
            /// selected A and B with active row C gives [A, B, C], while active row B gives [A, B].
            /// </summary>
            public static System.Collections.Generic.List<UltraGridRow> GetAllSelectedRows(UltraGrid grid
                , bool showNoItemSelectedMessage)
            {
                var ret = new System.Collections.Generic.List<UltraGridRow>();

                if (null != grid.Selected.Rows
                    && grid.Selected.Rows.Count > 0)
                {
                    foreach (UltraGridRow row in grid.Selected.Rows)
                    {
                        ret.Add(row);
                    }
                }

                if (null != grid.ActiveRow
                    && !grid.ActiveRow.Selected)
                {
                    ret.Add(grid.ActiveRow);
                }

                if ((ret == null || ret.Count == 0) & showNoItemSelectedMessage)
                {
                    throw new NotImplementedException("showNoItemSelectedMessage");
                }

                return ret;
            }

            #endregion GetAllSelectedRows

            #region GetCell

            /// <summary>
            /// location is passed unchanged to ElementFromPoint on the grid's main UI element, so
            /// it must be in that element's coordinates. The cell is found through the hit
            /// element's context. A null grid, no element at the point, or no cell context all give
            /// null.
            /// </summary>
            public static UltraGridCell GetCell(UltraGrid grid, System.Drawing.Point location)
            {
                UIElement element = (null != grid) ? grid.DisplayLayout.UIElement.ElementFromPoint(location) : null;
                return (element != null) ? (element.GetContext(typeof(UltraGridCell)) as UltraGridCell) : null;
            }

            /// <summary>
            /// With forToolTip, the point is one pixel right of the cell's right edge and three
            /// pixels below its top; otherwise it is the cell's top-left corner. Both are mapped to
            /// screen coordinates through the element's control. For Left 50, Width 80 and Top 10,
            /// the tooltip point is (131, 13) before mapping. A null cell gives Point.Empty.
            /// </summary>
            public static System.Drawing.Point GetCellLocation(UltraGridCell cell, bool forToolTip)
            {
                if (null == cell) return System.Drawing.Point.Empty;

                Infragistics.Win.UIElement elementRelativeTo = cell.GetUIElement();

                if (forToolTip)
                    return elementRelativeTo.Control.PointToScreen(new System.Drawing.Point(
                        elementRelativeTo.Rect.Left + elementRelativeTo.Rect.Width + 1, elementRelativeTo.Rect.Top + 3));
                else
                    return elementRelativeTo.Control.PointToScreen(new System.Drawing.Point(
                        elementRelativeTo.Rect.Left, elementRelativeTo.Rect.Top));
            }

            /// <summary>
            /// Gives the cell's bounds in screen coordinates, or Rectangle.Empty for a null cell.
            /// </summary>
            public static System.Drawing.Rectangle GetCellRect(UltraGridCell cell)
            {
                if (null == cell) return System.Drawing.Rectangle.Empty;

                Infragistics.Win.UIElement elementRelativeTo = cell.GetUIElement();
                return elementRelativeTo.Control.RectangleToScreen(elementRelativeTo.Rect);
            }

            #endregion GetCell

            #region GetFirstEditableCell

            /// <summary>
            /// Walks the cells in the row's Cells order and returns the first one that reports
            /// CanEnterEditMode. A null row, or no such cell, gives null.
            /// </summary>
            public static UltraGridCell GetFirstEditableCell(UltraGridRow ultraGridRow)
            {
                UltraGridCell ret = null;

                if (null != ultraGridRow)
                {
                    foreach (UltraGridCell cell in ultraGridRow.Cells)
                    {
                        if (cell.CanEnterEditMode)
                        {
                            ret = cell;
                            break;
                        }
                    }
                }

                return ret;
            }

            #endregion GetFirstEditableCell

            #region GetListObject

            /// <summary>
            /// A non-null row gives that row's list object. Otherwise it falls back to the grid's
            /// active row, and its list object is returned.
            /// </summary>
            public static object GetListObject(UltraGrid grid, UltraGridRow row, bool showNoItemSelectedMessageAndFocus
                , bool getActiveRowIfRowNull)
            {
                if (null != row) return GetRowListObject(grid, row, showNoItemSelectedMessageAndFocus);
                else
                {
                    UltraGridRow activeRow;
                    return GetActiveListObject(grid, out activeRow, showNoItemSelectedMessageAndFocus);
                }
            }

            #endregion GetListObject

            #region GetRow

            /// <summary>
            /// Works like GetCell but resolves the row context, so a hit anywhere inside a row's UI
            /// elements yields that row.
            /// </summary>
            public static UltraGridRow GetRow(UltraGrid grid, System.Drawing.Point location)
            {
                UIElement element = (null != grid) ? grid.DisplayLayout.UIElement.ElementFromPoint(location) : null;
                return (element != null) ? (element.GetContext(typeof(UltraGridRow)) as UltraGridRow) : null;
            }

            #endregion GetRow

            #region GetRowListObject

            public static object GetRowListObject(UltraGrid grid, UltraGridRow row, bool showNoItemSelectedMessageAndFocus)
            {
                // A null row gives a null list object.
                object ret = (null != row) ? row.ListObject : null;

                if (ret == null & showNoItemSelectedMessageAndFocus)
                {
                    throw new NotImplementedException("showNoItemSelectedMessageAndFocus");
                }

                return ret;
            }

            #endregion GetRowListObject

            #region HideAllColumns

            /// <summary>
            /// Sets Hidden on every column of the band; a null band or column collection makes this
            /// a no-op.
            /// </summary>
            public static void HideAllColumns(UltraGridBand band)
            {
                if (null != band && null != band.Columns)
                {
                    foreach (var column in band.Columns)
                    {
                        column.Hidden = true;
                    }
                }
            }

            #endregion HideAllColumns

            #region InitializeUltraGridAsSimpleList

            /// <summary>
            /// Turns the grid into a one-selection list: whole-row selection on click, at most one
            /// selected row, no column moving, sizing or chooser, no group-by box, no row
            /// selectors, plain single-line cells and fixed row height. SyncWithCurrencyManager is
            /// turned off, so the active row is not tied to the binding's current position.
            /// </summary>
            public static void InitializeUltraGridAsSimpleList(UltraGrid grid, string visibleColumnName)
            {
                grid.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn;
                grid.DisplayLayout.ColumnChooserEnabled = DefaultableBoolean.False;
                grid.DisplayLayout.GroupByBox.Hidden = true;
                grid.DisplayLayout.Override.AllowColMoving = AllowColMoving.NotAllowed;
                grid.DisplayLayout.Override.AllowColSizing = AllowColSizing.None;
                grid.DisplayLayout.Override.BorderStyleRow = UIElementBorderStyle.Solid;
                grid.DisplayLayout.Override.ButtonStyle = UIElementButtonStyle.FlatBorderless;
                grid.DisplayLayout.Override.CellAppearance.TextTrimming = TextTrimming.EllipsisCharacter;
                grid.DisplayLayout.Override.CellAppearance.TextVAlign = VAlign.Middle;
                grid.DisplayLayout.Override.CellClickAction = CellClickAction.RowSelect;
                grid.DisplayLayout.Override.CellDisplayStyle = CellDisplayStyle.PlainText;
                grid.DisplayLayout.Override.CellMultiLine = DefaultableBoolean.False;
                grid.DisplayLayout.Override.ColumnAutoSizeMode = ColumnAutoSizeMode.AllRowsInBand;
                grid.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.Never;
                grid.DisplayLayout.Override.FixedHeaderIndicator = FixedHeaderIndicator.Button;
                grid.DisplayLayout.Override.HeaderAppearance.FontData.Bold = DefaultableBoolean.True;
                grid.DisplayLayout.Override.HeaderAppearance.TextHAlign = HAlign.Center;
                grid.DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select;
                grid.DisplayLayout.Override.MaxSelectedRows = 1;
                grid.DisplayLayout.Override.RowAppearance.BorderColor = System.Drawing.Color.FromArgb(248, 248, 248);
                grid.DisplayLayout.Override.RowSelectors = DefaultableBoolean.False;
                grid.DisplayLayout.Override.RowSizing = RowSizing.Fixed;
                grid.DisplayLayout.Override.SelectTypeRow = SelectType.Single;
                grid.DisplayLayout.Override.SelectTypeCell = SelectType.Single;
                grid.DisplayLayout.Override.SelectTypeCol = SelectType.None;
                grid.DisplayLayout.UseFixedHeaders = true;
                grid.DisplayLayout.ShowDeleteRowsPrompt = false;
                grid.SyncWithCurrencyManager = false;
                grid.Text = "";
                grid.UpdateMode = UpdateMode.OnCellChange;
                
                // Cancels every row deletion attempted through the grid and suppresses the prompt.
                // Each call adds another handler, so repeated initialisation stacks identical
                // handlers.
                grid.BeforeRowsDeleted += (s1, e1) =>
                {
                    e1.Cancel = true;
                    e1.DisplayPromptMsg = false;
                };
            }

            #endregion InitializeUltraGridAsSimpleList

            #region MakeEnterActLikeTab

            /// <summary>
            /// For each mapping on Tab, adds a copy on Enter with the same action, required and
            /// disallowed states, and modifier keys, so Enter triggers the same actions as Tab.
            /// Existing Enter mappings are kept alongside the copies, and calling this again adds
            /// the copies again.
            /// </summary>
            public static void MakeEnterActLikeTab(UltraGrid grid)
            {
                GridKeyActionMapping newGridKeyActionMapping;
                foreach (GridKeyActionMapping gridKeyActionMapping in grid.KeyActionMappings)
                {
                    if (gridKeyActionMapping.KeyCode == Keys.Tab)
                    {
                        newGridKeyActionMapping = new GridKeyActionMapping(Keys.Enter, gridKeyActionMapping.ActionCode,
                            gridKeyActionMapping.StateDisallowed, gridKeyActionMapping.StateRequired,
                            gridKeyActionMapping.SpecialKeysDisallowed, gridKeyActionMapping.SpecialKeysRequired);

                        grid.KeyActionMappings.Add(newGridKeyActionMapping);
                    }
                }
            }

            #endregion MakeEnterActLikeTab

            #region ScrollRowIntoView

            /// <summary>
            /// Scrolls within the active row scroll region only; a null row does nothing.
            /// </summary>
            public static void ScrollRowIntoView(UltraGrid grid, UltraGridRow row)
            {
                if (null != row)
                {
                    grid.ActiveRowScrollRegion.ScrollRowIntoView(row);                    
                }
            }
            #endregion ScrollRowIntoView

            #region SelectAllRows

            /// <summary>
            /// Replaces the current selection with every row GetAllNonGroupByRows returns, so
            /// group-by header rows are left out. The active row is not changed.
            /// </summary>
            public static void SelectAllRows(UltraGrid grid)
            {
                UltraGridRow[] rows = grid.Rows.GetAllNonGroupByRows();
                if (rows != null)
                {
                    grid.Selected.Rows.Clear();
                    grid.Selected.Rows.AddRange(rows);
                }
            }

            /// <summary>
            /// Searches every band for the row bound to listObject. With clearOtherSelections, the
            /// selection and active row are cleared first, so a failed lookup leaves the grid with
            /// nothing selected or active. A found row is added to the selection and, when activate
            /// is true, made the active row. The returned row is null when nothing matched.
            /// </summary>
            public static UltraGridRow SelectRowByListObject(UltraGrid grid, object listObject, bool activate
                , bool clearOtherSelections)
            {
                var ret = UGrid.FindRowByListObject(grid, listObject);

                if (clearOtherSelections)
                {
                    grid.Selected.Rows.Clear();
                    grid.ActiveRow = null;
                }

                if (null != ret)
                {
                    grid.Selected.Rows.Add(ret);
                    if (activate)
                    {
                        grid.ActiveRow = ret;
                    }
                }

                return ret;
            }

            #endregion SelectAllRows

            #region SetColumn_*

            /// <summary>
            /// Turns an existing column into a fixed-width icon column: the image shows centred in
            /// the header with an empty caption and the text as header tooltip. Width, MinWidth and
            /// MaxWidth all get the same value, so the column cannot be resized. An unknown key or
            /// any failure is swallowed, and settings made before the failure remain.
            /// </summary>
            public static void SetColumn_SymbolColumn(UltraGridBand band, string columnKey, System.Drawing.Image image
                , int width, string toolTipText)
            {
                try
                {
                    var col = band.Columns[columnKey];
                    col.CellAppearance.ImageHAlign = HAlign.Center;
                    col.CellDisplayStyle = CellDisplayStyle.FormattedText;
                    col.Header.Appearance.Image = image;
                    col.Header.Appearance.ImageHAlign = HAlign.Center;
                    col.Header.Caption = "";
                    col.Header.ToolTipText = toolTipText;
                    col.Width = width;
                    col.MaxWidth = width;
                    col.MinWidth = width;
                }
                catch { }
            }

            #endregion SetColumn_*

            #region SetDefProps_*

            /// <summary>
            /// Uses DEFAULT_DATETIMEFORMAT for DateTime columns.
            /// </summary>
            public static void SetDefProps_Band(UltraGridBand band, bool hideAllColumns)
            {
                SetDefProps_Band(band, DEFAULT_DATETIMEFORMAT, hideAllColumns);
            }

            /// <summary>
            /// Applies defaults to every column: bold centred headers, cells that can be activated
            /// but not edited, right-aligned single-line text and auto-sizing over visible rows.
            /// DateTime columns are instead centred, filter with a date-time picker, use
            /// dateTimeFormat and get a width of 115 within a 115 to 120 range. Each column has its
            /// own try, so a failure stops only that column's remaining settings and the loop goes
            /// on.
            /// </summary>
            public static void SetDefProps_Band(UltraGridBand band, string dateTimeFormat, bool hideAllColumns)
            {
                try
                {
                    ValueList vlDateDefault = new ValueList();
                    vlDateDefault.ValueListItems.Add(DateTime.MinValue, "-");
                    // One value list is shared by all DateTime columns of the band.
                    // DateTime.MinValue shows as "-" and a fixed early timestamp as "- ", so these
                    // placeholder values display as a dash instead of a date.
                    vlDateDefault.ValueListItems.Add(new DateTime(1753, 01, 01, 00, 00, 00), "- ");

                    foreach (var column in band.Columns)
                    {
                        try
                        {
                            // alle columns auf center, fett...
                            column.Header.Appearance.TextHAlign = HAlign.Center;
                            column.Header.Appearance.ImageHAlign = HAlign.Center;
                            column.Header.Appearance.FontData.Bold = DefaultableBoolean.True;
                            // all not allowed
                            column.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Nothing;
                            column.CellActivation = Activation.ActivateOnly;
                            column.CellAppearance.TextHAlign = HAlign.Right;
                            column.CellAppearance.TextVAlign = VAlign.Middle;
                            column.CellMultiLine = DefaultableBoolean.False;
                            column.AutoSizeMode = ColumnAutoSizeMode.VisibleRows;
                            // When hideAllColumns is true, callers bring back the columns they
                            // want through SetDefProps_Column with hidden set to false.
                            if (hideAllColumns) column.Hidden = true;

                            if (column.DataType == typeof(System.DateTime))
                            {
                                column.CellAppearance.TextHAlign = HAlign.Center;

                                column.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Equals;
                                column.FilterOperandStyle = FilterOperandStyle.DateTimePicker;
                                column.Format = dateTimeFormat;
                                column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Edit;
                                column.ValueList = vlDateDefault;

                                column.MinWidth = 115;
                                column.MaxWidth = 120;
                                column.Width = 115;
                            }
                        }
                        catch { }
                    }
                }
                catch { }
            }

            /// <summary>
            /// HAlign.Default tells the overload below to keep the current alignment.
            /// </summary>
            public static void SetDefProps_Column(UltraGridBand band, string columnKey, string columnHeaderCaption, bool editable, bool hidden)
            {
                SetDefProps_Column(band, columnKey, columnHeaderCaption, editable, hidden,
                    HAlign.Default);
            }

            /// <summary>
            /// editable true sets AllowEdit with EditAndSelectText; false leaves activation and
            /// click action as they were, for example ActivateOnly from SetDefProps_Band. hidden is
            /// always written. An alignment other than Default overrides, for example, the right
            /// alignment from SetDefProps_Band. An unknown key is swallowed.
            /// </summary>
            public static void SetDefProps_Column(UltraGridBand band, string columnKey, string columnHeaderCaption, bool editable, bool hidden, HAlign textHAlign)
            {
                try
                {
                    var col = band.Columns[columnKey];
                    col.Header.Caption = columnHeaderCaption;
                    if (editable)
                    {
                        col.CellActivation = Activation.AllowEdit;
                        col.CellClickAction = CellClickAction.EditAndSelectText;
                    }
                    col.Hidden = hidden;
                    if (textHAlign != HAlign.Default)
                    {
                        col.CellAppearance.TextHAlign = textHAlign;
                    }
                }
                catch { }
            }

            /// <summary>
            /// Sets only the cell text alignment; an unknown key or other failure is swallowed.
            /// </summary>
            public static void SetTextHAlign(UltraGridBand band, string columnKey, HAlign textHAlign)
            {
                try
                {
                    band.Columns[columnKey].CellAppearance.TextHAlign = textHAlign;
                }
                catch { }
            }

            #endregion SetDefProps_*

            #region ColumnWidths

            /// <summary>
            /// Applies saved widths to the band. A missing file, a missing key or a read error
            /// leaves all widths unchanged.
            /// </summary>
            public static void LoadColumnWidths(UltraGridBand band, string key, string file)
            {
                SetColumnWidths(band, LoadColumnWidths(key, file));
            }

            /// <summary>
            /// The file holds named entries, each a collection of column name and width pairs; the
            /// entry named key is returned. A missing file returns null without logging. A failure
            /// is logged through Util.WriteLog and also returns null. The ?. yields null when no
            /// entry matches.
            /// </summary>
            static NameValuePairCollection<int> LoadColumnWidths(string key, string file)
            {
                NameValuePairCollection<int> ret = null;
                try
                {
                    if (File.Exists(file))
                    {
                        var colNames = SerializerHelper_Json<NameValuePairCollection<NameValuePairCollection<int>>>.DeserializeFromFile(
                            file, "", new NameValuePairCollection<NameValuePairCollection<int>>());

                        ret = ((NameValuePair<string, NameValuePairCollection<int>>)colNames.Find(key))?.Value;
                    }
                }
                catch (Exception ex)
                {
                    Util.WriteLog(string.Format("ERROR (LoadColumnWidths): {0}", ex));
                }

                return ret;
            }

            /// <summary>
            /// Read-modify-write: the whole file is deserialised, any entry under key is removed,
            /// and the current widths are added under key before writing everything back. Entries
            /// for other keys are kept, and each key occurs once. A failure is logged, and nothing
            /// is written if it happens before SerializeToFile.
            /// </summary>
            public static void SaveColumnWidths(UltraGridBand band, string key, string file)
            {
                NameValuePairCollection<int> colNames = null;
                NameValuePairCollection<NameValuePairCollection<int>> nvps = null;

                try
                {
                    colNames = GetColumnWidths(band);
                    nvps = SerializerHelper_Json<NameValuePairCollection<NameValuePairCollection<int>>>.DeserializeFromFile(
                        file, "", new NameValuePairCollection<NameValuePairCollection<int>>());

                    nvps.Remove(key);
                    nvps.Add(key, colNames);

                    SerializerHelper_Json<NameValuePairCollection<NameValuePairCollection<int>>>.SerializeToFile(nvps, file, "");
                }
                catch (Exception ex)
                {
                    Util.WriteLog(string.Format("ERROR (SaveColumnWidths): {0}", ex));
                }
            }

            /// <summary>
            /// Records Key and Width for every column in the band, hidden columns included. A null
            /// or column-less band gives an empty collection, and a column whose read fails is
            /// skipped.
            /// </summary>
            static NameValuePairCollection<int> GetColumnWidths(UltraGridBand band)
            {
                var colWidths = new NameValuePairCollection<int>();

                if (band != null && band.Columns.Count > 0)
                {
                    foreach (var col in band.Columns)
                    {
                        try
                        {
                            colWidths.Add(new NameValuePair<int>(col.Key, col.Width));
                        }
                        catch { }
                    }
                }

                return colWidths;
            }

            /// <summary>
            /// Saved names with no column in the band are ignored, and columns without a saved
            /// value keep their width. For example, saved {A: 80, B: 120} on a band with columns A
            /// and C sets A to 80 and leaves C alone. Each assignment has its own try, so one
            /// failure does not stop the rest.
            /// </summary>
            static void SetColumnWidths(UltraGridBand band, System.Collections.Generic.IEnumerable<NameValuePair<int>> values)
            {
                if (band != null && band.Columns.Count > 0
                    && values != null && values.Count() > 0)
                {
                    foreach (var v in values)
                    {
                        try
                        {
                            if (band.Columns.Exists(v.Name))
                            {
                                band.Columns[v.Name].Width = v.Value;
                            }
                        }
                        catch { }
                    }
                }
            }

            #endregion ColumnWidths
        }

        #endregion UGrid

        #region UCheckEditor

        public class UCheckEditor
        {
            #region InitializeCheckBox
            /// <summary>
            /// Builds Office2013-based check box glyph settings at 18x18, with the disabled fore
            /// color for checked, unchecked and indeterminate states taken from the Office2013
            /// disabled button color. The editor gets the resulting glyph, and both OS themes and
            /// application styling are turned off on it.
            /// </summary>
            public static void InitializeCheckBox(UltraCheckEditor chkEditor)
            {
                GlyphInfoBase gi = Infragistics.Win.UIElementDrawParams.Office2013CheckBoxGlyphInfo;

                CheckBoxGlyphSettings cbgSettings = new CheckBoxGlyphSettings();
                cbgSettings.BaseColor = System.Drawing.Color.FromArgb(64, 64, 128);
                cbgSettings.CheckedAppearances.DisabledAppearance.ForeColor = Infragistics.Win.Office2013ColorTable.Colors.ButtonForeColorDisabled;
                cbgSettings.UncheckedAppearances.DisabledAppearance.ForeColor = Infragistics.Win.Office2013ColorTable.Colors.ButtonForeColorDisabled;
                cbgSettings.IndeterminateAppearances.DisabledAppearance.ForeColor = Infragistics.Win.Office2013ColorTable.Colors.ButtonForeColorDisabled;
                cbgSettings.Size = new System.Drawing.Size(18, 18);
 

                gi = cbgSettings.ToGlyphInfo();

                chkEditor.GlyphInfo = gi;
                chkEditor.UseOsThemes = DefaultableBoolean.False;
                chkEditor.UseAppStyling = false;

            }
            #endregion InitializeCheckBox
        }

        #endregion UCheckEditor

        #region UOptionSet

        public class UOptionSet
        {
            #region InitializeOptionSet
            /// <summary>
            /// Same approach as InitializeCheckBox using radio button glyph settings, which have
            /// only checked and unchecked states to set. The option set gets the glyph, and OS
            /// themes and application styling are turned off on it.
            /// </summary>
            public static void InitializeOptionSet(UltraOptionSet optSet)
            {
                GlyphInfoBase gi = Infragistics.Win.UIElementDrawParams.Office2013CheckBoxGlyphInfo;

                RadioButtonGlyphSettings rbgSettings = new RadioButtonGlyphSettings();
                rbgSettings.BaseColor = System.Drawing.Color.FromArgb(64, 64, 128);
                rbgSettings.CheckedAppearances.DisabledAppearance.ForeColor = Infragistics.Win.Office2013ColorTable.Colors.ButtonForeColorDisabled;
                rbgSettings.UncheckedAppearances.DisabledAppearance.ForeColor = Infragistics.Win.Office2013ColorTable.Colors.ButtonForeColorDisabled;
                rbgSettings.Size = new System.Drawing.Size(18, 18);


                gi = rbgSettings.ToGlyphInfo();

                optSet.GlyphInfo = gi;
                optSet.UseOsThemes = DefaultableBoolean.False;
                optSet.UseAppStyling = false;

            }
            #endregion InitializeOptionSet

        }

        #endregion UOptionSet
    }
}
