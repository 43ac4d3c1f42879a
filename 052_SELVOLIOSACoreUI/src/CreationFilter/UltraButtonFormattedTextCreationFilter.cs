/*
 * Creation filter that overlays a formatted-text copy of an UltraButton's label. When the button's
 * image-and-text element is created, a sibling carrying the same image and the button text as
 * formatted text is added to its parent. Elements inside that sibling are then centered
 * vertically.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter { 
    using Infragistics.Win;
    using Infragistics.Win.FormattedLinkLabel;
    using System;
    using System.Drawing;

    public class UltraButtonFormattedTextCreationFilter : IUIElementCreationFilter {

        public void AfterCreateChildElements(UIElement parent) {
            string strHtml = "<p style=\"text-align:Center;\">Export To Excel&edsp; " + System.DateTime.Now.ToString() + "</p>";
            if (parent is ImageAndTextUIElementEx) {
                ImageAndTextUIElementEx imgTxtElement = parent as ImageAndTextUIElementEx;

                ImageAndFormattedTextUIElementEx imgFormTxtElement = new ImageAndFormattedTextUIElementEx(parent.Parent);
                // The cast throws if the element's control is not an UltraButton.
                Infragistics.Win.Misc.UltraButton btn = (Infragistics.Win.Misc.UltraButton) parent.Control;
                
                imgFormTxtElement.Image = imgTxtElement.Image;
                imgFormTxtElement.Value = new ParsedFormattedTextValue(btn.Text);
                // Grows the source rectangle by 2 pixels on each side, e.g. (10,5,80,20) becomes
                // (8,3,84,24).
                imgFormTxtElement.Rect = new Rectangle(new Point(parent.Rect.X - 2, parent.Rect.Y - 2), new System.Drawing.Size(parent.Rect.Width + 4, parent.Rect.Height + 4));
                parent.Parent.ChildElements.Add(imgFormTxtElement);
            }
            
            if (parent.GetAncestor(typeof(ImageAndFormattedTextUIElementEx)) != null) {
                // Keeps X and size; e.g. a 16-high element in a parent at Y 0 with height 24 moves
                // to Y 4.
                parent.Rect = new Rectangle(new Point(parent.Rect.X, parent.Parent.Rect.Y + (parent.Parent.Rect.Height - parent.Rect.Height) / 2), (parent.Rect.Size));
            }
        }

        bool IUIElementCreationFilter.BeforeCreateChildElements(UIElement parent) {
            return false;
        }
    }
}
