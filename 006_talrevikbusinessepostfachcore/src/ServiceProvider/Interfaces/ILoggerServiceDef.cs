/*
 * Defines the logger service's class ID and the four kinds of log call that loggers test with
 * wouldBeLogged.
 */
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.ApplicationLayer.Interfaces;
using talrevik.business.epostfach.core.UILayer.Interfaces;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
  public class ILoggerServiceDef {
    public const string ClassID = "LoggerService";

    public enum TLoggerServiceEnum {
      /// <summary>
      /// Numbering starts at 1, so default(TLoggerServiceEnum), which is 0, names no kind;
      /// CDefaultLogger reports false for it.
      /// </summary>
      _funcIn_ = 1,
      _funcOut_ = 2,
      _logInfo_ = 3,
      _logErr_ = 4
    }
  } // ILoggerServiceDef
}
