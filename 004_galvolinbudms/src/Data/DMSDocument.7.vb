' Handles the stored life of a DMS document: copying and resetting its state, loading it by record
' id, saving it, and deleting it with its files. Save is the central path. It fixes up the
' responsible person, the Akte and the VS inheritance, then opens a write connection and a
' transaction. Inside that transaction it copies files, writes field values, saves attribute files
' and saves each attachment as its own child document through a nested Save. After the commit it
' raises the added and deleted events and notifies the data-changed listener. Deletion either
' flags the record, hands it to a serialized callback, or runs a set of deleters. Files are moved
' to trash or removed only when no other record uses the same file name. A call counter and an
' indentation counter tie together the log lines of a save and of the attachment saves nested
' inside it.
Imports System.Threading
Imports System.Data.Common
Imports System.Runtime.Caching

Imports galvolin.bu.dms.Data.DataSources
Imports talrevik.business.stammdaten
Imports galvolin.bu.dms.Data.FileSystem

Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Scripting
Imports galvolin.bu.dms.Data.Collections
Imports galvolin.common ' RAWinAPI
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.common.out
Imports System.Threading.Thread
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions

Namespace Data
Partial Public Class DMSDocument
    Inherits DMSDocumentFields
    Implements IDisposable

    '  Kopiert Attributedaten aus einem DMSDocument
    Public Overloads Sub Copy(ByVal C As DMSDocument)
        ' Resets the non-property state first, so this instance's destinations, deleted flag and
        ' attachments do not survive into the copy. It then copies the base fields and takes over
        ' the source's attachment collection object.
        ResetNonProperties()
        MyBase.Copy(CType(C, DMSDocumentFields))
        m_ColAttachments = C.m_ColAttachments
        SaveDestinations = C.SaveDestinations
        SaveFormatEAkte = C.SaveFormatEAkte
        ' Full text is taken over unless the full-text conversion setting contains "*SPLIT*" and
        ' this document is exporting. In that case m_Fulltext keeps its previous value, because
        ' ResetNonProperties does not touch it.
        If Not (RARuntime.Instance.RADat(etPasswords.pKonvFullText).Contains("*SPLIT*") And Me.isExporting) Then
            m_Fulltext = C.m_Fulltext
        End If
    End Sub

    ''' <summary>
    ''' A plain fields object carries no full text, so m_Fulltext is cleared here; otherwise text
    ''' from an earlier document would remain attached.
    ''' </summary>
    Public Overrides Sub Copy(C As DMSDocumentFields)
        ResetNonProperties()
        MyBase.Copy(C)
        m_Fulltext = Nothing
    End Sub

    ' Loescht alle Werte aus den Felder und _Record
    Public Sub Reset()
        ' Load calls this before filling the object, so every field, the non-property state and
        ' the full text start empty for each load.
        MyBase.Reset()
        ResetNonProperties()
        m_Fulltext = Nothing
    End Sub

    ''' <summary>
    ''' Restores the configured default destinations and clears the deleted-changed and file-name
    ''' reservation flags. It empties an existing attachment collection; a collection that is
    ''' Nothing stays Nothing.
    ''' </summary>
    Private Sub ResetNonProperties()
        m_SaveDestinations = SaveDestinationsDefault()
        m_DeletedChanged = False
        m_bReserviereDateiname = False
        If m_ColAttachments IsNot Nothing Then m_ColAttachments.Clear()
    End Sub

    ''' <summary>
    ''' Reads an INI bitmask, defaulting to 3 when the value is absent: bit 1 adds Pdf and bit 2
    ''' adds Text. A value of 3 gives Pdf Or Text, and 2 gives Text only. A value of 0 gives no
    ''' flags, unless the RA107-RAW check is true, in which case Pdf is still added.
    ''' </summary>
    Shared Function SaveFormatEAkteDefault() As EAkteDocumentType
        Dim b As EAkteDocumentType
        Dim iVal As Integer = 1
        iVal = Main.Settings.RAGetProfileInteger("E-Akte", "Speicherformat", 3, Main.Settings.IniName_DP_Global)
        If (iVal And 1) = 1 Then b = b Or EAkteDocumentType.Pdf
        If (iVal And 2) = 2 Then b = b Or EAkteDocumentType.Text
        If Tools.IsGgfPDFErstellen107RAW Then ' RA107-RAW:
            Return b Or EAkteDocumentType.Pdf
        Else
            Return b
        End If
    End Function

    Public Property SaveFormatEAkte As EAkteDocumentType
        Get
            ' A stored value with no MainFlags bit counts as unset and is replaced by the
            ' configured default on first read. This is why a new document picks up the INI
            ' setting without an explicit assignment.
            If (m_SaveFormatEAkte And EAkteDocumentType.MainFlags) = 0 Then
                m_SaveFormatEAkte = SaveFormatEAkteDefault()
            End If
            ' Under RA107-RAW, Pdf is added to the returned value only; the stored field keeps
            ' what was set.
            If Tools.IsGgfPDFErstellen107RAW Then ' RA107-RAW:
                Return m_SaveFormatEAkte Or EAkteDocumentType.Pdf
            Else
                Return m_SaveFormatEAkte
            End If
        End Get
        Set(ByVal value As EAkteDocumentType)
            m_SaveFormatEAkte = value
        End Set
    End Property

    ''' <summary>
    ''' "ELY" is tested before "ELO", so a configuration containing "ELY" always yields DMS plus
    ''' ELO. A configuration containing only "ELO" sends to ELO alone, and any other configuration
    ''' saves to DMS only.
    ''' </summary>
    Shared Function SaveDestinationsDefault() As EnumSaveDestinations
        Dim Ziel As EnumSaveDestinations = 0
        If RARuntime.Instance.RADat(etPasswords.pWorkflowConfig).Contains("ELY") Then
            Ziel = EnumSaveDestinations.DMS Or EnumSaveDestinations.ELO
        ElseIf RARuntime.Instance.RADat(etPasswords.pWorkflowConfig).Contains("ELO") Then
            Ziel = EnumSaveDestinations.ELO
        Else
            Ziel = EnumSaveDestinations.DMS
        End If
        Return Ziel
    End Function

    Public Property SaveDestinations As EnumSaveDestinations
        Get
            Return m_SaveDestinations
        End Get
        Set(ByVal value As EnumSaveDestinations)
            m_SaveDestinations = value
        End Set
    End Property

    Public Shared ReadOnly Property SaveDefaultGrafikFormatFileExtension As String
        Get
            Return ".pdf"
        End Get
    End Property

    ''' <summary>
    ''' Holds the data source lock while the object is reset and filled. m_bLoadingData is True only
    ''' for the duration of the data source load. The result is the data source's return value, and
    ''' _checkIfVSInheritanceFromParent treats a nonzero value as a successful load.
    ''' </summary>
    Public Function Load(ByVal iRecordID As Integer) As Integer
        Using (New MySysLock(Me.DataSource))
            m_bLoadingData = True
            Reset()  ' Initialisierung
            Dim res As Integer = m_DataSource.Load(iRecordID, Me) ' Laden der Basisdaten
            m_bLoadingData = False

            Return res
        End Using
    End Function


    '  Speichern der Objektdaten in die Datenbank
    Public Overloads Function Save() As Integer
        ' Default save: ELO copies allowed, files copied, not a preview.
        Return Save(True, True, False)
    End Function
    Friend Overloads Function Save(ByVal bInElo As Boolean) As Integer
        Return Save(bInElo, True, False)
    End Function
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)>
    <System.ComponentModel.Browsable(False)>
    Public Overloads Function Save(bInElo As Boolean, bcopyfiles As Boolean, Optional bCreatingPreview As Boolean = False) As Integer
        ' Callers without context get a fresh attributes object; the full overload requires a
        ' non-null one.
        Return Save(bInElo, bcopyfiles, bCreatingPreview, New DMSDocumentChangedAttributes)
    End Function

    ''' <summary>
    '''   Saves the current <see cref="DMSDocument"/> including attachments etc.
    ''' </summary>
    ''' <param name="bInElo">Indicates whether to send this document to ELO (if there is a configuration and the needs apply)</param>
    ''' <param name="bcopyfiles">Indicates whether to copy the most recent files to the corresponding final location (e.g. the EA Regulardrive in case of a WorkItem etc.)</param>
    ''' <param name="bCreatingPreview">Hint, whether the <see cref="Save"/> call is due to the creation/generation of a document preview</param>
    ''' <param name="saveAttibutes">Hints regarding the context of this <see cref="Save"/> invocation</param>
    ''' <returns>The RecordID of the (possibly newly) saved <see cref="DMSDocument"/></returns>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)>
    <System.ComponentModel.Browsable(False)>
    Public Overloads Function Save(bInElo As Boolean, bcopyfiles As Boolean, bCreatingPreview As Boolean, saveAttibutes As DMSDocumentChangedAttributes) As Integer
        If saveAttibutes Is Nothing Then Throw New ArgumentNullException("saveAttibutes")

        ' The attributes are cloned, so the VS-inheritance, preview, new-files and new-record
        ' adjustments below never change the caller's object.
        Dim attributes As DMSDocumentChangedAttributes = DirectCast(saveAttibutes.Clone(), DMSDocumentChangedAttributes)

        oTrace.Trace(contracts.XPtraceSysDebug.TRACE_LEVEL, "Save", bInElo.ToString() & ", " & bcopyfiles.ToString())
        ' Each call gets an increasing id for the log. The indentation counter rises by one per
        ' nested Save and is decremented in Finally, at two spaces per level. For example, the
        ' outer save logs with 2 spaces and an attachment saved inside it logs with 4.
        Dim saveID As Long = Interlocked.Increment(_SaveCounter)
        Dim saveIndent As String = New String(" "c, Interlocked.Increment(_SaveLoggerIndentation) * 2)
        If _SaveLogger IsNot Nothing Then
            _SaveLogger.LogInfo("{0}DMSDocument.Save In       CallID={1}, RecordID={2}", saveIndent, saveID, RecordID)
        End If
        ' The previous _InSaveFunction value and pool path are kept so that Finally restores them.
        ' Without this, a nested attachment save would reset the outer save's flag to False.
        Dim saveInSaveFunction As Boolean = _InSaveFunction
        Dim saveIniFilePath As String = Me.m_DataSource.PoolPath
        ' A snapshot of the fields before any change in this call. It is passed to the
        ' data-changed listener after the commit as the old state.
        Dim oldDocFields As New DMSDocumentFields(Me)

        ' A data source carrying an "LXBCreator" property skips both the Verfuegung consistency
        ' check and CheckSpecialCases below.
        Dim isLxbCreator As Boolean = (Me.DataSource.GetProperty("LXBCreator") IsNot Nothing)


        If Not isLxbCreator AndAlso Tools.ShouldCheckVerfuegungConsistency Then
            Tools.checkVerfuegungConsistency(Me)
        End If

        Try
            _InSaveFunction = True
            ' RecordID 0 marks a new record for this save; bDocAdded below uses RecordID <= 0.
            _bNewRecord = (Me.RecordID = 0)
            _theTrace.logInfo("RecordID: {0}, _bNewRecord: {1}", Me.RecordID, _bNewRecord)
            _tracer.logInfo("RecordGuID: {0}", Me.RecordGuid)
            ' File paths are resolved against the Akte's pool for the whole save; the original
            ' pool path returns in Finally.
            Me.m_DataSource.PoolPath = Me.Akte.PoolPath

            If Not isLxbCreator Then If Not Me.Deleted Then CheckSpecialCases()
            ' An empty responsible person is filled from the Akte unless _IgnoreSB is set.
            If Sachbearbeiter.IsEmpty() AndAlso Not _IgnoreSB Then
                Sachbearbeiter = Akte.AktenSachbearbeiter
            End If
            ' With no Akte number but a postbox value, the postbox number becomes the Akte number,
            ' with Jahrgang2 set to 50.
            If String.IsNullOrEmpty(Akte.Akte) AndAlso BenPostfach > 0 Then
                Akte.Nummer = BenPostfach
                Akte.Jahrgang2 = 50s 'KEY-Migration: mME
            End If
            ' Falls der Parent dasselbe Stichwort hat (z.B. als Original-DMSDocument),
            ' so muessen die VS-Eintraege vom Vater uebernommen werden (gilt nur eine Ebene!)
            attributes = _checkIfVSInheritanceFromParent(attributes)

            ' Evaluated now because SetPropertiesAsUnchanged later clears DataChanged. It is True
            ' only for an existing record whose VS flag is set and was changed in this edit. After
            ' the commit it decides whether InheritVSToChildren stays on.
            Dim vsAlreadyAssignedAndNotAddedDueToDataChange = Not _bNewRecord AndAlso _hasVertrauensStellungObject.Value AndAlso _hasVertrauensStellungObject.DataChanged

            prepareAttachmentsAndSignatures()

            ' During export the change timestamp is kept. For new records whose attachments are
            ' stored on the archive drive, the archive-drive convention check runs first.
            If Not isExporting Then
                Geaendert = DateTime.Now
                If _bNewRecord AndAlso DMSSettings.IsStoreAttachmentsOnArchiveDrive Then
                    checkArchivLWConvention(True)
                End If
            End If

            ' Captured before the database write assigns a RecordID, so newness is still known
            ' after the commit.
            Dim bDocAdded As Boolean = RecordID <= 0
            Dim bSaved As Boolean = False
            ' Makes the preparation, the sending mark and the file copies run at most once, even
            ' if the loop body runs again.
            Dim bAlreadyPrepared As Boolean = False

            ' die Whileschleife dient dem Retry bei Dead-Locks 
            ' (z.B. StoredProcedure bekommt Null als Rückgabewert => neue Kopie wird NICHT angelegt => Locking-Schutz hilft nicht!)
            Dim maxRetry As Integer = 1
            ' With maxRetry at 1 the body runs once, and a DbException is logged and then
            ' rethrown. A larger value would allow another pass unless
            ' _ShouldStopCurrentOperation_ asks to stop.
            For p As Integer = 1 To maxRetry
                Try

                    ' Stellt sicher, dass die Transaktion vollständig beendet wird (Rollback, Commit etc.)
                    Using New WriteConnection(Me.m_DataSource)

                        ' Nothing liefert auch False zurück, prueft auf Open!
                        If Me.m_DataSource.WriteConnectionIsConnected() Then
                            ' If no write connection is open, no transaction starts and bSaved
                            ' stays False. In that case the events and listener below are skipped,
                            ' but OnDocumentSaved is still raised and RecordID is returned.
                            Me.m_DataSource.BeginTransaction()

                            ' Verhindert u.a. Dublettenerzeugung bei Lock-Timeout-Problemen (bug89783)
                            Try
                                If Not bAlreadyPrepared Then
                                    '
                                    ' Das Versenden dann als erledigt markieren
                                    If SendenAls_SofortNachricht Then GesendetAls_SofortNachricht = True

                                    bAlreadyPrepared = True ' bzw. nur an dieser Stelle auf TRUE setzen

                                    ' When the data source declines preparation, file copying and
                                    ' path normalization are skipped, but field values, attributes
                                    ' and attachments are still written.
                                    If Me.m_DataSource.PrepareForSaving(Me) Then
                                        If bcopyfiles AndAlso Not Deleted Then
                                            Try
                                                ' Zuerst die Datei-Operationen ausfuehren:
                                                CopyFiles() ' bewirkt potentiell, dass: "ReadOnly = PhysicallyReadOnly"
                                            Catch ex As Exception
                                                Tools.ErrorMessage(ex, True)
                                                Throw
                                            End Try
                                        End If
                                        ' Falls bei der Kopie ein Archiv gewaehlt wurde, so sollen weitere Kopien auch dorthin landen!
                                        If Not Me.isExporting AndAlso IO.Path.IsPathRooted(DateinameOrg) Then
                                            ' A rooted original file name is passed through the
                                            ' data source's path resolution. This lets later
                                            ' copies land where this copy was placed, for example
                                            ' an archive.
                                            DateinameOrg = Me.m_DataSource.GetFilePath(DateinameOrg, "", False, "")
                                        End If
                                    End If
                                End If

                                ' The file-system changes prepared here are undone by
                                ' rollbackFSMitSB on failure and confirmed by commitFSMitSB after
                                ' a successful save.
                                checkFSMitSB_BeforeSaving()

                                ' Die Datenbankupdates durchfuehren:
                                oTrace.Trace("Save", "SaveDMSFieldValues")
                                m_DataSource.SaveDMSFieldValues(Me)

                                '
                                ' Entsprechend kann der Datensatz dann noch leicht abgewandelt werden:
                                '
                                If Me._BenPostfach.DataChanged Then ' solange nur das Post überflogen wurde (und der Bearbeiter noch nicht aktiv geworden ist!)
                                    ' Ruecksetzten, so ohne PostkorbAuswirkung, da eh das Post behandelt wird!
                                    SetPropertiesAsUnchanged()
                                    ' Prüfen, ob eine Postkorbänderung (von/auf Postkorb) erfolgt ist, um ggf. Änderungen vorzunehmen:
                                    AddToPostkorb()
                                Else ' Falls der Datensatz nur als geändert markiert wurde => nicht als geändert markieren:
                                    ' Both branches clear the change flags after the write. Only a
                                    ' changed postbox value additionally triggers AddToPostkorb.
                                    SetPropertiesAsUnchanged()
                                End If

                                ' Attribute files are saved before the attachments, inside the
                                ' same transaction.
                                saveAttributeFiles(True)

                                ' Each attachment is saved as a child document through
                                ' SaveAttachment within this transaction. bInElo is False for
                                ' them, so only the parent's SaveInELO sends copies to ELO.
                                If m_ColAttachments IsNot Nothing AndAlso m_ColAttachments.Count > 0 Then
                                    oTrace.Trace("Save", "Attachments " & m_ColAttachments.Count.ToString())

                                    For Each att As Attachment In m_ColAttachments
                                        SaveAttachment(False, att)
                                    Next
                                End If

                                oTrace.Trace("Save", "now commit")
                                ' ELO copies below are made only after this commit, and only when
                                ' the caller allowed them and the destinations include ELO.
                                m_DataSource.Commit()

                                If _SaveLogger IsNot Nothing Then _SaveLogger.LogInfo("{0}DMSDocument.Save Commited CallID={1}, RecordID={2}", saveIndent, saveID, Me.RecordID)

                                bSaved = True

                                ' Bei Bedarf auch ELO Kopien erzeugen
                                If bInElo AndAlso SaveDestinations.Contains(EnumSaveDestinations.ELO) Then
                                    SaveInELO()
                                End If

                            Catch ex2 As Exception
                                ' A failing rollback is only traced, so the exception from the
                                ' save itself is the one rethrown.
                                Try
                                    If _SaveLogger IsNot Nothing Then _SaveLogger.LogInfo("{0}DMSDocument.Save Rollback CallID={1}, RecordID={2}", saveIndent, saveID, Me.RecordID)
                                    m_DataSource.Rollback()
                                    rollbackFSMitSB()
                                Catch ex3 As Exception
                                    ' Fehler beim Rollback wird nicht behandelt; der Originalfehler (aus dem Try-Block) ist entscheidend!
                                    Tools.ErrorMessage(ex3, True) ' => Trace
                                End Try
                                Throw
                            End Try
                        End If ' Write-Access

                    End Using

                    ' Reached after a completed transaction and also when no write connection was
                    ' available.
                    Exit For

                Catch ex As DbException
                    ' Database errors are logged with the call id before the retry decision.
                    Tools.ErrorMessage(ex, True)
                    If _SaveLogger IsNot Nothing Then _SaveLogger.LogError("{0}DMSDocument.Save Error    CallID={1}, RecordID={2}, Error={3}", saveIndent, saveID, Me.RecordID, ex.ToString())
                    If ExternCalls._ShouldStopCurrentOperation_(100) OrElse maxRetry = 1 Then
                        Throw
                    End If
                End Try
            Next

            ' Events and the listener run only after a committed save.
            If bSaved Then
                Me.commitFSMitSB()
                ' When the deleted flag was toggled, a now-deleted record raises the deleted
                ' event, while an undeleted record is reported as added. The flag is cleared so
                ' the next save does not report it again.
                If m_DeletedChanged Then
                    If Me.Deleted Then
                        OnDocumentDeleted(Me, New DMSDocumentEventArgs(Me))
                    Else
                        bDocAdded = True
                    End If
                    m_DeletedChanged = False
                End If
                ' Hier das Event werfen!
                If bDocAdded Then
                    OnDocumentAdded(Me, New DMSDocumentEventArgs(Me))
                End If

                If m_ColAttachments IsNot Nothing Then
                    ' Cleared after the events, so handlers for the added event still see the
                    ' attachments.
                    m_ColAttachments.Clear() ' Markiere, dass alles abgearbeitet wurde (Events)
                End If

                If attributes.InheritVSToChildren Then
                    ' An InheritVSToChildren request survives only when the VS flag was already
                    ' set and changed on an existing record; otherwise it becomes False.
                    attributes.InheritVSToChildren = vsAlreadyAssignedAndNotAddedDueToDataChange
                End If

                attributes.ChangedDueToCreatePreview = bCreatingPreview
                attributes.NewFiles = bcopyfiles
                attributes.NewRecord = bDocAdded

                If Me.DataSource.DataChangedListener IsNot Nothing Then
                    ' The listener receives the pre-save snapshot and this document, with
                    ' attributes describing preview, new files and new record.
                    DataSource.DataChangedListener.DMSDocumentChanged(Me.DataSource, oldDocFields, Me, attributes)
                End If

            End If ' RecordID/NewRecord

            ' Dieses Event kann auch für fachliche Entscheidungen genutzt werden (siehe z.B. "w1bBinderEinheftenHW9_Aktion")
            Try
                ' Handler exceptions are only logged, so a handler cannot turn a completed save
                ' into a failure.
                Me.DataSource.OnDocumentSaved(New DMSDocumentEventArgs(Me))
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try
            Return RecordID
        Catch ex As Exception
            ' Every failure inside the Try, including a rethrown DbException, leaves as an
            ' RADMSException wrapping the original.
            Tools.ErrorMessage(ex, True) ' => Trace
            If _SaveLogger IsNot Nothing Then _SaveLogger.LogError("{0}DMSDocument.Save Error    CallID={1}, RecordID={2}, Error={3}", saveIndent, saveID, Me.RecordID, ex.ToString())
            '
            Throw New RADMSException("Fehler beim Speichern eines Dokumentes in der E-Akte", ex)
        Finally
            ' Restores the pool path and the in-save flag and decrements the log indentation,
            ' whether the save succeeded or failed.
            m_DataSource.PoolPath = saveIniFilePath
            _InSaveFunction = saveInSaveFunction
            If _SaveLogger IsNot Nothing Then _SaveLogger.LogInfo("{0}DMSDocument.Save Out      CallID={1}, RecordID={2}", saveIndent, saveID, Me.RecordID)
            Interlocked.Decrement(_SaveLoggerIndentation)
            oTrace.Trace(contracts.XPtraceSysDebug.TRACE_EXIT, "Save")
        End Try

    End Function

    Private Function _checkIfVSInheritanceFromParent(attributes As DMSDocumentChangedAttributes) As DMSDocumentChangedAttributes
        ' Inheritance applies only when requested, when this document has no VS of its own and no
        ' pending VS change, and when a parent record id is set.
        If attributes.InheritVSFromParent AndAlso _
                            Not Me.HasVertrauensStellung AndAlso _
                            Not _hasVertrauensStellungObject.DataChanged AndAlso _
                            ParentDocRecordID <> 0 Then 'use ParentDocRecordID instead of DMSDocParent!
            Dim key As String = "$DocSaveParent" & ParentDocRecordID.ToString()
            ' Parent fields are cached for one second (sliding) under a key built from the parent
            ' id. Several attachments saved in quick succession for the same parent therefore
            ' share one parent load.
            Dim parentDoc As DMSDocumentFields = TryCast(MemoryCache.Default.Get(key), DMSDocumentFields)
            If parentDoc Is Nothing Then
                ' load Parent-DMSDocument (instead of loading all VS-Ids/Objects:
                Using doc As New DMSDocument(Me.DataSource)
                    ' A nonzero Load result counts as success; only then is the parent cached.
                    If doc.Load(Me.ParentDocRecordID) <> 0 Then
                        parentDoc = New DMSDocumentFields(doc)
                        MemoryCache.Default.Add(key, parentDoc, New CacheItemPolicy With {.SlidingExpiration = TimeSpan.FromSeconds(1)})
                    End If
                End Using
            End If
            ' When parentDoc is Nothing, the null-conditional yields Nothing, which If treats as
            ' False. The flag is then cleared on the cloned attributes.
            If parentDoc?.HasVertrauensStellung Then 'seems to have been Load()ed correctly:
                Me.HasVertrauensStellung = parentDoc.HasVertrauensStellung
                ' Only the VS flag and the co-user ids are taken from the parent; no other field
                ' is changed here.
                Me.VertrauenstellungCoUserIds = parentDoc.VertrauenstellungCoUserIds
                'nothing else (after Load()) should be changed anymore e.g. no order/change - only add new VS-Users:
                'no increase for VSChange=100 since the VS have been the WorkItem's ones previously!
            Else
                attributes.InheritVSFromParent = False
            End If
        End If
        Return attributes
    End Function

    Private Sub AddToPostkorb()
        ' The flag stops a nested call from re-entering the data source's postbox update while one
        ' is running; it is reset in Finally.
        If Not _IsInAddToPostkorb Then
            Try
                _IsInAddToPostkorb = True
                m_DataSource.AddToPostkorb(Me)
            Finally
                _IsInAddToPostkorb = False
            End Try
        End If
    End Sub

    ' Speicherung der Attachments
    Private Sub SaveAttachment(ByVal bInElo As Boolean, ByVal att As Attachment)
        ' An attachment that already carries record fields has been saved before and goes to
        ' SaveAttachmentEx instead.
        If att.DMSDocFields IsNot Nothing Then
            SaveAttachmentEx(bInElo, att)
            Return
        End If

        ' Only named attachments that are not signature files become child documents. A signature
        ' file reaches the database as an attribute file of the attachment it belongs to.
        If att.FileName.IsNotEmpty AndAlso att.FileType <> Attachment.eAttachments.eAttSignierDatei Then
            Using objDMSDocument As New DMSDocument(m_DataSource, Me)
                'handlers to be removed, afterwards, otherwise, document-E-Akte-Info entry and RAM.GoZips would be saved
                AddHandler objDMSDocument.DMSDocumentAdded, AddressOf OnDocumentAdded
                AddHandler objDMSDocument.DMSDocumentDeleted, AddressOf OnDocumentDeleted

                Dim doc As DMSDocument = objDMSDocument
                ' A zero RecordID makes the nested Save insert the child as a new record.
                doc._RecordID.Initialize(0)

                If att.Bemerkung.IsNotEmpty Then
                    doc.Bemerkung = att.Bemerkung
                End If

                ' The child is linked to this document by record id, pseudo id and GUID. It gets
                ' no attachment collection of its own, so its Save does not recurse further.
                doc.ParentDocRecordID = Me.RecordID
                doc.m_ColAttachments = Nothing
                doc.PseudoParentDocRecordID = Me.PseudoRecordID
                doc.ParentRecordGuid = Me.RecordGuid
                doc.IsContainerOfSignedDocs = False
                If att.SignatureAttachment IsNot Nothing Then
                    ' A signed attachment takes its order from the attachment and carries its
                    ' signature file as an attribute file.
                    doc.Order = att.Order
                    doc.addAttributeFile(att.SignatureAttachment.FileName)
                End If
                doc.Signiert = (att.FileType = Attachment.eAttachments.eAttSigniert)
                doc._objDateiname.Initialize(att.FileName)
                doc._objDateinameOrg.Initialize(att.FileName)
                doc._objDateinameDruck.Initialize(String.Empty)
                doc._BenPostfach.Initialize(eBenPostfach.eWeder)
                doc.BenPostfach = Me.BenPostfach
                doc.Fulltext = att.Fulltext
                doc.Quelle = DefaultQuelle4Attachment
                ' The current indentation is copied so the child's log lines sit one level deeper
                ' than the parent's.
                doc._SaveLoggerIndentation = Me._SaveLoggerIndentation

                doc.Save(bInElo)

                If att.SignatureAttachment IsNot Nothing Then
                    ' Cleared so that the signature file is not attached again on a later pass.
                    att.SignatureAttachment = Nothing ' signature already considered above!
                End If
                doc = Nothing

                RemoveHandler objDMSDocument.DMSDocumentAdded, AddressOf OnDocumentAdded
                RemoveHandler objDMSDocument.DMSDocumentDeleted, AddressOf OnDocumentDeleted
                ' Storing the child's fields marks the attachment as saved. A repeated
                ' SaveAttachment then goes to SaveAttachmentEx, and SaveInELO builds the child's
                ' file from these fields.
                att.DMSDocFields = New DMSDocumentFields(objDMSDocument)
            End Using ' objDMSDocument
        End If
    End Sub

    ' Speicherung der E-Akten-Kopien für ELO
    Private Sub SaveInELO()
        Dim objELO As New ELO

        objELO.AbsenderEmpfaenger = Me.AbsenderEmpfaenger
        objELO.Aktennummer = New Aktennummer(Me.Akte)
        objELO.Bemerkung = Me.Bemerkung
        objELO.Date = Me.Dokumentdatum
        objELO.Diktatzeichen = Me.Diktatzeichen
        objELO.ShortPoolName = Main.GetShortPool(DataSource.DatPath, Me.Akte.PoolPath)
        objELO.Rubrik = Me.Rubrik
        objELO.Schlagwort = Me.Schlagwort
        objELO.Source = SourceModule

        ' Erzeugen eines neuen temporären Verzeichnisses
        Dim strTmp As String = IO.Path.GetTempFileName()
        ' The unique temp file name is reused as a directory: the file just created is deleted and
        ' a directory is created at that path.
        CType(DataSource.IoFile, IFileSystem).Delete(strTmp)
        RARuntime.Instance.RACreatePath(strTmp)

        ' Zusammenstellen der Namen für die Dateien
        Dim dmsFiles As List(Of String)
        ' Capacity is one slot for the main file plus one per attachment.
        If m_ColAttachments Is Nothing Then
            dmsFiles = New List(Of String)(1)
        Else
            dmsFiles = New List(Of String)(1 + m_ColAttachments.Count)
        End If
        dmsFiles.Add(GetDMSFile(FileCopyType.OrgFileCopy, strTmp.CombinePath(GetFriendlyFileName())))

        If m_ColAttachments IsNot Nothing Then
            For Each att As Attachment In m_ColAttachments
                ' Each attachment's fields were filled by SaveAttachment during this save, before
                ' SaveInELO runs.
                Using objDMSDocument As New DMSDocument(att.DMSDocFields)
                    dmsFiles.Add(objDMSDocument.GetDMSFile(FileCopyType.OrgFileCopy, strTmp.CombinePath(objDMSDocument.GetFriendlyFileName)))
                End Using
            Next
        End If

        ' Abspeichern der Temp-Kopien
        objELO.Files = dmsFiles.ToArray()
        objELO.Save()

        ' Löschen der temporären Kopien
        For Each File As String In dmsFiles
            ' Paths inside the archive are never deleted here; they only produce a warning trace.
            If DataSource.IstImArchiv(File) Then ''WICHTIG: Da GetDMSFile bereits für die temporäre Datei einen Archiv-Pfad liefert
                Tools.clsDebug().Trace(XPtraceSysDebug.TRACE_WARNING, "SaveInELO", "Datei """ & File & """ ist keine temporäre Datei: GetDMSFile muss überprüft werden") '' schadet aber nicht usw.
            Else
                Call MyFile.KillFile(File, False)
            End If
        Next

        ' The temporary directory is removed when the process ends, not immediately.
        MyFile.KillDirectoryOnProcessEnd(strTmp)

    End Sub

    ' Deletes a DMSDocument Mark as Deleted
    Public Sub DeleteForReorgAblage()
        ' Under the lock, the Akte's deleted-for-filing flag is set once, and the record is
        ' flagged Deleted in memory. This method does not save that change. Files go to trash only
        ' when no other record uses the same file name.
        Using (New MySysLock(Me.DataSource))
            If Not GoZips.GoAbgelegteAkten.HasDeletedForAblageFlag(Me.m_DataSource, Me.Akte) Then
                GoZips.GoAbgelegteAkten.HasDeletedForAblageFlag(Me.m_DataSource, Me.Akte) = True
            End If
            Deleted = True

            If Not AnyOtherDMSDocumentSharesFile() Then
                m_DataSource.MoveToTrash(Me, Dateiname)
                m_DataSource.MoveToTrash(Me, DateinameDruck)
            Else
                _theTrace.logInfo("Dateien des Datensatzes {0} werden nicht gelöscht, da diese von anderen Datensätzen noch geteilt werden", RecordID)
            End If
        End Using
    End Sub

    ' Löscht ein DMSDocument-Objekt
    Public Function Delete(DeleteMode As DMSDocument.DeleteMode, bAskBeforeDel As Boolean, bInclAttachment As Boolean) As Boolean
        ' Every attachment is copied in turn into one reusable document and deleted. The first
        ' failed deletion returns False before this document itself is deleted.
        If bInclAttachment Then
            Using attachments As DMSDocumentListBase = getAttachmentDocs()
                Using doc As New DMSDocument(Me.DataSource)
                    For Each attdoc As DMSDocumentFields In attachments
                        doc.Copy(attdoc)
                        If Not doc.Delete(DeleteMode, bAskBeforeDel) Then Return False
                    Next
                End Using
                attachments.Clear()
            End Using
        End If
        Return (Me.Delete(DeleteMode, bAskBeforeDel))
    End Function
    Public Function Delete(DeleteMode As DMSDocument.DeleteMode, bAskBeforeDel As Boolean) As Boolean
        ' When the data source supplies a delete callback, the request is serialized with a field
        ' snapshot and reported as True without deleting anything now.
        Dim callback = DirectCast(m_DataSource.CreateCallbackInstance(DMSDocumentDataSourceBase.SpecialImplementations.DMSDocument_Delete.ToString()), DMSDocumentDeleteCallBack)
        If callback Is Nothing Then
            Delete = Me.Delete_New(DeleteMode, bAskBeforeDel)
        Else
            callback.DMSDocumentFields = New DMSDocumentFields(Me)
            callback.bAskBeforeDel = bAskBeforeDel
            callback.DeleteMode = DeleteMode
            m_DataSource.SerializeCallBack(callback)
            Delete = True
        End If
    End Function
    Private Function Delete_New(DeleteMode As DMSDocument.DeleteMode, bAskBeforeDel As Boolean) As Boolean
        Dim bMoveToTrash As Boolean = True
        ' The extra option is removed from the mode, so the equality test against ForOutsourceOnly
        ' below works. For example, ForOutsourceOnly Or the option gives bMoveToTrash False and
        ' mode ForOutsourceOnly.
        If DeleteMode.Contains(DMSDocument.DeleteMode.ZusatzOption_DateiNICHTInsGeloeschtVerzeichnis) Then
            bMoveToTrash = False
            DeleteMode = DeleteMode And Not DMSDocument.DeleteMode.ZusatzOption_DateiNICHTInsGeloeschtVerzeichnis
        End If

        Using New WriteConnection(m_DataSource)
            ' Nothing liefert auch False zurück, prueft auf Open, falls eine Connection benötigt wurde!
            If m_DataSource.WriteConnectionIsConnected() Then

                Dim deleterCollection As New Deleter.DeleterCollectionDeleter

                '  Löschen aller User-Daten:
                If DeleteMode = DMSDocument.DeleteMode.ForOutsourceOnly Then

                    ' The outsource-only path returns early: no cleanup of older versions, no
                    ' web-Akte deleter and no listener notification.
                    deleterCollection.Add(Deleter.DMSDocumentDeleter.Deleter(DeleteMode))

                    deleterCollection.AskBefore = bAskBeforeDel
                    deleterCollection.OnDeleteMoveToTrash = bMoveToTrash
                    deleterCollection.Delete(Me)
                    Return True
                End If

                DeleteAllOlderVersionsAndFaultedCopies()

                'modul anwaltsoffice-text-dd
                If Me.IsQuelleDDOrText Then
                    ' Documents whose source is DD or text use the print-file deleter for the
                    ' chosen mode; all others use the shared default deleter.
                    deleterCollection.Add(Deleter.DMSDocumentDeleter.GetDruckDateiDeleter(DeleteMode))
                Else
                    deleterCollection.Add(Deleter.DMSDocumentDeleter.Instance)
                End If

                'modul webakte-mandantenporta
                deleterCollection.Add(New Deleter.DMSDocumentWebAkteDeleter)

                Try

                    deleterCollection.AskBefore = bAskBeforeDel ' => bDeleteAttributeFiles ist entsprechend gesetzt
                    deleterCollection.OnDeleteMoveToTrash = bMoveToTrash 'WICHTIG! => NICHT von bDeleteAttributeFiles abhängig
                    deleterCollection.Delete(Me)

                Catch ex As Exception
                    Throw   ' Reraise

                End Try

                ' Reached only when the deleters completed. The listener receives this document as
                ' old state and Nothing as new state.
                If Me.DataSource.DataChangedListener IsNot Nothing Then
                    Dim attributes As New DMSDocumentChangedAttributes() With {.ChangedDueToCreatePreview = False}
                    Me.DataSource.DataChangedListener.DMSDocumentChanged(Me.DataSource, Me, Nothing, attributes)
                End If
            End If
        End Using
        ' True is also returned when no write connection was open and nothing was deleted.
        Return True
    End Function

    Friend Function AnyOtherDMSDocumentSharesFile() As Boolean
        ' A blank file name counts as not shared, so callers go ahead with their file handling.
        If String.IsNullOrEmpty(Dateiname.Trim()) Then Return False

        Using list As DMSDocumentList = New DMSDocumentList(m_DataSource)
            ' Any record returned by the file-name query with a RecordID other than this one's
            ' counts as sharing the file.
            If list.QueryDocuments(Dateiname) > 0 Then
                For Each doc As DMSDocumentFields In list
                    If doc.RecordID <> RecordID Then
                        Return True
                    End If
                Next
            End If
        End Using
        Return False
    End Function

    ' Löscht ein DMSDocument-Objekt
    Public Sub FinalDelete()
        ' Acts only on records already flagged Deleted. Shared files are kept, but the database
        ' record is removed either way.
        Using (New MySysLock(Me.DataSource))
            If Me.Deleted Then
                If Not AnyOtherDMSDocumentSharesFile() Then
                    moveAttrFilesToTrash()
                    m_DataSource.MoveToTrash(Me, Dateiname)
                    m_DataSource.MoveToTrash(Me, DateinameDruck)
                Else
                    _theTrace.logInfo("Dateien des Datensatzes {0} werden nicht gelöscht, da diese von anderen Datensätzen noch geteilt werden", RecordID)
                End If
                Me.m_DataSource.DeleteRecord(Me)
            End If
        End Using
    End Sub

    ' UT-Kuerzel
    Public Sub FinalDeleteEx(bMoveToTrash As Boolean)
        ' With bMoveToTrash set, the work is done by FinalDelete. Otherwise attribute files and
        ' both document files are removed permanently, and for archived files all versions and
        ' faulted copies go too.
        Using (New MySysLock(Me.DataSource))
            If bMoveToTrash Then
                FinalDelete()
                Return
            End If
            If Me.Deleted Then
                If Not AnyOtherDMSDocumentSharesFile() Then

                    deleteAllAttributeFiles()

                    For Each datei As String In {Me.Dateiname, Me.DateinameDruck}
                        If Me.IstImArchiv(datei) Then
                            Me.DataSource.DeleteAllVersionsAndFaultedCopies(Me.DataSource.GetDescOrderedFileVersionsFromAR(GetFilePath(datei, True)))
                        Else
                            m_DataSource.DeleteFile(GetFilePath(datei, True))
                        End If
                    Next
                Else
                    _theTrace.logInfo("Dateien des Datensatzes {0} werden nicht gelöscht, da diese von anderen Datensätzen noch geteilt werden", RecordID)
                End If
                ' Only a stored record (RecordID above 0) is removed from the database.
                If RecordID > 0 Then Me.m_DataSource.DeleteRecord(Me)
            End If
        End Using
    End Sub

    Public Overloads Function GetFilePath(ByVal sFilename As String, ByVal sPoolPath As String,
                                          Optional bAbsolutPath As Boolean = False) As String

        Return m_DataSource.GetFilePath(sFilename, sPoolPath, bAbsolutPath, "")
    End Function

    ''' <summary>
    ''' Resolves against this document's Akte pool rather than a given pool path.
    ''' </summary>
    Public Overloads Function GetFilePath(ByVal sFilename As String, Optional bAbsolutPath As Boolean = False) As String
        Return m_DataSource.GetFilePath(sFilename, Me.Akte.PoolPath, bAbsolutPath, "")
    End Function

    Public Function IstImArchiv(ByVal sFile As String) As Boolean
        Return m_DataSource.IstImArchiv(sFile)
    End Function

    ' Prueft, ob Datei als Soll-Objekt vorhanden ist
    Private Function CheckForFile(ByVal Filename As String) As String
        Dim result As String = String.Empty
        If String.IsNullOrEmpty(Filename) OrElse result.IsNotEmpty() Then
            Return result
        End If

        ' An existing file is returned unchanged.
        If m_DataSource.FileExists(Filename) Then
            Return Filename
        End If
        ' Bug 76318: Prüfen, ob die Datei, trotz aller Bemühungen, nicht gefunden wird, weil das Pool nicht gewechselt wurde:
        If ArchivLWHelper.istAusgelagerteDatei(Filename) Then
            _theTrace.logInfo("Hinweis (ID: {0}, Akte: {1}): die ausgelagerte Datei {2} existiert nicht!", RecordID, Akte.Akte, Filename)
            Dim databasesWereCorrectlySet = Maintainance.General.CArchivLWFileFinderAndCorrection.isAkteBereitGeprueft(m_DataSource, Akte)
            Dim korrektoinsLogFile = Maintainance.General.CArchivLWFileFinderAndCorrection.getAchivKorrekturLogFile(Akte)
            If Not databasesWereCorrectlySet Then
                _theTrace.logInfo("Aktenprüfung {0} ist noch nicht erfolgt und wird jetzt im Hintergrund gestartet...", Akte.Akte)
                Maintainance.General.CArchivLWFileFinderAndCorrection.runForAkteAsProcess(Akte, False, False)
                'WICHTIG: genügt nicht, direkt NEU zu suchen, da unklar:  DataSource.GetFilePath(datei, True)
                Dim abweichung = String.Empty
                _theTrace.logInfo("Einzeldokument (ID: {0}, Akte: {1}, Datei: {2}) wird exklusiv geprüft und ggf. korrigiert...", RecordID, Akte.Akte, Filename)
                Dim reloadTriggered = Maintainance.General.CArchivLWFileFinderAndCorrection.dispatchSingleDoc(Me, abweichung)
                _theTrace.logInfo("Einzeldokument (ID: {0}, Akte: {1}, Datei: {2}) wurde exklusiv geprüft, korrigiert={3}", RecordID, Akte.Akte, Filename, reloadTriggered)
                If DataSource.FileExists(Filename) Then
                    _tracer.logInfo("Die Korrektur der Datei {0} (ID: {1}, Akte: {2}) scheint erfolgt zu sein. Siehe {3}", Filename, RecordID, Akte.Akte, korrektoinsLogFile)
                    Return Filename 'this may still not be a good idea but it's the best we could think of so far.
                Else
                    _tracer.logErr("{0} konnte nicht gefunden werden: {1} => siehe {2}", Filename, abweichung, korrektoinsLogFile)
                    _tracer.logErr("Versuche ggf. zum späteren Zeitpunkt erneut!")
                End If
            Else 'DB-Abgleich bereits durchgeführt und abweichung aufgetreten!
                _tracer.logErr("Die Akte {0} (Pool: {1}) wurde aber als bereits ""geprüft"" markiert! Siehe {2}", Akte.Akte, Akte.PoolPath, korrektoinsLogFile)
                _tracer.logErr("Hinweis: Ggf. ist der Dateiverlust {0} womöglich nicht auf den Archivierungsvorgang zurückzuführen!", Filename)
                _tracer.logErr("Bei Bedarf sollte handisch nach der Datei {0} in sämtlichen ArchivLWs gesucht werden!")
            End If
        End If

        Return result
    End Function

    ' Temporären Pfad ermitteln für EditFile
    Private Function GetTempFile() As String
        ' The prefix and id are appended directly to the temp path, so record 42 yields the temp
        ' path followed by "$ea42".
        Return RARuntime.Instance.RATempPath & "$ea" & RecordID.ToString()
    End Function

    ' Betrachtene dieses Dokument
    Public Sub EditFile()
        ' Delegates to the window-handle overload with IntPtr.Zero.
        EditFile(IntPtr.Zero)
    End Sub

End Class
End Namespace
