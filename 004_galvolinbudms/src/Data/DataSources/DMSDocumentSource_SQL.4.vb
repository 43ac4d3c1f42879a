' Loads every document of one Akte and sorts it onto the folder tree, and handles file access for
' documents that may sit either directly on disk or as an entry inside a per-directory zip in the
' archive area. DoesFileExists, FileExistsInZip and GetZipFile decide where a file lives, and the
' delete, trash, copy, existence and timestamp members branch on that answer. Archive copies take
' the newest version the base class lists and fall back to the zip when no version exists.
' GetNewArchivFile builds target paths in the box folder structure when a development flag is set,
' and otherwise hands off to _GetNewArchivFile.
Imports System.IO
Imports System.Linq
Imports System.Runtime.Caching
Imports talrevik.business.datenexport.crypt
Imports galvolin.bu.dms.Data.DocumentGeneration
Imports galvolin.bu.dms.Data.FileSystem
Imports talrevik.business.webakteclient
Imports talrevik.business.windowsdatamanager
Imports talrevik.central.compression
Imports talrevik.central.compression.SharpZip
Imports talrevik.central.generic.output
Imports talrevik.central.generic.output.fileconversion.pdf
Imports talrevik.central.global.definitions
Imports talrevik.central.image
Imports talrevik.central.routines
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.razip
Imports galvolin.common.xpointer

Imports rm.Archiv
Imports rm.Data
Imports Selvolio.Conversion.Interface
Imports Selvolio.EAkte.Lucene
Imports Selvolio.EAkte.WebAkte.HelperServiceCOMWrapper
Imports Selvolio.EAkte.WebAkte.HelperServiceInterfaces
Imports Selvolio.Push.Service.Client
Imports rm.Textview.Data
Imports ra.ewf.common
Imports Selvolio.Context.Interface

Namespace Data.DataSources

    Partial Class DMSDocumentSource_SQL

        Inherits DMSDocumentDataSourceBase

        Implements Protocol.IProtocolEvents
        Implements IDataSourceVB6Bridge
        Implements IAkteChangeInfo

