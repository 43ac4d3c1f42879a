' Subclasses of the MDB and SQL document stores that add a Go-import mode. When the stored
' InsertDataWithIDs flag is set, document, "Verfuegt" and folder writes go through inserter
' objects that reuse the caller's record IDs instead of the base class's normal writes. Document
' IDs inserted that way are kept in a per-instance set until the outermost commit, so a repeated
' ID in the same transaction is treated as existing. Each store also reads and writes a per-file
' import date in tblElo_Knoten rows tagged with the import-date DokumentId. Two further subclasses
' of the cloud-box sources only add a development-gated message after commit or rollback, and the
' generic Inserter base chooses between an insert and an update method on the data source, found
' by name through reflection.
Imports galvolin.bu.dms.Data.DataSources.MobileBox
Imports talrevik.business.documentmanager.Interfaces

Namespace Data.DataSources
    ''' <summary>
    ''' Import-mode data source on the MDB base. Every override checks InsertDataWithIDs first and
    ''' falls back to the base implementation when it is False, so with the flag off this class
    ''' writes exactly like its base except for connection opening, the listener and the import-date
    ''' methods.
    ''' </summary>
    Friend Class DMSDocumentSource_GoExport2MDB
        Inherits DMSDocumentSource_MDB
        Implements talrevik.business.documentmanager.Interfaces.IGoImport
        Private Const TBLELO_KNOTEN_COLDOCUMENTID_IDFORFOLDERS As Integer = 1
        Private Const TBLELO_KNOTEN_COLDOCUMENTID_IDFORDOCUMENTS As Integer = 2
        ''' <summary>
        ''' Used below as the DokumentId value that marks the tblElo_Knoten rows holding import
        ''' dates. Together with AktenNr, Jahrgang and RaumID it forms the key that
        ''' GetImportedFileDate and SetImportedFileDate search and write, so the three methods must
        ''' keep using the same value.
        ''' </summary>
        Private Const TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE As Integer = 3

        ''' <summary>
        ''' IDs returned by the AktenArchiv inserter for records it reported as new since the set
        ''' was last cleared. Before each insert the set seeds the inserter's ItemExists, so a
        ''' second write of the same Original_Nr within one transaction is treated as an existing
        ''' record instead of a second insert.
        ''' </summary>
        Private _DocumentIDsNotCommitedYet As New HashSet(Of Integer)
        ''' <summary>
        ''' The set is cleared only after the base commit, and only when TrasactionCounter is then
        ''' zero. While the counter is non-zero, the IDs stay recorded and keep steering repeated
        ''' IDs to the existing-record path.
        ''' </summary>
        Public Overrides Sub Commit()
            MyBase.Commit()
            If TrasactionCounter = 0 Then
                _DocumentIDsNotCommitedYet.Clear()
            End If
        End Sub
        ''' <summary>
        ''' Stored through GetProperty/SetProperty under the key "InsertDataWithIDs". A missing
        ''' value reads as False, so a fresh instance uses the base class's ordinary writes until
        ''' the flag is set explicitly. Any stored value is converted with CBool.
        ''' </summary>
        Private Property InsertDataWithIDs() As Boolean
            Get
                Dim _Value As Boolean = False
                Dim value = GetProperty("InsertDataWithIDs")
                If value IsNot Nothing Then
                    _Value = CBool(value)
                End If
                Return _Value
            End Get
            Set(ByVal value As Boolean)
                SetProperty("InsertDataWithIDs", value)
            End Set
        End Property

        ''' <summary>
        ''' Counter changed with Interlocked around every call of the override below. The Finally
        ''' block returns it to its previous value even when the write throws.
        ''' </summary>
        Private _In_tblElo_AktenArchiv_Update As Long = 0
        ''' <summary>
        ''' In ID mode, Original_Nr becomes the record ID handed to AktenArchiv_Inserter, and the
        ''' other arguments follow it in the same order. Original_Nr itself is not repeated at the
        ''' end of that list. The inserter's result is returned as the record number. Otherwise the
        ''' call goes unchanged to the base implementation with all thirty arguments.
        ''' </summary>
        Friend Overrides Function tblElo_AktenArchiv_Update(
               ByVal cAkte As Aktennummer,
               ByVal Empfaenger As String,
               ByVal Bemerkung As String,
               ByVal Sachbearb As String,
               ByVal Diktat As String,
               ByVal Dateiname As String,
               ByVal OrgDatei As String,
               ByVal Rubrik As String,
               ByVal Schlagwort As String,
               ByVal Pool As String,
               ByVal Benutzer As Short,
               ByVal Quelle As Short,
               ByVal Status As Short,
               ByVal BetreffNr As Integer,
               ByVal Version As Date,
               ByVal Geaendert As Date,
               ByVal DateiDruck As String,
               ByVal NotizBenutzer As String,
               ByVal BenPostfach As Short,
               ByVal ArchivID As Integer,
               ByVal VerfuegID As Integer,
               ByVal WDM_XML As String,
               ByVal WebAkte As Integer,
               ByVal EinfDatum As Date,
               ByVal IDNode As Integer,
               ByVal UrQuell As Integer,
               ByVal DDNr As Integer,
               ByVal VolltextStatus As Integer,
               ByVal ParentDoc As Integer,
               ByVal Original_Nr As Integer) As Integer
            Threading.Interlocked.Increment(_In_tblElo_AktenArchiv_Update)
            Try

                If InsertDataWithIDs Then
                    Dim doid As Integer = Original_Nr
                    ' ItemExists is preset from the set of uncommitted IDs. For example, if ID 500
                    ' was inserted earlier in the same open transaction, the set contains 500 and
                    ' the inserter starts with ItemExists = True.
                    Dim dokTableInserter As New AktenArchiv_Inserter(Of DMSDocumentSource_GoExport2MDB) With {.ItemExists = _DocumentIDsNotCommitedYet.Contains(doid)}
                    Dim nRET As Integer = dokTableInserter.InsertRecord(Me, doid, cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik,
                                                        Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer,
                                                        BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr,
                                                        VolltextStatus, ParentDoc)

                    ' ItemExists is read again after InsertRecord. Only when it is still False is
                    ' the returned ID, nRET rather than doid, added to the set. A record that was
                    ' already known is therefore never added twice, and HashSet.Add ignores
                    ' duplicates anyway.
                    If Not dokTableInserter.ItemExists Then
                        _DocumentIDsNotCommitedYet.Add(nRET)
                    End If
                    Return nRET
                Else
                    Return MyBase.tblElo_AktenArchiv_Update(cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik,
                                                        Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer,
                                                        BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr,
                                                        VolltextStatus, ParentDoc, Original_Nr)
                End If
            Finally
                Threading.Interlocked.Decrement(_In_tblElo_AktenArchiv_Update)
            End Try

        End Function
        ''' <summary>
        ''' Reaches the base class's tblElo_AktenArchiv_Update directly from outside this class.
        ''' Calling tblElo_AktenArchiv_Update on an instance always dispatches to the override
        ''' above, and with InsertDataWithIDs set that override would take the inserter branch again
        ''' instead of the plain write.
        ''' </summary>
        Friend Function tblElo_AktenArchiv_UpdateOfMyBase(
               ByVal cAkte As Aktennummer,
               ByVal Empfaenger As String,
               ByVal Bemerkung As String,
               ByVal Sachbearb As String,
               ByVal Diktat As String,
               ByVal Dateiname As String,
               ByVal OrgDatei As String,
               ByVal Rubrik As String,
               ByVal Schlagwort As String,
               ByVal Pool As String,
               ByVal Benutzer As Short,
               ByVal Quelle As Short,
               ByVal Status As Short,
               ByVal BetreffNr As Integer,
               ByVal Version As Date,
               ByVal Geaendert As Date,
               ByVal DateiDruck As String,
               ByVal NotizBenutzer As String,
               ByVal BenPostfach As Short,
               ByVal ArchivID As Integer,
               ByVal VerfuegID As Integer,
               ByVal WDM_XML As String,
               ByVal WebAkte As Integer,
               ByVal EinfDatum As Date,
               ByVal IDNode As Integer,
               ByVal UrQuell As Integer,
               ByVal DDNr As Integer,
               ByVal VolltextStatus As Integer,
               ByVal ParentDoc As Integer,
               ByVal Original_Nr As Integer) As Integer
            Return MyBase.tblElo_AktenArchiv_Update(cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik,
                                                    Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer,
                                                    BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr,
                                                    VolltextStatus, ParentDoc, Original_Nr)
        End Function

        ''' <summary>
        ''' Guards tblElo_Verfuegt_Update against re-entering the inserter path. The value is
        ''' non-zero only while an ID-mode insert is running on this instance.
        ''' </summary>
        Private _IntblElo_Verfuegt_Update As Long = 0
        Protected Overrides Function tblElo_Verfuegt_Update(ByVal recordID As Integer, ByVal Art As Short, ByVal Dateiname As String, ByVal text As String, erstellt As Date, documentID As Integer, user As Integer) As Integer
            ' Only a call made while the counter is zero and InsertDataWithIDs is True uses
            ' Verfuegt_Inserter. If the inserter calls tblElo_Verfuegt_Update on this instance
            ' again, the counter is then 1, so that inner call goes to the base write instead of
            ' creating another inserter and recursing.
            If (Threading.Interlocked.Read(_IntblElo_Verfuegt_Update).Equals(0L)) AndAlso InsertDataWithIDs Then
                Threading.Interlocked.Increment(_IntblElo_Verfuegt_Update)
                Try
                    ' Return inside Try still runs the Finally block, so the counter drops back to
                    ' zero whether the insert succeeds or throws.
                    Dim dokTableInserter As New Verfuegt_Inserter(Of DMSDocumentSource_GoExport2MDB)
                    Return dokTableInserter.InsertRecord(Me, recordID, Art, Dateiname, text, erstellt, documentID, user)
                Finally
                    Threading.Interlocked.Decrement(_IntblElo_Verfuegt_Update)
                End Try
            End If
            Return MyBase.tblElo_Verfuegt_Update(recordID, Art, Dateiname, text, erstellt, documentID, user)
        End Function

        ''' <summary>
        ''' In ID mode the folder is written through Folder_Inserter and True is returned.
        ''' InsertRecord's own result is not inspected, so only an exception signals failure.
        ''' Without the flag, the base class decides the result.
        ''' </summary>
        Friend Overrides Function ChangeFolder(folder As DMSDocumentFolder) As Boolean
            If InsertDataWithIDs Then
                Dim dokTableInserter As New Folder_Inserter(Of DMSDocumentSource_GoExport2MDB)
                dokTableInserter.InsertRecord(Me, folder)
                Return True
            End If
            Return MyBase.ChangeFolder(folder)
        End Function

        ''' <summary>
        ''' Shared, so one listener chain serves every instance of this class. It is built lazily on
        ''' the first read of DataChangedListener. UpdateFulltext is appended only if RADat(255)
        ''' does not contain "NOVT", and because the field is then set, that check is made once per
        ''' process and not per instance.
        ''' </summary>
        Private Shared _DataChangedListener As DMSDocumentChanged.DataChangedListener = Nothing
        Friend Overrides ReadOnly Property DataChangedListener As DMSDocumentChanged.DataChangedListener
            Get
                If _DataChangedListener Is Nothing Then
                    _DataChangedListener = New DMSDocumentChanged.DataChangedListener
                    If Not (galvolin.common.ramain.RARuntime.Instance.RADat(255).Contains("NOVT")) Then
                        _DataChangedListener.AddLast(New DMSDocumentChanged.UpdateFulltext())
                    End If
                End If
                Return _DataChangedListener
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing, without opening anything, for a read-only user or when
        ''' EnsureDatabaseFileExists reports False. This happens whatever mode cm asks for, so
        ''' callers must treat Nothing as "no connection". Only when both checks pass is the base
        ''' class asked to open con.
        ''' </summary>
        Protected Overrides Function OpenConnection(con As Global.System.Data.Common.DbConnection, Optional cm As ConnectionOpenMode = ConnectionOpenMode.ReadOnly) As Global.System.Data.Common.DbConnection
            If Main.Settings.IsReadOnlyUser Then
                Return Nothing
            End If
            If Not EnsureDatabaseFileExists() Then
                Return Nothing
            End If
            Return MyBase.OpenConnection(con, cm)
        End Function

        ''' <summary>
        ''' Public entry of IGoImport. It turns the path into an _ImportFile, whose compact file
        ''' number and PoolValue make up the lookup key.
        ''' </summary>
        Public Function GetImportedFileDate(path As String) As Date Implements IGoImport.GetImportedFileDate
            Return GetImportedFileDate(New _ImportFile(path))
        End Function

        ''' <summary>
        ''' Returns the stored import date for the file, or Date.MinValue when no row matches. The
        ''' callers treat MinValue as "not imported yet". The date is stored split into two
        ''' integers, Webknoten and AktenKnoten, which _ImportFile.ToDate joins again.
        ''' </summary>
        Private Function GetImportedFileDate(imp As _ImportFile) As Date
            Dim rv As Date = Date.MinValue
            Using creator As DataSources.SQL.IConnectionCreator = CreatConnectionCreator()
                ' PoolValue's low word goes into Jahrgang and its high word into RaumID. For
                ' example, a PoolValue with high word 5 and low word 7 selects RaumID = 5 and
                ' Jahrgang = 7. SetImportedFileDate must split it the same way or it would write
                ' rows this lookup never finds.
                Dim cmd = CommandBuilder.CreateSelectCommand(creator,
                                "tblElo_Knoten",
                                {"Webknoten", "AktenKnoten"},
                                {
                                    New CommandBuilder.CommandParameter("DokumentId", TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE),
                                    New CommandBuilder.CommandParameter("AktenNr", imp.CompactAktennummer),
                                    New CommandBuilder.CommandParameter("Jahrgang", imp.PoolValue.LowWord.IntValue),
                                    New CommandBuilder.CommandParameter("RaumID", imp.PoolValue.HiWord.IntValue)
                                },
                                1, "", False)

                ' The DataTable stays empty when no row matches, so the loop body does not run and
                ' rv keeps Date.MinValue.
                Dim dt As New DataTable
                Using adapter As Global.System.Data.Common.DbDataAdapter = DBProviderFactory.CreateDataAdapter()
                    adapter.SelectCommand = cmd
                    ' The adapter runs the select command built above with the creator's
                    ' connection, which remains usable until the outer Using disposes the creator.
                    adapter.Fill(dt)
                    For Each row As DataRow In dt.Rows
                        ' GetValue supplies 0 as the fallback for each column, so the values
                        ' always reach ToDate as integers.
                        Dim webknote As Integer = row.GetValue(Of Integer)("Webknoten", 0)
                        Dim akteknote As Integer = row.GetValue(Of Integer)("AktenKnoten", 0)
                        ' Only the first row is converted; Exit For ignores any further rows with
                        ' the same key.
                        rv = _ImportFile.ToDate(webknote, akteknote)
                        Exit For
                    Next
                End Using
                Return rv
            End Using
        End Function

        ''' <summary>
        ''' Upserts the import date: it inserts a key row when GetImportedFileDate finds none and
        ''' otherwise updates both date columns of the existing row. A row whose stored value
        ''' decodes to Date.MinValue looks the same as a missing row, so it takes the insert branch.
        ''' </summary>
        Public Sub SetImportedFileDate(path As String, importdate As Date) Implements IGoImport.SetImportedFileDate
            Dim imp As New _ImportFile(path)
            ' The date's low word is written to Webknoten and its high word to AktenKnoten. This
            ' matches the argument order of ToDate(webknote, akteknote) in GetImportedFileDate, so
            ' a swap here would break the round trip.
            Dim newdate As DWord = _ImportFile.FromDate(importdate)
            ' The existence check and the write that follows both run inside this WriteConnection
            ' scope on the same instance.
            Using New WriteConnection(Me)
                If GetImportedFileDate(path) = Date.MinValue Then
                    Using cmd = CreateInsertCommand("tblElo_Knoten",
                                                           {New CommandBuilder.CommandParameter("DokumentId", TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE),
                                                           New CommandBuilder.CommandParameter("AktenNr", imp.CompactAktennummer),
                                                           New CommandBuilder.CommandParameter("Jahrgang", imp.PoolValue.LowWord.IntValue),
                                                           New CommandBuilder.CommandParameter("RaumID", imp.PoolValue.HiWord.IntValue),
                                                           New CommandBuilder.CommandParameter("Webknoten", newdate.LowWord.IntValue),
                                                           New CommandBuilder.CommandParameter("AktenKnoten", newdate.HiWord.IntValue)})
                        cmd.ExecuteNonQuery()
                    End Using
                Else
                    ' The update sets only the two date columns. Its WHERE parameters repeat the
                    ' same four key values as the select and the insert.
                    Using cmd = CreateUpdateCommand("tblElo_Knoten",
                                                          {New CommandBuilder.CommandParameter("Webknoten", newdate.LowWord.IntValue),
                                                           New CommandBuilder.CommandParameter("AktenKnoten", newdate.HiWord.IntValue)},
                                                           {
                                                                New CommandBuilder.CommandParameter("DokumentId", TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE),
                                                                New CommandBuilder.CommandParameter("AktenNr", imp.CompactAktennummer),
                                                                New CommandBuilder.CommandParameter("Jahrgang", imp.PoolValue.LowWord.IntValue),
                                                                New CommandBuilder.CommandParameter("RaumID", imp.PoolValue.HiWord.IntValue)
                                                            })
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Asks the shared factory for a GoImport-model source instead of constructing this class
        ''' directly, so the factory decides the concrete type of new instances.
        ''' </summary>
        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return CreateNewDataSource(DataSourceModel.GoImport)
        End Function
    End Class

    ''' <summary>
    ''' Import-mode data source on the SQL base. Its write overrides, flag handling, uncommitted-ID
    ''' set, listener and import-date methods follow the MDB variant above. It does not override
    ''' OpenConnection, builds its own connection string, and makes InsertDataWithIDs overridable
    ''' for subclasses.
    ''' </summary>
    Friend Class DMSDocumentSource_GoExport2SQL
        Inherits DMSDocumentSource_SQL
        Implements talrevik.business.documentmanager.Interfaces.IGoImport
        Private Const TBLELO_KNOTEN_COLDOCUMENTID_IDFORFOLDERS As Integer = 1
        Private Const TBLELO_KNOTEN_COLDOCUMENTID_IDFORDOCUMENTS As Integer = 2
        ''' <summary>
        ''' DokumentId value that tags import-date rows in tblElo_Knoten. It must stay equal to the
        ''' value the MDB variant uses if both stores are to describe the same files the same way.
        ''' </summary>
        Private Const TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE As Integer = 3

        ''' <summary>
        ''' Per-instance set of IDs inserted in ID mode and not yet committed. It steers repeated
        ''' IDs to the existing-record path until it is cleared.
        ''' </summary>
        Private _DocumentIDsNotCommitedYet As New HashSet(Of Integer)
        ''' <summary>
        ''' Empties the set only when the base commit leaves TrasactionCounter at zero.
        ''' </summary>
        Public Overrides Sub Commit()
            MyBase.Commit()
            If TrasactionCounter = 0 Then
                _DocumentIDsNotCommitedYet.Clear()
            End If
        End Sub
        ''' <summary>
        ''' Protected Overridable here, unlike the private property of the MDB variant. A subclass
        ''' can therefore force or suppress ID mode without the stored property, and every branch in
        ''' this class follows whatever the override returns.
        ''' </summary>
        Protected Overridable Property InsertDataWithIDs() As Boolean
            Get
                Dim _Value As Boolean = False
                Dim value = GetProperty("InsertDataWithIDs")
                If value IsNot Nothing Then
                    _Value = CBool(value)
                End If
                Return _Value
            End Get
            Set(ByVal value As Boolean)
                SetProperty("InsertDataWithIDs", value)
            End Set
        End Property

        Private _In_tblElo_AktenArchiv_Update As Long = 0
        ''' <summary>
        ''' In ID mode, Original_Nr is the record ID given to the inserter, ItemExists is preset
        ''' from the uncommitted-ID set, and a result still reported as new is remembered. Otherwise
        ''' all arguments pass unchanged to the SQL base.
        ''' </summary>
        Friend Overrides Function tblElo_AktenArchiv_Update(
               ByVal cAkte As Aktennummer,
               ByVal Empfaenger As String,
               ByVal Bemerkung As String,
               ByVal Sachbearb As String,
               ByVal Diktat As String,
               ByVal Dateiname As String,
               ByVal OrgDatei As String,
               ByVal Rubrik As String,
               ByVal Schlagwort As String,
               ByVal Pool As String,
               ByVal Benutzer As Short,
               ByVal Quelle As Short,
               ByVal Status As Short,
               ByVal BetreffNr As Integer,
               ByVal Version As Date,
               ByVal Geaendert As Date,
               ByVal DateiDruck As String,
               ByVal NotizBenutzer As String,
               ByVal BenPostfach As Short,
               ByVal ArchivID As Integer,
               ByVal VerfuegID As Integer,
               ByVal WDM_XML As String,
               ByVal WebAkte As Integer,
               ByVal EinfDatum As Date,
               ByVal IDNode As Integer,
               ByVal UrQuell As Integer,
               ByVal DDNr As Integer,
               ByVal VolltextStatus As Integer,
               ByVal ParentDoc As Integer,
               ByVal Original_Nr As Integer) As Integer
            Threading.Interlocked.Increment(_In_tblElo_AktenArchiv_Update)
            Try

                If InsertDataWithIDs Then
                    Dim doid As Integer = Original_Nr
                    Dim dokTableInserter As New AktenArchiv_Inserter(Of DMSDocumentSource_GoExport2SQL) With {.ItemExists = _DocumentIDsNotCommitedYet.Contains(doid)}
                    Dim nRET As Integer = dokTableInserter.InsertRecord(Me, doid, cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik,
                                                        Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer,
                                                        BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr,
                                                        VolltextStatus, ParentDoc)

                    ' Adds the returned ID only when the inserter still reports the record as new
                    ' after InsertRecord.
                    If Not dokTableInserter.ItemExists Then
                        _DocumentIDsNotCommitedYet.Add(nRET)
                    End If
                    Return nRET
                Else
                    Return MyBase.tblElo_AktenArchiv_Update(cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik,
                                                        Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer,
                                                        BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr,
                                                        VolltextStatus, ParentDoc, Original_Nr)
                End If
            Finally
                Threading.Interlocked.Decrement(_In_tblElo_AktenArchiv_Update)
            End Try

        End Function
        ''' <summary>
        ''' Direct route to the SQL base's tblElo_AktenArchiv_Update. It skips the ID-mode branch
        ''' that any call to the overridable method on this instance would take.
        ''' </summary>
        Friend Function tblElo_AktenArchiv_UpdateOfMyBase(
               ByVal cAkte As Aktennummer,
               ByVal Empfaenger As String,
               ByVal Bemerkung As String,
               ByVal Sachbearb As String,
               ByVal Diktat As String,
               ByVal Dateiname As String,
               ByVal OrgDatei As String,
               ByVal Rubrik As String,
               ByVal Schlagwort As String,
               ByVal Pool As String,
               ByVal Benutzer As Short,
               ByVal Quelle As Short,
               ByVal Status As Short,
               ByVal BetreffNr As Integer,
               ByVal Version As Date,
               ByVal Geaendert As Date,
               ByVal DateiDruck As String,
               ByVal NotizBenutzer As String,
               ByVal BenPostfach As Short,
               ByVal ArchivID As Integer,
               ByVal VerfuegID As Integer,
               ByVal WDM_XML As String,
               ByVal WebAkte As Integer,
               ByVal EinfDatum As Date,
               ByVal IDNode As Integer,
               ByVal UrQuell As Integer,
               ByVal DDNr As Integer,
               ByVal VolltextStatus As Integer,
               ByVal ParentDoc As Integer,
               ByVal Original_Nr As Integer) As Integer
            Return MyBase.tblElo_AktenArchiv_Update(cAkte, Empfaenger, Bemerkung, Sachbearb, Diktat, Dateiname, OrgDatei, Rubrik,
                                                    Schlagwort, Pool, Benutzer, Quelle, Status, BetreffNr, Version, Geaendert, DateiDruck, NotizBenutzer,
                                                    BenPostfach, ArchivID, VerfuegID, WDM_XML, WebAkte, EinfDatum, IDNode, UrQuell, DDNr,
                                                    VolltextStatus, ParentDoc, Original_Nr)
        End Function

        Private _IntblElo_Verfuegt_Update As Long = 0
        Protected Overrides Function tblElo_Verfuegt_Update(ByVal recordID As Integer, ByVal Art As Short, ByVal Dateiname As String, ByVal text As String, erstellt As Date, documentID As Integer, user As Integer) As Integer
            ' Only the outermost call, with the flag set, uses Verfuegt_Inserter. A call back into
            ' this method while the counter is 1 takes the base write.
            If (Threading.Interlocked.Read(_IntblElo_Verfuegt_Update).Equals(0L)) AndAlso InsertDataWithIDs Then
                Threading.Interlocked.Increment(_IntblElo_Verfuegt_Update)
                Try
                    Dim dokTableInserter As New Verfuegt_Inserter(Of DMSDocumentSource_GoExport2SQL)
                    Return dokTableInserter.InsertRecord(Me, recordID, Art, Dateiname, text, erstellt, documentID, user)
                Finally
                    Threading.Interlocked.Decrement(_IntblElo_Verfuegt_Update)
                End Try
            End If
            Return MyBase.tblElo_Verfuegt_Update(recordID, Art, Dateiname, text, erstellt, documentID, user)
        End Function

        ''' <summary>
        ''' With the flag set, the folder goes to Folder_Inserter and the result is True regardless
        ''' of what InsertRecord returns.
        ''' </summary>
        Friend Overrides Function ChangeFolder(folder As DMSDocumentFolder) As Boolean
            If InsertDataWithIDs Then
                Dim dokTableInserter As New Folder_Inserter(Of DMSDocumentSource_GoExport2SQL)
                dokTableInserter.InsertRecord(Me, folder)
                Return True
            End If
            Return MyBase.ChangeFolder(folder)
        End Function

        ''' <summary>
        ''' This class has its own shared listener, separate from the MDB variant's field. It is
        ''' built on first use, and the full-text updater is added only when RADat(255) lacks
        ''' "NOVT".
        ''' </summary>
        Private Shared _DataChangedListener As DMSDocumentChanged.DataChangedListener = Nothing
        Friend Overrides ReadOnly Property DataChangedListener As DMSDocumentChanged.DataChangedListener
            Get
                If _DataChangedListener Is Nothing Then
                    _DataChangedListener = New DMSDocumentChanged.DataChangedListener
                    If Not (galvolin.common.ramain.RARuntime.Instance.RADat(255).Contains("NOVT")) Then
                        _DataChangedListener.AddLast(New DMSDocumentChanged.UpdateFulltext())
                    End If
                End If
                Return _DataChangedListener
            End Get
        End Property


        Public Function GetImportedFileDate(path As String) As Date Implements IGoImport.GetImportedFileDate
            Return GetImportedFileDate(New _ImportFile(path))
        End Function
        ''' <summary>
        ''' Reads Webknoten and AktenKnoten from the first row matching the import-date tag, the
        ''' compact file number and the two halves of PoolValue, and returns Date.MinValue when
        ''' there is no such row.
        ''' </summary>
        Private Function GetImportedFileDate(imp As _ImportFile) As Date
            Dim rv As Date = Date.MinValue
            Using creator As DataSources.SQL.IConnectionCreator = CreatConnectionCreator()
                Dim cmd = CommandBuilder.CreateSelectCommand(creator,
                                "tblElo_Knoten",
                                {"Webknoten", "AktenKnoten"},
                                {
                                    New CommandBuilder.CommandParameter("DokumentId", TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE),
                                    New CommandBuilder.CommandParameter("AktenNr", imp.CompactAktennummer),
                                    New CommandBuilder.CommandParameter("Jahrgang", imp.PoolValue.LowWord.IntValue),
                                    New CommandBuilder.CommandParameter("RaumID", imp.PoolValue.HiWord.IntValue)
                                },
                                1, "", False)
                Dim dt As New DataTable
                Using adapter As Global.System.Data.Common.DbDataAdapter = DBProviderFactory.CreateDataAdapter()
                    adapter.SelectCommand = cmd
                    adapter.Fill(dt)
                    For Each row As DataRow In dt.Rows
                        Dim webknote As Integer = row.GetValue(Of Integer)("Webknoten", 0)
                        Dim akteknote As Integer = row.GetValue(Of Integer)("AktenKnoten", 0)
                        rv = _ImportFile.ToDate(webknote, akteknote)
                        Exit For
                    Next
                End Using
                Return rv
            End Using
        End Function

        ''' <summary>
        ''' Inserts the key row with both date words when no date is stored yet, and otherwise
        ''' updates the two date columns in place. Low word goes to Webknoten and high word to
        ''' AktenKnoten, mirroring the read.
        ''' </summary>
        Public Sub SetImportedFileDate(path As String, importdate As Date) Implements IGoImport.SetImportedFileDate
            Dim imp As New _ImportFile(path)
            Dim newdate As DWord = _ImportFile.FromDate(importdate)
            Using New WriteConnection(Me)
                If GetImportedFileDate(path) = Date.MinValue Then
                    Using cmd = CreateInsertCommand("tblElo_Knoten",
                                                           {New CommandBuilder.CommandParameter("DokumentId", TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE),
                                                           New CommandBuilder.CommandParameter("AktenNr", imp.CompactAktennummer),
                                                           New CommandBuilder.CommandParameter("Jahrgang", imp.PoolValue.LowWord.IntValue),
                                                           New CommandBuilder.CommandParameter("RaumID", imp.PoolValue.HiWord.IntValue),
                                                           New CommandBuilder.CommandParameter("Webknoten", newdate.LowWord.IntValue),
                                                           New CommandBuilder.CommandParameter("AktenKnoten", newdate.HiWord.IntValue)})
                        cmd.ExecuteNonQuery()
                    End Using
                Else
                    Using cmd = CreateUpdateCommand("tblElo_Knoten",
                                                          {New CommandBuilder.CommandParameter("Webknoten", newdate.LowWord.IntValue),
                                                           New CommandBuilder.CommandParameter("AktenKnoten", newdate.HiWord.IntValue)},
                                                           {
                                                                New CommandBuilder.CommandParameter("DokumentId", TBLELO_KNOTEN_COLDOCUMENTID_IDFORIMPORTDATE),
                                                                New CommandBuilder.CommandParameter("AktenNr", imp.CompactAktennummer),
                                                                New CommandBuilder.CommandParameter("Jahrgang", imp.PoolValue.LowWord.IntValue),
                                                                New CommandBuilder.CommandParameter("RaumID", imp.PoolValue.HiWord.IntValue)
                                                            })
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Chooses the server in order: ServerName, then DrbExperiment01_GetConnectionString("",
        ''' False), then RAPlatz.sSQLServerName. Each later source is used only when the previous
        ''' result is null or empty. DatabaseName fills both Initial Catalog and Database, and the
        ''' timeout comes from Main.Settings. The returned string is the same for every
        ''' ConnectionOpenMode.
        ''' </summary>
        Protected Overrides Function _GetConnectionString(cm As ConnectionOpenMode) As String
            Dim dbName As String = ServerName
            If String.IsNullOrEmpty(dbName) Then
                dbName = DrbExperiment01_GetConnectionString("", False)
                If String.IsNullOrEmpty(dbName) Then
                    dbName = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName
                End If
            End If
            Dim _connect As String = ""
            ' With Windows authentication the string uses SSPI and carries no credentials.
            ' Otherwise the user name and password are read from RAPlatz and Persist Security Info
            ' is True.
            If Me.m_bWindowsAuth Then
                _connect = String.Format("Integrated Security=SSPI;Persist Security Info=False;Initial Catalog={0};Data Source={1};Database={2};Connect Timeout={3};",
                                                DatabaseName, dbName, DatabaseName, Main.Settings.iConnectionTimeout)
            Else
                _connect = String.Format("Password={0};Persist Security Info=True;User ID={1};Initial Catalog={2};Data Source={3};Database={4};Connect Timeout={5};",
                                                galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQL_sa_PWD,
                                                galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQL_sa_Name,
                                                DatabaseName, dbName, DatabaseName, Main.Settings.iConnectionTimeout)
            End If
            Select Case cm
                Case ConnectionOpenMode.ExclusiveWrite
                Case ConnectionOpenMode.WriteOnly
                Case ConnectionOpenMode.ReadOnly
            End Select
            Return _connect
        End Function

        ''' <summary>
        ''' New instances come from the factory for DataSourceModel.GoImport rather than from a
        ''' direct constructor call.
        ''' </summary>
        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return CreateNewDataSource(DataSourceModel.GoImport)
        End Function
    End Class


    ''' <summary>
    ''' Cloud-box main-user source that only adds a notice after commit and rollback. Clone and
    ''' CreateNewInstance both return a fresh parameterless instance, so nothing from the current
    ''' instance's state is copied.
    ''' </summary>
    Friend Class DMSDocumentSource_MobileBoxMainUser
        Inherits DMSDocumentSource_CloudBoxMainUser

        Friend Sub New()
        End Sub

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return New DMSDocumentSource_MobileBoxMainUser
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New DMSDocumentSource_MobileBoxMainUser
        End Function

        ''' <summary>
        ''' The notice comes after MyBase.Commit, so it appears only when the base commit returned
        ''' without throwing. It appears only when Tools.IstInEntwicklung("#190AK") is True, and it
        ''' reports that saving to the local sync folder succeeded.
        ''' </summary>
        Public Overrides Sub Commit()
            MyBase.Commit()
            If Tools.IstInEntwicklung("#190AK") Then
                Tools.ShowDelayedMessage("Speichern in lokalen Synchronisationsordner der Mobil-Box erfolgt", Tools.GetMainWindowCaption(), Windows.Forms.MessageBoxIcon.None)
            End If
        End Sub

        ''' <summary>
        ''' After the base rollback, and under the same development switch, shows a delayed notice
        ''' with an error icon saying the save did not happen.
        ''' </summary>
        Public Overrides Sub Rollback()
            MyBase.Rollback()
            If Tools.IstInEntwicklung("#190AK") Then
                Tools.ShowDelayedMessage("Speichern in lokalen Synchronisationsordner der Mobil-Box NICHT erfolgt", Tools.GetMainWindowCaption(), Windows.Forms.MessageBoxIcon.Error)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Sub-user counterpart of the class above. It has the same fresh-instance Clone and
    ''' CreateNewInstance and the same gated notices after commit and rollback.
    ''' </summary>
    Friend Class DMSDocumentSource_MobileBoxSubUser
        Inherits DMSDocumentSource_CloudBoxSubUser

        Friend Sub New()
        End Sub

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase
            Return New DMSDocumentSource_MobileBoxSubUser
        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return New DMSDocumentSource_MobileBoxSubUser
        End Function

        ''' <summary>
        ''' Shows the success notice only after the base commit has returned and only while the
        ''' development switch is on.
        ''' </summary>
        Public Overrides Sub Commit()
            MyBase.Commit()
            If Tools.IstInEntwicklung("#190AK") Then
                Tools.ShowDelayedMessage("Speichern in lokalen Synchronisationsordner der Mobil-Box erfolgt", Tools.GetMainWindowCaption(), Windows.Forms.MessageBoxIcon.None)
            End If
        End Sub

        ''' <summary>
        ''' Shows the failure notice with an error icon after the base rollback, gated the same way
        ''' as Commit.
        ''' </summary>
        Public Overrides Sub Rollback()
            MyBase.Rollback()
            If Tools.IstInEntwicklung("#190AK") Then
                Tools.ShowDelayedMessage("Speichern in lokalen Synchronisationsordner der Mobil-Box NICHT erfolgt", Tools.GetMainWindowCaption(), Windows.Forms.MessageBoxIcon.Error)
            End If
        End Sub

    End Class

