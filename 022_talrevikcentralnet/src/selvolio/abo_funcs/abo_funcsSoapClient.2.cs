/*
 * Sends calls to a SOAP service through the WCF channel that ClientBase manages, and returns or
 * delivers the service's replies unchanged. Most operations come in three styles: a blocking call,
 * a Begin/End pair using the IAsyncResult pattern, and an XxxAsync method whose result arrives
 * later through an XxxCompleted event. In the event style, XxxAsync creates three delegates on
 * first use, caches them in fields, and passes them to ClientBase.InvokeAsync together with the
 * arguments boxed into an object array. OnBeginXxx unpacks that array by position and calls
 * BeginXxx. OnEndXxx calls EndXxx and packs the reply into a results array. OnXxxCompleted then
 * raises the event with typed args.
 */
namespace talrevik.central.net.selvolio.abo_funcs {
    using System.Xml.Serialization;
    using System;
    using System.ComponentModel;
    
    
    public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<abo_funcsSoap>, abo_funcsSoap {
        
        /// <summary>
        /// These events carry the outcome of event-based calls. In the raisers below, the typed
        /// args are built from the Results, Error, Cancelled and UserState of the
        /// InvokeAsyncCompletedEventArgs that ClientBase supplies. A handler should check Error and
        /// Cancelled before it uses any result. Subscribe before calling the matching Async method,
        /// because the raiser does nothing when no handler is attached.
        /// </summary>
        public event System.EventHandler<LeseProduktInfosCompletedEventArgs> LeseProduktInfosCompleted;
        
        public event System.EventHandler<IstProduktDirektAbonnierbarCompletedEventArgs> IstProduktDirektAbonnierbarCompleted;
        
        public event System.EventHandler<AbonnementEntfernenCompletedEventArgs> AbonnementEntfernenCompleted;
        
        public event System.EventHandler<ProduktAbonnierenUndAktivierenAnderenNutzerCompletedEventArgs> ProduktAbonnierenUndAktivierenAnderenNutzerCompleted;
        
        public event System.EventHandler<ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedEventArgs> ProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompleted;
        
        /// <summary>
        /// Each counting or querying operation has its own event. A handler attached to one event
        /// is never called for another operation's completion, even when the operations look
        /// related.
        /// </summary>
        public event System.EventHandler<AnzahlAbosCompletedEventArgs> AnzahlAbosCompleted;
        
        public event System.EventHandler<AnzahlAktivierungenCompletedEventArgs> AnzahlAktivierungenCompleted;
        
        public event System.EventHandler<EMailKontoACompletedEventArgs> EMailKontoACompleted;
        
        public event System.EventHandler<EMailKontoCompletedEventArgs> EMailKontoCompleted;
        
        public event System.EventHandler<gueltiger_benutzernameCompletedEventArgs> gueltiger_benutzernameCompleted;
        
        public event System.EventHandler<PasswortAendernCompletedEventArgs> PasswortAendernCompleted;
        
        public event System.EventHandler<ProduktAbonnierenUndAktivierenErweitertCompletedEventArgs> ProduktAbonnierenUndAktivierenErweitertCompleted;
        
        public event System.EventHandler<ProduktAbonnierenUndAktivierenCompletedEventArgs> ProduktAbonnierenUndAktivierenCompleted;
        
        public event System.EventHandler<ProduktAbonnierenUndAktivierenMultiLizCompletedEventArgs> ProduktAbonnierenUndAktivierenMultiLizCompleted;
        
        public event System.EventHandler<JurionRegistrierungCompletedEventArgs> JurionRegistrierungCompleted;
        
        public event System.EventHandler<LeseNutzerInfosCompletedEventArgs> LeseNutzerInfosCompleted;
        
        public event System.EventHandler<LeseNutzerInfosMitKdNrCompletedEventArgs> LeseNutzerInfosMitKdNrCompleted;
        
        /// <summary>
        /// The Erweitert2, Erweitert and plain variants are separate events of distinct types. Code
        /// that switches from one variant of the call to another must also move its subscription to
        /// the matching event.
        /// </summary>
        public event System.EventHandler<LeseNutzerInfosMitKdNrErweitert2CompletedEventArgs> LeseNutzerInfosMitKdNrErweitert2Completed;
        
        public event System.EventHandler<LeseNutzerInfosMitKdNrErweitertCompletedEventArgs> LeseNutzerInfosMitKdNrErweitertCompleted;
        
        public event System.EventHandler<AboStatusKundeCompletedEventArgs> AboStatusKundeCompleted;
        
        public event System.EventHandler<AlleNutzerInfosCompletedEventArgs> AlleNutzerInfosCompleted;
        
        public event System.EventHandler<AlleNutzerInfosOhneBilddatenCompletedEventArgs> AlleNutzerInfosOhneBilddatenCompleted;
        
        public event System.EventHandler<AlleNutzerInfosErweitert2CompletedEventArgs> AlleNutzerInfosErweitert2Completed;
        
        public event System.EventHandler<AlleNutzerInfosErweitertCompletedEventArgs> AlleNutzerInfosErweitertCompleted;
        
        public event System.EventHandler<IstDeSyncAktivErweitertCompletedEventArgs> IstDeSyncAktivErweitertCompleted;
        
        public event System.EventHandler<IstDeSyncAktivCompletedEventArgs> IstDeSyncAktivCompleted;
        
        public event System.EventHandler<IstProduktAktivErweitertCompletedEventArgs> IstProduktAktivErweitertCompleted;
        
        public event System.EventHandler<IstProduktAktivCompletedEventArgs> IstProduktAktivCompleted;
        
        public event System.EventHandler<IstProduktAbonniertMultiLizCompletedEventArgs> IstProduktAbonniertMultiLizCompleted;
        
        public event System.EventHandler<IstProduktAbonniertPlusCompletedEventArgs> IstProduktAbonniertPlusCompleted;
        
        public event System.EventHandler<IstProduktAbonniertCompletedEventArgs> IstProduktAbonniertCompleted;
        
        public event System.EventHandler<SetzeKommRechtCompletedEventArgs> SetzeKommRechtCompleted;
        
        public event System.EventHandler<checkDG2WSAVersionInfosCompletedEventArgs> checkDG2WSAVersionInfosCompleted;
        
        public event System.EventHandler<DeSyncACompletedEventArgs> DeSyncACompleted;
        
        public event System.EventHandler<DeSyncCompletedEventArgs> DeSyncCompleted;
        
        public event System.EventHandler<setDG2WSAVersionInfosCompletedEventArgs> setDG2WSAVersionInfosCompleted;
        
        public event System.EventHandler<GetTokenCompletedEventArgs> GetTokenCompleted;
        
        public event System.EventHandler<GetUserinfoByTokenCompletedEventArgs> GetUserinfoByTokenCompleted;
        
        public event System.EventHandler<UserExistsCompletedEventArgs> UserExistsCompleted;
        
        public event System.EventHandler<tblAbonnementsCompletedEventArgs> tblAbonnementsCompleted;
        
        public event System.EventHandler<BenutzernameSpeichernCompletedEventArgs> BenutzernameSpeichernCompleted;
        
        public event System.EventHandler<BenutzernameCompletedEventArgs> BenutzernameCompleted;
        
        public event System.EventHandler<BenutzernameInKanzleiVorhandenCompletedEventArgs> BenutzernameInKanzleiVorhandenCompleted;
        
        public event System.EventHandler<IstPasswortGueltigCompletedEventArgs> IstPasswortGueltigCompleted;
        
        public event System.EventHandler<IstBenutzernameGueltigCompletedEventArgs> IstBenutzernameGueltigCompleted;
        
        public event System.EventHandler<ohne_ungueltige_zeichenCompletedEventArgs> ohne_ungueltige_zeichenCompleted;
        
        public event System.EventHandler<SingleSignOnCompletedEventArgs> SingleSignOnCompleted;
        
        public event System.EventHandler<jurion_zugangsdatenCompletedEventArgs> jurion_zugangsdatenCompleted;
        
        public event System.EventHandler<LeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedEventArgs> LeseBenutzerdatenAusEmaiOderNutzernummerTestCompleted;
        
        public event System.EventHandler<GeraetLoeschenCompletedEventArgs> GeraetLoeschenCompleted;
        
        public event System.EventHandler<GeraetUeberschreibenCompletedEventArgs> GeraetUeberschreibenCompleted;
        
        /// <summary>
        /// The A-suffixed and plain operations, such as DatenpoolLoeschenA and DatenpoolLoeschen,
        /// each raise only their own Completed event. Subscribing to one never delivers the results
        /// of the other.
        /// </summary>
        public event System.EventHandler<DatenpoolLoeschenACompletedEventArgs> DatenpoolLoeschenACompleted;
        
        public event System.EventHandler<DatenpoolLoeschenCompletedEventArgs> DatenpoolLoeschenCompleted;
        
        /// <summary>
        /// This is a blocking call: it sends the five arguments over the channel and waits for the
        /// string reply. A service fault or a communication failure is thrown here as an exception
        /// rather than returned. Unlike DatenpoolRegistrierung below, this variant also sends
        /// DatenpoolKuerzel.
        /// </summary>
        public string DatenpoolRegistrierungA(string kdnr, int mitgliedid, string pw, string DatenpoolName, string DatenpoolKuerzel) {
            return base.Channel.DatenpoolRegistrierungA(kdnr, mitgliedid, pw, DatenpoolName, DatenpoolKuerzel);
        }
        
        /// <summary>
        /// EditorBrowsable(Advanced) keeps the Begin/End pair out of default IntelliSense lists. A
        /// caller who starts with BeginDatenpoolRegistrierungA must later pass the returned
        /// IAsyncResult to EndDatenpoolRegistrierungA to get either the reply or the exception.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDatenpoolRegistrierungA(string kdnr, int mitgliedid, string pw, string DatenpoolName, string DatenpoolKuerzel, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDatenpoolRegistrierungA(kdnr, mitgliedid, pw, DatenpoolName, DatenpoolKuerzel, callback, asyncState);
        }
        
