' Maps file types to preview renderer factories found by scanning assemblies, and hands out a
' renderer for a given file. The first GetInstance call fills a shared dictionary under a lock. It
' loads every matching assembly from the application folder and the program folder, creates each
' type implementing IPreviewRendererFactory and registers it for the file types it reports. Later
' calls only detect the file's type and ask the registered factory for a renderer. Dispose
' disposes the factories, and GetInstance returns Nothing from then on.
Imports System.Reflection

Public Class PreviewRendererFactory

#Region "Membervariables"
    Private Const __FILECONVERTER_ASSEMBLY_PATTERN__ As String = "talrevik.central.generic.output.fileconversion.*.dll"

    ''' <summary>
    ''' Filled once on first use; Nothing before that and after Dispose.
    ''' </summary>
    Private Shared _factory As Dictionary(Of ramain.FileType, IPreviewRendererFactory)
    Private Shared _factoryLock As New Object
    Private Shared _disposed As Boolean = False
#End Region

#Region "Methods"
    Public Shared Function GetInstance(filename As String) As IPreviewRenderer
        Try
            If Not _disposed Then
                SyncLock _factoryLock
                    If _factory Is Nothing Then
                        _factory = New Dictionary(Of ramain.FileType, IPreviewRendererFactory)(10)
                        ' Distinct with case-insensitive comparison stops the same folder from
                        ' being scanned twice when both paths name it.
                        Dim lstPaths As IEnumerable(Of String) = {
                        ramain.RARuntime.Instance.RAAddBackSlash(
                            AppDomain.CurrentDomain.BaseDirectory),
                            ramain.RARuntime.Instance.RAAddBackSlash(
                                ramain.RARuntime.Instance.RAPlatz.sNETProgramDir)
                            }.Distinct(StringComparer.OrdinalIgnoreCase)
                        For Each path As String In lstPaths
                            For Each sAssemblyFilename As String In IO.Directory.GetFiles(path, __FILECONVERTER_ASSEMBLY_PATTERN__)
                                ' A failing assembly is reported and skipped so the remaining ones
                                ' still load.
                                Try
                                    Dim assemblyInstance As Assembly = Assembly.LoadFrom(sAssemblyFilename)
                                    For Each typToInstantiate As Type In assemblyInstance.GetTypes()
                                        ' Matches the interface by its name only.
                                        If Not typToInstantiate.GetInterface("IPreviewRendererFactory") Is Nothing Then
                                            Dim oInstance As IPreviewRendererFactory = DirectCast(assemblyInstance.CreateInstance(typToInstantiate.ToString()), IPreviewRendererFactory)
                                            For Each fT As ramain.FileType In oInstance.SupportedTypes()
                                                ' The first factory found for a file type wins;
                                                ' later ones for that type are ignored.
                                                If Not _factory.ContainsKey(fT) Then
                                                    _factory.Add(fT, oInstance)
                                                End If
                                            Next fT
                                        End If
                                    Next typToInstantiate
                                Catch ex As Exception
                                    Helper.ErrorMessage(ex, True)
                                End Try
                            Next sAssemblyFilename
                        Next path
                    End If
                End SyncLock
            End If
            ' Checked again in case Dispose ran after the loading block.
            If Not _disposed Then
                Using m As New MyFile(filename)
                    Dim rt As ramain.FileType = ramain.RAFileHelper.GetFileType(m.File, "")
                    Dim rf As IPreviewRendererFactory = Nothing
                    Dim r As Boolean = False
                    SyncLock _factoryLock
                        r = _factory.TryGetValue(rt, rf)
                    End SyncLock
                    If r Then
                        Dim pr As IPreviewRenderer = rf.GetInstance()
                        pr.Filename = filename
                        Return pr
                    End If
                    ' Reached when no factory handles the detected type.
                    Return Nothing
                End Using
            End If
            Return Nothing
        Catch ex As Exception
            ' Errors are reported and then rethrown to the caller.
            Helper.ErrorMessage(ex, True)
            Throw
        End Try
    End Function

    Public Shared Sub Dispose()
        SyncLock _factoryLock
            If Not _factory Is Nothing Then
                For Each kvp As KeyValuePair(Of ramain.FileType, IPreviewRendererFactory) In _factory
                    ' Only factories implementing IDisposable are disposed.
                    Dim disp As IDisposable = TryCast(kvp.Value, IDisposable)
                    If Not disp Is Nothing Then
                        disp.Dispose()
                    End If
                Next kvp
                _factory.Clear()
                _factory = Nothing
            End If
            ' Set even when nothing was ever loaded, so later lookups stop before touching the
            ' dictionary.
            _disposed = True
        End SyncLock
    End Sub

#End Region

End Class
