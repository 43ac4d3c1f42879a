/*
 * Adjusts the layout of an Infragistics image-and-formatted-text element after the base class has
 * placed its children. It moves anything only when UseTextPlacement is set and the image is
 * centred horizontally. For Left and Right placement, the image and text are shifted so that
 * together, with a fixed 10-pixel gap, they sit centred in the available width. Above and Below
 * keep the base layout.
 */
using Infragistics.Win.FormattedLinkLabel;
using System.Drawing;
using System;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core.UI.UIElements
{
    internal class ImageAndFormattedTextUIElementEx2 : Infragistics.Win.ImageAndFormattedTextUIElementEx
    {
        public ImageAndFormattedTextUIElementEx2(Infragistics.Win.UIElement parent) : base(parent)
        {
        }

        protected override void PositionChildElements()
        {
            base.PositionChildElements();

            System.Drawing.Size padding = this.Padding;

            // Align Image and Text Elements when TextPlacement is not Default

            if (UseTextPlacement && this.ImageHAlign == Infragistics.Win.HAlign.Center)
            {
                Infragistics.Win.AppearanceData appearance = new Infragistics.Win.AppearanceData();

                System.Drawing.Rectangle rectInsideBorders = this.RectInsideBorders;
                System.Drawing.Size availBounds = rectInsideBorders.Size;
                // Measures the formatted text with a fresh, empty AppearanceData; the measured
                // width becomes the text rectangle's width in both horizontal cases.
                System.Drawing.Size textSize = this.TextElement.Value.CalcSize(Control, ref appearance, 0);

                System.Drawing.Size imageSize = System.Drawing.Size.Empty;
                int xpos = 0;

                const int space = 10;

                switch (this.TextPlacement)
                {
                    // Above and Below leave the positions chosen by the base class unchanged.
                    case Infragistics.Win.TextPlacement.Above:
                        break;
                    case Infragistics.Win.TextPlacement.Below:
                        break;
                    case Infragistics.Win.TextPlacement.Left:

                        // Width of image, gap and text together. Example: area 200 wide, image 32,
                        // text 100 gives 142, so xpos = min(100 + 71 - 32, 168) = 139 and the text
                        // starts at 139 - 100 - 10 = 29; the group spans 29 to 171.
                        imageSize = new Size(this.ImageElement.Rect.Width + space + textSize.Width, Math.Max(this.ImageElement.Rect.Height, textSize.Height));
                        xpos = Math.Min(availBounds.Width / 2 + imageSize.Width / 2 - this.ImageElement.Rect.Width, availBounds.Width - this.ImageElement.Rect.Width);

                        this.ImageElement.Rect = new Rectangle(xpos, this.ImageElement.Rect.Y, this.ImageElement.Rect.Width, this.ImageElement.Rect.Height);
                        this.TextElement.Rect = new Rectangle(xpos - textSize.Width - space, this.TextElement.Rect.Y, textSize.Width, this.TextElement.Rect.Height);
                        break;

                    case Infragistics.Win.TextPlacement.Right:

                        imageSize = new Size(this.ImageElement.Rect.Width + space + textSize.Width, Math.Max(this.ImageElement.Rect.Height, textSize.Height));
                        // Left edge of the centred group, clamped at 0; with the same numbers it
                        // is 100 - 71 = 29, and the text then starts at 29 + 32 + 10 = 71.
                        xpos = Math.Max(availBounds.Width / 2 - imageSize.Width / 2, 0);

                        this.ImageElement.Rect = new Rectangle(xpos, this.ImageElement.Rect.Y, this.ImageElement.Rect.Width, this.ImageElement.Rect.Height);
                        // Unlike the Left case, the text is also centred vertically inside the
                        // borders and sized to its measured height.
                        this.TextElement.Rect = new Rectangle(xpos + this.ImageElement.Rect.Width + space, rectInsideBorders.Top + (rectInsideBorders.Height / 2) - (textSize.Height / 2), textSize.Width, textSize.Height);
                        break;
                }
            }
        }       
    }
}
