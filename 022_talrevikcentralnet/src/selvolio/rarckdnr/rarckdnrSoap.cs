/*
 * Declares the client-side WCF service contract for a SOAP service. Each remote operation appears
 * once as a blocking method and once as a Begin/End pair in the asynchronous programming model,
 * and both forms are bound to the same SOAP action. A channel built from this interface turns a
 * call into a request message and sends it. The message's element names come from the method and
 * parameter names, and XmlSerializer maps the reply back to the declared return type. No state is
 * kept here, but each End method must be called with the IAsyncResult that its matching Begin
 * method returned.
 */
namespace talrevik.central.net.selvolio.rarckdnr
{

    /// <summary>
    /// Application configuration binds to this interface through ConfigurationName, which an
    /// endpoint element names in its contract attribute. Namespace sets the XML namespace of
    /// request and reply bodies. Changing either breaks the match with configuration or with the
    /// messages the service expects.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [global::System.ServiceModel.ServiceContractAttribute(Namespace="http://ws.example/WS/rarckdnr", ConfigurationName="selvolio.rarckdnr.rarckdnrSoap")]
    public interface rarckdnrSoap
    {
        
        /// <summary>
        /// Action must equal the SOAPAction the service expects for this operation. A wildcard
        /// ReplyAction means the client does not require a specific action on the reply.
        /// XmlSerializerFormat with SupportFaults makes XmlSerializer handle both the body and any
        /// SOAP fault, so a server fault surfaces as an exception thrown from the call.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/GetOK", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool GetOK(string sKdNr);
        
        /// <summary>
        /// AsyncPattern pairs this method with EndGetOK. WCF strips the Begin prefix, so BeginGetOK
        /// maps to the operation GetOK and reuses the blocking method's Action. The callback and
        /// asyncState stay local and are not sent; asyncState comes back as the AsyncState of the
        /// returned IAsyncResult.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/GetOK", ReplyAction="*")]
        global::System.IAsyncResult BeginGetOK(string sKdNr, global::System.AsyncCallback callback, object asyncState);
        
        /// <summary>
        /// This method carries no attribute because WCF finds it by name from BeginGetOK. It needs
        /// the IAsyncResult from that Begin call, waits for the reply, and then returns the result
        /// or throws the fault or communication error of that call.
        /// </summary>
        bool EndGetOK(global::System.IAsyncResult result);
        
        /// <summary>
        /// Request elements follow the parameter order sProdukt, bAlsNettoBetrag, sWebservicePWD.
        /// The bool travels as an xs:boolean, and the reply element is read as a double.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holePreisAusJuraStore", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        double holePreisAusJuraStore(string sProdukt, bool bAlsNettoBetrag, string sWebservicePWD);
        
