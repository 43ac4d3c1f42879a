/*
 * Creation filter for combo value-list elements that never suppresses default child creation and,
 * after children are built, writes each parent element's text to the debug output.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;
    using System;
    using System.Diagnostics;

    internal class ComboCreationFilter : IUIElementCreationFilter {
        public virtual bool BeforeCreateChildElements(UIElement parent) {
            ValueListItemCheckBoxUIElement c = parent as ValueListItemCheckBoxUIElement;
            if (c != null) {
            }
            // Returning false lets the control build the element's default children.
            return false;
        }

        public virtual void AfterCreateChildElements(UIElement parent) {
            Debug.WriteLine(parent.ToString());
            ValueListItemCheckBoxUIElement c = parent as ValueListItemCheckBoxUIElement;
            if (c != null) {
                Object control = (Object)c.Control;
            }
        }
    }
}
