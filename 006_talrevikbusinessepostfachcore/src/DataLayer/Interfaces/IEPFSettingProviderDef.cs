/*
 * Holds string constants: a class identifier, the "DirPath" tag name and three
 * DEF_AUTOMATISCHE_WEITERLEITUNG_TARGET codes.
 */
using System.Windows.Forms;

using talrevik.business.epostfach.core.Framework;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces {
    public class IEPFSettingProviderDef {
        public const string ClassID = "EPFSettingProvider";
        public const string DirPathTag = "DirPath";

        /// <summary>
        /// The three codes are distinct strings, so matching them is an exact text comparison, not
        /// a numeric one.
        /// </summary>
        public const string DEF_AUTOMATISCHE_WEITERLEITUNG_TARGET_ALWAYS = "-4711";
        public const string DEF_AUTOMATISCHE_WEITERLEITUNG_TARGET_NONE = "-1";
        public const string DEF_AUTOMATISCHE_WEITERLEITUNG_TARGET_AKTENSB = "-2";
    }
}
