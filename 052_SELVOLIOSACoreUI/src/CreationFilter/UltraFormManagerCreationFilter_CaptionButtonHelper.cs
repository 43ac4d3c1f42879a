/*
 * Creation filter that places a list of UltraButtons in a form's caption bar, to the left of the
 * form's own caption buttons. Each time the caption area builds its children, the leftmost caption
 * button sets the top, height and right edge. The list is then laid out from its last entry
 * leftward, keeping list order left to right.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;
    using Infragistics.Win.Misc;
    using Infragistics.Win.UltraWinForm;
    using SELVOLIO.SA.Core.Infra;
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;

    public class UltraFormManagerCreationFilter_CaptionButtonHelper : IUIElementCreationFilter {
        private UltraFormManager _ultraFormManager = null;
        private List<UltraButton> _buttons = null;

        public UltraFormManagerCreationFilter_CaptionButtonHelper(UltraFormManager ultraFormManager, List<UltraButton> buttons) {
            // Both arguments are required; null throws ArgumentNullException.
            if (ultraFormManager == null) throw new ArgumentNullException("ultraFormManager");
            if (buttons == null) throw new ArgumentNullException("buttons");

            _ultraFormManager = ultraFormManager;
            _buttons = buttons;
        }

        /// <summary>
        /// Raises the handler through EventHelper with this filter as sender, only when a handler
        /// is given.
        /// </summary>
        private void FireButtonClicked(EventHandler buttonClickEventHandler) {
            if (buttonClickEventHandler != null) {
                EventHelper.FireEvent(buttonClickEventHandler, this, new EventArgs());
            }
        }

        public void AfterCreateChildElements(UIElement parent) {
            int leftRight = 0;
            
            if (parent is UltraFormCaptionAreaUIElement) {
                UltraFormCaptionAreaUIElement captionElement = parent as UltraFormCaptionAreaUIElement;
                UltraFormCaptionUIElement ulTest = parent.GetDescendant(typeof(UltraFormCaptionUIElement)) as UltraFormCaptionUIElement;
                    
                leftRight = captionElement.Rect.Left;

                // Starts at the caption's right edge; if no caption button exists, the buttons end
                // there with top and height 0.
                int buttonRightLeft = captionElement.Rect.Left + captionElement.Rect.Width;
                
                int acBtnTop = 0;
                int acBtnHeight = 0;

                foreach(UIElement childElement in captionElement.ChildElements) {
                    if (childElement is UltraFormCaptionButtonUIElement) {
                        if (childElement.Rect.Left < buttonRightLeft) {
                            buttonRightLeft = childElement.Rect.Left;
                            acBtnTop = childElement.Rect.Top;
                            acBtnHeight = childElement.Rect.Height;
                        }
                    }
                }

                // Leaves a 10-pixel gap. E.g. with the leftmost caption button at 700 and widths
                // 50 and 60, the last button goes to 630 and the first to 580.
                buttonRightLeft -= 10;
                for(int i = _buttons.Count - 1;i >= 0; i--) {
                    buttonRightLeft -= _buttons[i].Width;

                    // Each button is reparented to the caption's control and made visible on every
                    // pass.
                    _buttons[i].Parent = captionElement.Control;
                    _buttons[i].Location = new Point(buttonRightLeft, acBtnTop);
                    _buttons[i].Height = acBtnHeight;
                    _buttons[i].Visible = true;
                }
            }
        }

        public bool BeforeCreateChildElements(UIElement parent) {
            return false;
        }
    }
}
