using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace galvolin.ui
{
  /// <summary>
  /// Statische Klasse, die die statischen Funktionen zum Abfragen der Datenquellen enthält
  /// </summary>
  public static class DataSources
  {
    #region Embedded Classes

    /// <summary>
    /// Klasse für ein BKCombo-Item
    /// </summary>
    public class BKComboItem
    {
      /// <summary>
      /// Anzeigetext des Briefkopfes
      /// </summary>
      public string Text;
      /// <summary>
      /// Nummer des Briefkopfes
      /// </summary>
      public int BKNr;
      /// <summary>
      /// bei true existieren zu diesem Briefkopf eine WBK und eine BK-Datei
      /// </summary>
      public bool WBKuBK;
      /// <summary>
      /// Gibt den Anzeigetext des Briefkopfes zurück
      /// </summary>
      /// <returns></returns>
      public override string ToString()
      {
        return Text;
      }
    }
    /// <summary>
    /// gibt die Liste aller vorhandenen BK-Itmes zurück
    /// </summary>
    /// <returns></returns>
    public static List<BKComboItem> GetBKList(bool briefdatei)
    {
      // Returns null when neither the pool nor the data path has any letterhead files. Any other
      // error is logged and a list, possibly partial, is returned.
      List<BKComboItem> tmplist = new List<BKComboItem>();

      try
      {
        string[] wbklst = null, bklst = null;
        string status_path = Path.Combine(RA.PoolPath, "STANDARD");

        if (Directory.Exists(status_path))
        {
          bklst = Directory.GetFiles(status_path, "BK*.RTF");
          wbklst = Directory.GetFiles(status_path, "BRIEFK*.WBK");
        }

        // The pool folder is used only if it exists and has at least one file. Otherwise the data
        // path is tried, and status_path then points there for the existence checks below.
        if (bklst == null || wbklst == null || (bklst.Length == 0 && wbklst.Length == 0))
        {
          status_path = Path.Combine(RA.DatPath, "STANDARD");
          if (Directory.Exists(status_path))
          {
            bklst = Directory.GetFiles(status_path, "BK*.RTF");
            wbklst = Directory.GetFiles(status_path, "BRIEFK*.WBK");
          }
        }

        if (bklst == null || wbklst == null || (bklst.Length == 0 && wbklst.Length == 0))
          return null;

        // Each .WBK file adds one entry. The display text comes from the first "bem=" line within
        // the first 16 lines, otherwise "Briefkopf <n>".
        foreach (var akt_wbk in wbklst)
        {
          try
          {
            var wbkinhalt = File.ReadAllLines(akt_wbk, Encoding.Default);
            var aktitem = new BKComboItem();
            aktitem.BKNr = getBKNummer(Path.GetFileNameWithoutExtension(akt_wbk));
            aktitem.Text = "Briefkopf " + aktitem.BKNr.ToString();
            int j = 0;
            foreach (var sLine in wbkinhalt)
            {
              if (sLine.ToLower().StartsWith("bem="))
              {
                aktitem.Text = sLine.Substring(4);
                break;
              }
              else
              { //Abbruch nach 15 Zeilen
                j++;
                if (j > 15) break;
              }
            }
            aktitem.WBKuBK = File.Exists(status_path + "\\BK" + aktitem.BKNr.ToString() + ".RTF");
            tmplist.Add(aktitem);
          }
          catch (Exception e)
          {
            Logger.AppendEx(e);
          }
        }
        // An .RTF letterhead is added only when no matching .WBK exists, so each number appears
        // once.
        foreach (var akt_wbk in bklst)
        {
          try
          {
            var aktitem = new BKComboItem();
            aktitem.BKNr = getBKNummer(Path.GetFileNameWithoutExtension(akt_wbk));
            aktitem.Text = "Briefkopf " + aktitem.BKNr.ToString();
            aktitem.WBKuBK = File.Exists(status_path + "\\BRIEFK" + aktitem.BKNr.ToString() + ".WBK");
            if (!aktitem.WBKuBK)
            {
              tmplist.Add(aktitem);
            }
          }
          catch (Exception e)
          {
            Logger.AppendEx(e);
          }
        }
      }
      catch (Exception e)
      {
        Logger.AppendEx(e);
      }

      // Sorted by number; entries whose number could not be read have -1 and come first.
      return tmplist
        .OrderBy(pi => pi.BKNr)
        .ToList();
    }
    /// <summary>
    /// Skips the first two characters and collects all digits after them, so "BRIEFK12" gives
    /// "IEFK12" and 12, and "BK3" gives 3. If there are no digits, it returns -1.
    /// </summary>
    private static int getBKNummer(string fileName)
    {
      try
      {
        string zahl = "";
        fileName = fileName.Substring(2);
        foreach (char z in fileName)
        {
          if (z >= '0' && z <= '9')
            zahl += z;
        }
        return int.Parse(zahl);
      }
      catch (Exception)
      {
        return -1;
      }
    }


    /// <summary>
    /// Klasse für ein Formular-ComboItem
    /// </summary>
    public class FormularComboItem
    {
      /// <summary>
      /// Anzeigetext für das Formular
      /// </summary>
      public string Text;
      /// <summary>
      /// Dateipfad
      /// </summary>
      public string FilePath;
      /// <summary>
      /// Anzeigetext zurückgeben
      /// </summary>
      /// <returns></returns>
      public override string ToString()
      {
        return Text;
      }
    }
    /// <summary>The sub folder of that name in any case (file systems that tell cases apart).</summary>
    private static string FolderOf(string parent, string name)
    {
      return Directory.Exists(parent) ? Directory.GetDirectories(parent).FirstOrDefault(d => string.Equals(Path.GetFileName(d), name, StringComparison.OrdinalIgnoreCase)) ?? Path.Combine(parent, name) : Path.Combine(parent, name);
    }

    /// <summary>
    /// gibt die Liste aller vorhandenen Formular-Itmes zurück
    /// </summary>
    /// <returns></returns>
    public static List<FormularComboItem> GetFormularList(string extension)
    {
      // Throws if either FORMULAR folder is missing, because Directory.GetFiles is called without
      // a check.
      var tmplist = new List<FormularComboItem>();

      // Dateinamen vom Benutzerverzeichnis
      string[] localFiles = Directory.GetFiles(FolderOf(RA.PoolPath, "FORMULAR"), "*." + extension);
      // Dateinamen vom global Verzeichnis
      string[] globalFiles = Directory.GetFiles(FolderOf(RA.DatPath, "FORMULAR"), "*." + extension);

      string[] files;

      // Wenn im Benutzerverzeichnis Dateien vorhanden sind
      if (localFiles != null && localFiles.Length > 0)
      {
        if (globalFiles != null && globalFiles.Length > 0)
        {
          // A form in the pool's folder stands for the global one of the same file name.
          files = localFiles.Concat(globalFiles.Where(g => !localFiles.Any(l => string.Equals(Path.GetFileName(l), Path.GetFileName(g), StringComparison.OrdinalIgnoreCase)))).ToArray();
        }
        else
        {
          files = new string[localFiles.Length];
          for (int i = 0; i < localFiles.Length; i++)
          {
            files[i] = localFiles[i];
          }
        }
      }
      else
      {
        files = new string[globalFiles.Length];
        for (int i = 0; i < globalFiles.Length; i++)
        {
          files[i] = globalFiles[i];
        }
      }

      foreach (var filename in files)
      {
        // Only files that contain a "bem=" line with text after it appear; the first such line is
        // used as the label.
        string[] content = File.ReadAllLines(filename, Encoding.Default);

        foreach (var line in content)
        {
          // A line of just "bem=" is skipped because its length must be greater than 4.
          if (line.Length > 4 && line.Substring(0, 4).ToLower() == "bem=")
          {
            var item = new FormularComboItem
            {
              Text = line.Substring(4),
              FilePath = filename
            };
            tmplist.Add(item);
            break;
          }
        }
      }
      return tmplist;
    }
    #endregion
    static List<FormularTyp> _formular_typen_liste;
    /// <summary>
    /// Liste der FormularTypen holen
    /// </summary>
    /// <returns></returns>
    public static List<FormularTyp> GetFormularTypenListe()
    {
      // The list is built once and cached for the process lifetime, so later edits to the INI file
      // are not seen. It is not built in a thread-safe way.
      if (_formular_typen_liste == null)
      {
        _formular_typen_liste = new List<FormularTyp>();
        // The empty entry always comes first, with Id 0.
        _formular_typen_liste.Add(FormularTyp.Empty);
        IniFile ini = new IniFile(Path.Combine(RA.PoolPath, "BENUTZER", "FORMULAR", "FORMULAR.INI"));
        // Sections Arg0 to Arg99 and Arg-0 to Arg-99 are read. A section is used only if it has
        // both a target extension and a caption. Negative sections get a negative Id, but Arg-0
        // gives Id 0, the same as Arg0.
        for (int i = 0; i < 100; i++)
        {
          string aExt = ini.Read("Arg" + i.ToString(), "ZielExtention", "");
          if (!string.IsNullOrEmpty(aExt))
          {
            string aCap = ini.Read("Arg" + i.ToString(), "Caption", "");
            if (!string.IsNullOrEmpty(aCap))
            {
              _formular_typen_liste.Add(new FormularTyp(aCap, aExt, i));
            }
          }
          string aExtNeg = ini.Read("Arg-" + i.ToString(), "ZielExtention", "");
          if (!string.IsNullOrEmpty(aExtNeg))
          {
            string aCapNeg = ini.Read("Arg-" + i.ToString(), "Caption", "");
            if (!string.IsNullOrEmpty(aCapNeg))
            {
              _formular_typen_liste.Add(new FormularTyp(aCapNeg, aExtNeg, -i));
            }
          }
        }
      }
      return _formular_typen_liste;
    }
    /// <summary>
    /// Klasse für einen FormularTyp
    /// </summary>
    [Serializable()]
    public class FormularTyp
    {
      private string _name;
      private string _extension;
      private int _id;
      public FormularTyp(string name, string extension, int id)
      {
        _name = name;
        _extension = extension;
        _id = id;
      }
      /// <summary>
      /// Name des Typs
      /// </summary>
      public string Name
      {
        get
        {
          return _name;
        }
      }
      /// <summary>
      /// Extension des Typs
      /// </summary>
      public string Extension
      {
        get
        {
          return _extension;
        }
      }
      /// <summary>
      /// Kennung des Typs
      /// </summary>
      public string Arg
      {
        get
        {
          // For a negative Id this gives a name like "Arg-3", which matches the section name it
          // was read from.
          return "Arg" + _id.ToString();
        }
      }
      /// <summary>
      /// ID des Typs
      /// </summary>
      public int Id
      {
        get
        {
          return _id;
        }
      }
      /// <summary>
      /// Aufrufbarer Name des Typs
      /// </summary>
      /// <returns></returns>
      public override string ToString()
      {
        return _name;
      }
      private static FormularTyp _empty;
      /// <summary>
      /// statischer Konstruktor für den leeren Eintrag
      /// </summary>
      public static FormularTyp Empty
      {
        get
        {
          // Created lazily, so all callers share one instance; comparing by reference works for
          // the empty entry.
          if (_empty == null)
          {
            _empty = new FormularTyp("(kein)", "-", 0);
          }
          return _empty;
        }
      }
    }
  }
}
