/*
 * Exposes each abo_funcsSoap service operation in three styles that all end up on base.Channel: a
 * blocking call, a Begin/End pair, and an event-based Async method with a matching Completed
 * event. For the event-based style, the public Async method packs its arguments into an object
 * array and hands three delegates to ClientBase.InvokeAsync. The OnBegin delegate unpacks that
 * array by index and calls the Begin method. The OnEnd delegate calls the End method and wraps the
 * single return value in a one-element array. The Completed callback turns the resulting
 * InvokeAsyncCompletedEventArgs into the operation's own event args and raises the event. The
 * delegate fields are per-instance state, built on first use and shared by every later async call
 * of the same operation.
 */
namespace talrevik.central.net.selvolio.abo_funcs {
    public partial class abo_funcsSoapClient : global::System.ServiceModel.ClientBase<abo_funcsSoap>, abo_funcsSoap {
        
        /// <summary>
        /// Runs as the SendOrPostCallback that InvokeAsync posts when an IstProduktAbonniert call
        /// finishes. ClientBase posts it through the synchronization context captured when the call
        /// started, so handlers run there (for example a UI thread). state carries the results
        /// array from the end delegate, any exception, the cancel flag and the caller's userState.
        /// </summary>
        private void OnIstProduktAbonniertCompleted(object state) {
            // With no subscriber the reply and any error are simply dropped, because nothing else
            // in this class reads them.
            if ((this.IstProduktAbonniertCompleted != null)) {
                // The cast holds for the state object that ClientBase.InvokeAsync supplies;
                // handing this method any other object would throw InvalidCastException.
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                // Error, Cancelled and UserState are copied through unchanged, so a handler can
                // check for a failed call before reading the result and can match the reply to the
                // call that started it.
                this.IstProduktAbonniertCompleted(this, new IstProduktAbonniertCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState, so handlers see null in UserState and cannot use it to tell
        /// overlapping calls apart.
        /// </summary>
        public void IstProduktAbonniertAsync(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            this.IstProduktAbonniertAsync(sProduktKuerzel, Nutzerkennung, sPW, null);
        }
        
        /// <summary>
        /// Returns without waiting for the reply; the answer arrives only through
        /// IstProduktAbonniertCompleted. Each caller may pass its own userState to correlate
        /// replies.
        /// </summary>
        public void IstProduktAbonniertAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, object userState) {
            // The three delegate fields are built on the first async call and reused afterwards,
            // so repeated calls do not allocate new delegates.
            if ((this.onBeginIstProduktAbonniertDelegate == null)) {
                this.onBeginIstProduktAbonniertDelegate = new BeginOperationDelegate(this.OnBeginIstProduktAbonniert);
            }
            if ((this.onEndIstProduktAbonniertDelegate == null)) {
                this.onEndIstProduktAbonniertDelegate = new EndOperationDelegate(this.OnEndIstProduktAbonniert);
            }
            if ((this.onIstProduktAbonniertCompletedDelegate == null)) {
                this.onIstProduktAbonniertCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnIstProduktAbonniertCompleted);
            }
            // The array order sProduktKuerzel, Nutzerkennung, sPW is exactly what
            // OnBeginIstProduktAbonniert receives as inValues. Nutzerkennung is boxed as an int at
            // this point.
            base.InvokeAsync(this.onBeginIstProduktAbonniertDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW}, this.onEndIstProduktAbonniertDelegate, this.onIstProduktAbonniertCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocks the calling thread until the service replies and returns the string unchanged.
        /// Faults and communication errors raised by the channel propagate to the caller as
        /// exceptions.
        /// </summary>
        public string SetzeKommRecht(int Nutzerkennung, string sPW, bool bRechtEntfernen) {
            return base.Channel.SetzeKommRecht(Nutzerkennung, sPW, bRechtEntfernen);
        }
        
        /// <summary>
        /// The Advanced browsable state only hides this pair from default IntelliSense listings;
        /// the methods stay callable. Every BeginSetzeKommRecht must be matched by
        /// EndSetzeKommRecht on the returned IAsyncResult to get the reply or its exception.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginSetzeKommRecht(int Nutzerkennung, string sPW, bool bRechtEntfernen, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSetzeKommRecht(Nutzerkennung, sPW, bRechtEntfernen, callback, asyncState);
        }
        
        /// <summary>
        /// Under the Begin/End pattern, calling this before the operation completes blocks until
        /// the reply arrives. In this style, a service fault surfaces here rather than in Begin.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSetzeKommRecht(global::System.IAsyncResult result) {
            return base.Channel.EndSetzeKommRecht(result);
        }
        
