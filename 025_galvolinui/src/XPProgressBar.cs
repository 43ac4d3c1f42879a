/*
 * A self-painted horizontal progress bar whose filled part is proportional to Value within Minimum
 * and Maximum, optionally with text centred over it. Painting uses the visual-style
 * ProgressBarRenderer and falls back to plain fills if that throws. The range properties clamp
 * each other, and setting Minimum or Maximum reapplies Value, so after any setter Value lies
 * inside the current range.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{
    [DesignerCategory("galvolin.ui")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPProgressBarCtl.bmp")]
    [Description("SELVOLIO NET ProgressBar")]
    public class XPProgressBar : Control
    {
        #region private fields

        private bool m_bShowValue;

        private bool m_bPercent;

        private string m_sPreText;

        private string m_sPostText;

        private int m_iMaximum;

        private int m_iMinimum;

        private int m_iValue;

        #endregion

        public XPProgressBar()
        {
            initCtrl();
        }


        private void initCtrl()
        {
            this.SuspendLayout();
            // The control draws everything itself in OnPaint, with no separate background erase;
            // double buffering is turned on below.
            this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);

            // Defaults: range 0 to 100, value 0, no text. PreText and PostText stay null, which
            // string concatenation treats as empty.
            m_bShowValue = false;
            m_bPercent = false;
            m_iValue = 0;
            m_iMinimum = 0;
            m_iMaximum = 100;
            this.DoubleBuffered = true;

            this.ResumeLayout(false);            
        }

        protected override void OnPaint(PaintEventArgs eventargs)
        {
            Rectangle rect = this.ClientRectangle;
            Rectangle rect2 = rect;
            // With a zero maximum or an empty range the formula divides by the client width
            // instead, which leaves the fill Value pixels wide.
            if (m_iMaximum == 0 || m_iMinimum == m_iMaximum)
            {
                rect2.Width = (rect.Width * m_iValue) / rect.Width;
            }
            else
            {
                // A bar 200 pixels wide with range 0 to 100 and Value 25 gets 200 × 25 / 100 = 50
                // pixels.
                rect2.Width = (rect.Width * (m_iValue - m_iMinimum)) / (m_iMaximum - m_iMinimum);
            }
            try
            {
                // ProgressBarRenderer throws when visual styles are unavailable; the catch then
                // draws the frame and fill with plain control and highlight brushes.
                ProgressBarRenderer.DrawHorizontalBar(eventargs.Graphics, rect);
                ProgressBarRenderer.DrawHorizontalChunks(eventargs.Graphics, rect2);
            }
            catch
            {
                eventargs.Graphics.FillRectangle(UIBrushes.Control, rect);
                eventargs.Graphics.FillRectangle(UIBrushes.Highlight, rect2);
            }
            if (m_bShowValue)
            {
                Font TextFont;
                if (this != null)
                {
                    TextFont = Font;
                }
                else
                {
                    TextFont = new Font("Arial", 8);
                }
                string sValue;
                if (m_bPercent)
                {
                    // Percent text is relative to the range and truncated by integer division:
                    // range 0 to 200 with Value 50 shows 50 × 100 / 200 = 25%.
                    sValue = ((m_iValue - m_iMinimum) * 100 / (m_iMaximum - m_iMinimum)).ToString() + "%";
                }
                else
                {
                    // Otherwise the raw Value is framed by PreText and PostText, so "Page " and "
                    // of 10" with Value 3 show "Page 3 of 10".
                    sValue = m_sPreText + m_iValue.ToString() + m_sPostText;
                }
                SizeF sz = eventargs.Graphics.MeasureString(sValue, TextFont);
                // Centres the text by moving the rectangle's origin; its size stays that of the
                // client area.
                rect.X = (int)(rect.Width - sz.Width) / 2;
                rect.Y = (int)((rect.Height - sz.Height) / 2);

                eventargs.Graphics.DrawString(sValue, TextFont, SystemBrushes.FromSystemColor(ForeColor), rect);
            }
        }


        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, den Wert.")]
        [DefaultValue(0)]
        public int Value
        {
            get
            {
                return m_iValue;
            }
            set
            {
                // Values outside the range are clamped, and the bar repaints on every set, even
                // without a change.
                if (value < m_iMinimum)
                {
                    m_iValue = m_iMinimum;
                }
                else if (value > m_iMaximum)
                {
                    m_iValue = m_iMaximum;
                }
                else
                {
                    m_iValue = value;
                }
                Refresh();
            }
        }

        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, den maximalen Wert.")]
        [DefaultValue(100)]
        public int Maximum
        {
            get
            {
                return m_iMaximum;
            }
            set
            {
                // A maximum below Minimum is raised to Minimum. Reassigning Value then pulls it
                // into range, so Value 80 becomes 50 when Maximum is set to 50.
                if (value < m_iMinimum)
                {
                    m_iMaximum = m_iMinimum;
                }
                else
                {
                    m_iMaximum = value;
                }
                Value = m_iValue;
            }
        }

        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, den minimalen Wert.")]
        [DefaultValue(0)]
        public int Minimum
        {
            get
            {
                return m_iMinimum;
            }
            set
            {
                // A minimum above Maximum is lowered to Maximum. Value is then clamped again, so
                // Value 10 becomes 20 when Minimum is set to 20.
                if (value > m_iMaximum)
                {
                    m_iMinimum = m_iMaximum;
                }
                else
                {
                    m_iMinimum = value;
                }
                
                Value = m_iValue;
            }
        }

        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, ob der Wert mit Vor- und Nachtext angezeigt wird.")]
        [DefaultValue(false)]
        public bool ShowValue
        {
            get
            {
                return m_bShowValue;
            }
            set
            {
                // Repaints only on an actual change.
                if (m_bShowValue != value)
                {
                    m_bShowValue = value;
                    Refresh();
                }
            }
        }

        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, ob Wert im Text als Prozentangabe dargestellt wird.")]
        [DefaultValue(false)]
        public bool ShowPercent
        {
            get
            {
                return m_bPercent;
            }
            set
            {
                // Has an effect only while ShowValue is on.
                if (m_bPercent != value)
                {
                    m_bPercent = value;
                    Refresh();
                }
            }
        }

        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, welcher Text vor dem Wert angezeigt wird.")]
        [DefaultValue(false)]
        public string PreText
        {
            get
            {
                return m_sPreText;
            }
            set
            {
                // Shown only while ShowValue is on and ShowPercent is off.
                if (m_sPreText != value)
                {
                    m_sPreText = value;
                    Refresh();
                }
            }
        }

        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, welcher Text hinter dem Wert angezeigt wird.")]
        [DefaultValue(false)]
        public string PostText
        {
            get
            {
                return m_sPostText;
            }
            set
            {
                if (m_sPostText != value)
                {
                    m_sPostText = value;
                    Refresh();
                }
            }
        }
    }
}
