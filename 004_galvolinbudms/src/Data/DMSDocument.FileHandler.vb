' Resolves a document's stored files (original name Dateiname, print/preview name DateinameDruck)
' to a decrypted temporary copy, optionally turned into a preview or PDF. _GetDMSFile_Default_
' picks the source file per FileCopyType while holding a MySysLock, then copies it from the
' archive or file system and passes it to GetPreviewFile where needed. _GetDMSFile_PDF_ wraps
' _GetDMSFile_PDF_WithNoDummy and falls back to a substitute PDF; the latter prefers an up-to-date
' PDF preview, else converts the original and stores the result as the new preview. GetFileCopy is
' the shared copy-and-decrypt step, and actualizeFileProperty lets the PDF path retry once after
' re-reading the record's file names.
Imports System.IO
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.out
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.xptrace

Namespace Data

Partial Public Class DMSDocument
    Inherits DMSDocumentFields

    ''' <summary>
    ''' Returns a path for the requested FileCopyType, or an empty string when no file exists;
    ''' errors are reported through ErrorMessage and rethrown.
    ''' </summary>
    Private Function _GetDMSFile_Default_(ByVal FileType As FileCopyType) As String
        Dim sDateiname As String = String.Empty
        Dim File As String = String.Empty
        Dim ft As galvolin.common.ramain.FileType = Nothing
        Trace(oTrace, XPtraceSysDebug.Xpf, "GetDMSFile", [Enum].GetName(FileType.GetType, FileType) & " " & Dateiname & " Bemerkung:" & Bemerkung)

        Try
            Using New MySysLock(DataSource)
                Select Case FileType
                    ' PDF-like requests prefer the print file; an existing print copy is returned
                    ' at once only when it is a PDF no older than the original, or when the
                    ' request forbids new creation.
                    Case FileCopyType.PDF, FileCopyType.Preview, FileCopyType.PDF_NoNewCreation, FileCopyType.PDF_NoUseOfExternalProgrammsIfPossible, FileCopyType.PDF_WithAnnotations, FileCopyType.PDF_PURE
                        File = CheckForFile(DateinameDruck)
                        If String.IsNullOrEmpty(File) Then
                            File = CheckForFile(Dateiname)
                        Else
                            ' If the print file or the original is missing here, File keeps the
                            ' print-file path and only the extension check below can replace it.
                            If m_DataSource.FileExists(File) And m_DataSource.FileExists(Dateiname) Then
                                File = GetFileCopy(File, ft)

                                ' Stale or non-PDF preview: for
                                ' PDF_NoUseOfExternalProgrammsIfPossible the temporary copy is
                                ' kept so the extension check can accept it; every other type
                                ' drops it and falls back to the original below.
                                If FileType <> FileCopyType.PDF_NoNewCreation AndAlso (ft <> galvolin.common.ramain.FileType.PDF OrElse Not DataSource.IsFirstFileOlderThanSecond(Dateiname, File)) Then
                                    sDateiname = String.Empty
                                    If FileType <> FileCopyType.PDF_NoUseOfExternalProgrammsIfPossible Then File = String.Empty
                                Else
                                    sDateiname = File
                                    Return File
                                End If
                            End If

                            ' Only these extensions are usable as a preview source; anything else,
                            ' including an empty File whose extension is empty, switches to the
                            ' original file.
                            Select Case RAFileHelper.GetFileExtensionLCase(File)
                                Case ".pdf", ".tif", ".html", ".emessage", ".htm", ".txt"
                                Case Else
                                    File = CheckForFile(Dateiname)
                            End Select
                        End If

                    ' Original-type requests use the original first and fall back to the print
                    ' file.
                    Case FileCopyType.OrgFileCopy, FileCopyType.Original, FileCopyType.OrgFileCopy_WithSignature
                        File = CheckForFile(Dateiname)
                        If File.IsEmpty Then File = CheckForFile(DateinameDruck)
                    Case FileCopyType.ArchivFile
                        File = CheckForFile(Dateiname)
                        ' An original that is not in the archive is rejected here; the print-file
                        ' fallback on the next line is not checked against the archive.
                        If File.IsNotEmpty AndAlso Not m_DataSource.IstImArchiv(File) Then File = String.Empty
                        If File.IsEmpty Then File = CheckForFile(DateinameDruck)
                        If File.IsEmpty Then
                            Return String.Empty
                        End If
                    Case FileCopyType.OrgFileNonCopy
                        ' For these documents the file is decrypted at its resolved location, or
                        ' as an archive copy, and returned without the generic copy step below; a
                        ' missing file leaves File empty and falls through to the default path.
                        If IsQuelleDDOrText Then
                            If Not m_DataSource.FileExists(Dateiname) Then
                                Exit Select
                            Else
                                If m_DataSource.IstImArchiv(Dateiname) Then
                                    File = m_DataSource.CopyFileFromArchiv(Dateiname, Tools.GetTempFile(RAFileHelper.GetFileExtensionLCase(Dateiname), "$ea"))
                                Else
                                    File = GetFilePath(Dateiname, True)
                                End If
                                Me.Decrypt(File)
                                sDateiname = File
                                Return File
                            End If
                        End If
                        File = CheckForFile(Dateiname)
                        If File.IsEmpty Then File = CheckForFile(DateinameDruck)
                End Select
            End Using

            ' The lock is released by now; with nothing found, the original's path is used so the
            ' existence check below decides.
            If File.IsEmpty Then File = GetFilePath(Dateiname, False)
            File = GetFilePath(File, True)

            If m_DataSource.FileExists(File) Then
                Dim strFileExt = RAFileHelper.GetFileExtensionLCase(File)
                Dim TempFileCopyOfOrg5 As String = String.Empty

                ' Without an extension, the type is detected from the file and mapped to an
                ' extension so the temporary copy carries one.
                If strFileExt.IsEmpty() Then
                    strFileExt = RAFileHelper.GetFileExtension(RAFileHelper.GetFileType(File, ""))
                End If

                Dim TempFile1 As String = Tools.GetTempFile(strFileExt, "$ea")

                Dim rgRet As IEnumerable(Of String)

                ' Original requests make no temporary copy, so the decrypt and return below work
                ' on the stored path itself.
                If FileType = FileCopyType.Original Then
                    If m_DataSource.EnsureFileCanBeAccessed(File) Then
                        TempFileCopyOfOrg5 = File
                    Else
                        TempFileCopyOfOrg5 = String.Empty
                    End If
                ElseIf m_DataSource.IstImArchiv(File) Then
                    ' Signed archive copies may yield several files; each is decrypted and the
                    ' first is returned, skipping preview generation.
                    If FileType = FileCopyType.OrgFileCopy_WithSignature Then
                        rgRet = Me.CopyFromArchiveWithSignature(File, TempFile1).ToArray()

                        If rgRet IsNot Nothing AndAlso rgRet.Any() Then
                            For Each fl As String In rgRet
                                TempFileCopyOfOrg5 = fl
                                Decrypt(TempFileCopyOfOrg5)
                            Next
                        End If

                        Return rgRet?.FirstOrDefault()
                    Else
                        TempFileCopyOfOrg5 = m_DataSource.CopyFileFromArchiv(File, TempFile1)
                    End If
                Else
                    TempFileCopyOfOrg5 = RAFileHelper.CopyFile(File, TempFile1)
                End If

                If Not String.IsNullOrEmpty(TempFileCopyOfOrg5) Then
                    Me.Decrypt(TempFileCopyOfOrg5)
                    Select Case FileType
                        ' Preview types hand the decrypted copy to GetPreviewFile; when it yields
                        ' a different file, the intermediate copy is deleted.
                        Case FileCopyType.PDF, FileCopyType.Preview, FileCopyType.TIF, FileCopyType.PNG_Serie, FileCopyType.PDF_NoUseOfExternalProgrammsIfPossible, FileCopyType.PDF_PURE
                            sDateiname = GetPreviewFile(FileType, TempFileCopyOfOrg5).RANoNothing
                            If TempFileCopyOfOrg5.IsNotEmpty AndAlso Not sDateiname.Equals(TempFileCopyOfOrg5) Then KillFileSilentlyEvenOnProcessEnd(TempFileCopyOfOrg5)
                        Case FileCopyType.PDF_NoNewCreation
                            ' PDF_NoNewCreation returns the copy only if its content is PDF;
                            ' otherwise it is deleted and an empty string is returned.
                            If RAFileHelper.GetFileType(TempFileCopyOfOrg5, "") = galvolin.common.ramain.FileType.PDF Then
                                sDateiname = TempFileCopyOfOrg5
                            Else
                                KillFileSilentlyEvenOnProcessEnd(TempFileCopyOfOrg5)
                            End If
                        Case Else
                            sDateiname = TempFileCopyOfOrg5
                    End Select
                End If
            Else
                Trace(oTrace, "sReturnFile", "Keine Datei vorhanden")
                sDateiname = String.Empty
            End If

        Catch ex As Exception
            ErrorMessage(ex, True)
            Throw
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.XpfResult) Then
                Trace(oTrace, "GetDMSFile", sDateiname)
            End If
        End Try

        Return sDateiname
    End Function

    ''' <summary>
    ''' Returns a PDF for the document, or an empty string when none can be produced; fileChecker
    ''' decides whether a conversion is attempted, and fileWasEmbeded reports a substitute PDF that
    ''' carries the original as an attachment.
    ''' </summary>
    Private Function _GetDMSFile_PDF_WithNoDummy(fileChecker As Func(Of String, galvolin.common.ramain.FileType, Boolean), ByRef fileWasEmbeded As Boolean, Optional bForceCreate As Boolean = False) As String
        Dim sDateiname As String = String.Empty
        Dim File As String = String.Empty
        Dim ftCopyOrg As FileType = Nothing
        Dim PreviewFileCopy As String = Nothing

        ' Collects temporary copies deleted in Finally; files handed back to the caller are never
        ' added here.
        Dim filesToKill As LinkedList(Of String) = New LinkedList(Of String)

        Trace(oTrace, XPtraceSysDebug.Xpf, "_GetDMSFile_PDF_WithNoDummy", Dateiname & " Bemerkung:" & Bemerkung)

        Try

            fileWasEmbeded = False

            ' Files whose extension matches the non-indexable patterns get no PDF at all.
            If Path.GetExtension(Dateiname).Contains(galvolin.bu.dms.Data.Fulltext.FulltextQueue._NonIndexableFileExtensionPatterns, StringExtensions.SearchCriterion.WildcardMatch, StringComparison.InvariantCultureIgnoreCase) Then
                Trace(oTrace, "_GetDMSFile_PDF_WithNoDummy", "NonIndexable: " & Dateiname)
                Return String.Empty
            End If

            ' Behind this development switch, a PDF original with no print file and an existing
            ' file is returned directly instead of going through the loop below.
            If Tools.IstInEntwicklung("#70378") Then
                ' Signed documents keep their original untouched; a copy is saved as the print
                ' file through a separately locked record.
                If Me.Signiert Then
                    If Me.ggfIsPDF(Me.Dateiname) AndAlso String.IsNullOrEmpty(Me.DateinameDruck) AndAlso Not String.IsNullOrEmpty(CheckForFile(Me.Dateiname)) Then
                        PreviewFileCopy = GetFileCopy(Me.Dateiname, ftCopyOrg)
                        SaveACopyOfOrigAsPreview(PreviewFileCopy)
                        Trace(oTrace, "_GetDMSFile_PDF_WithNoDummy", "Signiert, return copy: " & Me.DateinameDruck)
                        Return PreviewFileCopy
                    End If
                Else
                    If Me.ggfIsPDF(Me.Dateiname) AndAlso String.IsNullOrEmpty(Me.DateinameDruck) AndAlso Not String.IsNullOrEmpty(CheckForFile(Me.Dateiname)) Then
                        ' Unsigned PDFs simply reuse the original as their print file, and the
                        ' record is updated to match.
                        Me.DateinameDruck = Me.Dateiname
                        updateDocumentAfterPreviewOP(Me, False)
                        PreviewFileCopy = GetFileCopy(Me.DateinameDruck, ftCopyOrg)
                        Trace(oTrace, "_GetDMSFile_PDF_WithNoDummy", "Signiert, return copy: " & Me.DateinameDruck)
                        Return PreviewFileCopy
                    End If
                End If
            End If

            ' At most two passes: a second one runs only when actualizeFileProperty finds that the
            ' stored record holds different file names than this instance.
            For i As Integer = 0 To 1
                Dim ft As FileType = Nothing
                File = CheckForFile(Me.DateinameDruck)

                If Not String.IsNullOrEmpty(File) Then
                    File = Me.GetFileCopy(File, ft)

                    If ft.Equals(galvolin.common.ramain.FileType.PDF) Then
                        If m_DataSource.FileExists(Me.Dateiname) Then

                            ' A PDF preview is returned unless creation is forced or the original
                            ' is not older than it; a stale preview is discarded and ft is cleared
                            ' so the original is used.
                            If bForceCreate OrElse Not Me.DataSource.IsFirstFileOlderThanSecond(Me.Dateiname, File) Then
                                filesToKill.AddLast(File)
                                ft = Nothing
                            Else
                                Return File
                            End If
                        Else
                            Return File
                        End If
                    ElseIf ft.Equals(galvolin.common.ramain.FileType.Word) Then
                        filesToKill.AddLast(File)
                        If m_DataSource.FileExists(Me.Dateiname) Then
                            If bForceCreate OrElse Not Me.DataSource.IsFirstFileOlderThanSecond(Me.Dateiname, File) Then
                                ft = Nothing
                            Else
                                PreviewFileCopy = File
                                filesToKill.AddLast(PreviewFileCopy)
                            End If
                        Else
                            PreviewFileCopy = File
                            filesToKill.AddLast(PreviewFileCopy)
                        End If
                    Else
                        ft = Nothing
                        filesToKill.AddLast(File)
                        File = String.Empty
                    End If

                End If

                ' No usable preview: copy the original; a PDF original is returned as is, anything
                ' else becomes the conversion source.
                If ft = Nothing Then
                    PreviewFileCopy = CheckForFile(Me.Dateiname)

                    If Not String.IsNullOrEmpty(PreviewFileCopy) Then
                        PreviewFileCopy = GetFileCopy(PreviewFileCopy, ftCopyOrg)
                    End If

                    If ftCopyOrg.Equals(galvolin.common.ramain.FileType.PDF) Then
                        Return PreviewFileCopy
                    Else
                        filesToKill.AddLast(PreviewFileCopy)

                        ' The copy is still used for conversion after the loop; the kill list only
                        ' removes it in Finally.
                        If actualizeFileProperty() Then Continue For Else Exit For
                    End If
                End If

                ' Carries the Word type forward so the conversion check below knows the source
                ' format.
                ftCopyOrg = ft
            Next

            If Not String.IsNullOrEmpty(PreviewFileCopy) Then

                Using dmsFile = New MyFile(PreviewFileCopy)

                    ' Unsupported source types produce no PDF, leaving sDateiname empty.
                    If galvolin.common.out.FileConversion.ConversionSupported(ftCopyOrg, PreviewType.PDF) Then
                        If fileChecker IsNot Nothing Then
                            If fileChecker(dmsFile.File, ftCopyOrg) Then
                                sDateiname = Me.createPDF(dmsFile.File, Tools.GetTempFile(".pdf", "$ea"), Me.RunConvertInTheCallerProcessIfPossible, PreviewType.PDF)
                            Else
                                sDateiname = Tools.GetTempFile(".pdf", "$ea")
                                ' Substitute PDF when fileChecker rejects the file: a notice page
                                ' with the original embedded.
                                sDateiname = ExternCalls.createErsatzPDF(Me, "Das Dokument kann nicht ins PDF-Format konvertiert werden. Das Originaldokument befindet sich als Anlage in dieser PDF-Datei.", sDateiname)

                                ' The original is copied into a private temporary folder under the
                                ' document's own file name so the attachment keeps that name; the
                                ' folder is removed, or scheduled for removal at process end if
                                ' deletion fails.
                                Dim pathIsolate = Global.galvolin.common.out.General.FileSystem.GetTempDir(".GetPDFwND", "")

                                Try
                                    Dim fl As String = StringExtensions.CombinePath(pathIsolate, Path.GetFileName(Dateiname))
                                    RAFileHelper.CopyFile(dmsFile.File, fl)
                                    _EmbedFile(sDateiname, fl)
                                    fileWasEmbeded = True
                                Finally
                                    Try
                                        Directory.Delete(pathIsolate, True)
                                    Catch ex As Exception
                                        Global.galvolin.common.out.General.FileSystem.KillDirectoryOnProcessEnd(pathIsolate)
                                    End Try
                                End Try
                            End If
                        Else
                            sDateiname = Me.createPDF(dmsFile.File, Tools.GetTempFile(".pdf", "$ea"), Me.RunConvertInTheCallerProcessIfPossible, PreviewType.PDF)
                        End If
                    End If

                End Using

                If Not String.IsNullOrEmpty(sDateiname) Then
                    Dim cea As New DMSDocumentChangedEventArgs(Me)
                    ' Listeners may cancel; cancelled results and substitutes with an embedded
                    ' original are returned but never stored as the new preview.
                    RaiseEvent PreviewFileGenerated(Me, cea)

                    If Not cea.Cancel AndAlso Not fileWasEmbeded Then
                        SetNewPreviewForDD(sDateiname)
                    End If
                End If
            Else
                Trace(oTrace, "sReturnFile", "Keine Datei vorhanden")
            End If

            Return sDateiname

        Catch ex As Exception
            ErrorMessage(ex, True)
            Throw
        Finally
            For Each s As String In filesToKill
                If Not String.IsNullOrEmpty(s) Then
                    KillFileSilentlyEvenOnProcessEnd(s)
                End If
            Next

            If oTrace.RADebugFlag(XPtraceSysDebug.XpfResult) Then
                Trace(oTrace, "_GetDMSFile_PDF_WithNoDummy", sDateiname)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Stores the given temporary copy as the print file of a freshly loaded instance of this
    ''' record, then copies the saved names back to this instance.
    ''' </summary>
    Private Sub SaveACopyOfOrigAsPreview(TempFileCopyOfOrg As String)

        Using doc = New DMSDocument(Me.DataSource)
            doc.RecordID = Me.RecordID

            If doc.Lock(_LOCK_TIMEOUT_MILLISECONDS) Then
                Try
                    ' Aborts silently if the record cannot be reloaded under the same ID, or is
                    ' marked deleted.
                    If doc.Load(Me.RecordID) <> Me.RecordID Then
                        Exit Sub
                    End If

                    If doc.Deleted Then
                        DMSDocument._tracer.logInfo("Problem: Das Dokument {0} wurde als gelöscht markiert!!!", doc.RecordID)
                        Exit Sub
                    End If

                    With doc
                        ' The print-file field is initialised to a name beside the original, e.g.
                        ' Brief.pdf becomes Brief#cos.pdf in the same folder, before the temporary
                        ' copy is assigned and saved.
                        ._objDateinameDruck.Initialize(StringExtensions.CombinePath(Path.GetDirectoryName(Me.Dateiname), Path.GetFileNameWithoutExtension(Me.Dateiname) & "#cos.pdf"))

                        .DateinameDruck = TempFileCopyOfOrg
                        .Save(False, True, False)
                        Me.Dateiname = .Dateiname
                        Me.DateinameDruck = .DateinameDruck
                    End With
                Finally
                    doc.Unlock()
                End Try
            Else
                ' Without the lock nothing is written and the caller gets an exception.
                Throw New RADMSException($"RecID: {Me.RecordID} Locking record failed, record not updated")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Like _GetDMSFile_PDF_WithNoDummy without a file checker, but returns a substitute PDF with a
    ''' notice when no PDF results; a failure while building the substitute is reported and an empty
    ''' string is returned.
    ''' </summary>
    Private Function _GetDMSFile_PDF_(ByVal DoNotUseExternalConvertersIfPossible As Boolean, ByRef fileWasEmbeded As Boolean, Optional bForceCreate As Boolean = False) As String
        Dim TempFileCopyOfOrg1 As String = String.Empty
        Try
            TempFileCopyOfOrg1 = Me._GetDMSFile_PDF_WithNoDummy(Nothing, fileWasEmbeded, bForceCreate)
            If String.IsNullOrEmpty(TempFileCopyOfOrg1) Then
                Try
                    Dim FileName As String = Tools.GetTempFile(".pdf", "$ea")
                    Trace(oTrace, "ErsatzPDF", "wird erstellt.")
                    TempFileCopyOfOrg1 = ExternCalls.createErsatzPDF(Me, "Das Dokument kann nicht ins PDF-Format konvertiert werden:", FileName)
                Catch ex As Exception
                    ErrorMessage(ex, True)
                End Try
            End If
            Return TempFileCopyOfOrg1
        Catch ex As Exception
            ErrorMessage(ex, True)
            Throw
        Finally
            If oTrace.RADebugFlag(XPtraceSysDebug.XpfResult) Then
                Trace(oTrace, "_GetDMSFile_PDF_", TempFileCopyOfOrg1)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reloads this record and, if either stored file name differs ignoring case, adopts the stored
    ''' names; returns whether anything changed so the PDF loop can retry.
    ''' </summary>
    Private Function actualizeFileProperty() As Boolean
        _tracer.funcIn()
        If DataSources.DMSDocumentSource_SQL._ConnectionLogger IsNot Nothing Then
            DataSources.DMSDocumentSource_SQL._ConnectionLogger.logLine($"PID={Process.GetCurrentProcess().Id} _actualizeFilePropertyCounter={Threading.Interlocked.Increment(_actualizeFilePropertyCounter).ToString()}")
        End If

        Using doc0 = New DMSDocument(Me.DataSource)
            doc0.Load(Me.RecordID)
            Dim bChanged As Boolean = Not String.Equals(Me.Dateiname, doc0.Dateiname, StringComparison.InvariantCultureIgnoreCase) OrElse
                Not String.Equals(Me.DateinameDruck, doc0.DateinameDruck, StringComparison.InvariantCultureIgnoreCase)

            If bChanged Then
                Me.Dateiname = doc0.Dateiname
                Me.DateinameDruck = doc0.DateinameDruck
            End If

            Return bChanged
        End Using
    End Function

    ''' <summary>
    ''' Copies a stored file, archived or not, into a temporary file with the same extension,
    ''' decrypts it and reports its detected type through ftOriginal.
    ''' </summary>
    Private Function GetFileCopy(dmsFile As String, ByRef ftOriginal As FileType) As String
        Dim sReturnFile As String = String.Empty
        Dim currentfileExtension = RAFileHelper.GetFileExtensionLCase(dmsFile)
        Dim TempFile As String = Tools.GetTempFile(currentfileExtension, "$ea")

        If m_DataSource.IstImArchiv(dmsFile) Then
            sReturnFile = m_DataSource.CopyFileFromArchiv(dmsFile, TempFile)
        Else
            sReturnFile = RAFileHelper.CopyFile(GetFilePath(dmsFile, True), TempFile)
        End If

        ' With no extension, the incoming ftOriginal value supplies one and the copy is renamed to
        ' carry it, so callers must set ftOriginal beforehand in that case.
        If String.IsNullOrEmpty(currentfileExtension) Then
            currentfileExtension = RAFileHelper.GetFileExtension(ftOriginal)

            System.IO.File.Move(sReturnFile, sReturnFile & currentfileExtension)
            sReturnFile &= currentfileExtension
        End If

        If Not String.IsNullOrEmpty(sReturnFile) Then Me.Decrypt(sReturnFile)
        ' The type is detected on the decrypted copy and overwrites the caller's value.
        ftOriginal = RAFileHelper.GetFileType(sReturnFile, "")

        Return sReturnFile
    End Function

    ''' <summary>
    ''' Moves or copies sourceFile to a unique name built from newFileNameWithoutExtension plus the
    ''' source's extension; returns Nothing if the source is empty or missing.
    ''' </summary>
    Private Function MoveFileToNewPath(ByVal sourceFile As String, ByVal newFileNameWithoutExtension As String) As String
        If Not String.IsNullOrEmpty(sourceFile) AndAlso File.Exists(sourceFile) Then
            Dim sDirectory As String = GetDirectoryName(newFileNameWithoutExtension)

            ' A bare name is placed in the source file's folder.
            If String.IsNullOrEmpty(sDirectory) Then
                sDirectory = GetDirectoryName(sourceFile)

                newFileNameWithoutExtension = StringExtensions.CombinePath(sDirectory, newFileNameWithoutExtension)
            End If

            RARuntime.Instance.RACreatePath(sDirectory)

            ' Strips the folder and its separator, e.g. C:\A\Doc with folder C:\A gives Doc.
            Dim newFileName As String = newFileNameWithoutExtension.Substring(sDirectory.Length + 1)
            Dim newFile As String = GetUniqueFilename(sDirectory, newFileName, Nothing, Path.GetExtension(sourceFile), False)

            ' Files in the temporary folder are moved, except one whose name equals what
            ' GetTempFile returns; all others are copied and the source stays in place.
            If sourceFile.StartsWith(RARuntime.Instance.RATempPath, StringComparison.InvariantCultureIgnoreCase) AndAlso Not (Path.GetFileNameWithoutExtension(sourceFile).Equals(GetTempFile(), StringComparison.InvariantCultureIgnoreCase)) Then
                Try
                    File.Move(sourceFile, newFile)
                Catch ex As Exception
                    ' If the move fails, the file is copied and the source is deleted silently, at
                    ' the latest when the process ends.
                    newFile = RAFileHelper.CopyFile(sourceFile, newFile)
                    KillFileSilentlyEvenOnProcessEnd(sourceFile)
                End Try
            Else
                newFile = RAFileHelper.CopyFile(sourceFile, newFile)
            End If

            Return newFile
        End If

        Return Nothing
    End Function

End Class

End Namespace
