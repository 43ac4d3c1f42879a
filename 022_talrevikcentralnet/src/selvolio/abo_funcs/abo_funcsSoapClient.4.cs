/*
 * Exposes the abo_funcsSoap service operations in three forms each: a blocking call, a Begin/End
 * pair, and an event-based Async method, all of which reach base.Channel from ClientBase. The
 * XxxAsync method creates three delegates on first use, packs its arguments into an object array
 * in parameter order, and hands everything to InvokeAsync. InvokeAsync passes that array to
 * OnBeginXxx, which unpacks it by index and starts the call. On completion, OnEndXxx ends the call
 * and wraps the return value in a new object array. That array, with any error, the cancel flag
 * and the caller's userState, is posted to OnXxxCompleted, which raises XxxCompleted if a handler
 * is attached. The index order used when packing in XxxAsync must match the index order used when
 * unpacking in OnBeginXxx.
 */
namespace talrevik.central.net.selvolio.abo_funcs {
    using System.ComponentModel;
    using System;
    using System.Xml.Serialization;
    
    
    public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<abo_funcsSoap>, abo_funcsSoap {
        /// <summary>
        /// Marked Advanced so the Begin/End pair is hidden from default IntelliSense. The
        /// event-based SelvoLioLizenzierungAsync is the visible alternative, and both go through the
        /// same channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndSelvoLioLizenzierung(ref SelvoLioLizenzierungObj selvoLioLizenzierungObj, System.IAsyncResult result) {
            // Blocks until the reply for this IAsyncResult is available. The ref argument is
            // overwritten with the object carried in the reply, so after the call the caller's
            // variable points at the server's version rather than the one it sent.
            return base.Channel.EndSelvoLioLizenzierung(ref selvoLioLizenzierungObj, result);
        }
        
