' Forwards each IWebAkteFunctions call to a helper service over a local named-pipe duplex channel
' and copies the reply into new result objects for the caller. Each call copies the caller's
' attributes into a fresh object, opens a new channel whose callback instance is this object, and
' forwards the arguments. GetNewDocuments, SendDocuments, the b* checks,
' GetAllowedDocumentFormats, CreateWebAkte and DeleteWebAkte take their result straight from the
' call. SendDocumentsOhneEAkte, ShowSendTo and ShowWebAkteSchadenmanager start an Async* operation
' and pump the UI until a SetResult_* or OperationFaulted callback fills a shared field, then call
' EndSession. During those waits, and during CreateWebAkte, WithActivationHook asks the service to
' run ActivateOwnerWindow whenever a window of this thread is activated.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports Selvolio.EAkte.Lucene
Imports Selvolio.EAkte.WebAkte
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.DataContracts
Imports Selvolio.EAkte.WebAkte.Helper
Imports System.Threading
Imports galvolin.bu.dms._Microsoft.Win32
Imports System.ServiceModel
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.ServiceContract
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.Callbacks


Namespace Data.HelperServiceClient

    ''' <summary>
    ''' The class is both the caller-side implementation of the contract and the callback object the
    ''' service reports to, because CreateWebAkteFunctionsClient passes Me as the InstanceContext.
    ''' </summary>
    <CallbackBehavior(IncludeExceptionDetailInFaults:=True)>
    <ServiceBehavior(IncludeExceptionDetailInFaults:=True)>
    Public Class WebAkteFunktionsPerWebService
        Implements IWebAkteFunctions
        Implements IWebAkteFunctionResultCallback

        ''' <summary>
        ''' OperationFaulted sets this and the waiting methods read it. It is cleared before being
        ''' rethrown so the next asynchronous call does not fail at once on an old fault.
        ''' </summary>
        Dim _Exception As Exception = Nothing
        ''' <summary>
        ''' Each of the three result slots is reset to Nothing just before its Async* call, and the
        ''' matching SetResult_* callback sets it. A non-Nothing value is the only completion signal
        ''' the wait loops check.
        ''' </summary>
        Dim _ResultOf_AsyncSendDocumentsOhneEAkte As WebAkteResult(Of WebAkteOhneEAkteAttributes, Files) = Nothing
        Dim _ResultOf_AsyncShowSendTo As WebAkteResult(Of WebAkteAttributes, ShowSendToParameters) = Nothing
        Dim _ResultOf_AsyncShowWebAkteSchadenmanager As WebAkteResult(Of WebAkteAttributes, String) = Nothing

        ''' <summary>
        ''' A new factory and channel are built on every call, with the callback context bound to
        ''' this instance. Callbacks for any channel therefore land in this object's shared fields.
        ''' </summary>
        Private Function CreateWebAkteFunctionsClient() As IWebAkteFunctions
            Dim df = New DuplexChannelFactory(Of IWebAkteFunctions)(New InstanceContext(Me), New NetNamedPipeBinding, New EndpointAddress("net.pipe://localhost/selvolio/WebAkteHelperService"))
            Dim client = df.CreateChannel()
            ' Removing the operation timeout lets a call wait as long as the service needs.
            ' Without it, the channel would fault after the binding's default send timeout.
            DirectCast(client, IContextChannel).OperationTimeout = TimeSpan.MaxValue
            Return client
        End Function

        ''' <summary>
        ''' Builds a new result from reply data. Attributes go into a new TAttributesOut through
        ''' TypeHelper.CopyTo, which is why the type needs the New and Class constraints. Files is
        ''' cloned. A Nothing input leaves that member of the result unset instead of failing.
        ''' </summary>
        Private Shared Function CopyResult(Of TAttributesIn, TAttributesOut As {New, Class})(ByVal attributes As TAttributesIn, ByVal fis As Files) As WebAkteResult(Of TAttributesOut, Files)
            Dim result = New WebAkteResult(Of TAttributesOut, Files)
            If attributes IsNot Nothing Then
                result.Attributes = New TAttributesOut()
                TypeHelper.CopyTo(Of TAttributesOut)(attributes, result.Attributes)
            End If

            If fis IsNot Nothing Then
                result.[Data] = CType(fis.Clone(), Files)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Overload for ShowSendTo replies. When p is not Nothing, p.Files must also be set,
        ''' because it is cloned without a null check.
        ''' </summary>
        Private Shared Function CopyResult(ByVal attributes As WebAkteAttributes, ByVal p As ShowSendToParameters) As WebAkteResult(Of WebAkteAttributes, ShowSendToParameters)
            Dim result = New WebAkteResult(Of WebAkteAttributes, ShowSendToParameters)
            If attributes IsNot Nothing Then
                result.Attributes = New WebAkteAttributes()
                TypeHelper.CopyTo(Of WebAkteAttributes)(attributes, result.Attributes)
            End If

            If p IsNot Nothing Then
                result.Data = New ShowSendToParameters()
                TypeHelper.CopyTo(Of ShowSendToParameters)(p, result.Data)
                ' The Files member is replaced with its own clone after the member copy, so
                ' result.Data.Files is a clone of p.Files whatever CopyTo assigned there.
                result.Data.Files = CType(p.Files.Clone(), Files)
            End If
            Return result
        End Function

        Public Function GetNewDocuments(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Files) Implements IWebAkteFunctions.GetNewDocuments
            Dim webakteAttr = New WebAkteAttributes
            ' The channel is given a fresh WebAkteAttributes filled from the caller's object
            ' rather than the caller's instance itself. The other methods repeat this step.
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim client = CreateWebAkteFunctionsClient()
            Dim fis = New Files
            Dim res = client.GetNewDocuments(webakteAttr)
            ' A Nothing reply from the service is passed through as Nothing. When a reply exists,
            ' both its attributes and files are copied into a new result.
            If res IsNot Nothing Then
                Return CopyResult(Of WebAkteAttributes, WebAkteAttributes)(res.Attributes, res.[Data])
            End If
            Return Nothing
        End Function
        Public Function SendDocuments(webakteAttributes As WebAkteAttributes, Mode As Integer, sAktennummer As String, sRubRum As String, sHeader As String, sWebCaption As String, sWebText As String, filesIn As Files, sXML As String) As WebAkteResult(Of WebAkteAttributes, Files) Implements IWebAkteFunctions.SendDocuments
            Dim webakteAttr = New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim client = CreateWebAkteFunctionsClient()
            ' A Nothing file list is forwarded as Nothing. Otherwise the service receives a clone,
            ' not the caller's Files object.
            Dim fis = If(filesIn Is Nothing, Nothing, CType(filesIn.Clone(), Files))
            Dim res = client.SendDocuments(webakteAttr, Mode, sAktennummer, sRubRum, sHeader, sWebCaption, sWebText, fis, sXML)
            If res IsNot Nothing Then
                Return CopyResult(Of WebAkteAttributes, WebAkteAttributes)(res.Attributes, res.[Data])
            End If
            Return Nothing
        End Function

        Public Function SendDocumentsOhneEAkte(webakteAttributes As WebAkteOhneEAkteAttributes, filesIn As Files) As WebAkteResult(Of WebAkteOhneEAkteAttributes, Files) Implements IWebAkteFunctions.SendDocumentsOhneEAkte
            Dim webakteAttr = New WebAkteOhneEAkteAttributes
            TypeHelper.CopyTo(Of WebAkteOhneEAkteAttributes)(webakteAttributes, webakteAttr)
            Dim client = CreateWebAkteFunctionsClient()
            Dim fis = New Files
            ' Unlike SendDocuments, the file list is member-copied into a new Files instead of
            ' being cloned.
            TypeHelper.CopyTo(Of Files)(filesIn, fis)
            ' The hook lives for the whole wait, so window activations while the service works are
            ' forwarded as ActivateOwnerWindow calls.
            Using hook = New WithActivationHook(client)
                ' The slot is cleared before the call so a result left from an earlier call cannot
                ' end the loop below at once.
                _ResultOf_AsyncSendDocumentsOhneEAkte = Nothing
                ' The result is not taken from this call. The method waits for the service to
                ' deliver it through SetResult_AsyncSendDocumentsOhneEAkte or OperationFaulted.
                client.AsyncSendDocumentsOhneEAkte(webakteAttr, fis)
                ' The loop ends on a result, a fault or an external stop request. It checks every
                ' 100 ms, and Application.DoEvents keeps this thread's window messages flowing in
                ' the meantime.
                While _ResultOf_AsyncSendDocumentsOhneEAkte Is Nothing AndAlso _Exception Is Nothing AndAlso Not ExternCalls._ShouldStopCurrentOperation_()
                    Thread.Sleep(100)
                    Application.DoEvents()
                End While
                ' A fault wins over a result. Throwing inside the Using still disposes the hook,
                ' but EndSession is not called on this path.
                If _Exception IsNot Nothing Then
                    Dim ex = _Exception
                    _Exception = Nothing
                    Throw ex
                End If
                ' If the loop ended because of a stop request, no result exists. The method then
                ' returns Nothing without calling EndSession.
                If _ResultOf_AsyncSendDocumentsOhneEAkte IsNot Nothing Then
                    client.EndSession()
                    ' When the service sent no attributes, including the empty result SetResult
                    ' makes from a Nothing reply, the caller's own attributes are used. The
                    ' returned result therefore always carries attributes.
                    If _ResultOf_AsyncSendDocumentsOhneEAkte.Attributes Is Nothing Then
                        _ResultOf_AsyncSendDocumentsOhneEAkte.Attributes = webakteAttributes
                    End If
                    Return CopyResult(Of WebAkteOhneEAkteAttributes, WebAkteOhneEAkteAttributes)(_ResultOf_AsyncSendDocumentsOhneEAkte.Attributes, _ResultOf_AsyncSendDocumentsOhneEAkte.Data)
                End If
                Return Nothing
            End Using
        End Function

        ''' <summary>
        ''' Follows the same start, wait and EndSession pattern as SendDocumentsOhneEAkte, with
        ''' trace output around the call.
        ''' </summary>
        Public Function ShowSendTo(webakteAttributes As WebAkteAttributes, showSendToParametersIn As ShowSendToParameters) As WebAkteResult(Of WebAkteAttributes, ShowSendToParameters) Implements IWebAkteFunctions.ShowSendTo
            If Tools.clsDebug().RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rdfMonitor) Then
                Tools.clsDebug().Monitor("ShowSendTo")
            End If

            ' The exit trace sits in Finally so it is written on a normal return, on a Nothing
            ' return and on a thrown fault.
            Try
                Dim webakteAttr = New WebAkteAttributes
                TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
                Dim client = CreateWebAkteFunctionsClient()
                Dim sendToParameters = New ShowSendToParameters
                TypeHelper.CopyTo(Of ShowSendToParameters)(showSendToParametersIn, sendToParameters)
                ' showSendToParametersIn and its Files must both be set. Files is cloned
                ' separately after the member copy, as CopyResult does for the reply.
                sendToParameters.Files = CType(showSendToParametersIn.Files.Clone(), Files)

                Using hook = New WithActivationHook(client)
                    If Tools.clsDebug().RADebugFlag() Then
                        Tools.clsDebug().Monitor("before AsyncShowSendTo")
                    End If

                    ' Reset before the call so only a callback that arrives after this point ends
                    ' the wait.
                    _ResultOf_AsyncShowSendTo = Nothing
                    client.AsyncShowSendTo(webakteAttr, sendToParameters)

                    If Tools.clsDebug().RADebugFlag() Then
                        Tools.clsDebug().Monitor("after AsyncShowSendTo")
                    End If

                    ' Same exit conditions as the other wait loops: a result, a fault captured by
                    ' OperationFaulted, or a stop request.
                    While _ResultOf_AsyncShowSendTo Is Nothing AndAlso _Exception Is Nothing AndAlso Not ExternCalls._ShouldStopCurrentOperation_()
                        Thread.Sleep(100)
                        Application.DoEvents()
                    End While
                    If _Exception IsNot Nothing Then
                        Dim ex = _Exception
                        _Exception = Nothing
                        Throw ex
                    End If

                    If _ResultOf_AsyncShowSendTo IsNot Nothing Then
                        client.EndSession()
                        If _ResultOf_AsyncShowSendTo.Attributes Is Nothing Then
                            ' Falls back to the caller's attributes when the reply carries none,
                            ' before the non-generic CopyResult overload copies everything.
                            _ResultOf_AsyncShowSendTo.Attributes = webakteAttributes
                        End If
                        Return CopyResult(_ResultOf_AsyncShowSendTo.Attributes, _ResultOf_AsyncShowSendTo.Data)
                    End If
                    Return Nothing
                End Using

            Finally
                If Tools.clsDebug().RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rdfMonitorReturn) Then
                    Tools.clsDebug().Monitor("ShowSendTo")
                End If
            End Try
        End Function

        ''' <summary>
        ''' Uses the same asynchronous pattern as ShowSendTo, but the reply data is a String and the
        ''' result is rebuilt through TypeHelper.CreateWebAkteResults4.
        ''' </summary>
        Public Function ShowWebAkteSchadenmanager(webakteAttributes As WebAkteAttributes, sAktenNr As String, eShowAs As Integer) As WebAkteResult(Of WebAkteAttributes, String) Implements IWebAkteFunctions.ShowWebAkteSchadenmanager
            If Tools.clsDebug().RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rdfMonitor) Then
                Tools.clsDebug().Monitor("ShowWebAkteSchadenmanager")
            End If

            Try
                Dim webakteAttr = New WebAkteAttributes
                TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
                Dim client = CreateWebAkteFunctionsClient()
                If Tools.clsDebug().RADebugFlag() Then
                    Tools.clsDebug().Monitor("ShowWebAkteSchadenmanager", "after CreateWebAkteFunctionsClient")
                End If

                ' The hook is installed after the channel is created and before the asynchronous
                ' call, so activations are forwarded from the moment the service may start acting.
                Using hook = New WithActivationHook(client)
                    If Tools.clsDebug().RADebugFlag() Then
                        Tools.clsDebug().Monitor("ShowWebAkteSchadenmanager", "before AsyncShowWebAkteSchadenmanager")
                    End If

                    _ResultOf_AsyncShowWebAkteSchadenmanager = Nothing
                    client.AsyncShowWebAkteSchadenmanager(webakteAttr, sAktenNr, eShowAs)

                    If Tools.clsDebug().RADebugFlag() Then
                        Tools.clsDebug().Monitor("ShowWebAkteSchadenmanager", "after AsyncShowWebAkteSchadenmanager")
                    End If

                    ' The loop waits until SetResult_AsyncShowWebAkteSchadenmanager or
                    ' OperationFaulted fires, or the caller's operation is stopped.
                    While _ResultOf_AsyncShowWebAkteSchadenmanager Is Nothing AndAlso _Exception Is Nothing AndAlso Not ExternCalls._ShouldStopCurrentOperation_()
                        Thread.Sleep(100)
                        Application.DoEvents()
                    End While

                    If _Exception IsNot Nothing Then
                        Dim ex = _Exception
                        _Exception = Nothing
                        Throw ex
                    End If

                    If _ResultOf_AsyncShowWebAkteSchadenmanager IsNot Nothing Then
                        client.EndSession()
                        ' As in the other asynchronous methods, a reply without attributes falls
                        ' back to the caller's input.
                        If _ResultOf_AsyncShowWebAkteSchadenmanager.Attributes Is Nothing Then
                            _ResultOf_AsyncShowWebAkteSchadenmanager.Attributes = webakteAttributes
                        End If
                        Return TypeHelper.CreateWebAkteResults4(Of WebAkteAttributes, String, WebAkteAttributes)(_ResultOf_AsyncShowWebAkteSchadenmanager.Attributes, _ResultOf_AsyncShowWebAkteSchadenmanager.[Data])
                    End If
                    Return Nothing
                End Using
            Finally
                If Tools.clsDebug().RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.rdfMonitorReturn) Then
                    Tools.clsDebug().Monitor("ShowWebAkteSchadenmanager")
                End If
            End Try
        End Function

        ''' <summary>
        ''' Synchronous call with no activation hook. The Boolean reply and its attributes are
        ''' rebuilt by TypeHelper.CreateWebAkteResults3, and a Nothing reply stays Nothing.
        ''' </summary>
        Public Function bDeleteDocument(webakteAttributes As WebAkteAttributes, lDokumentNr As Integer, bDBEintragDel As Boolean) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bDeleteDocument
            Dim webakteAttr = New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim res = CreateWebAkteFunctionsClient().bDeleteDocument(webakteAttr, lDokumentNr, bDBEintragDel)
            If res IsNot Nothing Then
                Return TypeHelper.CreateWebAkteResults3(Of WebAkteAttributes, [Boolean], WebAkteAttributes)(res.Attributes, res.[Data])
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Same synchronous copy, call and rebuild sequence as bDeleteDocument, with only the
        ''' attributes sent.
        ''' </summary>
        Public Function bDeleteWebAkteAllowed(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bDeleteWebAkteAllowed
            Dim webakteAttr = New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim res = CreateWebAkteFunctionsClient().bDeleteWebAkteAllowed(webakteAttr)
            If res IsNot Nothing Then
                Return TypeHelper.CreateWebAkteResults3(Of WebAkteAttributes, [Boolean], WebAkteAttributes)(res.Attributes, res.[Data])
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Synchronous existence check. sAktennummer is forwarded unchanged.
        ''' </summary>
        Public Function bWebAkteExists(webakteAttributes As WebAkteAttributes, sAktennummer As String) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bWebAkteExists
            Dim webakteAttr = New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim res = CreateWebAkteFunctionsClient().bWebAkteExists(webakteAttr, sAktennummer)
            If res IsNot Nothing Then
                Return TypeHelper.CreateWebAkteResults3(Of WebAkteAttributes, [Boolean], WebAkteAttributes)(res.Attributes, res.[Data])
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A parameterized read-only property. Every read opens a new channel and makes a service
        ''' call, so reading it twice means two round trips.
        ''' </summary>
        Public ReadOnly Property bWebAkte_Aktiviert(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bWebAkte_Aktiviert
            Get
                Dim webakteAttr = New WebAkteAttributes
                TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
                Dim res = CreateWebAkteFunctionsClient().bWebAkte_Aktiviert(webakteAttr)
                If res IsNot Nothing Then
                    Return TypeHelper.CreateWebAkteResults3(Of WebAkteAttributes, [Boolean], WebAkteAttributes)(res.Attributes, res.[Data])
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Works like bWebAkte_Aktiviert. IsServerResponding also uses it as its probe call.
        ''' </summary>
        Public ReadOnly Property bWebAkte_Vorhanden(webakteAttributes As WebAkteAttributes) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.bWebAkte_Vorhanden
            Get
                Dim webakteAttr = New WebAkteAttributes
                TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
                Dim res = CreateWebAkteFunctionsClient().bWebAkte_Vorhanden(webakteAttr)
                If res IsNot Nothing Then
                    Return TypeHelper.CreateWebAkteResults3(Of WebAkteAttributes, [Boolean], WebAkteAttributes)(res.Attributes, res.[Data])
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Probes the service by reading bWebAkte_Vorhanden with empty attributes and ignoring the
        ''' value. True means only that the call returned without an exception. Any exception, such
        ''' as a missing pipe endpoint, gives False and is logged by type name.
        ''' </summary>
        Public Function IsServerResponding() As Boolean Implements IWebAkteFunctions.IsServerResponding

            Dim _WebAkteAttributes = New WebAkteAttributes
            Try

                Dim _bWebAkte_Vorhanden As WebAkteResult(Of WebAkteAttributes, Boolean) = bWebAkte_Vorhanden(_WebAkteAttributes)

                Tools.EA_DeBug("IsServerResponding", "true")
                Return True
            Catch ex As Exception
                Tools.EA_DeBug("IsServerResponding", "false", ex.GetType.ToString)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' sFilenames must not be Nothing, because ToArray is called on it before the request is
        ''' sent. The names go over the channel as an array.
        ''' </summary>
        Public Function GetAllowedDocumentFormats(webakteAttributes As WebAkteAttributes, sXML As String, sFilenames As IEnumerable(Of String)) As WebAkteResult(Of WebAkteAttributes, Integer) Implements IWebAkteFunctions.GetAllowedDocumentFormats
            Dim webakteAttr = New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim res = CreateWebAkteFunctionsClient().GetAllowedDocumentFormats(webakteAttr, sXML, sFilenames.ToArray())
            If res IsNot Nothing Then
                Return TypeHelper.CreateWebAkteResults3(Of WebAkteAttributes, Integer, WebAkteAttributes)(res.Attributes, res.[Data])
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A synchronous call that still installs the activation hook for its duration. The Tuple
        ''' reply is rebuilt through TypeHelper.CreateWebAkteResults4.
        ''' </summary>
        Public Function CreateWebAkte(webakteAttributes As WebAkteAttributes, sHeader As String, sAktenLfdNummer As String, sAktenjahrgang As String, sUakte As String, msgCaption As String, additionalMsgText As String, showPermissions As Boolean) As WebAkteResult(Of WebAkteAttributes, Tuple(Of Integer, Integer)) Implements IWebAkteFunctions.CreateWebAkte
            Dim webakteAttr = New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim client = CreateWebAkteFunctionsClient()
            ' Disposing the hook in the Using runs on every exit: a Nothing reply, a built result
            ' or an exception from the channel.
            Using hook = New WithActivationHook(client)
                Dim res = client.CreateWebAkte(webakteAttr, sHeader, sAktenLfdNummer, sAktenjahrgang, sUakte, msgCaption, additionalMsgText, showPermissions)
                If res IsNot Nothing Then
                    Return TypeHelper.CreateWebAkteResults4(Of WebAkteAttributes, Tuple(Of Integer, Integer), WebAkteAttributes)(res.Attributes, res.[Data])
                End If
                Return Nothing
            End Using
        End Function

        ''' <summary>
        ''' Synchronous delete that forwards sAktennummer. The reply is rebuilt through
        ''' TypeHelper.CreateWebAkteResults3.
        ''' </summary>
        Public Function DeleteWebAkte(webakteAttributes As WebAkteAttributes, sAktennummer As String) As WebAkteResult(Of WebAkteAttributes, Boolean) Implements IWebAkteFunctions.DeleteWebAkte
            Dim webakteAttr = New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(webakteAttributes, webakteAttr)
            Dim res = CreateWebAkteFunctionsClient().DeleteWebAkte(webakteAttr, sAktennummer)
            If res IsNot Nothing Then
                Return TypeHelper.CreateWebAkteResults3(Of WebAkteAttributes, [Boolean], WebAkteAttributes)(res.Attributes, res.[Data])
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' This member and the empty Async* and EndSession members below exist only to satisfy the
        ''' shared contract and are hidden from the editor. Calling them on this object does
        ''' nothing; the real calls go through the channel from CreateWebAkteFunctionsClient.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ActivateOwnerWindow() Implements IWebAkteFunctions.ActivateOwnerWindow
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub AsyncShowSendTo(webakteAttributes As WebAkteAttributes, FunctionParameters As ShowSendToParameters) Implements IWebAkteFunctions.AsyncShowSendTo

        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub AsyncSendDocumentsOhneEAkte(webakteAttributes As WebAkteOhneEAkteAttributes, files As Files) Implements IWebAkteFunctions.AsyncSendDocumentsOhneEAkte

        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub AsyncShowWebAkteSchadenmanager(webakteAttributes As WebAkteAttributes, sAktenNr As String, eShowAs As Integer) Implements IWebAkteFunctions.AsyncShowWebAkteSchadenmanager

        End Sub

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub EndSession() Implements IWebAkteFunctions.EndSession

        End Sub

        ''' <summary>
        ''' Runs when the service reports completion. A Nothing result is replaced with an empty one
        ''' so the waiting loop still sees completion and falls back to the caller's attributes.
        ''' </summary>
        Public Sub SetResult_AsyncSendDocumentsOhneEAkte(result As WebAkteResult(Of WebAkteOhneEAkteAttributes, Files)) Implements IWebAkteFunctionResultCallback.SetResult_AsyncSendDocumentsOhneEAkte
            If result IsNot Nothing Then
                _ResultOf_AsyncSendDocumentsOhneEAkte = result
            Else
                _ResultOf_AsyncSendDocumentsOhneEAkte = New WebAkteResult(Of WebAkteOhneEAkteAttributes, Files)
            End If
        End Sub

        ''' <summary>
        ''' Same rule as SetResult_AsyncSendDocumentsOhneEAkte: a Nothing result still ends the
        ''' ShowSendTo wait, because it is replaced with an empty result.
        ''' </summary>
        Public Sub SetResult_AsyncShowSendTo(result As WebAkteResult(Of WebAkteAttributes, ShowSendToParameters)) Implements IWebAkteFunctionResultCallback.SetResult_AsyncShowSendTo
            If result IsNot Nothing Then
                _ResultOf_AsyncShowSendTo = result
            Else
                _ResultOf_AsyncShowSendTo = New WebAkteResult(Of WebAkteAttributes, ShowSendToParameters)
            End If
        End Sub

        ''' <summary>
        ''' Same rule again for ShowWebAkteSchadenmanager: a Nothing result is replaced with an
        ''' empty one so the wait ends.
        ''' </summary>
        Public Sub SetResult_AsyncShowWebAkteSchadenmanager(result As WebAkteResult(Of WebAkteAttributes, String)) Implements IWebAkteFunctionResultCallback.SetResult_AsyncShowWebAkteSchadenmanager
            If result IsNot Nothing Then
                _ResultOf_AsyncShowWebAkteSchadenmanager = result
            Else
                _ResultOf_AsyncShowWebAkteSchadenmanager = New WebAkteResult(Of WebAkteAttributes, String)
            End If
        End Sub

        ''' <summary>
        ''' Only the fault message is kept, wrapped in an RADMSException. The waiting method then
        ''' throws it from its own thread.
        ''' </summary>
        Public Sub OperationFaulted(fault As Fault) Implements IWebAkteFunctionResultCallback.OperationFaulted
            _Exception = New galvolin.common.contracts.Exceptions.RADMSException(fault.Message)
        End Sub

        ''' <summary>
        ''' While an instance exists, a local CBT hook is installed. Each window activation reported
        ''' by the hook is forwarded to the service as ActivateOwnerWindow.
        ''' </summary>
        Private Class WithActivationHook
            Implements IDisposable

            Private func As IWebAkteFunctions
            Private _hook As LocalCbtHook

            Public Sub New(webAkteFunctionsClient As IWebAkteFunctions)
                Me.func = webAkteFunctionsClient
                _hook = New LocalCbtHook()
                _hook.Install()

                ' The handler is attached after Install, and Dispose detaches it before Uninstall,
                ' the reverse order.
                AddHandler _hook.WindowActivated, AddressOf WindowActivatedHandler
            End Sub

            ''' <summary>
            ''' The service call is queued to the thread pool so the hook callback returns at once
            ''' instead of waiting on the named pipe.
            ''' </summary>
            Private Sub WindowActivatedHandler(sender As Object, e As CbtEventArgs)
                If func IsNot Nothing Then
                    ThreadPool.QueueUserWorkItem(
                        Sub(o)
                            ' func is checked again inside the work item because the item may run
                            ' after Dispose has set it to Nothing. In that case the call is
                            ' skipped.
                            If func IsNot Nothing Then
                                Try
                                    ' Any exception from the call, such as a closed channel, is
                                    ' swallowed, so a failed activation request never reaches the
                                    ' thread pool.
                                    func.ActivateOwnerWindow()
                                Catch
                                End Try
                            End If
                        End Sub)
                End If
            End Sub

            ''' <summary>
            ''' func is cleared first so work items queued but not yet run skip the call. Then the
            ''' handler is removed and the hook uninstalled.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                func = Nothing
                RemoveHandler _hook.WindowActivated, AddressOf WindowActivatedHandler
                _hook.Uninstall()
            End Sub
        End Class

    End Class

End Namespace
