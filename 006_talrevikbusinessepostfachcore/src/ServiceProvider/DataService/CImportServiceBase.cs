/*
 * Runs a polling import loop for one source directory, with subclasses supplying the per-cycle
 * work. init stores the settings, attaches the class's own start and stop handlers, creates the
 * lock file object in the source directory and then calls doInit. start then alternates a wait of
 * up to AsyncCallIntervall seconds with one doAnImportCycle call until a stop is requested or a
 * cycle fails, and startAsync runs start on a background thread. A ManualResetEvent is the stop
 * flag shared between the caller and the loop: signaled means stop. Progress is reported by
 * posting events through the framework.
 */
using System;
using System.Threading;
using System.ComponentModel;
using System.IO;

// talrevik.business utilities
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.UILayer.Interfaces;
using talrevik.business.epostfach.core.DataLayer;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.ApplicationLayer.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.DataService.MultiThreading;

namespace talrevik.business.epostfach.core.ServiceProvider.DataService {
  public abstract class CImportServiceBase : IImportService {

#region static constants
    public const int DEF_IMPORT_CYCLE = 15000; // alle 15 Sekunden in eine Importverzeichnis nachschauen
    public const int DEF_DELAY_AT_START = 100; // Msec
#endregion

#region member vars
    // variables for AsnycCall
    private delegate bool TStartBackgroundDelegate();

    protected CEPFFrameWork _theFrameWork = CEPFFrameWork.getInstance();
    protected ManualResetEvent _theThreadSyncEvent = new ManualResetEvent( false );

    private static int _iSleepAtStart = DEF_DELAY_AT_START; // 100 delay at start
    private static int _iImportIntervall = DEF_IMPORT_CYCLE;
    private Guid _theID = Guid.NewGuid();
    private TStartBackgroundDelegate _theBackgroundProc;
    private AsyncOperation _theAsyncOP;
    /// <summary>
    /// Seconds, not milliseconds: 15000 / 1000 gives a default of 15 one-second sleeps between
    /// cycles.
    /// </summary>
    private int _iAsyncCallIntervall = _iImportIntervall / 1000;
    private bool _isRunning;
    /// <summary>
    /// Static name combined with SourceName in initLockFile, so each source directory gets its own
    /// lock file.
    /// </summary>
    private static string _theLockFilename = "ImportLock.lck";
    protected CFileLock _theFileLock;

    protected string _theSourceName = "";
    protected string _theTargetPath = "";
    protected IEFSettingProvider _theEFSettingProvider;
#endregion

    public event talrevik.business.epostfach.core.ServiceProvider.Interfaces.IImportServiceDef.TISEventGeneralProc OnStart;
    public event talrevik.business.epostfach.core.ServiceProvider.Interfaces.IImportServiceDef.TISEventGeneralProc OnStop;
    public event talrevik.business.epostfach.core.ServiceProvider.Interfaces.IImportServiceDef.TISEventGeneralProc OnInternalStop;
    public event talrevik.business.epostfach.core.ServiceProvider.Interfaces.IImportServiceDef.TISEventGeneralProc OnKeepAlive;
    public event talrevik.business.epostfach.core.ServiceProvider.Interfaces.IImportServiceDef.TISEventOnDataImported OnDataImported;
    public event talrevik.business.epostfach.core.ServiceProvider.Interfaces.IImportServiceDef.TISEventOnException OnException;

    // IImportService

    // To be overridden

    protected abstract bool doAnImportCycle(out string sErrText );
    /// <summary>
    /// doAnImportCycle runs once per loop pass; returning false ends the loop and its sErrText is
    /// appended to the OnInternalStop message. doInit is called last in init, after the source path
    /// and lock file are set.
    /// </summary>
    protected abstract void doInit(CXMLTag optXmlParam=null);
    protected abstract string TheImporterName { get;}
    protected abstract string TheFilenamePrefix { get; }

    protected CImportServiceBase() {
      // Replaces the unsignaled event from the field initializer with a signaled one, so a new
      // service reports ShouldStop true until startAsync clears it.
      _theThreadSyncEvent = new ManualResetEvent( true );
    }

    protected virtual void OnDataItemImported( string sTargetName, string sMsgText ) {
      // Subclasses call this for each imported item to raise OnDataImported with the target name
      // and message.
      _theFrameWork.postEvent( OnDataImported, this,
        new IImportServiceDef.TISEventArgsOnDataImported( sTargetName, sMsgText ) );
    }


