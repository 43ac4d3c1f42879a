/*
 * Calls operations of the abo_funcsSoap contract in three styles: a blocking method that forwards
 * to base.Channel and returns the service's string reply, a Begin/End pair for the IAsyncResult
 * pattern, and an event-based XxxAsync method that reports through an XxxCompleted event. In the
 * event-based style, XxxAsync packs its arguments into an object array and hands three delegates
 * to ClientBase.InvokeAsync. OnBeginXxx unpacks that array by position and calls BeginXxx,
 * OnEndXxx wraps EndXxx's result in a new array, and OnXxxCompleted turns the
 * InvokeAsyncCompletedEventArgs into the operation's own event args. The delegates live in
 * per-operation fields that are filled on first use and shared by all later calls on the same
 * client instance. Because the arrays are positional, the order in which XxxAsync writes values
 * and OnBeginXxx reads them must stay the same.
 */
namespace talrevik.central.net.selvolio.abo_funcs {
    public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>, talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap {
        
        /// <summary>
        /// Returns at once without waiting for the service; the outcome arrives later through the
        /// completed callback prepared below. userState is carried through untouched to the
        /// completed event, so a caller running several requests can tell their results apart.
        /// </summary>
        public void BenutzernameSpeichernAsync(int Nutzerkennung, string sPW, string benutzername, object userState) {
            // Each of the three delegates is created only while its field is still null. The first
            // call allocates them, and every later call on this client reuses the same instances.
            if ((this.onBeginBenutzernameSpeichernDelegate == null)) {
                this.onBeginBenutzernameSpeichernDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginBenutzernameSpeichern);
            }
            if ((this.onEndBenutzernameSpeichernDelegate == null)) {
                this.onEndBenutzernameSpeichernDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndBenutzernameSpeichern);
            }
            // The SendOrPostCallback form lets InvokeAsync post the completion through the
            // synchronization context captured when the call started. When the call is made from a
            // UI thread, the completed event is raised back on that thread.
            if ((this.onBenutzernameSpeichernCompletedDelegate == null)) {
                this.onBenutzernameSpeichernCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnBenutzernameSpeichernCompleted);
            }
            // Nutzerkennung is boxed into the object array. InvokeAsync hands this array, not the
            // separate arguments, to the begin delegate, so from here on the values travel as an
            // untyped list that is read by position.
            base.InvokeAsync(this.onBeginBenutzernameSpeichernDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        benutzername}, this.onEndBenutzernameSpeichernDelegate, this.onBenutzernameSpeichernCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call: waits for the service reply on the calling thread and returns its string
        /// unchanged. Nothing here catches exceptions, so any communication error or fault raised
        /// by the channel reaches the caller directly.
        /// </summary>
        public string Benutzername(int Nutzerkennung, string sPW) {
            return base.Channel.Benutzername(Nutzerkennung, sPW);
        }
        
        /// <summary>
        /// EditorBrowsableState.Advanced hides this Begin/End pair from the default IntelliSense
        /// listing. The methods stay public, and OnBeginBenutzername and OnEndBenutzername call
        /// them for the event-based path.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginBenutzername(int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState) {
            // Returns the channel's IAsyncResult directly. callback runs once the reply is in, and
            // asyncState is exposed on that result; the same IAsyncResult must later be passed to
            // EndBenutzername to obtain the string.
            return base.Channel.BeginBenutzername(Nutzerkennung, sPW, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndBenutzername(System.IAsyncResult result) {
            // If the operation has not finished yet, this call waits for it. Any error from the
            // remote call is raised here rather than in BeginBenutzername.
            return base.Channel.EndBenutzername(result);
        }
        
        /// <summary>
        /// Begin delegate for InvokeAsync. inValues is exactly the array built in
        /// BenutzernameAsync, so slot 0 must hold a boxed int and slot 1 a string or null.
        /// </summary>
        private System.IAsyncResult OnBeginBenutzername(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Unboxing with (int) requires the slot to hold an int. A null here throws
            // NullReferenceException, and a value of another type throws InvalidCastException.
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            return this.BeginBenutzername(Nutzerkennung, sPW, callback, asyncState);
        }
        
        /// <summary>
        /// End delegate. The single string result is wrapped in a one-element array because
        /// InvokeAsync stores whatever this returns as e.Results, and
        /// BenutzernameCompletedEventArgs receives that array as it is.
        /// </summary>
        private object[] OnEndBenutzername(System.IAsyncResult result) {
            string retVal = this.EndBenutzername(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs through the posted callback once the call has ended, whether it succeeded or not.
        /// If nobody has subscribed to BenutzernameCompleted, the result, including any error, is
        /// dropped without notice.
        /// </summary>
        private void OnBenutzernameCompleted(object state) {
            if ((this.BenutzernameCompleted != null)) {
                // state is the InvokeAsyncCompletedEventArgs that InvokeAsync built for this call,
                // so the cast holds. Its Results is the array from OnEndBenutzername, or null when
                // the end step threw and Error is set instead.
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                // Error, Cancelled and UserState are copied unchanged into the typed args, so
                // subscribers see the same userState object that was given to BenutzernameAsync.
                this.BenutzernameCompleted(this, new BenutzernameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload that passes null as userState. Every request started this way reports the same
        /// null state, so overlapping calls cannot be told apart in the handler.
        /// </summary>
        public void BenutzernameAsync(int Nutzerkennung, string sPW) {
            this.BenutzernameAsync(Nutzerkennung, sPW, null);
        }
        
        public void BenutzernameAsync(int Nutzerkennung, string sPW, object userState) {
            // Delegates are cached per operation: these three fields belong to Benutzername alone
            // and are never shared with another operation's fields.
            if ((this.onBeginBenutzernameDelegate == null)) {
                this.onBeginBenutzernameDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginBenutzername);
            }
            if ((this.onEndBenutzernameDelegate == null)) {
                this.onEndBenutzernameDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndBenutzername);
            }
            if ((this.onBenutzernameCompletedDelegate == null)) {
                this.onBenutzernameCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnBenutzernameCompleted);
            }
            // Slot order Nutzerkennung then sPW matches indices 0 and 1 in OnBeginBenutzername.
            // For example, Nutzerkennung 42 and sPW "x" travel as {42, "x"} and are unpacked back
            // into the same two parameters.
            base.InvokeAsync(this.onBeginBenutzernameDelegate, new object[] {
                        Nutzerkennung,
                        sPW}, this.onEndBenutzernameDelegate, this.onBenutzernameCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Parameters arrive as benutzername, kdnr, Nutzerkennung, with the int last, unlike
        /// Benutzername and IstPasswortGueltig where Nutzerkennung comes first.
        /// </summary>
        public string BenutzernameInKanzleiVorhanden(string benutzername, string kdnr, int Nutzerkennung) {
            return base.Channel.BenutzernameInKanzleiVorhanden(benutzername, kdnr, Nutzerkennung);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginBenutzernameInKanzleiVorhanden(string benutzername, string kdnr, int Nutzerkennung, System.AsyncCallback callback, object asyncState) {
            // The three inputs are passed in the same order as the synchronous overload, followed
            // by callback and asyncState.
            return base.Channel.BeginBenutzernameInKanzleiVorhanden(benutzername, kdnr, Nutzerkennung, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndBenutzernameInKanzleiVorhanden(System.IAsyncResult result) {
            return base.Channel.EndBenutzernameInKanzleiVorhanden(result);
        }
        
        /// <summary>
        /// Indices 0, 1 and 2 mirror the array built in BenutzernameInKanzleiVorhandenAsync: two
        /// strings followed by a boxed int.
        /// </summary>
        private System.IAsyncResult OnBeginBenutzernameInKanzleiVorhanden(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // A cast to string accepts null, so a null benutzername or kdnr passes through
            // unchanged; of the three slots, only slot 2 can fail to unbox.
            string benutzername = ((string)(inValues[0]));
            string kdnr = ((string)(inValues[1]));
            int Nutzerkennung = ((int)(inValues[2]));
            return this.BeginBenutzernameInKanzleiVorhanden(benutzername, kdnr, Nutzerkennung, callback, asyncState);
        }
        
        /// <summary>
        /// retVal is the only output, so the results array has length one and index 0 holds the
        /// service's string.
        /// </summary>
        private object[] OnEndBenutzernameInKanzleiVorhanden(System.IAsyncResult result) {
            string retVal = this.EndBenutzernameInKanzleiVorhanden(result);
            return new object[] {
                    retVal};
        }
        
        private void OnBenutzernameInKanzleiVorhandenCompleted(object state) {
            // The null check means raising the event costs nothing when there is no listener, but
            // any failure of the call then goes unobserved.
            if ((this.BenutzernameInKanzleiVorhandenCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.BenutzernameInKanzleiVorhandenCompleted(this, new BenutzernameInKanzleiVorhandenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void BenutzernameInKanzleiVorhandenAsync(string benutzername, string kdnr, int Nutzerkennung) {
            this.BenutzernameInKanzleiVorhandenAsync(benutzername, kdnr, Nutzerkennung, null);
        }
        
        /// <summary>
        /// Same lazy delegate setup as the other XxxAsync methods, with fields dedicated to
        /// BenutzernameInKanzleiVorhanden.
        /// </summary>
        public void BenutzernameInKanzleiVorhandenAsync(string benutzername, string kdnr, int Nutzerkennung, object userState) {
            if ((this.onBeginBenutzernameInKanzleiVorhandenDelegate == null)) {
                this.onBeginBenutzernameInKanzleiVorhandenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginBenutzernameInKanzleiVorhanden);
            }
            if ((this.onEndBenutzernameInKanzleiVorhandenDelegate == null)) {
                this.onEndBenutzernameInKanzleiVorhandenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndBenutzernameInKanzleiVorhanden);
            }
            if ((this.onBenutzernameInKanzleiVorhandenCompletedDelegate == null)) {
                this.onBenutzernameInKanzleiVorhandenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnBenutzernameInKanzleiVorhandenCompleted);
            }
            // benutzername, kdnr, Nutzerkennung must stay in this order; moving Nutzerkennung out
            // of slot 2 would make OnBeginBenutzernameInKanzleiVorhanden unbox a string and fail,
            // and that error would reach subscribers as e.Error.
            base.InvokeAsync(this.onBeginBenutzernameInKanzleiVorhandenDelegate, new object[] {
                        benutzername,
                        kdnr,
                        Nutzerkennung}, this.onEndBenutzernameInKanzleiVorhandenDelegate, this.onBenutzernameInKanzleiVorhandenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// The reply is a string, not a bool, and it is returned without parsing; callers decide
        /// for themselves how to read its content.
        /// </summary>
        public string IstPasswortGueltig(int Nutzerkennung, string passwort) {
            return base.Channel.IstPasswortGueltig(Nutzerkennung, passwort);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstPasswortGueltig(int Nutzerkennung, string passwort, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstPasswortGueltig(Nutzerkennung, passwort, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstPasswortGueltig(System.IAsyncResult result) {
            return base.Channel.EndIstPasswortGueltig(result);
        }
        
        /// <summary>
        /// Slot 0 is unboxed to int and slot 1 cast to string, matching the order written by
        /// IstPasswortGueltigAsync.
        /// </summary>
        private System.IAsyncResult OnBeginIstPasswortGueltig(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string passwort = ((string)(inValues[1]));
            return this.BeginIstPasswortGueltig(Nutzerkennung, passwort, callback, asyncState);
        }
        
        /// <summary>
        /// The string reply is placed at index 0, which is where
        /// IstPasswortGueltigCompletedEventArgs receives it through e.Results.
        /// </summary>
        private object[] OnEndIstPasswortGueltig(System.IAsyncResult result) {
            string retVal = this.EndIstPasswortGueltig(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raised after the call ends; errors are not thrown here but travel to handlers in
        /// e.Error.
        /// </summary>
        private void OnIstPasswortGueltigCompleted(object state) {
            if ((this.IstPasswortGueltigCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstPasswortGueltigCompleted(this, new IstPasswortGueltigCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState, so completion handlers receive null as UserState.
        /// </summary>
        public void IstPasswortGueltigAsync(int Nutzerkennung, string passwort) {
            this.IstPasswortGueltigAsync(Nutzerkennung, passwort, null);
        }
        
        public void IstPasswortGueltigAsync(int Nutzerkennung, string passwort, object userState) {
            if ((this.onBeginIstPasswortGueltigDelegate == null)) {
                this.onBeginIstPasswortGueltigDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstPasswortGueltig);
            }
            if ((this.onEndIstPasswortGueltigDelegate == null)) {
                this.onEndIstPasswortGueltigDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstPasswortGueltig);
            }
            if ((this.onIstPasswortGueltigCompletedDelegate == null)) {
                this.onIstPasswortGueltigCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstPasswortGueltigCompleted);
            }
            // The array {Nutzerkennung, passwort} is read back as slots 0 and 1 by
            // OnBeginIstPasswortGueltig.
            base.InvokeAsync(this.onBeginIstPasswortGueltigDelegate, new object[] {
                        Nutzerkennung,
                        passwort}, this.onEndIstPasswortGueltigDelegate, this.onIstPasswortGueltigCompletedDelegate, userState);
        }
        
        /// <summary>
        /// The string comes first and the int second here, the reverse of IstPasswortGueltig; this
        /// order is kept across every style of the call.
        /// </summary>
        public string IstBenutzernameGueltig(string benutzername, int Nutzerkennung) {
            return base.Channel.IstBenutzernameGueltig(benutzername, Nutzerkennung);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstBenutzernameGueltig(string benutzername, int Nutzerkennung, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstBenutzernameGueltig(benutzername, Nutzerkennung, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstBenutzernameGueltig(System.IAsyncResult result) {
            return base.Channel.EndIstBenutzernameGueltig(result);
        }
        
        /// <summary>
        /// The layout is string at index 0 and int at index 1. It is the mirror of
        /// OnBeginIstPasswortGueltig, so code copied between the two must swap the indices.
        /// </summary>
        private System.IAsyncResult OnBeginIstBenutzernameGueltig(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string benutzername = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            return this.BeginIstBenutzernameGueltig(benutzername, Nutzerkennung, callback, asyncState);
        }
        
        /// <summary>
        /// One result only: the service's string, wrapped at index 0.
        /// </summary>
        private object[] OnEndIstBenutzernameGueltig(System.IAsyncResult result) {
            string retVal = this.EndIstBenutzernameGueltig(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Builds IstBenutzernameGueltigCompletedEventArgs from the generic args only when a
        /// handler is attached.
        /// </summary>
        private void OnIstBenutzernameGueltigCompleted(object state) {
            if ((this.IstBenutzernameGueltigCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstBenutzernameGueltigCompleted(this, new IstBenutzernameGueltigCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstBenutzernameGueltigAsync(string benutzername, int Nutzerkennung) {
            this.IstBenutzernameGueltigAsync(benutzername, Nutzerkennung, null);
        }
        
        public void IstBenutzernameGueltigAsync(string benutzername, int Nutzerkennung, object userState) {
            if ((this.onBeginIstBenutzernameGueltigDelegate == null)) {
                this.onBeginIstBenutzernameGueltigDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstBenutzernameGueltig);
            }
            if ((this.onEndIstBenutzernameGueltigDelegate == null)) {
                this.onEndIstBenutzernameGueltigDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstBenutzernameGueltig);
            }
            if ((this.onIstBenutzernameGueltigCompletedDelegate == null)) {
                this.onIstBenutzernameGueltigCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstBenutzernameGueltigCompleted);
            }
            // benutzername goes into slot 0 and Nutzerkennung into slot 1, the layout that
            // OnBeginIstBenutzernameGueltig unpacks.
            base.InvokeAsync(this.onBeginIstBenutzernameGueltigDelegate, new object[] {
                        benutzername,
                        Nutzerkennung}, this.onEndIstBenutzernameGueltigDelegate, this.onIstBenutzernameGueltigCompletedDelegate, userState);
        }
        
        /// <summary>
        /// text is passed by ref: besides returning a separate string, the call writes the
        /// service's value for text back into the caller's variable.
        /// </summary>
        public string ohne_ungueltige_zeichen(ref string text) {
            return base.Channel.ohne_ungueltige_zeichen(ref text);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult Beginohne_ungueltige_zeichen(ref string text, System.AsyncCallback callback, object asyncState) {
            // The text given here is only sent as input; the value written back is obtained
            // through the ref parameter of Endohne_ungueltige_zeichen, so callers of this pair
            // must pass a variable to the End call to receive it.
            return base.Channel.Beginohne_ungueltige_zeichen(ref text, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string Endohne_ungueltige_zeichen(ref string text, System.IAsyncResult result) {
            // The result parameter comes after ref text, so both the returned string and the
            // updated text are produced by this single call.
            return base.Channel.Endohne_ungueltige_zeichen(ref text, result);
        }
        
        /// <summary>
        /// Begin delegate for the ref operation. It receives the one-element array built in
        /// ohne_ungueltige_zeichenAsync.
        /// </summary>
        private System.IAsyncResult OnBeginohne_ungueltige_zeichen(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // text is copied out of slot 0 into a local so it can be passed by ref. The array
            // itself is not updated; the returned text is taken up later in
            // OnEndohne_ungueltige_zeichen.
            string text = ((string)(inValues[0]));
            return this.Beginohne_ungueltige_zeichen(ref text, callback, asyncState);
        }
        
        private object[] OnEndohne_ungueltige_zeichen(System.IAsyncResult result) {
            // GetDefaultValueForInitialization<string>() yields default(string), which is null. It
            // only gives the local a definite value so it can be passed by ref, and
            // Endohne_ungueltige_zeichen overwrites it.
            string text = this.GetDefaultValueForInitialization<string>();
            string retVal = this.Endohne_ungueltige_zeichen(ref text, result);
            // Results are ordered text then retVal, so index 0 holds the updated text and index 1
            // the return value. The other OnEnd methods here each return only retVal at index 0.
            return new object[] {
                    text,
                    retVal};
        }
        
        /// <summary>
        /// Handlers of ohne_ungueltige_zeichenCompleted get both outputs, because e.Results holds
        /// the two-element array from OnEndohne_ungueltige_zeichen.
        /// </summary>
        private void Onohne_ungueltige_zeichenCompleted(object state) {
            if ((this.ohne_ungueltige_zeichenCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.ohne_ungueltige_zeichenCompleted(this, new ohne_ungueltige_zeichenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// text is passed by value here, so the caller's variable is never changed; the updated
        /// text is only available through the completed event.
        /// </summary>
        public void ohne_ungueltige_zeichenAsync(string text) {
            this.ohne_ungueltige_zeichenAsync(text, null);
        }
        
        public void ohne_ungueltige_zeichenAsync(string text, object userState) {
            if ((this.onBeginohne_ungueltige_zeichenDelegate == null)) {
                this.onBeginohne_ungueltige_zeichenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginohne_ungueltige_zeichen);
            }
            if ((this.onEndohne_ungueltige_zeichenDelegate == null)) {
                this.onEndohne_ungueltige_zeichenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndohne_ungueltige_zeichen);
            }
            if ((this.onohne_ungueltige_zeichenCompletedDelegate == null)) {
                this.onohne_ungueltige_zeichenCompletedDelegate = new System.Threading.SendOrPostCallback(this.Onohne_ungueltige_zeichenCompleted);
            }
            // Only the input text goes into the array; the updated value does not come back into
            // this array but arrives in e.Results.
            base.InvokeAsync(this.onBeginohne_ungueltige_zeichenDelegate, new object[] {
                        text}, this.onEndohne_ungueltige_zeichenDelegate, this.onohne_ungueltige_zeichenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// anbieter and aktion are values of the SsoAnbieter and SsoAktionen enums, and
        /// WebservicePassword is sent as a separate argument next to sPW.
        /// </summary>
        public string SingleSignOn(int Nutzerkennung, string sPW, talrevik.central.net.selvolio.abo_funcs.SsoAnbieter anbieter, talrevik.central.net.selvolio.abo_funcs.SsoAktionen aktion, string WebservicePassword) {
            return base.Channel.SingleSignOn(Nutzerkennung, sPW, anbieter, aktion, WebservicePassword);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSingleSignOn(int Nutzerkennung, string sPW, talrevik.central.net.selvolio.abo_funcs.SsoAnbieter anbieter, talrevik.central.net.selvolio.abo_funcs.SsoAktionen aktion, string WebservicePassword, System.AsyncCallback callback, object asyncState) {
            // All five inputs are forwarded in their declared order, followed by callback and
            // asyncState.
            return base.Channel.BeginSingleSignOn(Nutzerkennung, sPW, anbieter, aktion, WebservicePassword, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSingleSignOn(System.IAsyncResult result) {
            return base.Channel.EndSingleSignOn(result);
        }
        
        /// <summary>
        /// Unpacks five slots: a boxed int, a string, two boxed enum values and a final string.
        /// </summary>
        private System.IAsyncResult OnBeginSingleSignOn(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            // Casting object to an enum type unboxes it; this works because SingleSignOnAsync
            // stored the enum values themselves, boxed, in slots 2 and 3.
            talrevik.central.net.selvolio.abo_funcs.SsoAnbieter anbieter = ((talrevik.central.net.selvolio.abo_funcs.SsoAnbieter)(inValues[2]));
            talrevik.central.net.selvolio.abo_funcs.SsoAktionen aktion = ((talrevik.central.net.selvolio.abo_funcs.SsoAktionen)(inValues[3]));
            string WebservicePassword = ((string)(inValues[4]));
            return this.BeginSingleSignOn(Nutzerkennung, sPW, anbieter, aktion, WebservicePassword, callback, asyncState);
        }
        
        private object[] OnEndSingleSignOn(System.IAsyncResult result) {
            string retVal = this.EndSingleSignOn(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Wraps the generic completion args in SingleSignOnCompletedEventArgs; a call with no
        /// subscribed handler ends silently.
        /// </summary>
        private void OnSingleSignOnCompleted(object state) {
            if ((this.SingleSignOnCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SingleSignOnCompleted(this, new SingleSignOnCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Adds a null userState and delegates to the full overload.
        /// </summary>
        public void SingleSignOnAsync(int Nutzerkennung, string sPW, talrevik.central.net.selvolio.abo_funcs.SsoAnbieter anbieter, talrevik.central.net.selvolio.abo_funcs.SsoAktionen aktion, string WebservicePassword) {
            this.SingleSignOnAsync(Nutzerkennung, sPW, anbieter, aktion, WebservicePassword, null);
        }
        
        public void SingleSignOnAsync(int Nutzerkennung, string sPW, talrevik.central.net.selvolio.abo_funcs.SsoAnbieter anbieter, talrevik.central.net.selvolio.abo_funcs.SsoAktionen aktion, string WebservicePassword, object userState) {
            if ((this.onBeginSingleSignOnDelegate == null)) {
                this.onBeginSingleSignOnDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginSingleSignOn);
            }
            if ((this.onEndSingleSignOnDelegate == null)) {
                this.onEndSingleSignOnDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndSingleSignOn);
            }
            if ((this.onSingleSignOnCompletedDelegate == null)) {
                this.onSingleSignOnCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSingleSignOnCompleted);
            }
            // Five slots in the order Nutzerkennung, sPW, anbieter, aktion, WebservicePassword.
            // Both strings sit at fixed indices 1 and 4, and swapping them would not throw but
            // would send each value in the other's place.
            base.InvokeAsync(this.onBeginSingleSignOnDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        anbieter,
                        aktion,
                        WebservicePassword}, this.onEndSingleSignOnDelegate, this.onSingleSignOnCompletedDelegate, userState);
        }
        
        /// <summary>
        /// aktion is a plain int here, unlike the SsoAktionen enum taken by SingleSignOn, so no
        /// enum check applies and any int value is sent.
        /// </summary>
        public string jurion_zugangsdaten(int Nutzerkennung, string sPW, int aktion) {
            return base.Channel.jurion_zugangsdaten(Nutzerkennung, sPW, aktion);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult Beginjurion_zugangsdaten(int Nutzerkennung, string sPW, int aktion, System.AsyncCallback callback, object asyncState) {
            return base.Channel.Beginjurion_zugangsdaten(Nutzerkennung, sPW, aktion, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string Endjurion_zugangsdaten(System.IAsyncResult result) {
            return base.Channel.Endjurion_zugangsdaten(result);
        }
        
        /// <summary>
        /// Slots 0 and 2 both unbox to int, and slot 1 is a string. A caller that swaps
        /// Nutzerkennung and aktion would not fail here, because both are ints.
        /// </summary>
        private System.IAsyncResult OnBeginjurion_zugangsdaten(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            int aktion = ((int)(inValues[2]));
            return this.Beginjurion_zugangsdaten(Nutzerkennung, sPW, aktion, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single string reply so jurion_zugangsdatenCompletedEventArgs can read it from
        /// index 0.
        /// </summary>
        private object[] OnEndjurion_zugangsdaten(System.IAsyncResult result) {
            string retVal = this.Endjurion_zugangsdaten(result);
            return new object[] {
                    retVal};
        }
        
        private void Onjurion_zugangsdatenCompleted(object state) {
            if ((this.jurion_zugangsdatenCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.jurion_zugangsdatenCompleted(this, new jurion_zugangsdatenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void jurion_zugangsdatenAsync(int Nutzerkennung, string sPW, int aktion) {
            this.jurion_zugangsdatenAsync(Nutzerkennung, sPW, aktion, null);
        }
        
        public void jurion_zugangsdatenAsync(int Nutzerkennung, string sPW, int aktion, object userState) {
            if ((this.onBeginjurion_zugangsdatenDelegate == null)) {
                this.onBeginjurion_zugangsdatenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginjurion_zugangsdaten);
            }
            if ((this.onEndjurion_zugangsdatenDelegate == null)) {
                this.onEndjurion_zugangsdatenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndjurion_zugangsdaten);
            }
            if ((this.onjurion_zugangsdatenCompletedDelegate == null)) {
                this.onjurion_zugangsdatenCompletedDelegate = new System.Threading.SendOrPostCallback(this.Onjurion_zugangsdatenCompleted);
            }
            // The order Nutzerkennung, sPW, aktion is what OnBeginjurion_zugangsdaten expects at
            // indices 0, 1, 2.
            base.InvokeAsync(this.onBeginjurion_zugangsdatenDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        aktion}, this.onEndjurion_zugangsdatenDelegate, this.onjurion_zugangsdatenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// All four inputs are strings, including sNutzerNr_oder_email, which is passed as text
        /// whatever its content.
        /// </summary>
        public string LeseBenutzerdatenAusEmaiOderNutzernummerTest(string sNutzerNr_oder_email, string sKdNr, string sPW, string sProduktKuerzel) {
            return base.Channel.LeseBenutzerdatenAusEmaiOderNutzernummerTest(sNutzerNr_oder_email, sKdNr, sPW, sProduktKuerzel);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseBenutzerdatenAusEmaiOderNutzernummerTest(string sNutzerNr_oder_email, string sKdNr, string sPW, string sProduktKuerzel, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLeseBenutzerdatenAusEmaiOderNutzernummerTest(sNutzerNr_oder_email, sKdNr, sPW, sProduktKuerzel, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseBenutzerdatenAusEmaiOderNutzernummerTest(System.IAsyncResult result) {
            return base.Channel.EndLeseBenutzerdatenAusEmaiOderNutzernummerTest(result);
        }
        
        /// <summary>
        /// Every slot is cast to string, so null entries pass and no cast here can fail. A wrong
        /// order in the packing method would mix values silently instead of throwing.
        /// </summary>
        private System.IAsyncResult OnBeginLeseBenutzerdatenAusEmaiOderNutzernummerTest(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sNutzerNr_oder_email = ((string)(inValues[0]));
            string sKdNr = ((string)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            string sProduktKuerzel = ((string)(inValues[3]));
            return this.BeginLeseBenutzerdatenAusEmaiOderNutzernummerTest(sNutzerNr_oder_email, sKdNr, sPW, sProduktKuerzel, callback, asyncState);
        }
        
        /// <summary>
        /// The one string reply ends up at index 0 of e.Results.
        /// </summary>
        private object[] OnEndLeseBenutzerdatenAusEmaiOderNutzernummerTest(System.IAsyncResult result) {
            string retVal = this.EndLeseBenutzerdatenAusEmaiOderNutzernummerTest(result);
            return new object[] {
                    retVal};
        }
        
        private void OnLeseBenutzerdatenAusEmaiOderNutzernummerTestCompleted(object state) {
            if ((this.LeseBenutzerdatenAusEmaiOderNutzernummerTestCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.LeseBenutzerdatenAusEmaiOderNutzernummerTestCompleted(this, new LeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void LeseBenutzerdatenAusEmaiOderNutzernummerTestAsync(string sNutzerNr_oder_email, string sKdNr, string sPW, string sProduktKuerzel) {
            this.LeseBenutzerdatenAusEmaiOderNutzernummerTestAsync(sNutzerNr_oder_email, sKdNr, sPW, sProduktKuerzel, null);
        }
        
        /// <summary>
        /// Same caching scheme: each of the three delegate fields is filled once, then reused by
        /// later calls.
        /// </summary>
        public void LeseBenutzerdatenAusEmaiOderNutzernummerTestAsync(string sNutzerNr_oder_email, string sKdNr, string sPW, string sProduktKuerzel, object userState) {
            if ((this.onBeginLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate == null)) {
                this.onBeginLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginLeseBenutzerdatenAusEmaiOderNutzernummerTest);
            }
            if ((this.onEndLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate == null)) {
                this.onEndLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndLeseBenutzerdatenAusEmaiOderNutzernummerTest);
            }
            if ((this.onLeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedDelegate == null)) {
                this.onLeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseBenutzerdatenAusEmaiOderNutzernummerTestCompleted);
            }
            // Four strings in the order sNutzerNr_oder_email, sKdNr, sPW, sProduktKuerzel,
            // matching indices 0 to 3 in the begin delegate.
            base.InvokeAsync(this.onBeginLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate, new object[] {
                        sNutzerNr_oder_email,
                        sKdNr,
                        sPW,
                        sProduktKuerzel}, this.onEndLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate, this.onLeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedDelegate, userState);
        }
        
        /// <summary>
        /// This operation takes mitgliedid and pw in the leading positions where other operations
        /// here take Nutzerkennung and sPW; the values are forwarded as given.
        /// </summary>
        public string GeraetLoeschen(int mitgliedid, string pw, string geraeteid, string produkt) {
            return base.Channel.GeraetLoeschen(mitgliedid, pw, geraeteid, produkt);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGeraetLoeschen(int mitgliedid, string pw, string geraeteid, string produkt, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGeraetLoeschen(mitgliedid, pw, geraeteid, produkt, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGeraetLoeschen(System.IAsyncResult result) {
            return base.Channel.EndGeraetLoeschen(result);
        }
        
        /// <summary>
        /// Only slot 0 is unboxed to int; slots 1 to 3 are strings and accept null.
        /// </summary>
        private System.IAsyncResult OnBeginGeraetLoeschen(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int mitgliedid = ((int)(inValues[0]));
            string pw = ((string)(inValues[1]));
            string geraeteid = ((string)(inValues[2]));
            string produkt = ((string)(inValues[3]));
            return this.BeginGeraetLoeschen(mitgliedid, pw, geraeteid, produkt, callback, asyncState);
        }
        
        private object[] OnEndGeraetLoeschen(System.IAsyncResult result) {
            string retVal = this.EndGeraetLoeschen(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// The call's result or error reaches the caller only through GeraetLoeschenCompleted; with
        /// no handler attached it is discarded.
        /// </summary>
        private void OnGeraetLoeschenCompleted(object state) {
            if ((this.GeraetLoeschenCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GeraetLoeschenCompleted(this, new GeraetLoeschenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GeraetLoeschenAsync(int mitgliedid, string pw, string geraeteid, string produkt) {
            this.GeraetLoeschenAsync(mitgliedid, pw, geraeteid, produkt, null);
        }
        
        /// <summary>
        /// Builds the delegates on first use, then starts the call with a four-element argument
        /// array.
        /// </summary>
        public void GeraetLoeschenAsync(int mitgliedid, string pw, string geraeteid, string produkt, object userState) {
            if ((this.onBeginGeraetLoeschenDelegate == null)) {
                this.onBeginGeraetLoeschenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginGeraetLoeschen);
            }
            if ((this.onEndGeraetLoeschenDelegate == null)) {
                this.onEndGeraetLoeschenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndGeraetLoeschen);
            }
            if ((this.onGeraetLoeschenCompletedDelegate == null)) {
                this.onGeraetLoeschenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGeraetLoeschenCompleted);
            }
            // The order mitgliedid, pw, geraeteid, produkt must match indices 0 to 3 in
            // OnBeginGeraetLoeschen.
            base.InvokeAsync(this.onBeginGeraetLoeschenDelegate, new object[] {
                        mitgliedid,
                        pw,
                        geraeteid,
                        produkt}, this.onEndGeraetLoeschenDelegate, this.onGeraetLoeschenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Seven inputs, six of them strings. geraeteidAlt must stay before geraeteidNeu, because
        /// swapping two string arguments would still compile and run but would send each value in
        /// the other's place.
        /// </summary>
        public string GeraetUeberschreiben(int mitgliedid, string pw, string geraeteidAlt, string geraeteidNeu, string geraetenameNeu, string geraetetypNeu, string produkt) {
            return base.Channel.GeraetUeberschreiben(mitgliedid, pw, geraeteidAlt, geraeteidNeu, geraetenameNeu, geraetetypNeu, produkt);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGeraetUeberschreiben(int mitgliedid, string pw, string geraeteidAlt, string geraeteidNeu, string geraetenameNeu, string geraetetypNeu, string produkt, System.AsyncCallback callback, object asyncState) {
            // The seven inputs are forwarded in declared order, then callback and asyncState; the
            // returned IAsyncResult is what EndGeraetUeberschreiben expects.
            return base.Channel.BeginGeraetUeberschreiben(mitgliedid, pw, geraeteidAlt, geraeteidNeu, geraetenameNeu, geraetetypNeu, produkt, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGeraetUeberschreiben(System.IAsyncResult result) {
            // Waits for completion if needed and returns the service's string, or raises the error
            // from the remote call.
            return base.Channel.EndGeraetUeberschreiben(result);
        }
    }
}
