/*
 * Keeps an in-memory key/value map loaded from a tab-separated text file, whose first line carries
 * the Default= and ZWahl= flags, and writes it back on request. The constructor loads the file
 * through init. init merges the file's entries into the map, raises collection-change
 * notifications and then starts a FileSystemWatcher that calls init again whenever the file
 * changes. Change notifications are handed to the framework's postEvent rather than raised
 * directly. save rebuilds the text from the flags and the map, backs up the old file and verifies
 * the write. Errors are logged, not thrown.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace talrevik.business.epostfach.core.Framework.Helper
{
  public class CRAMaskenDatei : INotifyCollectionChanged
  {
    /// <summary>
    /// Shared framework instance used for logging and for posting collection-change events.
    /// </summary>
    protected static CEPFFrameWork _theFW = CEPFFrameWork.getInstance();

    protected bool _bDefault = false;
    protected bool _bZiffernwahl = false;
    protected Dictionary<string, string> _dicLogicalName;
    protected System.IO.FileSystemWatcher _fileSystemWatcher;
    protected string _sMaskenFilePath = "";
    /// <summary>
    /// Encoding used when saving; init leaves it unchanged, and only init2 sets it from the file.
    /// </summary>
    protected System.Text.Encoding _enc = Encoding.Default;

    public CRAMaskenDatei(string sMaskenPath)
    {
      _dicLogicalName = new Dictionary<string, string>();
      init(sMaskenPath);
    }

    public bool Default
    {
      get
      {
        return _bDefault;
      }
    }

    public bool Ziffernwahl
    {
      get
      {
        return _bZiffernwahl;
      }
    }

    /// <summary>
    /// Returns an empty string for an unknown key instead of throwing.
    /// </summary>
    public string this[string sKey]
    {
      get
      {
        string sRet = "";
        if (_dicLogicalName.ContainsKey(sKey))
        {
          sRet = _dicLogicalName[sKey];
        }
        return sRet;
      }
    }

    /// <summary>
    /// Position lookup over the dictionary's enumeration order; returns an empty string when iIdx
    /// is at or beyond Count.
    /// </summary>
    public string this[int iIdx]
    {
      get
      {
        string sRet = "";
        if (_dicLogicalName.Count > iIdx)
        {
          sRet = _dicLogicalName.ElementAt(iIdx).Value;
        }
        return sRet;
      }
    }

    public int Count
    {
      get
      {
        return _dicLogicalName.Count();
      }
    }

    public string TheMaskenDatei
    {
      get { return _sMaskenFilePath; }
    }

    public event NotifyCollectionChangedEventHandler CollectionChanged;

    /// <summary>
    /// Same bound check as the int indexer, but returns the key instead of the value.
    /// </summary>
    public string getKey(int iIdx)
    {
      string sRet = "";
      if (iIdx < Count)
      {
        sRet = _dicLogicalName.ElementAt(iIdx).Key;
      }
      return sRet;
    }

    /// <summary>
    /// Removes by position in enumeration order and posts one Remove notification carrying that
    /// key.
    /// </summary>
    public void remove(int iIdx)
    {
      try
      {
        if (iIdx >= Count)
          return;

        var kv = _dicLogicalName.ElementAt(iIdx);
        _dicLogicalName.Remove(kv.Key);
        OnCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedAction.Remove, kv.Key);
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
    }

    public void remove(string sKey)
    {
      try
      {
        if (!_dicLogicalName.ContainsKey(sKey))
          return;

        _dicLogicalName.Remove(sKey);

        OnCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedAction.Remove, sKey);
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
    }

    /// <summary>
    /// Dictionary.Add throws on a duplicate key. That is caught and logged, so the existing value
    /// stays and no Add notification is raised.
    /// </summary>
    public void add(string sKey, string sValue)
    {
      try
      {
        _dicLogicalName.Add(sKey, sValue);
        OnCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedAction.Add, sKey);
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
    }

    public bool Exists(string sKey)
    {
      return _dicLogicalName.ContainsKey(sKey);
    }

    /// <summary>
    /// Writes to sDestFile, or to the file this instance was loaded from when no destination is
    /// given.
    /// </summary>
    public void save(string sDestFile = "")
    {
      try
      {
        var sb = new StringBuilder();
        string line;

        var def = Default ? "1" : "0";
        var ziff = Ziffernwahl ? "1" : "0";
        // Header line, for example Default=1;ZWahl=0 when Default is true and Ziffernwahl is
        // false; init reads it back with regexes.
        line = string.Format("Default={0};ZWahl={1}", def, ziff);
        sb.AppendLine(line);

        foreach (var kv in _dicLogicalName)
        {
          line = string.Format("{0}\t{1}", kv.Key, kv.Value);
          sb.AppendLine(line);
        }

        if (sb.ToString() != String.Empty)
        {
          string sDest = string.IsNullOrEmpty(sDestFile) ? TheMaskenDatei : sDestFile;
          // Waits for access to the destination with the given retry arguments; only Item1, which
          // tells whether access was obtained, is used.
          var tupFileAccess = FileUtils.TryGetAccess(sDest, 20, 200);

          if (tupFileAccess.Item1)
          {
            // Keeps the previous content as a .bak file beside the destination and overwrites any
            // older backup. If the destination does not exist, Copy throws, the catch logs it and
            // nothing is written.
            File.Copy(sDest, sDest + ".bak", true);

            File.WriteAllText(sDest, sb.ToString(), _enc);

            int _MaxRetries = 3;

            var nRetry = 0;
            // Reads the file back and rewrites it while the content differs. With _MaxRetries 3
            // and the <= test, nRetry runs 0 through 3, so at most four extra writes happen, each
            // followed by a 250 ms pause.
            while (nRetry <= _MaxRetries &&
                  File.ReadAllText(sDest) != sb.ToString())
            {
              _theFW.logInfo(this, "!!! re-try saving msk-file (file was empty)");
              File.Copy(sDest, sDest + ".bak", true);
              File.WriteAllText(sDest, sb.ToString(), _enc);
              nRetry = nRetry + 1;
              System.Threading.Thread.Sleep(250);
            }
          }
          else
          {
            _theFW.logInfo(this, "Couldnt get acces for file: " + sDest);
          }
        }
        else
        {
          _theFW.logInfo(this, "!!! msk-file text was empty, aborted copy/bak write");
        }
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
    } //save

    /// <summary>
    /// Reloads from disk by merging into the existing map rather than rebuilding it; the watcher
    /// calls this on every change.
    /// </summary>
    protected void init(string sMaskenPath)
    {
      _theFW.funcIn(this, sMaskenPath);
      try
      {
        if (!File.Exists(sMaskenPath))
          return;
        releaseFileWatcher();

        // The encoding is detected per file here for reading only.
        var items = File.ReadAllLines(sMaskenPath, CStaticMisc.getTextEncoding(sMaskenPath));
        if (items.Any())
        {
          var firstLine = items.First();
          // Only the first digit after each flag name counts, and only 1 sets the flag. When a
          // flag is missing from the first line, its previous value is kept.
          Regex reDefault = new Regex("Default=(\\d)", RegexOptions.IgnoreCase);
          if (reDefault.IsMatch(firstLine))
          {
            var m = reDefault.Matches(firstLine);
            _bDefault = m[0].Groups.Count > 0 && m[0].Groups[1].Value == "1";
          }
          reDefault = new Regex("ZWahl=(\\d)", RegexOptions.IgnoreCase);
          if (reDefault.IsMatch(firstLine))
          {
            var m = reDefault.Matches(firstLine);
            _bZiffernwahl = m[0].Groups.Count > 0 && m[0].Groups[1].Value == "1";
          }

          var mskItems = new Dictionary<string, string>();
          // Every line containing a tab is split on tabs and its first two fields are taken; the
          // header has no tab and is skipped. A key repeated in the file makes ToDictionary throw,
          // which aborts the reload before the map is touched and is logged.
          mskItems = items.Where(l => l.Contains("\t")).Select(l => {
                            string[] splitted = l.Split("\t".ToCharArray());
                            string key = splitted[0];
                            string value = splitted[1];
                            return new KeyValuePair<string, string>(key, value);
                         }).ToDictionary(item => item.Key, item => item.Value);

          // Keys gone from the file are removed and new keys are added, each group reported in one
          // notification. Existing keys keep their old values even if the file changed them.
          // Example: map {A, B} and file {B, C} give Remove [A] and Add [C].
          var removeRange = _dicLogicalName.Keys.Where(key => !mskItems.ContainsKey(key)).ToList();
          foreach (var key in removeRange)
          {
            _dicLogicalName.Remove(key);
          }
          if (removeRange.Count > 0)
          {
            OnCollectionChanged(NotifyCollectionChangedAction.Remove, removeRange);
          }

          var addRange = mskItems.Keys.Where(key => !_dicLogicalName.ContainsKey(key)).ToList();
          foreach (var key in addRange)
          {
            _dicLogicalName.Add(key, mskItems[key]);
          }
          if (addRange.Count > 0)
          {
            OnCollectionChanged(NotifyCollectionChangedAction.Add, addRange);
          }
        }
        // Path and watcher are set even when the file has no lines, so later edits are still
        // picked up.
        _sMaskenFilePath = sMaskenPath;
        initFileWatcher();
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
      finally
      {
        _theFW.funcOut(this);
      }
    } //init

    /// <summary>
    /// Alternative loader using scanf-style parsing. It sets _enc from the file and adds each line
    /// with Add instead of merging, so a line that fails to parse or repeats a key is skipped by
    /// the per-line catch.
    /// </summary>
    protected void init2(string sMaskenPath)
    {
      _theFW.funcIn(this, sMaskenPath);
      try
      {
        if (!File.Exists(sMaskenPath))
          return;
        releaseFileWatcher();

        _enc = CStaticMisc.getTextEncoding(sMaskenPath);
        CSScanF oFmt;
        using (FileStream fileStream = File.Open(sMaskenPath, FileMode.Open, FileAccess.Read, FileShare.Read))
        {
          StreamReader sr = new StreamReader(fileStream, _enc);
          oFmt = new CSScanF();
          string line;

          if (!sr.EndOfStream)
          {
            //Default;ZWahl:
            try
            {
              line = sr.ReadLine();
              oFmt.Parse(line, "Default=%d;ZWahl=%d");
              if (oFmt.Results.Count > 0)
              {
                _bDefault = ((int)oFmt.Results[0]) == 1;
              }
              if (oFmt.Results.Count > 1)
              {
                _bZiffernwahl = ((int)oFmt.Results[1]) == 1;
              }
            }
            catch (Exception)
            {
            }
          }

          string sLogicalName, sKey;
          int nCount = 0;
          while (!sr.EndOfStream)
          {
            try
            {
              oFmt.Results.Clear();
              line = sr.ReadLine();
              oFmt.Parse(line, "%s\t%s\n");
              // A missing field falls back to the count of lines added so far, as text. For
              // example, after two successful lines the fallback is "2".
              sLogicalName = oFmt.Results.Count > 0 ? (string)oFmt.Results[0] : nCount.ToString();
              sKey = oFmt.Results.Count > 1 ? (string)oFmt.Results[1] : nCount.ToString();

              _dicLogicalName.Add(sLogicalName, sKey);
              nCount++;
            }
            catch (Exception)
            {
            }
          }
          oFmt = null;
          sr.Close();
        }
        _sMaskenFilePath = sMaskenPath;
        initFileWatcher();
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
      finally
      {
        _theFW.funcOut(this);
      }
    } //init2

    /// <summary>
    /// Watches only this file's name in its directory. The old watcher is disposed first, so one
    /// instance never holds two watchers.
    /// </summary>
    protected void initFileWatcher()
    {
      releaseFileWatcher();
      _fileSystemWatcher = new System.IO.FileSystemWatcher(Path.GetDirectoryName(_sMaskenFilePath), Path.GetFileName(_sMaskenFilePath));
      _fileSystemWatcher.Changed += _fileSystemWatcher_Changed;
      _fileSystemWatcher.EnableRaisingEvents = true;
    }

    protected void releaseFileWatcher()
    {
      if (_fileSystemWatcher != null)
      {
        _fileSystemWatcher.Dispose();
        _fileSystemWatcher = null;
      }
    }

    protected virtual void OnCollectionChanged(NotifyCollectionChangedAction action,
                             object changedItem)
    {
      if (CollectionChanged != null)
      {
        // Sender and arguments are packed into an array for the framework's postEvent instead of
        // invoking the handlers directly.
        _theFW.postEvent(CollectionChanged,
                         new object[] { this,
                                          new NotifyCollectionChangedEventArgs(action, changedItem) });
      }
    }
    protected virtual void OnCollectionChanged(NotifyCollectionChangedAction action,
                                               System.Collections.IList changedItems)
    {
      if (CollectionChanged != null)
      {
        _theFW.postEvent(CollectionChanged,
                         new object[] { this,
                                          new NotifyCollectionChangedEventArgs(action, changedItems) });
      }
    }

    /// <summary>
    /// Runs on a watcher thread and reloads the changed file in place. init disposes and recreates
    /// this watcher as part of the reload.
    /// </summary>
    private void _fileSystemWatcher_Changed(object sender, FileSystemEventArgs e)
    {
      CEPFFrameWork theFW2 = CEPFFrameWork.getInstance();
      theFW2.funcIn(this, e.FullPath);
      init(e.FullPath);
      theFW2.funcOut(this);
    }

  } //CRAMaskenDatei
} //ns