    // http://social.microsoft.com/forums/fr-FR/windowscsharpfr/thread/d04739a3-44a4-438c-8c73-7d2c134ec870?prof=required
    // http://msdn.microsoft.com/fr-fr/library/ff407904(v=VS.100).aspx

    #region IImportService

#region fields
    public Guid uniqueID {
      get { return _theID; }
    }
    public string ImporterName {
      get { return TheImporterName; }
    }
    public int AsyncCallIntervall {
      get { return _iAsyncCallIntervall; }
      set { _iAsyncCallIntervall = value; }
    }
    public bool IsRunning {
      get { return _isRunning; }
    }
    public bool ShouldStop {
      // Reading blocks for up to 50 ms when the event is unsignaled and returns true at once when
      // it is signaled; every loop check pays this wait.
      get { return TheThreadSyncEvent.WaitOne( 50 ); }
      set { if ( value ) TheThreadSyncEvent.Set(); else TheThreadSyncEvent.Reset(); }
    }
    public string FilenamePrefix {
      get { return TheFilenamePrefix; }
    }
    public string SourceName {
      get { return _theSourceName; }
    }
    public string TargetPath {
      get { return _theTargetPath; }
    }
    public IEFSettingProvider TheEFSettingProvider {
      get { return _theEFSettingProvider; }
    }
    public CFileLock TheFileLock {
      get { return _theFileLock; }
    }
    #endregion

    public void init( IEFSettingProvider efSettingProvider, string sSourceName, string sTargetPath,
      int iAsyncCallIntervallInSec = 0, CXMLTag optXmlParam = null) {

      _theEFSettingProvider = efSettingProvider;
      // The path is passed through checkImportDirAllowness, and the returned value is what the
      // lock file and messages use.
      _theSourceName = CEPFDataConvention.CEPFDocDirectoryDef.checkImportDirAllowness(sSourceName);
      _theTargetPath = sTargetPath;
      // 0 keeps the current interval, which is 15 seconds unless changed through
      // AsyncCallIntervall.
      if ( iAsyncCallIntervallInSec != 0 ) {
        _iAsyncCallIntervall = iAsyncCallIntervallInSec;
      }
      _isRunning = false;
      // Leaves the service stopped after init; only startAsync clears the flag.
      ShouldStop = true;

      _theBackgroundProc = new TStartBackgroundDelegate( start );

      OnStart += new IImportServiceDef.TISEventGeneralProc( CImportServiceBase_OnStart );
      OnStop += new IImportServiceDef.TISEventGeneralProc( CImportServiceBase_OnStop );
      // Both kinds of stop go to the same handler, which sets the stop flag and clears IsRunning.
      OnInternalStop += new IImportServiceDef.TISEventGeneralProc( CImportServiceBase_OnStop );

      // Must follow the SourceName assignment above, since the lock file path is built from it.
      initLockFile();
      doInit(optXmlParam);
    }

    public bool start() {
      bool bRet = true;
      // A second call while running returns true at once without starting another loop.
      if ( IsRunning )
        return true;

      _theFrameWork.funcIn( this, ImporterName );

      string sOnStart = "OnStart: " + ImporterName + " von: " + SourceName + " nach: " + TargetPath;
      string sKeepAlive = "OnKeepAlive: " + ImporterName + " von: " + SourceName + " nach: " + TargetPath;
      string sOnStop = "OnStop: " + ImporterName + " von: " + SourceName + " nach: " + TargetPath;
      string sInternalOnStop = "OnInternalStop: ";
      string sInternalTxt = "";

      bRet = true;

      _theFrameWork.postEvent(OnStart, this,
        new IImportServiceDef.TISEventArgsGeneralProc(sOnStart));
      do {
        try {
          if ( bRet ) {
            int iDelay = 0;
            // If ShouldStop is already true, as after init without startAsync, there is no wait
            // and exactly one cycle runs before the loop condition ends it. With the default of
            // 15, the wait lasts about 15 seconds plus up to 50 ms per ShouldStop check.
            while ( ShouldStop==false && iDelay < AsyncCallIntervall ) {
              iDelay++;
              Thread.Sleep( 1000 );
            }
            _theFrameWork.postEvent(OnKeepAlive, this,
              new IImportServiceDef.TISEventArgsGeneralProc(sKeepAlive));
            _theFrameWork.logInfo(this, sKeepAlive);
            bRet = doAnImportCycle(out sInternalTxt);
          }
        } catch (Exception ex) {
          // Any exception from a cycle, the keep-alive post or the info log ends the loop; it is
          // logged and passed on as OnException.
          bRet = false; // Abbruch, wenn eine Exception auftritt
          _theFrameWork.logErr(this, ex);
          _theFrameWork.postEvent(OnException, this,
              new IImportServiceDef.TISEventArgsOnException(ex));
        }
      } while ( bRet && ShouldStop == false ); // usually, we exit here due to ShouldStop==true

      // bRet tells a requested stop (OnStop) from a failed cycle (OnInternalStop), whose message
      // carries the cycle's error text.
      if ( bRet ) {
        _theFrameWork.postEvent(OnStop, this,
          new IImportServiceDef.TISEventArgsGeneralProc(sOnStop));
      } else {
        _theFrameWork.postEvent(OnInternalStop, this,
          new IImportServiceDef.TISEventArgsGeneralProc(sInternalOnStop + sInternalTxt));
      }
      // Cleared here as well as in the stop handler, so IsRunning is false on return even if that
      // handler has not run.
      _isRunning = false;

      _theFrameWork.funcOut( this, ImporterName);
      return bRet;
    } // start

