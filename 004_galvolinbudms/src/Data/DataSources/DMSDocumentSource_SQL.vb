' Keeps per-case-file metadata in a single dummy row of tblElo_Aktenarchiv for this SQL document
' source, marked by a reserved Quelle value, and handles the file encryption that depends on it.
' GetAktenDummyDoc first looks in a shared, lock-guarded cache. On a miss it queries a cloned
' source and caches either the row it finds or a freshly built dummy. PutAktenDummyDoc inserts or
' updates that row inside a transaction and then refreshes the cache. Flags such as the 2022 file
' structure, outsourcing and encryption are stored as tagged strings in the dummy's fields and are
' read back through the cache. Switching encryption stores the new status first, then re-processes
' every archived file of the case file through a temporary copy.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports System.IO
Imports System.Runtime.Caching
Imports ClassLibrary4.DMS.CDMSVerfuegung
Imports Selvolio.Data
Imports galvolin.bu.dms.[Imports].IMPORT4
Imports galvolin.bu.dms.Interfaces
Imports talrevik.central.compression
Imports talrevik.central.generic.output
Imports talrevik.central.generic.output.Interfaces
Imports talrevik.central.routines
Imports galvolin.common
Imports galvolin.common.out
Imports galvolin.common.ramain
Imports talrevik.dms.Export
Imports rm.Data
Imports rm.Data.Interfaces

Namespace Data.DataSources


    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements galvolin.bu.dms.Data.Protocol.IProtocolEvents,
            IDataSourceVB6Bridge,
            IAkteChangeInfo
        'für GetDocHasChanged hinzufügen

#Region "Low Level Daten ändern (SQL)"

        ''' <summary>
        ''' Two hours expressed in seconds; InitField uses it as the command timeout because its
        ''' UPDATE may touch every row of a table.
        ''' </summary>
        Protected Const _LONG_OPERATION_COMMAND_TIMEOUT_ As Integer = 7200
        Public Event RowToBeCopied As EventHandler(Of ReaderEventArgs)

#Region "Fields"

#Region "Daten-Pfade"
        Private _DataArchivRelativeSubDir As String
        Private _exclArcRelSubDir As HashSet(Of String)

#End Region

        Private Shared _TableColumnProperties As Dictionary(Of String, TableColumnProperties)

#End Region  'Fields

#Region "Felder der Tabellen "
        'Table tblElo_AkteLink
        Private Const mcs_LINKSOURCE As String = "LinkSrc"
        Private Const mcs_LINK As String = "Link"

        'Tabellen-Feldnamen zur Notiz mit Wieder-Vorlage
        Private Const mcs_DocSrcMod As String = "DocSrcMod"
        Private Const mcs_EingangAusgangPic As String = "EAPic"
        Private Const mcs_Eingangsdatum As String = "Eingang"
        Private Const mcs_Eingangsstempel As String = "Stamp"
        Private Const mcs_RA_EPostAbsName As String = "AbsName"
        Private Const mcs_RA_EPostAbsSB As String = "AbsSB"
        Private Const mcs_RA_EPostAbsAkte As String = "AbsAkte"
        Private Const mcs_RA_EPostEmpfName As String = "EmpfName"
        Private Const mcs_RA_EPostEmpfSB As String = "EmpfSB"
        Private Const mcs_Order As String = "order"

#End Region


        ''' <summary>
        ''' If a QES file is to be written to a SQL server, it will be contained in a XML 'envelope'
        ''' It contains the QES file with its original data + the original path and the relative route to the original file
        ''' </summary>
        Private Const _TAGNAME_CONTAINER_OF_SIGNED_DOCS_ As String = "qes"

        ''' <summary>
        ''' XML declaration header for content written in ISO-8859-1 encoding.
        ''' </summary>
        Private Const XMLISO As String = "<?xml version=""1.0"" encoding=""iso-8859-1""?>"


        ' einige Properties, die unter VB6 direkt als Liste in vb6-DMS zu finden sind
#Region "names of additional tags of this data source in DMSDocumentFields / oXml.Folder"
        ''' <summary>
        ''' a name for a tag in oXml.Folder -&gt; falls WDM-inbox im SQL-Server wie alles andere im SQL-Server behandelt wird
        ''' </summary>
        Friend Const mcs_DSProp_WDM_XML As String = "WDM_XML"
        ''' <summary>
        ''' These names are keys into the document's data-source-dependent properties and its tag
        ''' indexer; PutAktenDummyDoc reads Benutzer, Status, ArchivID, VerfuegID, UrQuell,
        ''' NotizBenutzer and WDM_XML through them when writing the dummy row.
        ''' </summary>
        Friend Const mcs_DSProp_NotizBenutzer As String = "NotizBenutzer"
        Friend Const mcs_DSProp_Quelle As String = "Quelle"
        Friend Const mcs_DSProp_Benutzer As String = "Benutzer"
        Friend Const mcs_DSProp_Status As String = "Status"
        Friend Const mcs_DSProp_ArchivID As String = "ArchivID"
        Friend Const mcs_DSProp_UrQuell As String = "UrQuell"
        Friend Const mcs_DSProp_VerfuegID As String = "VerfuegID"

        ''' <summary>
        ''' Ua-KonServa: ID in Konservierungsakte
        ''' </summary>
        Friend Const mcs_DKSVonAn As String = "DKSVonAn"

        ''' <summary>
        ''' Wird bisher nicht verwendet, das Unterverzeichnis ist zwar in 'RADat.Ini' angegeben,
        ''' das aktuelle Quellverzeichnis steht jedoch in der DB in der Tabelle MANDANT in der Spalte EPK!
        ''' </summary>
        Friend Const mcs_EPKTag As String = "EPKTag"
