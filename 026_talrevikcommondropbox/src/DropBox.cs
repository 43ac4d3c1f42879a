/*
 * Keeps one process-wide Dropbox connection in static state. The OAuth token and secret are loaded
 * from a per-user config file. If they are missing, a wizard dialog runs, and its callback trades
 * the request token for an access token and saves it. Public entry points such as Connect,
 * GetQuotaInfo and IsChangedRemote set up the config path and client lazily, and on most failures
 * they clear both the credentials and the client so the next call starts over. Change detection
 * either asks the local Dropbox program for a file's sync status or waits on a remote metadata
 * request whose callbacks set two shared flags. The local Dropbox folder is found by reading the
 * desktop app's own data files.
 */
using DropNet;
using DropNet.Exceptions;
using DropNet.Models;
using Newtonsoft.Json.Linq;
using talrevik.common.dropbox.Controller;
using talrevik.common.dropbox.Properties;
using talrevik.common.dropbox.View;
using talrevik.common.dropbox.View.Events;
using galvolin.common.xptrace;
using galvolin.common.contracts;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Windows;

namespace talrevik.common.dropbox
{
  public class DropBox
  {
    /// <summary>
    /// Shared by every static method; null means not connected, and Connect builds a new client
    /// only while this is null.
    /// </summary>
    private static DropNetClient _client = null;
    private static string _token = String.Empty;    // oauth_token
    private static string _secret = String.Empty;   // oauth_token_secret
    /// <summary>
    /// Stays empty until InitializeConfig runs; IsAppRegistered treats an empty value as a sign
    /// that the config has not been loaded yet.
    /// </summary>
    private static string _filePathToConfig = String.Empty;

    public const string APP_NAME   = "rm cloudsync";
    private const string APP_APIKEY = "YOUR_APP_KEY";
    private const string APP_SECRET = "YOUR_APP_SECRET";

    /// <summary>
    /// Holds the last metadata hash seen for each path, filled by the success callback;
    /// IsChangedRemote sends the stored hash with its next request.
    /// </summary>
    private static Dictionary<string, string> _filePathHashes;
    private static Dictionary<string, long> _filePathBytes;
    private static Dictionary<string, string> FilePathHashes
    {
      get 
      {
        if (_filePathHashes == null)
        {
          _filePathHashes = new Dictionary<string, string>();
        }

        return _filePathHashes;
      }
    }

    private static Dictionary<string, long> FilePathBytes
    {
      get 
      {
        if (_filePathBytes == null)
        {
          _filePathBytes = new Dictionary<string, long>();
        }
        
        return _filePathBytes;
      }
    }
        
    /// <summary>
    /// Written by the metadata callbacks and polled by IsChangedRemote; because they are plain
    /// static fields, concurrent remote checks would share them.
    /// </summary>
    private static bool _isChangedResultReceived;
    private static bool _hasChanged;

    private static XPTrace _xpTrace = null;
    private static XPTrace XpTrace 
    {
      get
      {
        if (_xpTrace == null)
        {
          _xpTrace = new XPTrace("talrevik..DropBox", XPtraceAssemblyDebug.Dropbox);
        }

        return _xpTrace;
      }
    }

    /// <summary>
    /// Compares process names in lower case against "dropbox" and returns at the first match.
    /// </summary>
    public static bool IsDropBoxRunning()
    {
      foreach (var process in Process.GetProcesses())
      {
        if (process.ProcessName.ToLower() == "dropbox")
        {
          return true;
        }
      }

      return false;
    }

