using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;

namespace talrevik.business.epostfach.core.Framework
{
  /// <summary>
  /// Haupt-Factory-Manager im Framework CEPF
  /// </summary>
  public class CEPFFactoryMan
  {
    protected bool _bInitialized;

    protected Dictionary<String, Dictionary<string, IFactory>> _dicFactories;
    protected string _sIFactorySupportFullname;
    protected string _sIFactoryFullname;
    protected string _sInterfaceNamespace = "";

    /// <summary>
    /// Interface-Namespace Property
    /// </summary>
    public string TheInterfaceNamespace
    {
      get { return _sInterfaceNamespace; }
    }

    /// <summary>
    /// Konstruktor 
    /// </summary>
    /// <param name="sInterfaceNamespace">Interface Namespace, in dem 
    /// IFactory und IFactorySupport zu finden sind</param>
    public CEPFFactoryMan(string sInterfaceNamespace)
    {
      _sInterfaceNamespace = sInterfaceNamespace;
      // Full names used to tell this framework's factory interfaces apart from same-named
      // interfaces elsewhere, e.g. namespace "a.b" gives "a.b.IFactory".
      _sIFactoryFullname = _sInterfaceNamespace + ".IFactory";
      _sIFactorySupportFullname = _sInterfaceNamespace + ".IFactorySupport";
      _dicFactories = new Dictionary<String, Dictionary<string, IFactory>>();
      _bInitialized = false;
    }

    /// <summary>
    /// Initialisierungsmethode der Klasse
    /// </summary>
    protected void init()
    {
      // Only sets the flag; no other setup depends on it.
      if (_bInitialized == false)
      {
        _bInitialized = true;
      }
    }

    /// <summary>
    /// Meldet eine Factory-Klasse beim Factory-Manager für alle ihre Klassen-Ids an.
    /// Am Ende kann die Factory Objekte erzeugen.
    /// </summary>
    /// <param name="iFac">Factory, die das Objekt erstellen kann.</param>
    public void registerClass(IFactory iFac)
    {
      // One factory may serve several class IDs; each ID is registered separately, so a duplicate
      // on one ID does not block the others.
      foreach (string sClassID in iFac.getClassIDs())
      {
        registerClass(sClassID, iFac);
      }
    }

    /// <summary>
    /// Meldet eine Factory für die Erzeugung der Klasse mit der Id sClassID an.
    /// </summary>
    /// <param name="sClassID">Id la "IConnection"</param>
    /// <param name="iFac">Factory, die das Objekt erstellen kann.</param>
    private void registerClass(string sClassID, IFactory iFac)
    {
      CEPFFrameWork.getInstance().funcIn(this);
      String sMsg = "";
      try
      {
        // Each class ID maps to a dictionary keyed by implementation name, so several factories
        // can serve one ID as long as their names differ.
        if (this._dicFactories.ContainsKey(sClassID))
        {
          sMsg = String.Format("{0} ist auch durch {1} implementiert.", sClassID, iFac.ClassType.Name);
          // Dictionary.Add throws ArgumentException when a second factory uses the same
          // Implementation name for this class ID; the catch below logs it and the first factory
          // stays registered.
          this._dicFactories[sClassID].Add(iFac.Implementation, iFac);

        }
        else
        {
          Dictionary<string, IFactory> dicTemp = new Dictionary<string, IFactory>();
          dicTemp.Add(iFac.Implementation, iFac);
          this._dicFactories.Add(sClassID, dicTemp);
          sMsg = String.Format("{0} ist implementiert durch {1}", sClassID, iFac.ClassType.Name);
        }
        CEPFFrameWork.getInstance().logInfo(this, sMsg);
      }
      catch (System.Exception e)
      {
        CEPFFrameWork.getInstance().logErr(this, e);
      }
      CEPFFrameWork.getInstance().funcOut(this);
    }

    /// <summary>
    ///  Methode meldet eine IFactory von sClassID wieder ab.
    /// </summary>
    /// <param name="sClassID">Klassen-Id</param>
    public void deregisterClass(string sClassID)
    {
      try
      {
        // Removes every implementation registered under this ID at once; an unknown ID is simply
        // ignored.
        this._dicFactories.Remove(sClassID);
      }
      catch { }
    }

