/*
 * Defines the import service manager's class ID, the implementation name "MultiThreading", and the
 * argument and delegate types for manager-level data-imported and exception events. Unlike the
 * per-service arguments in IImportServiceDef, these also carry the IImportService that produced
 * the import or exception, so one handler registered on the manager can tell its services apart.
 * The sender passed to handlers is the IImportServiceMan itself.
 */
using System;
using System.Windows.Forms;
// RALib
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.DataService;
using talrevik.business.epostfach.core.ApplicationLayer.Interfaces;
using talrevik.business.epostfach.core.DataLayer;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.UILayer.Interfaces;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
	public class IImportServiceManDef {

		public const string ClassID = "ImportServiceMan";
		public const string MultiThreadingImpl = "MultiThreading";

    public class TISMEventArgsOnDataImported : EventArgs {
      public IImportService TheImps { get; set; }
      public string TheTargetName { get; set; }
      public string TheMsgText { get; set; }
      public TISMEventArgsOnDataImported(IImportService imps, string sTargetName, string sMsgText) {
        TheImps = imps;
        TheTargetName = sTargetName;
        TheMsgText = sMsgText;
      }
    }

    public class TISMEventArgsOnException : EventArgs {
      public IImportService TheImps { get; set; }
      public Exception TheException { get; set; }
      public TISMEventArgsOnException(IImportService imps, Exception ex) {
        TheImps = imps;
        TheException = ex;
      }
    }

    public delegate void TISMEventOnDataImported(IImportServiceMan impsMan, TISMEventArgsOnDataImported args);
    public delegate void TISMEventOnException(IImportServiceMan impsMan, TISMEventArgsOnException args);
	}
}
