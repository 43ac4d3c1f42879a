/*
 * Forms part of the WCF client for the abo_funcs SOAP service, covering a device overwrite and two
 * data pool deletions. Each operation can have a blocking call through base.Channel, Begin/End
 * methods that wrap the channel's asynchronous pair, and an event-based Async variant. The Async
 * variant packs its arguments into an object array and hands ClientBase.InvokeAsync three
 * delegates. OnBegin unpacks the array by position and calls Begin. OnEnd calls End and wraps the
 * string reply in a one-element array. OnCompleted turns the completion state into the operation's
 * Completed event. The delegates are created on first use and reused afterwards by the same client
 * instance.
 */
using System;
using System.ComponentModel;
using System.Security.Permissions;
using System.ServiceModel;
using System.Threading;

namespace talrevik.central.net.selvolio.abo_funcs
{
	public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>, talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap
	{
		/// <summary>
		/// The indices must match the order in which GeraetUeberschreibenAsync builds the array. A
		/// wrong index fails the cast with InvalidCastException, or with NullReferenceException
		/// when a null is unboxed into the int.
		/// </summary>
		private System.IAsyncResult OnBeginGeraetUeberschreiben(object[] inValues, System.AsyncCallback callback, object asyncState)
		{
			int mitgliedid = ((int)(inValues[0]));
			string pw = ((string)(inValues[1]));
			string geraeteidAlt = ((string)(inValues[2]));
			string geraeteidNeu = ((string)(inValues[3]));
			string geraetenameNeu = ((string)(inValues[4]));
			string geraetetypNeu = ((string)(inValues[5]));
			string produkt = ((string)(inValues[6]));
			return this.BeginGeraetUeberschreiben(mitgliedid, pw, geraeteidAlt, geraeteidNeu, geraetenameNeu, geraetetypNeu, produkt, callback, asyncState);
		}

		private object[] OnEndGeraetUeberschreiben(System.IAsyncResult result)
		{
			// End blocks until the call finishes and rethrows any service or transport fault,
			// which then surfaces as Error in the completed event args.
			string retVal = this.EndGeraetUeberschreiben(result);
			return new object[] {
									retVal};
		}

		/// <summary>
		/// state is the InvokeAsyncCompletedEventArgs built by ClientBase. Its Results is the array
		/// returned by OnEndGeraetUeberschreiben.
		/// </summary>
		private void OnGeraetUeberschreibenCompleted(object state)
		{
			// If no handler is subscribed, the reply and any error are discarded.
			if ((this.GeraetUeberschreibenCompleted != null))
			{
				System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
				this.GeraetUeberschreibenCompleted(this, new GeraetUeberschreibenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
			}
		}

		/// <summary>
		/// Passes a null user state, so concurrent calls cannot be told apart by UserState in the
		/// completed event.
		/// </summary>
		public void GeraetUeberschreibenAsync(int mitgliedid, string pw, string geraeteidAlt, string geraeteidNeu, string geraetenameNeu, string geraetetypNeu, string produkt)
		{
			this.GeraetUeberschreibenAsync(mitgliedid, pw, geraeteidAlt, geraeteidNeu, geraetenameNeu, geraetetypNeu, produkt, null);
		}

		public void GeraetUeberschreibenAsync(int mitgliedid, string pw, string geraeteidAlt, string geraeteidNeu, string geraetenameNeu, string geraetetypNeu, string produkt, object userState)
		{
			// Lazy creation keeps one delegate per stage for the life of the client, instead of
			// allocating new ones on every call.
			if ((this.onBeginGeraetUeberschreibenDelegate == null))
			{
				this.onBeginGeraetUeberschreibenDelegate = new BeginOperationDelegate(this.OnBeginGeraetUeberschreiben);
			}
			if ((this.onEndGeraetUeberschreibenDelegate == null))
			{
				this.onEndGeraetUeberschreibenDelegate = new EndOperationDelegate(this.OnEndGeraetUeberschreiben);
			}
			if ((this.onGeraetUeberschreibenCompletedDelegate == null))
			{
				this.onGeraetUeberschreibenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGeraetUeberschreibenCompleted);
			}
			// The argument order here defines the indices that OnBeginGeraetUeberschreiben reads;
			// mitgliedid is boxed as an int.
			this.InvokeAsync(this.onBeginGeraetUeberschreibenDelegate, new object[] {
									mitgliedid,
									pw,
									geraeteidAlt,
									geraeteidNeu,
									geraetenameNeu,
									geraetetypNeu,
									produkt}, this.onEndGeraetUeberschreibenDelegate, this.onGeraetUeberschreibenCompletedDelegate, userState);
		}

		/// <summary>
		/// Blocking call over the channel; faults propagate directly to the caller.
		/// </summary>
		public string DatenpoolLoeschenA(string kdnr, int mitgliedid, string pw, string DatenpoolKuerzel)
		{
			return base.Channel.DatenpoolLoeschenA(kdnr, mitgliedid, pw, DatenpoolKuerzel);
		}

		/// <summary>
		/// Hidden from normal IntelliSense listings. Each Begin call must be paired with
		/// EndDatenpoolLoeschenA on the same IAsyncResult.
		/// </summary>
		[EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
		public System.IAsyncResult BeginDatenpoolLoeschenA(string kdnr, int mitgliedid, string pw, string DatenpoolKuerzel, AsyncCallback callback, object asyncState)
		{
			return base.Channel.BeginDatenpoolLoeschenA(kdnr, mitgliedid, pw, DatenpoolKuerzel, callback, asyncState);
		}

		[EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
		public string EndDatenpoolLoeschenA(System.IAsyncResult result)
		{
			return base.Channel.EndDatenpoolLoeschenA(result);
		}

		/// <summary>
		/// Same positional contract as DatenpoolLoeschenAAsync: kdnr at 0, mitgliedid at 1, pw at 2
		/// and DatenpoolKuerzel at 3.
		/// </summary>
		private System.IAsyncResult OnBeginDatenpoolLoeschenA(object[] inValues, System.AsyncCallback callback, object asyncState)
		{
			string kdnr = ((string)(inValues[0]));
			int mitgliedid = ((int)(inValues[1]));
			string pw = ((string)(inValues[2]));
			string DatenpoolKuerzel = ((string)(inValues[3]));
			return this.BeginDatenpoolLoeschenA(kdnr, mitgliedid, pw, DatenpoolKuerzel, callback, asyncState);
		}

		/// <summary>
		/// The single-element array becomes Results in the completion state handed to
		/// OnDatenpoolLoeschenACompleted.
		/// </summary>
		private object[] OnEndDatenpoolLoeschenA(System.IAsyncResult result)
		{
			string retVal = this.EndDatenpoolLoeschenA(result);
			return new object[] {
									retVal};
		}

		/// <summary>
		/// Runs as the SendOrPostCallback for the completion. Error, Cancelled and UserState are
		/// passed through unchanged.
		/// </summary>
		private void OnDatenpoolLoeschenACompleted(object state)
		{
			if ((this.DatenpoolLoeschenACompleted != null))
			{
				System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
				this.DatenpoolLoeschenACompleted(this, new DatenpoolLoeschenACompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
			}
		}

		public void DatenpoolLoeschenAAsync(string kdnr, int mitgliedid, string pw, string DatenpoolKuerzel)
		{
			this.DatenpoolLoeschenAAsync(kdnr, mitgliedid, pw, DatenpoolKuerzel, null);
		}

		/// <summary>
		/// The three delegates are cached on the first call. userState comes back as UserState in
		/// DatenpoolLoeschenACompleted.
		/// </summary>
		public void DatenpoolLoeschenAAsync(string kdnr, int mitgliedid, string pw, string DatenpoolKuerzel, object userState)
		{
			if ((this.onBeginDatenpoolLoeschenADelegate == null))
			{
				this.onBeginDatenpoolLoeschenADelegate = new BeginOperationDelegate(this.OnBeginDatenpoolLoeschenA);
			}
			if ((this.onEndDatenpoolLoeschenADelegate == null))
			{
				this.onEndDatenpoolLoeschenADelegate = new EndOperationDelegate(this.OnEndDatenpoolLoeschenA);
			}
			if ((this.onDatenpoolLoeschenACompletedDelegate == null))
			{
				this.onDatenpoolLoeschenACompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDatenpoolLoeschenACompleted);
			}
			this.InvokeAsync(this.onBeginDatenpoolLoeschenADelegate, new object[] {
									kdnr,
									mitgliedid,
									pw,
									DatenpoolKuerzel}, this.onEndDatenpoolLoeschenADelegate, this.onDatenpoolLoeschenACompletedDelegate, userState);
		}

		/// <summary>
		/// Same shape as DatenpoolLoeschenA, but identifies the pool by DatenpoolName instead of
		/// DatenpoolKuerzel.
		/// </summary>
		public string DatenpoolLoeschen(string kdnr, int mitgliedid, string pw, string DatenpoolName)
		{
			return base.Channel.DatenpoolLoeschen(kdnr, mitgliedid, pw, DatenpoolName);
		}

		[EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
		public System.IAsyncResult BeginDatenpoolLoeschen(string kdnr, int mitgliedid, string pw, string DatenpoolName, AsyncCallback callback, object asyncState)
		{
			return base.Channel.BeginDatenpoolLoeschen(kdnr, mitgliedid, pw, DatenpoolName, callback, asyncState);
		}

		[EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
		public string EndDatenpoolLoeschen(System.IAsyncResult result)
		{
			return base.Channel.EndDatenpoolLoeschen(result);
		}

		/// <summary>
		/// The indices follow the array built in DatenpoolLoeschenAsync: kdnr, mitgliedid, pw, then
		/// DatenpoolName.
		/// </summary>
		private System.IAsyncResult OnBeginDatenpoolLoeschen(object[] inValues, System.AsyncCallback callback, object asyncState)
		{
			string kdnr = ((string)(inValues[0]));
			int mitgliedid = ((int)(inValues[1]));
			string pw = ((string)(inValues[2]));
			string DatenpoolName = ((string)(inValues[3]));
			return this.BeginDatenpoolLoeschen(kdnr, mitgliedid, pw, DatenpoolName, callback, asyncState);
		}

		/// <summary>
		/// Any fault thrown by EndDatenpoolLoeschen escapes here instead of returning an array.
		/// </summary>
		private object[] OnEndDatenpoolLoeschen(System.IAsyncResult result)
		{
			string retVal = this.EndDatenpoolLoeschen(result);
			return new object[] {
									retVal};
		}

		/// <summary>
		/// Raised only when a handler is subscribed; the reply string sits at index 0 of e.Results.
		/// </summary>
		private void OnDatenpoolLoeschenCompleted(object state)
		{
			if ((this.DatenpoolLoeschenCompleted != null))
			{
				System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
				this.DatenpoolLoeschenCompleted(this, new DatenpoolLoeschenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
			}
		}

		public void DatenpoolLoeschenAsync(string kdnr, int mitgliedid, string pw, string DatenpoolName)
		{
			this.DatenpoolLoeschenAsync(kdnr, mitgliedid, pw, DatenpoolName, null);
		}

		/// <summary>
		/// Later calls reuse the delegates cached on the first call. userState is returned in the
		/// completed event's UserState.
		/// </summary>
		public void DatenpoolLoeschenAsync(string kdnr, int mitgliedid, string pw, string DatenpoolName, object userState)
		{
			if ((this.onBeginDatenpoolLoeschenDelegate == null))
			{
				this.onBeginDatenpoolLoeschenDelegate = new BeginOperationDelegate(this.OnBeginDatenpoolLoeschen);
			}
			if ((this.onEndDatenpoolLoeschenDelegate == null))
			{
				this.onEndDatenpoolLoeschenDelegate = new EndOperationDelegate(this.OnEndDatenpoolLoeschen);
			}
			if ((this.onDatenpoolLoeschenCompletedDelegate == null))
			{
				this.onDatenpoolLoeschenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDatenpoolLoeschenCompleted);
			}
			this.InvokeAsync(this.onBeginDatenpoolLoeschenDelegate, new object[] {
									kdnr,
									mitgliedid,
									pw,
									DatenpoolName}, this.onEndDatenpoolLoeschenDelegate, this.onDatenpoolLoeschenCompletedDelegate, userState);
		}
	}
}
