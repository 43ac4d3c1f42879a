/*
 * Sends each log call to two places: an XPTrace monitor and, optionally, a flat text file. Both
 * are held in static properties shared by every caller and are set up once by the static
 * constructor. The file log is created only if a `cloudbox_debug.flg` flag file exists in the
 * workstation data directory or in the temp folder under `SELVOLIO/logfiles`. LogInfo and LogError
 * both call Monitor first and then TryMonitorInLogFile, so the same function name and values reach
 * both places. A sink that is still null is skipped, so logging does nothing there instead of
 * throwing.
 */
using ra.business.cloudbox.Model.Types;

using galvolin.common.contracts;
using galvolin.common.ramain;
using galvolin.common.xptrace;

using System;
using System.IO;
using System.Reflection;
using System.Text;

namespace ra.business.cloudbox.Controller
{
    /// <summary>
    ///     LoggerC.
    ///     DemoBase-LoggerC-Template V1.0
    /// 
    ///     Aufruf:
    ///     <example>
    ///     <code>
    /// LoggerC.LogError(nameof(OnSearchSucceeded), ex);
    /// LoggerC.LogInfo(nameof(OnSearchSucceeded));
    /// </code>
    /// </example>
    /// 
    /// ----------------------------
    /// Für die Aktivierung des Flatfile-Logs muss es im Verzeichnis %TEMP%/SELVOLIO/logfiles
    /// oder im DATEN-Verzeichnis des Arbeitsplatzes eine Datei "cloudbox_debug.flg" geben!
    /// </summary>
    internal class LoggerC
    {
        /// <summary>
        /// Stays null if the XPTrace constructor throws, in which case Monitor writes nothing.
        /// </summary>
        private static XPTrace XpTrace { get; set; }               // XP-Monitor-Objekt

        /// <summary>
        /// Non-null only when a flag file was found during type initialization; otherwise every
        /// file-log call is skipped.
        /// </summary>
        private static FlatFileLoggerC FlatFileLogger { get; set; } // Textfile

        #region Constructor

        /// <summary>
        /// 
        /// </summary>
        static LoggerC()
        {
            // Any exception here is caught and written to the console, so type initialization does
            // not fail. Whatever was assigned before the error stays usable: if the flag check
            // throws, XpTrace is still set.
            try
            {
                XpTrace = new XPTrace("ra.business.cloudbox", XPtraceAssemblyDebug.DEBUGMODE);
                string firstFlagFile = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "cloudbox_debug.flg");
                // Nested Combine calls build `<temp>/SELVOLIO/logfiles/cloudbox_debug.flg`.
                string secondFlagFile = Path.Combine(Path.Combine(Path.Combine(Path.GetTempPath(), "SELVOLIO"), "logfiles"), "cloudbox_debug.flg");
                // Either flag file turns on file logging. The check runs once, when the type is
                // initialized, so a flag file created later has no effect in the running process.
                if (File.Exists(secondFlagFile) || File.Exists(firstFlagFile))
                {
                    // The parameterless constructor is used, so the file goes to the workstation
                    // log path, and its date-stamped name is fixed at creation.
                    LoggerC.FlatFileLogger = new FlatFileLoggerC();
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("LoggerC ERR:" + ex.Message);
            }
        }

        #endregion Constructor

        #region Methods

        /// <summary>
        ///     LogInfo.
        ///     Log TimeStamp, ProcessID and message argument.
        /// 
        ///     Log vom Aufruf z.B. einer Methode.
        /// </summary>
        /// <param name="functionName">functionName.</param>
        /// <param name="arguments">arguments.</param>
        public static void LogInfo(string functionName, params string[] arguments)
        {
            // Assembly version details are left out by default.
            LoggerC.LogInfo(functionName, false, arguments);
        }

        /// <summary>
        ///     LogInfo.
        ///     Log TimeStamp, ProcessID and message argument.
        /// 
        ///     Log vom Aufruf z.B. einer Methode.
        /// </summary>
        /// <param name="functionName">functionName.</param>
        /// <param name="withAssemblyInfo">withAssemblyInfo.</param>
        /// <param name="arguments">arguments.</param>
        public static void LogInfo(string functionName, bool withAssemblyInfo, params string[] arguments)
        {
            Monitor(functionName, arguments);
            TryMonitorInLogFile(functionName, withAssemblyInfo, arguments);
        }

        /// <summary>
        ///     LogError.
        ///     Log functionName, "ERR", empty string and exception.Message.
        ///
        ///     Mit FlatFileLogger: functionName, "ERR" Exception.Message
        /// </summary>
        /// <param name="functionName">FunctionName.</param>
        /// <param name="exception">exception.</param>
        public static void LogError(string functionName, Exception exception)
        {
            // Monitor receives three values after the name (`"ERR"`, an empty string and the
            // message), which selects its three-argument branch. The file log gets `"ERR |
            // message"`. Only Message is logged, not the stack trace. A null exception throws
            // here, because this line is outside any try block.
            Monitor(functionName, "ERR", string.Empty, exception.Message);
            TryMonitorInLogFile(functionName, "ERR", exception.Message);
        }
        #endregion Methods