    /// <summary>
    /// Erstellung einer Instanz einer registrierten Klasse anhand ihrer Id.
    /// </summary>
    /// <param name="sClassID">Id, unter der die Klasse registriert ist</param>
    /// <param name="xmlParam">Konfigurationsdaten für den Konstruktor</param>
    /// <returns>erzeugtes Objekt</returns>
    public Object createInstance(string sClassID, CXMLTag xmlParam)
    {
      String sImpl = String.Empty;
      Object result = null;

      try
      {
        // A null xmlParam throws here and is logged by the catch, so the method returns null
        // rather than throwing.
        sImpl = xmlParam.getValue("Implementation", "");
        CEPFFrameWork.getInstance().funcIn(this, "ClassID: {0}, Impl: {1}", sClassID, sImpl);
        
        //Falls irgendwo registriert die Klasse
        //Holen die Factories zu der sClassID raus
        //Holen die richtige Factory zu Imnplementation raus.
        //Erzeugen unter Verwendung der xmlParam.
        if (this._dicFactories.ContainsKey(sClassID))
        {
          // An empty or missing "Implementation" value selects the first factory that accepts the
          // configuration; a name that is not registered yields null without trying other
          // factories.
          if (sImpl != "")
          {
            Dictionary<string, IFactory> dic = this._dicFactories[sClassID];

            if (dic.ContainsKey(sImpl))
            {
              result = dic[sImpl].createInstance(sClassID, xmlParam);
            }
          }
          else
          {
            // Order follows dictionary enumeration, which is not guaranteed to match registration
            // order; a factory whose canHandle is true but returns null is skipped and the search
            // continues.
            foreach (KeyValuePair<string, IFactory> kv in this._dicFactories[sClassID])
            {
              IFactory fac = kv.Value;
              if (fac.canHandle(sClassID, xmlParam))
              {
                result = fac.createInstance(sClassID, xmlParam);
                if (result != null)
                  break;
              }
            }
          }
        }
        else
        {
          CEPFFrameWork.getInstance().logErr(this, "{0} ist nicht implementiert!", sClassID);
        }
      }
      catch (System.Exception e)
      {
        CEPFFrameWork.getInstance().logErr(this, e);
      }
      if (result != null)
        CEPFFrameWork.getInstance().logInfo(this, "({0}) of {1}", sClassID, result.GetType().Name);
      else
        CEPFFrameWork.getInstance().logInfo(this, "({0}) of nothing!", sClassID);

      CEPFFrameWork.getInstance().funcOut(this, "ClassID: {0}, Impl: {1}, Result: {2}", sClassID, sImpl, (result != null));

      return result;
    }

    /// <summary>
    /// Erstellung einer Instanz einer registrierten Klasse anhand ihrer Id.
    /// </summary>
    /// <param name="sClassID">Id, unter der die Klasse registriert ist</param>
    /// <param name="xmlParam">Konfigurationsdaten für den Konstruktor</param>
    /// <param name="arrImpl">Implementierungsnamen zum Scannen der Klasse sClassID</param>
    /// <returns>erzeugtes Objekt</returns>
    public Object autoCreateInstance(string sClassID, string[] arrImpl, CXMLTag xmlParam = null)
    {
        Object result = null;
      try
      {
        CEPFFrameWork.getInstance().funcIn(this, "ClassID: {0}", sClassID);

        if (xmlParam == null)
          xmlParam = new CXMLTag();

        // Names are tried in array order and the first non-null result wins; an empty array
        // returns null, and a null array is caught and logged.
        foreach (string imp in arrImpl)
        {
          // This overwrites "Implementation" in the caller's tag, so after the call it holds the
          // last name tried, which for a success is the one that produced the result.
          xmlParam.setValue("Implementation", imp);
          result = createInstance(sClassID, xmlParam);
          if (result != null)
            break;
        }
      }
      catch (System.Exception e)
      {
        CEPFFrameWork.getInstance().logErr(this, e);
      }

      CEPFFrameWork.getInstance().funcOut(this, "ClassID: {0}, Result: {1}", sClassID, (result != null));

      return result;
    }

