' Keeps a document record's OCR state and PDF preview current, and sets up new instances.
' DoOCRPDFCreation picks one of two paths. The background path copies the archived file to a
' decrypted temp copy and hands it to runOCRTaskFor. The foreground path runs createSearchablePDF
' itself and passes the result to SaveOCRResult. SaveOCRResult either swaps in a new preview or
' replaces the main file and stores the change through updateDocumentAfterPreviewOP. That method
' reloads the record under a lock, copies the file-name fields across, reruns checkOCRStates and
' saves. The methods share the OCR flag properties (OriginFileNeedOCR, OCRMainFileSearchable,
' OCRPreviewFileSearchable, PDFbeAConformanceFlags), and each temp copy they make is deleted in a
' Finally block.
Imports System.IO
Imports System.Runtime.ExceptionServices

Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.OCR
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.database.Classes
Imports galvolin.common.out
Imports galvolin.common.ramain
Imports galvolin.common.rmo
Imports galvolin.common.rmo.Interfaces
Imports galvolin.tvp

Imports rm.Ra.EaktePluginBase

Imports System.ComponentModel


Namespace Data


Partial Public Class DMSDocument
    Inherits DMSDocumentFields
    Implements IDisposable

    ''' <summary>
    ''' Sets of temp paths to remove; because they are sets, adding the same path twice keeps a
    ''' single entry.
    ''' </summary>
    Private _hashTempFilesToDelete As New HashSet(Of String)
    Private _hashTempDirsToDelete As New HashSet(Of String)
    Private __bDruckDatei As Boolean = False
    Private __bFSMigrationDone As Boolean = False
    Private __bTargetNewFS As Boolean = False
    ''' <summary>
    ''' Takes its value from SaveDestinationsDefault() when each instance is created, before any
    ''' constructor body runs.
    ''' </summary>
    Private m_SaveDestinations As EnumSaveDestinations = SaveDestinationsDefault()
    Private m_bMyDataSource As Boolean = False
    Private m_bReserviereDateiname As Boolean = False
    Private disposedValue As Boolean = False
    Friend _IgnoreSB As Boolean = False
    Private _SaveLoggerIndentation As Integer = -1
    Protected _bNewRecord As Boolean = False

    <DebuggerStepThrough>
    Public Sub New()
        Init()
    End Sub

    <DebuggerStepThrough>
    Public Sub New(C As DMSDocumentFields)
        ' The base class receives the field values first; Init then runs on the populated object.
        MyBase.New(C)
        Init()
    End Sub

    <DebuggerStepThrough>
    Public Sub New(C As DMSDocument)
        ' Init runs before Copy, so the values copied from C are applied last.
        Init()
        Copy(C)
    End Sub

    <DebuggerStepThrough>
    Public Sub New(DataSource As DMSDocumentDataSourceBase)
        ' The pool path is taken from the supplied data source, so files resolve against that
        ' source's pool.
        m_DataSource = DataSource
        PoolPath = m_DataSource.PoolPath
    End Sub

    <DebuggerStepThrough>
    Public Sub New(DataSource As DMSDocumentDataSourceBase, C As DMSDocument)
        ' The data source is assigned before Copy runs, so the copy happens with the new source
        ' already in place.
        m_DataSource = DataSource
        Copy(C)
    End Sub

    <DebuggerStepThrough>
    Public Sub New(DataSource As DMSDocumentDataSourceBase, C As DMSDocumentFields)
        m_DataSource = DataSource
        Copy(C)
    End Sub

    ''' <summary>
    ''' in the caller process
    ''' </summary>
    Private Shared Sub updateDocumentAfterPreviewOP(doc As DMSDocument, Optional bCopyFile As Boolean = False)
        _tracer.funcIn("RecID: {0} bCopyFile: {1}", doc.RecordID, bCopyFile)
        Try
            ' Records with a non-positive ID have nothing to update and are skipped without an
            ' error.
            If doc.RecordID <= 0 Then Return
            ' A separate instance is loaded from the same data source, so Load cannot overwrite
            ' the caller's object; only the three file names and the document date are carried
            ' over from doc.
            Using accessPoint As New DMSDocument(doc.DataSource)
                accessPoint.RecordID = doc.RecordID
                ' The lock is taken before loading so no other writer can change the record
                ' between Load and Save; if the lock is not obtained within the timeout, an
                ' exception is raised below.
                If accessPoint.Lock(_LOCK_TIMEOUT_MILLISECONDS) Then
                    Try
                        ' If Load returns a different ID, the record was not found and nothing is
                        ' saved.
                        If accessPoint.Load(doc.RecordID) <> doc.RecordID Then Return
                        If accessPoint.Deleted Then
                            _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", accessPoint.RecordID)
                            Return
                        End If
                        With accessPoint
                            .DateinameOrg = doc.DateinameOrg
                            .Dateiname = doc.Dateiname
                            .DateinameDruck = doc.DateinameDruck
                            .Dokumentdatum = doc.Dokumentdatum
                            ' assume the preview is saved without any problem
                            .checkOCRStates()
                            ' checkOCRStates has just recomputed the OCR flags from the newly
                            ' assigned file names, so the saved record carries flags that match
                            ' its files.
                            .Save(False, bCopyFile, True)
                            ' With bCopyFile the save can leave different names on the access
                            ' point; they are copied back so the caller refers to the same files
                            ' as the stored record.
                            If bCopyFile Then
                                doc.Dateiname = .Dateiname
                                doc.DateinameDruck = .DateinameDruck
                            End If
                        End With
                    Finally
                        ' Unlock sits in Finally, so the lock is released on the early Returns and
                        ' on exceptions alike.
                        accessPoint.Unlock()
                    End Try
                Else
                    Throw New Exception(String.Format("RecID: {0} Locking record failed, record not updated", doc.RecordID))
                End If
            End Using
        Catch ex As Exception
            ' The error is reported, then rethrown with a bare Throw so the original stack trace
            ' is kept.
            Tools.ErrorMessage(ex, True)
            Throw
        End Try
        _tracer.funcOut("RecID: {0} bCopyFile: {1}", doc.RecordID, bCopyFile)
    End Sub

    ''' <summary>
    ''' it is assumed that the preview is created or claimed to be created
    ''' and the file in the archive does exist
    ''' </summary>
    Friend Function shouldTriggerPDFCreation() As Boolean
        If Deleted Then
            _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", RecordID)
            Return False
        End If
        Dim bIsSaveFormatPDF As Boolean = False
        ' The value is the result of isPDFUptodate, so the method returns True at once when that
        ' check is False.
        Dim bCreatePDFIfNecessary As Boolean = isPDFUptodate()
        If bCreatePDFIfNecessary Then
            ' Both the main name and the print name must be set; otherwise only OriginFileNeedOCR
            ' can still make the result True.
            bIsSaveFormatPDF = Not (String.IsNullOrEmpty(Dateiname) _
                                   OrElse String.IsNullOrEmpty(DateinameDruck))
            If bIsSaveFormatPDF Then
                'Wenn E-Mail-Dokumente direkt als "PDF" archiviert werden sollen,
                'dann wollen wir diese trotzdem als "msg" vorliegen haben.
                bIsSaveFormatPDF = If(Dateiname.ToLower.EndsWith(".msg") OrElse
                                      Dateiname.ToLower.EndsWith(".emessage"),
                                            DMSSettings.SaveFormatForEMails = EAkteDocumentType.PDF,
                                            SaveFormatEAkte = EAkteDocumentType.PDF)
            End If
        End If
        Return Not bCreatePDFIfNecessary OrElse bIsSaveFormatPDF OrElse OriginFileNeedOCR
    End Function

    ''' <summary>
    ''' OCR in the foreground
    ''' </summary>
    ''' <returns>True if the OCR is done</returns>
    Private Function DoOCRPDFCreationOld(bCreatePDFThough As Boolean) As Boolean
        Dim sOCRResult As String = String.Empty
        Dim lstTmpFiles2Kill As New LinkedList(Of String)
        Dim sSrcFileForOCR As String
        Dim sTmpFileOCR As String
        Dim bIsMainFile As Boolean
        Dim bOCRDone As Boolean = False
        _tracer.funcIn("RecID: {0}, Bemerkung: {1}, CreatePreviewThough: {2}", RecordID, Bemerkung, bCreatePDFThough)
        Try
            ' A non-zero engine setting runs OCR here in the foreground; with zero, only
            ' bCreatePDFThough triggers preview creation, and otherwise the method returns False.
            If DMSSettings.OCREngine <> 0 Then
                _tracer.logInfo("OCR Option is on and Main file need OCR. Trying to use OCR...")
                _tracer.logInfo("determining OCR input file...")
                ' The preview is used as OCR input when ggfIsPDF accepts it; otherwise the main
                ' file is used, and bIsMainFile records which one was taken so SaveOCRResult
                ' updates the right file.
                If ggfIsPDF(DateinameDruck) Then
                    sSrcFileForOCR = GetFilePath(DateinameDruck, True)
                    If DataSource.FileExists(sSrcFileForOCR) Then
                        _tracer.logInfo("using preview file as OCR input: {0}", sSrcFileForOCR)
                        bIsMainFile = False
                    End If
                Else
                    sSrcFileForOCR = GetFilePath(Dateiname, True)
                    If DataSource.FileExists(sSrcFileForOCR) Then
                        _tracer.logInfo("using main file as OCR input: {0}", sSrcFileForOCR)
                        bIsMainFile = True
                    End If
                End If
                ' The archived file is copied to a temp file with the same lower-case extension,
                ' so OCR and decryption never touch the archive copy.
                sTmpFileOCR = m_DataSource.CopyFileFromArchiv(sSrcFileForOCR, Tools.GetTempFile(RAFileHelper.GetFileExtensionLCase(sSrcFileForOCR), "$ea"))
                lstTmpFiles2Kill.AddLast(sTmpFileOCR)
                _tracer.logInfo("OCR file copied: {0}", sTmpFileOCR)
                ' Decryption runs on the temp copy in place, before any content check reads it.
                Decrypt(sTmpFileOCR)
                Dim bAlreadyOCRd As Boolean = False
                ' Only PDFs are tested for a searchable tag; every other type goes straight to
                ' OCR.
                If ggfIsPDF(sTmpFileOCR) Then
                    bAlreadyOCRd = galvolin.common.out.FileConversion.IsPDFTaggedAsSearchable(sTmpFileOCR)
                End If
                If Not bAlreadyOCRd Then
                    _tracer.logInfo("OCR using input file copy: {0}", sTmpFileOCR)
                    sOCRResult = CbeAConformance.createSearchablePDF(sTmpFileOCR)
                    _tracer.logInfo("OCR input: {0}, result: {1}", sTmpFileOCR, sOCRResult)
                End If
                ' Success needs a non-empty result path that exists on disk; the result is queued
                ' for deletion only after SaveOCRResult has used it.
                If Not bAlreadyOCRd AndAlso Not String.IsNullOrEmpty(sOCRResult) AndAlso File.Exists(sOCRResult) Then
                    bOCRDone = True
                    lstTmpFiles2Kill.AddLast(sOCRResult)
                    SaveOCRResult(sOCRResult, bIsMainFile)
                ElseIf bAlreadyOCRd Then
                    If bIsMainFile Then
                        _tracer.logErr("{0}, OCR for main file already done before, Input: {1}", RecordID, sTmpFileOCR)
                    Else
                        _tracer.logErr("{0}, OCR for preview file already done before, Input: {1}", RecordID, sTmpFileOCR)
                    End If
                    updateDocumentAfterPreviewOP(Me, False)
                    bOCRDone = True
                Else
                    _tracer.logErr("OCR failed, Input: {0}", sTmpFileOCR)
                    Throw New Exception(String.Format("OCR failed, Input: {0}", DateinameDruck))
                End If
            ElseIf bCreatePDFThough Then
                _tracer.logInfo("No OCR Engine/no need to launch OCR, CreatePDFIfNecessary() for preview...")
                CreatePDFIfNecessary()
                ' Here the result depends only on the OriginFileNeedOCR flag after the preview has
                ' been created.
                bOCRDone = Not OriginFileNeedOCR
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally removes the temp copy and any OCR result on every outcome, including the
            ' throw paths.
            For Each sToKill As String In lstTmpFiles2Kill
                Tools.KillFileSilentlyEvenOnProcessEnd(sToKill)
            Next
            _tracer.funcOut("RecID: {0}, PDF: {1}, bOCRdone: {2}", RecordID, sOCRResult, bOCRDone)
        End Try
        Return bOCRDone
    End Function

    ''' <summary>
    ''' check the ocr-Status of the documents in the background
    ''' :** in the caller process **:
    ''' </summary>
    ''' <param name="sDocMainFile">can be null</param>
    ''' <remarks>
    ''' This function is called within the OCR background task.
    ''' </remarks>
    Friend Sub CheckOrigin4OCR(Optional sDocMainFile As String = Nothing)
        ' Unless searchable PDFs are wanted, nothing is checked and every OCR flag keeps its
        ' previous value.
        If clsPreviewCreationTask.ShouldCreateSearchablePDF Then
            Dim tmpFile As String = Nothing
            Try
                'reset:
                OCRMainFileSearchable = Nothing
                'which file should be checked?
                Dim sMainFile2Check As String
                ' With no file passed in, Dateiname is checked; an archived file is copied to a
                ' temp file named with a new GUID and the same extension, then decrypted.
                If String.IsNullOrEmpty(sDocMainFile) Then
                    If IstImArchiv(Dateiname) Then
                        tmpFile = [GetTempFile]() & Guid.NewGuid.ToString & Path.GetExtension(Dateiname)
                        sMainFile2Check = m_DataSource.CopyFileFromArchiv(Dateiname, tmpFile)
                        Decrypt(sMainFile2Check)
                    Else
                        ' A file not in the archive is checked at its own path, and no temp copy
                        ' is made.
                        sMainFile2Check = Dateiname
                    End If
                Else
                    sMainFile2Check = sDocMainFile
                End If
                'check OCR need for the main file
                _tracer.logInfo("main file to check: {0}", sMainFile2Check)
                ' Reset before the check, so a missing or failing file cannot leave a stale value
                ' behind.
                OriginFileNeedOCR = Nothing
                ' For a missing file OCRNeedCheckDone is not set, so the check is not recorded as
                ' done.
                If File.Exists(sMainFile2Check) Then
                    If COCRTaskFinishCallback.UseNewRoutine Then
                        ' In the new routine a PDF needs OCR only when the conformance check lacks
                        ' the isPDFA flag; a checkError result leaves the reset values, and
                        ' non-PDF files always need OCR.
                        If RAFileHelper.GetFileType(sMainFile2Check, "") = FileType.PDF Then
                            Dim bcaeFlags As CbeAConformance.EnumbeAConformanceFlags =
                                checkBeaConformance(sMainFile2Check)
                            If bcaeFlags <> CbeAConformance.EnumbeAConformanceFlags.checkError Then
                                OriginFileNeedOCR =
                                    Not bcaeFlags.HasFlag(CbeAConformance.EnumbeAConformanceFlags.isPDFA)
                                PDFbeAConformanceFlags = bcaeFlags
                            End If
                        Else
                            OriginFileNeedOCR = True
                        End If
                    Else
                        ' The older routine uses a searchability test instead of the conformance
                        ' flags.
                        OriginFileNeedOCR = Not OCRInfoBase.isPDFSearchable(sMainFile2Check)
                    End If
                    OCRNeedCheckDone = True

                End If
                ' When the main file needs no OCR, both searchable flags are set to True, so the
                ' preview is treated as searchable too.
                If Not OriginFileNeedOCR Then
                    OCRMainFileSearchable = True
                    OCRPreviewFileSearchable = True
                End If
                _tracer.logInfo("main file need ocr: {0}", OriginFileNeedOCR)
            Catch ex As Exception
                _tracer.logErr(ex)
            Finally
                ' Only the temp copy made from the archive is deleted; a caller-supplied file or a
                ' local Dateiname is never removed.
                If tmpFile IsNot Nothing Then
                    Global.galvolin.common.out.General.FileSystem.KillFile(tmpFile, False)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Hidden from designer property grids.
    ''' </summary>
    <Browsable(False)>
    Public Sub checkOCRStates()
        Dim lstTmpFiles2Kill As New List(Of String)
        Dim sTmpFile As String = String.Empty
        ' CheckOrigin4OCR runs first because the branch with no print file copies
        ' OCRMainFileSearchable, which that call may just have reset or set.
        Try
            'CHECKSEARCHABLE:
            CheckOrigin4OCR(Nothing)
            'CHECK Preview need OCR
            If Not String.IsNullOrEmpty(DateinameDruck) Then
                ' An archived preview is copied to a GUID-named temp file and decrypted; a preview
                ' outside the archive is checked where it is.
                If IstImArchiv(DateinameDruck) Then
                    sTmpFile = [GetTempFile]() & Guid.NewGuid.ToString & Path.GetExtension(DateinameDruck)
                    sTmpFile = m_DataSource.CopyFileFromArchiv(DateinameDruck, sTmpFile)
                    Decrypt(sTmpFile)
                    lstTmpFiles2Kill.Add(sTmpFile)
                Else
                    sTmpFile = DateinameDruck
                End If
                ' In the new routine the preview counts as searchable only with the isPDFA flag;
                ' checkError leaves the previous value untouched.
                If COCRTaskFinishCallback.UseNewRoutine Then
                    Dim bcaeFlags As CbeAConformance.EnumbeAConformanceFlags =
                        checkBeaConformance(sTmpFile)
                    If bcaeFlags <> CbeAConformance.EnumbeAConformanceFlags.checkError Then
                        OCRPreviewFileSearchable = bcaeFlags.HasFlag(CbeAConformance.EnumbeAConformanceFlags.isPDFA)
                        ' This overwrites the flags stored by CheckOrigin4OCR, so after this
                        ' method they describe the preview whenever a print file exists.
                        PDFbeAConformanceFlags = bcaeFlags
                    End If
                Else
                    OCRPreviewFileSearchable = OCRInfoBase.isPDFSearchable(sTmpFile)
                End If
            Else
                'same as main file
                OCRPreviewFileSearchable = OCRMainFileSearchable
            End If
        Catch ex As Exception
            ' Errors are only logged, so callers such as updateDocumentAfterPreviewOP still go on
            ' to save.
            _tracer.logErr(ex)
        Finally
            For Each sf As String In lstTmpFiles2Kill
                Global.galvolin.common.out.General.FileSystem.KillFile(sf, False)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The attribute lets the Catch below see corrupted-state exceptions such as access violations,
    ''' which .NET Framework otherwise does not deliver to managed handlers.
    ''' </summary>
    <HandleProcessCorruptedStateExceptions>
    Private Shared Function checkBeaConformance(sFileToCheck As String) As CbeAConformance.EnumbeAConformanceFlags
        Try
            Return CbeAConformance.checkPDF(sFileToCheck, "")
        Catch ex As Exception
            _tracer.logErr(ex)
            ' Any failure is mapped to checkError, which callers treat as a signal to keep their
            ' current flags.
            Return CbeAConformance.EnumbeAConformanceFlags.checkError
        End Try
    End Function

    ''' <returns>True of succeeded</returns>
    Friend Function DoOCRPDFCreation(bCreatePDFThough As Boolean) As Boolean
        ' The same UseNewRoutine switch also selects the checks in CheckOrigin4OCR and
        ' checkOCRStates, so OCR creation and state checks follow one routine.
        If COCRTaskFinishCallback.UseNewRoutine Then
            Return DoOCRPDFCreationBkGrnd(bCreatePDFThough)
        Else
            Return DoOCRPDFCreationOld(bCreatePDFThough)
        End If
    End Function

    ''' <summary>
    ''' the caller process will check if the document should be updated with the new preview
    ''' </summary>
    ''' <param name="sOCRResultFile">the name of the OCR result file which is not modified </param>
    ''' <returns>true if the record is saved</returns>
    ''' <remarks>
    ''' after the background OCR has created the searchable PDF
    ''' see. checkOCRStates()
    ''' </remarks>
    <Browsable(False)>
    Public Function SaveOCRResult(sOCRResultFile As String, bMainFile As Boolean) As Boolean
        ' A document marked as deleted is left unchanged and the method returns False.
        If Deleted Then
            _tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", RecordID)
            Return False
        End If

        _tracer.funcIn("Src MainFile: {0}, OCRFile2Save: {1}", bMainFile, sOCRResultFile)
        ' A missing result file is an error, and the exception message names the current print
        ' file.
        If File.Exists(sOCRResultFile) Then
            ' When the OCR input was the preview, only the preview is replaced and the main file
            ' stays as it is.
            If Not bMainFile Then
                _tracer.logInfo("updating preview file {0}   to   {1}", DateinameDruck, sOCRResultFile)
                SetNewPreviewForDD(sOCRResultFile)
                SendNotificationPreviewUpdated()
            Else
                If ggfIsPDF(Dateiname) Then
                    ' The gated branch and the ungated branch both replace an unsigned PDF main
                    ' file; the gate only changes what happens to signed documents.
                    If Tools.IstInEntwicklung("#70378") Then
                        'bug #70378
                        If Signiert Then
                            'wenn signiert:
                            '   - die Preview-Datei UNBEDINGT erstellen, erzeugen, updaten und aus sicherheitsgründen auch
                            '   - die File unverändert in der Preview-Datei kopieren (nicht signiert kann man immernoch exportieren, vorzeigen, e-mailen, etc.)
                            _tracer.logInfo("for signed doc new searchable preview file: {0}", sOCRResultFile)
                            ' A signed main file is never replaced; the OCR result only becomes
                            ' the preview.
                            SaveACopyOfOrigAsPreview(sOCRResultFile)
                            SendNotificationPreviewUpdated()
                        Else
                            'wenn nicht signiert, die MF updaten und anschließend die Preview-Datei erzeugen, erstellen, updaten
                            _tracer.logInfo("updating main file {0}   to   {1}", Dateiname,
                                            sOCRResultFile)
                            ' The main name is pointed at the OCR result, and the save with
                            ' bCopyFile True copies the names the save leaves back onto this
                            ' object.
                            Dateiname = sOCRResultFile
                            updateDocumentAfterPreviewOP(Me, True)
                            SendNotificationPreviewUpdated()
                        End If
                    Else
                        'ggfIsPDF() prüft auch ob die München-EAkte-Option aktiv ist
                        'manche Dokumente soll nach der Konvertierung direkt archiviert werden ohne OCR (+?Signatur)
                        'in diesem Fall endet das SF auf BEA_..., wobei z.B. die München-Darstellung aus der DruckDatei erzeugt wird,
                        'wo ein "gleichgeschaltetes" PreviewFile (nicht searchalbe) ggf. erzeugt werden soll
                        _tracer.logInfo("updating main file {0}   to   {1}", Dateiname, sOCRResultFile)
                        ' Same replacement as for unsigned documents, applied whether or not the
                        ' document is signed.
                        Dateiname = sOCRResultFile
                        updateDocumentAfterPreviewOP(Me, True)
                        SendNotificationPreviewUpdated()
                    End If
                Else
                    'its normal, generally the preview file for a document with signature on top is searchable but not signed
                    _tracer.logInfo("new searchable preview file: {0}", sOCRResultFile)
                    ' A main file that ggfIsPDF rejects is kept, and the OCR result becomes its
                    ' preview.
                    SetNewPreviewForDD(sOCRResultFile)
                    SendNotificationPreviewUpdated()
                End If
            End If
        Else
            _tracer.logErr("OCR failed, Input: {0}", sOCRResultFile)
            Throw New Exception($"failed, Input: {DateinameDruck}")
        End If
        _tracer.funcOut("Src MainFile: {0}, OCRFile: {1}, True", bMainFile, sOCRResultFile)
        ' Every path that does not throw ends here with True; the deleted case returned False
        ' earlier.
        Return True
    End Function

    ''' <returns>True wenn erfolgreich</returns>
    ''' <remarks>
    ''' - updates the record after searchable preview is created
    '''    - check if an already existing searchable preview can be used
    ''' </remarks>
    <Browsable(False)>
    Public Function DoOCRPDFCreationBkGrnd(bCreatePDFThough As Boolean) As Boolean
        Dim sCurrentPreview As String = String.Empty
        Dim lstTmpFiles2Kill As New LinkedList(Of String)
        Dim sSrcFileForOCR As String
        Dim bIsMainFile As Boolean
        Dim bReturn As Boolean = False
        _tracer.funcIn("RecID: {0}, Bemerkung: {1}, CreatePreviewThough: {2}", RecordID, Bemerkung, bCreatePDFThough)
        Try
            ' A missing preview is created first, so it can be chosen as OCR input below.
            If bCreatePDFThough AndAlso Not hasPDFFile() Then
                _tracer.logInfo("CreatePDFIfNecessary() for preview first...")
                CreatePDFIfNecessary()
            End If
            ' A non-empty server name means OCR is available somewhere; an empty one is logged and
            ' the method returns False without creating a task.
            Dim sSrv As String = COCRTaskStartCallback.sOCRLibServerAvailable
            If Not String.IsNullOrEmpty(sSrv) Then
                _tracer.logInfo("OCR available at least on Machine: {0}", sSrv)
                _tracer.logInfo("determining OCR input file...")
                ' The input is chosen as in the foreground path: a preview accepted by ggfIsPDF,
                ' otherwise the main file.
                If ggfIsPDF(DateinameDruck) Then
                    sCurrentPreview = DateinameDruck
                    sSrcFileForOCR = GetFilePath(DateinameDruck, True)
                    If DataSource.FileExists(sSrcFileForOCR) Then
                        _tracer.logInfo("using preview file as OCR input: {0}", sSrcFileForOCR)
                        bIsMainFile = False
                    End If
                Else
                    sSrcFileForOCR = GetFilePath(Dateiname, True)
                    If DataSource.FileExists(sSrcFileForOCR) Then
                        _tracer.logInfo("using main file as OCR input: {0}", sSrcFileForOCR)
                        bIsMainFile = True
                    End If
                End If
                Dim sTmpFileOCR As String
                ' The archived file is copied to a temp file and decrypted before the searchable
                ' check, so the archive copy is never read directly.
                sTmpFileOCR = m_DataSource.CopyFileFromArchiv(sSrcFileForOCR, Tools.GetTempFile(RAFileHelper.GetFileExtensionLCase(sSrcFileForOCR), "$ea"))
                lstTmpFiles2Kill.AddLast(sTmpFileOCR)
                Decrypt(sTmpFileOCR)
                _tracer.logInfo("file for OCR copied: {0}", sTmpFileOCR)
                Dim bAlreadyOCRd As Boolean = False
                If ggfIsPDF(sTmpFileOCR) Then
                    bAlreadyOCRd = galvolin.common.out.FileConversion.IsPDFTaggedAsSearchable(sTmpFileOCR)
                End If
                If Not bAlreadyOCRd Then
                    _tracer.logInfo("runOCRTaskFor() ...")
                    ' The task receives the Akte, the record ID, the temp path and the main-file
                    ' flag, and its return value becomes the method's result.
                    bReturn = COCRTaskFinishCallback.runOCRTaskFor(Akte.Akte(False), RecordID, sTmpFileOCR, bIsMainFile, True)
                Else
                    ' An input already tagged as searchable creates no task, and the method
                    ' returns False.
                    _tracer.logInfo("{0}: is already tagged as searchable. No OCRTask created.")
                End If
            Else
                _tracer.logErr("No OCR engine at any place found!")
            End If
        Catch ex As Exception
            ' The error is logged here and then rethrown to the caller.
            _tracer.logErr(ex)
            Throw ex
        Finally
            ' Temp copies are always scheduled for deletion, whether a task was started or not.
            For Each sToKill In lstTmpFiles2Kill
                Tools.KillFileSilentlyEvenOnProcessEnd(sToKill)
            Next
            _tracer.funcOut("RecID: {0}, current preview: {1}, OCRTask created and running: {2}", RecordID, sCurrentPreview, bReturn)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' KTV document copy from the archive
    ''' </summary>
    Friend Function ggfKTVDocumentFileNecessary4PDFCreation(sCurrentTmpFile4PDF As String) As String
        Try
            ' Only a file of type KeyTreeVoucher yields a result: the lower-case archive path of
            ' DateinameOrg; any other type, or an error, returns Nothing.
            If RAFileHelper.GetFileType(sCurrentTmpFile4PDF, "") = FileType.KeyTreeVoucher Then
                Return GetFilePath(DateinameOrg, True).ToLower
            End If
        Catch ex As Exception
            _tracer.logErr(ex.ToString)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' create the PDF
    '''    - create the file
    '''    - create the associated PDF file
    ''' </summary>
    ''' <param name="sTmpSrcFile">work file</param>
    ''' <param name="sDestFile">
    ''' can be Nothing. In this case the name is returned by the method
    ''' </param>
    ''' <param name="eTargetType">preview type to create</param>
    ''' <returns>the preview file, can be nothing (see CreatePDFDlg() )</returns>
    ''' <remarks>
    ''' the working file will be modified
    ''' </remarks>
    Friend Function createPDF(sTmpSrcFile As String, sDestFile As String, Optional bCallWithinTheProcess As Boolean = False,
                              Optional eTargetType As PreviewType = PreviewType.PDF) As String
        ' For a KeyTreeVoucher work file, that path is passed to preview creation as the
        ' "sOrigFileName" metadata entry; otherwise the metadata stays Nothing.
        Dim sOrigFileName As String = ggfKTVDocumentFileNecessary4PDFCreation(sTmpSrcFile)
        Dim addMetadata As Dictionary(Of String, String) = Nothing
        If Not String.IsNullOrEmpty(sOrigFileName) Then
            addMetadata = New Dictionary(Of String, String)
            addMetadata.Add("sOrigFileName", sOrigFileName)
        End If
        ' Preview creation is delegated to the data source; when sDestFile is Nothing, the file
        ' name comes back as the return value.
        Return DataSource.CreatePreview(sTmpSrcFile, sDestFile,
                                        eTargetType, bCallWithinTheProcess,
                                        addMetadata)
    End Function

    ''' <summary>
    ''' directly edit the <paramref name="fileToEmbedInto"/>
    ''' </summary>
    Private Sub _EmbedFile(fileToEmbedInto As String, fileToEmbed As String)
        ' Nothing happens if the file to embed is missing, or if the PDF library gives no instance
        ' or one without attachment support.
        If File.Exists(fileToEmbed) Then
            Using pdf As IExistingPDFFileDocument = GeneralPDFLib.CreateExistingPDFFileDocumentInstance
                If pdf IsNot Nothing Then
                    Dim pdfAt = TryCast(pdf, IPDFAttachments)
                    If pdfAt IsNot Nothing Then
                        Dim tmpResult = Tools.GetTempFile(".pdf", "$ea")
                        Try
                            pdf.Open(fileToEmbedInto)
                            Try
                                Dim fa = pdfAt.CreateAttachment
                                ' The attachment ID is built from the record ID, so record 42 gets
                                ' "EAKTE_ID_42"; the attachment is hidden and not printable.
                                fa.UniqueID = $"EAKTE_ID_{RecordID}"
                                fa.FileName = fileToEmbed
                                fa.IsHidden = True
                                fa.IsPrintable = False
                                pdfAt.AddFileAttachment(fa)
                                ' The result is written to a separate temp file, never over the
                                ' file that is still open.
                                pdf.Save(tmpResult)
                            Finally
                                ' The document is closed before the original is deleted, so the
                                ' file is no longer held open by the library.
                                pdf.Close()
                            End Try
                            ' The original is deleted and the temp result moved into its place;
                            ' after a successful move the Finally has nothing left to remove.
                            Global.galvolin.common.out.General.FileSystem.KillFile(fileToEmbedInto, True)
                            File.Move(tmpResult, fileToEmbedInto)
                        Finally
                            Global.galvolin.common.out.General.FileSystem.KillFile(tmpResult, False)
                        End Try
                    End If
                End If
            End Using
        End If
    End Sub

    Private Shared Function _DocumentWithoutDataSource(file As String, ft As FileType) As Boolean
        ' Only word-processing documents and templates are passed to clsStartRaTextverarbeitung;
        ' every other type returns True.
        Select Case ft
            Case FileType.Textverarbeitungsdokument, FileType.Textschablone
                With New clsStartRaTextverarbeitung
                    Return .DocumentWithoutDataSource(file)
                End With
        End Select
        Return True
    End Function

    ''' <param name="ft">the file type</param>
    ''' <remarks>
    ''' the file is not modified
    ''' </remarks>
    Private Shared Function _tryToCreatePDFOnReOrg(file As String, ft As FileType) As Boolean

        ' Cover sheets and accompanying forms never get a PDF here, text documents depend on
        ' _DocumentWithoutDataSource, and every other type, including Email, Fax and TIFF, returns
        ' True.
        Select Case ft
            Case FileType.Begleitformular, FileType.BegleitformularImage, FileType.Deckblatt,
                    FileType.Innendeckblatt, FileType.Verschlussdeckblatt
                Return False
            Case FileType.Textverarbeitungsdokument, FileType.Textschablone
                Return _DocumentWithoutDataSource(file, ft)
            Case FileType.Email, FileType.Fax, FileType.TIFF
                Return True
        End Select
        Return True

    End Function
End Class
End Namespace
