using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using SELVOLIO.SA.Core;

namespace SELVOLIO.Central.EWF.Protocol
{
  /// <summary>
  /// Protokoll-Implementierung
  /// </summary>
  public class EWFProtocol
  {
    /// <summary>
    /// Standard-Maximalgröße der Protokolldatei
    /// </summary>
    public const int DEFAULT_MAXFILESIZEBYTES = 5120000;

    /// <summary>
    /// Path of the file for the year in which this instance was created; a protocol object kept
    /// past New Year keeps writing to the old year's file.
    /// </summary>
    private string _protocolFile;
    private long _maxFileSizeInBytes;
    private int _rmUserNumber;
    private string _rmUserName;
    private string _application;

    // Lock-Objekt für das Schreiben des Protokolls
    private static object _lockObject = new object();

    #region Konstruktor

    /// <summary>
    /// EWFProtocol Konstruktor
    /// </summary>
    /// <param name="rmUserNumber">Benutzernummer</param>
    /// <param name="rmUserName">Benutzername</param>
    /// <param name="application">Programmname</param>
    public EWFProtocol(int rmUserNumber, string rmUserName, string application)
    {
      // Protokolldatei im Archivpfad des RM-Benutzers
      _protocolFile = GetProtocolFile(rmUserNumber);

      _rmUserNumber = rmUserNumber;
      _rmUserName = rmUserName;
      _application = application;

      // Only read by the obsolete size check; writing never rotates by size.
      _maxFileSizeInBytes = DEFAULT_MAXFILESIZEBYTES;

    }

    #endregion
    #region Properties

    /// <summary>
    /// Name der Protokolldatei
    /// </summary>
    public string ProtocolFile
    {
      get { return _protocolFile; }
    }

    /// <summary>
    /// Maximalgröße der Protokolldatei in Bytes
    /// Default-Wert: 5120000
    /// </summary>
    public long MaxFileSizeInBytes
    {
      get { return _maxFileSizeInBytes; }
      set { _maxFileSizeInBytes = value; }
    }

    /// <summary>
    /// RM-Benutzernummer
    /// </summary>
    public int RMUserNumber
    {
      get { return _rmUserNumber; }
    }

    /// <summary>
    /// RM-Benutzername
    /// </summary>
    public string RMUserName
    {
      get { return _rmUserName; }
    }

    /// <summary>
    /// Programmname
    /// </summary>
    public string Application
    {
      get { return _application; }
      set { _application = value; }
    }

    #endregion Properties
    #region Methoden

    /// <summary>
    /// Löscht veraltete Protokolldateien
    /// </summary>
    /// <returns></returns>
    public async Task DeleteOutdatedProtocolFilesAsync()
    {
      await DeleteOutdatedProtocolFilesAsync(_rmUserNumber);
    }

    /// <summary>
    /// Löscht veraltete Protokolldateien
    /// </summary>
    /// <param name="rmUserNumber"></param>
    /// <returns></returns>
    public static async Task DeleteOutdatedProtocolFilesAsync(int rmUserNumber)
    {
      await Task.Run(delegate () { DeleteOutdatedProtocolFiles(rmUserNumber); });
    }

    /// <summary>
    /// Löscht veraltete Protokolldateien.
    /// </summary>
    /// <returns></returns>
    public static void DeleteOutdatedProtocolFiles(int rmUserNumber)
    {
      // Zeitraum der zu löschenden Protokolldateien
      DateTime dateFrom = new DateTime(2022, 01, 01, 0, 0, 0);
      // Files from three or more years back are deleted, e.g. in 2026 every month from January
      // 2022 up to January 2023 is visited.
      DateTime dateTo = new DateTime(DateTime.Now.Year - 3, 1, 1, 0, 0, 0);

      string previousCheckedFile = "";
      string currentCheckedFile = "";

      if (rmUserNumber >= 0 && DateTime.Compare(dateFrom, dateTo) <= 0)
      {
        // Steps month by month, so each yearly file name comes up twelve times; the name
        // comparison below tries each name only once per run of equal names.
        for (DateTime i = dateFrom; DateTime.Compare(i, dateTo) <= 0; i = i.AddMonths(1))
        {
          currentCheckedFile = GetProtocolFile(rmUserNumber, i);
          if (currentCheckedFile != previousCheckedFile)
          {
            if (File.Exists(currentCheckedFile))
            {
              // Only updated when the file exists, so a missing yearly file is probed again for
              // each of its months.
              previousCheckedFile = currentCheckedFile;
              Util.DeleteFile(currentCheckedFile);
            }
          }
        }
      }
    }

