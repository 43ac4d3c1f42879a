/*
 * Acts as the process-wide entry point for the e-Postfach core: a static constructor builds one
 * shared instance, reachable through getInstance, which owns a CEPFFactoryMan and uses it to
 * choose logger, environment and journal implementations by class ID and an Implementation value.
 * The logging wrappers put the caller name and thread id in front of each message and skip that
 * work when logging is off, while the journal calls do nothing when there is no journal service.
 * The event and message helpers hand delegates to background or foreground runners, or post
 * TTypeLessEventArgs on a channel. The XML and file-receiver helpers log their failures instead of
 * throwing. init must run before loadEPFImplDlls, because the latter uses the factory manager that
 * init creates.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.IO;
using System.Threading;
using System.Xml;
using System.Xml.Serialization;

namespace talrevik.business.epostfach.core.Framework
{
  using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
  using talrevik.business.epostfach.core.Framework.Interfaces;
  using talrevik.business.epostfach.core.Framework.Helper;
  using talrevik.business.epostfach.core.BusinessLayer.Interfaces;
  using talrevik.business.epostfach.core.Framework.Helper.EPFHelper;
  using talrevik.business.epostfach.core.DataLayer.Interfaces;
  using talrevik.business.epostfach.core.ServiceProvider;
  using galvolin.common.ramain;




  //==============
  public class CEPFFrameWork
  {
    /// <summary>
    /// Guards init so that only one caller per instance builds the factory manager and chooses the
    /// services.
    /// </summary>
    private Object _thisLock = new Object();
    /// <summary>
    /// This is the context handed to empty journal data sources. The public constructor never
    /// leaves it null, but SetSyncContext can.
    /// </summary>
    private CMySyncContext _theAppSyncContext = null;
    /// <summary>
    /// This is the shared instance, set only by the static constructor. Instances made with the
    /// public constructor are not stored here.
    /// </summary>
    protected static CEPFFrameWork _theFrameWork = null;
    /// <summary>
    /// Set by loadEPFImplDlls even when no journal service was found, so later calls with other
    /// patterns return at once.
    /// </summary>
    private bool _bDefaultImplLoaded = false;
    protected bool _bInitialized = false;
    protected bool _bImplDllsLoaded = false;
    protected CEPFFactoryMan _theEPFFactoryMan = null;
    /// <summary>
    /// Checked by funcIn, funcOut and logInfo only; logErr never reads it.
    /// </summary>
    protected bool _bEnableLoggingService = true;//umschaltbar zur Laufzeit... 
    /// <summary>
    /// Stays null when neither the constructor nor init assigned a logger; theLogger then falls
    /// back to CDefaultLogger.
    /// </summary>
    protected ILoggerService _theLogger = null;
    protected ISelvoLioEnvironment _theSelvoLioEnv = null;
    /// <summary>
    /// Null when no implementation was found, and in that case every journal wrapper below returns
    /// without acting.
    /// </summary>
    protected IEPFJournalService _theJournalService = null;
    protected CTypeLessEventContextObject _theGeneralMsgChannel = new CTypeLessEventContextObject();
    protected CTypeLessEventContextObject _theErrorMsgChannel = new CTypeLessEventContextObject();
    //------------
    public static CEPFFrameWork getInstance()
    {
      return _theFrameWork;
    }

    /// <summary>
    /// A null argument makes a fresh CMySyncContext, so AppThreadSyncContext starts out non-null.
    /// This instance builds its own factory manager through init(false) and is separate from the
    /// one returned by getInstance.
    /// </summary>
    public CEPFFrameWork(CMySyncContext syncContext = null)
    {
      _theAppSyncContext = (syncContext == null) ?
        new CMySyncContext() : syncContext;
      init(false);
    }
    /// <summary>
    /// Adds implementation DLLs from this assembly's folder, then tries once to create a journal
    /// service from them. Empty arguments fall back to defaults: the pattern
    /// talrevik.business.e-postfach.*.dll, no include regex, and an exclusion regex built from this
    /// assembly's own file name.
    /// </summary>
    public void loadEPFImplDlls(string sDllPattern = "",
                                string sRegex = "",
                                string sNotRegex = "")
    {
      if (_bDefaultImplLoaded)
        return;
      CXMLTag xmlTag = new CXMLTag();
      Assembly asm1 = Assembly.GetAssembly(typeof(CEPFFrameWork));
      string sPath1 = Path.GetDirectoryName(asm1.Location);
      string sDllPattern1 = (string.IsNullOrEmpty(sDllPattern)) ?
        "talrevik.business.e-postfach.*.dll" : sDllPattern;
      string sRegEx1 = (string.IsNullOrEmpty(sRegex)) ? "" : sRegex;
      string fname = Path.GetFileName(asm1.Location);
      // Example: for a file name core.dll the exclusion becomes (.)*((i?)(core.dll))$, which
      // matches paths ending in that name. This assembly is already registered by
      // initEPFFactoryMan.
      string sNotRegEx1 = (string.IsNullOrEmpty(sNotRegex)) ?
        @"(.)*((i?)(" + fname + @"))$" : sNotRegex;
      // Needs the factory manager created by init. The DLLs are added before the journal lookup so
      // that journal implementations inside them can be found.
      _theEPFFactoryMan.addAssemblies(sPath1, sDllPattern1, sRegEx1, sNotRegEx1);
      if (_theJournalService == null)
      {
        logInfo(this, "trying to create Journal Service implementation...");
        xmlTag.setValue("Implementation", "");
        // The as cast yields null when the created object is not an IEPFJournalService, and that
        // result is handled the same as no implementation.
        _theJournalService =
          _theEPFFactoryMan.autoCreateInstance("EPFJournalService",
                                               new string[] { "", "Default" },
                                               xmlTag) as IEPFJournalService;
        if (_theJournalService == null)
          logInfo(this, "no Journal Service is implemented!");
      }
      _bDefaultImplLoaded = true;
    }
    /// <summary>
    /// Returns the short caller name from CStaticReflection with () appended.
    /// </summary>
    public string funcName()
    {
      string s = CStaticReflection.shortCallerName() + "()";
      return s;
    }
    /// <summary>
    /// Each funcIn, funcOut and logInfo overload first checks that logging is on and that the
    /// logger would keep this level. When either check fails, the caller lookup and string.Format
    /// are skipped.
    /// </summary>
    public void funcIn(object obj, string sFormat, params object[] dynParamList)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._funcIn_))
        return;
      // The prefix is the caller name plus the managed thread id; for example, thread 7 gives
      // "<caller>[T:7] " with a trailing space.
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(), 
        Thread.CurrentThread.ManagedThreadId);
      // If the format string has more placeholders than dynParamList holds, string.Format throws
      // FormatException here, and nothing in this method catches it.
      string sText = string.Format(sFormat, dynParamList);
      theLogger.funcIn(obj, sFName, sText);
    }
    public void funcIn(object obj, string sText)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._funcIn_))
        return;
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(),
        Thread.CurrentThread.ManagedThreadId);
      theLogger.funcIn(obj, sFName, sText);
    }
    public void funcIn(object obj)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._funcIn_))
        return;
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(),
        Thread.CurrentThread.ManagedThreadId);
      theLogger.funcIn(obj, sFName, "");
    }
    public void funcOut(object obj, string sFormat, params object[] dynParamList)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._funcOut_))
        return;
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(),
        Thread.CurrentThread.ManagedThreadId);
      string sText = string.Format(sFormat, dynParamList);
      theLogger.funcOut(obj, sFName, sText);
    }
    public void funcOut(object obj)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._funcOut_))
        return;
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(),
        Thread.CurrentThread.ManagedThreadId);
      theLogger.funcOut(obj, sFName, "");
    }
    public void funcOut(object obj, string sText)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._funcOut_))
        return;
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(),
        Thread.CurrentThread.ManagedThreadId);
      theLogger.funcOut(obj, sFName, sText);
    }

    public void logInfo(object obj, string sFormat, params object[] dynParamList)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._logInfo_))
        return;
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(),
        Thread.CurrentThread.ManagedThreadId);
      string sText = string.Format(sFormat, dynParamList);
      theLogger.logInfo(obj, sFName, sText);
    }
    public void logInfo(object obj, string sText)
    {
      if (!EnableLoggingService ||
          !theLogger.wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum._logInfo_))
        return;
      string sFName = string.Format("{0}[T:{1}] ",
                      CStaticReflection.shortCallerName(),
                      Thread.CurrentThread.ManagedThreadId);
      theLogger.logInfo(obj, sFName, sText);
    }
    //no EnableLoggingFlag for errors:
    public void logErr(object obj, string sFormat, params object[] dynParamList)
    {
      // Unlike the overloads above, errors also skip the wouldBeLogged check and always reach
      // theLogger.
      string sFName = string.Format("{0}[T:{1}] ",
        CStaticReflection.shortCallerName(),
        Thread.CurrentThread.ManagedThreadId);
      string sText = string.Format(sFormat, dynParamList);
      theLogger.logErr(obj, sFName, sText);
    }
    public void logErr(object obj, string sText)
    {
      string sFName = string.Format("{0}[T:{1}] ",
                      CStaticReflection.shortCallerName(),
                      Thread.CurrentThread.ManagedThreadId);
      theLogger.logErr(obj, sFName, sText);
    }
    /// <summary>
    /// The exception object itself is passed on, so its formatting is left to the logger.
    /// </summary>
    public void logErr(object obj, Exception e)
    {
      string sFName = string.Format("{0}[T:{1}] ",
                      CStaticReflection.shortCallerName(),
                      Thread.CurrentThread.ManagedThreadId);
      theLogger.logErr(obj, sFName, e);
    }
    //-- Journal --------------------------
    public void logToJournal(IEFDocument efDoc, string sAktionText, int iErgebnisWert)
    {
      // Each journal wrapper forwards to the journal service, and quietly does nothing when
      // loadEPFImplDlls created none.
      if (theJournalService == null)
        return;
      theJournalService.logToJournal(efDoc, sAktionText, iErgebnisWert);
    }
    public void logToJournal(IEPFAppDataRepresentation adrDoc, string sAktionText, int iErgebnisWert)
    {
      if (theJournalService == null)
        return;
      theJournalService.logToJournal(adrDoc, sAktionText, iErgebnisWert);
    }
    public void logToJournal(IEPFJournalServiceDef.TJournalRecordRW journalRec)
    {
      if (theJournalService == null)
        return;
      theJournalService.logToJournal(journalRec);
    }
    /// <summary>
    /// Without a journal service, callers still get a list, empty and tied to AppThreadSyncContext,
    /// so binding code need not test for null.
    /// </summary>
    public CSimpleBindingList<IEPFJournalServiceDef.TJournalRecordR> getJournalAsDataSource(DateTime von, DateTime bis)
    {
      if (theJournalService == null)
        return new CSimpleBindingList<IEPFJournalServiceDef.TJournalRecordR>(AppThreadSyncContext);
      return theJournalService.getDataSource(von, bis);
    }

    /// <summary>
    /// This is the shape asyncCall&lt;T&gt; requires: no parameters and no return value.
    /// </summary>
    public delegate void TAsyncCallDelegate();

    /// <summary>
    /// Looks up sMethodName on T, whether public or not and whether static or instance, and runs it
    /// through the untyped asyncCall.
    /// </summary>
    public void asyncCall<T>(T target, string sMethodName) where T : class
    {
      // If several overloads share the name, GetMethod throws AmbiguousMatchException.
      MethodInfo method = typeof (T).GetMethod(sMethodName,
              BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | 
              BindingFlags.InvokeMethod | BindingFlags.SetField | BindingFlags.SetProperty | BindingFlags.OptionalParamBinding);
      // Because throwOnBindFailure is false, a method whose signature does not fit
      // TAsyncCallDelegate gives null instead of an exception.
      Delegate theDelegate = Delegate.CreateDelegate(typeof (TAsyncCallDelegate), target, method, false);
      asyncCall(theDelegate);
    }
    /// <summary>
    /// The delegate and its arguments are wrapped in CAsyncCall, which is started with
    /// startBackground.
    /// </summary>
    public void asyncCall(Delegate theDelegate, params object[] callParams)
    {
      CAsyncCall<CEPFFrameWork> myCall =
        new CAsyncCall<CEPFFrameWork>(theDelegate, callParams);
      myCall.startBackground();
    }
    /// <summary>
    /// postEvent starts its runner with startBackground and sendEvent starts its runner with
    /// startForeground. The runner class and the start method are the only differences between
    /// them.
    /// </summary>
    public void postEvent(Delegate theEvent, params object[] raiseParams)
    {
      CPostEvent pEvent = new CPostEvent(theEvent, raiseParams);
      pEvent.startBackground();
    }
    public void sendEvent(Delegate theEvent, params object[] raiseParams)
    {
      CSendEvent pEvent = new CSendEvent(theEvent, raiseParams);
      pEvent.startForeground();
    }
    /// <summary>
    /// Formats the text and posts it as a ShowMessage event on the general channel. Errors from
    /// formatting or posting are logged, not thrown.
    /// </summary>
    public void asyncMsgBroadcast(object sender, string sStringFormat, params Object[] paramList)
    {
      try
      {
        String sMsg = String.Format(sStringFormat, paramList);
        TTypeLessEventArgs args = new TTypeLessEventArgs()
        {
          TheEventName = "ShowMessage",
          TheRelatedObject = sender,
          TheSimpleEventText = sMsg
        };
        TheGeneralMsgChannel.postEvent(sender, args);
      }
      catch (Exception e)
      {
        logErr(this, e);
      }
    }
    /// <summary>
    /// Works like asyncMsgBroadcast, but uses the event name ShowErrorMessage; it also posts on
    /// TheGeneralMsgChannel.
    /// </summary>
    public void asyncErrorMsgBroadcast(object sender, string sStringFormat, params Object[] paramList)
    {
      try
      {
        String sMsg = String.Format(sStringFormat, paramList);
        TTypeLessEventArgs args = new TTypeLessEventArgs()
        {
          TheEventName = "ShowErrorMessage",
          TheRelatedObject = sender,
          TheSimpleEventText = sMsg
        };
        TheGeneralMsgChannel.postEvent(sender, args);
      }
      catch (Exception e)
      {
        logErr(this, e);
      }
    }

    /// <summary>
    /// Posts caller-built args unchanged. The sync variant below calls sendEvent on the same
    /// channel instead of postEvent.
    /// </summary>
    public void asyncSpecificMsgBroadcast(object sender, TTypeLessEventArgs args)
    {
      try
      {
        TheGeneralMsgChannel.postEvent(sender, args);
      }
      catch (Exception e)
      {
        logErr(this, e);
      }
    }
    public void syncSpecificMsgBroadcast(object sender, TTypeLessEventArgs args)
    {
      try
      {
        TheGeneralMsgChannel.sendEvent(sender, args);
      }
      catch (Exception e)
      {
        logErr(this, e);
      }
    }

    public CMySyncContext AppThreadSyncContext
    {
      get { return _theAppSyncContext; }
    }
    /// <summary>
    /// Unlike the constructor, this stores a null argument as is, so AppThreadSyncContext and empty
    /// journal lists can then carry null.
    /// </summary>
    public void SetSyncContext(CMySyncContext syncContext = null)
    {
      _theAppSyncContext = syncContext;
    }
    /// <summary>
    /// Writes obj to sFilename and replaces any existing file. Any failure, including a type
    /// XmlSerializer cannot handle, is logged and swallowed, so the caller cannot tell that it
    /// failed.
    /// </summary>
    public void xmlSerialize(string sFilename, Type objType, object obj)
    {
      try
      {
        XmlSerializer x = new XmlSerializer(objType);
        using (TextWriter writer = new StreamWriter(sFilename))
        {
          x.Serialize(writer, obj);
        }
      }
      catch (Exception e)
      {

        logErr(this, e);
      }
    }
    public object xmlDeserialize(string sFilename, Type objType)
    {
      object obj = null;
      try
      {
        XmlSerializer x = new XmlSerializer(objType);
        using (XmlTextReader reader = new XmlTextReader(sFilename))
        {
          // Clearing the resolver stops the reader from fetching external DTDs or entities that
          // the file refers to.
          reader.XmlResolver = null;
          obj = x.Deserialize(reader);
        }
      }
      catch (Exception e)
      {

        logErr(this, e);
      }
      // This is null when reading or deserializing failed.
      return obj;
    }
    /// <summary>
    /// Returns null both on failure and when the result is not a TClass.
    /// </summary>
    public TClass xmlDeserialize<TClass>(string sFilename) where TClass : class
    {
      return xmlDeserialize(sFilename, typeof(TClass)) as TClass;
    }
    public CEPFFactoryMan theFactoryMan
    {
      get { return _theEPFFactoryMan; }
    }
    public bool EnableLoggingService
    {
      get
      {
        return _bEnableLoggingService;
      }
      set
      {
        _bEnableLoggingService = value;
      }
    }
    /// <summary>
    /// Falls back to the CDefaultLogger singleton when no logger was set, so logging calls made
    /// during init have somewhere to go.
    /// </summary>
    public ILoggerService theLogger
    {
      get
      {
        if (_theLogger != null)
          return _theLogger;
        ILoggerService theDefLogger = CDefaultLogger.getInstance();
        return theDefLogger;
      }
    }
    /// <summary>
    /// Falls back to the shared CSelvoLioEnvironment instance when init found no replacement.
    /// </summary>
    public ISelvoLioEnvironment theSelvoLioEnv
    {
      get
      {
        if (_theSelvoLioEnv != null)
          return _theSelvoLioEnv;
        return CSelvoLioEnvironment.getInstance();
      }
    }
    public IEPFJournalService theJournalService
    {
      get
      {
        return _theJournalService;
      }
    }

    public RARuntime RAMain
    {
      get { return RARuntime.Instance; }
    }
    public CTypeLessEventContextObject TheGeneralMsgChannel
    {
      get { return _theGeneralMsgChannel; }
    }
    public CTypeLessEventContextObject TheErrorMsgChannel
    {
      get { return _theErrorMsgChannel; }
    }
    /// <summary>
    /// Builds the factory manager and chooses the logger and the environment, once per instance. A
    /// second call returns early because _theEPFFactoryMan is already set.
    /// </summary>
    protected void init(bool bLoadImplDlls)
    {
      // Runs before any logger is chosen, so this entry goes to the logger set by the constructor
      // or to the CDefaultLogger fallback.
      funcIn(this);
      ILoggerService loggerService = null;
      ISelvoLioEnvironment selvoLioEnv = null;
      lock (_thisLock)
      {
        if (_theEPFFactoryMan != null)
          return;
        initEPFFactoryMan(bLoadImplDlls);
        CXMLTag xmlParams = new CXMLTag();
        // When a debugger is attached, a "Debug" logger implementation is tried first.
        // "SelvoLioLogger" is tried only if no debug logger was created.
        if (Debugger.IsAttached)
        {
          logInfo(this, "trying to create specific debug-logger...");
          xmlParams.setValue("Implementation", "Debug");
          loggerService =
            theFactoryMan.createInstance("LoggerService", xmlParams) as ILoggerService;
        }
        if (loggerService == null)
        {
          logInfo(this, "trying to create specific SelvoLioLogger implementation...");
          xmlParams.setValue("Implementation", "SelvoLioLogger");
          loggerService =
            theFactoryMan.createInstance("LoggerService", xmlParams) as ILoggerService;
        }
        // If neither factory call produced a logger, the logger set by the constructor stays in
        // place.
        if (loggerService != null)
          _theLogger = loggerService;
        //--------- Überschreiben der Default SelvoLioEnvironment Klasse ------
        logInfo(this, "trying to create specific SelvoLioEntvironment implementation...");
        // The same xmlParams object is reused, and each setValue replaces Implementation. The
        // built-in CSelvoLioEnvironment factory's canHandle returns false for this class ID and
        // value, so any replacement must come from another registered factory.
        xmlParams.setValue("Implementation", "SelvoLioEnvironment");
        selvoLioEnv = _theEPFFactoryMan.createInstance("SelvoLioEnvironment", xmlParams) as ISelvoLioEnvironment;
        if (selvoLioEnv != null)
          _theSelvoLioEnv = selvoLioEnv;
        // Records whether DLLs were loaded here; loadEPFImplDlls keeps its own separate flag.
        _bInitialized = true;
        _bImplDllsLoaded = bLoadImplDlls;
      }
      funcOut(this);
    }
    /// <summary>
    /// Always registers this assembly. With bLoadImplDlls set, it also scans the assembly's folder
    /// using the same defaults as loadEPFImplDlls.
    /// </summary>
    protected void initEPFFactoryMan(bool bLoadImplDlls = false)
    {
      logInfo(this, "Initializing Class Factory Manager...");
      // The manager receives the namespace of IFactory as a string.
      _theEPFFactoryMan = new CEPFFactoryMan(typeof(IFactory).Namespace);
      Assembly asm1 = Assembly.GetAssembly(typeof(CEPFFrameWork));
      _theEPFFactoryMan.addAssembly(asm1);
      //--------- Automatisches Laden der Default Library's ------
      if (bLoadImplDlls)
      {
        string sPath1 = Path.GetDirectoryName(asm1.Location);
        string sDllPattern1 = "talrevik.business.e-postfach.*.dll";
        string sRegEx1 = "";
        string fname = Path.GetFileName(asm1.Location);
        string sNotRegEx1 = @"(.)*((i?)(" + fname + @"))$";
        _theEPFFactoryMan.addAssemblies(sPath1, sDllPattern1, sRegEx1, sNotRegEx1);
      }
    }
    /// <summary>
    /// Runs once, before the type is first used. It uses the protected constructor, which does not
    /// call init, and then calls init itself. An exception here surfaces as
    /// TypeInitializationException on later uses of the class.
    /// </summary>
    static CEPFFrameWork()
    {
      if (_theFrameWork == null)
      {
        _theFrameWork = new CEPFFrameWork("xxxInternalxxx");
        _theFrameWork.init(false);
      }
    }
    /// <summary>
    /// The string parameter only selects this overload. It sets a sync context and a starting
    /// logger, CDebugLogger under a debugger and CDefaultLogger otherwise, so init can log before
    /// its factory lookups.
    /// </summary>
    protected CEPFFrameWork(string xxxInternalxxx)
    {
      _theAppSyncContext = new CMySyncContext();
      if (Debugger.IsAttached)
      {
        _theLogger = new CDebugLogger();
      }
      else
      {
        _theLogger = CDefaultLogger.getInstance();
      }      
    }
    /// <summary>
    /// Delegates to a new CEPFFileReceiver. Exceptions are logged and reported as false. The exit
    /// log line shows the name from fullCallerName and the result, for example "&lt;name&gt; -&gt;
    /// False".
    /// </summary>
    public bool simpleAddFileToEFach(string sSourceFile, string sEFachID, string sReserved = "")
    {
      bool bRC = false;
      string sFN = CStaticReflection.fullCallerName();
      funcIn(this, sFN);
      try
      {
        CEPFFileReceiver v = new CEPFFileReceiver();
        bRC = v.simpleAddFileToEFach(sSourceFile, sEFachID, sReserved);
      }
      catch (Exception e)
      {
        logErr(this, e);
      }
      finally
      {
        funcOut(this, "{0} -> {1}", sFN, bRC);
      }
      return bRC;
    }
    /// <summary>
    /// Follows the same pattern as simpleAddFileToEFach, but also passes the ISO envelope on to the
    /// receiver.
    /// </summary>
    public bool addFileToEFach(string sSourceFile, string sEFachID, CIsoEnvelope isoEnv)
    {
      bool bRC = false;
      string sFN = CStaticReflection.fullCallerName();
      funcIn(this, sFN);
      try
      {
        CEPFFileReceiver v = new CEPFFileReceiver();
        bRC = v.addFileToEFach(sSourceFile, sEFachID, isoEnv);
      }
      catch (Exception e)
      {
        logErr(this, e);
      }
      finally
      {
        funcOut(this, "{0} -> {1}", sFN, bRC);
      }
      return bRC;
    }
    /// <summary>
    /// Both file-name helpers forward their arguments to CStaticMisc unchanged.
    /// </summary>
    public string makeTargetFileName(string sPath, string sFileNameOnly)
    {
      return CStaticMisc.makeTargetFileName(sPath, sFileNameOnly);
    }
    public string makeTargetCopyFileName(string sPath, string sFileNameOnly)
    {
      return CStaticMisc.makeTargetCopyFileName(sPath, sFileNameOnly);
    }
  }
}
