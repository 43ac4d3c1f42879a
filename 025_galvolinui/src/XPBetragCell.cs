/*
 * Provides a grid cell and column for numeric amounts. Values are stored as Double and new rows
 * start at 0. Editing goes through XPBetragEditingControl, which receives the current value as
 * text when the edit begins. XPBetragColumn only installs this cell as its template.
 */
using System;
using System.Windows.Forms;

namespace galvolin.ui
{
    public class XPBetragCell : DataGridViewTextBoxCell
    {
        public XPBetragCell() : base()
        {

        }

        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);

            // Set the value of the editing control to the current cell value.
            XPBetragEditingControl ctl = DataGridView.EditingControl as XPBetragEditingControl;
            // Overwrites whatever text the base initialisation left with the value's ToString
            // output.
            ctl.Text = Value.ToString();
        }

        public override Type EditType
        {
            get
            {
                return typeof(XPBetragEditingControl);
            }
        }

        public override Type ValueType
        {
            get
            {
                return typeof(Double);
            }
        }

        public override object DefaultNewRowValue
        {
            get
            {
                return (Double)(0);
            }
        }

        public override Type FormattedValueType
        {
            get
            {
                return (typeof(string));
            }
        }
    }

    public class XPBetragColumn : System.Windows.Forms.DataGridViewColumn
    {
        public XPBetragColumn()
        {
            this.CellTemplate = new XPBetragCell();
        }
    }

}