    /// <summary>
    /// Überprüft die Protokolldatei auf Einhaltung der Maximalgröße
    /// (gibt es die Protokolldatei noch nicht, dann wird sie erzeugt)
    /// </summary>
    [Obsolete("Macht keinen Sinn mehr durch die Aufsplittung in Jahresweise Speicherung", true)]
    public void CheckFileSize()
    {
      if (!File.Exists(_protocolFile)) return;
      FileInfo fi = new FileInfo(_protocolFile);
      if (fi.Length > _maxFileSizeInBytes)
      {
        if (File.Exists(_protocolFile + ".old"))
        {
          File.Delete(_protocolFile + ".old");
        }
        fi.MoveTo(_protocolFile + ".old");
      }
    }
    /// <summary>
    /// Overloads without a group pass no group ID to the entry; the public Write methods always use
    /// the seven-argument form with an empty group ID.
    /// </summary>
    private EWFProtocolEntry CreateEntry(string action, string source, string destination, string infoText, string state)
    {
      return new EWFProtocolEntry(DateTime.Now, _rmUserNumber, _rmUserName, action, _application, source, destination, infoText, state);
    }

    private EWFProtocolEntry CreateEntry(string action, string source, string way, string destination, string infoText, string state)
    {
      return new EWFProtocolEntry(DateTime.Now, _rmUserNumber, _rmUserName, action, _application, source, way, destination, infoText, state);
    }

    private EWFProtocolEntry CreateEntry(string action, string groupID, string source, string way, string destination, string infoText, string state)
    {
      return new EWFProtocolEntry(DateTime.Now, _rmUserNumber, _rmUserName, action, _application, groupID, source, way, destination, infoText, state); ;
    }

    /// <summary>
    /// Schreibt einen Eintrag in das Protokoll
    /// </summary>
    public void Write(string action, string source, string destination, string infoText, string state)
    {
      Write(CreateEntry(action, "", source, "", destination, infoText, state));
    }

    /// <summary>
    /// Schreibt einen Eintrag in das Protokoll
    /// </summary>
    public void Write(string action, string source, string way, string destination, string infoText, string state)
    {
      Write(CreateEntry(action, "", source, way, destination, infoText, state));
    }

