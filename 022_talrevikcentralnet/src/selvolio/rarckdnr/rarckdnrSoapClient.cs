/*
 * Exposes every operation of the rarckdnrSoap service contract to callers in three forms, all
 * running over the one channel that ClientBase manages: a blocking call, a Begin/End pair, and an
 * event-based Async method. The blocking and Begin/End members pass their arguments straight to
 * base.Channel. Each Async member packs its arguments into an object array and gives
 * ClientBase.InvokeAsync three delegates. The OnBegin method unpacks that array by index and calls
 * Begin; the OnEnd method calls End and wraps the result in a one-element array; the
 * On...Completed callback raises the matching public event. Besides ClientBase's own state, the
 * instance holds only those cached delegates and the event handlers.
 */
namespace talrevik.central.net.selvolio.rarckdnr {
    using System.Diagnostics;
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.ServiceModel;    
    using System.Xml.Serialization;


    /// <summary>
    /// Client proxy for the rarckdnrSoap contract. It derives from ClientBase&lt;rarckdnrSoap&gt;
    /// and also implements that interface, so code written against the interface can take this
    /// class or a substitute. DebuggerStepThrough makes the debugger step over these members, so
    /// breakpoints belong in callers or in event handlers. Whoever creates an instance owns the
    /// channel behind it and is the one to close or abort it.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class rarckdnrSoapClient : System.ServiceModel.ClientBase<rarckdnrSoap>, rarckdnrSoap {
        
        /// <summary>
        /// Cached Begin delegate for GetOKAsync. It is null until the first GetOKAsync call on this
        /// instance and is reused after that. It wraps OnBeginGetOK, which InvokeAsync calls with
        /// the packed argument array to start the request.
        /// </summary>
        private BeginOperationDelegate onBeginGetOKDelegate;
        
        /// <summary>
        /// Wraps OnEndGetOK. InvokeAsync calls it once the reply is ready, turning the channel
        /// result into the object array that later appears as e.Results.
        /// </summary>
        private EndOperationDelegate onEndGetOKDelegate;
        
        /// <summary>
        /// Wraps OnGetOKCompleted. InvokeAsync posts it through the synchronization context
        /// captured when GetOKAsync was called, so GetOKCompleted fires on that context (a UI
        /// thread, for example) rather than on an I/O thread.
        /// </summary>
        private System.Threading.SendOrPostCallback onGetOKCompletedDelegate;
        
        /// <summary>
        /// Delegate trio for holePreisAusJuraStoreAsync, filled in lazily like the GetOK trio. All
        /// three stay null while only the blocking or Begin/End forms are used.
        /// </summary>
        private BeginOperationDelegate onBeginholePreisAusJuraStoreDelegate;
        
        private EndOperationDelegate onEndholePreisAusJuraStoreDelegate;
        
        private System.Threading.SendOrPostCallback onholePreisAusJuraStoreCompletedDelegate;
        
        /// <summary>
        /// Lazily created delegates for getRaeUserNameKdNrAsync. They are assigned on first use and
        /// then shared by every later call on this client.
        /// </summary>
        private BeginOperationDelegate onBegingetRaeUserNameKdNrDelegate;
        
        private EndOperationDelegate onEndgetRaeUserNameKdNrDelegate;
        
        private System.Threading.SendOrPostCallback ongetRaeUserNameKdNrCompletedDelegate;
        
        /// <summary>
        /// Cached delegates for JurasoftNeuregistrierungAsync. Its nine-entry argument array goes
        /// through them.
        /// </summary>
        private BeginOperationDelegate onBeginJurasoftNeuregistrierungDelegate;
        
        private EndOperationDelegate onEndJurasoftNeuregistrierungDelegate;
        
        private System.Threading.SendOrPostCallback onJurasoftNeuregistrierungCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for setMediathekCounterAsync, created on its first call.
        /// </summary>
        private BeginOperationDelegate onBeginsetMediathekCounterDelegate;
        
        private EndOperationDelegate onEndsetMediathekCounterDelegate;
        
        private System.Threading.SendOrPostCallback onsetMediathekCounterCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for setzeBankdatenKdNrAsync. It is distinct from the setzeBankdaten trio
        /// below, even though the operation names overlap.
        /// </summary>
        private BeginOperationDelegate onBeginsetzeBankdatenKdNrDelegate;
        
        private EndOperationDelegate onEndsetzeBankdatenKdNrDelegate;
        
        private System.Threading.SendOrPostCallback onsetzeBankdatenKdNrCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for setzeBankdatenAsync, whose array starts with an int instead of a
        /// string.
        /// </summary>
        private BeginOperationDelegate onBeginsetzeBankdatenDelegate;
        
        private EndOperationDelegate onEndsetzeBankdatenDelegate;
        
        private System.Threading.SendOrPostCallback onsetzeBankdatenCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for holeBankdatenKdNrAsync.
        /// </summary>
        private BeginOperationDelegate onBeginholeBankdatenKdNrDelegate;
        
        private EndOperationDelegate onEndholeBankdatenKdNrDelegate;
        
        private System.Threading.SendOrPostCallback onholeBankdatenKdNrCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for holeBankdatenAsync.
        /// </summary>
        private BeginOperationDelegate onBeginholeBankdatenDelegate;
        
        private EndOperationDelegate onEndholeBankdatenDelegate;
        
        private System.Threading.SendOrPostCallback onholeBankdatenCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for getRaeUserNameAsync. It is separate from the getRaeUserNameKdNr trio.
        /// </summary>
        private BeginOperationDelegate onBegingetRaeUserNameDelegate;
        
        private EndOperationDelegate onEndgetRaeUserNameDelegate;
        
        private System.Threading.SendOrPostCallback ongetRaeUserNameCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for setzeSClipRechtAsync, whose End delegate yields a long.
        /// </summary>
        private BeginOperationDelegate onBeginsetzeSClipRechtDelegate;
        
        private EndOperationDelegate onEndsetzeSClipRechtDelegate;
        
        private System.Threading.SendOrPostCallback onsetzeSClipRechtCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for setzeJuraStoreProduktAsync, whose End delegate also yields a long.
        /// </summary>
        private BeginOperationDelegate onBeginsetzeJuraStoreProduktDelegate;
        
        private EndOperationDelegate onEndsetzeJuraStoreProduktDelegate;
        
        private System.Threading.SendOrPostCallback onsetzeJuraStoreProduktCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for checkAW100LizenzAsync.
        /// </summary>
        private BeginOperationDelegate onBegincheckAW100LizenzDelegate;
        
        private EndOperationDelegate onEndcheckAW100LizenzDelegate;
        
        private System.Threading.SendOrPostCallback oncheckAW100LizenzCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for getAnzahlAW100LizenzenAsync.
        /// </summary>
        private BeginOperationDelegate onBegingetAnzahlAW100LizenzenDelegate;
        
        private EndOperationDelegate onEndgetAnzahlAW100LizenzenDelegate;
        
        private System.Threading.SendOrPostCallback ongetAnzahlAW100LizenzenCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for getDownloadStatusAsync.
        /// </summary>
        private BeginOperationDelegate onBegingetDownloadStatusDelegate;
        
        private EndOperationDelegate onEndgetDownloadStatusDelegate;
        
        private System.Threading.SendOrPostCallback ongetDownloadStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for setDownloadStatusAsync. It shares the argument layout of
        /// getDownloadStatus but has a different result type.
        /// </summary>
        private BeginOperationDelegate onBeginsetDownloadStatusDelegate;
        
        private EndOperationDelegate onEndsetDownloadStatusDelegate;
        
        private System.Threading.SendOrPostCallback onsetDownloadStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for setzeRAEPostStatusAsync.
        /// </summary>
        private BeginOperationDelegate onBeginsetzeRAEPostStatusDelegate;
        
        private EndOperationDelegate onEndsetzeRAEPostStatusDelegate;
        
        private System.Threading.SendOrPostCallback onsetzeRAEPostStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for holeRAEPostStatusAsync.
        /// </summary>
        private BeginOperationDelegate onBeginholeRAEPostStatusDelegate;
        
        private EndOperationDelegate onEndholeRAEPostStatusDelegate;
        
        private System.Threading.SendOrPostCallback onholeRAEPostStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for holeRARCBenutzerDatenPerKdNrAsync.
        /// </summary>
        private BeginOperationDelegate onBeginholeRARCBenutzerDatenPerKdNrDelegate;
        
        private EndOperationDelegate onEndholeRARCBenutzerDatenPerKdNrDelegate;
        
        private System.Threading.SendOrPostCallback onholeRARCBenutzerDatenPerKdNrCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for holeRARCBenutzerDatenAsync.
        /// </summary>
        private BeginOperationDelegate onBeginholeRARCBenutzerDatenDelegate;
        
        private EndOperationDelegate onEndholeRARCBenutzerDatenDelegate;
        
        private System.Threading.SendOrPostCallback onholeRARCBenutzerDatenCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for holeRARCBenutzerdatenPerCIDAsync. The lower-case "daten" in the name
        /// must match the contract member exactly.
        /// </summary>
        private BeginOperationDelegate onBeginholeRARCBenutzerdatenPerCIDDelegate;
        
        private EndOperationDelegate onEndholeRARCBenutzerdatenPerCIDDelegate;
        
        private System.Threading.SendOrPostCallback onholeRARCBenutzerdatenPerCIDCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for GetDataAsync, whose End delegate carries a DataSet.
        /// </summary>
        private BeginOperationDelegate onBeginGetDataDelegate;
        
        private EndOperationDelegate onEndGetDataDelegate;
        
        private System.Threading.SendOrPostCallback onGetDataCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for GetTestAsync.
        /// </summary>
        private BeginOperationDelegate onBeginGetTestDelegate;
        
        private EndOperationDelegate onEndGetTestDelegate;
        
        private System.Threading.SendOrPostCallback onGetTestCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for GetDataKennungAsync.
        /// </summary>
        private BeginOperationDelegate onBeginGetDataKennungDelegate;
        
        private EndOperationDelegate onEndGetDataKennungDelegate;
        
        private System.Threading.SendOrPostCallback onGetDataKennungCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for getSClipGroupUserAsync, whose End delegate carries an XmlNode.
        /// </summary>
        private BeginOperationDelegate onBegingetSClipGroupUserDelegate;
        
        private EndOperationDelegate onEndgetSClipGroupUserDelegate;
        
        private System.Threading.SendOrPostCallback ongetSClipGroupUserCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for getSClipProduktStatusAsync.
        /// </summary>
        private BeginOperationDelegate onBegingetSClipProduktStatusDelegate;
        
        private EndOperationDelegate onEndgetSClipProduktStatusDelegate;
        
        private System.Threading.SendOrPostCallback ongetSClipProduktStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for checkSClipStatusAsync.
        /// </summary>
        private BeginOperationDelegate onBegincheckSClipStatusDelegate;
        
        private EndOperationDelegate onEndcheckSClipStatusDelegate;
        
        private System.Threading.SendOrPostCallback oncheckSClipStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for AvvStatusAsync.
        /// </summary>
        private BeginOperationDelegate onBeginAvvStatusDelegate;
        
        private EndOperationDelegate onEndAvvStatusDelegate;
        
        private System.Threading.SendOrPostCallback onAvvStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for istRechercheProduktErlaubtAsync.
        /// </summary>
        private BeginOperationDelegate onBeginistRechercheProduktErlaubtDelegate;
        
        private EndOperationDelegate onEndistRechercheProduktErlaubtDelegate;
        
        private System.Threading.SendOrPostCallback onistRechercheProduktErlaubtCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for HoleBenutzerStatusAsync.
        /// </summary>
        private BeginOperationDelegate onBeginHoleBenutzerStatusDelegate;
        
        private EndOperationDelegate onEndHoleBenutzerStatusDelegate;
        
        private System.Threading.SendOrPostCallback onHoleBenutzerStatusCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for LeseProduktInfosAsync.
        /// </summary>
        private BeginOperationDelegate onBeginLeseProduktInfosDelegate;
        
        private EndOperationDelegate onEndLeseProduktInfosDelegate;
        
        private System.Threading.SendOrPostCallback onLeseProduktInfosCompletedDelegate;
        
        /// <summary>
        /// Delegate cache for holeRaePostBenutzerZuKdNrAsync, the last of the per-operation trios.
        /// </summary>
        private BeginOperationDelegate onBeginholeRaePostBenutzerZuKdNrDelegate;
        
        private EndOperationDelegate onEndholeRaePostBenutzerZuKdNrDelegate;
        
        private System.Threading.SendOrPostCallback onholeRaePostBenutzerZuKdNrCompletedDelegate;
        
        /// <summary>
        /// Uses the default endpoint for the rarckdnrSoap contract from the application
        /// configuration. ClientBase throws if that configuration lists no endpoint for the
        /// contract, or more than one.
        /// </summary>
        public rarckdnrSoapClient() {
        }
        
        /// <summary>
        /// Selects the configured endpoint element whose name equals endpointConfigurationName, and
        /// takes both binding and address from it.
        /// </summary>
        public rarckdnrSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        /// <summary>
        /// Takes binding and behaviours from the named configuration entry but sends to
        /// remoteAddress, which replaces the configured address. One configuration entry can thus
        /// point at different hosts.
        /// </summary>
        public rarckdnrSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <summary>
        /// Same as the string overload, except that the address comes as an EndpointAddress, which
        /// can also carry identity and headers.
        /// </summary>
        public rarckdnrSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <summary>
        /// Builds the endpoint entirely from code and reads no configuration entry. Timeouts,
        /// message size limits and security therefore come only from the binding object passed in.
        /// </summary>
        public rarckdnrSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        /// <summary>
        /// Raised once per GetOKAsync call when that call finishes, whether it succeeded or failed.
        /// Check e.Error before reading the result, because a failed call carries the exception
        /// there instead of a value. e.UserState is the userState given to that call.
        /// </summary>
        public event System.EventHandler<GetOKCompletedEventArgs> GetOKCompleted;
        
        /// <summary>
        /// Fires for each holePreisAusJuraStoreAsync call on the context captured at that call,
        /// with the double result or the error.
        /// </summary>
        public event System.EventHandler<holePreisAusJuraStoreCompletedEventArgs> holePreisAusJuraStoreCompleted;
        
