namespace galvolin.common.logging
{
    using log4net;
    using log4net.Config;
    using log4net.Repository;
    using logging;
    using System;
    using System.IO;
    using System.Linq;

    using contracts;

    /// <summary>
    /// Factory class for creating new log4net logger objects
    /// </summary>
    public class Factory
    {
        #region Constants and Fields

        private const string ConfigFile = @"logConfig.xml";
        private const string DebugRepository = "DebugRepository";
        private const string ReleaseRepository = "ReleaseRepository";

        private static ILogInfo logInfo = new LogInfo();

        #endregion

        #region Properties

        public static ILogInfo LogInfo
        {
            get
            {
                return Factory.logInfo;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Get log4net logger
        /// </summary>
        /// <param name="name">Name of logger</param>
        /// <param name="debug">Debugging flag</param>
        /// <returns>Log4Net logger object</returns>
        [Obsolete]
        public static ILog GetSystemLogger(string name, bool debug)
        {
            // Always uses the fixed module value, whatever name is passed.
            return new Log4NetAdapter(
                                      Path.Combine(Utils.GetLogBaseDir(), ConfigFile),
                                      XPtraceAssemblyDebug.EmbeddingCent_EMBEDDING_CENT_OEM,
                                      debug);
        }

        public static ILog GetSystemLogger(XPtraceAssemblyDebug modul, bool debug)
        {
            return new Log4NetAdapter(
                                      Path.Combine(Utils.GetLogBaseDir(), ConfigFile),
                                      modul,
                                      debug);
        }

        /// <summary>
        /// Get log4net logger
        /// </summary>
        /// <param name="loggerName">Name of logger</param>
        /// <param name="debug">Debugging flag</param>
        /// <param name="traceHeader">Header flag</param>
        /// <returns>Log4Net logger object</returns>
        public static ILog GetLogger(string loggerName, bool debug, bool traceHeader)
        {
            if (null == loggerName)
            {
                throw new ArgumentNullException("loggerName");
            }

            // Debug and release loggers live in separate repositories, so one process can hold
            // both setups under the same logger name.
            return Factory.GetLoggerFromRepository(debug ? DebugRepository : ReleaseRepository, loggerName, debug, traceHeader);
        }

        /// <summary>
        /// Get log4net logger from specific repository
        /// </summary>
        /// <param name="repositoryName">Name of repository</param>
        /// <param name="loggerName">Name of logger</param>
        /// <param name="debug">Debugging flag</param>
        /// <param name="traceHeader">Header flag</param>
        /// <returns>Log4Net logger object</returns>
        public static ILog GetLoggerFromRepository(string repositoryName, string loggerName, bool debug, bool traceHeader)
        {
            if (null == loggerName)
            {
                throw new ArgumentNullException("loggerName");
            }

            // The repository must exist before InitLogger configures it, or the configuration has
            // nowhere to go.
            Helper.InitRepository(repositoryName);
            Helper.InitLogger(repositoryName, loggerName, debug, traceHeader);

            // Returns the logger even when its configuration failed; the success flag stays inside
            // Helper.
            return Helper.GetLoggerInternal(repositoryName, loggerName);
        }

        /// <summary>
        /// Kept just for compatibility
        /// </summary>
        /// <param name="loggerName">Name of logger</param>
        /// <param name="debug">Debugging flag</param>
        /// <param name="traceHeader">Header flag</param>
        [Obsolete("This method is obsolete. Call GetLoggerFromRepository() or GetLogger() instead.", true)]
        public static void InitLogger(string loggerName, bool debug, bool traceHeader)
        {
            if (null == loggerName)
            {
                throw new ArgumentNullException("loggerName");
            }

            // An empty repository name makes Helper configure the default log4net repository.
            Helper.InitLogger(string.Empty, loggerName, debug, traceHeader);
        }

        #endregion
    }
}