    /// <summary>
    /// Tries three sources in order and stops at the first that gives a non-empty path. First the
    /// config table in config.db, read only while the app runs. Then the second line of host.db,
    /// read as Base64-encoded UTF-8. Then the personal path and after it the business path in
    /// info.json, looked up under roaming and otherwise local app data. Each stage logs and
    /// swallows its own errors, and an empty result means no source succeeded.
    /// </summary>
    public static string GetDropBoxDataPath()
    {
      string location = String.Empty;

      // In %appdata%\Dropbox\config.db
      try
      {
        if (IsDropBoxRunning())
        {
          using(var conn = new SQLiteConnection())
          {
            var path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Dropbox", "config.db");

            conn.ConnectionString = "Data Source=" + path;
            conn.Open();

            if (conn.State == ConnectionState.Open)
            {
              using(var cmdDropboxPath = new SQLiteCommand(conn))
              {
                cmdDropboxPath.CommandText = "SELECT TRIM(value) FROM config WHERE key='dropbox_path';";

                using(SQLiteDataReader reader = cmdDropboxPath.ExecuteReader())
                {
                  // If no row matches, reading reader[0] throws and the catch below takes over,
                  // which leaves location empty for the host.db attempt.
                  reader.Read();

                  location = reader[0].ToString();

                  reader.Close();
                }
              }

              conn.Close();
            }
          }
        }
      }
      catch(Exception ex)
      {
        MonitorAndPrint("GetDropBoxDataPath", "ERR (config)", String.Empty, ex.Message);
      }

      // In %appdata%\Dropbox\host.db
      if (String.IsNullOrEmpty(location))
      {
        try
        {
          string filePathHostDb = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Dropbox", "host.db");

          if (File.Exists(filePathHostDb))
          {
            // Index 1 is the second line; a file with only one line throws and is logged as a host
            // error.
            string base64 = File.ReadAllText(filePathHostDb).Split("\n".ToCharArray())[1];

            location = Encoding.UTF8.GetString(Convert.FromBase64String(base64));
          }
        }
        catch(Exception ex)
        {
          MonitorAndPrint("GetDropBoxDataPath", "ERR (host)", String.Empty, ex.Message);
        }
      }

      // In %appdata%\Dropbox\info.json
      if (String.IsNullOrEmpty(location))
      {
        try
        {
          string filePathInfoJson = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Dropbox", "info.json");
           
          if(!File.Exists(filePathInfoJson)) 
          {
            filePathInfoJson = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Dropbox", "info.json");
          }

          if(File.Exists(filePathInfoJson))
          {
            var jObject = JObject.Parse(File.ReadAllText(filePathInfoJson));
            if (jObject.HasValues)
            {
              try
              {
                // If there is no personal entry, the indexer yields null, the chained lookup
                // throws, and the business entry is tried next.
                location = jObject["personal"]["path"].ToString();
              }
              catch(Exception ex)
              {
                MonitorAndPrint("GetDropBoxDataPath", "ERR (personal)", String.Empty, ex.Message);
              }

              try
              {
                if (String.IsNullOrEmpty(location))
                {
                  location = jObject["business"]["path"].ToString();
                }
              }
              catch(Exception ex)
              {
                MonitorAndPrint("GetDropBoxDataPath", "ERR (business)", String.Empty, ex.Message);
              }
            }
          }
        }
        catch(Exception ex)
        {
          MonitorAndPrint("GetDropBoxDataPath", "ERR (info)", String.Empty, ex.Message);
        }
      }

      return location;
    }

    /// <summary>
    /// Reverses WriteConfig's transform: char i equals 255 minus file byte (length-1-i). Example:
    /// file bytes {0x9D, 0xFF, 0x9E} become 'a', NUL, 'b', which split into token "a" and secret
    /// "b". Only an exact split into two parts is accepted; otherwise the in-memory values are
    /// kept.
    /// </summary>
    private static void ReadConfig()
    {
      try
      {
        byte revByte = 255;

        if (!String.IsNullOrEmpty(_filePathToConfig) && File.Exists(_filePathToConfig))
        {
          byte[] inputData = File.ReadAllBytes(_filePathToConfig);

          char[] chars = new char[inputData.Length];

          for(int i = 0; i < inputData.Length; i++)
          {
            chars[i] = (char)(revByte - inputData[inputData.Length - 1 - i]);
          }

          string[] config = new String(chars).Split('\0');

          if (config.Length == 2)
          {
            _token = config[0];
            _secret = config[1];
          }
        }
      }
      catch(Exception ex)
      {
        MonitorAndPrint("ReadConfig", "ERR", String.Empty, ex.Message);

        ResetCredentials();
      }
    }