#End Region 'names of additional tags of this data source in DMSDocumentFields / oXml.Folder

#Region "Verfügungs-Typen"
        ''' <summary>
        ''' The values are distinct powers of two, so they can be combined as bit flags, e.g. NOTIZ
        ''' Or VERFUEGUNG gives 6.
        ''' </summary>
        Friend Const VERFUEGUNG_GELOESCHT As Integer = 1
        Friend Const VERFUEGUNG_NOTIZ As Integer = 2
        Friend Const VERFUEGUNG_VERFUEGUNG As Integer = 4
        Friend Const VERFUEGUNG_DOC_IM_POSTKORB As Integer = 8

#End Region

#Region "DB-Zugriff"
        '' #################################################
        '' ####      Beginn der DB-Zugriffs Variablen     ####
        '' #################################################
        ' _Connection is the ReadConnection if the DataSource is open
        ' but, if a WriteConnection is open, Connection is the WriteConnection !!!
        Private _Connection As DbConnection
        Friend m_Transaction As DbTransaction
        ' WindowsAuth = true bedeutet: Authentifizierung durch SQL-Server und nicht durch Windows
        Protected m_bWindowsAuth As Boolean?

        Protected DBProviderFactory As DbProviderFactory

        '' #################################################
        '' ####      Ende der DB-Zugriffs Variablen       ####
        '' #################################################
#End Region

