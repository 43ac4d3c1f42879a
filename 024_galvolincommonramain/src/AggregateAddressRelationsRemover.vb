' Sends one address-relations removal request to every remover plugin found through MEF and adds
' up what they report. The constructor reads plugins.xml from the program directory and loads each
' listed assembly. It keeps only the assemblies whose IAddressRelationsRemover exports can be
' queried without error, and builds one shared CompositionContainer over them.
' RemoveAddressRelations then calls each lazy export in turn, logging and skipping any that
' throws. Dispose tears down the removers and the container. The classes below it are the
' COM-facing parameter and result types.
Imports System.ComponentModel.Composition.Hosting
Imports System.ComponentModel.Composition.Primitives
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.Linq
Imports talrevik.central.logging

<ComClass(AggregateAddressRelationsRemover.ClassId, AggregateAddressRelationsRemover.InterfaceId, AggregateAddressRelationsRemover.EventsId)>
<ProgId("galvolin.common.ramain.AggregateAddressRelationsRemover")>
Public Class AggregateAddressRelationsRemover
    Implements IAddressRelationsRemover
    Implements IDisposable

    ''' <summary>
    ''' ComClass uses these three GUIDs as the COM class, interface and event identities. Changing
    ''' them breaks registrations that existing COM clients rely on.
    ''' </summary>
    Public Const ClassId As String = "7AFA76FC-739C-4B64-9613-553016EF066A"
    Public Const InterfaceId As String = "396E6F2E-7EAB-4170-BC24-728A6F18DF16"
    Public Const EventsId As String = "E69927D8-08EB-46EA-B6C6-5730A8887658"

    ''' <summary>
    ''' Stays Nothing if querying the shared container failed in Init, and RemoveAddressRelations
    ''' checks for that case.
    ''' </summary>
    Private _removers As IEnumerable(Of Lazy(Of IAddressRelationsRemover))
    Private _compositionContainer As CompositionContainer

    Public Sub New()
        Init()
    End Sub

    <DispId(1)>
    Public Function RemoveAddressRelations(param As RemoveAddressRelationsParams) As RemoveAddressRelationsResult _
        Implements IAddressRelationsRemover.RemoveAddressRelations

        ' ChangedDatasetsCount stays Nothing unless some remover reports a positive count. For
        ' example, reports of 3, Nothing, 0 and 2 give 5, while all zeros give Nothing rather than
        ' 0.
        Dim res As New RemoveAddressRelationsResult
        If _removers Is Nothing Then
            Return res
        End If

        For Each remover In _removers
            Try
                Dim tmpRes = remover.Value.RemoveAddressRelations(param)

                ' If tmpRes or its count is Nothing, the lifted comparison yields Nothing, and If
                ' treats that as False.
                If tmpRes?.ChangedDatasetsCount > 0 Then
                    If Not res.ChangedDatasetsCount.HasValue Then
                        res.ChangedDatasetsCount = 0
                    End If
                    res.ChangedDatasetsCount += tmpRes.ChangedDatasetsCount
                End If
            Catch ex As Exception
                ' Catching per remover lets one failing plugin be logged without stopping the
                ' remaining ones.
                LogEx(ex, , NameOf(RemoveAddressRelations))
            End Try
        Next

        _compositionContainer.ReleaseExports(Of IAddressRelationsRemover)(_removers)

        Return res
    End Function

    <DispId(2)>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            ' The removers are disposed before the container that created them. Any exception is
            ' logged, not rethrown.
            TryDisposeRemovers()
            _compositionContainer?.Dispose()
        Catch ex As Exception
            LogEx(ex, , NameOf(Dispose))
        End Try
    End Sub

    Private Sub TryDisposeRemovers()
        If _removers Is Nothing Then
            Return
        End If

        For Each remover In _removers
            ' Only entries that can be cast to IDisposable are disposed. Each Dispose has its own
            ' Try, so a failure does not skip later entries.
            Dim disp = TryCast(remover, IDisposable)

            If disp Is Nothing Then
                Continue For
            End If

            Try
                disp.Dispose()
            Catch ex As Exception
                LogEx(ex, , NameOf(TryDisposeRemovers))
            End Try
        Next
    End Sub

    Private Sub Init()
        Dim catalog As New AggregateCatalog

        For Each filePath In ReadPluginFilePaths()
            Try
                ' Each assembly is first tried in a throwaway container. A load error or a failure
                ' while querying its exports is then logged with the file path, and that assembly
                ' is left out of the shared catalog.
                Dim asmCatalog = New AssemblyCatalog(Assembly.LoadFrom(filePath))
                Dim container = New CompositionContainer(New AggregateCatalog(asmCatalog), New ExportProvider() {})

                'try to initialize imports 
                'to force init exports and see if ok
                Dim exports = container.GetExports(Of IAddressRelationsRemover)()
                container.ReleaseExports(Of IAddressRelationsRemover)(exports)
                exports = Nothing

                catalog.Catalogs.Add(asmCatalog)
            Catch ex As Exception
                LogEx(ex, filePath, NameOf(Init))
            End Try
        Next

        ' With no usable plugins the catalog is empty, and GetExports yields an empty sequence, so
        ' RemoveAddressRelations returns a result with a Nothing count.
        _compositionContainer = New CompositionContainer(catalog, New ExportProvider() {})

        Try
            _removers = _compositionContainer.GetExports(Of IAddressRelationsRemover)()
        Catch ex As Exception
            LogEx(ex, , NameOf(Init) & ":" & NameOf(_compositionContainer.GetExports))
        End Try
    End Sub

    ''' <summary>
    ''' Read all plugin file-paths from config and check if respective files exist on disk
    ''' </summary>
    Private Function ReadPluginFilePaths() As IEnumerable(Of String)
        Dim sPluginsFile As String = "plugins.xml"
        ' plugins.xml is expected in the program directory. If it is missing, the failure is
        ' logged and no plugin paths are returned.
        Dim pathPluginsDef = Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, sPluginsFile)

        If Not File.Exists(pathPluginsDef) Then
            Log($"error: plugins file not found: {pathPluginsDef}", NameOf(ReadPluginFilePaths))
            Return Enumerable.Empty(Of String)()
        End If

        ' XDocument.Load and First run at once, inside Init's For Each expression but outside its
        ' Try. A bad file or a missing RemoveAddressRelationsPlugins element therefore makes the
        ' constructor throw. The Select and Where steps are deferred, and they drop Plugin entries
        ' whose lookup throws or returns Nothing.
        Return XDocument.Load(pathPluginsDef).
            Root.
            Descendants("RemoveAddressRelationsPlugins").
            First.
            Elements("Plugin").
            Select(
            Function(x)
                Try
                    Return GetFileNameFromPluginXElement(x)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Function).
            Where(
            Function(x)
                Return x IsNot Nothing
            End Function)
    End Function

    Private Function GetFileNameFromPluginXElement(xe As XElement) As String
        Dim ret As String = Nothing
        Dim pluginDir = RARuntime.Instance.RAPlatz.sNETProgramDir

        ' Filename is combined with the program directory. An entry without a non-blank Filename,
        ' or one where RAFileExist returns 0, yields Nothing.
        Dim fname As XElement = xe.Element("Filename")
        If Not String.IsNullOrWhiteSpace(fname?.Value) Then
            ret = Path.Combine(pluginDir, fname.Value)
            If RARuntime.Instance.RAFileExist(ret) = 0 Then
                ret = Nothing
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Callers pass the member name explicitly. The log tag then reads like
    ''' AggregateAddressRelationsRemover.Init, and ex.ToString adds the full exception text after
    ''' msg.
    ''' </summary>
    Private Sub LogEx(ex As Exception, Optional msg As String = "", <CallerMemberName> Optional callerMemberName As String = "")
        RAclsPublic.Instance.TryMonitorInLogFile(NameOf(AggregateAddressRelationsRemover) & "." & callerMemberName, msg, ex.ToString)
    End Sub

    Private Sub Log(msg As String, <CallerMemberName> Optional callerMemberName As String = "")
        RAclsPublic.Instance.TryMonitorInLogFile(NameOf(AggregateAddressRelationsRemover) & "." & callerMemberName, msg)
    End Sub
