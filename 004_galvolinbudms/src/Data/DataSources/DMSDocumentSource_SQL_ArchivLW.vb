' Routes DMS document records and their files to the ArchivLW archive location. It also supplies a
' variant of the active source that copies reactivated outsourced files back.
' DMSDocumentSource_SQL_ArchivLW builds on the GoExport2SQL source: it resolves file paths against
' DMSArchivLWPath, renames archive file names through ArchivLWHelper, and marks saved documents as
' outsourced to ArchivLW. While FilterQueryResult is set, it drops loaded documents that
' ArchivLWHelper does not place in ArchivLW. Its database transaction runs alongside a
' transaction-based file object, and document IDs inserted during the open transaction are
' remembered until the transaction counter returns to zero. SQLDataSourceActive4Reaktivierung
' widens the archive check to DMSArchivPath and sends DD or text documents through the plain
' ReplaceARFile path.
Imports galvolin.bu.dms.Data.ArchivStrategy
Imports System.IO
Imports galvolin.bu.dms.Data.DMSDocumentChanged
Imports System.Data.Common
Imports galvolin.common.ramain
Imports System.Windows.Forms
Imports galvolin.business.textverarbeitung
Imports rm.Trace

Namespace Data.DataSources


#Region "Data Source: MSSQL Server / ArchivLW (DDs, Textv, EA, E-Mail)"


    ''' <summary> DMSDateiquelle: Ein Verzeichnis auf dem Server, fuer DDs, Manuell Textverarbeitung, Manuell E-Mail und Leistungsarchiv </summary>
    ''' <remarks></remarks>
    Friend Class DMSDocumentSource_SQL_ArchivLW
        Inherits DMSDocumentSource_GoExport2SQL

        ''' <summary>
        ''' One tracer shared by all instances. Record updates and data retrieval log exceptions
        ''' through it before rethrowing.
        ''' </summary>
        Protected Shared _tracer As New clsTraceNet("SQL_ArchivLW")

        Friend Sub New()
        End Sub

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            ' New instances come from the factory for the MSSQLServer_ArchivLW model rather than
            ' from a direct constructor call, so whatever that factory sets up for the model
            ' applies to clones as well.
            Return DMSDocumentDataSourceBase.CreateNewDataSource(DataSourceModel.MSSQLServer_ArchivLW)
        End Function

#Region "Datachanged Listener"

        ''' <summary>
        ''' Shared across every instance of this class, so the listener chain is built only once per
        ''' process and then reused.
        ''' </summary>
        Private Shared _DataChangedListener As DataChangedListener = Nothing

        Friend Overrides ReadOnly Property DataChangedListener() As DataChangedListener
            Get
                ' Built lazily on first access. Settings read here, the NOVT check and the mode
                ' flags, are taken from the state at that first access only; later changes to them
                ' do not rebuild the chain.
                If _DataChangedListener Is Nothing Then
                    _DataChangedListener = New DataChangedListener

                    ' The full-text listener is added unless the runtime setting at index 255
                    ' contains "NOVT".
                    If Not RARuntime.Instance.RADat(255).Contains("NOVT") Then
                        _DataChangedListener.AddLast(New UpdateFulltext)
                    End If
                    _DataChangedListener.AddLast(New DeleteAllVerfügungen)
                    _DataChangedListener.AddLast(New DeleteAllNotizen)
                    ' Modeflags belongs to whichever instance first reads this property. If that
                    ' instance has the Export flag, UpdatePDF is left out for all instances.
                    If Not Modeflags.Contains(DMSDocumentDataSourceBase.ModeFlagsEnum.Export) Then
                        _DataChangedListener.AddLast(New UpdatePDF)
                    End If
                    If TextViewLogger.LogEnabled Then
                        ' AddFirst puts the text-view logger at the head of the list, ahead of the
                        ' listeners already added.
                        _DataChangedListener.AddFirst(New LogForTextView)
                    End If
                    ' Added last, so it follows every listener added above.
                    _DataChangedListener.AddLast(New SaveVSForSubDocuments)

                End If
                Return _DataChangedListener
            End Get
        End Property