        /// <summary>
        /// Under the IAsyncResult pattern, End waits if the call is still running and rethrows any
        /// failure of the call. It must receive the IAsyncResult that the matching Begin returned.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndDatenpoolRegistrierungA(System.IAsyncResult result) {
            return base.Channel.EndDatenpoolRegistrierungA(result);
        }
        
        /// <summary>
        /// ClientBase.InvokeAsync calls this method with the array built in
        /// DatenpoolRegistrierungAAsync. Indices 0 to 4 must match that array's order. For example,
        /// inValues[1] is mitgliedid boxed as an int, so reordering the array there would make a
        /// cast here throw InvalidCastException.
        /// </summary>
        private System.IAsyncResult OnBeginDatenpoolRegistrierungA(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string kdnr = ((string)(inValues[0]));
            int mitgliedid = ((int)(inValues[1]));
            string pw = ((string)(inValues[2]));
            string DatenpoolName = ((string)(inValues[3]));
            string DatenpoolKuerzel = ((string)(inValues[4]));
            return this.BeginDatenpoolRegistrierungA(kdnr, mitgliedid, pw, DatenpoolName, DatenpoolKuerzel, callback, asyncState);
        }
        
        /// <summary>
        /// ClientBase returns this array as Results on the completion args. Its layout, here one
        /// string at index 0, is what the typed event args read from.
        /// </summary>
        private object[] OnEndDatenpoolRegistrierungA(System.IAsyncResult result) {
            string retVal = this.EndDatenpoolRegistrierungA(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// This runs as the SendOrPostCallback that InvokeAsync posts to the synchronization
        /// context captured when the call started. In a UI application, the handler therefore runs
        /// on the thread that started the call. The state argument is the
        /// InvokeAsyncCompletedEventArgs from ClientBase.
        /// </summary>
        private void OnDatenpoolRegistrierungACompleted(object state) {
            // When no handler is attached, the reply and any error are dropped without notice.
            if ((this.DatenpoolRegistrierungACompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.DatenpoolRegistrierungACompleted(this, new DatenpoolRegistrierungACompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// This overload passes a null userState. Handlers then cannot use e.UserState to tell
        /// apart several calls of this operation running at once.
        /// </summary>
        public void DatenpoolRegistrierungAAsync(string kdnr, int mitgliedid, string pw, string DatenpoolName, string DatenpoolKuerzel) {
            this.DatenpoolRegistrierungAAsync(kdnr, mitgliedid, pw, DatenpoolName, DatenpoolKuerzel, null);
        }
        
        /// <summary>
        /// Returns at once; the result arrives only through DatenpoolRegistrierungACompleted.
        /// userState is passed through unchanged to e.UserState, which lets a handler match each
        /// reply to its call when several calls run at the same time.
        /// </summary>
        public void DatenpoolRegistrierungAAsync(string kdnr, int mitgliedid, string pw, string DatenpoolName, string DatenpoolKuerzel, object userState) {
            // Each of the three delegates is created on the first call and kept in a field, so
            // later calls on this instance reuse the same delegate objects instead of allocating
            // new ones.
            if ((this.onBeginDatenpoolRegistrierungADelegate == null)) {
                this.onBeginDatenpoolRegistrierungADelegate = new BeginOperationDelegate(this.OnBeginDatenpoolRegistrierungA);
            }
            if ((this.onEndDatenpoolRegistrierungADelegate == null)) {
                this.onEndDatenpoolRegistrierungADelegate = new EndOperationDelegate(this.OnEndDatenpoolRegistrierungA);
            }
            if ((this.onDatenpoolRegistrierungACompletedDelegate == null)) {
                this.onDatenpoolRegistrierungACompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDatenpoolRegistrierungACompleted);
            }
            // The arguments are boxed in exactly the order that OnBeginDatenpoolRegistrierungA
            // reads them back. ClientBase starts the call through the begin delegate, runs the end
            // delegate when the call finishes, and posts the completed delegate with the results
            // or the error.
            base.InvokeAsync(this.onBeginDatenpoolRegistrierungADelegate, new object[] {
                        kdnr,
                        mitgliedid,
                        pw,
                        DatenpoolName,
                        DatenpoolKuerzel}, this.onEndDatenpoolRegistrierungADelegate, this.onDatenpoolRegistrierungACompletedDelegate, userState);
        }
        
        /// <summary>
        /// This has the same shape as DatenpoolRegistrierungA but without DatenpoolKuerzel: four
        /// arguments go out and the service's string reply comes back.
        /// </summary>
        public string DatenpoolRegistrierung(string kdnr, int mitgliedid, string pw, string DatenpoolName) {
            return base.Channel.DatenpoolRegistrierung(kdnr, mitgliedid, pw, DatenpoolName);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDatenpoolRegistrierung(string kdnr, int mitgliedid, string pw, string DatenpoolName, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDatenpoolRegistrierung(kdnr, mitgliedid, pw, DatenpoolName, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndDatenpoolRegistrierung(System.IAsyncResult result) {
            return base.Channel.EndDatenpoolRegistrierung(result);
        }
        
        /// <summary>
        /// Unpacks four values from positions 0 to 3, which must match the array built in
        /// DatenpoolRegistrierungAsync. Positions 0, 2 and 3 are cast to string and position 1 is
        /// unboxed as an int.
        /// </summary>
        private System.IAsyncResult OnBeginDatenpoolRegistrierung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string kdnr = ((string)(inValues[0]));
            int mitgliedid = ((int)(inValues[1]));
            string pw = ((string)(inValues[2]));
            string DatenpoolName = ((string)(inValues[3]));
            return this.BeginDatenpoolRegistrierung(kdnr, mitgliedid, pw, DatenpoolName, callback, asyncState);
        }
        
        /// <summary>
        /// The string reply becomes the single entry of the results array, at index 0.
        /// </summary>
        private object[] OnEndDatenpoolRegistrierung(System.IAsyncResult result) {
            string retVal = this.EndDatenpoolRegistrierung(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises DatenpoolRegistrierungCompleted only when a handler is attached, copying the
        /// results, error, cancelled flag and user state into the typed args.
        /// </summary>
        private void OnDatenpoolRegistrierungCompleted(object state) {
            if ((this.DatenpoolRegistrierungCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.DatenpoolRegistrierungCompleted(this, new DatenpoolRegistrierungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void DatenpoolRegistrierungAsync(string kdnr, int mitgliedid, string pw, string DatenpoolName) {
            this.DatenpoolRegistrierungAsync(kdnr, mitgliedid, pw, DatenpoolName, null);
        }
        
        /// <summary>
        /// This works like DatenpoolRegistrierungAAsync but with its own cached delegates and a
        /// four-element array. The two operations never share delegates or events.
        /// </summary>
        public void DatenpoolRegistrierungAsync(string kdnr, int mitgliedid, string pw, string DatenpoolName, object userState) {
            if ((this.onBeginDatenpoolRegistrierungDelegate == null)) {
                this.onBeginDatenpoolRegistrierungDelegate = new BeginOperationDelegate(this.OnBeginDatenpoolRegistrierung);
            }
            if ((this.onEndDatenpoolRegistrierungDelegate == null)) {
                this.onEndDatenpoolRegistrierungDelegate = new EndOperationDelegate(this.OnEndDatenpoolRegistrierung);
            }
            if ((this.onDatenpoolRegistrierungCompletedDelegate == null)) {
                this.onDatenpoolRegistrierungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDatenpoolRegistrierungCompleted);
            }
            base.InvokeAsync(this.onBeginDatenpoolRegistrierungDelegate, new object[] {
                        kdnr,
                        mitgliedid,
                        pw,
                        DatenpoolName}, this.onEndDatenpoolRegistrierungDelegate, this.onDatenpoolRegistrierungCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Both aktion and Nutzerkennung are passed through as plain ints. This client gives aktion
        /// no meaning and sends whatever value the caller supplies.
        /// </summary>
        public string ProduktAktivierung(string sProduktkuerzel, int Nutzerkennung, string sPW, int aktion, string Anwendung) {
            return base.Channel.ProduktAktivierung(sProduktkuerzel, Nutzerkennung, sPW, aktion, Anwendung);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginProduktAktivierung(string sProduktkuerzel, int Nutzerkennung, string sPW, int aktion, string Anwendung, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginProduktAktivierung(sProduktkuerzel, Nutzerkennung, sPW, aktion, Anwendung, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndProduktAktivierung(System.IAsyncResult result) {
            return base.Channel.EndProduktAktivierung(result);
        }
        
        /// <summary>
        /// inValues[1] and inValues[3] are unboxed as int, so both must have been boxed from int
        /// values. Unboxing a boxed long or short as int throws InvalidCastException. Here the
        /// array comes from ProduktAktivierungAsync, whose parameters are typed int, so the casts
        /// hold.
        /// </summary>
        private System.IAsyncResult OnBeginProduktAktivierung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktkuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            int aktion = ((int)(inValues[3]));
            string Anwendung = ((string)(inValues[4]));
            return this.BeginProduktAktivierung(sProduktkuerzel, Nutzerkennung, sPW, aktion, Anwendung, callback, asyncState);
        }
        
        private object[] OnEndProduktAktivierung(System.IAsyncResult result) {
            string retVal = this.EndProduktAktivierung(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Copies the completion data into ProduktAktivierungCompletedEventArgs. A handler reading
        /// the result of a failed call should look at Error first.
        /// </summary>
        private void OnProduktAktivierungCompleted(object state) {
            if ((this.ProduktAktivierungCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.ProduktAktivierungCompleted(this, new ProduktAktivierungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void ProduktAktivierungAsync(string sProduktkuerzel, int Nutzerkennung, string sPW, int aktion, string Anwendung) {
            this.ProduktAktivierungAsync(sProduktkuerzel, Nutzerkennung, sPW, aktion, Anwendung, null);
        }
        
        /// <summary>
        /// Event-based start of ProduktAktivierung. The five arguments are boxed in parameter
        /// order, and OnBeginProduktAktivierung reads them back by index.
        /// </summary>
        public void ProduktAktivierungAsync(string sProduktkuerzel, int Nutzerkennung, string sPW, int aktion, string Anwendung, object userState) {
            if ((this.onBeginProduktAktivierungDelegate == null)) {
                this.onBeginProduktAktivierungDelegate = new BeginOperationDelegate(this.OnBeginProduktAktivierung);
            }
            if ((this.onEndProduktAktivierungDelegate == null)) {
                this.onEndProduktAktivierungDelegate = new EndOperationDelegate(this.OnEndProduktAktivierung);
            }
            if ((this.onProduktAktivierungCompletedDelegate == null)) {
                this.onProduktAktivierungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnProduktAktivierungCompleted);
            }
            base.InvokeAsync(this.onBeginProduktAktivierungDelegate, new object[] {
                        sProduktkuerzel,
                        Nutzerkennung,
                        sPW,
                        aktion,
                        Anwendung}, this.onEndProduktAktivierungDelegate, this.onProduktAktivierungCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Returns the service's bool reply directly. A bool reply cannot be null, so a failed call
        /// shows up only as an exception, not as a special return value.
        /// </summary>
        public bool IstTestKdNr(string kdnr) {
            return base.Channel.IstTestKdNr(kdnr);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstTestKdNr(string kdnr, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstTestKdNr(kdnr, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndIstTestKdNr(System.IAsyncResult result) {
            return base.Channel.EndIstTestKdNr(result);
        }
        
        /// <summary>
        /// One argument travels in the array, at index 0.
        /// </summary>
        private System.IAsyncResult OnBeginIstTestKdNr(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string kdnr = ((string)(inValues[0]));
            return this.BeginIstTestKdNr(kdnr, callback, asyncState);
        }
        
        /// <summary>
        /// The bool reply is boxed into a one-element results array.
        /// </summary>
        private object[] OnEndIstTestKdNr(System.IAsyncResult result) {
            bool retVal = this.EndIstTestKdNr(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstTestKdNrCompleted(object state) {
            if ((this.IstTestKdNrCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.IstTestKdNrCompleted(this, new IstTestKdNrCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstTestKdNrAsync(string kdnr) {
            this.IstTestKdNrAsync(kdnr, null);
        }
        
        /// <summary>
        /// The same lazy delegate setup as the other operations. Only kdnr is packed into the
        /// argument array.
        /// </summary>
        public void IstTestKdNrAsync(string kdnr, object userState) {
            if ((this.onBeginIstTestKdNrDelegate == null)) {
                this.onBeginIstTestKdNrDelegate = new BeginOperationDelegate(this.OnBeginIstTestKdNr);
            }
            if ((this.onEndIstTestKdNrDelegate == null)) {
                this.onEndIstTestKdNrDelegate = new EndOperationDelegate(this.OnEndIstTestKdNr);
            }
            if ((this.onIstTestKdNrCompletedDelegate == null)) {
                this.onIstTestKdNrCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstTestKdNrCompleted);
            }
            base.InvokeAsync(this.onBeginIstTestKdNrDelegate, new object[] {
                        kdnr}, this.onEndIstTestKdNrDelegate, this.onIstTestKdNrCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Returns the service's int reply. Jahrgang and WebservicePassword are sent as given,
        /// without checks on this side.
        /// </summary>
        public int NeueKundennummer(int Jahrgang, string WebservicePassword) {
            return base.Channel.NeueKundennummer(Jahrgang, WebservicePassword);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginNeueKundennummer(int Jahrgang, string WebservicePassword, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginNeueKundennummer(Jahrgang, WebservicePassword, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int EndNeueKundennummer(System.IAsyncResult result) {
            return base.Channel.EndNeueKundennummer(result);
        }
        
        /// <summary>
        /// Index 0 holds Jahrgang unboxed as an int and index 1 holds WebservicePassword, matching
        /// the order in NeueKundennummerAsync.
        /// </summary>
        private System.IAsyncResult OnBeginNeueKundennummer(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Jahrgang = ((int)(inValues[0]));
            string WebservicePassword = ((string)(inValues[1]));
            return this.BeginNeueKundennummer(Jahrgang, WebservicePassword, callback, asyncState);
        }
        
        /// <summary>
        /// The int reply is boxed into a one-element results array for the completed event.
        /// </summary>
        private object[] OnEndNeueKundennummer(System.IAsyncResult result) {
            int retVal = this.EndNeueKundennummer(result);
            return new object[] {
                    retVal};
        }
        
        private void OnNeueKundennummerCompleted(object state) {
            if ((this.NeueKundennummerCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.NeueKundennummerCompleted(this, new NeueKundennummerCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void NeueKundennummerAsync(int Jahrgang, string WebservicePassword) {
            this.NeueKundennummerAsync(Jahrgang, WebservicePassword, null);
        }
        
        /// <summary>
        /// Event-based start of NeueKundennummer. The reply is available only inside a
        /// NeueKundennummerCompleted handler.
        /// </summary>
        public void NeueKundennummerAsync(int Jahrgang, string WebservicePassword, object userState) {
            if ((this.onBeginNeueKundennummerDelegate == null)) {
                this.onBeginNeueKundennummerDelegate = new BeginOperationDelegate(this.OnBeginNeueKundennummer);
            }
            if ((this.onEndNeueKundennummerDelegate == null)) {
                this.onEndNeueKundennummerDelegate = new EndOperationDelegate(this.OnEndNeueKundennummer);
            }
            if ((this.onNeueKundennummerCompletedDelegate == null)) {
                this.onNeueKundennummerCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnNeueKundennummerCompleted);
            }
            base.InvokeAsync(this.onBeginNeueKundennummerDelegate, new object[] {
                        Jahrgang,
                        WebservicePassword}, this.onEndNeueKundennummerDelegate, this.onNeueKundennummerCompletedDelegate, userState);
        }
        
        /// <summary>
        /// ausgabe is a ref parameter: its current value is sent to the service, and the reply's
        /// output value overwrites it, in addition to the bool that is returned.
        /// </summary>
        public bool seitenberechtigung(string cid, string kenn, string pfad, ref string ausgabe) {
            return base.Channel.seitenberechtigung(cid, kenn, pfad, ref ausgabe);
        }
        
        /// <summary>
        /// Begin takes ausgabe by ref only to send its current value. The reply's value is written
        /// later, when Endseitenberechtigung is called.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult Beginseitenberechtigung(string cid, string kenn, string pfad, ref string ausgabe, System.AsyncCallback callback, object asyncState) {
            return base.Channel.Beginseitenberechtigung(cid, kenn, pfad, ref ausgabe, callback, asyncState);
        }
        
        /// <summary>
        /// End receives ausgabe by ref and fills it with the reply's output value, then returns the
        /// bool result. The ref parameter comes first here, before the IAsyncResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool Endseitenberechtigung(ref string ausgabe, System.IAsyncResult result) {
            return base.Channel.Endseitenberechtigung(ref ausgabe, result);
        }
        
        /// <summary>
        /// The ref argument arrives in the array as a plain value at index 3. The begin call
        /// therefore works on a local copy, and the caller's variable is never changed.
        /// </summary>
        private System.IAsyncResult OnBeginseitenberechtigung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string cid = ((string)(inValues[0]));
            string kenn = ((string)(inValues[1]));
            string pfad = ((string)(inValues[2]));
            string ausgabe = ((string)(inValues[3]));
            return this.Beginseitenberechtigung(cid, kenn, pfad, ref ausgabe, callback, asyncState);
        }
        
        private object[] OnEndseitenberechtigung(System.IAsyncResult result) {
            // The local starts at default(string), which is null, so it is definitely assigned
            // before it is passed by ref. End then overwrites it with the reply's value.
            string ausgabe = this.GetDefaultValueForInitialization<string>();
            bool retVal = this.Endseitenberechtigung(ref ausgabe, result);
            // The results array has two entries here: index 0 is the updated ausgabe and index 1
            // is the bool return value. Code reading Results must use this order.
            return new object[] {
                    ausgabe,
                    retVal};
        }
        
        /// <summary>
        /// For this operation, e.Results holds both the output string and the bool, not just a
        /// single value.
        /// </summary>
        private void OnseitenberechtigungCompleted(object state) {
            if ((this.seitenberechtigungCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.seitenberechtigungCompleted(this, new seitenberechtigungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// ausgabe is taken by value here. The updated value comes back only in the completed
        /// event's results, never through this argument.
        /// </summary>
        public void seitenberechtigungAsync(string cid, string kenn, string pfad, string ausgabe) {
            this.seitenberechtigungAsync(cid, kenn, pfad, ausgabe, null);
        }
        
        /// <summary>
        /// The array puts ausgabe last, at index 3, which is where OnBeginseitenberechtigung
        /// expects it.
        /// </summary>
        public void seitenberechtigungAsync(string cid, string kenn, string pfad, string ausgabe, object userState) {
            if ((this.onBeginseitenberechtigungDelegate == null)) {
                this.onBeginseitenberechtigungDelegate = new BeginOperationDelegate(this.OnBeginseitenberechtigung);
            }
            if ((this.onEndseitenberechtigungDelegate == null)) {
                this.onEndseitenberechtigungDelegate = new EndOperationDelegate(this.OnEndseitenberechtigung);
            }
            if ((this.onseitenberechtigungCompletedDelegate == null)) {
                this.onseitenberechtigungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnseitenberechtigungCompleted);
            }
            base.InvokeAsync(this.onBeginseitenberechtigungDelegate, new object[] {
                        cid,
                        kenn,
                        pfad,
                        ausgabe}, this.onEndseitenberechtigungDelegate, this.onseitenberechtigungCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends an email address and an int account number and returns the service's string reply
        /// unchanged. This client does not check or change either value.
        /// </summary>
        public string PasswortVergessen(string emailAdresse, int benutzerkennung) {
            return base.Channel.PasswortVergessen(emailAdresse, benutzerkennung);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginPasswortVergessen(string emailAdresse, int benutzerkennung, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginPasswortVergessen(emailAdresse, benutzerkennung, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndPasswortVergessen(System.IAsyncResult result) {
            return base.Channel.EndPasswortVergessen(result);
        }
        
        /// <summary>
        /// Index 0 is emailAdresse as a string and index 1 is benutzerkennung unboxed as an int.
        /// </summary>
        private System.IAsyncResult OnBeginPasswortVergessen(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string emailAdresse = ((string)(inValues[0]));
            int benutzerkennung = ((int)(inValues[1]));
            return this.BeginPasswortVergessen(emailAdresse, benutzerkennung, callback, asyncState);
        }
        
        private object[] OnEndPasswortVergessen(System.IAsyncResult result) {
            string retVal = this.EndPasswortVergessen(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// The string reply reaches the handler through PasswortVergessenCompletedEventArgs,
        /// together with any error from the call.
        /// </summary>
        private void OnPasswortVergessenCompleted(object state) {
            if ((this.PasswortVergessenCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.PasswortVergessenCompleted(this, new PasswortVergessenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void PasswortVergessenAsync(string emailAdresse, int benutzerkennung) {
            this.PasswortVergessenAsync(emailAdresse, benutzerkennung, null);
        }
        
        /// <summary>
        /// Event-based start of PasswortVergessen. It uses its own set of cached delegates,
        /// separate from every other operation.
        /// </summary>
        public void PasswortVergessenAsync(string emailAdresse, int benutzerkennung, object userState) {
            if ((this.onBeginPasswortVergessenDelegate == null)) {
                this.onBeginPasswortVergessenDelegate = new BeginOperationDelegate(this.OnBeginPasswortVergessen);
            }
            if ((this.onEndPasswortVergessenDelegate == null)) {
                this.onEndPasswortVergessenDelegate = new EndOperationDelegate(this.OnEndPasswortVergessen);
            }
            if ((this.onPasswortVergessenCompletedDelegate == null)) {
                this.onPasswortVergessenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnPasswortVergessenCompleted);
            }
            base.InvokeAsync(this.onBeginPasswortVergessenDelegate, new object[] {
                        emailAdresse,
                        benutzerkennung}, this.onEndPasswortVergessenDelegate, this.onPasswortVergessenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends two strings and returns the service's string reply.
        /// </summary>
        public string LeseKommentarDaten(string ueberschrift, string beschreibung) {
            return base.Channel.LeseKommentarDaten(ueberschrift, beschreibung);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseKommentarDaten(string ueberschrift, string beschreibung, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLeseKommentarDaten(ueberschrift, beschreibung, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseKommentarDaten(System.IAsyncResult result) {
            return base.Channel.EndLeseKommentarDaten(result);
        }
        
        /// <summary>
        /// The two string arguments are read back from indices 0 and 1, in the order
        /// LeseKommentarDatenAsync packed them.
        /// </summary>
        private System.IAsyncResult OnBeginLeseKommentarDaten(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ueberschrift = ((string)(inValues[0]));
            string beschreibung = ((string)(inValues[1]));
            return this.BeginLeseKommentarDaten(ueberschrift, beschreibung, callback, asyncState);
        }
        
        private object[] OnEndLeseKommentarDaten(System.IAsyncResult result) {
            string retVal = this.EndLeseKommentarDaten(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises LeseKommentarDatenCompleted with the one-element results array built in
        /// OnEndLeseKommentarDaten.
        /// </summary>
        private void OnLeseKommentarDatenCompleted(object state) {
            if ((this.LeseKommentarDatenCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.LeseKommentarDatenCompleted(this, new LeseKommentarDatenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void LeseKommentarDatenAsync(string ueberschrift, string beschreibung) {
            this.LeseKommentarDatenAsync(ueberschrift, beschreibung, null);
        }
        
        /// <summary>
        /// Event-based start of LeseKommentarDaten. The call returns at once and the result is
        /// delivered through the event on the captured synchronization context.
        /// </summary>
        public void LeseKommentarDatenAsync(string ueberschrift, string beschreibung, object userState) {
            if ((this.onBeginLeseKommentarDatenDelegate == null)) {
                this.onBeginLeseKommentarDatenDelegate = new BeginOperationDelegate(this.OnBeginLeseKommentarDaten);
            }
            if ((this.onEndLeseKommentarDatenDelegate == null)) {
                this.onEndLeseKommentarDatenDelegate = new EndOperationDelegate(this.OnEndLeseKommentarDaten);
            }
            if ((this.onLeseKommentarDatenCompletedDelegate == null)) {
                this.onLeseKommentarDatenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseKommentarDatenCompleted);
            }
            base.InvokeAsync(this.onBeginLeseKommentarDatenDelegate, new object[] {
                        ueberschrift,
                        beschreibung}, this.onEndLeseKommentarDatenDelegate, this.onLeseKommentarDatenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// This is a blocking call that sends an int account number and a password string and
        /// returns the service's string reply. Failures are thrown as exceptions.
        /// </summary>
        public string LeseWebakteInfos(int nutzerkennung, string pw) {
            return base.Channel.LeseWebakteInfos(nutzerkennung, pw);
        }
        
        /// <summary>
        /// Starts LeseWebakteInfos without blocking. Under the IAsyncResult pattern, callback runs
        /// when the call completes, and asyncState is available to it through the result's
        /// AsyncState property.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseWebakteInfos(int nutzerkennung, string pw, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLeseWebakteInfos(nutzerkennung, pw, callback, asyncState);
        }
    }
}
