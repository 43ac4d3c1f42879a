' Enums and interfaces through which the rest of the DMS works with a data source: which kind of
' source to build, how a connection is opened, transactions, per-case change and encryption data,
' file access and health checks of the document table. The SQL namespace adds the shared
' connection that commands run on and the OLE DB index-null flags. All of these are contracts;
' implementations decide the behaviour.
Imports galvolin.bu.dms.Data

Namespace Data.DataSources

    ''' <summary>Kind of data source that CreateNewDataSource builds.</summary>
    Public Enum DataSourceModel
        ''' <summary>
        ''' Auto is 0 and therefore the default; every value is numbered explicitly, so each keeps
        ''' its number if members are reordered.
        ''' </summary>
        Auto = 0
        MSAccess = 1
        MSSQLServer = 2
        XML = 3
        LocalEAkte = 4
        GoImport = 5
        Ablage = 6
        MSAccess_ArchivLW = 7
        MSSQLServer_ArchivLW = 8
        ArchivLW_Auto = 9
        Active_Auto = 10
        Active_4Ablage_Auto = 11
        Active_4Reaktivierung_Auto = 12
        Source_4FileOutSource_Auto = 13
        Target_4FileOutSource_Auto = 14
        Source_4FileInSource_Auto = 15
        Target_4FileInSource_Auto = 16
    End Enum

    ''' <summary>
    ''' DataChangeType and ConnectionOpenMode start at 1, so their default value 0 matches no named
    ''' member.
    ''' </summary>
    Public Enum DataChangeType
        NewData = 1
        UpdateData = 2
        DeleteData = 3
    End Enum

    Public Enum ConnectionOpenMode
        [ReadOnly] = 1
        [WriteOnly] = 2
        ExclusiveWrite = 3
    End Enum

    ''' <summary>A unit of work that is written on Commit and undone on Rollback.</summary>
    Public Interface ITransaction
        Sub BeginTransaction()
        Sub Commit()
        Sub WriteChanges()
        Sub Rollback()
        Function IsInTransaction() As Boolean
    End Interface

    ''' <summary>Change and encryption information of a case kept by the data source.</summary>
    Public Interface IAkteChangeInfo
        Property ArchivFilesRelativeSubDir As String
        Function DocHasChanged(AktenNr As Aktennummer) As DateTime
        Function DocHasChanged(doc As DMSDocumentFields) As DateTime
        Function GetAkteLastChangedDate(AktenNr As Aktennummer) As DateTime
        Function GetAktenDummyDoc(AktenNr As Aktennummer) As DMSDocumentFields
        Function PutAktenDummyDoc(doc As DMSDocumentFields) As Integer
        Function GetEncryption(casefile As Aktennummer) As CaseFileEncryptionStatus
        Function SetEncryption(casefile As Aktennummer, status As CaseFileEncryptionStatus) As Boolean
        Function shouldBeOutsourced(aktenNr As Aktennummer) As Boolean
        Function shouldUseNewFS2022(AktenNr As Aktennummer) As Boolean
        Sub setOutsource(aktenNr As Aktennummer, bSet As Boolean)
        ''' <summary>
        ''' A VB Default property with a parameter: an IAkteChangeInfo can be indexed directly with
        ''' a case number, as info(aktenNr), to read or set the flag.
        ''' </summary>
        Default Property OutSourcedFileChecked(aktenNr As Aktennummer) As Boolean
    End Interface

    ''' <summary>Fills document fields from a row of the old (VB6) table layout.</summary>
    Public Interface IDataSourceVB6Bridge
        Sub Fill(row As DataRow, DMSDocumentFields As DMSDocumentFields)
    End Interface

    Public Interface IDataSourceFileSystem
        Function GetFilePath(sFilename As String, Optional sPoolPath As String = "", Optional bAbsolutPath As Boolean = False, Optional sAlternativeDMSArchivePath As String = "") As String
        Function CopyFileFromArchiv(sARFile As String, sDestinationFile As String) As String
        Function GetLastWriteTimeUtc(sFilename As String) As DateTime
        Function FileExists(sFilename As String) As Boolean
        Sub DeleteFile(sFile As String)
        Function GetArchiveFileRegexPatternWithoutExtension(Jahrgang As Integer, path As String) As String
    End Interface

    Public Interface IDBHealthInfo
        Function doctbl_isPrimaryKeyOK(token As System.Threading.CancellationToken) As Boolean
        ''' <summary>
        ''' The health checks each take a CancellationToken from the caller; the duplicate search
        ''' returns its findings as integer pairs.
        ''' </summary>
        Function doctbl_findDuplicates(token As System.Threading.CancellationToken) As Dictionary(Of Integer, Integer)
        Function doctbl_checkHealth(token As System.Threading.CancellationToken) As Boolean
    End Interface

    ''' <summary>
    ''' ISharedConnection adds nothing to IDisposable; for IConnectionCreator below, the time from
    ''' creation to Dispose is the span in which commands share one connection, so it is held in a
    ''' Using block, as CheckVerfügungen does.
    ''' </summary>
    Public Interface ISharedConnection
        Inherits IDisposable
    End Interface

End Namespace

Namespace Data.DataSources.SQL

    ''' <summary>An open connection of a source; while it lives, the source's commands share it (ISharedConnection).</summary>
    Public Interface IConnectionCreator
        Inherits ISharedConnection
        ReadOnly Property Connection As System.Data.Common.DbConnection
        ''' <summary>
        ''' CheckVerfügungen creates one command per statement from this and disposes each command
        ''' while the creator stays open.
        ''' </summary>
        Function CreateCommand() As System.Data.Common.DbCommand
    End Interface

    Public Interface IDataRowReader
        Function GetValue(Of T)(name As String, [default] As T) As T
    End Interface

    ''' <summary>The NULLS column of the OLE DB index schema (DBPROPVAL_IN_*).</summary>
    <Flags>
    Public Enum AllowNullsEnum
        ''' <summary>
        ''' IndexNullsAllow is 0, so under Flags HasFlag(IndexNullsAllow) is true for every value; a
        ''' test for it has to compare for equality.
        ''' </summary>
        IndexNullsAllow = 0
        IndexNullsDisallow = 1
        IndexNullsIgnore = 2
        IndexNullsIgnoreAny = 4
    End Enum

End Namespace
