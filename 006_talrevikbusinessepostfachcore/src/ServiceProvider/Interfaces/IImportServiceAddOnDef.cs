// RALib
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.DataLayer.Interfaces;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
	/// <summary>
	/// Holds only the class ID string "ImportServiceAddOn" for import service add-ons.
	/// </summary>
	public class IImportServiceAddOnDef {
		public const string ClassID = "ImportServiceAddOn";
	} // IImportServiceAddOnDef
}
