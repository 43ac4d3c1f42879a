' Persists DMS document data into a write-only folder under the data path instead of the database,
' and merges those files back over what the MDB-based parent source returns. The sub-user source
' turns saves of documents, notes, dispositions and callbacks into serialized files in that
' folder. On loads and queries it first lets the base class fill a fresh list, then overlays each
' record's saved descriptor, dropping records that have a delete-callback file or whose descriptor
' no longer fits the query. The main-user source creates and resolves the folder path, maps bare
' file names and known temp subfolders to the current data path, and registers a maintenance job.
' Smaller helpers mark dummy documents, filter by date range and provide a connection whose
' Dispose does nothing.
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.General
Imports galvolin.bu.dms.DMSData
Imports System.IO
Imports galvolin.common.ramain
Imports galvolin.common.out

Namespace Data
    Namespace DataSources
        ''' <summary>
        ''' Every write from this source goes to files in WriteOnlyPath, never to the database.
        ''' Reads still come from the base class and are then corrected by CheckDocuments or Load.
        ''' </summary>
        Friend Class DMSDocumentSource_CloudBoxSubUser : Inherits DMSDocumentSource_CloudBoxMainUser

            ''' <summary>
            ''' Formats the base name of a saved record, e.g. RecordID 42 gives "EAID42".
            ''' GetImpFileName uses it to name files and LoadDocumentFromWriteOnlyPath uses it to
            ''' find them, so both must keep the same mask.
            ''' </summary>
            Friend Const _DMSDocumentFilenameMask_ As String = "EAID{0}" 'Vor- und Suffix? - orientiert am MDB-Provider.

            Private _currWriteOnlyPath As String = StringExtensions.CombinePath(StringExtensions.CombinePath(StringExtensions.CombinePath(DatPath, "de-sync"), "imp"), "e-akte")
#Region "overrides DMSDocumentDataSourceBase"
            ''' -------------------------------------------------------------------------------------------
            ''' <exclude />
            ''' <summary>
            '''   Wird von den crete-MiniDlgs aufgerufen.
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            ''' -------------------------------------------------------------------------------------------
            Friend Overrides Function Clone() As DMSDocumentDataSourceBase
                ' Returns a new instance without copying any state, so the clone's
                ' write-connection flag starts as False.
                Return New DMSDocumentSource_CloudBoxSubUser
            End Function

            ''' <summary>
            ''' The base preparation runs, but its result is discarded and callers always get False.
            ''' </summary>
            Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
                MyBase.PrepareForSaving(DMSDocumentFields)
                Return False
            End Function

            Private Function createUniqueAttachmentID(ByVal path As String, ByVal PseudoRecordID As String) As String
                Dim sAttachmentID As String = PseudoRecordID
                Dim iCounter As Integer = 1
                Do
                    sAttachmentID = PseudoRecordID & "@" & iCounter.ToString
                    Dim sSearchPattern As String = sAttachmentID & "*"
                    Dim arrFoundFiles As String() = System.IO.Directory.GetFiles(path, sSearchPattern)
                    If arrFoundFiles Is Nothing OrElse arrFoundFiles.Count = 0 Then
                        Exit Do
                    End If
                    iCounter += 1
                Loop
                Return sAttachmentID
            End Function

            ''' <summary>
            ''' Save order matters. GetImpFileName fixes the base name and PseudoRecordID, the
            ''' original-name fallback is filled in, the data files are copied into the folder under
            ''' that base name, stale page-count descriptors are removed, and the descriptor is
            ''' written last. The method returns True whenever it reaches the end, and failures
            ''' surface as exceptions.
            ''' </summary>
            Friend Overrides Function SaveDMSFieldValues(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
                ' A record with a delete-callback file in the folder cannot be saved again; the
                ' save throws instead.
                If IsDocumentDeleted(DMSDocumentFields) Then
                    Throw New Exceptions.RecordIsDeleted(String.Format("Der Datensatz mit der ID {0} ist bereits gelöscht.", DMSDocumentFields.RecordID))
                End If

                Dim bRet As Boolean

                Dim strDocumentPath As String = WriteOnlyPath
                Dim sPureFilename As String = ""
                Dim sRmsxmlFilename As String
                Dim destFilename As String

                ' Two names come back from this call. sPureFilename receives the name without page
                ' count and is used for the data files. The returned name may carry a "!n" suffix
                ' and is used only for the descriptor.
                sRmsxmlFilename = GetImpFileName(strDocumentPath, DMSDocumentFields, sPureFilename)

                ' The fallback chain is Dateiname, then DateinameDruck. It must run before the
                ' copies below, because Copy_File replaces Dateiname with the bare destination
                ' name and the original source would otherwise be lost.
                If String.IsNullOrEmpty(DMSDocumentFields.DateinameOrg) Then
                    DMSDocumentFields.DateinameOrg = DMSDocumentFields.Dateiname
                End If
                If String.IsNullOrEmpty(DMSDocumentFields.DateinameOrg) Then
                    DMSDocumentFields.DateinameOrg = DMSDocumentFields.DateinameDruck
                End If

                ' Copies the main file to the base name plus its lower-cased extension. For
                ' example, "Brief.PDF" with base "EAID42" becomes "EAID42.pdf" in the folder. The
                ' field changes only when Copy_File returns a value; if nothing was copied it
                ' keeps its old content.
                destFilename = Copy_File(DMSDocumentFields, DMSDocumentFields.Dateiname, StringExtensions.CombinePath(strDocumentPath, sPureFilename & RAFileHelper.GetFileExtensionLCase(DMSDocumentFields.Dateiname)))
                If (destFilename IsNot Nothing) Then
                    DMSDocumentFields.Dateiname = destFilename
                End If

                destFilename = Copy_File(DMSDocumentFields, DMSDocumentFields.DateinameDruck, StringExtensions.CombinePath(strDocumentPath, sPureFilename & RAFileHelper.GetFileExtensionLCase(DMSDocumentFields.DateinameDruck)))
                If (destFilename IsNot Nothing) Then
                    DMSDocumentFields.DateinameDruck = destFilename
                End If

                ' When no main file name is left but an original name exists, the original file
                ' takes the main file's place.
                If String.IsNullOrEmpty(DMSDocumentFields.Dateiname) AndAlso Not String.IsNullOrEmpty(DMSDocumentFields.DateinameOrg) Then
                    destFilename = Copy_File(DMSDocumentFields, DMSDocumentFields.DateinameOrg, StringExtensions.CombinePath(strDocumentPath, sPureFilename & RAFileHelper.GetFileExtensionLCase(DMSDocumentFields.DateinameOrg)))
                    If (destFilename IsNot Nothing) Then
                        DMSDocumentFields.Dateiname = destFilename
                    End If
                End If

                ' Pos 1.4
                Dim sWriteDMSDocumentFields As String = StringExtensions.CombinePath(strDocumentPath, sRmsxmlFilename & ".dmsdocxm2")

                ' This runs only for documents, not attachments. The pattern matches only names
                ' with "!", so the plain "<base>.dmsdocxm2" survives. Because the new descriptor
                ' is written afterwards, the only "!" descriptor left is the one for the current
                ' attachment count.
                If String.IsNullOrEmpty(DMSDocumentFields.PseudoParentDocRecordID) Then
                    ' Die Seitenanhang-Datei vom Dokument entfernen, da es jetzt weitere Anhänge des zugrunde liegenden Dokuments gibt;
                    ' auch diese Zahl ändert sich.
                    Dim arrSeitenanhangFiles As String() = System.IO.Directory.GetFiles(strDocumentPath, sPureFilename & "!*.dmsdocxm2")
                    If arrSeitenanhangFiles IsNot Nothing Then
                        For Each sPath As String In arrSeitenanhangFiles
                            Call MyFile.KillFile(sPath, False)
                        Next
                    End If
                End If

                ' The descriptor is written with exclusive access and write-through. The object
                ' serialized is a new DMSDocumentFields built from the argument, so the written
                ' type is DMSDocumentFields even when a DMSDocument was passed.
                Using fsNative As System.IO.FileStream = Streams.CreateFileStream(sWriteDMSDocumentFields, 4096, FileAccess.Write, FileShare.None, FileOptions.WriteThrough, sWriteDMSDocumentFields, "Speichern in den E-Postfach")
                    Dim _DMSDocumentFields As New DMSDocumentFields(DMSDocumentFields)
                    XMLFileSerialization.SerializeType(_DMSDocumentFields, fsNative)
                End Using
                bRet = True
                Return bRet
            End Function

            ''' <summary>
            ''' <para>Liefert den Dateinamen-Vergaber-Teil der Datei. Dieser Teil ist immer identisch.</para>
            ''' </summary>
            ''' <param name="destPath"></param>
            ''' <param name="DMSDocumentFields"></param>
            ''' <param name="withoutPageCount">Pfadloser (!) Dateiname ohne Pagecounter.</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>

            Private Function GetImpFileName(ByVal destPath As String, ByVal DMSDocumentFields As DMSDocumentFields, ByRef withoutPageCount As String) As String

                ' The base name is chosen in this order. RecordID > 0 uses the mask (42 →
                ' "EAID42"). An unsaved attachment gets the parent's pseudo ID plus "@n". An
                ' unsaved document whose name has the backup shape reuses that name without
                ' extension. Anything else gets "N" followed by a new GUID. PseudoRecordID and
                ' withoutPageCount are set before any "!n" suffix, so attachments and data files
                ' always see the unsuffixed name.
                Dim strFilenameWithoutPageCount As String = Nothing

                If DMSDocumentFields.RecordID <= 0 Then
                    If Not String.IsNullOrEmpty(DMSDocumentFields.PseudoParentDocRecordID) Then
                        strFilenameWithoutPageCount = createUniqueAttachmentID(destPath, DMSDocumentFields.PseudoParentDocRecordID)
                    Else
                        ' Matches names made of "n", a GUID-shaped body, "!", anything, and an
                        ' extension. Such a file keeps its base name on a resave instead of
                        ' receiving a new GUID.
                        If DMSDocumentFields.Dateiname Like "n????????-????-????-????-????????????!*.*" Then 'Backup
                            strFilenameWithoutPageCount = Path.GetFileNameWithoutExtension(DMSDocumentFields.Dateiname)
                        Else
                            strFilenameWithoutPageCount = "N" & Guid.NewGuid.ToString
                        End If

                    End If
                Else
                    strFilenameWithoutPageCount = String.Format(_DMSDocumentFilenameMask_, DMSDocumentFields.RecordID)
                End If

                'Set PseudoRecordID of Document
                DMSDocumentFields.PseudoRecordID = strFilenameWithoutPageCount
                'Return File-Name without pageCounter.
                withoutPageCount = strFilenameWithoutPageCount

                ''Document: setze Seitenanzahl in den Dateinamen
                If String.IsNullOrEmpty(DMSDocumentFields.PseudoParentDocRecordID) Then 'Only for documents (NOT for attachments)
                    ' Only a DMSDocument carries Attachments, so plain field objects and documents
                    ' without attachments get no suffix. The suffix counts attachment descriptors
                    ' already in the folder plus attachments in memory. For example, 3
                    ' "EAID42@*.dmsdocxm2" files and 2 in-memory attachments give "EAID42!5".
                    Dim currDocument As DMSDocument = TryCast(DMSDocumentFields, DMSDocument)
                    If currDocument IsNot Nothing Then 'Not Attachments
                        If currDocument.Attachments IsNot Nothing AndAlso currDocument.Attachments.Count > 0 Then
                            Dim vv As String() = System.IO.Directory.GetFiles(destPath, strFilenameWithoutPageCount & "@*.dmsdocxm2")
                            Dim vvCount As Integer = 0
                            If vv IsNot Nothing AndAlso vv.Length > 0 Then
                                vvCount = vv.Length
                            End If
                            strFilenameWithoutPageCount &= String.Format("!{0}", vvCount + currDocument.Attachments.Count)
                        End If
                    End If
                End If


                Return strFilenameWithoutPageCount

            End Function

            ''' <summary>
            ''' There are two cases. A file that is not DD/text, not in the archive and that exists
            ''' is copied over any earlier destination, and only the destination's file name is
            ''' returned. An absolute DD/text source is not copied; its resolved path is returned
            ''' instead, expanded to UNC when absolute. Any other combination returns Nothing, and
            ''' the caller then leaves the field unchanged.
            ''' </summary>
            Private Function Copy_File(ByVal DMSDocumentFields As DMSDocumentFields,
                                          ByVal sourceFile As String,
                                          ByVal destFile As String) As String

                If Not DMSDocumentFields.IsQuelleDDOrText AndAlso Not IstImArchiv(sourceFile) AndAlso File.Exists(sourceFile) Then
                    ' An existing destination is removed first so that the folder afterwards holds
                    ' the copy of the current source.
                    If File.Exists(destFile) Then
                        File.Delete(destFile)
                    End If

                    RAFileHelper.CopyFile(sourceFile, destFile)

                    ' Only the bare name is stored. GetFilePath in the main-user class later maps
                    ' a bare name back into WriteOnlyPath when an absolute path is requested.
                    Return System.IO.Path.GetFileName(destFile)
                ElseIf Main.IsPathAbsolute(sourceFile) And DMSDocumentFields.IsQuelleDDOrText Then
                    Dim sFilePath As String = GetFilePath(sourceFile, "", False, "")
                    If Main.IsPathAbsolute(sFilePath) Then
                        sFilePath = UNC.ExpandToUNCPath(sFilePath)
                    End If
                    Return sFilePath
                End If
                Return Nothing
            End Function

#Region "ExternalConnectionData"
            ''' <summary>
            ''' The connection is just this flag; being "connected" means the write-only folder
            ''' exists.
            ''' </summary>
            Dim _WriteConnectionIsConnected As Boolean
            ''' <summary>
            ''' Checks the folder, tries to create it when it is missing, then checks again. It
            ''' returns False if the folder still does not exist. The WriteOnlyPath getter already
            ''' attempts creation, so the first check usually succeeds.
            ''' </summary>
            Public Overrides Function WriteConnectionConnect() As Boolean
                _WriteConnectionIsConnected = System.IO.Directory.Exists(WriteOnlyPath)
                If Not _WriteConnectionIsConnected Then
                    RARuntime.Instance.RACreatePath(WriteOnlyPath)

                    _WriteConnectionIsConnected = Directory.Exists(WriteOnlyPath)
                End If
                Return _WriteConnectionIsConnected
            End Function

            ''' <summary>
            ''' Only clears the flag; nothing on disk is touched.
            ''' </summary>
            Public Overrides Sub WriteConnectionDisconnect()
                _WriteConnectionIsConnected = False
            End Sub

            Public Overrides Function WriteConnectionIsConnected() As Boolean
                Return _WriteConnectionIsConnected
            End Function
#End Region
            ''' <summary>
            ''' Encryption is always reported as off, and the setter ignores any value assigned.
            ''' </summary>
            Friend Overrides Property UseEncyption As Boolean
                Get
                    Return False
                End Get
                Set(value As Boolean)

                End Set
            End Property

#End Region

            ''' <summary>
            ''' Reads "EAID&lt;id&gt;.dmsdocxm2" from the folder. An id of 0 or less, or a missing
            ''' file, yields Nothing. A deserialization error is reported through Tools.ErrorMessage
            ''' and also yields Nothing, so callers treat it as "no overlay".
            ''' </summary>
            Private Function LoadDocumentFromWriteOnlyPath(ByVal recordID As Integer) As DMSDocumentFields
                If recordID > 0 Then
                    Dim sOrgFileExtension As String = ".dmsdocxm2"
                    ' Mask and extension are joined before formatting, e.g. 42 gives
                    ' "EAID42.dmsdocxm2".
                    Dim sFilename As String = String.Format(_DMSDocumentFilenameMask_ & sOrgFileExtension, recordID)

                    Dim filePath As String = StringExtensions.CombinePath(WriteOnlyPath, sFilename)

                    If System.IO.File.Exists(filePath) Then

                        Try

                            Return XMLFileSerialization.DeserializeType(Of DMSDocumentFields)(filePath)
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, True)
                        End Try

                    End If
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' A record counts as deleted only when its RecordID is &gt; 0, a delete callback is
            ''' registered, and the callback's file exists in the folder. The callback receives the
            ''' document before its ID and extension are read, so the probed name matches the file
            ''' SerializeCallBack writes for that callback and document.
            ''' </summary>
            Private Function IsDocumentDeleted(ByVal document As DMSDocumentFields) As Boolean
                If document.RecordID > 0 Then ' ist ein wirkliches Document

                    ' The instance comes from the override below, which looks in CallBackFactory
                    ' first and falls back to the base class.
                    Dim callback As DMSDocumentDeleteCallBack = CreateCallbackInstance(SpecialImplementations.DMSDocument_Delete.ToString)

                    If callback Is Nothing Then
                        Return False
                    End If

                    callback.DMSDocumentFields = document

                    Dim sFilename As String = String.Concat(callback.ID, callback.FileExtension)
                    Dim deleteFilePath As String = StringExtensions.CombinePath(WriteOnlyPath, sFilename)

                    Return System.IO.File.Exists(deleteFilePath)
                End If

                Return False
            End Function

            ''' <summary>
            ''' Each record from the base query is handled in one of three ways. A deleted record is
            ''' dropped. A record with an overlay that the delegate rejects is dropped, because its
            ''' saved values no longer fit the query. Otherwise the overlay is copied onto the
            ''' record. Records without an overlay stay untouched and are not checked against the
            ''' delegate, and a Nothing delegate keeps every overlay. Removals are collected first
            ''' and applied after the loop, so the list is not changed while it is being enumerated.
            ''' </summary>
            Private Sub CheckDocuments(ByVal list As DMSDocumentListBase, ByVal keepDocumentDelegate As Func(Of DMSDocumentFields, Boolean))
                Dim removeList As New LinkedList(Of DMSDocumentFields)

                For Each doc As DMSDocumentFields In list
                    If IsDocumentDeleted(doc) Then
                        removeList.AddLast(doc)
                    Else
                        Dim loadezeDoc As DMSDocumentFields = LoadDocumentFromWriteOnlyPath(doc.RecordID)

                        If loadezeDoc IsNot Nothing Then
                            If keepDocumentDelegate IsNot Nothing AndAlso Not keepDocumentDelegate(loadezeDoc) Then
                                'Entfernen bei keepDocumentDelegate avbei Neuzuordnung oder so...
                                removeList.AddLast(doc)
                            Else
                                doc.Copy(loadezeDoc)
                            End If
                        End If
                    End If
                Next

                For Each doc As DMSDocumentFields In removeList
                    list.Remove(doc)
                Next
            End Sub

            ''' <summary>
            ''' The overlay is looked up by the ID the base load returns, not by the requested one.
            ''' Unlike the queries, no deleted check is made here.
            ''' </summary>
            Friend Overrides Function Load(ByVal iRecordID As Integer, ByVal DMSDocumentFields As DMSDocumentFields) As Integer
                Dim iLoadedRecordID As Integer = MyBase.Load(iRecordID, DMSDocumentFields)
                Dim writeOnlyDoc As DMSDocumentFields = LoadDocumentFromWriteOnlyPath(iLoadedRecordID)
                If writeOnlyDoc IsNot Nothing Then
                    DMSDocumentFields.Copy(writeOnlyDoc)
                End If
                Return iLoadedRecordID
            End Function

#Region "Query...-Impl."
            ''' -------------------------------------------------------------------------------------------
            ''' <exclude />
            ''' <summary>
            '''   Alle DMSDocuments zwischen den Daten
            ''' </summary>
            ''' <param name="documentDateFrom"></param>
            ''' <param name="documentDateTo"></param>
            ''' <param name="quellen">Kann Nothing sein.</param>
            ''' <param name="RetList"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            ''' -------------------------------------------------------------------------------------------
            Friend Overrides Function QueryDocuments(ByVal documentDateFrom As Date,
                                                     ByVal documentDateTo As Date,
                                                     ByVal quellen As DMSDocument.EnumQuelle(),
                                                     ByVal RetList As DMSDocumentListBase) As Integer

                ' All queries follow the same pattern. The base class fills a fresh list of
                ' RetList's type, CheckDocuments corrects it, and the result is appended to
                ' RetList. The return value counts only this query's records, not everything in
                ' RetList.
                Dim loadList As DMSDocumentListBase = RetList.CreateInstance
                MyBase.QueryDocuments(documentDateFrom, documentDateTo, quellen, loadList)
                ' The date range and sources are checked again on the overlay values. A record
                ' found by its old date is dropped if its saved Dokumentdatum now lies outside the
                ' range. A Nothing quellen accepts any source.
                CheckDocuments(loadList, Function(doc) doc.Dokumentdatum >= documentDateFrom AndAlso doc.Dokumentdatum <= documentDateTo AndAlso (quellen Is Nothing OrElse Array.Exists(quellen, Function(q) doc.Quelle.Equals(q))))
                RetList.AddRange(loadList)
                Return loadList.Count
            End Function

            ''' -------------------------------------------------------------------------------------------
            ''' <exclude />
            ''' <summary>
            '''   Abrufen aller DMSDocument in der DMSDocumentListBase
            ''' </summary>
            ''' <param name="iRecordIDs">DMSDocument RecordIDs</param>
            ''' <param name="RetList">Rückgabeliste</param>
            ''' <returns>Anzahl gefundener Records; -1 falls nicht aufgelöste Abhänigkeiten
            ''' oder andere Abbruch bedingungen vorliegen.</returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            ''' -------------------------------------------------------------------------------------------
            Friend Overrides Function QueryDocuments(ByVal iRecordIDs As System.Int32(),
                                                     ByVal RetList As DMSDocumentListBase) As Integer

                Dim loadList As DMSDocumentListBase = RetList.CreateInstance
                MyBase.QueryDocuments(iRecordIDs, loadList)
                ' A query by explicit IDs has no criteria to re-check, so every record that is not
                ' deleted is kept and overlaid.
                CheckDocuments(loadList, Nothing)
                RetList.AddRange(loadList)
                Return loadList.Count
            End Function

            ''' -------------------------------------------------------------------------------------------
            ''' <exclude />
            ''' <summary>
            '''   Der Übergabewert kann irgendein geöffnetes Akten-Dokument sein.
            ''' </summary>
            ''' <param name="DMSModes"></param>
            ''' <param name="cAkte"></param>
            ''' <param name="files"></param>
            ''' <param name="firstCount">
            ''' Anzahl Dokumente, die zurückgegeben werden sollen (Höchstgrenze an TOP N).
            ''' </param>
            ''' <param name="RetList"></param>
            ''' <returns></returns>
            ''' <remarks>Es wird ein komplexer Query mit den Parametern erstellt.
            ''' Ist einer Null, wird er entsprechen anders gesetzt.</remarks>
            ''' <history>
            ''' </history>
            ''' -------------------------------------------------------------------------------------------
            Friend Overrides Function QueryDocuments(ByVal DMSModes As Nullable(Of DMSModes),
                                                     ByVal cAkte As Aktennummer,
                                                     ByVal files() As System.String,
                                                     ByVal firstCount As Integer,
                                                     ByVal RetList As DMSDocumentListBase) As Integer

                Dim loadList As DMSDocumentListBase = RetList.CreateInstance
                MyBase.QueryDocuments(DMSModes, cAkte, files, firstCount, loadList)
                CheckDocuments(loadList, Function(doc)
                                             ' Each check runs only if the previous one passed.
                                             ' With a mode given, IsOfDMSModes must yield
                                             ' NothingOrAllModes. A given Akte must be equal. A
                                             ' non-empty files list must contain the overlay's
                                             ' Dateiname, compared case-insensitively. After a
                                             ' copy by SaveDMSFieldValues that name is bare, e.g.
                                             ' "EAID42.pdf".
                                             Dim DMSModesKeeper As Boolean = If(DMSModes.HasValue, IsOfDMSModes(DMSModes, doc).Equals(DMSModes.NothingOrAllModes), True)
                                             If DMSModesKeeper Then
                                                 If cAkte IsNot Nothing Then
                                                     DMSModesKeeper = doc.Akte.Equals(cAkte)
                                                 End If
                                             End If

                                             If DMSModesKeeper Then
                                                 If files IsNot Nothing AndAlso files.Length > 0 Then
                                                     DMSModesKeeper = Array.Exists(files, Function(file As String) file.Equals(doc.Dateiname, System.StringComparison.CurrentCultureIgnoreCase))
                                                 End If
                                             End If

                                             Return DMSModesKeeper
                                         End Function)
                RetList.AddRange(loadList)
                Return loadList.Count
            End Function

            ''' ---------------------------------------------------------------------------
            ''' <exclude />
            ''' <summary>
            ''' Suchen von Dokumenten, die in einem besonderen Ordner liegen.
            ''' </summary>
            ''' <param name="folderID">Ordner in dem nach Dokumenten gesucht werden soll.</param>        
            ''' <returns><list type="bullet">
            '''          <item>0 Keine Dokumente gefunden</item>
            '''          <item>&gt;0 Anzahl Dokumente gefunden</item>
            '''          <item>&lt;0 kein Suchpfad definiert oder Fehler</item>
            '''      </list></returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            ''' ---------------------------------------------------------------------------
            Friend Overrides Function QueryDocuments(ByVal folderID As String, ByVal RetList As DMSDocumentListBase) As Integer
                Dim loadList As DMSDocumentListBase = RetList.CreateInstance
                MyBase.QueryDocuments(folderID, loadList)
                ' Keeps the record only while its saved OrdnerID still equals the queried folder.
                CheckDocuments(loadList, Function(doc) doc.OrdnerID.Equals(folderID))
                RetList.AddRange(loadList)
                Return loadList.Count
            End Function

            ''' -------------------------------------------------------------------------------------------
            ''' <exclude />
            ''' <summary>
            '''   Benutzerabhängige Suchfunktion
            ''' </summary>
            ''' <param name="benutzer">Ein-oder-Mehrzahl von Benutzernummern.</param>
            ''' <param name="RetList"></param>
            ''' <returns>Gefundene Anzahl Dokumente.</returns>
            ''' <remarks></remarks>
            ''' <history>
            ''' </history>
            ''' -------------------------------------------------------------------------------------------
            Friend Overrides Function QueryDocumentsByUser(ByVal benutzer() As Integer,
                                                           ByVal RetList As DMSDocumentListBase) As Integer

                Dim loadList As DMSDocumentListBase = RetList.CreateInstance
                MyBase.QueryDocumentsByUser(benutzer, loadList)
                ' The saved Benutzer must be one of the requested numbers. benutzer must not be
                ' Nothing once any overlay exists, because Array.Exists rejects a null array.
                CheckDocuments(loadList, Function(doc) Array.Exists(benutzer, Function(user) user.Equals(doc.Benutzer)))
                RetList.AddRange(loadList)

                Return loadList.Count
            End Function

            ''' -------------------------------------------------------------------------------------------
            ''' <exclude />
            ''' <summary>
            '''   Alle Daten aus der Bürokommunikation
            ''' </summary>
            ''' <param name="cAkte">Wichtig zur Trennung (Detektieren) von Tenant (Mandant) und Akte (SubOrdner).</param>
            ''' <param name="userNumber"></param>
            ''' <param name="RetList"></param>
            ''' <returns></returns>
            ''' <remarks>Nur COM-Interface called.</remarks>
            ''' <history>
            ''' </history>
            ''' -------------------------------------------------------------------------------------------
            Friend Overrides Function QueryDocumentsDD(ByVal cAkte As Aktennummer, ByVal userNumber As Integer?, ByVal RetList As DMSDocumentListBase) As Integer

                Dim loadList As DMSDocumentListBase = RetList.CreateInstance
                MyBase.QueryDocumentsDD(cAkte, userNumber, loadList)
                ' Only the Akte is checked again; userNumber is not compared with the overlay.
                CheckDocuments(loadList, Function(doc)
                                             Dim bStatus As Boolean = True
                                             If cAkte IsNot Nothing Then
                                                 bStatus = doc.Akte.Equals(cAkte)
                                             End If
                                             Return bStatus
                                         End Function)
                RetList.AddRange(loadList)
                Return loadList.Count
            End Function
#End Region

            '**
            ' *
            ' * Speichert das Callbackobjekt mit der Methode "Serialize".
            ' *
            '*/
            Friend Overrides Sub SerializeCallBack(ByVal callback As ICallback)
                ' Callback files are named ID plus FileExtension inside the write-only folder.
                ' This is the same name IsDocumentDeleted looks for in the case of delete
                ' callbacks.
                Dim strFilename As String = String.Concat(callback.ID, callback.FileExtension)
                Dim writeToFilePath As String = StringExtensions.CombinePath(WriteOnlyPath, strFilename)

                callback.Serialize(writeToFilePath)
            End Sub

            ''' <summary> Instanziert den passenden Callback ueber den Namen </summary>
            Friend Overrides Function CreateCallbackInstance(ByVal sInstanceName As String) As ICallback
                ' A name registered in CallBackFactory wins. Only unknown names are passed to the
                ' base class.
                Dim callback As ICallback

                If CallBackFactory.Factory.ContainsKey(sInstanceName) Then
                    callback = CallBackFactory.Factory(sInstanceName).CreateInstance
                Else
                    callback = MyBase.CreateCallbackInstance(sInstanceName)
                End If

                Return callback

            End Function

            ''' <summary>
            '''   Erstellt den Dateinamen für die serialisierten Only-Write Dateien
            ''' </summary>
            ''' <param name="notizVerf"></param>
            ''' <param name="sDir">Speicherordner</param>
            ''' <param name="sExt">Extensionname</param>
            ''' <returns></returns>
            ''' <remarks>Sollte keine gültige recordID vorhanden sein wird ein leerer String zurückgegeben.</remarks>
            ''' <history>
            ''' </history>
            Public Shared Function createNotizVerfSerializedFilename(ByVal notizVerf As DMSDocumentNotizFields, ByVal sDir As String, ByVal sExt As String) As String
                ' Builds "<documentID>.<noteID><ext>" inside sDir, e.g. document 42, note 7 and
                ' ".notizsavexml" give "42.7.notizsavexml". A note without an ID gets a new GUID,
                ' so each call produces a different file. A document ID ≤ 0 returns an empty
                ' string, and the callers then write nothing.
                Dim sRet As String = String.Empty
                If notizVerf.DMSDocumentRecordID > 0 Then
                    sRet = notizVerf.DMSDocumentRecordID.ToString & "."
                    If notizVerf.RecordID > 0 Then
                        sRet &= notizVerf.RecordID.ToString
                    Else
                        sRet &= Guid.NewGuid.ToString

                    End If
                    sRet = System.IO.Path.Combine(sDir, sRet & sExt)
                End If
                Return sRet
            End Function

            ''' <summary>
            ''' Saving a note only writes its serialized form; the return value is 0 whether or not
            ''' a file was written.
            ''' </summary>
            Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer

                Dim sFilePath As String = createNotizVerfSerializedFilename(notiz, WriteOnlyPath,
                                                                            ".notizsavexml")
                If Not String.IsNullOrEmpty(sFilePath) Then
                    XMLFileSerialization.SerializeType(notiz, sFilePath)
                End If
                Return 0
            End Function

            ''' <summary>
            ''' Dispositions use the same naming scheme with ".verfsavexml". The extension alone
            ''' separates notes from dispositions and saves from deletions.
            ''' </summary>
            Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer

                Dim sFilePath As String = createNotizVerfSerializedFilename(verfuegung, WriteOnlyPath,
                                                                            ".verfsavexml")
                If Not String.IsNullOrEmpty(sFilePath) Then
                    XMLFileSerialization.SerializeType(verfuegung, sFilePath)
                End If
                Return 0
            End Function

            ''' <summary>
            ''' A deletion is recorded by writing the note into a ".notizdelxml" file. Nothing is
            ''' removed from the folder or the database.
            ''' </summary>
            Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, ByVal doc As DMSDocument)

                Dim sFilePath As String = createNotizVerfSerializedFilename(notiz, WriteOnlyPath,
                                                                            ".notizdelxml")
                If Not String.IsNullOrEmpty(sFilePath) Then
                    XMLFileSerialization.SerializeType(notiz, sFilePath)
                End If

            End Sub

            ''' <summary>
            ''' A disposition deletion is likewise written as a ".verfdelxml" file holding the
            ''' disposition.
            ''' </summary>
            Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)

                Dim sFilePath As String = createNotizVerfSerializedFilename(verfuegung, WriteOnlyPath,
                                                                            ".verfdelxml")
                If Not String.IsNullOrEmpty(sFilePath) Then
                    XMLFileSerialization.SerializeType(verfuegung, sFilePath)
                End If

            End Sub

            ''' <summary>
            ''' Always reports that file copying is unavailable for this source.
            ''' </summary>
            Friend Overrides Function canCopyFile() As Boolean
                Return False
            End Function

        End Class
        ''' <summary>
        ''' Adds write-only folder resolution and temp path recognition on top of the MDB default
        ''' source. The sub-user source inherits all of it, including the constructor.
        ''' </summary>
        Friend Class DMSDocumentSource_CloudBoxMainUser : Inherits DMSDocumentSource_Default_MDB

            Friend _BaseDataSource As DMSDocumentDataSourceBase

            ''' <summary>
            ''' Resolves to DatPath\de-sync\imp\e-akte. The same relative path is the first entry of
            ''' the temp path list, so files here are treated as temp paths.
            ''' </summary>
            Private _currWriteOnlyPath As String = StringExtensions.CombinePath(StringExtensions.CombinePath(StringExtensions.CombinePath(DatPath, "de-sync"), "imp"), "e-akte")

            ''' <summary>
            ''' A single list shared by all instances. It is filled lazily and read only under its
            ''' SyncObject.
            ''' </summary>
            Private Shared _TempPaths As General.ResetableSharedObject(Of List(Of String)) = New General.ResetableSharedObject(Of List(Of String))

            ''' <summary>
            ''' Replaces any inherited job dictionary with one holding only the
            ''' CloudboxSaveLostFiles job, keyed by the job's Name and bound to this instance.
            ''' </summary>
            Friend Sub New()
                _AvailableMaintainanceJobs = New Dictionary(Of String, Maintainance.IMaintainanceJob)
                Dim aMaintainanceJob As New Maintainance.MDB.CloudboxSaveLostFiles(Me)
                _AvailableMaintainanceJobs.Add(aMaintainanceJob.Name, aMaintainanceJob)
            End Sub

            Friend Overrides Function Clone() As DMSDocumentDataSourceBase
                Return New DMSDocumentSource_CloudBoxMainUser
            End Function

            ''' <summary>
            ''' Applies only when an absolute path is requested. A bare name maps into
            ''' WriteOnlyPath, e.g. "EAID42.pdf" becomes "…\de-sync\imp\e-akte\EAID42.pdf". A path
            ''' containing a known temp subfolder is rebuilt as current sDatPath + subfolder + file
            ''' name, so "X:\x\raebrief\outbox\a.pdf" becomes
            ''' "&lt;sDatPath&gt;\raebrief\outbox\a.pdf". Everything else goes to the base method.
            ''' </summary>
            Friend Overrides Function GetFilePath(ByVal sFilename As String, Optional ByVal sPoolPath As String = "", Optional ByVal bAbsolutPath As Boolean = False, Optional ByVal sAlternativeDMSArchivePath As String = "") As String
                If bAbsolutPath Then
                    If Not sFilename.Contains(New String() {System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar}, StringExtensions.SearchCriterion.Any) Then ' wenn es nur ein Dateiname
                        ' Write-to location
                        Dim absFileName As String = StringExtensions.CombinePath(WriteOnlyPath, sFilename)
                        Return absFileName
                    Else ' only for GetFilePath
                        Dim sKey As String = _GetTempPath(sFilename)
                        If Not String.IsNullOrEmpty(sKey) Then
                            Dim absFileName As String = StringExtensions.CombinePath(StringExtensions.CombinePath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, sKey), System.IO.Path.GetFileName(sFilename))
                            Return absFileName
                        End If
                    End If

                End If
                ' => retry original method
                Return MyBase.GetFilePath(sFilename, sPoolPath, bAbsolutPath, sAlternativeDMSArchivePath)
            End Function

            ''' <summary>
            ''' Tries to create the folder on every access while it is missing. Errors are
            ''' swallowed, so the returned path may not exist; WriteConnectionConnect checks this
            ''' explicitly.
            ''' </summary>
            Protected ReadOnly Property WriteOnlyPath As String
                Get
                    Try
                        If Not Directory.Exists(_currWriteOnlyPath) Then
                            galvolin.common.ramain.RARuntime.Instance.RACreatePath(_currWriteOnlyPath)
                        End If
                    Catch ex As Exception

                    End Try
                    Return _currWriteOnlyPath
                End Get
            End Property

            ''' <summary>
            ''' Lower-cases the path and returns the first list entry it contains, or Nothing. The
            ''' entries are lower-case and use backslashes, so only paths written that way match.
            ''' </summary>
            Private Function _GetTempPath(ByVal path As String) As String
                Dim ra = galvolin.common.ramain.RARuntime.Instance

                SyncLock _TempPaths.SyncObject

                    ' The list is filled inside the lock so only one thread adds the entries. If
                    ' the list is ever empty again, it is refilled on the next call.
                    If _TempPaths.Value.Count = 0 Then
                        _TempPaths.Value.AddRange({"de-sync\imp\e-akte", "raebrief\outbox", "e-fach\_cloudbox"})
                    End If

                    For Each tmpPath In _TempPaths.Value
                        If path.ToLower.Contains(tmpPath) Then
                            Return tmpPath
                        End If
                    Next

                End SyncLock
                Return Nothing
            End Function

            ''' <summary>
            ''' Returns True when RAStripFilename of the path equals the data path
            ''' (case-insensitive) or when the path contains a known temp subfolder. Otherwise the
            ''' base class decides.
            ''' </summary>
            Friend Overrides Function IsTempPath(path As String) As Boolean

                Dim ra = galvolin.common.ramain.RARuntime.Instance


                If (String.Equals(ra.RAStripFilename(path), ra.RAPlatz.sDatPath, StringComparison.CurrentCultureIgnoreCase)) Then
                    Return True
                ElseIf Not String.IsNullOrEmpty(_GetTempPath(path)) Then
                    Return True
                Else
                    ra = Nothing
                    Return MyBase.IsTempPath(path)
                End If

            End Function


            ''' <summary>
            ''' The collision is resolved by deleting the existing disposition; the disposition
            ''' being saved and the document are not consulted.
            ''' </summary>
            Friend Overrides Sub SaveVerfuegungPostkorbCollision(doc As DMSDocument, savingVerf As DMSDocumentVerfuegung, foundVerf As DMSDocumentVerfuegung)
                foundVerf.Delete() 'no journal
            End Sub

        End Class
        ''' <summary>
        ''' Static helpers for placeholder documents and the internal Quelle values that mark them.
        ''' </summary>
        Friend NotInheritable Class CAktenChangeInfo

            ''' <summary>
            ''' The Quelle value createNewDummyDoc assigns and isInternalQuelle recognises.
            ''' </summary>
            Public Shared ReadOnly Property __shDummyQuelle__ As Short = -4711

            ''' <summary>
            ''' True for exactly three values: the dummy Quelle and the two local constants.
            ''' </summary>
            Public Shared Function isInternalQuelle(ByVal shQuelle As Short) As Boolean
                Const TIME_WFSTEPCHANGE As Short = -4
                Const KOPFDATEN_CHANGE As Short = -36
                Return shQuelle = __shDummyQuelle__ OrElse
                    shQuelle = TIME_WFSTEPCHANGE OrElse
                    shQuelle = KOPFDATEN_CHANGE
            End Function

            ''' <summary>
            ''' Returns the Akte's number and four-digit year through the ByRef arguments.
            ''' </summary>
            Public Shared Sub AktenNr2DummyAktenNr(ByVal AktenNr As Aktennummer, ByRef iNr As Integer, ByRef iJahr As Integer)
                iNr = AktenNr.Nummer
                iJahr = AktenNr.Jahrgang4
            End Sub

            ''' <summary>
            ''' Creates an unsaved placeholder for the Akte. Its Quelle is the dummy marker, so
            ''' isInternalQuelle identifies it. The clock is read once, so the remark text and
            ''' Geaendert show the same moment.
            ''' </summary>
            Public Shared Function createNewDummyDoc(ByVal AktenNr As Aktennummer) As DMSDocumentFields
                Dim dt As Date = Date.Now
                Return New DMSDocumentFields With
                    {
                        .Akte = AktenNr,
                        .Bemerkung = String.Format("Dummy-Dokument für Akte {2}, erstellt am: {0} um {1} Uhr", _
                                   dt.ToShortDateString, dt.ToShortTimeString, AktenNr.Akte(False)),
                        .Geaendert = dt,
                        .Quelle = __shDummyQuelle__
                        }
            End Function

        End Class

        ''' <summary>
        ''' Subclasses supply DateValue. Both bounds are truncated to whole days in the constructor,
        ''' so the whole dateTo day is included.
        ''' </summary>
        Friend MustInherit Class DateRangeFilterBase(Of T) : Implements ISearchFilter(Of T)
            Private _dateFrom As Date
            Private _dateTo As Date
            Public MustOverride Function DateValue(ByVal data As T) As Date
            Public Sub New(ByVal dateFrom As Date, ByVal dateTo As Date)
                _dateFrom = dateFrom.Date
                _dateTo = dateTo.Date
            End Sub
            Public Function Compare(ByVal data As T) As Boolean Implements ISearchFilter(Of T).Compare
                Dim atDateCompare As Date = Me.DateValue(data).Date
                ' Both ends are inclusive and compared without time. A value late on the last day
                ' still passes, and a dateFrom later than dateTo lets nothing pass.
                Return atDateCompare >= _dateFrom And atDateCompare <= _dateTo
            End Function
        End Class
        ''' <summary>
        ''' <see cref="GetNewOrExistingSharedConnection"/>
        ''' </summary>
        ''' <remarks></remarks>
        Friend NotInheritable Class DummySharedConnection : Implements ISharedConnection

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Dispose releases nothing, so this object can fill an ISharedConnection slot when
            ''' there is no real connection to close.
            ''' </summary>
            Public Sub Dispose() Implements ISharedConnection.Dispose
                'Nothing
            End Sub
        End Class

    End Namespace
End Namespace
