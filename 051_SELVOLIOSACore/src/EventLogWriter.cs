/*
 * Wraps an EventLog so callers set a source and a log name, call Initialize, and then write
 * information, warning or error entries. Initialize registers the source on the local machine when
 * it is missing and replaces any earlier EventLog instance. Every Write throws until Initialize
 * has run.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Security.Permissions;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Wrapper der die Event-Log-Schreibmethoden der System.Diagnostics.EventLog-Klasse umschließt.
    /// </summary>
    [DefaultProperty("Write")]
    public class EventLogWriter
    {
        #region constructor
        /// <summary>
        /// Leaves source and log name empty, so both properties must be set before Initialize,
        /// which otherwise throws ArgumentException.
        /// </summary>
        public EventLogWriter() : this("", "", false)
        { 
        }
        #endregion

        #region private fields
        System.Diagnostics.EventLog _eventLog = null;
        private string _source = "Application";
        private string _logName = "";
        #endregion

        #region constructor
        public EventLogWriter(string source, string logName, bool initialize)
        {
            _source = source;
            _logName = logName;
            if (initialize) { Initialize(); }
        }
        #endregion

        #region properties
        public string Source
        {
            get { return _source; }
            set { _source = value; }
        }

        public string LogName
        {
            get { return _logName; }
            set { _logName = value; }
        }
        #endregion

        #region public methods
        public void Initialize()
        {
            EventSourceCreationData e = null;
            if (string.IsNullOrWhiteSpace(_source)) throw new ArgumentException("Invalid source for EventLog (empty)");
            if (string.IsNullOrWhiteSpace(_logName)) throw new ArgumentException("Invalid logName for EventLog (empty)");
            // Registration only happens for an unknown source. Creating one normally needs
            // administrator rights, and an existing source keeps the log it was registered with.
            if (!System.Diagnostics.EventLog.SourceExists(_source))
            {
                e = new EventSourceCreationData(_source, _logName);
                // "." denotes the local computer.
                e.MachineName = ".";
                System.Diagnostics.EventLog.CreateEventSource(e);
            }
            // Disposing the old instance first lets Initialize run again after Source or LogName
            // change without leaking the previous instance.
            if (_eventLog != null)
            {
                _eventLog.Dispose();
                _eventLog = null;
            }
            _eventLog = new EventLog();
            _eventLog.Source = _source;
            _eventLog.Log = _logName;
        }

        public void Write(string text)
        {
            Write(text, System.Diagnostics.EventLogEntryType.Information);
        }

        public void Write(string text, System.Diagnostics.EventLogEntryType type)
        {
            // Guards every overload, since WriteError, WriteWarning and Write(text) all end here.
            if (_eventLog == null) throw new Exception("EventLog not initialized. Call the Initialize() method.");
            _eventLog.WriteEntry(text, type);
        }

        public void WriteError(string text)
        {
            Write(text, System.Diagnostics.EventLogEntryType.Error);
        }

        public void WriteWarning(string text)
        {
            Write(text, System.Diagnostics.EventLogEntryType.Warning);
        }
        #endregion
    }
}