        #region Methods - Support

        /// <summary>
        ///     Monitor (XPTrace).
        ///     Value(s) of argument + 2 rows result in Monitor display
        /// </summary>
        /// <param name="functionName">functionName</param>
        /// <param name="arguments">Array of arguments.</param>
        private static void Monitor(string functionName, params string[] arguments)
        {
            StringBuilder sbAppendMore = new StringBuilder();
            if (XpTrace != null)
            {
                int argCount = arguments.Length;
                switch (argCount)
                {
                    case 0:
                        XpTrace.Monitor(functionName, string.Empty);
                        break;
                    case 1:
                        XpTrace.Monitor(functionName, arguments[0]);
                        break;
                    case 2:
                        XpTrace.Monitor(functionName, arguments[0], arguments[1]);
                        break;
                    case 3:
                        XpTrace.Monitor(functionName, arguments[0], arguments[1], arguments[2]);
                        break;
                    case 4:
                        XpTrace.Monitor(functionName, arguments[0], arguments[1], arguments[2], arguments[3]);
                        break;
                    // With five or more values, the first two pass through and the rest are joined
                    // with `", "`. Substring then cuts off the trailing separator, which is always
                    // present because at least three values were appended. Example: `a,b,c,d,e`
                    // gives `Monitor(name, "a", "b", "c, d, e")`.
                    default: // 5 oder mehr
                        for (int argIdx = 2; argIdx <= arguments.Length - 1; argIdx++)
                        {
                            sbAppendMore.Append(arguments[argIdx]);
                            sbAppendMore.Append(", ");
                        }

                        XpTrace.Monitor(functionName, arguments[0], arguments[1], sbAppendMore.ToString().Substring(0, (sbAppendMore.ToString().Length - 2)));
                        break;
                }
            }
        }

        /// <summary>
        ///     Monitor (Flatfile).
        /// </summary>
        /// <param name="functionName">Monitor-FunctionName.</param>
        /// <param name="arguments">Monitor-Arguments.</param>
        /// 
        private static void TryMonitorInLogFile(string functionName, params string[] arguments)
        {
            LoggerC.TryMonitorInLogFile(functionName, false, arguments);
        }

        /// <summary>
        ///     Monitor (Flatfile).
        /// </summary>
        /// <param name="functionName">Monitor-FunctionName.</param>
        /// <param name="withAssemblyInfo">withAssemblyInfo</param>
        /// <param name="arguments">Monitor-Arguments.</param>
        /// 
        private static void TryMonitorInLogFile(string functionName, bool withAssemblyInfo, params string[] arguments)
        {
            try
            {
                // When no flag file was found, nothing is built or written.
                if (LoggerC.FlatFileLogger != null)
                {
                    StringBuilder sbAppendMore = new StringBuilder();
                    // Values are joined with `" | "`, for example `["x","y"]` gives `"x | y"`. The
                    // separator is chosen by checking whether the buffer is still empty, so an
                    // empty first value leaves it empty: `["", "y"]` gives `"y"`.
                    foreach (string argument in arguments)
                    {
                        if (sbAppendMore.Length == 0)
                        {
                            sbAppendMore.Append(argument);
                        }
                        else
                        {
                            sbAppendMore.Append(" | " + argument);
                        }
                    }

                    if (withAssemblyInfo)
                    {
                        // The separator is added only when values precede the assembly details, so
                        // an empty argument list produces no leading `" | "`.
                        string appendix = string.Empty;
                        if (sbAppendMore.Length > 0)
                        {
                            appendix = " | ";
                        }
                        // GetEntryAssembly can return null; TryGetVersionInfo then returns `"<no
                        // data>"` instead of throwing.
                        sbAppendMore.Append(appendix + "En=" + FlatFileLoggerC.TryGetVersionInfo(Assembly.GetEntryAssembly()));
                        sbAppendMore.Append(" | Ca=" + FlatFileLoggerC.TryGetVersionInfo(Assembly.GetCallingAssembly()));
                        sbAppendMore.Append(" | Ex=" + FlatFileLoggerC.TryGetVersionInfo(Assembly.GetExecutingAssembly()));
                    }

                    // A null object makes FlatFileLoggerC tag the line `"<ra.business.cloudbox>"`,
                    // and because LogInfo is called, every entry is marked `"Info"`, even those
                    // that come from LogError.
                    FlatFileLogger.LogInfo(null, functionName, sbAppendMore.ToString());
                }
            }
            catch (Exception ex)
            {
                // Errors while writing the file reach only the console, so a logging failure never
                // interrupts the caller.
                Console.WriteLine("LoggerC.TryMonitorInLogFile ERR:" + ex.Message);
            }
        }


        #endregion Methods - Support
    }
}
