/*
 * Abstract base for drawable report elements. It inherits all position, text and style data from
 * RepElemenetBaseData and adds a per-instance black pen and a shared background routine.
 * Subclasses implement PaintOn and may call draw_background first. That routine fills the
 * element's rectangle from the colour codes in Specials and returns the foreground colour to draw
 * with. The pen is reused across paints, so each override sets its width before drawing.
 */
namespace galvolin.ui.wdm
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using talrevik.central.global.definitions;

    internal abstract class RepElemenetBaseClass : RepElemenetBaseData
    {
        /// <summary>
        /// Kept for the lifetime of the element; each PaintOn override sets Width before drawing,
        /// so the width seen by a paint is the one it just set.
        /// </summary>
        protected Pen mPen = new Pen(Color.Black);

        #region constructors
        public RepElemenetBaseClass() : base()
        {
        }

        /// <summary>
        /// Copies every field of an existing data record, so a plain RepElemenetBaseData can become
        /// a paintable element of a concrete subclass.
        /// </summary>
        public RepElemenetBaseClass(RepElemenetBaseData elemData) :
            base(elemData)
        {
        }
        #endregion

        #region abstract
        /// <summary>
        /// Draws the element onto g using Left, Top, Width and Height; the overrides in
        /// RepElementLineHoriz, RepElementLineVert, RepElementRectangle and RepElementText do not
        /// read the screen flag.
        /// </summary>
        public abstract void PaintOn(Graphics g, bool screen);
        #endregion

        #region protected
        /// <summary>
        /// Reads Specials as fixed-width three-digit decimal channels, fills the element's bounds
        /// with the background colour and returns the foreground colour. The result is Black when
        /// Specials is empty or matches no layout. Example: "255000000000255000" has no dash and 18
        /// characters, so the foreground is (255,0,0) and the fill is (0,255,0).
        /// </summary>
        protected virtual Color draw_background(Graphics g)
        {
            Color fore_color = Color.Black;
            try
            {
                if (!string.IsNullOrEmpty(Specials))
                {
                    var specials = Specials.Split('-');
                    // The number of dash-separated parts picks the layout; four or more parts draw
                    // nothing and return Black.
                    switch (specials.Length)
                    {
                        case 1:
                            // Without a dash only the 18-character form is used: six groups, an
                            // RGB foreground followed by an RGB background.
                            if (Specials.Length == 18)
                            {
                                int r = int.Parse(Specials.Substring(0, 3));
                                int g2 = int.Parse(Specials.Substring(3, 3));
                                int b = int.Parse(Specials.Substring(6, 3));
                                fore_color = Color.FromArgb(r, g2, b);
                                r = int.Parse(Specials.Substring(9, 3));
                                g2 = int.Parse(Specials.Substring(12, 3));
                                b = int.Parse(Specials.Substring(15, 3));
                                Color back_color = Color.FromArgb(r, g2, b);
                                g.FillRectangle(new SolidBrush(back_color), this.Left, this.Top, this.Width, this.Height);
                            }
                            break;
                        case 2:
                            // A five-character second part carries one grey level at its offsets
                            // 2-4 for the background, while the first nine characters of the whole
                            // string give the RGB foreground.
                            if (specials[1].Length == 5)
                            {
                                int r = int.Parse(Specials.Substring(0, 3));
                                int g2 = int.Parse(Specials.Substring(3, 3));
                                int b = int.Parse(Specials.Substring(6, 3));
                                fore_color = Color.FromArgb(r, g2, b);
                                int c = int.Parse(specials[1].Substring(2, 3));
                                Color back_color = Color.FromArgb(c, c, c);
                                g.FillRectangle(new SolidBrush(back_color), this.Left, this.Top, this.Width, this.Height);
                            }
                            else
                            {
                                // Otherwise the roles swap: the first three characters give a grey
                                // foreground and the second part holds an RGB background at
                                // offsets 5, 8 and 11, so that part needs at least 14 characters.
                                int c = int.Parse(Specials.Substring(0, 3));
                                fore_color = Color.FromArgb(c, c, c);
                                int r = int.Parse(specials[1].Substring(5, 3));
                                int g2 = int.Parse(specials[1].Substring(8, 3));
                                int b = int.Parse(specials[1].Substring(11, 3));
                                Color back_color = Color.FromArgb(r, g2, b);
                                g.FillRectangle(new SolidBrush(back_color), this.Left, this.Top, this.Width, this.Height);
                            }
                            break;
                        case 3:
                            // Three parts give grey on grey, both taken from three-digit groups;
                            // any other length of the third part leaves Black with no fill.
                            if (specials[2].Length == 5)
                            {
                                int c = int.Parse(Specials.Substring(0, 3));
                                fore_color = Color.FromArgb(c, c, c);
                                c = int.Parse(specials[2].Substring(2, 3));
                                Color back_color = Color.FromArgb(c, c, c);
                                g.FillRectangle(new SolidBrush(back_color), this.Left, this.Top, this.Width, this.Height);
                            }
                            break;
                        default:
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                // Parse failures, substrings past the end, and channel values outside 0-255
                // (Color.FromArgb throws) all land here. The fill is skipped, but a foreground
                // already parsed before the failure is still returned.
                Logger.AppendEx("draw_background", ex);
            }

            return fore_color;
        }
        #endregion
    }
}
