/*
 * Exposes the abo_funcsSoap service contract through three calling styles per operation: a
 * blocking method, a Begin/End pair, and an event-based ...Async method. The blocking and
 * Begin/End methods pass their arguments straight to base.Channel. The ...Async methods box the
 * arguments into an object array and give ClientBase.InvokeAsync three delegates. The first is an
 * OnBegin method that unpacks the array by position and calls Begin, the second an OnEnd method
 * that calls End and wraps the string reply, and the third an OnCompleted callback that raises the
 * operation's Completed event. Those delegates live in per-client fields, are created on first use
 * and are reused by later calls.
 */
namespace talrevik.central.net.selvolio.abo_funcs {
    using System.ComponentModel;
    using System.ServiceModel;
    using System;
    using System.Xml.Serialization;
    
    
    public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>, talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap {
        
        /// <summary>
        /// End half of the event-based path for the ...AnderenNutzerMultiLiz operation: InvokeAsync
        /// calls this once the Begin call finishes. It collects the string reply through the public
        /// End method and returns it as a one-element array, because InvokeAsync expects results as
        /// object[]. That array later arrives in
        /// OnProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompleted as e.Results. An
        /// exception thrown by End here belongs to this asynchronous call and is not thrown back to
        /// the code that called ...Async.
        /// </summary>
        private object[] OnEndProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(System.IAsyncResult result) {
            string retVal = this.EndProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(result);

            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback that InvokeAsync posts through the SynchronizationContext captured
        /// when the call started, so handlers run in that context, for example a UI thread. The
        /// state argument is always the InvokeAsyncCompletedEventArgs built by ClientBase.
        /// </summary>
        private void OnProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompleted(object state) {

            // With no subscriber, the reply or error of this call is dropped silently; handlers
            // attached after the call started still see it, because the check happens only at
            // completion.
            if ((this.ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompleted != null)) {
                // The cast is needed because SendOrPostCallback only offers an object parameter;
                // ClientBase always passes its own InvokeAsyncCompletedEventArgs here.
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                // Results, Error, Cancelled and UserState are copied into the operation-specific
                // args type, so a handler has to check Error before it reads the results from the
                // args.
                this.ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompleted(this, new ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that passes a null userState. Handlers then cannot tell apart two
        /// overlapping calls of this operation on the same client.
        /// </summary>
        public void ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizAsync(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, int iAnzahlLizenzen) {
            this.ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizAsync(sProduktKuerzel, Eigene_Nutzerkennung, sEigenes_PW, Andere_Nutzerkennung, sZahlungsweise, iAnzahlLizenzen, null);
        }
        
        /// <summary>
        /// Event-based entry point: it returns right away and reports the outcome only through
        /// ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompleted. The userState value is
        /// handed back unchanged in the event args so that a caller can match replies to requests.
        /// </summary>
        public void ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizAsync(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, int iAnzahlLizenzen, object userState) {
            // The three delegate fields are filled lazily on the first call and reused afterwards,
            // so repeated calls do not allocate new delegates. Each of them points at an instance
            // method of this client.
            if ((this.onBeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate == null)) {
                this.onBeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz);
            }
            if ((this.onEndProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate == null)) {
                this.onEndProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz);
            }
            if ((this.onProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedDelegate == null)) {
                this.onProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompleted);
            }
            // The array order here defines the positions that the matching OnBegin method must
            // read back. The two int values are boxed, so both sides must keep them as int; any
            // other numeric type would make the unboxing cast fail.
            base.InvokeAsync(this.onBeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate, new object[] {
                        sProduktKuerzel,
                        Eigene_Nutzerkennung,
                        sEigenes_PW,
                        Andere_Nutzerkennung,
                        sZahlungsweise,
                        iAnzahlLizenzen}, this.onEndProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate, this.onProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedDelegate, userState);
        }

        /// <summary>
        /// Blocking call of the AnzahlAbos operation: the calling thread waits on base.Channel
        /// until the service replies, or until a communication or fault exception is thrown. The
        /// string reply is returned unchanged.
        /// </summary>
        public string AnzahlAbos(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt) {
            return base.Channel.AnzahlAbos(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt);
        }
        
        /// <summary>
        /// Asynchronous Programming Model start for AnzahlAbos. It returns an IAsyncResult at once,
        /// and callback runs when the reply is ready. The Advanced attribute hides it from default
        /// IntelliSense lists, because the ...Async method is the main asynchronous route.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAnzahlAbos(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAnzahlAbos(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt, callback, asyncState);
        }
        
        /// <summary>
        /// Must receive the IAsyncResult returned by BeginAnzahlAbos, once. It blocks if the call
        /// has not finished yet and throws any exception the call produced.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndAnzahlAbos(System.IAsyncResult result) {
            return base.Channel.EndAnzahlAbos(result);
        }
        
