' Provides the shared behaviour of the DMS data sources: turning document file names into
' root-relative or absolute paths, allocating unique archive file names, keeping numbered file
' versions, moving deleted files into a trash tree and encrypting files, while queries and folders
' are left to derived classes. Most file operations first pass a name through GetFilePath and
' IstImArchiv, whose results depend on DMSSettings.useFileStructure2022 and on DatPath, PoolPath
' and DMSArchivPath. Archive writes go through a temporary copy that is renamed to the next free
' version. CreateNewDataSource picks the concrete subclass from a DataSourceModel and the
' settings.
Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Caching
Imports galvolin.bu.dms.Data.COMWrapper
Imports galvolin.bu.dms.Data.DMSDocumentChanged
Imports galvolin.bu.dms.Data.Fulltext
Imports galvolin.bu.dms.Data.FileSystem
Imports galvolin.bu.dms.Data.GoZips
Imports galvolin.bu.dms.Data.Postkorb
Imports galvolin.bu.dms.Exceptions
Imports galvolin.bu.dms.Locks
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.out
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Callback
Imports galvolin.bu.dms.Data.Maintainance

Namespace Data.DataSources
    Partial Public MustInherit Class DMSDocumentDataSourceBase
        Implements IDisposable, IDataSourceFileSystem, IProgress, ICloneable

        ''' <summary>
        ''' Shared and Friend, so other classes of the assembly can compare file extensions against
        ''' this one list.
        ''' </summary>
        Friend Shared SignatureFileExtensions() As String = {".p7s", ".p7m", ".pkcs7"}

        ''' <summary>
        ''' Width in bytes of one day record in the lfdNr counter file: six ASCII digits per day and
        ''' 31 days give a complete file of 186 bytes, the length getNextLfdNrOffset checks and
        ''' lfdNrAnlegen writes.
        ''' </summary>
        Private Const mciRECSIZE As Integer = 6

        ''' <summary>
        ''' Generiert zufällige Zahlen zur Ablage im Archiv
        ''' </summary>
        Protected Shared RandomNumberGenerator As Random = Nothing

        ''' <summary>
        ''' Temporäre Dateien die im Zuge des Speichern von Dokumenten angelegt werden.
        ''' </summary>
        ''' <remarks>
        ''' Diese Liste wird Disposed sobald DataSource Disposed wird.
        ''' </remarks>
        Protected DisposableObjects As New LinkedList(Of IDisposable)

        ''' <summary>
        ''' Suffix of the empty marker file that ReserveFileName creates next to a chosen random
        ''' archive name; a FileDeleter in DisposableObjects removes the marker again when the data
        ''' source is disposed.
        ''' </summary>
        Protected Const RESERVED_EXT As String = ".reserved"

#Region "Events"
        ''' <summary>
        ''' Raised by moveSingleFileToTrash when copying into the trash fails and by Decrypt when
        ''' timestamps cannot be restored, so callers learn of errors those methods otherwise only
        ''' log.
        ''' </summary>
        Public Event OnInternalException As EventHandler(Of ExceptionEventArgs)

        Friend Sub FireOnInternalException(e As ExceptionEventArgs)
            RaiseEvent OnInternalException(Me, e)
        End Sub

        ''' <summary>
        ''' CopyDocumentsToTargetDataSource raises this for each document and reads
        ''' ProgressEventArgs.Cancel right after, so a handler can stop a copy by setting Cancel.
        ''' </summary>
        Public Event Progress As ProgressEventHandler Implements IProgress.Progress

        Protected Sub OnProgress(e As ProgressEventArgs)
            RaiseEvent Progress(Me, e)
        End Sub


        ''' <summary>
        ''' This class never raises DocumentSaved itself; OnDocumentSaved is Friend so other types
        ''' of the assembly can raise it on this data source.
        ''' </summary>
        Public Event DocumentSaved As EventHandler(Of DMSDocumentEventArgs)
        Friend Sub OnDocumentSaved(args As DMSDocumentEventArgs)
            RaiseEvent DocumentSaved(Me, args)
        End Sub
#End Region

#Region "Public Enums"
        ''' <summary>
        ''' Values are powers of two and combine with Or;
        ''' CopyDocumentsToTargetDataSource_CopyDocumentsTo, for example, sets IncludeDeletedDocs Or
        ''' IncludeDeletedVerf (1 + 16 = 17) while it queries.
        ''' </summary>
        <Flags>
        Public Enum ModeFlagsEnum
            IncludeDeletedDocs = 1
            Export = 2
            IgnorePool = 4
            IncludePreviewFile = 8
            IncludeDeletedVerf = 16
        End Enum
#End Region

#Region "Internal Enums"
        'Achtung! Funktioniert nur wenn du nur 1 Datensource in deiner App hast.
        'Wenn du an einer Datensource testen musst, dann in dieser Enumeration die Spezialimplementierung hinzufügen.
        Friend Enum SpecialImplementations
            DMSDocument_Delete
            DMSDocument_Save
            DMSDocument_SaveAndCreateLinkFor
        End Enum
#End Region

        ''' <summary>
        ''' Starts from the global settings; the DMSArchivPath getter and setter both lower-case it,
        ''' so comparisons elsewhere against lower-cased paths line up.
        ''' </summary>
        Private m_sDMSArchivPath As String = Main.Settings.sDMSArchivPath
        ''' <summary>
        ''' Logged by the constructor; changed only through DMSArchivLWPath, whose setter maps
        ''' Nothing through RANoNothing and lower-cases the value.
        ''' </summary>
        Private m_sDMSArchivLWPath As String = DMSSettings.ArchivRootPath
        Public Property Modeflags As ModeFlagsEnum


        ''' <summary>
        ''' File operations of this class go through IoFile and IoDirectory rather than System.IO,
        ''' so a derived class that overrides these properties changes how those methods touch the
        ''' file system.
        ''' </summary>
        Friend Overridable ReadOnly Property IoFile() As IFile
            Get
                Return _ioFile
            End Get
        End Property

        ''' <summary>
        ''' Returns the shared directory wrapper created in the shared constructor; overriding it
        ''' redirects CreateDirectory, Exists and GetFiles calls made by this class.
        ''' </summary>
        Friend Overridable ReadOnly Property IoDirectory() As IDirectory
            Get
                Return _ioDirectory
            End Get
        End Property

#Region "Tracing"
        ''' <summary>
        ''' Nesting depth of BeginTransaction calls, changed only through Interlocked operations;
        ''' Commit decrements it and Rollback resets it to zero.
        ''' </summary>
        Private m_TrasactionCounter As Long
        ''' <summary>
        ''' DatPath and PoolPath start from the workstation settings of RARuntime and are
        ''' lower-cased only when assigned through their properties.
        ''' </summary>
        Private m_DatPath As String = RARuntime.Instance.RAPlatz.sDatPath
        Private m_PoolPath As String = RARuntime.Instance.RAPlatz.sPoolPath
        ''' <summary>
        ''' Caches derived from DatPath and PoolPath; the setters clear them so sPool and sWebPool
        ''' recompute on the next read.
        ''' </summary>
        Private m_sPool As String = String.Empty
        Private m_sWebPool As String = String.Empty

        Protected oTrace As XPTrace
        Protected Tracer As clsTraceNet
#End Region

