namespace galvolin.common.logging
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using log4net;
    using log4net.Core;
    using log4net.Repository.Hierarchy;
    using log4net.Util;

    /// <summary>
    /// Provides wrapper methods and properties for logging. It uses log4net for all
    /// logging tasks.
    /// </summary>
    public static class LogFacade
    {
        #region Constants and Fields

        private static readonly Dictionary<LogLevel, Level> LevelMap =
            new Dictionary<LogLevel, Level>
            {
                { LogLevel.All, log4net.Core.Level.All },
                { LogLevel.Fatal, log4net.Core.Level.Fatal },
                { LogLevel.Error, log4net.Core.Level.Error },
                { LogLevel.Warn, log4net.Core.Level.Warn },
                { LogLevel.Info, log4net.Core.Level.Info },
                { LogLevel.Debug, log4net.Core.Level.Debug },
                { LogLevel.Off, log4net.Core.Level.Off }
            };

        /// <summary>
        /// Separator between the parts of a log message
        /// </summary>
        private static readonly string separator = "|";

        /// <summary>
        /// Replacement for the separator inside the message text
        /// </summary>
        private static readonly string esacapedSeparator = "!";

        /// <summary>
        /// Lock object for logger access.
        /// </summary>
        private static readonly object logLock = new object();

        #endregion

        #region Enums

        public enum LogLevel
        {
            All,
            Fatal,
            Error,
            Warn,
            Info,
            Debug,
            Off
        }

        private enum TraceType
        {
            FunctionIn,
            FunctionOut
        }

        /// <summary>
        /// Gets or sets the Log4Net log event log level.
        /// </summary>
        public static LogLevel Level
        {
            get
            {
                // The cast assumes the ILog wraps a log4net Hierarchy Logger; an ILog set through
                // Configure whose Logger is some other type makes this throw InvalidCastException.
                Level loggerLevel = ((Logger)Log.Logger).Level;
                // First throws InvalidOperationException when the logger's level matches no entry,
                // e.g. a null level inherited from the root or a level such as Trace that the map
                // does not contain.
                return LevelMap.First(x => x.Value.Equals(loggerLevel)).Key;
            }

            set
            {
                ((Logger)Log.Logger).Level = LevelMap[value];
            }
        }

        /// <summary>
        /// Gets the log4net logger name
        /// </summary>
        public static string LoggerName
        {
            get
            {
                // Reading Log here creates the default logger if none exists, so the null checks
                // only matter for a logger set through Configure.
                return Log != null && Log.Logger != null
                    ? Log.Logger.Name
                    : string.Empty;
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Manual set access of logger objects
        /// </summary>
        private static ILog log { get; set; }

        /// <summary>
        /// Logger instance which performs all logging tasks via log4net
        /// </summary>
        private static ILog Log
        {
            get
            {
                // Double-checked creation: the unlocked test skips the lock once a logger exists,
                // and the second test inside the lock stops two threads that both saw null from
                // each building a logger.
                if (default(ILog) == log)
                {
                    lock (logLock)
                    {
                        if (default(ILog) == log)
                        {
                            // Each read of DefaultLogger builds a new logger, so this line is the
                            // only place that should call it.
                            log = DefaultLogger;
                        }
                    }
                }

                return log;
            }
            set
            {
                lock (logLock)
                {
                    // Assigning null clears the logger, and the next read of Log creates a fresh
                    // default one rather than failing.
                    if (!ReferenceEquals(log, value))
                    {
                        log = value;
                    }
                }
            }
        }

        /// <summary>
        /// Creates a new initialized Log4Net logger instance.
        /// </summary>
        private static ILog DefaultLogger
        {
            get { return CreateDefaultLogger(); }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Configures this component with a log4net logger.
        /// </summary>
        /// <param name="logger">Log4Net logger object to use, can be null to remove previously
        /// configured logger instance.</param>
        public static void Configure(ILog logger)
        {
            Log = logger;
        }

        /// <summary>
        /// Writes a log event with Information level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="exception">The (optional) exception, null to not log exception
        /// specifically</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void Info(
                                object message = null,
                                Exception exception = null,
                                [CallerFilePath] string filePath = "",
                                [CallerMemberName] string memberName = "",
                                [CallerLineNumber] int lineNumber = 0)
        {
            // Info and Information write the same Info level event.
            Log.Info(GetFormattedMessage(message, filePath, memberName, lineNumber), exception);
        }

        /// <summary>
        /// Writes a log event with Warn level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="exception">The (optional) exception, null to not log exception
        /// specifically</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void Warn(
                                object message = null,
                                Exception exception = null,
                                [CallerFilePath] string filePath = "",
                                [CallerMemberName] string memberName = "",
                                [CallerLineNumber] int lineNumber = 0)
        {
            Log.Warn(GetFormattedMessage(message, filePath, memberName, lineNumber), exception);
        }

        /// <summary>
        /// Writes a log event with Error level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="exception">The (optional) exception, null to not log exception
        /// specifically</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void Error(
                                 object message = null,
                                 Exception exception = null,
                                 [CallerFilePath] string filePath = "",
                                 [CallerMemberName] string memberName = "",
                                 [CallerLineNumber] int lineNumber = 0)
        {
            Log.Error(GetFormattedMessage(message, filePath, memberName, lineNumber), exception);
        }

        /// <summary>
        /// Writes a log event with Fatal level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="exception">The (optional) exception, null to not log exception
        /// specifically</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void Fatal(
                                 object message,
                                 Exception exception = null,
                                 [CallerFilePath] string filePath = "",
                                 [CallerMemberName] string memberName = "",
                                 [CallerLineNumber] int lineNumber = 0)
        {
            // Unlike the other levels, message has no default here and must be passed.
            Log.Fatal(GetFormattedMessage(message, filePath, memberName, lineNumber), exception);
        }

        /// <summary>
        /// Writes a log event with Debug level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="exception">The (optional) exception, null to not log exception
        /// specifically</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void Debug(
                                 object message = null,
                                 Exception exception = null,
                                 [CallerFilePath] string filePath = "",
                                 [CallerMemberName] string memberName = "",
                                 [CallerLineNumber] int lineNumber = 0)
        {
            Log.Debug(GetFormattedMessage(message, filePath, memberName, lineNumber), exception);
        }

        /// <summary>
        /// Writes a log event with Debug level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void DebugIn(
                                   object message = null,
                                   [CallerFilePath] string filePath = "",
                                   [CallerMemberName] string memberName = "",
                                   [CallerLineNumber] int lineNumber = 0)
        {
            // "<<" marks method entry and ">>" marks exit; neither takes an exception.
            Log.Debug(GetFormattedMessageInOut(message, filePath, memberName, lineNumber, TraceType.FunctionIn));
        }

        /// <summary>
        /// Writes a log event with Debug level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void DebugOut(
                                    object message = null,
                                    [CallerFilePath] string filePath = "",
                                    [CallerMemberName] string memberName = "",
                                    [CallerLineNumber] int lineNumber = 0)
        {
            Log.Debug(GetFormattedMessageInOut(message, filePath, memberName, lineNumber, TraceType.FunctionOut));
        }

        /// <summary>
        /// Writes a log event with Information level to the Log4Net framework.
        /// </summary>
        /// <param name="message">Object to put in log message, as with log4net this can be a
        /// complex object like string or anonymous type.</param>
        /// <param name="exception">The (optional) exception, null to not log exception
        /// specifically</param>
        /// <param name="filePath">CallerFilePath is automatically generated by the compiler</param>
        /// <param name="memberName">CallerMemberName is automatically generated by the
        /// compiler</param>
        /// <param name="lineNumber">CallerLineNumber is automatically generated by the
        /// compiler</param>
        public static void Information(
                              object message = null,
                              Exception exception = null,
                              [CallerFilePath] string filePath = "",
                              [CallerMemberName] string memberName = "",
                              [CallerLineNumber] int lineNumber = 0)
        {
            // Same output as Info.
            Log.Info(GetFormattedMessage(message, filePath, memberName, lineNumber), exception);
        }

        /// <summary>
        /// Retuns a special formatted string to detect the logging source in Terminal
        /// </summary>
        private static string GetFormattedMessage(
                                                  object message,
                                                  string filePath,
                                                  string memberName,
                                                  int lineNumber)
        {
            // Layout is "path | line | member | message". A message "a|b" from Foo.cs line 12 in
            // Run becomes "Foo.cs | 12 | Run | a!b", so the separator only ever appears between
            // fields.
            return string.Format(
                "{0} {4} {1} {4} {2} {4} {3}",
                filePath,
                lineNumber,
                memberName,
                message != null ? message.ToString().Replace(separator, esacapedSeparator) : null,
                separator);
        }

        /// <summary>
        /// Retuns a special formatted string to detect the logging source in Terminal
        /// </summary>
        private static string GetFormattedMessageInOut(
                                                       object message,
                                                       string filePath,
                                                       string memberName,
                                                       int lineNumber,
                                                       TraceType traceType)
        {
            // Stays empty for any TraceType without a case, so a new enum value gets no marker.
            string inOut = string.Empty;

            switch (traceType)
            {
                case TraceType.FunctionIn:
                    inOut = "<<";
                    break;

                case TraceType.FunctionOut:
                    inOut = ">>";
                    break;
            }

            // Same layout as GetFormattedMessage with the direction marker placed before the
            // message, e.g. "Foo.cs | 12 | Run | << start".
            return
                string.Format(
                              "{0} {4} {1} {4} {2} {4} {5} {3}",
                              filePath,
                              lineNumber,
                              memberName,
                              message != null ? message.ToString().Replace(separator, esacapedSeparator) : null,
                              separator,
                              inOut);
        }

        /// <summary>
        /// Creates a suitable initialized log4net logger instance which defaults to the calling
        /// assembly. Debug logger is used when a debug flag file exists in the log directory or
        /// when the calling assembly has assembly level debug flags enabled, otherwise we use the
        /// release logger.
        /// </summary>
        /// <returns>An initialized log4net logger instance.</returns>
        private static ILog CreateDefaultLogger()
        {
            // GetEntryAssembly returns null when called from unmanaged code or some hosts, so this
            // assembly is used in its place.
            Assembly entryAssembly = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();

            if (default(Assembly) == entryAssembly || null == entryAssembly.FullName)
            {
                throw new Exception("Logger helper couldn't figure out exeuting assembly.");
            }

            string loggerName = entryAssembly.FullName.Split(',')[0];

            // First defaults to the debug-flag within the debug file name
            bool debug = false;
            // A "<name>.debug" file in the log base directory forces the debug setup even for a
            // release build.
            bool debugDataFileExists = File.Exists(Path.Combine(Utils.GetLogBaseDir(), loggerName + ".debug"));
            
            if (!debugDataFileExists)
            {
                // Without the flag file, debug follows the assembly's DebuggableAttribute JIT
                // tracking flag; an assembly with no such attribute gets false.
                debug = entryAssembly.GetCustomAttributes(false).OfType<DebuggableAttribute>().Select(attr => attr.IsJITTrackingEnabled).FirstOrDefault();
            }

            debug = debug || debugDataFileExists;

            // Turn off internal debugging
            LogLog.InternalDebugging = false;

            // The traceHeader argument is true, so a header is written when this logger is first
            // initialized.
            ILog log = Factory.GetLogger(loggerName, debug, true);
            
            if (default(ILog) == log)
            {
                throw new Exception("Failed to initialize logger!");
            }

            return log;
        }

        #endregion
    }
}
