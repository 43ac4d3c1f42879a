using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.IO;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  // -------------------------------------------------------------------------------------
  //
  // CFileGrabber
  //
  // Beschreibung:
  //  grabbt Dateien aus einem Verzeichnis anhand eines Patterns und listet deren
  //  Verzeichnis und Dateinamen in einer Liste auf.
  //
  // -------------------------------------------------------------------------------------
  public class CFileGrabber : List<string>
  {
    // -----------------------------------------------------------------------------------
    //
    // Konstruktion
    //
    public CFileGrabber(string sDirectory, string sGrabPattern, string sRegexFilter, string sRegexNotFilter)
      : base()
    {
      TheDirectory = sDirectory;
      TheGrabPattern = sGrabPattern;
      if (String.IsNullOrEmpty(TheDirectory)) 
        TheDirectory = ".";
      if (String.IsNullOrEmpty(TheGrabPattern))
        TheGrabPattern = "*.*";
      
      TheRegexFilter = sRegexFilter;
      TheRegexNotFilter = sRegexNotFilter;
    }

    // grabs at once (top directory only), so the list can be used directly
    public CFileGrabber(string sDirectory, string sGrabPattern)
      : this(sDirectory, sGrabPattern, string.Empty, string.Empty)
    {
      start();
    }

    public CFileGrabber():
      base()
    {
      TheDirectory = ".";
      TheGrabPattern = "*.*";
    }

    // -----------------------------------------------------------------------------------
    //
    // start
    //  starten der Grabben mit TopDirOnly = true
    public void start()
    {
      start(true);
    }
    //
    //  parameter:  1.) bTopDirOnly = true # nur im Top-Verzeichnis sonst auch Sub-Verzeichnisse
    //
    //  parameter:  1.) addDirectoryToFilname = false # nur die Dateinamen ohne Verzeichnis
    public void start(bool addDirectoryToFilname, bool bTopDirOnly = true)
    {
      start(bTopDirOnly);
      if (!addDirectoryToFilname)
        for (int i = 0; i < Count; i++)
          this[i] = Path.GetFileName(this[i]);
    }

    public void start(bool bTopDirOnly)
    {
      Clear();
      // zu greifende DATEIEN im gewünschten Directory grabben
      string[] arrEntriesFound = Directory.GetFiles(TheDirectory, TheGrabPattern, bTopDirOnly ? SearchOption.TopDirectoryOnly : SearchOption.AllDirectories);

      // den Regex-Filter berücksichtigen
      Regex notFilter = null;
      Regex filter = null;
      if (!String.IsNullOrEmpty(TheRegexNotFilter))
      {
        notFilter = new Regex(TheRegexNotFilter);
      }
      if (!String.IsNullOrEmpty(TheRegexFilter))
      {
        filter = new Regex(TheRegexFilter);
      }

      // jetzt sind die wirklich grabbbaren FILES im aktuellen Directory
      foreach (var p in arrEntriesFound)
      {
        string fileName = p;
        if ((filter == null) || filter.IsMatch(fileName))
        {
          if ((notFilter == null) || !notFilter.IsMatch(fileName))
          {
            Add(fileName);
          }
        }
      }
    }

    // -------------------------------------------------------------------------------------
    //
    // startGrabDir
    //  starten der Grabben mit TopDirOnly = true
    public void startGrabDir()
    {
      startGrabDir(true);
    }
    //
    //  parameter:  1.) bTopDirOnly = true # nur im Top-Verzeichnis sonst auch Sub-Verzeichnisse
    //
    public void startGrabDir(bool bTopDirOnly)
    {
      Clear();
      // grabbt die DIRECTORIES im gewünschten Directory
      string[] arrEntriesFound = Directory.GetDirectories(TheDirectory, TheGrabPattern, bTopDirOnly ? SearchOption.TopDirectoryOnly : SearchOption.AllDirectories);

      // den Regex-Filter berücksichtigen
      Regex notFilter = null;
      Regex filter = null;
      if (!String.IsNullOrEmpty(TheRegexNotFilter))
      {
        notFilter = new Regex(TheRegexNotFilter);
      }
      if (!String.IsNullOrEmpty(TheRegexFilter))
      {
        filter = new Regex(TheRegexFilter);
      }

      // jetzt sind die wirklich grabbbaren DIRECTORIES im aktuellen Directory
      foreach (var p in arrEntriesFound)
      {
        string fileName = p;
        if ((filter == null) || filter.IsMatch(fileName))
        {
          if ((notFilter == null) || !notFilter.IsMatch(fileName))
          {
            Add(fileName);
          }
        }
      }
    }

    // ------------------------------------------------------------------------------
    //
    // startAndSortByCreationDate
    //   Beschreibung:
    //    sortiert die geladenen Dateien nach der LastWriteTime,
    //    beginnend mit der ältesten Datei.
    //
    public void startAndSortByCreationDate()
    {
      Clear();
        DirectoryInfo dirInf = new DirectoryInfo(TheDirectory);
        FileInfo[] fileInfo = dirInf.GetFiles(TheGrabPattern, SearchOption.TopDirectoryOnly);
        // ab hier wird nach LastWriteTime aufsteigend sortiert
        Array.Sort(fileInfo, (x, y) => DateTime.Compare(x.LastWriteTime, y.LastWriteTime));
        
        // den Regex-Filter berücksichtigen
        Regex notFilter = null;
        Regex filter = null;
        if (!String.IsNullOrEmpty(TheRegexNotFilter))
        {
          notFilter = new Regex(TheRegexNotFilter);
        }
        if (!String.IsNullOrEmpty(TheRegexFilter))
        {
          filter = new Regex(TheRegexFilter);
        }

        // jetzt sind die wirklich grabbbaren FILES im aktuellen Directory sortiert 
        foreach (var p in fileInfo)
        {
          if ((filter == null) || filter.IsMatch(p.Name))
          {
            if ((notFilter == null) || !notFilter.IsMatch(p.Name))
            {
              Add(p.FullName);
            }
          }
        }
    }

    //
    //  parameter:  1.) bTopDirOnly = true # nur im Top-Verzeichnis sonst auch Sub-Verzeichnisse
    //
    public void startAndSortByName(bool bTopDirOnly)
    {
      Clear();
      DirectoryInfo dirInf = new DirectoryInfo(TheDirectory);
      FileInfo[] fileInfo = dirInf.GetFiles(TheGrabPattern, bTopDirOnly ? SearchOption.TopDirectoryOnly : SearchOption.AllDirectories);
      // ab hier wird nach FILENAME aufsteigend sortiert
      Array.Sort(fileInfo, (x, y) => StringComparer.OrdinalIgnoreCase.Compare(x.Name, y.Name));

      // den Regex-Filter berücksichtigen
      Regex notFilter = null;
      Regex filter = null;
      if (!String.IsNullOrEmpty(TheRegexNotFilter))
      {
        notFilter = new Regex(TheRegexNotFilter);
      }
      if (!String.IsNullOrEmpty(TheRegexFilter))
      {
        filter = new Regex(TheRegexFilter);
      }

      // jetzt sind die wirklich grabbbaren FILES im aktuellen Directory sortiert 
      foreach (var p in fileInfo)
      {
        if ((filter == null) || filter.IsMatch(p.Name))
        {
          if ((notFilter == null) || !notFilter.IsMatch(p.Name))
          {
            Add(p.FullName);
          }
        }
      }
    }

    // ---------------------------------------------------------------------------------
    //
    // TheDirectory
    //  get | set
    //   das aktuelle Ausgangsverzeichnis für das Grabbing
    public string TheDirectory { get; set; }


    // ---------------------------------------------------------------------------------
    //
    // TheGrabPattern
    //  get | set
    //   das aktuelle Grabbing-Pattern für das Grabbing
    public string TheGrabPattern { get; set; }

    public string TheRegexFilter { get; set; }

    public string TheRegexNotFilter { get; set; }

  }
}