End Namespace

Namespace Data.DataSources.MobileBox
    ''' <summary>
    ''' Generic base for writers that put one record into a data source of type TDataSource and
    ''' return its ID as TRecordID. A subclass supplies the existence test and the parameter arrays
    ''' and sets the names of the insert and update methods. Insert chooses which of the two to
    ''' call, and the chosen method is looked up on TDataSource by name and invoked through
    ''' reflection.
    ''' </summary>
    Friend MustInherit Class Inserter(Of TDataSource, TRecordID)
        Private _RecordID As TRecordID
        Private _ItemExists As Boolean
        Private _InsertFunctionName As String
        Private _UpdateFunctionName As String
        ''' <summary>
        ''' Existence test that Insert runs against the data source. It is skipped whenever
        ''' ItemExists is already True.
        ''' </summary>
        Protected MustOverride Function _ItemExists_(ByVal ds As TDataSource) As Boolean
        ''' <summary>
        ''' Must return the arguments in the exact order and types of the method named by
        ''' InsertFunctionName, because Invoke passes them positionally.
        ''' </summary>
        Protected MustOverride Function _BuildInsertParameter() As Object()
        ''' <summary>
        ''' The base version throws NotImplementedException, so any subclass whose records can take
        ''' the update path must override it.
        ''' </summary>
        Protected Overridable Function _BuildUpdateParameter() As Object()
            Throw New NotImplementedException
        End Function

        ''' <summary>
        ''' Protected, so only subclasses can be constructed.
        ''' </summary>
        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Not read by any method of this base class; subclasses can use it when building their
        ''' parameter arrays.
        ''' </summary>
        Protected Property RecordID() As TRecordID
            Get
                Return _RecordID
            End Get
            Set(ByVal Value As TRecordID)
                _RecordID = Value
            End Set
        End Property


        ''' <summary>
        ''' Public so that callers can preset it, for example through a With initializer. When it is
        ''' True, Insert goes straight to the update path without calling _ItemExists_.
        ''' </summary>
        Public Property ItemExists() As Boolean
            Get
                Return _ItemExists
            End Get
            Set(ByVal Value As Boolean)
                _ItemExists = Value
            End Set
        End Property

        ''' <summary>
        ''' Name of the TDataSource method that _Insert invokes. It must be set before Insert runs
        ''' the insert path, or GetMethod receives Nothing.
        ''' </summary>
        Protected Property InsertFunctionName As String
            Get
                Return _InsertFunctionName
            End Get
            Set(value As String)
                _InsertFunctionName = value
            End Set
        End Property
        ''' <summary>
        ''' Name of the TDataSource method that _Update invokes, resolved the same way as the insert
        ''' name.
        ''' </summary>
        Protected Property UpdateFunctionName As String
            Get
                Return _UpdateFunctionName
            End Get
            Set(value As String)
                _UpdateFunctionName = value
            End Set
        End Property

        ''' <summary>
        ''' GetMethod searches public and non-public instance methods, so Friend or Protected
        ''' members of the data source can be targets. GetMethod returns Nothing when no method has
        ''' that name, and it throws AmbiguousMatchException when the name is overloaded. Exceptions
        ''' thrown by the target arrive wrapped in a TargetInvocationException. The result is
        ''' converted to TRecordID with CType.
        ''' </summary>
        Protected Overridable Function _Insert(ByVal ds As TDataSource) As TRecordID
            Dim functionInfo = GetType(TDataSource).GetMethod(InsertFunctionName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Return CType(functionInfo.Invoke(ds, _BuildInsertParameter()), TRecordID)
        End Function

        ''' <summary>
        ''' Resolves and invokes the update method the same way as _Insert, passing the array from
        ''' _BuildUpdateParameter.
        ''' </summary>
        Protected Overridable Function _Update(ByVal ds As TDataSource) As TRecordID
            Dim functionInfo = GetType(TDataSource).GetMethod(UpdateFunctionName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Return CType(functionInfo.Invoke(ds, _BuildUpdateParameter()), TRecordID)
        End Function


        ''' <summary>
        ''' OrElse short-circuits: a preset ItemExists of True means _ItemExists_ is never called.
        ''' For example, with ItemExists = False and _ItemExists_ returning False, the record is
        ''' inserted, while a True from either one leads to the update method. ItemExists itself is
        ''' left unchanged here.
        ''' </summary>
        Protected Function Insert(ByVal ds As TDataSource) As TRecordID
            If ItemExists OrElse _ItemExists_(ds) Then
                Return _Update(ds)
            End If
            Return _Insert(ds)
        End Function
    End Class
End Namespace
