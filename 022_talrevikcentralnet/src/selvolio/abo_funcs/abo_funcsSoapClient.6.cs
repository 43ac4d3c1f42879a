/*
 * Wraps the remote operations of the abo_funcsSoap contract in a WCF client, usually in three
 * forms: a blocking call, a Begin/End pair that forwards to ClientBase.Channel, and an event-based
 * *Async method. On the event path, an *Async method creates three delegates once, then passes
 * them and an object array of arguments to ClientBase.InvokeAsync. The matching OnBegin method
 * unpacks that array by index and calls Begin. OnEnd calls End and packs the return value (plus
 * the two ref values, where present) into a Results array. The On*Completed method then runs on
 * the synchronization context captured at call time and raises the typed event. The array
 * positions each *Async method writes must match the indexes its OnBegin reads.
 */
namespace talrevik.central.net.selvolio.abo_funcs {
    using System;
    using System.ComponentModel;
    using System.ServiceModel;
    
    
    public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>, talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap {
        
        /// <remarks/>
        public void ProduktAbonnierenUndAktivierenMultiLizAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, int iAnzahlLizenzen) {
            // Forwards with a null userState, so the completed event args carry null as UserState,
            // and overlapping calls started this way cannot be told apart by their state object.
            this.ProduktAbonnierenUndAktivierenMultiLizAsync(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, iAnzahlLizenzen, null);
        }
        
