/*
 * Builds log4net configuration for named loggers and supplies the environment details written into
 * log headers. A logger name becomes a directory under the configured base path, or under a
 * redirected folder for some names. That path and the name are substituted into XML templates from
 * the resources, and AppendConfiguration parses such a template and copies its appender and logger
 * into an existing log4net document. Other helpers read values from a registry key under
 * HKEY_CURRENT_USER, falling back to fixed defaults. The rest delete files older than a number of
 * days and write the OS, the entry application and the calling assembly into a logger.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security;
using System.Xml;
using log4net;
using Microsoft.Win32;
using galvolin.common.logging.Properties;

namespace galvolin.common.logging
{
    internal class Utils
    {
        /// <summary>
        /// Placeholders replaced in the resource templates: PathName by the escaped logger
        /// directory, NameName by the logger name.
        /// </summary>
        const string PathName = "{#path#}";
        const string NameName = "{#name#}";

        /// <summary>
        /// Fallback returned by the registry getters that have no default path of their own.
        /// </summary>
        const string UnknownValue = "UNKNOWN";

        /// <summary>
        /// Keeps only the last maxParts segments, e.g. "galvolin.common.logging.Foo" with '.' and 2
        /// gives "logging.Foo". Null or empty input gives an empty string, and a maxParts of zero
        /// or less returns the input unchanged.
        /// </summary>
        public static string SkipParts(string fullString, char seperator, int maxParts)
        {
            if (string.IsNullOrEmpty(fullString))
                return string.Empty;

            if (maxParts <= 0)
                return fullString;

            // Split keeps empty segments, so "a..b" counts as three parts.
            string[] parts = fullString.Split(seperator);
            if (parts.Length > maxParts)
                return string.Join(seperator.ToString(), parts.Skip(parts.Length - maxParts).ToArray());
            else
                return fullString;
        }

        /// <summary>
        /// Maps a predicate on the raw logger name to a factory for an alternative base directory,
        /// and GetRedirectedLogDir uses the first entry whose predicate matches. The single entry
        /// sends names starting with "tilemenu." to a folder under the user's profile, expanded
        /// anew at each lookup.
        /// </summary>
        static readonly Dictionary<Func<string, bool>, Func<string>> LogBaseDirRedirections = new Dictionary<Func<string, bool>, Func<string>>
        {
            { logName => logName != null && logName.StartsWith("tilemenu."), () => Environment.ExpandEnvironmentVariables(@"%UserProfile%\SELVOLIO")}
        };

        public static string GetLogBaseDir()
        {
            return Factory.LogInfo.LogPath;
        }

        public static string GetLoggerDir(string name)
        {
            // The untouched name is kept for the redirection check, which therefore sees null
            // rather than an empty string when no name is given.
            String loggerName = name;
            if (String.IsNullOrEmpty(name))
                name = String.Empty;

            if (name.EndsWith("."))
                name.Remove(name.Length - 1);

            // Dots become directory levels, so "a.b.c" gives a\b\c on Windows, and an empty name
            // leaves only the base directory.
            name = name.Replace('.', Path.DirectorySeparatorChar);

            name = name.Replace("&", "&amp;");
            // A matching redirection replaces the configured base directory entirely rather than
            // being nested inside it.
            string path = GetRedirectedLogDir(loggerName) ?? GetLogBaseDir();
            path = Path.Combine(path, name);
            var suffix = Path.DirectorySeparatorChar.ToString();
            // The result always ends in a separator, e.g. base C:\logs and name "app.core" give
            // C:\logs\app\core\.
            if (!path.EndsWith(suffix))
                path += suffix;

            return path;
        }

        private static string GetRedirectedLogDir(string loggerName)
        {
            // A predicate or factory that throws is treated like no match, so the caller falls
            // back to the configured base directory.
            try
            {
                // FirstOrDefault on a dictionary yields a default pair with a null Value when
                // nothing matches, which the check below detects.
                var redirection = LogBaseDirRedirections.FirstOrDefault(x => x.Key(loggerName));
                if (redirection.Value != null)
                {
                    return redirection.Value();
                }
            }
            catch (Exception)
            {
                // wenn irgendwo etwas nicht deklariert ist, oder sonstwie was im Argen liegt, dann Fallback auf altes Verfahren.
            }

            return null;
        }

        private static string GetPathFromRegistry(string key, string def)
        {
            // Registry.GetValue returns null only when the key itself is missing; a missing value
            // under an existing key returns the empty-string default, so def applies only in the
            // first case.
            object value = Registry.GetValue("HKEY_CURRENT_USER\\Software\\SELVOLIO\\SELVOLIO\\Global", key, string.Empty);
            if (value != null)
                return (String)value;
            else
                return def;
        }

        public static string GetExePath()
        {
            return GetPathFromRegistry("ExePath", @"C:\ra\WinExe");
        }

        public static string GetExeRaPath()
        {
            return GetPathFromRegistry("Exera", @"C:\ra");
        }

        public static string GetNetRaPath()
        {
            return GetPathFromRegistry("NetRaPath", @"C:\ra");
        }

        public static string GetDatPath()
        {
            return GetPathFromRegistry("Datpath", UnknownValue);
        }

        public static string GetUserNr()
        {
            return GetPathFromRegistry("Benutzernummer", UnknownValue);
        }

        public static string GetLocalInstallDrive()
        {
            // Takes the root of the Exera path, e.g. C:\ from C:\ra.
            return Path.GetPathRoot(GetExeRaPath());
        }

        public static XmlDocument GetConfiguration(string loggerName, bool debug)
        {
            // Uses the file template, so the parsed document holds whatever
            // GetFileConfigurationXml produced for this name and mode.
            String xmlconfig = GetFileConfigurationXml(loggerName, debug);

            try
            {
                XmlDocument doc = new XmlDocument();
                // The templates hold an appender and a logger side by side; log4net reads them
                // inside a <log4net> element.
                doc.LoadXml("<log4net>" + xmlconfig + "</log4net>");
                return doc;
            }
            catch (Exception)
            {
                // XML that fails to parse after substitution gives null instead of an exception,
                // so callers must check the result.
                return null;
            }
        }

        public static string GetConfigurationXml(string loggerName, bool debug)
        {
            String logPath = GetLoggerDir(loggerName);
            // Debug and release templates are separate resource strings.
            String name = debug ? Resources.nameDebug : Resources.nameRelease;
            // The directory is XML-escaped because it lands inside the template's XML; the logger
            // name is inserted as it is.
            var loggerDir = SecurityElement.Escape(logPath);
            return name.Replace(PathName, loggerDir).Replace(NameName, loggerName);
        }


        public static string GetFileConfigurationXml(string loggerName, bool debug)
        {
            String logPath = GetLoggerDir(loggerName);
            String name = debug ? Resources.nameFileDebug : Resources.nameFileRelease;
            // Names ending in "Selvolio" always get the namePD template, whatever debug is.
            // loggerName must not be null here.
            if (loggerName.EndsWith("Selvolio"))
            {
                name = Resources.namePD;
            }
            var loggerDir = SecurityElement.Escape(logPath);
            return name.Replace(PathName, loggerDir).Replace(NameName, loggerName);
        }

        public static string GetRootConfigurationXml(bool debug)
        {
            // The root configuration uses the base directory itself, since an empty name adds no
            // subfolders, and its template has no name placeholder.
            String logPath = GetLoggerDir(String.Empty);
            String name = debug ? Resources.rootDebug : Resources.rootRelease;
            var loggerDir = SecurityElement.Escape(logPath);
            return name.Replace(PathName, loggerDir);
        }

        public static bool AppendConfiguration(XmlDocument doc, String loggerName, bool debug)
        {
            // A null from GetConfiguration makes the access below throw, which the catch turns
            // into false with doc unchanged.
            XmlDocument add = GetConfiguration(loggerName, debug);

            try
            {
                // Only the first appender and the first logger of the template are copied, and
                // ImportNode is needed because nodes cannot be appended across documents. If the
                // logger step fails, the appender has already been added.
                XmlNode node = doc.ImportNode(add.GetElementsByTagName("appender")[0], true);
                doc.DocumentElement.AppendChild(node);

                node = doc.ImportNode(add.GetElementsByTagName("logger")[0], true);
                doc.DocumentElement.AppendChild(node);

                return true;
            }
            catch (Exception)
            {
                return false;
            }

        }

        public static void DeleteOldFiles(string dir, byte daysOld)
        {
            if (!Directory.Exists(dir))
                return;

            // The cutoff is midnight today minus daysOld days: with daysOld 7 on day 10, a file
            // last written on day 3 at 09:00 is kept and one from day 2 is deleted. With daysOld
            // 0, everything written before today goes.
            DateTime now = DateTime.Today.AddDays(daysOld * -1);
            // Only files directly in dir are considered, not subdirectories, and a delete that
            // throws ends the loop.
            string[] files = Directory.GetFiles(dir);
            foreach (string file in files)
            {
                FileInfo fileInfo = new FileInfo(file);
                if (fileInfo.LastWriteTime < now)
                    File.Delete(file);
            }
        }

        public static void TraceHeader(ILog logger)
        {
            if (logger == null)
                throw new ArgumentNullException("logger");

            logger.Info("OS: " + GetOSVersion());
            logger.Info("Application: " + GetAppName() + " " + GetAppVersion());
            // The caller is the first assembly on the stack other than this one, as found by
            // GetCallingAssembly.
            logger.Info("Caller: " + GetCallerName() + " " + GetCallerVersion());
        }

        public static string GetOSVersion()
        {
            try
            {
                OperatingSystem os = Environment.OSVersion;
                string osVersion = "";
                // Known versions map to a name; any other platform, or an unmapped NT or 9x
                // version, falls back to the framework's VersionString below.
                switch (os.Platform)
                {
                    case PlatformID.Win32Windows:
                        if (os.Version.Minor == 10)
                            osVersion = "Windows 98";
                        else if (os.Version.Minor == 90)
                            osVersion = "Windows Me";
                        break;

                    case PlatformID.Win32NT:
                        if (os.Version.Major == 4)
                            osVersion = "Windows NT 4.0";
                        else if (os.Version.Major == 5)
                        {
                            switch (os.Version.Minor)
                            {
                                case 0:
                                    osVersion = "Windows 2000";
                                    break;
                                case 1:
                                    osVersion = "Windows XP";
                                    break;
                                case 2:
                                    osVersion = "Windows Server 2003";
                                    break;
                                default:
                                    break;
                            }
                        }

                        else if (os.Version.Major == 6)
                        {
                            switch (os.Version.Minor)
                            {
                                case 0:
                                    osVersion = "Vista/Win2008";
                                    break;
                                case 1:
                                    osVersion = "Windows 7";
                                    break;
                                case 2:
                                    osVersion = "Windows 8";
                                    break;
                                default:
                                    break;
                            }
                        }

                        break;
                    default:
                        osVersion = os.VersionString;
                        break;
                }
                // E.g. NT 6.1 gives "Windows 7, Revision n", with n the fourth version component,
                // while NT 6.3 has no mapping and yields VersionString.
                if (string.IsNullOrEmpty(osVersion))
                    osVersion = os.VersionString;
                else
                    osVersion = osVersion + ", Revision " + os.Version.Revision;

                return osVersion;
            }
            catch (Exception)
            {
                // Any failure gives an empty string, so the header line is still written.
                return string.Empty;
            }
        }

        static FileVersionInfo GetFileInfo(Assembly a)
        {
            // No file at Location, including an empty Location, means no file version can be read.
            if (!File.Exists(a.Location))
                return null;

            return FileVersionInfo.GetVersionInfo(a.Location);
        }

        static string GetAssemblyVersion()
        {
            return GetAssemblyVersion(Assembly.GetExecutingAssembly());
        }

        static string GetAssemblyVersion(Assembly ass)
        {
            try
            {
                if (ass != null)
                {
                    // The file version from the file's version resource is preferred; without a
                    // file, the assembly version in four parts is used, e.g. 1.2.0.0.
                    FileVersionInfo fvi = GetFileInfo(ass);
                    if (fvi == null)
                        return ass.GetName().Version.ToString(4);
                    else
                        return fvi.FileVersion;
                }
                else
                    return String.Empty;
            }
            catch (Exception)
            {
                return String.Empty;
            }
        }

        public static string GetAppVersion()
        {
            // GetEntryAssembly can return null, e.g. when the process was not started from a
            // managed entry point, and GetAssemblyVersion then returns an empty string.
            return GetAssemblyVersion(Assembly.GetEntryAssembly());
        }

        public static string GetCallerVersion()
        {
            return GetAssemblyVersion(GetCallingAssembly());
        }

        public static string GetAppName()
        {
            return GetAssemblyName(Assembly.GetEntryAssembly());
        }

        public static string GetCallerName()
        {
            return GetAssemblyName(GetCallingAssembly());
        }

        static Assembly GetCallingAssembly()
        {
            // Frames run from innermost outward, so the first frame whose method belongs to
            // another assembly is the nearest caller outside this library.
            var trace = new StackTrace();
            var frames = trace.GetFrames();

            var execAss = Assembly.GetExecutingAssembly();

            foreach (var framex in frames)
            {
                Assembly ass = framex.GetMethod().ReflectedType.Assembly;
                if (execAss != ass)
                {
                    return ass;
                }
            }

            // Reached only when every frame belongs to this assembly.
            return Assembly.GetCallingAssembly();
        }

        static string GetAssemblyName(Assembly ass)
        {
            try
            {
                // Gives the simple name without version, culture or key.
                return ass != null ? ass.GetName().Name : String.Empty;
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }
    }
}
