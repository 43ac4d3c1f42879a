/*
 * Supplies paths, user data and data-pool lookups taken from RARuntime and INI files, as the
 * default ISelvoLioEnvironment. A static constructor builds one shared instance, whose init fixes
 * the user folder and INI paths and reads the fax sender value; CEPFFrameWork.theSelvoLioEnv falls
 * back to this instance. The pool list and the mask file are cached in static fields shared by
 * every instance, while the SB-to-user map is cached per instance. A nested IFactory answers
 * class-ID requests by creating new instances.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace talrevik.business.epostfach.core.Framework
{
  using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
  using talrevik.business.epostfach.core.Framework.Interfaces;
  using talrevik.business.epostfach.core.Framework.Helper;
  using galvolin.common.ramain;
  //-----------------Environment-Class-----------------
public class CSelvoLioEnvironment : ISelvoLioEnvironment, IFactorySupport, IDisposable
  {
    /// <summary>
    /// The pool list cache is filled only after a run of getDatenPools that threw no exception.
    /// </summary>
    private static Dictionary<string, string> _dicDatenPools = null;
    private static string _sImplementation = "Default";
    private static CSelvoLioEnvironment _theInstance = null;
    private CSBToBenutzerMap _theSBBenutzerMap = null; //Dictionary<string, string>
    /// <summary>
    /// Shared across instances, so the first call of getEFachMaskenDatei fixes which file is used.
    /// </summary>
    private static CRAMaskenDatei _dieMaskenDatei = null;
    private static IFactory _theFactory = new CSelvoLioEnvironmentFactory();
    public static ISelvoLioEnvironment getInstance()
    {
      return _theInstance;
    }
    /// <summary>
    /// Creating the instance here runs init, which reads RARuntime and an INI file. A failure there
    /// surfaces as TypeInitializationException when the class is used.
    /// </summary>
    static CSelvoLioEnvironment()
    {
      if (_theInstance == null)
      {
        _theInstance = new CSelvoLioEnvironment();
      }
    }
    private string _sRaEAkteBenutzerINI = string.Empty;
    private string _sRaEAkteMainINI = string.Empty;
    private string _sRaBenutzerPath = string.Empty;
    private string _sRAFaxKennungLC = string.Empty;
    protected CSelvoLioEnvironment()
    {
      init();
    }
    //-----------------Factory-Class---------------------
    private class CSelvoLioEnvironmentFactory : IFactory
    {
      public string Implementation
      {
        get { return CSelvoLioEnvironment._sImplementation; }
      }
      public Type ClassType
      {
        get { return typeof(CSelvoLioEnvironment); }
      }
      public string[] getClassIDs()
      {
        return new string[] { "SelvoLioEnvironment", "DefaultSelvoLioEnvironment" };
      }
      public bool canHandle(string sClassID, CXMLTag xmlParam)
      {
        // The ID "DefaultSelvoLioEnvironment" matches whatever the Implementation value is;
        // "SelvoLioEnvironment" matches only when Implementation equals "Default".
        return (xmlParam.getValue("Implementation", "") == Implementation) ||
          (sClassID == "DefaultSelvoLioEnvironment");
      }
      /// <summary>
      /// Returns null when canHandle refuses. For example, CEPFFrameWork.init asks for
      /// SelvoLioEnvironment with Implementation set to SelvoLioEnvironment. That value is not
      /// Default and the ID is not the default ID, so null comes back.
      /// </summary>
      public object createInstance(string sClassID, CXMLTag xmlParam)
      {
        CSelvoLioEnvironment instance = null;
        if (canHandle(sClassID, xmlParam))
        {
          instance = new CSelvoLioEnvironment();
        }
        return instance;
      }
    }
    /// <summary>
    /// Environment.MachineName throws InvalidOperationException when the name cannot be read. In
    /// that case the SQL computer name from RAPlatz is used instead.
    /// </summary>
    public string RAComputerName
    {
      get
      {
        try
        {
          return Environment.MachineName;
        }
        catch (Exception)
        {
          return RARuntime.Instance.RAPlatz.sSQLComputerName;
        }
      }
    }

    public string RADatPath
    {
      get { return RARuntime.Instance.RAPlatz.sDatPath; }
    }
    public string RAPoolPath
    {
      get { return RARuntime.Instance.RAPlatz.sPoolPath; }
    }
    public string RAPoolName
    {
      get { return RARuntime.Instance.RAPlatz.sPoolName; }
    }
    //=====================================================================
    public string RABenutzerPath
    {
      get { return _sRaBenutzerPath; }
    }
    /// <summary>
    /// This is the folder Mas below RADatPath, where getEFachMaskenDatei looks for efach.msk.
    /// </summary>
    public string RAMaskenFilePath
    {
      get { return Path.Combine(RADatPath, "Mas"); }
    }
    public string RABenutzer
    {
      get { return RARuntime.Instance.RABenutzer.sName; }
    }
    public long RABenutzerNr
    {
      get { return RARuntime.Instance.RABenutzer.lNummer; }
    }
    public string RABenutzerSNr
    {
      get { return RARuntime.Instance.RABenutzer.lNummer.ToString(); }

    }
    public string RAEAkteBenutzerINI
    {
      get { return _sRaEAkteBenutzerINI; }
    }
    public string RAEAkteMainINI
    {
      get { return _sRaEAkteMainINI; }
    }
    public RARuntime RARuntimeInstance
    {      
      get { return RARuntime.Instance; }
    }
    public string RAFaxKennungLC
    {
      get { return _sRAFaxKennungLC; }
    }

    /// <summary>
    /// Empty or one-character input gives RADatPath. A colon in the second position marks a drive
    /// path such as C:\x, which is returned unchanged. Anything else is reduced to its pool name
    /// and placed under RADatPath.
    /// </summary>
    public string getAbsolutePoolPath(string sPool)
    {
      if (String.IsNullOrEmpty(sPool) || sPool.Length < 2)
        return RADatPath.Clone() as String;
      if (sPool[1] == ':')
        return sPool;
      return Path.Combine(RADatPath, getPoolNameOnly(sPool));
    }
    public string getPoolNameOnly(string sPool)
    {
      String sPoolName;
      String sPoolPath;
      splitPoolPath(sPool, out sPoolPath, out sPoolName);
      return sPoolName;
    }
    /// <summary>
    /// sPool must not be null, because Trim runs before the emptiness test. Example with RADatPath
    /// D:\Dat: d:\dat\Pool2 matches the prefix case-insensitively, which leaves \Pool2, and that
    /// becomes Pool2. X:\a\Pool3 splits at the last backslash into X:\a\ and Pool3.
    /// </summary>
    public void splitPoolPath(string sPool, out string sPoolPathOnly, out string sPoolNameOnly)
    {
      String sPoolDir = "", sPoolName = "";
      sPool = sPool.Trim();
      if (String.IsNullOrEmpty(sPool) || sPool.Length < 2)
      {
        sPoolDir = RADatPath.Clone() as String;
        sPoolName = "";
      }
      else if (sPool.ToUpper().StartsWith(RADatPath.ToUpper()))
      {
        sPoolDir = RADatPath;
        sPoolName = sPool.Substring(RADatPath.Length);
      }
      else
      {
        sPoolDir = RADatPath;
        sPoolName = sPool;
        for (int i = sPool.Length - 1; i >= 0; i--)
        {
          if (sPool[i] == '\\')
          {
            sPoolDir = sPool.Substring(0, i + 1);
            sPoolName = sPool.RAMid(i + 1);
            break;
          }
        }
      }
      sPoolPathOnly = sPoolDir;
      // Backslashes are removed from the name, so the prefix case does not return a leading
      // separator.
      sPoolNameOnly = sPoolName.Replace("\\", "");
    }
    /// <summary>
    /// Keys are short lower-case pool names and values are the stored paths. On an exception, the
    /// partial dictionary is returned but not cached, so the next call builds it again.
    /// </summary>
    public Dictionary<string, string> getDatenPools()
    {
      if (_dicDatenPools != null)
        return _dicDatenPools;
      Dictionary<string, string> dic = new Dictionary<string, string>();
      try
      {
        DatenPoolCollection _dicPools = new DatenPoolCollection();
        // This counter has two roles. It stays 0 until the first key is added, and only then can
        // the hauptpool key be chosen. Afterwards it counts suffixes for duplicate keys.
        int bIsHauptpool = 0;
        String sKey;
        String sBasePath = RADatPath.ToLower();
        foreach (DatenPoolInfo item in _dicPools)
        {
          // Example: with the base d:\dat, the path D:\Dat\Akten gives the key akten. The Replace
          // works regardless of case because both sides are lowercased first.
          if (bIsHauptpool == 0 && item.sDatenPoolName.ToLower() == "hauptpool")
            sKey = "hauptpool";
          else
            sKey = item.sPath.ToLower().Replace(sBasePath, "").Replace("\\", "");
          if (sKey.RANoNothing().Length>0)
          {
            bIsHauptpool = 1;
            // Duplicate keys grow cumulatively. If akten is taken, the key becomes akten (1) and
            // the counter becomes 2; if that is also taken, the key becomes akten (1) (2).
            while (dic.ContainsKey(sKey))
            {
              sKey = string.Format("{0} ({1})", sKey, bIsHauptpool);
              bIsHauptpool += 1;
            }
            dic.Add(sKey, item.sPath);
          }
        }
        _dicDatenPools = dic;
      }
      catch (Exception e)
      {
        CEPFFrameWork.getInstance().logErr(this, e);
      }
      return dic;
    }
    //-----------------
    public bool existPool(String sPoolPathOrName)
    {
      // Empty input counts as existing, and null throws on Trim. The lowercased pool name is then
      // compared with the dictionary keys.
      sPoolPathOrName = sPoolPathOrName.Trim();
      if (String.IsNullOrEmpty(sPoolPathOrName))
        return true;
      String sPoolNameOnly = getPoolNameOnly(sPoolPathOrName).ToLower();
      Dictionary<String, String> dic = getDatenPools();
      if (dic != null && dic.ContainsKey(sPoolNameOnly))
        return true;
      return false;
    }
    /// <summary>
    /// Created lazily per instance. If the constructor throws, the error is swallowed and null is
    /// returned, and the next call tries again.
    /// </summary>
    public CSBToBenutzerMap getSBToBenutzerMap()
    {
      try
      {
        if (_theSBBenutzerMap == null)
          _theSBBenutzerMap = new CSBToBenutzerMap();
      }
      catch (Exception)
      {
      }
      return _theSBBenutzerMap;
    }
    public CRABenutzerInfos getRABenutzerInfos()
    {
      return new CRABenutzerInfos();
    }
    //-----------------
    public CRAMaskenDatei getEFachMaskenDatei()
    {
      // Built once from efach.msk in RAMaskenFilePath and then reused by every instance.
      if (_dieMaskenDatei == null)
      {
        _dieMaskenDatei = new CRAMaskenDatei(Path.Combine(RAMaskenFilePath, "efach.msk"));
      }
      return _dieMaskenDatei;
    }
    /// <summary>
    /// Looks up sDirName through the mask file's indexer.
    /// </summary>
    public string getEFachLogicalName(string sDirName)
    {
      String sStr = getEFachMaskenDatei()[sDirName];
      return sStr;
    }
    //-------------------------
    public string Implementation
    {
      get { return _sImplementation; }
    }
    /// <summary>
    /// Returns a new factory on each call.
    /// </summary>
    public IFactory getFactory()
    {
      return new CSelvoLioEnvironmentFactory(); 
    }
    public void Dispose()
    {

    }
    /// <summary>
    /// Order matters here: _sRaBenutzerPath must be set first, because the next lines read it
    /// through RABenutzerPath. Example for user number 12:
    /// &lt;RAPoolPath&gt;\benutzer\12\EAKTE_B12.INI, joined with StringExtensions.CombinePath.
    /// </summary>
    private void init()
    {
      _sRaBenutzerPath = Path.Combine(RAPoolPath, "benutzer");
      string sFilename = string.Format("EAKTE_B{0}.INI", RABenutzerNr);

      _sRaEAkteBenutzerINI = StringExtensions.CombinePath(
          StringExtensions.CombinePath(RABenutzerPath, RABenutzerSNr)
          , sFilename);

      _sRaEAkteMainINI = StringExtensions.CombinePath(RABenutzerPath, "32EloAkt.INI.neu");

      CIniFile ini = new CIniFile(_sRaEAkteMainINI, 1024);
      // The fax sender value read from section Allgemein of the main INI is stored in lower case.
      _sRAFaxKennungLC = ini.readValue("Allgemein", "FaxAbsender", "###$$$GarfieldWasNotHere$$$###").ToLower();
    }
  }

  //==========================================
}