    /// <summary>
    /// Lade eine dll-Datei in das Framework.
    /// Registriere danach alle IFactory-Objekte in der dll-Datei nach sClassID.
    /// </summary>
    /// <param name="asm">dll-Datei</param>
    public void addAssembly(Assembly asm)
    {
      List<Type> lstFactorySupport = new List<Type>();
      List<IFactory> lstFactories = new List<IFactory>();
      IFactory iFac = null;

      foreach (Type type in asm.GetTypes())
      {
        // GetInterface finds the interface by name only, so the FullName comparison against the
        // configured namespace is what limits matches to this framework's interfaces.
        Type iface = type.GetInterface("IFactorySupport");

        // Types implementing IFactorySupport go to the else-branch never, so a class implementing
        // both interfaces is not instantiated as a factory here.
        if (type.IsClass && !type.IsAbstract && iface != null && iface.FullName == this._sIFactorySupportFullname)
        {
          lstFactorySupport.Add(type);
        }
        else
        {
          iface = type.GetInterface("IFactory");
          if (type.IsClass && !type.IsAbstract && iface != null && iface.FullName == this._sIFactoryFullname)
          {
            // Needs a public parameterless constructor; a failure here aborts the scan of the rest
            // of this assembly and, when called via the filename overload, is logged there.
            iFac = Activator.CreateInstance(type) as IFactory;
            lstFactories.Add(iFac);
            registerClass(iFac);
          }
        }
      }
      // This block runs only under a debugger and computes whether each support type has a
      // matching factory, but its result is not used afterwards.
      if (System.Diagnostics.Debugger.IsAttached)
      {
        bool found = false;

        foreach (Type type in lstFactorySupport)
        {
          try
          {
            found = false;
            foreach (IFactory ifac in lstFactories)
            {
              if (ifac.ClassType.FullName == type.FullName)
              {
                found = true;
                break;
              }
            }
          }
          catch
          { }
        }
      }
    }

    /// <summary>
    /// Gibt alle Factories zu einer Id (Klassenname) zurück.
    /// Beispiel:
    /// sClassID = "CHttpClient"
    /// Rückgabe: Liste aller IFactory-Objekte, die "CHttpClient" erstellen können.
    /// </summary>
    /// <param name="sClassID">Id o. Name der zu erstellenden Klasse</param>
    /// <returns>Liste aller IFactory-Objekte</returns>
    public List<IFactory> getFactoriesOf(string sClassID)
    {
      List<IFactory> lst = new List<IFactory>();
      try
      {
        if (this._dicFactories.ContainsKey(sClassID))
          lst = (from item in this._dicFactories[sClassID] select item.Value).ToList();
      }
      catch (System.Exception e)
      {
        CEPFFrameWork.getInstance().logErr(this, e);
      }
      return lst;
    }

    /// <summary>
    /// Gibt alle Implementierungsnamen zusammen mit ihren Factories zu einer Id (Klassenname) zurück.
    /// Beispiel:
    /// sClassID = "CHttpClient"
    /// Rückgabe: Implementierung=>IFactory-Objekte, die "CHttpClient" erstellen können.
    /// </summary>
    /// <param name="sClassID">Id o. Name der zu erstellenden Klasse</param>
    /// <returns>Implementierung=>IFactory-Objektmap</returns>
    public Dictionary<string, IFactory> getFactoryImplMapOf(string sClassID)
    {
      Dictionary<string, IFactory> dic = new Dictionary<string, IFactory>();
      try
      {
        if (this._dicFactories.ContainsKey(sClassID))
          dic = this._dicFactories[sClassID];
      }
      catch (System.Exception e)
      {
        CEPFFrameWork.getInstance().logErr(this, e);
      }
      return dic;
    }


