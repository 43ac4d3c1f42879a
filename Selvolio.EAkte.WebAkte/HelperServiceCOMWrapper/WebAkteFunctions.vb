' Selvolio.EAkte.WebAkte (no part holds it): the WebAkte functions in the caller's own process, used
' where the program folder holds the helper service's host instead of the service over net.pipe.
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports galvolin.common.ramain
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.DataContracts
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.ServiceContract

Namespace HelperServiceCOMWrapper

    ''' <summary>
    ''' Whether the WebAkte is there follows the licence (module 32, hidden by module 86 in the full
    ''' version). Every other function is a request to the WebAkte server through the web client,
    ''' whose address comes from the WebAkte settings of the workstation (registry, user before machine).
    ''' </summary>
    Public Class WebAkteFunctions
        Implements IWebAkteFunctions

        ''' <summary>
        ''' CallServer reads this key under the current user first and only falls back to the
        ''' machine hive when the user has none.
        ''' </summary>
        Private Const RegKeyBase As String = "Software\e.Consult AG\SelvoLio"

        ''' <summary>
        ''' Every server call and bWebAkte_Vorhanden depend on this one licence check.
        ''' </summary>
        Private Shared Function Licensed() As Boolean
            Return RARuntime.Instance.RAb_ModulIstLizenziert(32)
        End Function

        ''' <summary>
        ''' The attributes go back unchanged, because no call in this class alters them.
        ''' </summary>
        Private Shared Function Result(Of TA, TD)(attributes As TA, data As TD) As WebAkteResult(Of TA, TD)
            Return New WebAkteResult(Of TA, TD) With {.Attributes = attributes, .Data = data}
        End Function

        ''' <summary>Sends one function with its arguments and returns the server's answer.</summary>
        Private Shared Function CallServer(functionName As String, files As Files, ParamArray args As Object()) As XElement
            ' Without the licence the call throws before any request is built. args holds
            ' name/value pairs: ("akte","12/20","mode",1) gives a <request function="…"> element
            ' with <akte>12/20</akte> and <mode>1</mode>. A trailing name without a value is
            ' ignored, Nothing becomes an empty element, and Booleans become "True" or "False".
            If Not Licensed() Then Throw New InvalidOperationException("Die WebAkte ist nicht lizenziert.")
            Dim request As New XElement("request", New XAttribute("function", functionName))
            For i = 0 To args.Length - 2 Step 2
                request.Add(New XElement(CStr(args(i)), If(args(i + 1), "").ToString()))
            Next
            ' If neither hive has the key, the client keeps its own settings. SSL is on only when
            ' the value is exactly "Yes", and a missing value counts as "Yes".
            Dim client As New RAWebakteClient.WebAkteClient()
            Using key = If(Registry.CurrentUser.OpenSubKey(RegKeyBase), Registry.LocalMachine.OpenSubKey(RegKeyBase))
                If key IsNot Nothing Then
                    client.Server = CStr(key.GetValue("Server", ""))
                    client.Url = CStr(key.GetValue("Url", ""))
                    client.SSL = CStr(key.GetValue("SSL", "Yes")) = "Yes"
                End If
            End Using
            ' Each file is loaded from the path in its Name and uploaded with the request. Its
            ' dates are turned into text in the current culture's format.
            If files IsNot Nothing Then
                For Each f In files
                    Dim upload As New RAWebakteClient.File With {.Aktennummer = f.sAkte, .Dateiname = f.Name, .Dokumenttitel = f.Caption,
                        .Dokumentdatum = f.dtDate.ToString(), .Erstelldatum = f.Creation.ToString(), .Datum = Date.Now.ToString()}
                    upload.Load(f.Name)
                    client.FileUploads.Add(upload)
                Next
            End If
            ' An <error> element in the answer becomes an InvalidOperationException with the
            ' server's text, so callers see server errors as exceptions. An answer that is not XML
            ' makes Parse throw.
            client.Request = request.ToString()
            client.Sync()
            Dim answer = XElement.Parse(client.Response)
            Dim err = answer.Element("error")
            If err IsNot Nothing Then Throw New InvalidOperationException(err.Value)
            Return answer
        End Function

        ''' <summary>
        ''' Gives the text of &lt;result&gt;, or "" when there is none. The Boolean calls compare it
        ''' with "1", so any other answer, a missing one included, counts as False.
        ''' </summary>
        Private Shared Function Value(answer As XElement) As String
            Return If(answer.Element("result")?.Value, "")
        End Function

        ''' <summary>
        ''' A missing id or node becomes 0, while a non-numeric one makes CInt throw. The answer
        ''' carries no dates, so both dates are set to now, and every file comes back selected.
        ''' </summary>
        Private Shared Function FilesOf(answer As XElement) As Files
            Dim result As New Files
            For Each e In answer.Elements("file")
                result.Add(New File With {.ID = CInt(If(e.Attribute("id")?.Value, "0")), .Name = e.Attribute("name")?.Value,
                    .Caption = e.Attribute("caption")?.Value, .sAkte = e.Attribute("akte")?.Value,
                    .NodeID = CInt(If(e.Attribute("node")?.Value, "0")), .bSeleted = True, .Creation = Date.Now, .dtDate = Date.Now})
            Next
            Return result
        End Function

        Public Function GetNewDocuments(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Files) Implements IWebAkteFunctions.GetNewDocuments
            Return Result(webakteAttributes, FilesOf(CallServer("GetNewDocuments", Nothing)))
        End Function

        Public Function SendDocuments(webakteAttributes As WebAkteAttributes, Mode As Integer, sAktennummer As String, sRubRum As String, sHeader As String, sWebCaption As String, sWebText As String, filesIn As Files, sXML As String) As WebAkteResult(Of WebAkteAttributes, Files) Implements IWebAkteFunctions.SendDocuments
            ' Only an error in the answer matters here; the method returns the caller's own files.
            ' With attributes of Nothing the recipient is sent as an empty element.
            CallServer("SendDocuments", filesIn, "mode", Mode, "akte", sAktennummer, "rubrum", sRubRum, "header", sHeader, "caption", sWebCaption, "text", sWebText, "xml", sXML, "empfaenger", webakteAttributes?.sEmpfaenger)
            Return Result(webakteAttributes, filesIn)
        End Function

        Public Function SendDocumentsOhneEAkte(webakteAttributes As WebAkteOhneEAkteAttributes, filesIn As Files) As WebAkteResult(Of WebAkteOhneEAkteAttributes, Files) Implements IWebAkteFunctions.SendDocumentsOhneEAkte
            ' Works like SendDocuments, but sends only the caption.
            CallServer("SendDocumentsOhneEAkte", filesIn, "caption", webakteAttributes?.sWebCaption)
            Return Result(webakteAttributes, filesIn)
        End Function

        ''' <summary>The server answers with the formats to send (0: not sent).</summary>
        Public Function ShowSendTo(webakteAttributes As WebAkteAttributes, showSendToParametersIn As ShowSendToParameters) As WebAkteResult(Of WebAkteAttributes, ShowSendToParameters) Implements IWebAkteFunctions.ShowSendTo
            ' Changes the caller's own parameter object, which is also returned. Val reads the
            ' leading number, so "3x" gives 3 and "" gives 0.
            Dim p = showSendToParametersIn
            Dim answer = CallServer("ShowSendTo", Nothing, "akte", p.sAktennummer, "empfaenger", p.sEmpfaenger, "formats", p.eAllowedFormats, "mode", p.Mode)
            p.ReturnSendFormat = CInt(Val(Value(answer)))
            Return Result(webakteAttributes, p)
        End Function

        Public Function ShowWebAkteSchadenmanager(webakteAttributes As WebAkteAttributes, sAktenNr As String, eShowAs As Integer) As WebAkteResult(Of WebAkteAttributes, String) Implements IWebAkteFunctions.ShowWebAkteSchadenmanager
            Return Result(webakteAttributes, Value(CallServer("ShowWebAkteSchadenmanager", Nothing, "akte", sAktenNr, "mode", eShowAs)))
        End Function

        Public Function bDeleteDocument(webakteAttributes As WebAkteAttributes, lDokumentNr As Integer, bDBEintragDel As Boolean) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bDeleteDocument
            Return Result(webakteAttributes, Value(CallServer("DeleteDocument", Nothing, "dokument", lDokumentNr, "dbeintrag", bDBEintragDel)) = "1")
        End Function

        Public Function bDeleteWebAkteAllowed(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bDeleteWebAkteAllowed
            Return Result(webakteAttributes, Value(CallServer("DeleteWebAkteAllowed", Nothing)) = "1")
        End Function

        Public Function bWebAkteExists(webakteAttributes As WebAkteAttributes, sAktennummer As String) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bWebAkteExists
            Return Result(webakteAttributes, Value(CallServer("WebAkteExists", Nothing, "akte", sAktennummer)) = "1")
        End Function

        Public ReadOnly Property bWebAkte_Aktiviert(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bWebAkte_Aktiviert
            Get
                ' The WebAkte counts as hidden when RAlLizenz2001 is 2 and module 86 is licensed.
                ' It counts as activated only when it is licensed and not hidden, so activated
                ' always implies present.
                Dim hidden = RARuntime.Instance.RAlLizenz2001 = 2 AndAlso RARuntime.Instance.RAb_ModulIstLizenziert(86)
                Return Result(webakteAttributes, Licensed() AndAlso Not hidden)
            End Get
        End Property

        Public ReadOnly Property bWebAkte_Vorhanden(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bWebAkte_Vorhanden
            Get
                ' Answers from the licence alone and contacts no server.
                Return Result(webakteAttributes, Licensed())
            End Get
        End Property

        ''' <summary>In the caller's process there is no server to wait for.</summary>
        Public Function IsServerResponding() As Boolean Implements IWebAkteFunctions.IsServerResponding
            Return True
        End Function

        Public Function GetAllowedDocumentFormats(webakteAttributes As WebAkteAttributes, sXML As String, sFilenames As IEnumerable(Of String)) As WebAkteResult(Of WebAkteAttributes, Integer) Implements IWebAkteFunctions.GetAllowedDocumentFormats
            ' The names are joined with "|", so {"a.pdf","b.doc"} is sent as "a.pdf|b.doc". A
            ' non-numeric answer gives 0.
            Return Result(webakteAttributes, CInt(Val(Value(CallServer("GetAllowedDocumentFormats", Nothing, "xml", sXML, "files", String.Join("|", sFilenames))))))
        End Function

        ''' <summary>The server answers "id;node" of the new WebAkte.</summary>
        Public Function CreateWebAkte(webakteAttributes As WebAkteAttributes, sHeader As String, sAktenLfdNummer As String, sAktenjahrgang As String, sUakte As String, msgCaption As String, additionalMsgText As String, showPermissions As Boolean) As WebAkteResult(Of WebAkteAttributes, Tuple(Of Integer, Integer)) Implements IWebAkteFunctions.CreateWebAkte
            ' An answer of "17;4" gives (17, 4).
            Dim parts = Value(CallServer("CreateWebAkte", Nothing, "header", sHeader, "nummer", sAktenLfdNummer, "jahrgang", sAktenjahrgang, "unterakte", sUakte, "permissions", showPermissions)).Split(";"c)
            ' When the answer has fewer than two parts, Data is Nothing. The type arguments are
            ' written out because Nothing gives nothing to infer them from.
            If parts.Length < 2 Then Return Result(Of WebAkteAttributes, Tuple(Of Integer, Integer))(webakteAttributes, Nothing)
            Return Result(webakteAttributes, Tuple.Create(CInt(Val(parts(0))), CInt(Val(parts(1)))))
        End Function

        Public Function DeleteWebAkte(webakteAttributes As WebAkteAttributes, sAktennummer As String) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.DeleteWebAkte
            Return Result(webakteAttributes, Value(CallServer("DeleteWebAkte", Nothing, "akte", sAktennummer)) = "1")
        End Function

        ''' <summary>In-process the caller's windows are the owners already.</summary>
        Public Sub ActivateOwnerWindow() Implements IWebAkteFunctions.ActivateOwnerWindow
        End Sub

        ''' <summary>
        ''' All three Async methods here run synchronously and discard the result; none of them
        ''' raises a callback. Errors reach the caller as exceptions, not through OperationFaulted.
        ''' ShowSendTo still writes ReturnSendFormat into the caller's parameter object.
        ''' </summary>
        Public Sub AsyncShowSendTo(webakteAttributes As WebAkteAttributes, FunctionParameters As ShowSendToParameters) Implements IWebAkteFunctions.AsyncShowSendTo
            ShowSendTo(webakteAttributes, FunctionParameters)
        End Sub

        Public Sub AsyncSendDocumentsOhneEAkte(webakteAttributes As WebAkteOhneEAkteAttributes, files As Files) Implements IWebAkteFunctions.AsyncSendDocumentsOhneEAkte
            SendDocumentsOhneEAkte(webakteAttributes, files)
        End Sub

        Public Sub AsyncShowWebAkteSchadenmanager(webakteAttributes As WebAkteAttributes, sAktenNr As String, eShowAs As Integer) Implements IWebAkteFunctions.AsyncShowWebAkteSchadenmanager
            ShowWebAkteSchadenmanager(webakteAttributes, sAktenNr, eShowAs)
        End Sub

        ''' <summary>In-process there is no dialog session to close.</summary>
        Public Sub EndSession() Implements IWebAkteFunctions.EndSession
        End Sub
    End Class
End Namespace
