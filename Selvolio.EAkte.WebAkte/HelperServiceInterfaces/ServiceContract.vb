' Selvolio.EAkte.WebAkte (no part holds it): the WebAkte helper service's contract and its callback.
Imports System.ServiceModel
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.Callbacks
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.DataContracts

Namespace HelperServiceInterfaces.ServiceContract

    ''' <summary>
    ''' The WebAkte functions of the helper service. The Async calls show the service's dialogs and
    ''' answer through IWebAkteFunctionResultCallback; EndSession closes such a dialog session.
    ''' </summary>
    <ServiceContract(CallbackContract:=GetType(IWebAkteFunctionResultCallback))>
    Public Interface IWebAkteFunctions
        ''' <summary>
        ''' Each operation takes the caller's attributes and returns them in WebAkteResult together
        ''' with the data. The caller should therefore go on with result.Attributes, not with its
        ''' own copy.
        ''' </summary>
        <OperationContract> Function GetNewDocuments(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Files)
        <OperationContract> Function SendDocuments(webakteAttributes As WebAkteAttributes, Mode As Integer, sAktennummer As String, sRubRum As String, sHeader As String, sWebCaption As String, sWebText As String, filesIn As Files, sXML As String) As WebAkteResult(Of WebAkteAttributes, Files)
        <OperationContract> Function SendDocumentsOhneEAkte(webakteAttributes As WebAkteOhneEAkteAttributes, filesIn As Files) As WebAkteResult(Of WebAkteOhneEAkteAttributes, Files)
        <OperationContract> Function ShowSendTo(webakteAttributes As WebAkteAttributes, showSendToParametersIn As ShowSendToParameters) As WebAkteResult(Of WebAkteAttributes, ShowSendToParameters)
        <OperationContract> Function ShowWebAkteSchadenmanager(webakteAttributes As WebAkteAttributes, sAktenNr As String, eShowAs As Integer) As WebAkteResult(Of WebAkteAttributes, String)
        <OperationContract> Function bDeleteDocument(webakteAttributes As WebAkteAttributes, lDokumentNr As Integer, bDBEintragDel As Boolean) As WebAkteResult(Of WebAkteAttributes, Boolean)
        <OperationContract> Function bDeleteWebAkteAllowed(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean)
        <OperationContract> Function bWebAkteExists(webakteAttributes As WebAkteAttributes, sAktennummer As String) As WebAkteResult(Of WebAkteAttributes, Boolean)
        ''' <summary>
        ''' The two properties carry no OperationContract, so the service does not expose them. Only
        ''' an implementation used in the caller's own process, such as WebAkteFunctions, answers
        ''' them.
        ''' </summary>
        ReadOnly Property bWebAkte_Aktiviert(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean)
        ReadOnly Property bWebAkte_Vorhanden(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean)
        ''' <summary>
        ''' Takes no attributes, so a caller can check that the service answers before it sends any
        ''' state.
        ''' </summary>
        <OperationContract> Function IsServerResponding() As Boolean
        <OperationContract> Function GetAllowedDocumentFormats(webakteAttributes As WebAkteAttributes, sXML As String, sFilenames As IEnumerable(Of String)) As WebAkteResult(Of WebAkteAttributes, Integer)
        <OperationContract> Function CreateWebAkte(webakteAttributes As WebAkteAttributes, sHeader As String, sAktenLfdNummer As String, sAktenjahrgang As String, sUakte As String, msgCaption As String, additionalMsgText As String, showPermissions As Boolean) As WebAkteResult(Of WebAkteAttributes, Tuple(Of Integer, Integer))
        <OperationContract> Function DeleteWebAkte(webakteAttributes As WebAkteAttributes, sAktennummer As String) As WebAkteResult(Of WebAkteAttributes, Boolean)
        ''' <summary>
        ''' One-way calls return before the service acts, and no result or error comes back on the
        ''' call itself. The Async calls deliver theirs through the callback; ActivateOwnerWindow
        ''' has no answer at all.
        ''' </summary>
        <OperationContract(IsOneWay:=True)> Sub ActivateOwnerWindow()
        <OperationContract(IsOneWay:=True)> Sub AsyncShowSendTo(webakteAttributes As WebAkteAttributes, FunctionParameters As ShowSendToParameters)
        <OperationContract(IsOneWay:=True)> Sub AsyncSendDocumentsOhneEAkte(webakteAttributes As WebAkteOhneEAkteAttributes, files As Files)
        <OperationContract(IsOneWay:=True)> Sub AsyncShowWebAkteSchadenmanager(webakteAttributes As WebAkteAttributes, sAktenNr As String, eShowAs As Integer)
        ''' <summary>
        ''' Unlike the one-way calls, EndSession is request-reply, so the caller waits until the
        ''' service has handled it.
        ''' </summary>
        <OperationContract> Sub EndSession()
    End Interface
End Namespace

Namespace HelperServiceInterfaces.Callbacks

    ''' <summary>The answers of the Async calls, and their errors.</summary>
    Public Interface IWebAkteFunctionResultCallback
        ''' <summary>
        ''' Each SetResult method answers exactly one Async call of the same name:
        ''' AsyncSendDocumentsOhneEAkte, AsyncShowSendTo and AsyncShowWebAkteSchadenmanager. They
        ''' are one-way, so the service does not wait for the client to handle them.
        ''' </summary>
        <OperationContract(IsOneWay:=True)> Sub SetResult_AsyncSendDocumentsOhneEAkte(result As WebAkteResult(Of WebAkteOhneEAkteAttributes, Files))
        <OperationContract(IsOneWay:=True)> Sub SetResult_AsyncShowSendTo(result As WebAkteResult(Of WebAkteAttributes, ShowSendToParameters))
        <OperationContract(IsOneWay:=True)> Sub SetResult_AsyncShowWebAkteSchadenmanager(result As WebAkteResult(Of WebAkteAttributes, String))
        ''' <summary>
        ''' The errors of all three Async calls arrive here, as message text only, without telling
        ''' which call failed.
        ''' </summary>
        <OperationContract(IsOneWay:=True)> Sub OperationFaulted(fault As Fault)
    End Interface
End Namespace
