/*
 * Defines the import service's class ID, three event argument classes carrying a message text, a
 * target name with message text, or an exception, and the delegate types whose handlers receive
 * the raising IImportService with those arguments. CImportServiceBase declares its lifecycle,
 * data-imported and exception events with these delegates and raises them through the framework's
 * postEvent.
 */
using System;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {

  public class IImportServiceDef {
    public const string ClassID = "ImportService";

    public class TISEventArgsGeneralProc : EventArgs {
      public string TheMsgText { get; set; }
      public TISEventArgsGeneralProc(string sMsgText) {
        TheMsgText = sMsgText;
      }
    }

    public class TISEventArgsOnDataImported : EventArgs {
      public string TheTargetName { get; set; }
      public string TheMsgText { get; set; }
      public TISEventArgsOnDataImported(string sTargetName, string sMsgText) {
        TheTargetName = sTargetName;
        TheMsgText = sMsgText;
      }
    }

    public class TISEventArgsOnException : EventArgs {
      public Exception TheException { get; set; }
      public TISEventArgsOnException(Exception ex) {
        TheException = ex;
      }
    }

    public delegate bool TAsyncStartProc();
    public delegate void TISEventGeneralProc(IImportService imps, TISEventArgsGeneralProc args);
    public delegate void TISEventOnDataImported(IImportService imps, TISEventArgsOnDataImported args);
    public delegate void TISEventOnException(IImportService imps, TISEventArgsOnException args);
  }
}
