' Keeps an archive's document index in one XML file inside the archive directory and serves it as
' a DMS data source. WriteConnectionConnect or BeginTransaction reads the file into an in-memory
' DMSDataSet. The query, load, save and delete methods then work only on that dataset.
' BeginTransaction first takes a lock file next to the XML file and reloads the data. Commit
' accepts pending row changes, and once TrasactionCounter is zero, Save writes the dataset back
' and releases the lock. Rollback discards the changes and releases the lock. Most features beyond
' the document table, such as folders, WebAkte, notes and full-text reindexing, return fixed empty
' results.
Imports System.IO
Imports System.Windows.Forms
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.bu.dms.DMSData
Imports galvolin.bu.dms.Data.Fulltext

Namespace Data.DataSources
    Friend Class DMSDocumentSource_XML
        Inherits DMSDocumentDataSourceBase


        ''' <summary>
        ''' File name of the index inside DMSArchivPath. It is used for reading and writing, and
        ''' with the .lck suffix it also names the lock file.
        ''' </summary>
        Private Const m_csDataFile As String = "aarchiv.xml" ' Name der Daten-XML-Datei
        Private Const m_csAutoWertDocuments As String = "AutoWertDocuments"
        ''' <summary>
        ''' In-memory copy of the index. Nothing means not connected, which is what
        ''' WriteConnectionIsConnected reports.
        ''' </summary>
        Private m_ds As DMSDataSet
        ''' <summary>
        ''' Set only by Commit when rows changed. Save writes the file only while it is True, and
        ''' Connect, Save and Rollback clear it.
        ''' </summary>
        Private m_Save As Boolean = False
        ''' <summary>
        ''' Held from BeginTransaction until Save or Rollback releases it. While it is not Nothing,
        ''' later BeginTransaction calls neither lock again nor reload.
        ''' </summary>
        Private m_FileLock As FileLock
        Private _DataArchivRelativeSubDir As String
        Private _ArchivFilesRelativeSubDir As String

        ''' <summary>
        ''' Both paths get a trailing backslash and are compared ignoring case, so "C:\Pool" and
        ''' "c:\pool\" count as the same pool.
        ''' </summary>
        Friend Overrides Function SupportsPool(poolpath As String) As Boolean
            Return RARuntime.Instance.RAAddBackSlash(Me.PoolPath).Equals(RARuntime.Instance.RAAddBackSlash(poolpath), StringComparison.CurrentCultureIgnoreCase)
        End Function

        ''' <summary>
        ''' Archive data and archive files both default to the same relative subdirectory "ar".
        ''' </summary>
        Public Sub New()
            DataArchivRelativeSubDir = "ar"
            ArchivFilesRelativeSubDir = "ar"
        End Sub

        Public Overrides Property DMSArchivPath() As String
            Get
                Return MyBase.DMSArchivPath
            End Get
            Set(ByVal value As String)
                ' A single directory serves as archive, data and pool path, so the XML file, the
                ' lock file and the pool all resolve under DMSArchivPath.
                MyBase.DMSArchivPath = value
                MyBase.DatPath = value
                MyBase.PoolPath = value
            End Set
        End Property


        Public Overrides Property FullTextEngine As IFullTextEngine
            Get
                ' The engine is created lazily on first read, in a "fulltext" subfolder of the
                ' archive path, with empty full-text settings. m_bMyFulltext records that this
                ' instance created it rather than receiving it through the setter.
                If MyBase.FullTextEngine Is Nothing Then
                    Dim sFulltextPath = Path.Combine(DMSArchivPath, "fulltext")
                    MyBase.FullTextEngine = FulltextEngineFactory.CreateInstance(DMSSettings.VollTextsuche.Empty, sFulltextPath)
                    m_bMyFulltext = True
                End If
                Return MyBase.FullTextEngine
            End Get
            Set(value As IFullTextEngine)
                MyBase.FullTextEngine = value
            End Set
        End Property

        Public Overrides Function WriteConnectionConnect() As Boolean
            Trace(clsDebug(), XPtraceSysDebug.MeldungEinzeln, "Connect", Me.GetType.Name)
            Dim bReturnValue As Boolean
            Try

                ' A missing archive directory is created first. The second check then decides
                ' between False and loading the data.
                If RARuntime.Instance.RADirExist(DMSArchivPath) = 0 Then
                    RARuntime.Instance.RACreatePath(DMSArchivPath)
                End If
                If RARuntime.Instance.RADirExist(DMSArchivPath) Then
                    ' A fresh dataset is created on every connect. AcceptChanges marks the loaded
                    ' rows as unchanged, so HasChanges later reflects only edits made after
                    ' loading. If the XML file does not exist yet, the dataset simply starts
                    ' empty.
                    m_ds = New DMSDataSet
                    Dim strDBFile = System.IO.Path.Combine(DMSArchivPath, m_csDataFile)
                    If RARuntime.Instance.RAFileExist(strDBFile) Then
                        m_ds.ReadXml(strDBFile)
                        m_ds.AcceptChanges()
                    End If
                    m_Save = False
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Errors are shown to the user and then passed on to the caller, so connecting
                ' never fails silently.
                ErrorMessageWithMessagebox(ex)
                Throw ex
            Finally
                Trace(clsDebug(), XPtraceSysDebug.MeldungAlles, "Connect", Me.GetType.Name)
            End Try
            Return bReturnValue
        End Function

        Public Overrides Sub WriteConnectionDisconnect()
            ' Save runs before the dataset is dropped, so changes committed but not yet written
            ' reach the file and any held lock is released.
            Save()
            If Not m_ds Is Nothing Then
                m_ds.Dispose()
                m_ds = Nothing
            End If
        End Sub

        Private Sub Save()
            ' The file is written only when Commit has flagged accepted changes. The lock is
            ' released in every case, even when nothing was written.
            If m_Save Then
                m_ds.WriteXml(System.IO.Path.Combine(DMSArchivPath, m_csDataFile))
                m_Save = False
            End If
            If Not m_FileLock Is Nothing Then
                m_FileLock.Unlock()
                m_FileLock.Dispose()
                m_FileLock = Nothing
            End If
        End Sub


        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                ' WriteConnectionDisconnect, and with it the final Save, runs only on explicit
                ' disposal and only on the first call.
                If disposing Then
                    WriteConnectionDisconnect()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub


        Public Overrides Sub Rollback()
            ' Uncommitted row edits are reverted in memory. Clearing m_Save keeps a later Save or
            ' Disconnect from writing anything, and the lock is given up so other users can lock
            ' the file.
            If m_ds.HasChanges Then
                m_ds.RejectChanges()
            End If
            m_Save = False
            If Not m_FileLock Is Nothing Then
                m_FileLock.Unlock()
                m_FileLock.Dispose()
                m_FileLock = Nothing
            End If
        End Sub

        Public Overrides Sub BeginTransaction()
            MyBase.BeginTransaction()
            ' Only the first call on this instance locks and reloads. Nested calls reuse the held
            ' lock and the dataset as it stands.
            If m_FileLock Is Nothing Then
                ' The lock file sits next to the data file and is named after it with the .lck
                ' suffix.
                Dim sLockFile = System.IO.Path.Combine(DMSArchivPath, (RARuntime.Instance.RAStripExtension(m_csDataFile) + ".lck"))
                m_FileLock = New FileLock(sLockFile)
                Dim locked As Boolean
                ' Each attempt waits up to the configured connection timeout. On failure the user
                ' picks Retry or Cancel, with Cancel as the default button. Retry repeats the
                ' attempt. Cancel shows a stop message and throws RADMSException, which leaves
                ' m_FileLock set but unlocked. The condition 1 = 0 is never true, so the loop ends
                ' only through Exit Do or the exception.
                Do
                    Dim Msg As String = ""
                    locked = m_FileLock.Lock(Main.Settings.iConnectionTimeout)
                    If Not locked Then
                        Msg = "Timeout beim Sperren der Datenbank " + System.IO.Path.Combine(DMSArchivPath, m_csDataFile) + " ist erreicht, da die Datenbank durch " + m_FileLock.LockInfo.ToString + " bereits gesperrt ist."
                        If Not MessageBox.Show(Msg, "Datenbanksperre", MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Cancel Then
                            Continue Do
                        End If
                    Else
                        Exit Do
                    End If
                    MessageBox.Show(Msg & Environment.NewLine & "Der Speichervorgang wird abgebrochen.", "Datenbanksperre", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    Throw New RADMSException(Msg)
                Loop Until 1 = 0
                ' The file is read again once the lock is held, so the edits in this transaction
                ' start from what is currently on disk rather than from an earlier load.
                Dim strDBFile = System.IO.Path.Combine(DMSArchivPath, m_csDataFile)
                m_ds = New DMSDataSet
                If RARuntime.Instance.RAFileExist(strDBFile) Then
                    m_ds.ReadXml(strDBFile)
                    m_ds.AcceptChanges()
                End If
            End If
        End Sub

        Public Overrides Sub Commit()
            ' The base class handles the transaction counting before TrasactionCounter is tested
            ' below.
            MyBase.Commit()
            ' Accepting the changes makes them part of the dataset's baseline, so a later Rollback
            ' can no longer revert them, and m_Save marks them for writing.
            If m_ds.HasChanges Then
                m_ds.AcceptChanges()
                m_Save = True
            End If
            ' While TrasactionCounter is not zero, the accepted changes stay in memory and the
            ' lock stays held. Only at zero are they written and the lock released.
            If TrasactionCounter = 0 Then
                Save()
            End If
        End Sub

        Public Overrides Property DataArchivRelativeSubDir() As String
            Get
                Return _DataArchivRelativeSubDir
            End Get
            Set(ByVal value As String)
                _DataArchivRelativeSubDir = value
            End Set
        End Property
        Public Overrides Property ArchivFilesRelativeSubDir() As String
            Get
                Return _ArchivFilesRelativeSubDir
            End Get
            Set(ByVal value As String)
                _ArchivFilesRelativeSubDir = value
            End Set
        End Property

        ''' <summary>
        ''' FileExists
        ''' </summary>
        ''' <param name="sFilename"></param>
        ''' <returns>True, wenn Datei vorhanden, sonst False</returns>
        ''' <remarks></remarks>
        Friend Overrides Function FileExists(ByVal sFilename As String) As Boolean
            'prüft, ob die Datei im Pool existiert
            Return RARuntime.Instance.RAFileExist(GetFilePath(sFilename, "", True, "")) <> 0

        End Function

        ''' <summary>
        ''' Kopiert die Datei inklusive aller internen Dateien in das Zielverzeichnis
        ''' </summary>
        ''' <param name="sARFile">Die Datei im AR-Pfad</param>
        ''' <param name="sDestinationFile">Die Datei die geschrieben werden soll</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function CopyFileFromArchiv(sARFile As String, sDestinationFile As String) As String
            Return RAFileHelper.CopyFile(GetFilePath(sARFile, "", True, ""), sDestinationFile)
        End Function

        ''' <summary>
        ''' Delete only marks the row in the dataset. It leaves the file after a later Commit
        ''' accepts the deletion and Save writes the data. An unknown RecordID returns False.
        ''' </summary>
        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            Dim row = m_ds.DMSDocuments.FindByRecordID(doc.RecordID)
            If Not row Is Nothing Then
                row.Delete()
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gibt von der übergebenen Datei den UTC Zeitstempel des letzten Schreibvorgangs zurück.
        ''' </summary>
        ''' <param name="sFilename">Der Dateiname für den der Zeitpunkt der letzten schreiboperation angegeben werden soll</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function GetLastWriteTimeUtc(ByVal sFilename As String) As DateTime
            ' Unlike FileExists, the name is passed on as given and not resolved through
            ' GetFilePath.
            Return File.GetLastWriteTimeUtc(sFilename)
        End Function
        Public Overrides Function WriteConnectionIsConnected() As Boolean
            ' True between a successful connect or BeginTransaction and the next disconnect.
            Return Not m_ds Is Nothing
        End Function

