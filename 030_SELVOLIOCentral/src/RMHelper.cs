/*
 * A static facade over the RARuntime singleton and a few lazily built collections. It answers
 * questions about paths, the current user, other users, Referate, Sachbearbeiter, pools, INI
 * values and rights. Installation is checked once in the static constructor, and most public
 * members return "", 0, false or an empty list when it is missing. Many members also swallow
 * exceptions, so callers must treat those defaults as "unknown". The user list, Referate and
 * Sachbearbeiter collections, the RMUserShortInfo list and the license number are kept in static
 * fields after first use and are reused rather than rebuilt. Several members only forward to
 * RMHelperCore, RMAddressHelper, RMReferenceHelper or RAHelp.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using Selvolio.Central.Help;
using Selvolio.Central.Ui.Dialogs;
using SELVOLIO.SA.Core;
using SELVOLIO.SA.Central;

namespace SELVOLIO.Central
{
  public static class RMHelper
  {
    /// <summary>
    /// Assigned only by the static constructor. _rmRuntime is non-null only when this is true, so
    /// testing it before touching _rmRuntime is what keeps most members from throwing.
    /// </summary>
    private static bool _isSELVOLIOInstalled = false;
    /// <summary>
    /// Memoized result of IsRM1. _isRM1Checked records that the RARMXStatus bit was read, so the
    /// runtime is queried at most once.
    /// </summary>
    private static bool _isRM1 = false;
    private static bool _isRM1Checked = false;
    /// <summary>
    /// Memoized result of IsRM8, with the same pairing as _isRM1 and _isRM1Checked.
    /// </summary>
    private static bool _isRM8 = false;
    private static bool _isRM8Checked = false;
    /// <summary>
    /// Null unless the installation check succeeded; GetExePath and ShowRMHelp read it too.
    /// </summary>
    private static galvolin.common.ramain.RARuntime _rmRuntime = null;
    /// <summary>
    /// Created on first use by GetRABenutzerliste and shared by every user lookup in this class.
    /// </summary>
    private static galvolin.common.ramain.RABenutzerListe _rmUsers = null;
    /// <summary>
    /// Created on first use by GetRMColSachbearbeiter; shared by the SB list, shortcut and
    /// user-number lookups.
    /// </summary>
    private static galvolin.stm.Sachbearbeiter.colSachbearbeiter _sbList = null;
    /// <summary>
    /// Created on first use by GetRMColReferate.
    /// </summary>
    private static galvolin.stm.colReferate _referateList = null;
    /// <summary>
    /// Built once by GetRMUserShortInfoList. Once it is non-null it is returned as is, even if it
    /// was built empty because nothing was installed.
    /// </summary>
    private static List<RMUserShortInfo> _rmUserShortInfoList = null;
    /// <summary>
    /// Empty means the license number has not been obtained yet, so GetRMLicenseNumber keeps
    /// retrying until RAErzeuge_KdNr succeeds once.
    /// </summary>
    private static string _rmLicenseNumber = "";

    static RMHelper()
    {
      // Installation is checked once when the class is first used; if nothing is installed,
      // _rmRuntime stays null and every member guarded by _isSELVOLIOInstalled returns its default.
      _isSELVOLIOInstalled = IsSELVOLIOInstalled();

      if (_isSELVOLIOInstalled)
        _rmRuntime = galvolin.common.ramain.RARuntime.Instance;
    }


    /// <summary>
    /// Gives same-assembly code direct access to the runtime. It returns null when not installed,
    /// so callers must check before use.
    /// </summary>
    internal static galvolin.common.ramain.RARuntime RMRuntime
    {
      get
      {
        return _rmRuntime;
      }
    }

    /// <summary>
    /// The Obsolete attribute with error set to true turns every call into a compile error; the
    /// body only forwards to RMAddressHelper.
    /// </summary>
    [Obsolete("Bitte die gleichnamige Funktion aus RMAddressHelper verwenden.", true)]
    public static bool ExistAddress(int rmAddressNumber)
    {
      return RMAddressHelper.ExistAddress(rmAddressNumber);
    }

    /// <summary>
    /// Scans the cached user list in order and stops at the first user whose OKennung equals
    /// rmoNumber. A null or empty rmoNumber, or a missing installation, gives false without
    /// scanning. Exceptions from the user list are not caught here.
    /// </summary>
    public static bool ExistRMOUserNumber(string rmoNumber)
    {
      bool result = false;
      // Tracing is enabled by the mere presence of a flag file, checked on every call, so it can
      // be switched on or off while the program runs.
      bool doLog = File.Exists(@"C:\RA\rmhLogSearchRMOUser.flg");

      if (doLog)
      {
        Util.WriteLog(string.Format("Search RM user by rmo number '{0}'", rmoNumber));
      }

      if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(rmoNumber))
      {
        galvolin.common.ramain.RABenutzerListe rmUserList = GetRABenutzerliste();

        if (rmUserList != null && rmUserList.Count > 0)
        {
          foreach (galvolin.common.ramain.IRABenutzer rmUser in rmUserList)
          {
            if (doLog)
            {
              Util.WriteLog(string.Format("    Compare RM user {0} ({1})", rmUser.Benutzernummer.ToString(), rmUser.OKennung ?? ""));
            }

            // A null OKennung counts as "". The == comparison is ordinal and case-sensitive,
            // unlike GetRMUserShortInfo_ByRMONumber, which ignores case.
            if ((rmUser.OKennung ?? "") == rmoNumber)
            {
              result = true;
              break;
            }
          }

          if (doLog)
          {
            // The placeholder sits directly before "found", so the message reads either "RM user
            // found" or "RM user NOT found" without a doubled space.
            Util.WriteLog(string.Format("RM user {0}found", result ? "" : "NOT "));
          }
        }
      }

      return result;
    }

    [Obsolete("Bitte die gleichnamige Funktion aus RMAddressHelper verwenden.", true)]
    public static galvolin.stm.Adresse GetAddress(int rmAddressNumber, bool writeLog)
    {
      return RMAddressHelper.GetAddress(rmAddressNumber, writeLog);
    }

    [Obsolete("Bitte die gleichnamige Funktion aus RMReferenceHelper verwenden.", true)]
    public static galvolin.stm.clsAkte GetReference(string rmReferenceNumber, string poolName)
    {
      return RMReferenceHelper.GetReference(rmReferenceNumber, poolName);
    }

    public static string GetRMAppName_Posteingang()
    {
      string result = "Posteingang";

      return result;
    }

    public static string GetDatPath()
    {
      return RMHelperCore.GetDatPath();
    }

    /// <summary>
    /// Builds the same path as the overload below but never creates the folder.
    /// </summary>
    public static string GetDefaultRMAppLogFile()
    {
      return GetDefaultRMAppLogFile(false);
    }

    /// <summary>
    /// Result shape: &lt;Logfiles folder&gt;&lt;user number&gt;\rm.&lt;name from
    /// Util.ExtractFileName&gt;.log. With user 12 the folder part ends in "Logfiles\12\". If the
    /// user number lookup fails it is 0, so the folder becomes "Logfiles\0\".
    /// </summary>
    public static string GetDefaultRMAppLogFile(bool createPath)
    {
      string path = string.Format("{0}{1}\\", GetRMFolderPath(RMSpecialFolder.Logfiles), GetRMCurrentUserNumber());
      string logFile = "rm." + Util.ExtractFileName(Application.ExecutablePath, true) + ".log";

      if (createPath)
      {
        // The folder is created only on request, so callers that just need the name do not touch
        // the disk.
        if (!Directory.Exists(path))
        {
          Util.CreateDirectory(path);
        }
      }

      return (path + logFile);
    }

    /// <summary>
    /// There is no install check. When nothing is installed, _rmRuntime is null, the resulting
    /// exception is caught, and "" is returned.
    /// </summary>
    public static string GetExePath()
    {
      string result = "";

      try
      {
        result = Util.AddBS(_rmRuntime.RAPlatz.sExePath);
      }
      catch
      {
      }

      return result;
    }

    public static string GetHelpPath()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = Util.AddBS(_rmRuntime.RAPlatz.sHelpPath);
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Uses only the first character of the "Exera" registry value as a drive letter. "D:\anything"
    /// gives "D:\ra\", while a missing or empty value gives "".
    /// </summary>
    public static string GetLocalInstallPath()
    {
      string result = "";
      string localPath = "";

      try
      {
        result = GetRMRegistryValue_Global("Exera");

        if (result.Length > 0)
        {
          // result[0] is safe here because the Length check above guarantees at least one
          // character.
          localPath = string.Format("{0}:\\ra\\", result[0]);
        }
      }
      catch
      {
      }

      return localPath;
    }

    public static string GetPoolPath()
    {
      return RMHelperCore.GetPoolPath();
    }

    public static string GetPoolPath(string poolShortcut)
    {
      return RMHelperCore.GetPoolPath(poolShortcut);
    }

    public static string GetPoolPath(string rmDatPath, string poolShortcut)
    {
      return RMHelperCore.GetPoolPath(rmDatPath, poolShortcut);
    }

    /// <summary>
    /// Returns the runtime's network path in the same form as the other path getters, or "" when
    /// not installed or on error.
    /// </summary>
    public static string GetNetPath()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = Util.AddBS(_rmRuntime.RAPlatz.sNetRAPath);
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Same pattern as GetNetPath, using the runtime's sNETProgramDir.
    /// </summary>
    public static string GetSELVOLIONETPath()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = Util.AddBS(_rmRuntime.RAPlatz.sNETProgramDir);
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Returns the first entry of the address's MAIL field. A missing address, or one with an empty
    /// Nr, counts as not found and gives "".
    /// </summary>
    public static string GetRMAddressProperty_EMail(int rmAddressNumber)
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          galvolin.stm.Adresse rmAddress = RMAddressHelper.GetAddress(rmAddressNumber, false);

          if (rmAddress != null && !string.IsNullOrEmpty(rmAddress.Nr))
          {
            if (!string.IsNullOrEmpty(rmAddress.MAIL))
            {
              // MAIL may hold several entries separated by ';'. Empty parts are dropped, so ";  x
              // ;y" splits to ["  x ", "y"] and the Trim below yields "x".
              string[] arr = rmAddress.MAIL.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

              result = (arr != null && arr.Length > 0 ? arr[0] : "").Trim();
            }
          }
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Same split as in GetRMAddressProperty_EMail but without trimming. " a;b" gives " a", and a
    /// value made only of separators gives "".
    /// </summary>
    private static string GetBlödeDoppelteRMMailAdresseWarumAuchImmer(string value)
    {
      string result = "";

      if (!string.IsNullOrEmpty(value))
      {
        string[] arr = value.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

        result = (arr != null && arr.Length > 0 ? arr[0] : "");
      }

      return result;
    }

    public static string GetRMCurrentPoolShortcut()
    {
      return RMHelperCore.GetRMCurrentPoolShortcut();
    }

    /// <summary>
    /// Reads the current user's sName from the runtime's RABenutzer object, not from the cached
    /// user list.
    /// </summary>
    public static string GetRMCurrentUserName()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RABenutzer.sName;
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// True only if the runtime reports IsHauptbenutzer. Not installed or any error gives false.
    /// </summary>
    public static bool GetRMCurrentUserIsMainUser()
    {
      bool result = false;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RABenutzer.IsHauptbenutzer;
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Any exception from RMHelperCore becomes 0. Path builders such as GetRMFolderPath and
    /// GetDefaultRMAppLogFile then embed that 0 as a folder name.
    /// </summary>
    public static int GetRMCurrentUserNumber()
    {
      int result = 0;

      try
      {
        return RMHelperCore.GetRMCurrentUserNumber();
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Takes Durchwahl from CurrentRAUser of the cached user list; a null value becomes "".
    /// </summary>
    public static string GetRMCurrentUserDirectDial()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          Util.WriteLog("RMHelper.GetRMCurrentUserEName: Create RABenutzerListe...");
          galvolin.common.ramain.RABenutzerListe rmUserList = RMHelper.GetRABenutzerliste();
          Util.WriteLog("RMHelper.GetRMCurrentUserEName: Create RABenutzerListe...OK");

          if (rmUserList != null && rmUserList.CurrentRAUser != null)
          {
            result = rmUserList.CurrentRAUser.Durchwahl ?? "";
          }
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Copies EName only when it is non-empty, so the result is "" when there is no current user or
    /// no EName.
    /// </summary>
    public static string GetRMCurrentUserEName()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          Util.WriteLog("RMHelper.GetRMCurrentUserEName: Create RABenutzerListe...");
          galvolin.common.ramain.RABenutzerListe rmUserList = RMHelper.GetRABenutzerliste();
          Util.WriteLog("RMHelper.GetRMCurrentUserEName: Create RABenutzerListe...OK");

          if (rmUserList != null && rmUserList.CurrentRAUser != null && !string.IsNullOrEmpty(rmUserList.CurrentRAUser.EName))
          {
            if (!string.IsNullOrEmpty(rmUserList.CurrentRAUser.EName))
            {
              result = rmUserList.CurrentRAUser.EName;

              Util.WriteLog("RMHelper.GetRMCurrentUserEName: Name = " + result);
            }
          }
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Shorthand for the CurrentUser case of GetRMFolderPath, which embeds GetRMCurrentUserNumber.
    /// </summary>
    public static string GetRMCurrentUserPath()
    {
      return GetRMFolderPath(RMSpecialFolder.CurrentUser);
    }

    /// <summary>
    /// Returns OKennung of CurrentRAUser from the cached list, with null mapped to "".
    /// </summary>
    public static string GetRMCurrentUserRMONumber()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          Util.WriteLog("RMHelper.GetRMCurrentUserEName: Create RABenutzerListe...");
          galvolin.common.ramain.RABenutzerListe rmUserList = RMHelper.GetRABenutzerliste();
          Util.WriteLog("RMHelper.GetRMCurrentUserEName: Create RABenutzerListe...OK");

          if (rmUserList != null && rmUserList.CurrentRAUser != null)
          {
            result = rmUserList.CurrentRAUser.OKennung ?? "";
          }
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Reads sDiktatzeichen from the runtime's RABenutzer object.
    /// </summary>
    public static string GetRMCurrentUserShortCut()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RABenutzer.sDiktatzeichen;
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// There is no try/catch, so exceptions from RADatDollar reach the caller. The parameter number
    /// is passed through unchanged.
    /// </summary>
    public static string GetRMDatDollar(int parameterNumber)
    {
      string result = "";

      if (_isSELVOLIOInstalled)
      {
        result = _rmRuntime.RADatDollar(parameterNumber);
      }

      return result;
    }

    /// <summary>
    /// Builds special folder paths by appending a fixed subfolder to a base that is expected to end
    /// in a backslash. Example: dat path "S:\dat\" and user 7 give "S:\dat\Benutzer\7\" for
    /// CurrentUser. An empty dat path yields bare relative fragments such as "Mas\".
    /// </summary>
    public static string GetRMFolderPath(RMSpecialFolder rmSpecialFolder)
    {
      string result = "";
      // Both base paths are computed before the try block, so exceptions from them are not caught
      // by this method.
      string localDatPath = GetLocalDatPath();
      string datPath = GetDatPath();
      // The base switches to the local dat path only while the internet workplace flag file
      // exists. This affects only the first five cases below.
      string rootPath = RMHelper.IsRMInternetWorkplace() ? localDatPath : datPath;

      try
      {
        switch (rmSpecialFolder)
        {
          case RMSpecialFolder.UsersRoot:
            result = rootPath + "Benutzer\\";
            break;
          case RMSpecialFolder.CurrentUser:
            result = string.Format("{0}Benutzer\\{1}\\", rootPath, GetRMCurrentUserNumber());
            break;
          case RMSpecialFolder.Masks:
            result = rootPath + "Mas\\";
            break;
          case RMSpecialFolder.Standard:
            result = rootPath + "Standard\\";
            break;
          case RMSpecialFolder.Logfiles:
            result = rootPath + "Logfiles\\";
            break;
          // The Nam, WinExe, EBrief, EFach and Go folders always use the shared dat path, even on
          // an internet workplace.
          case RMSpecialFolder.Nam:
            result = datPath + "Nam\\";
            break;
          case RMSpecialFolder.NamM:
            result = datPath + "NamM\\";
            break;
          case RMSpecialFolder.NamG:
            result = datPath + "NamG\\";
            break;
          case RMSpecialFolder.NamK:
            result = datPath + "NamK\\";
            break;
          case RMSpecialFolder.WinExe:
            result = datPath + "WinExe\\";
            break;
          case RMSpecialFolder.EBrief:
            result = datPath + "RAEBrief\\";
            break;
          case RMSpecialFolder.EFach:
            result = datPath + "E-Fach\\";
            break;
          case RMSpecialFolder.Go:
            result = datPath + "Go\\";
            break;
          case RMSpecialFolder.DatPath:
          // Any enum value without its own case falls through to the plain dat path.
          default:
            result = datPath;
            break;
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Reads from Global.ini in the UsersRoot folder. When not installed, or when that folder is
    /// empty, it returns defaultValue. Exceptions are not caught.
    /// </summary>
    public static string GetRMGlobalINIValue(string section, string key, string defaultValue)
    {
      string rmPath = GetRMFolderPath(RMSpecialFolder.UsersRoot);
      string result = defaultValue;

      if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(rmPath))
      {
        result = _rmRuntime.RAGetProfile(section, key, defaultValue, rmPath + "Global.ini");
      }

      return result;
    }

    /// <summary>
    /// Boolean variant of the Global.ini read, with the same file location and the same fallback to
    /// defaultValue.
    /// </summary>
    public static bool GetRMGlobalINIValue(string section, string key, bool defaultValue)
    {
      string rmPath = GetRMFolderPath(RMSpecialFolder.UsersRoot);
      bool result = defaultValue;

      if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(rmPath))
      {
        result = _rmRuntime.RAGetProfileBoolean(section, key, defaultValue, rmPath + "Global.ini");
      }

      return result;
    }

    /// <summary>
    /// Passes iniFileName to the runtime unchanged. When not installed or on any exception it
    /// returns defaultValue, unlike GetRMProfileValue, which returns "".
    /// </summary>
    public static string GetRMINIValue(string section, string key, string defaultValue, string iniFileName)
    {
      string result = defaultValue;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RAGetProfile(section, key, defaultValue, iniFileName);
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Boolean variant; falls back to defaultValue in the same cases.
    /// </summary>
    public static bool GetRMINIValue(string section, string key, bool defaultValue, string iniFileName)
    {
      bool result = defaultValue;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RAGetProfileBoolean(section, key, defaultValue, iniFileName);
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Double variant; falls back to defaultValue in the same cases.
    /// </summary>
    public static double GetRMINIValue(string section, string key, double defaultValue, string iniFileName)
    {
      double result = defaultValue;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RAGetProfileDouble(section, key, defaultValue, iniFileName);
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Lazily derives the license number from RAErzeuge_KdNr and caches only kdNr; the other out
    /// values are discarded. While the call keeps failing, every call retries. Exceptions are not
    /// caught.
    /// </summary>
    public static string GetRMLicenseNumber()
    {
      string kdName = "";
      string kdNr = "";
      int kdGruppe = 0;
      int rechte = 0;

      if (_isSELVOLIOInstalled && string.IsNullOrEmpty(_rmLicenseNumber))
      {
        bool success = _rmRuntime.RAErzeuge_KdNr(_rmRuntime.get_RADat(199), ref kdName, ref kdNr, ref kdGruppe, ref rechte);

        if (success)
        {
          _rmLicenseNumber = kdNr;
        }
      }

      return _rmLicenseNumber;
    }

    /// <summary>
    /// Returns the runtime's LogfilePath, which is separate from the Logfiles folder that
    /// GetRMFolderPath computes.
    /// </summary>
    public static string GetRMLogPath()
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = Util.AddBS(_rmRuntime.RAPlatz.LogfilePath);
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Reads [UVA] UStIdNr from benutzer\32bilanz.ini under the current pool path. It goes through
    /// GetRMProfileValue, so errors yield "".
    /// </summary>
    public static string GetRMUStNr()
    {
      string result = "";

      if (_isSELVOLIOInstalled)
      {
        result = GetRMProfileValue("UVA", "UStIdNr", "", GetPoolPath() + "benutzer\\32bilanz.ini");
      }

      return result;
    }

    /// <summary>
    /// Lists data pools as RMPoolInfo. If an exception occurs partway through, the entries added so
    /// far are still returned.
    /// </summary>
    public static List<RMPoolInfo> GetRMPoolList()
    {
      List<RMPoolInfo> result = new List<RMPoolInfo>();

      if (_isSELVOLIOInstalled)
      {
        try
        {
          galvolin.common.ramain.DatenPoolCollection datenPools = new galvolin.common.ramain.DatenPoolCollection();

          // Datenpools
          datenPools.bMitDatenPool = true;
          datenPools.PoolTXTLesen();

          foreach (galvolin.common.ramain.DatenPoolInfo currentDPInfo in datenPools)
          {
            // The main pool is matched case-insensitively and gets the fixed name "Hauptpool" and
            // an empty second argument. Every other pool gets the last folder name of its path as
            // the second argument.
            if (!currentDPInfo.sDatenPoolName.Equals("HAUPTPOOL", StringComparison.OrdinalIgnoreCase))
            {
              result.Add(new RMPoolInfo(currentDPInfo.sDatenPoolName, Util.ExtractFolderName(currentDPInfo.sPath), currentDPInfo.sPath));
            }
            else
            {
              result.Add(new RMPoolInfo("Hauptpool", "", currentDPInfo.sPath));
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// Lists subfolders of the E-Fach folder as RMEPFInfo, with display names read from
    /// E-Fach\_data\settings.ini. The subfolders are enumerated before the install check, but the
    /// result stays empty when not installed.
    /// </summary>
    public static List<RMEPFInfo> GetRMEPFInfoList()
    {
      List<RMEPFInfo> result = new List<RMEPFInfo>();
      string eFachRootFolder = GetRMFolderPath(RMSpecialFolder.EFach);
      string propertyFile = eFachRootFolder + "_data\\settings.ini";
      string name = "";
      List<DirectoryInfo> eFachFolders = Util.GetSubDirectories(eFachRootFolder);

      if (_isSELVOLIOInstalled && eFachFolders != null && eFachFolders.Count > 0)
      {
        try
        {
          foreach (DirectoryInfo folder in eFachFolders)
          {
            // Folders starting with "_" are skipped; this includes _data, which holds
            // settings.ini.
            if (!folder.Name.StartsWith("_"))
            {
              // Uses the folder name as the key in [Names]; a missing entry gives an empty display
              // name.
              name = _rmRuntime.RAGetProfile("Names", folder.Name, "", propertyFile);

              result.Add(new RMEPFInfo(folder.Name, name, folder.FullName));
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// Unlike GetRMINIValue, this returns "" rather than defaultValue when not installed or on an
    /// exception. defaultValue only reaches the runtime call.
    /// </summary>
    public static string GetRMProfileValue(string section, string key, string defaultValue, string iniFileName)
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RAGetProfile(section, key, defaultValue, iniFileName);
        }
      }
      catch (Exception)
      {
      }

      return result;
    }

    /// <summary>
    /// Returns the trimmed Kontobezeichnung of the matching Referat, or "" when none matches.
    /// </summary>
    public static string GetRMReferatAccountDescription(int referat)
    {
      RMReferatShortInfo info = GetRMReferatShortInfo(referat);

      return (info != null ? info.AccountDescription.Trim() : "");
    }

    /// <summary>
    /// Compares each Referat text with the requested number after Util.ToInt conversion and returns
    /// the first match. The Referat text is kept unchanged in the result. Returns null when nothing
    /// matches, when not installed, or on error.
    /// </summary>
    public static RMReferatShortInfo GetRMReferatShortInfo(int referat)
    {
      RMReferatShortInfo result = null;

      if (_isSELVOLIOInstalled)
      {
        try
        {
          galvolin.stm.colReferate referatList = GetRMColReferate();

          if (referatList != null && referatList.Count > 0)
          {
            foreach (galvolin.stm.Referate rmReferat in referatList)
            {
              if (Util.ToInt(rmReferat.Referat) == referat)
              {
                result = new RMReferatShortInfo(rmReferat.Referat ?? "", rmReferat.Kontobezeichnung ?? "");

                break;
              }
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// Entries with an empty Referat are skipped; null Kontobezeichnung becomes "".
    /// </summary>
    public static List<RMReferatShortInfo> GetRMReferatShortInfoList()
    {
      List<RMReferatShortInfo> result = new List<RMReferatShortInfo>();

      if (_isSELVOLIOInstalled)
      {
        try
        {
          galvolin.stm.colReferate referatList = GetRMColReferate();

          if (referatList != null && referatList.Count > 0)
          {
            foreach (galvolin.stm.Referate rmReferat in referatList)
            {
              if (!string.IsNullOrEmpty(rmReferat.Referat))
              {
                result.Add(new RMReferatShortInfo(rmReferat.Referat ?? "", rmReferat.Kontobezeichnung ?? ""));
              }
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// With includeName, each item is the trimmed shortcut, then the separator, then "Vorname Name"
    /// trimmed. Example: shortcut " AB ", separator "|", Vorname null, Name "N" gives "AB|N",
    /// because null concatenates as empty and Trim removes the leading space. When both names are
    /// empty the item ends with the separator. Without includeName, the "{0}" format ignores the
    /// extra arguments.
    /// </summary>
    public static List<string> GetRMSBList(bool includeName, string separator)
    {
      List<string> result = new List<string>();

      if (_isSELVOLIOInstalled)
      {
        try
        {
          galvolin.stm.Sachbearbeiter.colSachbearbeiter sbList = GetRMColSachbearbeiter();
          string itemFormat = includeName ? "{0}{1}{2}" : "{0}";

          if (sbList != null && sbList.Count > 0)
          {
            foreach (galvolin.stm.Sachbearbeiter.clsSachbearbeiter rmSB in sbList)
            {
              if (!string.IsNullOrEmpty(rmSB.AktenSachbearbeiter))
              {
                result.Add(string.Format(itemFormat, rmSB.AktenSachbearbeiter.Trim(), separator, (rmSB.Vorname + " " + rmSB.Name).Trim()));
              }
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// Builds one RMSBShortInfo per Sachbearbeiter with a non-empty shortcut. The user list is
    /// fetched once, outside the loop, and is used only to find each user's picture file.
    /// </summary>
    public static List<RMSBShortInfo> GetRMSBShortInfoList()
    {
      List<RMSBShortInfo> result = new List<RMSBShortInfo>();

      if (_isSELVOLIOInstalled)
      {
        try
        {
          galvolin.stm.Sachbearbeiter.colSachbearbeiter sbList = GetRMColSachbearbeiter();
          RMSBShortInfo info = null;

          if (sbList != null && sbList.Count > 0)
          {
            galvolin.common.ramain.RABenutzerListe userList = GetRABenutzerliste();

            foreach (galvolin.stm.Sachbearbeiter.clsSachbearbeiter rmSB in sbList)
            {
              if (!string.IsNullOrEmpty(rmSB.AktenSachbearbeiter))
              {
                info = new RMSBShortInfo();

                info.FirstName = rmSB.Vorname ?? "";
                info.LastName = rmSB.Name ?? "";
                // Same trimming as GetRMSBList, so a missing Vorname does not leave a leading
                // space.
                info.Name = (rmSB.Vorname + " " + rmSB.Name).Trim();
                info.RMUserNumber = rmSB.iBenutzerNr;
                info.RMUserPictureFile = GetRMUserPictureFile(userList, rmSB.iBenutzerNr);
                info.ShortCut = rmSB.AktenSachbearbeiter.Trim() ?? "";

                result.Add(info);
              }
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// Marked as a compile error for every caller; the body returns "".
    /// </summary>
    [Obsolete("TEST NICHT FUNKTIONSFÄHIG", true)]
    public static string GetRMUserDeSyncEMailAddress(int rmUserNumber)
    {
      return "";
    }

    /// <summary>
    /// Marked as a compile error; it only forwards to GetRMSBShortInfoList.
    /// </summary>
    [Obsolete("Bitte 'GetRMSBShortInfoList()' verwenden", true)]
    public static List<RMSBShortInfo> GetRMUserSBShortInfoList()
    {
      return GetRMSBShortInfoList();
    }

    /// <summary>
    /// Collects every untrimmed shortcut assigned to the user number, so one user can get several.
    /// CreateRMUserShortInfo calls this once per user, which rescans the whole cached list each
    /// time.
    /// </summary>
    public static List<string> GetRMUserSBShortcuts(int rmUserNumber)
    {
      List<string> result = new List<string>();

      if (_isSELVOLIOInstalled)
      {
        try
        {
          galvolin.stm.Sachbearbeiter.colSachbearbeiter sbList = GetRMColSachbearbeiter();

          if (sbList != null && sbList.Count > 0)
          {
            foreach (galvolin.stm.Sachbearbeiter.clsSachbearbeiter rmSB in sbList)
            {
              if (rmUserNumber == rmSB.iBenutzerNr && !string.IsNullOrEmpty(rmSB.AktenSachbearbeiter))
              {
                result.Add(rmSB.AktenSachbearbeiter);
              }
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// Returns the user number of the first Sachbearbeiter whose untrimmed shortcut matches,
    /// ignoring case with invariant culture rules. It returns 0 when nothing matches, and also for
    /// a null sbShortcut, since Equals(null) is false.
    /// </summary>
    public static int GetRMSBUserNumber(string sbShortcut)
    {
      int result = 0;

      if (_isSELVOLIOInstalled)
      {
        try
        {
          galvolin.stm.Sachbearbeiter.colSachbearbeiter sbList = GetRMColSachbearbeiter();

          if (sbList != null && sbList.Count > 0)
          {
            foreach (galvolin.stm.Sachbearbeiter.clsSachbearbeiter rmSB in sbList)
            {
              if (!string.IsNullOrEmpty(rmSB.AktenSachbearbeiter) && rmSB.AktenSachbearbeiter.Equals(sbShortcut, StringComparison.InvariantCultureIgnoreCase))
              {
                result = rmSB.iBenutzerNr;

                break;
              }
            }
          }
        }
        catch
        {
        }
      }

      return result;
    }

    /// <summary>
    /// Returns the trimmed EName of the first user with the given number, or "".
    /// </summary>
    public static string GetRMUserEName(int rmUserNumber)
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          galvolin.common.ramain.RABenutzerListe rmUserList = GetRABenutzerliste();

          if (rmUserList != null && rmUserList.Count > 0)
          {
            foreach (galvolin.common.ramain.IRABenutzer rmUser in rmUserList)
            {
              if (rmUser.Benutzernummer == rmUserNumber)
              {
                result = (rmUser.EName ?? "").Trim();

                break;
              }
            }
          }
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// With includeName, each item is the trimmed EName, followed by the separator and the trimmed
    /// "Vorname Nachname" only if that name is non-empty. Example: EName "E1", Vorname "", Nachname
    /// "N", separator ", " gives "E1, N". Users without an EName are skipped. Exceptions are not
    /// caught.
    /// </summary>
    public static List<string> GetRMUserENameList(bool includeName, string separator)
    {
      List<string> result = new List<string>();
      string specialName = "";

      if (_isSELVOLIOInstalled)
      {
        galvolin.common.ramain.RABenutzerListe rmUserList = GetRABenutzerliste();

        if (rmUserList != null && rmUserList.Count > 0)
        {
          foreach (galvolin.common.ramain.IRABenutzer rmUser in rmUserList)
          {
            if (!string.IsNullOrEmpty(rmUser.EName))
            {
              if (includeName)
              {
                specialName = ((rmUser.Vorname ?? "").Trim() + " " + (rmUser.Nachname ?? "").Trim()).Trim();

                result.Add(rmUser.EName.Trim() + (!string.IsNullOrEmpty(specialName) ? separator + specialName : ""));
              }
              else
              {
                result.Add(rmUser.EName.Trim());
              }
            }
          }
        }
      }

      return result;
    }

    /// <summary>
    /// Same lookup as GetRMUserEName but returns the trimmed SName.
    /// </summary>
    public static string GetRMUserName(int rmUserNumber)
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled)
        {
          galvolin.common.ramain.RABenutzerListe rmUserList = GetRABenutzerliste();

          if (rmUserList != null && rmUserList.Count > 0)
          {
            foreach (galvolin.common.ramain.IRABenutzer rmUser in rmUserList)
            {
              if (rmUser.Benutzernummer == rmUserNumber)
              {
                result = (rmUser.SName ?? "").Trim();

                break;
              }
            }
          }
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// A number of 0 or less returns the users root itself; 5 gives "&lt;users root&gt;5\".
    /// </summary>
    public static string GetRMUserPath(int rmUserNumber)
    {
      string result = GetRMFolderPath(RMSpecialFolder.UsersRoot);

      if (rmUserNumber <= 0)
      {
        return result;
      }
      else
      {
        return string.Format("{0}{1}\\", result, rmUserNumber);
      }
    }

    /// <summary>
    /// Passes -1 to get the users root folder without a user subfolder.
    /// </summary>
    public static string GetRMUsersPath()
    {
      return GetRMUserPath(-1);
    }

    /// <summary>
    /// Goes through the cached RMUserShortInfo list, whose OnlineID comes from OKennung. Returns ""
    /// when no number matches.
    /// </summary>
    public static string GetRMUserRMONumber(int rmUserNumber)
    {
      List<RMUserShortInfo> rmoUserInfoList = GetRMUserShortInfoList();
      string result = "";

      if (rmoUserInfoList != null)
      {
        foreach (RMUserShortInfo info in rmoUserInfoList)
        {
          if (info.Number == rmUserNumber)
          {
            result = info.OnlineID;

            break;
          }
        }
      }

      return result;
    }

    /// <summary>
    /// Not cached: each call builds a new RMUserShortInfo, which reads the address, rabox.ini and
    /// the Sachbearbeiter list for that user.
    /// </summary>
    public static RMUserShortInfo GetRMUserShortInfo(int rmUserNumber)
    {
      RMUserShortInfo result = null;

      if (_isSELVOLIOInstalled)
      {
        galvolin.common.ramain.RABenutzerListe rmUserList = GetRABenutzerliste();

        if (rmUserList != null && rmUserList.Count > 0)
        {
          if (rmUserList.Exists(rmUserNumber))
          {
            result = CreateRMUserShortInfo(rmUserList.get_ItemBenutzerNummer(rmUserNumber));
          }
        }
      }

      return result;
    }

    /// <summary>
    /// Matches OnlineID ignoring case. Calling Equals is safe because CreateRMUserShortInfo always
    /// stores at least "" in OnlineID.
    /// </summary>
    public static RMUserShortInfo GetRMUserShortInfo_ByRMONumber(string rmoNumber)
    {
      RMUserShortInfo result = null;
      List<RMUserShortInfo> rmUsers = null;

      if (!string.IsNullOrEmpty(rmoNumber))
      {
        rmUsers = GetRMUserShortInfoList();

        if (rmUsers != null)
        {
          foreach (RMUserShortInfo rmUser in rmUsers)
          {
            if (rmUser.OnlineID.Equals(rmoNumber, StringComparison.OrdinalIgnoreCase))
            {
              result = rmUser;

              break;
            }
          }
        }
      }

      return result;
    }

    /// <summary>
    /// The list is built on first call and reused after that. The field is assigned before the
    /// loop, so if an exception escapes, later calls return whatever was added up to that point.
    /// </summary>
    public static List<RMUserShortInfo> GetRMUserShortInfoList()
    {
      if (_rmUserShortInfoList == null)
      {
        _rmUserShortInfoList = new List<RMUserShortInfo>();

        if (_isSELVOLIOInstalled)
        {
          galvolin.common.ramain.RABenutzerListe rmUserList = GetRABenutzerliste();
          RMUserShortInfo info = null;

          if (rmUserList != null && rmUserList.Count > 0)
          {
            foreach (galvolin.common.ramain.IRABenutzer rmUser in rmUserList)
            {
              info = CreateRMUserShortInfo(rmUser);

              if (info != null)
              {
                _rmUserShortInfoList.Add(info);
              }
            }
          }
        }
      }

      return _rmUserShortInfoList;
    }

    /// <summary>
    /// Passes text to the runtime's RADecodier. An empty input, a missing installation or an error
    /// gives "".
    /// </summary>
    public static string GetDecodedString(string text)
    {
      string result = "";

      try
      {
        if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(text))
        {
          result = _rmRuntime.RADecodier(text);
        }
      }
      catch
      {
      }

      return result;
    }

    public static bool IsSELVOLIOInstalled()
    {
      return RMHelperCore.IsSELVOLIOInstalled();
    }

    /// <summary>
    /// Without an installation this returns true, so no right is withheld. The hint box appears
    /// only when the right is missing and showNoRightMessage is set. An exception gives false.
    /// </summary>
    public static bool IsRMAPostfachAdminRight(bool showNoRightMessage, string additionalMessageText)
    {
      bool result = false;
      int maskenrechte = 0;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RAIsRecht(galvolin.common.contracts.Rechtvariable.RACOP_RmtPostbenutzer);

          if (!result && showNoRightMessage)
          {
            string msg = "";

            msg += "Sie sind als Benutzer " + GetRMCurrentUserNumber().ToString() + " " + GetRMCurrentUserName();
            msg += " angemeldet und verfügen nicht über die erforderlichen Verwalterrechte.";

            MessageBox.Show(msg, "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information);
          }
        }
        else
        {
          result = true;
        }
      }
      catch (Exception)
      {
      }

      return result;
    }

    /// <summary>
    /// Checks the requested right and can show a hint about it. Without an installation it returns
    /// true. APFRight.None and unknown values always give false.
    /// </summary>
    public static bool IsRMAPostfachRight(APFRight right, bool showNoRightMessage)
    {
      bool result = false;
      int rechte = 0;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          switch (right)
          {
            case APFRight.None:
              result = false;
              break;
            case APFRight.RMAdmin:
              result = _rmRuntime.RAIsRecht(galvolin.common.contracts.Rechtvariable.RACOP_RmtPostbenutzer);
              break;
            case APFRight.ViewJournal:
            case APFRight.ViewSentItems:
              // When RAIsRechtII is false, rechte stays 0 and the bit test below fails.
              // ViewJournal and ViewSentItems test the same bit.
              if (_rmRuntime.RAIsRechtII(galvolin.common.contracts.RARechteII.essential))
              {
                rechte = _rmRuntime.RAReadRechteModulIni2(galvolin.common.contracts.RARechteII.essential, 
                                                          _rmRuntime.RAPlatz.sPoolPath, _rmRuntime.RABenutzer.lNummer);
              }

              // Only bit 0x100 of the module rights value decides the result.
              result = ((rechte & 0x00000100) == 0x00000100);

              break;
            default:
              break;
          }

          if (!result && showNoRightMessage)
          {
            // {2} is empty for None and RMAdmin, so Trim drops the trailing space. User 3 named
            // "N" with RMAdmin gives "Sie sind als Benutzer 3 N angemeldet und verfügen nicht über
            // die erforderlichen Verwalterrechte."
            string msg = "Sie sind als Benutzer {0} angemeldet und verfügen nicht über die {1} {2}";
            string resultMsg = "";
            string user = string.Format("{0} {1}", GetRMCurrentUserNumber(), GetRMCurrentUserName());
            string addText = "";
            string subText1 = "";

            switch (right)
            {
              case APFRight.None:
                addText = "Berechtigung, diese Funktion zu nutzen.";
                break;
              case APFRight.ViewJournal:
                addText = "Berechtigung, das Journal einzusehen.";
                subText1 = "Diese Berechtigung kann unter der Rechteverwaltung in der Benutzerverwaltung und hier im Bereich E-Workflow eingerichtet werden.";
                break;
              case APFRight.ViewSentItems:
                addText = "Berechtigung, die gesendeten Elemente einzusehen.";
                subText1 = "Diese Berechtigung kann unter der Rechteverwaltung in der Benutzerverwaltung und hier im Bereich E-Workflow eingerichtet werden.";
                break;
              case APFRight.RMAdmin:
                addText = "erforderlichen Verwalterrechte.";
                break;
              default:
                break;
            }

            resultMsg = string.Format(msg, user, addText, subText1).Trim();

            MessageBox.Show(resultMsg, "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information);
          }
        }
        else
        {
          result = true;
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// True only when RADatDollar(656) contains an uppercase "I"; the Contains test is
    /// case-sensitive.
    /// </summary>
    public static bool IsRMCompact()
    {
      bool result = false;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          string datPathFlags = _rmRuntime.RADatDollar(656);

          if (!string.IsNullOrEmpty(datPathFlags)) result = datPathFlags.Contains("I");
        }
      }
      catch
      {
      }

      return result;
    }

    public static bool IsRMDatPathValid(string datPath)
    {
      return RMHelperCore.IsRMDatPathValid(datPath);
    }

    public static bool IsRMBoxPath(string rmDatPath)
    {
      return RMHelperCore.IsRMBoxPath(rmDatPath);
    }

    /// <summary>
    /// Depends only on a flag file, not on the installation. GetRMFolderPath uses it to choose the
    /// local root.
    /// </summary>
    public static bool IsRMInternetWorkplace()
    {
      return File.Exists(@"C:\ra\vpn.flg");
    }

    /// <summary>
    /// Returns the runtime's IsMobileBox, or false when not installed or on error.
    /// </summary>
    public static bool IsRMMobileAP()
    {
      bool result = false;
 
      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RAPlatz.IsMobileBox;
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// When not installed, the check never runs and false is returned on every call.
    /// </summary>
    public static bool IsRM1()
    {
      if (!_isRM1Checked && _isSELVOLIOInstalled)
      {
        _isRM1 = ((_rmRuntime.RARMXStatus & galvolin.common.contracts.RMXStatus.RM1) == galvolin.common.contracts.RMXStatus.RM1);
        _isRM1Checked = true;
      }

      return _isRM1;
    }

    /// <summary>
    /// Same memoized bit test as IsRM1, using the RM8 flag.
    /// </summary>
    public static bool IsRM8()
    {
      if (!_isRM8Checked && _isSELVOLIOInstalled)
      {
        _isRM8 = ((_rmRuntime.RARMXStatus & galvolin.common.contracts.RMXStatus.RM8) == galvolin.common.contracts.RMXStatus.RM8);
        _isRM8Checked = true;
      }

      return _isRM8;
    }

    /// <summary>
    /// Returns the runtime's IsTouchHandlingEx, or false when not installed or on error.
    /// </summary>
    public static bool IsRMTouchEnabled()
    {
      bool result = false;

      try
      {
        if (_isSELVOLIOInstalled)
        {
          result = _rmRuntime.RAPlatz.IsTouchHandlingEx;
        }
      }
      catch
      {
      }

      return result;
    }

    public static string NormalizePoolShortcut(string poolShortcut)
    {
      return RMHelperCore.NormalizePoolShortcut(poolShortcut);
    }

    public static string SearchFirstDatPath()
    {
      return RMHelperCore.SearchFirstDatPath();
    }

    /// <summary>
    /// Sends value with an empty key and an empty extended value. An empty value is not sent at
    /// all.
    /// </summary>
    public static void SendTo32RA(string value)
    {
      try
      {
        if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(value))
        {
          _rmRuntime.RASendTo32RA("", value, "");
        }
      }
      catch
      {
      }
    }

    /// <summary>
    /// Nothing is sent when value is empty, whatever key and extendedValue hold. Errors are
    /// swallowed.
    /// </summary>
    public static void SendTo32RA(string key, string value, string extendedValue)
    {
      try
      {
        if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(value))
        {
          _rmRuntime.RASendTo32RA(key, value, extendedValue);
        }
      }
      catch
      {
      }
    }

    /// <summary>
    /// Writes always go to benutzer\Global.ini under GetDatPath(). GetRMGlobalINIValue reads from
    /// the UsersRoot folder, which lies under the local dat path on an internet workplace. A true
    /// result only means no exception was raised.
    /// </summary>
    public static bool SetRMGlobalINIValue(string section, string key, string value)
    {
      string datPath = GetDatPath();
      bool success = false;

      try
      {
        if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(datPath))
        {
          _rmRuntime.RAPutProfile(section, key, value, datPath + "benutzer\\Global.ini");
          success = true;
        }
      }
      catch (Exception)
      {
      }

      return success;
    }

    /// <summary>
    /// Boolean variant, with the same target file and the same meaning of the result.
    /// </summary>
    public static bool SetRMGlobalINIValue(string section, string key, bool value)
    {
      string datPath = GetDatPath();
      bool success = false;

      try
      {
        if (_isSELVOLIOInstalled && !string.IsNullOrEmpty(datPath))
        {
          _rmRuntime.RAPutProfileBoolean(section, key, value, datPath + "benutzer\\Global.ini");
          success = true;
        }
      }
      catch (Exception)
      {
      }

      return success;
    }

    /// <summary>
    /// Forwards to RAHelp with null as the third argument.
    /// </summary>
    public static void ShowRMHelp(Control parent, string id)
    {
      RAHelp.ShowHelp(parent, id, null);
    }

    /// <summary>
    /// Throws FileNotFoundException when the file is absent, including when nothing is installed,
    /// since the path is then just rmHelpFileName. Callers must catch it.
    /// </summary>
    public static void ShowRMHelp(Control parent, string rmHelpFileName, string htmTopic)
    {
      string helpFile = "";

      if (_isSELVOLIOInstalled)
      {
        helpFile = Util.AddBS(_rmRuntime.RAPlatz.sHelpPath) + rmHelpFileName;
      }

      if (File.Exists(helpFile))
        Help.ShowHelp(parent, helpFile, htmTopic);
      else
        throw new FileNotFoundException("Hilfedatei konnte nicht gefunden werden:\r\n\r\n" + helpFile);
    }

    /// <summary>
    /// Sends Ctrl+Alt+F1 to the runtime's key handler together with the window handle. The handle
    /// is formatted as uppercase hex with at least 8 digits, so 0x1A2B becomes "HWND00001A2B".
    /// There is no install check, and any error is swallowed.
    /// </summary>
    public static void ShowRMInfoDesk(IntPtr windowHandle)
    {
      try
      {
        galvolin.common.ramain.RAclsRAKeys formAssigmentKeys = new galvolin.common.ramain.RAclsRAKeys();

        formAssigmentKeys.RA_Keys(false, new KeyEventArgs(Keys.F1 | Keys.Control | Keys.Alt), "HWND" + windowHandle.ToString("X8"));
      }
      catch (Exception)
      {
      }
    }

    /// <summary>
    /// Wraps text in a minimal HTML page with the Segoe UI font and shows it in HintDialog. Empty
    /// text becomes "&lt;LEER&gt;" and an empty title becomes "SELVOLIO".
    /// </summary>
    public static void ShowRMMessageBox(string text, string title)
    {
      string body = "";

      if (string.IsNullOrEmpty(text))
      {
        text = "<LEER>";
      }

      if (string.IsNullOrEmpty(title))
      {
        title = "SELVOLIO";
      }

      body += "<html>";
      body += "<body style=\"font-family: Segoe UI\">";
      body += text;
      body += "</body>";
      body += "</html>";

      // Set before showing and not restored afterwards, so it stays false for every later user of
      // SharedProperties.
      SharedProperties.ExecuteHyperlinks = false;
      HintDialog.Show(body, title, "");
    }

    /// <summary>
    /// Uses RARuntime.Instance directly, with no install check; any exception, including a missing
    /// runtime, is swallowed.
    /// </summary>
    public static void ShowRMMessage(string text, string title)
    {
      try
      {
        galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx(text, title, MessageBoxButtons.OK);
      }
      catch
      {
      }
    }

    /// <summary>
    /// Maps one runtime user to an RMUserShortInfo and derives its Flags from several sources. Each
    /// call reads the user's address, rabox.ini twice (DeSync and devices) and the Sachbearbeiter
    /// list, so building the full list costs one such round per user.
    /// </summary>
    private static RMUserShortInfo CreateRMUserShortInfo(galvolin.common.ramain.IRABenutzer rmUser)
    {
      RMUserShortInfo result = new RMUserShortInfo();
      string desyncAddress = "";
      string desyncEncryptionPW = "";
      // A missing or non-numeric AdressNr is converted with a default of 0, and 0 means no address
      // is loaded.
      int adrNr = Util.ToInt(rmUser.AdressNr ?? "", 0);
      // Address lookup logging is switched on per call by a flag file.
      bool logUserAddress = File.Exists(@"C:\RA\logUserAddress.flg");
      galvolin.stm.Adresse rmUserAddress = adrNr != 0 ? RMAddressHelper.GetAddress(adrNr, true, logUserAddress) : null;

      // The DeSync and OMA fields below receive the same two values; with no address both are "".
      GetRMUserDeSyncValues(rmUserAddress, out desyncAddress, out desyncEncryptionPW);

      result.AddressNumber = adrNr;
      result.BEASafeID = rmUserAddress?.BeaId ?? "";
      result.BEAUserName = rmUserAddress?.BeaUser ?? "";
      result.DeSyncAddress = desyncAddress;
      result.DeSyncEncryptionPW = desyncEncryptionPW;
      result.EMail = rmUser.EMail ?? "";
      result.EName = rmUser.EName ?? "";
      result.FirstName = rmUser.Vorname ?? "";
      result.LastName = rmUser.Nachname ?? "";
      result.Name = rmUser.SName ?? "";
      result.Number = rmUser.Benutzernummer;
      result.OMAAddress = desyncAddress;
      result.OMAEncryptionPW = desyncEncryptionPW;
      result.OnlineID = rmUser.OKennung ?? "";
      result.OPC101PCP = rmUser._OCP101PCP ?? "";
      result.Password = rmUser.Passwort ?? "";
      result.Path = rmUser.BenutzerPfad ?? "";
      result.PictureFile = GetRMUserPictureFile(rmUser);
      result.SBShortcuts = GetRMUserSBShortcuts(rmUser.Benutzernummer);
      result.ShortCut = rmUser.BenutzerKuerzel ?? "";
      result.RAOnlineID = rmUser.RAOKennung ?? "";
      result.UserGuid = rmUser.BenutzerGUID;

      // GoEnabled follows the [DeSync] aktiv entry in the user's rabox.ini.
      if (GetRMUserRABoxActive(result.Number))
      {
        result.Flags |= RMUserShortInfo.RMUserShortInfoFlags.GoEnabled;
      }

      if (rmUser.RmoServiceSettings.GoAp.Active)
      {
        result.Flags |= RMUserShortInfo.RMUserShortInfoFlags.MobilAPEnabled;
      }

      // EDeskAppEnabled needs both a non-empty OnlineID and a non-empty EMail.
      if (!string.IsNullOrEmpty(result.OnlineID) && !string.IsNullOrEmpty(result.EMail))
      {
        result.Flags |= RMUserShortInfo.RMUserShortInfoFlags.EDeskAppEnabled;
      }

      if (!string.IsNullOrEmpty(result.OMAAddress))
      {
        result.Flags |= RMUserShortInfo.RMUserShortInfoFlags.OMAAppEnabled;
      }

      // AppAkteEnabled depends on a bit in the address's Zustellung value; without an address it
      // stays unset.
      if (GetRMUserAppAkteActive(rmUserAddress))
      {
        result.Flags |= RMUserShortInfo.RMUserShortInfoFlags.AppAkteEnabled;
      }

      // Passes false twice so the synthetic MobilAP and E-Desk entries are left out of the device
      // list.
      result.RMODeviceInfos = GetRMUserDevicesInternal(rmUser.Benutzernummer, false, false);

      return result;
    }

    /// <summary>
    /// Uses the first character of the "ExePath" registry value as a drive letter, so "C:\x" gives
    /// "C:\ra\". A missing or empty value gives "", and GetRMFolderPath then uses "" as its local
    /// root.
    /// </summary>
    private static string GetLocalDatPath()
    {
      string result = "";
      string localPath = "";

      try
      {
        result = GetRMRegistryValue_Global("ExePath");

        if (result.Length > 0)
        {
          localPath = string.Format("{0}:\\ra\\", result[0]);
        }
      }
      catch
      {
      }

      return localPath;
    }

    /// <summary>
    /// Both strings come from RMAddressHelper. The result is true only when the OMA address is
    /// non-empty; a null address gives two empty strings and false.
    /// </summary>
    private static bool GetRMUserOMAValues(galvolin.stm.Adresse rmUserAddress, out string omaAddress, out string omaEncryptionPW)
    {
      bool result = false;

      omaAddress = "";
      omaEncryptionPW = "";

      if (rmUserAddress != null)
      {
        omaAddress = RMAddressHelper.GetOMAAddress(rmUserAddress);
        omaEncryptionPW = RMAddressHelper.GetOMAEncryptionPW(rmUserAddress);
        result = !string.IsNullOrEmpty(omaAddress);
      }

      return result;
    }

    /// <summary>
    /// Forwards to GetRMUserOMAValues, so DeSync and OMA values always come from the same source.
    /// </summary>
    private static bool GetRMUserDeSyncValues(galvolin.stm.Adresse rmUserAddress, out string desyncAddress, out string desyncEncryptionPW)
    {
      desyncAddress = "";
      desyncEncryptionPW = "";

      return GetRMUserOMAValues(rmUserAddress, out desyncAddress, out desyncEncryptionPW);
    }

    /// <summary>
    /// Looks up the user in the given list and returns BenutzerPfad\foto.jpg if it exists,
    /// otherwise foto.bmp, otherwise "". The .jpg file is preferred when both exist.
    /// </summary>
    private static string GetRMUserPictureFile(galvolin.common.ramain.RABenutzerListe rmUsers, int rmUserNumber)
    {
      string result = "";

      if (_isSELVOLIOInstalled)
      {
        if (rmUsers != null && rmUsers.Count > 0)
        {
          if (rmUsers.Exists(rmUserNumber))
          {
            galvolin.common.ramain.IRABenutzer rmUser = rmUsers.get_ItemBenutzerNummer(rmUserNumber);

            if (rmUser != null && !string.IsNullOrEmpty(rmUser.BenutzerPfad))
            {
              string file = Util.AddBS(rmUser.BenutzerPfad) + "foto";

              if (File.Exists(file + ".jpg")) result = file + ".jpg";
              else if (File.Exists(file + ".bmp")) result = file + ".bmp";
            }
          }
        }
      }

      return result;
    }

    /// <summary>
    /// Same picture lookup as the overload above, for a user object already in hand.
    /// </summary>
    private static string GetRMUserPictureFile(galvolin.common.ramain.IRABenutzer rmUser)
    {
      string result = "";

      if (_isSELVOLIOInstalled)
      {
        if (rmUser != null && !string.IsNullOrEmpty(rmUser.BenutzerPfad))
        {
          string file = Util.AddBS(rmUser.BenutzerPfad) + "foto";

          if (File.Exists(file + ".jpg")) result = file + ".jpg";
          else if (File.Exists(file + ".bmp")) result = file + ".bmp";
        }
      }

      return result;
    }

    /// <summary>
    /// Lazily creates the shared user list once; every user query in this class goes through it.
    /// </summary>
    private static galvolin.common.ramain.RABenutzerListe GetRABenutzerliste()
    {
      if (_rmUsers == null)
      {
        _rmUsers = new galvolin.common.ramain.RABenutzerListe(false, false);
      }

      return _rmUsers;
    }

    private static galvolin.stm.colReferate GetRMColReferate()
    {
      if (_referateList == null)
      {
        _referateList = new galvolin.stm.colReferate();
      }

      return _referateList;
    }

    /// <summary>
    /// Lazily creates the shared Sachbearbeiter collection once, passing true to its constructor.
    /// </summary>
    private static galvolin.stm.Sachbearbeiter.colSachbearbeiter GetRMColSachbearbeiter()
    {
      if (_sbList == null)
      {
        _sbList = new galvolin.stm.Sachbearbeiter.colSachbearbeiter(true);
      }

      return _sbList;
    }

    /// <summary>
    /// Reads a value under the Global key of HKEY_CURRENT_USER. A missing key or value, or any
    /// error, gives "". The "" default passed to GetValue keeps ToString from seeing null.
    /// </summary>
    private static string GetRMRegistryValue_Global(string key)
    {
      const string keyPath = @"SOFTWARE\SELVOLIO\SELVOLIO\Global";
      string result = "";
      string defaultValue = "";
      RegistryKey regKey = null;

      try
      {
        regKey = Registry.CurrentUser.OpenSubKey(keyPath);

        if (regKey != null)
        {
          result = regKey.GetValue(key, defaultValue).ToString();
        }
      }
      catch
      {
      }

      return result;
    }

    /// <summary>
    /// Reads [RMO-Dienste] RmoDevices from the user's rabox.ini. Entries are separated by ';' and
    /// fields by '|'. Example: "d1|P|a|b|true;d2|T;d3" gives d1 with its active flag from
    /// Util.ToBoolean of field 4, d2 marked active, and d3 skipped because it has fewer than two
    /// fields.
    /// </summary>
    private static List<RMRMODeviceInfo> GetRMUserDevicesInternal(int rmUserNumber, bool includeMobilAPAsDevice, bool includeEDeskAsDevice)
    {
      List<RMRMODeviceInfo> result = new List<RMRMODeviceInfo>();
      string filePath = GetRMUserPath(rmUserNumber) + "rabox.ini";

      if (File.Exists(filePath))
      {
        string deviceData = CachedINIReader.Read("RMO-Dienste", "RmoDevices", "", filePath);

        if (!string.IsNullOrEmpty(deviceData))
        {
          string[] allIDAndNames = deviceData.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

          foreach (string currentIDAndName in allIDAndNames)
          {
            string[] idAndName = currentIDAndName.Split('|');

            if (idAndName.Length >= 5)
            {
              result.Add(new RMRMODeviceInfo(idAndName[0], idAndName[1], Util.ToBoolean(idAndName[4], false)));
            }
            else if (idAndName.Length >= 2)
            {
              result.Add(new RMRMODeviceInfo(idAndName[0], idAndName[1], true));
            }
          }
        }
      }

      // Mobil AP "Gerät"
      if (includeMobilAPAsDevice)
      {
        // The synthetic id embeds the license number with '/' replaced by '_'; license "12/34" and
        // user 5 give "MobilAP_12_34_5".
        string devID = string.Format("MobilAP_{0}_{1}", GetRMLicenseNumber().Replace("/", "_"), rmUserNumber);

        result.Add(new RMRMODeviceInfo(devID, devID, true));
      }

      // E-Desk App "Gerät"
      if (includeEDeskAsDevice)
      {
        // Adds the fixed E-Desk id as one more always-active device.
        result.Add(new RMRMODeviceInfo(RMRMODeviceInfo.DEVICE_ID_EDESK, "E-Desk App", true));
      }

      return result;
    }

    /// <summary>
    /// True only when the user's rabox.ini exists and its [DeSync] aktiv entry reads as true; the
    /// default is false.
    /// </summary>
    private static bool GetRMUserRABoxActive(int rmUserNumber)
    {
      bool result = false;
      string filePath = GetRMUserPath(rmUserNumber) + "rabox.ini";

      if (File.Exists(filePath))
      {
        result = CachedINIReader.Read("DeSync", "aktiv", false, filePath);
      }

      return result;
    }

    /// <summary>
    /// An address number of 0 skips the lookup and gives false.
    /// </summary>
    private static bool GetRMUserAppAkteActive(int rmUserAddressNumber)
    {
      galvolin.stm.Adresse rmUserAddress = rmUserAddressNumber != 0 ? RMAddressHelper.GetAddress(rmUserAddressNumber, false) : null;

      return GetRMUserAppAkteActive(rmUserAddress);
    }

    /// <summary>
    /// Tests bit 0x8000 of Zustellung after casting it to int; a null address gives false.
    /// </summary>
    private static bool GetRMUserAppAkteActive(galvolin.stm.Adresse rmUserAddress)
    {
      return rmUserAddress != null ? ((int)rmUserAddress.Zustellung & 0x8000) == 0x8000 : false;
    }
  }
}
