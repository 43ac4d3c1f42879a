/*
 * Shows and picks colours in a DataGridView column. Each ColorCell keeps its own Color, paints it
 * as the cell's background, and opens a modal ColorDialog when editing starts. Values arrive
 * either as Color objects or as strings that SetValue cuts into three three-digit components.
 * ColorColumn only checks that its template is a ColorCell.
 */
using System.Drawing ;
using System.Windows.Forms ;
using System.Reflection ;
using System.ComponentModel;
using System;

namespace galvolin.ui
{
    internal class ColorCell : DataGridViewTextBoxCell
    {
        /// <summary>
        /// SetValue writes this field and GetValue reads it, so the grid's own value storage is not
        /// used.
        /// </summary>
        private Color value;
        public ColorCell()
        {
        }
        

        public override void InitializeEditingControl( int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            base.InitializeEditingControl(rowIndex, null, dataGridViewCellStyle);

            // The dialog is preset to the current colour, or to Transparent when the formatted
            // value is not a Color. OK stores the picked colour through SetValue, and
            // DetachEditingControl ends the edit on either result.
            ColorDialog dlg = new ColorDialog();
            dlg.FullOpen = true;
            dlg.SolidColorOnly = true;

            if (initialFormattedValue.GetType() == typeof(Color))
            {
                dlg.Color = (Color)initialFormattedValue;
            }
            else
            {
                dlg.Color = Color.Transparent;
            }
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                SetValue(rowIndex, dlg.Color);
            }
            DetachEditingControl();
        }
        protected override object GetFormattedValue(object value, int rowIndex, ref DataGridViewCellStyle cellStyle, TypeConverter valueTypeConverter, TypeConverter formattedValueTypeConverter, DataGridViewDataErrorContexts context)
        {
            return (Color)value;
        }

        public override Type ValueType
        {
            get
            {
                return typeof(Color);
            }
        }
        public override Type FormattedValueType
        {
            get
            {
                return typeof(Color);
            }
        }




        protected override bool SetValue(int rowIndex, object newValue)
        {
            if (newValue != null)
            {
                if (newValue.GetType() == typeof(Color))
                {
                    value = (Color)newValue;
                    this.Style.BackColor = value;
                }
                else if (!String.IsNullOrEmpty(newValue.ToString()))
                {
                    // A string is read as three-digit groups at offsets 0, 3 and 6, passed to
                    // FromArgb in reverse. The first group becomes the blue component and the
                    // third the red, so "255000000" gives (0, 0, 255). A shorter string or
                    // non-digits make Substring or int.Parse throw.
                    int r = int.Parse(newValue.ToString().Substring(0, 3));
                    int g = int.Parse(newValue.ToString().Substring(3, 3));
                    int b = int.Parse(newValue.ToString().Substring(6, 3));
                    value = Color.FromArgb(b, g, r);
                    this.Style.BackColor = value;
                }
                else
                {
                    // An empty string, like null, sets the colour to Transparent and gives the
                    // cell the window background again.
                    value = Color.Transparent;
                    this.Style.BackColor = SystemColors.Window;
                }
            }
            else
            {
                value = Color.Transparent;
                this.Style.BackColor = SystemColors.Window;
            }
            // Reports success for every input that does not throw.
            return true;
        }

        protected override object GetValue(int rowIndex)
        {
            return value;
        }

        public override object DefaultNewRowValue
        {
            get { return null; }
        }
    }



    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.CalendarColumn.bmp")]
    [Description("SELVOLIO NET Kalender-Spalte")]
    internal class ColorColumn : DataGridViewColumn
    {
        public ColorColumn()
            : base(new ColorCell())
        { }

        public override DataGridViewCell CellTemplate
        {
            get
            {
                return base.CellTemplate;
            }
            set
            {
                // Ensure that the cell used for the template is a ColorCell.
                if (value != null &&
                        !value.GetType().IsAssignableFrom(typeof(ColorCell)))
                {
                    // Rejects a non-null template whose runtime type cannot be assigned from
                    // ColorCell.
                    throw new InvalidCastException("Must be a ColorCell");
                }
                base.CellTemplate = value;
            }
        }
    }
}