#Region "instances for read and write access, used by various threads"
        ''' <summary>same instance for all DMSDocumentSource_SQL instances</summary>
        Friend Shared _ConnectionLogger As CFileLogger
#End Region

#Region "Version details of SQL Server"
        ''' <summary>
        ''' Feld wird als Grundlage benötigt,
        ''' ob .net basiert auf unterstützte Datumswerte entscheidet
        ''' </summary>
        Friend Shared _sVersionData As String
#End Region

#Region "Uninitialisiert -> Dummy"

#End Region

#Region "property get/set of the changed data source member variables"

#Region "Member variables and public property _RegisterPfad"
        Private _ArchivFilesRelativeSubDir As String

#End Region 'Member variables and public property _RegisterPfad
#End Region 'property get/set of the changed data source member variables

#Region "Funktionen, Prozeduren"

#End Region

#Region "Field table 'tblElo_AkteLink'"
#End Region 'Field table 'tblElo_AkteLink'

#Region "Neue Zuordnung der Dokumente auf Konten/Akten"

#End Region

#Region "Events"
        '#######################################################################################
        '################################   Einzelne Events   ########################################
        Public Event WriteProtocol As EventHandler(Of galvolin.bu.dms.Data.Protocol.ProtocolEventArgs) _
            Implements galvolin.bu.dms.Data.Protocol.IProtocolEvents.WriteProtocol

#End Region 'Events

#Region "Public Property PoolPath (identical to RegisterPfad)"
#End Region

#Region "Die Datenbank-Verbindung"

        ''' <summary>
        ''' Overridable factory for the connection helper bound to this instance; GetAktenDummyDoc
        ''' calls it on a clone, so the query runs on the clone's own connection.
        ''' </summary>
        Friend Overridable Function CreatConnectionCreator() As SQL.IConnectionCreator
            Return New ConnectionCreator(Me)
        End Function

        ''' <summary>
        ''' Hands out the same kind of connection helper, but through the ISharedConnection contract
        ''' of the base class.
        ''' </summary>
        Public Overrides Function CreateSharedConnection() As ISharedConnection
            Return New ConnectionCreator(Me)
        End Function

#End Region 'Die Datenbank-Verbindung


#End Region 'instances for read and write access, used by various threads

#Region "Funktionen, Prozeduren"

#End Region 'Funktionen, Prozeduren

#Region "DMS - Dokumente, Verfügungen u.s.w. auf neue Struktur (d) umbauen"

#End Region


#Region "Aus DMSDocumentSourceList_SQL (Verfügungen)"

#End Region 'Aus DMSDocumentSourceList_SQL (Verfügungen)

#Region "Für Bridge nach VB6.0-DMS-objekten - brauchen wir erstmal"

#End Region


#Region "IAkteChangeInfo"
        ''' <summary>Fügt in der Tabelle DOKUMENT einen Dummy-Doc an und triggert das Timestamp-Feld, welches
        ''' die letzte Änderung kennzeichnet.</summary>
        Public Function Doc4AkteHasChanged(ByVal AktenNr As Aktennummer) As DateTime Implements IAkteChangeInfo.DocHasChanged
            ' Stays MinValue when an exception occurs before the old stamp is read; errors are
            ' only logged, so the caller always gets a date back.
            Dim dtZuvor As DateTime = DateTime.MinValue
            Dim dtNeu As DateTime = DateTime.Now
            Dim doc As DMSDocumentFields = Nothing
            _trIAkteChangeInfo.funcIn("Akte: {0}, Pool: {1}", AktenNr.Akte(), AktenNr.PoolPath)
            Try
                ' The dummy may come from the cache. A missing record, or one with RecordID 0, is
                ' replaced by a new dummy so that PutAktenDummyDoc takes its insert branch.
                doc = Me.GetAktenDummyDoc(AktenNr)
                If doc Is Nothing OrElse doc.RecordID = 0 Then
                    doc = CAktenChangeInfo.createNewDummyDoc(AktenNr)
                End If
                ' The lock guards the read-modify-write of Geaendert on what may be a shared
                ' cached instance; the Finally unlocks it even when the write fails.
                doc.Lock()
                dtZuvor = doc.Geaendert
                doc.Geaendert = dtNeu
                ' Inserts or updates the row and refreshes the cache entry with the new stamp.
                PutAktenDummyDoc(doc)
            Catch ex As Exception
                _trIAkteChangeInfo.logErr(ex)
            Finally
                If doc IsNot Nothing Then
                    doc.Unlock()
                End If
            End Try
            _trIAkteChangeInfo.funcOut("Akte: {0}, Pool: {1}, Now: {2}, Last: {3}", AktenNr.Akte(), AktenNr.PoolPath,
                                       dtNeu, dtZuvor)
            ' Returns the previous stamp, not the new one: if the stored value was 10:00 and the
            ' call runs at 10:05, the row now holds 10:05 and the caller gets 10:00.
            Return dtZuvor
        End Function

        ''' <summary>
        ''' Maps a document change to a change of its whole case file, so every document change
        ''' moves the same per-case-file stamp.
        ''' </summary>
        Public Function DocHasChanged(ByVal doc As DMSDocumentFields) As DateTime Implements IAkteChangeInfo.DocHasChanged
            Return Doc4AkteHasChanged(doc.Akte)
        End Function

        ''' <summary>
        ''' Read-only counterpart of Doc4AkteHasChanged. It returns the stored Geaendert of the
        ''' dummy, possibly from the cache, and MinValue when the lookup throws, since the error is
        ''' only logged.
        ''' </summary>
        Public Function GetAkteLastChangedDate(ByVal AktenNr As Aktennummer) As DateTime Implements IAkteChangeInfo.GetAkteLastChangedDate
            Dim dt As DateTime = DateTime.MinValue
            Dim doc As DMSDocumentFields = Nothing
            _trIAkteChangeInfo.funcIn("Akte: {0}, Pool: {1}", AktenNr.Akte(), AktenNr.PoolPath)
            Try
                doc = GetAktenDummyDoc(AktenNr)
                If doc IsNot Nothing Then
                    dt = doc.Geaendert
                End If
            Catch ex As Exception
                _trIAkteChangeInfo.logErr(ex)
            End Try
            _trIAkteChangeInfo.funcOut("Akte: {0}, Pool: {1}, Last: {2}", AktenNr.Akte(), AktenNr.PoolPath, dt)
            Return dt
        End Function

        ''' <summary>
        ''' Finds the dummy row for one case file. The result may be the cached instance, the row
        ''' read from the database, or a new unsaved dummy. Exceptions are not caught here and reach
        ''' the caller.
        ''' </summary>
        Friend Function GetAktenDummyDoc(ByVal AktenNr As Aktennummer) As DMSDocumentFields Implements IAkteChangeInfo.GetAktenDummyDoc
            Dim rtDoc As DMSDocumentFields = Nothing
            Dim iRec As Integer = 0

            Dim ds As DMSDocumentSource_SQL = Nothing
            _trIAkteChangeInfo.funcIn("Akte: {0}, Pool: {1}", AktenNr.Akte(), AktenNr.PoolPath)
            Try
                ' A cache hit returns the very object held in the cache; callers lock it before
                ' changing fields on it.
                Dim cai As TCacheableAktenInfo = TCacheableAktenInfo.getFromCache(AktenNr)
                If cai IsNot Nothing AndAlso cai.TheInfoDoc IsNot Nothing Then
                    _trIAkteChangeInfo.logInfo("Akte: {0}, Pool: {1}, from cache!", AktenNr.Akte(), AktenNr.PoolPath)
                    Return cai.TheInfoDoc
                End If

                'neues DataSource-Objekt aufmachen (zwangsweise Kopple an aktuelle databasename und databaseserver)
                ds = DirectCast(Me.Clone, DMSDocumentSource_SQL)
                Using con As SQL.IConnectionCreator = ds.CreatConnectionCreator
                    Using cmd As DbCommand = con.CreateCommand
                        ' Only the reserved Quelle constant is put into the SQL text; the other
                        ' key parts are parameters. The TOP clause limits the result to one row.
                        Dim sSQL As String =
                            String.Concat(
                                getSelectWith_TOP_Clause(
                                    String.Format("* FROM tblElo_Aktenarchiv WHERE (QUELLE={0}) AND (Pool=@Pool)  AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)",
                                        CAktenChangeInfo.__shDummyQuelle__), 1, False), ";")

                        With cmd
                            ' The Pool column holds the shortened pool path. The same GetShortPool
                            ' conversion is applied in PutAktenDummyDoc, so rows written there are
                            ' found here.
                            Dim shPool As String = GetShortPool(DatPath, AktenNr.PoolPath)
                            ds.AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "",
                                       DataRowVersion.Default, shPool)
                            ds.AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input,
                                               "AktenNr", DataRowVersion.Original, AktenNr.Nummer)
                            ' Jahrgang is matched against the Jahrgang2 value of the case-file
                            ' number as a 16-bit integer.
                            ds.AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input,
                                               "Jahrgang", DataRowVersion.Original, AktenNr.Jahrgang2)
                            ds.AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input,
                                               "UAkte", DataRowVersion.Original, AktenNr.UnterAkte)

                            .CommandText = sSQL.ToString()
                            .CommandType = CommandType.Text

                            Using dl As New DMSDocumentList(ds)
                                ds.tblElo_Aktenarchiv_GetData(cmd, Nothing, dl)
                                ' Only the first row is used; the TOP 1 limit means at most one
                                ' arrives.
                                If dl IsNot Nothing AndAlso dl.Count > 0 Then
                                    rtDoc = dl(0)
                                End If
                            End Using

                            ' With no stored row, a new dummy is built. It is cached like a real
                            ' row, so later calls within the cache lifetime don't query again.
                            If rtDoc Is Nothing Then
                                rtDoc = CAktenChangeInfo.createNewDummyDoc(AktenNr)
                            End If
                            ' Each database read replaces the cache entry and restarts its sliding
                            ' lifetime.
                            putCacheableAktenInfo(rtDoc)
                        End With
                    End Using
                End Using
            Finally
                If ds IsNot Nothing Then ds.Dispose()
                _trIAkteChangeInfo.funcOut("Akte: {0}, Pool: {1}, Rec: {2}", AktenNr.Akte(), AktenNr.PoolPath, iRec)
            End Try
            Return rtDoc
        End Function

        ''' <summary>
        ''' Writes the dummy on a cloned source inside a WriteConnection and a transaction. RecordID
        ''' 0 inserts and returns the new id from the insert; otherwise the row is updated and its
        ''' RecordID returned. If the write connection is not connected, nothing is written and 0 is
        ''' returned. On failure the transaction is rolled back and the exception is logged and
        ''' rethrown.
        ''' </summary>
        Friend Function PutAktenDummyDoc(doc As DMSDocumentFields) As Integer Implements IAkteChangeInfo.PutAktenDummyDoc
            Dim rv As Integer
            Dim ds As DMSDocumentSource_SQL = Nothing
            Try
                _trIAkteChangeInfo.funcIn("Rec: {0}, Akte: {1}, Pool: {2}", doc.RecordID, doc.Akte.Akte(),
                                          doc.Akte.PoolPath)
                'neues DataSource-Objekt aufmachen (zwangsweise Kopple an aktuelle databasename und databaseserver)
                ds = DirectCast(Me.Clone(), DMSDocumentSource_SQL)
                Using New WriteConnection(ds)
                    If ds.WriteConnectionIsConnected() Then
                        With doc
                            Try
                                ' The transaction starts only after the connection check, so no
                                ' transaction is opened on an unconnected source.
                                ds.BeginTransaction()
                                Dim shPool As String = GetShortPool(DatPath, doc.Akte.PoolPath)
                                ' The same reserved Quelle constant that GetAktenDummyDoc filters
                                ' on is passed alongside the document's own Quelle.
                                Dim shQuelle As Short = CAktenChangeInfo.__shDummyQuelle__
                                If doc.RecordID = 0 Then
                                    ' The property values are narrowed with CShort and CInt. A
                                    ' value beyond their range, such as a Benutzer of 40000 (above
                                    ' 32767), throws OverflowException, and the Catch below rolls
                                    ' back.
                                    rv = ds.tblElo_AktenArchiv_Insert(.Akte, .AbsenderEmpfaenger, .Bemerkung,
                                                                      .Sachbearbeiter, .Diktatzeichen, .Dateiname,
                                                                      .DateinameOrg, .Rubrik, .Schlagwort, shPool,
                                                                      CShort(.DataSourceDependentProperty_Long(mcs_DSProp_Benutzer)),
                                                                      CShort(.Quelle),
                                                                      CShort(.DataSourceDependentProperty_Long(mcs_DSProp_Status)),
                                                                      0, .Dokumentdatum, .Geaendert,
                                                                      ds.GetFilePath(.DateinameDruck, "", False, ""),
                                                                      doc(mcs_DSProp_NotizBenutzer),
                                                                      shQuelle,
                                                                      CInt(.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)),
                                                                      CInt(.DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID)),
                                                                      doc(mcs_DSProp_WDM_XML),
                                                                      .WebAkteAbgeholtGesendetVonBenutzer,
                                                                      .EinfuegeDatum,
                                                                      .OrdnerID.RAToInteger(0),
                                                                      CInt(.DataSourceDependentProperty_Long(mcs_DSProp_UrQuell)),
                                                                      .DDNr, 0, .ParentDocRecordID)
                                Else
                                    rv = .RecordID
                                    ds.tblElo_AktenArchiv_Update(.Akte, .AbsenderEmpfaenger, .Bemerkung,
                                                                 .Sachbearbeiter, .Diktatzeichen, .Dateiname,
                                                                 .DateinameOrg, .Rubrik, .Schlagwort, shPool,
                                                                 CShort(.DataSourceDependentProperty_Long(mcs_DSProp_Benutzer)),
                                                                 CShort(.Quelle),
                                                                 CShort(.DataSourceDependentProperty_Long(mcs_DSProp_Status)),
                                                                 0, .Dokumentdatum, .Geaendert,
                                                                 ds.GetFilePath(.DateinameDruck, "", False, ""),
                                                                 doc(mcs_DSProp_NotizBenutzer),
                                                                 shQuelle,
                                                                 CInt(.DataSourceDependentProperty_Long(mcs_DSProp_ArchivID)),
                                                                 CInt(.DataSourceDependentProperty_Long(mcs_DSProp_VerfuegID)),
                                                                 doc(mcs_DSProp_WDM_XML),
                                                                 .WebAkteAbgeholtGesendetVonBenutzer,
                                                                 .EinfuegeDatum,
                                                                 .OrdnerID.RAToInteger(0),
                                                                 CInt(.DataSourceDependentProperty_Long(mcs_DSProp_UrQuell)),
                                                                 .DDNr, 0, .ParentDocRecordID, .RecordID)
                                End If
                                ' The commit comes before the cache update, so the cache only ever
                                ' receives the state that was committed.
                                ds.Commit()
                                putCacheableAktenInfo(doc)
                            Catch ex As Exception
                                Try
                                    ' Errors from the rollback itself are swallowed so that the
                                    ' original exception is the one rethrown.
                                    ds.Rollback()
                                Catch ex2 As Exception
                                End Try
                                Throw
                            End Try
                        End With
                    End If
                End Using
            Catch ex As Exception
                _trIAkteChangeInfo.logErr(ex)
                ' Rethrown after logging; callers such as Doc4AkteHasChanged and saveCAI catch and
                ' log it again without passing it on.
                Throw
            Finally
                If ds IsNot Nothing Then ds.Dispose()
                _trIAkteChangeInfo.funcOut("Rec: {0}, Akte: {1}, Pool: {2}", rv, doc.Akte.Akte(), doc.Akte.PoolPath)
            End Try
            Return rv
        End Function

        ''' <summary>
        ''' setzt die 'Encryption'-Eigenschaft der JahrgangsDaten-Info-Akte <paramref name="casefile"/> auf <paramref name="status"/>
        ''' </summary>
        ''' <returns><c>true</c> wenn sich der Status geändert hat, <c>false</c> sonst</returns>
        Private Function SetEncryption(ByVal casefile As Aktennummer,
                                      ByVal status As CaseFileEncryptionStatus) As Boolean _
            Implements IAkteChangeInfo.SetEncryption

            ' When the runtime configuration entry at this index contains the marker, nothing is
            ' stored and False is returned; GetEncryption reports Enabled in the same case.
            If RARuntime.Instance.RADat(283).Contains("#11701#") Then Return False

            ' A missing dummy or an empty Encryption tag counts as Disabled, so requesting
            ' Disabled for such a case file returns False without any write.
            Dim dtoAkte As DMSDocumentFields = Me.GetAktenDummyDoc(casefile)
            Dim oldStatus As CaseFileEncryptionStatus = _GetEncryption(dtoAkte)
            Dim oSettings As New DMSSettings
            Dim bEncryptionEnabled As Boolean = oSettings.UseEncryption
            If oldStatus <> status Then
                If (dtoAkte Is Nothing) Then
                    dtoAkte = CAktenChangeInfo.createNewDummyDoc(casefile)
                End If

                ' If the lock can't be taken, the change fails with a TimeoutException instead of
                ' writing without the lock.
                If dtoAkte.Lock(1) Then
                    Try
                        ' The enum is stored as its integer text, which _GetEncryption parses
                        ' back.
                        dtoAkte.taggedAppStringValue("Encryption") = CInt(status).ToString

                        ' The new status is persisted before any file is processed, so it stays
                        ' stored even if file processing is cancelled through the progress event.
                        PutAktenDummyDoc(dtoAkte)

                        ' Only Enabled and Disabled start file processing and return True; any
                        ' other status value is stored, but the method falls through to return
                        ' False.
                        Select Case status
                            Case CaseFileEncryptionStatus.Enabled
                                _EncryptFiles(casefile)
                                Return True
                            Case CaseFileEncryptionStatus.Disabled
                                _DecryptFiles(casefile)
                                Return True
                        End Select
                    Finally
                        dtoAkte.Unlock()
                    End Try
                Else
                    Throw New TimeoutException(String.Format(
                        "Die Einstellung für Verschlüsselung der Akte {0} kann nicht gesetzt werden", casefile))
                End If

            End If
            Return False
        End Function

        Private Function GetEncryption(casefile As Aktennummer) As CaseFileEncryptionStatus _
            Implements IAkteChangeInfo.GetEncryption
            ' The configuration marker forces Enabled regardless of what the dummy stores.
            If RARuntime.Instance.RADat(283).Contains("#11701#") Then
                Return CaseFileEncryptionStatus.Enabled
            End If
            Return _GetEncryption(Me.GetAktenDummyDoc(casefile))
        End Function

        ''' <summary>
        ''' Switches the flag on once when the year is 2023 or later, the setting is active and the
        ''' flag isn't set yet. For 2024 the flag is persisted and True is returned; for 2022 the
        ''' stored flag is returned unchanged. The flag is never cleared here.
        ''' </summary>
        Public Overridable Function shouldUseNewFS2022(AktenNr As Aktennummer) As Boolean Implements IAkteChangeInfo.shouldUseNewFS2022
            Dim cai As TCacheableAktenInfo = getCacheableAktenInfo(AktenNr)
            If (AktenNr.Jahrgang4 >= 2023) AndAlso DMSSettings.useFileStructure2022 AndAlso Not cai.UseNewFS2022 Then
                setUseNewFS2022(AktenNr, True)
                cai.UseNewFS2022 = True
            End If
            Return cai.UseNewFS2022
        End Function

        ''' <summary>
        ''' Loads the cached info, changes the flag and persists all three flags through saveCAI.
        ''' </summary>
        Public Overridable Sub setUseNewFS2022(AktenNr As Aktennummer, bSet As Boolean)
            _trIAkteChangeInfo.funcIn("Akte: {0}, Pool: {1}", AktenNr.Akte(), AktenNr.PoolPath)
            Dim cai As TCacheableAktenInfo = getCacheableAktenInfo(AktenNr)
            cai.UseNewFS2022 = bSet
            saveCAI(AktenNr, cai)
            _trIAkteChangeInfo.funcOut("Akte: {0}, Pool: {1}, Set: {2}", AktenNr.Akte(), AktenNr.PoolPath, bSet)
        End Sub

        ''' <summary>
        ''' Reads the outsourcing flag from the cached info, which may trigger a database read when
        ''' the entry has expired.
        ''' </summary>
        Public Function shouldBeOutsourced(ByVal aktenNr As Aktennummer) As Boolean _
            Implements IAkteChangeInfo.shouldBeOutsourced
            Dim rv As Boolean = getCacheableAktenInfo(aktenNr).IsOutsourced
            Return rv
        End Function

        ''' <summary>
        ''' Same pattern as setUseNewFS2022, applied to the outsourcing flag.
        ''' </summary>
        Public Sub setOutsource(ByVal aktenNr As Aktennummer, ByVal bSet As Boolean) _
            Implements IAkteChangeInfo.setOutsource
            _trIAkteChangeInfo.funcIn("Akte: {0}, Pool: {1}", aktenNr.Akte(), aktenNr.PoolPath)
            Dim cai As TCacheableAktenInfo = getCacheableAktenInfo(aktenNr)
            cai.IsOutsourced = bSet
            saveCAI(aktenNr, cai)
            _trIAkteChangeInfo.funcOut("Akte: {0}, Pool: {1}, Set: {2}", aktenNr.Akte(), aktenNr.PoolPath, bSet)
        End Sub

        Public Property OutSourcedFileChecked(ByVal aktenNr As Aktennummer) As Boolean _
            Implements IAkteChangeInfo.OutSourcedFileChecked
            Get
                Dim cai As TCacheableAktenInfo = getCacheableAktenInfo(aktenNr)
                Return cai.OutsourcedFilesChecked
            End Get
            Set(ByVal value As Boolean)
                Dim cai As TCacheableAktenInfo = getCacheableAktenInfo(aktenNr)
                ' Writes only when the value actually changes, so repeated sets with the same
                ' value cause no database access.
                If value <> cai.OutsourcedFilesChecked Then
                    cai.OutsourcedFilesChecked = value
                    saveCAI(aktenNr, cai)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stores all three flags as "1"/"0" tags on the dummy and writes it. PutAktenDummyDoc then
        ''' rebuilds the cache from those tags, so the tag names must match those read in
        ''' putCacheableAktenInfo. If the lock is not obtained, the write is skipped; errors are
        ''' logged, not rethrown.
        ''' </summary>
        Private Sub saveCAI(ByVal aktenNr As Aktennummer, ByVal cai As TCacheableAktenInfo)
            Dim doc As DMSDocumentFields = Nothing
            _trIAkteChangeInfo.funcIn("Akte: {0}, Pool: {1}", aktenNr.Akte(False), aktenNr.PoolPath)
            Try
                doc = GetAktenDummyDoc(aktenNr)
                If doc Is Nothing Then
                    doc = CAktenChangeInfo.createNewDummyDoc(aktenNr)
                End If
                If doc.Lock(1) Then
                    doc.taggedAppStringValue("NewFS2022") = IIf(cai.UseNewFS2022, "1", "0").ToString
                    doc.taggedAppStringValue("IsOutsourced") = IIf(cai.IsOutsourced, "1", "0").ToString
                    doc.taggedAppStringValue("OutsourcedFilesChecked") = IIf(cai.OutsourcedFilesChecked, "1", "0").ToString
                    PutAktenDummyDoc(doc)
                End If
                _trIAkteChangeInfo.funcOut("Akte: {0}, Pool: {1}", aktenNr.Akte(False), aktenNr.PoolPath)
            Catch ex As Exception
                _trIAkteChangeInfo.logErr(ex)
            Finally
                If doc IsNot Nothing Then
                    doc.Unlock()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The new instance only supplies the cache key and serves as the result if no entry
        ''' exists. GetAktenDummyDoc runs first so that an expired entry is reloaded from the
        ''' database before the lookup.
        ''' </summary>
        Friend Function getCacheableAktenInfo(ByVal AktenNr As Aktennummer) As TCacheableAktenInfo
            Dim cai As New TCacheableAktenInfo(AktenNr)
            GetAktenDummyDoc(AktenNr)
            SyncLock __dicCAIsLock
                If __dicCAIs.Contains(cai.sKey) Then
                    cai = TryCast(__dicCAIs.Get(cai.sKey), TCacheableAktenInfo)
                End If
            End SyncLock
            Return cai
        End Function

        ''' <summary>
        ''' The entry is rebuilt from the document's tags; anything other than "1" counts as False.
        ''' Remove-then-Add replaces the old entry, and the sliding expiration restarts on each
        ''' access.
        ''' </summary>
        Friend Sub putCacheableAktenInfo(ByVal doc As DMSDocumentFields)
            SyncLock __dicCAIsLock
                Dim cai As New TCacheableAktenInfo(doc.Akte)
                cai.TheInfoDoc = doc
                cai.UseNewFS2022 = doc.taggedAppStringValue("NewFS2022") = "1"
                cai.IsOutsourced = doc.taggedAppStringValue("IsOutsourced") = "1"
                cai.OutsourcedFilesChecked = doc.taggedAppStringValue("OutsourcedFilesChecked") = "1"
                If __dicCAIs.Contains(cai.sKey) Then
                    __dicCAIs.Remove(cai.sKey)
                End If
                __dicCAIs.Add(cai.sKey, cai, New CacheItemPolicy With {.SlidingExpiration = TimeSpan.FromSeconds(CacheLifeTimeSec)})
                cai = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Read lazily from the ini file, defaulting to the command timeout. Zero means "not loaded
        ''' yet", so a configured 0 is re-read on every access.
        ''' </summary>
        Private Shared ReadOnly Property CacheLifeTimeSec As Integer
            Get
                If _iCacheLifeTimeSec = 0 Then
                    _iCacheLifeTimeSec = Main.Settings.RAGetProfileInteger("DB", "AktenInfoDocCacheLTSec",
                                                                      Main.Settings.iCommandTimeout, Main.Settings.IniName_PP_32EloAkt)
                End If
                Return _iCacheLifeTimeSec
            End Get
        End Property

        ''' <summary>
        ''' Nothing or a blank tag yields Disabled; otherwise the text is converted with RAToInteger
        ''' (default 0) and cast to the enum.
        ''' </summary>
        Private Shared Function _GetEncryption(ByVal cfi As DMSDocumentFields) As CaseFileEncryptionStatus
            If cfi Is Nothing Then Return CaseFileEncryptionStatus.Disabled
            Dim sValue As String = cfi.taggedAppStringValue("Encryption")
            If String.IsNullOrWhiteSpace(sValue) Then Return CaseFileEncryptionStatus.Disabled
            Dim intStatus As Integer = sValue.RAToInteger(0)
            Return CType(intStatus, CaseFileEncryptionStatus)
        End Function

        ''' <summary>
        ''' Verschlüsselung der Dateien der angegebenen Akte wird auf 'erwünscht' (Verschlüsselung aktivieren) gesetzt
        ''' </summary>
        ''' <remarks>path links to CaseFile Data with pattern 'Y:\RADaten32\x\wwwwww\yyyy\aaaaa.c-a</remarks>
        Private Sub _EncryptFiles(ByVal casefile As Aktennummer)
            _CryptFiles(casefile, String.Format("Dateien der Akte {0} werden verschlüsselt", casefile))
        End Sub


        Private Sub _DecryptFiles(ByVal casefile As Aktennummer)
            _CryptFiles(casefile, String.Format("Dateien der Akte {0} werden entschlüsselt", casefile))
        End Sub

        ''' <summary>
        ''' ProgressMax allows two steps per document, for the main file and the print file; for 5
        ''' documents it is 10. Cancel is checked before each document, so documents already
        ''' processed stay processed.
        ''' </summary>
        Private Sub _CryptFiles(ByVal casefile As Aktennummer, ByVal infoText As String)
            Tracer.funcIn(infoText)
            Using doclist As New DMSDocumentList(Me)
                doclist.QueryDocuments(casefile)
                Dim pea As New ProgressEventArgs With {.ProgressMax = doclist.Count * 2}
                For Each doc As DMSDocumentFields In doclist
                    pea.DMSDocumentFields = doc
                    pea.InfoText = infoText & String.Format(": {0}", doc.Bemerkung)
                    pea.ProgressCurrent += 1
                    Me.OnProgress(pea)
                    If pea.Cancel Then
                        Tracer.logInfo("canceled")
                        Exit For
                    End If
                    ' The main file and the print file are handled separately; the boolean results
                    ' are not used.
                    _dispatchFileCryption(doc, doc.Dateiname)
                    _dispatchFileCryption(doc, doc.DateinameDruck)
                Next
            End Using
            Tracer.funcOut()
        End Sub

        ''' <summary>
        ''' Only files in the archive are handled. The file is copied to a temporary file,
        ''' ReplaceARFileAndCrypt puts it back, and the temp file is deleted in the Finally. Returns
        ''' True only when the replacement succeeded; an empty copy result or a logged error yields
        ''' False.
        ''' </summary>
        Private Function _dispatchFileCryption(ByVal doc As DMSDocumentFields, ByVal archiveFile As String) As Boolean
            'ist die Datei im Archiv?
            If IstImArchiv(archiveFile) Then
                'Dokumentdatei ins temp-directory kopieren
                Dim tempFile As String = galvolin.common.out.General.FileSystem.GetTempFile(Path.GetExtension(archiveFile), "ENC")
                tempFile = CopyFileFromArchiv(archiveFile, tempFile)
                Try
                    If Not String.IsNullOrEmpty(tempFile) AndAlso File.Exists(tempFile) Then
                        Try
                            ReplaceARFileAndCrypt(doc, tempFile, archiveFile)
                            Return True
                        Catch ex As Exception
                            Tracer.logErr(ex)
                        End Try
                    End If
                Finally
                    galvolin.common.out.General.FileSystem.KillFile(tempFile, False)
                End Try
            End If
            Return False
        End Function
#End Region

        ''' <summary>
        ''' Fills NULL values of one column with a default. The default is inserted into the SQL
        ''' text as it stands, so text values must carry their own quotes: ("DOKUMENT", "Status",
        ''' "0") yields UPDATE DOKUMENT SET [Status]=0 WHERE [Status] IS NULL.
        ''' </summary>
        Friend Sub InitField(ByVal tablename As String, ByVal fieldname As String, ByVal defaultvalue As String)
            Using New WriteConnection(Me)
                ' Created inside the WriteConnection scope, so the command runs on the write
                ' connection.
                Using cmd As DbCommand = Connection.CreateCommand()
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = _LONG_OPERATION_COMMAND_TIMEOUT_
                    ' Names already given in brackets are left alone, so "[Status]" does not
                    ' become "[[Status]]".
                    If Not fieldname.StartsWith("[") Then
                        fieldname = String.Format("[{0}]", fieldname)
                    End If
                    cmd.CommandText = String.Format("UPDATE {0} SET {1}={2} WHERE {1} IS NULL", tablename, fieldname, defaultvalue)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

End Namespace
