' Provides the document data source for ArchivLW, an Access database named arc_aarchiv.mdb whose
' files live under the archive root path from DMSSettings. Most behaviour comes from
' DMSDocumentSource_GoExport2MDB, with three changes. File names are converted to and from their
' ArchivLW form. Saved documents are flagged as ArchivLW in Ausgelagert and ArchivID. While
' FilterQueryResult is True, reads drop documents that ArchivLWHelper.isDocInArchivLW rejects.
' File writes go through a TransactionBasedFileOP that is begun, committed and rolled back
' together with the database transaction, and record writes go through generic inserter classes.
Option Strict On
Option Explicit On

Imports galvolin.bu.dms.Data.FileSystem
Imports galvolin.bu.dms.Data.GoZips
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data.DMSDocumentChanged
Imports galvolin.bu.dms.Data.DataSources.MobileBox
Imports System.Data.Common
Imports System.Threading

Namespace Data.DataSources

    ''' <summary>
    ''' Health checks from IDBHealthInfo are passed to the base only after the database file has
    ''' been ensured.
    ''' </summary>
    Friend Class DMSDocumentSource_MDB_ArchivLW
        Inherits DMSDocumentSource_GoExport2MDB
        Implements IDBHealthInfo

        ''' <summary>
        ''' Shared by all instances; the shown code uses it only to log exceptions before they are
        ''' rethrown.
        ''' </summary>
        Protected Shared _tracer As New clsTraceNet("MDB_ArchivLW")

        ''' <summary>
        ''' Shared across all instances and built on the first read of DataChangedListener, so every
        ''' ArchivLW source notifies the same handler chain.
        ''' </summary>
        Private Shared _DataChangedListener As DMSDocumentChanged.DataChangedListener = Nothing

        ''' <summary>
        ''' IDs returned by tblElo_AktenArchiv_Update during the current transaction; emptied once
        ''' Commit or Rollback leave TrasactionCounter at 0, so an ID counts as already inserted
        ''' only within one outermost transaction.
        ''' </summary>
        Private _DocumentIDsNotCommitedYet As New HashSet(Of Integer)

        ''' <summary>
        ''' Number of calls currently inside tblElo_AktenArchiv_Update, changed with Interlocked so
        ''' concurrent calls keep an exact count.
        ''' </summary>
        Private _In_tblElo_AktenArchiv_Update As Long = 0

        Friend Sub New()
            MyBase.New()
            ' The archive path and the ArchivLW path are both set to the same root, and the
            ' overriding properties below return these fields rather than base values.
            MyBase.DatabaseName = "arc_aarchiv.mdb"
            _sDMSArchivPath = DMSSettings.ArchivRootPath
            _sDMSArchivLWPath = _sDMSArchivPath
        End Sub

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            ' New instances come from the factory with model MSAccess_ArchivLW, so they are
            ' ArchivLW sources again rather than the base export type.
            Return CreateNewDataSource(DataSourceModel.MSAccess_ArchivLW)
        End Function

        Friend Overrides ReadOnly Property DataChangedListener As DMSDocumentChanged.DataChangedListener
            Get
                ' The chain is built once. Verfügung and Notiz deletion run last, and the text
                ' view logger is put first only if logging was enabled at the first access; later
                ' changes to LogEnabled do not alter the chain.
                If _DataChangedListener Is Nothing Then
                    _DataChangedListener = New DMSDocumentChanged.DataChangedListener()
                    _DataChangedListener.AddLast(New DeleteAllVerfügungen())
                    _DataChangedListener.AddLast(New DeleteAllNotizen())
                    If TextViewLogger.LogEnabled Then
                        _DataChangedListener.AddFirst(New LogForTextView())
                    End If
                End If
                Return _DataChangedListener
            End Get
        End Property

        Public Overrides Function IstAkteArchiviert(ByVal AktenNr As Aktennummer) As eAktenArchivierungsArt
            Dim eArt As eAktenArchivierungsArt = eAktenArchivierungsArt.None
            ' A file counts as archived only when it is filed and its e-file archiving date is not
            ' earlier than its filing date. A file archived before it was filed, or not filed at
            ' all, returns None without opening any data source.
            If AktenNr.IstAbgelegt AndAlso AktenNr.clsAkte.dtEAkteArchivierung >= AktenNr.clsAkte.dtAblagedatum Then
                ' A separate default data source is opened to look for a Go container zip: with
                ' one the file is LXB, otherwise ArchivLW. The Using block disposes it before
                ' returning.
                Using con As DMSDocumentDataSourceBase = CreateNewDefaultDataSource()
                    If GoContainerFile.HasZip(con, AktenNr) Then
                        eArt = eAktenArchivierungsArt.LXB
                    Else
                        eArt = eAktenArchivierungsArt.ArchivLW
                    End If
                End Using
            End If
            Return eArt
        End Function

        Friend Overrides ReadOnly Property IoFile As FileSystem.IFile
            Get
                ' File operations use the transaction-based file object, so writes done through
                ' IoFile join the transaction started by BeginTransaction and are committed or
                ' undone with it; directory operations stay with the base.
                Return _transBasedFile
            End Get
        End Property

        Friend Overrides ReadOnly Property IoDirectory As FileSystem.IDirectory
            Get
                Return MyBase.IoDirectory
            End Get
        End Property

        Friend Overrides Function GetFilePath(ByVal sFilename As String, Optional ByVal sPoolPath As String = "", Optional ByVal bAbsolutPath As Boolean = False, Optional ByVal sAlternativeDMSArchivePath As String = "") As String
            ' Resolves against DMSArchivLWPath both as the archive root and as the alternative
            ' root, whatever sAlternativeDMSArchivePath the caller passes; the pool path and the
            ' absolute flag are forwarded as given.
            Return MyBase.GetFilePath(sFilename, DMSArchivLWPath, sPoolPath, bAbsolutPath, DMSArchivLWPath)
        End Function

        Friend Overrides Function GetNewArchivFile(ByVal doc As DMSDocumentFields, ByVal sDateiname As String, ByVal forDate As Date) As String
            Dim sARFile As String = MyBase.GetNewArchivFile(doc, sDateiname, forDate)
            ' Only names not yet in the outsourced form are renamed, so a name the base already
            ' returns in ArchivLW form is not converted twice.
            If Not ArchivLWHelper.istAusgelagerteDatei(sARFile) Then
                sARFile = ArchivLWHelper.renameFileToArchivLW(sARFile)
            End If
            Return sARFile
        End Function

        Friend Overrides Function GetSomeExistingARFilename(ByVal doc As DMSDocumentFields, ByVal forMainFile As Boolean) As String
            Dim sARDatei As String = MyBase.GetSomeExistingARFilename(doc, forMainFile)
            ' Unlike GetNewArchivFile, the base name is always passed through
            ' renameFileToArchivLW.
            Return ArchivLWHelper.renameFileToArchivLW(sARDatei)
        End Function


        Protected Overrides Function ReplaceARFile(ByVal doc As DMSDocumentFields, ByVal sFilename As String, ByVal sDestARFile As String) As String
            ' The destination becomes an absolute path under the ArchivLW root with no pool path,
            ' and its folder is created first, so the base receives a full path whose directory
            ' exists.
            Dim sTargetPath = GetFilePath(sDestARFile, , True)
            Dim sTargetDir = System.IO.Path.GetDirectoryName(sTargetPath)
            If Not Me.IoDirectory.Exists(sTargetDir) Then
                Me.IoDirectory.CreateDirectory(sTargetDir)
            End If
            Return MyBase.ReplaceARFile(doc, sFilename, sTargetPath)
        End Function


        Friend Overrides Function CopyFileFromArchiv(ByVal sARFile As String, ByVal sDestinationFile As String) As String
            Return MyBase.CopyFileFromArchiv(sARFile, sDestinationFile)
        End Function

        Friend Overrides Function FileExists(ByVal sFilename As String) As Boolean
            Return MyBase.FileExists(sFilename)
        End Function

        Protected _sDMSArchivPath As String
        ''' <summary>
        ''' Returns the root set in the constructor; the setter discards the value, so assignments
        ''' do not change it.
        ''' </summary>
        Public Overrides Property DMSArchivPath() As String
            Get
                Return _sDMSArchivPath
            End Get
            Set(ByVal Value As String)
            End Set
        End Property

        Protected _sDMSArchivLWPath As String
        ''' <summary>
        ''' Like DMSArchivPath, fixed at construction; assigning has no effect.
        ''' </summary>
        Public Overrides Property DMSArchivLWPath() As String
            Get
                Return _sDMSArchivLWPath
            End Get
            Set(ByVal Value As String)
            End Set
        End Property

        Public Overrides Property DataArchivRelativeSubDir() As String
            Get
                Return MyBase.DataArchivRelativeSubDir
            End Get
            Set(ByVal value As String)
                MyBase.DataArchivRelativeSubDir = value
            End Set
        End Property

        Public Overrides Property ArchivFilesRelativeSubDir() As String
            Get
                Return MyBase.ArchivFilesRelativeSubDir
            End Get
            Set(ByVal value As String)
                MyBase.ArchivFilesRelativeSubDir = value
            End Set
        End Property

        Friend Overrides Property DatPath() As String
            Get
                Return MyBase.DatPath
            End Get
            Set(ByVal value As String)
                MyBase.DatPath = value
            End Set
        End Property

        Friend Overrides Property PoolPath() As String
            Get
                Return MyBase.PoolPath
            End Get
            Set(ByVal value As String)
                MyBase.PoolPath = value
            End Set
        End Property

        Friend Overrides Function SupportsPool(ByVal poolpath As String) As Boolean
            Return MyBase.SupportsPool(poolpath)
        End Function

        Friend Overrides Sub DeleteFile(ByVal sFile As String)
            MyBase.DeleteFile(sFile)
        End Sub

        Friend Overrides Function GetLastWriteTimeUtc(ByVal sFilename As String) As Date
            Return MyBase.GetLastWriteTimeUtc(sFilename)
        End Function

        Public Overrides Function GetTrashFile(ByVal doc As DMSDocumentFields, ByVal filename As String) As String
            ' Trash files use the name converted back from the ArchivLW form, placed in the
            ' directory of the incoming file before the base builds the trash path.
            Dim newfilename = ArchivLWHelper.renameFileFromArchivLW(filename)
            newfilename = System.IO.Path.GetDirectoryName(filename).CombinePath(newfilename)
            Return MyBase.GetTrashFile(doc, newfilename)
        End Function


        ''' <summary>
        ''' Holds the file-level transaction. BeginTransaction, Commit and Rollback drive it right
        ''' after the database transaction, and IoFile exposes it.
        ''' </summary>
        Private _transBasedFile As New TransactionBasedFileOP()

        Protected Friend Overrides Function tblElo_Aktenarchiv_GetData(Cmd As System.Data.Common.DbCommand, filter As ISearchFilter(Of DMSDocumentFields), RetList As DMSDocumentListBase) As Integer
            ' With filtering off, the base result is returned unchanged and no handler is
            ' attached.
            If (Not Me.FilterQueryResult) Then
                Return MyBase.tblElo_Aktenarchiv_GetData(Cmd, filter, RetList)
            End If

            Dim retVal As Integer = 0

            Try
                ' While the base fills RetList, each document is checked before it is added. The
                ' handler is removed in Finally so the list keeps no reference to this source even
                ' when the query throws; the error is logged and rethrown.
                AddHandler RetList.BeforeDMSDocumentAdded, AddressOf _checkIfDocumentInArchivLW
                retVal = MyBase.tblElo_Aktenarchiv_GetData(Cmd, filter, RetList)
            Catch ex As Exception
                _tracer.logErr(ex)
                Throw
            Finally
                RemoveHandler RetList.BeforeDMSDocumentAdded, AddressOf _checkIfDocumentInArchivLW
            End Try

            Return retVal


        End Function

        Private Sub _checkIfDocumentInArchivLW(sender As Object, e As DMSDocumentChangedEventArgs)
            Dim doc As DMSDocumentFields = e.Document
            ' Cancelling the event keeps the document out of the result list; documents that
            ' isDocInArchivLW accepts are added normally.
            e.Cancel = Not ArchivLWHelper.isDocInArchivLW(doc)
        End Sub

        Friend Overrides Function Load(ByVal iRecordID As Integer, ByVal DMSDocumentFields As DMSDocumentFields) As Integer
            If (Not Me.FilterQueryResult) Then
                Return MyBase.Load(iRecordID, DMSDocumentFields)
            End If

            ' The record is loaded first. If it does not belong to ArchivLW, its fields are reset
            ' and 0 is returned, so the caller never sees data from outside ArchivLW.
            Dim ret As Integer = MyBase.Load(iRecordID, DMSDocumentFields)
            If (Not ArchivLWHelper.isDocInArchivLW(DMSDocumentFields)) Then
                DMSDocumentFields.Reset()
                ret = 0
            End If
            Return ret
        End Function

        Friend Overrides Function DeleteRecord(ByVal doc As DMSDocumentFields) As Boolean
            Return MyBase.DeleteRecord(doc)
        End Function

        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim res = MyBase.PrepareForSaving(DMSDocumentFields)
            ' Every document prepared for saving through this source is marked as outsourced to
            ' ArchivLW, after the base preparation has run.
            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW
            Dim ArchivID = DMSDocumentFields.DataSourceDependentProperty_Long(DMSDocumentSource_SQL.mcs_DSProp_ArchivID)
            ' The ArchivLW bit is ORed into the existing ArchivID, so other bits are kept;
            ' preparing the same document again leaves the value as it was after the first time.
            ArchivID = ArchivID Or DMSDocumentSource_SQL.EnumArchivID.Abgelegt_ArchivLW
            DMSDocumentFields.DataSourceDependentProperty_Long(DMSDocumentSource_SQL.mcs_DSProp_ArchivID) = ArchivID

            Return res
        End Function

        Friend Overrides Function SaveDMSFieldValues(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            Return MyBase.SaveDMSFieldValues(DMSDocumentFields)
        End Function

        Friend Overrides Sub AddToPostkorb(ByVal doc As DMSDocument)
            MyBase.AddToPostkorb(doc)
        End Sub

        Public Overrides Sub BeginTransaction()
            MyBase.BeginTransaction()
            ' The database transaction starts before the file transaction; Commit and Rollback
            ' finish them in the same order.
            _transBasedFile.BeginTransaction()
            Dim transCount = TrasactionCounter
        End Sub

        Public Overrides Sub Commit()
            MyBase.Commit()
            _transBasedFile.Commit()
            ' The pending-ID set is cleared only when TrasactionCounter reads 0 after the base
            ' commit; while the counter is still above 0, the IDs stay known.
            If (0 = TrasactionCounter) Then
                _DocumentIDsNotCommitedYet.Clear()
            End If
        End Sub

        Public Overrides Sub Rollback()
            MyBase.Rollback()
            _transBasedFile.Rollback()
            If (0 = TrasactionCounter) Then
                _DocumentIDsNotCommitedYet.Clear()
            End If
        End Sub

        Protected Overrides Function OpenConnection(con As DbConnection, _
                                                    Optional cm As ConnectionOpenMode = ConnectionOpenMode.ReadOnly) As DbConnection
            ' If EnsureDatabaseFileExists fails, no connection is opened and Nothing is returned,
            ' so callers must handle a Nothing connection.
            If (Not EnsureDatabaseFileExists()) Then
                Return Nothing
            End If

            Return MyBase.OpenConnection(con, cm)

        End Function

        Friend Overrides Sub DeleteNotiz(ByVal notiz As DMSDocumentNotiz, ByVal doc As DMSDocument)
            MyBase.DeleteNotiz(notiz, doc)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, ByVal doc As DMSDocument)
            MyBase.DeleteVerfuegung(verfuegung, doc)
        End Sub

        Friend Overrides Function DeleteFolder(ByVal folderID As String) As Boolean
            Return MyBase.DeleteFolder(folderID)
        End Function

        Protected Overrides Sub DeleteSubFolders(ByVal folder As DMSDocumentFolder)
            MyBase.DeleteSubFolders(folder)
        End Sub

        Friend Overrides Function tblElo_AktenArchiv_Update(ByVal cAkte As Aktennummer, _
            ByVal Empfaenger As String, ByVal Bemerkung As String, ByVal Sachbearb As String, _
            ByVal Diktat As String, ByVal Dateiname As String, ByVal OrgDatei As String, _
            ByVal Rubrik As String, ByVal Schlagwort As String, ByVal Pool As String, _
            ByVal Benutzer As Short, ByVal Quelle As Short, ByVal Status As Short, _
            ByVal BetreffNr As Integer, ByVal Version As Date, ByVal Geaendert As Date, _
            ByVal DateiDruck As String, ByVal NotizBenutzer As String, _
            ByVal BenPostfach As Short, ByVal ArchivID As Integer, ByVal VerfuegID As Integer, _
            ByVal WDM_XML As String, ByVal WebAkte As Integer, ByVal EinfDatum As Date, _
            ByVal IDNode As Integer, _
            ByVal UrQuell As Integer, ByVal DDNr As Integer, _
            ByVal VolltextStatus As Integer, ByVal ParentDoc As Integer, ByVal Original_Nr As Integer) As Integer
            ' The counter is raised for the whole call and lowered in Finally, also when the
            ' insert throws.
            Interlocked.Increment(_In_tblElo_AktenArchiv_Update)
            Try

                Dim vOriginalNr As Integer = Original_Nr
                Dim newInserter = New AktenArchiv_Inserter(Of DMSDocumentSource_MDB_ArchivLW)()
                ' An Original_Nr already returned by an earlier call in this transaction is
                ' flagged to the inserter as an existing item.
                newInserter.ItemExists = _DocumentIDsNotCommitedYet.Contains(vOriginalNr)
                Dim res As Integer = newInserter.InsertRecord(Me, vOriginalNr, cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname,
                                                   OrgDatei, Rubrik, Schlagwort, Pool, Benutzer, Quelle, Status,
                                                   BetreffNr, Version, Geaendert,
                                                   DateiDruck, NotizBenutzer, BenPostfach, ArchivID, VerfuegID,
                                                   WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr, VolltextStatus, ParentDoc)

                ' Only new records add their returned ID. Example: a first call returns 42 and
                ' records it; a second call in the same transaction with Original_Nr 42 sets
                ' ItemExists True and adds nothing.
                If Not newInserter.ItemExists Then
                    _DocumentIDsNotCommitedYet.Add(res)
                End If
                Return res

            Catch ex As Exception
                ' Errors are logged with the shared tracer and passed on to the caller.
                _tracer.logErr(ex)
                Throw ex
            Finally
                Interlocked.Decrement(_In_tblElo_AktenArchiv_Update)
            End Try
        End Function

        Protected Overrides Function tblElo_AktenArchiv_Insert(ByVal cAkte As Aktennummer, ByVal Empfaenger As String, ByVal Bemerkung As String, ByVal Sachbearb As String, ByVal Diktat As String, ByVal Dateiname As String, ByVal OrgDatei As String, ByVal Rubrik As String, ByVal Schlagwort As String, ByVal Pool As String, ByVal Benutzer As Short, ByVal Quelle As Short, ByVal Status As Short, ByVal BetreffNr As Integer, ByVal Version As Date, ByVal Geaendert As Date, ByVal DateiDruck As String, ByVal NotizBenutzer As String, ByVal BenPostfach As Short, ByVal ArchivID As Integer, ByVal VerfuegID As Integer, ByVal WDM_XML As String, ByVal WebAkte As Integer, ByVal EinfDatum As Date, ByVal IDNode As Integer, ByVal UrQuell As Integer, ByVal DDNr As Integer, ByVal VolltextStatus As Integer, ByVal ParentDoc As Integer) As Integer
            Return MyBase.tblElo_AktenArchiv_Insert(cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik, Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer, BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr, VolltextStatus, ParentDoc)
        End Function

        ''' <summary>
        ''' Counts active calls of tblElo_Verfuegt_Update; any non-zero value makes a further call
        ''' return 0 at once.
        ''' </summary>
        Private _IntblElo_Verfuegt_Update As Long = 0
        Protected Overrides Function tblElo_Verfuegt_Update(ByVal recordID As Integer, ByVal Art As Short, ByVal Dateiname As String, ByVal text As String, ByVal erstellt As Date, ByVal documentID As Integer, ByVal user As Integer) As Integer
            ' Any call made while the counter is above 0, whether nested or concurrent, returns 0
            ' without writing anything.
            If Not Interlocked.Read(_IntblElo_Verfuegt_Update).Equals(0L) Then
                Return 0
            End If
            Interlocked.Increment(_IntblElo_Verfuegt_Update)
            Try
                Dim newUpdater = New Verfuegt_Inserter(Of DMSDocumentSource_MDB_ArchivLW)()
                Return newUpdater.InsertRecord(Me, recordID, Art, Dateiname, text, erstellt, documentID, user)
            Catch ex As Exception
                ' If the inserter throws, the base update is tried instead while the guard is
                ' still held, so anything it calls back into this method gets 0.
                Return MyBase.tblElo_Verfuegt_Update(recordID, Art, Dateiname, text, erstellt, documentID, user)
            Finally
                Interlocked.Decrement(_IntblElo_Verfuegt_Update)
            End Try
        End Function

        Friend Overrides Function ChangeFolder(ByVal folder As DMSDocumentFolder) As Boolean
            Try
                ' Folder changes go to the generic inserter. Any exception there falls back to the
                ' base ChangeFolder, whose result is returned instead of True.
                Dim newInserter = New Folder_Inserter(Of DMSDocumentSource_MDB_ArchivLW)()
                newInserter.InsertRecord(Me, folder)
                Return True
            Catch ex As Exception
                Return MyBase.ChangeFolder(folder)
            End Try
        End Function

        ''' <summary>
        ''' Declared Shadows, so the file check runs when called through IDBHealthInfo or this class
        ''' type, but not through a base-class reference.
        ''' </summary>
        Public Shadows Function doctbl_isPrimaryKeyOK(token As System.Threading.CancellationToken) As Boolean Implements IDBHealthInfo.doctbl_isPrimaryKeyOK
            ' The database file is ensured before the base check so the check has a file to
            ' inspect.
            Me.EnsureDatabaseFileExists()
            Return MyBase.doctbl_isPrimaryKeyOK(token)

        End Function

        Public Shadows Function doctbl_findDuplicates(token As System.Threading.CancellationToken) As Dictionary(Of Integer, Integer) Implements IDBHealthInfo.doctbl_findDuplicates
            ' Same preparation as doctbl_isPrimaryKeyOK before the base duplicate search.
            Me.EnsureDatabaseFileExists()
            Return MyBase.doctbl_findDuplicates(token)

        End Function

        ''' <summary>
        ''' True by default; set it to False to let tblElo_Aktenarchiv_GetData and Load return base
        ''' results without the ArchivLW check.
        ''' </summary>
        Public Overridable Property FilterQueryResult As Boolean = True

        ''' <summary>
        ''' Returns False only when archivID contains both Abgelegt_ArchivLW and
        ''' DB_Abgelegt_ArchivLW; any other combination returns True.
        ''' </summary>
        Private Function insertDataWithID(archivID As Integer) As Boolean
            Dim insertStateful = True
            Dim value As DMSDocumentSource_SQL.EnumArchivID = CType(archivID, DMSDocumentSource_SQL.EnumArchivID)
            If value.Contains(DMSDocumentSource_SQL.EnumArchivID.Abgelegt_ArchivLW) Then
                If value.Contains(DMSDocumentSource_SQL.EnumArchivID.DB_Abgelegt_ArchivLW) Then
                    insertStateful = False
                End If
            End If

            Return insertStateful
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
