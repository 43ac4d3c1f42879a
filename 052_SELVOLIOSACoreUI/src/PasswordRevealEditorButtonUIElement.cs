/*
 * Passes left-button presses and releases on an editor button element to the
 * PasswordRevealEditorButton it belongs to. It then lets the base element handle the event, so the
 * button keeps its usual pressed and capture behaviour.
 */
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace SELVOLIO.SA.Core.UI
{
    public class PasswordRevealEditorButtonUIElement : EditorButtonUIElement
    {
        #region Infrastructure (constructor)
        /// <summary>
        ///   Constructor.
        /// </summary>
        /// <param name="parent">
        ///   The parent UIElement of the EditorButtonUIElement.
        /// </param>
        public PasswordRevealEditorButtonUIElement(UIElement parent) : base(parent)
        { }
        #endregion Infrastructure (constructor)

        #region Infrastructure (overrides - mouse events)
        protected override bool OnMouseDown(MouseEventArgs e,
                bool adjustableArea, ref UIElement captureMouseForElement)
        {
            // The test is bitwise, so a press that includes the left button among several buttons
            // still counts. Other buttons go straight to the base handler.
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
            {
                // The cast gives null when the element hosts some other kind of editor button, and
                // that button then simply gets no forwarding.
                PasswordRevealEditorButton peb =
                    this.Button as PasswordRevealEditorButton;
                if (peb != null) //housekeeping none the less
                { peb.InvokeMouseDown(e); }
            }
            return base.OnMouseDown(e, adjustableArea, ref captureMouseForElement);
        }
        protected override bool OnMouseUp(MouseEventArgs e)
        {
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
            {
                PasswordRevealEditorButton peb =
                    this.Button as PasswordRevealEditorButton;
                if (peb != null) //housekeeping none the less
                { peb.InvokeMouseUp(e); }
            }
            return base.OnMouseUp(e);
        }
        #endregion Infrastructure (overrides - mouse events)
    }
}
