using System;
using System.Collections.Generic;
using SELVOLIO.SA.Core;

namespace SELVOLIO.Central.UI.EAFileBrowser
{
    /// <summary>
    /// The dialog's helpers over SELVOLIO.SA.Core.Util and SELVOLIO.Central (RMHelper, RMReferenceHelper).
    /// </summary>
    internal static class DLLUtil
    {
        public static void FireEvent<T>(EventHandler<T> handler, object sender, T e) where T : EventArgs
        {
            handler?.Invoke(sender, e);
        }

        public static bool CheckReference(galvolin.stm.clsAkte reference)
        {
            return RMReferenceHelper.Check(reference);
        }

        /// <summary>A user's own case number ("…/50").</summary>
        public static bool Is50Reference(string referenceNumber)
        {
            return RMReferenceHelper.Is50Reference(referenceNumber);
        }

        /// <summary>"Number Short description" of an existing case, else defaultText.</summary>
        public static string GetReferenceDisplayText(galvolin.stm.clsAkte reference, string defaultText)
        {
            return CheckReference(reference) ? (reference.sAktennummer + " " + RMReferenceHelper.GetReferenceShortDescription(reference, "")).Trim() : defaultText;
        }

        public static string GetUniqueFileName(string path, string fileName)
        {
            return Util.GetUniqueFileName(path, fileName);
        }

        public static string ExtractFileName(string file)
        {
            return Util.ExtractFileName(file, true);
        }

        public static string ExtractExtension(string file)
        {
            return Util.ExtractExtension(file);
        }

        public static bool ExistStringInList(List<string> list, string value)
        {
            return Util.ExistStringInList(list, value, true);
        }

        public static int GetRMCurrentUserNumber()
        {
            return RMHelper.GetRMCurrentUserNumber();
        }

        public static string GetRMDatPath()
        {
            return RMHelper.GetDatPath();
        }
    }

    /// <summary>
    /// The INI reader of SELVOLIO.SA.Core under the name the dialog calls it by.
    /// </summary>
    internal class COPYOF_CachedINIReader : CachedINIReader
    {
    }

    /// <summary>
    /// File name patterns of EakteHideFilePatterns.txt: '*' any text, '?' one character.
    /// </summary>
    internal static class PatternMatcher
    {
        public static bool StringMatchPattern(string pattern, string value, bool ignoreCase)
        {
            if (string.IsNullOrWhiteSpace(pattern)) return false;
            string regex = "^" + System.Text.RegularExpressions.Regex.Escape(pattern.Trim()).Replace(@"\*", ".*").Replace(@"\?", ".") + "$";
            return System.Text.RegularExpressions.Regex.IsMatch(value ?? "", regex, ignoreCase ? System.Text.RegularExpressions.RegexOptions.IgnoreCase : System.Text.RegularExpressions.RegexOptions.None);
        }
    }
}
