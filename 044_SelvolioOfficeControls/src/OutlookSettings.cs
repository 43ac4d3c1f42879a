/*
 * Loads and saves per-user document and e-mail options in RAWORD.INI, kept in the current user's
 * numbered folder under the pool path. The constructor builds that path and calls Read at once, so
 * a new instance already holds the stored values, and Write puts them back. Each option maps to a
 * section and key, with stored strings turned into enums and booleans in Read and turned back the
 * same way in Write, so a Read after a Write returns the same values. BkList is the exception: it
 * comes from ControlHelper, not from the INI file, and Write never stores it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;

using galvolin.common.ramain;

namespace Selvolio.Office.Controls
{
    public class OutlookSettings
    {
        public string IniFile { get; set; }
        public bool UseStopMode { get; set; }
        public bool UseStarLogic { get; set; } // Sternlogik

        public FileType SaveFileType { get; set; } = FileType.DOCX;
        public TextInsertType TextInsertMode { get; set; } = TextInsertType.WithoutFontAndFormat;

        public bool CaseFileNumberWithSlashOnly { get; set; } = false;

        // EMailseite
        public bool UseSalutation { get; set; }
        public Dictionary<string, string> BkList { get; set; }
        public string LetterHead { get; set; }

        public OutlookSettings()
        {
            // IniFile has to be set before Read, because every profile call below passes it; for
            // user number 7 the path is the pool path, then BENUTZER\7\RAWORD.INI.
            IniFile = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "BENUTZER", RARuntime.Instance.RABenutzer.lNummer.ToString(), "RAWORD.INI");
            Read();
        }

        public void Read()
        {
            #region Standardschicht

            // The stored value is upper-cased, so "doc" or "rtf" also match; a missing key
            // (default "DOCX") or any unknown text gives DOCX.
            switch (RARuntime.Instance.RAGetProfile("Allgemein", "Druckdateiformat", "DOCX", IniFile).ToUpper())
            {
                case "DOC":
                    SaveFileType = FileType.DOC;
                    break;
                case "RTF":
                    SaveFileType = FileType.RTF;
                    break;
                default:
                    SaveFileType = FileType.DOCX;
                    break;
            }

            // Only the exact text "-1" means true, and the default is "-1", so stop mode is on
            // when the key is missing; "0" or any other text turns it off.
            UseStopMode = RARuntime.Instance.RAGetProfile("Allgemein", "StoppstelleAutomatisch", "-1", IniFile) == "-1" ? true : false;
            // The stored value is inverted: "1", which is also the default, means off, and any
            // other text means on; Write mirrors this by storing "0" for true.
            UseStarLogic = RARuntime.Instance.RAGetProfile("EMail", "Sternlogik", "1", IniFile) == "1" ? false : true;

            // The empty default falls through to FontAndFormat, which Write stores as "1"; this
            // always overwrites the property's WithoutFontAndFormat initializer.
            switch (RARuntime.Instance.RAGetProfile("Allgemein", "Textbausteinformat", "", IniFile))
            {
                case "0": TextInsertMode = TextInsertType.WithoutFontAndFormat; break;
                case "2": TextInsertMode = TextInsertType.FormatOnly; break;
                default: TextInsertMode = TextInsertType.FontAndFormat; break;
            }

            // Strict matching: only "1" turns this on, and a missing key reads as "0", which turns
            // it off.
            CaseFileNumberWithSlashOnly = RARuntime.Instance.RAGetProfile("EMail", "AktennummerStreng", "0", IniFile) == "1" ? true : false;

            #endregion

            #region EMPost


            // With the default "1", the salutation is on when the key is missing.
            UseSalutation = RARuntime.Instance.RAGetProfile("EMail", "MitBriefanrede", "1", IniFile) == "1" ? true : false; //Default war 1 in der alten Version
            BkList = ControlHelper.GetBkHtmlList();
            // The letter head is kept exactly as stored, or as an empty string when the key is
            // missing.
            LetterHead = RARuntime.Instance.RAGetProfile("Briefkopf", "HTMLBriefkopf", string.Empty, IniFile);


            #endregion
        }

        /// <summary>
        /// Stores every INI-backed option in the same encoding that Read expects; for example,
        /// UseStarLogic true is written as "0", and Read turns that back into true.
        /// </summary>
        public void Write()
        {
            #region Standardschicht
            RARuntime.Instance.RAPutProfile("Allgemein", "StoppstelleAutomatisch", UseStopMode ? "-1" : "0", IniFile);
            RARuntime.Instance.RAPutProfile("EMail", "Sternlogik", UseStarLogic ? "0" : "1", IniFile);

            RARuntime.Instance.RAPutProfile("EMail", "AktennummerStreng", CaseFileNumberWithSlashOnly ? "1" : "0", IniFile);

            #endregion

            #region EMailseite
            RARuntime.Instance.RAPutProfile("EMail", "MitBriefanrede", UseSalutation ? "1" : "0", IniFile);
            RARuntime.Instance.RAPutProfile("Briefkopf", "HTMLBriefkopf", LetterHead, IniFile);
            #endregion

            switch (SaveFileType)
            {
                case FileType.DOC:
                    RARuntime.Instance.RAPutProfile("Allgemein", "Druckdateiformat", "DOC", IniFile);
                    break;
                case FileType.RTF:
                    RARuntime.Instance.RAPutProfile("Allgemein", "Druckdateiformat", "RTF", IniFile);
                    break;
                default:
                    RARuntime.Instance.RAPutProfile("Allgemein", "Druckdateiformat", "DOCX", IniFile);
                    break;
            }

            switch (TextInsertMode)
            {
                case TextInsertType.WithoutFontAndFormat:
                    RARuntime.Instance.RAPutProfile("Allgemein", "Textbausteinformat", "0", IniFile);//0
                    break;
                case TextInsertType.FormatOnly:
                    RARuntime.Instance.RAPutProfile("Allgemein", "Textbausteinformat", "2", IniFile); //2
                    break;
                default:
                    RARuntime.Instance.RAPutProfile("Allgemein", "Textbausteinformat", "1", IniFile); //1
                    break;
            }

        }

        #region Typen
        /// <summary>
        /// Read and Write map these values to and from the names "DOCX", "DOC" and "RTF", not to
        /// enum numbers, so reordering the members leaves the file format unchanged.
        /// </summary>
        public enum FileType
        {
            DOCX,
            DOC,
            RTF
        }

        /// <summary>
        /// Read and Write map these values explicitly to the digits "0", "1" and "2", so the file
        /// values do not depend on the member order here.
        /// </summary>
        public enum TextInsertType
        {
            WithoutFontAndFormat,
            FontAndFormat,
            FormatOnly
        }
        #endregion


    }
}
