using System;
using System.IO;
using System.Text;
using System.Diagnostics;
using System.Threading;
using System.Reflection;

namespace ra.business.cloudbox.Controller
{
    /// <summary>
    ///     Schreibt einen Vorgang in eine Flatfile (txt)!
    ///     Die Logdatei wird im Logfile-Verzeichnis des Arbeitsplatzes (oder im angegebenen Verzeichnis)
    ///     unter dem Namen "ra.business.cloudbox_yyyy-MM-dd.log" angelegt.
    /// </summary>
    internal class FlatFileLoggerC
    {
        #region Member

        private string defaultLogFile = string.Empty;

        private string logFileName = string.Empty;

        private string logFilePath = string.Empty;

        /// <summary>
        /// Directory-/File-Lock
        /// </summary>
        private static object lockObject = new object();

        #endregion Member

        #region Properties

        /// <summary>
        ///     LogFileName.
        /// </summary>
        public string LogFileName
        {
            get => logFileName;
            // Null or empty values are ignored, so the dated default name stays. Setting a name
            // after the first write has no effect, because DefaultLogFile has already cached the
            // full path.
            set { if (!string.IsNullOrEmpty(value)) { logFileName = value; } }
        }

        /// <summary>
        ///     LogFilePath.
        /// </summary>
        public string LogFilePath
        {
            get
            {
                // A null or empty directory, including one passed to the constructor, falls back
                // to the workstation's log directory. That result is then cached.
                if (string.IsNullOrEmpty(logFilePath))
                {
                    logFilePath = galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePath;
                }

                return logFilePath;
            }

            private set => logFilePath = value;
        }

        /// <summary>
        ///     DefaultLogFile.
        /// </summary>
        public string DefaultLogFile
        {
            get
            {
                // This is computed once per instance, so the directory check runs only once. The
                // date in the file name also stays the one taken at construction, even after
                // midnight.
                if (string.IsNullOrEmpty(defaultLogFile))
                {
                    defaultLogFile = GetDefaultLogFile();
                }

                return defaultLogFile;
            }
        }

        #endregion Properties

        #region Constructor

        /// <summary>
        ///     Erstellt eine neue Instanz von FlatFileLogger.
        ///     (Konstuktor)
        /// </summary>
        public FlatFileLoggerC()
        {
            // The date is fixed here. For example, an instance created on one day keeps writing
            // that day's "ra.business.cloudbox_yyyy-MM-dd.log" for its whole lifetime.
            logFileName = string.Format("ra.business.cloudbox_{0}.log", DateTime.Now.ToString("yyyy-MM-dd"));
        }

        /// <summary>
        ///     Erstellt eine neue Instanz von FlatFileLogger.
        ///     (Konstuktor)
        /// </summary>
        /// <param name="logDirectory">Pfad, in dem die LogDatei erstellt werden soll.</param>
        public FlatFileLoggerC(string logDirectory) : this()
        {
            LogFilePath = logDirectory;
        }

        #endregion Constructor

        #region Methods

        /// <summary>
        ///     Liefert den vollqualifizierten Namen der Logdatei.
        ///     Falls das Verzeichnis nicht existiert, so wird es erzeugt.
        /// </summary>
        /// <returns></returns>
        private string GetDefaultLogFile()
        {

            string path = LogFilePath;
            // Errors such as a denied or invalid path surface on the first read of DefaultLogFile
            // inside WriteLog, where they are caught.
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }

            return System.IO.Path.Combine(path, LogFileName);
        }

