/*
 * Works out where log files are written. The constructor reads the user number, falling back to
 * "0", and checks two flag files under the local install drive's "ra" folder, setting static flags
 * that every instance shares. LogBaseDir computes the base directory once per instance and caches
 * it. LogPath adds the user number as a subfolder.
 */
using System;
using System.IO;
using System.Text;

namespace galvolin.common.logging
{
    internal class LogInfo : ILogInfo
    {

        private string userNr;
        private string logBaseDir;

        private object logBaseDirLocker = new object();

        /// <summary>
        /// Static, and only ever set to true here, so one instance seeing direkt.flg forces local
        /// logging for all later instances.
        /// </summary>
        internal static bool _IsvVersion = false;

        internal static bool UseVpnWorkstation = false;
        internal static readonly string localLogFlagFileName = "logtolocalra.flg";

        public LogInfo()
        {
            try
            {
                this.userNr = Utils.GetUserNr();
            }
            catch
            {
                this.userNr = "0";
            }

            string filePath;
            string interBasePath = Path.Combine(Utils.GetLocalInstallDrive(), "ra");

            try
            {
                filePath = Path.Combine(interBasePath, "vpn.flg");
                // The file text, with newline characters and surrounding whitespace trimmed, must
                // equal the dat path ignoring case. For example, "X:\DAT\r\n" matches a dat path
                // of "x:\dat". A read error leaves the flag false.
                if (File.Exists(filePath) && File.ReadAllText(filePath, Encoding.GetEncoding(1252)).TrimEnd(Environment.NewLine.ToCharArray()).Trim().Equals(Utils.GetDatPath(), System.StringComparison.OrdinalIgnoreCase))
                {
                    UseVpnWorkstation = true;
                }
            }
            catch
            {
            }

            try
            {
                filePath = Path.Combine(interBasePath, "direkt.flg");
                if (File.Exists(filePath))
                {
                    _IsvVersion = true;
                }
            }
            catch
            {
            }
        }

        public string LogPath
        {
            get { return Path.Combine(this.LogBaseDir, this.userNr); }
        }

        public string LogPathCentral
        {
            get { return this.LogBaseDir; }
        }

        private string LogBaseDir
        {
            get
            {
                // The lock makes concurrent first reads compute the value once, and later
                // flag-file changes go unseen by this instance.
                lock (logBaseDirLocker)
                {   //Sollten eine lokale und eine zentrale Anwendung gleichzeitig laufen, so soll der erste Aufruf (unabhängi davon, ob die lokale oder zentrale Anwendung zuerst geladen wurde, zum Einmalig gültigem Ergebnis werden!!
                    if (logBaseDir == null)
                    {
                        logBaseDir = ReadLogBaseDir();
                    }
                }
                return logBaseDir;
            }
        }

        private string ReadLogBaseDir()
        {
            try
            {
                string datPath = Utils.GetDatPath();
                if (string.IsNullOrEmpty(datPath))
                {
                    // Thrown on purpose so that an empty dat path lands in the catch fallback.
                    throw new Exception("datpath empty");
                }
                var localFlagFilePath = Path.Combine(datPath, localLogFlagFileName);
                // Any one of these conditions selects the local install drive instead of the dat
                // path.
                if (File.Exists(localFlagFilePath) || !TryDirectoryExists(datPath) || UseVpnWorkstation || _IsvVersion)
                {
                    return Path.Combine(Utils.GetLocalInstallDrive(), "ra", "logfiles");
                }

                return Path.Combine(datPath, "logfiles");
            }
            catch
            {
                return @"C:\ra\logfiles";
            }
        }

        private bool TryDirectoryExists(string path)
        {
            try
            {
                return Directory.Exists(path);
            }
            catch
            {
                // An inaccessible path counts as missing, which also selects the local directory.
                return false;
            }
        }
    }
}
