/*
 * Describes one phrase file by kind, full path and display name, and builds lists of these for a
 * folder. GetPhraseInfos dispatches on the kind to one builder. The Phrase builder lists the
 * folder's "textEBrief_" files, and the Kurzbrief builder reads a tab-separated mask file.
 * TextEBrief and Unknown kinds yield an empty list. The stored path is what RMPhrase.GetPhraseHtml
 * and GetPhraseText load.
 */
using System.Collections.Generic;
using SELVOLIO.SA.Core;


namespace SELVOLIO.Central
{
    public class RMPhraseInfo
    {
        private RMPhraseInfoType _type = RMPhraseInfoType.Unknown;
        private string _file = "";
        private string _description = "";

        public RMPhraseInfo(RMPhraseInfoType type, string file, string description)
        {
            _type = type;
            _file = file;
            _description = description;
        }

        public RMPhraseInfoType Type
        {
            get { return _type; }
            set { _type = value; }
        }

        public string File
        {
            get { return _file; }
            set { _file = value; }
        }

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }
        
        #region static
        /// <summary>
        /// Unhandled kinds return the empty list created at the start, so the result is never null.
        /// </summary>
        public static List<RMPhraseInfo> GetPhraseInfos(RMPhraseInfoType type, string path)
        {
            List<RMPhraseInfo> list = new List<RMPhraseInfo>();

            switch (type)
            {
                case RMPhraseInfoType.Phrase:
                    list = GetPhraseInfos_Phrase(path);
                    break;

                case RMPhraseInfoType.Kurzbrief:
                    list = GetPhraseInfos_Kurzbrief(path);
                    break;

                case RMPhraseInfoType.TextEBrief:
                    list = GetPhraseInfos_TextEBrief(path);
                    break;

            }

            return list;
        }


        /// <summary>
        /// A null or empty search result gives an empty list. Each description is the file name
        /// without extension, encoded with ConvertToInvalidPathChars as RMPhrase.Load does. The
        /// name "textEBrief_deckung" is skipped regardless of case.
        /// </summary>
        private static List<RMPhraseInfo> GetPhraseInfos_Phrase(string path)
        {
            List<RMPhraseInfo> list = new List<RMPhraseInfo>();
            string description = "";
            string invalidDescription = "";
            string[] files;

            files = FileAndDirSearcher.FindFiles_S(path, new string[] { "textEBrief_*.*" }, false);
            if ((files != null) && (files.Length > 0))
            {
                foreach (string file in files)
                {
                    description = Util.ExtractFileName(file, false);
                    if (description.ToLower() != "textebrief_deckung")
                    {
                        invalidDescription = InvalidPathChars.ConvertToInvalidPathChars(description);

                        list.Add(new RMPhraseInfo(RMPhraseInfoType.Phrase, file, invalidDescription));
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Looks for textl.msk in the pool's "mas" subfolder first, then in the masks folder, and
        /// returns an empty list if neither exists. For each line, the text before the first tab is
        /// the description and the trimmed rest is the file name to look up. For example,
        /// "Mahnung\tmahn01" checks path + "mahn01.rtf" first and then path + "mahn01.txt". The RTF
        /// wins if both exist, and a line with neither file is skipped.
        /// </summary>
        private static List<RMPhraseInfo> GetPhraseInfos_Kurzbrief(string path)
        {
            List<RMPhraseInfo> list = new List<RMPhraseInfo>();
            string description = "";
            string file1 = "";
            string file2 = "";
            string mask = "";

            string mask_file = Util.AddBS(RMHelper.GetPoolPath()) + @"mas\textl.msk";
            // While false, entries show the description only; when true, the mask name is appended
            // after four spaces.
            bool debug = false;

            if (!System.IO.File.Exists(mask_file))
            {
                mask_file = Util.AddBS(RMHelper.GetRMFolderPath(RMSpecialFolder.Masks)) + @"textl.msk";
            }

            if (System.IO.File.Exists(mask_file))
            {

                // Read in the system default code page. Lines that are empty or contain no tab are
                // ignored.
                string[] maskLines = System.IO.File.ReadAllLines(mask_file, System.Text.Encoding.Default);
                foreach (string maskLine in maskLines)
                {
                    if (!string.IsNullOrEmpty(maskLine) && maskLine.Contains("\t"))
                    {
                        description = maskLine.Substring(0, maskLine.IndexOf("\t")).Trim();
                        // The substring starts at the tab itself, and Trim removes it. Only the
                        // ends are trimmed, so "a\tb\tc" yields the name "b\tc".
                        mask = maskLine.Substring(maskLine.IndexOf("\t")).Trim();

                        file1 = path + mask + RMPhrase.EXTENSION_RTF;
                        file2 = path + mask + RMPhrase.EXTENSION_TXT;

                        if (System.IO.File.Exists(file1))
                        {
                            list.Add(new RMPhraseInfo(RMPhraseInfoType.Kurzbrief, file1, (debug == true) ? description + "    " + mask : description));
                        }
                        else if (System.IO.File.Exists(file2))
                        {
                            list.Add(new RMPhraseInfo(RMPhraseInfoType.Kurzbrief, file2, (debug == true) ? description + "    " + mask : description));
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Always returns an empty list.
        /// </summary>
        private static List<RMPhraseInfo> GetPhraseInfos_TextEBrief(string path)
        {
            List<RMPhraseInfo> list = new List<RMPhraseInfo>();

            return list;
        }
        #endregion
    }
}