    /// <summary>
    /// Writes token, a NUL separator and secret in reverse order, with each char stored as 255
    /// minus its value in one byte. An empty pair writes the single byte 0xFF, which ReadConfig
    /// turns back into two empty parts.
    /// </summary>
    private static void WriteConfig()
    {
      try
      {
        if (!String.IsNullOrEmpty(_filePathToConfig))
        {
          byte revByte = 255;

          char[] buffer = (_token + '\0' + _secret).ToCharArray();
          byte[] outputData = new byte[buffer.Length];

          for(int i = 0; i < buffer.Length; i++)
          {
            outputData[i] = (byte)(revByte - buffer[buffer.Length - 1 - i]);
          }

          File.WriteAllBytes(_filePathToConfig, outputData);
        }
      }
      catch(Exception ex)
      {
        MonitorAndPrint("WriteConfig", "ERR", String.Empty, ex.Message);

        ResetCredentials();
      }
    }

    /// <summary>
    /// Makes sure the selvolio\config folder exists under roaming app data and points
    /// _filePathToConfig at its db file; any failure here also clears the in-memory credentials.
    /// </summary>
    private static void InitializeConfig()
    {
      try
      {
        string filePathConfigDir = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "selvolio"), "config");

        if (!Directory.Exists(filePathConfigDir))
        {
          Directory.CreateDirectory(filePathConfigDir);
        }

        _filePathToConfig = Path.Combine(filePathConfigDir, "db");