        /// <summary>
        /// Reverses the packing done in AnzahlAbosAsync. For a call AnzahlAbosAsync("A", "B", 7,
        /// "C", "D"), inValues is ["A", "B", 7, "C", "D"], so inValues[2] unboxes back to
        /// Nutzerkennung 7 and the rest are read as strings by position.
        /// </summary>
        private System.IAsyncResult OnBeginAnzahlAbos(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            string sKdNr = ((string)(inValues[1]));
            // Unboxing needs the element to be a boxed int; AnzahlAbosAsync always stores an int
            // parameter here.
            int Nutzerkennung = ((int)(inValues[2]));
            string sPwd = ((string)(inValues[3]));
            string sAusgabeArt = ((string)(inValues[4]));
            return this.BeginAnzahlAbos(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single string reply so that InvokeAsync can carry it to OnAnzahlAbosCompleted
        /// as e.Results.
        /// </summary>
        private object[] OnEndAnzahlAbos(System.IAsyncResult result) {
            string retVal = this.EndAnzahlAbos(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs in the captured SynchronizationContext. Without a subscriber to
        /// AnzahlAbosCompleted, the outcome, including any error, is dropped.
        /// </summary>
        private void OnAnzahlAbosCompleted(object state) {
            if ((this.AnzahlAbosCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AnzahlAbosCompleted(this, new AnzahlAbosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload with a null userState, for callers that never overlap AnzahlAbos calls or do
        /// not need to tell them apart.
        /// </summary>
        public void AnzahlAbosAsync(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt) {
            this.AnzahlAbosAsync(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt, null);
        }
        
        /// <summary>
        /// Non-blocking version: it starts the call and returns. The outcome arrives only through
        /// the AnzahlAbosCompleted event, carrying userState back unchanged.
        /// </summary>
        public void AnzahlAbosAsync(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt, object userState) {
            if ((this.onBeginAnzahlAbosDelegate == null)) {
                this.onBeginAnzahlAbosDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginAnzahlAbos);
            }
            if ((this.onEndAnzahlAbosDelegate == null)) {
                this.onEndAnzahlAbosDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndAnzahlAbos);
            }
            if ((this.onAnzahlAbosCompletedDelegate == null)) {
                this.onAnzahlAbosCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAnzahlAbosCompleted);
            }
            // The five values are packed in parameter order, and OnBeginAnzahlAbos reads them back
            // at indices 0 to 4. Reordering either side without the other would swap arguments or
            // fail at the cast.
            base.InvokeAsync(this.onBeginAnzahlAbosDelegate, new object[] {
                        sProduktKuerzel,
                        sKdNr,
                        Nutzerkennung,
                        sPwd,
                        sAusgabeArt}, this.onEndAnzahlAbosDelegate, this.onAnzahlAbosCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call of AnzahlAktivierungen. Its parameter list matches AnzahlAbos, but it goes
        /// to a separate contract operation through base.Channel and returns that operation's
        /// string reply.
        /// </summary>
        public string AnzahlAktivierungen(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt) {
            return base.Channel.AnzahlAktivierungen(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAnzahlAktivierungen(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAnzahlAktivierungen(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndAnzahlAktivierungen(System.IAsyncResult result) {
            return base.Channel.EndAnzahlAktivierungen(result);
        }
        
        /// <summary>
        /// Unpacks by position what AnzahlAktivierungenAsync packed: strings at indices 0, 1, 3 and
        /// 4, and the int Nutzerkennung at index 2.
        /// </summary>
        private System.IAsyncResult OnBeginAnzahlAktivierungen(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            string sKdNr = ((string)(inValues[1]));
            // Same boxed-int rule as in the other unpackers: index 2 must hold an int, which the
            // Async method guarantees.
            int Nutzerkennung = ((int)(inValues[2]));
            string sPwd = ((string)(inValues[3]));
            string sAusgabeArt = ((string)(inValues[4]));
            return this.BeginAnzahlAktivierungen(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt, callback, asyncState);
        }
        
        /// <summary>
        /// Turns the End result into the one-element object array that InvokeAsync hands on to
        /// OnAnzahlAktivierungenCompleted.
        /// </summary>
        private object[] OnEndAnzahlAktivierungen(System.IAsyncResult result) {
            string retVal = this.EndAnzahlAktivierungen(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Posted through the captured SynchronizationContext after OnEndAnzahlAktivierungen has
        /// run or failed. A failure shows up as e.Error rather than being thrown here.
        /// </summary>
        private void OnAnzahlAktivierungenCompleted(object state) {
            if ((this.AnzahlAktivierungenCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AnzahlAktivierungenCompleted(this, new AnzahlAktivierungenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void AnzahlAktivierungenAsync(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt) {
            this.AnzahlAktivierungenAsync(sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt, null);
        }
        
        /// <summary>
        /// Fills the three AnzahlAktivierungen delegate fields on first use, then starts the call
        /// and returns at once. The outcome is reported only through AnzahlAktivierungenCompleted.
        /// </summary>
        public void AnzahlAktivierungenAsync(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt, object userState) {
            if ((this.onBeginAnzahlAktivierungenDelegate == null)) {
                this.onBeginAnzahlAktivierungenDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginAnzahlAktivierungen);
            }
            if ((this.onEndAnzahlAktivierungenDelegate == null)) {
                this.onEndAnzahlAktivierungenDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndAnzahlAktivierungen);
            }
            if ((this.onAnzahlAktivierungenCompletedDelegate == null)) {
                this.onAnzahlAktivierungenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAnzahlAktivierungenCompleted);
            }
            // The order sProduktKuerzel, sKdNr, Nutzerkennung, sPwd, sAusgabeArt must stay in step
            // with the indices read in OnBeginAnzahlAktivierungen.
            base.InvokeAsync(this.onBeginAnzahlAktivierungenDelegate, new object[] {
                        sProduktKuerzel,
                        sKdNr,
                        Nutzerkennung,
                        sPwd,
                        sAusgabeArt}, this.onEndAnzahlAktivierungenDelegate, this.onAnzahlAktivierungenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call of EMailKontoA. Unlike EMailKonto, all four parameters are strings and
        /// there is no numeric Nutzerkennung. The service's string reply is returned unchanged.
        /// </summary>
        public string EMailKontoA(string sBenutzername, string sKdnr, string sPWNeu, string aktion) {
            return base.Channel.EMailKontoA(sBenutzername, sKdnr, sPWNeu, aktion);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginEMailKontoA(string sBenutzername, string sKdnr, string sPWNeu, string aktion, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginEMailKontoA(sBenutzername, sKdnr, sPWNeu, aktion, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndEMailKontoA(System.IAsyncResult result) {
            return base.Channel.EndEMailKontoA(result);
        }
        
        /// <summary>
        /// All four elements are read back as strings in the order EMailKontoAAsync packed them, so
        /// no unboxing happens here; a null element just comes through as a null string.
        /// </summary>
        private System.IAsyncResult OnBeginEMailKontoA(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sBenutzername = ((string)(inValues[0]));
            string sKdnr = ((string)(inValues[1]));
            string sPWNeu = ((string)(inValues[2]));
            string aktion = ((string)(inValues[3]));
            return this.BeginEMailKontoA(sBenutzername, sKdnr, sPWNeu, aktion, callback, asyncState);
        }
        
        /// <summary>
        /// Packs the EndEMailKontoA reply into the one-element object array that InvokeAsync
        /// carries to OnEMailKontoACompleted.
        /// </summary>
        private object[] OnEndEMailKontoA(System.IAsyncResult result) {
            string retVal = this.EndEMailKontoA(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises EMailKontoACompleted in the caller's captured context. If no handler is attached,
        /// the reply or error is lost.
        /// </summary>
        private void OnEMailKontoACompleted(object state) {
            if ((this.EMailKontoACompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.EMailKontoACompleted(this, new EMailKontoACompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void EMailKontoAAsync(string sBenutzername, string sKdnr, string sPWNeu, string aktion) {
            this.EMailKontoAAsync(sBenutzername, sKdnr, sPWNeu, aktion, null);
        }
        
        /// <summary>
        /// Event-based EMailKontoA: the delegates are created on first use and reused, and the call
        /// returns at once. The reply comes back through EMailKontoACompleted along with userState.
        /// </summary>
        public void EMailKontoAAsync(string sBenutzername, string sKdnr, string sPWNeu, string aktion, object userState) {
            if ((this.onBeginEMailKontoADelegate == null)) {
                this.onBeginEMailKontoADelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginEMailKontoA);
            }
            if ((this.onEndEMailKontoADelegate == null)) {
                this.onEndEMailKontoADelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndEMailKontoA);
            }
            if ((this.onEMailKontoACompletedDelegate == null)) {
                this.onEMailKontoACompletedDelegate = new System.Threading.SendOrPostCallback(this.OnEMailKontoACompleted);
            }
            // Packing order sBenutzername, sKdnr, sPWNeu, aktion must match indices 0 to 3 in
            // OnBeginEMailKontoA.
            base.InvokeAsync(this.onBeginEMailKontoADelegate, new object[] {
                        sBenutzername,
                        sKdnr,
                        sPWNeu,
                        aktion}, this.onEndEMailKontoADelegate, this.onEMailKontoACompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call of EMailKonto. It takes an int Nutzerkennung first, whereas EMailKontoA
        /// takes strings only. Arguments go to base.Channel unchanged, and the string reply is
        /// returned.
        /// </summary>
        public string EMailKonto(int Nutzerkennung, string sPW, string sPWNeu, string aktion) {
            return base.Channel.EMailKonto(Nutzerkennung, sPW, sPWNeu, aktion);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginEMailKonto(int Nutzerkennung, string sPW, string sPWNeu, string aktion, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginEMailKonto(Nutzerkennung, sPW, sPWNeu, aktion, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndEMailKonto(System.IAsyncResult result) {
            return base.Channel.EndEMailKonto(result);
        }
        
        /// <summary>
        /// Index 0 is the boxed int Nutzerkennung and indices 1 to 3 are strings, mirroring the
        /// array built in EMailKontoAsync.
        /// </summary>
        private System.IAsyncResult OnBeginEMailKonto(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The unboxing cast throws InvalidCastException if index 0 holds anything but a boxed
            // int. EMailKontoAsync always puts its int parameter here.
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sPWNeu = ((string)(inValues[2]));
            string aktion = ((string)(inValues[3]));
            return this.BeginEMailKonto(Nutzerkennung, sPW, sPWNeu, aktion, callback, asyncState);
        }
        
        private object[] OnEndEMailKonto(System.IAsyncResult result) {
            string retVal = this.EndEMailKonto(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback for EMailKonto. It copies the four fields from ClientBase's args
        /// into EMailKontoCompletedEventArgs and raises the event when a handler is attached.
        /// </summary>
        private void OnEMailKontoCompleted(object state) {
            if ((this.EMailKontoCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.EMailKontoCompleted(this, new EMailKontoCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void EMailKontoAsync(int Nutzerkennung, string sPW, string sPWNeu, string aktion) {
            this.EMailKontoAsync(Nutzerkennung, sPW, sPWNeu, aktion, null);
        }
        
        /// <summary>
        /// Starts EMailKonto without blocking, with lazily created delegate fields that later calls
        /// reuse. The reply, error or cancellation is reported through EMailKontoCompleted.
        /// </summary>
        public void EMailKontoAsync(int Nutzerkennung, string sPW, string sPWNeu, string aktion, object userState) {
            if ((this.onBeginEMailKontoDelegate == null)) {
                this.onBeginEMailKontoDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginEMailKonto);
            }
            if ((this.onEndEMailKontoDelegate == null)) {
                this.onEndEMailKontoDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndEMailKonto);
            }
            if ((this.onEMailKontoCompletedDelegate == null)) {
                this.onEMailKontoCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnEMailKontoCompleted);
            }
            // Nutzerkennung is boxed at index 0, ahead of the three strings, and OnBeginEMailKonto
            // depends on exactly this layout.
            base.InvokeAsync(this.onBeginEMailKontoDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        sPWNeu,
                        aktion}, this.onEndEMailKontoDelegate, this.onEMailKontoCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call of gueltiger_benutzername, the only operation here with a single int
        /// argument. It returns the service's string reply unchanged.
        /// </summary>
        public string gueltiger_benutzername(int Nutzerkennung) {
            return base.Channel.gueltiger_benutzername(Nutzerkennung);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult Begingueltiger_benutzername(int Nutzerkennung, System.AsyncCallback callback, object asyncState) {
            return base.Channel.Begingueltiger_benutzername(Nutzerkennung, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string Endgueltiger_benutzername(System.IAsyncResult result) {
            return base.Channel.Endgueltiger_benutzername(result);
        }
        
        /// <summary>
        /// The one-element inValues built by gueltiger_benutzernameAsync holds the boxed
        /// Nutzerkennung at index 0, which is unboxed and forwarded to the Begin method.
        /// </summary>
        private System.IAsyncResult OnBegingueltiger_benutzername(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            return this.Begingueltiger_benutzername(Nutzerkennung, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the Endgueltiger_benutzername reply in a one-element object array, the shape that
        /// InvokeAsync carries through to the completed event.
        /// </summary>
        private object[] OnEndgueltiger_benutzername(System.IAsyncResult result) {
            string retVal = this.Endgueltiger_benutzername(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises gueltiger_benutzernameCompleted in the captured context. An error from the End
        /// call arrives here as e.Error instead of an exception.
        /// </summary>
        private void Ongueltiger_benutzernameCompleted(object state) {
            if ((this.gueltiger_benutzernameCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.gueltiger_benutzernameCompleted(this, new gueltiger_benutzernameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload that passes a null userState; concurrent calls made through it cannot be told
        /// apart in the event handler.
        /// </summary>
        public void gueltiger_benutzernameAsync(int Nutzerkennung) {
            this.gueltiger_benutzernameAsync(Nutzerkennung, null);
        }
        
        /// <summary>
        /// Creates the three gueltiger_benutzername delegates on first use, then starts the call
        /// and returns. Each completion raises gueltiger_benutzernameCompleted once.
        /// </summary>
        public void gueltiger_benutzernameAsync(int Nutzerkennung, object userState) {
            if ((this.onBegingueltiger_benutzernameDelegate == null)) {
                this.onBegingueltiger_benutzernameDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBegingueltiger_benutzername);
            }
            if ((this.onEndgueltiger_benutzernameDelegate == null)) {
                this.onEndgueltiger_benutzernameDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndgueltiger_benutzername);
            }
            if ((this.ongueltiger_benutzernameCompletedDelegate == null)) {
                this.ongueltiger_benutzernameCompletedDelegate = new System.Threading.SendOrPostCallback(this.Ongueltiger_benutzernameCompleted);
            }
            // Even the single argument travels as an object array, because InvokeAsync takes all
            // inputs in that form.
            base.InvokeAsync(this.onBegingueltiger_benutzernameDelegate, new object[] {
                        Nutzerkennung}, this.onEndgueltiger_benutzernameDelegate, this.ongueltiger_benutzernameCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call of PasswortAendern with an int Nutzerkennung and two strings. The values
        /// go through base.Channel as given, and the string reply is returned.
        /// </summary>
        public string PasswortAendern(int Nutzerkennung, string sPW, string sPWNeu) {
            return base.Channel.PasswortAendern(Nutzerkennung, sPW, sPWNeu);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginPasswortAendern(int Nutzerkennung, string sPW, string sPWNeu, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginPasswortAendern(Nutzerkennung, sPW, sPWNeu, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndPasswortAendern(System.IAsyncResult result) {
            return base.Channel.EndPasswortAendern(result);
        }
        
        /// <summary>
        /// Reads the boxed int at index 0 and the strings at indices 1 and 2, in the order
        /// PasswortAendernAsync packed them.
        /// </summary>
        private System.IAsyncResult OnBeginPasswortAendern(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sPWNeu = ((string)(inValues[2]));
            return this.BeginPasswortAendern(Nutzerkennung, sPW, sPWNeu, callback, asyncState);
        }
        
        /// <summary>
        /// Converts the End reply into the one-element object array that InvokeAsync passes to
        /// OnPasswortAendernCompleted.
        /// </summary>
        private object[] OnEndPasswortAendern(System.IAsyncResult result) {
            string retVal = this.EndPasswortAendern(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Delivers the PasswortAendern outcome through PasswortAendernCompleted in the caller's
        /// captured SynchronizationContext. Without a handler it is dropped.
        /// </summary>
        private void OnPasswortAendernCompleted(object state) {
            if ((this.PasswortAendernCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.PasswortAendernCompleted(this, new PasswortAendernCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void PasswortAendernAsync(int Nutzerkennung, string sPW, string sPWNeu) {
            this.PasswortAendernAsync(Nutzerkennung, sPW, sPWNeu, null);
        }
        
        /// <summary>
        /// Non-blocking PasswortAendern: the delegate fields are cached after the first call, and
        /// the result is reported only through the event, together with userState.
        /// </summary>
        public void PasswortAendernAsync(int Nutzerkennung, string sPW, string sPWNeu, object userState) {
            if ((this.onBeginPasswortAendernDelegate == null)) {
                this.onBeginPasswortAendernDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginPasswortAendern);
            }
            if ((this.onEndPasswortAendernDelegate == null)) {
                this.onEndPasswortAendernDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndPasswortAendern);
            }
            if ((this.onPasswortAendernCompletedDelegate == null)) {
                this.onPasswortAendernCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnPasswortAendernCompleted);
            }
            // Order Nutzerkennung, sPW, sPWNeu matches the indices used in OnBeginPasswortAendern.
            base.InvokeAsync(this.onBeginPasswortAendernDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        sPWNeu}, this.onEndPasswortAendernDelegate, this.onPasswortAendernCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call of ProduktAbonnierenUndAktivierenErweitert. It has the parameters of
        /// ProduktAbonnierenUndAktivieren plus sBenutzername and sKdnr at the end, all passed to
        /// base.Channel in this order.
        /// </summary>
        public string ProduktAbonnierenUndAktivierenErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, string sBenutzername, string sKdnr) {
            return base.Channel.ProduktAbonnierenUndAktivierenErweitert(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, sBenutzername, sKdnr);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginProduktAbonnierenUndAktivierenErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, string sBenutzername, string sKdnr, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginProduktAbonnierenUndAktivierenErweitert(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, sBenutzername, sKdnr, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndProduktAbonnierenUndAktivierenErweitert(System.IAsyncResult result) {
            return base.Channel.EndProduktAbonnierenUndAktivierenErweitert(result);
        }
        
        /// <summary>
        /// Unpacks six values: strings at indices 0, 2, 3, 4 and 5, and the boxed int Nutzerkennung
        /// at index 1. For example, for an Async call with ("P", 3, "x", "y", "u", "k"), index 1
        /// yields 3 and index 5 yields "k".
        /// </summary>
        private System.IAsyncResult OnBeginProduktAbonnierenUndAktivierenErweitert(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            string sZahlungsweise = ((string)(inValues[3]));
            string sBenutzername = ((string)(inValues[4]));
            // sKdnr is the last element. Adding a parameter to the operation would mean extending
            // both this unpacking and the array in the Async method.
            string sKdnr = ((string)(inValues[5]));
            return this.BeginProduktAbonnierenUndAktivierenErweitert(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, sBenutzername, sKdnr, callback, asyncState);
        }
        
        /// <summary>
        /// Packs the End reply into the one-element object array that InvokeAsync carries to the
        /// completed callback.
        /// </summary>
        private object[] OnEndProduktAbonnierenUndAktivierenErweitert(System.IAsyncResult result) {
            string retVal = this.EndProduktAbonnierenUndAktivierenErweitert(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises ProduktAbonnierenUndAktivierenErweitertCompleted with the copied Results, Error,
        /// Cancelled and UserState when a handler is attached.
        /// </summary>
        private void OnProduktAbonnierenUndAktivierenErweitertCompleted(object state) {
            if ((this.ProduktAbonnierenUndAktivierenErweitertCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.ProduktAbonnierenUndAktivierenErweitertCompleted(this, new ProduktAbonnierenUndAktivierenErweitertCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void ProduktAbonnierenUndAktivierenErweitertAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, string sBenutzername, string sKdnr) {
            this.ProduktAbonnierenUndAktivierenErweitertAsync(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, sBenutzername, sKdnr, null);
        }
        
        /// <summary>
        /// Starts the extended call without blocking, creating its three delegate fields on first
        /// use. The outcome arrives through ProduktAbonnierenUndAktivierenErweitertCompleted.
        /// </summary>
        public void ProduktAbonnierenUndAktivierenErweitertAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, string sBenutzername, string sKdnr, object userState) {
            if ((this.onBeginProduktAbonnierenUndAktivierenErweitertDelegate == null)) {
                this.onBeginProduktAbonnierenUndAktivierenErweitertDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginProduktAbonnierenUndAktivierenErweitert);
            }
            if ((this.onEndProduktAbonnierenUndAktivierenErweitertDelegate == null)) {
                this.onEndProduktAbonnierenUndAktivierenErweitertDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndProduktAbonnierenUndAktivierenErweitert);
            }
            if ((this.onProduktAbonnierenUndAktivierenErweitertCompletedDelegate == null)) {
                this.onProduktAbonnierenUndAktivierenErweitertCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnProduktAbonnierenUndAktivierenErweitertCompleted);
            }
            // The six values are packed in parameter order, with the int at index 1.
            // OnBeginProduktAbonnierenUndAktivierenErweitert reads exactly these positions.
            base.InvokeAsync(this.onBeginProduktAbonnierenUndAktivierenErweitertDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW,
                        sZahlungsweise,
                        sBenutzername,
                        sKdnr}, this.onEndProduktAbonnierenUndAktivierenErweitertDelegate, this.onProduktAbonnierenUndAktivierenErweitertCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call of ProduktAbonnierenUndAktivieren with four arguments; the Erweitert and
        /// MultiLiz variants add further parameters to this same list.
        /// </summary>
        public string ProduktAbonnierenUndAktivieren(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise) {
            return base.Channel.ProduktAbonnierenUndAktivieren(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginProduktAbonnierenUndAktivieren(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginProduktAbonnierenUndAktivieren(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndProduktAbonnierenUndAktivieren(System.IAsyncResult result) {
            return base.Channel.EndProduktAbonnierenUndAktivieren(result);
        }
        
        /// <summary>
        /// Mirrors the array from ProduktAbonnierenUndAktivierenAsync: string at index 0, boxed int
        /// at index 1, strings at indices 2 and 3.
        /// </summary>
        private System.IAsyncResult OnBeginProduktAbonnierenUndAktivieren(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            string sZahlungsweise = ((string)(inValues[3]));
            return this.BeginProduktAbonnierenUndAktivieren(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single string reply so that it reaches
        /// OnProduktAbonnierenUndAktivierenCompleted as e.Results.
        /// </summary>
        private object[] OnEndProduktAbonnierenUndAktivieren(System.IAsyncResult result) {
            string retVal = this.EndProduktAbonnierenUndAktivieren(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback, posted through the captured SynchronizationContext. It raises
        /// ProduktAbonnierenUndAktivierenCompleted only when a handler is attached.
        /// </summary>
        private void OnProduktAbonnierenUndAktivierenCompleted(object state) {
            if ((this.ProduktAbonnierenUndAktivierenCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.ProduktAbonnierenUndAktivierenCompleted(this, new ProduktAbonnierenUndAktivierenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void ProduktAbonnierenUndAktivierenAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise) {
            this.ProduktAbonnierenUndAktivierenAsync(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, null);
        }
        
        /// <summary>
        /// Event-based ProduktAbonnierenUndAktivieren: the delegate fields are created once and
        /// reused, and the method returns at once. userState comes back in the event args.
        /// </summary>
        public void ProduktAbonnierenUndAktivierenAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, object userState) {
            if ((this.onBeginProduktAbonnierenUndAktivierenDelegate == null)) {
                this.onBeginProduktAbonnierenUndAktivierenDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginProduktAbonnierenUndAktivieren);
            }
            if ((this.onEndProduktAbonnierenUndAktivierenDelegate == null)) {
                this.onEndProduktAbonnierenUndAktivierenDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndProduktAbonnierenUndAktivieren);
            }
            if ((this.onProduktAbonnierenUndAktivierenCompletedDelegate == null)) {
                this.onProduktAbonnierenUndAktivierenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnProduktAbonnierenUndAktivierenCompleted);
            }
            // The layout sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise must stay aligned
            // with OnBeginProduktAbonnierenUndAktivieren.
            base.InvokeAsync(this.onBeginProduktAbonnierenUndAktivierenDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW,
                        sZahlungsweise}, this.onEndProduktAbonnierenUndAktivierenDelegate, this.onProduktAbonnierenUndAktivierenCompletedDelegate, userState);
        }

        /// <summary>
        /// Blocking call of ProduktAbonnierenUndAktivierenMultiLiz. It adds the int iAnzahlLizenzen
        /// to the parameters of ProduktAbonnierenUndAktivieren and passes it to base.Channel
        /// unchanged, with no range check on the client side.
        /// </summary>
        public string ProduktAbonnierenUndAktivierenMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, int iAnzahlLizenzen) {
            return base.Channel.ProduktAbonnierenUndAktivierenMultiLiz(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, iAnzahlLizenzen);
        }
        
        /// <summary>
        /// APM start for the MultiLiz operation. It returns at once, and callback fires when the
        /// reply is ready; pass the returned IAsyncResult to
        /// EndProduktAbonnierenUndAktivierenMultiLiz.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginProduktAbonnierenUndAktivierenMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, int iAnzahlLizenzen, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginProduktAbonnierenUndAktivierenMultiLiz(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, iAnzahlLizenzen, callback, asyncState);
        }
        
        /// <summary>
        /// Completes a call started by BeginProduktAbonnierenUndAktivierenMultiLiz. It blocks until
        /// the reply is there, rethrows any failure and returns the string reply.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndProduktAbonnierenUndAktivierenMultiLiz(System.IAsyncResult result) {
            return base.Channel.EndProduktAbonnierenUndAktivierenMultiLiz(result);
        }
    }
}
