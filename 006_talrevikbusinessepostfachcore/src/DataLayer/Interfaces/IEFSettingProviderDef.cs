/*
 * Holds two string constants: a class identifier and the "DirPath" tag name.
 */
using System.Windows.Forms;


using talrevik.business.epostfach.core.Framework;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces {
    public class IEFSettingProviderDef {
        public const string ClassID = "EFSettingProvider";
        public const string DirPathTag = "DirPath";
    }
}