#Region "Protected Members"
        ''' <summary>
        ''' Declared WithEvents so _FulltextEngine_CancelLongOperation is wired to whatever engine
        ''' is currently assigned.
        ''' </summary>
        Private WithEvents _FulltextEngine As IFullTextEngine
        ''' <summary>
        ''' True when this instance owns _FulltextEngine and must dispose it; the FullTextEngine
        ''' setter resets it to False, so an engine assigned through the property is not disposed
        ''' here.
        ''' </summary>
        Protected Friend m_bMyFulltext As Boolean
#End Region

        ''' <summary>
        ''' Shared by all instances and assigned once in the shared constructor before any instance
        ''' exists.
        ''' </summary>
        Private Shared _ioFile As IFile
        Private Shared _ioDirectory As IDirectory

        ''' <summary>
        ''' Set in the shared constructor; tFilePartsEx copies it into its own shared field when
        ''' that structure is first initialized.
        ''' </summary>
        Protected Shared _ARFileName_GeneralPattern As String
        ''' <summary>
        ''' Named groups feed GetDMSFileParts: root is an optional drive letter, optional ArcLW
        ''' folder and a RA or JURA folder; relativePath starts at ar\ and captures two-digit YY, MM
        ''' and DD folders. For example ar\12\34\56\0100001.pdf matches with YY 12, MM 34, DD 56 and
        ''' an empty root. CurrentFilePattern returns this pattern by default.
        ''' </summary>
        Protected Shared _ArFile_Pattern_TillEndOf2021 As String = "(?i)\A(?'root'([a-z,A-Z]{1}:(\\(?'ArcLW'[a-z,0-9,_,\-,#]*))?\\(RA|JURA)\\)?)(?'relativePath'ar\\(?'YY'[0-9]{2,2})\\(?'MM'[0-9]{2,2})\\(?'DD'[0-9]{2,2})\\.*)"
        ''' <summary>
        ''' Das alte Pattern
        ''' </summary>
        ''' <remarks>
        ''' Struktur: Archivlaufwerk\ar\YY\MM\irgendwas \.*
        ''' </remarks>
        Protected Shared _ArFile_Pattern_TillEndOf2017 As String = "(?i)\A(?'root'([a-z,A-Z]{1}:\\(RA|JURA)\\)?)(?'relativePath'ar\\(?'YY'[0-9]{2,2})\\(?'MM'[0-9]{2,2})\\.*)"
        ''' <summary>
        ''' Ab 2022
        ''' </summary>
        ''' <remarks>
        '''  Struktur: Archivlaufwerk\Archivroot\[Pool\]ea\SB\YY\MM\DD\irgendwas \.*
        ''' </remarks>
        Protected Shared _ArFile_Pattern_From2022 As String = "(?i)\A(?'root'([a-z,A-Z]{1}:(\\(?'ArcLW'[a-z,0-9,_,\\,\-,#]*))?\\(RA|JURA)\\)?)(?'relativePath'((?'Pool'([a-z,A-Z,0-9]{2,3}))\\)?ea\\(?'SB'\S{1,2})\\(?'YY'[0-9]{2})\\(?'MM'[0-9]{2})\\(?'DD'[0-9]{2})\\.*)"
        ''' <summary>
        ''' Alte EAkte
        ''' </summary>
        ''' <remarks>
        '''  Struktur: Archivlaufwerk\[Pool\]ar\YY*
        ''' </remarks>
        Protected Shared _ArFile_Pattern_OldEAkte As String = "(?i)\A(?'root'([a-z,A-Z]{1}:\\(RA|JURA)\\)?)(?'relativePath'((?'Pool'([a-z,A-Z,0-9]{2,3}))\\)?ar\\(?'YY'[0-9]{2,2})\\.*)"
        ''' <summary>
        ''' Alles andere nur Archiv.
        ''' </summary>
        ''' <remarks>
        '''  Struktur: Archivlaufwerk\[Pool\]ar*\*
        ''' </remarks>
        Protected Shared _ArFile_Pattern_OtherEAkte As String = "(?i)\A(?'root'([a-z,A-Z]{1}:\\(RA|JURA)\\)?)(?'relativePath'((?'Pool'([a-z,A-Z,0-9]{2,3}))\\)?ar\\\b(?!rg\b)\w+\\.*)"
        ''' <summary>
        ''' Order matters: IstImArchiv accepts a path when any entry matches, and a path like
        ''' ar\12\34\56\x also satisfies the 2017 and OldEAkte forms. The 2022 form expects an
        ''' optional two- or three-character pool, then ea\&lt;SB&gt;\YY\MM\DD; OtherEAkte accepts
        ''' any ar\&lt;word&gt;\ folder except exactly rg. Shared field initializers run in textual
        ''' order, so the pattern strings must stay declared above this array.
        ''' </summary>
        Protected Shared _ArFile_Patterns() As String = {
        _ArFile_Pattern_TillEndOf2021,
        _ArFile_Pattern_TillEndOf2017,
        _ArFile_Pattern_From2022,
        _ArFile_Pattern_OldEAkte,
        _ArFile_Pattern_OtherEAkte
        }
        ''' <summary>
        ''' DD file form: an optional RA or JURA root, an optional two- or three-character pool
        ''' folder, then a folder D with optional digits and a name starting with d;
        ''' ab\D12\d0001.txt gives Pool ab and relativePath D12\d0001.txt.
        ''' </summary>
        Protected Shared _ddFile_Patterns() As String = {"(?i)\A(?'root'([a-z,A-Z]{1}:\\(RA|JURA)\\)?)((?'Pool'([a-z,A-Z,0-9]{2,3}))\\)?(?'relativePath'D([0-9]+)?\\d.*)"}
        ''' <summary>
        ''' Catch-all form: a UNC path, or a drive path whose first folder does not start with RA or
        ''' JURA, becomes root as a whole with no relativePath; otherwise an optional RA or JURA
        ''' root is split off and the rest, including any pool folder, becomes relativePath while
        ''' Pool is captured as well.
        ''' </summary>
        Protected Shared _otherFile_Patterns() As String = {"(?i)\A((?'root'(\\\\.*|[a-z,A-Z]{1}:\\(?!(RA|JURA)).*))|(?'root'([a-z,A-Z]{1}:\\(RA|JURA)\\)?)(?'relativePath'((?'Pool'([a-z,A-Z,0-9]{2,3}))\\)?.*))"}
        ''' <summary>
        ''' GetDMSFileParts tries these types in list order, ArchiveFile, then DDFile, then the
        ''' catch-all ElseFile; derived classes can substitute the list through
        ''' FileTypesAndPatterns.
        ''' </summary>
        Protected Shared _FileTypesAndPatterns As New List(Of tFileTypesAndPatterns)(
             {
                 New tFileTypesAndPatterns With {.Patterns = _ArFile_Patterns, .FileType = DMSFileType.ArchiveFile},
                 New tFileTypesAndPatterns With {.Patterns = _ddFile_Patterns, .FileType = DMSFileType.DDFile},
                 New tFileTypesAndPatterns With {.Patterns = _otherFile_Patterns, .FileType = DMSFileType.ElseFile}
             }
         )

        ''' <summary>
        ''' Runs once before the class is first used: the pattern field initializers have already
        ''' run, then Main is initialized, the default cryptor fetched and the shared file system
        ''' wrappers created for all instances.
        ''' </summary>
        Shared Sub New()
            Main.Initialize()
            _Cryptor = DMSDocumentCryptionFactory.GetDefaultCryptor()
            _ioFile = New galvolin.bu.dms.Data.FileSystem.File()
            _ioDirectory = New galvolin.bu.dms.Data.FileSystem.Directory()
            ' Named groups of an archive file name: two-digit Tag, five-digit LfdNr, optionally
            ' the Akte number (5 or 6 digits), UAkte and JahrAkte joined by dashes, and optionally
            ' ~Pool~SB~Referat. This is the shape GetNewArchivFile produces:
            ' 070034900042-01-23~ab~XY~05 gives Tag 07, LfdNr 00349, LfdNrAkte 00042, UAkte 01,
            ' JahrAkte 23, Pool ab, SB XY, Referat 05.
            _ARFileName_GeneralPattern = "(?i)(?'Tag'[0-9]{2,2})(?'LfdNr'[0-9]{5,5})((?'LfdNrAkte'[0-9]{5,6})-(?'UAkte'[0-9]{2,2})-(?'JahrAkte'[0-9]{2,2}))?(~(?'Pool'\w{0,3})~(?'SB'\w{0,2})~(?'Referat'\w*))?"
        End Sub

        ''' <summary>
        ''' Each instance gets a tracer named after the last segment of its runtime type name,
        ''' shortened with RARight(10); the XPTrace behind it comes from GetTypeSpecificXPTrace.
        ''' </summary>
        Public Sub New()
            Dim sName As String = Me.GetType().ToString()
            sName = sName.Substring(sName.LastIndexOf("."c) + 1).RARight(10)
            oTrace = GetTypeSpecificXPTrace(Me.GetType())
            Tracer = New clsTraceNet(sName, oTrace)
            Tracer.logInfo("ArchivLW: {0}, ArchivLW Root: {1}", DMSSettings.ArchivLW, m_sDMSArchivLWPath)
        End Sub

        ''' <summary>
        ''' Returns one XPTrace per thread and short type name, cached in MemoryCache.Default.
        ''' </summary>
        Private Shared Function GetTypeSpecificXPTrace(t As Type) As XPTrace
            Dim sName As String = t.ToString()
            sName = sName.Substring(sName.LastIndexOf("."c) + 1).RARight(10)
            ' The key contains the current managed thread ID, so instances of one type created on
            ' the same thread share an XPTrace, and the check-then-add below cannot race with
            ' another thread for the same key. Entries expire at DateTimeOffset.MaxValue, so they
            ' stay until the cache evicts them.
            Dim cacheKey As String = String.Format("XPTrace {0}:{1}", Threading.Thread.CurrentThread.ManagedThreadId, sName)
            Dim xpTraceInstance As XPTrace = CType(MemoryCache.Default.Get(cacheKey, Nothing), XPTrace)
            If xpTraceInstance Is Nothing Then
                xpTraceInstance = New XPTrace(sName, Tools.XPtraceAssemblyDebug)
                MemoryCache.Default.Add(cacheKey, xpTraceInstance, New CacheItemPolicy With {.AbsoluteExpiration = DateTimeOffset.MaxValue}, Nothing)
            End If
            Return xpTraceInstance
        End Function

        ''' <summary>
        ''' Folder names supplied by each data source: ArchivFilesRelativeSubDir is the archive
        ''' folder under DMSArchivPath used by GetFilePath, IstImArchiv, the trash and the EPostkorb
        ''' paths; DataArchivRelativeSubDir hosts the previewQ folder of CreatePreviewAsync_Thread.
        ''' </summary>
        Public MustOverride Property DataArchivRelativeSubDir As String
        Public MustOverride Property ArchivFilesRelativeSubDir As String

        ''' <summary>
        ''' The base value is the 2021 archive path pattern; derived classes can override it.
        ''' </summary>
        Protected Overridable ReadOnly Property CurrentFilePattern As String
            Get
                Return _ArFile_Pattern_TillEndOf2021
            End Get
        End Property

        ''' <summary>
        '''     Connection für Archivverwaltungen
        ''' </summary>
        Private m_clsWebAkte As clsWebAkteCOMWrapper
        Private m_clsWebAkteInitilized As Boolean = False
        ''' <summary>
        ''' Creates the COM wrapper on first access only. If construction throws, the exception is
        ''' swallowed and the property keeps returning Nothing, because m_clsWebAkteInitilized
        ''' prevents a second attempt; callers must handle Nothing.
        ''' </summary>
        Friend ReadOnly Property _clsWebAkte() As clsWebAkteCOMWrapper
            Get
                If Not m_clsWebAkteInitilized AndAlso m_clsWebAkte Is Nothing Then
                    Try
                        m_clsWebAkte = New clsWebAkteCOMWrapper
                    Catch
                    End Try
                    m_clsWebAkteInitilized = True
                End If
                Return m_clsWebAkte
            End Get
        End Property
        Private _aktenNr As Aktennummer = Nothing

        ''' <summary>
        ''' The setter lower-cases the path and clears the cached short pool, which sPool derives
        ''' from DatPath.
        ''' </summary>
        Friend Overridable Property DatPath As String
            Get
                Return m_DatPath
            End Get
            Set
                m_DatPath = Value.ToLower()

                'Pool neu ermitteln
                m_sPool = Nothing
            End Set
        End Property

        ''' <summary>
        ''' Assigning an Akte also moves PoolPath to that Akte's pool, and Nothing falls back to the
        ''' workstation pool, so the pool caches are reset in both cases.
        ''' </summary>
        Friend Overridable Property Aktennummer As Aktennummer
            Get
                Return _aktenNr
            End Get
            Set(value As Aktennummer)
                _aktenNr = value
                If _aktenNr IsNot Nothing Then
                    PoolPath = _aktenNr.PoolPath
                Else
                    PoolPath = RARuntime.Instance.RAPlatz.sPoolPath
                End If
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts a short pool or a full path, expands it with
        ''' Main.GetPoolPathFromShort, lower-cases it and clears both pool caches; the getter
        ''' returns the stored value.
        ''' </summary>
        Friend Overridable Property PoolPath As String
            Get
                Return m_PoolPath
            End Get
            Set(value As String)
                m_PoolPath = Main.GetPoolPathFromShort(value).ToLower()

                'Pool neu ermitteln
                m_sPool = Nothing
                m_sWebPool = Nothing
            End Set
        End Property

        ''' <summary>
        ''' Computed lazily from DatPath and the stored pool path; an empty result is not cached, so
        ''' a blank pool is recomputed on every read.
        ''' </summary>
        Protected Friend ReadOnly Property sPool As String
            Get

                If String.IsNullOrEmpty(m_sPool) Then m_sPool = Main.GetShortPool(DatPath, m_PoolPath)
                Return m_sPool
            End Get
        End Property

        ''' <summary>
        ''' Falls back to a single backslash when the short pool is blank or whitespace, so callers
        ''' always receive a non-empty value; cached like sPool until PoolPath changes.
        ''' </summary>
        Protected Friend ReadOnly Property sWebPool As String
            Get

                If String.IsNullOrEmpty(m_sWebPool) Then
                    m_sWebPool = sPool
                    If m_sWebPool.TrimStart().IsEmpty() Then
                        m_sWebPool = "\"
                    End If
                End If
                Return m_sWebPool
            End Get
        End Property


        ''' <summary>
        ''' Nothing is stored as an empty string via RANoNothing, and the value is lower-cased.
        ''' </summary>
        Public Overridable Property DMSArchivLWPath As String
            Get
                Return m_sDMSArchivLWPath
            End Get
            Set(value As String)
                m_sDMSArchivLWPath = value.RANoNothing.ToLower()
            End Set
        End Property

        ''' <summary>
        ''' Both getter and setter lower-case, so the value read back is lower-case even when the
        ''' field was initialized in mixed case from the settings.
        ''' </summary>
        Public Overridable Property DMSArchivPath As String
            Get
                Return m_sDMSArchivPath.ToLower()
            End Get
            Set(value As String)
                m_sDMSArchivPath = value.ToLower()
            End Set
        End Property

        ''' <summary>
        ''' Resolves against DMSArchivPath as alternative root. bAbsolutPath selects the absolute
        ''' location or the root-relative form; methods that read or write the file pass True.
        ''' </summary>
        Friend Overridable Function GetFilePath(sFilename As String, Optional ByVal sPoolPath As String = "", Optional ByVal bAbsolutPath As Boolean = False, Optional ByVal sAlternativeDMSArchivePath As String = "") As String Implements IDataSourceFileSystem.GetFilePath
            Return GetFilePath(sFilename, DMSArchivPath, sPoolPath, bAbsolutPath, sAlternativeDMSArchivePath)
        End Function

        ''' <summary>
        ''' Turns a stored document file name into an absolute or a root-relative path. With
        ''' DMSSettings.useFileStructure2022 the name is classified by GetDMSFileParts; otherwise
        ''' string prefixes against the pool's archive folder, the central archive folder and
        ''' DatPath decide. sAlternativeRoot only serves to recognise absolute names below it. A
        ''' name that is empty after trimming is returned unchanged.
        ''' </summary>
        Protected Overridable Function GetFilePath(sFilename As String, sAlternativeRoot As String,
                                                   sPoolPath As String, bAbsolutPath As Boolean,
                                                   sAlternativeDMSArchivePath As String) As String

            _GetFilePath_Tracer.funcIn("{0}, {1}, {2}, {3}, {4}", sFilename, sAlternativeRoot, sPoolPath, bAbsolutPath.ToString(), sAlternativeDMSArchivePath)
            Try
                Dim sPool As String
                Dim relativePath As String = String.Empty
                Dim sPoolArchive As String = String.Empty
                Dim sPoolArchiveDir As String = String.Empty

                ' An empty alternative archive path falls back to DMSArchivPath, so callers can
                ' pass an empty string to use the default.
                If String.IsNullOrEmpty(sAlternativeDMSArchivePath) Then sAlternativeDMSArchivePath = DMSArchivPath

                sFilename = sFilename.Trim().FilenameProperCase()


                If Not String.IsNullOrEmpty(sFilename) Then

                    ' Path form from 2022 on: for a relative name the classification chooses the
                    ' base folder, archive files under the archive path, DD files under the pool
                    ' path and everything else under DatPath; ar\12\34\56\0100001.pdf becomes
                    ' <archive>\ar\12\34\56\0100001.pdf.
                    If DMSSettings.useFileStructure2022 Then
                        _GetFilePath_Tracer.logInfo("useFileStructure2022")
                        sPoolPath = sPoolPath.RANoNothing().TrimStart()
                        ' A blank pool argument means the instance's current pool.
                        If String.IsNullOrEmpty(sPoolPath) Then sPoolPath = PoolPath.ToLower()
                        sPool = Main.GetShortPool(sPoolPath).Trim(Path.DirectorySeparatorChar).Trim()
                        Dim parts As tFileParts = GetDMSFileParts(sFilename)
                        ' relativePath is the result when bAbsolutPath is False; it never keeps a
                        ' leading separator.
                        relativePath = parts.RelativePath.TrimStart(Path.DirectorySeparatorChar)
                        If String.IsNullOrEmpty(parts.FileRoot) Then
                            _GetFilePath_Tracer.logInfo("parts.FileType={0}", parts.FileType.ToString())
                            Select Case parts.FileType
                                Case DMSFileType.ArchiveFile
                                    sPoolArchive = Path.Combine(sAlternativeDMSArchivePath.ToLower(), parts.RelativePath)
                                Case DMSFileType.DDFile
                                    sPoolArchive = Path.Combine(sPoolPath, parts.RelativePath)
                                ' Other files are placed under DatPath; if the pattern yielded no
                                ' relativePath, the combined absolute path doubles as the relative
                                ' result.
                                Case DMSFileType.ElseFile
                                    sPoolArchive = Path.Combine(DatPath, parts.RelativePath)
                                    ' Without this the relative result would be an empty string.
                                    If String.IsNullOrEmpty(relativePath) Then
                                        relativePath = sPoolArchive
                                    End If
                            End Select
                        Else
                            ' A rooted name is already the absolute result. Its relative form
                            ' stays the regex relativePath when the root begins with the
                            ' alternative root, DatPath or PoolPath; for any other root, such as
                            ' another drive or a UNC share, the whole name is used, since
                            ' stripping that root would lose the location.
                            sPoolArchive = sFilename
                            If (Not parts.FileRoot.StartsWith(sAlternativeRoot, StringComparison.OrdinalIgnoreCase)) AndAlso
                               (Not parts.FileRoot.StartsWith(DatPath, StringComparison.OrdinalIgnoreCase)) AndAlso
                               (Not parts.FileRoot.StartsWith(PoolPath, StringComparison.OrdinalIgnoreCase)) Then
                                relativePath = sPoolArchive
                            End If
                        End If
                        Return If(bAbsolutPath, sPoolArchive, relativePath)
                    Else
                        ' Legacy layout: a pool is a folder under DatPath, and its archive sits at
                        ' <pool>\<archive folder> inside the archive root, next to the central
                        ' <archive folder>.
                        sPoolPath = sPoolPath.RANoNothing().TrimStart()
                        If String.IsNullOrEmpty(sPoolPath) Then sPoolPath = m_PoolPath
                        sPoolPath = sPoolPath.ToLower()

                        ' The short pool is what remains of the pool path after removing DatPath;
                        ' external pools do not lie under DatPath, so their last path element is
                        ' taken instead. Pool path <dat>\ab gives \ab, trimmed below to ab.
                        If Main.IsPathAbsolute(sPoolPath) Then
                            If Tools.IsExternalPool(sPoolPath) Then
                                sPool = RARuntime.Instance.RAGetLastPathElement(sPoolPath).TrimStart()
                            Else
                                sPool = sPoolPath.Replace(m_DatPath.ToLower(), String.Empty).TrimStart()
                            End If
                        Else
                            sPool = sPoolPath.Replace(m_DatPath.ToLower(), String.Empty).TrimStart()
                        End If

                        If sPool.StartsWith(System.IO.Path.DirectorySeparatorChar) Then sPool = sPool.Substring(1)

                        ' Prefix of relative names belonging to this pool's archive, e.g. ab\ar\
                        ' for pool ab and archive folder ar; with an empty pool Path.Combine
                        ' yields just ar\.
                        sPoolArchiveDir = Path.Combine(sPool, ArchivFilesRelativeSubDir) & System.IO.Path.DirectorySeparatorChar

                        ' Relative names are tested in this order: this pool's archive folder and
                        ' the central archive folder resolve under the archive root, anything else
                        ' under DatPath\<pool>. For pool ab, ab\ar\x.pdf and ar\x.pdf go to
                        ' <archive>\..., while doc\x.pdf becomes <dat>\ab\doc\x.pdf.
                        If Not Main.IsPathAbsolute(sFilename) Then
                            ' A leading separator is dropped so Path.Combine treats the name as
                            ' relative; a UNC name keeps its leading backslashes.
                            If (Not UNC.IsUNCPath(sFilename)) AndAlso
                                    sFilename.StartsWith(Path.DirectorySeparatorChar) Then
                                sFilename = sFilename.Substring(1)
                            End If

                            relativePath = sFilename

                            If sFilename.StartsWith(sPoolArchiveDir) And Not String.IsNullOrEmpty(sPool) Then
                                'Pool Archiv Datei 
                                sPoolArchive = Path.Combine(sAlternativeDMSArchivePath.ToLower(), sFilename)
                            Else
                                If sFilename.StartsWith(ArchivFilesRelativeSubDir & Path.DirectorySeparatorChar) Then
                                    'Central Archiv Datei 
                                    sPoolArchive = Path.Combine(sAlternativeDMSArchivePath.ToLower(), sFilename)
                                Else
                                    sPoolArchive = Path.Combine(Path.Combine(m_DatPath, sPool), sFilename)
                                End If
                            End If
                        Else
                            ' An absolute name is kept as the absolute result; its relative form
                            ' comes from stripping the first matching root with Like patterns,
                            ' checked in order: the pool archive under the archive path,
                            ' DatPath\<pool>, sAlternativeRoot\<pool>, then the plain archive
                            ' path. A name under none of them stays absolute in both results.
                            sPoolArchive = sFilename
                            If Not String.IsNullOrEmpty(sPool) Then
                                'Pool ArchivDatei
                                If sFilename Like Path.Combine(sAlternativeDMSArchivePath.ToLower(), sPoolArchiveDir & "*") Then
                                    relativePath = sFilename.Replace(RARuntime.Instance.RAAddBackSlash(sAlternativeDMSArchivePath).ToLower(), String.Empty)
                                ElseIf sFilename Like (Path.Combine(Path.Combine(m_DatPath, sPool), "*").ToLower()) Then
                                    relativePath = sFilename.Replace(Path.Combine(m_DatPath, sPool).ToLower(), String.Empty)
                                ElseIf sFilename Like (Path.Combine(Path.Combine(sAlternativeRoot, sPool), "*").ToLower()) Then
                                    relativePath = sFilename.Replace(Path.Combine(sAlternativeRoot, sPool).ToLower(), String.Empty)
                                End If
                            End If
                            If String.IsNullOrEmpty(relativePath) Then
                                If sFilename Like Path.Combine(sAlternativeDMSArchivePath.ToLower(), "*") Then
                                    relativePath = sFilename.Replace(RARuntime.Instance.RAAddBackSlash(sAlternativeDMSArchivePath).ToLower(), String.Empty)
                                Else
                                    relativePath = sFilename
                                End If
                            End If
                            ' Replacing a root that lacked a trailing separator leaves a leading
                            ' backslash, which is removed here except for UNC names.
                            If (Not UNC.IsUNCPath(sFilename)) AndAlso relativePath.StartsWith(Path.DirectorySeparatorChar) Then
                                relativePath = relativePath.RASubString(1)
                            End If
                        End If

                        sFilename = If(bAbsolutPath, sPoolArchive, relativePath)
                        Return sFilename
                    End If
                Else
                    Return sFilename
                End If
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Throw ex
            Finally
                _GetFilePath_Tracer.funcOut(sFilename)
            End Try
        End Function

        ''' <summary>
        ''' Prüft ob eine Datei sich im Archiv befindet. 
        ''' </summary>
        ''' <param name="sFile">Dateiname der Datei</param>
        ''' <returns>True wenn Datei im Archiv</returns>
        ''' <remarks>Achtung! Ist poolabhängig.</remarks>
        <Description("Prüft ob eine Datei sich im Archiv befindet. Achtung! Ist poolabhängig.")>
        Friend Overridable Function IstImArchiv(ByVal sFile As String) As Boolean
            ' With the 2022 structure any archive regex match counts and the pool plays no part;
            ' otherwise the pool-aware prefix check below is used.
            Return If(DMSSettings.useFileStructure2022,
               _ArFile_Patterns.Any(Function(pattern As String)
                                        Return System.Text.RegularExpressions.Regex.Match(sFile, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Success
                                    End Function),
                IstImArchiv(sFile, True))
        End Function

        ''' <summary>
        ''' Prüft ob eine Datei sich im Archiv befindet. 
        ''' </summary>
        ''' <param name="sFile">Dateiname der Datei</param>
        ''' <returns>True wenn Datei im Archiv</returns>
        ''' <remarks>Achtung! Ist poolabhängig.</remarks>
        <Description("Prüft ob eine Datei sich im Archiv befindet. Prüft ggf. im Archiv des Datenpools nach der Datei. Achtung! Ist poolabhängig.")>
        Friend Overridable Function IstImArchiv(ByVal sFile As String, bCheckForPath_PoolAR As Boolean) As Boolean

            ' Wraps the legacy check with this data source's single archive folder; under the 2022
            ' structure bCheckForPath_PoolAR has no effect.
            Return If(DMSSettings.useFileStructure2022,
               _ArFile_Patterns.Any(Function(pattern As String)
                                        Return System.Text.RegularExpressions.Regex.Match(sFile, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Success
                                    End Function),
                IstImArchiv({ArchivFilesRelativeSubDir}, sFile, bCheckForPath_PoolAR))
        End Function

        ''' <summary>
        ''' Prüft ob der Pfad ein temporär Speicherpfad ist
        ''' </summary>
        <Description("Prüft ob der Pfad ein temporär Speicherpfad ist")>
        Friend Overridable Function IsTempPath(path As String) As Boolean
            ' The runtime temp folder is matched case-insensitively; the trash folder is matched
            ' with the default String.StartsWith, which is culture-sensitive and case-sensitive.
            ' Or evaluates both sides, so TrashDirectory is computed on every call.
            Return path.StartsWith(RARuntime.Instance.RATempPath, StringComparison.CurrentCultureIgnoreCase) Or
                   path.StartsWith(TrashDirectory(PoolPath))  'Absichtlich PoolPath da es hier nur um temp Files geht
        End Function


        ''' <summary>
        ''' Prüft ob eine Datei sich im Archiv befindet. 
        ''' </summary>
        ''' <param name="sFile">Dateiname der Datei</param>
        ''' <returns>True wenn Datei im Archiv</returns>
        ''' <remarks>Achtung! Ist poolabhängig.</remarks>
        <Description("Prüft ob eine Datei sich im Archiv befindet. Prüft ggf. im Archiv des Datenpools nach der Datei. Achtung! Ist poolabhängig.")>
        Friend Overridable Function IstImArchiv(ByVal archivFilesRelativeDirs As String(), ByVal sFile As String, bCheckForPath_PoolAR As Boolean) As Boolean
            ' Same regex test as the other overloads; the list of archive folders is only used by
            ' the legacy branch.
            If DMSSettings.useFileStructure2022 Then
                Return _ArFile_Patterns.Any(Function(pattern As String)
                                                Return System.Text.RegularExpressions.Regex.Match(sFile, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Success
                                            End Function)
            Else
                ' Legacy check: the lower-cased name is compared by prefix with each archive
                ' folder, so ar\12\x.pdf matches folder ar. An absolute name is first made
                ' relative through GetFilePath; with bCheckForPath_PoolAR a name beginning with
                ' <poolpath>\<archive folder> also counts. The loop stops at the first match, and
                ' later folders see the already converted name. Nothing or an empty name gives
                ' False.
                sFile = sFile.RANoNothing().ToLower()
                Dim bRes As Boolean = False

                If Not String.IsNullOrEmpty(sFile) Then

                    For Each sRelativeArchivDir In archivFilesRelativeDirs
                        bRes = sFile.StartsWith(sRelativeArchivDir)
                        If Not bRes Then
                            'Pfad ins Archiv?
                            sFile = sFile.ToLower()

                            If Main.IsPathAbsolute(sFile) Then
                                sFile = GetFilePath(sFile)
                            End If

                            If bCheckForPath_PoolAR Then
                                Dim sPoolDirArchivFilesRelativeDir = Path.Combine(m_PoolPath.Trim(), sRelativeArchivDir).ToLower()
                                If sFile.StartsWith(sPoolDirArchivFilesRelativeDir) Then
                                    'Pfad absolut und relativ zum Archiv....
                                    bRes = True
                                End If
                            End If
                            If Not bRes Then bRes = sFile.StartsWith(sRelativeArchivDir)
                        End If
                        If bRes Then Exit For
                    Next
                End If

                Return bRes
            End If
        End Function

        ''' <summary>
        ''' Storage-specific operations that each concrete data source supplies.
        ''' </summary>
        Friend MustOverride Sub ReindexFulltext(ProgressHandler As ProgressEventHandler)

        Friend MustOverride Function DeleteRecord(doc As DMSDocumentFields) As Boolean

        Friend MustOverride Function SupportsPool(poolpath As String) As Boolean

        ''' <summary>
        ''' Assigning a new engine disposes the old one only when this instance owns it
        ''' (m_bMyFulltext), ignoring disposal errors, and then marks the new engine as not owned,
        ''' so whoever assigns an engine remains responsible for disposing it.
        ''' </summary>
        Public Overridable Property FullTextEngine As IFullTextEngine
            Get
                Return _FulltextEngine
            End Get

            Set(value As IFullTextEngine)
                If m_bMyFulltext AndAlso (_FulltextEngine IsNot Nothing) Then
                    Try
                        CType(_FulltextEngine, IDisposable).Dispose()
                        m_bMyFulltext = False
                    Catch
                    End Try
                End If

                _FulltextEngine = value
                m_bMyFulltext = False
            End Set
        End Property

        ''' <summary>
        ''' Convenience overloads: with an empty destination the full overload converts nothing and
        ''' returns String.Empty; the default preview type is PreviewType.Normal.
        ''' </summary>
        Friend Function CreatePreview(sSourceFile As String) As String
            Return CreatePreview(sSourceFile, "")
        End Function

        Friend Function CreatePreview(sSourceFile As String, sDestinationFile As String) As String
            Return CreatePreview(sSourceFile, sDestinationFile, PreviewType.Normal)
        End Function

        Friend Function CreatePreview(sSourceFile As String, sDestinationFile As String, PreviewType As PreviewType) As String
            Return CreatePreview(sSourceFile, sDestinationFile, PreviewType, False, Nothing)
        End Function

        ''' <summary>
        ''' Converts sSourceFile with FileConversion into the absolute form of sDestinationFile and
        ''' returns the converter's result, or String.Empty when the source is missing or no
        ''' destination is given. The conversion runs on a background thread while the caller waits
        ''' in a loop that can cancel it; exceptions thrown inside the thread are captured and
        ''' re-thrown on the calling thread.
        ''' </summary>
        Friend Function CreatePreview(sSourceFile As String, sDestinationFile As String, PreviewType As PreviewType,
                                      RunConvertInPlace As Boolean,
                                      Optional fcExtendedParamDic As Dictionary(Of String, String) = Nothing) As String

            Trace(oTrace, XPtraceSysDebug.xpDebugFuncIn, "CreatePreview", sSourceFile)
            Dim sRet As String = String.Empty

            Try
                If Not String.IsNullOrEmpty(sSourceFile) AndAlso
                        IO.File.Exists(sSourceFile) AndAlso
                        Not String.IsNullOrEmpty(sDestinationFile) Then
                    'try to release the multi instance lock because this could be a another instance of dms32.exe.
                    Dim MultiInstanceLockReleased As Boolean = False
                    ' The multi-instance lock is released only if it was set, and
                    ' MultiInstanceLockReleased records that, so the Finally block takes the lock
                    ' back exactly in that case, also when conversion fails or is cancelled.
                    ' Setting SystemLock to Nothing skips this handling.
                    If Me.SystemLock IsNot Nothing Then
                        MultiInstanceLockReleased = SystemLock.IsMultiInstanceLockSet()
                        If MultiInstanceLockReleased Then
                            SystemLock._tracer.logInfo("ReleaseMultiInstanceLock")
                            SystemLock.ReleaseMultiInstanceLock()
                        End If
                    End If
                    Try
                        Dim threadException As Exception = Nothing
                        Dim createPreviewThread = New Threading.Thread(Sub()
                                                                           Try
                                                                               Using fc As New galvolin.common.out.FileConversion
                                                                                   fc.RunConvertInTheCallerProcessIfPossible = RunConvertInPlace

                                                                                   Trace(oTrace, "CreatePreview", "passing Date to Word if possible")
                                                                                   ' The source file's last write date, in the current
                                                                                   ' culture's short date format, is handed to the
                                                                                   ' converter.
                                                                                   fc.DateReplacementForWordDocuments = New FileInfo(sSourceFile).LastWriteTime.ToShortDateString()

                                                                                   If fcExtendedParamDic IsNot Nothing Then
                                                                                       For Each item In fcExtendedParamDic
                                                                                           fc.setExtendedParameter(item.Key, item.Value)
                                                                                       Next
                                                                                   End If


                                                                                   ' sRet is written from the worker thread through the
                                                                                   ' closure and read only after the thread has ended
                                                                                   ' or been aborted.
                                                                                   sRet = fc.Convert(sSourceFile,
                                                                                                     GetFilePath(sDestinationFile, , True),
                                                                                                     PreviewType).RANoNothing()
                                                                               End Using
                                                                           Catch ex As Exception
                                                                               threadException = ex
                                                                           End Try
                                                                       End Sub)
                        ' A background thread does not keep the process alive if the application
                        ' exits while a conversion hangs.
                        createPreviewThread.IsBackground = True
                        createPreviewThread.Name = "CreatePreview"
                        createPreviewThread.Start()
                        'Den UI-Thread blockieren, nur mit Abbruchmoeglichkeit
                        Do
                            ' On a stop request the worker is aborted; if the process cancellation
                            ' token is set, ThrowIfCancellationRequested raises
                            ' OperationCanceledException, otherwise the wait simply ends.
                            If ExternCalls.ShouldStopCurrentOperation(50) Then
                                createPreviewThread.Abort()
                                createPreviewThread = Nothing
                                ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                                Exit Do
                            End If
                        Loop While createPreviewThread.IsAlive
                        ' A worker exception is re-thrown here, so the outer Catch reports it and
                        ' passes it on.
                        If threadException IsNot Nothing Then
                            Throw threadException
                        End If

                    Finally
                        'get multi instance lock back if we released it for creating the preview.
                        If Me.SystemLock IsNot Nothing Then
                            If MultiInstanceLockReleased Then
                                SystemLock.SetMultiInstanceLock()
                            End If
                        End If
                    End Try
                End If
                Return sRet
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Throw
            Finally
                Trace(oTrace, XPtraceSysDebug.xpDebugFuncOut, "CreatePreview", sRet)
            End Try
        End Function

        Friend Sub CreatePreviewAsync(sSourceFile As String)
            CreatePreviewAsync(sSourceFile, "", PreviewType.Normal)
        End Sub

        Friend Sub CreatePreviewAsync(sSourceFile As String, sDestinationFile As String)
            CreatePreviewAsync(sSourceFile, sDestinationFile, PreviewType.Normal)
        End Sub

        Private Class CreatePreviewAsyncParameters
            Public SourceFile As String
            Public DestinationFile As String
            Public previewType As PreviewType
        End Class

        Friend Sub CreatePreviewAsync(sSourceFile As String, sDestinationFile As String, previewType As PreviewType)
        End Sub
        Private _ThreadCreatePreviewAsync As Threading.Thread


        ''' <summary>
        ''' Queues a preview job for an external process instead of converting in-process: the
        ''' source is copied into a shared previewQ folder, an XML job file (.pq) naming source,
        ''' destination and preview type is written, and 32dms.exe is started with
        ''' /P:creatpreviewasync. Errors are reported through Tools.ErrorMessage and not re-thrown.
        ''' </summary>
        Friend Sub CreatePreviewAsync_Thread(obj As Object)
            Dim param As CreatePreviewAsyncParameters = CType(obj, CreatePreviewAsyncParameters)
            Trace(oTrace, XPtraceSysDebug.xpDebugFuncIn, "CreatePreviewAsync_Thread", param.SourceFile)
            Try
                'Kopiert die Datei in das gemeinsame Verzeichnis und schreibt den Befehl zur Erzeugung in eine Auftragsdatei,
                'die anschließend von einem anderen Programm im Hintergrund verarbeitet wird.

                'Gemeinsames Verzeichnis für alle Benutzer bestimmen, in dem die erzeugten Dateien abgelegt werden.
                Dim AusgabeVerzeichnis As String = StringExtensions.CombinePath(StringExtensions.CombinePath(DMSArchivPath, DataArchivRelativeSubDir), "previewQ")

                ' A plain file occupying the queue folder's name is removed so a directory can
                ' exist under that name.
                If IO.File.Exists(AusgabeVerzeichnis) Then
                    Tools.KillFileEvenOnProcessEnd(AusgabeVerzeichnis)
                End If

                ' The job file name comes from Tools.GetTempFileInPath with the user name as
                ' prefix; the copied source takes the same base name with the source's lower-case
                ' extension, so each job and its file are paired by name.
                Dim CreatePreviewQFile As String = Tools.GetTempFileInPath(AusgabeVerzeichnis, ".pq", Main.Settings.sRABenutzer & "-")
                Dim tmpSourceFile As String = System.IO.Path.ChangeExtension(CreatePreviewQFile,
                                    RAFileHelper.GetFileExtensionLCase(param.SourceFile))

                RAFileHelper.CopyFile(param.SourceFile, tmpSourceFile)

                'Verzeichnis erstellen, sofern es nicht vorhanden ist....
                If Not IO.Directory.Exists(AusgabeVerzeichnis) Then
                    RARuntime.Instance.RACreatePath(AusgabeVerzeichnis)
                End If

                ' From here on the variable holds the job file path, not the folder.
                AusgabeVerzeichnis = CreatePreviewQFile

                Dim xml As New Text.StringBuilder("<?xml version=""1.0"" encoding=""iso-8859-1"" ?>")
                xml.AppendLine("<file type=""creatpreviewasync"">")
                ' ToXML escapes the paths for XML text; the preview type is written as its integer
                ' value.
                xml.AppendLine(String.Format("<{0}>{1}</{0}>", "sourcefile", tmpSourceFile.ToXML))
                xml.AppendLine(String.Format("<{0}>{1}</{0}>", "destinationfile", param.DestinationFile.ToXML))
                xml.AppendLine(String.Format("<{0}>{1}</{0}>", "previewtype", CInt(param.previewType)))
                xml.AppendLine("</file>")
                IO.File.WriteAllText(AusgabeVerzeichnis, xml.ToString())

                'Abarbeitung an Spooler übergeben
                MyFile.StartExecutableInSpoonEnvironment(StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sNETProgramDir, "32dms.exe"), "/P:creatpreviewasync")

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            Finally
                Trace(oTrace, XPtraceSysDebug.xpDebugFuncOut, "CreatePreviewAsync_Thread")
            End Try
        End Sub


        ''' <summary>
        ''' Gibt den Ordner zurück in dem gelöschte Dateien verschoben werden. Ist poolabhängig.
        ''' </summary>
        ''' <returns>Ordnerpfad zu gelöschten Dateien</returns>
        Overridable Function TrashDirectory(poolpath As String) As String
            ' A valid pool keeps its trash folder gelöscht inside the pool's container root given
            ' by GoContainerFile; otherwise the trash is <DMSArchivPath>\<archive
            ' folder>\gelöscht.
            If Main.IsPoolValid(poolpath) Then
                Return StringExtensions.CombinePath(GoContainerFile.GetRootPath(Me, True, Main.GetShortPool(poolpath)), "gelöscht")
            Else
                Return StringExtensions.CombinePath(StringExtensions.CombinePath(DMSArchivPath, ArchivFilesRelativeSubDir), "gelöscht")
            End If
        End Function


        ''' <summary>
        ''' Gibt den Pfad zum Ordner der gelöschten Dateien einer Akte zurück.
        ''' </summary>
        ''' <returns>Vollpfad zum gelöschten Dateiordner als String.</returns>
        Overridable Function GetTrashPathForAkte(akte As Aktennummer) As String
            ' A missing Akte is replaced by a default Aktennummer so a path is still built. The
            ' sub path is <Jahrgang2>\<tmp1>-<tmp1+99>\<Nummer>-<UnterAkte>; VB evaluates 1000 \
            ' 100 before Mod, so Nummer 12345, Jahrgang2 23 and UnterAkte 1 give tmp1 = 500 and
            ' 23\500-599\12345-01.
            If akte Is Nothing Then akte = New Aktennummer()
            Dim tmp1 As Integer = Fix(akte.Nummer Mod 1000 \ 100) * 100
            Dim tmp2 As String = String.Format("{1:00}{0}{2:000}-{3:000}{0}{4:00000}-{5:00}", Path.DirectorySeparatorChar, akte.Jahrgang2, tmp1, tmp1 + 99, akte.Nummer, akte.UnterAkte)

            Return StringExtensions.CombinePath(TrashDirectory(akte.PoolPath), tmp2)
        End Function

        ''' <summary>
        ''' Gibt den Pfad zur Datei in den gelöschten Dateien als String zurück.
        ''' </summary>
        ''' <param name="doc">Dokument.</param>
        ''' <param name="filename">Dateiname.</param>
        ''' <returns>Vollpfad zur Datei als String.</returns>
        Overridable Function GetTrashFile(doc As DMSDocumentFields, filename As String) As String
            ' The relative path, or the full path for names outside the known roots, is appended
            ' below the Akte's trash folder with each colon replaced by ~~, so c:\x\a.pdf becomes
            ' c~~\x\a.pdf; the result then passes through Tools.GetUniqueFilename.
            Return Tools.GetUniqueFilename(StringExtensions.CombinePath(GetTrashPathForAkte(doc.Akte), GetFilePath(filename).Replace(":", "~~")), True)
        End Function

        ''' <summary>
        ''' Gibt den Pfad zur letzten Datei in den gelöschten Dateien als String zurück.
        ''' </summary>
        ''' <param name="doc">Dokument.</param>
        ''' <param name="filename">Dateiname.</param>
        ''' <returns>Vollpfad zur Datei als String.</returns>
        ''' <remarks>Nutzt GetTrashFile zum Bestimmen des Verzeichnisses und sucht die Datei mit dem jüngsten Zeitstempel.</remarks>
        Overridable Function GetExistingTrashFile(doc As DMSDocumentFields, filename As String) As String
            ' Searches the computed trash folder for names that begin with the trash file's base
            ' name and end with its extension, and returns the one written last; Nothing when the
            ' folder or any match is missing.
            GetExistingTrashFile = Nothing
            Dim sTrashFileName As String = GetTrashFile(doc, filename)
            Dim sExt As String = Path.GetExtension(sTrashFileName)
            Dim DirInfo As DirectoryInfo = New DirectoryInfo(Tools.GetDirectoryName(sTrashFileName))
            If Not DirInfo.Exists Then Return Nothing

            Dim FilePattern As String = Tools.GetFileNameWithoutExtension(sTrashFileName) + "*" + sExt
            Dim splitedDocFiles() As FileInfo = DirInfo.GetFiles(FilePattern)

            Dim splitedDocFile As FileInfo = splitedDocFiles.OrderByDescending(Function(fi) fi.LastWriteTime).FirstOrDefault()
            If splitedDocFile Is Nothing Then Return Nothing

            Return splitedDocFile.FullName

        End Function

        ''' <summary>
        ''' Verschiebt eine Datei ins Trash-Verzeichnis. Ist poolabhängig.
        ''' </summary>
        ''' <param name="doc">Dokument.</param>
        ''' <param name="sfile">Datei.</param>
        ''' <returns>True wenn Datei Verschoben wurde.</returns>
        Friend Overridable Function MoveToTrash(doc As DMSDocumentFields, sFile As String) As Boolean
            Return moveSingleFileToTrash(doc, sFile)
        End Function


        ''' <summary>
        ''' Verschiebt eine Datei ins Trash-Verzeichnis. Ist poolabhängig.
        ''' </summary>
        ''' <param name="doc">Dokument.</param>
        ''' <param name="sfile">Datei.</param>
        ''' <returns>True wenn Datei Verschoben wurde.</returns>
        Private Function moveSingleFileToTrash(doc As DMSDocumentFields, sFile As String) As Boolean

            ' Returns True after a successful move and for an empty name, False when the file is
            ' not found or the copy or delete fails, in which case OnInternalException is raised
            ' as well. Errors outside those inner handlers are wrapped in RADMSException.
            Trace(oTrace, XPtraceSysDebug.xpDebugFuncIn, "moveSingleFileToTrash", sFile)
            Try
                ' Temp-folder paths are still moved; only a warning with the current stack trace
                ' is logged.
                If IsTempPath(sFile) Then
                    TraceLogger.LogWarning("Temporäre Datei ins gelöscht: " + System.Environment.StackTrace)
                End If
                If Not String.IsNullOrEmpty(sFile) Then
                    Dim sAbsoluteFilepath As String = GetFilePath(sFile, , True)

                    ' Archive files can exist in several versions: only the newest is copied,
                    ' stored under the unversioned root name, and then every version is deleted.
                    ' With doc.pdf.v#3 and doc.pdf.v#2 the trash receives one copy named after
                    ' doc.pdf and both versions are removed.
                    If IstImArchiv(sFile) Then
                        Dim versions As IEnumerable(Of String) = GetDescOrderedFileVersionsFromAR(sAbsoluteFilepath)
                        Dim latestVersion As String = versions.FirstOrDefault()
                        If Not String.IsNullOrEmpty(latestVersion) Then
                            Dim sVersioningRootFile As String = GetVersioningRootFile(latestVersion)
                            Dim newTrashFile As String = GetTrashFile(doc, sVersioningRootFile)
                            IoDirectory.CreateDirectory(Path.GetDirectoryName(newTrashFile))
                            Try
                                CopyFileFromArchiv(sVersioningRootFile, newTrashFile)
                                DeleteAllVersionsAndFaultedCopies(versions)
                                Return True
                            Catch ex As Exception
                                Tools.ErrorMessage(ex)
                                Try
                                    Trace(oTrace, "moveSingleFileToTrash", "Before OnInternalException")
                                    RaiseEvent OnInternalException(Me, New ExceptionEventArgs(New RADMSException(String.Format("Verschieben der Datei '{0}' ins 'gelöscht' Verzeichnis ist fehlgeschlagen", sAbsoluteFilepath), ex)))
                                    Trace(oTrace, "moveSingleFileToTrash", "After OnInternalException")
                                Catch ex1 As Exception
                                    Tools.ErrorMessage(ex1)
                                End Try
                            End Try
                        End If
                    ElseIf IoFile.Exists(sAbsoluteFilepath) Then
                        Dim newTrashFile As String = GetTrashFile(doc, sAbsoluteFilepath)
                        IoDirectory.CreateDirectory(Path.GetDirectoryName(newTrashFile))
                        Try
                            ' Attributes are reset first so a read-only source or an existing
                            ' read-only target does not block the overwrite and the delete.
                            IoFile.SetAttributes(sAbsoluteFilepath, FileAttributes.Normal)
                            If IoFile.Exists(newTrashFile) Then IoFile.SetAttributes(newTrashFile, FileAttributes.Normal)
                            IoFile.Copy(sAbsoluteFilepath, newTrashFile, True)
                            IoFile.Delete(sAbsoluteFilepath)
                            Return True
                        Catch ex As Exception
                            Tools.ErrorMessage(ex)
                            Try
                                Trace(oTrace, "moveSingleFileToTrash", "Before OnInternalException")
                                RaiseEvent OnInternalException(Me, New ExceptionEventArgs(New RADMSException(String.Format("Verschieben der Datei '{0}' ins 'gelöscht' Verzeichnis ist fehlgeschlagen", sAbsoluteFilepath), ex)))
                                Trace(oTrace, "moveSingleFileToTrash", "After OnInternalException")
                            Catch ex1 As Exception
                                Tools.ErrorMessage(ex1)
                            End Try
                        End Try
                    End If
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Throw New RADMSException(String.Format("Fehler beim Verschieben der Datei '{0}' ins 'gelöscht' Verzeichnis", sFile), ex)
            Finally
                Trace(oTrace, XPtraceSysDebug.xpDebugFuncOut, "moveSingleFileToTrash")
            End Try

        End Function

        'Prüft ob der Pfad der Archivdatei dem aktuellen ARFilePattern entspricht
        Private _regexFilePattern_ As String = Nothing 'For caching
        ''' <summary>
        ''' Builds a regex once per instance from ArchivFilesRelativeSubDir without trailing
        ''' separators, an escaped backslash and three two-digit folders; with folder ar,
        ''' ar\12\34\56\x.pdf matches and ar\12\34\x.pdf does not. The expression is not anchored,
        ''' so the match may start anywhere, and later changes to the folder do not alter the cached
        ''' pattern. Empty input gives False.
        ''' </summary>
        Friend Overridable Function ARFileMatchesCurrentPattern(relativeARFilePath As String) As Boolean
            If String.IsNullOrEmpty(relativeARFilePath) Then Return False

            If _regexFilePattern_ Is Nothing Then
                _regexFilePattern_ = ArchivFilesRelativeSubDir
                While _regexFilePattern_.EndsWith(Path.DirectorySeparatorChar)
                    _regexFilePattern_ = _regexFilePattern_.RALeft(_regexFilePattern_.Length - 1)
                End While

                _regexFilePattern_ += Path.DirectorySeparatorChar & Path.DirectorySeparatorChar & _regexFilePattern
            End If

            Dim arfileRegex As New Text.RegularExpressions.Regex(_regexFilePattern_)

            Return arfileRegex.Match(relativeARFilePath).Success

        End Function

        ''' <summary>
        ''' Holt einen Dateinamen aus dem Archiv.
        ''' </summary>
        ''' <param name="doc">Dokument.</param>
        ''' <param name="sDateiname">Dateiname.</param>
        ''' <returns>Dateiname für das Archiv als String.</returns>
        Friend Overridable Function GetNewArchivFile(doc As DMSDocumentFields, sDateiname As String) As String
            ' Uses the current time as archive date.
            Return GetNewArchivFile(doc, sDateiname, Date.Now)
        End Function


        ''' <summary>
        ''' Holt einen Dateinamen aus dem Archiv.
        ''' </summary>
        ''' <param name="doc">Dokument.</param>
        ''' <param name="sDateiname">Dateiname.</param>
        ''' <param name="forDate">Datum für das ein Dateiname gebraucht wird</param>
        ''' <returns>Dateiname für das Archiv als String.</returns>
        Friend Overridable Function GetNewArchivFile(doc As DMSDocumentFields, sDateiname As String, forDate As Date) As String
            ' Allocates a new, unused archive file name relative to the archive root, without
            ' extension: <archive folder>\yy\MM\dd\<dd><5-digit number><Akte suffix>. The day
            ' folder is created first; the number comes from random draws with a reservation
            ' marker or from the lfdNr counter file, depending on a runtime setting.
            Tracer.funcIn("Akte: {0}, Datei: {1}", doc.Akte.Akte(False), sDateiname)
            Dim relativeArPath As String = String.Empty
            Dim sRemark As String = String.Empty

            Try
                ' hh is the 12-hour clock; the callees only use the day, month and year characters
                ' of this string.
                Dim sNow As String = forDate.ToString("dd.MM.yy hh:mm:ss")
                Dim arRelativeDir As String = GetNewArchivFileRelativeDirectory(doc, sDateiname, forDate)
                Dim absoluteArDir As String = System.IO.Path.Combine(DMSArchivPath, arRelativeDir)

                If Not IO.Directory.Exists(absoluteArDir) Then
                    Try
                        ' A failed CreateDirectory is tolerated when the folder exists afterwards,
                        ' which covers another process creating it at the same moment.
                        IO.Directory.CreateDirectory(absoluteArDir)
                    Catch ex As Exception
                        If Not IO.Directory.Exists(absoluteArDir) Then
                            Tools.ErrorMessage(ex, True)
                            Throw New RADMSException(String.Format("Fehler beim Erstellen des Verzeichnisses '{0}'", absoluteArDir), ex)
                        End If
                    End Try
                End If

                ' The suffix always starts with Akte number, Unterakte and two-digit year: Nummer
                ' 42, UnterAkte 1 and Jahrgang2 23 give 00042-01-23. For a positive number and
                ' Jahrgang2 other than 50 it is extended by ~pool~SB~Referat; the leading empty
                ' element of String.Join supplies the first tilde, e.g. 00042-01-23~ab~XY~05.
                sRemark = String.Format("{0:#00000}-{1:00}-{2:00}", doc.Akte.Nummer, doc.Akte.UnterAkte, doc.Akte.Jahrgang2)
                If doc.Akte.Nummer > 0 AndAlso doc.Akte.Jahrgang2 <> 50 Then
                    Dim sPool As String = Main.GetShortPool(doc.PoolPath).Trim()
                    If sPool.StartsWith(Path.DirectorySeparatorChar) Then sPool = sPool.Substring(1)

                    Dim sProperSB As String = doc.Akte.ProperAktenSB4FS(False, doc.Sachbearbeiter, "")

                    sRemark += String.Join("~", {"", sPool.ToLower(), sProperSB, doc.Akte.Referat.ToString("00")})
                End If

                'Ablage konfigurierbar
                If RARuntime.Instance.RADat(699).Contains("J") Then

                    ' Random strategy, chosen when the RADat setting contains J: the shared
                    ' generator is created once, seeded from the low word of the current tick
                    ' count, and reused by all instances.
                    If RandomNumberGenerator Is Nothing Then RandomNumberGenerator = New Random(DWord.FromLong(Date.Now.Ticks).LowWord.IntValue)

                    relativeArPath = GetRandomARUniqueFilename(doc, arRelativeDir, sNow, sRemark)

                Else

                    relativeArPath = lfdnr_GetARUniqueFilename(absoluteArDir, arRelativeDir, sNow, sRemark)

                End If

                Return relativeArPath

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Throw ex
            Finally
                Tracer.funcOut("{0}", RANoNothing(relativeArPath))
            End Try

        End Function

        ''' <summary>
        ''' Draws numbers from 0 to 99999 until CheckAndReserveFileName accepts one and returns
        ''' &lt;dir&gt;\&lt;day&gt;&lt;number as five digits&gt;&lt;suffix&gt;; day 07, draw 349 and
        ''' suffix 00042-01-23 give &lt;dir&gt;\070034900042-01-23.
        ''' </summary>
        Private Function GetRandomARUniqueFilename(doc As DMSDocumentFields, archiveRelativeDir As String, sVerDatum As String, suffix As String) As String
            Dim ArFile As String = String.Empty

            Tracer.funcIn(sVerDatum)
            Dim iTag As String = sVerDatum.Substring(0, 2)
            Dim iLfdNr As Integer
            Dim tmpPath As String
            Do
                iLfdNr = RandomNumberGenerator.Next(100000)
                Tracer.logInfo("trying lfdnr {0}", iLfdNr)
                'relativen Archivpfad bestimmen

                ArFile = StringExtensions.CombinePath(archiveRelativeDir, iTag + iLfdNr.ToString("00000") + suffix)
                tmpPath = (DMSArchivPath + ArFile)

            Loop Until CheckAndReserveFileName(doc, tmpPath)

            Tracer.funcOut("ARFilename: {0}", ArFile)
            Return ArFile

        End Function

        ''' <summary>
        ''' A name counts as free only if no file with that base name and any extension exists and
        ''' the reservation marker can be created; False makes the caller draw again.
        ''' </summary>
        Protected Overridable Function CheckAndReserveFileName(doc As DMSDocumentFields, newArchiveFileAbsolutePath As String) As Boolean
            If FileExists(newArchiveFileAbsolutePath & ".*") Then
                Return False
            Else
                Return ReserveFileName(doc, newArchiveFileAbsolutePath)
            End If
        End Function

        ''' <summary>
        ''' Creates an empty &lt;name&gt;.reserved marker and registers a FileDeleter in
        ''' DisposableObjects so Dispose removes it. Because CheckAndReserveFileName probes
        ''' &lt;name&gt;.*, the marker itself makes the name look taken to later checks. An
        ''' IOException while the marker exists counts as a name collision (False); any other
        ''' IOException is re-thrown.
        ''' </summary>
        Protected Overridable Function ReserveFileName(doc As DMSDocumentFields, newArchiveFileAbsolutePath As String) As Boolean
            Dim sFile As String = newArchiveFileAbsolutePath & RESERVED_EXT
            Try
                IoFile.CreateFile(sFile, New Byte() {})
                DisposableObjects.AddLast(New FileDeleter(Me, sFile))
                Return True
            Catch ex As System.IO.IOException
                If IoFile.Exists(sFile) Then
                    'Generelle Namenskollision
                    Return False
                Else
                    Throw
                End If
            End Try
        End Function

        ''' <summary>
        ''' Retry helper for the lfdNr file: each call sleeps 100 ms and returns the counter plus
        ''' one; at 50, about five seconds of retries, it asks Retry/Cancel, resets the counter to 0
        ''' on Retry and returns Integer.MaxValue on Cancel, which the caller takes as the signal to
        ''' give up.
        ''' </summary>
        Private Shared Function GetNewArchivFile_ShowRetryMessage(sMsg As String, iWart As Integer) As Integer
            Dim sRemark As String

            iWart = iWart + 1
            System.Threading.Thread.Sleep(100)
            If iWart = 50 Then
                sRemark = sMsg
                If RARuntime.Instance.RAMsgBoxEx(sRemark, MsgBoxStyle.RetryCancel, "Datensatz speichern", "", 0) = MsgBoxResult.Cancel Then
                    Return Integer.MaxValue
                End If
                iWart = 0
            End If
            Return iWart
        End Function

        ''' <summary>
        ''' Builds &lt;archive folder&gt;\yy\MM\dd from characters 6-7, 3-4 and 0-1 of the dd.MM.yy
        ''' string, lower-cased; apart from tracing, doc and sDateiname do not affect the base
        ''' result but are available to overrides.
        ''' </summary>
        Friend Overridable Function GetNewArchivFileRelativeDirectory(doc As DMSDocumentFields, sDateiname As String, forDate As Date) As String
            Trace(oTrace, XPtraceSysDebug.xpDebugFuncIn, "GetNewArchivFile", doc.Akte.Akte(False) & " " & sDateiname)
            Dim absoluteArDir As String = String.Empty
            Dim arRelativeDir As String = String.Empty
            Dim sNow As String = forDate.ToString("dd.MM.yy hh:mm:ss")
            Dim iTag As String = sNow.Substring(0, 2)

            arRelativeDir = Path.Combine(ArchivFilesRelativeSubDir, sNow.Substring(6, 2) & Path.DirectorySeparatorChar & sNow.Substring(3, 2) & Path.DirectorySeparatorChar & iTag).ToLower
            Return arRelativeDir
        End Function
        Friend Function GetNewArchivFileRelativeDirectory(doc As DMSDocumentFields, sDateiname As String) As String
            Return GetNewArchivFileRelativeDirectory(doc, sDateiname, Date.Now)
        End Function

        ''' <summary>
        ''' LFDNR - Datei lesen und nächste freie Nummer vergeben.
        ''' </summary>
        ''' <param name="sARPath">The sAR path.</param>
        ''' <param name="sEAkteDatei">KEIN VOLLSTÄNDIGER Pfad !!!!</param>
        ''' <param name="sVerDatum">The sVerDatum.</param>
        ''' <returns>lfdNr</returns>
        Private Function lfdnr_GetARUniqueFilename(sARPath As String, sEAkteDatei As String, sVerDatum As String, suffix As String) As String
            ' Allocates the next free number for a day from the lfdNr file in the day folder: the
            ' file is opened with FileShare.None so concurrent allocators wait for each other, the
            ' day's stored value is read, increased until no archive file of that name exists,
            ' written back, and the file is closed in Finally.
            Dim sLfdNrPath As String = Path.Combine(sARPath, "lfdNr")
            Dim sLfdNr As String = String.Empty
            Dim lfdNrInt As Integer = 0
            Dim ioLfdNr As FileStream = Nothing
            Dim wasLfdNrFileExistingBeforeLock As Boolean = False
            Tracer.funcIn(sLfdNrPath)
            Try
                ' Rebuilds a missing or truncated counter file from the files already in the
                ' folder before it is opened.
                lfdNrAnlegen(sARPath, sVerDatum)
                Dim iTag As String = sVerDatum.Substring(0, 2)
                Tracer.logInfo("{0}: trying to open...", sLfdNrPath)
                While True
                    Try
                        ' The open is retried on IOException and UnauthorizedAccessException
                        ' through GetNewArchivFile_ShowRetryMessage, with lfdNrInt reused as retry
                        ' counter; only the first failure is logged.
                        ioLfdNr = New FileStream(sLfdNrPath, FileMode.Open, FileAccess.ReadWrite _
                                , FileShare.None, 186, FileOptions.RandomAccess)
                        Exit While
                    Catch ex As System.IO.IOException
                        lfdNrInt = GetNewArchivFile_ShowRetryMessage(ex.Message, lfdNrInt)
                        ' Integer.MaxValue means the user chose Cancel, so the open error is
                        ' re-thrown.
                        If lfdNrInt = Integer.MaxValue Then Throw
                        If Not wasLfdNrFileExistingBeforeLock Then
                            wasLfdNrFileExistingBeforeLock = True
                            Tools.ErrorMessage(ex, True)
                        End If
                    Catch ex As UnauthorizedAccessException
                        lfdNrInt = GetNewArchivFile_ShowRetryMessage(ex.Message, lfdNrInt)
                        If lfdNrInt = Integer.MaxValue Then Throw
                        If Not wasLfdNrFileExistingBeforeLock Then
                            wasLfdNrFileExistingBeforeLock = True
                            Tools.ErrorMessage(ex, True)
                        End If
                    End Try
                End While
                Tracer.logInfo("{0}: now opened after {1} retry/ies", sLfdNrPath, lfdNrInt)
                Tracer.logInfo("{0}: trying to read...", sLfdNrPath)
                'Zahl für das entsprechende Datum erhöhen und zurückgeben

                Dim Tagesoffsetptr As Integer = 0
                Dim utf As System.Text.UTF8Encoding = New System.Text.UTF8Encoding
                Dim lfdnrbuffer(6) As Byte
                ' Each day occupies six bytes at offset 6*(day-1), so day 15 starts at byte 84.
                ' The record is parsed as an integer; a read failure is logged and leaves the
                ' counter at 0.
                Dim lfdnrOffset As Integer = 6 * (StringExtensions.RAToInteger(iTag, 0) - 1)

                Try
                    ioLfdNr.Seek(lfdnrOffset, SeekOrigin.Begin)
                    ioLfdNr.Read(lfdnrbuffer, 0, mciRECSIZE)
                    Tagesoffsetptr = StringExtensions.RAToInteger(utf.GetString(lfdnrbuffer), 0)
                Catch ex As Exception
                    Tracer.logErr(ex)
                    Tracer.logInfo("lfdnr file is defective, fallbacks to lfdnr zero")
                End Try

                Tracer.logInfo("{0}: determining number to use starting at {1}...", sLfdNrPath, Tagesoffsetptr)

                ' Counts up from the stored value, skipping every number for which <name>.*
                ' already exists in the archive: stored 348 gives the first candidate 349 and, on
                ' day 07, the name <dir>\0700349<suffix>.
                While sLfdNr.IsEmpty()
                    Tagesoffsetptr = Tagesoffsetptr + 1
                    sLfdNr = StringExtensions.CombinePath(sEAkteDatei, iTag + Tagesoffsetptr.ToString("00000") + suffix)
                    If RARuntime.Instance.RAFileExist(DMSArchivPath + sLfdNr & ".*") <> 0 Then
                        'Generelle Namenskollision
                        sLfdNr = ""
                    End If
                End While
                Tracer.logInfo("{0}: writing found free number: {1}...", sLfdNrPath, Tagesoffsetptr)
                Try
                    ioLfdNr.Seek(lfdnrOffset, SeekOrigin.Begin)
                    ' Writes the chosen number back at the same offset as six ASCII digits, 349
                    ' becoming 000349.
                    ioLfdNr.Write(utf.GetBytes(Tagesoffsetptr.ToString("000000")), 0, mciRECSIZE)
                Catch ex As Exception
                    Tracer.logErr(ex)
                    Tracer.logErr("Fehler beim Beschreiben der lfdnr: {0}", Tagesoffsetptr)
                    Try
                        Tracer.logInfo("trying to trigger lfdnr file Recovery next time by setting the file size to zero...")
                        ' A zero-length file makes getNextLfdNrOffset report it as incomplete on
                        ' the next call, so lfdNrAnlegen rebuilds it from the folder contents.
                        ioLfdNr.SetLength(0)
                    Catch ex2 As Exception
                        Tracer.logErr(ex2)
                    End Try
                End Try

                utf = Nothing
            Finally
                If ioLfdNr IsNot Nothing Then
                    Try
                        Tracer.logInfo("{0}: closing...", sLfdNrPath)
                        ioLfdNr.Close()
                        ioLfdNr.Dispose()
                        ioLfdNr = Nothing
                    Catch ex As Exception
                        Tracer.logErr(ex)
                    End Try
                End If
            End Try
            Tracer.funcOut("{0}, ARFilename: {1}", sLfdNrPath, sLfdNr)
            Return sLfdNr
        End Function

        ''' <summary>
        ''' LFDNR - Datei anlegen
        ''' </summary>
        ''' <param name="sPfad">The sPfad.</param>
        ''' <param name="sDatum">The sDatum.</param>
        Private Sub lfdNrAnlegen(sPfad As String, sDatum As String)
            ' Rebuilds the lfdNr file only when getNextLfdNrOffset reports it missing or shorter
            ' than 186 bytes: the day's counter becomes the highest number already used in the
            ' folder plus the returned offset, other days are written as zero, and all 31
            ' six-digit records are written. Access conflicts are retried every 100 ms with a
            ' Retry/Cancel prompt on the fifth attempt; Cancel and other IO errors end without
            ' writing.
            Dim sLfdNrPath As String = Path.Combine(sPfad, "lfdNr")
            Dim iLfdNrPerTag(31) As Integer
            Dim Offset As Integer = 0
            Dim iZeile As Integer = 0
            Dim sRemark As String
            Dim ioLfdNr As FileStream = Nothing

            Offset = 0
            While True
                Try
                    ' 0 means the file is complete and nothing is rewritten.
                    Offset = getNextLfdNrOffset(sLfdNrPath)
                    If Offset = 0 Then Exit While

                    Tracer.funcIn(sLfdNrPath)
                    'Datei für Sperren öffnen....
                    ioLfdNr = New FileStream(sLfdNrPath, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None, 186, FileOptions.RandomAccess)
                    _GetNextLfdNr(sPfad, iLfdNrPerTag, Offset, sDatum)
                    Dim sLfdNr As String = String.Empty
                    For iZeile = 1 To 31
                        sLfdNr += iLfdNrPerTag(iZeile).ToString("000000")
                    Next
                    Dim utf As System.Text.UTF8Encoding = New System.Text.UTF8Encoding
                    ioLfdNr.Write(utf.GetBytes(sLfdNr), 0, 186)

                    ioLfdNr.Close()
                    Tracer.funcOut(sLfdNrPath)
                    Exit While
                Catch ex As System.UnauthorizedAccessException

                    iZeile = iZeile + 1
                    System.Threading.Thread.Sleep(100)
                    If iZeile = 5 Then
                        'Warten um Fehlermeldung zu vermeiden
                        sRemark = "Die Datei LFDNR wird von einem anderen Benutzer gesperrt." + Environment.NewLine + Environment.NewLine _
                                + "Wiederholen = Erneut versuchen, die Datei zu lesen" + Environment.NewLine _
                                + "Abbrechen = Daten werden nicht gespeichert, die Verarbeitung wird abgebrochen" + Environment.NewLine + Environment.NewLine _
                                + "Bitte drücken Sie einen Button"
                        If RARuntime.Instance.RAMsgBoxEx(sRemark, MsgBoxStyle.RetryCancel, "Datensatz speichern", "", 0) = MsgBoxResult.Cancel Then Exit While
                    End If
                Catch ex As IOException
                    If RARuntime.Instance.RAFileExist(sLfdNrPath) = 0 Then
                        Tools.ErrorMessage(ex, "Fehler beim Öffnen der Datei LFDNR")
                    End If
                    Exit While
                Catch ex As Exception
                    Tools.ErrorMessage(ex, "Fehler beim Öffnen der Datei LFDNR")
                    Exit While
                Finally
                    If ioLfdNr IsNot Nothing Then
                        Try
                            ioLfdNr.Close()
                            ioLfdNr.Dispose()
                            ioLfdNr = Nothing
                        Catch ex As Exception
                            Tools.ErrorMessage(ex, "Fehler beim Disposen der Datei LFDNR")
                        End Try
                    End If
                End Try
            End While
        End Sub

        ''' <summary>
        ''' Returns 99 when the counter file is missing or shorter than 31 records of six bytes, 0
        ''' when it is complete; a non-zero value both triggers the rebuild and is added to the
        ''' highest number found.
        ''' </summary>
        Private Function getNextLfdNrOffset(sLfdNrPath As String) As Integer
            Dim lfdNrInfo As New FileInfo(sLfdNrPath)
            If lfdNrInfo.Exists Then
                If lfdNrInfo.Length < 186 Then
                    Return 99
                End If
            Else
                Return 99
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Scans the folder for files starting with the two-digit day, strips those two characters
        ''' and keeps names whose next five characters are digits; sorting descending puts the
        ''' highest number first because all begin with five digits. For day 07, files 0700012.pdf
        ''' and 0700250.tif give 250, stored as 250 + 99 = 349; with no number or 0 the counter
        ''' stays 0.
        ''' </summary>
        Private Sub _GetNextLfdNr(sPfad As String, ByRef iLfdNrPerTag() As Integer, Offset As Integer, sVerDatum As String)
            Dim iTag, iZeile As Integer

            Tracer.funcIn(sPfad)
            'Daten lesen, max(Lfd-Nummer) bilden und bei Datumswechsel Zaehler zuruecksetzen
            iTag = CInt(Val(sVerDatum.Substring(0, 2)))
            For iZeile = 1 To 31 'Werte loeschen
                iLfdNrPerTag(iZeile) = 0
            Next

            'Lies gespeicherte Dateinamen und wandle sie in Integerwerte
            'Bilde Maximum
            Dim sRes As Integer = 0
            Dim Files As String() = System.IO.Directory.GetFiles(sPfad, String.Format("{0:00}*.*", iTag), SearchOption.TopDirectoryOnly)

            If Not Files.IsNullOrEmpty() Then

                Dim FileNumbersStr = From item In Files
                                     Select fname = System.IO.Path.GetFileNameWithoutExtension(item).Substring(2)
                                     Where fname.Length >= 5 AndAlso fname.Substring(0, 5) Like "#####"
                                     Order By fname Descending

                If Not FileNumbersStr.IsNullOrEmpty() Then
                    'Das Maximum ist gefunden, die nächst höhere Zahl ist also gültig...
                    sRes = FileNumbersStr.First().Substring(0, 5).RAToInteger(0)
                    If sRes > 0 Then sRes = sRes + Offset
                End If
            End If

            iLfdNrPerTag(iTag) = sRes

            Tracer.funcOut(sPfad)
        End Sub


        ''' <summary>
        ''' Reads the version from an extension of the form .v#&lt;n&gt;: a.pdf.v#3 gives 3, while
        ''' a.pdf, whose extension is .pdf, gives iDefaultVersion.
        ''' </summary>
        Friend Shared Function GetFileVersionNr(ByVal sFile As String, ByVal iDefaultVersion As Integer) As Integer
            Dim sFileExt As String = Path.GetExtension(sFile)
            If sFileExt.StartsWith(_VERSIONING_PREFIX) Then
                Return sFileExt.Substring(_VERSIONING_PREFIX.Length).RAToInteger(iDefaultVersion)
            Else
                Return iDefaultVersion
            End If
        End Function

        ''' <summary>
        ''' Overridable hook; the base stores the file as a new version.
        ''' </summary>
        Protected Overridable Function ReplaceARFile(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            Return _ReplaceARFile_WithVersioning(doc, sFilename, sDestARFile)
        End Function


        ''' <summary>
        ''' Encrypts according to Encrypt's rules and stores the result as a new version.
        ''' </summary>
        Friend Overridable Function ReplaceARFileAndCrypt(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            Return ReplaceARFileEx1(doc, sFilename, sDestARFile, True)
        End Function

        ''' <summary>
        ''' Works on a temporary copy (prefix CTA) so encryption never touches the caller's file;
        ''' the encrypted copy is stored versioned or in place, and the temporary file is deleted in
        ''' Finally whether or not storing succeeds.
        ''' </summary>
        Friend Overridable Function ReplaceARFileEx1(doc As DMSDocumentFields, sFilename As String, sDestARFile As String, bWithVersioning As Boolean) As String
            'ar-File ersetzen
            Dim tmpFile As String = Global.galvolin.common.out.General.FileSystem.GetTempFile(Path.GetExtension(sFilename), "CTA")
            Try
                IoFile.Copy(sFilename, tmpFile, True)
                Encrypt(tmpFile, New DMSCryptFileInfo() With {.Akte = doc.Akte, .DMSDocumentRecordID = doc.RecordID})
                If bWithVersioning Then

                    Return ReplaceARFile(doc, tmpFile, sDestARFile)

                Else
                    Return _ReplaceARFile_NoVersioning(doc, tmpFile, sDestARFile)
                End If

            Finally
                Global.galvolin.common.out.General.FileSystem.KillFile(tmpFile, False)
            End Try
        End Function

        ''' <summary>
        ''' Overwrites the destination in place, retrying the copy immediately up to three attempts
        ''' in total on IOException before re-throwing, then clears read-only and hidden attributes
        ''' and returns the absolute destination.
        ''' </summary>
        Protected Overridable Function _ReplaceARFile_NoVersioning(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            sDestARFile = GetFilePath(sDestARFile, , True)
            Dim sDestinationFile As String = GetFilePath(sDestARFile, , True)
            Dim attempt = 0

            While True
                attempt = attempt + 1
                Try
                    IoFile.Copy(sFilename, sDestinationFile, True)
                    Exit While
                Catch ex As IOException
                    Tracer.logErr(ex)
                    If attempt < 3 Then
                        Continue While
                    Else
                        Throw ex
                    End If
                End Try
            End While
            _MakeFileWritable(sDestinationFile)
            Return sDestinationFile
        End Function

        ''' <summary>
        ''' Kopiert eine in der AR vorhandene Datei so, dass in jedem Fall eine neue Datei (Version) erzeugt wird,
        ''' um mehrere Versionen der Originaldatei bereitzustellen.
        ''' </summary>
        ''' <param name="sARSourceFile">Quelldatei im Archiv.</param>
        ''' <param name="sARDestSourceFile">Zieldatei im Archiv.</param>
        ''' <returns>String.</returns>
        ''' <remarks>Returns arDestSourcefile as absolute ar path 
        '''and maybe another version marker (original.v#xx is latest version)
        ''' </remarks>
        Friend Overridable Function CopyARFileToARPure(sARSourceFile As String, sARDestSourceFile As String) As String

            ' Copies the newest version of an archive file to another archive name so that the
            ' destination always receives a new file: if destination versions exist the copy
            ' becomes the next version, it is written under a temporary name and renamed, and the
            ' older destination versions are deleted. Returns the absolute path written.
            Dim AbsoluteARSourceFilePath As String = GetFilePath(sARSourceFile, , True)
            Dim absoluteARDestSourceFilePath As String
            Dim oldVersions() As String = GetDescOrderedFileVersionsFromAR(AbsoluteARSourceFilePath).ToArray
            Dim ltvSourceFile As String = oldVersions.FirstOrDefault()
            If Not String.IsNullOrEmpty(ltvSourceFile) Then AbsoluteARSourceFilePath = ltvSourceFile
            absoluteARDestSourceFilePath = GetFilePath(sARDestSourceFile, , True)

            'Verzeichnis erstellen, sofern es nicht vorhanden ist....
            IoDirectory.CreateDirectory(Path.GetDirectoryName(absoluteARDestSourceFilePath))
            'Neue Version ermitteln und tmp Datei daneben schreiben
            oldVersions = GetDescOrderedFileVersionsFromAR(absoluteARDestSourceFilePath).ToArray
            Dim ltvDestinationSourceFile As String = oldVersions.FirstOrDefault()
            ' With destination versions x.pdf and x.pdf.v#1 present, the copy is written as
            ' x.pdf.v#2 and the two older files are removed at the end.
            If Not String.IsNullOrEmpty(ltvDestinationSourceFile) Then absoluteARDestSourceFilePath = GetNextVersionFileOf(ltvDestinationSourceFile)
            ' The temp name carries the per-process GUID suffix and is registered for deletion at
            ' process end in case the rename never completes.
            Dim tmpFileInAR As String = absoluteARDestSourceFilePath & _AR_TEMP_COPY_SUFFIX
            Global.galvolin.common.out.General.FileSystem.KillFileOnProcessEnd(tmpFileInAR)
            IoFile.Copy(AbsoluteARSourceFilePath, tmpFileInAR, True)

            While True
                Try
                    ' If the rename fails but the target name now exists, the versions are re-read
                    ' and the next free version is tried; if the target does not exist the error
                    ' is re-thrown.
                    IoFile.Move(tmpFileInAR, absoluteARDestSourceFilePath)
                    Exit While
                Catch ex As System.IO.IOException
                    Tools.ErrorMessage(ex, True)
                    If IoFile.Exists(absoluteARDestSourceFilePath) Then
                        oldVersions = GetDescOrderedFileVersionsFromAR(sARDestSourceFile).ToArray
                        ltvDestinationSourceFile = oldVersions.FirstOrDefault()
                        If Not String.IsNullOrEmpty(ltvDestinationSourceFile) Then absoluteARDestSourceFilePath = GetNextVersionFileOf(ltvDestinationSourceFile)
                        Continue While
                    Else
                        Throw
                    End If
                End Try
            End While
            _MakeFileWritable(absoluteARDestSourceFilePath)
            DeleteAllVersionsAndFaultedCopies(oldVersions)
            Return absoluteARDestSourceFilePath
        End Function

        ''' <summary>
        ''' Stores sFilename as the newest version: the destination is the root name when no version
        ''' exists, otherwise the version after the highest, so existing doc.pdf.v#2 leads to
        ''' doc.pdf.v#3. The content is copied to a temp name in the target folder and moved onto
        ''' the final name, retrying with a higher number if that name appears meanwhile; finally
        ''' the previously found versions are deleted, leaving only the new file.
        ''' </summary>
        Private Function _ReplaceARFile_WithVersioning(doc As DMSDocumentFields, sFilename As String, sDestARFile As String) As String
            'Kopiert eine in der AR vorhandene Datei so, dass in jedem Fall eine neue Datei erzeugt wird,
            'd.h. die neue kopierte Datei enthält dann eine Versionserweiterung,
            'um mehrere Versionen der Originaldatei bereitzustellen.

            sDestARFile = GetFilePath(sDestARFile, , True)
            IoDirectory.CreateDirectory(Path.GetDirectoryName(sDestARFile))
            Dim sDestinationFile As String = Nothing
            sDestinationFile = sDestARFile
            Dim oldVersions() As String = GetDescOrderedFileVersionsFromAR(sDestinationFile).ToArray
            Dim ltv As String = oldVersions.FirstOrDefault()
            If Not String.IsNullOrEmpty(ltv) Then sDestinationFile = GetNextVersionFileOf(ltv)
            Dim tmpFileInAR As String = sDestinationFile & _AR_TEMP_COPY_SUFFIX
            Global.galvolin.common.out.General.FileSystem.KillFileOnProcessEnd(tmpFileInAR)
            IoFile.Copy(sFilename, tmpFileInAR, True)

            While True
                Try
                    IoFile.Move(tmpFileInAR, sDestinationFile)
                    Exit While
                Catch ex As System.IO.IOException
                    Tools.ErrorMessage(ex, True)
                    If IoFile.Exists(sDestinationFile) Then
                        oldVersions = GetDescOrderedFileVersionsFromAR(sDestARFile).ToArray
                        ltv = oldVersions.FirstOrDefault()
                        If Not String.IsNullOrEmpty(ltv) Then sDestinationFile = GetNextVersionFileOf(ltv)
                        Continue While
                    Else
                        Throw
                    End If
                End Try
            End While
            _MakeFileWritable(sDestinationFile)
            DeleteAllVersionsAndFaultedCopies(oldVersions)
            Return sDestinationFile
        End Function


        ''' <summary>
        ''' Clears ReadOnly and Hidden and adds Archive so the stored file can later be overwritten
        ''' or deleted; failures are only reported.
        ''' </summary>
        Private Sub _MakeFileWritable(tmpFileInAR As String)
            Try
                Dim tmpFileInARAttributes As FileAttributes = IoFile.GetAttributes(tmpFileInAR)
                If tmpFileInARAttributes.HasFlag(FileAttributes.ReadOnly) Then
                    tmpFileInARAttributes = tmpFileInARAttributes And Not FileAttributes.ReadOnly
                End If
                If tmpFileInARAttributes.HasFlag(FileAttributes.Hidden) Then
                    tmpFileInARAttributes = tmpFileInARAttributes And Not FileAttributes.Hidden
                End If
                tmpFileInARAttributes = tmpFileInARAttributes Or FileAttributes.Normal Or FileAttributes.Archive
                IoFile.SetAttributes(tmpFileInAR, tmpFileInARAttributes)
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try
        End Sub


        ''' <summary>
        ''' Each name is used as a search pattern in its own folder, so only files that still exist
        ''' reach DeleteFile, and a failure on one file does not stop the others.
        ''' </summary>
        Friend Overridable Sub DeleteAllVersionsAndFaultedCopies(allVersionFiles As IEnumerable(Of String))
            If allVersionFiles.Any() Then
                For Each item In allVersionFiles.Concat(allVersionFiles).SelectMany(Function(file) IoDirectory.GetFiles(Path.GetDirectoryName(file), Path.GetFileName(file), SearchOption.TopDirectoryOnly))
                    Try
                        DeleteFile(item)
                    Catch ex As Exception
                        'Es kann gleichzeitig gelöscht werden
                    End Try
                Next
            End If
        End Sub

        ''' <summary>
        ''' Liefert alle Dateiversionen in absteigender Reihenfolge
        ''' </summary>
        ''' <param name="ar_absolute_path">Archivdatei inkl. Versionierungssuffix(wenn nicht die aktuellste Version)</param>
        ''' <returns>Alle Dateiversionen der AR-Datei in absteigender Reihenfolge</returns>
        Friend Overridable Function GetDescOrderedFileVersionsFromAR(ar_absolute_path As String) As IEnumerable(Of String)
            ' Accepts the root name or any version name, lists <root>.v#* in the same folder plus
            ' the root file if it exists, and returns them newest first: doc.pdf, doc.pdf.v#1 and
            ' doc.pdf.v#2 give v#2, v#1, doc.pdf. A missing folder gives an empty list.
            Try
                Dim versioningRootFile As String = GetVersioningRootFile(ar_absolute_path)
                Dim dirString As String = Path.GetDirectoryName(versioningRootFile)
                If Not IoDirectory.Exists(dirString) Then
                    Return New List(Of String)
                End If
                Dim versionFiles() As String = IoDirectory.GetFiles(dirString, Path.GetFileName(versioningRootFile) + _VERSIONING_PREFIX + "*", SearchOption.TopDirectoryOnly)
                Dim activeFile As IEnumerable(Of String) =
                If(IoFile.Exists(versioningRootFile),
                GetDescOrderedFileVersionsFromAR(versionFiles.Concat({versioningRootFile})),
                GetDescOrderedFileVersionsFromAR(versionFiles))
                Return activeFile
            Catch ex As Exception

                Throw
            End Try
        End Function

        ''' <summary>
        ''' The root file has no .v# extension and counts as version 0, so it sorts last; LINQ's
        ''' descending sort is stable, so equal numbers keep their input order. The sequence is lazy
        ''' and re-evaluated on each enumeration.
        ''' </summary>
        Friend Shared Iterator Function GetDescOrderedFileVersionsFromAR(filesFromFileSystem As IEnumerable(Of String)) As IEnumerable(Of String)
            Dim orderVersion = From _file In filesFromFileSystem
                               Select Version = GetFileVersionNr(_file, 0), File = _file
                               Where Version >= 0
                               Order By Version Descending
                               Select File

            For Each item In orderVersion
                Yield item
            Next
        End Function


        Private Shared _GetFilePath_Tracer As New clsTraceNet("DMS.GetFilePath", XPtraceAssemblyDebug.xpDebugFuncArgOut Or Tools.XPtraceAssemblyDebug)

        ''' <summary>
        ''' Strips a trailing .v#&lt;number&gt;: a.pdf.v#12 gives a.pdf, while a.pdf and a.pdf.v#x
        ''' come back unchanged because the suffix must be numeric.
        ''' </summary>
        Friend Function GetVersioningRootFile(ar_path As String) As String
            Dim fileExt As String = Path.GetExtension(ar_path)
            If fileExt.StartsWith(_VERSIONING_PREFIX) AndAlso
               IsNumeric(fileExt.Substring(_VERSIONING_PREFIX.Length)) Then
                Return ar_path.Substring(0, ar_path.Length - fileExt.Length)
            Else
                Return ar_path
            End If
        End Function

        ''' <summary>
        ''' True for names with an explicit numeric version suffix; FileExists and
        ''' GetLastWriteTimeUtc then address that exact file instead of the newest version.
        ''' </summary>
        Protected Function IsArchiveFileANewerVersion(ar_absolute_path As String) As Boolean
            Dim fileExt As String = Path.GetExtension(ar_absolute_path)
            If fileExt.StartsWith(_VERSIONING_PREFIX) AndAlso
               IsNumeric(fileExt.Substring(_VERSIONING_PREFIX.Length)) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' A root name gets .v#1 appended; a versioned name gets its number plus one, so a.pdf.v#4
        ''' gives a.pdf.v#5.
        ''' </summary>
        Protected Function GetNextVersionFileOf(ar_absolute_path As String) As String
            Dim versionRootFile As String = GetVersioningRootFile(ar_absolute_path)
            If String.Equals(versionRootFile, ar_absolute_path, StringComparison.OrdinalIgnoreCase) Then
                Return versionRootFile & _VERSIONING_PREFIX + "1"
            Else
                Dim currentVersionNr As Integer = GetFileVersionNr(ar_absolute_path, -1)
                If currentVersionNr = -1 Then
                    Return versionRootFile
                Else
                    Return versionRootFile & _VERSIONING_PREFIX + (currentVersionNr + 1).ToString()
                End If
            End If
        End Function

        'Transaktionen.....
        Protected Friend ReadOnly Property TrasactionCounter As Long
            Get
                Return m_TrasactionCounter
            End Get
        End Property

        ''' <summary>
        ''' Nested calls only raise the counter; the base class does no further transactional work,
        ''' and derived data sources can override these methods.
        ''' </summary>
        Public Overridable Sub BeginTransaction()
            _IncrementTransactionCounter()
            _BeginTransactions()
        End Sub
        Protected Sub _IncrementTransactionCounter()
            Threading.Interlocked.Increment(m_TrasactionCounter)
        End Sub
        Protected Sub _BeginTransactions()
            Threading.Interlocked.Read(m_TrasactionCounter)
        End Sub

        ''' <summary>
        ''' Decrements the nesting counter by one per call.
        ''' </summary>
        Public Overridable Sub Commit()
            _DecrementTransactionCounter()
            _CommitTransactions()
        End Sub

        Protected Sub _DecrementTransactionCounter()
            Threading.Interlocked.Decrement(m_TrasactionCounter)
        End Sub

        Protected Sub _CommitTransactions()
            Threading.Interlocked.Read(m_TrasactionCounter)
        End Sub
        Protected Sub _RollbackTransactions()
        End Sub

        ''' <summary>
        ''' Resets the counter to 0 whatever the nesting depth.
        ''' </summary>
        Public Overridable Sub Rollback()
            _RollbackTransactions()
            _ResetTransactionCounter()
        End Sub

        Protected Sub _ResetTransactionCounter()
            Threading.Interlocked.Exchange(m_TrasactionCounter, 0)
        End Sub

        ''' <summary>
        ''' Counter behind the obsolete read-connection methods; Connect increments and never fails.
        ''' </summary>
        Protected _ReadConnectionCounter As Long
        <Obsolete>
        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overridable Function ReadConnectionConnect() As Boolean
            _ReadConnectionCounter += 1
            Return True
        End Function

        <Obsolete>
        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overridable Sub ReadConnectionDisconnect()
            ' Disconnecting below zero resets the counter to 0 and throws.
            _ReadConnectionCounter -= 1
            If _ReadConnectionCounter < 0 Then
                _ReadConnectionCounter = 0
                Throw New RADMSException("ReadConnectionDisconnect wurde aufgerufen obwohl nicht verbunden")
            End If
        End Sub

        <Obsolete("Stattdessen ""CanConnect"" verwenden")> _
        <Browsable(False)> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Function ReadConnectionIsConnected() As Boolean
            Return _ReadConnectionCounter > 0
        End Function

        ''' <summary>
        ''' The base data source always reports that it can connect and hands out a
        ''' DummySharedConnection.
        ''' </summary>
        Public Overridable Function CanConnect() As Boolean
            Return True
        End Function

        Public Overridable Function CreateSharedConnection() As ISharedConnection
            Return New DummySharedConnection
        End Function

        ''' <summary>
        ''' When True, Encrypt always encrypts; when False only Akten whose encryption is enabled
        ''' through IAkteChangeInfo are encrypted.
        ''' </summary>
        Private m_UseEncyption As Boolean = False

        Friend Overridable Property UseEncyption As Boolean
            Get
                Return m_UseEncyption
            End Get
            Set(value As Boolean)
                m_UseEncyption = value
            End Set
        End Property

        ''' <summary>
        ''' Decrypts in place through the shared cryptor and restores the previous last write and
        ''' last access times, so decrypting does not make the file look newer to comparisons such
        ''' as IsFirstFileOlderThanSecond. A failure to restore them is reported and raised through
        ''' OnInternalException without undoing the decryption.
        ''' </summary>
        Friend Overridable Function Decrypt(sFileName As String) As DMSCryptFileInfo
            Dim dtWrite As DateTime = IO.File.GetLastWriteTimeUtc(sFileName)
            Dim dtAccess As DateTime = IO.File.GetLastAccessTimeUtc(sFileName)

            Decrypt = _Cryptor.Decrypt(Me, GetFilePath(sFileName, , True))
            Try
                'Zeitstempel wiederherstellen
                IO.File.SetLastWriteTimeUtc(sFileName, dtWrite)
                IO.File.SetLastAccessTimeUtc(sFileName, dtAccess)
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                FireOnInternalException(New ExceptionEventArgs(ex))
            End Try
        End Function

        ''' <summary>
        ''' Returns the cryptor's result when the file is encrypted: always with UseEncyption,
        ''' otherwise only when this data source implements IAkteChangeInfo and reports
        ''' CaseFileEncryptionStatus.Enabled for Info.Akte. In every other case an already encrypted
        ''' file is decrypted in place and False is returned, so the file ends up plain.
        ''' </summary>
        Friend Overridable Function Encrypt(sFileName As String, Info As DMSCryptFileInfo) As Boolean
            If UseEncyption Then
                Return _Cryptor.Encrypt(Me, GetFilePath(sFileName, , True), Info)
            Else
                If Info?.Akte IsNot Nothing Then
                    Dim VertrauensstellungInfo As IAkteChangeInfo = TryCast(Me, IAkteChangeInfo)
                    If VertrauensstellungInfo IsNot Nothing Then
                        If VertrauensstellungInfo.GetEncryption(Info.Akte) = CaseFileEncryptionStatus.Enabled Then
                            Return _Cryptor.Encrypt(Me, GetFilePath(sFileName, , True), Info)
                        End If
                    End If
                End If
                If _Cryptor.IsEncrypted(Me, sFileName) Then _Cryptor.Decrypt(Me, sFileName)
                Return False
            End If

        End Function


        ''' <summary>
        ''' The base loads nothing: it marks the fields unchanged and returns the RecordID they
        ''' already hold, ignoring iRecordID.
        ''' </summary>
        Friend Overridable Function Load(iRecordID As Integer, DMSDocumentFields As DMSDocumentFields) As Integer
            DMSDocumentFields.SetPropertiesAsUnchanged()
            Return DMSDocumentFields.RecordID
        End Function

        ''' <summary>
        ''' For archive names the newest version is copied, its attributes set to Normal, and all
        ''' other versions deleted, so only that version remains; Nothing when no version exists.
        ''' Other names are copied directly. An existing destination is overwritten in both cases.
        ''' </summary>
        Friend Overridable Function CopyFileFromArchiv(sARFile As String, sDestinationFile As String) As String Implements IDataSourceFileSystem.CopyFileFromArchiv
            Dim sAbsoluteFilepath As String = GetFilePath(sARFile, , True)
            If IstImArchiv(sARFile) Then
                'In absteigender Reihenfolge. [0] ist höchste Version.
                Dim versions As IEnumerable(Of String) = GetDescOrderedFileVersionsFromAR(sAbsoluteFilepath)
                Dim latestVersion As String = versions?.FirstOrDefault()
                If Not String.IsNullOrEmpty(latestVersion) Then
                    IoFile.Copy(latestVersion, sDestinationFile, True)
                    IoFile.SetAttributes(sDestinationFile, FileAttributes.Normal)
                    DeleteAllVersionsAndFaultedCopies(versions.Except({latestVersion}))
                    Return sDestinationFile
                Else
                    Return Nothing
                End If
            Else
                IoFile.Copy(sAbsoluteFilepath, sDestinationFile, True)
                IoFile.SetAttributes(sDestinationFile, FileAttributes.Normal)
                Return sDestinationFile
            End If
        End Function


        ''' <summary>
        ''' Gibt den Zeitstempel als DateTime zurück.
        ''' </summary>
        ''' <param name="sFilename">Dateiname.</param>
        ''' <returns>Zeitstempel als DateTime.</returns>
        Friend Overridable Function GetLastWriteTimeUtc(sFilename As String) As DateTime Implements IDataSourceFileSystem.GetLastWriteTimeUtc

            ' An explicit version is read directly; a root archive name resolves to its newest
            ' version.
            Dim sAbsoluteFilepath As String = GetFilePath(sFilename, , True)
            If IstImArchiv(sFilename) Then
                If IsArchiveFileANewerVersion(sAbsoluteFilepath) Then
                    Return IoFile.GetLastWriteTimeUtc(sAbsoluteFilepath)
                Else
                    Dim sLTV As String = GetDescOrderedFileVersionsFromAR(sAbsoluteFilepath)?.FirstOrDefault()
                    Return IoFile.GetLastWriteTimeUtc(sLTV)
                End If
            Else
                Return IoFile.GetLastWriteTimeUtc(sAbsoluteFilepath)
            End If
        End Function


        ''' <summary>
        ''' A root archive name counts as existing when its folder exists and any version, the root
        ''' file included, is present.
        ''' </summary>
        Friend Overridable Function FileExists(sFilename As String) As Boolean Implements IDataSourceFileSystem.FileExists
            Dim sAbsoluteFilepath As String = GetFilePath(sFilename, , True)
            If IstImArchiv(sFilename) Then
                If IsArchiveFileANewerVersion(sAbsoluteFilepath) Then
                    Return IoFile.Exists(sAbsoluteFilepath)
                Else
                    Return IoDirectory.Exists(Path.GetDirectoryName(sAbsoluteFilepath)) AndAlso
                           GetDescOrderedFileVersionsFromAR(sAbsoluteFilepath).Any
                End If
            Else
                Return IoFile.Exists(sAbsoluteFilepath)
            End If
        End Function

        ''' <summary>
        ''' Löscht Datei inklusive Exceptions
        ''' </summary>
        ''' <param name="sFile"></param>
        Friend Overridable Sub DeleteFile(sFile As String) Implements IDataSourceFileSystem.DeleteFile
            ' Errors are reported and passed on to the caller.
            Trace(oTrace, XPtraceSysDebug.xpDebugFuncIn, "DeleteFile", sFile)
            Try
                IoFile.Delete(sFile)
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Throw ex
            Finally
                Trace(oTrace, XPtraceSysDebug.xpDebugFuncOut, "DeleteFile")
            End Try

        End Sub

        Friend Overridable Sub TryDeleteFile(sFile As String)
            Trace(oTrace, XPtraceSysDebug.xpDebugFuncIn, "TryDeleteFile", sFile)
            Try
                IoFile.Delete(sFile)
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
                Throw ex
            Finally
                Trace(oTrace, XPtraceSysDebug.xpDebugFuncOut, "TryDeleteFile")
            End Try
        End Sub

        ''' <summary>
        ''' An empty or missing user list queries with user -1; otherwise each user is queried into
        ''' the same RetList and the counts are added.
        ''' </summary>
        Friend Overridable Function QueryDocumentsEPostkorb(userIds As IEnumerable(Of Short), akte As Aktennummer, SBFilter() As String, dateFrom As Date?, dateTo As Date?, RetList As DMSDocumentListBase) As Integer
            If userIds.IsNullOrEmpty Then
                Return QueryDocumentsEPostkorb(-1S, akte, SBFilter, dateFrom, dateTo, RetList)
            Else
                Dim cnt As Integer = 0
                For Each UserId As Short In userIds
                    cnt += QueryDocumentsEPostkorb(UserId, akte, SBFilter, dateFrom, dateTo, RetList)
                Next
                Return cnt
            End If

        End Function

        Friend Overridable ReadOnly Property DivOP As String
            Get
                Return "\"
            End Get
        End Property

        Friend Overridable ReadOnly Property ModOP As String
            Get
                Return "MOD"
            End Get
        End Property

        Friend Overridable Function QueryDocumentsByUser(benutzer() As Integer, RetList As DMSDocumentListBase) As Integer
            ' The base class has no storage for these queries; unless a derived data source
            ' overrides them, they throw NotImplementedException or NotSupportedException, or
            ' return 0, Nothing or empty results.
            Throw New NotImplementedException("Die Methode ""Function QueryDocuments(ByVal benutzer() As Integer, ByVal RetList As DMSDocumentListBase) As Integer"" ist nicht imeplementiert")
        End Function

        ''' <summary>
        ''' Query Webakte specific documents
        ''' </summary>
        ''' <param name="AnWebAkte">Include documents linked to webakte</param>
        ''' <param name="VonWebAkte">Include documents from webakte</param>
        ''' <param name="AnRechtsschutz">Include documents linked to rechtsschutz</param>
        ''' <param name="AnKfzVersicherung">Include documents linked to kfz versicherung</param>
        ''' <param name="RetList"></param>
        ''' <returns></returns>
        Friend Overridable Function QueryDocumentsWebAkte(documentDateFrom As Date, documentDateTo As Date, AnWebAkte As Boolean, VonWebAkte As Boolean, AnRechtsschutz As Boolean, AnKfzVersicherung As Boolean, RetList As DMSDocumentListBase) As Integer
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Queries summary of new documents per akte for a given user in epostkorb.
        ''' </summary>
        Friend Overridable Function QueryPostkorbSummaryForUser(UserIds As IEnumerable(Of Short)) As IEnumerable(Of EPKUser4AkteResultItem)
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Queries new documents in epostkorb
        ''' </summary>
        Friend Overridable Function QueryPostkorbUser(UserIds As IEnumerable(Of Short)) As IEnumerable(Of Short)
            Throw New NotSupportedException()
        End Function

        Friend Overridable Function QueryDocuments(documentDateFrom As Date, documentDateTo As Date, quellen() As DMSDocument.EnumQuelle, SBFilter() As String, RetList As DMSDocumentListBase) As Integer
            Throw New NotSupportedException()
        End Function

        Friend Overridable Function QuerySBsFromAllDocuments() As String()
            Throw New NotSupportedException()
        End Function

        Friend Overridable Function QueryDMSDocumentRecordIDFromForeignKey(foreignKey As String) As Integer
            Return 0
        End Function


        Friend Overridable Function QueryCaseFilesWithVertrauensstellung() As IEnumerable(Of Aktennummer)
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Prüft ob es in der Akte Dokumente mit Vertrauensstellung gibt.
        ''' </summary>
        ''' <param name="cAkte">Akte</param>
        ''' <returns>True if found</returns>
        Friend Overridable Function HasCaseFilesAnyDocWithVertrauensstellung(cAkte As Aktennummer) As Boolean
            Throw New NotSupportedException()
        End Function
        ''' <summary>
        ''' Sucht alle Dokumente der Akte, welche mit Vertrauensstellung markiert sind.
        ''' </summary>
        ''' <param name="cAkte"></param>
        ''' <returns>Liste der Documents</returns>
        Friend Overridable Function QueryDocsWithVertrauensstellung(cAkte As Aktennummer) As List(Of DMSDocumentFields)
            Throw New NotSupportedException()
        End Function


        Friend Overridable Function CountEATreeEntries() As Integer
            Return 0
        End Function

        Friend Overridable Function GetEATreeTopNEntry(iTopN As Integer, iMinNodeID As Integer) As EATreeNodeItemCollection
            Return Nothing
        End Function

        ''' <summary>
        ''' A root folder ID (beginning A\) stands for a whole Akte: all its documents are queried
        ''' and deleted with deleteMode, then the folder tree below the Akte is removed. Any other
        ''' ID deletes that folder's documents and subfolders recursively and then the folder
        ''' itself.
        ''' </summary>
        Friend Overridable Sub DeleteFolderWithAllContents(folderID As String, deleteMode As DMSDocument.DeleteMode)
            If IsRootFolder(folderID) Then
                Dim cAkte As Aktennummer = GetAktennummerFromRootFolderID(folderID)
                Using CurrentList As New DMSDocumentList(Me)
                    If QueryDocuments(Nothing, cAkte, Nothing, 0, CurrentList) > 0 Then
                        CurrentList.Delete(deleteMode)
                    End If
                End Using
                DeleteSubFolders(New DMSDocumentFolder(Me, cAkte))
            Else
                DeleteSubFoldersAndDocuments(New DMSDocumentFolder(Me, folderID), deleteMode)
            End If
        End Sub

        ''' <summary>
        ''' Löscht abhängig von deleteMode die Dokumente im Ordner und seinen Unterordnern
        ''' </summary>
        ''' <param name="folder"></param>
        ''' <param name="deleteMode"></param>
        Protected Overridable Sub DeleteSubFoldersAndDocuments(folder As DMSDocumentFolder, deleteMode As DMSDocument.DeleteMode)
            ' Depth first: the folder's own documents go first, then each subfolder recursively,
            ' and the folder is deleted after all its children.
            Dim SubDocuments As IEnumerable(Of DMSDocumentFields) = folder.GetDocuments(Me)
            If Not SubDocuments.IsNullOrEmpty() Then
                Using Documentlist As New DMSDocumentList(Me)
                    Documentlist.AddRange(SubDocuments)
                    Documentlist.Delete(deleteMode)
                End Using
            End If

            'all subfolders
            Dim Subfolders As DMSDocumentFolderCollection = folder.GetChildren(Me)
            If Not Subfolders.IsNullOrEmpty() Then
                For Each Subfolder As DMSDocumentFolder In Subfolders
                    DeleteSubFoldersAndDocuments(Subfolder, deleteMode)
                Next
            End If
            DeleteFolder(folder.ID)
        End Sub

        ''' <summary>
        ''' Removes folders only, children before parents; documents are not touched.
        ''' </summary>
        Protected Overridable Sub DeleteSubFolders(folder As DMSDocumentFolder)
            Dim Subfolders As DMSDocumentFolderCollection = folder.GetChildren(Me)
            If Not Subfolders.IsNullOrEmpty() Then
                For Each Subfolder As DMSDocumentFolder In Subfolders
                    DeleteSubFolders(Subfolder)
                Next
            End If
            DeleteFolder(folder.ID)
        End Sub

        ''' <summary>
        ''' Builds A\&lt;pool&gt;\&lt;Jahrgang4&gt;\&lt;Nummer&gt;\&lt;UnterAkte&gt; from sPool with
        ''' backslashes removed and lower-cased; for a user Akte the year part is the fixed 3050,
        ''' which GetAktennummerFromRootFolderID maps back to 2050. Pool ab, Nummer 42, UnterAkte 1
        ''' of a user Akte give A\ab\3050\42\1.
        ''' </summary>
        Friend Overridable Function sAkteToParentNodeID(Akte As Aktennummer) As String

            Dim sPoolShort As String = RANoNothing(sPool).Replace("\", "").TrimStart().ToLower()

            If Akte.IstBenutzerAkte Then
                Return "A\" & sPoolShort & "\" & "3050\" & Akte.Nummer.ToString & "\" & Akte.UnterAkte.ToString
            Else
                Return "A\" & sPoolShort & "\" & Akte.Jahrgang4.ToString & "\" & Akte.Nummer.ToString & "\" & Akte.UnterAkte.ToString
            End If
        End Function

        ''' <summary>
        ''' Nothing is treated as an empty ID and is not a root folder.
        ''' </summary>
        Friend Overridable Function IsRootFolder(folderID As String) As Boolean
            Return RANoNothing(folderID).StartsWith("A\")
        End Function

        Friend Overridable Function CreateFolder(parentFolder As DMSDocumentFolder, name As String, folderID As String) As DMSDocumentFolder
            Throw New RADMSException("Diese Datenquelle unterstützt keine Erstellung eines Ordners mit einer vorgegebenen ID.")
        End Function

        'Gibt die Akte für einen Ordner zurück
        Friend Overridable Function GetFolderAktennummer(folderID As String) As Aktennummer
            ' Walks up through GetParentFolderID until a root folder ID is reached and decodes the
            ' Akte from it; Nothing when the chain ends without a root.
            Dim parentFolderID As String = folderID
            While Not String.IsNullOrEmpty(parentFolderID)
                If IsRootFolder(parentFolderID) Then
                    Return GetAktennummerFromRootFolderID(parentFolderID)
                Else
                    parentFolderID = GetParentFolderID(parentFolderID)
                End If
            End While
            Return Nothing
        End Function

        Friend Overridable Function SubFolderExists(folderID As String) As Boolean
            Throw New NotImplementedException("FolderExists")

        End Function

        ''' <summary>
        ''' Entzieht allen zugeordneten Benutzern den Zugriff auf die WebAkte.
        ''' </summary>
        ''' <param name="WebAkteID">WebAkteID</param>
        ''' <returns>True/False</returns>
        Friend Function WebAkteDelete(WebAkteID As WebAkte.CWebAkteID) As Boolean
            ' Revokes access for each assigned user but leaves the WebAkte itself; returns True
            ' whenever a user collection was returned, even an empty one, and False otherwise.
            Dim zugeordneteBenutzer = WebAkteGetWebAkteUserAccess(WebAkteID)
            If zugeordneteBenutzer IsNot Nothing Then
                For Each webakteUser As WebAkteUser In zugeordneteBenutzer
                    WebAkteDeleteWebAkteAccess(WebAkteID, webakteUser)
                Next
                Return True
            End If
            Return False
        End Function

#Region "WebAkte Allgemein"
        ''' <summary>
        ''' Impliziert, ob es einen WebakteZugriff gibt.
        ''' </summary>
        ''' <value></value>
        ''' <returns>True/False</returns>
        Friend Overridable ReadOnly Property SupportsWebAkte As Boolean
            Get
                Return False
            End Get
        End Property
#End Region

        ''' <summary>
        ''' No-ops in the base class; overrides can load Verfügungen and Notizen into the documents.
        ''' </summary>
        Friend Overridable Sub QueryVerfuegungen(doclist As IEnumerable(Of DMSDocumentFields))

        End Sub

        Friend Overridable Sub QueryVerfuegungen(doclist As IEnumerable(Of DMSDocumentFields), vTypes As DMSDocumentVefuegungFields.EnumType(), isCompleted As Boolean?)

        End Sub

        Friend Overridable Sub QueryNotizen(doclist As IEnumerable(Of DMSDocumentFields))

        End Sub

        ''' <summary>
        ''' Wird aufgerufen, wenn beim Speichern einer Verfügung eine weitere Verfügung am Dokument gefunden wird.
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <param name="savingVerf"></param>
        ''' <param name="foundVerf"></param>
        Friend Overridable Sub SaveVerfuegungPostkorbCollision(doc As DMSDocument, savingVerf As DMSDocumentVerfuegung, foundVerf As DMSDocumentVerfuegung)
            ' Default resolution deletes the Verfügung already on the document, so the one being
            ' saved replaces it.
            foundVerf.Delete()
        End Sub

        ''' <summary>
        ''' The base stores nothing and returns 0.
        ''' </summary>
        Friend Overridable Function SimpleSaveVerfuegung(verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Return 0
        End Function

        ''' <summary>
        ''' Saves a Verfügung and keeps the document's open-task state in line with all Verfügungen
        ''' and Postkorb entries attached to it. Stored entries are loaded for existing documents
        ''' and compared with the one being saved; then HatUnerledigteVerfugungen and BenPostfach
        ''' are updated, the entry is written through SimpleSaveVerfuegung and the document saved if
        ''' it changed. Returns the entry's RecordID.
        ''' </summary>
        Friend Overridable Function SaveVerfuegung(verfuegung As DMSDocumentVerfuegung, doc As DMSDocument) As Integer
            Dim currentVerf As DMSDocumentVerfuegung = verfuegung
            Dim finishedVerfCount As Int32 = 0
            ' Counts start at 1 for the entry being saved; every stored entry with another
            ' RecordID adds one, and finished entries add to finishedVerfCount.
            Dim VerfCount As Int32 = 1
            Dim hatUnerledigteVerfugungen As Boolean

            Try

                ' Loading errors are only reported, so saving continues with whatever the
                ' collection holds.
                If Not doc.IsANewRecord Then
                    If doc.VerfuegungCollection.IsNullOrEmpty() Then
                        doc.QueryVerfuegungen()
                    End If
                End If

            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try

            If Not doc.VerfuegungCollection.IsNullOrEmpty() Then
                For Each SavedVerf As DMSDocumentVefuegungFields In doc.VerfuegungCollection
                    ' One Verfügung per document: a new one (RecordID 0) takes over the RecordID
                    ' of the stored one and overwrites it instead of adding a second, while a
                    ' stored one with a different RecordID goes to
                    ' SaveVerfuegungPostkorbCollision.
                    If currentVerf.Type = DMSDocumentVefuegungFields.EnumType.Verfügung Then
                        If SavedVerf.Type = DMSDocumentVefuegungFields.EnumType.Verfügung Then
                            If currentVerf.RecordID <> 0 Then
                                If SavedVerf.RecordID <> currentVerf.RecordID Then
                                    'Existierende Verfügung an einen Benutzer.
                                    Using clsFoundVerf As New DMSDocumentVerfuegung(Me, SavedVerf)
                                        SaveVerfuegungPostkorbCollision(doc, verfuegung, clsFoundVerf)
                                    End Using
                                End If
                            Else
                                currentVerf.RecordID = SavedVerf.RecordID
                            End If
                        End If
                    ElseIf SavedVerf.Type = DMSDocumentVefuegungFields.EnumType.Postkorb And SavedVerf.Erledigt = False Then
                        'Neue Verfügung an einen Benutzer. Alte EPK anderer Benutzer erledigen.
                        Using clsFoundVerf As New DMSDocumentVerfuegung(Me, SavedVerf)
                            ' When the entry being saved is not a Verfügung, every open Postkorb
                            ' entry already on the document is marked done and saved.
                            clsFoundVerf.Erledigt = True
                            finishedVerfCount += 1
                            clsFoundVerf.Save(doc, False)

                        End Using

                    End If
                    If SavedVerf.RecordID <> currentVerf.RecordID Then
                        VerfCount += 1
                        If SavedVerf.Erledigt Then finishedVerfCount += 1
                    End If
                Next
            End If

            If currentVerf.Erledigt Then
                finishedVerfCount += 1
            Else
                If currentVerf.Type <> DMSDocumentVefuegungFields.EnumType.Verfügung Then
                    doc.BenPostfach = -2 'Kennzeichen für EPostkorb
                End If
            End If
            ' Saving an open entry while two others are stored, one of them done, gives VerfCount
            ' 3 and finishedVerfCount 1, so open tasks remain; only when the flag changes to False
            ' is BenPostfach reset to -1.
            hatUnerledigteVerfugungen = finishedVerfCount < VerfCount
            If doc.HatUnerledigteVerfugungen <> hatUnerledigteVerfugungen Then
                doc.HatUnerledigteVerfugungen = hatUnerledigteVerfugungen
                If Not hatUnerledigteVerfugungen Then
                    'Keine zugeordneten Postkörbe mehr, wenn keine Verfügungen
                    doc.BenPostfach = -1
                End If
            End If

            SimpleSaveVerfuegung(verfuegung, doc)

            ' In the base class UpdateDocumentVerfügungStatus saves the document, so the changes
            ' made above are persisted only when IsDirty reports them.
            If doc.IsDirty Then
                UpdateDocumentVerfügungStatus(doc)
            End If

            currentVerf = Nothing

            ' Change flags are cleared last, after the entry and the document have been written.
            verfuegung.Changed = False
            verfuegung.TextChanged = False
            Return verfuegung.RecordID
        End Function

        ''' <summary>
        ''' Aktualisiert EShowPic und Status
        ''' </summary>
        ''' <param name="doc"></param>
        Friend Overridable Sub UpdateDocumentVerfügungStatus(doc As DMSDocument)
            doc.Save()
        End Sub

        ''' <summary>
        ''' Deletion is only a flag plus a notification; the base DataChangedListener is Nothing, so
        ''' here only Changed is reset.
        ''' </summary>
        Friend Overridable Sub DeleteNotiz(notiz As DMSDocumentNotiz, doc As DMSDocument)
            notiz.IsDeleted = True
            If DataChangedListener IsNot Nothing Then DataChangedListener.NotizChanged(Me, doc, notiz)
            notiz.Changed = False
        End Sub

        ''' <summary>
        ''' Same pattern as DeleteNotiz: flag, notify if a listener exists, clear Changed.
        ''' </summary>
        Friend Overridable Sub DeleteVerfuegung(verfuegung As DMSDocumentVerfuegung, doc As DMSDocument)
            verfuegung.IsDeleted = True
            If DataChangedListener IsNot Nothing Then DataChangedListener.VerfuegungChanged(Me, doc, verfuegung)
            verfuegung.Changed = False
        End Sub

        ''' <summary>
        ''' Liefert die Datensatznummern der Dokumente im EPostkorb eines Benutzers.
        ''' </summary>
        ''' <param name="benutzerNummer"></param>
        Friend Overridable Function QueryEPostkorbDSNrOnly(benutzerNummer As Short, akte As Aktennummer, SBFilter() As String, dateFrom As Date?, dateTo As Date?) As HashSet(Of Integer)
            Return Nothing
        End Function

        ''' <summary>
        ''' Liefert eine Liste der Postkorb und Dokument Verfügungsbeteiligten Benutzer
        ''' </summary>
        ''' <param name="akte">Akte.</param>
        ''' <returns>List of short.</returns>
        Friend Overridable Function QueryPostkorbUserForAkte(akte As Aktennummer) As List(Of EPKUser4AkteResultItem)
            Return Nothing
        End Function


        ''' <summary>
        ''' Reconciles the stored list of new EPostkorb documents with the documents the data source
        ''' still reports for that user; returns True only when entries were dropped and the info
        ''' was saved.
        ''' </summary>
        Protected Overridable Function checkEPKInfoConsitency(epkinfo As PostkrobInfo) As Boolean

            Dim bRes As Boolean = False
            If epkinfo Is Nothing OrElse epkinfo.NewDocumentsRecordIDs Is Nothing Then
                Return False
            End If

            ' The check is switched off when the RADat setting contains x2 or the data source
            ' property EPKInfo is NoCheck; both return False without touching the info.
            If RARuntime.Instance.RADat(684).Contains("x2") Then Return False

            Dim Property_EPKInfo As String = CStr(GetProperty("EPKInfo"))
            If Not String.IsNullOrEmpty(Property_EPKInfo) AndAlso Property_EPKInfo = "NoCheck" Then
                Return False
            End If

            ' Keeps only IDs still reported for the user, in their original order: of 5 stored IDs
            ' with 3 still present, those 3 remain; the counts differ, so the reduced info is
            ' saved and True returned.
            Dim AllEPostkorbNewDocumentIDs As HashSet(Of Integer) = QueryEPostkorbDSNrOnly(epkinfo.UserID, Nothing, Nothing, Nothing, Nothing)
            Dim EPostkorbNewDocumentIDs As New List(Of Integer)
            For Each id As Integer In epkinfo.NewDocumentsRecordIDs
                If AllEPostkorbNewDocumentIDs.Contains(id) Then EPostkorbNewDocumentIDs.Add(id)
            Next

            bRes = EPostkorbNewDocumentIDs.Count <> epkinfo.NewDocumentsRecordIDs.Count

            epkinfo.NewDocumentsRecordIDs.Clear()
            epkinfo.NewDocumentsRecordIDs = Nothing
            epkinfo.NewDocumentsRecordIDs = EPostkorbNewDocumentIDs
            If bRes Then SavePostkorbInfo(epkinfo)

            EPostkorbNewDocumentIDs = Nothing
            Return bRes

        End Function

        ''' <summary>
        ''' The file lives in &lt;DMSArchivPath&gt;\&lt;archive folder&gt;\EPostkorb, which is
        ''' created if missing, and is named EPKInfo plus the three-digit user ID and the short
        ''' pool: user 7 in pool ab gives EPKInfo007ab.
        ''' </summary>
        Friend Function GetPostkorbInfoFile(userID As Short) As FileInfo
            Dim d As String = StringExtensions.CombinePath(StringExtensions.CombinePath(DMSArchivPath, ArchivFilesRelativeSubDir), "EPostkorb")
            If Not IO.Directory.Exists(d) Then IO.Directory.CreateDirectory(d)

            Dim sPoolShort As String = RANoNothing(sPool).Replace("\", "").Trim()

            Return New FileInfo(StringExtensions.CombinePath(d, String.Format("EPKInfo{0:000}{1}", userID, sPoolShort)))
        End Function


        ''' <summary>
        ''' The lock name contains only the user ID, not the pool.
        ''' </summary>
        Private Shared Function _getPostkorbInfoLockFileName(userID As Integer) As String
            Return String.Format(".~postkorbinfo-{0}~.lck", userID)
        End Function


        ''' <summary>
        ''' Deserialized infos keyed by full file path, each with the file's LastWriteTime at load;
        ''' a different timestamp invalidates the entry.
        ''' </summary>
        Private _postkorbInfoCache As New Dictionary(Of String, Tuple(Of DateTime, PostkrobInfo))
        ''' <summary>
        ''' Returns the cached info while the file's timestamp is unchanged, otherwise reloads and
        ''' re-caches it; both paths run the consistency check, which may save and thereby change
        ''' the timestamp. A missing file yields a new empty info that is not cached; a
        ''' deserialization error is reported and Nothing is returned.
        ''' </summary>
        Public Overridable Function QueryPostkorbInfo(userID As Short) As PostkrobInfo
            Dim PostkorbInfoFile As FileInfo = GetPostkorbInfoFile(userID)
            Dim kvp = _postkorbInfoCache.FirstOrDefault(Function(item) item.Key.Equals(PostkorbInfoFile.FullName))
            If Not String.IsNullOrEmpty(kvp.Key) AndAlso kvp.Value.Item1 = PostkorbInfoFile.LastWriteTime Then
                checkEPKInfoConsitency(kvp.Value.Item2)
                Return kvp.Value.Item2
            Else
                Dim FileName As String = PostkorbInfoFile.FullName
                Dim epki As PostkrobInfo = Nothing
                If IO.File.Exists(FileName) Then
                    Try
                        epki = XMLFileSerialization.DeserializeType(Of PostkrobInfo)(FileName)
                        checkEPKInfoConsitency(epki)
                        If Not String.IsNullOrEmpty(kvp.Key) Then _postkorbInfoCache.Remove(kvp.Key)
                        _postkorbInfoCache.Add(PostkorbInfoFile.FullName, New Tuple(Of DateTime, PostkrobInfo)(PostkorbInfoFile.LastWriteTime, epki))
                    Catch ex As Exception
                        Tools.ErrorMessage(ex)
                    End Try
                Else
                    'Neue EPostkorbInfo
                    epki = New PostkrobInfo
                    epki.UserID = userID
                    epki.NewDocumentsRecordIDs = New List(Of Integer)
                End If
                Return epki
            End If

        End Function


        ''' <summary>
        ''' Serialises the info while holding the per-user lock obtained with flck.Lock(15);
        ''' serialization errors are only reported. If the lock is not obtained, a RADMSException
        ''' naming the lock file is thrown.
        ''' </summary>
        Public Overridable Sub SavePostkorbInfo(pi As PostkrobInfo)
            Dim LockFileName As String = _getPostkorbInfoLockFileName(pi.UserID)
            Using flck As FileLock = Factories.CreateFileLock(LockFileName)
                If flck.Lock(15) Then

                    Try
                        Dim FileName As String = GetPostkorbInfoFile(pi.UserID).FullName
                        XMLFileSerialization.SerializeType(pi, FileName)
                    Catch ex As Exception
                        Tools.ErrorMessage(ex)
                    End Try
                    flck.Unlock()
                Else
                    Try
                        Dim sLockInfo As String = flck.LockInfo
                        If String.IsNullOrEmpty(sLockInfo) Then
                            sLockInfo = "<Unbekannt>"
                        End If
                        Throw New RADMSException(String.Format("Sperrdatei {0} ist z.Z. durch {1} gesperrt", LockFileName, sLockInfo))
                    Catch ex As Exception
                        Throw New RADMSException(String.Format("Sperrdatei {0} konnte nicht gesperrt werden: {1}", LockFileName, ex))
                    End Try
                End If
            End Using


        End Sub

#Region "Shared"
        Public Shared Function CreateNewDefaultDataSource(aktenNr As Aktennummer) As DMSDocumentDataSourceBase
            Return CreateNewDataSource(aktenNr, DataSourceModel.Auto, Nothing, Nothing)
        End Function

        Public Shared Function CreateNewDataSource(aktenNr As Aktennummer, model As DataSourceModel) As DMSDocumentDataSourceBase
            Return CreateNewDataSource(aktenNr, model, Nothing, Nothing)
        End Function

        Public Shared Function CreateNewDataSource(aktenNr As Aktennummer, model As DataSourceModel, dmsArchivPath As String) As DMSDocumentDataSourceBase
            Return CreateNewDataSource(aktenNr, model, dmsArchivPath, Nothing)
        End Function

        ''' <summary>
        ''' The source is created for the Akte's pool, and assigning Aktennummer afterwards sets
        ''' PoolPath again from that Akte.
        ''' </summary>
        Public Shared Function CreateNewDataSource(aktenNr As Aktennummer, model As DataSourceModel, dmsArchivPath As String, datPath As String) As DMSDocumentDataSourceBase
            Dim ret As DMSDocumentDataSourceBase = CreateNewDataSource(model, dmsArchivPath, aktenNr.PoolPath, datPath)
            ret.Aktennummer = aktenNr
            Return ret
        End Function

        Public Shared Function CreateNewDefaultDataSource() As DMSDocumentDataSourceBase
            Return CreateNewDataSource(DataSourceModel.Auto, Nothing, Nothing, Nothing)
        End Function

        Public Shared Function CreateNewDataSource(model As DataSourceModel) As DMSDocumentDataSourceBase
            Return CreateNewDataSource(model, Nothing, Nothing, Nothing)
        End Function

        Public Shared Function CreateNewDataSource(model As DataSourceModel, dmsArchivPath As String) As DMSDocumentDataSourceBase
            Return CreateNewDataSource(model, dmsArchivPath, Nothing, Nothing)
        End Function

        Public Shared Function CreateNewDataSource(model As DataSourceModel, dmsArchivPath As String, poolpath As String) As DMSDocumentDataSourceBase
            Return CreateNewDataSource(model, dmsArchivPath, poolpath, Nothing)
        End Function

        ''' <summary>
        ''' Picks the concrete data source from model and the settings. Auto and Active_Auto choose,
        ''' in this priority, a local EAkte source, a mobile box source (sub user when read-only,
        ''' else main user), the default source when ArchivLW outsourcing is active, and finally SQL
        ''' Server or MDB by bSQLServer. Most other models pick SQL or MDB the same way; an unlisted
        ''' model returns Nothing.
        ''' </summary>
        Public Shared Function CreateNewDataSource(model As DataSourceModel, dmsArchivPath As String, poolpath As String, datPath As String) As DMSDocumentDataSourceBase
            Tools.EA_DeBug(NameOf(DMSDocumentDataSourceBase), "IN CreateNewDataSource()")
            Dim ret As DMSDocumentDataSourceBase = Nothing

            Select Case model
                Case DataSourceModel.Auto, DataSourceModel.Active_Auto
                    If DMSSettings.IstLokaleEAkte Then
                        ret = New DMSDocumentSource_LocalEAkte()
                        If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                    ElseIf Main.Settings.IsMobileBox Then
                        If Main.Settings.IsReadOnlyUser Then
                            ret = New DMSDocumentSource_MobileBoxSubUser()
                        Else
                            ret = New DMSDocumentSource_MobileBoxMainUser()
                        End If
                    ElseIf DMSSettings.IsAuslagerungArchivLWActive Then
                        If Main.Settings.bSQLServer Then
                            ret = New DMSDocumentSource_Default_SQL()
                        Else
                            ret = New DMSDocumentSource_Default_MDB()
                            If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                        End If
                    ElseIf Main.Settings.bSQLServer Then
                        ret = New DMSDocumentSource_SQL()
                    Else
                        ret = New DMSDocumentSource_MDB()
                        If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                    End If
                Case DataSourceModel.MSAccess
                    ret = New DMSDocumentSource_MDB()
                    If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                Case DataSourceModel.GoImport
                    If Main.Settings.bSQLServer Then
                        ret = New DMSDocumentSource_GoExport2SQL()
                    Else
                        ret = New DMSDocumentSource_GoExport2MDB()
                    End If
                    If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                Case DataSourceModel.LocalEAkte
                    ret = New DMSDocumentSource_LocalEAkte()
                    If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                Case DataSourceModel.MSSQLServer
                    ret = New DMSDocumentSource_SQL()
                Case DataSourceModel.XML
                    ret = New DMSDocumentSource_XML()
                Case DataSourceModel.Ablage
                    If Main.Settings.bSQLServer Then
                        ret = New SQLDataSource4Ablage()
                    Else
                        ret = New MDBDataSource4Ablage()
                    End If
                    If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                Case DataSourceModel.Active_4Ablage_Auto
                    If Main.Settings.bSQLServer Then
                        ret = New SQLDataSourceActive4Ablage()
                    Else
                        ret = New MDBActiveDefaultDataSourceWithArchivLW()
                    End If
                    If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                Case DataSourceModel.Active_4Reaktivierung_Auto
                    If Main.Settings.bSQLServer Then
                        ret = New SQLDataSourceActive4Reaktivierung()
                    Else
                        ret = New MDBDataSourceActive4Reaktivierung()
                    End If
                    If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                Case DataSourceModel.MSAccess_ArchivLW
                    ret = New DMSDocumentSource_MDB_ArchivLW()
                Case DataSourceModel.MSSQLServer_ArchivLW
                    ret = New DMSDocumentSource_SQL_ArchivLW()
                Case DataSourceModel.ArchivLW_Auto
                    If Main.Settings.bSQLServer Then
                        ret = New DMSDocumentSource_SQL_ArchivLW()
                    Else
                        ret = New DMSDocumentSource_MDB_ArchivLW()
                    End If
                    If Not String.IsNullOrEmpty(dmsArchivPath) Then ret.DMSArchivPath = dmsArchivPath
                Case DataSourceModel.Source_4FileOutSource_Auto
                    If Main.Settings.bSQLServer Then
                        ret = New SQLDataSourceActive4FileOutSource()
                    Else
                        ret = New MDBDataSourceActive4FileOutSource()
                    End If
                Case DataSourceModel.Target_4FileOutSource_Auto
                    If Main.Settings.bSQLServer Then
                        ret = New SQLDataSource4FileOutSource()
                    Else
                        ret = New MDBDataSource4FileOutSource()
                    End If
                Case DataSourceModel.Source_4FileInSource_Auto
                    If Main.Settings.bSQLServer Then
                        ret = New SQLDataSource4FileInSource()
                    Else
                        ret = New MDBDataSource4FileInSource()
                    End If
                Case DataSourceModel.Target_4FileInSource_Auto
                    If Main.Settings.bSQLServer Then
                        ret = New SQLDataSourceActive4FileInSource()
                    Else
                        ret = New MDBDataSourceActive4FileInSource()
                    End If
            End Select

            ' Arguments that are not Nothing are applied after construction, PoolPath before
            ' DatPath, overriding the constructor defaults; dmsArchivPath is applied here for
            ' every model, and unlike in the Select an empty string counts as given.
            If ret IsNot Nothing Then
                Tools.EA_DeBug(NameOf(DMSDocumentDataSourceBase), "CreateNewDataSource() DatPath setzen")
                If Not poolpath Is Nothing Then
                    ret.PoolPath = poolpath
                End If
                If Not datPath Is Nothing Then
                    ret.DatPath = datPath
                End If
                If Not dmsArchivPath Is Nothing Then
                    ret.DMSArchivPath = dmsArchivPath
                End If
                ' Diagnostics only; any exception they raise is ignored.
                Try
                    Tools.EA_DeBug(NameOf(DMSDocumentDataSourceBase), "CreateNewDataSource() IsMobileBox?", RARuntime.Instance.RAPlatz.IsMobileBox.ToString(), Main.Settings.IsMobileBox.ToString())
                    Tools.EA_DeBug(NameOf(DMSDocumentDataSourceBase), "CreateNewDataSource() IsHauptbenutzer?", RARuntime.Instance.RABenutzer.IsHauptbenutzer.ToString(), (Not Main.Settings.IsReadOnlyUser).ToString())
                    Tools.EA_DeBug(NameOf(DMSDocumentDataSourceBase), "CreateNewDataSource() IsMobileView?", RARuntime.Instance.RAPlatz.IsMobileView.ToString())
                Catch
                End Try
            End If

            Tools.EA_DeBug(NameOf(DMSDocumentDataSourceBase), "OUT CreateNewDataSource()")
            Return ret
        End Function

#End Region

        ''' <summary>
        ''' Creates a same-type source through CreateNewInstance and copies pool, encryption,
        ''' database and server settings. A fulltext engine is cloned only if the new instance has
        ''' none, and the FullTextEngine setter marks it as not owned, so the clone's Dispose leaves
        ''' it alone.
        ''' </summary>
        Friend Overridable Function Clone() As DMSDocumentDataSourceBase
            Dim cln As DMSDocumentDataSourceBase = CreateNewInstance()

            With cln
                .PoolPath = Me.PoolPath
                .UseEncyption = Me.UseEncyption

                If .FullTextEngine Is Nothing AndAlso Me.FullTextEngine IsNot Nothing Then
                    .FullTextEngine = CType(CType(Me.FullTextEngine, ICloneable).Clone(), IFullTextEngine)
                End If

                .DatPath = Me.DatPath
                .DatabaseName = Me.DatabaseName
                .ServerName = Me.ServerName

                ' Only when this instance already has a wrapper; reading ._clsWebAkte on the clone
                ' creates the clone's own wrapper through the lazy getter before the four settings
                ' are copied.
                If Me.m_clsWebAkte IsNot Nothing Then
                    ._clsWebAkte.bCreateArchivCopy = _clsWebAkte.bCreateArchivCopy
                    ._clsWebAkte.bForceMail = _clsWebAkte.bForceMail
                    ._clsWebAkte.lEingangAusgangPic = _clsWebAkte.lEingangAusgangPic
                    ._clsWebAkte.sEmpfaenger = _clsWebAkte.sEmpfaenger

                End If
            End With

            Return cln
        End Function

        ''' <summary>
        ''' Erstellt eine Kopie der aktuellen DataSource im gleichen Tresor.
        ''' </summary>
        ''' <returns>Kopie der DataSource</returns>
        Protected MustOverride Function CreateNewInstance() As DMSDocumentDataSourceBase

        ''' <summary>
        ''' Destruktor
        ''' </summary>
        Protected Overrides Sub Finalize()
            ' Runs only for instances that were never disposed, because Dispose() suppresses
            ' finalization.
            Try
                Dispose(True)
            Finally
                MyBase.Finalize()
            End Try
        End Sub

        ''' <summary>
        ''' Set after the first Dispose call, so later calls do nothing.
        ''' </summary>
        Protected disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Order of release: wait for the async preview thread, dispose collected objects such
            ' as the reservation-marker deleters, release the WebAkte wrapper, then dispose the
            ' fulltext engine only if this instance owns it. Errors from the collected objects are
            ' traced and do not stop the rest.
            If Me.disposedValue = False Then
                If disposing Then
                    If _ThreadCreatePreviewAsync IsNot Nothing Then
                        _ThreadCreatePreviewAsync.Join()
                        _ThreadCreatePreviewAsync = Nothing
                    End If

                    For Each dsp As IDisposable In DisposableObjects
                        Try
                            dsp.Dispose()
                        Catch ex As Exception
                            Tracer.logErr(ex)
                        End Try
                    Next

                    If Not m_clsWebAkte Is Nothing Then
                        m_clsWebAkte.Dispose()
                        m_clsWebAkte = Nothing
                    End If

                    If m_bMyFulltext AndAlso _FulltextEngine IsNot Nothing Then
                        Try
                            Dim tmpDisposable As IDisposable = TryCast(_FulltextEngine, IDisposable)

                            If tmpDisposable IsNot Nothing Then
                                tmpDisposable.Dispose()
                            End If

                            _FulltextEngine = Nothing
                        Catch
                        End Try
                    End If
                End If
            End If

            disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable keyword;
        ' override Dispose(disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            ' Cleanup is done, so the finalizer must not run Dispose again.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Fügt ein Dokument zum Postkorb hinzu.
        ''' </summary>
        ''' <param name="doc">Dokument.</param>
        Friend Overridable Sub AddToPostkorb(doc As DMSDocument)
        End Sub

        ''' <summary>
        ''' Nothing until a derived class or a caller assigns a dictionary.
        ''' </summary>
        Protected _AvailableMaintainanceJobs As Dictionary(Of String, IMaintainanceJob)

        ''' <summary>
        '''  All available maintainance Jobs identified by its identifier/name.
        ''' </summary>
        Public Overridable Property AvailableMaintainanceJobs As Dictionary(Of String, IMaintainanceJob)
            Get
                Return _AvailableMaintainanceJobs
            End Get
            Set(value As Dictionary(Of String, IMaintainanceJob))
                _AvailableMaintainanceJobs = value
            End Set
        End Property

        ''' <summary>
        ''' Answers the engine's cancel query with the application's current stop request.
        ''' </summary>
        Protected Friend Sub _FulltextEngine_CancelLongOperation(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles _FulltextEngine.CancelLongOperation
            e.Cancel = ExternCalls.ShouldStopCurrentOperation(1000)
        End Sub

        Public Overridable Function GetAktennummerFromRootFolderID(folderID As String) As Aktennummer
            Dim tmp As String() = folderID.Split("\"c)
            If tmp.Length = 5 Then
                Dim Jahrgang As Short = StringExtensions.RAToShort(tmp(2), 0S)
                If Jahrgang = 3050 Then Jahrgang = 2050
                Return New Aktennummer(tmp(1), StringExtensions.RAToInteger(tmp(3), 0), Jahrgang, StringExtensions.RAToByte(tmp(4), CByte(0)))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Factory hooks so derived data sources can supply their own field types.
        ''' </summary>
        Friend Overridable Function CreateDMSDocumentFieldsInstance() As DMSDocumentFields
            Return New DMSDocumentFields
        End Function
        Friend Overridable Function CreateDMSDocumentFieldsInstance(ByVal source As DMSDocumentFields) As DMSDocumentFields
            Return New DMSDocumentFields(source)
        End Function

        ''' <summary>
        ''' Returns the intersection of the requested modes and those derived from the document's
        ''' source; nurDokumenteDD is kept only when the document also has a DDNr above 0. A result
        ''' of 0 means the document fits none of the requested modes.
        ''' </summary>
        Public Overridable Function IsOfDMSModes(mode As DMSModes, doc As DMSDocumentFields) As DMSModes
            Dim ret As DMSModes = CType(0, DMSModes)
            Dim docMode As DMSModes = DMSDocumentFields.GetDMSMode(doc.Quelle)

            If mode.Contains(DMSModes.AlleDokumente) AndAlso docMode.Contains(DMSModes.AlleDokumente) Then
                ret = ret Or DMSModes.AlleDokumente
            End If
            If mode.Contains(DMSModes.nurSonstigeDokumente) AndAlso docMode.Contains(DMSModes.nurSonstigeDokumente) Then
                ret = ret Or DMSModes.nurSonstigeDokumente
            End If
            If mode.Contains(DMSModes.nurDokumente) AndAlso docMode.Contains(DMSModes.nurDokumente) Then
                ret = ret Or DMSModes.nurDokumente
            End If

            If mode.Contains(DMSModes.nurDokumenteDD) AndAlso docMode.Contains(DMSModes.nurDokumenteDD) AndAlso doc.DDNr > 0 Then
                ret = ret Or DMSModes.nurDokumenteDD
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Result of GetDMSFilePartsEx: the path classification plus the parts parsed from the file
        ''' name; name fields stay Nothing when the name does not match.
        ''' </summary>
        Friend Structure tFilePartsEx
            Public fp As tFileParts
            Public sfTag As String
            Public sLfdNr As String
            Public sLfdAktenNr As String
            Public sUAkte As String
            Public sJahrgang As String
            Public sSB As String
            Public sfPool As String
            Public sReferat As String
            Public Shared sFilenamePattern As String = _ARFileName_GeneralPattern
        End Structure

#Region "Versioning"

        ''' <summary>
        ''' Extension prefix of numbered versions: doc.pdf, doc.pdf.v#1 and doc.pdf.v#2 form one
        ''' version chain, the root counting as version 0.
        ''' </summary>
        Private Const _VERSIONING_PREFIX As String = ".v#"
        ''' <summary>
        ''' Three two-digit folders for yy\MM\dd, appended to the archive folder by
        ''' ARFileMatchesCurrentPattern.
        ''' </summary>
        Private Shared _regexFilePattern As String = "([0-9]{2,2})\\([0-9]{2,2})\\([0-9]{2,2})\\.*"
        ''' <summary>
        ''' Created once per process, so all temporary archive copies of a process share the suffix
        ''' while those of different processes differ.
        ''' </summary>
        Private Shared _AR_TEMP_COPY_SUFFIX As String = String.Format("~tmp{0}", Guid.NewGuid())
        Private Shared _AR_TEMP_COPY_SUFFIX_PATTERN As String = "~tmp*~"
#End Region

        Friend Overridable Function canCopyFile() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Latest Geaendert value among the Akte's documents; Date.MaxValue when the Akte has none.
        ''' </summary>
        Public Overridable Function GetTimestampOfLastChange(akte As Aktennummer) As DateTime
            Using dl As New DMSDocumentList(Me)
                If dl.QueryDocuments(akte) > 0 Then
                    Return Aggregate item In dl Into Max(item.Geaendert)
                Else
                    Return Date.MaxValue
                End If
            End Using
        End Function

        ''' <summary>
        ''' Twelve digits, a two-digit part and the two-digit year, the shape of names from
        ''' GetNewArchivFile such as 070034900042-01-23; a Jahrgang ending in 07 gives
        ''' [0-9]{12,12}-[0-9]{2,2}-07.*. The path argument is not used by the base implementation.
        ''' </summary>
        Friend Overridable Function GetArchiveFileRegexPatternWithoutExtension(Jahrgang As Integer, path As String) As String Implements IDataSourceFileSystem.GetArchiveFileRegexPatternWithoutExtension
            Return "[0-9]{12,12}-[0-9]{2,2}-" & (Jahrgang Mod 100).ToString("00") & ".*"
        End Function

        ''' <summary>
        ''' Wildcard form of the same name shape: a Jahrgang ending in 07 gives
        ''' ????????????-??-07*.*.
        ''' </summary>
        Public Function GetArchiveFilePattern(Jahrgang As Integer, path As String) As String
            Return String.Format("????????????-??-{0:00}*.*", Jahrgang Mod 100)
        End Function

        Friend Overridable Function GetDateTimeFromFilePath(filepath As String) As Date
            Return GetLastWriteTimeUtc(filepath)
        End Function

#Region "DataChangedListener"
        Friend Overridable ReadOnly Property DataChangedListener As DataChangedListener
            Get
                Return Nothing
            End Get
        End Property
#End Region

#Region "Propertymap"
        ''' <summary>
        ''' SetProperty replaces an existing key; GetProperty returns Nothing for unknown keys.
        ''' checkEPKInfoConsitency reads the key EPKInfo from here.
        ''' </summary>
        Private _propertyDic As New Dictionary(Of String, Object)
        Public Function GetProperty(key As String) As Object
            Dim ret As Object = Nothing
            _propertyDic.TryGetValue(key, ret)
            Return ret
        End Function

        Public Sub SetProperty(key As String, value As Object)
            If _propertyDic.ContainsKey(key) Then _propertyDic.Remove(key)
            _propertyDic.Add(key, value)
        End Sub
#End Region

#Region "SystemLock"
        ''' <summary>
        ''' CreatePreview skips its lock handling when this is Nothing.
        ''' </summary>
        Public Property SystemLock As SystemLock = DMSSystemLock.SharedInstance
#End Region

        ''' <summary>
        ''' Checks the original and current values of Dateiname and then of DateinameDruck and
        ''' returns the first that lies in the archive; new records (RecordID not above 0) give
        ''' Nothing.
        ''' </summary>
        Friend Overridable Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            If doc.RecordID > 0 Then
                For Each arFile As String In {doc._objDateiname.OriginalValue, doc._objDateiname.Value,
                doc._objDateinameDruck.OriginalValue, doc._objDateinameDruck.Value}
                    If Not String.IsNullOrEmpty(arFile) AndAlso IstImArchiv(arFile) Then
                        Return arFile
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Copies an Akte's folders, documents and optionally their files to another data source in
        ''' three stages, and returns the file names that could neither be copied nor were already
        ''' present in the target.
        ''' </summary>
        Public Overridable Function CopyDocumentsToTargetDataSource(targetDataSource As DMSDocumentDataSourceBase, akte As Aktennummer, copyDocumentFilesToo As Boolean) As IEnumerable(Of String)
            Tracer.funcIn("Akte={0}, Source={1}, Target={2}", akte.ToString, Me.ToString, targetDataSource.ToString)
            Dim FilesNotFound As New LinkedList(Of String)

            Me.CopyDocumentsToTargetDataSource_CopyFoldersTo(targetDataSource, akte)
            Dim copiedDocuments As IEnumerable(Of DMSDocumentFields) = Me.CopyDocumentsToTargetDataSource_CopyDocumentsTo(targetDataSource, akte, copyDocumentFilesToo, FilesNotFound)
            'Notizen und Verfügungen erst kopieren wenn alle Dateien, inkl AR
            'kopiert wurden.
            Me.CopyDocumentsToTargetDataSource_CopyVerfNotizTo(targetDataSource, copiedDocuments, FilesNotFound)

            Tracer.funcOut(akte.ToString)
            Return FilesNotFound
        End Function

        Protected Overridable Function CopyDocumentsToTargetDataSource_CopyDocumentsTo(targetDataSource As DMSDocumentDataSourceBase, akte As Aktennummer, copyDocumentFilesToo As Boolean, ByVal FilesNotFound As LinkedList(Of String)) As IEnumerable(Of DMSDocumentFields)

            Dim pea As New ProgressEventArgs()
            Dim OldModeflags As ModeFlagsEnum = Modeflags

            ' Deleted documents and Verfügungen are included while querying; the previous flags
            ' are restored in Finally even if a query fails.
            Modeflags = ModeFlagsEnum.IncludeDeletedDocs Or ModeFlagsEnum.IncludeDeletedVerf
            Using docs As New DMSDocumentList(Me)

                Try
                    docs.QueryDocuments(akte)

                    'Notizen und Verfügung füllen
                    docs.QueryVerfuegungen()
                    docs.QueryNotizen()

                Finally
                    Modeflags = OldModeflags
                End Try

                pea.ProgressMax = docs.Count

                For Each doc As DMSDocumentFields In docs
                    Dim fehlendeDateien As IEnumerable(Of String)
                    pea.DMSDocumentFields = doc
                    pea.InfoText = "Exportiere Dokument"
                    RaiseEvent Progress(Me, pea)
                    ' Cancel is read right after each event, so a handler stops the export before
                    ' the current document is saved.
                    If pea.Cancel Then Exit For
                    ' A DMSDocument bound to the target writes this document's fields there; files
                    ' are handled separately by VerifyDocumentsFilesExistance.
                    Using targetDS As New DMSDocument(targetDataSource, doc)
                        targetDS.Save(False, False, True)
                    End Using
                    fehlendeDateien = Me.VerifyDocumentsFilesExistance(targetDataSource, copyDocumentFilesToo, doc)

                    If Not fehlendeDateien.IsNullOrEmpty() Then
                        For Each f In fehlendeDateien
                            FilesNotFound.AddLast(f)
                        Next
                    End If
                Next

                ' ToArray materialises the documents before Using disposes the list, so the caller
                ' can still enumerate them.
                Return docs.ToArray()

            End Using

        End Function

        Friend Overridable Sub CopyDocumentsToTargetDataSource_CopyVerfNotizTo(targetDataSource As DMSDocumentDataSourceBase, documents As IEnumerable(Of DMSDocumentFields), ByVal FilesNotFound As LinkedList(Of String))
            Dim pea As New ProgressEventArgs()
            ' An event is raised per document and again before its Verfügungen and its Notizen;
            ' Cancel at any of these points ends the whole loop.
            For Each doc As DMSDocumentFields In documents
                pea.DMSDocumentFields = doc
                RaiseEvent Progress(Me, pea)
                If pea.Cancel Then Exit For
                If Not doc.VerfuegungCollection.IsNullOrEmpty Then
                    pea.InfoText = "Exportiere Verfügungen"
                    RaiseEvent Progress(Me, pea)
                    If pea.Cancel Then Exit For
                    For Each verf As DMSDocumentVefuegungFields In doc.VerfuegungCollection
                        Using targetVerf As New DMSDocumentVerfuegung(targetDataSource, verf)
                            targetVerf.Save()
                        End Using
                    Next
                End If
                If Not doc.NotizenCollection.IsNullOrEmpty Then
                    pea.InfoText = "Exportiere Notizen"
                    RaiseEvent Progress(Me, pea)
                    If pea.Cancel Then Exit For
                    For Each notiz As DMSDocumentNotizFields In doc.NotizenCollection
                        Using targetNotiz As New DMSDocumentNotiz(targetDataSource, notiz)
                            targetNotiz.Save()
                        End Using
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' For each of Dateiname and DateinameDruck: the file is copied when copying is requested
        ''' and allowed, the source file is accessible and exists, and the target lacks it;
        ''' otherwise it is reported missing only when the target lacks it. A file already present
        ''' in the target is neither copied nor reported.
        ''' </summary>
        Protected Overridable Function VerifyDocumentsFilesExistance(targetDataSource As DMSDocumentDataSourceBase, copyDocumentFilesToo As Boolean, doc As DMSDocumentFields) As IEnumerable(Of String)
            Dim fehlendeDateien As New LinkedList(Of String)
            Using doc1 As New DMSDocument(Me, doc)

                If Not String.IsNullOrEmpty(doc.Dateiname) Then
                    If copyDocumentFilesToo AndAlso targetDataSource.canCopyFile AndAlso EnsureFileCanBeAccessed(doc.Dateiname) AndAlso FileExists(doc.Dateiname) AndAlso Not targetDataSource.FileExists(doc.Dateiname) Then
                        Dim sfile As String = GetFilePath(doc.Dateiname, doc.PoolPath, True)
                        Dim tfile As String = targetDataSource.GetFilePath(doc.Dateiname, doc.PoolPath, True)
                        RAFileHelper.CopyFile(sfile, tfile)
                    ElseIf Not targetDataSource.FileExists(doc.Dateiname) Then
                        fehlendeDateien.AddLast(doc.Dateiname)
                    End If

                End If
                If Not String.IsNullOrEmpty(doc.DateinameDruck) Then
                    If copyDocumentFilesToo AndAlso targetDataSource.canCopyFile AndAlso EnsureFileCanBeAccessed(doc.DateinameDruck) AndAlso FileExists(doc.DateinameDruck) AndAlso Not targetDataSource.FileExists(doc.DateinameDruck) Then
                        Dim sfile As String = GetFilePath(doc.DateinameDruck, doc.PoolPath, True)
                        Dim tfile As String = targetDataSource.GetFilePath(doc.DateinameDruck, doc.PoolPath, True)
                        RAFileHelper.CopyFile(sfile, tfile)
                    ElseIf Not targetDataSource.FileExists(doc.DateinameDruck) Then
                        fehlendeDateien.AddLast(doc.DateinameDruck)
                    End If

                End If
            End Using
            Return fehlendeDateien
        End Function

        ''' <summary>
        ''' Flattens the Akte's folder tree below the root and writes each folder to the target with
        ''' Update; the Where drops Nothing entries from the flattened sequence.
        ''' </summary>
        Friend Overridable Sub CopyDocumentsToTargetDataSource_CopyFoldersTo(targetDataSource As DMSDocumentDataSourceBase, akte As Aktennummer)
            Dim rootFolder As New DMSDocumentFolder(akte)
            Dim foldersZumSpeichern As DMSDocumentFolderCollection = rootFolder.GetChildren()

            ' Alle Ordner rekursiv speichern.
            Dim foldersToSaveFlat = foldersZumSpeichern.Flatten(Function(parent As DMSDocumentFolder) As IEnumerable(Of DMSDocumentFolder)
                                                                                           Dim children As DMSDocumentFolderCollection = parent.GetChildren()
                                                                                           Return If(children.IsNullOrEmpty(), Nothing, children)
                                                                                       End Function)
            ' Auseinandernehmen der Hierarchie und Zugriff über die geflatete IEnumerable
            Dim foldersToSaveNoRoot = From item In foldersToSaveFlat
                                      Where item IsNot Nothing

            ' Damit Update immer speichert, wird der Änderungsstatus gesetzt
            For Each folder As DMSDocumentFolder In foldersToSaveNoRoot
                Dim parentID As String = folder.ParentID
                folder.ParentID = "######################"
                folder.ParentID = parentID ' Restore ParentID
                folder.Update(targetDataSource)
            Next
        End Sub

        Public Overloads Overrides Function ToString() As String
            Return String.Format("{{{0}: DatPath={1}, PoolPath={2}, Modeflags={3}, DMSArchivPath={4}, UseEncyption={5}}}",
                                 Me.GetType().ToString, DatPath, PoolPath, Modeflags, DMSArchivPath, UseEncyption)
        End Function

#Region "Security"
        Public Property SecurityToken() As Object

        Friend Overridable Function GetDefaultSecurityToken() As Object
            Return Nothing
        End Function

        Friend Overridable Function GetDefaultAdminSecurityToken() As Object
            Return Nothing
        End Function
#End Region

#Region "ConnectionProperties"
        Public Overridable Property DatabaseName As String
        Public Property ServerName As String = Nothing
#End Region

#Region "Cryptor"
        Public Overridable ReadOnly Property Cryptor As IDMSDocumentCryption
            Get
                Return _Cryptor
            End Get
        End Property
        Protected Shared _Cryptor As IDMSDocumentCryption

#End Region

        ''' <summary>
        ''' Tolerance in seconds used by IsFirstDateOlderThanSecond.
        ''' </summary>
        Private Const _MAXDIFF_SECONDS_FOR_FILESLWTIME_ As Double = 30

        ''' <summary>
        ''' Liefert TRUE wenn das erste Datum gleich oder aelter als das zweite ist. Entscheidungstoleranz von 30 Sekunden.
        ''' </summary>
        ''' <param name="firstDate">Das aeltere Datum muss zuerst stehen</param>
        ''' <param name="secondDate">Das neuere Datum muss als zweites stehen</param>
        ''' <returns>TRUE wenn das erste Datum aelter als das zweite ist</returns>
        Friend Function IsFirstDateOlderThanSecond(ByVal firstDate As Date, ByVal secondDate As Date) As Boolean
            ' first may be up to 30 seconds later than secondDate and still count as older or
            ' equal: 20 s later gives -20 ≥ -30, True; 40 s later gives -40, False.
            Using New MySysLock(Me)
                'Siehe auch http://support.microsoft.com/kb/909183
                Return (secondDate - firstDate).TotalSeconds >= -_MAXDIFF_SECONDS_FOR_FILESLWTIME_
            End Using
        End Function


        ''' <summary>
        ''' Liefert TRUE wenn die erste Datei gleich oder aelter als die zweite Datei ist
        ''' </summary>
        ''' <param name="firstFile">Die aeltere Datei muss zuerst stehen</param>
        ''' <param name="secondFile">Die neuere Datei muss als zweites stehen</param>
        ''' <returns>TRUE wenn die erste Datei aelter als die zweite ist</returns>
        Friend Function IsFirstFileOlderThanSecond(ByVal firstFile As String, ByVal secondFile As String) As Boolean
            ' A missing first file counts as older exactly when the second exists, and a missing
            ' second file gives False. Both names are made absolute first, and GetLastWriteTimeUtc
            ' makes archive root names compare their newest versions.
            Using New MySysLock(Me)
                Dim firstFliePath As String = GetFilePath(firstFile, , True)
                Dim secondFilepath As String = GetFilePath(secondFile, , True)

                If Not FileExists(firstFliePath) Then
                    'Die erste Datei ist nicht vorhanden
                    Return FileExists(secondFilepath)
                End If

                If Not FileExists(secondFilepath) Then
                    'Die zweite Datei ist nicht vorhanden. Deshalb ist die erste Datei auch nicht aelter 
                    Return False
                End If

                Dim firstDate As DateTime = GetLastWriteTimeUtc(firstFliePath)
                Dim secondDate As DateTime = GetLastWriteTimeUtc(secondFilepath)

                Return IsFirstDateOlderThanSecond(firstDate, secondDate)
            End Using
        End Function

        Public Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone
        End Function


        ''' <summary>
        ''' Without an engine nothing happens.
        ''' </summary>
        Public Overridable Sub ResetFulltext()
            If FullTextEngine IsNot Nothing Then
                'Volltext löschen
                FullTextEngine.removeFullTextDB(True)
            End If

        End Sub

        Public Overridable ReadOnly Property SupportedFulltextEngine As DMSSettings.VollTextsuche = DMSSettings.VollTextsuche.Keine

        ''' <summary>
        ''' Captures of GetDMSFileParts, read through match.GetValue with an empty default; FileType
        ''' stays Undefined when no pattern matched.
        ''' </summary>
        Friend Structure tFileParts
            Public FileType As DMSFileType
            Public FileRoot As String
            Public RelativePath As String
            Public ShortPool As String
            Public YY As String
            Public MM As String
            Public DD As String
            Public SB As String
        End Structure

        Public Structure tFileTypesAndPatterns

            Public Patterns As IEnumerable(Of String)
            Public FileType As DMSFileType
        End Structure
        Protected Overridable ReadOnly Property FileTypesAndPatterns As List(Of tFileTypesAndPatterns)
            Get
                Return DMSDocumentDataSourceBase._FileTypesAndPatterns
            End Get
        End Property

        ''' <summary>
        ''' Leading separators are removed except for UNC paths, then the type lists are tried in
        ''' order and the first matching pattern fills the result. ar\12\34\56\0100001.pdf gives
        ''' ArchiveFile with empty FileRoot, RelativePath ar\12\34\56\0100001.pdf and YY 12, MM 34,
        ''' DD 56; a UNC path gives ElseFile with the whole path as FileRoot.
        ''' </summary>
        Friend Overloads Function GetDMSFileParts(File As String) As tFileParts
            Dim ret As New tFileParts With {.FileType = DMSFileType.Undefined}
            If String.IsNullOrEmpty(File) Then Return ret
            If Not UNC.IsUNCPath(File) Then File = File.TrimStart(Path.DirectorySeparatorChar)

            For Each typeAndPatterns In FileTypesAndPatterns
                If typeAndPatterns.Patterns.Any(Function(pattern As String)
                                                    Dim match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(File, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                                                    If match.Success Then
                                                        ret.FileType = typeAndPatterns.FileType
                                                        ret.FileRoot = match.GetValue("root", "")
                                                        ret.RelativePath = match.GetValue("relativePath", "")
                                                        ret.ShortPool = match.GetValue("Pool", "")
                                                        ret.YY = match.GetValue("YY", "")
                                                        ret.MM = match.GetValue("MM", "")
                                                        ret.DD = match.GetValue("DD", "")
                                                        ret.SB = match.GetValue("SB", "")
                                                    End If
                                                    Return match.Success
                                                End Function) Then
                    Return ret
                End If
            Next

            Return ret
        End Function

        ''' <summary>
        ''' Adds the parts of the file name alone, parsed with the general archive name pattern:
        ''' 070034900042-01-23~ab~XY~05.pdf gives Tag 07, LfdNr 00349, LfdNrAkte 00042, UAkte 01,
        ''' JahrAkte 23, Pool ab, SB XY, Referat 05. Without a match only fp is filled; an empty
        ''' name returns an empty structure.
        ''' </summary>
        Friend Overloads Function GetDMSFilePartsEx(File As String) As tFilePartsEx
            Dim ret1 As tFilePartsEx
            ret1 = New tFilePartsEx()

            If String.IsNullOrEmpty(File) Then Return ret1

            ret1.fp = GetDMSFileParts(File)
            Dim match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(IO.Path.GetFileName(File), (tFilePartsEx.sFilenamePattern), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If match.Success Then
                With ret1
                    .sfTag = match.GetValue("Tag", "")
                    .sLfdNr = match.GetValue("LfdNr", "")
                    .sLfdAktenNr = match.GetValue("LfdNrAkte", "")
                    .sUAkte = match.GetValue("UAkte", "")
                    .sJahrgang = match.GetValue("JahrAkte", "")
                    .sfPool = match.GetValue("Pool", "")
                    .sSB = match.GetValue("SB", "")
                    .sReferat = match.GetValue("Referat", "")
                End With
            End If

            Return ret1

        End Function


        Public Enum eAktenArchivierungsArt
            None
            LXB
            ArchivLW
        End Enum

        ''' <summary>
        ''' An Akte counts as archived only when it is abgelegt and its EAkte archiving date is not
        ''' before the Ablage date; a GoContainer zip then means LXB, otherwise ArchivLW.
        ''' </summary>
        Public Overridable Function IstAkteArchiviert(AktenNr As Aktennummer) As eAktenArchivierungsArt
            Dim enRes As eAktenArchivierungsArt = eAktenArchivierungsArt.None

            If AktenNr.IstAbgelegt AndAlso AktenNr.clsAkte.dtEAkteArchivierung >= AktenNr.clsAkte.dtAblagedatum Then
                If GoContainerFile.HasZip(Me, AktenNr) Then
                    enRes = eAktenArchivierungsArt.LXB
                Else
                    enRes = eAktenArchivierungsArt.ArchivLW
                End If
            End If

            Return enRes
        End Function

        ''' <summary>
        ''' Length through FileExists and the file wrapper; a missing file gives 0, and
        ''' Convert.ToInt32 raises OverflowException for lengths above Integer.MaxValue.
        ''' </summary>
        Public Overridable Function GetFileLength(absoluteFilePath As String) As Integer
            If FileExists(absoluteFilePath) Then
                Return Convert.ToInt32(IoFile.GetFileSystemInfo(absoluteFilePath).Length)
            Else
                Return 0
            End If
        End Function


        Public Overridable ReadOnly Property SupportsVertrauensStellung As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Write-connection, saving and query operations each concrete data source implements.
        ''' </summary>
        Public MustOverride Function WriteConnectionConnect() As Boolean
        Public MustOverride Sub WriteConnectionDisconnect()
        Public MustOverride Function WriteConnectionIsConnected() As Boolean

        Friend MustOverride Function PrepareForSaving(DMSDocumentFields As DMSDocumentFields) As Boolean
        Friend MustOverride Function SaveDMSFieldValues(DMSDocumentFields As DMSDocumentFields) As Boolean

        Friend MustOverride Function QueryDocuments(ByVal iRecordIDs() As Integer, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function QueryDocumentsFastSearch(options As DocumentsSearchOptions, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function QueryDocuments(ByVal DMSModes As Nullable(Of DMSModes), ByVal cAkte As Aktennummer, files() As String, ByVal firstCount As Integer, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function QueryDeletedDocuments(ByVal firstCount As Integer, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function GetCountUndeletedDocuments(ByVal firstCount As Integer) As Integer
        Friend MustOverride Function QueryDocumentsByCreationDate(ByVal dateFrom As Date, ByVal dateTo As Date, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function QueryDocuments(ByVal folderID As String, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function QueryDocuments(ByVal documentDateFrom As Date, ByVal documentDateTo As Date, ByVal quellen() As DMSDocument.EnumQuelle, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function QueryDocumentsEPostkorb(ByVal benutzerNummer As Short, akte As Aktennummer, SBFilter() As String, dateFrom As Date?, dateTo As Date?, RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function QueryDocumentsDD(ByVal cAkte As Aktennummer, ByVal userNumber As Integer?, ByVal RetList As DMSDocumentListBase) As Integer
        Friend MustOverride Function GetAktenWithDocuments() As List(Of Aktennummer)

#Region "Folder/EATree"
        ' Baum-Knoten auslesen, über Vater-ID
        Friend MustOverride Function GetEATreeNodeItemCollection(ByVal sParentNodeID As String) As EATreeNodeItemCollection
        Friend MustOverride Function CreateFolder(ByVal parentFolder As DMSDocumentFolder, ByVal name As String) As DMSDocumentFolder
        Friend MustOverride Function DeleteFolder(ByVal folderID As String) As Boolean
        Friend MustOverride Function GetParentFolderID(ByVal folderID As String) As String
        Friend MustOverride Function GetFolderName(ByVal folderid As String) As String
        Friend MustOverride Function ChangeFolder(ByVal folder As DMSDocumentFolder) As Boolean
#End Region

#Region "WebAkte"
        ''' <summary>
        ''' Ermittelt die WebAkte einer Akte.
        ''' </summary>
        ''' <param name="AkteNr">Akte</param>
        ''' <returns>WebAkteID</returns>
        Friend MustOverride Function WebAkteGetWebAkte(ByVal AkteNr As Aktennummer) As WebAkte.CWebAkteID

        ''' <summary>
        ''' Ermittelt die Akte einer WebAkte
        ''' </summary>
        ''' <param name="WebAkteID">WebAkteID</param>
        ''' <returns>DMS Aktennummernobjekt</returns>
        Friend MustOverride Function WebAkteGetWebAkte(ByVal WebAkteID As WebAkte.CWebAkteID) As Aktennummer

        ''' <summary>
        ''' Löscht eine WebAkte
        ''' </summary>
        ''' <param name="WebAkteID">WebAkteID</param>
        ''' <returns>bool</returns>
        Friend MustOverride Function WebAkteDeleteWebAkte(ByVal WebAkteID As WebAkte.CWebAkteID) As Boolean

        ''' <summary>
        ''' Entzieht einem Benutzer den Zugriff auf eine WebAkte
        ''' </summary>
        ''' <param name="WebAkteID">WebAkteID</param>
        ''' <param name="User">WebAkteUser</param>
        ''' <returns>True/False</returns>
        Friend MustOverride Function WebAkteDeleteWebAkteAccess(ByVal WebAkteID As WebAkte.CWebAkteID, ByVal User As WebAkteUser) As Boolean

        ''' <summary>
        ''' Ermittelt alle einer WebAkte zugewiesenen Benutzer
        ''' </summary>
        ''' <param name="WebAkteID">WebAkteID</param>
        ''' <returns>Collection von WebAkteUser</returns>
        Friend MustOverride Function WebAkteGetWebAkteUserAccess(ByVal WebAkteID As WebAkte.CWebAkteID) As WebAkteUserCollection

        ''' <summary>
        ''' Ermittelt ob ein DMSDocument in einer WebAkte verbunden ist
        ''' </summary>
        ''' <param name="DMSDocumentRecordID">RecordID</param>
        ''' <returns>True/False</returns>
        Friend MustOverride Function WebAkteIsDMSDocumentInWebAkte(ByVal DMSDocumentRecordID As Integer) As Boolean

        ''' <summary>
        ''' Fügt ein DMSDocument einer WebAkte hinzu. Existiert die WebAkte noch nicht, wird sie angelegt
        ''' </summary>
        ''' <param name="cAkte">DMS Akte</param>
        ''' <param name="cWebAkteID">WebAkteID</param>
        ''' <param name="DMSDocumentRecordID">RecordID</param>
        Friend MustOverride Function WebAkteAddDMSDocument(
                                   ByVal cAkte As Aktennummer,
                                   ByVal cWebAkteID As WebAkte.CWebAkteID,
                                   ByVal DMSDocumentRecordID As Integer,
                                   ByVal lNodeID As Integer,
                                   ByVal sType As String,
                                   ByVal sChilds As String,
                                   ByVal sHeader As String,
                                   ByVal sIsNew As String) As Integer


        ''' <summary>
        ''' Überprüft, ob ein Attachment (Dateianhang) in WebAkte abgelegt wurde
        ''' </summary>
        ''' <param name="DocumentNodeID">DocumentNodeID</param>
        ''' <param name="AttachmentID">AttachmentID</param>
        Friend MustOverride Function WebAkteIsAttachmentInDB(ByVal DocumentNodeID As Integer, ByVal AttachmentID As Integer) As Boolean


        ''' <summary>
        ''' Fügt ein Attachment (Dateianhang) in eine WebAkte ein
        ''' </summary>
        ''' <param name="DocumentNodeID">NodeID des übergeordneten Elements</param>
        ''' <param name="AttachmentID">AttachmentID</param>
        ''' <param name="sFilename">Dateiname des Attachments</param>
        ''' <param name="sContentType">Content Type</param>
        Friend MustOverride Function WebAkteAddAttachmentToDB(ByVal DocumentNodeID As Integer, ByVal AttachmentID As Long, ByVal sFilename As String, ByVal sContentType As String) As Integer

        Friend MustOverride ReadOnly Property WebAkte_Vorhanden() As Boolean

        Friend MustOverride Function DeleteWebAkteAllowed() As Boolean
        Friend MustOverride ReadOnly Property WebAkte_Aktiviert() As Boolean

#End Region

        Friend MustOverride Function SaveNotiz(ByVal notiz As DMSDocumentNotiz) As Integer

        Friend MustOverride ReadOnly Property Supports_FastSearch() As Boolean

#Region "Callback"
        ''' <summary>
        ''' The base data source has no callbacks: CreateCallbackInstance returns Nothing and
        ''' SerializeCallBack does nothing.
        ''' </summary>
        Friend Overridable Function CreateCallbackInstance(sInstanceName As String) As ICallback
            Return Nothing
        End Function

        Friend Overridable Sub SerializeCallBack(callback As ICallback)
        End Sub
#End Region
    End Class
End Namespace
