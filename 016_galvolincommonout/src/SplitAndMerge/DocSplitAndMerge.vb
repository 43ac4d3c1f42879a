' Splits and merges a list of input documents into output files in a destination directory and
' reports progress through an event. The class is itself the list of input paths. startOperation
' first calls validateParametersAndOptions, which builds the page separators and the shared
' GenericFileSplitter. It then passes each path to splitAndMergeFile and always ends with
' finalizeResult. splitAndMergeFile wraps the path in a FileDocument from createDocumentObject,
' configures the splitter with the current options and collects the names of the files it produced
' into theResultList. init fills the options from per-user profile settings at construction.
Imports System.IO

Imports galvolin.common.contracts
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.fileConversion

Namespace SplitAndMerge

    ''' <summary>
    ''' The inherited list holds the full paths of the input files; callers add them before calling
    ''' startOperation, which processes them in list order.
    ''' </summary>
    Class DocSplitAndMerge
        Inherits List(Of String)
        Implements IDisposable


        ''' <summary>
        ''' Raised once before the first file and once after each file, always with the same
        ''' argument object whose Current is updated in place.
        ''' </summary>
        Public Event ProgressChanged As ProgressChangedEventHandler

        Private _UseSplitSeparator As Boolean
        Private _UseWhitepageFilter As Boolean

        Private _sDestinationPath As String
        Private _sOutFilenamePrefix As String

        ''' <summary>
        ''' Both separators are rebuilt by validateParametersAndOptions at the start of every run
        ''' and handed to the splitter for each file.
        ''' </summary>
        Private _theSplitSeparator As IPageSeparator = Nothing
        Private _theRemoveSeparator As IPageSeparator = Nothing

        ''' <summary>
        ''' Created by validateParametersAndOptions when absent and reused for every file of a run;
        ''' startOperation clears it between files, and finalizeResult or Dispose releases it.
        ''' </summary>
        Private _theFileSplitter As GenericFileSplitter = Nothing
        ''' <summary>
        ''' Percentage, default 25, forwarded to the splitter for each file as its
        ''' thumbnailSizeFactor.
        ''' </summary>
        Private DASM_THUMBNAIL_SIZE_PERCENT As Double = 25

        ''' <summary>
        ''' Created once in init and only appended to by splitAndMergeFile, so output names
        ''' accumulate across files and across repeated runs.
        ''' </summary>
        Private _theResultList As List(Of String)

        Public Sub New()
            MyBase.New()
            init()
        End Sub

        ''' <summary>
        ''' Specifies the destination path of the process.
        ''' </summary>
        ''' <remarks>The generated output files will be stored into this directory.</remarks>
        Public Property destinationPath() As String
            Get
                Return _sDestinationPath
            End Get
            Set(ByVal newVal As String)
                _sDestinationPath = newVal
            End Set
        End Property

        ''' <summary>
        ''' Specifies a prefix that will be used for all splitted files.
        ''' </summary>
        Public Property outFilenamePrefix() As String
            Get
                Return _sOutFilenamePrefix
            End Get
            Set(ByVal newVal As String)
                _sOutFilenamePrefix = newVal
            End Set
        End Property

        ''' <summary>
        ''' In case of the process shall split into separate files, this Boolean-flag must be set to true. 
        ''' </summary>
        Public Property UseSplitSeparator() As Boolean
            Get
                Return _UseSplitSeparator
            End Get
            Set(ByVal newValue As Boolean)
                _UseSplitSeparator = newValue
            End Set
        End Property

        ''' <summary>
        ''' If the duplex-scanning option has been enabled before, such empty pages has to be filtered out.
        ''' </summary>
        Public Property UseWhitepageFilter As Boolean
            Get
                Return _UseWhitepageFilter
            End Get
            Set(ByVal newValue As Boolean)
                _UseWhitepageFilter = newValue
            End Set
        End Property

        ''' <summary>
        ''' In case of a document object shall have a thumbnail, this property may be used to define that thumbnail size in comparison to the origin.
        ''' </summary>
        Public Property thumbnailSizeFactor As Double
            Get
                Return DASM_THUMBNAIL_SIZE_PERCENT
            End Get
            Set(value As Double)
                DASM_THUMBNAIL_SIZE_PERCENT = value
            End Set
        End Property

        ''' <summary>
        ''' The complete result will not be bubbled up in case of using this property.
        ''' </summary>
        ''' <remarks>The results will be received through the data within the ProgressChangedEventArgs container.</remarks>
        Public ReadOnly Property theResultList() As List(Of String)
            Get
                Return _theResultList
            End Get
        End Property

        ''' <summary>
        ''' This is the procedure to start the splitting. 
        ''' </summary>
        ''' <returns>The number of processed files.</returns>
        Public Function startOperation() As Integer
            ' Counts files started, so a file whose split throws is still included in the returned
            ' number.
            Dim lCount As Integer
            Try
                ' Throws when the destination directory is missing; the Catch below reports it, no
                ' progress event is raised and 0 is returned.
                Call validateParametersAndOptions()

                ' With three input files the first event carries the bounds 0 and 2 with Current
                ' 0; Current then becomes 1, 2 and 3 after the files.
                Dim theArgs As New ProgressChangedEventArgs(0, Me.Count - 1)
                RaiseEvent ProgressChanged(Me, theArgs)

                Dim theFileConversion As New FileConversion
                lCount = 0
                For Each fullpathOriginal As String In Me
                    lCount += 1

                    ' Clearing drops the documents of the previous file so splitAndMergeFile
                    ' collects only the current file's outputs.
                    _theFileSplitter.Clear()
                    ' splitAndMergeFile rethrows on failure, so this loop ends there and the
                    ' remaining files are skipped.
                    Call splitAndMergeFile(fullpathOriginal)

                    theArgs.Current = lCount
                    RaiseEvent ProgressChanged(Me, theArgs)
                Next

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
            Finally
                Call logStatus("startOperation: Last finalizing the file merger object")
                ' Runs on success and failure alike; releasing the splitter here makes the next
                ' validateParametersAndOptions create a fresh one.
                finalizeResult()
            End Try
            Return lCount
        End Function

        ''' <summary>
        ''' Converts each input into one reused temporary TIFF path before handing it on, stops at
        ''' the first file whose conversion returns an empty result, and deletes the temporary file
        ''' after each file and again in Finally.
        ''' </summary>
        Public Function ___startOperation___() As Integer
            Dim fullpathTempTiff As String = General.FileSystem.GetTempFile(".tif", "DSAM")
            Dim fctTIFF As FileConversion
            Dim lCount As Integer
            Try
                Call validateParametersAndOptions()

                Dim theArgs As New ProgressChangedEventArgs(0, Me.Count - 1)
                RaiseEvent ProgressChanged(Me, theArgs)

                fctTIFF = New FileConversion()

                lCount = 0
                For Each fullpathOriginal As String In Me
                    If String.IsNullOrEmpty(fctTIFF.Convert(fullpathOriginal, fullpathTempTiff, PreviewType.Grafik)) Then
                        Exit For
                    End If

                    lCount += 1
                    Call ____splitAndMergeFile____(fullpathTempTiff)

                    theArgs.Current = lCount
                    RaiseEvent ProgressChanged(Me, theArgs)
                    Try
                        General.FileSystem.KillFile(fullpathTempTiff, False)
                    Catch ex As Exception
                        Call Helper.ErrorMessage(ex, True)
                    End Try
                Next

            Catch ex As Exception
                Call Helper.ErrorMessage(ex, True)
            Finally
                Call logStatus("startOperation: Last finalizing the file merger object")
                General.FileSystem.KillFile(fullpathTempTiff, False)
            End Try
            Return lCount
        End Function

        Protected Sub logError(ByVal sLogText As String)
            ' Writes only when the error trace flag is set, whereas logStatus below writes
            ' whenever debugging is enabled at all.
            If clsDebug.RADebugFlag(contracts.XPtraceSysDebug.XPTERROR) Then
                clsDebug.Monitor("DocSplitAndMerge: " & sLogText)
            End If
        End Sub

        Protected Sub logStatus(ByVal sLogText As String)
            If clsDebug.RADebugFlag() Then
                clsDebug.Monitor("DocSplitAndMerge: " & sLogText)
            End If
        End Sub

        Protected Sub validateParametersAndOptions()
            ' The destination must already exist; this method never creates it.
            If Not Directory.Exists(_sDestinationPath) Then
                Throw New ArgumentException(_sDestinationPath & " does not exist!")
            End If

            ' Splitting into separate files is driven by a black separator page; without the flag
            ' no split separator reaches the splitter.
            If UseSplitSeparator Then
                _theSplitSeparator = New BlackPageSeparator()

            Else
                _theSplitSeparator = Nothing
            End If

            If _theRemoveSeparator IsNot Nothing AndAlso UseWhitepageFilter Then
                _theRemoveSeparator = New WhitePageSeparator
            Else
                _theRemoveSeparator = Nothing
            End If

            ' An existing splitter is kept so its state carries over between files within one run.
            If _theFileSplitter Is Nothing Then
                _theFileSplitter = New GenericFileSplitter
            End If
        End Sub

        Protected Function getSuccessiveOutputFilename(ByVal lCounter As Long, ByVal sExt As String) As String
            ' No separator is inserted, so destinationPath must end with one. For prefix "scan",
            ' counter 7 and ".pdf" the name is destinationPath & "scan" & the current tick count &
            ' "-0007.pdf"; the tick count keeps repeated runs from colliding.
            Return destinationPath & outFilenamePrefix & Now.Ticks.ToString & "-" & Format(lCounter, "0000") & sExt
        End Function

        Private Function thumbnailCallback() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Based on the origin filetype, respective a matching document object will be offered.
        ''' </summary>
        ''' <remarks>For all singlepage multipage conversions into the ‘FileDocument’ object, this function forms the base.</remarks>
        Public Function createDocumentObject(ByVal sFile As String) As FileDocument
            ' The file type decides the document kind: the listed image formats become Grafik and
            ' any other type becomes Text; FileDocument.create then picks the concrete document
            ' for that kind.
            Dim theFileType As FileType = RAFileHelper.GetFileType(sFile, "")
            Dim documentType As PreviewType = contracts.PreviewType.Grafik

            Select Case theFileType
                Case FileType.Bitmap,
                    FileType.GIF,
                    FileType.JPG,
                    FileType.TIFF,
                    FileType.PNG,
                    FileType.MultiTIFF
                    documentType = contracts.PreviewType.Grafik

                Case Else
                    documentType = contracts.PreviewType.Text
            End Select

            Dim theDocument As FileDocument = FileDocument.create(documentType)
            theDocument.Filename = sFile
            Return theDocument
        End Function

        Protected Sub init()
            ' Defaults used until callers set the properties; "." as destination combined with the
            ' unseparated name building in getSuccessiveOutputFilename.
            _sDestinationPath = "."
            _sOutFilenamePrefix = ""
            _theResultList = New List(Of String)

            Dim sIniPath As String = Path.GetDirectoryName(g_sEloAktIni)
            Dim sRAUser As String = RARuntime.Instance.RABenutzer.lNummer.ToString
            Dim sRAIniFile As String = GetBenutzerIniName(sIniPath, sRAUser)
            ' Each option is read from the section named by the user number first; when it is
            ' absent there, the value from the "Algemein" section is used, and that defaults to
            ' True for BPS and False for DuplexScanAvail.
            Me.UseSplitSeparator = RAGetProfileBooleanIntern(sRAUser, "BPS", RAGetProfileBooleanIntern("Algemein", "BPS", True, sRAIniFile), sRAIniFile)
            Me.UseWhitepageFilter = RAGetProfileBooleanIntern(sRAUser, "DuplexScanAvail", RAGetProfileBooleanIntern("Algemein", "DuplexScanAvail", False, sRAIniFile), sRAIniFile)
        End Sub

        Protected Sub finalizeResult()
            ' A splitter holding no documents is left alive and reused by the next run; one
            ' holding documents is disposed and dropped.
            If _theFileSplitter IsNot Nothing AndAlso _theFileSplitter.Count > 0 Then
                _theFileSplitter.Dispose()
                _theFileSplitter = Nothing
            End If
        End Sub

        Protected Overridable Function splitAndMergeFile(ByVal sFile As String) As Integer
            Dim lCount As Integer

            Try
                Dim theDoc As FileDocument = createDocumentObject(sFile)
                With _theFileSplitter
                    ' The splitter is reconfigured for every file so that property changes made
                    ' between runs take effect.
                    .theSplitSeparatorObj = _theSplitSeparator
                    .theRemoveSeparatorObj = _theRemoveSeparator

                    .fileDocument = theDoc

                    .thumbnailSizeFactor = DASM_THUMBNAIL_SIZE_PERCENT
                    .destinationPath = destinationPath
                    .outFilenamePrefix = outFilenamePrefix

                    ' The result documents are read only after both the split and its finalization
                    ' have run.
                    .startSplit()

                    .finalizeSplit()

                    ' Appends the file name of each produced document to the shared result list.
                    For Each theSingleDoc In _theFileSplitter
                        theResultList.Add(theSingleDoc.Filename)
                    Next

                    lCount = .Count
                End With
            Catch ex As Exception
                ' Reports the error, then rethrows so startOperation stops processing further
                ' files.
                Call Helper.ErrorMessage(ex, True)
                Throw
            End Try

            Return lCount
        End Function

        Protected Function ____splitAndMergeFile____(ByVal sTiffFile As String) As Integer
            Return 0
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The splitter is released only on the first call and only from explicit disposal;
            ' later calls just keep the flag set.
            If Not Me.disposedValue Then
                If disposing Then
                    If _theFileSplitter IsNot Nothing Then
                        _theFileSplitter.Dispose()
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
