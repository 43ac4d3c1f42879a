/*
 * Draws barcode images inside DataGridView cells. BarCodeColumn holds an encoding, a scale factor
 * and a small-size flag, and hands them to each cell its CellTemplate getter builds. A BarCodeCell
 * turns its value into a Bitmap with the DataMatrix, EAN13 or EAN8 encoder when its value is set,
 * when it joins a grid, and again on every formatting request. Formatting also raises the column's
 * minimum width and the row's minimum height to fit the image. Paint then draws the cell without
 * text and places the bitmap inside a two-pixel margin.
 */
using System.Windows.Forms;
using System.Drawing;
using galvolin.ui.barcode;
using System.ComponentModel;

namespace galvolin.ui
{
    //
    // Implementation of Cell type
    //
    internal class BarCodeCell : DataGridViewTextBoxCell
    {
        /// <summary>
        /// Cell-side encodings. The first four keep the same numeric positions as
        /// BarCodeColumn.BarCodes (None 0, EAN8 1, EAN13 2, DataMatrix 3), so the cast in the
        /// column's CellTemplate getter maps them one to one. AsColumn has no counterpart in the
        /// column enum and reaches the default branch of refreshValue, which yields no image.
        /// </summary>
        public enum BarCodes:int
        {
            None,
            EAN8,
            EAN13,
            DataMatrix,
            AsColumn
        }

        /// <summary>
        /// Starts as AsColumn, which draws nothing until a real encoding is set; cells built by the
        /// column's CellTemplate getter get the column's encoding instead.
        /// </summary>
        private BarCodes _encoding = BarCodes.AsColumn;
        private int _scale_factor = 1;
        /// <summary>
        /// Last encoded image, rebuilt by refreshValue and read by Paint; null whenever the value
        /// is null or the encoding yields no image.
        /// </summary>
        private Bitmap _bitmap;
        private bool _small_size = true;


        //
        // Standard ctr
        //
        public BarCodeCell()
        {
        }




        //
        // Copies properties from cloned celle to this cell
        //
        public override object Clone()
        {
            // The as-cast yields null if base.Clone returns another type, and then null is
            // returned. Otherwise the barcode settings are copied by hand, and the bitmap
            // assignment makes the clone refer to the same Bitmap object as this cell.
            BarCodeCell cell = base.Clone() as BarCodeCell;
            if (cell != null)
            {
                cell.BarCode = this._encoding;
                cell.ScaleFactor = this._scale_factor;
                cell.SmallSize = this._small_size;
                // duplicate also the computed bitmap
                cell._bitmap = this._bitmap;
            }
            return cell;
        }


        //
        // BarCode property
        //
        [DefaultValue(BarCodes.AsColumn)]
        public BarCodes BarCode
        {
            get { return _encoding; }
            set { _encoding = value; }
        } // end property BarCode

        //
        // ScaleFactor property
        //
        [DefaultValue(1)]
        public int ScaleFactor
        {
            get { return _scale_factor; }
            set { _scale_factor = value; }
        } // end property ScaleFactor

        //
        // SmallSize property
        //
        [DefaultValue(true)]
        public bool SmallSize
        {
            get { return _small_size; }
            set { _small_size = value; }
        } // end property SmallSize

        //
        // Set the new value for this cell and (re)paint it
        //
        protected override bool SetValue(int rowIndex, object value)
        {
            // The bitmap is rebuilt from the new value before the base stores it, so _bitmap
            // already matches the value the cell will hold.
            refreshValue(value);
            return base.SetValue(rowIndex, value);
        }

        //
        // Data source change
        //
        protected override void OnDataGridViewChanged()
        {
            base.OnDataGridViewChanged();
            // Encoding runs here only once the cell belongs to a column; otherwise the bitmap
            // keeps whatever it held before.
            if (this.OwningColumn != null)
            {
                refreshValue(this.Value);
            }
        }
        //
        // refresh bitmap
        //
        private void refreshValue(object value)
        {
            if (value != null)
            {
                // Each encoder receives the value's string form and _scale_factor. The two EAN
                // encoders also take the small-size flag, while DataMatrix gets its text through
                // the constructor.
                switch (_encoding)
                {
                    case BarCodes.DataMatrix:
                        DataMatrix dmatrix = new DataMatrix(value.ToString());
                        _bitmap = dmatrix.Encode(_scale_factor);
                        break;
                    case BarCodes.EAN13:
                        EAN13 ean13 = new EAN13();
                        ean13.SmallFormat = _small_size;
                        _bitmap = ean13.Encode(value.ToString(), _scale_factor);
                        break;
                    case BarCodes.EAN8:
                        EAN8 ean8 = new EAN8();
                        ean8.SmallFormat = _small_size;
                        _bitmap = ean8.Encode(value.ToString(), _scale_factor);
                        break;
                    // None and AsColumn both land here, leaving no image to draw.
                    default:
                        _bitmap = null;
                        break;
                }
            }
            else
            {
                _bitmap = null;
            }
        }


        //
        // return the proper type of this cell
        //
        public override System.Type FormattedValueType
        {
            get
            {
                // Any encoding other than None, AsColumn included, makes the grid expect a Bitmap
                // as the formatted value.
                if (_encoding != BarCodes.None)
                {
                    return typeof(Bitmap);
                }
                return base.FormattedValueType;
            }
        }

