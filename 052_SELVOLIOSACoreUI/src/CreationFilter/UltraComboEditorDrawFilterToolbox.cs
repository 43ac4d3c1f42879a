/*
 * Draw filter for the display text of editors. While the control has focus, the background is
 * filled with a fixed light blue and the text is drawn in the system window-text color; when
 * unfocused, default drawing applies.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;
    using SELVOLIO.SA.Core.UI.Properties;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.Windows.Forms;

    internal class UltraComboEditorDrawFilterToolbox : IUIElementDrawFilter {
        #region IUIElementDrawFilter Members

        public bool DrawElement(Infragistics.Win.DrawPhase drawPhase, ref Infragistics.Win.UIElementDrawParams drawParams) {
            if (drawParams.Element is EditorWithTextDisplayTextUIElement) {
                if (drawPhase == Infragistics.Win.DrawPhase.BeforeDrawBackColor) {
                    if (drawParams.ControlElement.Control.Focused) {
                        using (SolidBrush brush = new SolidBrush(Color.FromArgb(234, 242, 251))) {
                            drawParams.Graphics.FillRectangle(brush, drawParams.Element.RectInsideBorders);
                        }
                    } else {
                        // When unfocused, false lets the default back color draw.
                        return false;
                    }
                    // True suppresses the default back color after the custom fill.
                    return true;
                } else if (drawPhase == Infragistics.Win.DrawPhase.BeforeDrawText) {
                    if (drawParams.ControlElement.Control.Focused) {
                        drawParams.AppearanceData.ForeColor = SystemColors.WindowText;
                    }
                    // Returns false so the text is still drawn by default, now with the changed
                    // fore color.
                    return false;
                }
            }
            return false;
        }

        public DrawPhase GetPhasesToFilter(ref UIElementDrawParams drawParams) {
            // Both phases are requested together as flags.
            if (drawParams.Element is EditorWithTextDisplayTextUIElement) return DrawPhase.BeforeDrawBackColor | DrawPhase.BeforeDrawText;
            return DrawPhase.None;
        }

        #endregion IUIElementDrawFilter Members
    }
}
