namespace galvolin.common.logging
{
    using System.IO;
    using System.Linq;
    using System.Threading;
    using System.Xml;
    using log4net;
    using log4net.Appender;
    using log4net.Config;
    using log4net.Core;
    using log4net.Repository.Hierarchy;

    using contracts;
    using xptrace;

    /// <summary>
    /// An ILog over a log4net repository of its own, configured from a file or from XML, whose
    /// events also go to XPTrace through an XPTraceAppender.
    /// </summary>
    public class Log4NetAdapter : LogImpl
    {
        private static int repositoryCount;

        /// <summary>
        /// Logs through the channel modul; the configuration file is read when it exists.
        /// </summary>
        public Log4NetAdapter(string configFile, XPtraceAssemblyDebug modul, bool debug)
            : this(new XPTraceAppender { Modul = modul }, debug ? Level.Debug : Level.Info)
        {
            if (File.Exists(configFile))
            {
                ConfigurationFile = configFile;
            }
        }

        /// <summary>
        /// Logs through the given trace; the level comes from the configuration.
        /// </summary>
        public Log4NetAdapter(XPTrace xpTrace)
            : this(new XPTraceAppender { XPTrace = xpTrace }, null)
        {
        }

        private Log4NetAdapter(XPTraceAppender appender, Level level)
            : base(LogManager.CreateRepository(typeof(Log4NetAdapter).Name + Interlocked.Increment(ref repositoryCount))
                             .GetLogger(typeof(Log4NetAdapter).FullName))
        {
            var logger = (Logger)Logger;
            logger.Level = level;
            appender.Name = typeof(XPTraceAppender).Name;
            logger.AddAppender(appender);
            logger.Repository.Configured = true;
        }

        public string ConfigurationFile
        {
            set { XmlConfigurator.Configure(Logger.Repository, new FileInfo(value)); }
        }

        public string ConfigurationXml
        {
            set
            {
                var doc = new XmlDocument();
                doc.LoadXml(value);
                XmlConfigurator.Configure(Logger.Repository, doc.DocumentElement);
            }
        }

        /// <summary>
        /// Points the file appenders of that name at another file.
        /// </summary>
        public void SetFilePathForFileAppender(string appenderName, string file)
        {
            foreach (var appender in Logger.Repository.GetAppenders().OfType<FileAppender>().Where(a => a.Name == appenderName))
            {
                appender.File = file;
                appender.ActivateOptions();
            }
        }

        public void Debug(XPtraceSysDebug flag, string[] messages)
        {
            Debug(new XPTraceObject(flag, messages));
        }

        public void Error(XPtraceSysDebug flag, string[] messages)
        {
            Error(new XPTraceObject(flag, messages));
        }
    }
}
