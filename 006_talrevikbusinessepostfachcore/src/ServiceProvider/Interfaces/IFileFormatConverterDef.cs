// RALib
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ApplicationLayer.Interfaces;
using talrevik.business.epostfach.core.DataLayer.Interfaces;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
	/// <summary>
	/// Holds only the class ID string "FileFormatConverter" under which the file format converter
	/// service is requested.
	/// </summary>
	public class IFileFormatConverterDef {

    public const string ClassID = "FileFormatConverter";

	} // IFileFormatConverterDef
}