#End Region

#Region "Functions for getting ar-File"

        ''' <summary>
        ''' Returns None unless the file is filed and its e-file archiving date is on or after its
        ''' filing date; equal dates count. In that case the default data source is asked for a
        ''' GoZip container. With a container the file counts as LXB, otherwise as ArchivLW.
        ''' </summary>
        Public Overrides Function IstAkteArchiviert(AktenNr As Aktennummer) As DMSDocumentDataSourceBase.eAktenArchivierungsArt
            Dim retVal As DMSDocumentDataSourceBase.eAktenArchivierungsArt = eAktenArchivierungsArt.None

            If (AktenNr.IstAbgelegt AndAlso AktenNr.clsAkte.dtEAkteArchivierung >= AktenNr.clsAkte.dtAblagedatum) Then
                ' The default source is disposed as soon as the container check ends, even if
                ' HasZip throws.
                Using clsDMSArchiv As DMSDocumentDataSourceBase = CreateNewDefaultDataSource()
                    If (GoZips.GoContainerFile.HasZip(clsDMSArchiv, AktenNr)) Then
                        retVal = eAktenArchivierungsArt.LXB
                    Else
                        retVal = eAktenArchivierungsArt.ArchivLW
                    End If
                End Using
            End If

            Return retVal

        End Function

#End Region

        ''' <summary>The archive root (hv unless a derived source sets another); the setter discards the value.</summary>
        Protected _sDMSArchivPath As String = hv
        Public Overrides Property DMSArchivPath As String
            Get
                Return _sDMSArchivPath
            End Get
            Set(value As String)

            End Set
        End Property


        Public Overrides Property DMSArchivLWPath As String
            Get
                Return _sDMSArchivLWPath
            End Get
            Set(value As String)

            End Set
        End Property

