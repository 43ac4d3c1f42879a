/*
 * Builds the folder paths the box logic works with from the user profile, the documents folder,
 * and the install and data paths held in RARuntime.Instance.RAPlatz. Only the documents path is
 * cached, in userProfileFolderPath, once a lookup returns a non-empty value. Every other path is
 * computed on each call, so changes to RAPlatz take effect immediately.
 */
using System;
using System.IO;
using talrevik.common.dropbox;
using galvolin.common.ramain;

namespace ra.business.cloudbox.Logic.Provider.helper
{
    internal static class SystemPaths
    {
        private const string DeSyncFolderName = "de-sync";
        private const string EnvUserprofile = "UserProfile";
        /// <summary>
        /// Same value as DeSyncFolderName, exposed to other classes.
        /// </summary>
        public const string MOBILEBOX_FOLDER_NAME = "de-sync";
        public const string SELVOLIO_MAINDIRECTORY_NAME = "ra";

        /// <summary>
        /// Empty means the path has not been looked up yet. An empty system result leaves it empty,
        /// so the next call tries again.
        /// </summary>
        private static string userProfileFolderPath = string.Empty;

        public static string GetUserDocumentsFolderPath()
        {
            if (string.IsNullOrEmpty(userProfileFolderPath))
            {
                userProfileFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }

            return userProfileFolderPath;
        }

        public static string GetUserGoFolderPath()
        {
            // Returns <profile>\Go. If the UserProfile variable is missing, the null makes
            // Path.Combine throw.
            return Path.Combine(Environment.GetEnvironmentVariable(EnvUserprofile), "Go");
        }


        public static string GetUserBittorrentSyncFolderPath()
        {
            return Path.Combine(Environment.GetEnvironmentVariable(EnvUserprofile), "bittorrent sync");
        }

        public static string GetUserDocumentsDeSyncFolderPath()
        {
            return Path.Combine(GetUserDocumentsFolderPath(), DeSyncFolderName);
        }

        public static string GetMobileBoxFolderPath()
        {
            // Example: install drive D:\ gives D:\ra\de-sync.
            return Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive,
                Path.Combine(SELVOLIO_MAINDIRECTORY_NAME, DeSyncFolderName));
        }

        public static string GetInstallDriveGoFolderPath()
        {
            return Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive,
                Path.Combine(SELVOLIO_MAINDIRECTORY_NAME, "Go"));
        }

        public static string GetDropboxRootPath()
        {
            return DropBox.GetDropBoxDataPath();
        }

        public static string GetDatPathDeSyncFolderPath()
        {
            return Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, DeSyncFolderName);
        }

        public static string GetDeSyncFolderPath(string raPath)
        {
            return Path.Combine(raPath, DeSyncFolderName);
        }

        public static string GetBoxCryptorRootPath()
        {
            // Reduces the install drive value to its root, e.g. D:\ra becomes D:\.
            // FileSystemHelper uses this root as the base of its source-directory prefix.
            return Directory.GetDirectoryRoot(RARuntime.Instance.RAPlatz.sLocalInstallDrive);
        }
    }
}
