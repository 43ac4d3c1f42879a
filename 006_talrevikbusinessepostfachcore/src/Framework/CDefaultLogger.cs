/*
 * Sends logging-service calls to one shared XPTrace channel named "E-Postfach.NET", writing each
 * message through Monitor only when the trace flag for that kind of call is set. The private Log
 * class creates the channel once in its static constructor and does the flag checks, while the
 * public methods only format text and pick the flag. Instances come either from getInstance, which
 * hands out one shared object, or from the nested factory, which creates a new object per request;
 * all of them write to the same static channel.
 */
using System;
using System.Diagnostics;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
using galvolin.common.xptrace;
using galvolin.common.contracts;

namespace talrevik.business.epostfach.core.Framework {
  public class CDefaultLogger : ILoggerService {
    private static IFactory _theFactory = new CDefaultLoggerFactory();

    #region Trace
    private class Log {
      private static XPTrace clsDebug;

      static Log() {
        // The debug flag is _Default_ unless CIstInEntwicklung.isSet("MTUD") reports true, in
        // which case RFU2 is used; the choice is fixed for the process once the static constructor
        // has run.
        XPtraceAssemblyDebug theFlag = XPtraceAssemblyDebug._Default_;
        if ( CIstInEntwicklung.isSet( "MTUD" ) ) {
          theFlag = XPtraceAssemblyDebug.RFU2 ;
        }
        clsDebug = new XPTrace( "E-Postfach.NET", theFlag );
      }

      public static bool wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum logServiceEnum)
      {
          bool bRet = false;
          // Enum values not listed, including 0, leave bRet false, so such a call reports that
          // nothing would be logged.
          switch(logServiceEnum)
          {
              case ILoggerServiceDef.TLoggerServiceEnum._funcIn_:
                  bRet = clsDebug.RADebugFlag(XPtraceSysDebug._functionEnter_);
                  break;
              case ILoggerServiceDef.TLoggerServiceEnum._funcOut_:
                  bRet = clsDebug.RADebugFlag(XPtraceSysDebug._functionExit_) ;
                  break;
              case ILoggerServiceDef.TLoggerServiceEnum._logErr_:
                  bRet = clsDebug.RADebugFlag(XPtraceSysDebug._error12_);
                  break;
              case ILoggerServiceDef.TLoggerServiceEnum._logInfo_:
                  // Info messages are checked with the trace's parameterless flag test rather than
                  // a specific XPtraceSysDebug value.
                  bRet = clsDebug.RADebugFlag();
                  break;
          }
          return bRet;
      }

      public static void Trace(XPtraceSysDebug flag, string sObj, string sFunc, string sText) {
        if (clsDebug.RADebugFlag(flag))
          clsDebug.Monitor(sObj, sFunc, sText);
      }

      public static void Info(XPtraceSysDebug flag, string sObj, string sFunc, string sInfo) {
        if (clsDebug.RADebugFlag(flag))
          clsDebug.Monitor(sObj, sFunc, sInfo);
      }

      public static void Info(string sObj, string sFunc, string sInfo) {
        if (clsDebug.RADebugFlag())
          clsDebug.Monitor(sObj, sFunc, sInfo);
      }
#endregion Log
    }

    #region doInit
    public static CDefaultLogger getInstance() {
      // Created on the first call and reused afterwards; the factory path does not go through this
      // field.
      if ( _theLogger == null ) {
        _theLogger = new CDefaultLogger();
      }
      return _theLogger;
    }
    #endregion

    #region member vars
    private static CDefaultLogger _theLogger = null;
    private static string _sImplementation = "Default";
    #endregion

    #region constructor/destructor
    /// <summary>
    /// Protected, so outside code obtains instances through getInstance or the factory.
    /// </summary>
    protected CDefaultLogger() {
    }
    #endregion

    #region ILogger
    public bool wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum logServiceEnum)
    {
        return Log.wouldBeLogged(logServiceEnum);
    }
    public void funcIn(object obj, string sFunc, string sMsg) {
      // The runtime type name of obj becomes the object column, so a null obj throws
      // NullReferenceException before any flag is checked.
      Log.Info( XPtraceSysDebug._functionEnter_, obj.GetType().Name, sFunc, sMsg );
    }

    public void funcOut(object obj, string sFunc, string sMsg) {
      Log.Info( XPtraceSysDebug._functionExit_, obj.GetType().Name, sFunc, sMsg );
    }

    public void logInfo(object obj, string sFunc, string sMsg) {
      Log.Info( obj.GetType().Name, sFunc, sMsg );
    }

    public void logErr(object obj, string sFunc, string sMsg) {
      // Errors go through Log.Trace with the _error12_ flag, and the text is prefixed with "
      // Error: ".
      Log.Trace( XPtraceSysDebug._error12_, obj.GetType().Name, sFunc, " Error: " + sMsg );
    }

    public void logErr(object obj, string sFunc, System.Exception e) {
      // e.ToString() puts the exception type, message and stack trace into one trace line; a null
      // e throws.
      Log.Trace( XPtraceSysDebug._error12_, obj.GetType().Name, sFunc, " Exception: " + e.ToString() );
    }
    #endregion

    #region IFactorySupport Members

    public string Implementation {
      get { return _sImplementation; }
    }

    /**
     * Create a factory for CDefaultLogger
     */
    public IFactory getFactory() {
      return new CDefaultLoggerFactory();
    } // getFactory
    #endregion

    #region
    private class CDefaultLoggerFactory : IFactory {
      public string Implementation {
        get { return CDefaultLogger._sImplementation; }
      }

      public Type ClassType {
        get { return typeof( CDefaultLogger ); }
      }

      public string[] getClassIDs() {
        string[] arrIDs = new string[]{ 
          ILoggerServiceDef.ClassID,
          "DefaultLogger"
        };
        return arrIDs;
      }

      public bool canHandle(string sClassID, CXMLTag xmlParam) {
        // Accepts when the Implementation value is "Default" or when the class ID is
        // "DefaultLogger", so asking by that ID works whatever the XML holds.
        return xmlParam.getValue(IMailAccountManagerDef.ImplTag, "") == Implementation || sClassID=="DefaultLogger";
      }

      public object createInstance( string sClassID, CXMLTag xmlParam ) {
        CDefaultLogger pInst = null;
        if ( canHandle( sClassID, xmlParam ) ) {
          // A new object each time, separate from the one getInstance returns.
          pInst = new CDefaultLogger();
        }
        return pInst;
      } // createInstance
    } // inner class ServiceFactory
    #endregion

    #region IDisposable Members
    public void Dispose() { // from IDisposable
    }
    #endregion
  } // class
}
