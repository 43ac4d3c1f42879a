using System;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Kapselt die Methoden zur Serialisierung von Frmwork-Objekten und Arrays
    /// </summary>
    public class RMSerializer
    {

        /// <summary>
        /// Laden eines Objekts
        /// </summary>
        /// <param name="rmUserNumber">Bei 0 im RM-Users-Pfad, ansonsten im Pfad des Benutzers</param>
        /// <param name="fileName">Dateiname der xml-Datei</param>
        /// <param name="decrypt">True bedeutet, dass beim Laden der vollständige Typname als Schlüssel verwendet wird</param>
        public static T Deserialize<T>(int rmUserNumber, string fileName, bool decrypt)
        {
            // The decrypt flag must match the encrypt flag used in Serialize, because both use the
            // full type name as the key.
            string filePath = GetSaveFile(rmUserNumber, fileName);
            return SELVOLIO.SA.Core.SerializerHelper.Deserialize<T>(filePath, (decrypt) ? typeof(T).FullName : "");
        }


        /// <summary>
        /// Liefert den vollständigen Pfad und einen eingetragenen Dateinamen.
        /// </summary>
        /// <param name="rmUserNumber">UserNumber, 0 wenn der RM-Users-Pfad verwendet werden soll</param>
        /// <param name="fileName">Dateiname</param>
        public static string GetSaveFile(int rmUserNumber, string fileName)
        {
            string res = "";

            // An empty file name is rejected before any path is built.
            if (string.IsNullOrEmpty(fileName)) throw new Exception("RMSerializer: \"fileName\" darf nicht leer sein");

            // A user number of 0 or less uses the shared RM users path.
            if (rmUserNumber > 0)
            {
                res = RMHelper.GetRMUserPath(rmUserNumber);
            }
            else
            {
                res = RMHelper.GetRMUsersPath();
            }

            // The file name is appended directly, so the helper paths must end with a separator.
            return res + fileName;
        }


        /// <summary>
        /// Speichern eines Objekts
        /// </summary>
        /// <param name="data">Zu speicherdne Daten</param>
        /// <param name="rmUserNumber">Bei 0 im RM-Users-Pfad, ansonsten im Pfad des Benutzers</param>
        /// <param name="fileName">Dateiname der xml-Datei</param>
        /// <param name="encrypt">True bedeutet, dass beim Speichern der vollständige Typname als Schlüssel verwendet wird</param>
        public static void Serialize<T>(T data, int rmUserNumber, string fileName, bool encrypt)
        {
            string filePath = GetSaveFile(rmUserNumber, fileName);
            // A renamed or moved type changes FullName, and files saved with encryption then
            // cannot be loaded.
            SELVOLIO.SA.Core.SerializerHelper.Serialize<T>(data, filePath, (encrypt) ? typeof(T).FullName : "");
        }
    }
}