        /// <summary>
        /// Completion event for getRaeUserNameKdNrAsync; it carries a string result or an error.
        /// </summary>
        public event System.EventHandler<getRaeUserNameKdNrCompletedEventArgs> getRaeUserNameKdNrCompleted;
        
        /// <summary>
        /// Completion event for JurasoftNeuregistrierungAsync; it carries the string the service
        /// returned or an error.
        /// </summary>
        public event System.EventHandler<JurasoftNeuregistrierungCompletedEventArgs> JurasoftNeuregistrierungCompleted;
        
        /// <summary>
        /// Completion event for setMediathekCounterAsync.
        /// </summary>
        public event System.EventHandler<setMediathekCounterCompletedEventArgs> setMediathekCounterCompleted;
        
        /// <summary>
        /// Completion event for setzeBankdatenKdNrAsync.
        /// </summary>
        public event System.EventHandler<setzeBankdatenKdNrCompletedEventArgs> setzeBankdatenKdNrCompleted;
        
        /// <summary>
        /// Completion event for setzeBankdatenAsync.
        /// </summary>
        public event System.EventHandler<setzeBankdatenCompletedEventArgs> setzeBankdatenCompleted;
        
        /// <summary>
        /// Completion event for holeBankdatenKdNrAsync.
        /// </summary>
        public event System.EventHandler<holeBankdatenKdNrCompletedEventArgs> holeBankdatenKdNrCompleted;
        
        /// <summary>
        /// Completion event for holeBankdatenAsync.
        /// </summary>
        public event System.EventHandler<holeBankdatenCompletedEventArgs> holeBankdatenCompleted;
        
        /// <summary>
        /// Completion event for getRaeUserNameAsync.
        /// </summary>
        public event System.EventHandler<getRaeUserNameCompletedEventArgs> getRaeUserNameCompleted;
        
        /// <summary>
        /// Completion event for setzeSClipRechtAsync; the result inside is a boxed long.
        /// </summary>
        public event System.EventHandler<setzeSClipRechtCompletedEventArgs> setzeSClipRechtCompleted;
        
        /// <summary>
        /// Completion event for setzeJuraStoreProduktAsync; the result inside is a boxed long.
        /// </summary>
        public event System.EventHandler<setzeJuraStoreProduktCompletedEventArgs> setzeJuraStoreProduktCompleted;
        
        /// <summary>
        /// Completion event for checkAW100LizenzAsync; it carries a bool or an error.
        /// </summary>
        public event System.EventHandler<checkAW100LizenzCompletedEventArgs> checkAW100LizenzCompleted;
        
        /// <summary>
        /// Completion event for getAnzahlAW100LizenzenAsync; it carries an int.
        /// </summary>
        public event System.EventHandler<getAnzahlAW100LizenzenCompletedEventArgs> getAnzahlAW100LizenzenCompleted;
        
        /// <summary>
        /// Completion event for getDownloadStatusAsync; it carries an int.
        /// </summary>
        public event System.EventHandler<getDownloadStatusCompletedEventArgs> getDownloadStatusCompleted;
        
        /// <summary>
        /// Completion event for setDownloadStatusAsync; it carries a bool.
        /// </summary>
        public event System.EventHandler<setDownloadStatusCompletedEventArgs> setDownloadStatusCompleted;
        
        /// <summary>
        /// Completion event for setzeRAEPostStatusAsync.
        /// </summary>
        public event System.EventHandler<setzeRAEPostStatusCompletedEventArgs> setzeRAEPostStatusCompleted;
        
        /// <summary>
        /// Completion event for holeRAEPostStatusAsync.
        /// </summary>
        public event System.EventHandler<holeRAEPostStatusCompletedEventArgs> holeRAEPostStatusCompleted;
        
        /// <summary>
        /// Completion event for holeRARCBenutzerDatenPerKdNrAsync.
        /// </summary>
        public event System.EventHandler<holeRARCBenutzerDatenPerKdNrCompletedEventArgs> holeRARCBenutzerDatenPerKdNrCompleted;
        
        /// <summary>
        /// Completion event for holeRARCBenutzerDatenAsync.
        /// </summary>
        public event System.EventHandler<holeRARCBenutzerDatenCompletedEventArgs> holeRARCBenutzerDatenCompleted;
        
        /// <summary>
        /// Completion event for holeRARCBenutzerdatenPerCIDAsync.
        /// </summary>
        public event System.EventHandler<holeRARCBenutzerdatenPerCIDCompletedEventArgs> holeRARCBenutzerdatenPerCIDCompleted;
        
        /// <summary>
        /// Completion event for GetDataAsync; it carries a DataSet.
        /// </summary>
        public event System.EventHandler<GetDataCompletedEventArgs> GetDataCompleted;
        
        /// <summary>
        /// Completion event for GetTestAsync; it carries a bool.
        /// </summary>
        public event System.EventHandler<GetTestCompletedEventArgs> GetTestCompleted;
        
        /// <summary>
        /// Completion event for GetDataKennungAsync; it carries a DataSet.
        /// </summary>
        public event System.EventHandler<GetDataKennungCompletedEventArgs> GetDataKennungCompleted;
        
        /// <summary>
        /// Completion event for getSClipGroupUserAsync; it carries an XmlNode.
        /// </summary>
        public event System.EventHandler<getSClipGroupUserCompletedEventArgs> getSClipGroupUserCompleted;
        
        /// <summary>
        /// Completion event for getSClipProduktStatusAsync; it carries an XmlNode.
        /// </summary>
        public event System.EventHandler<getSClipProduktStatusCompletedEventArgs> getSClipProduktStatusCompleted;
        
        /// <summary>
        /// Completion event for checkSClipStatusAsync; it carries an int.
        /// </summary>
        public event System.EventHandler<checkSClipStatusCompletedEventArgs> checkSClipStatusCompleted;
        
        /// <summary>
        /// Completion event for AvvStatusAsync; it carries an int.
        /// </summary>
        public event System.EventHandler<AvvStatusCompletedEventArgs> AvvStatusCompleted;
        
        /// <summary>
        /// Completion event for istRechercheProduktErlaubtAsync; it carries an int.
        /// </summary>
        public event System.EventHandler<istRechercheProduktErlaubtCompletedEventArgs> istRechercheProduktErlaubtCompleted;
        
        /// <summary>
        /// Completion event for HoleBenutzerStatusAsync; it carries a string.
        /// </summary>
        public event System.EventHandler<HoleBenutzerStatusCompletedEventArgs> HoleBenutzerStatusCompleted;
        
        /// <summary>
        /// Completion event for LeseProduktInfosAsync; it carries a string.
        /// </summary>
        public event System.EventHandler<LeseProduktInfosCompletedEventArgs> LeseProduktInfosCompleted;
        
        /// <summary>
        /// Completion event for holeRaePostBenutzerZuKdNrAsync; it carries a string.
        /// </summary>
        public event System.EventHandler<holeRaePostBenutzerZuKdNrCompletedEventArgs> holeRaePostBenutzerZuKdNrCompleted;
        
        /// <summary>
        /// Blocking call. It sends sKdNr and waits on the calling thread for the bool reply.
        /// Transport errors and SOAP faults come out of the channel as exceptions, so a returned
        /// false means the service itself answered false.
        /// </summary>
        public bool GetOK(string sKdNr) {
            return base.Channel.GetOK(sKdNr);
        }
        
