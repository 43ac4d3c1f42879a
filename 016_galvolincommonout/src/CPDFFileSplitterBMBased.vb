' Splits a PDF that is larger than a configured size into numbered part files, and keeps each
' bookmark's page range together in a single part. split calls checkSplitCondition to validate
' input and derive the limits, then opens the source and builds a bookmark info tree. splitInFiles
' walks the bookmarks in order: pagesToFile writes each bookmark's pages to a temporary slice,
' autoAddPart uses saCheckPartSize to decide whether the slice fits the current part or starts the
' next one, and putFileToTargetPart appends the slice and records where its pages landed. After
' every slice is placed, putBookmarksToTargetSplits builds bookmarks for each part. Every step
' shares its state through the protected fields, and callers read the outcome through the
' read-only sp properties.
Imports System.Text
Imports pdftron
Imports pdftron.Common
Imports pdftron.PDF
Imports pdftron.SDF
Imports galvolin.common.ramain

Public Class CPDFFileSplitterBMBased
    Inherits PDFTronLib.PDFTronBased
    Implements IProgressSupport

    ''' <summary>
    ''' Runs once for the type, before the first instance is created or a shared member is used, so
    ''' the library call is made a single time per application domain.
    ''' </summary>
    Shared Sub New()
        GeneralPDFLib.CreateExistingPDFFileDocumentInstance()
    End Sub
#Region "IProgressSupport Implementation"

    ''' <summary>
    ''' Progress is raised from postEvent through an asynchronous delegate, so handlers run on a
    ''' thread-pool thread and not on the caller's thread.
    ''' </summary>
    Private Event OnProgress As EventHandler(Of Progress) Implements IProgressSupport.Progress
    Public Delegate Sub TEventRaiser(args As Object)