        //
        // Return the formatted value (encoded bitmap) to be used in cell
        // drawing
        //
        protected override object GetFormattedValue(object value,
            int rowIndex, ref DataGridViewCellStyle cellStyle,
            System.ComponentModel.TypeConverter valueTypeConverter,
            System.ComponentModel.TypeConverter formattedValueTypeConverter,
            DataGridViewDataErrorContexts context)
        {
            if (_encoding != BarCodes.None)
            {
                if (value != null)
                {
                    // The image is re-encoded on every formatting request, so a changed encoding
                    // or scale shows up on the next format even without a new value.
                    refreshValue(value);

                    // Anpassung auf Mindestbildgröße
                    if (_bitmap != null)
                    {
                        // Four pixels are added to each dimension, two per side, matching the
                        // two-pixel offset in Paint. For example, a 60 by 40 bitmap sets a minimum
                        // column width of 64 and a minimum row height of 44.
                        this.OwningColumn.MinimumWidth = _bitmap.Width + 4;
                        this.OwningRow.MinimumHeight = _bitmap.Height + 4;
                    }
                }
                else
                {
                    _bitmap = null;
                }
                // This is null for AsColumn or a null value, even though FormattedValueType
                // reports Bitmap.
                return _bitmap;
            }
            return base.GetFormattedValue(value, rowIndex, ref cellStyle, valueTypeConverter, formattedValueTypeConverter, context);
        }


        //
        // Paint the bitmap on the cell
        //
        protected override void Paint(System.Drawing.Graphics graphics,
            Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
            DataGridViewElementStates cellState, object value,
            object formattedValue, string errorText,
            DataGridViewCellStyle cellStyle,
            DataGridViewAdvancedBorderStyle advancedBorderStyle,
            DataGridViewPaintParts paintParts)
        {
            // An empty formatted value is passed so the base draws background and borders without
            // text, leaving the bitmap as the only content.
            base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState,
                value, "", errorText, cellStyle, advancedBorderStyle, paintParts);
            if (_bitmap != null)
            {
                // The image is drawn at its own size, two pixels in from the cell's top-left
                // corner; it is not scaled to the cell bounds.
                graphics.DrawImage(_bitmap, new Point(cellBounds.X + 2,
                    cellBounds.Y + 2));
            }
        }
   } // end class BarCodeCell


    //
    // implementation of grid column foe this kind of cell
    //
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.BarCodeColumn.bmp")]
    [Description("SELVOLIO NET BarCode-Spalte")]
    public class BarCodeColumn : DataGridViewColumn
    {
        //
        // barcode encodings
        //
        public enum BarCodes
        {
            /// <summary>
            /// The order must stay aligned with the first four members of BarCodeCell.BarCodes,
            /// because the CellTemplate getter converts between the two enums by numeric value.
            /// </summary>
            None,
            EAN8,
            EAN13,
            DataMatrix
        }

        /// <summary>
        /// The column defaults to EAN8, while a standalone cell defaults to AsColumn.
        /// </summary>
        private BarCodes _encoding = BarCodes.EAN8;
        private int _scale_factor = 1;
        private bool _small_size = true;


        //
        // Default ctr
        //
        public BarCodeColumn()
            : base(new BarCodeCell())
        {
            // This replaces the template given to the base constructor. The getter below never
            // returns the stored template; it always builds a new cell.
            CellTemplate = new BarCodeCell();
            this.ReadOnly = true; // it's readonly!
        } // end BarCodeColumn


        //
        // BarCode property
        //
        [DefaultValue(BarCodes.EAN8)]
        public BarCodes BarCode
        {
            get { return _encoding; }
            set { _encoding = value; }
        } // end property BarCode

        //
        // ScaleFactor property
        //
        [DefaultValue(1)]
        public int ScaleFactor
        {
            get { return _scale_factor; }
            set { _scale_factor = value; }
        } // end property ScaleFactor

        //
        // SmallSize property
        //
        [DefaultValue(true)]
        public bool SmallSize
        {
            get { return _small_size; }
            set { _small_size = value; }
        } // end property SmallSize


        //
        // Called to clone this column (when adding  a new one)
        //
        public override object Clone()
        {
            // The settings go through the public setters after base.Clone, so a cloned column
            // draws with the same encoding, scale and size flag.
            BarCodeColumn column = base.Clone() as BarCodeColumn;
            if (column != null)
            {
                column.BarCode = this._encoding;
                column.ScaleFactor = this._scale_factor;
                column.SmallSize = this._small_size;
            }
            return column;
        } // end Clone


        //
        // Override the CellTemplate to modify cell access/read-only status
        //
        public override DataGridViewCell CellTemplate
        {
            get
            {
                // A fresh cell is built on every read from the column's current settings, so
                // changed column properties reach only cells created afterwards.
                BarCodeCell cell = new BarCodeCell();
                cell.BarCode = (BarCodeCell.BarCodes)this.BarCode;
                cell.ScaleFactor = this.ScaleFactor;
                cell.SmallSize = this.SmallSize;
                return cell;
            }
            set
            {
                // Ensure that the cell used for the template is a BarCodeCell.
                if (value != null &&
                        !value.GetType().IsAssignableFrom(typeof(BarCodeCell)))
                {
                    // Thrown for a non-null template whose runtime type cannot be assigned from
                    // BarCodeCell; null goes through to the base.
                    throw new System.InvalidCastException("Must be a BarCodeCell");
                }

                base.CellTemplate = value;
            }
        }
    } //end class BarCodeColumn
}
