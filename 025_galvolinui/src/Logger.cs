using System;
using galvolin.common.logging;

namespace galvolin.ui
{
	/// <summary>
	/// Error and trace log of the controls, written through the suite's logging (log4net).
	/// </summary>
	internal static class Logger
	{
		private static readonly log4net.ILog _log = Factory.GetSystemLogger("galvolin.ui", false);

		public static void Append(string text)
		{
			_log.Info(text);
		}

		public static void AppendEx(Exception ex)
		{
			_log.Error(ex.Message, ex);
		}

		public static void AppendEx(string source, Exception ex)
		{
			_log.Error(source + ": " + ex.Message, ex);
		}
	}
}
