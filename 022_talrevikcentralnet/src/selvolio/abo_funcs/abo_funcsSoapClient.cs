namespace talrevik.central.net.selvolio.abo_funcs {
[System.Diagnostics.DebuggerStepThrough]
[System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
public partial class abo_funcsSoapClient : System.ServiceModel.ClientBase<abo_funcsSoap>, abo_funcsSoap {
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDatenpoolRegistrierungADelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDatenpoolRegistrierungADelegate;
    
    private System.Threading.SendOrPostCallback onDatenpoolRegistrierungACompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDatenpoolRegistrierungDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDatenpoolRegistrierungDelegate;
    
    private System.Threading.SendOrPostCallback onDatenpoolRegistrierungCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginProduktAktivierungDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndProduktAktivierungDelegate;
    
    private System.Threading.SendOrPostCallback onProduktAktivierungCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstTestKdNrDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstTestKdNrDelegate;
    
    private System.Threading.SendOrPostCallback onIstTestKdNrCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginNeueKundennummerDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndNeueKundennummerDelegate;
    
    private System.Threading.SendOrPostCallback onNeueKundennummerCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginseitenberechtigungDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndseitenberechtigungDelegate;
    
    private System.Threading.SendOrPostCallback onseitenberechtigungCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginPasswortVergessenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndPasswortVergessenDelegate;
    
    private System.Threading.SendOrPostCallback onPasswortVergessenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseKommentarDatenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseKommentarDatenDelegate;
    
    private System.Threading.SendOrPostCallback onLeseKommentarDatenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseWebakteInfosDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseWebakteInfosDelegate;
    
    private System.Threading.SendOrPostCallback onLeseWebakteInfosCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginInterneEmailLoginDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndInterneEmailLoginDelegate;
    
    private System.Threading.SendOrPostCallback onInterneEmailLoginCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginKundenInfoDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndKundenInfoDelegate;
    
    private System.Threading.SendOrPostCallback onKundenInfoCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDASDAPPListeDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDASDAPPListeDelegate;
    
    private System.Threading.SendOrPostCallback onDASDAPPListeCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDASDAPPDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDASDAPPDelegate;
    
    private System.Threading.SendOrPostCallback onDASDAPPCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDASDVIEWABODelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDASDVIEWABODelegate;
    
    private System.Threading.SendOrPostCallback onDASDVIEWABOCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginSetzeWeitereAboEinstellungDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndSetzeWeitereAboEinstellungDelegate;
    
    private System.Threading.SendOrPostCallback onSetzeWeitereAboEinstellungCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginRmLizenzByRefDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndRmLizenzByRefDelegate;
    
    private System.Threading.SendOrPostCallback onRmLizenzByRefCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginRmLizenzDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndRmLizenzDelegate;
    
    private System.Threading.SendOrPostCallback onRmLizenzCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginRmLizenzAsJsonDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndRmLizenzAsJsonDelegate;
    
    private System.Threading.SendOrPostCallback onRmLizenzAsJsonCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginSelvoLioLizenzierungDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndSelvoLioLizenzierungDelegate;
    
    private System.Threading.SendOrPostCallback onSelvoLioLizenzierungCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginServerZeitDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndServerZeitDelegate;
    
    private System.Threading.SendOrPostCallback onServerZeitCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLoginDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLoginDelegate;
    
    private System.Threading.SendOrPostCallback onLoginCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginVvBusinessCheckDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndVvBusinessCheckDelegate;
    
    private System.Threading.SendOrPostCallback onVvBusinessCheckCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginRmoBenutzerOnlineCheckDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndRmoBenutzerOnlineCheckDelegate;
    
    private System.Threading.SendOrPostCallback onRmoBenutzerOnlineCheckCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseProduktInfosDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseProduktInfosDelegate;
    
    private System.Threading.SendOrPostCallback onLeseProduktInfosCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstProduktDirektAbonnierbarDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstProduktDirektAbonnierbarDelegate;
    
    private System.Threading.SendOrPostCallback onIstProduktDirektAbonnierbarCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAbonnementEntfernenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAbonnementEntfernenDelegate;
    
    private System.Threading.SendOrPostCallback onAbonnementEntfernenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginProduktAbonnierenUndAktivierenAnderenNutzerDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndProduktAbonnierenUndAktivierenAnderenNutzerDelegate;
    
    private System.Threading.SendOrPostCallback onProduktAbonnierenUndAktivierenAnderenNutzerCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndProduktAbonnierenUndAktivierenAnderenNutzerMultiLizDelegate;
    
    private System.Threading.SendOrPostCallback onProduktAbonnierenUndAktivierenAnderenNutzerMultiLizCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAnzahlAbosDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAnzahlAbosDelegate;
    
    private System.Threading.SendOrPostCallback onAnzahlAbosCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAnzahlAktivierungenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAnzahlAktivierungenDelegate;
    
    private System.Threading.SendOrPostCallback onAnzahlAktivierungenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginEMailKontoADelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndEMailKontoADelegate;
    
    private System.Threading.SendOrPostCallback onEMailKontoACompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginEMailKontoDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndEMailKontoDelegate;
    
    private System.Threading.SendOrPostCallback onEMailKontoCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBegingueltiger_benutzernameDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndgueltiger_benutzernameDelegate;
    
    private System.Threading.SendOrPostCallback ongueltiger_benutzernameCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginPasswortAendernDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndPasswortAendernDelegate;
    
    private System.Threading.SendOrPostCallback onPasswortAendernCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginProduktAbonnierenUndAktivierenErweitertDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndProduktAbonnierenUndAktivierenErweitertDelegate;
    
    private System.Threading.SendOrPostCallback onProduktAbonnierenUndAktivierenErweitertCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginProduktAbonnierenUndAktivierenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndProduktAbonnierenUndAktivierenDelegate;
    
    private System.Threading.SendOrPostCallback onProduktAbonnierenUndAktivierenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginProduktAbonnierenUndAktivierenMultiLizDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndProduktAbonnierenUndAktivierenMultiLizDelegate;
    
    private System.Threading.SendOrPostCallback onProduktAbonnierenUndAktivierenMultiLizCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginJurionRegistrierungDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndJurionRegistrierungDelegate;
    
    private System.Threading.SendOrPostCallback onJurionRegistrierungCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseNutzerInfosDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseNutzerInfosDelegate;
    
    private System.Threading.SendOrPostCallback onLeseNutzerInfosCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseNutzerInfosMitKdNrDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseNutzerInfosMitKdNrDelegate;
    
    private System.Threading.SendOrPostCallback onLeseNutzerInfosMitKdNrCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseNutzerInfosMitKdNrErweitert2Delegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseNutzerInfosMitKdNrErweitert2Delegate;
    
    private System.Threading.SendOrPostCallback onLeseNutzerInfosMitKdNrErweitert2CompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseNutzerInfosMitKdNrErweitertDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseNutzerInfosMitKdNrErweitertDelegate;
    
    private System.Threading.SendOrPostCallback onLeseNutzerInfosMitKdNrErweitertCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAboStatusKundeDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAboStatusKundeDelegate;
    
    private System.Threading.SendOrPostCallback onAboStatusKundeCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAlleNutzerInfosDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAlleNutzerInfosDelegate;
    
    private System.Threading.SendOrPostCallback onAlleNutzerInfosCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAlleNutzerInfosOhneBilddatenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAlleNutzerInfosOhneBilddatenDelegate;
    
    private System.Threading.SendOrPostCallback onAlleNutzerInfosOhneBilddatenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAlleNutzerInfosErweitert2Delegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAlleNutzerInfosErweitert2Delegate;
    
    private System.Threading.SendOrPostCallback onAlleNutzerInfosErweitert2CompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginAlleNutzerInfosErweitertDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndAlleNutzerInfosErweitertDelegate;
    
    private System.Threading.SendOrPostCallback onAlleNutzerInfosErweitertCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstDeSyncAktivErweitertDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstDeSyncAktivErweitertDelegate;
    
    private System.Threading.SendOrPostCallback onIstDeSyncAktivErweitertCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstDeSyncAktivDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstDeSyncAktivDelegate;
    
    private System.Threading.SendOrPostCallback onIstDeSyncAktivCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstProduktAktivErweitertDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstProduktAktivErweitertDelegate;
    
    private System.Threading.SendOrPostCallback onIstProduktAktivErweitertCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstProduktAktivDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstProduktAktivDelegate;
    
    private System.Threading.SendOrPostCallback onIstProduktAktivCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstProduktAbonniertMultiLizDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstProduktAbonniertMultiLizDelegate;
    
    private System.Threading.SendOrPostCallback onIstProduktAbonniertMultiLizCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstProduktAbonniertPlusDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstProduktAbonniertPlusDelegate;
    
    private System.Threading.SendOrPostCallback onIstProduktAbonniertPlusCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstProduktAbonniertDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstProduktAbonniertDelegate;
    
    private System.Threading.SendOrPostCallback onIstProduktAbonniertCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginSetzeKommRechtDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndSetzeKommRechtDelegate;
    
    private System.Threading.SendOrPostCallback onSetzeKommRechtCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBegincheckDG2WSAVersionInfosDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndcheckDG2WSAVersionInfosDelegate;
    
    private System.Threading.SendOrPostCallback oncheckDG2WSAVersionInfosCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDeSyncADelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDeSyncADelegate;
    
    private System.Threading.SendOrPostCallback onDeSyncACompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDeSyncDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDeSyncDelegate;
    
    private System.Threading.SendOrPostCallback onDeSyncCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginsetDG2WSAVersionInfosDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndsetDG2WSAVersionInfosDelegate;
    
    private System.Threading.SendOrPostCallback onsetDG2WSAVersionInfosCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginGetTokenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndGetTokenDelegate;
    
    private System.Threading.SendOrPostCallback onGetTokenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginGetUserinfoByTokenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndGetUserinfoByTokenDelegate;
    
    private System.Threading.SendOrPostCallback onGetUserinfoByTokenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginUserExistsDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndUserExistsDelegate;
    
    private System.Threading.SendOrPostCallback onUserExistsCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBegintblAbonnementsDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndtblAbonnementsDelegate;
    
    private System.Threading.SendOrPostCallback ontblAbonnementsCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginBenutzernameSpeichernDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndBenutzernameSpeichernDelegate;
    
    private System.Threading.SendOrPostCallback onBenutzernameSpeichernCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginBenutzernameDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndBenutzernameDelegate;
    
    private System.Threading.SendOrPostCallback onBenutzernameCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginBenutzernameInKanzleiVorhandenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndBenutzernameInKanzleiVorhandenDelegate;
    
    private System.Threading.SendOrPostCallback onBenutzernameInKanzleiVorhandenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstPasswortGueltigDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstPasswortGueltigDelegate;
    
    private System.Threading.SendOrPostCallback onIstPasswortGueltigCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginIstBenutzernameGueltigDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndIstBenutzernameGueltigDelegate;
    
    private System.Threading.SendOrPostCallback onIstBenutzernameGueltigCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginohne_ungueltige_zeichenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndohne_ungueltige_zeichenDelegate;
    
    private System.Threading.SendOrPostCallback onohne_ungueltige_zeichenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginSingleSignOnDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndSingleSignOnDelegate;
    
    private System.Threading.SendOrPostCallback onSingleSignOnCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginjurion_zugangsdatenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndjurion_zugangsdatenDelegate;
    
    private System.Threading.SendOrPostCallback onjurion_zugangsdatenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndLeseBenutzerdatenAusEmaiOderNutzernummerTestDelegate;
    
    private System.Threading.SendOrPostCallback onLeseBenutzerdatenAusEmaiOderNutzernummerTestCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginGeraetLoeschenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndGeraetLoeschenDelegate;
    
    private System.Threading.SendOrPostCallback onGeraetLoeschenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginGeraetUeberschreibenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndGeraetUeberschreibenDelegate;
    
    private System.Threading.SendOrPostCallback onGeraetUeberschreibenCompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDatenpoolLoeschenADelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDatenpoolLoeschenADelegate;
    
    private System.Threading.SendOrPostCallback onDatenpoolLoeschenACompletedDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.BeginOperationDelegate onBeginDatenpoolLoeschenDelegate;
    
    private System.ServiceModel.ClientBase<abo_funcsSoap>.EndOperationDelegate onEndDatenpoolLoeschenDelegate;
    
    private System.Threading.SendOrPostCallback onDatenpoolLoeschenCompletedDelegate;
    
    public abo_funcsSoapClient() {
    }
    
    public abo_funcsSoapClient(string endpointConfigurationName) : 
            base(endpointConfigurationName) {
    }
    
    public abo_funcsSoapClient(string endpointConfigurationName, string remoteAddress) : 
            base(endpointConfigurationName, remoteAddress) {
    }
    
    public abo_funcsSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
            base(endpointConfigurationName, remoteAddress) {
    }
    
    public abo_funcsSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
            base(binding, remoteAddress) {
    }
    
    public event System.EventHandler<DatenpoolRegistrierungACompletedEventArgs> DatenpoolRegistrierungACompleted;
    
    public event System.EventHandler<DatenpoolRegistrierungCompletedEventArgs> DatenpoolRegistrierungCompleted;
    
    public event System.EventHandler<ProduktAktivierungCompletedEventArgs> ProduktAktivierungCompleted;
    
    public event System.EventHandler<IstTestKdNrCompletedEventArgs> IstTestKdNrCompleted;
    
    public event System.EventHandler<NeueKundennummerCompletedEventArgs> NeueKundennummerCompleted;
    
    public event System.EventHandler<seitenberechtigungCompletedEventArgs> seitenberechtigungCompleted;
    
    public event System.EventHandler<PasswortVergessenCompletedEventArgs> PasswortVergessenCompleted;
    
    public event System.EventHandler<LeseKommentarDatenCompletedEventArgs> LeseKommentarDatenCompleted;
    
    public event System.EventHandler<LeseWebakteInfosCompletedEventArgs> LeseWebakteInfosCompleted;
    
    public event System.EventHandler<InterneEmailLoginCompletedEventArgs> InterneEmailLoginCompleted;
    
    public event System.EventHandler<KundenInfoCompletedEventArgs> KundenInfoCompleted;
    
    public event System.EventHandler<DASDAPPListeCompletedEventArgs> DASDAPPListeCompleted;
    
    public event System.EventHandler<DASDAPPCompletedEventArgs> DASDAPPCompleted;
    
    public event System.EventHandler<DASDVIEWABOCompletedEventArgs> DASDVIEWABOCompleted;
    
    public event System.EventHandler<SetzeWeitereAboEinstellungCompletedEventArgs> SetzeWeitereAboEinstellungCompleted;
    
    public event System.EventHandler<RmLizenzByRefCompletedEventArgs> RmLizenzByRefCompleted;
    
    public event System.EventHandler<RmLizenzCompletedEventArgs> RmLizenzCompleted;
    
    public event System.EventHandler<RmLizenzAsJsonCompletedEventArgs> RmLizenzAsJsonCompleted;
    
    public event System.EventHandler<SelvoLioLizenzierungCompletedEventArgs> SelvoLioLizenzierungCompleted;
    
    public event System.EventHandler<ServerZeitCompletedEventArgs> ServerZeitCompleted;
    
    public event System.EventHandler<LoginCompletedEventArgs> LoginCompleted;
    
    public event System.EventHandler<VvBusinessCheckCompletedEventArgs> VvBusinessCheckCompleted;
    
    public event System.EventHandler<RmoBenutzerOnlineCheckCompletedEventArgs> RmoBenutzerOnlineCheckCompleted;
}
}