#Region "Public interface"

        ''' <summary>
        ''' Reads all documents of the Akte belonging to rootFolder and places them into the
        ''' folders' document lists. Top-level documents go to their own OrdnerID. A child whose
        ''' parent is top-level is shown in the parent's folder. Every other entry keeps its own
        ''' OrdnerID.
        ''' </summary>
        Friend Overrides Sub QueryDocumentsForAllFolders(rootFolder As DMSDocumentFolder)

            Tracer.funcIn()

            Using documentList As New DMSDocumentList(Me)

                ' The lambda is kept in a variable so that the same delegate can be detached in
                ' the Finally block; it forwards the list's progress to this source's OnProgress.
                Dim progressHandler = Sub(sender As Object, e As ProgressEventArgs) OnProgress(e)
                AddHandler documentList.Progress, progressHandler
                Try

                    documentList.QueryDocuments(GetAktennummerFromRootFolderID(rootFolder.ID))

                    Tracer.logInfo("Getting parents")

                    ' ToArray materialises the top-level set once, because the join and the Except
                    ' below both enumerate it. The anonymous type uses Key fields, so two entries
                    ' are equal only when OrdnerID and Document both match.
                    Dim parents = (From item In documentList Where item.ParentDocRecordID = 0 Select New With {Key item.OrdnerID, Key .Document = item}).ToArray()

                    Tracer.logInfo("Getting all children")

                    ' The join matches only against top-level documents, so a grandchild (whose
                    ' parent is itself a child) is not found here. It is picked up as an orphan
                    ' and keeps its own OrdnerID.
                    Dim children = From item In documentList
                                   Join parent In parents
                                   On item.ParentDocRecordID Equals parent.Document.RecordID
                                   Select New With {Key parent.OrdnerID, Key .Document = item}

                    Tracer.logInfo("Getting orphans")

                    ' Except compares the Key pairs, so an entry is removed only when both its
                    ' folder ID and its document equal an entry of parents or children. Except
                    ' also drops duplicates from the result.
                    Dim orphans = (From item In documentList Select New With {Key item.OrdnerID, Key .Document = item}).Except(parents).Except(children)

                    Tracer.logInfo("Grouping by folders")

                    ' Groups use the folder ID carried by each entry, so children are grouped
                    ' under their parent's folder.
                    Dim grouped = From item In parents.Concat(children).Concat(orphans) Group By OrdnerID = item.OrdnerID Into FolderItems = Group

                    Tracer.logInfo("all folders")

                    ' The root folder is not part of the dictionary built below, so its list is
                    ' only created when missing and is never cleared here. Unmatched groups are
                    ' appended to whatever it already holds.
                    If rootFolder._Documents Is Nothing Then
                        rootFolder._Documents = New System.Collections.Generic.List(Of DMSDocumentFields)()
                    End If

                    ' The child selector returns Nothing for a null folder and for a folder
                    ' without subfolders, so those produce no further levels. Null entries are
                    ' filtered out before keying by ID. ToDictionary throws ArgumentException if
                    ' two folders share an ID.
                    Dim folders = rootFolder.GetChildren(Me).Flatten(Function(folder As DMSDocumentFolder) As IEnumerable(Of DMSDocumentFolder)
                                                                         If folder Is Nothing Then
                                                                             Return Nothing
                                                                         End If
                                                                         Dim subFolders As DMSDocumentFolderCollection = folder.GetChildren(Me)
                                                                         Return If(subFolders.IsNullOrEmpty, Nothing, subFolders)
                                                                     End Function).Where(Function(item As DMSDocumentFolder) item IsNot Nothing).ToDictionary(Function(f As DMSDocumentFolder)
                                                                                                                                                                  ' The key selector also resets each subfolder's list
                                                                                                                                                                  ' under its lock, so after this step every subfolder
                                                                                                                                                                  ' starts empty before documents are distributed.
                                                                                                                                                                  SyncLock f._DocumentsSyncObject
                                                                                                                                                                      f._Documents = New System.Collections.Generic.List(Of DMSDocumentFields)()

                                                                                                                                                                  End SyncLock
                                                                                                                                                                  Return f.ID
                                                                                                                                                              End Function)

                    Tracer.logInfo("distributing documents on folders")

                    ' A group whose OrdnerID matches no subfolder, for example the root's own ID
                    ' or a folder that no longer exists, is added to the root folder.
                    For Each item In grouped
                        Dim f As DMSDocumentFolder = Nothing
                        If Not folders.TryGetValue(item.OrdnerID, f) Then
                            f = rootFolder
                        End If
                        SyncLock f._DocumentsSyncObject
                            Dim list2 As System.Collections.Generic.List(Of DMSDocumentFields)
                            list2 = CType(f._Documents, List(Of DMSDocumentFields))
                            ' Recreates the list if another caller cleared it between the reset
                            ' above and this point.
                            If list2 Is Nothing Then
                                list2 = New System.Collections.Generic.List(Of DMSDocumentFields)()
                                f._Documents = list2
                            End If
                            list2.AddRange(item.FolderItems.Select(Function(doc) doc.Document))
                        End SyncLock

                    Next

                Finally
                    ' Detaching before the Using block disposes the list keeps the source from
                    ' holding a handler on a disposed object.
                    RemoveHandler documentList.Progress, progressHandler

                End Try
            End Using

            Tracer.funcOut()

        End Sub

        Public Overrides Property DataArchivRelativeSubDir() As String
            Get
                Return _DataArchivRelativeSubDir
            End Get
            Set(ByVal value As String)
                _DataArchivRelativeSubDir = value
            End Set

        End Property

        ''' <summary>
        ''' Löscht eine Datei, egal ob in Archiv oder BoxenTreeStruktur
        ''' </summary>
        Friend Overrides Sub DeleteFile(sFile As String)

            ' DoesFileExists fills oList only for the zip case, and its first entry's Name is the
            ' entry removed from the zip. A file found in neither place is silently ignored.
            Dim oList As New generic.List(Of IO.FileInfo)
            Select Case DoesFileExists(sFile, oList)
                Case FileExistingPlace.InFileSystem
                    MyBase.DeleteFile(sFile)

                Case FileExistingPlace.InZipFile
                    Dim sZipFile As String = GetZipFile(sFile)
                    Dim FileList As New generic.List(Of String)
                    FileList.Add(oList(0).Name)
                    Dim zip As New common.razip.RAZip
                    zip.Remove(FileList, sZipFile)

                Case FileExistingPlace.DoNotExists
            End Select

        End Sub

        ''' <summary>
        ''' versucht eine Datei zu löschen, wenn das nicht klappt, soll auch kein Fehler gemeldet werden
        ''' </summary>
        Friend Overrides Sub TryDeleteFile(sFile As String)

            ' Only the disk branch goes through the base class's tolerant delete. The zip branch
            ' calls RAZip.Remove directly, exactly as DeleteFile does.
            Dim oList As New generic.List(Of IO.FileInfo)
            Select Case DoesFileExists(sFile, oList)
                Case FileExistingPlace.InFileSystem
                    MyBase.TryDeleteFile(sFile)

                Case FileExistingPlace.InZipFile
                    Dim sZipFile As String = GetZipFile(sFile)
                    Dim FileList As New generic.List(Of String)
                    FileList.Add(oList(0).Name)
                    Dim zip As New common.razip.RAZip
                    zip.Remove(FileList, sZipFile)

                Case FileExistingPlace.DoNotExists
            End Select
        End Sub

        ''' <summary>
        ''' Sends a document file to the trash via the base class, after first checking whether it
        ''' sits on disk or inside a zip.
        ''' </summary>
        Friend Overrides Function MoveToTrash(doc As DMSDocumentFields, sFile As String) As Boolean
            Dim Ret As Boolean = False
            Dim bLoadIntoFileCache As Boolean = False
            Dim lList As generic.List(Of String) = Nothing
            Dim sZipFile As String = String.Empty
            Dim oList As New generic.List(Of IO.FileInfo)

            Select Case DoesFileExists(sFile, oList)
                Case FileExistingPlace.InFileSystem
                    bLoadIntoFileCache = True

                Case FileExistingPlace.InZipFile

                    bLoadIntoFileCache = String.IsNullOrEmpty(CopyFileFromZIP(oList(0).Name, GetZipFile(sFile), sFile, True))
                    If bLoadIntoFileCache Then
                        lList = New generic.List(Of String)
                        lList.Add(oList(0).Name)
                    End If

                ' A file that exists nowhere counts as already gone, so the method reports success
                ' without calling the base class.
                Case FileExistingPlace.DoNotExists
                    Ret = True
            End Select

            ' The base move runs only when the flag is set. Otherwise Ret keeps the value chosen
            ' in the Select block.
            If bLoadIntoFileCache Then
                Ret = MyBase.MoveToTrash(doc, sFile)
            End If

            If lList IsNot Nothing And common.ramain.StringExtensions.RANoNothing(sZipFile).IsNotEmpty Then
                ' In ZipSicherungsdatei ( DokumentenBox )
                Dim zip As New common.razip.RAZip
                zip.Remove(lList, sZipFile)
            End If

            Return Ret
        End Function

        ''' <summary>
        ''' Kopiert eine Datei aus einem ZIP-File in ein Object
        ''' </summary>
        ''' <param name="filenameToExtract">die gewünschte Datei aus dem Archiv</param>
        ''' <param name="sZipFile">das Zip-Archiv</param>
        ''' <param name="bNoTimeCompare">Soll der Timecompare übersprungen werden?</param>
        ''' <returns>Kopiertes File</returns>
        ''' <remarks>Only files stored in FileSystem are read, copied or transfered</remarks>
        Private Function CopyFileFromZIP(filenameToExtract As String, sZipFile As String, sDestinationFile As String, Optional bNoTimeCompare As Boolean = False) As String
            ' Extracts one zip entry and delivers it at the destination path in the pool. The
            ' entry is unpacked next to the destination under its own entry name, copied to the
            ' destination name, and the extracted file is then deleted. Returns String.Empty when
            ' unzipping fails.
            oTrace.Trace(XPtraceSysDebug.FuncIn, "CopyFileFromZIP", filenameToExtract)

            Dim CopiedFile As String = String.Empty
            Try

                ' The destination is resolved against PoolPath, so every later existence check and
                ' extraction happens in the pool directory.
                sDestinationFile = GetFilePath(sDestinationFile, PoolPath, True, "")

                ' An existing destination is replaced unconditionally when bNoTimeCompare is True.
                ' Otherwise it is replaced only when the archive side is newer; if it is not
                ' newer, the existing file is returned without extracting.
                If IO.File.Exists(sDestinationFile) Then

                    If bNoTimeCompare Then
                        oTrace.Trace("trying to delete ", sDestinationFile)
                        KillFileEvenOnProcessEnd(sDestinationFile)

                    Else

                        ' Uses this class's GetLastWriteTimeUtc, which checks archive versions and
                        ' zip entries. When that yields Date.MinValue, the comparison is False and
                        ' an existing destination is kept.
                        If GetLastWriteTimeUtc(filenameToExtract) > IO.File.GetLastWriteTimeUtc(sDestinationFile) Then
                            Try
                                oTrace.Trace("trying to delete ", sDestinationFile)
                                KillFileEvenOnProcessEnd(sDestinationFile)

                            Catch ex As Exception
                                ex.ErrorMessage(True)
                                Throw New RADMSException("Bestehende Datei konnte nicht gelöscht werden", ex)

                            End Try

                        Else
                            Tools.clsDebug().Trace("CopyFileFromZIP", "Zieldatei bereits vorhanden")
                            Return sDestinationFile
                        End If

                    End If

                End If

                Dim ExtractList As New generic.List(Of String)
                ExtractList.Add(filenameToExtract)
                Dim DestinationPath As String = Path.GetDirectoryName(sDestinationFile)
                ' If a file with the entry name already lies in the destination directory, the
                ' unzip is skipped and that file is used as the source of the copy.
                Dim extractName As String = Path.Combine(DestinationPath, filenameToExtract)

                If Not IO.File.Exists(extractName) Then
                    Dim oZip As New galvolin.common.razip.RAZip
                    If Not oZip.UnZip(ExtractList, sZipFile, DestinationPath) Then
                        Return String.Empty
                    End If
                End If

                ' The names are compared lower-cased, so a destination that differs from the entry
                ' name only in letter case is treated as the same file and no copy is made.
                If Not String.IsNullOrEmpty(extractName) AndAlso Not sDestinationFile.ToLower.Equals(extractName.ToLower) Then
                    ' In Zip nicht direkt vorgefunden
                    If IO.File.Exists(extractName) Then
                        oTrace.Trace("copying file ", extractName)

                        ' Loop up to 100 times, if file is not accessible currently
                        For Retry = 1 To 100
                            Try

                                RAFileHelper.CopyFile(extractName, sDestinationFile)
                                Exit For

                            Catch ex As UnauthorizedAccessException

                                ' Only UnauthorizedAccessException is retried. On the first
                                ' failure a garbage collection is forced, which can finalize
                                ' objects that still hold the file open. The 100th failure, or a
                                ' stop request from ExternCalls, ends the loop with an
                                ' RADMSException. Any other exception goes to the outer Catch.
                                Select Case Retry

                                    Case 1
                                        System.GC.Collect()

                                    Case 100
                                        Throw New RADMSException("Datei konnte nicht kopiert werden", ex)

                                End Select

                                If ExternCalls.ShouldStopCurrentOperation(100) Then
                                    Throw New RADMSException("Datei konnte nicht kopiert werden", ex)
                                End If

                            End Try

                        Next

                        ' Temporäres File löschen
                        KillFileSilentlyEvenOnProcessEnd(extractName)
                        ' CopiedFile is set only after a successful copy, so the FuncOut trace
                        ' logs an empty value on the early return of an already existing
                        ' destination.
                        CopiedFile = sDestinationFile
                    End If
                End If
                Return CopiedFile

            Catch ex As Exception
                ' The error is reported through ErrorMessage and then rethrown to the caller.
                ex.ErrorMessage(True)
                Throw ex

            Finally
                oTrace.Trace(XPtraceSysDebug.FuncOut, "CopyFileFromZIP", CopiedFile)

            End Try

        End Function

        Friend Overrides Function CopyFileFromArchiv(sARFile As String, sDestinationFile As String) As String

            ' The relative archive name is turned into an absolute path before the newest version
            ' is copied.
            Dim ar_absolute_path = GetFilePath(sARFile, "", True, "")
            Return _CopyLastVersionFileFromArchiv(ar_absolute_path, sDestinationFile)

        End Function

        ''' <summary>
        ''' The base class returns versions newest first, so the last element is the oldest. The
        ''' path from GetVersioningRootFile is appended as the oldest entry when FileExistsInZip
        ''' finds the file, unless it is already the last element (compared without regard to case).
        ''' ToArray keeps the base sequence from being enumerated twice.
        ''' </summary>
        Friend Overrides Function GetDescOrderedFileVersionsFromAR(ar_absolute_path As String) As IEnumerable(Of String)
            Dim fileList = MyBase.GetDescOrderedFileVersionsFromAR(ar_absolute_path).ToArray()

            'check if the ar_absolute_path is in old zip
            Dim zipFilePath = GetVersioningRootFile(ar_absolute_path)
            If Not String.Equals(fileList.LastOrDefault, zipFilePath, StringComparison.OrdinalIgnoreCase) Then
                Dim FileInfos As List(Of FileInfo) = Nothing
                If FileExistsInZip(zipFilePath, FileInfos) Then
                    Return fileList.Concat({zipFilePath})
                End If
            End If

            Return fileList
        End Function

        ''' <summary>
        ''' For an archive file, copies the newest version listed by the base class to the
        ''' destination. If no version exists, it falls back to the zip entry. If neither exists, it
        ''' returns the destination path without copying anything. Outside the archive it copies the
        ''' file directly.
        ''' </summary>
        Private Function _CopyLastVersionFileFromArchiv(ar_absolute As String, sDestinationFile As String) As String
            If IstImArchiv(ar_absolute) Then
                Dim versions = MyBase.GetDescOrderedFileVersionsFromAR(ar_absolute)
                Dim lastVersion = versions?.FirstOrDefault()
                If String.IsNullOrEmpty(lastVersion) Then

                    'Check if there is a zipFile
                    Dim FileInfos As New List(Of FileInfo)
                    ' The destination path is returned even though nothing was copied, so callers
                    ' that test for a non-empty result see success.
                    If Not FileExistsInZip(ar_absolute, FileInfos) Then
                        Return sDestinationFile
                    End If

                    'There is a zip File, the file will be access from the original implementation
                    Return CopyFileFromZIP(FileInfos(0).Name, GetZipFile(ar_absolute), sDestinationFile, True)

                End If

                'There is a version
                IoFile.Copy(lastVersion, sDestinationFile, True)
                ' Setting Normal clears attributes such as read-only that were carried over from
                ' the archive copy, so the destination can be edited or overwritten later.
                DirectCast(IoFile, IFileSystem).SetAttributes(sDestinationFile, IO.FileAttributes.Normal)
                ' After the newest version has been copied, every other version is deleted, so
                ' calling this method also prunes the version history.
                DeleteAllVersionsAndFaultedCopies(versions.Except({lastVersion}))
            Else
                ' Backups usually have no Zip-File at the moment... may change...
                IoFile.Copy(ar_absolute, sDestinationFile, True)
                DirectCast(IoFile, IFileSystem).SetAttributes(sDestinationFile, FileAttributes.Normal)

            End If
            Return sDestinationFile
        End Function

        ''' <summary>
        ''' Resolves the timestamp in a fixed order: the archive file itself if
        ''' IsArchiveFileANewerVersion says so, then the newest listed version, then the first zip
        ''' entry, and finally Date.MinValue.
        ''' </summary>
        Friend Overrides Function GetLastWriteTimeUtc(sFilename As String) As DateTime

            Dim ar_absolute = GetFilePath(sFilename, "", True, "")

            ' The archive check is made on the name as given, while all file access below uses the
            ' resolved absolute path.
            If IstImArchiv(sFilename) Then
                If IsArchiveFileANewerVersion(ar_absolute) Then
                    Return DirectCast(IoFile, IFileSystem).GetLastWriteTimeUtc(ar_absolute)
                End If

                Dim lastVersion As String = MyBase.GetDescOrderedFileVersionsFromAR(ar_absolute)?.FirstOrDefault()

                If Not lastVersion Is Nothing Then
                    Return DirectCast(IoFile, IFileSystem).GetLastWriteTimeUtc(lastVersion)

                End If

                Dim FileInfos As List(Of FileInfo) = Nothing
                If FileExistsInZip(ar_absolute, FileInfos) Then

                    ' Two things can happen here:
                    ' Either the zip-File stores more than one version or not
                    ' If there is more than one version inside the Zip-File, they are ordered in reverse by the last write time
                    ' The first entry in the array thereby contains the most recent version...
                    Return FileInfos(0).LastWriteTimeUtc
                End If
                ' MinValue is older than any real file, so a time comparison such as the one in
                ' CopyFileFromZIP never treats a missing source as newer.
                Return Date.MinValue
            Else
                'Fast access
                Return DirectCast(IoFile, IFileSystem).GetLastWriteTimeUtc(ar_absolute)
            End If

        End Function

        ''' <summary>
        ''' True when the file is on disk or is an entry in its directory's zip. The entry list is
        ''' discarded.
        ''' </summary>
        Friend Overrides Function FileExists(sFilename As String) As Boolean
            Dim oList As List(Of FileInfo) = Nothing
            Return DoesFileExists(sFilename, oList) <> FileExistingPlace.DoNotExists
        End Function

        ''' <summary>
        ''' The zip is consulted only when the base class does not find the file on disk. For a disk
        ''' hit, FileInfos is left as the caller passed it. When the file is found nowhere,
        ''' FileInfos is reset to Nothing. Callers read FileInfos(0) only in the zip case.
        ''' </summary>
        Private Function DoesFileExists(sFilename As String, ByRef FileInfos As List(Of FileInfo)) As FileExistingPlace

            'Check if there is a zip File, case sensitive, do not compare case => Because it does not contain a folder
            DoesFileExists = If(MyBase.FileExists(sFilename), FileExistingPlace.InFileSystem, FileExistingPlace.DoNotExists)

            If DoesFileExists = FileExistingPlace.DoNotExists Then
                If FileExistsInZip(sFilename, FileInfos) Then
                    Return FileExistingPlace.InZipFile
                End If
            End If

            If DoesFileExists = FileExistingPlace.DoNotExists Then FileInfos = Nothing
        End Function

        ''' <summary>
        ''' Looks up entries in the zip named by GetZipFile, matching on the file name without its
        ''' directory and ignoring case. Returns True only when at least one entry matches, and
        ''' leaves the matches in FileInfos.
        ''' </summary>
        Private Function FileExistsInZip(sFilename As String, ByRef FileInfos As List(Of FileInfo)) As Boolean

            Dim zipfile As String = GetZipFile(sFilename)

            If (DirectCast(IoFile, IFileSystem).Exists(zipfile)) Then

                Dim raZip As New RAZip

                FileInfos = raZip.GetFileInfoList(zipfile, RARuntime.Instance.RAStripPath(sFilename), StringComparison.CurrentCultureIgnoreCase)

                If FileInfos IsNot Nothing AndAlso FileInfos.Count > 0 Then
                    Return True
                End If

            End If

            Return False

        End Function

        ''' <summary>
        ''' Checks if a file exists in the file system or inside an zip file.
        ''' If sFilename's name starts with ar.99-00-00, the zipfile is searched for in the path of sFilename
        ''' </summary>
        Private Function DoesFileExists(sFilename As String) As FileExistingPlace
            ' RAFileExist returning 0 is read as absent. In that case the zip is opened through
            ' IO.File, and entries are matched by Path.GetFileName, ignoring case.
            DoesFileExists = If(RARuntime.Instance.RAFileExist(GetFilePath(sFilename, "", True, "")) = 0, FileExistingPlace.DoNotExists, FileExistingPlace.InFileSystem)

            If DoesFileExists = FileExistingPlace.DoNotExists Then

                'Check if there is a zip File, case sensitive, do not compare case => Because it does not contain a folder
                Dim zipfile As String = GetZipFile(sFilename)

                If (IO.File.Exists(zipfile)) Then

                    Dim raZip As New RAZip

                    Dim FileList As generic.List(Of String)
                    FileList = raZip.GetFileList(zipfile, Path.GetFileName(sFilename), StringComparison.CurrentCultureIgnoreCase)
                    If FileList IsNot Nothing AndAlso FileList.Count > 0 Then
                        Return FileExistingPlace.InZipFile
                    End If

                End If

            End If
        End Function

        ''' <summary>
        ''' For an archive file, the zip lies in the directory part returned by RAStripFilename and
        ''' is named after the first two characters of the file name plus ".zip". For example, a
        ''' name whose RAStripPath part is "ab123.pdf" maps to "ab.zip" in that directory, which is
        ''' then resolved through GetFilePath. Outside the archive, no zip applies.
        ''' </summary>
        Private Function GetZipFile(sFileName As String) As String

            Dim runtime = RARuntime.Instance

            If IstImArchiv(sFileName) Then

                Return GetFilePath(Path.Combine(runtime.RAStripFilename(sFileName).RANoNothing, runtime.RAStripPath(sFileName).RANoNothing.RALeft(2) & ".zip"), "", True, "")

            Else
                Return String.Empty

            End If
        End Function

        ''' <summary>
        ''' Copies the archive file onto its own name, so that the newest version or zip entry is
        ''' materialised at that path. The result is False only when the copy returns an empty path,
        ''' which happens when zip extraction fails.
        ''' </summary>
        Friend Overrides Function EnsureFileCanBeAccessed(sFilename As String) As Boolean
            Return Not String.IsNullOrEmpty(CopyFileFromArchiv(sFilename, sFilename))
        End Function

        ''' <summary>
        ''' Befuellt den Pool eines Dokuments
        ''' Shall be obsolete
        ''' </summary>
        ''' <returns>Liefert Pfad der fertigen Archiv-Datei</returns>
        ''' <remarks>
        ''' Ist check als friend -> Konsequenz: subroutine kann aufgerufen werden von Modulen
        ''' </remarks>
        Friend Overrides Function GetNewArchivFile(doc As DMSDocumentFields, sDateiname As String) As String

            ' The box-structure handling runs only when one of the two development flags is set.
            ' Both flags are evaluated because Or does not short-circuit. Inside the Try block
            ' every path returns or rethrows, so the final call below is reached only when neither
            ' flag is set.
            If Tools.IstInEntwicklung("#2AKPR") Or Tools.IstInEntwicklung("#387AKPF") Then


                oTrace.Trace(XPtraceSysDebug.FuncIn, "GetNewArchivFile", doc.Akte.Akte(False) & " " & sDateiname)

                Dim OldOriginal As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
                Dim retVal As String = String.Empty

                Try
                    Dim bearbeitungsfall As DMSDocumentFields.EnumQuelle = doc.Quelle

                    ' Documents whose source is Terminevorblatt get the "trmvorbl." prefix.
                    ' Otherwise the Bemerkung is compared lower-cased, so any spelling of
                    ' "Aktenvorblatt" gets the "aktenvorbl." prefix. All other documents use the
                    ' standard archive path.
                    Select Case bearbeitungsfall
                        Case DMSDocumentFields.EnumQuelle.Terminevorblatt
                            ' Kopie des Terminvorblattes
                            retVal = GetNewArchivFile_RABoxStruktur(doc, sDateiname, "Aktenstammdaten", "trmvorbl.")

                        Case Else
                            ' Kopie des Aktenvorblattes
                            Select Case doc.Bemerkung.ToLower

                                Case "aktenvorblatt"
                                    ' Unlike the Terminevorblatt case, this path is then passed
                                    ' through GetUniqueFilename in its own directory.
                                    retVal = GetNewArchivFile_RABoxStruktur(doc, sDateiname, "Aktenstammdaten", "aktenvorbl.")

                                    ' prevent overwriting documents with the same name
                                    retVal = GetFilePath(Tools.GetUniqueFilename(GetFilePath(IO.Path.GetDirectoryName(retVal), "", True, ""), IO.Path.GetFileName(retVal), Nothing, ".*", False), "", False, "")

                                Case Else
                                    retVal = _GetNewArchivFile(doc, sDateiname)
                            End Select

                    End Select

                    Return retVal

                Catch ex As Exception
                    ex.ErrorMessage(True)
                    Throw ex

                Finally
                    ' The cursor is put back to the state it had on entry, whether the method
                    ' returns or throws.
                    System.Windows.Forms.Cursor.Current = OldOriginal
                    oTrace.Trace(XPtraceSysDebug.FuncOut, "GetNewArchivFile", retVal.RANoNothing)

                End Try

            End If

            Return _GetNewArchivFile(doc, sDateiname)

        End Function

        Private Function GetNewArchivFile_RABoxStruktur(doc As DMSDocumentFields _
                                                        , sDateiname As String _
                                                        , subFolder As String _
                                                        , prefix As String _
                                                        ) As String
            ' Because \ binds tighter than Mod, this evaluates (Nummer Mod 1000) Mod (1000 \ 100).
            ' For Nummer 12345: 12345 Mod 1000 = 345, 345 Mod 10 = 5, and Fix(5) * 100 = 500,
            ' giving the range folder "500-599" below.
            Dim iFix As Integer = Fix(doc.Akte.Nummer Mod 1000 Mod 1000 \ 100) * 100

            'ae014200.999\ja.12345-10-0
            Dim sIDAkte4DocName As String = String.Format("{0}-{2:00}-{1}", doc.Akte.Nummer, doc.Akte.UnterAkte, doc.Akte.Jahrgang2)

            ' The short pool name, without a leading separator, is appended lower-cased after "~".
            ' For example, a pool "\Pool1" turns "12345-10-0" into "12345-10-0~pool1". An empty
            ' pool adds nothing.
            Dim pool As String = Main.GetShortPool(doc.PoolPath).Trim
            If pool.StartsWith(IO.Path.DirectorySeparatorChar) Then
                pool = pool.Substring(1)
            End If

            If Not String.IsNullOrEmpty(pool) Then
                sIDAkte4DocName += String.Join("~", {"", pool}).ToLower
            End If

            ' Builds a relative path of the form "ae\Akten\Jahrgang2\range\!short-name
            ' Nummer-Jahrgang2". With Jahrgang2 10, iFix 500 and short name "ABC", this gives
            ' "ae\Akten\10\500-599\!ABC 12345-10". Being relative, it is resolved against the
            ' process's current directory when the directory is checked and created.
            Dim tmpPath As String = String.Format("ae\Akten\{0:00}\{1:000}-{2:000}\!{3} {4}-{0:00}" _
                                                  , doc.Akte.Jahrgang2 _
                                                  , iFix _
                                                  , iFix + 99 _
                                                  , doc.Akte.AktenBezeichnungKurz.RANoNothing.Trim.MakeFileSystemFriendly() _
                                                  , doc.Akte.Nummer
                                                  )
            ' A sub-file adds its own level. For example, UnterAkte 2 appends "\12345-10-2 ABC".
            If doc.Akte.UnterAkte > 0 Then
                tmpPath &= String.Format("\{0}-{1:00}-{2} {3}", doc.Akte.Nummer, doc.Akte.Jahrgang2, doc.Akte.UnterAkte, doc.Akte.AktenBezeichnungKurz.RANoNothing.Trim.MakeFileSystemFriendly())
            End If

            If Not String.IsNullOrEmpty(subFolder) Then
                tmpPath = tmpPath.CombinePath(subFolder)
            End If

            ' The directory is created up front, so callers can write the returned file without
            ' creating folders themselves.
            If Not IO.Directory.Exists(tmpPath) Then
                IO.Directory.CreateDirectory(tmpPath)
            End If

            ' Returns the directory joined with the prefix and the document ID, with no extension.
            ' For example: "...\Aktenstammdaten\trmvorbl.12345-10-0~pool1".
            Return String.Format("{0}\{1}{2}", tmpPath, prefix, sIDAkte4DocName)
        End Function

#End Region

    End Class

End Namespace
