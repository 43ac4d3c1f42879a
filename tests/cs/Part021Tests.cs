/*
 * Checks the logging factory, the log paths it derives from the current user's registry, the
 * caller-aware facade, a trace appender and a configurable adapter. A static constructor makes
 * sure the registry values the logging code reads exist. Tests write through loggers whose names
 * carry a fresh random part, so each gets its own folder and file. The shared Lines helper reads
 * log files that a logger may still hold open, and expected lines are matched by their ending so
 * the leading part of each line need not be known. Tests that change registry or trace settings
 * put the old values back in finally blocks.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using galvolin.common.contracts;
using galvolin.common.logging;
using galvolin.common.xptrace;
using log4net;
using log4net.Config;
using Microsoft.Win32;
using Xunit;

namespace Tests.Cs
{
    public class Part021Tests
    {
        /// <summary>
        /// The registry path for the data folder, the user number and the Exera value; the static
        /// constructor and several tests read or write it.
        /// </summary>
        private const string GlobalKey = @"HKEY_CURRENT_USER\Software\SELVOLIO\SELVOLIO\Global";

        static Part021Tests()
        {
            // Points the suite's registry at a temporary data folder where the start has set none,
            // and puts the old values back when the tests end.
            var datPath = Registry.GetValue(GlobalKey, "Datpath", null) as string;
            // The temporary values go in when the data folder value is absent, names no existing
            // folder, or Exera is missing; otherwise the machine's values stay as they are.
            if (datPath == null || !Directory.Exists(datPath) || Registry.GetValue(GlobalKey, "Exera", null) == null)
            {
                var names = new[] { "Datpath", "Benutzernummer", "Exera" };
                // The old values are captured before any write so the unload handler can restore
                // them; null marks a value that did not exist.
                var old = names.Select(n => Registry.GetValue(GlobalKey, n, null)).ToArray();
                var dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "part021-" + Guid.NewGuid().ToString("N"))).FullName;
                Registry.SetValue(GlobalKey, "Datpath", dir);
                Registry.SetValue(GlobalKey, "Benutzernummer", "1");
                // Exera gets the same temporary folder as the data path.
                Registry.SetValue(GlobalKey, "Exera", dir);
                AppDomain.CurrentDomain.DomainUnload += (s, e) =>
                {
                    // Restores by index into names and old. A value that was absent is deleted,
                    // and false makes the delete skip a value that is already missing instead of
                    // throwing.
                    using (var key = Registry.CurrentUser.OpenSubKey(@"Software\SELVOLIO\SELVOLIO\Global", true))
                        for (int i = 0; i < names.Length; i++)
                            if (old[i] == null) key.DeleteValue(names[i], false); else key.SetValue(names[i], old[i]);
                };
            }
        }

        private static string[] Lines(string file)
        {
            // FileShare.ReadWrite lets the file be read while an appender still has it open for
            // writing. Blank lines are dropped and a trailing carriage return is trimmed from each
            // line.
            using (var reader = new StreamReader(new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                return reader.ReadToEnd().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries).Select(l => l.TrimEnd('\r')).ToArray();
        }

        /// <summary>
        /// The compiler fills in the caller's line number, so a call on the same line as a log call
        /// yields the line the facade should record.
        /// </summary>
        private static int Line([CallerLineNumber] int line = 0)
        {
            return line;
        }

        private static ILogInfo NewLogInfo()
        {
            // Passing true allows the non-public constructor. Tests call this after changing the
            // registry or the flag file, so the path properties are computed from those changes.
            return (ILogInfo)Activator.CreateInstance(typeof(Factory).Assembly.GetType("galvolin.common.logging.LogInfo"), true);
        }

        [Fact]
        public void GetLoggerWritesToTheFolderOfItsNameAndDeletesOldFiles()
        {
            // A random eight-character prefix before .Brief keeps the folder unique; the part
            // before the dot and Brief become two nested folders.
            var name = "t" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".Brief";
            var dir = Path.Combine(Factory.LogInfo.LogPath, name.Split('.')[0], "Brief");
            Directory.CreateDirectory(dir);
            var old = Path.Combine(dir, "old.log");
            File.WriteAllText(old, "x");
            // A file six days old is removed when the logger is created, as the first assertion
            // shows.
            File.SetLastWriteTime(old, DateTime.Today.AddDays(-6));

            Factory.GetLogger(name, false, false).Info("Schriftsatz erstellt");

            Assert.False(File.Exists(old));
            // The last line ends with the logger name after a galvolin. prefix, a (null) field and
            // the message.
            Assert.EndsWith("galvolin." + name + " (null) - Schriftsatz erstellt", Lines(Path.Combine(dir, "central.log")).Last());
            Assert.Throws<ArgumentNullException>(() => Factory.GetLogger(null, false, false));
        }

        [Fact]
        public void NamesEndingInSelvolioWriteTheirOwnFile()
        {
            // A name with this ending logs into a folder and a file both named after it, not into
            // central.log.
            var name = "t" + Guid.NewGuid().ToString("N").Substring(0, 8) + "Selvolio";
            Factory.GetLoggerFromRepository("Part021", name, false, false).Info("pd");
            Assert.EndsWith("- pd", Lines(Path.Combine(Factory.LogInfo.LogPath, name, name + ".log")).Last());
        }

        [Fact]
        public void LogPathIsTheUsersFolderUnderLogfiles()
        {
            var datPath = (string)Registry.GetValue(GlobalKey, "Datpath", null);
            var user = (string)Registry.GetValue(GlobalKey, "Benutzernummer", null);
            // The user's log folder is the central folder plus the user number from the registry.
            Assert.Equal(Path.Combine(Factory.LogInfo.LogPathCentral, user), Factory.LogInfo.LogPath);
            // Without a flag file, the central folder is logfiles under the data path.
            Assert.Equal(Path.Combine(datPath, "logfiles"), NewLogInfo().LogPathCentral);
        }

        [Fact]
        public void FlagFileOrEmptyDatpathMoveTheLogFolder()
        {
            var central = Factory.LogInfo.LogPathCentral;
            var datPath = (string)Registry.GetValue(GlobalKey, "Datpath", null);
            var exera = (string)Registry.GetValue(GlobalKey, "Exera", null);
            // When this file exists in the data folder, the central log folder moves to
            // ra\logfiles on the drive root of the Exera path.
            var flag = Path.Combine(datPath, "logtolocalra.flg");
            File.WriteAllText(flag, "");
            try
            {
                Assert.Equal(Path.Combine(Path.GetPathRoot(exera), "ra", "logfiles"), NewLogInfo().LogPathCentral);
            }
            finally
            {
                // Deleted in finally so that a failed assertion does not leave logging moved for
                // later tests.
                File.Delete(flag);
            }

            // An empty data path falls back to a fixed folder on drive C.
            Registry.SetValue(GlobalKey, "Datpath", "");
            try
            {
                Assert.Equal(@"C:\ra\logfiles", NewLogInfo().LogPathCentral);
            }
            finally
            {
                Registry.SetValue(GlobalKey, "Datpath", datPath);
            }
        }

        [Fact]
        public void LogFacadeAddsCallerInfoAndKeepsTheLevel()
        {
            var name = "t" + Guid.NewGuid().ToString("N").Substring(0, 8);
            var file = Path.Combine(Factory.LogInfo.LogPath, name, "central.log");
            // Configure binds the static facade to a logger that writes its own central.log.
            LogFacade.Configure(Factory.GetLogger(name, true, false));

            // Line is called on the same line as Info so both report the same number. The pipe in
            // the message comes out as an exclamation mark, since the facade itself separates
            // file, line, member and message with pipes.
            LogFacade.Info("a|b"); var line = Line();
            Assert.EndsWith("Part021Tests.cs | " + line + " | LogFacadeAddsCallerInfoAndKeepsTheLevel | a!b", Lines(file).Last());
            // DebugOut writes its text after a >> marker.
            LogFacade.DebugOut("ende");
            Assert.EndsWith("| >> ende", Lines(file).Last());

            // Raising the level to Warn suppresses Info, so the last line is still the DebugOut
            // one.
            LogFacade.Level = LogFacade.LogLevel.Warn;
            LogFacade.Info("verborgen");
            Assert.Equal(LogFacade.LogLevel.Warn, LogFacade.Level);
            Assert.EndsWith(">> ende", Lines(file).Last());
        }

        [Fact]
        public void AppenderMirrorsEventsToTheTraceWhenTheFlagPasses()
        {
            var output = Path.GetTempFileName();
            // The three static trace settings are saved first and restored in finally, so other
            // tests see them unchanged.
            var option = XPTrace.TraceOutputOption;
            var outputFile = XPTrace.OutputFile;
            var only = XPTrace.TraceOnlySysDebug;
            XPTrace.TraceOutputOption = XPTraceOutput.ToFile;
            XPTrace.OutputFile = output;
            // With the filter at SysErr, the plain warning and the SysErr-flagged object reach the
            // file; the object flagged None and the two-string object do not.
            XPTrace.TraceOnlySysDebug = XPtraceSysDebug.SysErr;
            try
            {
                // A separate repository with a unique name keeps this appender away from the
                // loggers other tests use.
                var repository = LogManager.CreateRepository("Part021-" + Guid.NewGuid());
                BasicConfigurator.Configure(repository, new XPTraceAppender { Modul = XPtraceAssemblyDebug.Log4Net });
                var log = LogManager.GetLogger(repository.Name, "galvolin.common.Akte");

                log.Warn("klartext");
                log.Info(new XPTraceObject(XPtraceSysDebug.None, "nicht"));
                log.Info(new XPTraceObject("a", "b"));
                log.Error(new XPTraceObject(XPtraceSysDebug.SysErr, "Fn", "1", "2", "3", "4"));

                // The first two tab-separated fields of each trace line are dropped before
                // comparing. The rest shows the level, then the object's name, its first value,
                // and its remaining values joined by spaces.
                var lines = Lines(output).Select(l => string.Join("\t", l.Split('\t').Skip(2))).ToArray();
                Assert.Equal(new[] { "WARN: klartext", "ERROR: Fn\t1\t2 3 4" }, lines);
            }
            finally
            {
                XPTrace.TraceOutputOption = option;
                XPTrace.OutputFile = outputFile;
                XPTrace.TraceOnlySysDebug = only;
            }
        }

        [Fact]
        public void SystemLoggerIsAConfigurableAdapterOfTheChannel()
        {
            // The system logger starts with debug disabled.
            var log = (Log4NetAdapter)Factory.GetSystemLogger(XPtraceAssemblyDebug.Log4Net, false);
            Assert.False(log.IsDebugEnabled);
            var first = Path.GetTempFileName();
            var file = Path.GetTempFileName();
            log.ConfigurationXml = "<log4net><appender name=\"RollingFileAppender\" type=\"log4net.Appender.FileAppender\"><file value=\"" + first + "\" />"
                                   + "<layout type=\"log4net.Layout.PatternLayout\"><conversionPattern value=\"%level %message%newline\" /></layout></appender>"
                                   + "<root><appender-ref ref=\"RollingFileAppender\" /></root></log4net>";
            // Redirects the named appender to a second file, so output lands there and the file
            // named in the XML stays empty.
            log.SetFilePathForFileAppender("RollingFileAppender", file);

            // The string array is written after the level, joined with a comma and a space; the
            // Debug call that follows leaves no line.
            log.Error(XPtraceSysDebug.SysErr, new[] { "Import", "Fehler" });
            log.Debug(XPtraceSysDebug.SysErr, new[] { "verborgen" });

            Assert.Equal(new[] { "ERROR Import, Fehler" }, Lines(file));
            Assert.Empty(Lines(first));
        }
    }
}