        /// <summary>
        ///     Schreibt die <paramref name="text"/> in die Datei.
        /// </summary>
        /// <param name="text">Der zu schreibende Text.</param>
        /// 
        protected void WriteLog(string text)
        {
            try
            {
                // The lock is static, so all instances in this process append one whole line at a
                // time. It does not coordinate with other processes writing the same file.
                lock (lockObject)
                {
                    // The file is opened in append mode and closed after each entry. Every line is
                    // therefore on disk when WriteLog returns, at the cost of one file open per
                    // entry.
                    using (StreamWriter sw = new StreamWriter(DefaultLogFile, true))
                    {
                        if (sw != null)
                        {
                            StringBuilder sb = new StringBuilder();
                            // Resulting line: "dd.MM.yyyy HH:mm:ss.fff | [T:<managed thread id>] |
                            // <text>".
                            sb.Append(DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss.fff"));
                            sb.Append(" | ");
                            sb.Append("[T:" + Thread.CurrentThread.ManagedThreadId.ToString() + "]");
                            sb.Append(" | ");
                            sb.Append(text);
                            sw.WriteLine(sb.ToString());
                            sw.Flush();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Logging failures never reach the caller; they only appear on the console.
                Console.WriteLine("FlatFileLoggerC.WriteLog ERR:" + ex.Message);
            }
        }

        /// <summary>
        ///     Schreibt einen Logeintrag mit "In" (ungeprüft, da interne Funktion und Parameter
        ///     von der Schnittstelle ermittelt werden.)
        /// </summary>
        /// <param name="obj">Objekt.</param>
        /// <param name="functionName">functionName</param>
        /// <param name="text">text.</param>
        public void FunctionIn(object obj, string functionName, string text)
        {
            // FunctionIn, FunctionOut, LogInfo and LogError all build "<type name> | <tag> |
            // <functionName> | <text>". A null obj is written as "<ra.business.cloudbox>", and
            // only the short type name appears, without its namespace.
            StringBuilder sb = new StringBuilder();
            sb.Append(obj != null ? obj.GetType().Name : "<ra.business.cloudbox>");
            sb.Append(" | ");
            sb.Append("IN");
            sb.Append(" | ");
            sb.Append(functionName);
            sb.Append(" | ");
            sb.Append(text);
            WriteLog(sb.ToString());
        }

        /// <summary>
        ///     Schreibt einen Logeintrag mit "Out" (ungeprüft, da interne Funktion und Parameter
        ///     von der Schnittstelle ermittelt werden.)
        /// </summary>
        /// <param name="obj">Objekt.</param>
        /// <param name="functionName">functionName.</param>
        /// <param name="text">text.</param>
        public void FunctionOut(object obj, string functionName, string text)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(obj != null ? obj.GetType().Name : "<ra.business.cloudbox>");
            sb.Append(" | ");
            sb.Append("OUT");
            sb.Append(" | ");
            sb.Append(functionName);
            sb.Append(" | ");
            sb.Append(text);
            WriteLog(sb.ToString());
        }


        /// <summary>
        ///     Schreibt einen Logeintrag ohne Funktionsspezifika!
        /// </summary>
        /// <param name="obj">Objekt.</param>
        /// <param name="functionName">functionName.</param>
        /// <param name="text">text.</param>
        public void LogInfo(object obj, string functionName, string text)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(obj != null ? obj.GetType().Name : "<ra.business.cloudbox>");
            sb.Append(" | ");
            sb.Append("Info");
            sb.Append(" | ");
            sb.Append(functionName);
            sb.Append(" | ");
            sb.Append(text);
            WriteLog(sb.ToString());
        }

        /// <summary>
        ///     Schreibt einen Logeintrag für einen Fehler.
        /// </summary>
        /// <param name="obj">Objekt.</param>
        /// <param name="functionName">functionName.</param>
        /// <param name="text">text.</param>
        public void LogError(object obj, string functionName, string text)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(obj != null ? obj.GetType().Name : "<ra.business.cloudbox>");
            sb.Append(" | ");
            sb.Append("Error");
            sb.Append(" | ");
            sb.Append(functionName);
            sb.Append(" | ");
            sb.Append(text);
            WriteLog(sb.ToString());
        }


        /// <summary>
        ///     Schreibt eine Exception als Logeintrag.
        /// </summary>
        /// <param name="obj">Objekt.</param>
        /// <param name="functionName">functionName</param>
        /// <param name="exception">exception</param>
        public void LogError(object obj, string functionName, Exception exception)
        {
            // ToString includes the type, message, inner exceptions and stack trace. A null
            // exception throws here, outside the catch in WriteLog.
            this.LogError(obj, functionName, exception.ToString());
        }

        /// <summary>
        ///     Log info über Assembly mit <see cref="System.Reflection.Assembly.GetExecutingAssembly()"/>
        /// </summary>
        /// <returns></returns>
        public static string TryGetVersionInfo()
        {
            return TryGetVersionInfo(Assembly.GetExecutingAssembly());
        }

        /// <summary>
        ///     Log info über Assembly
        /// </summary>
        /// <param name="assembly"></param>
        /// <returns></returns>
        public static string TryGetVersionInfo(Assembly assembly)
        {
            // Any failure, such as an assembly without a usable file location, ends in "<no data>"
            // instead of an exception.
            try
            {
                if (assembly != null)
                {
                    FileVersionInfo fvi = FileVersionInfo.GetVersionInfo(assembly.Location);
                    if (fvi != null)
                    {
                        return string.Format("{0} ({1})", assembly.ManifestModule.Name, fvi.FileVersion);
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("FlatFileLoggerC.TryLogVersionInfo ERR:" + ex.Message);
            }
            return "<no data>";
        }

        #endregion Methods
    }
}
