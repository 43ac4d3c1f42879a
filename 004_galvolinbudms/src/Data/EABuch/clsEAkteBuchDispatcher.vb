' Two task dispatchers for the Akte book folders, both working on request files in the book
' request directory and reporting completion through clsTaskDispatcherBase.
' clsEAkteBuchAllDispatcher handles the single "all" request. A reset request deletes the
' generated PDFs in the book directory and then queues a new request for all; any other request
' goes to dispatchCreateRequestForAll. clsEAkteBuchDispatcher handles per-Akte requests: it
' decodes pool path, Akte and DMS folder from a task file name and rebuilds the request and book
' file names from them.
Imports System.IO
Imports galvolin.bu.dms.Data.EABuch
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.EABuch

    Public Class clsEAkteBuchAllDispatcher
        Inherits clsTaskDispatcherBase

        Public Sub New()
            ' Both dispatchers pass the same trace name to the base class.
            MyBase.New("clsEAkteBuchDispatcher")
        End Sub

        Public Overrides ReadOnly Property TheRootDir() As String
            Get
                Return clsEAkteBuch.__TheBuchDir__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskDir() As String
            Get
                Return clsEAkteBuch.__TheBuchRequestDir__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskFileOnDispatchPattern() As String
            Get
                ' Matches "all" request files that carry the on-dispatch suffix;
                ' TheTaskFilePattern matches the same files without it.
                Return "*" & clsEAkteBuch.__TheBuchReqAllExt__ & clsEAkteBuch.__TheRequestOnDispatchSuffix__
            End Get
        End Property


        Public Overrides ReadOnly Property TheTaskFileOnDispatchSuffix() As String
            Get
                Return clsEAkteBuch.__TheRequestOnDispatchSuffix__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskFilePattern() As String
            Get
                Return "*" & clsEAkteBuch.__TheBuchReqAllExt__
            End Get
        End Property

        Public Overrides Function toRequestFilename(sFilename As String) As String
            ' The input name is ignored: every "all" request maps to one fixed key, so only one
            ' such request file name exists.
            Return clsEAkteBuch.makeRequestAllFilename("!RequestForAll!00")
        End Function

        Public Overrides Function toRequestOnDispatchFilename(sFilename As String) As String
            Return clsEAkteBuch.makeRequestAllOnDispatchFilename("!RequestForAll!00")
        End Function

        ''' <summary>
        ''' bComplete is a ByVal parameter used here as the local result, so its incoming value is
        ''' discarded. The base completion always runs in Finally with the outcome reached so far.
        ''' That outcome is False unless a step succeeded before an exception.
        ''' </summary>
        Public Overrides Sub completeTaskToDispatch(sTaskFile As String, bComplete As Boolean)
            TheTrace.funcIn(sTaskFile)
            Try
                bComplete = False
                If clsEAkteBuch.isRequestFileForReset(sTaskFile) = True Then
                    bComplete = dispatchResetAll()
                    If bComplete Then
                        ' A reset counts as complete only if every PDF was visited and
                        ' createRequestForAll returns a positive count.
                        bComplete = clsEAkteBuch.createRequestForAll > 0
                    End If
                Else
                    bComplete = dispatchCreateRequestForAll()
                End If
            Catch ex As Exception
                TheTrace.logErr(ex)
            Finally
                MyBase.completeTaskToDispatch(sTaskFile, bComplete)
            End Try

            TheTrace.funcOut(sTaskFile)
        End Sub

        Private Function dispatchCreateRequestForAll() As Boolean
            TheTrace.funcIn()
            Dim lstAktennr As List(Of Aktennummer) = Nothing
            Dim lRequestCount As Integer = 0
            Dim iMaxTasksCanBeAdded As Integer = 0
            Dim bRet As Boolean = False
            Try
                Do
                    lstAktennr = ExternCalls.GetAktenWithDocuments()
                Loop Until 1 = 0

            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            TheTrace.funcOut()
            Return bRet
        End Function

        Private Function dispatchResetAll() As Boolean
            TheTrace.funcIn()

            Dim lMaxCount As Integer = 0
            Dim lProcessCounter As Integer = 0
            Dim bRet As Boolean = False

            Try

                ' Only PDFs directly in the book directory are deleted; subfolders are not
                ' touched.
                Dim aryPdf As String() = Directory.GetFiles(TheRootDir, "*.pdf", SearchOption.TopDirectoryOnly)
                If Not aryPdf Is Nothing Then
                    lMaxCount = aryPdf.Length
                    For Each sTmp As String In aryPdf
                        lProcessCounter += 1
                        Try
                            ' A failed delete is logged and still counted, so it does not make the
                            ' reset fail.
                            File.Delete(sTmp)
                        Catch ex As Exception
                            TheTrace.logErr(ex)
                        End Try
                        ' Stopping early leaves lProcessCounter below lMaxCount, and the reset
                        ' then returns False. Example: 5 PDFs with a stop after the 3rd gives 3 ≠
                        ' 5, so False; an empty folder gives 0 = 0, so True.
                        If ExternCalls.ShouldStopCurrentOperation(1000) Then Exit For
                    Next

                End If
                bRet = (lProcessCounter = lMaxCount)


            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            TheTrace.funcOut()
            Return bRet
        End Function


    End Class

    Public Class clsEAkteBuchDispatcher
        Inherits clsTaskDispatcherBase

        Public Sub New()
            MyBase.New("clsEAkteBuchDispatcher")
        End Sub

        Public Overrides ReadOnly Property TheRootDir() As String
            Get
                Return clsEAkteBuch.__TheBuchDir__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskDir() As String
            Get
                Return clsEAkteBuch.__TheBuchRequestDir__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskFileOnDispatchPattern() As String
            Get
                ' Per-Akte requests mark dispatch with their own extension instead of appending
                ' the suffix to the plain pattern.
                Return "*" & clsEAkteBuch.__TheBuchReqOnDispatchExt__
            End Get
        End Property


        Public Overrides ReadOnly Property TheTaskFileOnDispatchSuffix() As String
            Get
                Return clsEAkteBuch.__TheRequestOnDispatchSuffix__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskFilePattern() As String
            Get
                Return "*" & clsEAkteBuch.__TheBuchReqExt__
            End Get
        End Property

        ''' <summary>
        ''' Decodes the task file name into pool path, Akte and folder and rebuilds the request name
        ''' from them; the book file name returned in saktenid is not used.
        ''' </summary>
        Public Overrides Function toRequestFilename(sFilename As String) As String
            Dim spoolPath As String = String.Empty
            Dim sAkte As String = String.Empty
            Dim saktenid As String = ""
            Dim dmsFolder As DMSDocumentFolder = Nothing
            extractTaskInfo(sFilename, spoolPath, sAkte, dmsFolder, saktenid)
            Return clsEAkteBuch.makeRequestFilename(spoolPath, sAkte, dmsFolder)
        End Function

        Public Overrides Function toRequestOnDispatchFilename(sFilename As String) As String
            Dim spoolPath As String = String.Empty
            Dim sAkte As String = String.Empty
            Dim saktenid As String = ""
            Dim dmsFolder As DMSDocumentFolder = Nothing
            extractTaskInfo(sFilename, spoolPath, sAkte, dmsFolder, saktenid)
            Return clsEAkteBuch.makeRequestOnDispatchFilename(spoolPath, sAkte, dmsFolder)
        End Function

        ''' <summary>
        ''' Returns True only if an Akte could be decoded and a book file name built from it.
        ''' sPoolPath, sAkte and sBuchFile are reset first (sPoolPath to a single space), so after a
        ''' failure the caller sees those values; dmsFolder is not reset here.
        ''' </summary>
        Public Function extractTaskInfo(sTaskFile As String, ByRef sPoolPath As String, ByRef sAkte As String, ByRef dmsFolder As DMSDocumentFolder, ByRef sBuchFile As String) As Boolean
            Dim bRet As Boolean = False
            TheTrace.funcIn(sTaskFile)
            Try
                sPoolPath = " "
                sAkte = String.Empty
                sBuchFile = String.Empty
                clsEAkteBuch.extractKey(clsEAkteBuch.extractKeyFromRequestFile(sTaskFile), sPoolPath, sAkte, dmsFolder)
                If Not String.IsNullOrEmpty(sAkte) Then
                    sBuchFile = clsEAkteBuch.makeFilename(sPoolPath, sAkte, dmsFolder)
                End If
                bRet = (sBuchFile.Length > 0)
            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            TheTrace.funcOut($"{sAkte}, {sBuchFile}, {sPoolPath}")
            Return bRet
        End Function

    End Class


End Namespace
