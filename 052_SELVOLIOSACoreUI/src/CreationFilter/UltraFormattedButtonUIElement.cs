/*
 * Button element that holds an image-and-formatted-text child and draws the focus rectangle around
 * that child's text or image.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;
    using Infragistics.Win.Misc;
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    public class UltraFormattedButtonUIElement : UltraButtonUIElement {
        protected ImageAndFormattedTextUIElementEx _imageAndFormattedTextElement = null;

        public UltraFormattedButtonUIElement(UltraButtonControlUIElement parent) : base(parent)
        {
                _imageAndFormattedTextElement = new ImageAndFormattedTextUIElementEx(this);
        }

        public ImageAndFormattedTextUIElementEx ImageAndFormattedTextElement { 
            get {
                // Recreates the child lazily if the field was cleared.
                if (_imageAndFormattedTextElement == null) _imageAndFormattedTextElement = new ImageAndFormattedTextUIElementEx(this);
                return _imageAndFormattedTextElement;
            }
        }
        
        

        protected override void DrawFocus(ref UIElementDrawParams drawParams) {
            Rectangle rect;
            if (this.ImageRegion != null && this.ImageRegion.Region != null) {
                // No focus rectangle is drawn unless the formatted child is among this element's
                // children.
                if (!this.ChildElements.Contains(this.ImageAndFormattedTextElement)) return;
                // Text takes precedence: non-empty text frames the text element, otherwise an
                // image frames the image element, otherwise nothing is drawn.
                if (_imageAndFormattedTextElement.Value != null && _imageAndFormattedTextElement.Value.GetText(true).Length > 0)
                    rect = ((ImageAndFormattedTextUIElement)_imageAndFormattedTextElement).TextElement.Rect;
                else if (_imageAndFormattedTextElement.Image != null)
                    rect = ((ImageAndFormattedTextUIElement)_imageAndFormattedTextElement).ImageElement.Rect;
                else
                    return;
                // Grows the chosen rectangle by 1 pixel on each side.
                rect.Inflate(1, 1);
            }
            else {
                rect = this.RectInsideButtonBorders;
                // Without an image region, the frame sits 1 pixel inside the button borders.
                rect.Inflate(-1, -1);
            }
            drawParams.DrawFocusRectangle(rect);
        }
    }
}