        /// <summary>
        /// Indexes 0 to 2 mirror the array built in SetzeKommRechtAsync. For example,
        /// SetzeKommRechtAsync(42, "abc", true) packs {42, "abc", true}, so inValues[0] unboxes to
        /// 42, [1] to "abc" and [2] to true. A slot of the wrong type would throw
        /// InvalidCastException, and a null slot unboxed into int or bool would throw
        /// NullReferenceException.
        /// </summary>
        private global::System.IAsyncResult OnBeginSetzeKommRecht(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            bool bRechtEntfernen = ((bool)(inValues[2]));
            return this.BeginSetzeKommRecht(Nutzerkennung, sPW, bRechtEntfernen, callback, asyncState);
        }
        
        /// <summary>
        /// Called by ClientBase once the channel signals completion. If EndSetzeKommRecht throws,
        /// ClientBase reports the exception through the Error property of the completed event args
        /// instead of letting it escape on the callback thread.
        /// </summary>
        private object[] OnEndSetzeKommRecht(global::System.IAsyncResult result) {
            string retVal = this.EndSetzeKommRecht(result);
            // The single string is wrapped in a one-element array because InvokeAsync works with
            // object[] results. This array becomes e.Results in OnSetzeKommRechtCompleted.
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SetzeKommRechtCompleted with the results packed by OnEndSetzeKommRecht; it does
        /// nothing when no handler is attached.
        /// </summary>
        private void OnSetzeKommRechtCompleted(object state) {
            if ((this.SetzeKommRechtCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SetzeKommRechtCompleted(this, new SetzeKommRechtCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState, so the event args carry null in UserState.
        /// </summary>
        public void SetzeKommRechtAsync(int Nutzerkennung, string sPW, bool bRechtEntfernen) {
            this.SetzeKommRechtAsync(Nutzerkennung, sPW, bRechtEntfernen, null);
        }
        
        /// <summary>
        /// Queues the call through InvokeAsync and returns at once; the reply, or the exception
        /// that replaced it, comes back only through SetzeKommRechtCompleted.
        /// </summary>
        public void SetzeKommRechtAsync(int Nutzerkennung, string sPW, bool bRechtEntfernen, object userState) {
            if ((this.onBeginSetzeKommRechtDelegate == null)) {
                this.onBeginSetzeKommRechtDelegate = new BeginOperationDelegate(this.OnBeginSetzeKommRecht);
            }
            if ((this.onEndSetzeKommRechtDelegate == null)) {
                this.onEndSetzeKommRechtDelegate = new EndOperationDelegate(this.OnEndSetzeKommRecht);
            }
            if ((this.onSetzeKommRechtCompletedDelegate == null)) {
                this.onSetzeKommRechtCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnSetzeKommRechtCompleted);
            }
            // Nutzerkennung, sPW and bRechtEntfernen must stay at indexes 0, 1 and 2 to match
            // OnBeginSetzeKommRecht. The three types differ, so a reordering here fails with
            // InvalidCastException instead of sending swapped values.
            base.InvokeAsync(this.onBeginSetzeKommRechtDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        bRechtEntfernen}, this.onEndSetzeKommRechtDelegate, this.onSetzeKommRechtCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends one string and blocks until the string reply comes back; nothing here inspects or
        /// changes either value.
        /// </summary>
        public string checkDG2WSAVersionInfos(string client) {
            return base.Channel.checkDG2WSAVersionInfos(client);
        }
        
        /// <summary>
        /// Starts the same operation without blocking; the callback fires when the reply is ready,
        /// and asyncState is returned in the IAsyncResult.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BegincheckDG2WSAVersionInfos(string client, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegincheckDG2WSAVersionInfos(client, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the call started by BegincheckDG2WSAVersionInfos and must receive that call's
        /// IAsyncResult; passing a result from a different operation is not accepted by the
        /// channel.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndcheckDG2WSAVersionInfos(global::System.IAsyncResult result) {
            return base.Channel.EndcheckDG2WSAVersionInfos(result);
        }
        
        /// <summary>
        /// There is only one slot; a null client passes through, because casting null to string
        /// succeeds.
        /// </summary>
        private global::System.IAsyncResult OnBegincheckDG2WSAVersionInfos(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            string client = ((string)(inValues[0]));
            return this.BegincheckDG2WSAVersionInfos(client, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the reply so that OncheckDG2WSAVersionInfosCompleted can hand it to the event args
        /// as e.Results.
        /// </summary>
        private object[] OnEndcheckDG2WSAVersionInfos(global::System.IAsyncResult result) {
            string retVal = this.EndcheckDG2WSAVersionInfos(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Turns the completion state into checkDG2WSAVersionInfosCompletedEventArgs and raises the
        /// event, if anyone listens.
        /// </summary>
        private void OncheckDG2WSAVersionInfosCompleted(object state) {
            if ((this.checkDG2WSAVersionInfosCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.checkDG2WSAVersionInfosCompleted(this, new checkDG2WSAVersionInfosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Shorthand for the overload below with a null userState.
        /// </summary>
        public void checkDG2WSAVersionInfosAsync(string client) {
            this.checkDG2WSAVersionInfosAsync(client, null);
        }
        
        /// <summary>
        /// Builds the three delegates on first use and hands them to InvokeAsync; later calls on
        /// the same client reuse them.
        /// </summary>
        public void checkDG2WSAVersionInfosAsync(string client, object userState) {
            if ((this.onBegincheckDG2WSAVersionInfosDelegate == null)) {
                this.onBegincheckDG2WSAVersionInfosDelegate = new BeginOperationDelegate(this.OnBegincheckDG2WSAVersionInfos);
            }
            if ((this.onEndcheckDG2WSAVersionInfosDelegate == null)) {
                this.onEndcheckDG2WSAVersionInfosDelegate = new EndOperationDelegate(this.OnEndcheckDG2WSAVersionInfos);
            }
            if ((this.oncheckDG2WSAVersionInfosCompletedDelegate == null)) {
                this.oncheckDG2WSAVersionInfosCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OncheckDG2WSAVersionInfosCompleted);
            }
            // A one-element array holding client, read back as inValues[0] by
            // OnBegincheckDG2WSAVersionInfos.
            base.InvokeAsync(this.onBegincheckDG2WSAVersionInfosDelegate, new object[] {
                        client}, this.onEndcheckDG2WSAVersionInfosDelegate, this.oncheckDG2WSAVersionInfosCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards aktion, NeuerWert, sBenutzername and sKdnr to the service in that order and
        /// blocks for the string reply.
        /// </summary>
        public string DeSyncA(int aktion, string NeuerWert, string sBenutzername, string sKdnr) {
            return base.Channel.DeSyncA(aktion, NeuerWert, sBenutzername, sKdnr);
        }
        
        /// <summary>
        /// The Begin half of DeSyncA; the IAsyncResult it returns is the only handle EndDeSyncA
        /// accepts.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginDeSyncA(int aktion, string NeuerWert, string sBenutzername, string sKdnr, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeSyncA(aktion, NeuerWert, sBenutzername, sKdnr, callback, asyncState);
        }
        
        /// <summary>
        /// Blocks until the DeSyncA reply is available, then returns it or throws the fault the
        /// service reported.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndDeSyncA(global::System.IAsyncResult result) {
            return base.Channel.EndDeSyncA(result);
        }
        
        /// <summary>
        /// Reads an int at index 0 and strings at 1 to 3. Swapping any two of the string slots in
        /// DeSyncAAsync would still compile and run, but would send NeuerWert, sBenutzername and
        /// sKdnr to the wrong service parameters, since a string cast cannot detect the mix-up.
        /// </summary>
        private global::System.IAsyncResult OnBeginDeSyncA(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            int aktion = ((int)(inValues[0]));
            string NeuerWert = ((string)(inValues[1]));
            string sBenutzername = ((string)(inValues[2]));
            string sKdnr = ((string)(inValues[3]));
            return this.BeginDeSyncA(aktion, NeuerWert, sBenutzername, sKdnr, callback, asyncState);
        }
        
        /// <summary>
        /// The reply travels as the only element of the results array to OnDeSyncACompleted.
        /// </summary>
        private object[] OnEndDeSyncA(global::System.IAsyncResult result) {
            string retVal = this.EndDeSyncA(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises DeSyncACompleted with the reply, error, cancel flag and userState; without a
        /// subscriber the outcome is discarded.
        /// </summary>
        private void OnDeSyncACompleted(object state) {
            if ((this.DeSyncACompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DeSyncACompleted(this, new DeSyncACompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState through to the full overload.
        /// </summary>
        public void DeSyncAAsync(int aktion, string NeuerWert, string sBenutzername, string sKdnr) {
            this.DeSyncAAsync(aktion, NeuerWert, sBenutzername, sKdnr, null);
        }
        
        /// <summary>
        /// Uses its own delegate fields, separate from those of DeSync, so the two operations never
        /// share begin or end logic even though their parameters look alike.
        /// </summary>
        public void DeSyncAAsync(int aktion, string NeuerWert, string sBenutzername, string sKdnr, object userState) {
            if ((this.onBeginDeSyncADelegate == null)) {
                this.onBeginDeSyncADelegate = new BeginOperationDelegate(this.OnBeginDeSyncA);
            }
            if ((this.onEndDeSyncADelegate == null)) {
                this.onEndDeSyncADelegate = new EndOperationDelegate(this.OnEndDeSyncA);
            }
            if ((this.onDeSyncACompletedDelegate == null)) {
                this.onDeSyncACompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnDeSyncACompleted);
            }
            // The order aktion, NeuerWert, sBenutzername, sKdnr here defines indexes 0 to 3 in
            // OnBeginDeSyncA.
            base.InvokeAsync(this.onBeginDeSyncADelegate, new object[] {
                        aktion,
                        NeuerWert,
                        sBenutzername,
                        sKdnr}, this.onEndDeSyncADelegate, this.onDeSyncACompletedDelegate, userState);
        }
        
        /// <summary>
        /// Differs from DeSyncA in identifying the user by int Nutzerkennung and sPW rather than by
        /// two strings; the reply is again a string.
        /// </summary>
        public string DeSync(int aktion, string NeuerWert, int Nutzerkennung, string sPW) {
            return base.Channel.DeSync(aktion, NeuerWert, Nutzerkennung, sPW);
        }
        
        /// <summary>
        /// Begin half of DeSync; the callback and asyncState go straight to the channel.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginDeSync(int aktion, string NeuerWert, int Nutzerkennung, string sPW, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeSync(aktion, NeuerWert, Nutzerkennung, sPW, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes DeSync and returns its string reply, or rethrows the fault from the service.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndDeSync(global::System.IAsyncResult result) {
            return base.Channel.EndDeSync(result);
        }
        
        /// <summary>
        /// Indexes 0 to 3 hold int, string, int, string. aktion and Nutzerkennung are both int, so
        /// swapping them in DeSyncAsync would pass silently, and so would swapping NeuerWert and
        /// sPW.
        /// </summary>
        private global::System.IAsyncResult OnBeginDeSync(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            int aktion = ((int)(inValues[0]));
            string NeuerWert = ((string)(inValues[1]));
            int Nutzerkennung = ((int)(inValues[2]));
            string sPW = ((string)(inValues[3]));
            return this.BeginDeSync(aktion, NeuerWert, Nutzerkennung, sPW, callback, asyncState);
        }
        
        /// <summary>
        /// Packs the single reply for ClientBase, which forwards it as e.Results.
        /// </summary>
        private object[] OnEndDeSync(global::System.IAsyncResult result) {
            string retVal = this.EndDeSync(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises DeSyncCompleted if a handler is attached.
        /// </summary>
        private void OnDeSyncCompleted(object state) {
            if ((this.DeSyncCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DeSyncCompleted(this, new DeSyncCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void DeSyncAsync(int aktion, string NeuerWert, int Nutzerkennung, string sPW) {
            this.DeSyncAsync(aktion, NeuerWert, Nutzerkennung, sPW, null);
        }
        
        /// <summary>
        /// Creates or reuses the DeSync delegates, then starts the call through InvokeAsync without
        /// blocking.
        /// </summary>
        public void DeSyncAsync(int aktion, string NeuerWert, int Nutzerkennung, string sPW, object userState) {
            if ((this.onBeginDeSyncDelegate == null)) {
                this.onBeginDeSyncDelegate = new BeginOperationDelegate(this.OnBeginDeSync);
            }
            if ((this.onEndDeSyncDelegate == null)) {
                this.onEndDeSyncDelegate = new EndOperationDelegate(this.OnEndDeSync);
            }
            if ((this.onDeSyncCompletedDelegate == null)) {
                this.onDeSyncCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnDeSyncCompleted);
            }
            // The array order must stay aktion, NeuerWert, Nutzerkennung, sPW to match the casts
            // in OnBeginDeSync.
            base.InvokeAsync(this.onBeginDeSyncDelegate, new object[] {
                        aktion,
                        NeuerWert,
                        Nutzerkennung,
                        sPW}, this.onEndDeSyncDelegate, this.onDeSyncCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Unlike most operations here, this one returns a bool. The five strings are passed
        /// through untouched.
        /// </summary>
        public bool setDG2WSAVersionInfos(string client, string version, string hinweis, string info, string pwd) {
            return base.Channel.setDG2WSAVersionInfos(client, version, hinweis, info, pwd);
        }
        
        /// <summary>
        /// Begin half of setDG2WSAVersionInfos; the five strings go to the channel in the same
        /// order as in the blocking call.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginsetDG2WSAVersionInfos(string client, string version, string hinweis, string info, string pwd, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetDG2WSAVersionInfos(client, version, hinweis, info, pwd, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the bool result once the operation completes, or throws the fault reported by
        /// the service.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndsetDG2WSAVersionInfos(global::System.IAsyncResult result) {
            return base.Channel.EndsetDG2WSAVersionInfos(result);
        }
        
        /// <summary>
        /// All five slots are strings, so any reordering of the array in setDG2WSAVersionInfosAsync
        /// would go unnoticed at runtime and send values to the wrong service parameters.
        /// </summary>
        private global::System.IAsyncResult OnBeginsetDG2WSAVersionInfos(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            string client = ((string)(inValues[0]));
            string version = ((string)(inValues[1]));
            string hinweis = ((string)(inValues[2]));
            string info = ((string)(inValues[3]));
            string pwd = ((string)(inValues[4]));
            return this.BeginsetDG2WSAVersionInfos(client, version, hinweis, info, pwd, callback, asyncState);
        }
        
        /// <summary>
        /// The bool is boxed into the one-element results array; handlers of
        /// setDG2WSAVersionInfosCompleted read it back from there.
        /// </summary>
        private object[] OnEndsetDG2WSAVersionInfos(global::System.IAsyncResult result) {
            bool retVal = this.EndsetDG2WSAVersionInfos(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Builds setDG2WSAVersionInfosCompletedEventArgs from the completion state and raises the
        /// event, if it has subscribers.
        /// </summary>
        private void OnsetDG2WSAVersionInfosCompleted(object state) {
            if ((this.setDG2WSAVersionInfosCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.setDG2WSAVersionInfosCompleted(this, new setDG2WSAVersionInfosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Delegates to the six-argument overload with a null userState.
        /// </summary>
        public void setDG2WSAVersionInfosAsync(string client, string version, string hinweis, string info, string pwd) {
            this.setDG2WSAVersionInfosAsync(client, version, hinweis, info, pwd, null);
        }
        
        /// <summary>
        /// Returns immediately; the bool outcome arrives only through
        /// setDG2WSAVersionInfosCompleted.
        /// </summary>
        public void setDG2WSAVersionInfosAsync(string client, string version, string hinweis, string info, string pwd, object userState) {
            if ((this.onBeginsetDG2WSAVersionInfosDelegate == null)) {
                this.onBeginsetDG2WSAVersionInfosDelegate = new BeginOperationDelegate(this.OnBeginsetDG2WSAVersionInfos);
            }
            if ((this.onEndsetDG2WSAVersionInfosDelegate == null)) {
                this.onEndsetDG2WSAVersionInfosDelegate = new EndOperationDelegate(this.OnEndsetDG2WSAVersionInfos);
            }
            if ((this.onsetDG2WSAVersionInfosCompletedDelegate == null)) {
                this.onsetDG2WSAVersionInfosCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnsetDG2WSAVersionInfosCompleted);
            }
            // Order client, version, hinweis, info, pwd maps to indexes 0 to 4 in
            // OnBeginsetDG2WSAVersionInfos.
            base.InvokeAsync(this.onBeginsetDG2WSAVersionInfosDelegate, new object[] {
                        client,
                        version,
                        hinweis,
                        info,
                        pwd}, this.onEndsetDG2WSAVersionInfosDelegate, this.onsetDG2WSAVersionInfosCompletedDelegate, userState);
        }
        
        /// <summary>
        /// zusaetzliche_informationen_json is sent as a plain string; no JSON parsing or validation
        /// happens on this side, and the token comes back as a string.
        /// </summary>
        public string GetToken(int benutzernummer, string passwort, string zusaetzliche_informationen_json) {
            return base.Channel.GetToken(benutzernummer, passwort, zusaetzliche_informationen_json);
        }
        
        /// <summary>
        /// Begin half of GetToken, passing benutzernummer, passwort and the extra string unchanged.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginGetToken(int benutzernummer, string passwort, string zusaetzliche_informationen_json, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetToken(benutzernummer, passwort, zusaetzliche_informationen_json, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the token string when the reply is ready; service faults surface here.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGetToken(global::System.IAsyncResult result) {
            return base.Channel.EndGetToken(result);
        }
        
        /// <summary>
        /// Index 0 is an int and indexes 1 and 2 are strings, so swapping passwort and
        /// zusaetzliche_informationen_json in GetTokenAsync would not be detected.
        /// </summary>
        private global::System.IAsyncResult OnBeginGetToken(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            int benutzernummer = ((int)(inValues[0]));
            string passwort = ((string)(inValues[1]));
            string zusaetzliche_informationen_json = ((string)(inValues[2]));
            return this.BeginGetToken(benutzernummer, passwort, zusaetzliche_informationen_json, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the token so it reaches GetTokenCompletedEventArgs as e.Results.
        /// </summary>
        private object[] OnEndGetToken(global::System.IAsyncResult result) {
            string retVal = this.EndGetToken(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetTokenCompleted; callers should check Error before reading the token from the
        /// args.
        /// </summary>
        private void OnGetTokenCompleted(object state) {
            if ((this.GetTokenCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetTokenCompleted(this, new GetTokenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Uses a null userState.
        /// </summary>
        public void GetTokenAsync(int benutzernummer, string passwort, string zusaetzliche_informationen_json) {
            this.GetTokenAsync(benutzernummer, passwort, zusaetzliche_informationen_json, null);
        }
        
        /// <summary>
        /// Lazily builds the GetToken delegates, then starts the call without blocking.
        /// </summary>
        public void GetTokenAsync(int benutzernummer, string passwort, string zusaetzliche_informationen_json, object userState) {
            if ((this.onBeginGetTokenDelegate == null)) {
                this.onBeginGetTokenDelegate = new BeginOperationDelegate(this.OnBeginGetToken);
            }
            if ((this.onEndGetTokenDelegate == null)) {
                this.onEndGetTokenDelegate = new EndOperationDelegate(this.OnEndGetToken);
            }
            if ((this.onGetTokenCompletedDelegate == null)) {
                this.onGetTokenCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnGetTokenCompleted);
            }
            // benutzernummer, passwort and zusaetzliche_informationen_json fill indexes 0, 1 and
            // 2, in step with OnBeginGetToken.
            base.InvokeAsync(this.onBeginGetTokenDelegate, new object[] {
                        benutzernummer,
                        passwort,
                        zusaetzliche_informationen_json}, this.onEndGetTokenDelegate, this.onGetTokenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends a single token string and returns the service's string reply as is.
        /// </summary>
        public string GetUserinfoByToken(string token) {
            return base.Channel.GetUserinfoByToken(token);
        }
        
        /// <summary>
        /// Begin half of GetUserinfoByToken.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginGetUserinfoByToken(string token, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetUserinfoByToken(token, callback, asyncState);
        }
        
        /// <summary>
        /// Completes GetUserinfoByToken and returns its string reply.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGetUserinfoByToken(global::System.IAsyncResult result) {
            return base.Channel.EndGetUserinfoByToken(result);
        }
        
        /// <summary>
        /// The token is the only slot; a null token is passed on unchanged.
        /// </summary>
        private global::System.IAsyncResult OnBeginGetUserinfoByToken(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            string token = ((string)(inValues[0]));
            return this.BeginGetUserinfoByToken(token, callback, asyncState);
        }
        
        /// <summary>
        /// One-element results array for ClientBase.
        /// </summary>
        private object[] OnEndGetUserinfoByToken(global::System.IAsyncResult result) {
            string retVal = this.EndGetUserinfoByToken(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetUserinfoByTokenCompleted when a handler exists.
        /// </summary>
        private void OnGetUserinfoByTokenCompleted(object state) {
            if ((this.GetUserinfoByTokenCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetUserinfoByTokenCompleted(this, new GetUserinfoByTokenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetUserinfoByTokenAsync(string token) {
            this.GetUserinfoByTokenAsync(token, null);
        }
        
        /// <summary>
        /// Starts the lookup asynchronously; the reply comes back through
        /// GetUserinfoByTokenCompleted.
        /// </summary>
        public void GetUserinfoByTokenAsync(string token, object userState) {
            if ((this.onBeginGetUserinfoByTokenDelegate == null)) {
                this.onBeginGetUserinfoByTokenDelegate = new BeginOperationDelegate(this.OnBeginGetUserinfoByToken);
            }
            if ((this.onEndGetUserinfoByTokenDelegate == null)) {
                this.onEndGetUserinfoByTokenDelegate = new EndOperationDelegate(this.OnEndGetUserinfoByToken);
            }
            if ((this.onGetUserinfoByTokenCompletedDelegate == null)) {
                this.onGetUserinfoByTokenCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnGetUserinfoByTokenCompleted);
            }
            // A one-element array holding token, read as inValues[0].
            base.InvokeAsync(this.onBeginGetUserinfoByTokenDelegate, new object[] {
                        token}, this.onEndGetUserinfoByTokenDelegate, this.onGetUserinfoByTokenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Despite the name, the reply is a string rather than a bool; this method forwards it
        /// without interpreting it.
        /// </summary>
        public string UserExists(string token, int benutzernummer, string kdnr, string email) {
            return base.Channel.UserExists(token, benutzernummer, kdnr, email);
        }
        
        /// <summary>
        /// Begin half of UserExists, with all four values passed straight to the channel.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginUserExists(string token, int benutzernummer, string kdnr, string email, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUserExists(token, benutzernummer, kdnr, email, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string reply of UserExists once the call completes.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndUserExists(global::System.IAsyncResult result) {
            return base.Channel.EndUserExists(result);
        }
        
        /// <summary>
        /// Slots are string, int, string, string. kdnr and email share a type with token, so a
        /// reordering among those three would go undetected.
        /// </summary>
        private global::System.IAsyncResult OnBeginUserExists(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            string token = ((string)(inValues[0]));
            int benutzernummer = ((int)(inValues[1]));
            string kdnr = ((string)(inValues[2]));
            string email = ((string)(inValues[3]));
            return this.BeginUserExists(token, benutzernummer, kdnr, email, callback, asyncState);
        }
        
        /// <summary>
        /// Packs the reply for OnUserExistsCompleted.
        /// </summary>
        private object[] OnEndUserExists(global::System.IAsyncResult result) {
            string retVal = this.EndUserExists(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises UserExistsCompleted with the packed reply and status.
        /// </summary>
        private void OnUserExistsCompleted(object state) {
            if ((this.UserExistsCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.UserExistsCompleted(this, new UserExistsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Shorthand with a null userState.
        /// </summary>
        public void UserExistsAsync(string token, int benutzernummer, string kdnr, string email) {
            this.UserExistsAsync(token, benutzernummer, kdnr, email, null);
        }
        
        /// <summary>
        /// Reuses the UserExists delegates after the first call and returns without waiting.
        /// </summary>
        public void UserExistsAsync(string token, int benutzernummer, string kdnr, string email, object userState) {
            if ((this.onBeginUserExistsDelegate == null)) {
                this.onBeginUserExistsDelegate = new BeginOperationDelegate(this.OnBeginUserExists);
            }
            if ((this.onEndUserExistsDelegate == null)) {
                this.onEndUserExistsDelegate = new EndOperationDelegate(this.OnEndUserExists);
            }
            if ((this.onUserExistsCompletedDelegate == null)) {
                this.onUserExistsCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OnUserExistsCompleted);
            }
            // The order token, benutzernummer, kdnr, email must match indexes 0 to 3 in
            // OnBeginUserExists.
            base.InvokeAsync(this.onBeginUserExistsDelegate, new object[] {
                        token,
                        benutzernummer,
                        kdnr,
                        email}, this.onEndUserExistsDelegate, this.onUserExistsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Takes nine values, including two DateTime values and a double price, and forwards them
        /// unchanged. No date or number conversion happens in this method.
        /// </summary>
        public string tblAbonnements(int Nutzerkennung, string sPW, string sProduktKuerzel, System.DateTime dtAbonniertAm, System.DateTime dtAbonniertZum, string sBemerkung, double dblPreis, string sZahlungsweise, int iPFLAbrechnung) {
            return base.Channel.tblAbonnements(Nutzerkennung, sPW, sProduktKuerzel, dtAbonniertAm, dtAbonniertZum, sBemerkung, dblPreis, sZahlungsweise, iPFLAbrechnung);
        }
        
        /// <summary>
        /// Begin half of tblAbonnements; the nine values keep the same order as in the blocking
        /// call.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BegintblAbonnements(int Nutzerkennung, string sPW, string sProduktKuerzel, System.DateTime dtAbonniertAm, System.DateTime dtAbonniertZum, string sBemerkung, double dblPreis, string sZahlungsweise, int iPFLAbrechnung, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegintblAbonnements(Nutzerkennung, sPW, sProduktKuerzel, dtAbonniertAm, dtAbonniertZum, sBemerkung, dblPreis, sZahlungsweise, iPFLAbrechnung, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string reply of tblAbonnements, or throws the fault the service reported.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndtblAbonnements(global::System.IAsyncResult result) {
            return base.Channel.EndtblAbonnements(result);
        }
        
        /// <summary>
        /// Indexes 0 to 8 must line up with tblAbonnementsAsync. Slot 3 is dtAbonniertAm and slot 4
        /// is dtAbonniertZum; both are DateTime, so swapping them would quietly exchange the two
        /// dates. Slot 6 must hold a boxed double and slot 8 a boxed int; a boxed int in slot 6
        /// would throw InvalidCastException.
        /// </summary>
        private global::System.IAsyncResult OnBegintblAbonnements(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sProduktKuerzel = ((string)(inValues[2]));
            System.DateTime dtAbonniertAm = ((System.DateTime)(inValues[3]));
            System.DateTime dtAbonniertZum = ((System.DateTime)(inValues[4]));
            string sBemerkung = ((string)(inValues[5]));
            double dblPreis = ((double)(inValues[6]));
            string sZahlungsweise = ((string)(inValues[7]));
            int iPFLAbrechnung = ((int)(inValues[8]));
            return this.BegintblAbonnements(Nutzerkennung, sPW, sProduktKuerzel, dtAbonniertAm, dtAbonniertZum, sBemerkung, dblPreis, sZahlungsweise, iPFLAbrechnung, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the reply for ClientBase in a one-element array.
        /// </summary>
        private object[] OnEndtblAbonnements(global::System.IAsyncResult result) {
            string retVal = this.EndtblAbonnements(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises tblAbonnementsCompleted if subscribed.
        /// </summary>
        private void OntblAbonnementsCompleted(object state) {
            if ((this.tblAbonnementsCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.tblAbonnementsCompleted(this, new tblAbonnementsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards all nine values with a null userState.
        /// </summary>
        public void tblAbonnementsAsync(int Nutzerkennung, string sPW, string sProduktKuerzel, System.DateTime dtAbonniertAm, System.DateTime dtAbonniertZum, string sBemerkung, double dblPreis, string sZahlungsweise, int iPFLAbrechnung) {
            this.tblAbonnementsAsync(Nutzerkennung, sPW, sProduktKuerzel, dtAbonniertAm, dtAbonniertZum, sBemerkung, dblPreis, sZahlungsweise, iPFLAbrechnung, null);
        }
        
        /// <summary>
        /// Queues the nine-value call; the reply reaches callers only through
        /// tblAbonnementsCompleted.
        /// </summary>
        public void tblAbonnementsAsync(int Nutzerkennung, string sPW, string sProduktKuerzel, System.DateTime dtAbonniertAm, System.DateTime dtAbonniertZum, string sBemerkung, double dblPreis, string sZahlungsweise, int iPFLAbrechnung, object userState) {
            if ((this.onBegintblAbonnementsDelegate == null)) {
                this.onBegintblAbonnementsDelegate = new BeginOperationDelegate(this.OnBegintblAbonnements);
            }
            if ((this.onEndtblAbonnementsDelegate == null)) {
                this.onEndtblAbonnementsDelegate = new EndOperationDelegate(this.OnEndtblAbonnements);
            }
            if ((this.ontblAbonnementsCompletedDelegate == null)) {
                this.ontblAbonnementsCompletedDelegate = new global::System.Threading.SendOrPostCallback(this.OntblAbonnementsCompleted);
            }
            // Array order here defines the indexes OnBegintblAbonnements reads; keep both lists in
            // step when adding or removing a parameter.
            base.InvokeAsync(this.onBegintblAbonnementsDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        sProduktKuerzel,
                        dtAbonniertAm,
                        dtAbonniertZum,
                        sBemerkung,
                        dblPreis,
                        sZahlungsweise,
                        iPFLAbrechnung}, this.onEndtblAbonnementsDelegate, this.ontblAbonnementsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards Nutzerkennung, sPW and benutzername and blocks for the string reply.
        /// </summary>
        public string BenutzernameSpeichern(int Nutzerkennung, string sPW, string benutzername) {
            return base.Channel.BenutzernameSpeichern(Nutzerkennung, sPW, benutzername);
        }
        
        /// <summary>
        /// Begin half of BenutzernameSpeichern.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public global::System.IAsyncResult BeginBenutzernameSpeichern(int Nutzerkennung, string sPW, string benutzername, global::System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginBenutzernameSpeichern(Nutzerkennung, sPW, benutzername, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BenutzernameSpeichern and returns its reply.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndBenutzernameSpeichern(global::System.IAsyncResult result) {
            return base.Channel.EndBenutzernameSpeichern(result);
        }
        
        /// <summary>
        /// Slot 0 is an int and slots 1 and 2 are strings, so swapping sPW and benutzername in the
        /// array would not be caught.
        /// </summary>
        private global::System.IAsyncResult OnBeginBenutzernameSpeichern(object[] inValues, global::System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string benutzername = ((string)(inValues[2]));
            return this.BeginBenutzernameSpeichern(Nutzerkennung, sPW, benutzername, callback, asyncState);
        }
        
        /// <summary>
        /// Packs the reply so it reaches BenutzernameSpeichernCompletedEventArgs.
        /// </summary>
        private object[] OnEndBenutzernameSpeichern(global::System.IAsyncResult result) {
            string retVal = this.EndBenutzernameSpeichern(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises BenutzernameSpeichernCompleted with the reply, error, cancel flag and userState.
        /// </summary>
        private void OnBenutzernameSpeichernCompleted(object state) {
            if ((this.BenutzernameSpeichernCompleted != null)) {
                global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((global::System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.BenutzernameSpeichernCompleted(this, new BenutzernameSpeichernCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Calls the overload that takes a userState, passing null.
        /// </summary>
        public void BenutzernameSpeichernAsync(int Nutzerkennung, string sPW, string benutzername) {
            this.BenutzernameSpeichernAsync(Nutzerkennung, sPW, benutzername, null);
        }
    }
}
