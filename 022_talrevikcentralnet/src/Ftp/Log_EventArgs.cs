/*
 * Immutable event data holding one log message; passing null replaces the empty-string default
 * with null.
 */
namespace talrevik.central.net.Ftp
{
	public class Log_EventArgs
	{
		private string m_LogText = "";

		public Log_EventArgs(string logText)
		{
			this.m_LogText = logText;
		}

		public string LogText
		{
			get {	return this.m_LogText;	}
		}
	}
}
