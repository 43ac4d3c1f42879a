namespace galvolin.common.logging
{
    using log4net;
    using log4net.Config;
    using log4net.Repository;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml;

    using contracts;

    /// <summary>
    /// Log4Net Logger configuration helper class
    /// </summary>
    public class Helper
    {
        #region Constants and Fields

        /// <summary>
        /// Number of days logfiles should be kept
        /// </summary>
        private const byte LifetimeForLogfilesInDays = 5;

        /// <summary>
        /// Path of log4net configuration file
        /// </summary>
        private const string ConfigFile = @"logConfig.xml";

        /// <summary>
        /// Map for storing logger initialization references
        /// </summary>
        private static IDictionary<string, bool> _loggerInitMap = new Dictionary<string, bool>();

        private static object _lock = new object();

        #endregion

        #region Methods

        /// <summary>
        /// Get log4net logger
        /// </summary>
        /// <param name="name">Name of logger</param>
        /// <param name="debug">Debugging flag</param>
        /// <returns>Log4Net logger object</returns>
        [Obsolete("Bitte \"Factory.GetSystemLogger\" verwenden")]
        public static ILog GetLogger(string name, bool debug)
        {
            return Factory.GetSystemLogger(name, debug);
        }

        /// <summary>
        /// Initialize logger repository
        /// </summary>
        /// <param name="repositoryName">Name of repository</param>
        internal static void InitRepository(string repositoryName)
        {
            lock (_lock)
            {
                // Checking and creating inside one lock stops two threads from creating the same
                // repository, which log4net refuses with an exception.
                if (LogManager.GetAllRepositories().Where(r => r.Name.Equals(repositoryName)).Any())
                {
                    return;
                }

                LogManager.CreateRepository(repositoryName);
            }
        }

        /// <summary>
        /// Initialize logger instance
        /// </summary>
        /// <param name="loggerName">Name of logger</param>
        /// <param name="debug">Debugging flag</param>
        /// <param name="traceHeader">Header flag</param>
        internal static void InitLogger(string repositoryName, string loggerName, bool debug, bool traceHeader)
        {
            string key = GetLoggerKey(repositoryName, loggerName);
            lock (_lock)
            {
                // Already initialized?
                if (_loggerInitMap.ContainsKey(key))
                {
                    // New Repository
                    if (false == GetLoggerInternal(repositoryName, loggerName).Logger.Repository.GetAppenders().Any())
                    {
                        // Reinit Logger
                        _loggerInitMap[key] = InitLoggerInternal(repositoryName, loggerName, debug);
                    }
                    return;
                }
            }

            // Remove old logfiles
            RemoveOldLogfiles(loggerName);

            lock (_lock)
            {
                // Try to initialize
                _loggerInitMap[key] = InitLoggerInternal(repositoryName, loggerName, debug);
            }

            if (traceHeader)
            {
                // The header goes out only on first initialization, never on a reinit.
                Utils.TraceHeader(Helper.GetLoggerInternal(repositoryName, loggerName));
            }
        }

        /// <summary>
        /// The templates configure the logger "galvolin." + loggerName.
        /// </summary>
        internal static ILog GetLoggerInternal(string repositoryName, string loggerName)
        {
            if (!string.IsNullOrEmpty(repositoryName))
            {
                return LogManager.GetLogger(repositoryName, "galvolin." + loggerName);
            }

            return LogManager.GetLogger("galvolin." + loggerName);
        }

        /// <summary>
        /// Remove old logfiles
        /// </summary>
        /// <param name="loggerName">Name of logger</param>
        private static void RemoveOldLogfiles(string loggerName)
        {
            Utils.DeleteOldFiles(Utils.GetLoggerDir(loggerName), LifetimeForLogfilesInDays);
        }

        private static string GetLoggerKey(string repositoryName, string loggerName)
        {
            if (!string.IsNullOrEmpty(repositoryName))
            {
                // The key includes the repository so the same logger name in the debug and release
                // repositories is tracked separately.
                return repositoryName + ":" + loggerName;
            }

            return loggerName;
        }

        /// <summary>
        /// Initialize logger instance
        /// </summary>
        /// <param name="loggerName">Name of logger</param>
        /// <param name="debug">Debugging flag</param>
        private static bool InitLoggerInternal(string repositoryName, string loggerName, bool debug)
        {
            XmlDocument doc = Utils.GetConfiguration(loggerName, debug);
            return ConfigureLogger(repositoryName, doc);
        }

        /// <summary>
        /// Configure logger
        /// </summary>
        /// <param name="doc">Configuration document</param>
        private static bool ConfigureLogger(string repositoryName, XmlDocument doc)
        {
            try
            {
                if (string.IsNullOrEmpty(repositoryName))
                {
                    XmlConfigurator.Configure(doc.DocumentElement);
                }
                else
                {
                    XmlConfigurator.Configure(LogManager.GetRepository(repositoryName), doc.DocumentElement);
                }

                return true;
            }
            catch (Exception)
            {
                // Any configuration error, such as a malformed document or a null DocumentElement,
                // is reported as false rather than thrown.
                return false;
            }
        }

        #endregion
    }
}