    public void startAsync() {
      if ( IsRunning ) {
        return;
      }
      // Cleared before the background call so the loop does not exit after its first cycle.
      ShouldStop = false; // wird nur einmalig gesetzt und somit wird der asynch. Prozess gemonitored
      // http://social.microsoft.com/forums/fr-FR/windowscsharpfr/thread/d04739a3-44a4-438c-8c73-7d2c134ec870?prof=required
      // http://msdn.microsoft.com/fr-fr/library/ff407904(v=VS.100).aspx
      _theAsyncOP = AsyncOperationManager.CreateOperation( null );
      // Runs start on a thread-pool thread; the AsyncOperation is passed only as the call's state
      // object.
      _theBackgroundProc.BeginInvoke( null, _theAsyncOP );
      // The caller is blocked for _iSleepAtStart, 100 ms by default, before returning.
      Thread.Sleep( _iSleepAtStart );
    } // startAsync

    public void stop() {
      // Only signals; the loop sees it at its next ShouldStop check, within about a second during
      // the wait or after the running cycle returns.
      ShouldStop = true;
      Thread.Sleep( 50 ); // Da sofort nach stop() FileLock* gecheckt wird
    } // stop
    #endregion

    private void CImportServiceBase_OnStart(IImportService imps, IImportServiceDef.TISEventArgsGeneralProc args) {
      _isRunning = true;
    }
    private void CImportServiceBase_OnStop(IImportService imps, IImportServiceDef.TISEventArgsGeneralProc args) {
      ShouldStop = true;
      _isRunning = false;
    }
    protected ManualResetEvent TheThreadSyncEvent {
      get {
        return _theThreadSyncEvent;
      }
    }

    protected void initLockFile() {
      // Created only once per instance; later init calls keep the first lock object and its path.
      if ( _theFileLock == null ) {
        ISelvoLioEnvironment theRAMEnv = _theFrameWork.theSelvoLioEnv;
        // The lock text is the user serial number, a tab, then the user name joined directly to
        // the importer name.
        string sLockInformation = theRAMEnv.RABenutzerSNr + "\t" + theRAMEnv.RABenutzer + TheImporterName;
        _theFileLock = new CFileLock( Path.Combine( SourceName, _theLockFilename ), sLockInformation );
      }
    } // initLockFile

    #region IFactorySupport Members

    public virtual string Implementation {
      get { return ""; }
    }

    /**
     * Create a factory that creates no instances
    */
    public virtual IFactory getFactory() {
      // The base class cannot be created through the factory: its factory refuses every request.
      return new CImportServiceBaseNoFactory();
    } // createFactory

    public virtual void Dispose() { // from IDisposable
      // Signals the loop to stop without waiting for it, then disposes the lock and drops the
      // reference so a second Dispose skips it.
      ShouldStop = true;
      if(_theFileLock!=null) _theFileLock.Dispose();
      _theFileLock=null;
    }

    #endregion

    // INFO: IFactory is implemented as an inner class
    private class CImportServiceBaseNoFactory : IFactory {
      public string Implementation {
        get { return ""; }
      }

      public Type ClassType {
        get { return typeof( CImportServiceBase ); }
      }

      public string[] getClassIDs() {
        string[] arrIDs = new string[] { 
          IImportServiceDef.ClassID,
          "ImportServiceBaseClass"
        };
        return arrIDs;
      }

      public bool canHandle( string sClassID, CXMLTag optionalXmlParam ) {
        return false;
      }

      public object createInstance( string sClassID, CXMLTag optionalXmlParam ) {
        return null;
      }
    } // inner class

  } // class CImportServiceBase
}
