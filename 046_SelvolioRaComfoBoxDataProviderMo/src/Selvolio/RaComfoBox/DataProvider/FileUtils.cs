using System;
using System.IO;

namespace Selvolio.RaComfoBox.DataProvider
{
#pragma warning disable CS1591 // Kommentar für öffentlich sichtbaren Typ oder Element fehlt

    /// <summary>
    /// Extension helpers for file access; both only probe the file and never keep it open.
    /// </summary>
    public static class FileUtils
    {
        /// <summary>
        /// Prüft ob die Datei gesperrt ist.
        /// </summary>
        /// <param name="file">Pfad zur Datei</param>
        /// <param name="attempts">Anzahl der Wiederholungsversuche</param>
        /// <param name="milliseconds">Wartezeit zwischen den Wiederholungsversuchen in Millisekunden</param>
        /// <returns>True, wenn die Datei innerhalb der Versuche (attemps * milliseconds) zugänglich ist; sonst false und die letzte Ausnahme.</returns>
        public static (bool,Exception) TryGetAccess(this string file, int attempts = 20, int milliseconds = 200)
        {
            int currAttempt = 0;
            // Starts as "not accessible" with a placeholder exception, so zero attempts returns
            // (false, that placeholder) without touching the file.
            var accessStatus = (access:false,e:new Exception());
            while (!accessStatus.access && (currAttempt<attempts))
            {
                try
                {
                    // A locked file is turned into an IOException, so it counts as a failed
                    // attempt and waits just like any other failure.
                    if (IsFileLocked(new FileInfo(file)))
                        throw new IOException($@"  {currAttempt + 1}. Versuch: Datei {file} gesperrt.");
                    // On success the exception part is null, so callers must check the bool before
                    // using the exception.
                    accessStatus = (true,null);
                }
                catch (Exception ex)
                {
                    accessStatus = (false, ex);
                    currAttempt++;
                    // The wait also follows the last failed attempt; with the defaults, total
                    // waiting is about 20 × 200 ms = 4 s.
                    System.Threading.Thread.Sleep(milliseconds);
                }
            }
            return accessStatus;
        }

        /// <summary>
        /// Prüft ob die Datei gesperrt ist.
        /// </summary>
        /// <param name="file">Verweis auf die Datei</param>
        public static bool IsFileLocked(FileInfo file)
        {
            FileStream fs = null;
            try
            {
                // A missing file counts as not locked, so the caller may go on to create it.
                if (!file.Exists) return false;
                // An exclusive read/write open fails while any other handle is open, which is what
                // marks the file as locked.
                fs = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None);
            }
            catch (IOException)
            {
                // Only IOException means locked; other failures such as access denied propagate to
                // the caller.
                return true;
            }
            finally
            {
                if (fs != null) fs.Close();
            }
            return false;
        }
    }
}
