using System;
using System.IO;
using System.Text.RegularExpressions;
using galvolin.common.ramain;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Helper.EPFHelper;

namespace talrevik.business.epostfach.core.DataLayer
{
    /// <summary>
    /// Naming convention of the E-Postfach on disk: the root below the RA data path with one folder
    /// per E-Fach ("00".."99"), the "_data" folder with SETTINGS.INI and SETTINGS_nn.INI, and per
    /// document "name.ext_FILES" (description, attachments, envelope) and ".Serialized\name_ext.dat".
    /// </summary>
    public static class CEPFDataConvention
    {
        public static readonly DateTime EmptyDate = DateTime.MinValue;

        public static bool isEmpty(DateTime dt)
        {
            return dt == EmptyDate;
        }

        /// <summary>
        /// Presets the filing fields of a new message document from the subject of its envelope
        /// (SubjectAnalyzer); a Postkorb found there marks the document as preset from the subject.
        /// </summary>
        public static void applyBetreffLogik(CEMessageDocumentBase doc)
        {
            string sSubject = doc.getIsoEnvelope().getValue("Subject", "");
            if (string.IsNullOrEmpty(sSubject)) return;
            int iPostkorb;
            if (!int.TryParse(doc.sPosteing, out iPostkorb)) iPostkorb = -1;
            EakteFields f = SubjectAnalyzer.GetEakteFieldsFromSubject(sSubject, iPostkorb);
            if (f.IsAkteSet) doc.sAkte = f.Akte;
            if (!string.IsNullOrEmpty(f.Pool)) doc.sPool = f.Pool;
            if (!string.IsNullOrEmpty(f.Ordner)) doc.sUnterordner = f.Ordner;
            if (f.IsPostkorbSet && f.Postkorb != iPostkorb)
            {
                doc.sPosteing = f.Postkorb.ToString();
                doc.bPosteingAusBetreffVorbelegt = true;
            }
        }

        public static class CEPFDocDirectoryDef
        {
            public static string TheEPFRootDir
            {
                get { return Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "EPostfach"); }
            }

            public static string TheEPFDataSubDir
            {
                get { return Path.Combine(TheEPFRootDir, "_data"); }
            }

            public static string docSubDir(string sDocFile)
            {
                return sDocFile + "_FILES";
            }

            public static string attachmentDir(string sDocFile)
            {
                return Path.Combine(docSubDir(sDocFile), "Anlagen");
            }

            /// <summary>
            /// An import source inside the E-Postfach itself is refused (empty result).
            /// </summary>
            public static string checkImportDirAllowness(string sSourceDir)
            {
                if (string.IsNullOrEmpty(sSourceDir)) return string.Empty;
                string sFull = Path.GetFullPath(sSourceDir).TrimEnd(Path.DirectorySeparatorChar);
                string sRoot = Path.GetFullPath(TheEPFRootDir).TrimEnd(Path.DirectorySeparatorChar);
                if (sFull.Equals(sRoot, StringComparison.OrdinalIgnoreCase) ||
                    sFull.StartsWith(sRoot + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase))
                    return string.Empty;
                return sSourceDir;
            }
        }

        public static class CEPFFileNameDef
        {
            /// <summary>
            /// Files below an E-Fach folder that are no documents: description folders, serialized
            /// data, the data folder, lock and transfer files.
            /// </summary>
            public static readonly string TheNotEPFDocRegexDef =
                @"(?i)(_FILES[\\/]|\.Serialized[\\/]|[\\/]_data[\\/]|\.lck$|\.dat$|[\\/]thumbs\.db$)";

            public static string TheEPFSettingIni
            {
                get { return Path.Combine(CEPFDocDirectoryDef.TheEPFDataSubDir, "SETTINGS.INI"); }
            }

            public static readonly string efSettingIniSearchPattern = "SETTINGS_*.INI";

            public static string efSettingIni(string sEFachID)
            {
                return Path.Combine(CEPFDocDirectoryDef.TheEPFDataSubDir, string.Format("SETTINGS_{0}.INI", sEFachID));
            }

            public static bool canAcceptFile(string sFile)
            {
                return !string.IsNullOrEmpty(sFile) && !Regex.IsMatch(sFile, TheNotEPFDocRegexDef);
            }

            public static string isoEnvelopeFile(string sDocFile)
            {
                return Path.Combine(CEPFDocDirectoryDef.docSubDir(sDocFile), "envelope.xml");
            }

            /// <summary>
            /// "Brief_pdf.dat" gives "Brief.pdf", "Brief_.dat" gives "Brief"; other names give "".
            /// </summary>
            public static string serializedFNameToDocFName(string sSerializedName)
            {
                if (string.IsNullOrEmpty(sSerializedName) ||
                    !sSerializedName.EndsWith(".dat", StringComparison.OrdinalIgnoreCase)) return string.Empty;
                string s = sSerializedName.Substring(0, sSerializedName.Length - 4);
                int iPos = s.LastIndexOf('_');
                if (iPos < 0) return string.Empty;
                string sExt = s.Substring(iPos + 1);
                return s.Substring(0, iPos) + (sExt.Length == 0 ? "" : "." + sExt);
            }
        }
    }
}