#Region "Digitale Dokumente"

#Region "Query"

        Friend Overrides Function QueryDocuments(ByVal iRecordIDs() As Integer, ByVal RetList As DMSDocumentListBase) As Integer
            ' IDs without a matching row are skipped silently. The return value is the total count
            ' of RetList, including any entries it held before the call.
            For Each RecordID In iRecordIDs
                Dim row = m_ds.DMSDocuments.FindByRecordID(RecordID)
                If Not row Is Nothing Then
                    Dim doc As New DMSDocumentFields()
                    doc.Copy(row)

                    RetList.Add(doc)
                End If
            Next
            Return RetList.Count
        End Function

        ''' <summary>
        ''' Schnelle Suche kann XML-basiert nicht unterstützt werden.
        ''' </summary>
        ''' <param name="options"></param>
        ''' <param name="RetList"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function QueryDocumentsFastSearch(ByVal options As DocumentsSearchOptions, ByVal RetList As DMSDocumentListBase) As Integer
            ' -1 signals that fast search is unavailable, consistent with Supports_FastSearch
            ' returning False.
            Return -1
        End Function


        Friend Overrides Function QueryDocuments(ByVal DMSModes As DMSModes?, ByVal cAkte As Aktennummer, ByVal files() As String, ByVal firstCount As Integer, ByVal RetList As DMSDocumentListBase) As Integer
            PoolPath = cAkte.PoolPath
            ' Stored Datenpool values are the trimmed short pool form written by
            ' SaveDMSFieldValues, so this side is trimmed and lowercased before comparing. A row
            ' with no pool matches only when the short pool is empty.
            Dim shortPool = sPool.TrimEnd.ToLower
            Using en = m_ds.DMSDocuments.GetEnumerator()
                While en.MoveNext()
                    Dim drv = en.Current
                    Dim poolResult As Boolean
                    If drv.IsDatenpoolNull AndAlso shortPool.IsEmpty Then
                        poolResult = True
                    Else
                        poolResult = shortPool.Equals(drv.Datenpool.ToLower)
                    End If
                    ' The row's file number is rebuilt with the requested pool path, so the
                    ' comparison of string forms depends only on the number and that pool path.
                    If Not (cAkte Is Nothing) Then
                        Dim akte As Aktennummer
                        If Not drv.IsAkteNull Then akte = New Aktennummer(drv.Akte) Else akte = New Aktennummer()
                        akte.PoolPath = cAkte.PoolPath

                        If Not akte.ToString().Equals(cAkte.ToString()) Then
                            poolResult = False
                        End If
                    End If
                    ' When a non-empty file list is given, the outcome for the row is decided by a
                    ' case-insensitive match of Dateiname against that list.
                    If Not (files Is Nothing) AndAlso (files.Length > 0) Then
                        Dim fileResult As Boolean = False
                        For Each sFile As String In files
                            If sFile.ToLower.Equals(drv.Dateiname.ToLower) Then
                                fileResult = True
                                Exit For
                            End If
                        Next
                        poolResult = fileResult
                    End If
                    If (poolResult) Then
                        Dim doc As New DMSDocumentFields()
                        doc.Copy(drv)
                        RetList.Add(doc)
                        ' A firstCount of zero or less means no limit. Otherwise the scan stops
                        ' once RetList, counting entries it held before the call, reaches
                        ' firstCount. For example, with firstCount 5 and 2 prior entries, 3 rows
                        ' are added.
                        If firstCount > 0 Then
                            If (RetList.Count = firstCount) Then
                                Exit While
                            End If
                        End If
                    End If
                End While
            End Using
            Return RetList.Count
        End Function

#End Region

#Region "SaveOrDelete"
        Friend Overrides Function PrepareForSaving(ByVal DMSDocumentFields As DMSDocumentFields) As Boolean
            'XML medium erfordet kein preparing
            Return True
        End Function

        ''' <summary>
        ''' Writes the fields into a dataset row only. Nothing reaches the file until Commit and
        ''' Save. The method always returns True.
        ''' </summary>
        Friend Overrides Function SaveDMSFieldValues(DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim bNewRow As Boolean = False
            Dim row As DMSDataSet.DMSDocumentsRow
            Dim doc = DMSDocumentFields
            ' A RecordID of zero or less means a new document. A positive ID with no matching row
            ' also creates a new row, which keeps that ID (see below), so a record can be restored
            ' under its old key.
            If doc.RecordID <= 0 Then
                row = m_ds.DMSDocuments.NewDMSDocumentsRow
                bNewRow = True
            Else
                row = m_ds.DMSDocuments.FindByRecordID(doc.RecordID)
                If row Is Nothing Then
                    row = m_ds.DMSDocuments.NewDMSDocumentsRow
                    bNewRow = True
                End If
            End If
            If Not row Is Nothing Then
                ' The pool is stored in trimmed short form relative to DatPath, which is what the
                ' pool comparison in QueryDocuments expects.
                row.Datenpool = GetShortPool(DatPath, doc.Akte.PoolPath).TrimEnd()
                row.Benutzer = doc.Benutzer
                row.Dokumentdatum = doc.Dokumentdatum
                row.Geaendert = doc.Geaendert
                row.BenPostfach = doc.BenPostfach
                row.ParentDocRecordID = doc.ParentDocRecordID
                row.EinfuegeDatum = doc.EinfuegeDatum
                row.WebAkteAbgeholtGesendetVonBenutzer = doc.WebAkteAbgeholtGesendetVonBenutzer
                row.OrdnerID = doc.OrdnerID
                row.Akte = doc.Akte.ToString
                If bNewRow AndAlso doc.RecordID > 0 Then
                    row.RecordID = doc.RecordID
                End If
                row.Rubrik = doc.Rubrik
                row.AbsenderEmpfaenger = doc.AbsenderEmpfaenger
                row.Schlagwort = doc.Schlagwort
                row.Bemerkung = doc.Bemerkung
                ' Sachbearbeiter is kept in the row as its XML text.
                row.Sachbearbeiter = doc.Sachbearbeiter.ToXML
                row.Diktatzeichen = doc.Diktatzeichen
                row.DateinameOrg = doc.DateinameOrg
                row.Dateiname = doc.Dateiname
                row.DateinameDruck = doc.DateinameDruck
                row.Quelle = doc.Quelle
                row.Ausgelagert = doc.Ausgelagert
                row.WebAkte = doc.WebAkte
                row.GesendetAls_EMail = doc.GesendetAls_EMail
                row.GesendetAls_Fax = doc.GesendetAls_Fax
                row.GesendetAn_GBK = doc.GesendetAn_GBK
                row.GesendetAls_Sofortnachricht = doc.GesendetAls_SofortNachricht
                row.Signiert = doc.Signiert
                row.DDNr = doc.DDNr
                row.Order = doc.Order
                row.RA_EPostAbsAkte = doc.RA_EPostAbsAkte
                row.RA_EPostAbsName = doc.RA_EPostAbsName
                row.RA_EPostAbsSB = doc.RA_EPostAbsSB
                row.RA_EPostEmpfName = doc.RA_EPostEmpfName
                row.RA_EPostEmpfSB = doc.RA_EPostEmpfSB
                row.Eingangsstempel = doc.Eingangsstempel
                ' A missing Eingangsdatum is stored as a database null rather than a default date.
                If doc.Eingangsdatum.HasValue Then
                    row.Eingangsdatum = doc.Eingangsdatum.Value
                Else
                    row.SetEingangsdatumNull()
                End If
                row.EingangAusgangModus = doc.EingangAusgangModus
                row.EmpfaengerArt = doc.EmpfaengerArt
                row.SourceModule = doc.SourceModule
                row.Encryption = doc.Encryption
                ' The array is cloned so later changes to the document's ChildLinks do not alter
                ' the stored row. When ChildLinks is Nothing, the row's existing value is left as
                ' it is.
                If (Not doc.ChildLinks Is Nothing) Then
                    row.ChildLinks = DirectCast(doc.ChildLinks.Clone(), Integer())
                End If
                row.ParentLink = doc.ParentLink
                row.DokumentBearbeitungsStatus = doc.DokumentBearbeitungStatus
                row.DKSVonAn = doc.DKSVonAn
                row.EPKTag = doc.EPKTag
                ' Links the row to the fields object it was written from, as Load also does.
                row.DMSDocumentFields = DMSDocumentFields
                If bNewRow Then
                    m_ds.DMSDocuments.Rows.Add(row)
                End If
                ' For a new document, the key assigned to the row when it was added to the table
                ' is written back, so the caller's object carries its new RecordID.
                If (doc.RecordID <= 0) Then
                    doc.RecordID = row.RecordID
                End If
            End If
            Return True
        End Function

#End Region

#Region "Load"
        ''' <summary>
        ''' Returns the loaded RecordID, or 0 when no row exists. The base Load runs in both cases,
        ''' and on a hit the row is linked to the filled fields object.
        ''' </summary>
        Friend Overrides Function Load(ByVal iRecordID As Integer, ByVal DMSDocumentFields As DMSDocumentFields) As Integer
            Dim Ret As Integer = 0
            Dim row = m_ds.DMSDocuments.FindByRecordID(iRecordID)
            If Not row Is Nothing Then
                DMSDocumentFields.Copy(row)
                row.DMSDocumentFields = DMSDocumentFields
                Ret = row.RecordID
            End If
            MyBase.Load(iRecordID, DMSDocumentFields)
            Return Ret

        End Function


#End Region

#End Region

#Region "merListe"
        Friend Overrides Function GetEATreeNodeItemCollection(ByVal sParentNodeID As String) As EATreeNodeItemCollection
            Return Nothing
        End Function
#End Region

#Region "WebAkte"

        ''' <summary>
        ''' All WebAkte members below return 0, False or Nothing without touching the dataset.
        ''' </summary>
        Friend Overrides Function WebAkteAddAttachmentToDB(ByVal DocumentNodeID As Integer, ByVal AttachmentID As Long, ByVal sFilename As String, ByVal sContentType As String) As Integer
            Return 0
        End Function

        Friend Overrides Function WebAkteAddDMSDocument(ByVal cAkte As Aktennummer, ByVal cWebAkteID As WebAkte.CWebAkteID, ByVal DMSDocumentRecordID As Integer, ByVal lNodeID As Integer, ByVal sType As String, ByVal sChilds As String, ByVal sHeader As String, ByVal sIsNew As String) As Integer
            Return 0
        End Function

        Friend Overrides Function WebAkteDeleteWebAkte(ByVal WebAkteID As WebAkte.CWebAkteID) As Boolean
            Return False
        End Function

        Friend Overrides Function WebAkteDeleteWebAkteAccess(ByVal WebAkteID As WebAkte.CWebAkteID, ByVal User As galvolin.bu.dms.Data.WebAkteUser) As Boolean
            Return False
        End Function

        Friend Overrides Function WebAkteGetWebAkte(ByVal AkteNr As Aktennummer) As WebAkte.CWebAkteID
            Return Nothing
        End Function

        Friend Overrides Function WebAkteGetWebAkte(ByVal WebAkteID As WebAkte.CWebAkteID) As Aktennummer
            Return Nothing
        End Function

        Friend Overrides Function WebAkteGetWebAkteUserAccess(ByVal WebAkteID As WebAkte.CWebAkteID) As WebAkteUserCollection
            Return Nothing
        End Function

        Friend Overrides Function WebAkteIsAttachmentInDB(ByVal DocumentNodeID As Integer, ByVal AttachmentID As Integer) As Boolean
            Return False
        End Function

        Friend Overrides Function WebAkteIsDMSDocumentInWebAkte(ByVal DMSDocumentRecordID As Integer) As Boolean
            Return False
        End Function


