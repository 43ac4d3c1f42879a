/*
 * Creation filter that gives editor buttons a tooltip looked up by button key in a supplied map
 * and shown through the supplied tooltip manager. After each editor button element builds its
 * children, the key is resolved. When text is found, a ToolTipProvidedUIElement is set as the
 * button's tooltip item.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;
    using Infragistics.Win.UltraWinEditors;
    using Infragistics.Win.UltraWinToolTip;
    using SELVOLIO.SA.Core.Infra;
    using SELVOLIO.SA.Core.UI.UIElements;
    using System.Collections.Generic;

    public class ToolTipProvidedEditorButtonCreationFilter : IUIElementCreationFilter {
        private UltraToolTipManager _toolTipManager = null;
        private Dictionary<string, string> _keyToolTipValues = null;

        /// <summary>
        /// Leaves the manager and map null, so every lookup yields empty text and no tooltip is
        /// attached.
        /// </summary>
        public ToolTipProvidedEditorButtonCreationFilter() {
        }

        public ToolTipProvidedEditorButtonCreationFilter(UltraToolTipManager toolTipManager, Dictionary<string, string> keyToolTipValues) {
            _toolTipManager = toolTipManager;
            _keyToolTipValues = keyToolTipValues;
        }

        void IUIElementCreationFilter.AfterCreateChildElements(UIElement parent) {
            EditorButtonUIElement editorButtonUIElement = parent as EditorButtonUIElement;
            string toolTip = "";
            if (editorButtonUIElement != null && editorButtonUIElement.Button != null) {
                toolTip = this.FindToolTipText(editorButtonUIElement.Button.Key);
                if (!string.IsNullOrEmpty(toolTip)) {
                    editorButtonUIElement.ToolTipItem = new ToolTipProvidedUIElement(editorButtonUIElement, _toolTipManager, toolTip);
                }
            }
        }

        bool IUIElementCreationFilter.BeforeCreateChildElements(UIElement parent) {
            return false;
        }

        private string FindToolTipText(string key) {
            string str = "";
            // An empty key, a null map or a missing key all give the empty string rather than
            // throwing.
            if (!string.IsNullOrEmpty(key) && _keyToolTipValues != null && _keyToolTipValues.ContainsKey(key)) {
                str = _keyToolTipValues[key];
            }

            return str;
        }
    }
}
