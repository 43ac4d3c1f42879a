/*
 * Thin instance wrapper that passes an e-message file and an optional target directory to
 * EMessageWrapper.extractToEPFConvention and returns its success flag.
 */
#region Using-Direktiven

using galvolin.common.@out;
#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
    public class CEMessageHelper
{

#region Methoden

        public
        bool extractToEPFConvention( string sEMessageFile, string sTargetDir = "" )
        {
            return EMessageWrapper.extractToEPFConvention(
                sEMessageFile, sTargetDir );
        }
#endregion //  Methoden.
    }
}
