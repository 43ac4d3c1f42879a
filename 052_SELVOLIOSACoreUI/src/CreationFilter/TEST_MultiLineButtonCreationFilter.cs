/*
 * Creation filter that runs after an UltraButton element builds its children. It stretches the
 * image-and-text element over the inside of the borders and adds two fixed text lines on top of
 * it.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter
{ 
    using Infragistics.Win;
    using System.Drawing;

    public class TEST_MultiLineButtonCreationFilter : IUIElementCreationFilter {
        void IUIElementCreationFilter.AfterCreateChildElements(UIElement parent) {
            if (parent is Infragistics.Win.Misc.UltraButtonUIElement) {
                Infragistics.Win.Misc.UltraButtonUIElement btnElement = parent as Infragistics.Win.Misc.UltraButtonUIElement;
                ImageAndTextUIElement imgtxtElement = parent.GetDescendant(typeof(Infragistics.Win.ImageAndTextUIElement)) as ImageAndTextUIElement;
                
                // Buttons without an image-and-text descendant are left untouched.
                if (imgtxtElement != null) {
                    imgtxtElement.Rect = btnElement.RectInsideBorders;

                    TextUIElement textUIElement1 = new TextUIElement(btnElement, "Erste Zeile");
                    TextUIElement textUIElement2 = new TextUIElement(btnElement, "Zweite Zeile");
                    
                    Rectangle rect = btnElement.RectInsideBorders;
                    // The rows are stacked 20 pixels tall whatever the button height: with a top
                    // of 0, the first spans 10 to 30 and the second 30 to 50.
                    textUIElement1.Rect = new Rectangle(rect.X, rect.Y + 10, rect.Width, 20);
                    textUIElement2.Rect = new Rectangle(rect.X, rect.Y + 30, rect.Width, 20);

                    btnElement.ChildElements.Add(textUIElement1);
                    btnElement.ChildElements.Add(textUIElement2);
                }
            }
        }

        bool IUIElementCreationFilter.BeforeCreateChildElements(UIElement parent) {
            return false;
        }
    }
}
