' Moves a document's archive files to the current root and pool paths, and hands out working
' copies of its file as PDF or other formats. During a file-server move, copyFilesDueToFSChange
' copies the main, preview and attribute files to new archive names and sets the migration flag.
' commitFSMitSB or rollbackFSMitSB then removes either the old files or the new copies, and
' neither acts until that flag is set. The GetDMSFile overloads check the trust lock and pick the
' source order for PDFs (the archive, LXB or new creation). They then apply a stamp and XFDF
' annotation layers; GetDMSFile_VorXXX14667 runs preview creation under a system lock and a shared
' task claim.
Imports System.IO

Imports galvolin.common.contracts
Imports galvolin.bu.dms.Exceptions
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.OCR

Imports galvolin.common.ramain
Imports galvolin.common.xptrace


Imports galvolin.bu.dms.Data.GoZips.DMS

Imports galvolin.business.interfaces.Converter
Imports galvolin.central.definitions
Imports galvolin.central.interfaces

Namespace Data


Partial Public Class DMSDocument : Inherits DMSDocumentFields : Implements IDisposable

#Region " Fileserver table migration of files stored from AR to new root- and pool-path during is permissible "

    ''' <summary>
    ''' Called after a successful migration: a throwaway document on the same data source is pointed
    ''' at the old archive paths, flagged deleted, and given the previous outsourcing kind so that
    ''' Delete in ForOutsourceOnly mode removes only those old files. Errors are only logged, so a
    ''' failed cleanup leaves the old files behind without stopping the caller.
    ''' </summary>
    Private Sub commitFSMitSB()

        If __bFSMigrationDone Then

            _tracer.funcIn("{0}", RecordID)

            Try
                Using oDMSDoc As New DMSDocument(Me.DataSource)

                    oDMSDoc.Ausgelagert = __ePrevAuslagerungArt

                    oDMSDoc.Dateiname = __sARMainFile
                    oDMSDoc.DateinameDruck = __sARPrevFile
                    oDMSDoc.Deleted = True

                    oDMSDoc.Delete(DeleteMode.ForOutsourceOnly, False)

                    _tracer.logInfo("Vorherige Dateien und Attributdateien wurden gelöscht!")
                End Using
                _tracer.funcOut("{0}", RecordID)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Undoes copyFilesDueToFSChange by pointing a throwaway document at the destination copies and
    ''' deleting them finally. The main file is set only for non-DD/text documents, matching the
    ''' main-file copy that is skipped for print files.
    ''' </summary>
    Private Sub rollbackFSMitSB()

        If __bFSMigrationDone Then

            _tracer.funcIn("{0}", RecordID)

            Try

                Using oDMSDoc As New DMSDocument(Me.DataSource)


                    If Not IsQuelleDDOrText Then oDMSDoc.Dateiname = __sDestARMainFile
                    oDMSDoc.DateinameDruck = __sDestARPrevFile
                    oDMSDoc.Deleted = True

                    oDMSDoc.FinalDeleteEx(False)

                    _tracer.logInfo("Vorher kopierte Dateien und Attributdateien wurden wieder entfernt!")
                End Using
                _tracer.funcOut("{0}", RecordID)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Prüft ob eine Migration aufgrund eines Umzugs auf einen neuen Dateiserver benötigt wird, da die bereits vorhandenen Pfade
    ''' nicht den aktuellen Rooth/Pool-Pfaden entsprechen.
    ''' </summary>
    ''' <param name="bDruckDatei">Eine Vorschauddatei wird untersucht wenn True</param>
    Friend Function needToMigrate2NewFS(bDruckDatei As Boolean, Optional bUseDDParam As Boolean = False) As Boolean

        ' Default result when none of the checks below finds a mismatch.
        needToMigrate2NewFS = False

        Dim bIsDD As Boolean = bDruckDatei
        ' The caller's bDruckDatei flag only counts when bUseDDParam is True; otherwise the
        ' document's own source decides whether the main file is ignored.
        If Not bUseDDParam Then bIsDD = Me.IsQuelleDDOrText

        Dim bMatchesPattern As Boolean = False
        ' An empty Dateiname leaves bMatchesPattern False, so such a document is always reported
        ' as needing migration.
        If Not String.IsNullOrEmpty(Me.Dateiname) Then
            bMatchesPattern = bIsDD OrElse Me.DataSource.ARFileMatchesCurrentPattern(Me.Dateiname)
        End If
        ' The preview file must also match the current pattern; an empty DateinameDruck is not
        ' checked here.
        If bMatchesPattern AndAlso Not String.IsNullOrEmpty(Me.DateinameDruck) Then
            bMatchesPattern = Me.DataSource.ARFileMatchesCurrentPattern(Me.DateinameDruck)
        End If

        If bMatchesPattern = False Then
            Return True
        End If

        ' Both sides are compared lowercased and trimmed. The pool has its backslashes removed, so
        ' a pool of "\Pool1\" compares as "pool1" against the file's ShortPool part.
        Dim sCurAkte = Akte.ProperAktenSB4FS(True, Nothing, "~~")
        Dim sCurPool = Me.DataSource.sPool.Replace("\", "").ToLower.Trim
        Dim theParts As DataSources.DMSDocumentDataSourceBase.tFileParts

        ' For DD/text documents the main file is not compared, only the preview file below.
        If Not bIsDD Then
            theParts = Me.DataSource.GetDMSFileParts(Me.Dateiname)
            If sCurAkte <> theParts.SB.RANoNothing.ToLower.Trim OrElse
               sCurPool <> theParts.ShortPool.RANoNothing.ToLower.Trim Then
                Return True
            End If
        End If

        If (Not String.IsNullOrEmpty(Me.DateinameDruck)) Then

            theParts = Me.DataSource.GetDMSFileParts(Me.DateinameDruck)
            If sCurAkte <> theParts.SB.RANoNothing.ToLower.Trim OrElse
               sCurPool <> theParts.ShortPool.RANoNothing.ToLower.Trim Then
                Return True
            End If
        End If

    End Function

    Private Function determineDateFor(sARFile As String) As Date

        ' Date.Now is what is returned only if parsing the file parts throws, because the catch
        ' keeps dRet unchanged.
        Dim dRet As Date = Date.Now

        Try
            Dim dd = String.Empty
            Dim mm = String.Empty
            Dim yy = String.Empty

            Dim theParts = Me.DataSource.GetDMSFileParts(sARFile)
            ' For an unrecognised file type the parts stay empty, the text ".." cannot be parsed,
            ' and the insertion date is used instead.
            If theParts.FileType <> DMSFileType.Undefined Then
                dd = theParts.DD : mm = theParts.MM : yy = theParts.YY
            End If
            ' The parts are joined as day.month.year and parsed with the current culture's rules.
            ' For example DD "07", MM "03", YY "21" gives "07.03.21".
            If Not Date.TryParse($"{dd}.{mm}.{yy}", dRet) Then
                dRet = Me.EinfuegeDatum
            End If

        Catch ex As Exception

        End Try

        Return dRet
    End Function

    Private Sub copyFilesDueToFSChange()
        _tracer.funcIn("{0}", RecordID)

        Dim dateOrg As Date

        ' The main file is copied only for non-print documents whose file exists. Otherwise
        ' __sDestARMainFile stays unset and Dateiname is left unchanged below.
        If __bDruckDatei = False AndAlso Not String.IsNullOrEmpty(__sARMainFile) AndAlso Me.DataSource.FileExists(__sARMainFile) Then

            ' The target archive path is derived from the date encoded in the old path, so the
            ' copy lands in the matching dated location under the new root and pool.
            dateOrg = determineDateFor(__sARMainFile)

            __sDestARMainFile = Me.DataSource.GetNewArchivFile(Me, __sARMainFile, dateOrg)
            ' GetNewArchivFile yields a name without extension, so the source file's extension is
            ' appended before copying.
            __sDestARMainFile &= Path.GetExtension(__sARMainFile)
            Me.DataSource.CopyARFileToARPure(__sARMainFile, __sDestARMainFile)
            _tracer.logInfo("{0} -> {1}", __sARMainFile, __sDestARMainFile)
        Else
            _tracer.logInfo("Druckdatei/Datei nicht vorhanden {0} -> nicht verschoben!", __sARMainFile)
        End If

        If Not String.IsNullOrEmpty(__sARPrevFile) AndAlso Me.DataSource.FileExists(__sARPrevFile) Then

            dateOrg = determineDateFor(__sARPrevFile)
            __sDestARPrevFile = Me.DataSource.GetNewArchivFile(Me, __sARPrevFile, dateOrg)
            __sDestARPrevFile &= Path.GetExtension(__sARPrevFile)
            Me.DataSource.CopyARFileToARPure(__sARPrevFile, __sDestARPrevFile)
            _tracer.logInfo("{0} -> {1}", __sARPrevFile, __sDestARPrevFile)
        End If

        ' Attribute files are carried over before the file names are switched, since the export
        ' reads from the document's current state.
        Me.copyAttrFiles()

        ' Only names that were actually copied replace the stored ones, so a missing preview keeps
        ' its old DateinameDruck.
        If Not String.IsNullOrEmpty(__sDestARMainFile) Then Me.Dateiname = __sDestARMainFile
        If Not String.IsNullOrEmpty(__sDestARPrevFile) Then Me.DateinameDruck = __sDestARPrevFile

        ' Set even if nothing was copied; this arms both commitFSMitSB and rollbackFSMitSB.
        __bFSMigrationDone = True
        _tracer.funcOut("{0}", RecordID)
    End Sub

    Private Sub copyAttrFiles()

        Try
            ' Each attribute file is exported to a temporary location and then registered with the
            ' document, which takes it into its data.
            Dim tmpPath = Tools.GetTempFile(Nothing, C_FILE_PREFIX)
            Dim lAttrFiles As List(Of String) = Me.exportAllAttributFilesTo(tmpPath)
            If lAttrFiles.Count > 0 Then
                For Each sAttrFile In lAttrFiles
                    Dim eType As TAttributeFileType = Me.getAttributeFileType(sAttrFile)

                    ' An attribute type that already has a pending temp file is not added again,
                    ' so existing pending changes win over the exported copy.
                    If String.IsNullOrEmpty(Me.getAttributeFileTmp(eType)) Then
                        Me.addAttributeFile(sAttrFile)
                    End If

                    'Das tmp.Datei-/Verzeichnis nach der Übernahme in die DB, ist nicht mehr notwendig.
                    Me.addTempFileToDelete(sAttrFile)
                Next
            End If

        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Flag to force conversion process to run in caller process environemt 
    ''' </summary>
    Public Property RunConvertInTheCallerProcessIfPossible As Boolean

    ''' <summary>
    ''' Erzeugt ein FileCopy des gewünschten Files im Temp-Verzeichnis
    ''' </summary>
    ''' <param name="FileType">Zu erzeugender FileType</param>
    ''' <returns>Filepath zur neuen Datei</returns>
    Public Function GetDMSFile(FileType As FileCopyType) As String
        ' Overload for callers that do not need to know whether the file was embedded.
        Dim bDummy As Boolean = False
        Return GetDMSFile(FileType, bDummy)
    End Function

    Public Function GetDMSFile(FileType As FileCopyType, ByRef fileWasEmbeded As Boolean) As String

        Dim sRet As String = String.Empty
        Dim LXBAktenMan As clsLXBAktenMan = Nothing

        ' Users without the trust position get an exception before any tracing or file work takes
        ' place.
        If Not IsCurrentUserInVertrauensStellung Then

            Throw New VertrauenssperreException("Dieses Dokument wurde durch den Aktensachbearbeiter als vertraulich gesperrt und kann nicht ausgewählt werden.")
        Else

            _theTrace.funcIn(FileType.ToString)

            Try

                ' Stale versions and faulty copies are removed, and file references are corrected,
                ' before any source is asked for the file.
                DeleteAllOlderVersionsAndFaultedCopies()

                OnTheFlyFileRefCorrection()

                Select Case FileType

                    Case FileCopyType.PDF, FileCopyType.PDF_NoNewCreation, FileCopyType.PDF_NoUseOfExternalProgrammsIfPossible,
                         FileCopyType.PDF_WithNoDommyPDF, FileCopyType.PDF_WithNoDummyReorgSpecial,
                         FileCopyType.PDF_WithAnnotations, FileCopyType.PDF_PURE

                        ' When the flag is off, only the archive route below is used.
                        If Tools.ShouldGetDMSFileFromARThenLXB Then
                            ' The new process of 14667:
                            _theTrace.logInfo("Testparameter für xxx Task 14667 mit LXB ist aktiv.")

                            ' LXB-first mode: the archive is tried only when LXB returns nothing
                            ' and ShouldGetDMSFileNoAR is off.
                            If Tools.ShouldGetDMSFileFromLXB Then
                                _theTrace.logInfo("1. Versuch: PDF aus LXB")
                                LXBAktenMan = New clsLXBAktenMan(Me.Akte)
                                sRet = LXBAktenMan.getDMSFile(Me.RecordID)
                                If String.IsNullOrEmpty(sRet) AndAlso Tools.ShouldGetDMSFileNoAR = False Then
                                    _theTrace.logInfo("2. Versuch: PDF aus AR")
                                    sRet = GetDMSFile_VorXXX14667(FileType, fileWasEmbeded)

                                End If
                            Else
                                _theTrace.logInfo("1. Versuch: PDF aus AR")
                                ' Archive-first mode asks with PDF_NoNewCreation, so no PDF is
                                ' generated before LXB has had a chance to supply one.
                                sRet = GetDMSFile_VorXXX14667(FileCopyType.PDF_NoNewCreation, fileWasEmbeded)

                                If String.IsNullOrEmpty(sRet) Then
                                    _theTrace.logInfo("2. Versuch: PDF aus LXB")
                                    LXBAktenMan = New clsLXBAktenMan(Me.Akte)
                                    sRet = LXBAktenMan.getDMSFile(Me.RecordID)

                                    ' Generation with the requested type is the last resort,
                                    ' skipped when the caller asked for PDF_NoNewCreation itself.
                                    If String.IsNullOrEmpty(sRet) AndAlso FileType <> FileCopyType.PDF_NoNewCreation Then
                                        _theTrace.logInfo("Fallback: PDF ggf. Erstellen")
                                        sRet = GetDMSFile_VorXXX14667(FileType, fileWasEmbeded)
                                    End If
                                End If
                            End If

                        Else
                            ' The old working process:
                            _theTrace.logInfo("Originalverhalten vor xxx Task 14667")
                            sRet = GetDMSFile_VorXXX14667(FileType, fileWasEmbeded)
                        End If

                        ' A stamp and annotation layers are applied to whichever source produced
                        ' the file, including an empty result.
                        setStampOnPDFIfNecessary(sRet)
                        AddAnnotationsLayerToPdfFile(FileType, sRet)


                    Case Else
                        fileWasEmbeded = False
                        _theTrace.logInfo("kein PDF wird gefordert.")

                        sRet = _GetDMSFile_Default_(FileType)

                End Select

            Catch ex As Exception
                ' Exceptions other than the trust lock are only logged, so callers receive
                ' whatever sRet held at that point, often empty.
                _theTrace.logErr(ex)
            Finally
                ' The LXB manager is created only on the LXB routes, so it is disposed only when
                ' one of them ran.
                If LXBAktenMan IsNot Nothing Then
                    LXBAktenMan.Dispose()
                End If
            End Try

        End If
        _theTrace.funcOut("{0}: {1}", FileType.ToString, sRet)
        Return sRet.FirstLetterToLower
    End Function

    Public Function GetPDFFile(pdfAttrTypes() As TAttributeFileType) As String
        ' The unannotated PDF is fetched, and only the requested attribute types are then merged
        ' into it.
        Dim sRet = Me.GetDMSFile(FileCopyType.PDF_PURE)
        Return mergePDFWithXFDF(sRet, pdfAttrTypes)
    End Function

    Private Function mergePDFWithXFDF(sPDFFile As String, pdfAttrTypes As TAttributeFileType()) As String
        ' Merging is skipped for a missing file or an empty type list, and the path is returned as
        ' given. Otherwise the XFDF data is written into the same file path.
        If Not String.IsNullOrEmpty(sPDFFile) AndAlso System.IO.File.Exists(sPDFFile) _
           AndAlso pdfAttrTypes IsNot Nothing AndAlso pdfAttrTypes.Length > 0 Then

            Me.mergeXFDFAttrFilesTo(Me, sPDFFile, pdfAttrTypes, sPDFFile)
        End If
        Return sPDFFile
    End Function

    Private Sub AddAnnotationsLayerToPdfFile(requestedFileType As FileCopyType, pdfFileToSubstitute As String)

        ' PDF_PURE never receives annotations. PDF_WithAnnotations always does. Other PDF types
        ' get them only when the data source has no "LXBCreator" property and
        ' ApplyXFDFAttrFilePerDefault is set.
        If requestedFileType <> FileCopyType.PDF_PURE Then
            If (requestedFileType = FileCopyType.PDF_WithAnnotations) OrElse (Me.DataSource.GetProperty("LXBCreator") Is Nothing) Then

                If (requestedFileType = FileCopyType.PDF_WithAnnotations) OrElse DMSSettings.ApplyXFDFAttrFilePerDefault Then
                    ' The merge writes into the file in place; the returned path is the same one
                    ' passed in.
                    pdfFileToSubstitute = Me.mergePDFWithXFDF(pdfFileToSubstitute, Me.AllPublicXFDFAttributeTypes.ToArray)
                End If
            End If
        End If
    End Sub

    Public Function GetDMSFile(FileType As FileCopyType, newFileNameWithoutExtension As String) As String
        ' Overload for callers that do not need the embedded flag.
        Dim bDummy As Boolean = False
        Return GetDMSFile(FileType, newFileNameWithoutExtension, bDummy)
    End Function

    Public Function GetDMSFile(FileType As FileCopyType, newFileNameWithoutExtension As String, ByRef fileWasEmbeded As Boolean) As String

        oTrace.Trace(XPtraceSysDebug.Debug2, "GetDMSFile(2)", FileType.ToString & " " & newFileNameWithoutExtension)
        oTrace.Trace(XPtraceSysDebug.Debug2, "GetDMSFile(2)", "Bemerkung: " & Bemerkung)

        Dim sRet As String
        Dim sNewFileName As String = Nothing

        Try

            ' An existing file at the given path is returned as-is, except for DD/text and Excel
            ' documents, which are always fetched fresh.
            If IO.File.Exists(newFileNameWithoutExtension) AndAlso (Not IsQuelleDDOrText) AndAlso (Quelle <> EnumQuelle.Excel) Then

                sNewFileName = newFileNameWithoutExtension
                sRet = newFileNameWithoutExtension
            Else

                Dim sDMSFile As String = GetDMSFile(FileType, fileWasEmbeded)

                ' A PNG series comes back as its first page, named base.#start-end.ext; every page
                ' of the series is moved.
                If FileType = FileCopyType.PNG_Serie Then

                    If Not String.IsNullOrEmpty(sDMSFile) AndAlso IO.File.Exists(sDMSFile) Then

                        Dim sFileExtention = IO.Path.GetExtension(sDMSFile)
                        ' Example: "base.#1-5.png" splits into "base" and "#1-5". The "#" is
                        ' stripped, giving pages 1 to 5, and each "base.#i-5.png" is moved to
                        ' "<new name>.#i-5".
                        Dim sFileMembers = IO.Path.GetFileNameWithoutExtension(sDMSFile).Split("."c)
                        Dim sSerienMembers = sFileMembers(1).Split("-"c)
                        Dim iStartSerie = sSerienMembers(0).Substring(1).RAToInteger(0)
                        Dim iEndSerie = sSerienMembers(1).RAToInteger(-1)
                        For i = iStartSerie To iEndSerie

                            Dim sNewFile = Me.MoveFileToNewPath(IO.Path.GetDirectoryName(sDMSFile).CombinePath($"{sFileMembers(0)}.#{i}-{iEndSerie}{sFileExtention}"),
                                                                $"{newFileNameWithoutExtension}.#{i}-{iEndSerie}")
                            ' Only the first moved page is returned as the result.
                            If String.IsNullOrEmpty(sNewFileName) Then sNewFileName = sNewFile
                        Next
                    End If

                Else
                    sNewFileName = Me.MoveFileToNewPath(sDMSFile, newFileNameWithoutExtension)
                End If

                sRet = sNewFileName.FirstLetterToLower
            End If

        Catch ex As Exception
            ' Unlike the single-argument route, failures here are reported and rethrown.
            Tools.ErrorMessage(ex, True)
            Throw

        Finally
            oTrace.Trace(XPtraceSysDebug.Debug4, "GetDMSFile(2)", sNewFileName)
        End Try

        Return sRet
    End Function

    Public Function ForceCreateNewPreviewFile() As String

        _tracer.funcIn("RecID: {0}", Me.RecordID)

        Dim sDMSFileFullName As String = String.Empty

        Try
            ' An existing preview file is regenerated with force. Without one, creation runs
            ' normally and is skipped if a PDF already exists.
            Dim sPreviewFile As String = CheckForFile(Me.DateinameDruck)

            Dim bEmbeded As Boolean = False
            If Not String.IsNullOrEmpty(sPreviewFile) Then

                _tracer.logInfo("Renewing current preview file: {0}", sPreviewFile)
                sDMSFileFullName = GetDMSFile_VorXXX14667(FileCopyType.PDF, bEmbeded, True)
                _tracer.logInfo("New preview file: {0}", sDMSFileFullName)
            Else
                sDMSFileFullName = GetDMSFile_VorXXX14667(FileCopyType.PDF, bEmbeded, False)

            End If

        Catch ex As Exception
            _tracer.logErr(ex)
            Throw
        End Try

        _tracer.funcOut("RecID: {0}, {1}", Me.RecordID, sDMSFileFullName)
        Return sDMSFileFullName

    End Function

    Private Function GetDMSFile_VorXXX14667(FileType As FileCopyType, ByRef fileWasEmbeded As Boolean, Optional bForceCreate As Boolean = False) As String

        ' The system lock on the data source serialises preview creation for this document.
        Using oSysLck As New DataSources.MySysLock(Me.DataSource)

            Dim oTake As clsPreviewCreationTask = Nothing
            Dim bAmIOwner As Boolean = False

            ' A creation task is registered only when forced or when no PDF exists yet, and only
            ' then does this call own the cleanup in Finally.
            If bForceCreate OrElse Not hasPDFFile() Then
                bAmIOwner = True
                oTake = New clsPreviewCreationTask()
                oTake.pctAddNewTaskOnDispatch(Me.RecordID, False)
                ' When pctNextNewTaskToDispatch returns -1, this process tries to take over the
                ' task for this record itself, passing 60 as a limit.
                If oTake.pctNextNewTaskToDispatch() = -1 Then
                    If oTake.tryToTakeOverTask(Me.RecordID, 60) Then
                        ' The callback for preview calulation did not modify DateinamnDruck, therefore a refresh of this
                        ' property and the underlying DMSDocumentFields info is required
                        Me.actualizeFileProperty()
                    End If
                End If
            End If

            Try
                Select Case FileType
                    Case FileCopyType.PDF, FileCopyType.PDF_WithAnnotations, FileCopyType.PDF_PURE
                        ' Every branch returns from inside the Try, so Finally completes the task
                        ' before the value leaves, and the lock is released after that.
                        Return _GetDMSFile_PDF_(False, fileWasEmbeded, bForceCreate)

                    Case FileCopyType.PDF_WithNoDommyPDF
                        Return _GetDMSFile_PDF_WithNoDummy(Nothing, fileWasEmbeded, bForceCreate)

                    Case FileCopyType.PDF_WithNoDummyReorgSpecial
                        Return _GetDMSFile_PDF_WithNoDummy(AddressOf Me._tryToCreatePDFOnReOrg, fileWasEmbeded, bForceCreate)

                    Case FileCopyType.PDF_NoUseOfExternalProgrammsIfPossible
                        Return _GetDMSFile_PDF_(True, fileWasEmbeded, bForceCreate)

                    Case Else
                        fileWasEmbeded = False
                        Return _GetDMSFile_Default_(FileType)
                End Select

            Catch ex As Exception
                _tracer.logErr(ex)
            Finally
                If bAmIOwner Then

                    ' The task is marked complete even when creation failed, so other processes do
                    ' not wait on it.
                    oTake.pctCompleteNewTaskToDispatch(Me.RecordID, True)
                    oTake = Nothing

                    ' For now issue preview OP directly only in the new routine!
                    If OCRNeedCheckDone = False AndAlso COCRTaskFinishCallback.UseNewRoutine Then
                        updateDocumentAfterPreviewOP(Me, True)
                    End If

                End If
            End Try
        End Using

        ' Reached only when an exception was logged above.
        Return String.Empty

    End Function

    Friend ReadOnly Property UseOcrOnSavingDocument As Boolean
        Get
            ' Per-instance cache of the global settings: 0 = not read yet, 1 = OCR off, 2 = OCR
            ' on, so the INI is read once per document object.
            Static s_bUseOcr As Integer = 0
            If s_bUseOcr = 0 Then
                s_bUseOcr = 1
                ' OCR on save needs SaveDocumentsSearchable set to 1 and SaveToEakte not set to
                ' "0"; a missing SaveToEakte key counts as "1".
                If RARuntime.Instance.RAGetProfileInteger("E-Akte", "SaveDocumentsSearchable", 0,
                                                          Main.Settings.IniName_GlobalINI_Hauptpool) = 1 AndAlso
                   RARuntime.Instance.RAGetProfile("E-Akte", "SaveToEakte", "1", Main.Settings.IniName_GlobalINI_Hauptpool) _
                   .Equals("0") = False Then

                    s_bUseOcr = 2
                End If
            End If

            Dim bUseOCR As Boolean = s_bUseOcr = 2
            If bUseOCR Then

                ' The ExcludeDocsWithGraphics setting is read on every call; when it is set to
                ' anything other than "0", the document's source decides through mayUseOCR4Quelle.
                If RARuntime.Instance.RAGetProfile("E-Akte", "ExcludeDocsWithGraphics", "0", Main.Settings.IniName_GlobalINI_Hauptpool) _
                    .Equals("0") = False Then

                    bUseOCR = mayUseOCR4Quelle(Me.Quelle)
                End If
            End If
            Return bUseOCR
        End Get
    End Property

    Friend Shared Function mayUseOCR4Quelle(eQuelle As EnumQuelle) As Boolean

        ' Sources created within the application (prints, drafts, notes, letters) return False.
        ' Incoming, scanned and imported sources return True, as does any value not listed.
        Select Case eQuelle
            Case EnumQuelle.Ausdruck, EnumQuelle.WebAkteText, EnumQuelle.KTV_Archiviert, EnumQuelle.Word_Archiviert,
                 EnumQuelle.OpenOffice_Archiviert,
                 EnumQuelle.Memo_Kurznotizen, EnumQuelle.Archivierungsübersicht, EnumQuelle.Aktennotiz,
                 EnumQuelle.KTV_Druckdatei, EnumQuelle.Word_Druckdatei, EnumQuelle.OpenOffice_Druckdatei, EnumQuelle.Insolvenz_Druckdatei,
                 EnumQuelle.Briefdatei_Neu, EnumQuelle.Briefdatei_Gedruckt, EnumQuelle.Briefdatei_Gelesen,
                 EnumQuelle.WDM, EnumQuelle.Audio, EnumQuelle.Word_Entwurf_PDF, EnumQuelle.KTV_Entwurf_PDF, EnumQuelle.KTV_Entwurf_Text,
                 EnumQuelle.Word_Entwurf_Text,
                 EnumQuelle.Word_Entwurf_PDF_Text, EnumQuelle.KTV_Entwurf_PDF_Text, EnumQuelle.Word_Endfassung_PDF_Text, EnumQuelle.KTV_Endfassung_PDF_Text,
                 EnumQuelle.TelefonNotiz, EnumQuelle.Direktdruck_PDF, EnumQuelle.Memo_ENachricht,
                 EnumQuelle.OpenOffice_Entwurf_PDF, EnumQuelle.OpenOffice_Entwurf_Text, EnumQuelle.OpenOffice_Entwurf_PDF_Text,
                 EnumQuelle.OpenOffice_Endfassung_PDF_Text,
                 EnumQuelle.Terminevorblatt
                Return False

            Case EnumQuelle.Fax_Eingang, EnumQuelle.Scan, EnumQuelle.LostAndFound, EnumQuelle.Datei, EnumQuelle.Scan2, EnumQuelle.EMail_oder_EMailAnlage,
                 EnumQuelle.EingefügteDatei, EnumQuelle.ERVuSig, EnumQuelle.ERVSig1, EnumQuelle.ERVSig2, EnumQuelle.AdobePDF, EnumQuelle.Eingang_beA, EnumQuelle.Eingang_beA_KSW,
                 EnumQuelle.Insolvenz_Archiviert, EnumQuelle.LotusNotes,
                 EnumQuelle.Gerichtsbriefkasten, EnumQuelle.SMS, EnumQuelle.Excel, EnumQuelle.RAE_Post, EnumQuelle.RAE_Post_Anlage,
                 EnumQuelle.Lesebestaetigung, EnumQuelle.Empfangsbestaetigung, EnumQuelle.Sendebestaetigung, EnumQuelle.Empfangsbekenntnis,
                 EnumQuelle.EVS, EnumQuelle.SuperCheck
                Return True

            Case Else
                Return True
        End Select

    End Function

End Class

End Namespace