        /// <summary>
        /// Has the BeginOperationDelegate shape, so InvokeAsync can start the call. The callback
        /// and asyncState come from InvokeAsync and must be passed through unchanged, because
        /// InvokeAsync's own completion step is driven by that callback.
        /// </summary>
        private System.IAsyncResult OnBeginSelvoLioLizenzierung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The request object is cast back from slot 0 of the array built in
            // SelvoLioLizenzierungAsync. Because it is copied into a local for the ref call, the
            // array entry itself is not replaced. The updated object only reaches callers through
            // OnEndSelvoLioLizenzierung.
            SelvoLioLizenzierungObj selvoLioLizenzierungObj = ((SelvoLioLizenzierungObj)(inValues[0]));
            return this.BeginSelvoLioLizenzierung(ref selvoLioLizenzierungObj, callback, asyncState);
        }
        
        /// <summary>
        /// Runs as the EndOperationDelegate once the begin call completes. If the End call throws
        /// here, ClientBase catches the exception and reports it as Error on the completed event,
        /// leaving Results null.
        /// </summary>
        private object[] OnEndSelvoLioLizenzierung(System.IAsyncResult result) {
            // GetDefaultValueForInitialization yields the type's default, which is null for a
            // reference type. The value only seeds the ref argument, and EndSelvoLioLizenzierung
            // then overwrites it with the object from the reply, so nothing from the original
            // request object comes back through this path.
            SelvoLioLizenzierungObj selvoLioLizenzierungObj = this.GetDefaultValueForInitialization<SelvoLioLizenzierungObj>();
            bool retVal = this.EndSelvoLioLizenzierung(ref selvoLioLizenzierungObj, result);
            // The result array holds the ref object at index 0 and the bool return at index 1. It
            // reaches SelvoLioLizenzierungCompletedEventArgs as e.Results, so swapping the two
            // entries changes which value each index carries for every handler.
            return new object[] {
                    selvoLioLizenzierungObj,
                    retVal};
        }
        
        /// <summary>
        /// Runs through the SynchronizationContext that InvokeAsync captured when the call started,
        /// so a call started on a UI thread raises its event back on that thread. The cast works
        /// because InvokeAsync posts an InvokeAsyncCompletedEventArgs as the state.
        /// </summary>
        private void OnSelvoLioLizenzierungCompleted(object state) {
            // With no handler attached, the result is dropped without notice, including any Error,
            // and nothing else observes a failure of the event-based call.
            if ((this.SelvoLioLizenzierungCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // The typed args wrap the same Results array that OnEndSelvoLioLizenzierung built.
                // When the call failed, that array is null and Error holds the exception, so
                // handlers should check Error before reading results.
                this.SelvoLioLizenzierungCompleted(this, new SelvoLioLizenzierungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passing null as userState means handlers cannot use UserState to tell apart several
        /// outstanding calls of this operation on the same client.
        /// </summary>
        public void SelvoLioLizenzierungAsync(SelvoLioLizenzierungObj selvoLioLizenzierungObj) {
            this.SelvoLioLizenzierungAsync(selvoLioLizenzierungObj, null);
        }
        
        /// <summary>
        /// Each of the three delegates is built on the first call and stored in a field. Later
        /// calls on this client instance reuse the stored delegates instead of allocating new ones.
        /// </summary>
        public void SelvoLioLizenzierungAsync(SelvoLioLizenzierungObj selvoLioLizenzierungObj, object userState) {
            if ((this.onBeginSelvoLioLizenzierungDelegate == null)) {
                this.onBeginSelvoLioLizenzierungDelegate = new BeginOperationDelegate(this.OnBeginSelvoLioLizenzierung);
            }
            if ((this.onEndSelvoLioLizenzierungDelegate == null)) {
                this.onEndSelvoLioLizenzierungDelegate = new EndOperationDelegate(this.OnEndSelvoLioLizenzierung);
            }
            if ((this.onSelvoLioLizenzierungCompletedDelegate == null)) {
                this.onSelvoLioLizenzierungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSelvoLioLizenzierungCompleted);
            }
            // This one-element array becomes the inValues that OnBeginSelvoLioLizenzierung reads
            // at index 0. userState travels untouched through InvokeAsync and comes back as
            // UserState on the completed event args.
            base.InvokeAsync(this.onBeginSelvoLioLizenzierungDelegate, new object[] {
                        selvoLioLizenzierungObj}, this.onEndSelvoLioLizenzierungDelegate, this.onSelvoLioLizenzierungCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocks the calling thread until the service replies. Communication errors and faults
        /// surface as exceptions thrown straight to the caller, not as event arguments.
        /// </summary>
        public string ServerZeit() {
            return base.Channel.ServerZeit();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginServerZeit(System.AsyncCallback callback, object asyncState) {
            // The returned IAsyncResult must later be handed to EndServerZeit, which is also what
            // the callback path through OnEndServerZeit does.
            return base.Channel.BeginServerZeit(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndServerZeit(System.IAsyncResult result) {
            // If the operation has not finished yet, this waits for it. Any error from the call is
            // thrown here rather than in BeginServerZeit.
            return base.Channel.EndServerZeit(result);
        }
        
        private System.IAsyncResult OnBeginServerZeit(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The operation takes no arguments, so inValues is never read. That is why
            // ServerZeitAsync can pass null for it.
            return this.BeginServerZeit(callback, asyncState);
        }
        
        private object[] OnEndServerZeit(System.IAsyncResult result) {
            string retVal = this.EndServerZeit(result);
            // The array has a single slot: index 0 holds the string returned by the service.
            return new object[] {
                    retVal};
        }
        
        private void OnServerZeitCompleted(object state) {
            // Raising the event is skipped entirely when no handler is subscribed, so an error
            // from ServerZeit is then lost.
            if ((this.ServerZeitCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // Results, Error, Cancelled and UserState are copied unchanged from the posted
                // state into the operation-specific args type.
                this.ServerZeitCompleted(this, new ServerZeitCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void ServerZeitAsync() {
            // Forwards with a null userState, so the completed event carries null in UserState.
            this.ServerZeitAsync(null);
        }
        
        public void ServerZeitAsync(object userState) {
            if ((this.onBeginServerZeitDelegate == null)) {
                this.onBeginServerZeitDelegate = new BeginOperationDelegate(this.OnBeginServerZeit);
            }
            if ((this.onEndServerZeitDelegate == null)) {
                this.onEndServerZeitDelegate = new EndOperationDelegate(this.OnEndServerZeit);
            }
            if ((this.onServerZeitCompletedDelegate == null)) {
                this.onServerZeitCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnServerZeitCompleted);
            }
            // null is passed as the argument array because OnBeginServerZeit ignores inValues.
            // Handing a non-null array here would not change the call.
            base.InvokeAsync(this.onBeginServerZeitDelegate, null, this.onEndServerZeitDelegate, this.onServerZeitCompletedDelegate, userState);
        }
        
        public string Login(int RmoBenutzerNummer, string RmoPasswort) {
            // The user number and password go to the channel exactly as received, and the string
            // reply comes back unparsed, so any meaning of its content is left to the caller.
            return base.Channel.Login(RmoBenutzerNummer, RmoPasswort);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLogin(int RmoBenutzerNummer, string RmoPasswort, System.AsyncCallback callback, object asyncState) {
            // Starts the login without blocking. The callback fires when the reply arrives, and
            // EndLogin must then be called with the same IAsyncResult to obtain the string.
            return base.Channel.BeginLogin(RmoBenutzerNummer, RmoPasswort, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLogin(System.IAsyncResult result) {
            return base.Channel.EndLogin(result);
        }
        
        private System.IAsyncResult OnBeginLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The casts must mirror the packing order in LoginAsync: slot 0 is a boxed int and
            // slot 1 a string. For LoginAsync(42, "x") the array is {42, "x"}, so 42 is unboxed
            // here and "x" is read next. A non-int in slot 0 throws InvalidCastException.
            int RmoBenutzerNummer = ((int)(inValues[0]));
            // A null password stored in slot 1 casts to null without error and is passed on as
            // null.
            string RmoPasswort = ((string)(inValues[1]));
            return this.BeginLogin(RmoBenutzerNummer, RmoPasswort, callback, asyncState);
        }
        
        private object[] OnEndLogin(System.IAsyncResult result) {
            // The returned string is placed alone in the result array at index 0.
            string retVal = this.EndLogin(result);
            return new object[] {
                    retVal};
        }
        
        private void OnLoginCompleted(object state) {
            if ((this.LoginCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // Handlers receive LoginCompletedEventArgs built from the posted state, and the
                // login reply is in its Results array.
                this.LoginCompleted(this, new LoginCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void LoginAsync(int RmoBenutzerNummer, string RmoPasswort) {
            // Delegates to the three-argument overload with a null userState.
            this.LoginAsync(RmoBenutzerNummer, RmoPasswort, null);
        }
        
        public void LoginAsync(int RmoBenutzerNummer, string RmoPasswort, object userState) {
            if ((this.onBeginLoginDelegate == null)) {
                this.onBeginLoginDelegate = new BeginOperationDelegate(this.OnBeginLogin);
            }
            if ((this.onEndLoginDelegate == null)) {
                this.onEndLoginDelegate = new EndOperationDelegate(this.OnEndLogin);
            }
            if ((this.onLoginCompletedDelegate == null)) {
                this.onLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLoginCompleted);
            }
            // The argument array order, user number then password, is the contract that
            // OnBeginLogin's index reads depend on. Reordering either side alone breaks the cast
            // at index 0.
            base.InvokeAsync(this.onBeginLoginDelegate, new object[] {
                        RmoBenutzerNummer,
                        RmoPasswort}, this.onEndLoginDelegate, this.onLoginCompletedDelegate, userState);
        }
        
        public string VvBusinessCheck(string rmoKundenNummer, string lizenzschluessel, string sessionId, string appName, int aktion) {
            // All five values are forwarded unchanged. aktion is a plain int, with no range check
            // applied on this side.
            return base.Channel.VvBusinessCheck(rmoKundenNummer, lizenzschluessel, sessionId, appName, aktion);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginVvBusinessCheck(string rmoKundenNummer, string lizenzschluessel, string sessionId, string appName, int aktion, System.AsyncCallback callback, object asyncState) {
            // Same argument order as the blocking call, followed by the callback and the state
            // object that are returned through the IAsyncResult.
            return base.Channel.BeginVvBusinessCheck(rmoKundenNummer, lizenzschluessel, sessionId, appName, aktion, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndVvBusinessCheck(System.IAsyncResult result) {
            return base.Channel.EndVvBusinessCheck(result);
        }
        
        private System.IAsyncResult OnBeginVvBusinessCheck(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Slots 0 to 3 hold strings and slot 4 the boxed int aktion, matching the array in
            // VvBusinessCheckAsync. A null in any string slot casts to null without error, while
            // slot 4 must hold a boxed int or the unboxing throws.
            string rmoKundenNummer = ((string)(inValues[0]));
            string lizenzschluessel = ((string)(inValues[1]));
            string sessionId = ((string)(inValues[2]));
            string appName = ((string)(inValues[3]));
            int aktion = ((int)(inValues[4]));
            return this.BeginVvBusinessCheck(rmoKundenNummer, lizenzschluessel, sessionId, appName, aktion, callback, asyncState);
        }
        
        private object[] OnEndVvBusinessCheck(System.IAsyncResult result) {
            // The single string reply is wrapped as index 0 of the result array handed to the
            // completed event.
            string retVal = this.EndVvBusinessCheck(result);
            return new object[] {
                    retVal};
        }
        
        private void OnVvBusinessCheckCompleted(object state) {
            if ((this.VvBusinessCheckCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // Raised only if a handler is attached at the moment the posted callback runs, not
                // at the moment the call was started.
                this.VvBusinessCheckCompleted(this, new VvBusinessCheckCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void VvBusinessCheckAsync(string rmoKundenNummer, string lizenzschluessel, string sessionId, string appName, int aktion) {
            this.VvBusinessCheckAsync(rmoKundenNummer, lizenzschluessel, sessionId, appName, aktion, null);
        }
        
        /// <summary>
        /// Delegates are stored on first use; the array built below must keep the same five-slot
        /// order that OnBeginVvBusinessCheck unpacks.
        /// </summary>
        public void VvBusinessCheckAsync(string rmoKundenNummer, string lizenzschluessel, string sessionId, string appName, int aktion, object userState) {
            if ((this.onBeginVvBusinessCheckDelegate == null)) {
                this.onBeginVvBusinessCheckDelegate = new BeginOperationDelegate(this.OnBeginVvBusinessCheck);
            }
            if ((this.onEndVvBusinessCheckDelegate == null)) {
                this.onEndVvBusinessCheckDelegate = new EndOperationDelegate(this.OnEndVvBusinessCheck);
            }
            if ((this.onVvBusinessCheckCompletedDelegate == null)) {
                this.onVvBusinessCheckCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnVvBusinessCheckCompleted);
            }
            // The order is customer number, key, session, application name, action. The four
            // strings share a type, so swapping two of them still casts cleanly but sends the
            // values in the wrong parameters.
            base.InvokeAsync(this.onBeginVvBusinessCheckDelegate, new object[] {
                        rmoKundenNummer,
                        lizenzschluessel,
                        sessionId,
                        appName,
                        aktion}, this.onEndVvBusinessCheckDelegate, this.onVvBusinessCheckCompletedDelegate, userState);
        }
        
        public string RmoBenutzerOnlineCheck(string rmoKundenNummer, int rmoBenutzerNummer, string sessionId, string produkt, string appName, int aktion) {
            // The six values, two of them ints, are forwarded unchanged to the channel, and the
            // string reply is returned as is.
            return base.Channel.RmoBenutzerOnlineCheck(rmoKundenNummer, rmoBenutzerNummer, sessionId, produkt, appName, aktion);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRmoBenutzerOnlineCheck(string rmoKundenNummer, int rmoBenutzerNummer, string sessionId, string produkt, string appName, int aktion, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRmoBenutzerOnlineCheck(rmoKundenNummer, rmoBenutzerNummer, sessionId, produkt, appName, aktion, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndRmoBenutzerOnlineCheck(System.IAsyncResult result) {
            return base.Channel.EndRmoBenutzerOnlineCheck(result);
        }
        
        private System.IAsyncResult OnBeginRmoBenutzerOnlineCheck(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Slots 1 and 5 are the ints. For RmoBenutzerOnlineCheckAsync("K1", 7, "s", "p", "a",
            // 2) the array is {"K1", 7, "s", "p", "a", 2}; these lines unbox 7 and 2 from those
            // two slots and read the four strings from the others.
            string rmoKundenNummer = ((string)(inValues[0]));
            int rmoBenutzerNummer = ((int)(inValues[1]));
            string sessionId = ((string)(inValues[2]));
            string produkt = ((string)(inValues[3]));
            string appName = ((string)(inValues[4]));
            int aktion = ((int)(inValues[5]));
            return this.BeginRmoBenutzerOnlineCheck(rmoKundenNummer, rmoBenutzerNummer, sessionId, produkt, appName, aktion, callback, asyncState);
        }
        
        private object[] OnEndRmoBenutzerOnlineCheck(System.IAsyncResult result) {
            // Only the string return value is carried back; the request arguments are not echoed
            // in the result array.
            string retVal = this.EndRmoBenutzerOnlineCheck(result);
            return new object[] {
                    retVal};
        }
        
        private void OnRmoBenutzerOnlineCheckCompleted(object state) {
            if ((this.RmoBenutzerOnlineCheckCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // The args type is built fresh for each completion from the posted
                // InvokeAsyncCompletedEventArgs.
                this.RmoBenutzerOnlineCheckCompleted(this, new RmoBenutzerOnlineCheckCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void RmoBenutzerOnlineCheckAsync(string rmoKundenNummer, int rmoBenutzerNummer, string sessionId, string produkt, string appName, int aktion) {
            // Forwards with a null userState.
            this.RmoBenutzerOnlineCheckAsync(rmoKundenNummer, rmoBenutzerNummer, sessionId, produkt, appName, aktion, null);
        }
        
        public void RmoBenutzerOnlineCheckAsync(string rmoKundenNummer, int rmoBenutzerNummer, string sessionId, string produkt, string appName, int aktion, object userState) {
            if ((this.onBeginRmoBenutzerOnlineCheckDelegate == null)) {
                this.onBeginRmoBenutzerOnlineCheckDelegate = new BeginOperationDelegate(this.OnBeginRmoBenutzerOnlineCheck);
            }
            if ((this.onEndRmoBenutzerOnlineCheckDelegate == null)) {
                this.onEndRmoBenutzerOnlineCheckDelegate = new EndOperationDelegate(this.OnEndRmoBenutzerOnlineCheck);
            }
            if ((this.onRmoBenutzerOnlineCheckCompletedDelegate == null)) {
                this.onRmoBenutzerOnlineCheckCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRmoBenutzerOnlineCheckCompleted);
            }
            // The six-slot array must stay in step with the index reads in
            // OnBeginRmoBenutzerOnlineCheck; inserting a parameter shifts every later index on
            // both sides.
            base.InvokeAsync(this.onBeginRmoBenutzerOnlineCheckDelegate, new object[] {
                        rmoKundenNummer,
                        rmoBenutzerNummer,
                        sessionId,
                        produkt,
                        appName,
                        aktion}, this.onEndRmoBenutzerOnlineCheckDelegate, this.onRmoBenutzerOnlineCheckCompletedDelegate, userState);
        }
        
        public string LeseProduktInfos(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            // The product code, user number and password are forwarded unchanged, and the string
            // reply is returned without interpretation here.
            return base.Channel.LeseProduktInfos(sProduktKuerzel, Nutzerkennung, sPW);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseProduktInfos(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLeseProduktInfos(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseProduktInfos(System.IAsyncResult result) {
            return base.Channel.EndLeseProduktInfos(result);
        }
        
        private System.IAsyncResult OnBeginLeseProduktInfos(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Slot 0 is the product code, slot 1 the boxed int user number, and slot 2 the
            // password, in the order LeseProduktInfosAsync packs them.
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            return this.BeginLeseProduktInfos(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        private object[] OnEndLeseProduktInfos(System.IAsyncResult result) {
            // The single string reply becomes index 0 of the result array.
            string retVal = this.EndLeseProduktInfos(result);
            return new object[] {
                    retVal};
        }
        
        private void OnLeseProduktInfosCompleted(object state) {
            if ((this.LeseProduktInfosCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // As with the other operations, the event is skipped when no handler is attached,
                // and a failed call then goes unreported.
                this.LeseProduktInfosCompleted(this, new LeseProduktInfosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void LeseProduktInfosAsync(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            this.LeseProduktInfosAsync(sProduktKuerzel, Nutzerkennung, sPW, null);
        }
        
        public void LeseProduktInfosAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, object userState) {
            if ((this.onBeginLeseProduktInfosDelegate == null)) {
                this.onBeginLeseProduktInfosDelegate = new BeginOperationDelegate(this.OnBeginLeseProduktInfos);
            }
            if ((this.onEndLeseProduktInfosDelegate == null)) {
                this.onEndLeseProduktInfosDelegate = new EndOperationDelegate(this.OnEndLeseProduktInfos);
            }
            if ((this.onLeseProduktInfosCompletedDelegate == null)) {
                this.onLeseProduktInfosCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseProduktInfosCompleted);
            }
            // Three-slot array whose order is read back index by index in OnBeginLeseProduktInfos.
            base.InvokeAsync(this.onBeginLeseProduktInfosDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW}, this.onEndLeseProduktInfosDelegate, this.onLeseProduktInfosCompletedDelegate, userState);
        }
        
        public string IstProduktDirektAbonnierbar(string sProduktKuerzel, int Nutzerkennung) {
            // Takes only the product code and user number, with no password, and returns the
            // service's string reply unchanged.
            return base.Channel.IstProduktDirektAbonnierbar(sProduktKuerzel, Nutzerkennung);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstProduktDirektAbonnierbar(string sProduktKuerzel, int Nutzerkennung, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstProduktDirektAbonnierbar(sProduktKuerzel, Nutzerkennung, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstProduktDirektAbonnierbar(System.IAsyncResult result) {
            return base.Channel.EndIstProduktDirektAbonnierbar(result);
        }
        
        private System.IAsyncResult OnBeginIstProduktDirektAbonnierbar(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Two slots: the string product code at 0 and the boxed int user number at 1.
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            return this.BeginIstProduktDirektAbonnierbar(sProduktKuerzel, Nutzerkennung, callback, asyncState);
        }
        
        private object[] OnEndIstProduktDirektAbonnierbar(System.IAsyncResult result) {
            string retVal = this.EndIstProduktDirektAbonnierbar(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstProduktDirektAbonnierbarCompleted(object state) {
            if ((this.IstProduktDirektAbonnierbarCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // Results holds the single string produced by OnEndIstProduktDirektAbonnierbar, or
                // is null when Error is set.
                this.IstProduktDirektAbonnierbarCompleted(this, new IstProduktDirektAbonnierbarCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstProduktDirektAbonnierbarAsync(string sProduktKuerzel, int Nutzerkennung) {
            this.IstProduktDirektAbonnierbarAsync(sProduktKuerzel, Nutzerkennung, null);
        }
        
        public void IstProduktDirektAbonnierbarAsync(string sProduktKuerzel, int Nutzerkennung, object userState) {
            if ((this.onBeginIstProduktDirektAbonnierbarDelegate == null)) {
                this.onBeginIstProduktDirektAbonnierbarDelegate = new BeginOperationDelegate(this.OnBeginIstProduktDirektAbonnierbar);
            }
            if ((this.onEndIstProduktDirektAbonnierbarDelegate == null)) {
                this.onEndIstProduktDirektAbonnierbarDelegate = new EndOperationDelegate(this.OnEndIstProduktDirektAbonnierbar);
            }
            if ((this.onIstProduktDirektAbonnierbarCompletedDelegate == null)) {
                this.onIstProduktDirektAbonnierbarCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstProduktDirektAbonnierbarCompleted);
            }
            // The two-element array is the only channel through which these arguments reach
            // OnBeginIstProduktDirektAbonnierbar.
            base.InvokeAsync(this.onBeginIstProduktDirektAbonnierbarDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung}, this.onEndIstProduktDirektAbonnierbarDelegate, this.onIstProduktDirektAbonnierbarCompletedDelegate, userState);
        }
        
        public string AbonnementEntfernen(string sProduktKuerzel, int Nutzerkennung, string sPW, string sScriptKey) {
            // Four values, including the password and script key, are forwarded unchanged to the
            // channel.
            return base.Channel.AbonnementEntfernen(sProduktKuerzel, Nutzerkennung, sPW, sScriptKey);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAbonnementEntfernen(string sProduktKuerzel, int Nutzerkennung, string sPW, string sScriptKey, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAbonnementEntfernen(sProduktKuerzel, Nutzerkennung, sPW, sScriptKey, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndAbonnementEntfernen(System.IAsyncResult result) {
            return base.Channel.EndAbonnementEntfernen(result);
        }
        
        private System.IAsyncResult OnBeginAbonnementEntfernen(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Slot 1 is the only int; slots 0, 2 and 3 are strings and may be null without causing
            // a cast error.
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            string sScriptKey = ((string)(inValues[3]));
            return this.BeginAbonnementEntfernen(sProduktKuerzel, Nutzerkennung, sPW, sScriptKey, callback, asyncState);
        }
        
        private object[] OnEndAbonnementEntfernen(System.IAsyncResult result) {
            // Wraps the single string reply at index 0 for the completed event.
            string retVal = this.EndAbonnementEntfernen(result);
            return new object[] {
                    retVal};
        }
        
        private void OnAbonnementEntfernenCompleted(object state) {
            if ((this.AbonnementEntfernenCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.AbonnementEntfernenCompleted(this, new AbonnementEntfernenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void AbonnementEntfernenAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sScriptKey) {
            // Forwards with a null userState, so completed handlers see no caller state.
            this.AbonnementEntfernenAsync(sProduktKuerzel, Nutzerkennung, sPW, sScriptKey, null);
        }
        
        public void AbonnementEntfernenAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sScriptKey, object userState) {
            if ((this.onBeginAbonnementEntfernenDelegate == null)) {
                this.onBeginAbonnementEntfernenDelegate = new BeginOperationDelegate(this.OnBeginAbonnementEntfernen);
            }
            if ((this.onEndAbonnementEntfernenDelegate == null)) {
                this.onEndAbonnementEntfernenDelegate = new EndOperationDelegate(this.OnEndAbonnementEntfernen);
            }
            if ((this.onAbonnementEntfernenCompletedDelegate == null)) {
                this.onAbonnementEntfernenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAbonnementEntfernenCompleted);
            }
            // Packing order must match the index reads in OnBeginAbonnementEntfernen. Both the
            // password and the script key are strings, so swapping them compiles and casts but
            // sends each in the other's place.
            base.InvokeAsync(this.onBeginAbonnementEntfernenDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW,
                        sScriptKey}, this.onEndAbonnementEntfernenDelegate, this.onAbonnementEntfernenCompletedDelegate, userState);
        }
        
        public string ProduktAbonnierenUndAktivierenAnderenNutzer(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise) {
            // Two user numbers are sent: the caller's own, with its password, and the other
            // user's. Their order in the argument list decides which number the service receives
            // in which role.
            return base.Channel.ProduktAbonnierenUndAktivierenAnderenNutzer(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginProduktAbonnierenUndAktivierenAnderenNutzer(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginProduktAbonnierenUndAktivierenAnderenNutzer(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndProduktAbonnierenUndAktivierenAnderenNutzer(System.IAsyncResult result) {
            return base.Channel.EndProduktAbonnierenUndAktivierenAnderenNutzer(result);
        }
        
        private System.IAsyncResult OnBeginProduktAbonnierenUndAktivierenAnderenNutzer(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Indexes 1 and 3 both hold boxed ints. Swapping them in the packing array would still
            // unbox without error and silently exchange the caller's own user number with the
            // other user's.
            string sProduktKuerzel = ((string)(inValues[0]));
            int Eigene_Nutzerkennung = ((int)(inValues[1]));
            string sEigenes_PW = ((string)(inValues[2]));
            int Andere_Nutzerkennung = ((int)(inValues[3]));
            string sZahlungsweise = ((string)(inValues[4]));
            return this.BeginProduktAbonnierenUndAktivierenAnderenNutzer(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise, callback, asyncState);
        }
        
        private object[] OnEndProduktAbonnierenUndAktivierenAnderenNutzer(System.IAsyncResult result) {
            // The service's string reply is wrapped alone as index 0 of the result array.
            string retVal = this.EndProduktAbonnierenUndAktivierenAnderenNutzer(result);
            return new object[] {
                    retVal};
        }
        
        private void OnProduktAbonnierenUndAktivierenAnderenNutzerCompleted(object state) {
            if ((this.ProduktAbonnierenUndAktivierenAnderenNutzerCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // Built from the posted state, so UserState is whatever object was passed to the
                // six-argument Async overload.
                this.ProduktAbonnierenUndAktivierenAnderenNutzerCompleted(this, new ProduktAbonnierenUndAktivierenAnderenNutzerCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void ProduktAbonnierenUndAktivierenAnderenNutzerAsync(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise) {
            this.ProduktAbonnierenUndAktivierenAnderenNutzerAsync(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise, null);
        }
        
        public void ProduktAbonnierenUndAktivierenAnderenNutzerAsync(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, object userState) {
            if ((this.onBeginProduktAbonnierenUndAktivierenAnderenNutzerDelegate == null)) {
                this.onBeginProduktAbonnierenUndAktivierenAnderenNutzerDelegate = new BeginOperationDelegate(this.OnBeginProduktAbonnierenUndAktivierenAnderenNutzer);
            }
            if ((this.onEndProduktAbonnierenUndAktivierenAnderenNutzerDelegate == null)) {
                this.onEndProduktAbonnierenUndAktivierenAnderenNutzerDelegate = new EndOperationDelegate(this.OnEndProduktAbonnierenUndAktivierenAnderenNutzer);
            }
            if ((this.onProduktAbonnierenUndAktivierenAnderenNutzerCompletedDelegate == null)) {
                this.onProduktAbonnierenUndAktivierenAnderenNutzerCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnProduktAbonnierenUndAktivierenAnderenNutzerCompleted);
            }
            // Five slots in parameter order: product, own number, own password, other number,
            // payment method.
            base.InvokeAsync(this.onBeginProduktAbonnierenUndAktivierenAnderenNutzerDelegate, new object[] {
                        sProduktKuerzel,
                        Eigene_Nutzerkennung,
                        sEigenes_PW,
                        Andere_Nutzerkennung,
                        sZahlungsweise}, this.onEndProduktAbonnierenUndAktivierenAnderenNutzerDelegate, this.onProduktAbonnierenUndAktivierenAnderenNutzerCompletedDelegate, userState);
        }
        
        public string ProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, int iAnzahlLizenzen) {
            // Same as the single-licence variant plus iAnzahlLizenzen, which is passed as a plain
            // int with no range check on this side, so zero or negative values reach the service
            // unchanged.
            return base.Channel.ProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise, iAnzahlLizenzen);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, int iAnzahlLizenzen, System.AsyncCallback callback, object asyncState) {
            // Starts the multi-licence call without blocking; the licence count travels just
            // before the callback and state arguments.
            return base.Channel.BeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise, iAnzahlLizenzen, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(System.IAsyncResult result) {
            return base.Channel.EndProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(result);
        }
        
        private System.IAsyncResult OnBeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Six slots, with ints at indexes 1, 3 and 5. For a request with own number 10, other
            // number 20 and 3 licences, the array holds 10, 20 and 3 at those indexes, and the
            // casts below unbox them in that order.
            string sProduktKuerzel = ((string)(inValues[0]));
            int Eigene_Nutzerkennung = ((int)(inValues[1]));
            string sEigenes_PW = ((string)(inValues[2]));
            int Andere_Nutzerkennung = ((int)(inValues[3]));
            string sZahlungsweise = ((string)(inValues[4]));
            int iAnzahlLizenzen = ((int)(inValues[5]));
            // Hands the unpacked values, plus the callback and state received from InvokeAsync, to
            // the multi-licence Begin method.
            return this.BeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise, iAnzahlLizenzen, callback, asyncState);
        }
    }
}
