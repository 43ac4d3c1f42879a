using System;

namespace SELVOLIO.SA.Core
{
	/// <summary>
	/// log instance
	/// </summary>
	public class Logger : IDisposable
	{
		public Logger() 
		{
		}

		public event System.EventHandler<WriteLogEventArgs> WriteLog;
		private void FireWriteLog(LogEntry entry)
		{
			// The entry and its timestamp are created on the caller's thread before the event is
			// raised.
			SELVOLIO.SA.Core.EventHelper.FireEvent(WriteLog, this, new WriteLogEventArgs(entry));
		}

		/// <summary>
		/// adds a text to the log
		/// </summary>
		/// <param name="text"></param>
		public void AddText(string text)
		{
			// The source is "" rather than null, so ToString leaves out the "(source)" part.
			FireWriteLog(new LogEntry(LogEntryType.Text, "", text));
		}
		
		/// <summary>
		/// adds a text to the log
		/// </summary>
		/// <param name="source"></param>
		/// <param name="text"></param>
		public void AddText(string source, string text)
		{
			FireWriteLog(new LogEntry(LogEntryType.Text, source, text));
		}
		
		/// <summary>
		/// adds a exception to the log
		/// </summary>
		/// <param name="exception"></param>
		public void AddException(Exception exception)
		{
			// The text is empty, so ToString writes only the time and the exception for this
			// entry.
			FireWriteLog(new LogEntry(LogEntryType.Exception, "", "", exception));
		}

		/// <summary>
		/// adds a exception to the log
		/// </summary>
		/// <param name="source"></param>
		/// <param name="exception"></param>
		public void AddException(string source, Exception exception)
		{
			FireWriteLog(new LogEntry(LogEntryType.Exception, source, "", exception));
		}

		/// <summary>
		/// adds a exception to the log
		/// </summary>
		/// <param name="source"></param>
		/// <param name="text"></param>
		/// <param name="exception"></param>
		public void AddException(string source, string text, Exception exception)
		{
			FireWriteLog(new LogEntry(LogEntryType.Exception, source, text, exception));
		}

		/// <summary>
		/// Nothing is released here; WriteLog subscribers stay attached.
		/// </summary>
		public void Dispose()
		{
		}

		/// <summary>
		/// adds a text as an error to the log
		/// </summary>
		/// <param name="text"></param>
		/// <param name="logger"></param>
		public static void AddErrorText(string text, Logger logger)
		{
			AddText("", text, logger);
		}

		/// <summary>
		/// adds a text as an error to the log
		/// </summary>
		/// <param name="source"></param>
		/// <param name="text"></param>
		/// <param name="logger"></param>
		public static void AddErrorText(string source, string text, Logger logger)
		{
			// "ERROR: " is prepended, but the entry type stays Text, not Exception.
			if (logger != null) logger.AddText(source, "ERROR: "+text);
		}

		/// <summary>
		/// adds a text to the log
		/// </summary>
		/// <param name="text"></param>
		/// <param name="logger"></param>
		public static void AddText(string text, Logger logger)
		{
			AddText("", text, logger);
		}

		/// <summary>
		/// adds a text to the log
		/// </summary>
		/// <param name="source"></param>
		/// <param name="text"></param>
		/// <param name="logger"></param>
		public static void AddText(string source, string text, Logger logger)
		{
			// All static helpers accept a null logger and then do nothing.
			if (logger != null) logger.AddText(source, text);
		}

		public static void AddException(Exception exception, Logger logger)
		{
			AddException("", "", exception, logger);
		}

		public static void AddException(string text, Exception exception, Logger logger)
		{
			AddException("", text, exception, logger);
		}

		public static void AddException(string source, string text, Exception exception, Logger logger)
		{
			if (logger != null) logger.AddException(source, text, exception);
		}
	}

	/// <summary>
	/// data of a log entry
	/// </summary>
	public class LogEntry
	{
		private DateTime _time;
		private LogEntryType _type = LogEntryType.Text;
		private string _source = "";
		private string _text = "";
		private Exception _exception = null;

		public LogEntry(LogEntryType type, string source, string text) 
		{ 
			_type = type;
			_source = source;
			_text = text;
			// The time is local time when the entry is created, not when a listener handles it.
			_time = System.DateTime.Now;
		}

		public LogEntry(LogEntryType type, string source, string text, Exception exception) 
		{ 
			_type = type;
			_source = source;
			_text = text;
			_exception = exception;
			_time = System.DateTime.Now;
		}

		public LogEntryType EntryType 
		{
			get { return _type; }
		}

		public string Source
		{
			get { return _source; }
		}

		public DateTime Time
		{
			get { return _time; }
		}

		public string Text
		{
			get { return _text; }
		}

		public Exception Exception
		{
			get { return _exception; }
		}

		/// <summary>
		/// combines the log entry data to a string
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// With source "Core" and text "started" this gives "<time>: (Core) started ". The
			// trailing space comes before any exception text, and milliseconds follow a colon.
			string s = string.Format("{0}: ",_time.ToString("dd.MM.yyyy HH:mm:ss:fff"));
			if (!string.IsNullOrEmpty(_source)) s = s + "(" + _source + ") ";
			if (!string.IsNullOrEmpty(_text)) s = s + _text + " ";
			if (_exception != null) s += _exception.ToString();
			return s;
		}
	}

	public class WriteLogEventArgs : EventArgs
	{
        public LogEntry LogEntry = null;
        
		public WriteLogEventArgs(LogEntry logEntry)
		{
			// A null entry is rejected, so ToString can always delegate to it.
			if (logEntry == null)
			{
				throw new ArgumentNullException("logEntry");
			}
			this.LogEntry = logEntry;
		}

		public override string ToString()
		{
			return this.LogEntry.ToString();
		}
	}
}
