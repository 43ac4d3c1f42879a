namespace talrevik.central.net.selvolio.abo_funcs {
    using System;
    using System.ServiceModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://www.selvolio-online.de", ConfigurationName="selvolio.abo_funcs.abo_funcsSoap")]
    public interface abo_funcsSoap {

        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DatenpoolRegistrierungA", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DatenpoolRegistrierungA(string kdnr, int mitgliedid, string pw, string DatenpoolName, string DatenpoolKuerzel);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DatenpoolRegistrierungA", ReplyAction="*")]
        System.IAsyncResult BeginDatenpoolRegistrierungA(string kdnr, int mitgliedid, string pw, string DatenpoolName, string DatenpoolKuerzel, System.AsyncCallback callback, object asyncState);
        
        string EndDatenpoolRegistrierungA(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DatenpoolRegistrierung", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DatenpoolRegistrierung(string kdnr, int mitgliedid, string pw, string DatenpoolName);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DatenpoolRegistrierung", ReplyAction="*")]
        System.IAsyncResult BeginDatenpoolRegistrierung(string kdnr, int mitgliedid, string pw, string DatenpoolName, System.AsyncCallback callback, object asyncState);
        
        string EndDatenpoolRegistrierung(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ProduktAktivierung", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ProduktAktivierung(string sProduktkuerzel, int Nutzerkennung, string sPW, int aktion, string Anwendung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ProduktAktivierung", ReplyAction="*")]
        System.IAsyncResult BeginProduktAktivierung(string sProduktkuerzel, int Nutzerkennung, string sPW, int aktion, string Anwendung, System.AsyncCallback callback, object asyncState);
        
        string EndProduktAktivierung(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstTestKdNr", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool IstTestKdNr(string kdnr);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstTestKdNr", ReplyAction="*")]
        System.IAsyncResult BeginIstTestKdNr(string kdnr, System.AsyncCallback callback, object asyncState);
        
        bool EndIstTestKdNr(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/NeueKundennummer", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        int NeueKundennummer(int Jahrgang, string WebservicePassword);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/NeueKundennummer", ReplyAction="*")]
        System.IAsyncResult BeginNeueKundennummer(int Jahrgang, string WebservicePassword, System.AsyncCallback callback, object asyncState);
        
        int EndNeueKundennummer(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/seitenberechtigung", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool seitenberechtigung(string cid, string kenn, string pfad, ref string ausgabe);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/seitenberechtigung", ReplyAction="*")]
        System.IAsyncResult Beginseitenberechtigung(string cid, string kenn, string pfad, ref string ausgabe, System.AsyncCallback callback, object asyncState);
        
        bool Endseitenberechtigung(ref string ausgabe, System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/PasswortVergessen", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string PasswortVergessen(string emailAdresse, int benutzerkennung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/PasswortVergessen", ReplyAction="*")]
        System.IAsyncResult BeginPasswortVergessen(string emailAdresse, int benutzerkennung, System.AsyncCallback callback, object asyncState);
        
        string EndPasswortVergessen(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseKommentarDaten", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseKommentarDaten(string ueberschrift, string beschreibung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseKommentarDaten", ReplyAction="*")]
        System.IAsyncResult BeginLeseKommentarDaten(string ueberschrift, string beschreibung, System.AsyncCallback callback, object asyncState);
        
        string EndLeseKommentarDaten(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseWebakteInfos", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseWebakteInfos(int nutzerkennung, string pw);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseWebakteInfos", ReplyAction="*")]
        System.IAsyncResult BeginLeseWebakteInfos(int nutzerkennung, string pw, System.AsyncCallback callback, object asyncState);
        
        string EndLeseWebakteInfos(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/InterneEmailLogin", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string InterneEmailLogin(string webservicePwd, int anzahlAnmeldeVersuche, string kdnr, int nutzerkennung, string appName, string geraeteId, string geraeteName);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/InterneEmailLogin", ReplyAction="*")]
        System.IAsyncResult BeginInterneEmailLogin(string webservicePwd, int anzahlAnmeldeVersuche, string kdnr, int nutzerkennung, string appName, string geraeteId, string geraeteName, System.AsyncCallback callback, object asyncState);
        
        string EndInterneEmailLogin(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/KundenInfo", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string KundenInfo(int nutzerkennung, string pw);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/KundenInfo", ReplyAction="*")]
        System.IAsyncResult BeginKundenInfo(int nutzerkennung, string pw, System.AsyncCallback callback, object asyncState);
        
        string EndKundenInfo(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DASDAPPListe", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DASDAPPListe(string WebservicePassword, string nutzerkennung, string Typ);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DASDAPPListe", ReplyAction="*")]
        System.IAsyncResult BeginDASDAPPListe(string WebservicePassword, string nutzerkennung, string Typ, System.AsyncCallback callback, object asyncState);
        
        string EndDASDAPPListe(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DASDAPP", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DASDAPP(string WebservicePassword, int nutzerkennung, int Typ);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DASDAPP", ReplyAction="*")]
        System.IAsyncResult BeginDASDAPP(string WebservicePassword, int nutzerkennung, int Typ, System.AsyncCallback callback, object asyncState);
        
        string EndDASDAPP(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DASDVIEWABO", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DASDVIEWABO(string WebservicePassword, int nutzerkennung, int anzahlOffen);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DASDVIEWABO", ReplyAction="*")]
        System.IAsyncResult BeginDASDVIEWABO(string WebservicePassword, int nutzerkennung, int anzahlOffen, System.AsyncCallback callback, object asyncState);
        
        string EndDASDVIEWABO(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/SetzeWeitereAboEinstellung", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string SetzeWeitereAboEinstellung(int Nutzerkennung, string sPW, string Produkt, string EinstellungName, string EinstellungWert);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/SetzeWeitereAboEinstellung", ReplyAction="*")]
        System.IAsyncResult BeginSetzeWeitereAboEinstellung(int Nutzerkennung, string sPW, string Produkt, string EinstellungName, string EinstellungWert, System.AsyncCallback callback, object asyncState);
        
        string EndSetzeWeitereAboEinstellung(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/RmLizenzByRef", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool RmLizenzByRef(int rmoBenutzerNummer, string rmoPasswort, ref SelvoLioLizenz selvoLioLizenz);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/RmLizenzByRef", ReplyAction="*")]
        System.IAsyncResult BeginRmLizenzByRef(int rmoBenutzerNummer, string rmoPasswort, ref SelvoLioLizenz selvoLioLizenz, System.AsyncCallback callback, object asyncState);
        
        bool EndRmLizenzByRef(ref SelvoLioLizenz selvoLioLizenz, System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/RmLizenz", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SelvoLioLizenz RmLizenz(int rmoBenutzerNummer, string rmoPasswort);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/RmLizenz", ReplyAction="*")]
        System.IAsyncResult BeginRmLizenz(int rmoBenutzerNummer, string rmoPasswort, System.AsyncCallback callback, object asyncState);
        
        SelvoLioLizenz EndRmLizenz(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/RmLizenzAsJson", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string RmLizenzAsJson(int rmoBenutzerNummer, string rmoPasswort);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/RmLizenzAsJson", ReplyAction="*")]
        System.IAsyncResult BeginRmLizenzAsJson(int rmoBenutzerNummer, string rmoPasswort, System.AsyncCallback callback, object asyncState);
        
        string EndRmLizenzAsJson(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/SelvoLioLizenzierung", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool SelvoLioLizenzierung(ref SelvoLioLizenzierungObj selvoLioLizenzierungObj);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/SelvoLioLizenzierung", ReplyAction="*")]
        System.IAsyncResult BeginSelvoLioLizenzierung(ref SelvoLioLizenzierungObj selvoLioLizenzierungObj, System.AsyncCallback callback, object asyncState);
        
        bool EndSelvoLioLizenzierung(ref SelvoLioLizenzierungObj selvoLioLizenzierungObj, System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ServerZeit", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ServerZeit();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ServerZeit", ReplyAction="*")]
        System.IAsyncResult BeginServerZeit(System.AsyncCallback callback, object asyncState);
        
        string EndServerZeit(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/Login", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string Login(int RmoBenutzerNummer, string RmoPasswort);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/Login", ReplyAction="*")]
        System.IAsyncResult BeginLogin(int RmoBenutzerNummer, string RmoPasswort, System.AsyncCallback callback, object asyncState);
        
        string EndLogin(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/VvBusinessCheck", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string VvBusinessCheck(string rmoKundenNummer, string lizenzschluessel, string sessionId, string appName, int aktion);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/VvBusinessCheck", ReplyAction="*")]
        System.IAsyncResult BeginVvBusinessCheck(string rmoKundenNummer, string lizenzschluessel, string sessionId, string appName, int aktion, System.AsyncCallback callback, object asyncState);
        
        string EndVvBusinessCheck(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/RmoBenutzerOnlineCheck", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string RmoBenutzerOnlineCheck(string rmoKundenNummer, int rmoBenutzerNummer, string sessionId, string produkt, string appName, int aktion);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/RmoBenutzerOnlineCheck", ReplyAction="*")]
        System.IAsyncResult BeginRmoBenutzerOnlineCheck(string rmoKundenNummer, int rmoBenutzerNummer, string sessionId, string produkt, string appName, int aktion, System.AsyncCallback callback, object asyncState);
        
        string EndRmoBenutzerOnlineCheck(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseProduktInfos", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseProduktInfos(string sProduktKuerzel, int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseProduktInfos", ReplyAction="*")]
        System.IAsyncResult BeginLeseProduktInfos(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndLeseProduktInfos(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstProduktDirektAbonnierbar", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstProduktDirektAbonnierbar(string sProduktKuerzel, int Nutzerkennung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstProduktDirektAbonnierbar", ReplyAction="*")]
        System.IAsyncResult BeginIstProduktDirektAbonnierbar(string sProduktKuerzel, int Nutzerkennung, System.AsyncCallback callback, object asyncState);
        
        string EndIstProduktDirektAbonnierbar(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AbonnementEntfernen", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AbonnementEntfernen(string sProduktKuerzel, int Nutzerkennung, string sPW, string sScriptKey);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AbonnementEntfernen", ReplyAction="*")]
        System.IAsyncResult BeginAbonnementEntfernen(string sProduktKuerzel, int Nutzerkennung, string sPW, string sScriptKey, System.AsyncCallback callback, object asyncState);
        
        string EndAbonnementEntfernen(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenAnderenNutzer", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ProduktAbonnierenUndAktivierenAnderenNutzer(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenAnderenNutzer", ReplyAction="*")]
        System.IAsyncResult BeginProduktAbonnierenUndAktivierenAnderenNutzer(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, System.AsyncCallback callback, object asyncState);
        
        string EndProduktAbonnierenUndAktivierenAnderenNutzer(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, int iAnzahlLizenzen);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz", ReplyAction="*")]
        System.IAsyncResult BeginProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(string sProduktKuerzel, int Eigene_Nutzerkennung, string sEigenes_PW, int Andere_Nutzerkennung, string sZahlungsweise, int iAnzahlLizenzen, System.AsyncCallback callback, object asyncState);
        
        string EndProduktAbonnierenUndAktivierenAnderenNutzerMultiLiz(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AnzahlAbos", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AnzahlAbos(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AnzahlAbos", ReplyAction="*")]
        System.IAsyncResult BeginAnzahlAbos(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt, System.AsyncCallback callback, object asyncState);
        
        string EndAnzahlAbos(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AnzahlAktivierungen", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AnzahlAktivierungen(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AnzahlAktivierungen", ReplyAction="*")]
        System.IAsyncResult BeginAnzahlAktivierungen(string sProduktKuerzel, string sKdNr, int Nutzerkennung, string sPwd, string sAusgabeArt, System.AsyncCallback callback, object asyncState);
        
        string EndAnzahlAktivierungen(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/EMailKontoA", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string EMailKontoA(string sBenutzername, string sKdnr, string sPWNeu, string aktion);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/EMailKontoA", ReplyAction="*")]
        System.IAsyncResult BeginEMailKontoA(string sBenutzername, string sKdnr, string sPWNeu, string aktion, System.AsyncCallback callback, object asyncState);
        
        string EndEMailKontoA(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/EMailKonto", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string EMailKonto(int Nutzerkennung, string sPW, string sPWNeu, string aktion);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/EMailKonto", ReplyAction="*")]
        System.IAsyncResult BeginEMailKonto(int Nutzerkennung, string sPW, string sPWNeu, string aktion, System.AsyncCallback callback, object asyncState);
        
        string EndEMailKonto(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/gueltiger_benutzername", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string gueltiger_benutzername(int Nutzerkennung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/gueltiger_benutzername", ReplyAction="*")]
        System.IAsyncResult Begingueltiger_benutzername(int Nutzerkennung, System.AsyncCallback callback, object asyncState);
        
        string Endgueltiger_benutzername(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/PasswortAendern", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string PasswortAendern(int Nutzerkennung, string sPW, string sPWNeu);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/PasswortAendern", ReplyAction="*")]
        System.IAsyncResult BeginPasswortAendern(int Nutzerkennung, string sPW, string sPWNeu, System.AsyncCallback callback, object asyncState);
        
        string EndPasswortAendern(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenErweitert", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ProduktAbonnierenUndAktivierenErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, string sBenutzername, string sKdnr);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenErweitert", ReplyAction="*")]
        System.IAsyncResult BeginProduktAbonnierenUndAktivierenErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, string sBenutzername, string sKdnr, System.AsyncCallback callback, object asyncState);
        
        string EndProduktAbonnierenUndAktivierenErweitert(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivieren", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ProduktAbonnierenUndAktivieren(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivieren", ReplyAction="*")]
        System.IAsyncResult BeginProduktAbonnierenUndAktivieren(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, System.AsyncCallback callback, object asyncState);
        
        string EndProduktAbonnierenUndAktivieren(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenMultiLiz", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ProduktAbonnierenUndAktivierenMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, int iAnzahlLizenzen);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ProduktAbonnierenUndAktivierenMultiLiz", ReplyAction="*")]
        System.IAsyncResult BeginProduktAbonnierenUndAktivierenMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW, string sZahlungsweise, int iAnzahlLizenzen, System.AsyncCallback callback, object asyncState);
        
        string EndProduktAbonnierenUndAktivierenMultiLiz(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/JurionRegistrierung", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool JurionRegistrierung(int mitgliedid, string kdnr, ref int fehler_nr, ref string fehler_meldung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/JurionRegistrierung", ReplyAction="*")]
        System.IAsyncResult BeginJurionRegistrierung(int mitgliedid, string kdnr, ref int fehler_nr, ref string fehler_meldung, System.AsyncCallback callback, object asyncState);
        
        bool EndJurionRegistrierung(ref int fehler_nr, ref string fehler_meldung, System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseNutzerInfos", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseNutzerInfos(string Nutzerkennung_oder_Email, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseNutzerInfos", ReplyAction="*")]
        System.IAsyncResult BeginLeseNutzerInfos(string Nutzerkennung_oder_Email, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndLeseNutzerInfos(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseNutzerInfosMitKdNr", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseNutzerInfosMitKdNr(string Nutzerkennung_oder_Email, string sPW, string sKdNr);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseNutzerInfosMitKdNr", ReplyAction="*")]
        System.IAsyncResult BeginLeseNutzerInfosMitKdNr(string Nutzerkennung_oder_Email, string sPW, string sKdNr, System.AsyncCallback callback, object asyncState);
        
        string EndLeseNutzerInfosMitKdNr(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseNutzerInfosMitKdNrErweitert2", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseNutzerInfosMitKdNrErweitert2(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, string sGeraeteTyp);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseNutzerInfosMitKdNrErweitert2", ReplyAction="*")]
        System.IAsyncResult BeginLeseNutzerInfosMitKdNrErweitert2(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, string sGeraeteTyp, System.AsyncCallback callback, object asyncState);
        
        string EndLeseNutzerInfosMitKdNrErweitert2(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseNutzerInfosMitKdNrErweitert", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseNutzerInfosMitKdNrErweitert(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseNutzerInfosMitKdNrErweitert", ReplyAction="*")]
        System.IAsyncResult BeginLeseNutzerInfosMitKdNrErweitert(string Nutzerkennung_oder_Email, string sPW, string sKdNr, string sProduktKuerzel, string sGeraeteId, string sGeraeteName, System.AsyncCallback callback, object asyncState);
        
        string EndLeseNutzerInfosMitKdNrErweitert(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AboStatusKunde", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AboStatusKunde(int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AboStatusKunde", ReplyAction="*")]
        System.IAsyncResult BeginAboStatusKunde(int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndAboStatusKunde(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AlleNutzerInfos", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AlleNutzerInfos(int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AlleNutzerInfos", ReplyAction="*")]
        System.IAsyncResult BeginAlleNutzerInfos(int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndAlleNutzerInfos(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AlleNutzerInfosOhneBilddaten", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AlleNutzerInfosOhneBilddaten(int nutzerkennung, string pw, string produktKuerzel);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AlleNutzerInfosOhneBilddaten", ReplyAction="*")]
        System.IAsyncResult BeginAlleNutzerInfosOhneBilddaten(int nutzerkennung, string pw, string produktKuerzel, System.AsyncCallback callback, object asyncState);
        
        string EndAlleNutzerInfosOhneBilddaten(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AlleNutzerInfosErweitert2", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AlleNutzerInfosErweitert2(int Nutzerkennung, string sPW, string sProduktKuerzel, string sBenutzername, string sKdnr);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AlleNutzerInfosErweitert2", ReplyAction="*")]
        System.IAsyncResult BeginAlleNutzerInfosErweitert2(int Nutzerkennung, string sPW, string sProduktKuerzel, string sBenutzername, string sKdnr, System.AsyncCallback callback, object asyncState);
        
        string EndAlleNutzerInfosErweitert2(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/AlleNutzerInfosErweitert", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string AlleNutzerInfosErweitert(int Nutzerkennung, string sPW, string sProduktKuerzel);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/AlleNutzerInfosErweitert", ReplyAction="*")]
        System.IAsyncResult BeginAlleNutzerInfosErweitert(int Nutzerkennung, string sPW, string sProduktKuerzel, System.AsyncCallback callback, object asyncState);
        
        string EndAlleNutzerInfosErweitert(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstDeSyncAktivErweitert", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstDeSyncAktivErweitert(string sBenutzername, int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstDeSyncAktivErweitert", ReplyAction="*")]
        System.IAsyncResult BeginIstDeSyncAktivErweitert(string sBenutzername, int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel, System.AsyncCallback callback, object asyncState);
        
        string EndIstDeSyncAktivErweitert(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstDeSyncAktiv", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstDeSyncAktiv(int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstDeSyncAktiv", ReplyAction="*")]
        System.IAsyncResult BeginIstDeSyncAktiv(int Nutzerkennung, string sPW, string sKdnr, string sGeraeteId, string sDeSyncSchluessel, System.AsyncCallback callback, object asyncState);
        
        string EndIstDeSyncAktiv(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstProduktAktivErweitert", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstProduktAktivErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sBenutzername, string sKdnr);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstProduktAktivErweitert", ReplyAction="*")]
        System.IAsyncResult BeginIstProduktAktivErweitert(string sProduktKuerzel, int Nutzerkennung, string sPW, string sBenutzername, string sKdnr, System.AsyncCallback callback, object asyncState);
        
        string EndIstProduktAktivErweitert(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstProduktAktiv", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstProduktAktiv(string sProduktKuerzel, int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstProduktAktiv", ReplyAction="*")]
        System.IAsyncResult BeginIstProduktAktiv(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndIstProduktAktiv(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstProduktAbonniertMultiLiz", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstProduktAbonniertMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstProduktAbonniertMultiLiz", ReplyAction="*")]
        System.IAsyncResult BeginIstProduktAbonniertMultiLiz(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndIstProduktAbonniertMultiLiz(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstProduktAbonniertPlus", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstProduktAbonniertPlus(string sProduktKuerzel, int Nutzerkennung, string sPW, KeyValuePairStringString[] Parameter);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstProduktAbonniertPlus", ReplyAction="*")]
        System.IAsyncResult BeginIstProduktAbonniertPlus(string sProduktKuerzel, int Nutzerkennung, string sPW, KeyValuePairStringString[] Parameter, System.AsyncCallback callback, object asyncState);
        
        string EndIstProduktAbonniertPlus(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstProduktAbonniert", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstProduktAbonniert(string sProduktKuerzel, int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstProduktAbonniert", ReplyAction="*")]
        System.IAsyncResult BeginIstProduktAbonniert(string sProduktKuerzel, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndIstProduktAbonniert(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/SetzeKommRecht", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string SetzeKommRecht(int Nutzerkennung, string sPW, bool bRechtEntfernen);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/SetzeKommRecht", ReplyAction="*")]
        System.IAsyncResult BeginSetzeKommRecht(int Nutzerkennung, string sPW, bool bRechtEntfernen, System.AsyncCallback callback, object asyncState);
        
        string EndSetzeKommRecht(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/checkDG2WSAVersionInfos", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string checkDG2WSAVersionInfos(string client);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/checkDG2WSAVersionInfos", ReplyAction="*")]
        System.IAsyncResult BegincheckDG2WSAVersionInfos(string client, System.AsyncCallback callback, object asyncState);
        
        string EndcheckDG2WSAVersionInfos(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DeSyncA", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DeSyncA(int aktion, string NeuerWert, string sBenutzername, string sKdnr);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DeSyncA", ReplyAction="*")]
        System.IAsyncResult BeginDeSyncA(int aktion, string NeuerWert, string sBenutzername, string sKdnr, System.AsyncCallback callback, object asyncState);
        
        string EndDeSyncA(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DeSync", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DeSync(int aktion, string NeuerWert, int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DeSync", ReplyAction="*")]
        System.IAsyncResult BeginDeSync(int aktion, string NeuerWert, int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndDeSync(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/setDG2WSAVersionInfos", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool setDG2WSAVersionInfos(string client, string version, string hinweis, string info, string pwd);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/setDG2WSAVersionInfos", ReplyAction="*")]
        System.IAsyncResult BeginsetDG2WSAVersionInfos(string client, string version, string hinweis, string info, string pwd, System.AsyncCallback callback, object asyncState);
        
        bool EndsetDG2WSAVersionInfos(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/GetToken", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string GetToken(int benutzernummer, string passwort, string zusaetzliche_informationen_json);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/GetToken", ReplyAction="*")]
        System.IAsyncResult BeginGetToken(int benutzernummer, string passwort, string zusaetzliche_informationen_json, System.AsyncCallback callback, object asyncState);
        
        string EndGetToken(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/GetUserinfoByToken", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string GetUserinfoByToken(string token);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/GetUserinfoByToken", ReplyAction="*")]
        System.IAsyncResult BeginGetUserinfoByToken(string token, System.AsyncCallback callback, object asyncState);
        
        string EndGetUserinfoByToken(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/UserExists", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string UserExists(string token, int benutzernummer, string kdnr, string email);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/UserExists", ReplyAction="*")]
        System.IAsyncResult BeginUserExists(string token, int benutzernummer, string kdnr, string email, System.AsyncCallback callback, object asyncState);
        
        string EndUserExists(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/tblAbonnements", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string tblAbonnements(int Nutzerkennung, string sPW, string sProduktKuerzel, System.DateTime dtAbonniertAm, System.DateTime dtAbonniertZum, string sBemerkung, double dblPreis, string sZahlungsweise, int iPFLAbrechnung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/tblAbonnements", ReplyAction="*")]
        System.IAsyncResult BegintblAbonnements(int Nutzerkennung, string sPW, string sProduktKuerzel, System.DateTime dtAbonniertAm, System.DateTime dtAbonniertZum, string sBemerkung, double dblPreis, string sZahlungsweise, int iPFLAbrechnung, System.AsyncCallback callback, object asyncState);
        
        string EndtblAbonnements(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/BenutzernameSpeichern", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string BenutzernameSpeichern(int Nutzerkennung, string sPW, string benutzername);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/BenutzernameSpeichern", ReplyAction="*")]
        System.IAsyncResult BeginBenutzernameSpeichern(int Nutzerkennung, string sPW, string benutzername, System.AsyncCallback callback, object asyncState);
        
        string EndBenutzernameSpeichern(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/Benutzername", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string Benutzername(int Nutzerkennung, string sPW);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/Benutzername", ReplyAction="*")]
        System.IAsyncResult BeginBenutzername(int Nutzerkennung, string sPW, System.AsyncCallback callback, object asyncState);
        
        string EndBenutzername(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/BenutzernameInKanzleiVorhanden", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string BenutzernameInKanzleiVorhanden(string benutzername, string kdnr, int Nutzerkennung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/BenutzernameInKanzleiVorhanden", ReplyAction="*")]
        System.IAsyncResult BeginBenutzernameInKanzleiVorhanden(string benutzername, string kdnr, int Nutzerkennung, System.AsyncCallback callback, object asyncState);
        
        string EndBenutzernameInKanzleiVorhanden(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstPasswortGueltig", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstPasswortGueltig(int Nutzerkennung, string passwort);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstPasswortGueltig", ReplyAction="*")]
        System.IAsyncResult BeginIstPasswortGueltig(int Nutzerkennung, string passwort, System.AsyncCallback callback, object asyncState);
        
        string EndIstPasswortGueltig(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/IstBenutzernameGueltig", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string IstBenutzernameGueltig(string benutzername, int Nutzerkennung);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/IstBenutzernameGueltig", ReplyAction="*")]
        System.IAsyncResult BeginIstBenutzernameGueltig(string benutzername, int Nutzerkennung, System.AsyncCallback callback, object asyncState);
        
        string EndIstBenutzernameGueltig(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/ohne_ungueltige_zeichen", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string ohne_ungueltige_zeichen(ref string text);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/ohne_ungueltige_zeichen", ReplyAction="*")]
        System.IAsyncResult Beginohne_ungueltige_zeichen(ref string text, System.AsyncCallback callback, object asyncState);
        
        string Endohne_ungueltige_zeichen(ref string text, System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/SingleSignOn", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string SingleSignOn(int Nutzerkennung, string sPW, SsoAnbieter anbieter, SsoAktionen aktion, string WebservicePassword);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/SingleSignOn", ReplyAction="*")]
        System.IAsyncResult BeginSingleSignOn(int Nutzerkennung, string sPW, SsoAnbieter anbieter, SsoAktionen aktion, string WebservicePassword, System.AsyncCallback callback, object asyncState);
        
        string EndSingleSignOn(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/jurion_zugangsdaten", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string jurion_zugangsdaten(int Nutzerkennung, string sPW, int aktion);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/jurion_zugangsdaten", ReplyAction="*")]
        System.IAsyncResult Beginjurion_zugangsdaten(int Nutzerkennung, string sPW, int aktion, System.AsyncCallback callback, object asyncState);
        
        string Endjurion_zugangsdaten(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/LeseBenutzerdatenAusEmaiOderNutzernummerTest", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseBenutzerdatenAusEmaiOderNutzernummerTest(string sNutzerNr_oder_email, string sKdNr, string sPW, string sProduktKuerzel);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/LeseBenutzerdatenAusEmaiOderNutzernummerTest", ReplyAction="*")]
        System.IAsyncResult BeginLeseBenutzerdatenAusEmaiOderNutzernummerTest(string sNutzerNr_oder_email, string sKdNr, string sPW, string sProduktKuerzel, System.AsyncCallback callback, object asyncState);
        
        string EndLeseBenutzerdatenAusEmaiOderNutzernummerTest(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/GeraetLoeschen", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string GeraetLoeschen(int mitgliedid, string pw, string geraeteid, string produkt);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/GeraetLoeschen", ReplyAction="*")]
        System.IAsyncResult BeginGeraetLoeschen(int mitgliedid, string pw, string geraeteid, string produkt, System.AsyncCallback callback, object asyncState);
        
        string EndGeraetLoeschen(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/GeraetUeberschreiben", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string GeraetUeberschreiben(int mitgliedid, string pw, string geraeteidAlt, string geraeteidNeu, string geraetenameNeu, string geraetetypNeu, string produkt);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/GeraetUeberschreiben", ReplyAction="*")]
        System.IAsyncResult BeginGeraetUeberschreiben(int mitgliedid, string pw, string geraeteidAlt, string geraeteidNeu, string geraetenameNeu, string geraetetypNeu, string produkt, System.AsyncCallback callback, object asyncState);
        
        string EndGeraetUeberschreiben(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DatenpoolLoeschenA", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DatenpoolLoeschenA(string kdnr, int mitgliedid, string pw, string DatenpoolKuerzel);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DatenpoolLoeschenA", ReplyAction="*")]
        System.IAsyncResult BeginDatenpoolLoeschenA(string kdnr, int mitgliedid, string pw, string DatenpoolKuerzel, System.AsyncCallback callback, object asyncState);
        
        string EndDatenpoolLoeschenA(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.selvolio-online.de/DatenpoolLoeschen", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string DatenpoolLoeschen(string kdnr, int mitgliedid, string pw, string DatenpoolName);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.selvolio-online.de/DatenpoolLoeschen", ReplyAction="*")]
        System.IAsyncResult BeginDatenpoolLoeschen(string kdnr, int mitgliedid, string pw, string DatenpoolName, System.AsyncCallback callback, object asyncState);
        
        string EndDatenpoolLoeschen(System.IAsyncResult result);
    }
}
