/*
 * Client-side proxy for a SOAP service contract, built on the WCF ClientBase<abo_funcsSoap> base
 * class and its Channel. Each operation has up to three forms. The synchronous form calls the
 * channel and blocks until the reply arrives. The Begin/End pair follows the IAsyncResult pattern.
 * The XAsync/XCompleted form uses the event pattern: arguments are boxed into an object array and
 * handed to ClientBase.InvokeAsync, which calls the private OnBeginX helper to start the call and
 * OnEndX to collect the result, then posts OnXCompleted to raise the public event. The helper
 * delegates are created lazily and kept in per-instance fields that each XAsync method shares with
 * its OnBeginX/OnEndX/OnXCompleted trio.
 */
namespace talrevik.central.net.selvolio.abo_funcs {
    public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<abo_funcsSoap>, abo_funcsSoap {
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseWebakteInfos(System.IAsyncResult result) {
            return base.Channel.EndLeseWebakteInfos(result);
        }
        /// <summary>
        /// Called by ClientBase.InvokeAsync with the array built in LeseWebakteInfosAsync, so the
        /// indices must match the order of that array: 0 is the int user id and 1 is the string.
        /// Unboxing with (int) needs an exact boxed int. It always gets one because the array is
        /// filled from an int parameter.
        /// </summary>
        private System.IAsyncResult OnBeginLeseWebakteInfos(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int nutzerkennung = ((int)(inValues[0]));
            string pw = ((string)(inValues[1]));
            return this.BeginLeseWebakteInfos(nutzerkennung, pw, callback, asyncState);
        }
        /// <summary>
        /// InvokeAsync calls this once the call finishes and stores the returned array as Results
        /// of the completion args. The single string result therefore ends up at index 0 for the
        /// event args built in OnLeseWebakteInfosCompleted.
        /// </summary>
        private object[] OnEndLeseWebakteInfos(System.IAsyncResult result) {
            string retVal = this.EndLeseWebakteInfos(result);
            return new object[] {
                    retVal};
        }
        /// <summary>
        /// Posted by ClientBase as a SendOrPostCallback, with state holding the
        /// InvokeAsyncCompletedEventArgs that carry Results, Error, Cancelled and the caller's
        /// userState. When no handler is attached, the result and any error are discarded without
        /// notice, so callers of the Async method must subscribe to LeseWebakteInfosCompleted
        /// before they call it.
        /// </summary>
        private void OnLeseWebakteInfosCompleted(object state) {
            if ((this.LeseWebakteInfosCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.LeseWebakteInfosCompleted(this, new LeseWebakteInfosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void LeseWebakteInfosAsync(int nutzerkennung, string pw) {
            // Convenience overload that passes null as userState. Handlers then cannot tell
            // concurrent calls apart by UserState.
            this.LeseWebakteInfosAsync(nutzerkennung, pw, null);
        }
        
        /// <remarks/>
        public void LeseWebakteInfosAsync(int nutzerkennung, string pw, object userState) {
            // The three delegates are created on first use and reused by every later call on this
            // client instance. Each wraps a private helper that InvokeAsync calls at a different
            // stage.
            if ((this.onBeginLeseWebakteInfosDelegate == null)) {
                this.onBeginLeseWebakteInfosDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginLeseWebakteInfos);
            }
            if ((this.onEndLeseWebakteInfosDelegate == null)) {
                this.onEndLeseWebakteInfosDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndLeseWebakteInfos);
            }
            if ((this.onLeseWebakteInfosCompletedDelegate == null)) {
                this.onLeseWebakteInfosCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseWebakteInfosCompleted);
            }
            // InvokeAsync runs the begin delegate with the boxed arguments, runs the end delegate
            // when the call completes, and then posts the completion delegate with the results or
            // the caught error. userState is passed through untouched to the event args.
            base.InvokeAsync(this.onBeginLeseWebakteInfosDelegate, new object[] {
                        nutzerkennung,
                        pw}, this.onEndLeseWebakteInfosDelegate, this.onLeseWebakteInfosCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string InterneEmailLogin(string webservicePwd, int anzahlAnmeldeVersuche, string kdnr, int nutzerkennung, string appName, string geraeteId, string geraeteName) {
            // Blocking call. Accessing base.Channel makes ClientBase create the channel if it does
            // not yet exist, and the seven arguments go to the service operation in this order.
            return base.Channel.InterneEmailLogin(webservicePwd, anzahlAnmeldeVersuche, kdnr, nutzerkennung, appName, geraeteId, geraeteName);
        }

		/// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginInterneEmailLogin(string webservicePwd, int anzahlAnmeldeVersuche, string kdnr, int nutzerkennung, string appName, string geraeteId, string geraeteName, System.AsyncCallback callback, object asyncState) {
            // Starts the login call without blocking. The callback fires when the reply or a fault
            // arrives, and the matching EndInterneEmailLogin must then be called to obtain the
            // string or the exception.
            return base.Channel.BeginInterneEmailLogin(webservicePwd, anzahlAnmeldeVersuche, kdnr, nutzerkennung, appName, geraeteId, geraeteName, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndInterneEmailLogin(System.IAsyncResult result) {
            // Must receive the IAsyncResult returned by BeginInterneEmailLogin on this client.
            // Passing one from a different operation does not match the channel's pending call.
            return base.Channel.EndInterneEmailLogin(result);
        }
        
        /// <summary>
        /// Unpacks the seven boxed values in the exact order InterneEmailLoginAsync packed them.
        /// Index 1 and index 3 are ints and the rest are strings. Reordering either side shifts
        /// types across indices, and casting a boxed int to string, or the reverse, throws
        /// InvalidCastException.
        /// </summary>
        private System.IAsyncResult OnBeginInterneEmailLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string webservicePwd = ((string)(inValues[0]));
            int anzahlAnmeldeVersuche = ((int)(inValues[1]));
            string kdnr = ((string)(inValues[2]));
            int nutzerkennung = ((int)(inValues[3]));
            string appName = ((string)(inValues[4]));
            string geraeteId = ((string)(inValues[5]));
            string geraeteName = ((string)(inValues[6]));
            return this.BeginInterneEmailLogin(webservicePwd, anzahlAnmeldeVersuche, kdnr, nutzerkennung, appName, geraeteId, geraeteName, callback, asyncState);
        }
        
        /// <summary>
        /// The array has a single element because the operation returns one string and has no ref
        /// or out parameters to carry back.
        /// </summary>
        private object[] OnEndInterneEmailLogin(System.IAsyncResult result) {
            string retVal = this.EndInterneEmailLogin(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs on the synchronization context captured when InterneEmailLoginAsync was called, if
        /// there was one, so UI handlers can touch controls directly. The event args wrap
        /// e.Results, and their result is read from it.
        /// </summary>
        private void OnInterneEmailLoginCompleted(object state) {
            if ((this.InterneEmailLoginCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.InterneEmailLoginCompleted(this, new InterneEmailLoginCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void InterneEmailLoginAsync(string webservicePwd, int anzahlAnmeldeVersuche, string kdnr, int nutzerkennung, string appName, string geraeteId, string geraeteName) {
            // Forwards with a null userState, so all overloads share the one path below.
            this.InterneEmailLoginAsync(webservicePwd, anzahlAnmeldeVersuche, kdnr, nutzerkennung, appName, geraeteId, geraeteName, null);
        }
        
        /// <remarks/>
        public void InterneEmailLoginAsync(string webservicePwd, int anzahlAnmeldeVersuche, string kdnr, int nutzerkennung, string appName, string geraeteId, string geraeteName, object userState) {
            // Same lazy setup as for the other operations. The three fields are specific to this
            // operation, so the delegates are never mixed up with another call's helpers.
            if ((this.onBeginInterneEmailLoginDelegate == null)) {
                this.onBeginInterneEmailLoginDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginInterneEmailLogin);
            }
            if ((this.onEndInterneEmailLoginDelegate == null)) {
                this.onEndInterneEmailLoginDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndInterneEmailLogin);
            }
            if ((this.onInterneEmailLoginCompletedDelegate == null)) {
                this.onInterneEmailLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnInterneEmailLoginCompleted);
            }
            // The array order here defines the indices OnBeginInterneEmailLogin reads. For
            // example, appName sits at index 4 and geraeteName at index 6.
            base.InvokeAsync(this.onBeginInterneEmailLoginDelegate, new object[] {
                        webservicePwd,
                        anzahlAnmeldeVersuche,
                        kdnr,
                        nutzerkennung,
                        appName,
                        geraeteId,
                        geraeteName}, this.onEndInterneEmailLoginDelegate, this.onInterneEmailLoginCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string KundenInfo(int nutzerkennung, string pw) {
            // Synchronous request with the user id and password string; the calling thread waits
            // for the service's string reply.
            return base.Channel.KundenInfo(nutzerkennung, pw);
        }
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginKundenInfo(int nutzerkennung, string pw, System.AsyncCallback callback, object asyncState) {
            // Begin half of the IAsyncResult pair for KundenInfo. asyncState comes back as
            // AsyncState on the returned IAsyncResult and in the callback.
            return base.Channel.BeginKundenInfo(nutzerkennung, pw, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndKundenInfo(System.IAsyncResult result) {
            // Returns the string from the completed KundenInfo call, or throws the fault the call
            // produced.
            return base.Channel.EndKundenInfo(result);
        }
        
        /// <summary>
        /// Reads index 0 as the int and index 1 as the string, matching the two-element array built
        /// in KundenInfoAsync.
        /// </summary>
        private System.IAsyncResult OnBeginKundenInfo(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int nutzerkennung = ((int)(inValues[0]));
            string pw = ((string)(inValues[1]));
            return this.BeginKundenInfo(nutzerkennung, pw, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the one string result so InvokeAsync can hand it to KundenInfoCompletedEventArgs
        /// as Results.
        /// </summary>
        private object[] OnEndKundenInfo(System.IAsyncResult result) {
            string retVal = this.EndKundenInfo(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// When Error is set, Results comes through as null from InvokeAsync, so reading the result
        /// in the handler without first checking Error fails.
        /// </summary>
        private void OnKundenInfoCompleted(object state) {
            if ((this.KundenInfoCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.KundenInfoCompleted(this, new KundenInfoCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void KundenInfoAsync(int nutzerkennung, string pw) {
            // Overload without user state; it delegates to the four-argument form with null.
            this.KundenInfoAsync(nutzerkennung, pw, null);
        }
        
        /// <remarks/>
        public void KundenInfoAsync(int nutzerkennung, string pw, object userState) {
            // Delegates are built once per client instance. Concurrent calls to KundenInfoAsync
            // share the same helper delegates and are told apart only by userState.
            if ((this.onBeginKundenInfoDelegate == null)) {
                this.onBeginKundenInfoDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginKundenInfo);
            }
            if ((this.onEndKundenInfoDelegate == null)) {
                this.onEndKundenInfoDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndKundenInfo);
            }
            if ((this.onKundenInfoCompletedDelegate == null)) {
                this.onKundenInfoCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnKundenInfoCompleted);
            }
            // Hands the two boxed arguments and the three helpers to ClientBase. The method
            // returns before any network reply is received.
            base.InvokeAsync(this.onBeginKundenInfoDelegate, new object[] {
                        nutzerkennung,
                        pw}, this.onEndKundenInfoDelegate, this.onKundenInfoCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string DASDAPPListe(string WebservicePassword, string nutzerkennung, string Typ) {
            // Unlike DASDAPP, this operation takes nutzerkennung as a string, so callers holding
            // an int must convert it first.
            return base.Channel.DASDAPPListe(WebservicePassword, nutzerkennung, Typ);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDASDAPPListe(string WebservicePassword, string nutzerkennung, string Typ, System.AsyncCallback callback, object asyncState) {
            // Starts DASDAPPListe without blocking; the three string arguments go to the channel
            // in declaration order.
            return base.Channel.BeginDASDAPPListe(WebservicePassword, nutzerkennung, Typ, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndDASDAPPListe(System.IAsyncResult result) {
            // Collects the string result of a DASDAPPListe call started with BeginDASDAPPListe.
            return base.Channel.EndDASDAPPListe(result);
        }
        
        /// <summary>
        /// All three indices are cast to string here, matching DASDAPPListeAsync. A boxed int
        /// placed at index 1 would throw InvalidCastException at this cast.
        /// </summary>
        private System.IAsyncResult OnBeginDASDAPPListe(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string WebservicePassword = ((string)(inValues[0]));
            string nutzerkennung = ((string)(inValues[1]));
            string Typ = ((string)(inValues[2]));
            return this.BeginDASDAPPListe(WebservicePassword, nutzerkennung, Typ, callback, asyncState);
        }
        
        /// <summary>
        /// One-element result array; the string lands at index 0 of Results.
        /// </summary>
        private object[] OnEndDASDAPPListe(System.IAsyncResult result) {
            string retVal = this.EndDASDAPPListe(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises DASDAPPListeCompleted only when a handler is attached; otherwise the completed
        /// call leaves no trace.
        /// </summary>
        private void OnDASDAPPListeCompleted(object state) {
            if ((this.DASDAPPListeCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DASDAPPListeCompleted(this, new DASDAPPListeCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void DASDAPPListeAsync(string WebservicePassword, string nutzerkennung, string Typ) {
            // Null userState overload.
            this.DASDAPPListeAsync(WebservicePassword, nutzerkennung, Typ, null);
        }
        
        /// <remarks/>
        public void DASDAPPListeAsync(string WebservicePassword, string nutzerkennung, string Typ, object userState) {
            // Lazy creation of the DASDAPPListe helper delegates, done only on the first
            // asynchronous call.
            if ((this.onBeginDASDAPPListeDelegate == null)) {
                this.onBeginDASDAPPListeDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginDASDAPPListe);
            }
            if ((this.onEndDASDAPPListeDelegate == null)) {
                this.onEndDASDAPPListeDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndDASDAPPListe);
            }
            if ((this.onDASDAPPListeCompletedDelegate == null)) {
                this.onDASDAPPListeCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDASDAPPListeCompleted);
            }
            // Order WebservicePassword, nutzerkennung, Typ; this sets indices 0, 1 and 2 for
            // OnBeginDASDAPPListe.
            base.InvokeAsync(this.onBeginDASDAPPListeDelegate, new object[] {
                        WebservicePassword,
                        nutzerkennung,
                        Typ}, this.onEndDASDAPPListeDelegate, this.onDASDAPPListeCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string DASDAPP(string WebservicePassword, int nutzerkennung, int Typ) {
            // Takes nutzerkennung and Typ as ints, whereas DASDAPPListe passes both as strings.
            // Keep the two apart when changing either signature.
            return base.Channel.DASDAPP(WebservicePassword, nutzerkennung, Typ);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDASDAPP(string WebservicePassword, int nutzerkennung, int Typ, System.AsyncCallback callback, object asyncState) {
            // Begin half for DASDAPP; the two ints are sent as value types, so they cannot be
            // null.
            return base.Channel.BeginDASDAPP(WebservicePassword, nutzerkennung, Typ, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndDASDAPP(System.IAsyncResult result) {
            // Ends a DASDAPP call and returns its string or throws its fault.
            return base.Channel.EndDASDAPP(result);
        }
        
        /// <summary>
        /// Index 0 is unboxed as string and indices 1 and 2 as int. This matches the parameter
        /// types of DASDAPPAsync, which boxes them.
        /// </summary>
        private System.IAsyncResult OnBeginDASDAPP(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string WebservicePassword = ((string)(inValues[0]));
            int nutzerkennung = ((int)(inValues[1]));
            int Typ = ((int)(inValues[2]));
            return this.BeginDASDAPP(WebservicePassword, nutzerkennung, Typ, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single string result into the array that becomes Results.
        /// </summary>
        private object[] OnEndDASDAPP(System.IAsyncResult result) {
            string retVal = this.EndDASDAPP(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// The state cast succeeds because ClientBase always posts an InvokeAsyncCompletedEventArgs
        /// to this callback.
        /// </summary>
        private void OnDASDAPPCompleted(object state) {
            if ((this.DASDAPPCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DASDAPPCompleted(this, new DASDAPPCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void DASDAPPAsync(string WebservicePassword, int nutzerkennung, int Typ) {
            // Null userState overload for DASDAPPAsync.
            this.DASDAPPAsync(WebservicePassword, nutzerkennung, Typ, null);
        }
        
        /// <remarks/>
        public void DASDAPPAsync(string WebservicePassword, int nutzerkennung, int Typ, object userState) {
            // Delegates for DASDAPP are created once and kept for the life of the client.
            if ((this.onBeginDASDAPPDelegate == null)) {
                this.onBeginDASDAPPDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginDASDAPP);
            }
            if ((this.onEndDASDAPPDelegate == null)) {
                this.onEndDASDAPPDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndDASDAPP);
            }
            if ((this.onDASDAPPCompletedDelegate == null)) {
                this.onDASDAPPCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDASDAPPCompleted);
            }
            // Packs the password string and the two ints. Both ints are boxed here and unboxed
            // again in OnBeginDASDAPP.
            base.InvokeAsync(this.onBeginDASDAPPDelegate, new object[] {
                        WebservicePassword,
                        nutzerkennung,
                        Typ}, this.onEndDASDAPPDelegate, this.onDASDAPPCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string DASDVIEWABO(string WebservicePassword, int nutzerkennung, int anzahlOffen) {
            // Synchronous call that passes the int anzahlOffen through as given; no range check
            // happens on this side.
            return base.Channel.DASDVIEWABO(WebservicePassword, nutzerkennung, anzahlOffen);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDASDVIEWABO(string WebservicePassword, int nutzerkennung, int anzahlOffen, System.AsyncCallback callback, object asyncState) {
            // Begin half for DASDVIEWABO with the same three arguments as the synchronous form.
            return base.Channel.BeginDASDVIEWABO(WebservicePassword, nutzerkennung, anzahlOffen, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndDASDVIEWABO(System.IAsyncResult result) {
            // Returns the string from a completed DASDVIEWABO call.
            return base.Channel.EndDASDVIEWABO(result);
        }
        
        /// <summary>
        /// Index 2 holds anzahlOffen as a boxed int, in the position DASDVIEWABOAsync placed it.
        /// </summary>
        private System.IAsyncResult OnBeginDASDVIEWABO(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string WebservicePassword = ((string)(inValues[0]));
            int nutzerkennung = ((int)(inValues[1]));
            int anzahlOffen = ((int)(inValues[2]));
            return this.BeginDASDVIEWABO(WebservicePassword, nutzerkennung, anzahlOffen, callback, asyncState);
        }
        
        /// <summary>
        /// Single string result placed at index 0 for DASDVIEWABOCompletedEventArgs.
        /// </summary>
        private object[] OnEndDASDVIEWABO(System.IAsyncResult result) {
            string retVal = this.EndDASDVIEWABO(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Forwards Error and Cancelled unchanged, so a handler sees the same failure the End
        /// method would have thrown.
        /// </summary>
        private void OnDASDVIEWABOCompleted(object state) {
            if ((this.DASDVIEWABOCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DASDVIEWABOCompleted(this, new DASDVIEWABOCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void DASDVIEWABOAsync(string WebservicePassword, int nutzerkennung, int anzahlOffen) {
            // Null userState overload for DASDVIEWABOAsync.
            this.DASDVIEWABOAsync(WebservicePassword, nutzerkennung, anzahlOffen, null);
        }
        
        /// <remarks/>
        public void DASDVIEWABOAsync(string WebservicePassword, int nutzerkennung, int anzahlOffen, object userState) {
            // First call creates the three DASDVIEWABO delegates; later calls reuse them.
            if ((this.onBeginDASDVIEWABODelegate == null)) {
                this.onBeginDASDVIEWABODelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginDASDVIEWABO);
            }
            if ((this.onEndDASDVIEWABODelegate == null)) {
                this.onEndDASDVIEWABODelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndDASDVIEWABO);
            }
            if ((this.onDASDVIEWABOCompletedDelegate == null)) {
                this.onDASDVIEWABOCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDASDVIEWABOCompleted);
            }
            // Starts the asynchronous DASDVIEWABO call through ClientBase with the three boxed
            // arguments.
            base.InvokeAsync(this.onBeginDASDVIEWABODelegate, new object[] {
                        WebservicePassword,
                        nutzerkennung,
                        anzahlOffen}, this.onEndDASDVIEWABODelegate, this.onDASDVIEWABOCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string SetzeWeitereAboEinstellung(int Nutzerkennung, string sPW, string Produkt, string EinstellungName, string EinstellungWert) {
            // Sends one name/value setting for a product as five arguments, with the int first,
            // and returns the service's string reply.
            return base.Channel.SetzeWeitereAboEinstellung(Nutzerkennung, sPW, Produkt, EinstellungName, EinstellungWert);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSetzeWeitereAboEinstellung(int Nutzerkennung, string sPW, string Produkt, string EinstellungName, string EinstellungWert, System.AsyncCallback callback, object asyncState) {
            // Begin half for SetzeWeitereAboEinstellung; the order of the five arguments matches
            // the synchronous form.
            return base.Channel.BeginSetzeWeitereAboEinstellung(Nutzerkennung, sPW, Produkt, EinstellungName, EinstellungWert, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSetzeWeitereAboEinstellung(System.IAsyncResult result) {
            // Collects the string reply of the setting update started by
            // BeginSetzeWeitereAboEinstellung.
            return base.Channel.EndSetzeWeitereAboEinstellung(result);
        }
        
        /// <summary>
        /// Five indices: 0 is the int, and 1 to 4 are strings in the order sPW, Produkt,
        /// EinstellungName, EinstellungWert. Swapping two of the strings would not fail at the cast
        /// but would send values under the wrong names.
        /// </summary>
        private System.IAsyncResult OnBeginSetzeWeitereAboEinstellung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string Produkt = ((string)(inValues[2]));
            string EinstellungName = ((string)(inValues[3]));
            string EinstellungWert = ((string)(inValues[4]));
            return this.BeginSetzeWeitereAboEinstellung(Nutzerkennung, sPW, Produkt, EinstellungName, EinstellungWert, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the one string reply into the Results array.
        /// </summary>
        private object[] OnEndSetzeWeitereAboEinstellung(System.IAsyncResult result) {
            string retVal = this.EndSetzeWeitereAboEinstellung(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Builds SetzeWeitereAboEinstellungCompletedEventArgs from the posted state when a handler
        /// exists.
        /// </summary>
        private void OnSetzeWeitereAboEinstellungCompleted(object state) {
            if ((this.SetzeWeitereAboEinstellungCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SetzeWeitereAboEinstellungCompleted(this, new SetzeWeitereAboEinstellungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void SetzeWeitereAboEinstellungAsync(int Nutzerkennung, string sPW, string Produkt, string EinstellungName, string EinstellungWert) {
            // Null userState overload.
            this.SetzeWeitereAboEinstellungAsync(Nutzerkennung, sPW, Produkt, EinstellungName, EinstellungWert, null);
        }
        
        /// <remarks/>
        public void SetzeWeitereAboEinstellungAsync(int Nutzerkennung, string sPW, string Produkt, string EinstellungName, string EinstellungWert, object userState) {
            // Lazy delegate setup, shared by every later SetzeWeitereAboEinstellungAsync call on
            // this instance.
            if ((this.onBeginSetzeWeitereAboEinstellungDelegate == null)) {
                this.onBeginSetzeWeitereAboEinstellungDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginSetzeWeitereAboEinstellung);
            }
            if ((this.onEndSetzeWeitereAboEinstellungDelegate == null)) {
                this.onEndSetzeWeitereAboEinstellungDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndSetzeWeitereAboEinstellung);
            }
            if ((this.onSetzeWeitereAboEinstellungCompletedDelegate == null)) {
                this.onSetzeWeitereAboEinstellungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSetzeWeitereAboEinstellungCompleted);
            }
            // The array order here is the contract with OnBeginSetzeWeitereAboEinstellung. Keep
            // the two in step when the operation's parameters change.
            base.InvokeAsync(this.onBeginSetzeWeitereAboEinstellungDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        Produkt,
                        EinstellungName,
                        EinstellungWert}, this.onEndSetzeWeitereAboEinstellungDelegate, this.onSetzeWeitereAboEinstellungCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public bool RmLizenzByRef(int rmoBenutzerNummer, string rmoPasswort, ref SelvoLioLizenz selvoLioLizenz) {
            // selvoLioLizenz is passed by ref, so after the call the caller's variable holds
            // whatever object the channel returns for it. The bool is the operation's return
            // value.
            return base.Channel.RmLizenzByRef(rmoBenutzerNummer, rmoPasswort, ref selvoLioLizenz);
        }

		/// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRmLizenzByRef(int rmoBenutzerNummer, string rmoPasswort, ref SelvoLioLizenz selvoLioLizenz, System.AsyncCallback callback, object asyncState) {
            // The ref argument is sent with the request here. Its updated value is only obtained
            // later through EndRmLizenzByRef.
            return base.Channel.BeginRmLizenzByRef(rmoBenutzerNummer, rmoPasswort, ref selvoLioLizenz, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRmLizenzByRef(ref SelvoLioLizenz selvoLioLizenz, System.IAsyncResult result) {
            // Receives the updated ref value through its own ref parameter alongside the bool. The
            // ref argument comes before the IAsyncResult, following the contract's parameter
            // order.
            return base.Channel.EndRmLizenzByRef(ref selvoLioLizenz, result);
        }
        
        /// <summary>
        /// Index 2 carries the SelvoLioLizenz object from RmLizenzByRefAsync; a null there casts
        /// without error. The local copy is passed by ref, but whatever Begin writes into it is not
        /// kept.
        /// </summary>
        private System.IAsyncResult OnBeginRmLizenzByRef(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int rmoBenutzerNummer = ((int)(inValues[0]));
            string rmoPasswort = ((string)(inValues[1]));
            SelvoLioLizenz selvoLioLizenz = ((SelvoLioLizenz)(inValues[2]));
            return this.BeginRmLizenzByRef(rmoBenutzerNummer, rmoPasswort, ref selvoLioLizenz, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the ref variable at GetDefaultValueForInitialization, which yields
        /// default(SelvoLioLizenz), and lets EndRmLizenzByRef fill it. The array order is ref value
        /// first and then the bool, so Results[0] is the licence object and Results[1] the return
        /// value.
        /// </summary>
        private object[] OnEndRmLizenzByRef(System.IAsyncResult result) {
            SelvoLioLizenz selvoLioLizenz = this.GetDefaultValueForInitialization<SelvoLioLizenz>();
            bool retVal = this.EndRmLizenzByRef(ref selvoLioLizenz, result);
            return new object[] {
                    selvoLioLizenz,
                    retVal};
        }
        
        /// <summary>
        /// Passes the two-element Results array on, unlike the single-result operations, so the
        /// event args see both the updated object and the bool.
        /// </summary>
        private void OnRmLizenzByRefCompleted(object state) {
            if ((this.RmLizenzByRefCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RmLizenzByRefCompleted(this, new RmLizenzByRefCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void RmLizenzByRefAsync(int rmoBenutzerNummer, string rmoPasswort, SelvoLioLizenz selvoLioLizenz) {
            // Null userState overload; the object is passed by value here, so the caller's
            // variable is not updated and the new value is available only from the event.
            this.RmLizenzByRefAsync(rmoBenutzerNummer, rmoPasswort, selvoLioLizenz, null);
        }
        
        /// <remarks/>
        public void RmLizenzByRefAsync(int rmoBenutzerNummer, string rmoPasswort, SelvoLioLizenz selvoLioLizenz, object userState) {
            // Lazy creation of the RmLizenzByRef helper delegates, once per client instance.
            if ((this.onBeginRmLizenzByRefDelegate == null)) {
                this.onBeginRmLizenzByRefDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginRmLizenzByRef);
            }
            if ((this.onEndRmLizenzByRefDelegate == null)) {
                this.onEndRmLizenzByRefDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndRmLizenzByRef);
            }
            if ((this.onRmLizenzByRefCompletedDelegate == null)) {
                this.onRmLizenzByRefCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRmLizenzByRefCompleted);
            }
            // The SelvoLioLizenz reference is stored in the array as is; OnBeginRmLizenzByRef
            // takes it back out at index 2.
            base.InvokeAsync(this.onBeginRmLizenzByRefDelegate, new object[] {
                        rmoBenutzerNummer,
                        rmoPasswort,
                        selvoLioLizenz}, this.onEndRmLizenzByRefDelegate, this.onRmLizenzByRefCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public SelvoLioLizenz RmLizenz(int rmoBenutzerNummer, string rmoPasswort) {
            // Returns the licence object directly instead of through a ref parameter, as
            // RmLizenzByRef does.
            return base.Channel.RmLizenz(rmoBenutzerNummer, rmoPasswort);
        }

		/// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRmLizenz(int rmoBenutzerNummer, string rmoPasswort, System.AsyncCallback callback, object asyncState) {
            // Begin half for RmLizenz; only the int and the password string are sent.
            return base.Channel.BeginRmLizenz(rmoBenutzerNummer, rmoPasswort, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public SelvoLioLizenz EndRmLizenz(System.IAsyncResult result) {
            // Returns the SelvoLioLizenz produced by the completed call.
            return base.Channel.EndRmLizenz(result);
        }
        
        /// <summary>
        /// Reads the int and the string at indices 0 and 1, as RmLizenzAsync packs them.
        /// </summary>
        private System.IAsyncResult OnBeginRmLizenz(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int rmoBenutzerNummer = ((int)(inValues[0]));
            string rmoPasswort = ((string)(inValues[1]));
            return this.BeginRmLizenz(rmoBenutzerNummer, rmoPasswort, callback, asyncState);
        }
        
        /// <summary>
        /// The licence object is the only element, so Results[0] holds it.
        /// </summary>
        private object[] OnEndRmLizenz(System.IAsyncResult result) {
            SelvoLioLizenz retVal = this.EndRmLizenz(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Builds RmLizenzCompletedEventArgs from the posted state only when a handler is attached.
        /// </summary>
        private void OnRmLizenzCompleted(object state) {
            if ((this.RmLizenzCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RmLizenzCompleted(this, new RmLizenzCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void RmLizenzAsync(int rmoBenutzerNummer, string rmoPasswort) {
            // Null userState overload for RmLizenzAsync.
            this.RmLizenzAsync(rmoBenutzerNummer, rmoPasswort, null);
        }
        
        /// <remarks/>
        public void RmLizenzAsync(int rmoBenutzerNummer, string rmoPasswort, object userState) {
            // RmLizenz delegates are built on first use and then reused.
            if ((this.onBeginRmLizenzDelegate == null)) {
                this.onBeginRmLizenzDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginRmLizenz);
            }
            if ((this.onEndRmLizenzDelegate == null)) {
                this.onEndRmLizenzDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndRmLizenz);
            }
            if ((this.onRmLizenzCompletedDelegate == null)) {
                this.onRmLizenzCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRmLizenzCompleted);
            }
            // Starts RmLizenz through ClientBase with the two boxed arguments.
            base.InvokeAsync(this.onBeginRmLizenzDelegate, new object[] {
                        rmoBenutzerNummer,
                        rmoPasswort}, this.onEndRmLizenzDelegate, this.onRmLizenzCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string RmLizenzAsJson(int rmoBenutzerNummer, string rmoPasswort) {
            // Same inputs as RmLizenz, but the service returns a string instead of a
            // SelvoLioLizenz object.
            return base.Channel.RmLizenzAsJson(rmoBenutzerNummer, rmoPasswort);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRmLizenzAsJson(int rmoBenutzerNummer, string rmoPasswort, System.AsyncCallback callback, object asyncState) {
            // Begin half for RmLizenzAsJson.
            return base.Channel.BeginRmLizenzAsJson(rmoBenutzerNummer, rmoPasswort, callback, asyncState);
        }
        
        /// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndRmLizenzAsJson(System.IAsyncResult result) {
            // Returns the string result of the RmLizenzAsJson call.
            return base.Channel.EndRmLizenzAsJson(result);
        }
        
        /// <summary>
        /// Index order matches RmLizenzAsJsonAsync: the int at 0 and the string at 1.
        /// </summary>
        private System.IAsyncResult OnBeginRmLizenzAsJson(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int rmoBenutzerNummer = ((int)(inValues[0]));
            string rmoPasswort = ((string)(inValues[1]));
            return this.BeginRmLizenzAsJson(rmoBenutzerNummer, rmoPasswort, callback, asyncState);
        }
        
        /// <summary>
        /// Single string placed in the Results array.
        /// </summary>
        private object[] OnEndRmLizenzAsJson(System.IAsyncResult result) {
            string retVal = this.EndRmLizenzAsJson(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises RmLizenzAsJsonCompleted with the forwarded results, error and user state.
        /// </summary>
        private void OnRmLizenzAsJsonCompleted(object state) {
            if ((this.RmLizenzAsJsonCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RmLizenzAsJsonCompleted(this, new RmLizenzAsJsonCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void RmLizenzAsJsonAsync(int rmoBenutzerNummer, string rmoPasswort) {
            // Null userState overload.
            this.RmLizenzAsJsonAsync(rmoBenutzerNummer, rmoPasswort, null);
        }
        
        /// <remarks/>
        public void RmLizenzAsJsonAsync(int rmoBenutzerNummer, string rmoPasswort, object userState) {
            // Lazy setup of the three RmLizenzAsJson delegates.
            if ((this.onBeginRmLizenzAsJsonDelegate == null)) {
                this.onBeginRmLizenzAsJsonDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginRmLizenzAsJson);
            }
            if ((this.onEndRmLizenzAsJsonDelegate == null)) {
                this.onEndRmLizenzAsJsonDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndRmLizenzAsJson);
            }
            if ((this.onRmLizenzAsJsonCompletedDelegate == null)) {
                this.onRmLizenzAsJsonCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRmLizenzAsJsonCompleted);
            }
            // Starts the asynchronous call; completion arrives through RmLizenzAsJsonCompleted.
            base.InvokeAsync(this.onBeginRmLizenzAsJsonDelegate, new object[] {
                        rmoBenutzerNummer,
                        rmoPasswort}, this.onEndRmLizenzAsJsonDelegate, this.onRmLizenzAsJsonCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public bool SelvoLioLizenzierung(ref SelvoLioLizenzierungObj selvoLioLizenzierungObj) {
            // The only argument is passed by ref, so on return the caller's
            // SelvoLioLizenzierungObj holds the object from the reply, and the bool is the
            // operation's result.
            return base.Channel.SelvoLioLizenzierung(ref selvoLioLizenzierungObj);
        }

		/// <remarks/>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSelvoLioLizenzierung(ref SelvoLioLizenzierungObj selvoLioLizenzierungObj, System.AsyncCallback callback, object asyncState) {
            // Sends the ref object with the request. The updated value cannot be read from this
            // call, because Begin returns before the reply is received.
            return base.Channel.BeginSelvoLioLizenzierung(ref selvoLioLizenzierungObj, callback, asyncState);
        }
    }
}