End Class

<ComClass(RemoveAddressRelationsParams.ClassId, RemoveAddressRelationsParams.InterfaceId, RemoveAddressRelationsParams.EventsId)>
<ProgId("galvolin.common.ramain.RemoveAddressRelationsParams")>
Public Class RemoveAddressRelationsParams

    Public Const ClassId As String = "F23841D6-9894-4DCA-9B4B-378B400E5A27"
    Public Const InterfaceId As String = "54622B60-F79A-4A73-B914-A904B0F93832"
    Public Const EventsId As String = "3473D94A-486D-4112-9A9F-9FA4D4A6B0F7"

    <DispId(1)>
    Public AddressInfos() As AddressInfo

    <DispId(2)>
    Public Sub SetAddressInfos(ByRef adrInfos() As AddressInfo)
        ' Stores the caller's array reference. A later AddAddressInfo replaces it with a new array
        ' through ReDim Preserve, so the caller's array is not grown.
        AddressInfos = adrInfos
    End Sub

    <DispId(3)>
    Public Sub AddAddressInfo(adrInfo As AddressInfo)
        ' A Nothing array becomes length 1; otherwise the array grows by one. For example, length
        ' 2 is re-dimensioned to upper bound 2, giving length 3, and adrInfo goes to index 2.
        If AddressInfos Is Nothing Then
            ReDim Preserve AddressInfos(0)
        Else
            ReDim Preserve AddressInfos(AddressInfos.Length)
        End If

        AddressInfos(AddressInfos.Length - 1) = adrInfo
    End Sub

End Class

<ComVisible(True)>
<ProgId("galvolin.common.ramain.AddressInfo")>
<Guid("8B2281A7-E44C-40AF-9E29-463C08ED8E2A")>
Public Class AddressInfo
    <DispId(1)>
    Public AddressNr As String = String.Empty
    <DispId(2)>
    Public RelatedCaseFileNrs() As String = Array.Empty(Of String)()
End Class

<ComVisible(True)>
<ProgId("galvolin.common.ramain.RemoveAddressRelationsResult")>
<Guid("60D7C405-8880-4EF4-8B1D-6DDC9FBD59B9")>
Public Class RemoveAddressRelationsResult
    <DispId(1)>
    Public ChangedDatasetsCount As Integer?

    ''' <summary>
    ''' A public parameterless constructor lets COM clients create the result directly.
    ''' </summary>
    Sub New()
    End Sub

    Sub New(changedDatasetsCount As Integer)
        Me.ChangedDatasetsCount = changedDatasetsCount
    End Sub
End Class