#Region "File handling with Trans"

        Private _transBasedFile As New FileSystem.TransactionBasedFileOP
        ''' <summary>
        ''' File operations made through IoFile go to the transaction-based object, so they take
        ''' part in BeginTransaction, Commit and Rollback below.
        ''' </summary>
        Friend Overrides ReadOnly Property IoFile As FileSystem.IFile
            Get
                Return _transBasedFile
            End Get
        End Property

        ''' <summary>
        ''' Directory operations still use the base implementation. Directories created through it,
        ''' as in ReplaceARFile, are not covered by the file transaction.
        ''' </summary>
        Friend Overrides ReadOnly Property IoDirectory As FileSystem.IDirectory
            Get
                Return MyBase.IoDirectory
            End Get
        End Property



        Friend Overrides Function GetFilePath(sFilename As String, Optional sPoolPath As String = "", Optional bAbsolutPath As Boolean = False, Optional sAlternativeDMSArchivePath As String = "") As String
            ' Both the archive path argument and the alternative path passed to the base are
            ' DMSArchivLWPath. The caller's sAlternativeDMSArchivePath does not affect the result.
            Return MyBase.GetFilePath(sFilename, DMSArchivLWPath, sPoolPath, bAbsolutPath, DMSArchivLWPath)
        End Function

        Friend Overrides Function GetNewArchivFile(doc As DMSDocumentFields, sDateiname As String, forDate As Date) As String
            ' The base builds the target name first. It is renamed to the ArchivLW form only if
            ' ArchivLWHelper does not already recognise it as an outsourced file, so an already
            ' converted name is not renamed twice.
            Dim dest_filename As String = MyBase.GetNewArchivFile(doc, sDateiname, forDate)
            If Not ArchivLWHelper.istAusgelagerteDatei(dest_filename) Then
                dest_filename = ArchivLWHelper.renameFileToArchivLW(dest_filename)
            End If
            Return dest_filename
        End Function

        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            ' Unlike GetNewArchivFile, the existing name from the base is always passed through
            ' the ArchivLW rename, with no prior check.
            Return ArchivLWHelper.renameFileToArchivLW(MyBase.GetSomeExistingARFilename(doc, forMainFile))
        End Function

        Protected Overrides Function ReplaceARFile(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            ' Resolves the destination to an absolute path under DMSArchivLWPath via GetFilePath
            ' above. The base then receives that full path instead of the relative name.
            Dim sARFilepath As String = GetFilePath(sDestARFile, "", True)
            Dim sPath As String = Path.GetDirectoryName(sARFilepath)

            ' Creates the target directory before the base writes the file, because the ArchivLW
            ' tree may not yet contain the subfolder.
            If Not IoDirectory.Exists(sPath) Then
                IoDirectory.CreateDirectory(sPath)
            End If

            Return MyBase.ReplaceARFile(doc, sFilename, sARFilepath)
        End Function

        ''' <summary>
        ''' The pass-through overrides from here to the end of the class keep the base behaviour
        ''' unchanged.
        ''' </summary>
        Friend Overrides Function CopyFileFromArchiv(sARFile As String, sDestinationFile As String) As String
            Return MyBase.CopyFileFromArchiv(sARFile, sDestinationFile)
        End Function

        Friend Overrides Function FileExists(sFilename As String) As Boolean
            Return MyBase.FileExists(sFilename)
        End Function

#End Region

        ''' <summary>
        ''' Read once per instance from DMSSettings.ArchivRootPath when the instance is constructed.
        ''' </summary>
        Protected hv As String = DMSSettings.ArchivRootPath
        ''' <summary>
        ''' Initialised from hv, which is declared directly above, so it starts as the archive root.
        ''' DMSArchivLWPath and GetFilePath read it.
        ''' </summary>
        Protected _sDMSArchivLWPath As String = hv

        Public Overrides Property DataArchivRelativeSubDir As String
            Set(value As String)
                MyBase.DataArchivRelativeSubDir = value
            End Set
            Get
                Return MyBase.DataArchivRelativeSubDir
            End Get
        End Property

        Public Overrides Property ArchivFilesRelativeSubDir As String
            Set(value As String)
                MyBase.ArchivFilesRelativeSubDir = value
            End Set
            Get
                Return MyBase.ArchivFilesRelativeSubDir
            End Get
        End Property

        Friend Overrides Property DatPath As String
            Set(Value As String)
                MyBase.DatPath = Value
            End Set
            Get
                Return MyBase.DatPath
            End Get
        End Property

        Friend Overrides Property PoolPath As String
            Set(Value As String)
                MyBase.PoolPath = Value
            End Set
            Get
                Return MyBase.PoolPath
            End Get
        End Property

        Friend Overrides Function SupportsPool(poolpath As String) As Boolean
            Return MyBase.SupportsPool(poolpath)
        End Function


        Friend Overrides Sub DeleteFile(sFile As String)
            MyBase.DeleteFile(sFile)
        End Sub

        Friend Overrides Function GetLastWriteTimeUtc(sFilename As String) As Date
            Return MyBase.GetLastWriteTimeUtc(sFilename)
        End Function

        Public Overrides Function GetTrashFile(doc As DMSDocumentFields, filename As String) As String
            ' Reverses the ArchivLW rename to get a plain file name. The name is then rejoined
            ' with the directory of the incoming filename, so the trash name keeps the original
            ' folder but uses the non-ArchivLW name.
            Dim trash_file As String = ArchivLWHelper.renameFileFromArchivLW(filename)
            trash_file = Path.GetDirectoryName(filename).CombinePath(trash_file)
            Return MyBase.GetTrashFile(doc, trash_file)
        End Function

#Region "Load Functions"

        Friend Overrides Function DeleteRecord(doc As DMSDocumentFields) As Boolean
            Return MyBase.DeleteRecord(doc)
        End Function

#End Region

#Region "Save Functions"

        ''' <summary>
        ''' The base preparation runs first. The ArchivLW marks are applied afterwards, so they are
        ''' not overwritten by it, and the base result is returned unchanged.
        ''' </summary>
        Friend Overrides Function PrepareForSaving(DMSDocumentFields As DMSDocumentFields) As Boolean
            Dim Filter As Long
            Dim bRet = MyBase.PrepareForSaving(DMSDocumentFields)
            DMSDocumentFields.Ausgelagert = DMSDocumentFields.Auslagerungstyp.ArchivLW
            Filter = DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)
            ' A bitwise OR sets the 32768 bit and keeps all other bits. For example, ArchivID 5
            ' becomes 32773, while a value that already has the bit stays the same.
            Filter = Filter Or 32768 'für Abgelegt und in ArchivLW
            DMSDocumentFields.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID) = Filter
            Return bRet
        End Function

        Friend Overrides Function SaveDMSFieldValues(DMSDocumentFields As DMSDocumentFields) As Boolean
            Return MyBase.SaveDMSFieldValues(DMSDocumentFields)
        End Function

#End Region

        Friend Overrides Sub AddToPostkorb(doc As DMSDocument)
            MyBase.AddToPostkorb(doc)
        End Sub

        ''' <summary>
        ''' Beginnt eine Transaktion auf der Datenbank.
        ''' BeginTransaction und Commit müssen sich immer abwechseln. 
        ''' (Wenn mehrmals BeginTransaction aufgerufen wird, 
        '''  ruft man auch mehrmals Commit auf, bevor Änderungen auf die Datenbank geschrieben werden.)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub BeginTransaction()
            ' The database transaction starts before the file transaction, and Commit and Rollback
            ' keep that same order, database first.
            MyBase.BeginTransaction()
            _transBasedFile.BeginTransaction()

            Dim temp As Long = Me.TrasactionCounter
        End Sub
        ''' <summary>
        ''' Commit der Transaktion auf der Datenbank.
        ''' Commit und Rollback dürfen immer nur abwechselnd verwendet werden. (Nicht mehrmals bevor eine Transaktion beginnt, also eine BeginTransaktion() - Aufruf erfolgt)
        ''' Das heisst, man darf nicht mehrmals Rollback, Commit oder eine Kombination von Rollback und Commit ausführen, ohne dass eine Transaktion beginnt. 
        ''' (Bsp: BeginTransaction - Rollback - Rollback: Ab dem 2. Rollback wird eine Exception geworfen, weil keine Transaktion vorhanden ist.)
        ''' (Bsp: BeginTransaction - Commit  - Rollback: Beim Rollback wird eine Exception geworfen, weil keine Transaktion vorhanden ist.)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Commit()
            MyBase.Commit()
            _transBasedFile.Commit()
            ' _DocumentIDsNotCommitedYet is cleared only when the outermost transaction ends, so
            ' nested commits keep the IDs known to the still-open outer transaction.
            If TrasactionCounter = 0L Then
                _DocumentIDsNotCommitedYet.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Verwirft alle Änderungen, die zw. BeginTransaction und Rollback an der Datenbank gemacht wurden.
        ''' BeginTransaction und Rollback müssen sich immer abwechseln.
        ''' (Wenn mehrmals BeginTransaction aufgerufen wird, 
        '''  ruft man auch mehrmals Rollback auf, die Änderungen auf die Datenbank werden erst dann verworfen.
        ''')
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Rollback()
            MyBase.Rollback()
            _transBasedFile.Rollback()
            ' As in Commit, the ID set survives inner rollbacks and is emptied only once the
            ' counter is back at zero.
            If TrasactionCounter = 0L Then
                _DocumentIDsNotCommitedYet.Clear()
            End If
        End Sub

        Friend Overrides Sub DeleteNotiz(notiz As DMSDocumentNotiz, doc As DMSDocument)
            MyBase.DeleteNotiz(notiz, doc)
        End Sub

        Friend Overrides Sub DeleteVerfuegung(verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
            MyBase.DeleteVerfuegung(verfuegung, doc)
        End Sub

        Friend Overrides Function DeleteFolder(folderID As String) As Boolean
            Return MyBase.DeleteFolder(folderID)
        End Function

        Protected Overrides Sub DeleteSubFolders(folder As DMSDocumentFolder)
            MyBase.DeleteSubFolders(folder)
        End Sub

        Private _In_tblElo_AktenArchiv_Update As Long = 0

        ''' <summary>
        ''' Uses Original_Nr as the document ID. If that ID was already inserted in the current
        ''' transaction, the inserter is told the item exists; otherwise the ID returned by the
        ''' inserter is recorded. Exceptions are logged and rethrown, and the counter is decremented
        ''' in Finally either way.
        ''' </summary>
        Friend Overrides Function tblElo_AktenArchiv_Update(cAkte As Aktennummer, Empfaenger As String, Bemerkung As String, Sachbearb As String, Diktat As String, Dateiname As String, OrgDatei As String, Rubrik As String, Schlagwort As String, Pool As String, Benutzer As Short, Quelle As Short, Status As Short, BetreffNr As Integer, Version As Date, Geaendert As Date, DateiDruck As String, NotizBenutzer As String, BenPostfach As Short, ArchivID As Integer, VerfuegID As Integer, WDM_XML As String, WebAkte As Integer, EinfDatum As Date, IDNode As Integer, UrQuell As Integer, DDNr As Integer, VolltextStatus As Integer, ParentDoc As Integer, Original_Nr As Integer) As Integer
            Dim ret As Integer
            Threading.Interlocked.Increment(_In_tblElo_AktenArchiv_Update)
            Try
                Dim new_docId As Integer = Original_Nr
                Dim inserter As New MobileBox.AktenArchiv_Inserter(Of DMSDocumentSource_SQL_ArchivLW)
                ' A second update of the same ID before commit is thus handled as an existing item
                ' rather than as a fresh insert.
                inserter.ItemExists = _DocumentIDsNotCommitedYet.Contains(new_docId)
                ret = inserter.InsertRecord(Me, new_docId, cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik, Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer, BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr, VolltextStatus, ParentDoc)
                ' Only newly inserted IDs are added. If ItemExists was true, the ID is already in
                ' the set.
                If Not inserter.ItemExists Then
                    _DocumentIDsNotCommitedYet.Add(ret)
                End If

            Catch ex As Exception
                _tracer.logErr(ex)
                Throw ex
            Finally
                Threading.Interlocked.Decrement(_In_tblElo_AktenArchiv_Update)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' IDs inserted through tblElo_AktenArchiv_Update since the outermost BeginTransaction.
        ''' Commit and Rollback clear it when TrasactionCounter reaches zero.
        ''' </summary>
        Private _DocumentIDsNotCommitedYet As New HashSet(Of Integer)

        Protected Overrides Function tblElo_AktenArchiv_Insert(cAkte As Aktennummer, Empfaenger As String, Bemerkung As String, Sachbearb As String, Diktat As String, Dateiname As String, OrgDatei As String, Rubrik As String, Schlagwort As String, Pool As String, Benutzer As Short, Quelle As Short, Status As Short, BetreffNr As Integer, Version As Date, Geaendert As Date, DateiDruck As String, NotizBenutzer As String, BenPostfach As Short, ArchivID As Integer, VerfuegID As Integer, WDM_XML As String, WebAkte As Integer, EinfDatum As Date, IDNode As Integer, UrQuell As Integer, DDNr As Integer, VolltextStatus As Integer, ParentDoc As Integer) As Integer
            Return MyBase.tblElo_AktenArchiv_Insert(cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik, Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer, BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr, VolltextStatus, ParentDoc)
        End Function


        Private _IntblElo_Verfuegt_Update As Long = 0
        Protected Overrides Function tblElo_Verfuegt_Update(recordID As Integer, Art As Short, Dateiname As String, text As String, erstellt As Date, documentID As Integer, user As Integer) As Integer
            Dim ret As Integer

            ' Re-entrancy guard. If the call is already in progress on this instance, it returns 0
            ' at once without writing anything.
            If Threading.Interlocked.Read(_IntblElo_Verfuegt_Update).Equals(0L) Then
                Threading.Interlocked.Increment(_IntblElo_Verfuegt_Update)
                Try
                    'Wenn Item mit bestimmte keinen ID nicht vorhanden ist
                    '-> insert durchführen & in Liste aufnehmen
                    Dim inserter As New MobileBox.Verfuegt_Inserter(Of DMSDocumentSource_SQL_ArchivLW)
                    ' The ID-based inserter is tried first. The comment above it states the
                    ' intent: insert and list the record when no item with that ID exists.
                    ret = inserter.InsertRecord(Me, recordID, Art, Dateiname, text, erstellt, documentID, user)


                Catch ex As Exception
                    ' If the inserter throws, the base update is used instead. The guard counter
                    ' is still 1 at that point, so a nested call back into this method during the
                    ' fallback returns 0.
                    ret = MyBase.tblElo_Verfuegt_Update(recordID, Art, Dateiname, text, erstellt, documentID, user)

                Finally
                    Threading.Interlocked.Decrement(_IntblElo_Verfuegt_Update)

                End Try
            Else
                ret = 0
            End If

            Return ret
        End Function

        Friend Overrides Function ChangeFolder(folder As DMSDocumentFolder) As Boolean

            Try
                'Wenn Item mit bestimmte keinen ID nicht vorhanden ist
                '-> insert durchführen & in Liste aufnehmen
                Dim inserter As New MobileBox.Folder_Inserter(Of DMSDocumentSource_SQL_ArchivLW)
                ' Returns True as soon as the inserter finishes. Only an exception from the
                ' inserter leads to the base ChangeFolder and its result.
                inserter.InsertRecord(Me, folder)
                Return True
            Catch ex As Exception
                Return MyBase.ChangeFolder(folder)
            End Try
        End Function


#Region "Documentretreival"

        ''' <summary>
        ''' When False, Load and tblElo_Aktenarchiv_GetData return the base results without the
        ''' ArchivLW filtering.
        ''' </summary>
        Public Overridable Property FilterQueryResult As Boolean = True

        ''' <summary>
        ''' Returns False only when archivID has both Abgelegt_ArchivLW and DB_Abgelegt_ArchivLW. It
        ''' returns True when it has neither, or only Abgelegt_ArchivLW.
        ''' </summary>
        Protected Overridable Function insertDataWithID(archivID As Integer) As Boolean
            Dim bRet As Boolean = True
            Dim archivEnum = CType(archivID, DMSDocumentSource_SQL.EnumArchivID)

            If archivEnum.Contains(EnumArchivID.Abgelegt_ArchivLW) Then
                If archivEnum.Contains(EnumArchivID.DB_Abgelegt_ArchivLW) Then
                    bRet = False
                Else
                    bRet = True
                End If
            End If

            Return bRet
        End Function

        Private Sub _checkIfDocumentInArchivLW(sender As Object, e As DMSDocumentChangedEventArgs)
            Dim doc As DMSDocumentFields = e.Document
            ' Sets Cancel on the list's add event for any document that ArchivLWHelper does not
            ' place in ArchivLW.
            e.Cancel = Not ArchivLWHelper.isDocInArchivLW(doc)
        End Sub

        ''' <summary>
        ''' With filtering on, a record that loads but is not in ArchivLW is cleared via Reset and
        ''' reported as 0. Callers therefore see the same result for it as for a record that was not
        ''' found.
        ''' </summary>
        Friend Overrides Function Load(iRecordID As Integer, DMSDocumentFields As DMSDocumentFields) As Integer
            If Not FilterQueryResult Then
                Return MyBase.Load(iRecordID, DMSDocumentFields)
            End If
            Dim ret = MyBase.Load(iRecordID, DMSDocumentFields)
            Dim bRet = ArchivLWHelper.isDocInArchivLW(DMSDocumentFields)
            If Not bRet Then
                DMSDocumentFields.Reset()
                ret = 0
            End If
            Return ret
        End Function

        ''' <summary> Dokumente laden, die sich im ArchivLW befinden </summary>
        ''' <param name="Cmd">Command mit der SQL-Query</param>
        ''' <param name="RetList">In diese Liste wird das Ergebnis eingelesen</param>
        ''' <returns>Anzahl der Treffer</returns>
        ''' <remarks></remarks>
        Protected Friend Overrides Function tblElo_Aktenarchiv_GetData(Cmd As DbCommand, filter As ISearchFilter(Of DMSDocumentFields), RetList As DMSDocumentListBase) As Integer
            If Not FilterQueryResult Then Return MyBase.tblElo_Aktenarchiv_GetData(Cmd, filter, RetList)

            Dim iRet% = 0
            Try
                ' The filter handler is attached only for this one base query.
                AddHandler RetList.BeforeDMSDocumentAdded, AddressOf _checkIfDocumentInArchivLW
                iRet = MyBase.tblElo_Aktenarchiv_GetData(Cmd, filter, RetList)
            Catch ex As Exception
                _tracer.logErr(ex)
                Throw
            Finally
                ' Removing the handler in Finally ensures RetList does not keep filtering later
                ' additions, whether the query succeeds or throws.
                RemoveHandler RetList.BeforeDMSDocumentAdded, AddressOf _checkIfDocumentInArchivLW
            End Try

            Return iRet
        End Function

#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub


    End Class

#End Region

    ''' <summary>
    ''' Diese Klasse kann die Ausgelagerten Dateien nach der Reaktivierung von ArchivLW auf ARCHIV kopieren
    ''' Dadurch können reaktivierte Dokumente unverschlüsselt eingelesen werden
    ''' </summary>
    Friend Class SQLDataSourceActive4Reaktivierung
        Inherits SQLDataSourceActive4Ablage

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            ' Clone keeps the base behaviour; new instances for this class come from
            ' CreateNewInstance below.
            Return MyBase.Clone()
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            ' Creates this class directly, so clones stay reactivation sources rather than
            ' becoming the base Ablage source.
            Return New SQLDataSourceActive4Reaktivierung()
        End Function

        Friend Overrides Function IstImArchiv(sFile As String) As Boolean
            ' The base check runs first. Only when it finds nothing does ArchivLWHelper look for
            ' the DD file under DMSArchivPath, so a base hit never triggers the second lookup.
            Dim bRet = MyBase.IstImArchiv(sFile)
            If Not bRet Then
                bRet = ArchivLWHelper.isDDFileInArchiv(sFile, DMSArchivPath)
            End If

            Return bRet
        End Function

        Friend Overrides Function IstImArchiv(sFile As String, bCheckForPath_PoolAR As Boolean) As Boolean
            ' Same fallback as the single-argument overload. bCheckForPath_PoolAR affects only the
            ' base check, not the DMSArchivPath lookup.
            Dim bRet = MyBase.IstImArchiv(sFile, bCheckForPath_PoolAR)
            If Not bRet Then
                bRet = ArchivLWHelper.isDDFileInArchiv(sFile, DMSArchivPath)
            End If
            Return bRet
        End Function

        Protected Overrides Function ReplaceARFile(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            ' Resolves the destination to an absolute path and creates its directory if needed
            ' before the base replaces the file, so the base always receives a full path.
            Dim sARFilepath As String = GetFilePath(sDestARFile, "", True)
            Dim sPath As String = Path.GetDirectoryName(sARFilepath)

            If Not IoDirectory.Exists(sPath) Then IoDirectory.CreateDirectory(sPath)
            Return MyBase.ReplaceARFile(doc, sFilename, sARFilepath)
        End Function

        Friend Overrides Function ReplaceARFileAndCrypt(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            'nur IsQuelleDDOrText dekodieren
            If doc.IsQuelleDDOrText Then
                ' DD or text documents go through this class's ReplaceARFile. All other documents
                ' keep the base ReplaceARFileAndCrypt handling.
                Return ReplaceARFile(doc, sFilename, sDestARFile)
            Else
                Return MyBase.ReplaceARFileAndCrypt(doc, sFilename, sDestARFile)
            End If
        End Function

    End Class

End Namespace
