' Splits a multi-page file into one file per page and can delete the source once splitting
' succeeds. splitFileLT routes graphics files to an image-splitter path and all other files to
' splitFile, which picks a FileDocument kind from TheTargetFileType or from the file kind. Both
' paths build page names from a prefix, the base name, a four-digit page number and a state digit,
' append each written path to a shared list under a lock, and raise progress events from 0 to 100.
' Shared helpers parse those generated names back into base name, page number, state and
' extension.
Imports System.Text.RegularExpressions
Imports galvolin.common.contracts
Imports galvolin.common.xptrace

Namespace SplitAndMerge
Public Class PageToFileSplitter
    ''' <summary>
    ''' Raised with a single ProgressChangedEventArgs whose Current runs from 0 to 100 over one
    ''' split call.
    ''' </summary>
    Public Event ProgressChanged As ProgressChangedEventHandler
    Private _TheTargetFileType As PreviewType

    ''' <summary>
    ''' Graphics or Text forces that document kind in determineIODocType; any other value, including
    ''' the default Null, falls back to the kind detected from the file.
    ''' </summary>
    Public Property TheTargetFileType() As PreviewType
        Get
            Return _TheTargetFileType
        End Get
        Set(ByVal value As PreviewType)
            _TheTargetFileType = value
        End Set
    End Property
    Private _ThePageNamePrefix As String

    Public Property ThePageNamePrefix() As String
        Get
            Return _ThePageNamePrefix
        End Get
        Set(ByVal value As String)
            _ThePageNamePrefix = value
        End Set
    End Property
    Private _ThePageNumberPrefix As String

    Public Property ThePageNumberPrefix() As String
        Get
            Return _ThePageNumberPrefix
        End Get
        Set(ByVal value As String)
            _ThePageNumberPrefix = value
        End Set
    End Property
    Private _ThePageNumberSuffix As String

    Public Property ThePageNumberSuffix() As String
        Get
            Return _ThePageNumberSuffix
        End Get
        Set(ByVal value As String)
            _ThePageNumberSuffix = value
        End Set
    End Property
    Private _TheDestinationPath As String

    Public Property TheDestinationPath() As String
        Get
            Return _TheDestinationPath
        End Get
        Set(ByVal value As String)
            _TheDestinationPath = value
        End Set
    End Property
    Private _ShouldDeleteAfterSplit As Boolean

    Public Property ShouldDeleteAfterSplit() As Boolean
        Get
            Return _ShouldDeleteAfterSplit
        End Get
        Set(ByVal value As Boolean)
            _ShouldDeleteAfterSplit = value
        End Set
    End Property

    Protected _xpTracer As New xptrace.XPTrace("PageToFileSplitter", XPtraceAssemblyDebug.XPAssemblyMask)

    ''' <summary>
    ''' Nothing in this class clears the list, so paths accumulate across split calls; readers on
    ''' other threads should hold TheSplittedFileListLock while reading.
    ''' </summary>
    Protected _theSplittedFileList As New List(Of String)
    Protected _theSplittedFileListLock As New Object
    ''' <summary>
    ''' Returns the live list object, so callers see later additions.
    ''' </summary>
    Public ReadOnly Property TheSplittedFileList() As List(Of String)
        Get
            Return _theSplittedFileList
        End Get
    End Property

    Public ReadOnly Property TheSplittedFileListLock() As Object
        Get
            Return _theSplittedFileListLock
        End Get
    End Property
    Public Sub New()
        initDefault()
    End Sub
    ''' <summary>
    ''' Returns the page count only if every page was written; it returns 0 if any page failed, if
    ''' the document has no pages or on an exception, and -1 if no document type fits. A failed page
    ''' is logged and skipped, and pages already written stay in the list.
    ''' </summary>
    Public Overridable Function splitFile(ByVal sFilename As String) As Integer
        Dim iTotalPages As Integer = 0
        Dim doc As FileDocument = Nothing
        Dim sTargetFilename As String
        Dim progressArgs As New ProgressChangedEventArgs(0, 100)
        Dim bErrorOccured As Boolean = False
        funcIn(_xpTracer, Me, "splitFile: " & sFilename)
        Try
            doc = determineIODocType(sFilename)
            If doc Is Nothing Then
                logErr(_xpTracer, Me, "splitFile: Seitenzerlegung nicht möglich/Dateiformat unbekannt: " & sFilename)
                Return -1
            End If
            iTotalPages = doc.PageCount
            Dim i As Integer = 0
            Dim sBaseName As String = IO.Path.GetFileNameWithoutExtension(sFilename)
            Me.raiseProgressEvent(Me, progressArgs)
            For iIdx As Integer = 0 To doc.PageCount - 1
                Try
                    ' Document pages are indexed from 0 but named from 1.
                    sTargetFilename = makeTargetPageFilename(sBaseName, doc.DefaultExt, iIdx + 1)
                    With doc(iIdx)
                        logInfo(_xpTracer, Me, "splitFile: " & sTargetFilename)
                        .saveToFile(sTargetFilename)
                    End With
                    SyncLock TheSplittedFileListLock
                        TheSplittedFileList.Add(sTargetFilename)
                    End SyncLock
                Catch ex As Exception
                    logErr(_xpTracer, Me, ex)
                    bErrorOccured = True
                Finally
                    i += 1
                    ' With 3 pages, after the second page this gives 2 * 100 / 3 = 66.67, which
                    ' CInt rounds to 67.
                    progressArgs.Current = CInt(CDbl(i) * 100 / CDbl(doc.PageCount))
                    Me.raiseProgressEvent(Me, progressArgs)
                End Try
            Next

            ' Setting doc to Nothing keeps the Finally block from disposing it a second time. The
            ' document is finished with before DeleteAfterSplit can remove the source.
            doc.Dispose() : doc = Nothing

            If Not bErrorOccured AndAlso iTotalPages > 0 Then
                DeleteAfterSplit(sFilename)
            Else
                iTotalPages = 0
            End If
        Catch ex As Exception
            logErr(_xpTracer, Me, ex)
            iTotalPages = 0
            bErrorOccured = True
        Finally
            If (Not doc Is Nothing) Then
                doc.Dispose()
            End If
            ' This runs even after the early Return -1, so listeners always get a final 100.
            progressArgs.Current = 100
            Me.raiseProgressEvent(Me, progressArgs)
            funcOut(_xpTracer, Me, "splitFile")
        End Try
        Return iTotalPages
    End Function

    ''' <summary>
    ''' Graphics files go through splitFileImage, which does not delete the source itself, so the
    ''' check below is what removes image sources. A -1 or 0 result skips deletion. An exception
    ''' rethrown by splitFileImage is caught here and leaves the result at 0.
    ''' </summary>
    Public Overridable Function splitFileLT(ByVal sFilename As String) As Integer
        funcIn(_xpTracer, Me, "splitFileLT: " & sFilename)
        Dim iTotalPage As Integer = 0
        Try
            If getFileKind(sFilename) = FileKind.Grafik Then
                iTotalPage = splitFileImage(sFilename)
            Else
                iTotalPage = splitFile(sFilename)
            End If

            If iTotalPage > 0 Then
                DeleteAfterSplit(sFilename)
            End If
        Catch ex As Exception
            logErr(_xpTracer, Me, ex)
        Finally
            funcOut(_xpTracer, Me, "splitFileLT")
        End Try
        Return iTotalPage
    End Function

    ''' <summary>
    ''' Compares everything before the first "-($", including any directory part. For example,
    ''' "PageOf_Report-($0001$0$).tif" and "PageOf_Report-($0002$0$).tif" both yield
    ''' "PageOf_Report", giving True. A name without the marker makes Substring throw, which returns
    ''' False.
    ''' </summary>
    Public Shared Function isSplittedFromTheSameFile(ByVal sFile1 As String, ByVal sFile2 As String) As Boolean
        Try
            Dim iStartOfBasenameIndex As Integer = 0
            Dim iStartOfStateIndex As Integer = sFile1.IndexOf("-($")
            Dim sBaseName1 As String = sFile1.Substring(iStartOfBasenameIndex, iStartOfStateIndex - iStartOfBasenameIndex)
            iStartOfStateIndex = sFile2.IndexOf("-($")
            Dim sBaseName2 As String = sFile2.Substring(iStartOfBasenameIndex, iStartOfStateIndex - iStartOfBasenameIndex)
            Return sBaseName1.Equals(sBaseName2)
        Catch ex As Exception
            'Nothing To Do
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Assumes the default prefix rather than ThePageNamePrefix. For "PageOf_Report-($0003$0$).pdf"
    ''' it skips 7 characters and stops at the marker, giving "Report". A name without the marker
    ''' makes Substring throw here, because nothing catches it.
    ''' </summary>
    Public Shared Function extractBaseFilename(ByVal sFile As String) As String
        Dim sBaseName As String = IO.Path.GetFileNameWithoutExtension(sFile)
        Dim iLen As Integer = C_DEFAULT_PREFIX.Length
        Dim iPos As Integer = sBaseName.IndexOf("-($")
        Return sBaseName.Substring(iLen, iPos - iLen)
    End Function

    Friend Shared Function extractFileInfo(ByVal sSplittedFile As String) As TFileInfo
        Dim rc As New TFileInfo
        Try
            Dim sFilename As String = IO.Path.GetFileName(sSplittedFile)
            ' For "PageOf_Report-($0003$0$).tif" this captures Basename "Report", PageNr "0003",
            ' State "0" and Ext ".tif", with the dot kept. On no match the returned TFileInfo
            ' keeps its defaults.
            Dim re As New Regex("PageOf_(?'Basename'.{1,})-\(\$(?'PageNr'[0-9]{1,})\$(?'State'[0-9]{1})\$\)(?'Ext'.{1,})")
            Dim match As Match = re.Match(sFilename)
            If match.Success Then
                rc.sBaseFilename = GetValue(match, "Basename", "")
                rc.iPageNr = GetValue(match, "PageNr", 0)
                rc.iState = GetValue(match, "State", 0)
                rc.sExt = GetValue(match, "Ext", "")
            End If
        Catch ex As Exception
            'Nothing to do
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' Holds the parts of a page file name that extractFileInfo parsed.
    ''' </summary>
    Friend Class TFileInfo
        Public Property sBaseFilename() As String = Nothing
        Public Property iPageNr() As Integer = Nothing
        Public Property iState() As Integer = Nothing
        Public Property sExt() As String = Nothing
    End Class
    ''' <summary>
    ''' Its length is what extractBaseFilename strips from the front of a name.
    ''' </summary>
    Private Const C_DEFAULT_PREFIX As String = "PageOf_"
    ''' <summary>
    ''' Called by the constructor. The shared parsers search for the literal "-($" and the "PageOf_"
    ''' layout, so changing these prefixes produces names they cannot parse.
    ''' </summary>
    Protected Sub initDefault()
        ThePageNamePrefix = C_DEFAULT_PREFIX
        ThePageNumberPrefix = "-($"
        ThePageNumberSuffix = "$)"
        TheDestinationPath = "."
        ShouldDeleteAfterSplit = False
        TheTargetFileType = PreviewType.Null
    End Sub

    Protected Sub raiseProgressEvent(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        RaiseEvent ProgressChanged(sender, e)
    End Sub

    ''' <summary>
    ''' A file kind other than Grafik, Text or Else yields Nothing, which makes splitFile return -1.
    ''' Kind Else is treated as graphics.
    ''' </summary>
    Protected Overridable Function determineIODocType(ByVal sFilename As String) As FileDocument
        Dim rc As FileDocument = Nothing
        Select Case TheTargetFileType
            Case PreviewType.Graphics
                rc = FileDocument.create(PreviewType.Graphics)
            Case PreviewType.Text
                rc = FileDocument.create(PreviewType.Text)
            Case Else
                Select Case getFileKind(sFilename)
                    Case FileKind.Grafik
                        rc = FileDocument.create(PreviewType.Graphics)
                    Case FileKind.Text
                        rc = FileDocument.create(PreviewType.Text)
                    Case FileKind.Else
                        rc = FileDocument.create(PreviewType.Graphics)
                    Case Else
                        rc = Nothing
                End Select
        End Select
        If Not rc Is Nothing Then
            rc.Filename = sFilename
        End If
        Return rc
    End Function

    Protected Overridable Function makeTargetPageFilename(ByVal sBaseName As String, ByVal sExt As String, ByVal iPageNr As Integer) As String
        ' The base name "Report" with page 7 gives "PageOf_Report-($0007$0$)". The "$0" after the
        ' number is the state digit that extractFileInfo reads as State. Pages above 9999 get more
        ' digits, which the regex still accepts. The name, folder and extension go to
        ' MakeUniqueFilename, whose result is the page path.
        Dim sTmp As String = String.Format("{0}{1}{2}{3:0000}$0{4}", ThePageNamePrefix, sBaseName, ThePageNumberPrefix, iPageNr, ThePageNumberSuffix)
        Return General.FileSystem.MakeUniqueFilename(TheDestinationPath, sTmp, sExt)
    End Function

    ''' <summary>
    ''' Deletes the source only when ShouldDeleteAfterSplit is set.
    ''' </summary>
    Protected Overridable Sub DeleteAfterSplit(ByVal sFilename As String)
        If ShouldDeleteAfterSplit Then
            General.FileSystem.KillFile(sFilename, False)
        End If
    End Sub

    ''' <summary>
    ''' Always writes .tif pages, whatever the source extension. The return value is TotalPages even
    ''' if some pages failed, because per-page errors are only logged. Outer errors are logged and
    ''' rethrown after the Finally block raises the final 100.
    ''' </summary>
    Protected Overridable Function splitFileImage(ByVal sFilename As String) As Integer
        Dim iTotalPage As Integer = 0
        Dim progressArgs As New ProgressChangedEventArgs(0, 100)
        funcIn(_xpTracer, Me, "splitFileImage: " & sFilename)
        Try
            Dim i As Integer = 0
            Dim sBaseName As String = IO.Path.GetFileNameWithoutExtension(sFilename)
            Me.raiseProgressEvent(Me, progressArgs)
            Dim sTargetFilename As String
            Using imageSplitter As IImageSplitter = GeneralImageLib.createImageSplitterInstance("")
                imageSplitter.load(sFilename)
                iTotalPage = imageSplitter.TotalPages
                ' The image splitter's pages are 1-based. When TotalPages is 0 the loop never
                ' runs, so the progress division is not reached.
                For iIdx As Integer = 1 To iTotalPage
                    Try
                        sTargetFilename = makeTargetPageFilename(sBaseName, ".tif", iIdx)
                        imageSplitter.SavePageAsTiff(sTargetFilename, iIdx)
                        logInfo(_xpTracer, Me, "splitFileImage: " & sTargetFilename)
                        SyncLock TheSplittedFileListLock
                            TheSplittedFileList.Add(sTargetFilename)
                        End SyncLock
                    Catch ex As Exception
                        logErr(_xpTracer, Me, ex)
                    Finally
                        i += 1
                        progressArgs.Current = CInt(CDbl(i) * 100 / CDbl(iTotalPage))
                        Me.raiseProgressEvent(Me, progressArgs)
                    End Try
                Next
            End Using
        Catch ex As Exception
            logErr(_xpTracer, Me, ex)
            Throw
        Finally
            progressArgs.Current = 100
            Me.raiseProgressEvent(Me, progressArgs)
            funcOut(_xpTracer, Me, "splitFileImage")
        End Try
        Return iTotalPage
    End Function
End Class
End Namespace