        if (File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"\selvolio\config\db")))
        {
          File.Move(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"\selvolio\config\db"), _filePathToConfig);
        }
      }
      catch(Exception ex)
      {
        MonitorAndPrint("InitializeConfig", "ERR", String.Empty, ex.Message);

        ResetCredentials();
      }
    }
    
    /// <summary>
    /// Loads the config only on first use, while the path is still empty; later calls check only
    /// the in-memory token and secret, so values set elsewhere count without rereading the file.
    /// </summary>
    public static bool IsAppRegistered()
    {
      if (String.IsNullOrEmpty(_filePathToConfig))
      {
        InitializeConfig();
        ReadConfig();
      }

      return (!String.IsNullOrEmpty(_token) && !String.IsNullOrEmpty(_secret));
    }

    public static bool RegisterApp()
    {
      return DoConnect(true);
    }

    /// <summary>
    /// Clearing the credentials before writing stores the empty pair, so a later ReadConfig also
    /// yields no credentials.
    /// </summary>
    public static void UnregisterApp()
    {
      InitializeConfig();
      ResetCredentials();
      WriteConfig();
    }
    
    /// <summary>
    /// Tries the stored credentials first. If they are missing, or building the client with them
    /// throws, it starts the request-token flow and shows the wizard modally. The wizard's
    /// registration event fills in the token and secret during ShowDialog, so the final
    /// IsAppRegistered reflects how the wizard ended.
    /// </summary>
    private static bool DoConnect(bool readConfig)
    {
      if (readConfig)
      {
        InitializeConfig();
        ReadConfig();
      }

      if (!String.IsNullOrEmpty(_token) && !String.IsNullOrEmpty(_secret))
      {
        try
        {
          _client = new DropNetClient(DropBox.APP_APIKEY, DropBox.APP_SECRET, _token, _secret);
        }
        catch (Exception)
        {
          ResetCredentials();
          ResetClient();
        }
      }
      
      if (String.IsNullOrEmpty(_token) || String.IsNullOrEmpty(_secret))
      {
        try
        {
          _client = new DropNetClient(DropBox.APP_APIKEY, DropBox.APP_SECRET);
          _client.GetToken();

          DropboxWizardWindow window = new DropboxWizardWindow()
          {
            AuthorizationUrl = _client.BuildAuthorizeUrl(null)
          };

          window.GetRegistrationResultInfo += new RegistrationResultInfoEvent(GetRegistrationResult);

          window.ShowInTaskbar = false;
          window.Topmost = true;
          window.WindowStartupLocation = WindowStartupLocation.CenterOwner;

          var result = window.ShowDialog();

          // An explicit false result counts as cancellation: credentials obtained during the
          // dialog are discarded, and if they had already been saved, the empty pair is written
          // over them.
          if (result.HasValue && result.Value == false)
          {
            var oldRegistrationState = IsAppRegistered();

            ResetCredentials();
            ResetClient();

            if (oldRegistrationState)
            {
              WriteConfig();
            }
          }
        }
        catch (Exception)
        {
          ResetCredentials();
          ResetClient();
        }
      }

      return IsAppRegistered();
    }

    private static void ResetCredentials()
    {
      _token = String.Empty;
      _secret = String.Empty;
    }

    private static void ResetClient()
    {
      _client = null;
    }

    /// <summary>
    /// Runs as the wizard's event handler after the user has authorized in the browser. It
    /// exchanges the request token held by _client for an access token, saves it, and returns the
    /// message the wizard shows, chosen by whether both values are now set.
    /// </summary>
    private static string GetRegistrationResult()
    {
      if (_client != null)
      {
      try
      {
        UserLogin logInData = _client.GetAccessToken();

        _token = logInData.Token;
        _secret = logInData.Secret;

        WriteConfig();
      }
      catch
      {
        ResetCredentials();
        ResetClient();
      }

      }

      if (String.IsNullOrEmpty(_token) || String.IsNullOrEmpty(_secret))
      {
        return "Es konnte leider keine Verbindung zu Ihrer Dropbox hergestellt werden.";
      }
      else
      {
        return String.Format("Vielen Dank, die Einrichtung der „{0}“-Schnittstelle wurde erfolgreich abgeschlossen.", APP_NAME);
      }
    }

    /// <summary>
    /// Connects only when no client exists yet; otherwise it just reports the registration state.
    /// Passing false reuses the in-memory credentials without touching the config file.
    /// </summary>
    public static bool Connect(bool readConfig)
    {
      if (_client == null)
      {
        try
        {
          DoConnect(readConfig);
        }
        catch(Exception)
        {
          ResetCredentials();
          ResetClient();
        }
      }

      return IsAppRegistered();
    }

    public static DropNetClient Connect()
    {
      Connect(true);
      return _client;
    }

    public static DropNetClient GetClient()
    {
      return _client;
    }

    /// <summary>
    /// Calls Account_Info once. If that fails, it clears the credentials and client, and with the
    /// credentials now empty, Connect(false) goes through the wizard before a second try. A client
    /// still null after the wizard fails inside the same catch. If both tries fail, all three
    /// fields are zero.
    /// </summary>
    public static QuotaInfo GetQuotaInfo()
    {
      Connect(true);

      QuotaInfo info;

      if (_client != null)
      {
        try
        {
          var quotaInfo = _client.Account_Info();

          info.quota  = quotaInfo.quota_info.quota;
          info.normal = quotaInfo.quota_info.normal;
          info.shared = quotaInfo.quota_info.shared;

          return info;
        }
        catch(Exception)
        {
          ResetCredentials();
          ResetClient();
        }

        Connect(false);

        try
        {
          var quotaInfo = _client.Account_Info();

          info.quota  = quotaInfo.quota_info.quota;
          info.normal = quotaInfo.quota_info.normal;
          info.shared = quotaInfo.quota_info.shared;

          return info;
        }
        catch(Exception)
        {
          ResetCredentials();
          ResetClient();
        }
      }

      info.quota  = 0;
      info.normal = 0;
      info.shared = 0;

      return info;
    }

    /// <summary>
    /// Asks the desktop Dropbox client, through DropboxClientC, for the file's local sync status
    /// and reports a change only while sync is in progress. It answers true if the app is not
    /// running or the query throws.
    /// </summary>
    public static bool IsChanged(string filePath)
    {
      XpTrace.Monitor("IsChanged", "IN", filePath);

      bool hasChanged = true;

      try
      {
        if (_client == null)
        {
          Connect();
        }

        if (!DropBox.IsDropBoxRunning()) 
        {
          XpTrace.Monitor("IsChanged", "Dropbox läuft nicht...");
        }
        else
        { 
          var status = DropboxClientC.Instance.GetStatus(filePath);

          XpTrace.Monitor("IsChanged", "Status=" + DropboxClientC.Instance.StatusToString(status));
 
          hasChanged = (status == DropboxClientC.TDropboxStatus.SyncInProgress);
        }
      }
      catch(Exception ex)
      {
        MonitorAndPrint("IsChanged", "ERR", (ex.InnerException != null ? ex.InnerException.Message : ex.Message), "");
      }

      XpTrace.Monitor("IsChanged", "OUT", hasChanged.ToString());
      return hasChanged;
    }

    /// <summary>
    /// Starts an asynchronous metadata request with the last known hash, then polls every 200 ms
    /// until a callback sets the received flag or about 20 seconds pass. It answers true on timeout
    /// or on an exception.
    /// </summary>
    public static bool IsChangedRemote(string filePath)
    {
      XpTrace.Monitor("IsChangedRemote", "IN", filePath);

      bool hasChanged = true;

      try
      {
        if (_client == null)
        {
          Connect();
        }

        string fileName = Path.Combine(DropBox.GetDropBoxDataPath(), filePath);
        string hash     = String.Empty;

        if (FilePathHashes.ContainsKey(fileName)) {
          hash = FilePathHashes[fileName];
        }
        
        // Reset before each request so that a result left from an earlier call is not taken as
        // this one's.
        _isChangedResultReceived = false;
        _hasChanged = true;
        DateTime now = DateTime.Now;

        _client.GetMetaDataAsync(filePath, hash, GetMetaDataAsyncCallback_Success<MetaData>, GetMetaDataAsyncCallback_Failure<DropboxException>);

        while(!_isChangedResultReceived && (DateTime.Now - now).Seconds < 20)
        {
          System.Threading.Thread.Sleep(200);
        }

        if (_isChangedResultReceived)
        {
          hasChanged = _hasChanged;
        }
      }
      catch(Exception ex)
      {
        MonitorAndPrint("IsChangedRemote", "ERR", ex.Message, "");
      }

      XpTrace.Monitor("IsChangedRemote", "OUT", hasChanged.ToString());
      return hasChanged;
    }

    /// <summary>
    /// Builds one MD5 over a single file or a whole folder tree. For each file in sorted order it
    /// feeds the lower-cased relative path, then the file's bytes, and finishes the hash on the
    /// last file. Files under certain ra subfolders and conflicting copies are skipped, and a
    /// missing path returns an empty string.
    /// </summary>
    private static string CreateMd5Hash(string filePath)
    {
      XpTrace.Monitor("CreateMd5Hash", "IN");

      // Defaults to Directory, so if GetAttributes fails for any reason other than a missing file,
      // the folder branch is tried.
      System.IO.FileAttributes attr = System.IO.FileAttributes.Directory;

      try
      {
        attr = File.GetAttributes(filePath);
      }
      catch (FileNotFoundException)
      {
        MonitorAndPrint("CreateMd5Hash", "OUT", "Directory/ File does not exist", "");

        return String.Empty;
      }
      catch
      { }

      List<string> filenames = new List<string>();
      // Relative paths start after the folder and its separator. Example: folder C:\a (length 4)
      // gives offset 5, so C:\a\x\y.txt becomes x\y.txt. For a single file the parent folder is
      // used, so only its name is hashed as the path.
      int folderPathLenth = filePath.Length + 1;

      if ((attr & FileAttributes.Directory) == FileAttributes.Directory)
      {
        if (Directory.Exists(filePath))
        {
          filenames = Directory.GetFiles(filePath, "*.*", SearchOption.AllDirectories)
            .Where(s =>
              !s.ToLower().StartsWith(Path.Combine(filePath.ToLower(), @"ra\ar"))
              && !s.ToLower().StartsWith(Path.Combine(filePath.ToLower(), @"ra\e-fach"))
              && !s.ToLower().StartsWith(Path.Combine(filePath.ToLower(), @"ra\raebrief"))
              && !s.ToLower().StartsWith(Path.Combine(filePath.ToLower(), @"ra\standard"))
              && !s.ToLower().Contains(" in konflikt stehende kopie ")
            )
            .OrderBy(p => p).ToList();
        }
      }
      else if (File.Exists(filePath))
      {
        filenames.Add(filePath);
        folderPathLenth = new FileInfo(filePath).DirectoryName.Length + 1;
      }
      
      MD5 md5 = MD5.Create();

      XpTrace.Monitor("CreateMd5Hash", "", String.Format("Found {0} items for hash", filenames.Count));

      try
      {
        for (int i = 0; i < filenames.Count; i++)
        {
          string name = filenames[i];

          if (File.Exists(name))
          {
            string filePathBlock = name.Substring(folderPathLenth);

            byte[] pathName = System.Text.Encoding.UTF8.GetBytes(filePathBlock.ToLower());

            md5.TransformBlock(pathName, 0, pathName.Length, pathName, 0);

            if (File.Exists(name))
            {
              byte[] contents = File.ReadAllBytes(name);

              if (i == filenames.Count - 1)
                md5.TransformFinalBlock(contents, 0, contents.Length);
              else
                md5.TransformBlock(contents, 0, contents.Length, contents, 0);
            }
          }
        }
      }
      catch(Exception ex)
      {
        MonitorAndPrint("CreateMd5Hash", "ERR", ex.Message, "");
      }

      string s = BitConverter.ToString(md5.Hash).Replace("-", "").ToLower();

      XpTrace.Monitor("CreateMd5Hash", "OUT", s);
      return s;
    }

    /// <summary>
    /// Compares the returned hash with the one stored for metadata.Path. If they match, no change
    /// is reported; otherwise the new hash is stored and a change is reported. A response without a
    /// hash leaves the true set by IsChangedRemote.
    /// </summary>
    private static void GetMetaDataAsyncCallback_Success<T>(T obj)
    {
      MetaData metadata = obj as MetaData;

      if (metadata != null && !String.IsNullOrEmpty(metadata.Hash))
      {
        if (FilePathHashes.ContainsKey(metadata.Path) && FilePathHashes[metadata.Path] == metadata.Hash)
        {
          _hasChanged = false;
        }
        else
        {
          _hasChanged = true;
          FilePathHashes[metadata.Path] = metadata.Hash;
        }
      }
      _isChangedResultReceived = true;
    }

    /// <summary>
    /// Any failure ends the wait and reports the file as changed.
    /// </summary>
    private static void GetMetaDataAsyncCallback_Failure<T>(T obj)
    {
      try
      {
        _hasChanged = ((obj as DropboxException).StatusCode == HttpStatusCode.NotModified);
      }
      catch
      { }

      _hasChanged = true;
      _isChangedResultReceived = true;
    }
    
    /// <summary>
    /// Checks the local status once, without waiting, and returns true if the file is not currently
    /// syncing.
    /// </summary>
    public static bool WaitForDropboxSynced(string Pfad)
    {
      return !IsChanged(Pfad);
    }

    /// <summary>
    /// Sends the same four values to the console and to the trace.
    /// </summary>
    private static void MonitorAndPrint(string sFunction, string sArg1, string sArg2 = "", string sArg3 = "")
    {
      Console.WriteLine("{0}: {1} | {2} | {3}", sFunction, sArg1, sArg2, sArg3);
      XpTrace.Monitor(sFunction, sArg1, sArg2, sArg3);
    }
  }
}