#End Region
#Region "Ergebnis-Information"
    ''' <summary>
    ''' The error codes run upward from 600 one by one: ErrPartToLarge is 601 and
    ''' ErrCannotCreateBM4PartFile is 608. NoSplitNeccesary and Success sit well apart from that
    ''' range.
    ''' </summary>
    Public Enum eSplitResult
        UnknownResult = 0
        ErrUnknown = 600
        ErrPartToLarge
        ErrPartAmountExceeded
        ErrFileNotFound
        ErrTargetDirCreatoionFailed
        ErrWorkingDirCreationFailed
        ErrCannotExtractPagesToFile
        ErrCannotCreatePartFile
        ErrCannotCreateBM4PartFile
        NoSplitNeccesary = 8888
        Success = 9999
    End Enum
    Public ReadOnly Property spLastSplitResult() As eSplitResult
        Get
            Return _eLastSplitResult
        End Get
    End Property
    Public ReadOnly Property spLastResultNumberOfParts() As Long
        Get
            Return _iLastResultNumberOfParts
        End Get
    End Property
    ''' <summary>
    ''' The list is replaced with a new one by resetResult at the start of each split, so a
    ''' reference taken earlier still holds the earlier run's file names.
    ''' </summary>
    Public ReadOnly Property spResultFileList() As IEnumerable(Of String)
        Get
            Return _lstResultFile
        End Get
    End Property

    Public ReadOnly Property spLastErrorReasonDescription() As String
        Get
            Return _sLastFailReasonText
        End Get
    End Property

    ''' <summary>
    ''' Holds the largest on-disk length of any part file written in the last run, recorded even
    ''' when that part then fails the size check.
    ''' </summary>
    Public ReadOnly Property spLastSeenGreatestPartSz() As Long
        Get
            Return _lLastSeenGreatestPartSz
        End Get
    End Property

#End Region
#Region "Public editable vars"
    ''' <summary>
    ''' die max. Größe einer Teildatei
    ''' </summary>
    ''' <remarks></remarks>
    Private _spMaxFilePartSize As Long = 0
    Public Property spMaxFilePartSize() As Long
        Get
            Return _spMaxFilePartSize
        End Get
        Set(ByVal value As Long)
            _spMaxFilePartSize = value
        End Set
    End Property

    ''' <summary>
    ''' die max. anzahl der Teildateien
    ''' </summary>
    ''' <remarks></remarks>
    Private _spMaxFilePartCount As Integer = 0

    Public Property spMaxFilePartCount() As Integer
        Get
            Return _spMaxFilePartCount
        End Get
        Set(ByVal value As Integer)
            _spMaxFilePartCount = value
        End Set
    End Property
    ''' <summary>
    ''' This is the percentage taken off spMaxFilePartSize to get the net part limit _lMaxPartSz,
    ''' which leaves room for the bookmarks added later. The default is 5.
    ''' </summary>
    Private _spApproxPerCent4DestFileSz As Single = 5.0
    Public Property spApproxPerCent4DestFileSz() As Single
        Get
            Return _spApproxPerCent4DestFileSz
        End Get
        Set(ByVal value As Single)
            _spApproxPerCent4DestFileSz = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Shared by all instances and incremented by each constructor, so the tracers are named
    ''' "CPDFFileSplitterBMBased-1", "-2" and so on.
    ''' </summary>
    Shared _InstanceHistoryNumber As Int64 = 0
    ''' <summary>
    ''' Trace-Instanz, für debug-proposes
    ''' </summary>
    ''' <remarks></remarks>
    Friend _tracer As clsTraceNet
    Public Sub New()
        _InstanceHistoryNumber += 1
        _tracer = New clsTraceNet("CPDFFileSplitterBMBased-" & _InstanceHistoryNumber.ToString())
        ' Sets the fields to neutral values so the result properties are readable before any split
        ' has run.
        resetResult()
    End Sub

#Region "geschützte Variablen,..."
    ''' <summary>
    ''' die max. Größe einer Teildatei, in Bytes (reduziert um X% des Wertes von MaxFilePartSize --> beinhaltet die Bookmarks)
    ''' </summary>
    ''' <remarks></remarks>
    Protected _lMaxPartSz As Long
    ''' <summary>
    ''' die max. anzahl der Teildateien
    ''' </summary>
    ''' <remarks></remarks>
    Protected _iMaxPartCount As Integer
    Protected _eLastSplitResult As eSplitResult
    Protected _iLastResultNumberOfParts As Integer
    ''' <summary>
    ''' Liste der Dateinamen, die als Ergebnis erzeugt wird
    ''' </summary>
    ''' <remarks></remarks>
    Protected _lstResultFile As List(Of String)
    ''' <summary>
    ''' Grund der Split-Ablehnung
    ''' </summary>
    ''' <remarks></remarks>
    Protected _sLastFailReasonText As String
    ''' <summary>
    ''' größte Spliterstellte Datei (fürs Logging)
    ''' </summary>
    ''' <remarks></remarks>
    Protected _lLastSeenGreatestPartSz As Long

    Protected _sSourceFile As String
    ''' <summary>
    ''' Prefix für die Ziel-Splitdateien (name_x.pdf)
    ''' </summary>
    ''' <remarks></remarks>
    Protected _sTargetBasedFName As String
    Protected _sTargetDir As String
    Protected _sWorkingTempDir As String
    Protected _tronPDFObj As pdftron.PDF.PDFDoc
    ''' <summary>
    ''' die Bookmark-Info liste, + unbenambte eingefügte seiten die keine BM haben (automatisch -> Minus Bookmark hat alle Seiten ohne BM)
    ''' </summary>
    ''' <remarks></remarks>
    Private _bmInfoRoot As CPDFTronBookmarkInfo
#End Region

    ''' <summary>
    ''' Partition der Datei mit Berücksichtigung des übergebenen Bookmark-Trees (@see bmInfoRoot)
    ''' </summary>
    ''' <param name="sPDFFile"></param>
    ''' <param name="sSplitDestDir"></param>
    ''' <returns></returns>
    Public Function split(ByVal sPDFFile As String, ByVal sSplitDestDir As String) As eSplitResult
        Dim returnValue = eSplitResult.UnknownResult
        _tracer.funcIn("Input: {0}, DestDir: {1}", sPDFFile, sSplitDestDir)
        Try
            ' Resets all result state, and on Success has also created the temporary working
            ' directory and set the limits that later steps depend on.
            returnValue = checkSplitCondition(sPDFFile, sSplitDestDir)
            If returnValue <> eSplitResult.Success Then
                ' This early return still passes through the Finally block, so cleanUP removes the
                ' temporary directory even when the check fails.
                Return returnValue
            End If

            Using pdfdoc = New pdftron.PDF.PDFDoc(sPDFFile)
                ' The open document is kept in a field because pagesToFile and putFileToTargetPart
                ' read pages and document info from it while it is still inside this Using block.
                _tronPDFObj = pdfdoc
                _bmInfoRoot = New CPDFTronBookmarkInfo(_tronPDFObj)
                'Split bmRoot in files
                splitInFiles()
            End Using

        Finally
            cleanUP()
            _tracer.funcOut("Input: {0}, DestDir: {1}, Result: {2}", sPDFFile, sSplitDestDir, _eLastSplitResult.ToString)
        End Try
        ' The field is returned rather than returnValue, because splitInFiles and its helpers
        ' report their outcome only by setting _eLastSplitResult.
        Return _eLastSplitResult
    End Function


    ''' <summary>
    ''' Die aufgeteilten Seiten werden in unterschiedlichen Clustern angesammelt.jedes Cluster hat
    ''' eine maximale Anzahl an Seiten (oder Größe). Wenn die max-Größe überschritten wird, wird
    ''' eine neue Datei creiert.
    ''' Wenn ein Limit erreicht wurde, wird der Fehlercode gesetzt. Die geteilten Seiten enthalten 
    ''' nur Verweise auf die neuen Seiten.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function splitInFiles() As eSplitResult
        Dim onePartialPageFile As String = Nothing
        Try
            putTestProtocol("input_")
            Dim bmLst = _bmInfoRoot.DicAllBookmarks
            ' An empty bookmark list gives bmMaxIndex = -1, so the loop body never runs and the
            ' result stays Success from checkSplitCondition.
            Dim bmMaxIndex = bmLst.Count - 1
            'progress Support
            Dim ProgressData As New Progress
            ProgressData.Maximum = bmMaxIndex
            ProgressData.Minimum = 0
            ProgressData.Value = 0
            ' Part numbering starts at 1, and saCheckPartSize raises it through its ByRef
            ' parameter whenever a slice would overflow the current part.
            _iLastResultNumberOfParts = 1
            _lLastSeenGreatestPartSz = 0
            For bmCounter As Integer = 0 To bmMaxIndex Step 1
                ProgressData.Value += 1
                postEvent(New TEventRaiser(AddressOf progressEventRaiser), ProgressData)

                Dim oneBMKeyValue = bmLst.ElementAt(bmCounter)
                Dim oneBMInfo = oneBMKeyValue.Value
                ' Entries without a positive end page produce no slice and are skipped. They still
                ' count towards progress.
                If oneBMInfo.EndPgNr <= 0 Then
                    Continue For
                End If
                '// 1. slice of the partial bm-pages for a pdf file 
                onePartialPageFile = pagesToFile(oneBMInfo)
                ' pagesToFile returns an empty string on failure after it has set the error result
                ' and reason text, so the loop only stops here.
                If String.IsNullOrEmpty(onePartialPageFile) OrElse Not IO.File.Exists(onePartialPageFile) Then
                    Exit For
                End If
                '// 2. auto add the slices bm-partial-pages-pdf to a part-file
                Dim actSplitFile = autoAddPart(oneBMInfo, onePartialPageFile)
                '// 3. create from the slices bm-pages reference a bookmark reference an append to the related part-file
                Call General.FileSystem.KillFile(onePartialPageFile, False)
                ' An empty target name means autoAddPart or putFileToTargetPart has already
                ' recorded the error, such as part too large or too many parts.
                If String.IsNullOrEmpty(actSplitFile) Then
                    Exit For
                End If
            Next
            ' Bookmarks are built only when every slice was placed. After a failure the part files
            ' stay on disk, but none of them goes into the result list.
            If _eLastSplitResult = eSplitResult.Success Then
                putBookmarksToTargetSplits()
            End If
        Finally
            ' This writes the "output_" protocol, which is paired with the "input_" one above, so
            ' the target page numbers recorded by setBMTarget can be compared with the source.
            putTestProtocol("output_")
            ' Deletes the last slice again in case the loop left through an exception before the
            ' deletion inside the loop.
            If Not String.IsNullOrEmpty(onePartialPageFile) Then
                Call General.FileSystem.KillFile(onePartialPageFile, False)
            End If
        End Try
        Return _eLastSplitResult
    End Function

    Private Function pagesToFile(ByVal bmi As CPDFTronBookmarkInfo) As String
        Dim pgLst As ArrayList = Nothing
        Dim returnValue = String.Empty
        Try
            pgLst = New ArrayList()
            ' Both page numbers are inclusive and 1-based, so a bookmark covering pages 4 to 6
            ' collects three pages.
            For pgnr As Integer = bmi.StartPgNr To bmi.EndPgNr
                Dim pg = _tronPDFObj.GetPage(pgnr)
                pgLst.Add(pg)
            Next
            Dim partialInputPdfFile = String.Empty
            'create a partial part-file with the partial-pages
            Using pdfdoc = New pdftron.PDF.PDFDoc()
                pdfdoc.InitSecurityHandler()
                copyPagesToPDFDoc(pgLst, pdfdoc)
                ' The slice is named after the bookmark's BMPgKey inside the per-run temporary
                ' directory.
                partialInputPdfFile = CombinePath(_sWorkingTempDir, bmi.BMPgKey & ".pdf")
                pdfdoc.Save(partialInputPdfFile, SDFDoc.SaveOptions.e_linearized)
            End Using
            returnValue = partialInputPdfFile
            ' Each successful slice sets the result back to Success, so the result that counts is
            ' the one left by the last step that ran.
            _eLastSplitResult = eSplitResult.Success
        Catch ex As Exception
            _tracer.LogError(ex)
            _eLastSplitResult = eSplitResult.ErrCannotExtractPagesToFile
            _sLastFailReasonText = String.Format("{0}: Seitenauslagerung fehlgeschlagen ({1}.pdf)", bmi.BMTitle, bmi.BMPgKey)
        Finally
            If pgLst IsNot Nothing Then
                pgLst.Clear()
            End If
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Fügt die pdf-Datei (Verweise auf die eigentlichen Seiten) zu den Zielteilstücken hinzu.
    ''' Ein neue Teilpdfdatei wird erstellt wenn die maximale seitezanzahl erreicht wurde 
    ''' </summary>
    ''' <param name="sFileToAdd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function autoAddPart(ByVal bmi As CPDFTronBookmarkInfo, ByVal sFileToAdd As String) As String
        ' Points at the current part: for source "akte.pdf" with part counter 1, the name is
        ' "akte_1.pdf" in the target directory.
        Dim sTargetPartFile As String = CombinePath(_sTargetDir, String.Format("{0}_{1}.pdf", _sTargetBasedFName, _iLastResultNumberOfParts))
        Dim returnValue As String = Nothing
        _tracer.funcIn("PartNr: {0}, ToAdd: {1}. Target: {2}", _iLastResultNumberOfParts, bmi.BMTitle, sTargetPartFile)
        Try

            Dim fiFile2Add = New IO.FileInfo(sFileToAdd)

            Dim CurrPartSz As Long = 0
            ' The current part's size is read from disk because putFileToTargetPart rewrites that
            ' file on every slice. A part that does not exist yet counts as 0 bytes.
            If System.IO.File.Exists(sTargetPartFile) Then
                Dim fiLastPartFile = New IO.FileInfo(sTargetPartFile)
                CurrPartSz = fiLastPartFile.Length
            End If

            Dim liPartCountBefore As Long = _iLastResultNumberOfParts
            ' This may raise _iLastResultNumberOfParts through ByRef. The size updated through
            ' ByRef goes to the local CurrPartSz only, so each call measures the file on disk
            ' again.
            _eLastSplitResult = saCheckPartSize(fiFile2Add.Length, _lMaxPartSz, _iMaxPartCount, _iLastResultNumberOfParts, CurrPartSz, _sLastFailReasonText)
            If _eLastSplitResult <> eSplitResult.Success Then
                Return returnValue 'nothing
            End If
            ' A raised counter means the slice starts a new part, so the name moves on, for
            ' example to "akte_2.pdf". That file does not exist yet, so putFileToTargetPart
            ' creates it.
            If (liPartCountBefore < _iLastResultNumberOfParts) Then
                sTargetPartFile = CombinePath(_sTargetDir, String.Format("{0}_{1}.pdf", _sTargetBasedFName, _iLastResultNumberOfParts))
                _tracer.LogInfo("PartNr: {0}, ToAdd: {1}. Target: {2}", _iLastResultNumberOfParts, bmi.BMTitle, sTargetPartFile)
            End If
            'Fügt die pdf-Datei (Verweise auf die eigentlichen Seiten) 
            'zum Zielteilpdf hinzu (erstellt wenn noch nicht existieren)
            If putFileToTargetPart(bmi, sFileToAdd, sTargetPartFile) <> eSplitResult.Success Then
                Return returnValue
            End If
            returnValue = sTargetPartFile
        Catch ex As Exception
            _tracer.LogError(ex)
            _sLastFailReasonText = String.Format("Fehler beim Hinzufügen von {0} in die Teilpdf {1}", bmi.BMTitle, sTargetPartFile)
            _eLastSplitResult = eSplitResult.ErrCannotCreatePartFile
        Finally
            _tracer.funcOut("PartNr: {0}, ToAdd: {1}. Target: {2}", _iLastResultNumberOfParts, bmi.BMTitle, RANoNothing(returnValue))
        End Try
        Return returnValue
    End Function

    Private Function putFileToTargetPart(ByVal bmi As CPDFTronBookmarkInfo, ByVal sFileToAdd As String, ByVal sTargetPartFile As String) As eSplitResult
        _tracer.funcIn("File2Add: {0}, Target: {1}", sFileToAdd, sTargetPartFile)
        Try
            Dim pgStartNr As Integer = 1
            Dim pgEndNr As Integer = 0
            'Existiert die PartDatei bereits, so wird die Datei zumTarget angehängt
            Dim pageCount As Integer
            Using pdfdocIn = New pdftron.PDF.PDFDoc(sFileToAdd)
                pdfdocIn.InitSecurityHandler()
                pageCount = pdfdocIn.GetPageCount()
                pgEndNr = pageCount

                If IO.File.Exists(sTargetPartFile) Then
                    Using pdfdocTrage = New pdftron.PDF.PDFDoc(sTargetPartFile)
                        pdfdocTrage.InitSecurityHandler()
                        ' Appended pages follow the existing ones: a target with 12 pages plus a
                        ' 5-page slice gives pgStartNr 13 and pgEndNr 17.
                        pgStartNr = pdfdocTrage.GetPageCount + 1
                        pgEndNr = pgStartNr + pdfdocIn.GetPageCount - 1
                        'Hier wird NICHT die Datei mit der Webserviceklasse appendet....!!!
                        Dim pgLst As New ArrayList()
                        Try
                            For pgnr As Integer = 1 To pageCount
                                Dim pg = pdfdocIn.GetPage(pgnr)
                                pgLst.Add(pg)
                            Next
                            ' The whole part file is loaded, extended and saved again under the
                            ' same name, so its length grows with every slice appended.
                            copyPagesToPDFDoc(pgLst, pdfdocTrage)
                            pdfdocTrage.Save(sTargetPartFile, SDFDoc.SaveOptions.e_linearized)
                        Finally
                            pgLst.Clear()
                        End Try
                    End Using
                Else
                    ' A new part is the slice document itself, saved under the part name after it
                    ' takes the source's author, creator, keywords, subject and title. Producer is
                    ' set to this assembly's name.
                    Dim inDocInfo = _tronPDFObj.GetDocInfo()
                    If inDocInfo IsNot Nothing Then
                        Dim inDocInfoAlt = inDocInfo
                        Dim trageDocInfo = pdfdocIn.GetDocInfo()
                        If trageDocInfo IsNot Nothing Then
                            trageDocInfo.SetAuthor(inDocInfoAlt.GetAuthor)
                            trageDocInfo.SetCreator(inDocInfoAlt.GetCreator)
                            trageDocInfo.SetKeywords(inDocInfoAlt.GetKeywords)
                            trageDocInfo.SetSubject(inDocInfoAlt.GetSubject)
                            trageDocInfo.SetTitle(inDocInfoAlt.GetTitle)
                            trageDocInfo.SetProducer(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name)
                        End If
                        inDocInfoAlt = Nothing
                    End If
                    pdfdocIn.Save(sTargetPartFile, SDFDoc.SaveOptions.e_linearized)
                End If
            End Using
            Dim fiTargetPart = New IO.FileInfo(sTargetPartFile)
            ' Recorded before the limit check so spLastSeenGreatestPartSz also reports the part
            ' that failed.
            If _lLastSeenGreatestPartSz < fiTargetPart.Length Then
                _lLastSeenGreatestPartSz = fiTargetPart.Length
            End If
            ' The real saved length is checked again, because saCheckPartSize only added up slice
            ' file lengths. The part can exceed _lMaxPartSz even after that check accepted it.
            If fiTargetPart.Length > _lMaxPartSz Then
                _sLastFailReasonText = String.Format("{0} ({1} Bytes): Die Datei überschreitet die maximale Split-Größe von {2} Bytes.", sTargetPartFile, fiTargetPart.Length, Me._lMaxPartSz)
                _eLastSplitResult = eSplitResult.ErrPartToLarge
                Return _eLastSplitResult
            End If
            'Anpassung des Bookmarks ihres Sourcenmedaten
            bmi.setBMTarget(sTargetPartFile, pgStartNr, pgEndNr)
            _eLastSplitResult = eSplitResult.Success
        Finally
            _tracer.funcOut("File2Add: {0}, Target: {1}, result: {2}", sFileToAdd, sTargetPartFile, _eLastSplitResult.ToString)
        End Try
        Return _eLastSplitResult
    End Function

    Private Sub putBookmarksToTargetSplits()
        Dim lastProblemBMI As CPDFTronBookmarkInfo = Nothing
        Dim lastAffectedSplitFile As String = String.Empty
        Try
            ' Rebuilds the same "{base}_{n}.pdf" names that autoAddPart used, for parts 1 through
            ' the final counter.
            For partNr As Integer = 1 To _iLastResultNumberOfParts
                lastAffectedSplitFile = CombinePath(_sTargetDir, String.Format("{0}_{1}.pdf", _sTargetBasedFName, partNr))
                ' A returned bookmark info marks the entry that could not be placed. Throwing
                ' sends control to the Catch, which reports that bookmark's title.
                lastProblemBMI = _bmInfoRoot.createAppropriateTargetBMFor(lastAffectedSplitFile, _tracer)
                If lastProblemBMI IsNot Nothing Then
                    Throw New OperationCanceledException(String.Format("Fehler: {0} -- {1} ", lastProblemBMI.BMPgKey, lastProblemBMI.BMTitle))
                End If
                ' Files are added one by one, so after a failure the list holds only the parts
                ' that were completed before it.
                _lstResultFile.Add(lastAffectedSplitFile)
            Next
        Catch ex As Exception
            _tracer.LogError(ex)
            _eLastSplitResult = eSplitResult.ErrCannotCreateBM4PartFile
            If (lastProblemBMI IsNot Nothing) Then
                _sLastFailReasonText = String.Format("Fehler beim Erstellen des Bookmarks '{0}' in die Teilpdf {1}", lastProblemBMI.BMTitle, lastAffectedSplitFile)
            Else
                _sLastFailReasonText = String.Format("Fehler beim Erstellen der Bookmarks in die Teilpdf {0}", lastAffectedSplitFile)
            End If
        End Try
    End Sub

    Protected Sub resetResult()
        ' Runs from the constructor and again at the start of every checkSplitCondition, so no
        ' result or limit carries over from an earlier split.
        _lMaxPartSz = 0
        _iMaxPartCount = 0
        _eLastSplitResult = eSplitResult.UnknownResult
        _iLastResultNumberOfParts = 0
        _lstResultFile = New List(Of String)
        _sLastFailReasonText = String.Empty
        _lLastSeenGreatestPartSz = 0
        _sTargetBasedFName = String.Empty
        _sTargetDir = String.Empty
        _sWorkingTempDir = String.Empty
        _tronPDFObj = Nothing
    End Sub

    ''' <summary>
    ''' zerstört die Temporären dateien und Objekte
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub cleanUP()
        Try
            ' Deletes the directory with all contents. If that fails, the path is handed to
            ' KillFileOnProcessEnd so it can be removed later.
            If IO.Directory.Exists(_sWorkingTempDir) Then
                IO.Directory.Delete(_sWorkingTempDir, True)
            End If
        Catch ex As Exception
            General.FileSystem.KillFileOnProcessEnd(_sWorkingTempDir)
            _tracer.LogError(ex)
        End Try
        Try
            If _bmInfoRoot IsNot Nothing Then
                ' The bookmark tree is disposed after each split, whatever the outcome.
                _bmInfoRoot.Dispose()
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
    End Sub

    Protected Function checkSplitCondition(ByVal sFile As String, ByVal sDestDir As String) As eSplitResult
        _tracer.funcIn("File: {0}, TargetDir: {1}", sFile, sDestDir)
        Try
            resetResult()
            If Not IO.File.Exists(sFile) Then
                _eLastSplitResult = eSplitResult.ErrFileNotFound
                Return _eLastSplitResult
            End If

            Dim pdfFileInfo = New IO.FileInfo(sFile)
            ' A limit of 0 or less turns splitting off. Otherwise a file no larger than the limit
            ' needs no split, for example an 8,000,000-byte file with a 10,000,000-byte limit.
            If Me.spMaxFilePartSize <= 0 OrElse pdfFileInfo.Length <= Me.spMaxFilePartSize Then
                _eLastSplitResult = eSplitResult.NoSplitNeccesary
                Return _eLastSplitResult
            End If
            'create base target dir if not exist
            Try
                If Not IO.Directory.Exists(sDestDir) Then
                    IO.Directory.CreateDirectory(sDestDir)
                End If
            Catch ex As Exception
                _eLastSplitResult = eSplitResult.ErrTargetDirCreatoionFailed
                Return _eLastSplitResult
            End Try
            'create temp.dir and clean up the temp-working-dir path
            Try
                ' Each run gets its own directory, the temp path plus a new GUID with the suffix
                ' "-PDFAkte-Split", so runs never share slice files.
                _sWorkingTempDir = CombinePath(IO.Path.GetTempPath(), Guid.NewGuid().ToString()) & "-PDFAkte-Split"
                IO.Directory.CreateDirectory(_sWorkingTempDir)
            Catch ex As Exception
                _eLastSplitResult = eSplitResult.ErrWorkingDirCreationFailed
                Return _eLastSplitResult
            End Try

            Try
                ' Net limit = max - percent × max / 100. With max 10,000,000 and 5 percent this is
                ' 10,000,000 - 500,000 = 9,500,000 bytes.
                _lMaxPartSz = CLng(Me.spMaxFilePartSize - Me.spApproxPerCent4DestFileSz * Me.spMaxFilePartSize / 100.0!)
                _iMaxPartCount = Me.spMaxFilePartCount
                ' A count of 0 or less means no limit, which is kept as Integer.MaxValue so the
                ' comparison in saCheckPartSize never fails.
                If _iMaxPartCount <= 0 Then
                    _iMaxPartCount = Integer.MaxValue
                End If
                _sSourceFile = sFile
                _sTargetBasedFName = IO.Path.GetFileNameWithoutExtension(pdfFileInfo.Name)
                _sTargetDir = sDestDir
            Catch ex As Exception
                _eLastSplitResult = eSplitResult.ErrUnknown
                Return _eLastSplitResult
            End Try
            _eLastSplitResult = eSplitResult.Success
        Finally
            _tracer.funcOut("File: {0}, TargetDir: {1}, Result: {2}", sFile, sDestDir, _eLastSplitResult)
        End Try
        Return _eLastSplitResult
    End Function

    ''' <summary>
    ''' Uses three cases. A slice larger than the net limit can never fit. A slice that overflows
    ''' the current part opens a new part whose size becomes the slice. Otherwise the slice is added
    ''' to the current size. For example, with a limit of 9,500,000, a current size of 6,000,000 and
    ''' a slice of 4,000,000, the sum of 10,000,000 is too large, so the part count goes from 1 to
    ''' 2. With a maximum count of 1 the result is then ErrPartAmountExceeded.
    ''' </summary>
    Protected Function saCheckPartSize(ByVal lSz2Add As Int64, ByVal netMaxPartSz As Int64, ByVal iMaxPartCount As Integer, ByRef iPartCount As Integer, ByRef lCurrPartSz As Int64, ByRef sFailReasonText As String, Optional ByVal sFilename As String = "") As eSplitResult
        If (lSz2Add > netMaxPartSz) Then
            sFailReasonText = String.Format("{0} ({1} Bytes): Die Datei überschreitet die maximale Split-Größe von {2} Bytes.", sFilename, lSz2Add, netMaxPartSz)
            Return eSplitResult.ErrPartToLarge
        ElseIf (lCurrPartSz + lSz2Add > netMaxPartSz) Then
            iPartCount += 1
            lCurrPartSz = lSz2Add
            If iPartCount > iMaxPartCount Then
                sFailReasonText = String.Format("Die maximale Anzahl der Splits ({0}) wurde überschritten.", iMaxPartCount)
                Return eSplitResult.ErrPartAmountExceeded
            End If
        Else
            lCurrPartSz += lSz2Add
        End If
        Return eSplitResult.Success
    End Function
    Protected Sub copyPagesToPDFDoc(ByVal pgLst As ArrayList, ByVal pdfdoc As pdftron.PDF.PDFDoc)
        Dim actDoc As ArrayList = Nothing
        Try
            ' ImportPages copies the pages into the target document's objects. PagePushBack then
            ' appends them to the page sequence in list order.
            actDoc = pdfdoc.ImportPages(pgLst)
            If actDoc Is Nothing Then
                Throw New Exception("Cannot extracting pages to a temp. pdf-document...")
            End If
            For Each pg In actDoc
                pdfdoc.PagePushBack(pg)
            Next
        Finally
            If actDoc IsNot Nothing Then
                actDoc.Clear()
            End If
            actDoc = Nothing
        End Try
    End Sub

    Protected Shared Sub postEvent(ByVal eventRaiser As TEventRaiser, ByVal args As Object)
        ' BeginInvoke returns at once, so the loop does not wait for handlers. Every call passes
        ' the same Progress object, so a handler may see a later Value.
        eventRaiser.BeginInvoke(args, Nothing, Nothing)
    End Sub
    Protected Sub progressEventRaiser(args As Object)
        RaiseEvent OnProgress(Me, DirectCast(args, Progress))
    End Sub

    Private Sub putTestProtocol(ByVal sPrefix As String)
        Try
            Dim bmLst = _bmInfoRoot.DicAllBookmarks
            ' The protocol is written only when the configured machine path value contains "BMX".
            ' It holds one line per bookmark, with its source pages and target pages, in
            ' "{prefix}{base}.txt" in the target directory.
            If RARuntime.Instance.RADat(RA_TEMP_MACHINE_PATH).Contains("BMX") Then
                Dim sbBMTitle4Partial = New StringBuilder()
                Dim actPartFiles = New Dictionary(Of String, String)
                For Each onekeyValue In bmLst
                    Dim onBM = onekeyValue.Value
                    Dim bmTxt = String.Format("[Src:{0}](PG:{1}-{2})[Out:{4}, PG:{5}-{6}  PG_] -- {3}", onBM.BMPgKey, onBM.StartPgNr, onBM.EndPgNr, onBM.BMTitle, onBM.BMTargetFNameOnly, onBM.TargetStartPgNr, onBM.TargetEndPgNr)
                    sbBMTitle4Partial.AppendLine(bmTxt)
                    onBM = Nothing
                Next
                Dim sBMSummary2Write = sbBMTitle4Partial.ToString()
                Call IO.File.WriteAllText(CombinePath(_sTargetDir, sPrefix & _sTargetBasedFName & ".txt"), sBMSummary2Write)
                sbBMTitle4Partial = Nothing
            End If
        Catch ex As Exception
            'das Testprotokoll ist optional, Fehler werden ignoriert
        End Try

    End Sub

End Class
