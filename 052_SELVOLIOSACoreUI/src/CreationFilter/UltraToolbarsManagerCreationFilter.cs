/*
 * Creation filter that changes nothing: it adds no child elements after creation, and returning
 * false keeps default child creation.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
    using Infragistics.Win;
    using System.Windows.Forms;

    public class UltraToolbarsManagerCreationFilter : IUIElementCreationFilter {
        void IUIElementCreationFilter.AfterCreateChildElements(UIElement element) {
        }

        bool IUIElementCreationFilter.BeforeCreateChildElements(UIElement parent) {
            return false;
        }
    }
}
