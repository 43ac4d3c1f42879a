' Keeps a document's attribute files and turns a document into its archived final version.
' Attribute files sit in the archive next to the document, under the document's base name plus the
' type number and the extension. Pending edits are held as temporary attribute files; lookups give
' them priority until saveAttributeFiles writes them into the archive and clears them.
' SaveAsArchive converts the original copy into text and/or PDF, remaps Quelle, saves the record
' with the archived flag, and then deletes the temporary files and directories gathered in two
' sets along the way. checkFSMitSB_BeforeSaving resets and fills the double-underscore fields
' before it calls copyFilesDueToFSChange.
Imports galvolin.common
Imports galvolin.common.out
Imports galvolin.common.out.General.FileSystem
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.bu.dms.Contract
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Fulltext
Imports galvolin.bu.textverarbeitung
Imports galvolin.bu.textverarbeitung.Interfaces

Namespace Data
Partial Public Class DMSDocument
    Inherits DMSDocumentFields
    Implements IDisposable

#Region "Definitions"

#Region "Attributdatei"

#Region "Klassifikation"

#End Region


#End Region

#End Region

#Region "Konstanten"

#End Region

#Region "Instance Members"

#End Region

#Region "Public methods"


    ''' <summary>
    ''' Derives the type from the file itself with getAttributeFileType, then passes it to the typed
    ''' overload.
    ''' </summary>
    Public Sub addAttributeFile(sAttrFile As String)
        Dim eAttrType = getAttributeFileType(sAttrFile)
        addAttributeFile(sAttrFile, eAttrType)
    End Sub

    ''' <summary>
    ''' Archived files are checked first, and the temporary entry counts only when none exist.
    ''' findAttrFiles returns an empty list rather than throwing, for example when an XFDF type has
    ''' no PDF base file, so in that case only the temporary entry decides.
    ''' </summary>
    Public Function hasAttributeFile(eType As TAttributeFileType) As Boolean
        Dim bHas = findAttrFiles(eType).Count > 0
        If Not bHas Then           ' true: nur wenn nicht gespeicherte Dateien existieren, wird temporäre Dateien auswerten
            bHas = (Not String.IsNullOrEmpty(getAttributeFileTmp(eType)))
        End If
        Return bHas
    End Function

    ''' <summary>
    ''' Copies one attribute file of the given type into a working file whose name is
    ''' sTmpFileWithoutExt plus the file's original extension. A pending temporary file takes
    ''' priority over anything in the archive. Exceptions are logged and not rethrown.
    ''' </summary>
    Public Function getAttributeFile(eType As TAttributeFileType, sTmpFileWithoutExt As String) As String
        Dim sCopiedFile As String = Nothing
        _tracer.funcIn("{0}", eType)
        Try
            Dim sTmpFile = getAttributeFileTmp(eType)
            If Not String.IsNullOrEmpty(sTmpFile) Then
                ' The original extension comes from getAttrFileInfo, so the copy keeps the real
                ' file type even though the caller only supplies a name without an extension.
                Dim info As TAttributeFileInfo = getAttrFileInfo(sTmpFile)
                '25/02/2019: Zwischendatei muss nicht mehr umcryptet werden!
                IO.File.Copy(sTmpFile, sTmpFileWithoutExt & info.sOrgExt, True)

                _tracer.logInfo("Type: {0}, OrgFile:{1}, CopiedFile: {2}", eType, sTmpFile.RANoNothing, sCopiedFile.RANoNothing)
            Else
                ' No pending file exists, so only the first archived match is used, even when
                ' findAttrFiles returns several.
                Dim lstFiles = findAttrFiles(eType)
                If Not lstFiles.IsNullOrEmpty Then
                    Dim info As TAttributeFileInfo = getAttrFileInfo(lstFiles(0))
                    sCopiedFile = DataSource.CopyFileFromArchiv(lstFiles(0), sTmpFileWithoutExt & info.sOrgExt)
                    If Not String.IsNullOrEmpty(sCopiedFile) Then
                        ' Archived copies are decrypted after the copy. The temporary branch above
                        ' copies the file without this step.
                        Decrypt(sCopiedFile)
                    End If
                    _tracer.logInfo("Type: {0}, OrgFile:{1}, CopiedFile: {2}", eType, lstFiles(0).RANoNothing, sCopiedFile.RANoNothing)
                End If
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
        _tracer.funcOut("{0}, {1}", eType, sCopiedFile.RANoNothing)
        Return sCopiedFile
    End Function

    ''' <summary>
    ''' Builds a fresh temporary base name with the "$ea" tag and lets the overload append the
    ''' original extension.
    ''' </summary>
    Public Function getAttributeFile(eType As TAttributeFileType) As String
        Dim sTmpFileWithoutExt As String = Tools.GetTempFile(Nothing, "$ea")
        Return getAttributeFile(eType, sTmpFileWithoutExt)
    End Function

    ''' <summary>
    ''' Copies and decrypts the archived attribute files of every TAttributeFileType value, naming
    ''' each output through makeAttrFilenameFor from sBaseFilename. It returns the paths of the
    ''' decrypted copies. An exception stops the whole export, and the list holds the files exported
    ''' before it.
    ''' </summary>
    Public Function exportAllAttributFilesTo(sBaseFilename As String) As List(Of String)
        Dim lstFiles As New List(Of String)

        _tracer.funcIn("{0}, dest: {1}", RecordID, sBaseFilename)

        Try
            Dim allTypes = [Enum].GetValues(GetType(TAttributeFileType))
            For Each eAttrType As TAttributeFileType In allTypes
                Dim lst = findAttrFiles(eAttrType)
                For Each sARFile In lst
                    Dim sFileOut As String = makeAttrFilenameFor(sBaseFilename, eAttrType)
                    Dim sCopiedFileOut As String = DataSource.CopyFileFromArchiv(lst(0), sFileOut)

                    'Decrypt
                    If Not String.IsNullOrEmpty(sCopiedFileOut) Then
                        Decrypt(sCopiedFileOut)
                        lstFiles.Add(sCopiedFileOut)
                        _tracer.logInfo("{0} wurde exportiert.", sCopiedFileOut)
                    End If

                Next
            Next
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
        _tracer.funcOut("{0}, Dest: {1}, Count: {2}", RecordID, sBaseFilename, lstFiles.Count)
        Return lstFiles
    End Function

    ''' <summary>
    ''' Opens the external XFDF editor on a PDF rendering of the document together with the current
    ''' annotation file. The result is only registered as a temporary attribute file; it reaches the
    ''' archive on a later saveAttributeFiles.
    ''' </summary>
    Public Function editXFDFAttrFile(eType As TAttributeFileType) As Boolean
        ' Only types accepted by isValidXFDFAttrFileType can be edited; any other type returns
        ' False before any file is created.
        If (Not isValidXFDFAttrFileType(eType)) Then
            _tracer.logErr("{0}: ist keine XFDF-Typ.", eType)
            Return False
        End If

        Dim bResult = False
        Dim sInputFile = GetPDFFile(Nothing)
        If String.IsNullOrEmpty(sInputFile) Then
            _tracer.logErr("Kein PDFFile, kein Editieren von XFDF möglich!")
            Return False
        End If


        ' getAttributeFile logs its own errors and does not throw, so the editor may receive no
        ' input file when the document has no annotations yet.
        Dim sAttrFileIn = getAttributeFile(eType)
        Try

            _tracer.logInfo("eType: {0}, Input: {1}", eType, sAttrFileIn.RANoNothing)
            Dim sAttrFileOut As String = ExternCalls.dummyXFDFEditor(sInputFile, eType, sAttrFileIn, GetFriendlyFileName(), Nothing)
            _tracer.logInfo("eType: {0}, Output: {1}", eType, sAttrFileOut.RANoNothing)

            If sAttrFileOut IsNot Nothing Then
                ' The editor's output file is kept as the pending file. Only the two input copies
                ' are deleted in the Finally block.
                addAttributeFileTmp(sAttrFileOut, eType, True)
                bResult = True
            Else
                bResult = False
            End If
        Finally
            ' The Finally block runs on every path, so the temporary PDF and the copied input
            ' never outlive this call.
            KillFile(sAttrFileIn.RANoNothing, False)
            KillFile(sInputFile.RANoNothing, False)
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Sets the receipt stamp annotations (eXFDF_ReceiptStamp) from dates the user picks in a
    ''' dialog, then lets the user review them in the XFDF editor. Returns True only when the editor
    ''' returns a file, which is then registered as the pending attribute file.
    ''' </summary>
    Public Function editXFDFFileFRWV() As Boolean

        Dim bResult = False
        Dim eType As TAttributeFileType = TAttributeFileType.eXFDF_ReceiptStamp
        Dim sInputFile = GetPDFFile(Nothing)
        If String.IsNullOrEmpty(sInputFile) Then
            _tracer.logErr("Kein PDFFile, kein Editieren von XFDF möglich!")
            Return False
        End If

        Dim sAttrFileIn = getAttributeFile(eType)
        Try
            Dim sEingangsstempel As String = String.Empty
            Dim sFrist As String = String.Empty
            Dim sWiedervorlage As String = String.Empty

            _tracer.logInfo("eType: {0}, Input: {1}", eType, sAttrFileIn.RANoNothing)

            _tracer.logInfo("Call Fristen/Wiedervorlagen Datumauswahl...")
            ' The dialog fills sFrist and sWiedervorlage by reference. On cancel the method
            ' returns False, and the Finally block still deletes the temporary PDF and any copied
            ' stamp file.
            Dim FristWVDlgResult As Boolean = ExternCalls.dlgDatumFristenWiedervorlagen(Akte, sFrist, sWiedervorlage)
            If FristWVDlgResult = False Then
                Return bResult
            End If

            ' An existing stamp file supplies the current receipt stamp value so it is carried
            ' over. Without one, a new temporary file name with AnnotationsExtension becomes the
            ' target.
            If Not String.IsNullOrEmpty(sAttrFileIn) Then
                sEingangsstempel = galvolin.tvp.PDFTronLib.GetReceiptStampValue(sAttrFileIn)
            Else
                sAttrFileIn = Tools.GetTempFile(AnnotationsExtension, "$ea")
            End If

            ' sAttrFileIn is replaced by the path CreateStamps returns, so the Finally block
            ' deletes that generated file and not the one passed in.
            sAttrFileIn = galvolin.tvp.PDFTronLib.CreateStamps(sInputFile, sAttrFileIn, sEingangsstempel, sFrist, sWiedervorlage)

            Dim sAttrFileOut As String = ExternCalls.dummyXFDFEditor(sInputFile, eType, sAttrFileIn, GetFriendlyFileName(), Nothing)
            _tracer.logInfo("eType: {0}, Output: {1}", eType, sAttrFileOut.RANoNothing)

            If sAttrFileOut IsNot Nothing Then
                addAttributeFileTmp(sAttrFileOut, eType, True)
                bResult = True
            Else
                bResult = False
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        Finally
            KillFile(sAttrFileIn.RANoNothing, False)
            KillFile(sInputFile.RANoNothing, False)
        End Try

        Return bResult
    End Function


    ''' <summary>
    '''    exportiert alle Attributdatei ins Arbeitsverzeichnis.
    ''' </summary>
    ''' <remarks>
    '''    <para>
    '''      <c>Muster: {110#5.attr, 110#7.pdf}</c>
    '''    </para>
    ''' </remarks>
    Protected Overridable Sub saveAttributeFiles(Optional bAutoReset As Boolean = True)
        ' Nothing is pending when the dictionary was never created.
        If _dicAttributeFileTmp Is Nothing Then
            Return
        End If

        For Each eType As TAttributeFileType In _dicAttributeFileTmp.Keys
            saveAttributeFile(eType, _dicAttributeFileTmp(eType))
        Next

        ' The dictionary is cleared only after the loop, because removing entries while For Each
        ' enumerates its Keys would throw. Passing False keeps the pending entries, so they can be
        ' saved again.
        If (bAutoReset) Then
            removeAllAttributeFilesTmp()
        End If
    End Sub

    ''' <summary>
    ''' Moves one pending attribute file to its archive location. The target name is built by
    ''' makeAttributeFilename from the document's base name, the type number and the file's original
    ''' extension.
    ''' </summary>
    Protected Overridable Sub saveAttributeFile(eType As TAttributeFileType, sAttrFile As String)
        ' An empty path is the marker for a removed attribute file: every archived file of that
        ' type is deleted and nothing is copied.
        If (String.IsNullOrEmpty(sAttrFile)) Then
            ' äh: Es geht zurzeit nur darum, das Attr Datei löschen. Solange wir kein anderes Grund haben, das NULL markieren. löschen wir die Datei
            deleteAttributeFile(eType)
            Return
        End If

        _tracer.funcIn("{0}: {1}", eType, sAttrFile.RANoNothing)

        Dim sARAttrFile As String = DataSource.GetFilePath(makeAttributeFilename(eType, sAttrFile), "", True, "")
        ' The replace runs only when the archive path differs from the lowercased source path, so
        ' a file that already sits at its archive location is not copied onto itself.
        If (Not sARAttrFile.Equals(sAttrFile.ToLower())) Then
            DataSource.ReplaceARFileEx1(Me, sAttrFile, sARAttrFile, True)
            ' Only XFDF annotation types change the rendered preview, so only they notify
            ' listeners.
            If isValidXFDFAttrFileType(eType) Then
                Me.SendNotificationPreviewUpdated()
            End If
        End If

        _tracer.funcOut("{0}: {1} --> {2}", eType, sAttrFile.RANoNothing, sARAttrFile.RANoNothing)
    End Sub

    ''' <summary>
    ''' Deletes every archived file of the type and sends one preview notification after all of
    ''' them, only for XFDF types and only when at least one file was found. The first failure is
    ''' logged and skips the remaining files.
    ''' </summary>
    Protected Overridable Sub deleteAttributeFile(eType As TAttributeFileType)
        Try
            Dim lstFiles = findAttrFiles(eType)
            If (lstFiles.Count > 0) Then
                For Each sARAttrFile As String In lstFiles
                    DataSource.DeleteFile(sARAttrFile)
                    _tracer.logInfo("{0} wurde gelöscht!", sARAttrFile)

                Next

                If isValidXFDFAttrFileType(eType) Then
                    Me.SendNotificationPreviewUpdated()
                End If
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Walks every TAttributeFileType value, so no archived attribute file of the document is left.
    ''' </summary>
    Friend Overridable Sub deleteAllAttributeFiles()
        Dim allTypes = [Enum].GetValues(GetType(TAttributeFileType))
        For Each eAttrType As TAttributeFileType In allTypes
            deleteAttributeFile(eAttrType)
        Next
    End Sub

    ''' <summary>
    ''' Moves every archived attribute file of every type to trash instead of deleting it. This
    ''' method has no Try, so a failing move propagates to the caller.
    ''' </summary>
    Friend Overridable Sub moveAttrFilesToTrash()
        Dim allTypes = [Enum].GetValues(GetType(TAttributeFileType))
        For Each eAttrType As TAttributeFileType In allTypes
            Dim lst = findAttrFiles(eAttrType)
            For Each sARFile In lst
                DataSource.MoveToTrash(Me, sARFile)
                _tracer.logInfo("{0} wurde ins Gelöscht-Verzeichnis verschoben!", sARFile)
            Next
        Next
    End Sub


    ''' <summary>
    ''' Returns the base path, without extension, that every attribute file of the type is named
    ''' after. Example: Dateiname "akte\brief.docx" with DateinameDruck "akte\brief.pdf" gives
    ''' "akte\brief" for an XFDF type, taken from the print file. Throws InvalidOperationException
    ''' when no base can be found.
    ''' </summary>
    Protected Overridable Function getAttributeFileBaseName(eType As TAttributeFileType) As String
        Dim sBaseFile As String = Nothing

        Select Case eType
            Case TAttributeFileType.eSignature
                ' Signatures always follow the main file, whatever its extension.
                sBaseFile = determineValue2Use(_objDateiname)

            Case Else
                If isValidXFDFAttrFileType(eType) Then
                    '=== damit das XFDF ohne PDF nicht geschrieben wird!
                    ' 3 oder  89: attr ohne pdf schreiben --> Das Datei wurde auf Versendung/Intern/Extern versandt und muss nun archiviert werden.
                    Dim sFile = determineValue2Use(_objDateiname)
                    ' The main file is used as the XFDF base only when it is itself a PDF; the
                    ' extension check ignores case.
                    If (Not String.IsNullOrEmpty(sFile) AndAlso IO.Path.GetExtension(sFile).ToLower.Equals(".pdf")) Then
                        sBaseFile = sFile
                    End If

                    sFile = determineValue2Use(_objDateinameDruck)
                    ' The print file is only a fallback, used when the main file gave no PDF base.
                    If (String.IsNullOrEmpty(sBaseFile) AndAlso Not String.IsNullOrEmpty(sFile) AndAlso IO.Path.GetExtension(sFile).ToLower.Equals(".pdf")) Then
                        sBaseFile = sFile
                    End If
                Else
                    ' Non-XFDF types read the Dateiname property, while the branches above read
                    ' the Value of the underlying field wrappers.
                    sBaseFile = Dateiname
                End If
        End Select

        If (String.IsNullOrEmpty(sBaseFile)) Then
            Throw New InvalidOperationException("Unzulässig: Die Basisdatei kann nicht ermittelt werden!!!")
        End If

        ' ChangeExtension with Nothing strips the extension, so "akte\brief.pdf" becomes
        ' "akte\brief".
        Return IO.Path.ChangeExtension(sBaseFile, Nothing)
    End Function

    Private Function determineValue2Use(sFileProp As ChangingData(Of String)) As String
        Return sFileProp.Value
    End Function

    ''' <summary>
    ''' Builds the archive name of an attribute file and moves an existing file in the older naming
    ''' scheme onto that name while the migration period lasts.
    ''' </summary>
    Protected Overridable Function makeAttributeFilename(eType As TAttributeFileType, Optional sAttrFile As String = Nothing) As String
        Dim sAttrFilename As String = String.Empty

        '=== Die Basisdatei bestimmen bzw anlegen
        Dim sBaseFilename As String = getAttributeFileBaseName(eType)

        '=== Die richtige Extension bestimmen...
        Dim sExt As String = IO.Path.GetExtension(sAttrFile.RANoNothing).ToLower
        ' With no extension available, the type's default extension from _dicAttrFileDefExt is
        ' used.
        If String.IsNullOrEmpty(sExt) Then
            sExt = _dicAttrFileDefExt(eType)
        Else
            Dim info = getAttrFileInfo(sAttrFile.RANoNothing)
            ' getAttrFileInfo gives the enum's default value when it cannot classify the file;
            ' such a file cannot become an attribute file.
            If (info.eType = Nothing) Then
                Throw New InvalidOperationException(String.Format("{0}: Der Dateityp {1} wird derzeit nicht unterstützt oder kann keine Attributdatei sein.", "makeAttributeFilename", sExt))
            End If

            sExt = info.sOrgExt
        End If

        ' The format receives the base name, the extension and the numeric value of the type as
        ' arguments 0, 1 and 2.
        sAttrFilename = String.Format(C_DEFAULT_ATTR_FILEFORMAT, sBaseFilename, sExt, CInt(eType))

        attrFileAutoCorrection(eType, sBaseFilename, sExt, sAttrFilename)

        Return sAttrFilename
    End Function

    ''' <summary>
    '''    findet alle Attibutdateien des entsprechenden Typs.
    ''' </summary>
    Private Function findAttrFiles(eType As TAttributeFileType) As List(Of String)
        ' Any exception, including the one getAttributeFileBaseName throws when no base file
        ' exists, is swallowed and yields an empty list, so callers never see an error from the
        ' lookup.
        Dim lst As New List(Of String)
        Try
            Dim sBaseFile = getAttributeFileBaseName(eType)

            Dim sBaseName = IO.Path.GetFileName(sBaseFile)
            ' The search directory is the archive location of the base file, resolved through
            ' DataSource, while the pattern uses only the bare name, e.g. "brief.*".
            Dim sBasePath = IO.Path.GetDirectoryName(DataSource.GetFilePath(sBaseFile, "", True, ""))
            Dim sFilePattern = String.Format("{0}.*", sBaseName)
            For Each sARFile In IO.Directory.GetFiles(sBasePath, sFilePattern, IO.SearchOption.TopDirectoryOnly)
                Dim info As TAttributeFileInfo = getAttrFileInfo(sARFile)
                ' The pattern also matches the document itself and files of other types, so each
                ' hit is kept only when getAttrFileInfo classifies it as exactly the requested
                ' type.
                If (Not info.eType = Nothing AndAlso info.eType = eType) Then
                    lst.Add(sARFile)
                End If
            Next
        Catch ex As Exception
        End Try
        Return lst
    End Function

    ''' <summary>
    '''    checkt das, ob (nach Rückwechseln der FS-Version) ältere Attr-Files sollen konvertiert werden??
    ''' </summary>
    Private Sub attrFileAutoCorrection(eType As TAttributeFileType, sARBaseName As String, sTypeExt As String, sTargetAttrFile As String)
        ' Renames a file in the old scheme, base name directly followed by the extension (e.g.
        ' "akte\brief" + ".xfdf"), to the new target name. Errors are logged and never stop the
        ' caller.
        Try
            ' Once the time elapsed since _tAttrFileStartDate exceeds _tAttrFileMigrationSpan, no
            ' migration is attempted.
            If (Date.Now - _tAttrFileStartDate > _tAttrFileMigrationSpan) Then
                Return
            End If
            Dim sFile2Migrate As String = sARBaseName + sTypeExt
            If (DataSource.FileExists(sFile2Migrate)) Then
                sFile2Migrate = DataSource.GetFilePath(sFile2Migrate, "", True, "")
                ' sTargetAttrFile is passed ByVal, so resolving it to a full path here does not
                ' change the name makeAttributeFilename returns.
                sTargetAttrFile = DataSource.GetFilePath(sTargetAttrFile, "", True, "")
                DataSource.IoFile.Move(sFile2Migrate, sTargetAttrFile)
                _tracer.logInfo("{0}: {1} altes Format umbenannt --> {2}", eType, sFile2Migrate, sTargetAttrFile)
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

#End Region

#Region "Internal Functions"

    ''' <summary>
    ''' Archiviert das Dokument und erzeugt je nach Speichereinstellung eine oder zwei Endfassungen
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overridable Sub SaveAsArchive()
        ' The order matters: the converted files in Dateiname are temporary copies, so they are
        ' deleted only after Save has stored the record pointing at them.
        _tracer.funcIn()

        '1. Archiviere das Dokument mit einer Datei je nach Speichereinstellung. Hierzu wird das Dokument vorher in Text und / oder PDF umgewandelt.
        '   Bei Dateien mit der Endung DOC oder DOCX, welche nicht in Text oder PDF umgewandelt werden können, wird das Original archiviert.
        If (System.IO.Path.GetExtension(Dateiname).Contains(FulltextQueue._NonIndexableFileExtensionPatterns, StringExtensions.SearchCriterion.Any, StringComparison.InvariantCultureIgnoreCase)) Then
            ' Files whose extension matches a non-indexable pattern are archived as the
            ' unconverted original copy, with no print file, and Quelle is mapped as for text
            ' archiving.
            Dim sOrg As String = GetDMSFile(FileCopyType.OrgFileCopy)
            addTempFileToDelete(sOrg)
            Quelle = _GetNewQuelleForArchive_Text()
            Dateiname = sOrg
            DateinameDruck = Nothing
        Else
            Dim sOrg As String = GetDMSFile(FileCopyType.OrgFileCopy)
            addTempFileToDelete(sOrg)

            ' The same fallback applies when the original cannot be converted to PDF. A
            ' SaveFormatEAkte value outside the three cases below leaves Dateiname and Quelle
            ' unchanged.
            If (Not galvolin.common.out.FileConversion.ConversionSupported(sOrg, PreviewType.PDF)) Then
                'BUG 49951 - Status- und Fehlermeldung bei Archivieren von Dokumenten, die nicht in PDF konvertiert werden können
                Quelle = _GetNewQuelleForArchive_Text()
                Dateiname = sOrg
                DateinameDruck = Nothing
            Else
                Select Case SaveFormatEAkte
                    Case EAkteDocumentType.OnlyPDF
                        SaveAsArchive_PDF()
                    Case EAkteDocumentType.OnlyText
                        SaveAsArchive_Text()
                    Case EAkteDocumentType.TextAndPDF
                        SaveAsArchive_TextAndPDF()
                End Select
            End If
        End If

        '2. Speichere den eigentlichen Datensatz  und notiere, dass die Datei archiviert wurde
        If IsDirty Then
            ' The properties are marked unchanged before Save, and the changed-attributes object
            ' tells Save only that the document was archived (DD_Archived).
            SetPropertiesAsUnchanged()
            Save(True, True, False, New DMSDocumentChangedAttributes With {.DD_Archived = True})
        End If

        '3. Lösche Dateien, welche während dem Archivieren entstanden sind ab.
        deleteTempFiles()

        _tracer.funcOut()

    End Sub

    ' BUG 50148: Festlegung, was archiviert werden soll 
    Private Sub SaveAsArchive_Text()
        ' Quelle is remapped whatever the conversion returns. When the conversion fails, Dateiname
        ' keeps its previous value.
        makeFinalVersionForDocument()
        Quelle = _GetNewQuelleForArchive_Text()
    End Sub

    Private Sub SaveAsArchive_PDF()
        makeFinalPDFVersionForDocument()
        Quelle = _GetNewQuelleForArchive_PDF()
    End Sub

    Private Sub SaveAsArchive_TextAndPDF()
        makeBothFinalVersionForDocument()
        Quelle = _GetNewQuelleForArchive_TextAndPDF()
    End Sub

    ''' <summary>
    '''     Macht aus einem Entwurf eine gültige Endversion falls nötig
    ''' </summary>
    Private Function makeFinalVersionForDocument() As Boolean
        ' createEndfassungFor delivers a text and a PDF final version through its last two ByRef
        ' arguments. Here only the text result replaces Dateiname, and the print file is cleared.
        _tracer.funcIn(Dateiname)

        Dim sTempFile As String = String.Empty
        Dim osrc As String = GetDMSFile(FileCopyType.OrgFileCopy)
        addTempFileToDelete(osrc)

        ' BUG 46868, 23/09/2019: Exraktion ins Temp-verzeichnis und nicht ins Akteverzeichnis!
        ' Deshalb auch Aurufsignatur ändern...
        Dim srcVerzeichnisExtraktion = GetFilePath(Dateiname, False)

        Dim sPDFFile As String = Nothing
        Dim bSuccess = ExternCalls.createEndfassungFor(osrc, srcVerzeichnisExtraktion, sTempFile, sPDFFile)
        If bSuccess Then
            Dateiname = sTempFile
            DateinameDruck = Nothing
            addTempFileToDelete(sTempFile)
            ' The directory of the generated file is registered as well, so deleteTempFiles can
            ' remove it once its files are gone.
            addTempDirToDelete(sTempFile)
        End If

        _tracer.funcOut(Dateiname)
        Return bSuccess
    End Function

    ''' <summary>
    '''     Macht aus einem Entwurf eine gültige Endversion falls nötig
    ''' </summary>
    Private Function makeFinalPDFVersionForDocument() As Boolean
        ' Same conversion as makeFinalVersionForDocument, but the PDF result becomes Dateiname. On
        ' failure nothing changes.
        _tracer.funcIn(Dateiname)

        Dim sTempFilePDF As String = String.Empty
        Dim osrc As String = GetDMSFile(FileCopyType.OrgFileCopy)
        addTempFileToDelete(osrc)

        ' BUG 46868, 23/09/2019: Exraktion ins Temp-verzeichnis und nicht ins Akteverzeichnis!
        ' Deshalb auch Aurufsignatur ändern...
        Dim srcVerzeichnisExtraktion = GetFilePath(Dateiname, False)

        Dim sTextFile As String = Nothing
        Dim bSuccess = ExternCalls.createEndfassungFor(osrc, srcVerzeichnisExtraktion, sTextFile, sTempFilePDF)
        If bSuccess Then
            Dateiname = sTempFilePDF
            DateinameDruck = Nothing
            addTempFileToDelete(sTempFilePDF)
            addTempDirToDelete(sTempFilePDF)
        End If

        _tracer.funcOut(Dateiname)
        Return bSuccess
    End Function

    ''' <summary>
    '''     Macht aus einem Entwurf eine gültige Endversion falls nötig
    ''' </summary>
    Private Function makeBothFinalVersionForDocument() As Boolean
        ' Keeps both results: the text version becomes Dateiname and the PDF becomes
        ' DateinameDruck. Both files are registered for deletion, plus the text file's directory.
        _tracer.funcIn(Dateiname)

        Dim osrc As String = GetDMSFile(FileCopyType.OrgFileCopy)
        addTempFileToDelete(osrc)

        Dim sTempFileInDir As String = String.Empty
        Dim sTempFilePDF As String = String.Empty
        Dim bSuccess = ExternCalls.createEndfassungFor(osrc, GetFilePath(Dateiname, False), sTempFileInDir, sTempFilePDF)
        If bSuccess Then
            Dateiname = sTempFileInDir
            DateinameDruck = sTempFilePDF
            addTempFileToDelete(sTempFileInDir)
            addTempFileToDelete(sTempFilePDF)
            addTempDirToDelete(sTempFileInDir)
        End If

        _tracer.funcOut(Dateiname)
        Return bSuccess
    End Function


    ''' <summary>
    '''     Speicher Dateien, welche nach der Archivierung gelöscht werden sollen
    ''' </summary>
    ''' <param name="sFile"></param>
    Private Sub addTempFileToDelete(sFile As String)
        ' Duplicate paths are ignored, because several steps register the same original copy.
        If (Not _hashTempFilesToDelete.Contains(sFile)) Then
            _hashTempFilesToDelete.Add(sFile)
        End If
    End Sub

    Private Sub addTempDirToDelete(sFilename As String)

        ' The directory registered is what RAStripFilename returns for the given path.
        Dim sDir = RARuntime.Instance.RAStripFilename(sFilename)
        If (Not _hashTempDirsToDelete.Contains(sDir)) Then
            _hashTempDirsToDelete.Add(sDir)
        End If

    End Sub

    ''' <summary>
    '''     Lösche alle Dateien, welche beim Archivieren entstanden sind
    ''' </summary>
    Private Sub deleteTempFiles()
        ' Files are deleted before the directories because the directory delete below is
        ' non-recursive and throws on a non-empty directory. That failure is swallowed and the
        ' directory stays.
        For Each sFile In _hashTempFilesToDelete
            ' 21/02/2019: Jetzt das ProcessEnd zu berücksichtigen...
            Tools.KillFileSilentlyEvenOnProcessEnd(sFile)
        Next

        ' Both sets are cleared so the next archive run starts empty.
        _hashTempFilesToDelete.Clear()

        For Each sDir In _hashTempDirsToDelete
            Try
                If (IO.Directory.Exists(sDir)) Then
                    IO.Directory.Delete(sDir)
                End If
            Catch ex As Exception
            End Try
        Next
        _hashTempDirsToDelete.Clear()
    End Sub

    ''' <summary>
    '''    ermittelt Quelle (Typ und Präfix) für die Archivierung abhängig der Speichereinstellungen.
    ''' </summary>
    ''' <remarks>
    '''    wichtig und unterschied zu Funktion <see cref="GetNewQuelleForChange"/>
    ''' </remarks>
    Friend Function GetNewQuelleForArchive() As EnumQuelle
        ' Gives the Quelle that SaveAsArchive would set for the current SaveFormatEAkte without
        ' converting anything. Any other format keeps the current Quelle.
        Dim eQuelle As EnumQuelle

        Select Case SaveFormatEAkte
            Case EAkteDocumentType.OnlyPDF
                eQuelle = _GetNewQuelleForArchive_PDF()
            Case EAkteDocumentType.OnlyText
                eQuelle = _GetNewQuelleForArchive_Text()
            Case EAkteDocumentType.TextAndPDF
                eQuelle = _GetNewQuelleForArchive_TextAndPDF()
            Case Else
                eQuelle = Quelle

        End Select

        Return eQuelle
    End Function

    ' BUG 50148: Festlegung, was archiviert werden soll 
    Friend Function _GetNewQuelleForArchive_PDF() As EnumQuelle
        ' Every draft or print source collapses to its editor's *_Archiviert value. Sources not
        ' listed, and letter sources when the preferred word processor is neither KTV nor MS_Word,
        ' keep the current Quelle.
        Select Case Quelle
            'Entwürfe, welche als PDF archiviert wurden
            Case EnumQuelle.Word_Druckdatei,
                    EnumQuelle.Word_Entwurf_PDF,
                    EnumQuelle.Word_Entwurf_Text,
                    EnumQuelle.Word_Entwurf_PDF_Text
                Return EnumQuelle.Word_Archiviert

            Case EnumQuelle.KTV_Druckdatei,
                    EnumQuelle.KTV_Entwurf_PDF,
                    EnumQuelle.KTV_Entwurf_Text,
                    EnumQuelle.KTV_Entwurf_PDF_Text
                Return EnumQuelle.KTV_Archiviert

            Case EnumQuelle.OpenOffice_Entwurf_PDF,
                    EnumQuelle.OpenOffice_Entwurf_Text,
                    EnumQuelle.OpenOffice_Entwurf_PDF_Text,
                    EnumQuelle.OpenOffice_Druckdatei
                Return EnumQuelle.OpenOffice_Archiviert

            Case EnumQuelle.Insolvenz_Druckdatei
                Return EnumQuelle.Insolvenz_Archiviert

            Case EnumQuelle.Briefdatei_Neu,
                 EnumQuelle.Briefdatei_Gedruckt,
                 EnumQuelle.Briefdatei_Gelesen
                'Der Benutzer versucht ein neues Brief-Dokument über den Maintabbereich zu archivieren, ohne Briefdatei anzulegen oder zu editieren
                Select Case RMEnvironment.TVSettings.BevorzugteTV
                    Case RMEnvironment.TVSettings.Textverarbeitung.KTV
                        Return EnumQuelle.KTV_Archiviert
                    Case RMEnvironment.TVSettings.Textverarbeitung.MS_Word
                        Return EnumQuelle.Word_Archiviert
                End Select
        End Select

        Return Quelle
    End Function

    Private Function _GetNewQuelleForArchive_Text() As EnumQuelle
        ' Same mapping as the PDF variant, because both archive a single final file.
        Select Case Quelle
            ' Entwürfe, welche als Text archiviert wurden
            Case EnumQuelle.Word_Druckdatei,
                    EnumQuelle.Word_Entwurf_PDF,
                    EnumQuelle.Word_Entwurf_Text,
                    EnumQuelle.Word_Entwurf_PDF_Text
                Return EnumQuelle.Word_Archiviert

            Case EnumQuelle.KTV_Druckdatei,
                    EnumQuelle.KTV_Entwurf_PDF,
                    EnumQuelle.KTV_Entwurf_Text,
                    EnumQuelle.KTV_Entwurf_PDF_Text
                Return EnumQuelle.KTV_Archiviert

            Case EnumQuelle.OpenOffice_Entwurf_PDF,
                    EnumQuelle.OpenOffice_Entwurf_Text,
                    EnumQuelle.OpenOffice_Entwurf_PDF_Text,
                    EnumQuelle.OpenOffice_Druckdatei
                Return EnumQuelle.OpenOffice_Archiviert

            Case EnumQuelle.Insolvenz_Druckdatei
                Return EnumQuelle.Insolvenz_Archiviert

            Case EnumQuelle.Briefdatei_Neu,
                 EnumQuelle.Briefdatei_Gedruckt,
                 EnumQuelle.Briefdatei_Gelesen
                'Der Benutzer versucht ein neues Brief-Dokument über den Maintabbereich zu archivieren, ohne Briefdatei anzulegen oder zu editieren
                Select Case RMEnvironment.TVSettings.BevorzugteTV
                    Case RMEnvironment.TVSettings.Textverarbeitung.KTV
                        Return EnumQuelle.KTV_Archiviert
                    Case RMEnvironment.TVSettings.Textverarbeitung.MS_Word
                        Return EnumQuelle.Word_Archiviert
                End Select
        End Select

        Return Quelle
    End Function

    Private Function _GetNewQuelleForArchive_TextAndPDF() As EnumQuelle
        ' Drafts map to *_Endfassung_PDF_Text because both versions are kept. Insolvenz and letter
        ' sources still map to their *_Archiviert values.
        Select Case Quelle
            ' Entwürfe, welche als PDF archiviert wurden
            Case EnumQuelle.Word_Druckdatei,
                    EnumQuelle.Word_Entwurf_PDF,
                    EnumQuelle.Word_Entwurf_Text,
                    EnumQuelle.Word_Entwurf_PDF_Text
                Return EnumQuelle.Word_Endfassung_PDF_Text

            Case EnumQuelle.KTV_Druckdatei,
                    EnumQuelle.KTV_Entwurf_PDF,
                    EnumQuelle.KTV_Entwurf_Text,
                    EnumQuelle.KTV_Entwurf_PDF_Text
                Return EnumQuelle.KTV_Endfassung_PDF_Text

            Case EnumQuelle.OpenOffice_Entwurf_PDF,
                    EnumQuelle.OpenOffice_Entwurf_Text,
                    EnumQuelle.OpenOffice_Entwurf_PDF_Text,
                    EnumQuelle.OpenOffice_Druckdatei
                Return EnumQuelle.OpenOffice_Endfassung_PDF_Text

            Case EnumQuelle.Insolvenz_Druckdatei
                Return EnumQuelle.Insolvenz_Archiviert

            Case EnumQuelle.Briefdatei_Neu,
                 EnumQuelle.Briefdatei_Gedruckt,
                 EnumQuelle.Briefdatei_Gelesen
                'Der Benutzer versucht ein neues Brief-Dokument über den Maintabbereich zu archivieren, ohne Briefdatei anzulegen oder zu editieren
                Select Case RMEnvironment.TVSettings.BevorzugteTV
                    Case RMEnvironment.TVSettings.Textverarbeitung.KTV
                        Return EnumQuelle.KTV_Archiviert
                    Case RMEnvironment.TVSettings.Textverarbeitung.MS_Word
                        Return EnumQuelle.Word_Archiviert
                End Select
        End Select

        Return Quelle
    End Function

#End Region


#Region "Safe way of scheme changing"

    ' 20220531: Auslagerung von Dokumenten auf Unterverzeichnisse
    Private Sub checkFSMitSB_BeforeSaving()
        ' The migration fields are reset first, so a run that returns early never leaves values
        ' from an earlier save. __ePrevAuslagerungArt captures Ausgelagert before any change.
        Try
            __bFSMigrationDone = False
            __sARMainFile = Nothing
            __sARPrevFile = Nothing
            __sARMainFile = Nothing
            __sARPrevFile = Nothing
            __bTargetNewFS = False
            __ePrevAuslagerungArt = Ausgelagert

            ' The check runs only when useFileStructure2022 is enabled and the data source
            ' provides IAkteChangeInfo.
            If Not DMSSettings.useFileStructure2022 Then
                Return
            End If

            Dim iDSChangeInfo = DirectCast(DataSource, IAkteChangeInfo)
            If iDSChangeInfo Is Nothing Then
                Return
            End If

            ' The target structure is decided per Akte by the data source, and the current main
            ' and print file names are recorded before any copy.
            __bTargetNewFS = iDSChangeInfo.shouldUseNewFS2022(Akte)
            __bDruckDatei = IsQuelleDDOrText

            __sARMainFile = Dateiname
            __sARPrevFile = DateinameDruck

            ' Toward the new structure, files are copied only when needToMigrate2NewFS reports it.
            ' Otherwise they are copied when either recorded file matches the current pattern.
            ' Errors are logged, so saving continues without migration.
            If (__bTargetNewFS) Then
                If Me.needToMigrate2NewFS(__bDruckDatei, True) Then
                    copyFilesDueToFSChange()
                End If
            ElseIf DataSource.ARFileMatchesCurrentPattern(__sARMainFile) OrElse
               DataSource.ARFileMatchesCurrentPattern(__sARPrevFile) Then
                copyFilesDueToFSChange()
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