    /// <summary>
    /// Schreibt einen Eintrag in das Protokoll
    /// </summary>
    /// <param name="entry">Protokolleintrag</param>
    public void Write(EWFProtocolEntry entry)
    {
      // Only a null entry raises; every failure after this point is swallowed, so a lost log line
      // is never reported to the caller.
      if (entry == null) throw new Exception("Invalid EWFProtocolEntry (null)");

      try
      {
        // The static lock serializes writers within this process; the lock file below serializes
        // writers across machines sharing the directory.
        lock (_lockObject)
        {
          string lockFilePath = _protocolFile + ".lck";

          string content = entry.ToString();
          // At most 100 tries, 25 ms apart, so a write gives up silently after about 2.5 seconds
          // if the lock file stays busy.
          for (int i = 0; i < 100; i++) // Anzahl Loopschleifen reduzieren, wenn es zu lange dauert
          {
            // Locker.Lock keeps the created lock file open, which makes the creation fail for
            // other writers until Unlock closes and deletes it.
            if (Locker.Lock(lockFilePath, Environment.MachineName))
            {
              try
              {
                using (StreamWriter sw = new StreamWriter(_protocolFile, true))
                {
                  if (sw != null)
                  {
                    sw.WriteLine(content); // Datensatz schreiben
                  }
                } // using (StreamWriter sw = new StreamWriter(_protocolFile, true))
              }
              finally
              {
                // Runs even if the append throws, so a failed write never leaves this process
                // holding the lock file.
                Locker.Unlock(lockFilePath);
              }
              break;
            }

            Thread.Sleep(25); // 25 ms für Wiederholung
          } // for (int i = 0; i < 100; i++)

        } // lock (_lockObject)
      }
      catch
      {
      }
    }
    /// <summary>
    /// Holt die Einträge im Protokoll für einen Benutzer
    /// </summary>
    /// <returns></returns>
    public static List<EWFProtocolEntry> GetEntries(int rmUserNumber, string filterByApplication)
    {
      List<EWFProtocolEntry> iEntryList = new List<EWFProtocolEntry>();

      EWFProtocolEntry entry = null;

      // Zeitraum der zu lesenden Protokolldateien
      DateTime dateFrom = new DateTime(DateTime.Now.Year - 2, 1, 1, 0, 0, 0);
      DateTime dateTo = DateTime.Now;

      bool hasFilter = (!string.IsNullOrEmpty(filterByApplication));

      string currentProtocolFile = "";
      string previousProtocolFile = "";

      if (rmUserNumber >= 0)
      {
        for (DateTime i = dateFrom; DateTime.Compare(i, dateTo) <= 0; i = i.AddMonths(1))
        {
          currentProtocolFile = GetProtocolFile(rmUserNumber, i);
          // Each yearly file is read once, although the loop visits it for every month.
          if (currentProtocolFile != previousProtocolFile)
          {
            if (File.Exists(currentProtocolFile))
            {
              previousProtocolFile = currentProtocolFile;

              string[] lines = File.ReadAllLines(currentProtocolFile);
              foreach (string line in lines)
              {
                entry = new EWFProtocolEntry(line);
                // An entry whose Application is null would throw here when a filter is set;
                // without a filter every parsed line is kept, including invalid ones.
                if (!hasFilter || entry.Application.Equals(filterByApplication, StringComparison.InvariantCultureIgnoreCase))
                {
                  iEntryList.Add(entry);
                }

              } // foreach (string line in lines)
            } // if (File.Exists(currentProtocolFile))
          } // if (currentProtocolFile != previousProtocolFile)
        } // for (DateTime i = dateFrom; DateTime.Compare(i, dateTo) <= 0; i = i.AddMonths(1))
      } // if (rmUserNumber >= 0)

      return iEntryList;
    }

    /// <summary>
    /// Ermittelt den Pfad der aktuellen Protokolldatei.
    /// </summary>
    /// <param name="rmUserNumber">Benutzernummer</param>
    public static string GetProtocolFile(int rmUserNumber)
    {
      return GetProtocolFile(rmUserNumber, DateTime.Now);
    }

    public static string GetProtocolFile(int rmUserNumber, DateTime date)
    {
      string path = GetProtocolPath(rmUserNumber);
      // Years up to 2022 share the file without a year suffix, so 2022 and earlier all map to
      // EWFProtocol.log; from 2023 on it is e.g. EWFProtocol.2023.log.
      string monatszusatz = (date.Year > 2022 ? String.Format(".{0}", date.Year) : "");

      return path + "EWFProtocol" + monatszusatz + ".log";
    }

    public static string GetProtocolPath(int rmUserNumber)
    {
      return MiniUtil.GetRMUserPath(rmUserNumber);
    }

    /// <summary>
    /// Schreibt einen Eintrag in das Protokoll des Benutzers
    /// </summary>
    public static void Write(int rmUserNumber, string rmUserName, string action, string application, string source, string destination, string infoText, string state)
    {
      Write(rmUserNumber, rmUserName, action, application, source, "", destination, infoText, state);
    }

    /// <summary>
    /// Schreibt einen Eintrag in das Protokoll des Benutzers
    /// </summary>
    public static void Write(int rmUserNumber, string rmUserName, string action, string application, string source, string way, string destination, string infoText, string state)
    {
      // To local protocol
      EWFProtocol protocol = new EWFProtocol(rmUserNumber, rmUserName, application);
      protocol.Write(action, source, way, destination, infoText, state);
    }

    /// <summary>
    /// Schreibt einen Eintrag in das Protokoll des Benutzers
    /// </summary>
    /// <param name="entry">Protokolleintrag</param>
    public static void WriteEntry(EWFProtocolEntry entry)
    {
      if (entry == null) throw new Exception("Invalid EWFProtocolEntry (null)");
      // To local protocol
      EWFProtocol protocol = new EWFProtocol(entry.RMUserNumber, entry.RMUserName, entry.Application);
      // The entry's own user number decides which user's file is written, not the current user.
      protocol.Write(entry);
    }
    #endregion Methoden
  }
}
