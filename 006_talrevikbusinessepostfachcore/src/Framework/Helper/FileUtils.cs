/*
 * Checks whether a file can be opened exclusively and repeats that check with pauses; callers get
 * success and the last error back as a tuple.
 */
#region Using-Direktiven

using System;
using System.IO;
using System.Threading;
#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
    public static class FileUtils
    {
         /// <summary>
         /// With the defaults it tries up to 20 times with a 200 ms sleep after each failure, about
         /// 4 s at most. With attempts at 0 or less the loop never runs, and the result is false
         /// with a generic exception.
         /// </summary>
         public static (bool Success, Exception Error) TryGetAccess(this string file, int attempts = 20, int milliseconds = 200)
         {
             var attempt = 0;
             var (success, error) = (false, new Exception());
             while (!success && attempt < attempts)
             {
                 try
                 {
                     // Any exception during the check, not only a lock, counts as a failed
                     // attempt.
                     if (IsFileLocked(new FileInfo(file)))
                     {
                         throw new IOException($"  {attempt + 1}. Versuch: Datei {file} gesperrt.");
                     }

                     (success, error) = (true, null);
                 }
                 catch (Exception ex)
                 {
                     (success, error) = (false, ex);
                     attempt++;
                     Thread.Sleep(milliseconds);
                 }
             }

             return (success, error);
         }

         public static bool IsFileLocked(FileInfo file)
         {
             FileStream stream = null;
             try
             {
                 // A file that does not exist is reported as not locked.
                 if (!file.Exists)
                 {
                     return false;
                 }

                 // Read-write access with no sharing fails while another handle holds the file.
                 // Only an IOException is read as locked; other exceptions, such as missing
                 // rights, propagate to the caller.
                 stream = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None);
             }
             catch (IOException)
             {
                 //the file is unavailable because it is:
                 //still being written to
                 //or being processed by another thread
                 return true;
             }
             finally
             {
                 stream?.Close();
             }
             //file is not locked
             return false;
         }
    }
}
