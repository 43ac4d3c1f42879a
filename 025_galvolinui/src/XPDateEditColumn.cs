/*
 * Supplies a DataGridView column whose template is an XPDateEditCell passed to the base
 * constructor. The CellTemplate setter accepts null or a template whose runtime type can be
 * assigned from XPDateEditCell, and throws InvalidCastException otherwise.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using System.ComponentModel;

namespace galvolin.ui
{
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.CalendarColumn.bmp")]
    [Description("SELVOLIO NET Kalender-Spalte")]
    public class XPDateEditColumn : DataGridViewColumn
    {
        public XPDateEditColumn()
            : base(new XPDateEditCell())
        { }

        public override DataGridViewCell CellTemplate
        {
            get
            {
                return base.CellTemplate;
            }
            set
            {
                // Ensure that the cell used for the template is a CalendarCell.
                if (value != null &&
                        !value.GetType().IsAssignableFrom(typeof(XPDateEditCell)))
                {
                    throw new InvalidCastException("Must be a CalendarCell");
                }
                base.CellTemplate = value;
            }
        }
    }
}
