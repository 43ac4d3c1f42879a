namespace talrevik.central.net.selvolio.abo_funcs {
    public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<abo_funcsSoap>, abo_funcsSoap {
        public void AlleNutzerInfosOhneBilddatenAsync(int nutzerkennung, string pw, string produktKuerzel, object userState) {
            if ((this.onBeginAlleNutzerInfosOhneBilddatenDelegate == null)) {
                this.onBeginAlleNutzerInfosOhneBilddatenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginAlleNutzerInfosOhneBilddaten);
            }
            if ((this.onEndAlleNutzerInfosOhneBilddatenDelegate == null)) {
                this.onEndAlleNutzerInfosOhneBilddatenDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndAlleNutzerInfosOhneBilddaten);
            }
            if ((this.onAlleNutzerInfosOhneBilddatenCompletedDelegate == null)) {
                this.onAlleNutzerInfosOhneBilddatenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAlleNutzerInfosOhneBilddatenCompleted);
            }
            this.InvokeAsync(this.onBeginAlleNutzerInfosOhneBilddatenDelegate, new object[] {
                        nutzerkennung,
                        pw,
                        produktKuerzel}, this.onEndAlleNutzerInfosOhneBilddatenDelegate, this.onAlleNutzerInfosOhneBilddatenCompletedDelegate, userState);
        }

        public string AlleNutzerInfosErweitert2(int Nutzerkennung, string sPW, string sProduktKuerzel, string sBenutzername, string sKdnr) {
            return base.Channel.AlleNutzerInfosErweitert2(Nutzerkennung, sPW, sProduktKuerzel, sBenutzername, sKdnr);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAlleNutzerInfosErweitert2(int Nutzerkennung, string sPW, string sProduktKuerzel, string sBenutzername, string sKdnr, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAlleNutzerInfosErweitert2(Nutzerkennung, sPW, sProduktKuerzel, sBenutzername, sKdnr, callback, asyncState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndAlleNutzerInfosErweitert2(System.IAsyncResult result) {
            return base.Channel.EndAlleNutzerInfosErweitert2(result);
        }
        
        private System.IAsyncResult OnBeginAlleNutzerInfosErweitert2(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sProduktKuerzel = ((string)(inValues[2]));
            string sBenutzername = ((string)(inValues[3]));
            string sKdnr = ((string)(inValues[4]));
            return this.BeginAlleNutzerInfosErweitert2(Nutzerkennung, sPW, sProduktKuerzel, sBenutzername, sKdnr, callback, asyncState);
        }
        
        private object[] OnEndAlleNutzerInfosErweitert2(System.IAsyncResult result) {
            string retVal = this.EndAlleNutzerInfosErweitert2(result);
            return new object[] {
                    retVal};
        }
        
        private void OnAlleNutzerInfosErweitert2Completed(object state) {
            if ((this.AlleNutzerInfosErweitert2Completed != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AlleNutzerInfosErweitert2Completed(this, new AlleNutzerInfosErweitert2CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void AlleNutzerInfosErweitert2Async(int Nutzerkennung, string sPW, string sProduktKuerzel, string sBenutzername, string sKdnr) {
            this.AlleNutzerInfosErweitert2Async(Nutzerkennung, sPW, sProduktKuerzel, sBenutzername, sKdnr, null);
        }
        
        public void AlleNutzerInfosErweitert2Async(int Nutzerkennung, string sPW, string sProduktKuerzel, string sBenutzername, string sKdnr, object userState) {
            if ((this.onBeginAlleNutzerInfosErweitert2Delegate == null)) {
                this.onBeginAlleNutzerInfosErweitert2Delegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginAlleNutzerInfosErweitert2);
            }
            if ((this.onEndAlleNutzerInfosErweitert2Delegate == null)) {
                this.onEndAlleNutzerInfosErweitert2Delegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndAlleNutzerInfosErweitert2);
            }
            if ((this.onAlleNutzerInfosErweitert2CompletedDelegate == null)) {
                this.onAlleNutzerInfosErweitert2CompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAlleNutzerInfosErweitert2Completed);
            }
            base.InvokeAsync(this.onBeginAlleNutzerInfosErweitert2Delegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        sProduktKuerzel,
                        sBenutzername,
                        sKdnr}, this.onEndAlleNutzerInfosErweitert2Delegate, this.onAlleNutzerInfosErweitert2CompletedDelegate, userState);
        }
        
        public string AlleNutzerInfosErweitert(int Nutzerkennung, string sPW, string sProduktKuerzel) {
            return base.Channel.AlleNutzerInfosErweitert(Nutzerkennung, sPW, sProduktKuerzel);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAlleNutzerInfosErweitert(int Nutzerkennung, string sPW, string sProduktKuerzel, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAlleNutzerInfosErweitert(Nutzerkennung, sPW, sProduktKuerzel, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndAlleNutzerInfosErweitert(System.IAsyncResult result) {
            return base.Channel.EndAlleNutzerInfosErweitert(result);
        }
        
        private System.IAsyncResult OnBeginAlleNutzerInfosErweitert(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sProduktKuerzel = ((string)(inValues[2]));
            return this.BeginAlleNutzerInfosErweitert(Nutzerkennung, sPW, sProduktKuerzel, callback, asyncState);
        }
        
        private object[] OnEndAlleNutzerInfosErweitert(System.IAsyncResult result) {
            string retVal = this.EndAlleNutzerInfosErweitert(result);
            return new object[] {
                    retVal};
        }
        
        private void OnAlleNutzerInfosErweitertCompleted(object state) {
            if ((this.AlleNutzerInfosErweitertCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AlleNutzerInfosErweitertCompleted(this, new AlleNutzerInfosErweitertCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void AlleNutzerInfosErweitertAsync(int Nutzerkennung, string sPW, string sProduktKuerzel) {
            this.AlleNutzerInfosErweitertAsync(Nutzerkennung, sPW, sProduktKuerzel, null);
        }
        
        public void AlleNutzerInfosErweitertAsync(int Nutzerkennung, string sPW, string sProduktKuerzel, object userState) {
            if ((this.onBeginAlleNutzerInfosErweitertDelegate == null)) {
                this.onBeginAlleNutzerInfosErweitertDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginAlleNutzerInfosErweitert);
            }
            if ((this.onEndAlleNutzerInfosErweitertDelegate == null)) {
                this.onEndAlleNutzerInfosErweitertDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndAlleNutzerInfosErweitert);
            }
            if ((this.onAlleNutzerInfosErweitertCompletedDelegate == null)) {
                this.onAlleNutzerInfosErweitertCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAlleNutzerInfosErweitertCompleted);
            }
            base.InvokeAsync(this.onBeginAlleNutzerInfosErweitertDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        sProduktKuerzel}, this.onEndAlleNutzerInfosErweitertDelegate, this.onAlleNutzerInfosErweitertCompletedDelegate, userState);
        }
        
        public string IstDeSyncAktivErweitert(string sBenutzername, int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel) {
            return base.Channel.IstDeSyncAktivErweitert(sBenutzername, Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstDeSyncAktivErweitert(string sBenutzername, int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstDeSyncAktivErweitert(sBenutzername, Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstDeSyncAktivErweitert(System.IAsyncResult result) {
            return base.Channel.EndIstDeSyncAktivErweitert(result);
        }
        
        private System.IAsyncResult OnBeginIstDeSyncAktivErweitert(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sBenutzername = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            string sKdnr = ((string)(inValues[3]));
            string sGeraeteId = ((string)(inValues[4]));
            string sDeSyncSchluessel = ((string)(inValues[5]));
            return this.BeginIstDeSyncAktivErweitert(sBenutzername, Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel, callback, asyncState);
        }
        
        private object[] OnEndIstDeSyncAktivErweitert(System.IAsyncResult result) {
            string retVal = this.EndIstDeSyncAktivErweitert(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstDeSyncAktivErweitertCompleted(object state) {
            if ((this.IstDeSyncAktivErweitertCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstDeSyncAktivErweitertCompleted(this, new IstDeSyncAktivErweitertCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstDeSyncAktivErweitertAsync(string sBenutzername, int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel) {
            this.IstDeSyncAktivErweitertAsync(sBenutzername, Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel, null);
        }
        
        public void IstDeSyncAktivErweitertAsync(string sBenutzername, int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel, object userState) {
            if ((this.onBeginIstDeSyncAktivErweitertDelegate == null)) {
                this.onBeginIstDeSyncAktivErweitertDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstDeSyncAktivErweitert);
            }
            if ((this.onEndIstDeSyncAktivErweitertDelegate == null)) {
                this.onEndIstDeSyncAktivErweitertDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstDeSyncAktivErweitert);
            }
            if ((this.onIstDeSyncAktivErweitertCompletedDelegate == null)) {
                this.onIstDeSyncAktivErweitertCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstDeSyncAktivErweitertCompleted);
            }
            base.InvokeAsync(this.onBeginIstDeSyncAktivErweitertDelegate, new object[] {
                        sBenutzername,
                        Nutzerkennung,
                        sPW,
                        sKdnr,
                        sGeraeteId,
                        sDeSyncSchluessel}, this.onEndIstDeSyncAktivErweitertDelegate, this.onIstDeSyncAktivErweitertCompletedDelegate, userState);
        }
        
        public string IstDeSyncAktiv(int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel) {
            return base.Channel.IstDeSyncAktiv(Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstDeSyncAktiv(int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstDeSyncAktiv(Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstDeSyncAktiv(System.IAsyncResult result) {
            return base.Channel.EndIstDeSyncAktiv(result);
        }
        
        private System.IAsyncResult OnBeginIstDeSyncAktiv(object[] inValues, System.AsyncCallback callback, object asyncState) {
            int Nutzerkennung = ((int)(inValues[0]));
            string sPW = ((string)(inValues[1]));
            string sKdnr = ((string)(inValues[2]));
            string sGeraeteId = ((string)(inValues[3]));
            string sDeSyncSchluessel = ((string)(inValues[4]));
            return this.BeginIstDeSyncAktiv(Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel, callback, asyncState);
        }
        
        private object[] OnEndIstDeSyncAktiv(System.IAsyncResult result) {
            string retVal = this.EndIstDeSyncAktiv(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstDeSyncAktivCompleted(object state) {
            if ((this.IstDeSyncAktivCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstDeSyncAktivCompleted(this, new IstDeSyncAktivCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstDeSyncAktivAsync(int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel) {
            this.IstDeSyncAktivAsync(Nutzerkennung, sPW, sKdnr, sGeraeteId, sDeSyncSchluessel, null);
        }
        
        public void IstDeSyncAktivAsync(int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel, object userState) {
            if ((this.onBeginIstDeSyncAktivDelegate == null)) {
                this.onBeginIstDeSyncAktivDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstDeSyncAktiv);
            }
            if ((this.onEndIstDeSyncAktivDelegate == null)) {
                this.onEndIstDeSyncAktivDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstDeSyncAktiv);
            }
            if ((this.onIstDeSyncAktivCompletedDelegate == null)) {
                this.onIstDeSyncAktivCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstDeSyncAktivCompleted);
            }
            base.InvokeAsync(this.onBeginIstDeSyncAktivDelegate, new object[] {
                        Nutzerkennung,
                        sPW,
                        sKdnr,
                        sGeraeteId,
                        sDeSyncSchluessel}, this.onEndIstDeSyncAktivDelegate, this.onIstDeSyncAktivCompletedDelegate, userState);
        }
        
        public string IstProduktAktivErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sBenutzername, string sKdnr) {
            return base.Channel.IstProduktAktivErweitert(sProduktKuerzel, Nutzerkennung, sPW, sBenutzername, sKdnr);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstProduktAktivErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sBenutzername, string sKdnr, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstProduktAktivErweitert(sProduktKuerzel, Nutzerkennung, sPW, sBenutzername, sKdnr, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstProduktAktivErweitert(System.IAsyncResult result) {
            return base.Channel.EndIstProduktAktivErweitert(result);
        }
        
        private System.IAsyncResult OnBeginIstProduktAktivErweitert(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            string sBenutzername = ((string)(inValues[3]));
            string sKdnr = ((string)(inValues[4]));
            return this.BeginIstProduktAktivErweitert(sProduktKuerzel, Nutzerkennung, sPW, sBenutzername, sKdnr, callback, asyncState);
        }
        
        private object[] OnEndIstProduktAktivErweitert(System.IAsyncResult result) {
            string retVal = this.EndIstProduktAktivErweitert(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstProduktAktivErweitertCompleted(object state) {
            if ((this.IstProduktAktivErweitertCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstProduktAktivErweitertCompleted(this, new IstProduktAktivErweitertCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstProduktAktivErweitertAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sBenutzername, string sKdnr) {
            this.IstProduktAktivErweitertAsync(sProduktKuerzel, Nutzerkennung, sPW, sBenutzername, sKdnr, null);
        }
        
        public void IstProduktAktivErweitertAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, string sBenutzername, string sKdnr, object userState) {
            if ((this.onBeginIstProduktAktivErweitertDelegate == null)) {
                this.onBeginIstProduktAktivErweitertDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstProduktAktivErweitert);
            }
            if ((this.onEndIstProduktAktivErweitertDelegate == null)) {
                this.onEndIstProduktAktivErweitertDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstProduktAktivErweitert);
            }
            if ((this.onIstProduktAktivErweitertCompletedDelegate == null)) {
                this.onIstProduktAktivErweitertCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstProduktAktivErweitertCompleted);
            }
            base.InvokeAsync(this.onBeginIstProduktAktivErweitertDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW,
                        sBenutzername,
                        sKdnr}, this.onEndIstProduktAktivErweitertDelegate, this.onIstProduktAktivErweitertCompletedDelegate, userState);
        }
        
        public string IstProduktAktiv(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            return base.Channel.IstProduktAktiv(sProduktKuerzel, Nutzerkennung, sPW);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstProduktAktiv(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstProduktAktiv(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstProduktAktiv(System.IAsyncResult result) {
            return base.Channel.EndIstProduktAktiv(result);
        }
        
        private System.IAsyncResult OnBeginIstProduktAktiv(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            return this.BeginIstProduktAktiv(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        private object[] OnEndIstProduktAktiv(System.IAsyncResult result) {
            string retVal = this.EndIstProduktAktiv(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstProduktAktivCompleted(object state) {
            if ((this.IstProduktAktivCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstProduktAktivCompleted(this, new IstProduktAktivCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstProduktAktivAsync(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            this.IstProduktAktivAsync(sProduktKuerzel, Nutzerkennung, sPW, null);
        }
        
        public void IstProduktAktivAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, object userState) {
            if ((this.onBeginIstProduktAktivDelegate == null)) {
                this.onBeginIstProduktAktivDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstProduktAktiv);
            }
            if ((this.onEndIstProduktAktivDelegate == null)) {
                this.onEndIstProduktAktivDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstProduktAktiv);
            }
            if ((this.onIstProduktAktivCompletedDelegate == null)) {
                this.onIstProduktAktivCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstProduktAktivCompleted);
            }
            base.InvokeAsync(this.onBeginIstProduktAktivDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW}, this.onEndIstProduktAktivDelegate, this.onIstProduktAktivCompletedDelegate, userState);
        }
        
        public string IstProduktAbonniertMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            return base.Channel.IstProduktAbonniertMultiLiz(sProduktKuerzel, Nutzerkennung, sPW);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstProduktAbonniertMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstProduktAbonniertMultiLiz(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstProduktAbonniertMultiLiz(System.IAsyncResult result) {
            return base.Channel.EndIstProduktAbonniertMultiLiz(result);
        }
        
        private System.IAsyncResult OnBeginIstProduktAbonniertMultiLiz(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            return this.BeginIstProduktAbonniertMultiLiz(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        private object[] OnEndIstProduktAbonniertMultiLiz(System.IAsyncResult result) {
            string retVal = this.EndIstProduktAbonniertMultiLiz(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstProduktAbonniertMultiLizCompleted(object state) {
            if ((this.IstProduktAbonniertMultiLizCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstProduktAbonniertMultiLizCompleted(this, new IstProduktAbonniertMultiLizCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstProduktAbonniertMultiLizAsync(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            this.IstProduktAbonniertMultiLizAsync(sProduktKuerzel, Nutzerkennung, sPW, null);
        }
        
        public void IstProduktAbonniertMultiLizAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, object userState) {
            if ((this.onBeginIstProduktAbonniertMultiLizDelegate == null)) {
                this.onBeginIstProduktAbonniertMultiLizDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstProduktAbonniertMultiLiz);
            }
            if ((this.onEndIstProduktAbonniertMultiLizDelegate == null)) {
                this.onEndIstProduktAbonniertMultiLizDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstProduktAbonniertMultiLiz);
            }
            if ((this.onIstProduktAbonniertMultiLizCompletedDelegate == null)) {
                this.onIstProduktAbonniertMultiLizCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstProduktAbonniertMultiLizCompleted);
            }
            base.InvokeAsync(this.onBeginIstProduktAbonniertMultiLizDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW}, this.onEndIstProduktAbonniertMultiLizDelegate, this.onIstProduktAbonniertMultiLizCompletedDelegate, userState);
        }
        
        public string IstProduktAbonniertPlus(string sProduktKuerzel, int Nutzerkennung, string sPW, KeyValuePairStringString[] Parameter) {
            return base.Channel.IstProduktAbonniertPlus(sProduktKuerzel, Nutzerkennung, sPW, Parameter);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstProduktAbonniertPlus(string sProduktKuerzel, int Nutzerkennung, string sPW, KeyValuePairStringString[] Parameter, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstProduktAbonniertPlus(sProduktKuerzel, Nutzerkennung, sPW, Parameter, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstProduktAbonniertPlus(System.IAsyncResult result) {
            return base.Channel.EndIstProduktAbonniertPlus(result);
        }
        
        private System.IAsyncResult OnBeginIstProduktAbonniertPlus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            KeyValuePairStringString[] Parameter = ((KeyValuePairStringString[])(inValues[3]));
            return this.BeginIstProduktAbonniertPlus(sProduktKuerzel, Nutzerkennung, sPW, Parameter, callback, asyncState);
        }
        
        private object[] OnEndIstProduktAbonniertPlus(System.IAsyncResult result) {
            string retVal = this.EndIstProduktAbonniertPlus(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIstProduktAbonniertPlusCompleted(object state) {
            if ((this.IstProduktAbonniertPlusCompleted != null)) {
                System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<abo_funcsSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IstProduktAbonniertPlusCompleted(this, new IstProduktAbonniertPlusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IstProduktAbonniertPlusAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, KeyValuePairStringString[] Parameter) {
            this.IstProduktAbonniertPlusAsync(sProduktKuerzel, Nutzerkennung, sPW, Parameter, null);
        }
        
        public void IstProduktAbonniertPlusAsync(string sProduktKuerzel, int Nutzerkennung, string sPW, KeyValuePairStringString[] Parameter, object userState) {
            if ((this.onBeginIstProduktAbonniertPlusDelegate == null)) {
                this.onBeginIstProduktAbonniertPlusDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate(this.OnBeginIstProduktAbonniertPlus);
            }
            if ((this.onEndIstProduktAbonniertPlusDelegate == null)) {
                this.onEndIstProduktAbonniertPlusDelegate = new System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate(this.OnEndIstProduktAbonniertPlus);
            }
            if ((this.onIstProduktAbonniertPlusCompletedDelegate == null)) {
                this.onIstProduktAbonniertPlusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIstProduktAbonniertPlusCompleted);
            }
            base.InvokeAsync(this.onBeginIstProduktAbonniertPlusDelegate, new object[] {
                        sProduktKuerzel,
                        Nutzerkennung,
                        sPW,
                        Parameter}, this.onEndIstProduktAbonniertPlusDelegate, this.onIstProduktAbonniertPlusCompletedDelegate, userState);
        }
        
        public string IstProduktAbonniert(string sProduktKuerzel, int Nutzerkennung, string sPW) {
            return base.Channel.IstProduktAbonniert(sProduktKuerzel, Nutzerkennung, sPW);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIstProduktAbonniert(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIstProduktAbonniert(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndIstProduktAbonniert(System.IAsyncResult result) {
            return base.Channel.EndIstProduktAbonniert(result);
        }
        
        private System.IAsyncResult OnBeginIstProduktAbonniert(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string sProduktKuerzel = ((string)(inValues[0]));
            int Nutzerkennung = ((int)(inValues[1]));
            string sPW = ((string)(inValues[2]));
            return this.BeginIstProduktAbonniert(sProduktKuerzel, Nutzerkennung, sPW, callback, asyncState);
        }
        
        private object[] OnEndIstProduktAbonniert(System.IAsyncResult result) {
            string retVal = this.EndIstProduktAbonniert(result);
            return new object[] {
                    retVal};
        }
    }
}