#End Region

#Region "Notizen gehören nicht zur Aufgabe des XML-Dokumenten-Servers"

        Friend Overrides Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer
            Return 0
        End Function

#End Region

#Region "Löschen von Dokumenten (ist für diese Quelle nicht implementiert!!!)"
        Friend Overrides Function QueryDeletedDocuments(ByVal firstCount As Integer, ByVal RetList As DMSDocumentListBase) As Integer
            Return 0
        End Function
#End Region

#Region "Verfügung"
        Friend Overrides Function SaveVerfuegung(ByVal verfuegung As DMSDocumentVerfuegung, ByVal doc As DMSDocument) As Integer
            Return 0
        End Function
#End Region


        Friend Overrides Function GetAktenWithDocuments() As List(Of Aktennummer)
            ' Rows are taken as pool and file number pairs sorted by Akte. Each pair is checked
            ' against the pair kept from the last entry added before a new Aktennummer is
            ' appended.
            Dim rows = From row In m_ds.DMSDocuments Select Akte = row.Akte, Datenpool = row.Datenpool Order By Akte Ascending
            Dim lastTup As Pair(Of String, String) = Nothing
            Dim Ret As New List(Of Aktennummer)
            For Each row In rows
                Dim tup = New Pair(Of String, String)(Main.GetPoolPathFromShort(row.Datenpool), row.Akte)
                If lastTup Is Nothing OrElse Not lastTup.Equals(tup) Then
                    Ret.Add(New Aktennummer(row.Datenpool, row.Akte))
                    lastTup = New Pair(Of String, String)(row.Datenpool, row.Akte)
                End If
            Next
            Return Ret
        End Function


        Friend Overrides ReadOnly Property Supports_FastSearch As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides Function EnsureFileCanBeAccessed(ByVal sFilename As String) As Boolean
            ' Access is treated as possible whenever the file exists in the pool.
            Return Me.FileExists(sFilename)
        End Function

        Friend Overrides Function GetCountUndeletedDocuments(firstCount As Integer) As Integer
            Return 0
        End Function

        Friend Overrides Function QueryDocumentsByCreationDate(ByVal dateFrom As Date, dateTo As Date, ByVal RetList As DMSDocumentListBase) As Integer
            Return 0
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            ' A new instance comes from the shared factory with the XML model, not by copying this
            ' object's state.
            Return DMSDocumentDataSourceBase.CreateNewDataSource(DataSourceModel.XML)
        End Function

        Friend Overrides Function QueryDocuments(ByVal folderID As String, ByVal RetList As DMSDocumentListBase) As Integer
            Return 0
        End Function

        Friend Overrides Function QueryDocuments(ByVal documentDateFrom As Date, ByVal documentDateTo As Date, ByVal quellen() As DMSDocument.EnumQuelle, ByVal RetList As DMSDocumentListBase) As Integer
            Return 0
        End Function

        ' The XML file holds no print files (DD) and no folder table.
        Friend Overrides Function QueryDocumentsDD(ByVal cAkte As Aktennummer, ByVal userNumber As Integer?, ByVal RetList As DMSDocumentListBase) As Integer
            Return 0
        End Function

        Friend Overrides Function DeleteFolder(ByVal folderID As String) As Boolean
            Return False
        End Function

        Friend Overrides Function ChangeFolder(ByVal folder As DMSDocumentFolder) As Boolean
            Return False
        End Function


        Friend Overrides Function QueryDocumentsEPostkorb(ByVal benutzerNummer As Short, ByVal akte As Aktennummer, ByVal SBFilter() As String, ByVal dateFrom As Date?, ByVal dateTo As Date?, ByVal RetList As DMSDocumentListBase) As Integer
            Return 0
        End Function

        Friend Overrides Function DeleteWebAkteAllowed() As Boolean
            Return False
        End Function

        Friend Overrides ReadOnly Property WebAkte_Aktiviert As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides ReadOnly Property WebAkte_Vorhanden As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides Sub ReindexFulltext(ProgressHandler As ProgressEventHandler)
        End Sub

        Friend Overrides Function CreateFolder(parentFolder As DMSDocumentFolder, name As String) As DMSDocumentFolder
            Return Nothing
        End Function

        Friend Overrides Function GetParentFolderID(folderID As String) As String
            Return Nothing
        End Function

        Friend Overrides Function GetFolderName(folderid As String) As String
            Return Nothing
        End Function

        Friend Overrides ReadOnly Property DataChangedListener As DMSDocumentChanged.DataChangedListener
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' XmlTextWriter that writes UTF-8 to the given file. The override passes processing
        ''' instructions through unchanged.
        ''' </summary>
        Private Class MyXMLTextWiter
            Inherits System.Xml.XmlTextWriter

            Public Sub New(filename As String)
                MyBase.New(filename, System.Text.Encoding.UTF8)
            End Sub

            Public Overrides Sub WriteProcessingInstruction(name As String, text As String)
                MyBase.WriteProcessingInstruction(name, text)
            End Sub
        End Class
    End Class
End Namespace
