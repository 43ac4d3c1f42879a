using System;
using System.Collections.Generic;
using System.IO;

namespace SELVOLIO.Central.EWF.Protocol
{
  /// <summary>
  /// Klassen für den Datei-, Block- und Prozesssperre
  /// </summary>
  public static class Locker
  {
    /// <summary>
    /// The open lock streams, keyed by path; an entry means this process holds the lock file open.
    /// </summary>
    private static Dictionary<string, Stream> _lockedFiles = null;

    /// <summary>
    /// Constructor
    /// </summary>
    static Locker()
    {
      _lockedFiles = new Dictionary<string, Stream>();
    }

    /// <summary>
    /// Dateisperre ausführen.
    /// </summary>
    /// <param name="file">Vollständiger Dateipfad.</param>
    /// <param name="content">Dateiinhalt.</param>
    /// <returns>Im Erfolgsfall Rückgabe von true.</returns>
    public static bool Lock(string file, string content)
    {
      try
      {
        // File.CreateText truncates an existing lock file that is not open; only a file still held
        // open by another writer makes this throw and return false.
        StreamWriter lockFileWriter = File.CreateText(file);
        if (lockFileWriter != null)
        {
          lockFileWriter.Write(content);
          if (lockFileWriter.BaseStream != null)
          {
            // A second lock on the same path from this process throws on the duplicate key, so the
            // caller reports failure while the new writer remains open.
            _lockedFiles.Add(file, lockFileWriter.BaseStream);
            return true;
          }
        }
      }
      catch{}

      return false;
    }

    /// <summary>
    /// Freigabe der Dateisperre, die vorher vom gleichen Prozess erfolgte.
    /// </summary>
    /// <param name="file">Vollständiger Dateipfad.</param>
    /// <returns>Im Erfolgsfall Rückgabe von true.</returns>
    public static bool Unlock(string file)
    {
      // Only locks taken through Lock in this process can be released; for any other path it
      // returns false and nothing is deleted.
      if (!_lockedFiles.ContainsKey(file)) return false;

      try
      {
        _lockedFiles[file].Close();
        _lockedFiles[file].Dispose();
        _lockedFiles.Remove(file);
        // The stream is closed first because the file cannot be deleted while it is still open.
        File.Delete(file);
      }
      catch (Exception)
      {
        return false;
      }

      return true;
    }

    /// <summary>
    /// Prüft ob die Datei durch einen anderen Prozess gesperrt ist.
    /// </summary>
    /// <param name="file">Vollständiger Dateipfad.</param>
    /// <returns>Im Erfolgsfall Rückgabe von true.</returns>
    public static bool IsLocked(string file)
    {
      bool isLocked = false;

      try
      {
        if (File.Exists(file))
        {
          try
          {
            // Creating the file only succeeds when no one holds it open; the probe truncates and
            // then deletes an unheld lock file.
            FileStream lockFileStream = new FileStream(file, FileMode.Create, FileAccess.ReadWrite, FileShare.Read);
            Close(lockFileStream);
          }
          catch
          {
            isLocked = true;
          }
        }
      }
      catch{}

      return isLocked;
    }

    /// <summary>
    /// Prüft ob die Datei durch den gleichen Prozess gesperrt ist.
    /// </summary>
    /// <param name="file">Vollständiger Dateipfad.</param>
    /// <returns>Im Erfolgsfall Rückgabe von true.</returns>
    public static bool IsLockedByMe(string file)
    {
      return _lockedFiles.ContainsKey(file);
    }

    /// <summary>
    /// Freigabe der prozessübergreifenden Datei-, Block- und Wärterprozesssperre.
    /// </summary>
    /// <param name="lockFileStream">FileStream der geöffneten Lock-Datei.</param>
    /// <returns>Im Erfolgsfall Rückgabe von true.</returns>
    private static bool Close(FileStream lockFileStream)
    {
      bool isClosed = false;

      try
      {
        if (lockFileStream != null)
        {
          lockFileStream.Close();
          lockFileStream.Dispose();
          // The name is still readable after Dispose, so the probe file can be removed by path.
          if (File.Exists(lockFileStream.Name))
          {
            File.Delete(lockFileStream.Name);
            isClosed = true;
          }
        }
        isClosed = true;
      }
      catch{}

      return isClosed;
    }
  }
}