        /// <remarks/>
        public void ProduktAbonnierenUndAktivierenMultiLizAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, int iAnzahlLizenzen, object userState) {
            // The three delegates are created on the first *Async call and kept in fields of this
            // client instance, so later calls reuse them. Each one binds to this instance's
            // private handler for this one operation, so a completion is never routed to another
            // operation's event.
            if ((this.onBeginProduktAbonnierenUndAktivierenMultiLizDelegate == null)) {
                this.onBeginProduktAbonnierenUndAktivierenMultiLizDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginProduktAbonnierenUndAktivierenMultiLiz);
            }
            if ((this.onEndProduktAbonnierenUndAktivierenMultiLizDelegate == null)) {
                this.onEndProduktAbonnierenUndAktivierenMultiLizDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndProduktAbonnierenUndAktivierenMultiLiz);
            }
            // The completion handler is a SendOrPostCallback because InvokeAsync posts it through
            // the synchronization context captured when the call started; from a UI thread the
            // event is therefore raised back on that thread.
            if ((this.onProduktAbonnierenUndAktivierenMultiLizCompletedDelegate == null)) {
                this.onProduktAbonnierenUndAktivierenMultiLizCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnProduktAbonnierenUndAktivierenMultiLizCompleted);
            }
            // InvokeAsync returns at once, and the result arrives only through the completed
            // event. OnBeginProduktAbonnierenUndAktivierenMultiLiz reads this array by position: 0
            // sProduktKuerzel, 1 Nutzerkennung as int, 2 sPW, 3 sZahlungsweise, 4 iAnzahlLizenzen
            // as int. Reordering elements here without changing the casts there throws
            // InvalidCastException or silently swaps strings.
            base.InvokeAsync(this.onBeginProduktAbonnierenUndAktivierenMultiLizDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW,
                        sZahlungsweise,
                        iAnzahlLizenzen}, this.onEndProduktAbonnierenUndAktivierenMultiLizDelegate, this.onProduktAbonnierenUndAktivierenMultiLizCompletedDelegate, userState);
        }

        /// <summary>
        /// ClientBase calls this with the array built by the *Async method. The (int) casts are
        /// unboxing conversions, so they succeed only because indexes 1 and 4 hold boxed ints taken
        /// from int parameters.
        /// </summary>
        private System.IAsyncResult OnBeginProduktAbonnierenUndAktivierenMultiLiz(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            string sZahlungsweise = ((string)(inValues[3]));
            int iAnzahlLizenzen = ((int)(inValues[4]));
            return this.BeginProduktAbonnierenUndAktivierenMultiLiz(sProduktKuerzel, Nutzerkennung, sPW, sZahlungsweise, iAnzahlLizenzen, callback, asyncState);
        }
        
        /// <summary>
        /// Called once the reply has arrived. If End throws, ClientBase catches the exception and
        /// reports it through the event's Error instead of this array. The single element at index
        /// 0 is the string reply.
        /// </summary>
        private object[] OnEndProduktAbonnierenUndAktivierenMultiLiz(System.IAsyncResult result) {
            string retVal = this.EndProduktAbonnierenUndAktivierenMultiLiz(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Does nothing when no handler is attached. The state argument is the
        /// InvokeAsyncCompletedEventArgs built by ClientBase: its Results is the array from OnEnd,
        /// and Error, Cancelled and UserState are copied unchanged into the typed args.
        /// </summary>
        private void OnProduktAbonnierenUndAktivierenMultiLizCompleted(object state) {
            if ((this.ProduktAbonnierenUndAktivierenMultiLizCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.ProduktAbonnierenUndAktivierenMultiLizCompleted(this, new ProduktAbonnierenUndAktivierenMultiLizCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public bool JurionRegistrierung(int mitgliedid, string kdnr, ref int fehler_nr, ref string fehler_meldung) {
            // Blocks the calling thread until the reply arrives. Both ref variables are sent with
            // the request and then overwritten with the values carried by the reply; the bool is
            // the operation's return value.
            return base.Channel.JurionRegistrierung(mitgliedid, kdnr, ref fehler_nr, ref fehler_meldung);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginJurionRegistrierung(int mitgliedid, string kdnr, ref int fehler_nr, ref string fehler_meldung, System.AsyncCallback callback, object asyncState) {
            // The ref values are read when the request starts. The caller must keep the returned
            // IAsyncResult and pass it to the matching End method, which writes the reply's values
            // for both parameters.
            return base.Channel.BeginJurionRegistrierung(mitgliedid, kdnr, ref fehler_nr, ref fehler_meldung, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndJurionRegistrierung(ref int fehler_nr, ref string fehler_meldung, System.IAsyncResult result) {
            // Takes the IAsyncResult from the matching Begin. It blocks if the reply has not yet
            // arrived, then writes the two returned values into the ref arguments and returns the
            // bool result.
            return base.Channel.EndJurionRegistrierung(ref fehler_nr, ref fehler_meldung, result);
        }
        
        /// <summary>
        /// Unpacks four boxed values: 0 mitgliedid as int, 1 kdnr, 2 fehler_nr as int, 3
        /// fehler_meldung. The ref locals are fresh copies, so the variables the caller passed to
        /// the *Async method are never modified.
        /// </summary>
        private System.IAsyncResult OnBeginJurionRegistrierung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int mitgliedid = ((int)(inValues[0]));
            string kdnr = ((string)(inValues[1]));
            int fehler_nr = ((int)(inValues[2]));
            string fehler_meldung = ((string)(inValues[3]));
            return this.BeginJurionRegistrierung(mitgliedid, kdnr, ref fehler_nr, ref fehler_meldung, callback, asyncState);
        }
        
        private object[] OnEndJurionRegistrierung(System.IAsyncResult result) {
            // The ref locals need definite values before they are passed by ref.
            // GetDefaultValueForInitialization returns default(T), here 0 and null, which End then
            // replaces with the reply's values.
            int fehler_nr = base.GetDefaultValueForInitialization<int>();
            string fehler_meldung = base.GetDefaultValueForInitialization<string>();
            bool retVal = this.EndJurionRegistrierung(ref fehler_nr, ref fehler_meldung, result);
            // Layout: index 0 fehler_nr, index 1 fehler_meldung, index 2 the bool return value;
            // the event args receive this array as Results. A reply with fehler_nr 3 and result
            // false therefore arrives as {3, fehler_meldung, false}.
            return new object[] {
                    fehler_nr,
                    fehler_meldung,
                    retVal};
        }
        
        /// <summary>
        /// Wraps the three-element Results array from OnEndJurionRegistrierung in the typed args.
        /// The handler runs on the context captured when the *Async call began.
        /// </summary>
        private void OnJurionRegistrierungCompleted(object state) {
            if ((this.JurionRegistrierungCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.JurionRegistrierungCompleted(this, new JurionRegistrierungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void JurionRegistrierungAsync(int mitgliedid, string kdnr, int fehler_nr, string fehler_meldung) {
            // Forwards with a null userState, like the other short *Async overloads.
            this.JurionRegistrierungAsync(mitgliedid, kdnr, fehler_nr, fehler_meldung, null);
        }
        
        /// <remarks/>
        public void JurionRegistrierungAsync(int mitgliedid, string kdnr, int fehler_nr, string fehler_meldung, object userState) {
            // Unlike the blocking and Begin forms, fehler_nr and fehler_meldung are taken by value
            // here. The values written by the reply reach the caller only through the event's
            // Results, never through these parameters.
            if ((this.onBeginJurionRegistrierungDelegate == null)) {
                this.onBeginJurionRegistrierungDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginJurionRegistrierung);
            }
            if ((this.onEndJurionRegistrierungDelegate == null)) {
                this.onEndJurionRegistrierungDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndJurionRegistrierung);
            }
            if ((this.onJurionRegistrierungCompletedDelegate == null)) {
                this.onJurionRegistrierungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnJurionRegistrierungCompleted);
            }
            // Order must match OnBeginJurionRegistrierung: 0 mitgliedid as int, 1 kdnr, 2
            // fehler_nr as int, 3 fehler_meldung. Swapping the two ints at 0 and 2 would still
            // unbox without error but would send the wrong values.
            base.InvokeAsync(this.onBeginJurionRegistrierungDelegate, new object[] {
                        mitgliedid,
                        kdnr,
                        fehler_nr,
                        fehler_meldung}, this.onEndJurionRegistrierungDelegate, this.onJurionRegistrierungCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string LeseNutzerInfos(string Nutzerkennung_oder_Email, string sPW) {
            // The first argument is a string, so a numeric identifier must already be formatted as
            // text by the caller. The reply string is returned unchanged.
            return base.Channel.LeseNutzerInfos(Nutzerkennung_oder_Email, sPW);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseNutzerInfos(string Nutzerkennung_oder_Email, string sPW, System.AsyncCallback callback, object asyncState) {
            // Starts the request through the channel and returns immediately. The IAsyncResult
            // must later go to EndLeseNutzerInfos to obtain the reply.
            return base.Channel.BeginLeseNutzerInfos(Nutzerkennung_oder_Email, sPW, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseNutzerInfos(System.IAsyncResult result) {
            // Blocks until the reply for the given IAsyncResult has arrived, then returns its
            // string or throws the exception raised by the call.
            return base.Channel.EndLeseNutzerInfos(result);
        }
        
        /// <summary>
        /// Two string slots, 0 Nutzerkennung_oder_Email and 1 sPW. A string cast of a null element
        /// yields null rather than throwing, so null arguments pass through to Begin.
        /// </summary>
        private System.IAsyncResult OnBeginLeseNutzerInfos(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Nutzerkennung_oder_Email = ((string)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            return this.BeginLeseNutzerInfos(Nutzerkennung_oder_Email, sPW, callback, asyncState);
        }
        
        /// <summary>
        /// One-element array holding the reply string at index 0, which the completed event args
        /// receive as Results.
        /// </summary>
        private object[] OnEndLeseNutzerInfos(System.IAsyncResult result) {
            string retVal = this.EndLeseNutzerInfos(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raised on the captured context; does nothing when no handler is attached.
        /// </summary>
        private void OnLeseNutzerInfosCompleted(object state) {
            if ((this.LeseNutzerInfosCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.LeseNutzerInfosCompleted(this, new LeseNutzerInfosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void LeseNutzerInfosAsync(string Nutzerkennung_oder_Email, string sPW) {
            // Forwards with a null userState.
            this.LeseNutzerInfosAsync(Nutzerkennung_oder_Email, sPW, null);
        }
        
        /// <remarks/>
        public void LeseNutzerInfosAsync(string Nutzerkennung_oder_Email, string sPW, object userState) {
            // This operation's own three delegates, created on first use and cached for later
            // calls on this client.
            if ((this.onBeginLeseNutzerInfosDelegate == null)) {
                this.onBeginLeseNutzerInfosDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginLeseNutzerInfos);
            }
            if ((this.onEndLeseNutzerInfosDelegate == null)) {
                this.onEndLeseNutzerInfosDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndLeseNutzerInfos);
            }
            if ((this.onLeseNutzerInfosCompletedDelegate == null)) {
                this.onLeseNutzerInfosCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseNutzerInfosCompleted);
            }
            // Element order 0 Nutzerkennung_oder_Email, 1 sPW; it must match the indexes read in
            // OnBeginLeseNutzerInfos.
            base.InvokeAsync(this.onBeginLeseNutzerInfosDelegate, new object[] {
                        Nutzerkennung_oder_Email,
                        sPW}, this.onEndLeseNutzerInfosDelegate, this.onLeseNutzerInfosCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string LeseNutzerInfosMitKdNr(string Nutzerkennung_oder_Email, string sPW, string sKdNr) {
            // Same shape as LeseNutzerInfos, with a third string sKdNr sent alongside; the reply
            // string is returned unchanged.
            return base.Channel.LeseNutzerInfosMitKdNr(Nutzerkennung_oder_Email, sPW, sKdNr);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseNutzerInfosMitKdNr(string Nutzerkennung_oder_Email, string sPW, string sKdNr, System.AsyncCallback callback, object asyncState) {
            // Returns immediately; pass the IAsyncResult to EndLeseNutzerInfosMitKdNr for the
            // reply.
            return base.Channel.BeginLeseNutzerInfosMitKdNr(Nutzerkennung_oder_Email, sPW, sKdNr, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseNutzerInfosMitKdNr(System.IAsyncResult result) {
            // Blocks until the reply arrives, then returns it or throws the call's exception.
            return base.Channel.EndLeseNutzerInfosMitKdNr(result);
        }
        
        /// <summary>
        /// Three string slots read by position: 0 Nutzerkennung_oder_Email, 1 sPW, 2 sKdNr.
        /// </summary>
        private System.IAsyncResult OnBeginLeseNutzerInfosMitKdNr(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Nutzerkennung_oder_Email = ((string)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sKdNr = ((string)(inValues[2]));
            return this.BeginLeseNutzerInfosMitKdNr(Nutzerkennung_oder_Email, sPW, sKdNr, callback, asyncState);
        }
        
        /// <summary>
        /// Index 0 holds the string reply and becomes Results[0] in the event args.
        /// </summary>
        private object[] OnEndLeseNutzerInfosMitKdNr(System.IAsyncResult result) {
            string retVal = this.EndLeseNutzerInfosMitKdNr(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Copies Results, Error, Cancelled and UserState into the typed args and raises the event
        /// when a handler is attached.
        /// </summary>
        private void OnLeseNutzerInfosMitKdNrCompleted(object state) {
            if ((this.LeseNutzerInfosMitKdNrCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.LeseNutzerInfosMitKdNrCompleted(this, new LeseNutzerInfosMitKdNrCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void LeseNutzerInfosMitKdNrAsync(string Nutzerkennung_oder_Email, string sPW, string sKdNr) {
            // Forwards with a null userState.
            this.LeseNutzerInfosMitKdNrAsync(Nutzerkennung_oder_Email, sPW, sKdNr, null);
        }
        
        /// <remarks/>
        public void LeseNutzerInfosMitKdNrAsync(string Nutzerkennung_oder_Email, string sPW, string sKdNr, object userState) {
            if ((this.onBeginLeseNutzerInfosMitKdNrDelegate == null)) {
                this.onBeginLeseNutzerInfosMitKdNrDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginLeseNutzerInfosMitKdNr);
            }
            if ((this.onEndLeseNutzerInfosMitKdNrDelegate == null)) {
                this.onEndLeseNutzerInfosMitKdNrDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndLeseNutzerInfosMitKdNr);
            }
            if ((this.onLeseNutzerInfosMitKdNrCompletedDelegate == null)) {
                this.onLeseNutzerInfosMitKdNrCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseNutzerInfosMitKdNrCompleted);
            }
            // Order 0 Nutzerkennung_oder_Email, 1 sPW, 2 sKdNr; it must match
            // OnBeginLeseNutzerInfosMitKdNr. Because all three are strings, a swap would not throw
            // and would send the wrong values.
            base.InvokeAsync(this.onBeginLeseNutzerInfosMitKdNrDelegate, new object[] {
                        Nutzerkennung_oder_Email,
                        sPW,
                        sKdNr}, this.onEndLeseNutzerInfosMitKdNrDelegate, this.onLeseNutzerInfosMitKdNrCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string LeseNutzerInfosMitKdNrErweitert2(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, string sGeraeteTyp) {
            // Sends seven strings in this order and returns the reply string unchanged. Its
            // parameter list is that of LeseNutzerInfosMitKdNrErweitert plus sGeraeteTyp.
            return base.Channel.LeseNutzerInfosMitKdNrErweitert2(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName, sGeraeteTyp);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseNutzerInfosMitKdNrErweitert2(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, string sGeraeteTyp, System.AsyncCallback callback, object asyncState) {
            // Returns immediately; the IAsyncResult must go to
            // EndLeseNutzerInfosMitKdNrErweitert2.
            return base.Channel.BeginLeseNutzerInfosMitKdNrErweitert2(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName, sGeraeteTyp, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseNutzerInfosMitKdNrErweitert2(System.IAsyncResult result) {
            // Blocks until the reply arrives, then returns it or throws the call's exception.
            return base.Channel.EndLeseNutzerInfosMitKdNrErweitert2(result);
        }
        
        /// <summary>
        /// Reads indexes 0 to 6 as strings: 0 Nutzerkennung_oder_Email, 1 sPW, 2 sKdNr, 3
        /// sProduktKuerzel, 4 sGeraeteId, 5 sGeraeteName, 6 sGeraeteTyp. A shorter array throws
        /// IndexOutOfRangeException here.
        /// </summary>
        private System.IAsyncResult OnBeginLeseNutzerInfosMitKdNrErweitert2(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Nutzerkennung_oder_Email = ((string)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sKdNr = ((string)(inValues[2]));
            string sProduktKuerzel = ((string)(inValues[3]));
            string sGeraeteId = ((string)(inValues[4]));
            string sGeraeteName = ((string)(inValues[5]));
            string sGeraeteTyp = ((string)(inValues[6]));
            return this.BeginLeseNutzerInfosMitKdNrErweitert2(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName, sGeraeteTyp, callback, asyncState);
        }
        
        /// <summary>
        /// Index 0 holds the string reply.
        /// </summary>
        private object[] OnEndLeseNutzerInfosMitKdNrErweitert2(System.IAsyncResult result) {
            string retVal = this.EndLeseNutzerInfosMitKdNrErweitert2(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises the typed completed event on the captured context when a handler is attached.
        /// </summary>
        private void OnLeseNutzerInfosMitKdNrErweitert2Completed(object state) {
            if ((this.LeseNutzerInfosMitKdNrErweitert2Completed != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.LeseNutzerInfosMitKdNrErweitert2Completed(this, new LeseNutzerInfosMitKdNrErweitert2CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void LeseNutzerInfosMitKdNrErweitert2Async(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, string sGeraeteTyp) {
            // Forwards all seven strings with a null userState.
            this.LeseNutzerInfosMitKdNrErweitert2Async(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName, sGeraeteTyp, null);
        }
        
        /// <remarks/>
        public void LeseNutzerInfosMitKdNrErweitert2Async(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, string sGeraeteTyp, object userState) {
            // Separate cached delegates for this operation; they are independent of the
            // six-parameter variant's delegates.
            if ((this.onBeginLeseNutzerInfosMitKdNrErweitert2Delegate == null)) {
                this.onBeginLeseNutzerInfosMitKdNrErweitert2Delegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginLeseNutzerInfosMitKdNrErweitert2);
            }
            if ((this.onEndLeseNutzerInfosMitKdNrErweitert2Delegate == null)) {
                this.onEndLeseNutzerInfosMitKdNrErweitert2Delegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndLeseNutzerInfosMitKdNrErweitert2);
            }
            if ((this.onLeseNutzerInfosMitKdNrErweitert2CompletedDelegate == null)) {
                this.onLeseNutzerInfosMitKdNrErweitert2CompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseNutzerInfosMitKdNrErweitert2Completed);
            }
            // Seven elements in the exact order OnBeginLeseNutzerInfosMitKdNrErweitert2 reads
            // them. Since every element is a string, a misplacement surfaces only as wrong data,
            // not as a cast error.
            base.InvokeAsync(this.onBeginLeseNutzerInfosMitKdNrErweitert2Delegate, new object[] {
                        Nutzerkennung_oder_Email,
                        sPW,
                        sKdNr,
                        sProduktKuerzel,
                        sGeraeteId,
                        sGeraeteName,
                        sGeraeteTyp}, this.onEndLeseNutzerInfosMitKdNrErweitert2Delegate, this.onLeseNutzerInfosMitKdNrErweitert2CompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string LeseNutzerInfosMitKdNrErweitert(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName) {
            // Six strings, the same leading parameters as the seven-parameter variant but without
            // sGeraeteTyp; the reply string is returned unchanged.
            return base.Channel.LeseNutzerInfosMitKdNrErweitert(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseNutzerInfosMitKdNrErweitert(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, System.AsyncCallback callback, object asyncState) {
            // Returns immediately; pass the IAsyncResult to EndLeseNutzerInfosMitKdNrErweitert.
            return base.Channel.BeginLeseNutzerInfosMitKdNrErweitert(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseNutzerInfosMitKdNrErweitert(System.IAsyncResult result) {
            // Blocks until the reply arrives, then returns it or throws the call's exception.
            return base.Channel.EndLeseNutzerInfosMitKdNrErweitert(result);
        }
        
        /// <summary>
        /// Reads six string slots, 0 to 5, in the same order as the *Async method writes them.
        /// </summary>
        private System.IAsyncResult OnBeginLeseNutzerInfosMitKdNrErweitert(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Nutzerkennung_oder_Email = ((string)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sKdNr = ((string)(inValues[2]));
            string sProduktKuerzel = ((string)(inValues[3]));
            string sGeraeteId = ((string)(inValues[4]));
            string sGeraeteName = ((string)(inValues[5]));
            return this.BeginLeseNutzerInfosMitKdNrErweitert(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName, callback, asyncState);
        }
        
        /// <summary>
        /// Index 0 holds the string reply.
        /// </summary>
        private object[] OnEndLeseNutzerInfosMitKdNrErweitert(System.IAsyncResult result) {
            string retVal = this.EndLeseNutzerInfosMitKdNrErweitert(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Builds the typed args from ClientBase's completion data and raises the event when a
        /// handler is attached.
        /// </summary>
        private void OnLeseNutzerInfosMitKdNrErweitertCompleted(object state) {
            if ((this.LeseNutzerInfosMitKdNrErweitertCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.LeseNutzerInfosMitKdNrErweitertCompleted(this, new LeseNutzerInfosMitKdNrErweitertCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void LeseNutzerInfosMitKdNrErweitertAsync(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName) {
            // Forwards with a null userState.
            this.LeseNutzerInfosMitKdNrErweitertAsync(Nutzerkennung_oder_Email, sPW, sKdNr, sProduktKuerzel, sGeraeteId, sGeraeteName, null);
        }
        
        /// <remarks/>
        public void LeseNutzerInfosMitKdNrErweitertAsync(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, object userState) {
            if ((this.onBeginLeseNutzerInfosMitKdNrErweitertDelegate == null)) {
                this.onBeginLeseNutzerInfosMitKdNrErweitertDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginLeseNutzerInfosMitKdNrErweitert);
            }
            if ((this.onEndLeseNutzerInfosMitKdNrErweitertDelegate == null)) {
                this.onEndLeseNutzerInfosMitKdNrErweitertDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndLeseNutzerInfosMitKdNrErweitert);
            }
            if ((this.onLeseNutzerInfosMitKdNrErweitertCompletedDelegate == null)) {
                this.onLeseNutzerInfosMitKdNrErweitertCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseNutzerInfosMitKdNrErweitertCompleted);
            }
            // Six elements in the order read by OnBeginLeseNutzerInfosMitKdNrErweitert; they must
            // stay in step with those indexes.
            base.InvokeAsync(this.onBeginLeseNutzerInfosMitKdNrErweitertDelegate, new object[] {
                        Nutzerkennung_oder_Email,
                        sPW,
                        sKdNr,
                        sProduktKuerzel,
                        sGeraeteId,
                        sGeraeteName}, this.onEndLeseNutzerInfosMitKdNrErweitertDelegate, this.onLeseNutzerInfosMitKdNrErweitertCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string AboStatusKunde(int Nutzerkennung, string sPW) {
            // Nutzerkennung is an int here, unlike the string identifier of the LeseNutzerInfos
            // family. The string reply is returned unchanged.
            return base.Channel.AboStatusKunde(Nutzerkennung, sPW);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAboStatusKunde(int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState) {
            // Returns immediately; pass the IAsyncResult to EndAboStatusKunde.
            return base.Channel.BeginAboStatusKunde(Nutzerkennung, sPW, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndAboStatusKunde(System.IAsyncResult result) {
            // Blocks until the reply arrives, then returns it or throws the call's exception.
            return base.Channel.EndAboStatusKunde(result);
        }
        
        /// <summary>
        /// Index 0 is unboxed as int and index 1 is cast to string. This works only because
        /// AboStatusKundeAsync boxes an int parameter at position 0.
        /// </summary>
        private System.IAsyncResult OnBeginAboStatusKunde(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            return this.BeginAboStatusKunde(Nutzerkennung, sPW, callback, asyncState);
        }
        
        /// <summary>
        /// Index 0 holds the string reply.
        /// </summary>
        private object[] OnEndAboStatusKunde(System.IAsyncResult result) {
            string retVal = this.EndAboStatusKunde(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises the typed completed event when a handler is attached.
        /// </summary>
        private void OnAboStatusKundeCompleted(object state) {
            if ((this.AboStatusKundeCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AboStatusKundeCompleted(this, new AboStatusKundeCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AboStatusKundeAsync(int Nutzerkennung, string sPW) {
            // Forwards with a null userState.
            this.AboStatusKundeAsync(Nutzerkennung, sPW, null);
        }
        
        /// <remarks/>
        public void AboStatusKundeAsync(int Nutzerkennung, string sPW, object userState) {
            if ((this.onBeginAboStatusKundeDelegate == null)) {
                this.onBeginAboStatusKundeDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginAboStatusKunde);
            }
            if ((this.onEndAboStatusKundeDelegate == null)) {
                this.onEndAboStatusKundeDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndAboStatusKunde);
            }
            if ((this.onAboStatusKundeCompletedDelegate == null)) {
                this.onAboStatusKundeCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAboStatusKundeCompleted);
            }
            // Order 0 Nutzerkennung (boxed int), 1 sPW. Swapping them would make the int unboxing
            // in OnBeginAboStatusKunde throw InvalidCastException.
            base.InvokeAsync(this.onBeginAboStatusKundeDelegate, new object[] {
                        Nutzerkennung,
                        sPW}, this.onEndAboStatusKundeDelegate, this.onAboStatusKundeCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string AlleNutzerInfos(int Nutzerkennung, string sPW) {
            // Takes the same int and string as AboStatusKunde and returns the reply string
            // unchanged.
            return base.Channel.AlleNutzerInfos(Nutzerkennung, sPW);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAlleNutzerInfos(int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState) {
            // Returns immediately; pass the IAsyncResult to EndAlleNutzerInfos.
            return base.Channel.BeginAlleNutzerInfos(Nutzerkennung, sPW, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndAlleNutzerInfos(System.IAsyncResult result) {
            // Blocks until the reply arrives, then returns it or throws the call's exception.
            return base.Channel.EndAlleNutzerInfos(result);
        }
        
        /// <summary>
        /// Unboxes index 0 as int and casts index 1 to string, matching the array built in
        /// AlleNutzerInfosAsync.
        /// </summary>
        private System.IAsyncResult OnBeginAlleNutzerInfos(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            return this.BeginAlleNutzerInfos(Nutzerkennung, sPW, callback, asyncState);
        }
        
        /// <summary>
        /// Index 0 holds the string reply.
        /// </summary>
        private object[] OnEndAlleNutzerInfos(System.IAsyncResult result) {
            string retVal = this.EndAlleNutzerInfos(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises the typed completed event when a handler is attached.
        /// </summary>
        private void OnAlleNutzerInfosCompleted(object state) {
            if ((this.AlleNutzerInfosCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AlleNutzerInfosCompleted(this, new AlleNutzerInfosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AlleNutzerInfosAsync(int Nutzerkennung, string sPW) {
            // Forwards with a null userState.
            this.AlleNutzerInfosAsync(Nutzerkennung, sPW, null);
        }
        
        /// <remarks/>
        public void AlleNutzerInfosAsync(int Nutzerkennung, string sPW, object userState) {
            if ((this.onBeginAlleNutzerInfosDelegate == null)) {
                this.onBeginAlleNutzerInfosDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.BeginOperationDelegate(this.OnBeginAlleNutzerInfos);
            }
            if ((this.onEndAlleNutzerInfosDelegate == null)) {
                this.onEndAlleNutzerInfosDelegate = new System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.EndOperationDelegate(this.OnEndAlleNutzerInfos);
            }
            if ((this.onAlleNutzerInfosCompletedDelegate == null)) {
                this.onAlleNutzerInfosCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAlleNutzerInfosCompleted);
            }
            // Order 0 Nutzerkennung (boxed int), 1 sPW; it must stay in step with
            // OnBeginAlleNutzerInfos.
            base.InvokeAsync(this.onBeginAlleNutzerInfosDelegate, new object[] {
                        Nutzerkennung,
                        sPW}, this.onEndAlleNutzerInfosDelegate, this.onAlleNutzerInfosCompletedDelegate, userState);
        }
        
        /// <remarks/>
        public string AlleNutzerInfosOhneBilddaten(int nutzerkennung, string pw, string produktKuerzel) {
            // Takes an int identifier, a string password and a string product code, in that order,
            // and returns the reply string unchanged.
            return base.Channel.AlleNutzerInfosOhneBilddaten(nutzerkennung, pw, produktKuerzel);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAlleNutzerInfosOhneBilddaten(int nutzerkennung, string pw, string produktKuerzel, System.AsyncCallback callback, object asyncState) {
            // Returns immediately; pass the IAsyncResult to EndAlleNutzerInfosOhneBilddaten.
            return base.Channel.BeginAlleNutzerInfosOhneBilddaten(nutzerkennung, pw, produktKuerzel, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndAlleNutzerInfosOhneBilddaten(System.IAsyncResult result) {
            // Blocks until the reply arrives, then returns it or throws the call's exception.
            return base.Channel.EndAlleNutzerInfosOhneBilddaten(result);
        }
        
        /// <summary>
        /// Index 0 is unboxed as int; indexes 1 and 2 are cast to string. The array must therefore
        /// have at least three elements, with a boxed int first.
        /// </summary>
        private System.IAsyncResult OnBeginAlleNutzerInfosOhneBilddaten(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int nutzerkennung = ((int)(inValues[0]));
            string pw = ((string)(inValues[1]));
            string produktKuerzel = ((string)(inValues[2]));
            return this.BeginAlleNutzerInfosOhneBilddaten(nutzerkennung, pw, produktKuerzel, callback, asyncState);
        }
        
        /// <summary>
        /// Index 0 holds the string reply.
        /// </summary>
        private object[] OnEndAlleNutzerInfosOhneBilddaten(System.IAsyncResult result) {
            string retVal = this.EndAlleNutzerInfosOhneBilddaten(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises the typed completed event on the captured context when a handler is attached.
        /// </summary>
        private void OnAlleNutzerInfosOhneBilddatenCompleted(object state) {
            if ((this.AlleNutzerInfosOhneBilddatenCompleted != null)) {
                System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<talrevik.central.net.selvolio.abo_funcs.abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AlleNutzerInfosOhneBilddatenCompleted(this, new AlleNutzerInfosOhneBilddatenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AlleNutzerInfosOhneBilddatenAsync(int nutzerkennung, string pw, string produktKuerzel) {
            // Forwards to the four-argument overload with a null userState.
            this.AlleNutzerInfosOhneBilddatenAsync(nutzerkennung, pw, produktKuerzel, null);
        }
    }
}
