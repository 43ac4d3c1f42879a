/*
 * A compact formatting toolbar that mirrors and edits the selection of an attached XPRtf control.
 * Assigning rtfControl subscribes to the control's SelectionChanged event, and each change copies
 * the selection's font into _lastSelectionFont, fills the font name and size boxes, and highlights
 * the style and alignment buttons. Clicks and box changes build a new Font from _lastSelectionFont
 * and pass it to setFont, which writes it to the selection and reads it back. The on/off state of
 * the bold, italic and underline toggles is held only in each button's BackColor, so getBackColor
 * and setStyle must agree on the colors.
 */
using System;
using System.Windows.Forms;
using System.Drawing;


namespace galvolin.ui
{
    public partial class XPRtfContextControl : UserControl
    {
        private XPRtf _xpRtf;
        /// <summary>
        /// Font of the current selection, kept as the base every new font is built from; it keeps
        /// its old value while the selection reports no single font.
        /// </summary>
        private Font _lastSelectionFont;
        /// <summary>
        /// Highlight for active toggle and alignment buttons; inactive ones are White.
        /// </summary>
        private Color _selectedBack = Color.LightSkyBlue;
        /// <summary>
        /// Highlight color applied by the background color button, starting as Yellow until a
        /// selection shows another non-default color.
        /// </summary>
        private Color _backColor = Color.Yellow;
        private Color _color = Color.Red;
        /// <summary>
        /// One pen shared by the three alignment icons instead of one per paint.
        /// </summary>
        private Pen _linePen;

        public XPRtfContextControl()
        {
            _linePen = new Pen(Color.Gray, 1f);
            this.InitializeComponent();            
        }
      
        public XPRtf rtfControl
        {
            get { return _xpRtf; }
            // Unhooks the previous control so its selection changes stop updating this toolbar,
            // then hooks the new one.
            set
            {
                if (_xpRtf != null)
                {
                    _xpRtf.SelectionChanged -= xpRtf_SelectionChanged;
                }
                _xpRtf = value;
                _xpRtf.SelectionChanged += new EventHandler(xpRtf_SelectionChanged);
            }
        }

        private void xpRtf_SelectionChanged(object sender, EventArgs e)
        {
            // A null selection font means there is no single font to show, so the boxes are
            // cleared and the style toggles are disabled until a selection with one font arrives.
            if (_xpRtf.SelectionFont != null)
            {
                _lastSelectionFont = _xpRtf.SelectionFont;
                cboFontName.Text = _lastSelectionFont.Name;
                cboFontSize.Text = _lastSelectionFont.SizeInPoints.ToString();
                btnBold.BackColor = getBackColor((_lastSelectionFont.Style & FontStyle.Bold) == FontStyle.Bold);
                btnItalic.BackColor = getBackColor((_lastSelectionFont.Style & FontStyle.Italic) == FontStyle.Italic);
                btnUnderline.BackColor = getBackColor((_lastSelectionFont.Style & FontStyle.Underline) == FontStyle.Underline);

                btnBold.Enabled = true;
                btnItalic.Enabled = true;
                btnUnderline.Enabled = true;
            }
            else
            {
                cboFontName.Text = "";
                cboFontSize.Text = "";
                btnBold.BackColor = getBackColor(false);
                btnItalic.BackColor = getBackColor(false);
                btnUnderline.BackColor = getBackColor(false);

                btnBold.Enabled = false;
                btnItalic.Enabled = false;
                btnUnderline.Enabled = false;
            }

            // Only non-default colors are remembered: moving onto plain text on a Window
            // background leaves _backColor unchanged, so the button keeps offering the last
            // highlight seen.
            if (_xpRtf.SelectionBackColor != SystemColors.Window)
            {
                _backColor = _xpRtf.SelectionBackColor;
            }

            if (_xpRtf.SelectionColor != Color.Black)
            {
                _color = _xpRtf.SelectionColor;
            }

            updateAlignmentButtons();
        }

        /// <summary>
        /// Maps a flag to the highlight color or White; setStyle treats White as "off".
        /// </summary>
        private Color getBackColor(bool value)
        {
            if (value)
            {
                return _selectedBack;
            }

            return Color.White;
        }

        private void btnBold_Click(object sender, EventArgs e)
        {
            setStyle(btnBold, FontStyle.Bold);
        }

        private void btnItalic_Click(object sender, EventArgs e)
        {
            setStyle(btnItalic, FontStyle.Italic);
        }

        private void btnUnderline_Click(object sender, EventArgs e)
        {
            setStyle(btnUnderline, FontStyle.Underline);
        }

        /// <summary>
        /// The button's color decides the direction: White adds the flag, anything else removes it.
        /// For example, with Bold|Italic and a highlighted italic button, Bold|Italic &amp; ~Italic
        /// leaves Bold.
        /// </summary>
        private void setStyle(Control control, FontStyle fontStyle)
        {
            if (_xpRtf != null)
            {
                FontStyle newStyle;

                bool adding = (control.BackColor == Color.White);

                if (adding)
                {
                    newStyle = _lastSelectionFont.Style | fontStyle;
                }
                else
                {
                    newStyle = _lastSelectionFont.Style &~fontStyle;
                }

                setFont(new Font(_lastSelectionFont, newStyle));


                // Recolors from the intended state rather than rereading the selection.
                control.BackColor = getBackColor(adding);
            }
        }



