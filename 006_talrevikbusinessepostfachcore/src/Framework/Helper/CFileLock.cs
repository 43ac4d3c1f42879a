/*
 * Implements a cross-process lock as a file that one instance creates and keeps open through a
 * StreamWriter. It writes the info text plus a timestamp into the file, so a competing instance
 * that fails can read the holder's line as the reason. The static constructor starts the runtime
 * module and caches the workstation license count. With exactly one license, lockFile returns true
 * and creates no file. Call lockFile, then unlockFile or Dispose to close the writer and delete
 * the file.
 */
using System;
using System.IO;

using galvolin.common.ramain;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  // -------------------------------------------------------------------------------------
  //
  // CFileLock
  //
  // Beschreibung:
  //  Ermöglicht das Locken von Dateien anhand eines Angabe eines LockInfo-Textes für
  //  die Informationen, die den Lock begründen.
  //
  // -------------------------------------------------------------------------------------
  public class CFileLock : IDisposable
  {
    // ----------------------------------------------------------------------------------
    //
    // statics
    //
    static CFileLock()
    {
      // if  not yet started SelvoLio, than do it now
      RARuntime.Instance.RAbStartModul(0, 0);
      // init the AP-licenses
      _lSelvoLioAnzahlAPs = RARuntime.Instance.RALizenz.Anzahl;
    }

    /// <summary>
    /// In cloud-box mode only the file name is kept. Example: "C:\a\x.dat" and "D:\b\x.dat" then
    /// share one lock file in TheCloudBoxFileLockPath.
    /// </summary>
    public CFileLock(string sFilePath, string sLockInfoText)
    {
      LockInfoText = sLockInfoText;
      if (CIstInEntwicklung.isCloudBox)
      {
        // baue neuen Filepath zum filesLock im CloudBoxPfad auf
        string fileName = Path.GetFileName(sFilePath);
        _theFilePath = Path.Combine(CIstInEntwicklung.TheCloudBoxFileLockPath, fileName);
      }
      else
      {
        _theFilePath = sFilePath;
      }
    }

    public string FilePath { get { return _theFilePath;  } }

    public bool IsLocked
    {
      get
      {
        // Reflects only this instance's open writer; in single-license mode it stays false even
        // after lockFile returned true.
        return (_theFileStream != null);
      }
    }

    public string LockInfoText { get; set; }

    public string LastFailReasonText { get { return (_sLastFailReason); } }


    public bool lockFile()
    {
      bool bResult = false;

      // with a single workstation license no lock is needed
      if (_lSelvoLioAnzahlAPs == 1)
      {
        // No file is created or written, and IsLocked stays false.
        return (true);
      }

      try
      {
        _sLastFailReason = "";
        // A second lockFile on the same locked instance returns true and leaves the file
        // untouched.
        if (IsLocked)
        {
          bResult = true;  // somebody lock this file. one or the other.
          return (bResult);
        }
        // Clears a file left behind by an ended holder; deleting a file that does not exist does
        // not throw. While another writer keeps the file open, this throws IOException, and
        // handleException reads that holder's line.
        File.Delete(FilePath);
        _theFileStream = File.CreateText(FilePath);
        if (_theFileStream == null)
        {
          retrieveFailReason();
          bResult = false;
        }
        else
        {
          bResult = writeLockInfo();
        }
      }
      catch (Exception e)
      {
        handleException(e);
        bResult = false;
      }
      finally
      {
        // After any failure the own writer is closed and the file deleted, so no half-written lock
        // remains.
        if (!bResult && (_theFileStream != null))
        {
          _theFileStream.Close();
          _theFileStream = null;
          File.Delete(FilePath);
        }

      }
      return (bResult);
    }

    public void unlockFile()
    {
      try
      {
        if (!IsLocked)
          return;
        _theFileStream.Close();
        _theFileStream = null;
        File.Delete(FilePath);
      }
      catch (Exception e)
      {
        handleException(e);
      }
      finally
      {
        // Runs even if Close or Delete threw, so the instance always ends unlocked.
        _theFileStream = null;
        _sLastFailReason = "";
      }
    }

    protected void handleException(Exception ex)
    {
      // IOException, including its subclasses, reads the lock file; every other exception stores
      // its full text.
      if (ex is IOException)
      {
        retrieveFailReason();
      }
      else if (ex is System.UnauthorizedAccessException)
      {
        _sLastFailReason = ex.ToString();
      }
      else if (ex is DirectoryNotFoundException)
      {
        _sLastFailReason = ex.ToString();
      }
      else
      {
        _sLastFailReason = ex.ToString();
      }
    }

    protected void retrieveFailReason()
    {

      try
      {
        // FileShare.ReadWrite lets this open succeed while the holder's writer is open.
        using (FileStream fileStream = File.Open(FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
        {
          using (StreamReader streamReader = new StreamReader(fileStream))
          {
            // This is the line the holder wrote: its info text followed by " [seit <time>]".
            _sLastFailReason = streamReader.ReadLine();
            streamReader.Close();
          } // streamReader
        } // fileStream
      }
      catch (Exception ex)
      {
        _sLastFailReason = ex.ToString();
      }
    }

    protected bool writeLockInfo()
    {
      bool bResult = false;
      try
      {
        if (_theFileStream == null)
          return (false);
        // DateTime.Now is formatted with the current culture.
        string sInfoLine = LockInfoText + " [seit " + DateTime.Now.ToString() + "]";
        _theFileStream.WriteLine(sInfoLine);
        // Flushing makes the line readable by others while the writer stays open.
        _theFileStream.Flush();
        bResult = true;
      }
      catch (Exception ex)
      {
        handleException(ex);
      }
      return (bResult);
    }

    // ----------------------------------------------------------------------------------
    //
    // private statics
    //
    private static long _lSelvoLioAnzahlAPs;

    // ----------------------------------------------------------------------------------
    // Dispose
    //
    public void Dispose()
    {
      // Same cleanup as unlockFile, but without exception handling, and it keeps the last fail
      // reason.
      if (_theFileStream != null)
      {
        _theFileStream.Close();
        _theFileStream = null;
        File.Delete(FilePath);
      }
    }

    // ----------------------------------------------------------------------------------
    // private members
    //
    private StreamWriter _theFileStream;
    private string _theFilePath = "";
    private string _sLastFailReason = "";
    //
    // ----------------------------------------------------------------------------------
  }
}
