/*
 * Draw filter that paints the background of formatted-text elements with a fixed bisque fill
 * instead of the default back color.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter
{  
    using Infragistics.Win;
    using Infragistics.Win.FormattedLinkLabel;
    using System.Drawing;
    using System.Drawing.Imaging;

    public class UltraButtonDrawFilter : IUIElementDrawFilter {

        public bool DrawElement(DrawPhase drawPhase, ref UIElementDrawParams drawParams) {
            if(drawParams.Element is FormattedTextUIElement) {
                if (drawPhase == DrawPhase.BeforeDrawBackColor) {
                    drawParams.Graphics.FillRectangle(System.Drawing.Brushes.Bisque, drawParams.Element.RectInsideBorders);
                    // Returning true skips the default back-color drawing for this phase.
                    return true;
                }
            }                 
            return false;
        }

        public DrawPhase GetPhasesToFilter(ref UIElementDrawParams drawParams) {
            // Only formatted-text elements request a phase; every other element is drawn
            // untouched.
            if (drawParams.Element is FormattedTextUIElement) return DrawPhase.BeforeDrawBackColor;
            return DrawPhase.None;
        }
    }
}
