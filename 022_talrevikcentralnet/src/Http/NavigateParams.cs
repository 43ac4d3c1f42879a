/*
 * Collects the settings for one HTTP request. The defaults are UTF-8, GET, form-urlencoded content
 * and a timeout of 100000 milliseconds, which is 100 seconds.
 */
using System.Text;
using System.Collections.Specialized;

namespace talrevik.central.net.Http
{
	public class NavigateParams
	{
		public Encoding RequestEncoding { get; set; }
		public string RequestAccept { get; set; }

		public string RequestURL { get; set; }
		public string RequestMethod { get; set; }
		public string RequestContentType { get; set; }
		public string RequestUserAgent { get; set; }

		private string _requestData = "";
		public string RequestData
		{
			get
			{
				return _requestData;
			}
			set
			{
				_requestData = value;
				// The bytes are encoded at assignment time with the current RequestEncoding, so
				// set the encoding first; changing it later does not re-encode. In UTF-8, for
				// example, "ä" becomes 2 bytes.
				RequestDataBytes = RequestEncoding.GetBytes(_requestData);
			}
		}

		/// <summary>
		/// Stays null until RequestData is assigned.
		/// </summary>
		public byte[] RequestDataBytes { get; private set; }

		public NameValueCollection RequestHeaders { get; private set; }

		public int Timeout { get; set; }

		public NavigateParams()
		{
			this.RequestEncoding = Encoding.UTF8;
			this.RequestHeaders = new NameValueCollection();
			this.RequestMethod = "GET";
			this.RequestContentType = "application/x-www-form-urlencoded";

			this.Timeout = 100000; // this is the default for .NET
		}
	}
}