    /// <summary>
    /// Lade eine dll-Datei aus dem Dateisystem in das Framework.
    /// Registriere danach alle IFactory-Objekte in der dll-Datei nach sClassID.
    /// </summary>
    /// <param name="sAsmFilename">Filename der dll-Datei</param>
    public void addAssembly(string sAsmFilename)
    {
      CEPFFrameWork f = CEPFFrameWork.getInstance();
      f.funcIn(this, sAsmFilename);
      try
      {
        f.logInfo(this, "Start loading {0} ...", sAsmFilename);
        // LoadFrom loads into the load-from context; loading the same path again returns the
        // already loaded assembly, whose factories are then registered a second time, producing
        // duplicate-name errors in the log.
        Assembly asm = Assembly.LoadFrom(sAsmFilename);
        addAssembly(asm);
        f.logInfo(this, "{0} loaded!", sAsmFilename);
      }
      catch (System.Exception e)
      {
        f.logErr(this, e);
      }
      f.funcOut(this, sAsmFilename);
    }
    /// <summary>
    /// Lade **alle** dll-Dateien eines Verzeichnisses und übergebe diese an die Framework
    /// Methode addAssembly(String sAsmFilename).
    /// </summary>
    /// <param name="sDirectory">Das Verzeichnis</param>
    /// <param name="sAsmGrabPattern">Dateimuster</param>
    public void addAssemblies(string sDirectory, string sAsmGrabPattern, string sRegexFilter, string sNotRegexFilter)
    {
      CEPFFrameWork f = CEPFFrameWork.getInstance();
      string sFunc = String.Format("Dir:{0} ; Pattern:{1} ; Regex:{2} ; NotRegex:{3}", sDirectory, sAsmGrabPattern, sRegexFilter, sNotRegexFilter);
      f.funcIn(this, sFunc);
      try
      {
        CFileGrabber fgrabber = new CFileGrabber()
        {
          TheDirectory = sDirectory,
          TheGrabPattern = sAsmGrabPattern,
          TheRegexFilter = sRegexFilter,
          TheRegexNotFilter = sNotRegexFilter
        };
        fgrabber.start();
        // Each file is loaded independently; a failing file is logged inside addAssembly(string)
        // and the remaining files are still processed.
        foreach (string file in fgrabber)
        {
          this.addAssembly(file);
        }
      }
      catch (System.Exception e)
      {
        f.logErr(this, e);
      }
      f.funcOut(this, sFunc);
    }

    ///<summary>
    /// Statische Eintragung aller Plugins, die erzeugt werden können
    /// in die CEPF.FactoryManager.CFactoryMan.
    ///</summary>
    static CEPFFactoryMan()
    {
      // Runs once, before first use of the type: scans only this class's own assembly, and for
      // every concrete class implementing an interface named IFactorySupport reads each static field (own or inherited) typed
      // IFactory (or implementing it), so that the field's initializer runs.
      Assembly asm = Assembly.GetAssembly(typeof(CEPFFactoryMan));
      foreach (Type type in asm.GetTypes())
      {
        if (type.IsClass && !type.IsAbstract && type.GetInterface("IFactorySupport") != null)
        {
          try
          {
            bool bFactoryFound = false;
            FieldInfo[] fields = type.GetFields(BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Static | BindingFlags.FlattenHierarchy);
            foreach (FieldInfo field in fields)
            {
              try
              {
                Type ft = field.FieldType;
                // The match is by simple name only, so an IFactory from any namespace counts here,
                // unlike addAssembly, which compares full names.
                if (ft.Name == "IFactory" ||ft.GetInterface("IFactory") != null)
                {
                  // Reading the field through InvokeMember forces the declaring type's static
                  // initialization; the returned value itself is discarded.
                  type.InvokeMember(field.Name, BindingFlags.FlattenHierarchy |
                    BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static | BindingFlags.GetField,
                    null,
                    null,
                    null);
                  bFactoryFound = true;
                }
              }
              catch { } //falls field.FieldType nicht clear ist => throws TypeLoadException
            }
            // A support type without such a field shows an error box and asks the application to
            // exit; Application.Exit does not stop this loop, so the remaining types are still
            // scanned.
            if (!bFactoryFound)
            {
              System.Windows.Forms.MessageBox.Show(String.Format("Die Klasse {0} implementiert IFactorySupport, aber hat keine statische Membervariable von IFactoryImpl angelegt. Bitte überprüfen!!!\n\n Das Programm wird jetzt beendet!",
                    type.FullName), asm.FullName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
              System.Windows.Forms.Application.Exit();
            }
          }
          catch { }
        }
      }
    }
  }
}