        private void cboFontName_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Keeps the last font's size and style and changes only the family.
            setFont(new Font(cboFontName.Text, _lastSelectionFont.SizeInPoints, _lastSelectionFont.Style));
        }

        private void cboFontSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            float value;
            // Text that is not a number is ignored; list entries are point sizes, matching the
            // points unit this Font constructor uses.
            if (float.TryParse(cboFontSize.Text, out value))
            {
                setFont(new Font(_lastSelectionFont.Name, value, _lastSelectionFont.Style));
            }
        }

        private void setFont(Font newFont)
        {
            if (_xpRtf != null && newFont != null)
            {
                _xpRtf.SelectionFont = newFont;

                // Reading the font back stores what the control actually applied; if it reports
                // null, the previous base font stays.
                if (_xpRtf.SelectionFont != null)
                {
                    _lastSelectionFont = _xpRtf.SelectionFont;
                }
            }
        }

        private void btnColorBack_Paint(object sender, PaintEventArgs e)
        {
            Pen p = new Pen(_backColor, 3f);
            // Draws a 3-pixel stripe at y=20 under the label, from x=4 to 23 on a 27-pixel button,
            // showing the color a click applies.
            e.Graphics.DrawLine(p, 4, 20, btnColorBack.Width - 4, 20);
        }

        private void btnColorText_Paint(object sender, PaintEventArgs e)
        {
            Pen p = new Pen(_color, 3f);
            e.Graphics.DrawLine(p, 4, 20, btnColorText.Width - 4, 20);
        }

        private void btnColorBack_Click(object sender, EventArgs e)
        {
            // Applies the remembered color directly; no color is chosen here.
            _xpRtf.SelectionBackColor = _backColor;
        }

        private void btnColorText_Click(object sender, EventArgs e)
        {
            _xpRtf.SelectionColor = _color;
        }

        private void btnAlignLeft_Paint(object sender, PaintEventArgs e)
        {
            // Four gray lines at y=6, 10, 14 and 18 form the icon; widths come from btnColorText,
            // which is 27 pixels wide like the alignment buttons, so lines end at x=17 or x=12.
            e.Graphics.DrawLine(_linePen, 5, 6, btnColorText.Width - 10, 6);
            e.Graphics.DrawLine(_linePen, 5, 10, btnColorText.Width - 15, 10);
            e.Graphics.DrawLine(_linePen, 5, 14, btnColorText.Width - 10, 14);
            e.Graphics.DrawLine(_linePen, 5, 18, btnColorText.Width - 15, 18);
        }

        private void btnAlignCenter_Paint(object sender, PaintEventArgs e)
        {
            e.Graphics.DrawLine(_linePen, 5, 6, btnColorText.Width - 5, 6);
            e.Graphics.DrawLine(_linePen, 10, 10, btnColorText.Width - 10, 10);
            e.Graphics.DrawLine(_linePen, 5, 14, btnColorText.Width - 5, 14);
            e.Graphics.DrawLine(_linePen, 10, 18, btnColorText.Width - 10, 18);
        }

        private void btnAlignRight_Paint(object sender, PaintEventArgs e)
        {
            e.Graphics.DrawLine(_linePen, 10, 6, btnColorText.Width - 5, 6);
            e.Graphics.DrawLine(_linePen, 15, 10, btnColorText.Width - 5, 10);
            e.Graphics.DrawLine(_linePen, 10, 14, btnColorText.Width - 5, 14);
            e.Graphics.DrawLine(_linePen, 15, 18, btnColorText.Width - 5, 18);
        }

        private void btnAlignLeft_Click(object sender, EventArgs e)
        {
            if (_xpRtf != null)
            {
                _xpRtf.SelectionAlignment = HorizontalAlignment.Left;
            }
            // Rereads the alignment from the control so the highlight shows what it reports.
            updateAlignmentButtons();
        }

        private void btnAlignCenter_Click(object sender, EventArgs e)
        {
            if (_xpRtf != null)
            {
                _xpRtf.SelectionAlignment = HorizontalAlignment.Center;
            }

            updateAlignmentButtons();
        }

        private void btnAlignRight_Click(object sender, EventArgs e)
        {
            if (_xpRtf != null)
            {
                _xpRtf.SelectionAlignment = HorizontalAlignment.Right;
            }

            updateAlignmentButtons();
        }

        /// <summary>
        /// Exactly one button is highlighted when the alignment matches one of the three values.
        /// </summary>
        private void updateAlignmentButtons()
        {
            if (_xpRtf != null)
            {
                btnAlignLeft.BackColor = getBackColor(_xpRtf.SelectionAlignment == HorizontalAlignment.Left);
                btnAlignCenter.BackColor = getBackColor(_xpRtf.SelectionAlignment == HorizontalAlignment.Center);
                btnAlignRight.BackColor = getBackColor(_xpRtf.SelectionAlignment == HorizontalAlignment.Right);
            }
        }

        protected override void Dispose(bool disposing)
        {
            // components holds designer-created parts; the child controls are released through the
            // base class.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
