/*
 * Creation filter that changes nothing: it adds no child elements and never suppresses default
 * child creation.
 */
namespace SELVOLIO.SA.Core.UI.CreationFilter {
	using Infragistics.Win;
	using Infragistics.Win.Misc;
	
    public class HidePinButtonCreationFilter : IUIElementCreationFilter  {		
		public void AfterCreateChildElements(UIElement parent) {
		}

		public bool BeforeCreateChildElements(UIElement parent) {
			return false;
		}
	}
}
