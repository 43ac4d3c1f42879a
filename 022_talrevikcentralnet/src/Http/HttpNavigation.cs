/*
 * Builds one HttpWebRequest from a NavigateParams and runs it to completion. StartNavigation calls
 * PrepareRequest to configure the request, writes the encoded body for a POST with data, and reads
 * the whole response as text into Response. Whether the request succeeds or fails, it then raises
 * NavigationCompleted with that text, the URL and any caught exception. The instance keeps the
 * last request in _webRequest and the last body in Response.
 */
using System;
using talrevik.central.Core;
using System.Net;
using System.IO;

namespace talrevik.central.net.Http
{
	internal class HttpNavigation
	{
		private HttpWebRequest _webRequest;

		public NavigateParams NavigationParams { get; private set; }

		public string Response { get; private set; }

		public bool ThrowNavigationExceptions { get; set; }

		public event EventHandler<NavigationCompletedEventArgs> NavigationCompleted;

		public HttpNavigation(NavigateParams navigateParams)
			: this(navigateParams, false)
		{
		}

		public HttpNavigation(NavigateParams navigateParams, bool throwNavigationExceptions)
		{
			this.NavigationParams = navigateParams;
			this.ThrowNavigationExceptions = throwNavigationExceptions;
		}

		/// <summary>
		/// Prepare WebRequest
		/// </summary>
		private void PrepareRequest(NavigateParams requestParams)
		{
			// Grab the queryStr, uri, and method
			string uri = requestParams.RequestURL;
			string method = requestParams.RequestMethod;

			// Only an empty string falls back to GET. WebRequest.Create picks the request type
			// from the URI scheme, so a non-HTTP URI fails the cast, and StartNavigation reports
			// that as the navigation error.
			if (method == "") method = "GET";

			// 0. Preparation
			_webRequest = (HttpWebRequest)WebRequest.Create(uri);
			_webRequest.Method = method;
			_webRequest.UserAgent = requestParams.RequestUserAgent;
			// HttpWebRequest.Timeout is in milliseconds and applies to GetRequestStream and
			// GetResponse.
			_webRequest.Timeout = requestParams.Timeout;

			// if this is a POST operation, URI should not contain ?
			if (method == "POST")
			{
				if (uri.Contains("?"))
				{
					uri.Substring(uri.IndexOf("?") + 1);
					uri = uri.Remove(uri.IndexOf("?"));
				}
				// Make post elements
				_webRequest.Headers.Add(requestParams.RequestHeaders);
				_webRequest.ContentType = requestParams.RequestContentType;

				// ContentLength must equal the number of bytes StartNavigation writes. An empty
				// body gets 0, and RequestDataBytes is not read in that case.
				if (string.IsNullOrEmpty(requestParams.RequestData))
				{
					_webRequest.ContentLength = 0;
				}
				else
				{
					_webRequest.ContentLength = requestParams.RequestDataBytes.Length;
				}
				_webRequest.Accept = requestParams.RequestAccept;
				// Custom headers, Accept, credentials and KeepAlive are applied only on the POST
				// branch.
				_webRequest.Credentials = CredentialCache.DefaultCredentials;
				_webRequest.KeepAlive = false;
			}
			else
			{
				// Non-POST requests get only the content type; RequestHeaders is not added to
				// them.
				_webRequest.ContentType = requestParams.RequestContentType;
			}
		}

		/// <summary>
		/// Initiates a sequential navigation (may block).
		/// </summary>
		public void StartNavigation()
		{
			// Holds any failure so that the completion event is raised on both the success path
			// and the error path.
			Exception ex = null;

			try
			{
				this.PrepareRequest(this.NavigationParams);

				// POST :
				if ((NavigationParams.RequestMethod == "POST") 
					&& (!string.IsNullOrEmpty(NavigationParams.RequestData)))
				{
					Stream requestStream;

					// The body is written only when the method is exactly "POST" (the comparison
					// is case-sensitive) and data exists. This matches the non-zero ContentLength
					// set in PrepareRequest.
					requestStream = _webRequest.GetRequestStream();

					// Write data
					requestStream.Write(this.NavigationParams.RequestDataBytes,
						0, this.NavigationParams.RequestDataBytes.Length);

					requestStream.Close();
				}

				// safe : DNS Caching, Persistent Connection Cache
				HttpWebResponse res = (HttpWebResponse)_webRequest.GetResponse();

				// With no encoding given, StreamReader detects a byte-order mark and otherwise
				// decodes as UTF-8, whatever charset the response declares.
				StreamReader sr = new StreamReader(res.GetResponseStream());
				this.Response = sr.ReadToEnd();
				res.Close();
				sr.Close();
			}
			catch (Exception e)
			{
				ex = e;
			}

			// Raised before any rethrow, so subscribers see the error first. If the request failed
			// before the body was read, Response is still unset here.
			EventHelper.FireEvent(this.NavigationCompleted, new object[] { this, new NavigationCompletedEventArgs(this.Response, this.NavigationParams.RequestURL, ex) });

			// In this code only HttpHandler.Navigate sets this flag. The asynchronous thread
			// therefore ends without throwing.
			if (this.ThrowNavigationExceptions)
			{
				if (ex != null)
				{
					throw ex;
				}
			}
		}
	}
}