        /// <summary>
        /// Stripping Begin from BeginholePreisAusJuraStore yields exactly holePreisAusJuraStore,
        /// lowercase h included, so both members describe one operation with one Action.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holePreisAusJuraStore", ReplyAction="*")]
        global::System.IAsyncResult BeginholePreisAusJuraStore(string sProdukt, bool bAlsNettoBetrag, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        double EndholePreisAusJuraStore(global::System.IAsyncResult result);
        
        /// <summary>
        /// Takes an int followed by two strings, in that order. The reply is read as a plain
        /// string, so any structure inside it is set by the service, not by this contract.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/getRaeUserNameKdNr", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string getRaeUserNameKdNr(int iRaeBenutzernummer, string sKdNr, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/getRaeUserNameKdNr", ReplyAction="*")]
        global::System.IAsyncResult BegingetRaeUserNameKdNr(int iRaeBenutzernummer, string sKdNr, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndgetRaeUserNameKdNr(global::System.IAsyncResult result);
        
        /// <summary>
        /// This operation and setzeBankdatenKdNr share the largest parameter count here, nine each.
        /// Every parameter becomes its own request element in declaration order, so adding,
        /// removing or reordering them changes the message the service receives.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/JurasoftNeuregistrierung", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string JurasoftNeuregistrierung(string sFirmenname, string sVorname, string sNachname, string sStrasse, string sPlz, string sOrt, string sEMailAdresse, bool bMailVersenden, string sWebservicePWD);
        
        /// <summary>
        /// The nine data parameters come first, followed by the local callback and asyncState. The
        /// asynchronous programming model always puts those two last, and they are never
        /// serialized.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/JurasoftNeuregistrierung", ReplyAction="*")]
        global::System.IAsyncResult BeginJurasoftNeuregistrierung(string sFirmenname, string sVorname, string sNachname, string sStrasse, string sPlz, string sOrt, string sEMailAdresse, bool bMailVersenden, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndJurasoftNeuregistrierung(global::System.IAsyncResult result);
        
        /// <summary>
        /// The last parameter is spelled sWebservicePwd rather than sWebservicePWD as in most
        /// operations. XML element names are case-sensitive, so this spelling has to match what the
        /// service declares for this operation.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/setMediathekCounter", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string setMediathekCounter(string sKundenNr, string sEMail, string sBenutzerPwd, int iStep, string sWebservicePwd);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/setMediathekCounter", ReplyAction="*")]
        global::System.IAsyncResult BeginsetMediathekCounter(string sKundenNr, string sEMail, string sBenutzerPwd, int iStep, string sWebservicePwd, global::System.AsyncCallback callback, object asyncState);
        
        string EndsetMediathekCounter(global::System.IAsyncResult result);
        
        /// <summary>
        /// Carries the same account fields as setzeBankdaten but takes sKdNr and sEmail instead of
        /// the int iBenutzerNr, and adds sIBAN. The two have separate Actions, so they are distinct
        /// service operations, not overloads of one.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/setzeBankdatenKdNr", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string setzeBankdatenKdNr(string sKdNr, string sEmail, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sIBAN, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/setzeBankdatenKdNr", ReplyAction="*")]
        global::System.IAsyncResult BeginsetzeBankdatenKdNr(string sKdNr, string sEmail, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sIBAN, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndsetzeBankdatenKdNr(global::System.IAsyncResult result);
        
        /// <summary>
        /// Identifies the record by an int iBenutzerNr sent as xs:int. It therefore has no IBAN
        /// element and no e-mail element, unlike setzeBankdatenKdNr.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/setzeBankdaten", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string setzeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/setzeBankdaten", ReplyAction="*")]
        global::System.IAsyncResult BeginsetzeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sKontoNr, string sBlz, string sBankname, string sKontoinhaber, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndsetzeBankdaten(global::System.IAsyncResult result);
        
        /// <summary>
        /// The e-mail parameter is named sEMailAdresse here, while setzeBankdatenKdNr names it
        /// sEmail. Each name must match its own operation's request element, so they cannot be
        /// unified on the client side.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holeBankdatenKdNr", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string holeBankdatenKdNr(string sKdNr, string sEMailAdresse, string sBenutzerPwd, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holeBankdatenKdNr", ReplyAction="*")]
        global::System.IAsyncResult BeginholeBankdatenKdNr(string sKdNr, string sEMailAdresse, string sBenutzerPwd, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndholeBankdatenKdNr(global::System.IAsyncResult result);
        
        /// <summary>
        /// Takes the same int-plus-password pair as setzeBankdaten, and its string reply has no
        /// format fixed by this contract.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holeBankdaten", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string holeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holeBankdaten", ReplyAction="*")]
        global::System.IAsyncResult BeginholeBankdaten(int iBenutzerNr, string sBenutzerPwd, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndholeBankdaten(global::System.IAsyncResult result);
        
        /// <summary>
        /// Differs from getRaeUserNameKdNr only by omitting sKdNr. Both map to different Actions,
        /// so the choice between them is made by which method is called.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/getRaeUserName", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string getRaeUserName(int iRaeBenutzernummer, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/getRaeUserName", ReplyAction="*")]
        global::System.IAsyncResult BegingetRaeUserName(int iRaeBenutzernummer, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndgetRaeUserName(global::System.IAsyncResult result);
        
        /// <summary>
        /// Returns long, so the reply element is parsed as a 64-bit xs:long. Storing the result in
        /// an int needs an explicit cast that can lose values above int range.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/setzeSClipRecht", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        long setzeSClipRecht(string sKundenNr, string sEMailAdresse, string sPwd, string sProdukt, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/setzeSClipRecht", ReplyAction="*")]
        global::System.IAsyncResult BeginsetzeSClipRecht(string sKundenNr, string sEMailAdresse, string sPwd, string sProdukt, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        long EndsetzeSClipRecht(global::System.IAsyncResult result);
        
        /// <summary>
        /// Also returns long, and takes the int iRaeBenutzernummer before the strings. Swapping
        /// argument positions of equal type would still compile but send values under the wrong
        /// element names.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/setzeJuraStoreProdukt", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        long setzeJuraStoreProdukt(int iRaeBenutzernummer, string sRaeKundenNr, string sProdukt, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/setzeJuraStoreProdukt", ReplyAction="*")]
        global::System.IAsyncResult BeginsetzeJuraStoreProdukt(int iRaeBenutzernummer, string sRaeKundenNr, string sProdukt, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        long EndsetzeJuraStoreProdukt(global::System.IAsyncResult result);
        
        /// <summary>
        /// iLizenzArt comes after sWebservicePWD here, whereas most operations put the webservice
        /// password last. Callers must follow this order because the request elements are built
        /// from it.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/checkAW100Lizenz", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool checkAW100Lizenz(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, int iLizenzArt);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/checkAW100Lizenz", ReplyAction="*")]
        global::System.IAsyncResult BegincheckAW100Lizenz(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, int iLizenzArt, global::System.AsyncCallback callback, object asyncState);
        
        bool EndcheckAW100Lizenz(global::System.IAsyncResult result);
        
        /// <summary>
        /// Shares its three request parameters with the first three of checkAW100Lizenz but returns
        /// an int, read from the reply as xs:int.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/getAnzahlAW100Lizenzen", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        int getAnzahlAW100Lizenzen(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/getAnzahlAW100Lizenzen", ReplyAction="*")]
        global::System.IAsyncResult BegingetAnzahlAW100Lizenzen(int iRaeBenutzernummer, string sRaeKundennummer, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        int EndgetAnzahlAW100Lizenzen(global::System.IAsyncResult result);
        
        /// <summary>
        /// getDownloadStatus and setDownloadStatus take the same six parameters in the same order.
        /// This one returns an int, while the other returns a bool.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/getDownloadStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        int getDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/getDownloadStatus", ReplyAction="*")]
        global::System.IAsyncResult BegingetDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        int EndgetDownloadStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// Although its parameter list is identical to getDownloadStatus, it has its own Action.
        /// The service therefore tells the two apart by that action, not by the message content.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/setDownloadStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool setDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/setDownloadStatus", ReplyAction="*")]
        global::System.IAsyncResult BeginsetDownloadStatus(int iBenutzerNr, string sBenutzerPwd, string sProdukt, string sDeviceID, string sVersionsNr, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        bool EndsetDownloadStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// Two bools follow the webservice password, each serialized as xs:boolean. Passing them in
        /// swapped order compiles but sets the other element.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/setzeRAEPostStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string setzeRAEPostStatus(string sKdNr, string sWebservicePWD, bool bRAePost, bool bVideotelefonie);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/setzeRAEPostStatus", ReplyAction="*")]
        global::System.IAsyncResult BeginsetzeRAEPostStatus(string sKdNr, string sWebservicePWD, bool bRAePost, bool bVideotelefonie, global::System.AsyncCallback callback, object asyncState);
        
        string EndsetzeRAEPostStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// Takes the same two strings as holeRaePostBenutzerZuKdNr but is a separate operation with
        /// its own Action and reply.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holeRAEPostStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string holeRAEPostStatus(string sKdNr, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holeRAEPostStatus", ReplyAction="*")]
        global::System.IAsyncResult BeginholeRAEPostStatus(string sKdNr, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndholeRAEPostStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// iMitgliedID is an int sent as xs:int. It is followed by sKdNr as a string and the
        /// webservice password, and the reply is a string.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holeRARCBenutzerDatenPerKdNr", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string holeRARCBenutzerDatenPerKdNr(int iMitgliedID, string sKdNr, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holeRARCBenutzerDatenPerKdNr", ReplyAction="*")]
        global::System.IAsyncResult BeginholeRARCBenutzerDatenPerKdNr(int iMitgliedID, string sKdNr, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndholeRARCBenutzerDatenPerKdNr(global::System.IAsyncResult result);
        
        /// <summary>
        /// Its Action ends in BenutzerDaten with capital D. The per-CID variant below is spelled
        /// Benutzerdaten, so these names cannot be normalized to one spelling.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holeRARCBenutzerDaten", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string holeRARCBenutzerDaten(int iMitgliedID, string sPasswort, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holeRARCBenutzerDaten", ReplyAction="*")]
        global::System.IAsyncResult BeginholeRARCBenutzerDaten(int iMitgliedID, string sPasswort, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndholeRARCBenutzerDaten(global::System.IAsyncResult result);
        
        /// <summary>
        /// sCID and sKenn are plain strings here, and nothing in the contract restricts their
        /// content or length.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holeRARCBenutzerdatenPerCID", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string holeRARCBenutzerdatenPerCID(string sCID, string sKenn, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holeRARCBenutzerdatenPerCID", ReplyAction="*")]
        global::System.IAsyncResult BeginholeRARCBenutzerdatenPerCID(string sCID, string sKenn, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        string EndholeRARCBenutzerdatenPerCID(global::System.IAsyncResult result);
        
        /// <summary>
        /// DataSet implements IXmlSerializable, so the reply is read as an inline schema followed
        /// by data, and tables are rebuilt from it. GetData, GetOK, GetTest, GetDataKennung and
        /// LeseProduktInfos are the only operations here without a webservice-password parameter.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/GetData", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        global::System.Data.DataSet GetData(string sKdNr);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/GetData", ReplyAction="*")]
        global::System.IAsyncResult BeginGetData(string sKdNr, global::System.AsyncCallback callback, object asyncState);
        
        global::System.Data.DataSet EndGetData(global::System.IAsyncResult result);
        
        /// <summary>
        /// Same single-string request shape as GetOK, but it is bound to its own Action, and its
        /// bool result comes from a separate reply.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/GetTest", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        bool GetTest(string sKdNr);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/GetTest", ReplyAction="*")]
        global::System.IAsyncResult BeginGetTest(string sKdNr, global::System.AsyncCallback callback, object asyncState);
        
        bool EndGetTest(global::System.IAsyncResult result);
        
        /// <summary>
        /// Takes sKennung instead of sKdNr, and the reply is deserialized into a DataSet in the
        /// same way as for GetData.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/GetDataKennung", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        global::System.Data.DataSet GetDataKennung(string sKennung);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/GetDataKennung", ReplyAction="*")]
        global::System.IAsyncResult BeginGetDataKennung(string sKennung, global::System.AsyncCallback callback, object asyncState);
        
        global::System.Data.DataSet EndGetDataKennung(global::System.IAsyncResult result);
        
        /// <summary>
        /// Returned as an XmlNode, so the reply content is passed on as raw XML without mapping to
        /// a typed object. Callers navigate it themselves, and this contract does not fix its
        /// shape.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/getSClipGroupUser", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        global::System.Xml.XmlNode getSClipGroupUser(string sKundenNr, string sEmailAdresse, string sPwd, string sAppId, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/getSClipGroupUser", ReplyAction="*")]
        global::System.IAsyncResult BegingetSClipGroupUser(string sKundenNr, string sEmailAdresse, string sPwd, string sAppId, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        global::System.Xml.XmlNode EndgetSClipGroupUser(global::System.IAsyncResult result);
        
        /// <summary>
        /// Also returns raw XML as an XmlNode. Compared with getSClipGroupUser it lacks sAppId, so
        /// the request carries four elements instead of five.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/getSClipProduktStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        global::System.Xml.XmlNode getSClipProduktStatus(string sKundenNr, string sEmailAdresse, string sPwd, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/getSClipProduktStatus", ReplyAction="*")]
        global::System.IAsyncResult BegingetSClipProduktStatus(string sKundenNr, string sEmailAdresse, string sPwd, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        global::System.Xml.XmlNode EndgetSClipProduktStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// Takes no customer number, only the e-mail address, the password and the webservice
        /// password, and returns an int.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/checkSClipStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        int checkSClipStatus(string sEmailAdresse, string sPwd, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/checkSClipStatus", ReplyAction="*")]
        global::System.IAsyncResult BegincheckSClipStatus(string sEmailAdresse, string sPwd, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        int EndcheckSClipStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// Like setMediathekCounter, it uses the sWebservicePwd spelling, which must stay unchanged
        /// for the element name to match.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/AvvStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        int AvvStatus(int iMitgliedId, string sWebservicePwd);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/AvvStatus", ReplyAction="*")]
        global::System.IAsyncResult BeginAvvStatus(int iMitgliedId, string sWebservicePwd, global::System.AsyncCallback callback, object asyncState);
        
        int EndAvvStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// Both leading parameters are ints, so swapping iMitgliedID and iProduktID compiles
        /// silently and sends each value under the other's element name.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/istRechercheProduktErlaubt", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        int istRechercheProduktErlaubt(int iMitgliedID, int iProduktID, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/istRechercheProduktErlaubt", ReplyAction="*")]
        global::System.IAsyncResult BeginistRechercheProduktErlaubt(int iMitgliedID, int iProduktID, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        int EndistRechercheProduktErlaubt(global::System.IAsyncResult result);
        
        /// <summary>
        /// Parameter names benutzerNr, pw and wsPw break the prefixed style of the other
        /// operations. They are still the wire element names and must not be renamed to match that
        /// style.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/HoleBenutzerStatus", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string HoleBenutzerStatus(int benutzerNr, string pw, string wsPw);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/HoleBenutzerStatus", ReplyAction="*")]
        global::System.IAsyncResult BeginHoleBenutzerStatus(int benutzerNr, string pw, string wsPw, global::System.AsyncCallback callback, object asyncState);
        
        string EndHoleBenutzerStatus(global::System.IAsyncResult result);
        
        /// <summary>
        /// Takes only the product string and returns a string whose format the contract does not
        /// fix.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/LeseProduktInfos", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string LeseProduktInfos(string sProdukt);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/LeseProduktInfos", ReplyAction="*")]
        global::System.IAsyncResult BeginLeseProduktInfos(string sProdukt, global::System.AsyncCallback callback, object asyncState);
        
        string EndLeseProduktInfos(global::System.IAsyncResult result);
        
        /// <summary>
        /// Same request shape as holeRAEPostStatus, two strings in the order customer number then
        /// webservice password, but bound to a different Action.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://ws.example/WS/rarckdnr/holeRaePostBenutzerZuKdNr", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string holeRaePostBenutzerZuKdNr(string sKdNr, string sWebservicePWD);
        
        [global::System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.example/WS/rarckdnr/holeRaePostBenutzerZuKdNr", ReplyAction="*")]
        global::System.IAsyncResult BeginholeRaePostBenutzerZuKdNr(string sKdNr, string sWebservicePWD, global::System.AsyncCallback callback, object asyncState);
        
        /// <summary>
        /// This End method can be called from the callback passed to
        /// BeginholeRaePostBenutzerZuKdNr, which runs once the reply or an error is ready. Calling
        /// it earlier blocks the calling thread until then.
        /// </summary>
        string EndholeRaePostBenutzerZuKdNr(global::System.IAsyncResult result);
    }
}
