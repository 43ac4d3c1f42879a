/*
 * Carries an exception together with a separately captured stack trace as event data. Both are
 * stored exactly as passed and exposed read-only, so either may be null.
 */
using System;

namespace talrevik.central.net.Ftp
{
	public class Error_EventArgs
	{
		private Exception	m_pException;
		private System.Diagnostics.StackTrace	m_pStackTrace;

		public Error_EventArgs(Exception x, System.Diagnostics.StackTrace stackTrace)
		{
			m_pException	=	x;
			m_pStackTrace	=	stackTrace;
		}

		public Exception Exception
		{
			get {	return m_pException; }
		}

		public System.Diagnostics.StackTrace StackTrace
		{
			get {	return m_pStackTrace;	}
		}
	}
}
