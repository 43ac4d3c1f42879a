' Wraps calls to a helper service for web files. Each instance method copies the wrapper's own
' properties into a new attributes object and takes a service client from WebAkteFunktionsFactory.
' It calls one service operation and, if a usable result comes back, copies the returned
' attributes onto the wrapper. The client is always handed back through PushBack in a Finally
' block. Whether the service is present and activated is fetched once by the shared constructor
' and shared by all instances. The clsFile, clsFiles and clsShowSendToParameters types derive from
' the service data contracts, so callers pass them straight through as in/out arguments.
Imports System.Windows.Forms
Imports galvolin.bu.dms.Data
Imports Selvolio.Central.EWF.Protocol
Imports talrevik.business.starttextverarbeitung
Imports Selvolio.EAkte.WebAkte.Helper
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces.DataContracts

Namespace Data.COMWrapper

    ''' <summary>
    ''' The wrapper is both the source and the target of TypeHelper.CopyTo in every call, so its
    ''' public properties are the state exchanged with the service. Set them before a call and read
    ''' them again afterwards.
    ''' </summary>
    Friend Class clsWebAkteCOMWrapper
        Implements IDisposable

        ''' <summary>
        ''' Filled only by the shared constructor, before the class is first used, and never written
        ''' again. A Nothing result from the service leaves it False.
        ''' </summary>
        Private Shared _bWebAkte_Vorhanden As Boolean
        Private Shared _bWebAkte_Aktiviert As Boolean
        ''' <summary>
        ''' These instance settings are copied into WebAkteAttributes at the start of each call.
        ''' They may be overwritten from the returned attributes after a successful call.
        ''' </summary>
        Private _bCreateArchivCopy As Boolean
        Private _bForceMail As Boolean
        Private _sEmpfaenger As String
        Private _lEingangAusgangPic As Integer

        Public Property bCreateArchivCopy() As Boolean
            Get
                Return _bCreateArchivCopy
            End Get
            Set(ByVal Value As Boolean)
                _bCreateArchivCopy = Value
            End Set
        End Property
        Public Sub New()
            ' Tracing is written only when the debug flag is on. Construction has no other effect.
            If Tools.clsDebug.RADebugFlag() Then
                Tools.EA_DeBug("clsWebAkteCOMWrapper", "Constructor")
            End If
        End Sub
        Shared Sub New()
            ' No instance exists yet in a shared constructor, so default attributes are sent
            ' rather than copied ones. If either service call throws, the type initializer fails
            ' and every later use of this class in the process fails with it.
            Dim Attributes As New WebAkteAttributes
            Dim Service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                ' A missing result is treated as "not present" rather than as an error.
                Dim Result = Service.bWebAkte_Vorhanden(Attributes)
                If Result IsNot Nothing Then
                    _bWebAkte_Vorhanden = Result.Data
                Else
                    _bWebAkte_Vorhanden = False
                End If
                ' The same Result variable is reused for the activation query. The two flags are
                ' fetched independently, so "activated" can be True while "present" is False.
                Result = Service.bWebAkte_Aktiviert(Attributes)
                If Result IsNot Nothing Then
                    _bWebAkte_Aktiviert = Result.Data
                Else
                    _bWebAkte_Aktiviert = False
                End If
            Finally
                ' Every CreateInstance in this class is paired with PushBack in a Finally block,
                ' so the client returns to the factory even when the service call throws.
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(Service)
            End Try
        End Sub
        Public Property bForceMail() As Boolean
            Get
                Return _bForceMail
            End Get
            Set(ByVal Value As Boolean)
                _bForceMail = Value
            End Set
        End Property
        Public Property sEmpfaenger() As String
            Get
                Return _sEmpfaenger
            End Get
            Set(ByVal Value As String)
                _sEmpfaenger = Value
            End Set
        End Property
        Public Property lEingangAusgangPic() As Integer
            Get
                Return _lEingangAusgangPic
            End Get
            Set(ByVal Value As Integer)
                _lEingangAusgangPic = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns True only when both the result and its Data are non-null. In that case the
        ''' returned parameters are copied into the caller's FunctionParameters in place, so outputs
        ''' are read from the same object that was passed in. On False, FunctionParameters and the
        ''' wrapper's properties are left as they were.
        ''' </summary>
        Public Function ShowSendToEx(ByVal OwnerForm As Object, ByVal FunctionParameters As clsShowSendToParameters) As Boolean
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.ShowSendTo(Attr, FunctionParameters)
                If result IsNot Nothing AndAlso result.Data IsNot Nothing Then
                    TypeHelper.CopyTo(Of ShowSendToParameters)(result.Data, FunctionParameters)
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return True
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function
        ''' <summary>
        ''' Files is an in/out argument: returned file data is copied back into the caller's
        ''' collection. If the caller passed Nothing, the returned data is dropped and True is still
        ''' returned. So a True result means only that the service answered with data, not that
        ''' Files was updated.
        ''' </summary>
        Public Function SendDocumentsEx(ByVal Mode As WebAkte.EnumManagerMode, ByVal sAktennummer As String, ByVal sRubRum As String, ByVal sHeader As String, ByVal sWebCaption As String, ByVal sWebText As String, ByVal Files As clsFiles, ByVal sXML As String) As Boolean
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim RückgabeFiles = service.SendDocuments(Attr, Mode, sAktennummer, sRubRum, sHeader, sWebCaption, sWebText, Files, sXML)
                If RückgabeFiles IsNot Nothing AndAlso RückgabeFiles.Data IsNot Nothing Then
                    If Files IsNot Nothing Then
                        TypeHelper.CopyTo(Of DataContracts.Files)(RückgabeFiles.Data, Files)
                    Else
                        ' Clears Data only on the local result object, because there is no caller
                        ' collection to fill.
                        RückgabeFiles.Data = Nothing
                    End If
                    TypeHelper.CopyTo(Of WebAkteAttributes)(RückgabeFiles.Attributes, Me)
                    Return True
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function

        ''' <summary>
        ''' Asks the service to delete one document, and optionally its database entry. Any non-null
        ''' result counts as an answer: the attributes are copied back and its Data, converted with
        ''' CBool, is the return value. No result gives False.
        ''' </summary>
        Public Function bDeleteDocument(ByVal lDokumentNr As Integer, ByVal bDBEintragDel As Boolean) As Boolean
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.bDeleteDocument(Attr, lDokumentNr, bDBEintragDel)
                If result IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return CBool(result.Data)
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function

        ''' <summary>
        ''' The return value only says whether the service answered. The allowed formats arrive
        ''' through the ByRef eAllowedFormats, which stays unchanged when False is returned.
        ''' </summary>
        Public Function GetAllowedDocumentFormats(ByVal sXML As String, ByVal sFilenames() As String, ByRef eAllowedFormats As WebAkteDocument.EnumAllowedFileFormats) As Boolean
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.GetAllowedDocumentFormats(Attr, sXML, sFilenames)
                If result IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    ' Data is cast directly to the enum, so the service's numeric value is taken
                    ' as is.
                    eAllowedFormats = CType(result.Data, WebAkteDocument.EnumAllowedFileFormats)
                    Return True
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function
        ''' <summary>
        ''' Returns the service's string, or Nothing both when there is no result and when Data is
        ''' Nothing. In either Nothing case the wrapper's properties are not updated. OwnerForm is
        ''' not passed on.
        ''' </summary>
        Public Function ShowWebAkteSchadenmanager(ByVal OwnerForm As Object, ByVal sAktenNr As String, ByVal eShowAs As WebAkte.EnumManagerMode) As String
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.ShowWebAkteSchadenmanager(Attr, sAktenNr, eShowAs)
                If result IsNot Nothing AndAlso result.Data IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return result.Data
                Else
                    Return Nothing
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function

        ''' <summary>
        ''' Reads the shared value, so every instance reports the same answer. It reflects the state
        ''' when the class was first used.
        ''' </summary>
        Public ReadOnly Property bWebAkte_Vorhanden() As Boolean
            Get
                Return _bWebAkte_Vorhanden
            End Get
        End Property
        Public ReadOnly Property bWebAkte_Aktiviert() As Boolean
            Get
                Return _bWebAkte_Aktiviert
            End Get
        End Property

        ''' <summary>
        ''' Same request/response pattern as bDeleteDocument, with no extra arguments. The
        ''' permission comes from the service's Data converted with CBool, and a missing result
        ''' means False.
        ''' </summary>
        Public Function bDeleteWebAkteAllowed() As Boolean
            Dim Attributes As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attributes)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.bDeleteWebAkteAllowed(Attributes)
                If result IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return CBool(result.Data)
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function
        ''' <summary>
        ''' Returns False both when the file does not exist and when the service gives no result, so
        ''' a caller cannot tell the two apart.
        ''' </summary>
        Public Function bWebAkteExists(ByVal sAktennummer As String) As Boolean
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.bWebAkteExists(Attr, sAktennummer)
                If result IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return CBool(result.Data)
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function

        ''' <summary>
        ''' Appends the returned files with AddRange instead of replacing the collection, so entries
        ''' already in Files are kept. Files must not be Nothing whenever the service returns data.
        ''' </summary>
        Public Function GetNewDocumentsEx(ByVal Files As clsFiles) As Boolean
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.GetNewDocuments(Attr)
                If result IsNot Nothing AndAlso result.Data IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Files.AddRange(result.Data)
                    Return True
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function

        ''' <summary>
        ''' The file number is sent as three strings: Nummer, Jahrgang2 and UnterAkte, each via
        ''' ToString. Data is a pair whose first and second items become the CWebAkteID. Nothing is
        ''' returned when there is no result or no data.
        ''' </summary>
        Public Function CreateWebAkte(ByVal aktennummer As Aktennummer, ByVal header As String, ByVal msgCaption As String, ByVal additionalMsgText As String, ByVal showPermissions As Boolean) As WebAkte.CWebAkteID
            Dim Attr As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attr)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.CreateWebAkte(Attr, header, aktennummer.Nummer.ToString, aktennummer.Jahrgang2.ToString, aktennummer.UnterAkte.ToString, msgCaption, additionalMsgText, showPermissions)
                If result IsNot Nothing AndAlso result.Data IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return New WebAkte.CWebAkteID(result.Data.Item1, result.Data.Item2)
                Else
                    Return Nothing
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function

        Public Function DeleteWebAkte(ByVal aktennummer As Aktennummer) As Boolean
            Dim Attributes As New WebAkteAttributes
            TypeHelper.CopyTo(Of WebAkteAttributes)(Me, Attributes)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                ' Only the Akte member of the number is sent, not the three parts used by
                ' CreateWebAkte.
                Dim result = service.DeleteWebAkte(Attributes, aktennummer.Akte)
                If result IsNot Nothing Then
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return CBool(result.Data)
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try

        End Function


        ''' <summary>
        ''' There is nothing to release: service clients are returned after each call. Dispose
        ''' exists so callers can use the wrapper in a Using block.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose

        End Sub

    End Class

    ''' <summary>
    ''' File contract type with constructors that build it from either contract shape returned by
    ''' the service.
    ''' </summary>
    Friend Class clsFile
        Inherits DataContracts.File
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose

        End Sub

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Copies the eleven members one by one. A member added to DataContracts.File is not
        ''' carried over unless it is added here.
        ''' </summary>
        Public Sub New(ByVal f As DataContracts.File)
            Me.New()
            With f
                bSeleted = .bSeleted
                Caption = .Caption
                Creation = .Creation
                DescriptionID = .DescriptionID
                dtDate = .dtDate
                ID = .ID
                lIconIndex = .lIconIndex
                Name = .Name
                NodeID = .NodeID
                sAkte = .sAkte
                sSchlagwort = .sSchlagwort
            End With
        End Sub
        ''' <summary>
        ''' Maps the differently named WebAkteFile members onto the File members. For example,
        ''' DMSDocumentRecordID becomes ID and WebAkteNodeID becomes NodeID. sAkte is read through
        ''' .Akte.Akte, so webaktefile.Akte must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal webaktefile As WebAkteFile)
            Me.New()
            With webaktefile
                bSeleted = .Selected
                Caption = .Caption
                Creation = .Creation
                DescriptionID = .DescriptionID
                dtDate = .DocumentDate
                ID = .DMSDocumentRecordID
                lIconIndex = .IconIndex
                Name = .FileName
                NodeID = .WebAkteNodeID
                sAkte = .Akte.Akte
                sSchlagwort = .Schlagwort
            End With
        End Sub
    End Class
    ''' <summary>
    ''' Can be passed wherever the service expects DataContracts.Files, and receives copied results
    ''' in SendDocumentsEx and GetNewDocumentsEx.
    ''' </summary>
    Friend Class clsFiles
        Inherits DataContracts.Files
        Implements IDisposable

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

        End Sub
    End Class
    ''' <summary>
    ''' Passed to ShowSendTo as its base contract. It is filled in place from the service's result.
    ''' </summary>
    Friend Class clsShowSendToParameters
        Inherits DataContracts.ShowSendToParameters
        Implements IDisposable

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

        End Sub
    End Class

    ''' <summary>
    ''' Same call pattern as clsWebAkteCOMWrapper, but its attributes are built as
    ''' WebAkteOhneEAkteAttributes from this wrapper's own properties. Here that means sWebCaption.
    ''' </summary>
    Friend Class clsWebAkteOhneEAkteCOMWrapper
        Implements IDisposable

        Private _sWebCaption As String
        ''' <summary>
        ''' Returns True only when the result and its Data are non-null. The returned files are then
        ''' copied into the caller's files collection, which must therefore not be Nothing.
        ''' </summary>
        Public Function SendDocumentsEx(ByVal files As clsFiles) As Boolean
            Dim Attributes As New WebAkteOhneEAkteAttributes
            TypeHelper.CopyTo(Of WebAkteOhneEAkteAttributes)(Me, Attributes)
            Dim service As ServiceContract.IWebAkteFunctions = galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.CreateInstance()
            Try
                Dim result = service.SendDocumentsOhneEAkte(Attributes, files)
                If result IsNot Nothing AndAlso result.Data IsNot Nothing Then
                    TypeHelper.CopyTo(Of DataContracts.Files)(result.Data, files)
                    TypeHelper.CopyTo(Of WebAkteAttributes)(result.Attributes, Me)
                    Return True
                Else
                    Return False
                End If
            Finally
                galvolin.bu.dms.Data.HelperServiceClient.WebAkteFunktionsFactory.PushBack(service)
            End Try
        End Function

        Public Property sWebCaption() As String
            Get
                Return _sWebCaption
            End Get
            Set(ByVal Value As String)
                _sWebCaption = Value
            End Set
        End Property
        ''' <summary>
        ''' Holds no resources. The service client is returned inside SendDocumentsEx itself.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose

        End Sub

    End Class
End Namespace
