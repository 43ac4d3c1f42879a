using System;
using System.IO;
using System.Runtime;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Verwaltet eine Optimierungsdatei für die Anwendung welches beim Anwendungsstart schon einige Klassen laden kann.
    /// </summary>
    public class AppStartAccelerator
    {
        #region static
        /// <summary>
        /// Profiles at least this many days old are deleted at start and recorded again.
        /// </summary>
        private static readonly int DEFAULT_NUMBEROFDAYSUNTILEXPIRED = 7;
        /// <summary>
        /// Process-wide flag. After one correct password, later calls return true without hashing
        /// again.
        /// </summary>
        private static bool _registered = false;
        #endregion

        #region public methods static


        // Prüft das Passwort anhand seines SHA512-Hashwerts.
        public static bool Register(string password)
        {
            string hash = "";
            // A wrong password leaves the flag false, so Register can be called again.
            if (_registered == false)
            {
                hash = Util.CalculateHash(password, HashType.SHA512, false);
                _registered = (hash == "CB8BC87FA917C82E32E6BB3F80ECD6D4F90B99B95240B3306854BC0F70516B6BBAC86C29C1DEE07F1666B37B8FD724C03A1E8052AA13510A6DFFE37B385A788D");
            }
            return _registered;
        }



        /// <summary>
        /// Startet die Optimierung.
        /// </summary>
        public static void Start()
        {
            StartInternal(DEFAULT_NUMBEROFDAYSUNTILEXPIRED, "");
        }

        /// <summary>
        /// Startet die Optimierung.
        /// </summary>
        /// <param name="key">Zusatzschlüssel um verschiedene Optimierungsdateien pro Schluessel zu verwenden.</param>
        public static void Start(string key)
        {
            StartInternal(DEFAULT_NUMBEROFDAYSUNTILEXPIRED, key);
        }

        /// <summary>
        /// Startet die Optimierung.
        /// </summary>
        /// <param name="numberOfDaysUntilExpired">Anzahl Tage, die die Optimierungsdatei alt sein kann. 
        /// Wird die angegebene Anzahl ÜBER- oder ERREICHT wird die Optimierungsdatei gelöscht und neu erstellt!
        /// </param>
        public static void Start(int numberOfDaysUntilExpired)
        {
            StartInternal(numberOfDaysUntilExpired, "");
        }

        /// <summary>
        /// Startet die Optimierung.
        /// </summary>
        /// <param name="numberOfDaysUntilExpired">Anzahl Tage, die die Optimierungsdatei alt sein kann. 
        /// Wird die angegebene Anzahl ÜBER- oder ERREICHT wird die Optimierungsdatei gelöscht und neu erstellt!
        ///</param>
        /// <param name="key">Zusatzschlüssel um verschiedene Optimierungsdateien pro Schluessel zu verwenden.</param>
        public static void Start(int numberOfDaysUntilExpired, string key)
        {
            StartInternal(numberOfDaysUntilExpired, key);
        }

        /// <summary>
        /// Interne Start-Methode
        /// </summary>
        /// <param name="numberOfDaysUntilExpired">Anzahl Tage, die die Optimierungsdatei alt sein kann.</param>
        /// <param name="key">Key</param>
        private static void StartInternal(int numberOfDaysUntilExpired, string key)
        {
            string exeFile = GetExecutableFile();
            string accPath = GetAcceleratorPath(true);
            string accFileOnly = GetAcceleratorFileName(exeFile, key);
            string accFileWithPath = accPath + accFileOnly;
            string accFoundFile = FindAcceleratorFile(accPath, exeFile);
            // A flag file at this fixed path turns the accelerator off on that machine, before any
            // profile is deleted or started.
            if (File.Exists("C:\\RA\\raNoAppStartAccelerator.flg"))
            {
                // Wenn diese Flag-Datei auf den Anwenderrechnern gefunden wird, wird der Anwendungsstartbeschleuniger nicht initialisiert.
                Util.WriteLog("INFO: ### AppStartAccelerator disabled by flagfile ###");
                return;
            }
            // Wenn zu alt oder die Dateiversion der exe-Datei nicht der im Namen der accFoundFile enthaltenen Version entspricht,
            // dann die Optimierungsdatei loeschen.
            if (string.IsNullOrEmpty(accFoundFile) == false)
            {
                if (Util.IsFileOutOfDate(accFoundFile, numberOfDaysUntilExpired) == true)
                {
                    Util.DeleteFile(accFoundFile);
                }
                else if (Util.IsSameFileVersion(exeFile, GetVersionStringFromAcceleratorFileName(exeFile, accFoundFile), false) == false)
                {
                    Util.DeleteFile(accFoundFile);
                }
            }
            // SetProfileRoot has to come before StartProfile, otherwise StartProfile does nothing.
            // The runtime records JIT activity into accFileOnly and replays it on later starts.
            ProfileOptimization.SetProfileRoot(accPath);
            ProfileOptimization.StartProfile(accFileOnly);
        }

        /// <summary>
        /// Sucht eine vorhandene Optimierungsdatei für die angegebene exe.
        /// </summary>
        /// <param name="path">zu durchsuchender Pfad</param>
        /// <param name="exeFile">exe, für die die profile gesucht werden sollen</param>
        /// <returns>Gefundene Datei, deren Name zur exe passt.</returns>
        private static string FindAcceleratorFile(string path, string exeFile)
        {
            // Matches every profile of this exe, whatever its version or key. FindFile_S returns a
            // single file.
            string searchPattern = Util.ExtractFileName(exeFile, false) + ".*";
            return FileAndDirSearcher.FindFile_S(path, searchPattern, false, false);
        }

        private static string GetAcceleratorFileName(string exeFile, string key)
        {
            string fileVersion = Util.GetFileVersionString(exeFile);
            // An exe with no file version gets no version segment in the name.
            string s2 = (string.IsNullOrEmpty(fileVersion) != true) ? ("." + fileVersion) : "";
            string exeFileOnly = Util.ExtractFileName(exeFile, false);
            // An empty key becomes "Start". Dots become underscores so the key stays one
            // dot-separated segment, e.g. "a.b" becomes "a_b".
            string internalKey = (string.IsNullOrEmpty(key) ? "Start" : key.Replace(".", "_"));
            string encodedFileName = InvalidPathChars.ConvertFromInvalidPathChars(internalKey);
            string s4 = "." + encodedFileName;
            return exeFileOnly + s2 + s4 + ".acc";
        }

        private static string GetAcceleratorPath(bool create)
        {
            return Util.GetTempDirectory("SELVOLIO\\StartAccelerator\\", create);
        }

        private static string GetExecutableFile()
        {
            return Application.ExecutablePath;
        }

        private static string GetVersionStringFromAcceleratorFileName(string exeFile, string acceleratorFileOrFileName)
        {
            string retval = "0.0.0.0";
            string exeFileOnly = "";
            string acceleratorFileNameOnly = "";
            string acceleratorFileNameWithoutExtensionOnly = "";
            string s = "";
            if (string.IsNullOrEmpty(exeFile) == false && string.IsNullOrEmpty(acceleratorFileOrFileName) == false)
            {
                exeFileOnly = Util.ExtractFileName(exeFile, false);
                acceleratorFileNameOnly = Util.ExtractFileName(acceleratorFileOrFileName, false);
                acceleratorFileNameWithoutExtensionOnly = Util.ExtractFileName(acceleratorFileNameOnly, false);
                s = acceleratorFileNameWithoutExtensionOnly.Replace(exeFileOnly, "").Trim(new char[] { '.' });
                if (string.IsNullOrEmpty(s) == false && s.Contains(".")) retval = s;
            }
            return retval;
        }
        #endregion
    }
}
