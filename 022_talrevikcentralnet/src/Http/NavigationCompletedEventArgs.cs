/*
 * Reports one finished navigation. Success is fixed in the constructor as Error == null, so a
 * failed request has Success false, usually with a null Response.
 */
using System;

namespace talrevik.central.net.Http
{
	public class NavigationCompletedEventArgs : EventArgs
	{
		public string Response { get; private set; }
		public string Url { get; private set; }
		public Exception Error { get; private set; }
		public bool Success { get; private set; }

		public NavigationCompletedEventArgs(string response, string url, Exception ex)
		{
			Response = response;
			Url = url;
			Error = ex;

			Success = (Error==null);
		}
	}
}
