using System;
using System.IO;
using System.Text;

namespace talrevik.business.epostfach.core.Framework
{
    /// <summary>
    /// File name helpers of the E-Postfach: valid and shortened names, free target names in a folder
    /// and the text encoding of a file.
    /// </summary>
    public static class CStaticMisc
    {
        /// <summary>
        /// UTF-8/UTF-16 by their byte order mark, else the ANSI code page.
        /// </summary>
        public static Encoding getTextEncoding(string sFile)
        {
            byte[] bom = new byte[3];
            int n;
            using (FileStream fs = File.OpenRead(sFile))
                n = fs.Read(bom, 0, 3);
            if (n >= 3 && bom[0] == 0xEF && bom[1] == 0xBB && bom[2] == 0xBF) return Encoding.UTF8;
            if (n >= 2 && bom[0] == 0xFF && bom[1] == 0xFE) return Encoding.Unicode;
            if (n >= 2 && bom[0] == 0xFE && bom[1] == 0xFF) return Encoding.BigEndianUnicode;
            return Encoding.Default;
        }

        public static string makeValidFileName(string sFileName, string sReplacement)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in sFileName)
            {
                if (Array.IndexOf(Path.GetInvalidFileNameChars(), c) >= 0 || c == '\\' || c == '/' || c == ':' ||
                    c == '*' || c == '?' || c == '"' || c == '<' || c == '>' || c == '|')
                    sb.Append(sReplacement);
                else
                    sb.Append(c);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Shortens the name part to at most iMaxLength characters; the extension stays.
        /// </summary>
        public static string cutOffFileName(string sFileName, int iMaxLength)
        {
            string sExt = Path.GetExtension(sFileName);
            string sName = sFileName.Substring(0, sFileName.Length - sExt.Length);
            if (sName.Length > iMaxLength) sName = sName.Substring(0, iMaxLength);
            return sName + sExt;
        }

        /// <summary>
        /// Full path of sFileNameOnly in sPath; when it exists already, "name (2).ext", "name (3).ext" ...
        /// </summary>
        public static string makeTargetFileName(string sPath, string sFileNameOnly)
        {
            string sTarget = Path.Combine(sPath, sFileNameOnly);
            string sExt = Path.GetExtension(sFileNameOnly);
            string sName = sFileNameOnly.Substring(0, sFileNameOnly.Length - sExt.Length);
            for (int i = 2; File.Exists(sTarget) || Directory.Exists(sTarget); ++i)
                sTarget = Path.Combine(sPath, string.Format("{0} ({1}){2}", sName, i, sExt));
            return sTarget;
        }

        public static string makeTargetFileNameEx(string sPath, string sFileNameOnly, int iMaxLength)
        {
            return makeTargetFileName(sPath, cutOffFileName(makeValidFileName(sFileNameOnly, "_"), iMaxLength));
        }

        /// <summary>
        /// Free path for a copy of sFileNameOnly in sPath: "name - Kopie.ext", "name - Kopie (2).ext" ...
        /// </summary>
        public static string makeTargetCopyFileName(string sPath, string sFileNameOnly)
        {
            string sExt = Path.GetExtension(sFileNameOnly);
            string sName = sFileNameOnly.Substring(0, sFileNameOnly.Length - sExt.Length);
            return makeTargetFileName(sPath, sName + " - Kopie" + sExt);
        }
    }
}
