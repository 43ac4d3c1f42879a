/*
 * Provides a logger service variant that writes nothing and whose wouldBeLogged answer depends
 * only on whether a debugger is attached to the process. A private nested factory lets the
 * framework create it by the logger class ID when the configuration's Implementation value equals
 * "EPFFrameWork-Debug".
 */
using System;
using System.Diagnostics;

// talrevik.business utilities
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;

namespace talrevik.business.epostfach.core.Framework {

	public class CDebugLogger : IFactorySupport, ILoggerService
  {

    /// <summary>
    /// Shared by the logger and its nested factory; the configured Implementation value must equal
    /// this string exactly for canHandle to accept it.
    /// </summary>
    private static string _sImplementation = "EPFFrameWork-Debug";
    private static IFactory _theFactory = new CDebugLoggerFactory();

    public CDebugLogger()
    {
    }

    public bool wouldBeLogged(ILoggerServiceDef.TLoggerServiceEnum logServiceEnum)
    {
        // Gives the same answer for every log kind: true whenever a debugger is attached, false
        // otherwise.
        return Debugger.IsAttached;
    }

    public void funcIn( object obj, string sFunc, string sMsg ) {
    }

    public void funcOut( object obj, string sFunc, string sMsg ) {
    }

    public void logInfo( object obj, string sFunc, string sMsg ) {
    }

    public void logErr( object obj, string sFunc, string sMsg ) {
    }

    public void logErr( object obj, string sFunc, Exception e ) {
    }

		#region IFactorySupport Members

		public string Implementation {
			get { return _sImplementation; }
		}

		/**
		 * Create a factory for CDebugLogger
		 */
		public IFactory getFactory() {
			// Each call returns a fresh factory object.
			return new CDebugLoggerFactory();
		} // getFactory
		#endregion

		#region
		private class CDebugLoggerFactory : IFactory {
			public string Implementation {
				get { return CDebugLogger._sImplementation; }
			}

			public Type ClassType {
				get { return typeof( CDebugLogger ); }
			}

			public string[] getClassIDs() {
				string[] arrIDs = new string[]{ 
          ILoggerServiceDef.ClassID
				};
				return arrIDs;
			}

			public bool canHandle( string sClassID, CXMLTag xmlParam ) {
				// The class ID argument is ignored; a missing Implementation value reads as "" and
				// so never matches.
				return xmlParam.getValue( IMailAccountManagerDef.ImplTag, "" ) == this.Implementation;
			}

			public object createInstance( string sClassID, CXMLTag xmlParam ) {
				CDebugLogger pInst = null;

				// Returns null rather than throwing when the configuration names another
				// implementation.
				if ( canHandle( sClassID, xmlParam ) ) {
					pInst = new CDebugLogger();
				}
				return pInst;
			} // createInstance
		} // inner class ServiceFactory
		#endregion

    #region IDisposable Members
    public void Dispose() { // from IDisposable
    }
    #endregion

  } // CDebugLogger
}