        /// <summary>
        /// Starts GetOK and returns at once. callback runs when the reply is ready, and asyncState
        /// comes back as the AsyncState of the returned IAsyncResult. That IAsyncResult must later
        /// be passed to EndGetOK to get the value or the error.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetOK(string sKdNr, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetOK(sKdNr, callback, asyncState);
        }
        
        /// <summary>
        /// Completes a BeginGetOK call. It blocks if the reply has not yet arrived and rethrows any
        /// error the call met. It accepts only an IAsyncResult returned by BeginGetOK.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndGetOK(System.IAsyncResult result) {
            return base.Channel.EndGetOK(result);
        }
        
        /// <summary>
        /// Begin half handed to InvokeAsync. inValues is the array built in GetOKAsync, so index 0
        /// is sKdNr. A string cast passes null through, so a null sKdNr reaches the service
        /// unchanged.
        /// </summary>
        private System.IAsyncResult OnBeginGetOK(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            return this.BeginGetOK(sKdNr, callback, asyncState);
        }
        
        /// <summary>
        /// End half handed to InvokeAsync. The bool from EndGetOK is boxed into a one-element
        /// array, so a true reply becomes { true } and arrives as e.Results. If EndGetOK throws,
        /// InvokeAsync reports the exception as e.Error instead.
        /// </summary>
        private object[] OnEndGetOK(System.IAsyncResult result) {
            bool retVal = this.EndGetOK(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback. state is the InvokeAsyncCompletedEventArgs built by InvokeAsync. If
        /// no handler is attached to GetOKCompleted, the outcome, including any error, is discarded
        /// without notice. Otherwise its four parts are copied into GetOKCompletedEventArgs and the
        /// event is raised with this client as sender.
        /// </summary>
        private void OnGetOKCompleted(object state) {
            if ((this.GetOKCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.GetOKCompleted(this, new GetOKCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState, so handlers cannot tell overlapping GetOKAsync calls apart by
        /// e.UserState.
        /// </summary>
        public void GetOKAsync(string sKdNr) {
            this.GetOKAsync(sKdNr, null);
        }
        
        /// <summary>
        /// Event-based entry point. It creates the three cached delegates on first use, then hands
        /// them and the argument array to InvokeAsync, which does not wait for the reply. The
        /// result is available only through GetOKCompleted, raised on the synchronization context
        /// current at this call.
        /// </summary>
        public void GetOKAsync(string sKdNr, object userState) {
            if ((this.onBeginGetOKDelegate == null)) {
                this.onBeginGetOKDelegate = new BeginOperationDelegate(this.OnBeginGetOK);
            }
            if ((this.onEndGetOKDelegate == null)) {
                this.onEndGetOKDelegate = new EndOperationDelegate(this.OnEndGetOK);
            }
            if ((this.onGetOKCompletedDelegate == null)) {
                this.onGetOKCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetOKCompleted);
            }
            // The order of this array fixes the indexes OnBeginGetOK reads; here there is only one
            // entry.
            base.InvokeAsync(this.onBeginGetOKDelegate, new object[] {
                        sKdNr}, this.onEndGetOKDelegate, this.onGetOKCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking price query that returns the double from the service. sProdukt, bAlsNettoBetrag
        /// and sWebservicePWD go out exactly as given, and a transport error or SOAP fault surfaces
        /// as an exception from the channel.
        /// </summary>
        public double holePreisAusJuraStore(string sProdukt, bool bAlsNettoBetrag, string sWebservicePWD) {
            return base.Channel.holePreisAusJuraStore(sProdukt, bAlsNettoBetrag, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of the price query. Keep the returned IAsyncResult and pass it to
        /// EndholePreisAusJuraStore.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholePreisAusJuraStore(string sProdukt, bool bAlsNettoBetrag, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholePreisAusJuraStore(sProdukt, bAlsNettoBetrag, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Yields the double for a finished BeginholePreisAusJuraStore call, waiting if necessary
        /// and rethrowing any error.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public double EndholePreisAusJuraStore(System.IAsyncResult result) {
            return base.Channel.EndholePreisAusJuraStore(result);
        }
        
        /// <summary>
        /// Unpacks the array from holePreisAusJuraStoreAsync. Index 0 is the string sProdukt, index
        /// 1 the boxed bool bAlsNettoBetrag, index 2 the string sWebservicePWD. Unboxing index 1
        /// needs an actual bool; any other object there throws InvalidCastException before the
        /// request starts.
        /// </summary>
        private System.IAsyncResult OnBeginholePreisAusJuraStore(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProdukt = ((string)(inValues[0]));
            bool bAlsNettoBetrag = ((bool)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BeginholePreisAusJuraStore(sProdukt, bAlsNettoBetrag, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the price for the event args; a reply of 19.5, for example, becomes { 19.5 }.
        /// </summary>
        private object[] OnEndholePreisAusJuraStore(System.IAsyncResult result) {
            double retVal = this.EndholePreisAusJuraStore(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holePreisAusJuraStoreCompleted only when a handler is attached. Without one, the
        /// price or the error from this call is dropped.
        /// </summary>
        private void OnholePreisAusJuraStoreCompleted(object state) {
            if ((this.holePreisAusJuraStoreCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holePreisAusJuraStoreCompleted(this, new holePreisAusJuraStoreCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Null-userState shorthand for the overload below.
        /// </summary>
        public void holePreisAusJuraStoreAsync(string sProdukt, bool bAlsNettoBetrag, string sWebservicePWD) {
            this.holePreisAusJuraStoreAsync(sProdukt, bAlsNettoBetrag, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Builds the cached delegates on the first price request made this way, then starts the
        /// call through InvokeAsync. The array below determines the index order that
        /// OnBeginholePreisAusJuraStore expects.
        /// </summary>
        public void holePreisAusJuraStoreAsync(string sProdukt, bool bAlsNettoBetrag, string sWebservicePWD, object userState) {
            if ((this.onBeginholePreisAusJuraStoreDelegate == null)) {
                this.onBeginholePreisAusJuraStoreDelegate = new BeginOperationDelegate(this.OnBeginholePreisAusJuraStore);
            }
            if ((this.onEndholePreisAusJuraStoreDelegate == null)) {
                this.onEndholePreisAusJuraStoreDelegate = new EndOperationDelegate(this.OnEndholePreisAusJuraStore);
            }
            if ((this.onholePreisAusJuraStoreCompletedDelegate == null)) {
                this.onholePreisAusJuraStoreCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholePreisAusJuraStoreCompleted);
            }
            base.InvokeAsync(this.onBeginholePreisAusJuraStoreDelegate, new object[] {
                        sProdukt,
                        bAlsNettoBetrag,
                        sWebservicePWD}, this.onEndholePreisAusJuraStoreDelegate, this.onholePreisAusJuraStoreCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking lookup that sends an int user number, sKdNr and sWebservicePWD, and returns the
        /// service's string unchanged.
        /// </summary>
        public string getRaeUserNameKdNr(int iRaeBenutzernummer, string sKdNr, string sWebservicePWD) {
            return base.Channel.getRaeUserNameKdNr(iRaeBenutzernummer, sKdNr, sWebservicePWD);
        }
        
        /// <summary>
        /// Starts getRaeUserNameKdNr without blocking; finish it with EndgetRaeUserNameKdNr.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegingetRaeUserNameKdNr(int iRaeBenutzernummer, string sKdNr, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegingetRaeUserNameKdNr(iRaeBenutzernummer, sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string for a finished BegingetRaeUserNameKdNr call and rethrows its error,
        /// if any.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndgetRaeUserNameKdNr(System.IAsyncResult result) {
            return base.Channel.EndgetRaeUserNameKdNr(result);
        }
        
        /// <summary>
        /// Index 0 is unboxed as int, and indexes 1 and 2 are cast to string.
        /// getRaeUserNameKdNrAsync takes typed parameters, so the boxed values match these casts as
        /// long as both sides keep the same order.
        /// </summary>
        private System.IAsyncResult OnBegingetRaeUserNameKdNr(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iRaeBenutzernummer = ((int)(inValues[0]));
            string sKdNr = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BegingetRaeUserNameKdNr(iRaeBenutzernummer, sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the returned string, which may be null, as the single element of e.Results.
        /// </summary>
        private object[] OnEndgetRaeUserNameKdNr(System.IAsyncResult result) {
            string retVal = this.EndgetRaeUserNameKdNr(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Copies the InvokeAsync outcome into getRaeUserNameKdNrCompletedEventArgs and raises the
        /// event, but only if a handler is attached.
        /// </summary>
        private void OngetRaeUserNameKdNrCompleted(object state) {
            if ((this.getRaeUserNameKdNrCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getRaeUserNameKdNrCompleted(this, new getRaeUserNameKdNrCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with userState null.
        /// </summary>
        public void getRaeUserNameKdNrAsync(int iRaeBenutzernummer, string sKdNr, string sWebservicePWD) {
            this.getRaeUserNameKdNrAsync(iRaeBenutzernummer, sKdNr, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates this operation's delegates and queues the call. For example,
        /// getRaeUserNameKdNrAsync(7, "A1", "p") builds { 7, "A1", "p" }, and
        /// OnBegingetRaeUserNameKdNr reads 7 back from index 0.
        /// </summary>
        public void getRaeUserNameKdNrAsync(int iRaeBenutzernummer, string sKdNr, string sWebservicePWD, object userState) {
            if ((this.onBegingetRaeUserNameKdNrDelegate == null)) {
                this.onBegingetRaeUserNameKdNrDelegate = new BeginOperationDelegate(this.OnBegingetRaeUserNameKdNr);
            }
            if ((this.onEndgetRaeUserNameKdNrDelegate == null)) {
                this.onEndgetRaeUserNameKdNrDelegate = new EndOperationDelegate(this.OnEndgetRaeUserNameKdNr);
            }
            if ((this.ongetRaeUserNameKdNrCompletedDelegate == null)) {
                this.ongetRaeUserNameKdNrCompletedDelegate = new System.Threading.SendOrPostCallback(this.OngetRaeUserNameKdNrCompleted);
            }
            base.InvokeAsync(this.onBegingetRaeUserNameKdNrDelegate, new object[] {
                        iRaeBenutzernummer,
                        sKdNr,
                        sWebservicePWD}, this.onEndgetRaeUserNameKdNrDelegate, this.ongetRaeUserNameKdNrCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking registration call with eight strings and the bMailVersenden flag. It returns
        /// the service's string reply and surfaces faults as exceptions.
        /// </summary>
        public string JurasoftNeuregistrierung(string sFirmenname, string sVorname, string sNachname, string sStrasse, string sPlz, string sOrt, string sEMailAdresse, bool bMailVersenden, string sWebservicePWD) {
            return base.Channel.JurasoftNeuregistrierung(sFirmenname, sVorname, sNachname, sStrasse, sPlz, sOrt, sEMailAdresse, bMailVersenden, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of the registration call. The nine data arguments are followed by the
        /// standard callback and asyncState.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginJurasoftNeuregistrierung(string sFirmenname, string sVorname, string sNachname, string sStrasse, string sPlz, string sOrt, string sEMailAdresse, bool bMailVersenden, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginJurasoftNeuregistrierung(sFirmenname, sVorname, sNachname, sStrasse, sPlz, sOrt, sEMailAdresse, bMailVersenden, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Ends a BeginJurasoftNeuregistrierung call and returns its string, or rethrows the
        /// failure.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndJurasoftNeuregistrierung(System.IAsyncResult result) {
            return base.Channel.EndJurasoftNeuregistrierung(result);
        }
        
        private System.IAsyncResult OnBeginJurasoftNeuregistrierung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Indexes 0 to 8 must match the order of the array built in
            // JurasoftNeuregistrierungAsync. Index 7 is the only bool.
            string sFirmenname = ((string)(inValues[0]));
            string sVorname = ((string)(inValues[1]));
            string sNachname = ((string)(inValues[2]));
            string sStrasse = ((string)(inValues[3]));
            string sPlz = ((string)(inValues[4]));
            string sOrt = ((string)(inValues[5]));
            string sEMailAdresse = ((string)(inValues[6]));
            bool bMailVersenden = ((bool)(inValues[7]));
            string sWebservicePWD = ((string)(inValues[8]));
            return this.BeginJurasoftNeuregistrierung(sFirmenname, sVorname, sNachname, sStrasse, sPlz, sOrt, sEMailAdresse, bMailVersenden, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Places the registration reply string in a one-element array for
        /// JurasoftNeuregistrierungCompletedEventArgs.
        /// </summary>
        private object[] OnEndJurasoftNeuregistrierung(System.IAsyncResult result) {
            string retVal = this.EndJurasoftNeuregistrierung(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises JurasoftNeuregistrierungCompleted with this client as sender. When nothing is
        /// subscribed, the reply or error is lost.
        /// </summary>
        private void OnJurasoftNeuregistrierungCompleted(object state) {
            if ((this.JurasoftNeuregistrierungCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.JurasoftNeuregistrierungCompleted(this, new JurasoftNeuregistrierungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Shorthand that supplies a null userState.
        /// </summary>
        public void JurasoftNeuregistrierungAsync(string sFirmenname, string sVorname, string sNachname, string sStrasse, string sPlz, string sOrt, string sEMailAdresse, bool bMailVersenden, string sWebservicePWD) {
            this.JurasoftNeuregistrierungAsync(sFirmenname, sVorname, sNachname, sStrasse, sPlz, sOrt, sEMailAdresse, bMailVersenden, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Creates the three delegates the first time, then passes them and the argument array to
        /// InvokeAsync. The method returns before the registration reply arrives.
        /// </summary>
        public void JurasoftNeuregistrierungAsync(string sFirmenname, string sVorname, string sNachname, string sStrasse, string sPlz, string sOrt, string sEMailAdresse, bool bMailVersenden, string sWebservicePWD, object userState) {
            if ((this.onBeginJurasoftNeuregistrierungDelegate == null)) {
                this.onBeginJurasoftNeuregistrierungDelegate = new BeginOperationDelegate(this.OnBeginJurasoftNeuregistrierung);
            }
            if ((this.onEndJurasoftNeuregistrierungDelegate == null)) {
                this.onEndJurasoftNeuregistrierungDelegate = new EndOperationDelegate(this.OnEndJurasoftNeuregistrierung);
            }
            if ((this.onJurasoftNeuregistrierungCompletedDelegate == null)) {
                this.onJurasoftNeuregistrierungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnJurasoftNeuregistrierungCompleted);
            }
            // Keep in step with the index reads in OnBeginJurasoftNeuregistrierung.
            base.InvokeAsync(this.onBeginJurasoftNeuregistrierungDelegate, new object[] {
                        sFirmenname,
                        sVorname,
                        sNachname,
                        sStrasse,
                        sPlz,
                        sOrt,
                        sEMailAdresse,
                        bMailVersenden,
                        sWebservicePWD}, this.onEndJurasoftNeuregistrierungDelegate, this.onJurasoftNeuregistrierungCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call carrying sKundenNr, sEMail, sBenutzerPwd, the int iStep and
        /// sWebservicePwd. It returns the service's string reply.
        /// </summary>
        public string setMediathekCounter(string sKundenNr, string sEMail, string sBenutzerPwd, int iStep, string sWebservicePwd) {
            return base.Channel.setMediathekCounter(sKundenNr, sEMail, sBenutzerPwd, iStep, sWebservicePwd);
        }
        
        /// <summary>
        /// Begin form of setMediathekCounter; complete it with EndsetMediathekCounter.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginsetMediathekCounter(string sKundenNr, string sEMail, string sBenutzerPwd, int iStep, string sWebservicePwd, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetMediathekCounter(sKundenNr, sEMail, sBenutzerPwd, iStep, sWebservicePwd, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string for a finished BeginsetMediathekCounter call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndsetMediathekCounter(System.IAsyncResult result) {
            return base.Channel.EndsetMediathekCounter(result);
        }
        
        /// <summary>
        /// Indexes 0 to 2 and index 4 are strings, and index 3 is the boxed int iStep. Moving iStep
        /// in the array built by setMediathekCounterAsync without changing this unboxing would
        /// throw InvalidCastException, because a string cannot be unboxed to int.
        /// </summary>
        private System.IAsyncResult OnBeginsetMediathekCounter(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKundenNr = ((string)(inValues[0]));
            string sEMail = ((string)(inValues[1]));
            string sBenutzerPwd = ((string)(inValues[2]));
            int iStep = ((int)(inValues[3]));
            string sWebservicePwd = ((string)(inValues[4]));
            return this.BeginsetMediathekCounter(sKundenNr, sEMail, sBenutzerPwd, iStep, sWebservicePwd, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply for the completed event.
        /// </summary>
        private object[] OnEndsetMediathekCounter(System.IAsyncResult result) {
            string retVal = this.EndsetMediathekCounter(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises setMediathekCounterCompleted if subscribed; otherwise it does nothing with the
        /// outcome.
        /// </summary>
        private void OnsetMediathekCounterCompleted(object state) {
            if ((this.setMediathekCounterCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.setMediathekCounterCompleted(this, new setMediathekCounterCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void setMediathekCounterAsync(string sKundenNr, string sEMail, string sBenutzerPwd, int iStep, string sWebservicePwd) {
            this.setMediathekCounterAsync(sKundenNr, sEMail, sBenutzerPwd, iStep, sWebservicePwd, null);
        }
        
        /// <summary>
        /// Lazily prepares the delegates and starts the call. With iStep = 2, the array is {
        /// sKundenNr, sEMail, sBenutzerPwd, 2, sWebservicePwd }.
        /// </summary>
        public void setMediathekCounterAsync(string sKundenNr, string sEMail, string sBenutzerPwd, int iStep, string sWebservicePwd, object userState) {
            if ((this.onBeginsetMediathekCounterDelegate == null)) {
                this.onBeginsetMediathekCounterDelegate = new BeginOperationDelegate(this.OnBeginsetMediathekCounter);
            }
            if ((this.onEndsetMediathekCounterDelegate == null)) {
                this.onEndsetMediathekCounterDelegate = new EndOperationDelegate(this.OnEndsetMediathekCounter);
            }
            if ((this.onsetMediathekCounterCompletedDelegate == null)) {
                this.onsetMediathekCounterCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnsetMediathekCounterCompleted);
            }
            base.InvokeAsync(this.onBeginsetMediathekCounterDelegate, new object[] {
                        sKundenNr,
                        sEMail,
                        sBenutzerPwd,
                        iStep,
                        sWebservicePwd}, this.onEndsetMediathekCounterDelegate, this.onsetMediathekCounterCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call that sends nine strings describing bank data for sKdNr and returns the
        /// service's string reply.
        /// </summary>
        public string setzeBankdatenKdNr(string sKdNr, string sEmail, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sIBAN, string sWebservicePWD) {
            return base.Channel.setzeBankdatenKdNr(sKdNr, sEmail, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sIBAN, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of setzeBankdatenKdNr.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginsetzeBankdatenKdNr(string sKdNr, string sEmail, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sIBAN, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetzeBankdatenKdNr(sKdNr, sEmail, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sIBAN, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginsetzeBankdatenKdNr, returning its string or rethrowing its error.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndsetzeBankdatenKdNr(System.IAsyncResult result) {
            return base.Channel.EndsetzeBankdatenKdNr(result);
        }
        
        /// <summary>
        /// All nine entries are strings, so an array built out of order would not fail any cast. It
        /// would simply send, say, sBlz where sKontoNr belongs. Indexes 0 to 8 must therefore
        /// follow setzeBankdatenKdNrAsync entry for entry.
        /// </summary>
        private System.IAsyncResult OnBeginsetzeBankdatenKdNr(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            string sEmail = ((string)(inValues[1]));
            string sBenutzerPwd = ((string)(inValues[2]));
            string sKontoNr = ((string)(inValues[3]));
            string sBlz = ((string)(inValues[4]));
            string sBankname = ((string)(inValues[5]));
            string sKontoinhaber = ((string)(inValues[6]));
            string sIBAN = ((string)(inValues[7]));
            string sWebservicePWD = ((string)(inValues[8]));
            return this.BeginsetzeBankdatenKdNr(sKdNr, sEmail, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sIBAN, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply for setzeBankdatenKdNrCompletedEventArgs.
        /// </summary>
        private object[] OnEndsetzeBankdatenKdNr(System.IAsyncResult result) {
            string retVal = this.EndsetzeBankdatenKdNr(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises setzeBankdatenKdNrCompleted only when a handler is attached.
        /// </summary>
        private void OnsetzeBankdatenKdNrCompleted(object state) {
            if ((this.setzeBankdatenKdNrCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.setzeBankdatenKdNrCompleted(this, new setzeBankdatenKdNrCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void setzeBankdatenKdNrAsync(string sKdNr, string sEmail, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sIBAN, string sWebservicePWD) {
            this.setzeBankdatenKdNrAsync(sKdNr, sEmail, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sIBAN, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Creates the delegates on first use and queues the call. The array order below is what
        /// OnBeginsetzeBankdatenKdNr reads.
        /// </summary>
        public void setzeBankdatenKdNrAsync(string sKdNr, string sEmail, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sIBAN, string sWebservicePWD, object userState) {
            if ((this.onBeginsetzeBankdatenKdNrDelegate == null)) {
                this.onBeginsetzeBankdatenKdNrDelegate = new BeginOperationDelegate(this.OnBeginsetzeBankdatenKdNr);
            }
            if ((this.onEndsetzeBankdatenKdNrDelegate == null)) {
                this.onEndsetzeBankdatenKdNrDelegate = new EndOperationDelegate(this.OnEndsetzeBankdatenKdNr);
            }
            if ((this.onsetzeBankdatenKdNrCompletedDelegate == null)) {
                this.onsetzeBankdatenKdNrCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnsetzeBankdatenKdNrCompleted);
            }
            base.InvokeAsync(this.onBeginsetzeBankdatenKdNrDelegate, new object[] {
                        sKdNr,
                        sEmail,
                        sBenutzerPwd,
                        sKontoNr,
                        sBlz,
                        sBankname,
                        sKontoinhaber,
                        sIBAN,
                        sWebservicePWD}, this.onEndsetzeBankdatenKdNrDelegate, this.onsetzeBankdatenKdNrCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking variant keyed by the int iBenutzerNr instead of a string number. It takes six
        /// strings after it and returns a string.
        /// </summary>
        public string setzeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sWebservicePWD) {
            return base.Channel.setzeBankdaten(iBenutzerNr, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of setzeBankdaten.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginsetzeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetzeBankdaten(iBenutzerNr, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginsetzeBankdaten.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndsetzeBankdaten(System.IAsyncResult result) {
            return base.Channel.EndsetzeBankdaten(result);
        }
        
        /// <summary>
        /// Index 0 is unboxed as int; indexes 1 to 6 are strings in the same order as the
        /// setzeBankdatenAsync array.
        /// </summary>
        private System.IAsyncResult OnBeginsetzeBankdaten(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iBenutzerNr = ((int)(inValues[0]));
            string sBenutzerPwd = ((string)(inValues[1]));
            string sKontoNr = ((string)(inValues[2]));
            string sBlz = ((string)(inValues[3]));
            string sBankname = ((string)(inValues[4]));
            string sKontoinhaber = ((string)(inValues[5]));
            string sWebservicePWD = ((string)(inValues[6]));
            return this.BeginsetzeBankdaten(iBenutzerNr, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply in a one-element array.
        /// </summary>
        private object[] OnEndsetzeBankdaten(System.IAsyncResult result) {
            string retVal = this.EndsetzeBankdaten(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises setzeBankdatenCompleted if anyone listens.
        /// </summary>
        private void OnsetzeBankdatenCompleted(object state) {
            if ((this.setzeBankdatenCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.setzeBankdatenCompleted(this, new setzeBankdatenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void setzeBankdatenAsync(int iBenutzerNr, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sWebservicePWD) {
            this.setzeBankdatenAsync(iBenutzerNr, sBenutzerPwd, sKontoNr, sBlz, sBankname, sKontoinhaber, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates, then starts the call with the seven-entry array below.
        /// </summary>
        public void setzeBankdatenAsync(int iBenutzerNr, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sWebservicePWD, object userState) {
            if ((this.onBeginsetzeBankdatenDelegate == null)) {
                this.onBeginsetzeBankdatenDelegate = new BeginOperationDelegate(this.OnBeginsetzeBankdaten);
            }
            if ((this.onEndsetzeBankdatenDelegate == null)) {
                this.onEndsetzeBankdatenDelegate = new EndOperationDelegate(this.OnEndsetzeBankdaten);
            }
            if ((this.onsetzeBankdatenCompletedDelegate == null)) {
                this.onsetzeBankdatenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnsetzeBankdatenCompleted);
            }
            base.InvokeAsync(this.onBeginsetzeBankdatenDelegate, new object[] {
                        iBenutzerNr,
                        sBenutzerPwd,
                        sKontoNr,
                        sBlz,
                        sBankname,
                        sKontoinhaber,
                        sWebservicePWD}, this.onEndsetzeBankdatenDelegate, this.onsetzeBankdatenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking read that sends four strings and returns the bank data as the service's string
        /// reply.
        /// </summary>
        public string holeBankdatenKdNr(string sKdNr, string sEMailAdresse, string sBenutzerPwd, string sWebservicePWD) {
            return base.Channel.holeBankdatenKdNr(sKdNr, sEMailAdresse, sBenutzerPwd, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of holeBankdatenKdNr.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholeBankdatenKdNr(string sKdNr, string sEMailAdresse, string sBenutzerPwd, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholeBankdatenKdNr(sKdNr, sEMailAdresse, sBenutzerPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginholeBankdatenKdNr.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndholeBankdatenKdNr(System.IAsyncResult result) {
            return base.Channel.EndholeBankdatenKdNr(result);
        }
        
        /// <summary>
        /// Reads four strings at indexes 0 to 3 in the order holeBankdatenKdNrAsync packs them.
        /// </summary>
        private System.IAsyncResult OnBeginholeBankdatenKdNr(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            string sEMailAdresse = ((string)(inValues[1]));
            string sBenutzerPwd = ((string)(inValues[2]));
            string sWebservicePWD = ((string)(inValues[3]));
            return this.BeginholeBankdatenKdNr(sKdNr, sEMailAdresse, sBenutzerPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the returned string.
        /// </summary>
        private object[] OnEndholeBankdatenKdNr(System.IAsyncResult result) {
            string retVal = this.EndholeBankdatenKdNr(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holeBankdatenKdNrCompleted when subscribed.
        /// </summary>
        private void OnholeBankdatenKdNrCompleted(object state) {
            if ((this.holeBankdatenKdNrCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holeBankdatenKdNrCompleted(this, new holeBankdatenKdNrCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void holeBankdatenKdNrAsync(string sKdNr, string sEMailAdresse, string sBenutzerPwd, string sWebservicePWD) {
            this.holeBankdatenKdNrAsync(sKdNr, sEMailAdresse, sBenutzerPwd, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the cached delegates and queues the read.
        /// </summary>
        public void holeBankdatenKdNrAsync(string sKdNr, string sEMailAdresse, string sBenutzerPwd, string sWebservicePWD, object userState) {
            if ((this.onBeginholeBankdatenKdNrDelegate == null)) {
                this.onBeginholeBankdatenKdNrDelegate = new BeginOperationDelegate(this.OnBeginholeBankdatenKdNr);
            }
            if ((this.onEndholeBankdatenKdNrDelegate == null)) {
                this.onEndholeBankdatenKdNrDelegate = new EndOperationDelegate(this.OnEndholeBankdatenKdNr);
            }
            if ((this.onholeBankdatenKdNrCompletedDelegate == null)) {
                this.onholeBankdatenKdNrCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholeBankdatenKdNrCompleted);
            }
            base.InvokeAsync(this.onBeginholeBankdatenKdNrDelegate, new object[] {
                        sKdNr,
                        sEMailAdresse,
                        sBenutzerPwd,
                        sWebservicePWD}, this.onEndholeBankdatenKdNrDelegate, this.onholeBankdatenKdNrCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking read keyed by the int iBenutzerNr, with sBenutzerPwd and sWebservicePWD. It
        /// returns a string.
        /// </summary>
        public string holeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sWebservicePWD) {
            return base.Channel.holeBankdaten(iBenutzerNr, sBenutzerPwd, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of holeBankdaten.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholeBankdaten(iBenutzerNr, sBenutzerPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginholeBankdaten.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndholeBankdaten(System.IAsyncResult result) {
            return base.Channel.EndholeBankdaten(result);
        }
        
        /// <summary>
        /// Index 0 is the boxed int, and indexes 1 and 2 are strings.
        /// </summary>
        private System.IAsyncResult OnBeginholeBankdaten(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iBenutzerNr = ((int)(inValues[0]));
            string sBenutzerPwd = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BeginholeBankdaten(iBenutzerNr, sBenutzerPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndholeBankdaten(System.IAsyncResult result) {
            string retVal = this.EndholeBankdaten(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holeBankdatenCompleted when subscribed.
        /// </summary>
        private void OnholeBankdatenCompleted(object state) {
            if ((this.holeBankdatenCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holeBankdatenCompleted(this, new holeBankdatenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void holeBankdatenAsync(int iBenutzerNr, string sBenutzerPwd, string sWebservicePWD) {
            this.holeBankdatenAsync(iBenutzerNr, sBenutzerPwd, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily sets up the delegates and starts the call with a three-entry array.
        /// </summary>
        public void holeBankdatenAsync(int iBenutzerNr, string sBenutzerPwd, string sWebservicePWD, object userState) {
            if ((this.onBeginholeBankdatenDelegate == null)) {
                this.onBeginholeBankdatenDelegate = new BeginOperationDelegate(this.OnBeginholeBankdaten);
            }
            if ((this.onEndholeBankdatenDelegate == null)) {
                this.onEndholeBankdatenDelegate = new EndOperationDelegate(this.OnEndholeBankdaten);
            }
            if ((this.onholeBankdatenCompletedDelegate == null)) {
                this.onholeBankdatenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholeBankdatenCompleted);
            }
            base.InvokeAsync(this.onBeginholeBankdatenDelegate, new object[] {
                        iBenutzerNr,
                        sBenutzerPwd,
                        sWebservicePWD}, this.onEndholeBankdatenDelegate, this.onholeBankdatenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking lookup with only the int number and sWebservicePWD; unlike getRaeUserNameKdNr,
        /// it sends no sKdNr.
        /// </summary>
        public string getRaeUserName(int iRaeBenutzernummer, string sWebservicePWD) {
            return base.Channel.getRaeUserName(iRaeBenutzernummer, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of getRaeUserName.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegingetRaeUserName(int iRaeBenutzernummer, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegingetRaeUserName(iRaeBenutzernummer, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BegingetRaeUserName.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndgetRaeUserName(System.IAsyncResult result) {
            return base.Channel.EndgetRaeUserName(result);
        }
        
        /// <summary>
        /// Index 0 is unboxed as int, and index 1 is cast to string.
        /// </summary>
        private System.IAsyncResult OnBegingetRaeUserName(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iRaeBenutzernummer = ((int)(inValues[0]));
            string sWebservicePWD = ((string)(inValues[1]));
            return this.BegingetRaeUserName(iRaeBenutzernummer, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the returned string.
        /// </summary>
        private object[] OnEndgetRaeUserName(System.IAsyncResult result) {
            string retVal = this.EndgetRaeUserName(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getRaeUserNameCompleted when subscribed.
        /// </summary>
        private void OngetRaeUserNameCompleted(object state) {
            if ((this.getRaeUserNameCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getRaeUserNameCompleted(this, new getRaeUserNameCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void getRaeUserNameAsync(int iRaeBenutzernummer, string sWebservicePWD) {
            this.getRaeUserNameAsync(iRaeBenutzernummer, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Creates the delegates if needed and starts the two-argument call.
        /// </summary>
        public void getRaeUserNameAsync(int iRaeBenutzernummer, string sWebservicePWD, object userState) {
            if ((this.onBegingetRaeUserNameDelegate == null)) {
                this.onBegingetRaeUserNameDelegate = new BeginOperationDelegate(this.OnBegingetRaeUserName);
            }
            if ((this.onEndgetRaeUserNameDelegate == null)) {
                this.onEndgetRaeUserNameDelegate = new EndOperationDelegate(this.OnEndgetRaeUserName);
            }
            if ((this.ongetRaeUserNameCompletedDelegate == null)) {
                this.ongetRaeUserNameCompletedDelegate = new System.Threading.SendOrPostCallback(this.OngetRaeUserNameCompleted);
            }
            base.InvokeAsync(this.onBegingetRaeUserNameDelegate, new object[] {
                        iRaeBenutzernummer,
                        sWebservicePWD}, this.onEndgetRaeUserNameDelegate, this.ongetRaeUserNameCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call sending five strings; the result is a long, not an int.
        /// </summary>
        public long setzeSClipRecht(string sKundenNr, string sEMailAdresse, string sPwd, string sProdukt, string sWebservicePWD) {
            return base.Channel.setzeSClipRecht(sKundenNr, sEMailAdresse, sPwd, sProdukt, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of setzeSClipRecht.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginsetzeSClipRecht(string sKundenNr, string sEMailAdresse, string sPwd, string sProdukt, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetzeSClipRecht(sKundenNr, sEMailAdresse, sPwd, sProdukt, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the long from a finished BeginsetzeSClipRecht call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public long EndsetzeSClipRecht(System.IAsyncResult result) {
            return base.Channel.EndsetzeSClipRecht(result);
        }
        
        /// <summary>
        /// Reads five strings at indexes 0 to 4.
        /// </summary>
        private System.IAsyncResult OnBeginsetzeSClipRecht(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKundenNr = ((string)(inValues[0]));
            string sEMailAdresse = ((string)(inValues[1]));
            string sPwd = ((string)(inValues[2]));
            string sProdukt = ((string)(inValues[3]));
            string sWebservicePWD = ((string)(inValues[4]));
            return this.BeginsetzeSClipRecht(sKundenNr, sEMailAdresse, sPwd, sProdukt, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the long, so e.Results[0] holds an Int64. A handler reading the raw array must
        /// unbox with (long); (int) would throw InvalidCastException even for a small value such as
        /// 3.
        /// </summary>
        private object[] OnEndsetzeSClipRecht(System.IAsyncResult result) {
            long retVal = this.EndsetzeSClipRecht(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises setzeSClipRechtCompleted when subscribed.
        /// </summary>
        private void OnsetzeSClipRechtCompleted(object state) {
            if ((this.setzeSClipRechtCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.setzeSClipRechtCompleted(this, new setzeSClipRechtCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void setzeSClipRechtAsync(string sKundenNr, string sEMailAdresse, string sPwd, string sProdukt, string sWebservicePWD) {
            this.setzeSClipRechtAsync(sKundenNr, sEMailAdresse, sPwd, sProdukt, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the call.
        /// </summary>
        public void setzeSClipRechtAsync(string sKundenNr, string sEMailAdresse, string sPwd, string sProdukt, string sWebservicePWD, object userState) {
            if ((this.onBeginsetzeSClipRechtDelegate == null)) {
                this.onBeginsetzeSClipRechtDelegate = new BeginOperationDelegate(this.OnBeginsetzeSClipRecht);
            }
            if ((this.onEndsetzeSClipRechtDelegate == null)) {
                this.onEndsetzeSClipRechtDelegate = new EndOperationDelegate(this.OnEndsetzeSClipRecht);
            }
            if ((this.onsetzeSClipRechtCompletedDelegate == null)) {
                this.onsetzeSClipRechtCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnsetzeSClipRechtCompleted);
            }
            base.InvokeAsync(this.onBeginsetzeSClipRechtDelegate, new object[] {
                        sKundenNr,
                        sEMailAdresse,
                        sPwd,
                        sProdukt,
                        sWebservicePWD}, this.onEndsetzeSClipRechtDelegate, this.onsetzeSClipRechtCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with an int user number and three strings, returning a long.
        /// </summary>
        public long setzeJuraStoreProdukt(int iRaeBenutzernummer, string sRaeKundenNr, string sProdukt, string sWebservicePWD) {
            return base.Channel.setzeJuraStoreProdukt(iRaeBenutzernummer, sRaeKundenNr, sProdukt, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of setzeJuraStoreProdukt.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginsetzeJuraStoreProdukt(int iRaeBenutzernummer, string sRaeKundenNr, string sProdukt, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetzeJuraStoreProdukt(iRaeBenutzernummer, sRaeKundenNr, sProdukt, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the long from a finished BeginsetzeJuraStoreProdukt call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public long EndsetzeJuraStoreProdukt(System.IAsyncResult result) {
            return base.Channel.EndsetzeJuraStoreProdukt(result);
        }
        
        /// <summary>
        /// Index 0 is unboxed as int; indexes 1 to 3 are strings.
        /// </summary>
        private System.IAsyncResult OnBeginsetzeJuraStoreProdukt(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iRaeBenutzernummer = ((int)(inValues[0]));
            string sRaeKundenNr = ((string)(inValues[1]));
            string sProdukt = ((string)(inValues[2]));
            string sWebservicePWD = ((string)(inValues[3]));
            return this.BeginsetzeJuraStoreProdukt(iRaeBenutzernummer, sRaeKundenNr, sProdukt, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the long result, so e.Results[0] holds an Int64 and must be unboxed as long.
        /// </summary>
        private object[] OnEndsetzeJuraStoreProdukt(System.IAsyncResult result) {
            long retVal = this.EndsetzeJuraStoreProdukt(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises setzeJuraStoreProduktCompleted when subscribed.
        /// </summary>
        private void OnsetzeJuraStoreProduktCompleted(object state) {
            if ((this.setzeJuraStoreProduktCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.setzeJuraStoreProduktCompleted(this, new setzeJuraStoreProduktCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void setzeJuraStoreProduktAsync(int iRaeBenutzernummer, string sRaeKundenNr, string sProdukt, string sWebservicePWD) {
            this.setzeJuraStoreProduktAsync(iRaeBenutzernummer, sRaeKundenNr, sProdukt, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void setzeJuraStoreProduktAsync(int iRaeBenutzernummer, string sRaeKundenNr, string sProdukt, string sWebservicePWD, object userState) {
            if ((this.onBeginsetzeJuraStoreProduktDelegate == null)) {
                this.onBeginsetzeJuraStoreProduktDelegate = new BeginOperationDelegate(this.OnBeginsetzeJuraStoreProdukt);
            }
            if ((this.onEndsetzeJuraStoreProduktDelegate == null)) {
                this.onEndsetzeJuraStoreProduktDelegate = new EndOperationDelegate(this.OnEndsetzeJuraStoreProdukt);
            }
            if ((this.onsetzeJuraStoreProduktCompletedDelegate == null)) {
                this.onsetzeJuraStoreProduktCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnsetzeJuraStoreProduktCompleted);
            }
            base.InvokeAsync(this.onBeginsetzeJuraStoreProduktDelegate, new object[] {
                        iRaeBenutzernummer,
                        sRaeKundenNr,
                        sProdukt,
                        sWebservicePWD}, this.onEndsetzeJuraStoreProduktDelegate, this.onsetzeJuraStoreProduktCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking check that returns a bool. Its ints sit at both ends of the argument list: the
        /// user number first and iLizenzArt last.
        /// </summary>
        public bool checkAW100Lizenz(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, int iLizenzArt) {
            return base.Channel.checkAW100Lizenz(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD, iLizenzArt);
        }
        
        /// <summary>
        /// Begin form of checkAW100Lizenz.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegincheckAW100Lizenz(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, int iLizenzArt, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegincheckAW100Lizenz(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD, iLizenzArt, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the bool from a finished BegincheckAW100Lizenz call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndcheckAW100Lizenz(System.IAsyncResult result) {
            return base.Channel.EndcheckAW100Lizenz(result);
        }
        
        /// <summary>
        /// Indexes 0 and 3 are unboxed as int, and indexes 1 and 2 are strings. For the call
        /// checkAW100LizenzAsync(5, "K", "p", 2), the array is { 5, "K", "p", 2 }.
        /// </summary>
        private System.IAsyncResult OnBegincheckAW100Lizenz(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iRaeBenutzernummer = ((int)(inValues[0]));
            string sRaeKundennummer = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            int iLizenzArt = ((int)(inValues[3]));
            return this.BegincheckAW100Lizenz(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD, iLizenzArt, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the bool result.
        /// </summary>
        private object[] OnEndcheckAW100Lizenz(System.IAsyncResult result) {
            bool retVal = this.EndcheckAW100Lizenz(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises checkAW100LizenzCompleted when subscribed.
        /// </summary>
        private void OncheckAW100LizenzCompleted(object state) {
            if ((this.checkAW100LizenzCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.checkAW100LizenzCompleted(this, new checkAW100LizenzCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void checkAW100LizenzAsync(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, int iLizenzArt) {
            this.checkAW100LizenzAsync(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD, iLizenzArt, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the check.
        /// </summary>
        public void checkAW100LizenzAsync(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, int iLizenzArt, object userState) {
            if ((this.onBegincheckAW100LizenzDelegate == null)) {
                this.onBegincheckAW100LizenzDelegate = new BeginOperationDelegate(this.OnBegincheckAW100Lizenz);
            }
            if ((this.onEndcheckAW100LizenzDelegate == null)) {
                this.onEndcheckAW100LizenzDelegate = new EndOperationDelegate(this.OnEndcheckAW100Lizenz);
            }
            if ((this.oncheckAW100LizenzCompletedDelegate == null)) {
                this.oncheckAW100LizenzCompletedDelegate = new System.Threading.SendOrPostCallback(this.OncheckAW100LizenzCompleted);
            }
            base.InvokeAsync(this.onBegincheckAW100LizenzDelegate, new object[] {
                        iRaeBenutzernummer,
                        sRaeKundennummer,
                        sWebservicePWD,
                        iLizenzArt}, this.onEndcheckAW100LizenzDelegate, this.oncheckAW100LizenzCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call returning an int count from the service.
        /// </summary>
        public int getAnzahlAW100Lizenzen(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD) {
            return base.Channel.getAnzahlAW100Lizenzen(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of getAnzahlAW100Lizenzen.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegingetAnzahlAW100Lizenzen(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegingetAnzahlAW100Lizenzen(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the int from a finished BegingetAnzahlAW100Lizenzen call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int EndgetAnzahlAW100Lizenzen(System.IAsyncResult result) {
            return base.Channel.EndgetAnzahlAW100Lizenzen(result);
        }
        
        /// <summary>
        /// Index 0 is an int; indexes 1 and 2 are strings.
        /// </summary>
        private System.IAsyncResult OnBegingetAnzahlAW100Lizenzen(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iRaeBenutzernummer = ((int)(inValues[0]));
            string sRaeKundennummer = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BegingetAnzahlAW100Lizenzen(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the int result; a reply of 0 still yields a one-element array { 0 }.
        /// </summary>
        private object[] OnEndgetAnzahlAW100Lizenzen(System.IAsyncResult result) {
            int retVal = this.EndgetAnzahlAW100Lizenzen(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getAnzahlAW100LizenzenCompleted when subscribed.
        /// </summary>
        private void OngetAnzahlAW100LizenzenCompleted(object state) {
            if ((this.getAnzahlAW100LizenzenCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getAnzahlAW100LizenzenCompleted(this, new getAnzahlAW100LizenzenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void getAnzahlAW100LizenzenAsync(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD) {
            this.getAnzahlAW100LizenzenAsync(iRaeBenutzernummer, sRaeKundennummer, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void getAnzahlAW100LizenzenAsync(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, object userState) {
            if ((this.onBegingetAnzahlAW100LizenzenDelegate == null)) {
                this.onBegingetAnzahlAW100LizenzenDelegate = new BeginOperationDelegate(this.OnBegingetAnzahlAW100Lizenzen);
            }
            if ((this.onEndgetAnzahlAW100LizenzenDelegate == null)) {
                this.onEndgetAnzahlAW100LizenzenDelegate = new EndOperationDelegate(this.OnEndgetAnzahlAW100Lizenzen);
            }
            if ((this.ongetAnzahlAW100LizenzenCompletedDelegate == null)) {
                this.ongetAnzahlAW100LizenzenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OngetAnzahlAW100LizenzenCompleted);
            }
            base.InvokeAsync(this.onBegingetAnzahlAW100LizenzenDelegate, new object[] {
                        iRaeBenutzernummer,
                        sRaeKundennummer,
                        sWebservicePWD}, this.onEndgetAnzahlAW100LizenzenDelegate, this.ongetAnzahlAW100LizenzenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking query with an int user number and five strings; it returns an int.
        /// </summary>
        public int getDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD) {
            return base.Channel.getDownloadStatus(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of getDownloadStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegingetDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegingetDownloadStatus(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the int from a finished BegingetDownloadStatus call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int EndgetDownloadStatus(System.IAsyncResult result) {
            return base.Channel.EndgetDownloadStatus(result);
        }
        
        /// <summary>
        /// Index 0 is an int; indexes 1 to 5 are strings in the order getDownloadStatusAsync packs
        /// them.
        /// </summary>
        private System.IAsyncResult OnBegingetDownloadStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iBenutzerNr = ((int)(inValues[0]));
            string sBenutzerPwd = ((string)(inValues[1]));
            string sProdukt = ((string)(inValues[2]));
            string sDeviceID = ((string)(inValues[3]));
            string sVersionsNr = ((string)(inValues[4]));
            string sWebservicePWD = ((string)(inValues[5]));
            return this.BegingetDownloadStatus(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the int result.
        /// </summary>
        private object[] OnEndgetDownloadStatus(System.IAsyncResult result) {
            int retVal = this.EndgetDownloadStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getDownloadStatusCompleted when subscribed.
        /// </summary>
        private void OngetDownloadStatusCompleted(object state) {
            if ((this.getDownloadStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getDownloadStatusCompleted(this, new getDownloadStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void getDownloadStatusAsync(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD) {
            this.getDownloadStatusAsync(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the query.
        /// </summary>
        public void getDownloadStatusAsync(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD, object userState) {
            if ((this.onBegingetDownloadStatusDelegate == null)) {
                this.onBegingetDownloadStatusDelegate = new BeginOperationDelegate(this.OnBegingetDownloadStatus);
            }
            if ((this.onEndgetDownloadStatusDelegate == null)) {
                this.onEndgetDownloadStatusDelegate = new EndOperationDelegate(this.OnEndgetDownloadStatus);
            }
            if ((this.ongetDownloadStatusCompletedDelegate == null)) {
                this.ongetDownloadStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OngetDownloadStatusCompleted);
            }
            base.InvokeAsync(this.onBegingetDownloadStatusDelegate, new object[] {
                        iBenutzerNr,
                        sBenutzerPwd,
                        sProdukt,
                        sDeviceID,
                        sVersionsNr,
                        sWebservicePWD}, this.onEndgetDownloadStatusDelegate, this.ongetDownloadStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Same parameter list as getDownloadStatus but returns a bool. Do not swap the two calls
        /// because their signatures match.
        /// </summary>
        public bool setDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD) {
            return base.Channel.setDownloadStatus(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of setDownloadStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginsetDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetDownloadStatus(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the bool from a finished BeginsetDownloadStatus call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndsetDownloadStatus(System.IAsyncResult result) {
            return base.Channel.EndsetDownloadStatus(result);
        }
        
        /// <summary>
        /// Same six-entry layout as OnBegingetDownloadStatus: an int, then five strings.
        /// </summary>
        private System.IAsyncResult OnBeginsetDownloadStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iBenutzerNr = ((int)(inValues[0]));
            string sBenutzerPwd = ((string)(inValues[1]));
            string sProdukt = ((string)(inValues[2]));
            string sDeviceID = ((string)(inValues[3]));
            string sVersionsNr = ((string)(inValues[4]));
            string sWebservicePWD = ((string)(inValues[5]));
            return this.BeginsetDownloadStatus(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the bool result.
        /// </summary>
        private object[] OnEndsetDownloadStatus(System.IAsyncResult result) {
            bool retVal = this.EndsetDownloadStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises setDownloadStatusCompleted when subscribed.
        /// </summary>
        private void OnsetDownloadStatusCompleted(object state) {
            if ((this.setDownloadStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.setDownloadStatusCompleted(this, new setDownloadStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void setDownloadStatusAsync(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD) {
            this.setDownloadStatusAsync(iBenutzerNr, sBenutzerPwd, sProdukt, sDeviceID, sVersionsNr, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void setDownloadStatusAsync(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD, object userState) {
            if ((this.onBeginsetDownloadStatusDelegate == null)) {
                this.onBeginsetDownloadStatusDelegate = new BeginOperationDelegate(this.OnBeginsetDownloadStatus);
            }
            if ((this.onEndsetDownloadStatusDelegate == null)) {
                this.onEndsetDownloadStatusDelegate = new EndOperationDelegate(this.OnEndsetDownloadStatus);
            }
            if ((this.onsetDownloadStatusCompletedDelegate == null)) {
                this.onsetDownloadStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnsetDownloadStatusCompleted);
            }
            base.InvokeAsync(this.onBeginsetDownloadStatusDelegate, new object[] {
                        iBenutzerNr,
                        sBenutzerPwd,
                        sProdukt,
                        sDeviceID,
                        sVersionsNr,
                        sWebservicePWD}, this.onEndsetDownloadStatusDelegate, this.onsetDownloadStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call where sWebservicePWD comes second, not last as in most operations here,
        /// followed by two bools. It returns a string.
        /// </summary>
        public string setzeRAEPostStatus(string sKdNr, string sWebservicePWD, bool bRAePost, bool bVideotelefonie) {
            return base.Channel.setzeRAEPostStatus(sKdNr, sWebservicePWD, bRAePost, bVideotelefonie);
        }
        
        /// <summary>
        /// Begin form of setzeRAEPostStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginsetzeRAEPostStatus(string sKdNr, string sWebservicePWD, bool bRAePost, bool bVideotelefonie, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginsetzeRAEPostStatus(sKdNr, sWebservicePWD, bRAePost, bVideotelefonie, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string from a finished BeginsetzeRAEPostStatus call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndsetzeRAEPostStatus(System.IAsyncResult result) {
            return base.Channel.EndsetzeRAEPostStatus(result);
        }
        
        /// <summary>
        /// Indexes 0 and 1 are strings, and indexes 2 and 3 are boxed bools. Swapping bRAePost and
        /// bVideotelefonie in the array would pass every cast and silently exchange the two flags.
        /// </summary>
        private System.IAsyncResult OnBeginsetzeRAEPostStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            string sWebservicePWD = ((string)(inValues[1]));
            bool bRAePost = ((bool)(inValues[2]));
            bool bVideotelefonie = ((bool)(inValues[3]));
            return this.BeginsetzeRAEPostStatus(sKdNr, sWebservicePWD, bRAePost, bVideotelefonie, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndsetzeRAEPostStatus(System.IAsyncResult result) {
            string retVal = this.EndsetzeRAEPostStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises setzeRAEPostStatusCompleted when subscribed.
        /// </summary>
        private void OnsetzeRAEPostStatusCompleted(object state) {
            if ((this.setzeRAEPostStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.setzeRAEPostStatusCompleted(this, new setzeRAEPostStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void setzeRAEPostStatusAsync(string sKdNr, string sWebservicePWD, bool bRAePost, bool bVideotelefonie) {
            this.setzeRAEPostStatusAsync(sKdNr, sWebservicePWD, bRAePost, bVideotelefonie, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the call.
        /// </summary>
        public void setzeRAEPostStatusAsync(string sKdNr, string sWebservicePWD, bool bRAePost, bool bVideotelefonie, object userState) {
            if ((this.onBeginsetzeRAEPostStatusDelegate == null)) {
                this.onBeginsetzeRAEPostStatusDelegate = new BeginOperationDelegate(this.OnBeginsetzeRAEPostStatus);
            }
            if ((this.onEndsetzeRAEPostStatusDelegate == null)) {
                this.onEndsetzeRAEPostStatusDelegate = new EndOperationDelegate(this.OnEndsetzeRAEPostStatus);
            }
            if ((this.onsetzeRAEPostStatusCompletedDelegate == null)) {
                this.onsetzeRAEPostStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnsetzeRAEPostStatusCompleted);
            }
            base.InvokeAsync(this.onBeginsetzeRAEPostStatusDelegate, new object[] {
                        sKdNr,
                        sWebservicePWD,
                        bRAePost,
                        bVideotelefonie}, this.onEndsetzeRAEPostStatusDelegate, this.onsetzeRAEPostStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking read with sKdNr and sWebservicePWD, returning a string.
        /// </summary>
        public string holeRAEPostStatus(string sKdNr, string sWebservicePWD) {
            return base.Channel.holeRAEPostStatus(sKdNr, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of holeRAEPostStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholeRAEPostStatus(string sKdNr, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholeRAEPostStatus(sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginholeRAEPostStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndholeRAEPostStatus(System.IAsyncResult result) {
            return base.Channel.EndholeRAEPostStatus(result);
        }
        
        /// <summary>
        /// Two strings at indexes 0 and 1.
        /// </summary>
        private System.IAsyncResult OnBeginholeRAEPostStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            string sWebservicePWD = ((string)(inValues[1]));
            return this.BeginholeRAEPostStatus(sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndholeRAEPostStatus(System.IAsyncResult result) {
            string retVal = this.EndholeRAEPostStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holeRAEPostStatusCompleted when subscribed.
        /// </summary>
        private void OnholeRAEPostStatusCompleted(object state) {
            if ((this.holeRAEPostStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holeRAEPostStatusCompleted(this, new holeRAEPostStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void holeRAEPostStatusAsync(string sKdNr, string sWebservicePWD) {
            this.holeRAEPostStatusAsync(sKdNr, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the read.
        /// </summary>
        public void holeRAEPostStatusAsync(string sKdNr, string sWebservicePWD, object userState) {
            if ((this.onBeginholeRAEPostStatusDelegate == null)) {
                this.onBeginholeRAEPostStatusDelegate = new BeginOperationDelegate(this.OnBeginholeRAEPostStatus);
            }
            if ((this.onEndholeRAEPostStatusDelegate == null)) {
                this.onEndholeRAEPostStatusDelegate = new EndOperationDelegate(this.OnEndholeRAEPostStatus);
            }
            if ((this.onholeRAEPostStatusCompletedDelegate == null)) {
                this.onholeRAEPostStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholeRAEPostStatusCompleted);
            }
            base.InvokeAsync(this.onBeginholeRAEPostStatusDelegate, new object[] {
                        sKdNr,
                        sWebservicePWD}, this.onEndholeRAEPostStatusDelegate, this.onholeRAEPostStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking read that sends both the int iMitgliedID and sKdNr, returning a string.
        /// </summary>
        public string holeRARCBenutzerDatenPerKdNr(int iMitgliedID, string sKdNr, string sWebservicePWD) {
            return base.Channel.holeRARCBenutzerDatenPerKdNr(iMitgliedID, sKdNr, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of holeRARCBenutzerDatenPerKdNr.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholeRARCBenutzerDatenPerKdNr(int iMitgliedID, string sKdNr, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholeRARCBenutzerDatenPerKdNr(iMitgliedID, sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginholeRARCBenutzerDatenPerKdNr.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndholeRARCBenutzerDatenPerKdNr(System.IAsyncResult result) {
            return base.Channel.EndholeRARCBenutzerDatenPerKdNr(result);
        }
        
        /// <summary>
        /// Index 0 is an int; indexes 1 and 2 are strings.
        /// </summary>
        private System.IAsyncResult OnBeginholeRARCBenutzerDatenPerKdNr(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iMitgliedID = ((int)(inValues[0]));
            string sKdNr = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BeginholeRARCBenutzerDatenPerKdNr(iMitgliedID, sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndholeRARCBenutzerDatenPerKdNr(System.IAsyncResult result) {
            string retVal = this.EndholeRARCBenutzerDatenPerKdNr(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holeRARCBenutzerDatenPerKdNrCompleted when subscribed.
        /// </summary>
        private void OnholeRARCBenutzerDatenPerKdNrCompleted(object state) {
            if ((this.holeRARCBenutzerDatenPerKdNrCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holeRARCBenutzerDatenPerKdNrCompleted(this, new holeRARCBenutzerDatenPerKdNrCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void holeRARCBenutzerDatenPerKdNrAsync(int iMitgliedID, string sKdNr, string sWebservicePWD) {
            this.holeRARCBenutzerDatenPerKdNrAsync(iMitgliedID, sKdNr, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the read.
        /// </summary>
        public void holeRARCBenutzerDatenPerKdNrAsync(int iMitgliedID, string sKdNr, string sWebservicePWD, object userState) {
            if ((this.onBeginholeRARCBenutzerDatenPerKdNrDelegate == null)) {
                this.onBeginholeRARCBenutzerDatenPerKdNrDelegate = new BeginOperationDelegate(this.OnBeginholeRARCBenutzerDatenPerKdNr);
            }
            if ((this.onEndholeRARCBenutzerDatenPerKdNrDelegate == null)) {
                this.onEndholeRARCBenutzerDatenPerKdNrDelegate = new EndOperationDelegate(this.OnEndholeRARCBenutzerDatenPerKdNr);
            }
            if ((this.onholeRARCBenutzerDatenPerKdNrCompletedDelegate == null)) {
                this.onholeRARCBenutzerDatenPerKdNrCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholeRARCBenutzerDatenPerKdNrCompleted);
            }
            base.InvokeAsync(this.onBeginholeRARCBenutzerDatenPerKdNrDelegate, new object[] {
                        iMitgliedID,
                        sKdNr,
                        sWebservicePWD}, this.onEndholeRARCBenutzerDatenPerKdNrDelegate, this.onholeRARCBenutzerDatenPerKdNrCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking read that sends iMitgliedID with sPasswort in place of sKdNr, returning a
        /// string.
        /// </summary>
        public string holeRARCBenutzerDaten(int iMitgliedID, string sPasswort, string sWebservicePWD) {
            return base.Channel.holeRARCBenutzerDaten(iMitgliedID, sPasswort, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of holeRARCBenutzerDaten.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholeRARCBenutzerDaten(int iMitgliedID, string sPasswort, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholeRARCBenutzerDaten(iMitgliedID, sPasswort, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginholeRARCBenutzerDaten.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndholeRARCBenutzerDaten(System.IAsyncResult result) {
            return base.Channel.EndholeRARCBenutzerDaten(result);
        }
        
        /// <summary>
        /// Index 0 is an int; indexes 1 and 2 are strings.
        /// </summary>
        private System.IAsyncResult OnBeginholeRARCBenutzerDaten(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iMitgliedID = ((int)(inValues[0]));
            string sPasswort = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BeginholeRARCBenutzerDaten(iMitgliedID, sPasswort, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndholeRARCBenutzerDaten(System.IAsyncResult result) {
            string retVal = this.EndholeRARCBenutzerDaten(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holeRARCBenutzerDatenCompleted when subscribed.
        /// </summary>
        private void OnholeRARCBenutzerDatenCompleted(object state) {
            if ((this.holeRARCBenutzerDatenCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holeRARCBenutzerDatenCompleted(this, new holeRARCBenutzerDatenCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void holeRARCBenutzerDatenAsync(int iMitgliedID, string sPasswort, string sWebservicePWD) {
            this.holeRARCBenutzerDatenAsync(iMitgliedID, sPasswort, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the read.
        /// </summary>
        public void holeRARCBenutzerDatenAsync(int iMitgliedID, string sPasswort, string sWebservicePWD, object userState) {
            if ((this.onBeginholeRARCBenutzerDatenDelegate == null)) {
                this.onBeginholeRARCBenutzerDatenDelegate = new BeginOperationDelegate(this.OnBeginholeRARCBenutzerDaten);
            }
            if ((this.onEndholeRARCBenutzerDatenDelegate == null)) {
                this.onEndholeRARCBenutzerDatenDelegate = new EndOperationDelegate(this.OnEndholeRARCBenutzerDaten);
            }
            if ((this.onholeRARCBenutzerDatenCompletedDelegate == null)) {
                this.onholeRARCBenutzerDatenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholeRARCBenutzerDatenCompleted);
            }
            base.InvokeAsync(this.onBeginholeRARCBenutzerDatenDelegate, new object[] {
                        iMitgliedID,
                        sPasswort,
                        sWebservicePWD}, this.onEndholeRARCBenutzerDatenDelegate, this.onholeRARCBenutzerDatenCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking read keyed by the strings sCID and sKenn, returning a string.
        /// </summary>
        public string holeRARCBenutzerdatenPerCID(string sCID, string sKenn, string sWebservicePWD) {
            return base.Channel.holeRARCBenutzerdatenPerCID(sCID, sKenn, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of holeRARCBenutzerdatenPerCID.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholeRARCBenutzerdatenPerCID(string sCID, string sKenn, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholeRARCBenutzerdatenPerCID(sCID, sKenn, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Completes BeginholeRARCBenutzerdatenPerCID.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndholeRARCBenutzerdatenPerCID(System.IAsyncResult result) {
            return base.Channel.EndholeRARCBenutzerdatenPerCID(result);
        }
        
        /// <summary>
        /// Three strings at indexes 0 to 2.
        /// </summary>
        private System.IAsyncResult OnBeginholeRARCBenutzerdatenPerCID(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sCID = ((string)(inValues[0]));
            string sKenn = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BeginholeRARCBenutzerdatenPerCID(sCID, sKenn, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndholeRARCBenutzerdatenPerCID(System.IAsyncResult result) {
            string retVal = this.EndholeRARCBenutzerdatenPerCID(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holeRARCBenutzerdatenPerCIDCompleted when subscribed.
        /// </summary>
        private void OnholeRARCBenutzerdatenPerCIDCompleted(object state) {
            if ((this.holeRARCBenutzerdatenPerCIDCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holeRARCBenutzerdatenPerCIDCompleted(this, new holeRARCBenutzerdatenPerCIDCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void holeRARCBenutzerdatenPerCIDAsync(string sCID, string sKenn, string sWebservicePWD) {
            this.holeRARCBenutzerdatenPerCIDAsync(sCID, sKenn, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the read.
        /// </summary>
        public void holeRARCBenutzerdatenPerCIDAsync(string sCID, string sKenn, string sWebservicePWD, object userState) {
            if ((this.onBeginholeRARCBenutzerdatenPerCIDDelegate == null)) {
                this.onBeginholeRARCBenutzerdatenPerCIDDelegate = new BeginOperationDelegate(this.OnBeginholeRARCBenutzerdatenPerCID);
            }
            if ((this.onEndholeRARCBenutzerdatenPerCIDDelegate == null)) {
                this.onEndholeRARCBenutzerdatenPerCIDDelegate = new EndOperationDelegate(this.OnEndholeRARCBenutzerdatenPerCID);
            }
            if ((this.onholeRARCBenutzerdatenPerCIDCompletedDelegate == null)) {
                this.onholeRARCBenutzerdatenPerCIDCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholeRARCBenutzerdatenPerCIDCompleted);
            }
            base.InvokeAsync(this.onBeginholeRARCBenutzerdatenPerCIDDelegate, new object[] {
                        sCID,
                        sKenn,
                        sWebservicePWD}, this.onEndholeRARCBenutzerdatenPerCIDDelegate, this.onholeRARCBenutzerdatenPerCIDCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call returning the DataSet that the channel deserialized from the reply. Unlike
        /// most operations here, it sends no sWebservicePWD, only sKdNr.
        /// </summary>
        public System.Data.DataSet GetData(string sKdNr) {
            return base.Channel.GetData(sKdNr);
        }
        
        /// <summary>
        /// Begin form of GetData.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetData(string sKdNr, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetData(sKdNr, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the DataSet from a finished BeginGetData call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.Data.DataSet EndGetData(System.IAsyncResult result) {
            return base.Channel.EndGetData(result);
        }
        
        /// <summary>
        /// Index 0 is sKdNr.
        /// </summary>
        private System.IAsyncResult OnBeginGetData(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            return this.BeginGetData(sKdNr, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the DataSet reference, not a copy of its tables, into e.Results.
        /// </summary>
        private object[] OnEndGetData(System.IAsyncResult result) {
            System.Data.DataSet retVal = this.EndGetData(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetDataCompleted when subscribed.
        /// </summary>
        private void OnGetDataCompleted(object state) {
            if ((this.GetDataCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.GetDataCompleted(this, new GetDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetDataAsync(string sKdNr) {
            this.GetDataAsync(sKdNr, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void GetDataAsync(string sKdNr, object userState) {
            if ((this.onBeginGetDataDelegate == null)) {
                this.onBeginGetDataDelegate = new BeginOperationDelegate(this.OnBeginGetData);
            }
            if ((this.onEndGetDataDelegate == null)) {
                this.onEndGetDataDelegate = new EndOperationDelegate(this.OnEndGetData);
            }
            if ((this.onGetDataCompletedDelegate == null)) {
                this.onGetDataCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetDataCompleted);
            }
            base.InvokeAsync(this.onBeginGetDataDelegate, new object[] {
                        sKdNr}, this.onEndGetDataDelegate, this.onGetDataCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with only sKdNr, returning a bool.
        /// </summary>
        public bool GetTest(string sKdNr) {
            return base.Channel.GetTest(sKdNr);
        }
        
        /// <summary>
        /// Begin form of GetTest.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetTest(string sKdNr, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetTest(sKdNr, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the bool from a finished BeginGetTest call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndGetTest(System.IAsyncResult result) {
            return base.Channel.EndGetTest(result);
        }
        
        /// <summary>
        /// Index 0 is sKdNr.
        /// </summary>
        private System.IAsyncResult OnBeginGetTest(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            return this.BeginGetTest(sKdNr, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the bool result.
        /// </summary>
        private object[] OnEndGetTest(System.IAsyncResult result) {
            bool retVal = this.EndGetTest(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetTestCompleted when subscribed.
        /// </summary>
        private void OnGetTestCompleted(object state) {
            if ((this.GetTestCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.GetTestCompleted(this, new GetTestCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetTestAsync(string sKdNr) {
            this.GetTestAsync(sKdNr, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the call.
        /// </summary>
        public void GetTestAsync(string sKdNr, object userState) {
            if ((this.onBeginGetTestDelegate == null)) {
                this.onBeginGetTestDelegate = new BeginOperationDelegate(this.OnBeginGetTest);
            }
            if ((this.onEndGetTestDelegate == null)) {
                this.onEndGetTestDelegate = new EndOperationDelegate(this.OnEndGetTest);
            }
            if ((this.onGetTestCompletedDelegate == null)) {
                this.onGetTestCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetTestCompleted);
            }
            base.InvokeAsync(this.onBeginGetTestDelegate, new object[] {
                        sKdNr}, this.onEndGetTestDelegate, this.onGetTestCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call keyed by sKennung, returning a DataSet.
        /// </summary>
        public System.Data.DataSet GetDataKennung(string sKennung) {
            return base.Channel.GetDataKennung(sKennung);
        }
        
        /// <summary>
        /// Begin form of GetDataKennung.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetDataKennung(string sKennung, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetDataKennung(sKennung, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the DataSet from a finished BeginGetDataKennung call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.Data.DataSet EndGetDataKennung(System.IAsyncResult result) {
            return base.Channel.EndGetDataKennung(result);
        }
        
        /// <summary>
        /// Index 0 is sKennung.
        /// </summary>
        private System.IAsyncResult OnBeginGetDataKennung(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKennung = ((string)(inValues[0]));
            return this.BeginGetDataKennung(sKennung, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the DataSet reference for the event args.
        /// </summary>
        private object[] OnEndGetDataKennung(System.IAsyncResult result) {
            System.Data.DataSet retVal = this.EndGetDataKennung(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetDataKennungCompleted when subscribed.
        /// </summary>
        private void OnGetDataKennungCompleted(object state) {
            if ((this.GetDataKennungCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.GetDataKennungCompleted(this, new GetDataKennungCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetDataKennungAsync(string sKennung) {
            this.GetDataKennungAsync(sKennung, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void GetDataKennungAsync(string sKennung, object userState) {
            if ((this.onBeginGetDataKennungDelegate == null)) {
                this.onBeginGetDataKennungDelegate = new BeginOperationDelegate(this.OnBeginGetDataKennung);
            }
            if ((this.onEndGetDataKennungDelegate == null)) {
                this.onEndGetDataKennungDelegate = new EndOperationDelegate(this.OnEndGetDataKennung);
            }
            if ((this.onGetDataKennungCompletedDelegate == null)) {
                this.onGetDataKennungCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetDataKennungCompleted);
            }
            base.InvokeAsync(this.onBeginGetDataKennungDelegate, new object[] {
                        sKennung}, this.onEndGetDataKennungDelegate, this.onGetDataKennungCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call sending five strings, including sAppId; it returns the reply as an
        /// XmlNode.
        /// </summary>
        public System.Xml.XmlNode getSClipGroupUser(string sKundenNr, string sEmailAdresse, string sPwd, string sAppId, string sWebservicePWD) {
            return base.Channel.getSClipGroupUser(sKundenNr, sEmailAdresse, sPwd, sAppId, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of getSClipGroupUser.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegingetSClipGroupUser(string sKundenNr, string sEmailAdresse, string sPwd, string sAppId, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegingetSClipGroupUser(sKundenNr, sEmailAdresse, sPwd, sAppId, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the XmlNode from a finished BegingetSClipGroupUser call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.Xml.XmlNode EndgetSClipGroupUser(System.IAsyncResult result) {
            return base.Channel.EndgetSClipGroupUser(result);
        }
        
        /// <summary>
        /// Five strings at indexes 0 to 4; sAppId sits at index 3, just before sWebservicePWD.
        /// </summary>
        private System.IAsyncResult OnBegingetSClipGroupUser(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKundenNr = ((string)(inValues[0]));
            string sEmailAdresse = ((string)(inValues[1]));
            string sPwd = ((string)(inValues[2]));
            string sAppId = ((string)(inValues[3]));
            string sWebservicePWD = ((string)(inValues[4]));
            return this.BegingetSClipGroupUser(sKundenNr, sEmailAdresse, sPwd, sAppId, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the XmlNode reference for the event args.
        /// </summary>
        private object[] OnEndgetSClipGroupUser(System.IAsyncResult result) {
            System.Xml.XmlNode retVal = this.EndgetSClipGroupUser(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getSClipGroupUserCompleted when subscribed.
        /// </summary>
        private void OngetSClipGroupUserCompleted(object state) {
            if ((this.getSClipGroupUserCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getSClipGroupUserCompleted(this, new getSClipGroupUserCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void getSClipGroupUserAsync(string sKundenNr, string sEmailAdresse, string sPwd, string sAppId, string sWebservicePWD) {
            this.getSClipGroupUserAsync(sKundenNr, sEmailAdresse, sPwd, sAppId, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the call.
        /// </summary>
        public void getSClipGroupUserAsync(string sKundenNr, string sEmailAdresse, string sPwd, string sAppId, string sWebservicePWD, object userState) {
            if ((this.onBegingetSClipGroupUserDelegate == null)) {
                this.onBegingetSClipGroupUserDelegate = new BeginOperationDelegate(this.OnBegingetSClipGroupUser);
            }
            if ((this.onEndgetSClipGroupUserDelegate == null)) {
                this.onEndgetSClipGroupUserDelegate = new EndOperationDelegate(this.OnEndgetSClipGroupUser);
            }
            if ((this.ongetSClipGroupUserCompletedDelegate == null)) {
                this.ongetSClipGroupUserCompletedDelegate = new System.Threading.SendOrPostCallback(this.OngetSClipGroupUserCompleted);
            }
            base.InvokeAsync(this.onBegingetSClipGroupUserDelegate, new object[] {
                        sKundenNr,
                        sEmailAdresse,
                        sPwd,
                        sAppId,
                        sWebservicePWD}, this.onEndgetSClipGroupUserDelegate, this.ongetSClipGroupUserCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with four strings that returns an XmlNode. It has the same layout as
        /// getSClipGroupUser without sAppId.
        /// </summary>
        public System.Xml.XmlNode getSClipProduktStatus(string sKundenNr, string sEmailAdresse, string sPwd, string sWebservicePWD) {
            return base.Channel.getSClipProduktStatus(sKundenNr, sEmailAdresse, sPwd, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of getSClipProduktStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegingetSClipProduktStatus(string sKundenNr, string sEmailAdresse, string sPwd, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegingetSClipProduktStatus(sKundenNr, sEmailAdresse, sPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the XmlNode from a finished BegingetSClipProduktStatus call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.Xml.XmlNode EndgetSClipProduktStatus(System.IAsyncResult result) {
            return base.Channel.EndgetSClipProduktStatus(result);
        }
        
        /// <summary>
        /// Four strings at indexes 0 to 3.
        /// </summary>
        private System.IAsyncResult OnBegingetSClipProduktStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKundenNr = ((string)(inValues[0]));
            string sEmailAdresse = ((string)(inValues[1]));
            string sPwd = ((string)(inValues[2]));
            string sWebservicePWD = ((string)(inValues[3]));
            return this.BegingetSClipProduktStatus(sKundenNr, sEmailAdresse, sPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the XmlNode reference.
        /// </summary>
        private object[] OnEndgetSClipProduktStatus(System.IAsyncResult result) {
            System.Xml.XmlNode retVal = this.EndgetSClipProduktStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getSClipProduktStatusCompleted when subscribed.
        /// </summary>
        private void OngetSClipProduktStatusCompleted(object state) {
            if ((this.getSClipProduktStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getSClipProduktStatusCompleted(this, new getSClipProduktStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void getSClipProduktStatusAsync(string sKundenNr, string sEmailAdresse, string sPwd, string sWebservicePWD) {
            this.getSClipProduktStatusAsync(sKundenNr, sEmailAdresse, sPwd, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void getSClipProduktStatusAsync(string sKundenNr, string sEmailAdresse, string sPwd, string sWebservicePWD, object userState) {
            if ((this.onBegingetSClipProduktStatusDelegate == null)) {
                this.onBegingetSClipProduktStatusDelegate = new BeginOperationDelegate(this.OnBegingetSClipProduktStatus);
            }
            if ((this.onEndgetSClipProduktStatusDelegate == null)) {
                this.onEndgetSClipProduktStatusDelegate = new EndOperationDelegate(this.OnEndgetSClipProduktStatus);
            }
            if ((this.ongetSClipProduktStatusCompletedDelegate == null)) {
                this.ongetSClipProduktStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OngetSClipProduktStatusCompleted);
            }
            base.InvokeAsync(this.onBegingetSClipProduktStatusDelegate, new object[] {
                        sKundenNr,
                        sEmailAdresse,
                        sPwd,
                        sWebservicePWD}, this.onEndgetSClipProduktStatusDelegate, this.ongetSClipProduktStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call keyed by email address and password rather than sKundenNr. It returns an
        /// int.
        /// </summary>
        public int checkSClipStatus(string sEmailAdresse, string sPwd, string sWebservicePWD) {
            return base.Channel.checkSClipStatus(sEmailAdresse, sPwd, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of checkSClipStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BegincheckSClipStatus(string sEmailAdresse, string sPwd, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BegincheckSClipStatus(sEmailAdresse, sPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the int from a finished BegincheckSClipStatus call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int EndcheckSClipStatus(System.IAsyncResult result) {
            return base.Channel.EndcheckSClipStatus(result);
        }
        
        /// <summary>
        /// Three strings at indexes 0 to 2.
        /// </summary>
        private System.IAsyncResult OnBegincheckSClipStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sEmailAdresse = ((string)(inValues[0]));
            string sPwd = ((string)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BegincheckSClipStatus(sEmailAdresse, sPwd, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the int result.
        /// </summary>
        private object[] OnEndcheckSClipStatus(System.IAsyncResult result) {
            int retVal = this.EndcheckSClipStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises checkSClipStatusCompleted when subscribed.
        /// </summary>
        private void OncheckSClipStatusCompleted(object state) {
            if ((this.checkSClipStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.checkSClipStatusCompleted(this, new checkSClipStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void checkSClipStatusAsync(string sEmailAdresse, string sPwd, string sWebservicePWD) {
            this.checkSClipStatusAsync(sEmailAdresse, sPwd, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the call.
        /// </summary>
        public void checkSClipStatusAsync(string sEmailAdresse, string sPwd, string sWebservicePWD, object userState) {
            if ((this.onBegincheckSClipStatusDelegate == null)) {
                this.onBegincheckSClipStatusDelegate = new BeginOperationDelegate(this.OnBegincheckSClipStatus);
            }
            if ((this.onEndcheckSClipStatusDelegate == null)) {
                this.onEndcheckSClipStatusDelegate = new EndOperationDelegate(this.OnEndcheckSClipStatus);
            }
            if ((this.oncheckSClipStatusCompletedDelegate == null)) {
                this.oncheckSClipStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OncheckSClipStatusCompleted);
            }
            base.InvokeAsync(this.onBegincheckSClipStatusDelegate, new object[] {
                        sEmailAdresse,
                        sPwd,
                        sWebservicePWD}, this.onEndcheckSClipStatusDelegate, this.oncheckSClipStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with an int iMitgliedId and sWebservicePwd, returning an int.
        /// </summary>
        public int AvvStatus(int iMitgliedId, string sWebservicePwd) {
            return base.Channel.AvvStatus(iMitgliedId, sWebservicePwd);
        }
        
        /// <summary>
        /// Begin form of AvvStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAvvStatus(int iMitgliedId, string sWebservicePwd, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAvvStatus(iMitgliedId, sWebservicePwd, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the int from a finished BeginAvvStatus call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int EndAvvStatus(System.IAsyncResult result) {
            return base.Channel.EndAvvStatus(result);
        }
        
        /// <summary>
        /// Index 0 is an int; index 1 is a string.
        /// </summary>
        private System.IAsyncResult OnBeginAvvStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iMitgliedId = ((int)(inValues[0]));
            string sWebservicePwd = ((string)(inValues[1]));
            return this.BeginAvvStatus(iMitgliedId, sWebservicePwd, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the int result.
        /// </summary>
        private object[] OnEndAvvStatus(System.IAsyncResult result) {
            int retVal = this.EndAvvStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises AvvStatusCompleted when subscribed.
        /// </summary>
        private void OnAvvStatusCompleted(object state) {
            if ((this.AvvStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.AvvStatusCompleted(this, new AvvStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void AvvStatusAsync(int iMitgliedId, string sWebservicePwd) {
            this.AvvStatusAsync(iMitgliedId, sWebservicePwd, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void AvvStatusAsync(int iMitgliedId, string sWebservicePwd, object userState) {
            if ((this.onBeginAvvStatusDelegate == null)) {
                this.onBeginAvvStatusDelegate = new BeginOperationDelegate(this.OnBeginAvvStatus);
            }
            if ((this.onEndAvvStatusDelegate == null)) {
                this.onEndAvvStatusDelegate = new EndOperationDelegate(this.OnEndAvvStatus);
            }
            if ((this.onAvvStatusCompletedDelegate == null)) {
                this.onAvvStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAvvStatusCompleted);
            }
            base.InvokeAsync(this.onBeginAvvStatusDelegate, new object[] {
                        iMitgliedId,
                        sWebservicePwd}, this.onEndAvvStatusDelegate, this.onAvvStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with two ints and sWebservicePWD. The result is an int, not a bool, so
        /// callers compare its value instead of testing it as a flag.
        /// </summary>
        public int istRechercheProduktErlaubt(int iMitgliedID, int iProduktID, string sWebservicePWD) {
            return base.Channel.istRechercheProduktErlaubt(iMitgliedID, iProduktID, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of istRechercheProduktErlaubt.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginistRechercheProduktErlaubt(int iMitgliedID, int iProduktID, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginistRechercheProduktErlaubt(iMitgliedID, iProduktID, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the int from a finished BeginistRechercheProduktErlaubt call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int EndistRechercheProduktErlaubt(System.IAsyncResult result) {
            return base.Channel.EndistRechercheProduktErlaubt(result);
        }
        
        /// <summary>
        /// Indexes 0 and 1 are both unboxed as int, so swapping iMitgliedID and iProduktID in the
        /// array would pass both casts and send the numbers in the wrong slots.
        /// </summary>
        private System.IAsyncResult OnBeginistRechercheProduktErlaubt(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int iMitgliedID = ((int)(inValues[0]));
            int iProduktID = ((int)(inValues[1]));
            string sWebservicePWD = ((string)(inValues[2]));
            return this.BeginistRechercheProduktErlaubt(iMitgliedID, iProduktID, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the int result.
        /// </summary>
        private object[] OnEndistRechercheProduktErlaubt(System.IAsyncResult result) {
            int retVal = this.EndistRechercheProduktErlaubt(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises istRechercheProduktErlaubtCompleted when subscribed.
        /// </summary>
        private void OnistRechercheProduktErlaubtCompleted(object state) {
            if ((this.istRechercheProduktErlaubtCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.istRechercheProduktErlaubtCompleted(this, new istRechercheProduktErlaubtCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void istRechercheProduktErlaubtAsync(int iMitgliedID, int iProduktID, string sWebservicePWD) {
            this.istRechercheProduktErlaubtAsync(iMitgliedID, iProduktID, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the call.
        /// </summary>
        public void istRechercheProduktErlaubtAsync(int iMitgliedID, int iProduktID, string sWebservicePWD, object userState) {
            if ((this.onBeginistRechercheProduktErlaubtDelegate == null)) {
                this.onBeginistRechercheProduktErlaubtDelegate = new BeginOperationDelegate(this.OnBeginistRechercheProduktErlaubt);
            }
            if ((this.onEndistRechercheProduktErlaubtDelegate == null)) {
                this.onEndistRechercheProduktErlaubtDelegate = new EndOperationDelegate(this.OnEndistRechercheProduktErlaubt);
            }
            if ((this.onistRechercheProduktErlaubtCompletedDelegate == null)) {
                this.onistRechercheProduktErlaubtCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnistRechercheProduktErlaubtCompleted);
            }
            base.InvokeAsync(this.onBeginistRechercheProduktErlaubtDelegate, new object[] {
                        iMitgliedID,
                        iProduktID,
                        sWebservicePWD}, this.onEndistRechercheProduktErlaubtDelegate, this.onistRechercheProduktErlaubtCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with an int and two strings, returning a string. The contract's parameter
        /// names here are benutzerNr, pw and wsPw.
        /// </summary>
        public string HoleBenutzerStatus(int benutzerNr, string pw, string wsPw) {
            return base.Channel.HoleBenutzerStatus(benutzerNr, pw, wsPw);
        }
        
        /// <summary>
        /// Begin form of HoleBenutzerStatus.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginHoleBenutzerStatus(int benutzerNr, string pw, string wsPw, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginHoleBenutzerStatus(benutzerNr, pw, wsPw, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string from a finished BeginHoleBenutzerStatus call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndHoleBenutzerStatus(System.IAsyncResult result) {
            return base.Channel.EndHoleBenutzerStatus(result);
        }
        
        /// <summary>
        /// Index 0 is an int; indexes 1 and 2 are strings.
        /// </summary>
        private System.IAsyncResult OnBeginHoleBenutzerStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int benutzerNr = ((int)(inValues[0]));
            string pw = ((string)(inValues[1]));
            string wsPw = ((string)(inValues[2]));
            return this.BeginHoleBenutzerStatus(benutzerNr, pw, wsPw, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndHoleBenutzerStatus(System.IAsyncResult result) {
            string retVal = this.EndHoleBenutzerStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises HoleBenutzerStatusCompleted when subscribed.
        /// </summary>
        private void OnHoleBenutzerStatusCompleted(object state) {
            if ((this.HoleBenutzerStatusCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.HoleBenutzerStatusCompleted(this, new HoleBenutzerStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void HoleBenutzerStatusAsync(int benutzerNr, string pw, string wsPw) {
            this.HoleBenutzerStatusAsync(benutzerNr, pw, wsPw, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call.
        /// </summary>
        public void HoleBenutzerStatusAsync(int benutzerNr, string pw, string wsPw, object userState) {
            if ((this.onBeginHoleBenutzerStatusDelegate == null)) {
                this.onBeginHoleBenutzerStatusDelegate = new BeginOperationDelegate(this.OnBeginHoleBenutzerStatus);
            }
            if ((this.onEndHoleBenutzerStatusDelegate == null)) {
                this.onEndHoleBenutzerStatusDelegate = new EndOperationDelegate(this.OnEndHoleBenutzerStatus);
            }
            if ((this.onHoleBenutzerStatusCompletedDelegate == null)) {
                this.onHoleBenutzerStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnHoleBenutzerStatusCompleted);
            }
            base.InvokeAsync(this.onBeginHoleBenutzerStatusDelegate, new object[] {
                        benutzerNr,
                        pw,
                        wsPw}, this.onEndHoleBenutzerStatusDelegate, this.onHoleBenutzerStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with sProdukt alone and no sWebservicePWD; it returns a string.
        /// </summary>
        public string LeseProduktInfos(string sProdukt) {
            return base.Channel.LeseProduktInfos(sProdukt);
        }
        
        /// <summary>
        /// Begin form of LeseProduktInfos.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginLeseProduktInfos(string sProdukt, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLeseProduktInfos(sProdukt, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string from a finished BeginLeseProduktInfos call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndLeseProduktInfos(System.IAsyncResult result) {
            return base.Channel.EndLeseProduktInfos(result);
        }
        
        /// <summary>
        /// Index 0 is sProdukt.
        /// </summary>
        private System.IAsyncResult OnBeginLeseProduktInfos(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProdukt = ((string)(inValues[0]));
            return this.BeginLeseProduktInfos(sProdukt, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndLeseProduktInfos(System.IAsyncResult result) {
            string retVal = this.EndLeseProduktInfos(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises LeseProduktInfosCompleted when subscribed.
        /// </summary>
        private void OnLeseProduktInfosCompleted(object state) {
            if ((this.LeseProduktInfosCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.LeseProduktInfosCompleted(this, new LeseProduktInfosCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void LeseProduktInfosAsync(string sProdukt) {
            this.LeseProduktInfosAsync(sProdukt, null);
        }
        
        /// <summary>
        /// Lazily creates the delegates and queues the call.
        /// </summary>
        public void LeseProduktInfosAsync(string sProdukt, object userState) {
            if ((this.onBeginLeseProduktInfosDelegate == null)) {
                this.onBeginLeseProduktInfosDelegate = new BeginOperationDelegate(this.OnBeginLeseProduktInfos);
            }
            if ((this.onEndLeseProduktInfosDelegate == null)) {
                this.onEndLeseProduktInfosDelegate = new EndOperationDelegate(this.OnEndLeseProduktInfos);
            }
            if ((this.onLeseProduktInfosCompletedDelegate == null)) {
                this.onLeseProduktInfosCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLeseProduktInfosCompleted);
            }
            base.InvokeAsync(this.onBeginLeseProduktInfosDelegate, new object[] {
                        sProdukt}, this.onEndLeseProduktInfosDelegate, this.onLeseProduktInfosCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking call with sKdNr and sWebservicePWD, returning a string.
        /// </summary>
        public string holeRaePostBenutzerZuKdNr(string sKdNr, string sWebservicePWD) {
            return base.Channel.holeRaePostBenutzerZuKdNr(sKdNr, sWebservicePWD);
        }
        
        /// <summary>
        /// Begin form of holeRaePostBenutzerZuKdNr.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginholeRaePostBenutzerZuKdNr(string sKdNr, string sWebservicePWD, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginholeRaePostBenutzerZuKdNr(sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the string from a finished BeginholeRaePostBenutzerZuKdNr call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndholeRaePostBenutzerZuKdNr(System.IAsyncResult result) {
            return base.Channel.EndholeRaePostBenutzerZuKdNr(result);
        }
        
        /// <summary>
        /// Two strings at indexes 0 and 1.
        /// </summary>
        private System.IAsyncResult OnBeginholeRaePostBenutzerZuKdNr(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sKdNr = ((string)(inValues[0]));
            string sWebservicePWD = ((string)(inValues[1]));
            return this.BeginholeRaePostBenutzerZuKdNr(sKdNr, sWebservicePWD, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string reply.
        /// </summary>
        private object[] OnEndholeRaePostBenutzerZuKdNr(System.IAsyncResult result) {
            string retVal = this.EndholeRaePostBenutzerZuKdNr(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises holeRaePostBenutzerZuKdNrCompleted when subscribed.
        /// </summary>
        private void OnholeRaePostBenutzerZuKdNrCompleted(object state) {
            if ((this.holeRaePostBenutzerZuKdNrCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.holeRaePostBenutzerZuKdNrCompleted(this, new holeRaePostBenutzerZuKdNrCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void holeRaePostBenutzerZuKdNrAsync(string sKdNr, string sWebservicePWD) {
            this.holeRaePostBenutzerZuKdNrAsync(sKdNr, sWebservicePWD, null);
        }
        
        /// <summary>
        /// Prepares the delegates and starts the call. Like every Async method here, it returns
        /// before the reply arrives, and the result comes only through the completed event.
        /// </summary>
        public void holeRaePostBenutzerZuKdNrAsync(string sKdNr, string sWebservicePWD, object userState) {
            if ((this.onBeginholeRaePostBenutzerZuKdNrDelegate == null)) {
                this.onBeginholeRaePostBenutzerZuKdNrDelegate = new BeginOperationDelegate(this.OnBeginholeRaePostBenutzerZuKdNr);
            }
            if ((this.onEndholeRaePostBenutzerZuKdNrDelegate == null)) {
                this.onEndholeRaePostBenutzerZuKdNrDelegate = new EndOperationDelegate(this.OnEndholeRaePostBenutzerZuKdNr);
            }
            if ((this.onholeRaePostBenutzerZuKdNrCompletedDelegate == null)) {
                this.onholeRaePostBenutzerZuKdNrCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnholeRaePostBenutzerZuKdNrCompleted);
            }
            base.InvokeAsync(this.onBeginholeRaePostBenutzerZuKdNrDelegate, new object[] {
                        sKdNr,
                        sWebservicePWD}, this.onEndholeRaePostBenutzerZuKdNrDelegate, this.onholeRaePostBenutzerZuKdNrCompletedDelegate, userState);
        }
    }
}
