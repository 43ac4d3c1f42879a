/*
 * Offers a blocking way and a fire-and-forget way to run one HTTP request through HttpNavigation.
 * The blocking path returns the response body and lets request errors propagate to the caller. The
 * asynchronous path runs on a dedicated thread and reports the body or the error through
 * NavigateAsyncCompleted.
 */
using System;
using talrevik.central.Core;

namespace talrevik.central.net.Http
{
	public class HttpHandler
	{
		public event EventHandler<NavigationCompletedEventArgs> NavigateAsyncCompleted;

		public HttpHandler()
		{
		}

		public string Navigate(NavigateParams navigateParams)
		{
			// Passing true makes StartNavigation rethrow a caught request error after raising its
			// completion event, so the error reaches the caller of Navigate.
			var navigator = new HttpNavigation(navigateParams, true);
			navigator.StartNavigation();

			return navigator.Response;
		}

		public void NavigateAsync(NavigateParams navigateParams)
		{
			// Without the flag, errors do not escape the worker thread; they arrive only as
			// NavigationCompletedEventArgs.Error.
			var navigator = new HttpNavigation(navigateParams);
			navigator.NavigationCompleted += navigator_NavigationCompleted;

			// ThreadPool has a limit -> do not use it
			var th = new System.Threading.Thread(navigator.StartNavigation);
			th.Start();
		}

		void navigator_NavigationCompleted(object sender, NavigationCompletedEventArgs e)
		{
			// Re-raised with this handler as sender instead of the internal navigator, passing the
			// same event args on.
			EventHelper.FireEvent(this.NavigateAsyncCompleted, new object[] { this, e });
		}
	}
}
