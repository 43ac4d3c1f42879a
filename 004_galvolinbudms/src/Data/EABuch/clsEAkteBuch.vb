' Tracks and triggers per-file book PDFs, keyed by pool, Akte and DMS folder, entirely through
' marker files in a shared directory tree. A caller writes a .eabreq request file. While the
' request is being worked on, a machine-prefixed .eabreq!ondispatch marker exists, and the
' finished book appears as a PDF in the book directory. getStatus caches a status per key, and
' only refreshStatus updates it; refreshStatus is called from the Friend Overrides onNew and
' onRemove handlers, which parse the key back out of the file name and raise OnStatusChange and
' OnDispatching. Read-only users also mirror requests into an MBox tree, and a separate
' request-for-all file covers all running files at once.
Imports System.Text
Imports galvolin.common.ramain
Imports galvolin.bu.general.Data
Imports galvolin.common.dtos

Namespace Data.EABuch
    ''' <summary>
    ''' Status values used throughout: 0 none, 1 plain request waiting, 2 on-dispatch marker
    ''' present, 3 book file present. When several files exist, the book wins, then the plain
    ''' request, then the marker.
    ''' </summary>
    Public Class clsEAkteBuch
        Inherits clsEABuch

        Const C_CLASSNAME = "clsEAkteBuch"

        ''' <summary>
        ''' Directory layout: book PDFs live in &lt;root&gt;\E-AkteBuch and requests in
        ''' &lt;root&gt;\E-AkteBuch\Requests. The same layout is repeated under the MBox root for
        ''' read-only users.
        ''' </summary>
        Const C_BUCH_SUBDIR = "E-AkteBuch"
        Const C_BUCH_REQ_SUBDIR = "Requests"
        ''' <summary>
        ''' File names are dot-separated tokens that start with this prefix. The parsers below split
        ''' on C_TOKEN_DELIMETER and detect whether a machine name precedes the prefix.
        ''' </summary>
        Const C_BUCH_PREFIX = "rm"
        Const C_BUCH_EXT = ".pdf"
        Const C_REQUEST_EXT = ".eabreq"
        ''' <summary>
        ''' Appended after .eabreq for the marker of a request being dispatched. The parsers remove
        ''' it together with .eabreq, so a request and its marker yield the same key.
        ''' </summary>
        Const C_REQUEST_ON_DISPATCH_SUFFIX = "!ondispatch"
        Const C_TOKEN_DELIMETER = "."c
        ''' <summary>
        ''' Equals C_REQUEST_EXT followed by C_REQUEST_ON_DISPATCH_SUFFIX; the base class sees it
        ''' through TheBuchReqOnDispatchExt.
        ''' </summary>
        Const C_REQUEST_ON_DISPATCH_EXT = ".eabreq!ondispatch"
        ''' <summary>
        ''' Positions of the pool, Akte and folder tokens counted from the prefix token. They shift
        ''' by one when a machine name comes first.
        ''' </summary>
        Const C_KEY_INDEX_1 = 1
        Const C_KEY_INDEX_2 = 2
        Const C_KEY_INDEX_3 = 3
        ''' <summary>
        ''' .eabALLreq does not contain the substring .eabreq, so isYourFile and takeOverFromMBox
        ''' never treat request-for-all files as single requests.
        ''' </summary>
        Const C_REQUEST_ALL_EXT = ".eabALLreq"
        Const C_BUCH_RESET_ALL_PREFIX = "EABuchRESET"
        Const C_REQUEST_ALL_FNAME_ONLY = "!RequestForAll!00"
        ''' <summary>
        ''' Reset variant of the request-for-all name. isRequestFileForReset looks for this whole
        ''' string inside a path.
        ''' </summary>
        Const C_REQUEST_RESET_ALL_FNAME_ONLY = "EABuchRESET" & C_REQUEST_ALL_FNAME_ONLY

        ''' <summary>
        ''' Raised from the file handlers with the status computed by refreshStatus, and only for
        ''' the pool of the current workstation (see raiseOnStatusChange).
        ''' </summary>
        Public Event OnStatusChange(ByVal sender As Object, ByVal sLongPool As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder, ByVal iStatus As Integer)
        ''' <summary>
        ''' bActive is True while this machine has at least one entry in _dicDispatchingQueue.
        ''' </summary>
        Public Event OnDispatching(ByVal sender As Object, ByVal bActive As Boolean)
        ''' <summary>
        ''' iStatus carries the codes of getRequestForAllStatus.
        ''' </summary>
        Public Event OnRequestAllChange(ByVal sender As Object, ByVal iStatus As Integer)

        Private _objStatusDicLock As Object = New Object()
        Private _objDispatchingLock As Object = New Object()

        Public Sub New()
            MyBase.New(C_CLASSNAME)
            init()
        End Sub

        ''' <summary>
        ''' Status per makeKey key. The first getStatus for a key fills the entry from the file
        ''' system, and afterwards only refreshStatus changes it. A cached value can therefore lag
        ''' behind the directory until a handler runs. Access is serialised by locking on the
        ''' dictionary itself.
        ''' </summary>
        Private _dicStatusCache As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

        ''' <summary>
        ''' Keys, in the pool#akte#folder form parsed from file names, of on-dispatch markers
        ''' created by this machine; the value is always 2. Guarded by _objDispatchingLock, and a
        ''' non-empty set means OnDispatching(True).
        ''' </summary>
        Private _dicDispatchingQueue As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

        Friend Shared ReadOnly Property __TheBuchDir__ As String
            Get
                ' Static local: computed on the first call and reused afterwards. A later change
                ' of TheEABuchRootDir is therefore not seen, though an empty result is recomputed
                ' on the next call.
                Static TheBuchDir As String = String.Empty
                If String.IsNullOrEmpty(TheBuchDir) Then
                    TheBuchDir = IO.Path.Combine(TheEABuchRootDir, C_BUCH_SUBDIR)
                End If
                Return TheBuchDir
            End Get
        End Property

        Friend Shared ReadOnly Property __TheBuchExt__ As String
            Get
                Return C_BUCH_EXT
            End Get
        End Property

        Friend Shared ReadOnly Property __TheBuchReqExt__ As String
            Get
                Return C_REQUEST_EXT
            End Get
        End Property

        Friend Shared ReadOnly Property __TheBuchReqOnDispatchExt__ As String
            Get
                Return C_REQUEST_ON_DISPATCH_EXT
            End Get
        End Property

        Friend Shared ReadOnly Property __TheBuchRequestDir__ As String
            Get
                ' Built on __TheBuchDir__ and cached the same way, so both paths reflect the root
                ' as it was on first use.
                Static TheBuchRequestDir As String = String.Empty
                If String.IsNullOrEmpty(TheBuchRequestDir) Then
                    TheBuchRequestDir = IO.Path.Combine(__TheBuchDir__, C_BUCH_REQ_SUBDIR)
                End If
                Return TheBuchRequestDir
            End Get
        End Property

        Friend Shared ReadOnly Property __TheRequestOnDispatchSuffix__ As String
            Get
                Return C_REQUEST_ON_DISPATCH_SUFFIX
            End Get
        End Property

        Friend Shared ReadOnly Property __TheBuchReqAllExt__ As String
            Get
                Return C_REQUEST_ALL_EXT
            End Get
        End Property

        Friend Shared ReadOnly Property __TheBuchDirMBox__ As String
            Get
                ' MBox counterpart of the book directory, used when Main.Settings.IsReadOnlyUser
                ' mirrors requests there; cached like the other directories.
                Static TheBuchDirMBox As String = String.Empty
                If String.IsNullOrEmpty(TheBuchDirMBox) Then
                    TheBuchDirMBox = IO.Path.Combine(TheEABuchRootDirMBox, C_BUCH_SUBDIR)
                End If
                Return TheBuchDirMBox
            End Get
        End Property

        Friend Shared ReadOnly Property __TheBuchRequestDirMBox__ As String
            Get
                Static TheBuchRequestDirMBox As String = String.Empty
                If String.IsNullOrEmpty(TheBuchRequestDirMBox) Then
                    TheBuchRequestDirMBox = IO.Path.Combine(__TheBuchDirMBox__, C_BUCH_REQ_SUBDIR)
                End If
                Return TheBuchRequestDirMBox
            End Get
        End Property

        Friend Shared ReadOnly Property __ThePrefix__ As String
            Get
                Return C_BUCH_PREFIX
            End Get
        End Property

        ''' <summary>
        ''' Returns the folder as an extra token with a leading dot, or an empty string when
        ''' internalFolderFormat yields nothing. Request names without a folder therefore keep just
        ''' prefix, pool and Akte.
        ''' </summary>
        Private Shared Function fileFolderInfoPartIfAny(ByVal dmsFolder As DMSDocumentFolder) As String
            Dim sFolder As String = internalFolderFormat(dmsFolder)
            Dim sResult As String = String.Empty
            If Not String.IsNullOrEmpty(sFolder) Then
                sResult = "." & sFolder
            End If
            Return sResult
        End Function

        ''' <summary>
        ''' Builds the cache key from the internal forms. For example, internal pool X, Akte Y and
        ''' an empty folder text give X#Y#, with a trailing separator. The file-name parsers produce
        ''' the same three-part shape from the tokens of a request or book name.
        ''' </summary>
        Friend Shared Function makeKey(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As String
            Dim sPoolIntern As String = internalPoolName(sPoolName)
            Dim sAkteIntern As String = internalAktenFormat(sAkte)
            Dim sFolder As String = internalFolderFormat(dmsFolder)
            Dim sKey As String = sPoolIntern & "#" & sAkteIntern & "#" & sFolder
            Return sKey
        End Function

        ''' <summary>
        ''' Inverse of makeKey: each token is converted back with the regular... helpers. Keys from
        ''' the builders always have three tokens, possibly with an empty third one, so
        ''' regularFolderFormat is called even when there is no folder part.
        ''' </summary>
        Friend Shared Sub extractKey(ByVal sKey As String, ByRef sRegularPool As String, ByRef sRegularAkte As String, ByRef dmsFolder As DMSDocumentFolder)
            Dim tokens() As String = sKey.Split("#"c)
            sRegularPool = String.Empty
            sRegularAkte = String.Empty
            If tokens.Length > 0 Then
                sRegularPool = regularPoolName(tokens(0))
                ' An empty key, which the parsers return on error, has only one token. tokens(1)
                ' then throws, and the calling handler's catch logs it.
                sRegularAkte = regularAktenFormat(tokens(1))
                dmsFolder = Nothing
                If (tokens.Length > 2) Then dmsFolder = regularFolderFormat(tokens(2))
            End If
        End Sub

        ''' <summary>
        ''' Parses a request or on-dispatch file name into pool#akte#folder, using the raw tokens
        ''' from the name. Example: HOST.rm.P.A.eabreq!ondispatch becomes HOST.rm.P.A; it does not
        ''' start with rm., so iDelta is 1. Tokens 2 and 3 give P and A, and with only four tokens
        ''' the folder is empty, giving P#A#. Too few tokens throw, and the error is logged and
        ''' yields an empty string.
        ''' </summary>
        Friend Shared Function extractKeyFromRequestFile(ByVal sReqFile As String) As String
            Dim sKey As String = String.Empty
            Try
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim sFName As String = System.IO.Path.GetFileName(sReqFile)
                ' Replace removes the text wherever it occurs in the name, not only at the end.
                sFName = sFName.Replace(C_REQUEST_ON_DISPATCH_SUFFIX, String.Empty)
                sFName = sFName.Replace(C_REQUEST_EXT, String.Empty)
                Dim iDelta As Integer = 0
                Dim sSplitted() As String = sFName.Split(C_TOKEN_DELIMETER)
                ' Names written by makeRequestFilename start with the prefix. On-dispatch names
                ' carry the machine name in front, which shifts every index by one.
                If sFName.StartsWith(C_BUCH_PREFIX & C_TOKEN_DELIMETER) Then iDelta = 0 : Else iDelta = 1
                sPool = sSplitted(C_KEY_INDEX_1 + iDelta)
                sAkte = sSplitted(C_KEY_INDEX_2 + iDelta)
                Dim sLastToken As String = String.Empty
                ' The folder token is optional; without it the key ends in an empty third part.
                If sSplitted.Length > C_KEY_INDEX_3 + iDelta Then
                    sLastToken = sSplitted(C_KEY_INDEX_3 + iDelta)
                End If
                sKey = sPool & "#" & sAkte & "#" & sLastToken
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.extractKeyFromRequestFile(): ", ex.Message)
            End Try
            Return sKey
        End Function

        ''' <summary>
        ''' Same parsing for a book PDF name after removing .pdf. The tokens are read at the same
        ''' positions as in extractKeyFromRequestFile, so the name from
        ''' clsEAkteBuchFilenameConvention has to follow that dotted layout.
        ''' </summary>
        Friend Shared Function extractKeyFromBuchFile(ByVal sBuchFile As String) As String
            Dim sKey As String = String.Empty
            Try
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim sFName As String = System.IO.Path.GetFileName(sBuchFile)
                sFName = sFName.Replace(C_BUCH_EXT, String.Empty)
                Dim iDelta As Integer = 0
                Dim sSplitted() As String = sFName.Split(C_TOKEN_DELIMETER)
                If sFName.StartsWith(C_BUCH_PREFIX & C_TOKEN_DELIMETER) Then iDelta = 0 : Else iDelta = 1
                sPool = sSplitted(C_KEY_INDEX_1 + iDelta)
                sAkte = sSplitted(C_KEY_INDEX_2 + iDelta)
                Dim sLastToken As String = String.Empty
                If sSplitted.Length > C_KEY_INDEX_3 + iDelta Then
                    sLastToken = sSplitted(C_KEY_INDEX_3 + iDelta)
                End If
                sKey = sPool & "#" & sAkte & "#" & sLastToken
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.extractKeyFromBuchFile(): ", ex.Message)
            End Try
            Return sKey
        End Function

        ''' <summary>
        ''' Full path of the book PDF inside the book directory. The name itself comes from
        ''' clsEAkteBuchFilenameConvention for the Aktennummer built from pool and Akte.
        ''' </summary>
        Public Shared Function makeFilename(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As String
            Dim sAktenummer As Aktennummer = New Aktennummer(sPoolName, sAkte)
            Dim sFName As String = clsEAkteBuchFilenameConvention.makeFilename(sAktenummer, dmsFolder)
            Return System.IO.Path.Combine(__TheBuchDir__, sFName)
        End Function

        Public Shared Function makeRequestFilename(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As String
            Dim sPoolIntern As String = internalPoolName(sPoolName)
            Dim sAkteIntern As String = internalAktenFormat(sAkte)
            ' Argument 6, the folder part, is placed before argument 5, the extension. This gives,
            ' for example, rm.X.Y.F.eabreq, or rm.X.Y.eabreq when the folder part is empty.
            Dim sFileName As String = String.Format("{0}{1}{2}{3}{4}{6}{5}", __ThePrefix__, C_TOKEN_DELIMETER, sPoolIntern, C_TOKEN_DELIMETER, sAkteIntern, __TheBuchReqExt__, fileFolderInfoPartIfAny(dmsFolder))
            Return System.IO.Path.Combine(__TheBuchRequestDir__, sFileName)
        End Function

        Public Shared Function makeRequestOnDispatchFilename(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As String
            Dim sPoolIntern As String = internalPoolName(sPoolName)
            Dim sAkteIntern As String = internalAktenFormat(sAkte)
            ' Same layout as the request name, but prefixed with this machine's name and ending in
            ' .eabreq!ondispatch, for example HOST.rm.X.Y.F.eabreq!ondispatch. Only markers of the
            ' local machine can be built this way.
            Dim sFileName As String = String.Format("{0}{1}{2}{3}{4}{5}{6}{8}{7}",
                                                    System.Environment.MachineName, C_TOKEN_DELIMETER,
                                                    __ThePrefix__, C_TOKEN_DELIMETER, sPoolIntern, C_TOKEN_DELIMETER,
                                                    sAkteIntern, __TheBuchReqExt__ & C_REQUEST_ON_DISPATCH_SUFFIX,
                                                    fileFolderInfoPartIfAny(dmsFolder))
            Return System.IO.Path.Combine(__TheBuchRequestDir__, sFileName)
        End Function

        Public Shared Function makeRequestOnDispatchNamePattern _
            (ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As String
            Dim sPoolIntern As String = internalPoolName(sPoolName)
            Dim sAkteIntern As String = internalAktenFormat(sAkte)
            ' The leading * stands for any machine name, so a search with Directory.GetFiles finds
            ' a marker from any workstation. Only the file name pattern is returned, not a path.
            Dim sFileName As String = String.Format("*{0}{1}{2}{3}{4}{6}{5}",
                                                    __ThePrefix__, C_TOKEN_DELIMETER, sPoolIntern, C_TOKEN_DELIMETER,
                                                    sAkteIntern, __TheBuchReqExt__ & C_REQUEST_ON_DISPATCH_SUFFIX,
                                                    fileFolderInfoPartIfAny(dmsFolder))
            Return sFileName
        End Function

        Public Shared Function makeRequestAllFilename(Optional ByVal sFNameOnly As String = C_REQUEST_ALL_FNAME_ONLY) As String
            ' Builds C_REQUEST_ALL_FNAME_ONLY followed by .eabALLreq inside the request directory.
            Dim sFileName As String = C_REQUEST_ALL_FNAME_ONLY & __TheBuchReqAllExt__
            Return System.IO.Path.Combine(__TheBuchRequestDir__, sFileName)
        End Function

        Public Shared Function makeRequestAllOnDispatchFilename(Optional ByVal sFNameOnly As String = C_REQUEST_ALL_FNAME_ONLY) As String
            ' An empty or null name falls back to the default request-for-all name. The
            ' on-dispatch suffix follows the .eabALLreq extension.
            If String.IsNullOrEmpty(sFNameOnly) Then sFNameOnly = C_REQUEST_ALL_FNAME_ONLY
            Dim sFileName As String = sFNameOnly & __TheBuchReqAllExt__ & C_REQUEST_ON_DISPATCH_SUFFIX
            Return System.IO.Path.Combine(__TheBuchRequestDir__, sFileName)
        End Function

        Public Shared Function existsRequestAll() As Boolean
            ' *.eabALLreq* matches the request-for-all file, its reset variant and their
            ' on-dispatch forms, in the top level only. GetFiles throws if the request directory
            ' does not exist, and callers catch that.
            Dim sSearchPattern As String = String.Format("*{0}*", __TheBuchReqAllExt__)
            Dim aFiles() As String =
                    IO.Directory.GetFiles(__TheBuchRequestDir__, sSearchPattern, IO.SearchOption.TopDirectoryOnly)
            Return aFiles IsNot Nothing AndAlso aFiles.Length > 0
        End Function

        Public Shared Function isRequestFileForReset(ByVal sFile As String) As Boolean
            ' Plain case-sensitive substring test on the whole path.
            Return sFile.IndexOf(C_REQUEST_RESET_ALL_FNAME_ONLY) >= 0
        End Function

        ''' <summary>
        ''' Returns False only when the feature is off or writing fails. It returns True without
        ''' writing when a plain request or any machine's marker already exists. The dispatcher
        ''' process is started before that check, so it runs even when no new file is written.
        ''' </summary>
        Public Shared Function createRequest(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Boolean
            If Not isEABuchActive Then Return False
            startDispatcherProcess()
            If Not shouldCreateRequest(sPoolName, sAkte, dmsFolder) Then Return True
            Dim sReqFile As String = makeRequestFilename(sPoolName, sAkte, dmsFolder)
            EA_DeBug("IN clsEAkteBuch.createRequest(): ", sReqFile)
            Try
                ' The content is the pool and Akte as passed, not their internal forms; the
                ' parsers read the file name, not the content.
                System.IO.File.WriteAllText(sReqFile, sPoolName & "#" & sAkte)
                ' Read-only users also get a copy under the MBox request directory. File.Copy
                ' fails when that copy already exists, and the catch then returns False even
                ' though the local request was already written.
                If Main.Settings.IsReadOnlyUser Then
                    Dim sReqFileOther As String = IO.Path.Combine(__TheBuchRequestDirMBox__, IO.Path.GetFileName(sReqFile))
                    IO.File.Copy(sReqFile, sReqFileOther)
                    EA_DeBug("Info clsEAkteBuch.createRequestMBox(): ", sReqFileOther)
                End If
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.createRequest(): ", ex.Message)
                Return False
            End Try
            EA_DeBug("OUT clsEAkteBuch.createRequest(): ", sReqFile)
            Return True
        End Function

        Public Shared Function shouldCreateRequest(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Boolean
            ' The plain request is looked up by its exact name, and the marker by wildcard over
            ' all machines; if either exists, no new request is needed. Any exception leaves
            ' bResult True, so an unreadable directory leads to a request being attempted.
            Dim sReqFile As String = makeRequestFilename(internalPoolName(sPoolName), sAkte, dmsFolder)
            Dim sReqOnDispatchingPattern As String = makeRequestOnDispatchNamePattern(sPoolName, sAkte, dmsFolder)
            Dim bResult As Boolean = True
            Try
                If IO.File.Exists(sReqFile) Then
                    bResult = False
                Else
                    Dim aExistsing() As String = IO.Directory.GetFiles(__TheBuchRequestDir__, sReqOnDispatchingPattern)
                    bResult = (aExistsing.Length <= 0)
                End If
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.requestExists(): ", ex.Message)
            End Try
            Return bResult
        End Function

        Public Shared Function buchExists(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Boolean
            ' Exceptions during the existence check count as "no book". requestExists and
            ' requestOnDispatchExists below treat errors the same way.
            Dim sBuchFile As String = makeFilename(sPoolName, sAkte, dmsFolder)
            Dim bExists As Boolean = False
            Try
                bExists = IO.File.Exists(sBuchFile)
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.buchExists(): ", ex.Message)
            End Try
            Return bExists
        End Function

        Public Shared Function requestExists(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Boolean
            Dim sReqFile As String = makeRequestFilename(sPoolName, sAkte, dmsFolder)
            Dim bExists As Boolean = False
            Try
                bExists = IO.File.Exists(sReqFile)
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.requestExists(): ", ex.Message)
            End Try
            Return bExists
        End Function

        Public Shared Function requestOnDispatchExists(ByVal sPoolName As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Boolean
            ' True when a marker from any machine exists for the key, because the pattern starts
            ' with a wildcard.
            Dim sReqOnDispatchingPattern As String = makeRequestOnDispatchNamePattern(sPoolName, sAkte, dmsFolder)
            Dim bExists As Boolean = False
            Try
                Dim aExistsing() As String = IO.Directory.GetFiles(__TheBuchRequestDir__, sReqOnDispatchingPattern)
                bExists = (aExistsing.Length > 0)
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.requestOnDispatchExists(): ", ex.Message)
            End Try
            Return bExists
        End Function

        Public Shared Function updateBuch(ByVal sPoolName As String, ByVal sAkte As String, Optional ByVal bForced As Boolean = False) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' creates a single request file that triggers the book creation for all running files
        ''' </summary>
        Public Shared Function createRequestForAll() As Integer
            ' Return codes: 0 feature off, 1 a request-for-all file already exists, 2 file
            ' written, -1 failure. Note that 2 means "requested" here, whereas
            ' getRequestForAllStatus uses 2 for "none".
            If Not isEABuchActive Then Return 0 'neutral, buch is off
            Dim iResult As Integer = -1 'failed
            EA_DeBug("IN clsEAkteBuch.createRequestForAll()")
            Try
                ' The existence check matches any *.eabALLreq* file, so a pending reset request
                ' also counts as already existing. A -1 from an unreadable directory falls through
                ' to the write, which then fails into the catch.
                If getRequestForAllStatus() = 1 Then Return 1 ' already exists
                Dim sReqFile As String = makeRequestAllFilename(C_REQUEST_ALL_FNAME_ONLY)
                'just for trigger system to work
                Dim sContent As String = "Auftrag zur automatischen E-Akte-Buch-Erstellung für alle laufenden Akten."
                System.IO.File.WriteAllText(sReqFile, sContent)
                'as safty, check file creation
                If System.IO.File.Exists(sReqFile) Then
                    iResult = 2 'requested, not yet created
                Else
                    iResult = -1 'failed
                End If
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.createRequestForAll(): ", ex.Message)
                iResult = -1 'failed
            End Try
            EA_DeBug("OUT clsEAkteBuch.createRequestForAll(): ", iResult.ToString)
            Return iResult
        End Function

        Public Shared Function getRequestForAllStatus() As Integer
            ' Codes: 0 feature off, 1 some request-for-all file exists, 2 none exists, -1 the
            ' directory could not be read.
            If Not isEABuchActive Then Return 0 'neutral, buch is off
            Dim iResult As Integer = -1 'failed
            EA_DeBug("IN clsEAkteBuch.getRequestForAllStatus()")
            Try
                If existsRequestAll() Then
                    iResult = 1 'existing
                Else
                    iResult = 2 'not existing
                End If
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.getRequestForAllStatus(): ", ex.Message)
            End Try
            EA_DeBug("OUT clsEAkteBuch.getRequestForAllStatus(): ", iResult.ToString)
            Return iResult
        End Function

        Public Shared Function createRequestForAllReset() As Integer
            If Not isEABuchActive Then Return 0 'neutral, buch is off
            Dim iResult As Integer = -1 'failed
            EA_DeBug("IN clsEAkteBuch.createRequestForAllReset()")
            Try
                ' Any pending request-for-all, normal or reset, makes this return 1 without
                ' writing anything.
                If getRequestForAllStatus() = 1 Then Return 1 ' already exists
                Dim sReqFile As String = makeRequestAllFilename(C_REQUEST_RESET_ALL_FNAME_ONLY)
                'just for trigger system to work
                Dim sContent As String = "Auftrag zur automatischen E-Akte-Buch-RESET für alle laufenden Akten."
                System.IO.File.WriteAllText(sReqFile, sContent)
                'as safty, check file creation
                If System.IO.File.Exists(sReqFile) Then
                    iResult = 2 'requested, not yet created
                Else
                    iResult = -1 'failed
                End If
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.createRequestForAllReset(): ", ex.Message)
                iResult = -1 'failed
            End Try
            EA_DeBug("OUT clsEAkteBuch.createRequestForAllReset(): ", iResult.ToString)
            Return iResult
        End Function

        ''' <summary>
        ''' Returns the cached status for the key. Only the first call for a key probes the file
        ''' system, in the order book, plain request, any machine's marker. Later calls return that
        ''' value until refreshStatus replaces it, and 0 is returned when the feature is off.
        ''' </summary>
        Public Function getStatus(ByVal sPoolpath As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Integer
            If Not isEABuchActive Then Return 0 'neutral, buch is off
            Dim iResult As Integer = 0
            Dim sKey As String = makeKey(sPoolpath, sAkte, dmsFolder)
            Try
                SyncLock _dicStatusCache
                    If Not _dicStatusCache.ContainsKey(sKey) Then
                        If buchExists(sPoolpath, sAkte, dmsFolder) Then
                            iResult = 3
                        ElseIf requestExists(sPoolpath, sAkte, dmsFolder) Then
                            iResult = 1
                        ElseIf requestOnDispatchExists(sPoolpath, sAkte, dmsFolder) Then
                            iResult = 2
                        Else
                            iResult = 0
                        End If
                        _dicStatusCache.Add(sKey, iResult)
                    End If
                    ' An entry that already exists is returned unchanged; the file system is not
                    ' consulted again.
                    iResult = _dicStatusCache(sKey)
                End SyncLock
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            Return iResult
        End Function

        ''' <summary>
        ''' Performs the next step for the file and returns the status it acted on. Status 0 creates
        ''' a request, 3 opens a copy of the book, and 1 or 2 only start the dispatcher process. The
        ''' result is the status before the action, so 0 is returned even though a request was just
        ''' written.
        ''' </summary>
        Public Function doAction(ByVal sPoolPath As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Integer
            If Not isEABuchActive Then Return 0
            Dim sKey As String = makeKey(sPoolPath, sAkte, dmsFolder)
            Dim iResult As Integer = getStatus(sPoolPath, sAkte, dmsFolder)
            TheTracer.funcIn(sKey)
            Try
                If iResult = 0 Then
                    createRequest(sPoolPath, sAkte, dmsFolder)
                ElseIf iResult = 3 Then
                    openBuchExtern(sPoolPath, sAkte, dmsFolder)
                Else
                    startDispatcherProcess()
                End If
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut(sKey)
            Return iResult
        End Function

        Public Function isOnDispatchingRequest() As Boolean
            Dim bOnDispatching As Boolean = False
            Try
                ' Reads Count without taking _objDispatchingLock; any exception reads as False.
                bOnDispatching = (_dicDispatchingQueue.Count > 0)
            Catch ex As Exception

            End Try

            Return bOnDispatching
        End Function

        ''' <summary>
        ''' Blocking variant: when forced, or when no book or request is known, it requests a new
        ''' book. It then pumps the Windows message queue with DoEvents until the cached status is 0
        ''' or 3. The cache changes only in refreshStatus, so the loop ends only after a file
        ''' handler has refreshed this key. At status 3 the book path is returned; otherwise the
        ''' result is an empty string.
        ''' </summary>
        Public Function getBuchFile(ByVal sPoolpath As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder, Optional ByVal bForceCreateNew As Boolean = False) As String
            Dim sBuchFile As String = String.Empty
            TheTracer.funcIn("Akte: {0}, Pool: {1}", sAkte, sPoolpath)
            Try
                Dim iStatus As Integer = getStatus(sPoolpath, sAkte, dmsFolder)
                If bForceCreateNew OrElse iStatus = 0 Then
                    createNewBuchFileAsync(sPoolpath, sAkte, dmsFolder)
                End If
                iStatus = 0
                While True
                    iStatus = getStatus(sPoolpath, sAkte, dmsFolder)
                    Select Case iStatus
                        Case 0, 3
                            Exit While
                        Case Else
                            System.Windows.Forms.Application.DoEvents()
                    End Select
                End While
                If iStatus = 3 Then sBuchFile = makeFilename(sPoolpath, sAkte, dmsFolder)
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut("Akte: {0}, Pool: {1}", sAkte, sPoolpath)
            Return sBuchFile
        End Function

        ''' <summary>
        ''' Non-blocking variant: it triggers a new request the same way, but returns the book path
        ''' only if the cached status is already 3. Otherwise it returns an empty string, and
        ''' completion shows up later through OnStatusChange.
        ''' </summary>
        Public Function getBuchFileAsync(ByVal sPoolpath As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder, Optional ByVal bForceCreateNew As Boolean = False) As String
            Dim sBuchFile As String = String.Empty
            TheTracer.funcIn("Akte: {0}, Pool: {1}", sAkte, sPoolpath)
            Try
                Dim iStatus As Integer = getStatus(sPoolpath, sAkte, dmsFolder)
                If bForceCreateNew OrElse iStatus = 0 Then
                    createNewBuchFileAsync(sPoolpath, sAkte, dmsFolder)
                End If
                If getStatus(sPoolpath, sAkte, dmsFolder) = 3 Then
                    sBuchFile = makeFilename(sPoolpath, sAkte, dmsFolder)
                End If
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut("Akte: {0}, Pool: {1}", sAkte, sPoolpath)
            Return sBuchFile
        End Function

        ''' <summary>
        ''' Deletes any existing book, writes a request, and reports success when the cached status
        ''' is not 0. The cache is not refreshed here: a key first seen in this call is probed now
        ''' and normally reads 1, while a key already cached keeps its earlier value.
        ''' </summary>
        Public Function createNewBuchFileAsync(ByVal sPoolpath As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Boolean
            Dim bOK As Boolean = False
            TheTracer.funcIn("Akte: {0}, Pool: {1}", sAkte, sPoolpath)
            Try
                deleteBuchFile(sPoolpath, sAkte, dmsFolder)
                createRequest(sPoolpath, sAkte, dmsFolder)
                bOK = (getStatus(sPoolpath, sAkte, dmsFolder) <> 0)
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut("Akte: {0}, Pool: {1}", sAkte, sPoolpath)
            Return bOK
        End Function

        ''' <summary>
        ''' Errors such as a locked file are logged and swallowed; the status cache is not touched
        ''' here.
        ''' </summary>
        Public Sub deleteBuchFile(ByVal sPoolpath As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder)
            Try
                Dim sBuchFile As String = makeFilename(sPoolpath, sAkte, dmsFolder)
                If IO.File.Exists(sBuchFile) Then IO.File.Delete(sBuchFile)
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' These overrides expose the shared, cached paths and extensions to the base class, so
        ''' base code and the shared helpers use the same directories.
        ''' </summary>
        Friend Overrides ReadOnly Property TheBuchDir As String
            Get
                Return __TheBuchDir__
            End Get
        End Property

        Friend ReadOnly Property TheBuchExt As String
            Get
                Return __TheBuchExt__
            End Get
        End Property

        Friend Overrides ReadOnly Property TheBuchReqExt As String
            Get
                Return __TheBuchReqExt__
            End Get
        End Property

        Friend Overrides ReadOnly Property TheBuchReqOnDispatchExt As String
            Get
                Return __TheBuchReqOnDispatchExt__
            End Get
        End Property

        Friend Overrides ReadOnly Property TheBuchRequestDir As String
            Get
                Return __TheBuchRequestDir__
            End Get
        End Property

        Friend Overrides ReadOnly Property TheBuchDirMBox As String
            Get
                Return __TheBuchDirMBox__
            End Get
        End Property

        Friend Overrides ReadOnly Property TheBuchRequestDirMBox As String
            Get
                Return __TheBuchRequestDirMBox__
            End Get
        End Property

        Friend Overrides ReadOnly Property TheBuchReqAllExt As String
            Get
                Return __TheBuchReqAllExt__
            End Get
        End Property

        ''' <summary>
        ''' Receives the path of a newly appeared book PDF. The key is parsed from the file name and
        ''' converted to the regular pool, Akte and folder; then the status is re-read from disk and
        ''' OnStatusChange is raised. Read-only users then delete their local request and this
        ''' machine's marker.
        ''' </summary>
        Friend Overrides Function onNewBuch(sFile As String) As Boolean
            Dim bResult As Boolean = False
            Dim iState As Integer = 0
            TheTracer.funcIn()
            Try

                Dim sKey As String = extractKeyFromBuchFile(sFile)
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim dmsFolder As DMSDocumentFolder = Nothing
                clsEAkteBuch.extractKey(sKey, sPool, sAkte, dmsFolder)

                iState = refreshStatus(sPool, sAkte, dmsFolder)
                raiseOnStatusChange(sPool, sAkte, dmsFolder, iState)
                If Main.Settings.IsReadOnlyUser Then Me.onNewBuchMBox(sPool, sAkte, dmsFolder)

                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' Same refresh-and-notify path for a new plain request file. The full path may be passed,
        ''' because the parser keeps only the file name.
        ''' </summary>
        Friend Overrides Function onNewRequest(sFile As String) As Boolean
            Dim bResult As Boolean = False
            Dim iState As Integer = 0
            TheTracer.funcIn()
            Try
                Dim sKey As String = clsEAkteBuch.extractKeyFromRequestFile(sFile)
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim dmsFolder As DMSDocumentFolder = Nothing
                clsEAkteBuch.extractKey(sKey, sPool, sAkte, dmsFolder)

                iState = refreshStatus(sPool, sAkte, dmsFolder)
                raiseOnStatusChange(sPool, sAkte, dmsFolder, iState)

                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' The file itself is not inspected; listeners get the current request-for-all status read
        ''' from the directory.
        ''' </summary>
        Friend Overrides Function onNewRequestAll(sFile As String) As Boolean
            Dim bResult As Boolean = False
            TheTracer.funcIn()
            Try

                RaiseEvent OnRequestAllChange(Me, getRequestForAllStatus())
                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' Handles a new on-dispatch marker. It refreshes the status and, if a marker exists and
        ''' this one's name starts with this machine's name, records the key in
        ''' _dicDispatchingQueue, so that OnDispatching reports activity only for this workstation.
        ''' OnDispatching is raised in every case.
        ''' </summary>
        Friend Overrides Function onNewRequestOnDispatch(sFile As String) As Boolean
            Dim bResult As Boolean = False
            Dim iState As Integer = 0
            TheTracer.funcIn()
            Try
                Dim sFName As String = sFile
                sFName = System.IO.Path.GetFileName(sFile)
                Dim sKey As String = extractKeyFromRequestFile(sFName)
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim dmsFolder As DMSDocumentFolder = Nothing
                clsEAkteBuch.extractKey(sKey, sPool, sAkte, dmsFolder)

                iState = refreshStatus(sPool, sAkte, dmsFolder)
                raiseOnStatusChange(sPool, sAkte, dmsFolder, iState)

                'mark as being on dispatching
                If requestOnDispatchExists(sPool, sAkte, dmsFolder) Then
                    SyncLock _objDispatchingLock
                        If Not _dicDispatchingQueue.ContainsKey(sKey) Then
                            ' Compared against the bare file name. A marker from another machine
                            ' refreshes the status but is not queued.
                            If sFName.StartsWith(System.Environment.MachineName) Then
                                _dicDispatchingQueue.Add(sKey, 2)
                            End If
                        End If
                    End SyncLock
                    'end mark
                End If
                raiseOnDispatching()
                ' Once a marker exists, read-only users remove their local plain request.
                If Main.Settings.IsReadOnlyUser Then Me.onNewRequestOnDispatchMBox(sPool, sAkte, dmsFolder)

                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' After a book disappears the status is re-read, so it falls to whichever request file
        ''' remains, or to 0.
        ''' </summary>
        Friend Overrides Function onRemoveBuch(sFile As String) As Boolean
            Dim bResult As Boolean = False
            Dim iState As Integer = 0
            TheTracer.funcIn()
            Try

                Dim sKey As String = extractKeyFromBuchFile(sFile)
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim dmsFolder As DMSDocumentFolder = Nothing
                clsEAkteBuch.extractKey(sKey, sPool, sAkte, dmsFolder)

                iState = refreshStatus(sPool, sAkte, dmsFolder)
                raiseOnStatusChange(sPool, sAkte, dmsFolder, iState)

                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' Re-reads the status after a plain request disappears; if a marker has appeared for the
        ''' key, it now shows as 2.
        ''' </summary>
        Friend Overrides Function onRemoveRequest(ByVal sFile As String) As Boolean
            Dim bResult As Boolean = False
            Dim iState As Integer = 0
            TheTracer.funcIn()
            Try

                Dim sKey As String = clsEAkteBuch.extractKeyFromRequestFile(sFile)
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim dmsFolder As DMSDocumentFolder = Nothing
                clsEAkteBuch.extractKey(sKey, sPool, sAkte, dmsFolder)

                iState = refreshStatus(sPool, sAkte, dmsFolder)
                raiseOnStatusChange(sPool, sAkte, dmsFolder, iState)

                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' Notifies listeners with the request-for-all status recomputed from the directory.
        ''' </summary>
        Friend Overrides Function onRemoveRequestAll(sFile As String) As Boolean
            Dim bResult As Boolean = False
            TheTracer.funcIn()
            Try

                RaiseEvent OnRequestAllChange(Me, getRequestForAllStatus())
                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' Removes the key from the dispatching set whichever machine owned the marker; the
        ''' ContainsKey check skips keys that are absent. Once the set is empty,
        ''' OnDispatching(False) follows.
        ''' </summary>
        Friend Overrides Function onRemoveRequestOnDispatch(sFile As String) As Boolean
            Dim bResult As Boolean = False
            Dim iState As Integer = 0
            TheTracer.funcIn()
            Try

                Dim sKey As String = clsEAkteBuch.extractKeyFromRequestFile(System.IO.Path.GetFileName(sFile))
                Dim sPool As String = String.Empty
                Dim sAkte As String = String.Empty
                Dim dmsFolder As DMSDocumentFolder = Nothing
                clsEAkteBuch.extractKey(sKey, sPool, sAkte, dmsFolder)

                iState = refreshStatus(sPool, sAkte, dmsFolder)
                raiseOnStatusChange(sPool, sAkte, dmsFolder, iState)

                'remove mark as being on dispatching
                SyncLock _objDispatchingLock
                    If _dicDispatchingQueue.ContainsKey(sKey) Then
                        _dicDispatchingQueue.Remove(sKey)
                    End If
                End SyncLock
                'end mark
                raiseOnDispatching()

                bResult = True
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut()
            Return bResult
        End Function

        ''' <summary>
        ''' Re-reads the status from disk with the same precedence as getStatus and overwrites or
        ''' adds the cache entry, under the same lock as getStatus.
        ''' </summary>
        Private Function refreshStatus(ByVal sPoolPath As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder) As Integer
            Dim iState As Integer = 0
            Dim sKey As String = makeKey(sPoolPath, sAkte, dmsFolder)
            Try
                SyncLock _dicStatusCache
                    If buchExists(sPoolPath, sAkte, dmsFolder) Then
                        iState = 3
                    ElseIf requestExists(sPoolPath, sAkte, dmsFolder) Then
                        iState = 1
                    ElseIf requestOnDispatchExists(sPoolPath, sAkte, dmsFolder) Then
                        iState = 2
                    Else
                        iState = 0
                    End If
                    If Not _dicStatusCache.ContainsKey(sKey) Then
                        _dicStatusCache.Add(sKey, iState)
                    Else
                        _dicStatusCache(sKey) = iState
                    End If
                End SyncLock
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try

            Return iState
        End Function

        Private Sub raiseOnStatusChange(ByVal sLongPool As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder, ByVal iStatus As Integer)
            Try
                ' Only changes in the current workstation's pool are published, compared
                ' case-insensitively via ToLower on both sides. A null pool throws and is logged.
                Dim sLongPoolLowered As String = RARuntime.Instance.RAPlatz.sPoolPath.ToLower
                If (sLongPoolLowered = sLongPool.ToLower()) Then
                    RaiseEvent OnStatusChange(Me, sLongPool, sAkte, dmsFolder, iStatus)
                End If
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try

        End Sub

        Private Sub raiseOnDispatching()
            Try
                SyncLock _objDispatchingLock
                    ' Raised while holding _objDispatchingLock, so handlers run inside the lock,
                    ' and other threads updating the queue wait until they return.
                    RaiseEvent OnDispatching(Me, _dicDispatchingQueue.Count > 0)
                End SyncLock

            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The viewer gets a temporary copy of the book rather than the shared file.
        ''' </summary>
        Private Sub openBuchExtern(ByVal sPooName As String, ByVal sAkte As String, dmsFolder As DMSDocumentFolder)
            Dim sBuchFile As String = makeFilename(sPooName, sAkte, dmsFolder)
            TheTracer.funcIn(sBuchFile)
            Try
                ' GetTempFileName creates an empty file to reserve a unique name. That file is
                ' deleted and .pdf appended, so the copy gets a PDF extension under a name that no
                ' longer exists on disk.
                Dim sBuchTempFile As String = System.IO.Path.GetTempFileName()
                If System.IO.File.Exists(sBuchTempFile) Then System.IO.File.Delete(sBuchTempFile)
                sBuchTempFile = sBuchTempFile & C_BUCH_EXT
                Dim bOK As Boolean = False
                ' Retries the copy until it succeeds. It gives up silently only when the source
                ' book no longer exists.
                While Not bOK
                    Try
                        System.IO.File.Copy(sBuchFile, sBuchTempFile)
                        bOK = True
                    Catch ex As Exception
                        'I/O error expected if the file is deleted by now
                        If Not System.IO.File.Exists(sBuchFile) Then
                            Exit Sub
                        End If
                    End Try
                End While

                Dim oProgStart As New RAclsProgramStart
                ' Path registered for AcroRd32.exe. The /A pagemode=bookmarks parameter opens the
                ' PDF with the bookmark pane shown.
                Dim sPathCall As String = getApplicationPathFromReg("AcroRd32.exe")

                oProgStart.sParameter = "/A pagemode=bookmarks " & sBuchTempFile

                oProgStart.bWaitForTerminate = False
                ' If the launcher reports the program file as not found, the temp PDF is opened
                ' through ShellExecute with the Open verb, so the file association picks the
                ' program. The value 1 is the Win32 SW_SHOWNORMAL show mode.
                If oProgStart.RAExecute(sPathCall, AppWinStyle.NormalFocus) _
                    = RAPROGRAMSTARTRESULTS.RAPSR6_FILENICHTGEFUNDEN Then
                    Dim iErr As IntPtr = New IntPtr(0)
                    Dim sCommand = "Open"
                    Dim sParameter = " /A pagemode=bookmarks "
                    Dim sDir As String = "c:\"

                    ShellExecute(iErr, sCommand, sBuchTempFile, sParameter, sDir, 1)
                End If

                ' After the copy is handed to the viewer, the original book path is passed to
                ' KillFile. The status cache follows only when onRemoveBuch runs for that file.
                Global.galvolin.common.out.General.FileSystem.KillFile(sBuchFile, False)
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut(sBuchFile)
        End Sub


        ''' <summary>
        ''' Alternative opener using 32dms.exe. It writes an ISO-8859-1 XML instruction file that
        ''' names the temp PDF with showpdf and deleteafter set to 1, and passes it as
        ''' /p:&lt;xml&gt;. It returns True when the launcher did not report the program as missing,
        ''' and only then is the original passed to KillFile in the Finally block.
        ''' </summary>
        Private Function openBuchExtern2(ByVal sBuchFile As String) As Boolean
            Dim bResult As Boolean = False
            Dim sBuchTempFile As String = System.IO.Path.GetTempFileName
            Dim sXMLTempFile As String = System.IO.Path.GetTempFileName
            Try
                If System.IO.File.Exists(sBuchTempFile) Then System.IO.File.Delete(sBuchTempFile)
                sBuchTempFile = sBuchTempFile & C_BUCH_EXT
                If System.IO.File.Exists(sXMLTempFile) Then System.IO.File.Delete(sXMLTempFile)
                sXMLTempFile = sXMLTempFile & ".xml"

                TheTracer.logInfo("trying to open with 32dms.exe: {0}", sBuchTempFile)
                System.IO.File.Copy(sBuchFile, sBuchTempFile)

                Dim oEncoding = System.Text.Encoding.GetEncoding("ISO-8859-1")
                Dim sFileContent As StringBuilder = New StringBuilder("<?xml version=""1.0"" encoding=""iso-8859-1"" ?>")
                sFileContent.AppendLine("<file type=""openfileextern"">")
                sFileContent.AppendLine(String.Format("<{0}>{1}</{0}>", "file", sBuchTempFile.ToXML()))
                sFileContent.AppendLine(String.Format("<{0}>{1}</{0}>", "showpdf", 1))
                sFileContent.AppendLine(String.Format("<{0}>{1}</{0}>", "deleteafter", 1))
                sFileContent.AppendLine("</file>")
                System.IO.File.WriteAllText(sXMLTempFile, sFileContent.ToString(), oEncoding)

                Dim oProgStart As New RAclsProgramStart
                Dim sPathCall As String = RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("32dms.exe")

                oProgStart.sParameter = "/p:" & sXMLTempFile
                oProgStart.bWaitForTerminate = False
                If oProgStart.RAExecute(sPathCall, AppWinStyle.NormalFocus) = RAPROGRAMSTARTRESULTS.RAPSR6_FILENICHTGEFUNDEN Then
                    TheTracer.logInfo("failed to open with 32dms.exe: {0}", sBuchTempFile)
                    bResult = False
                Else
                    TheTracer.logInfo("opened with 32dms.exe: {0}", sBuchTempFile)
                    bResult = True
                End If
            Catch ex As Exception
                TheTracer.logErr(ex)
            Finally
                If bResult Then
                    Global.galvolin.common.out.General.FileSystem.KillFile(sBuchFile, False)
                End If
            End Try
            Return bResult
        End Function

        ''' <summary>
        ''' Read-only cleanup after a book has arrived: removes the local plain request and the
        ''' marker that carries this machine's name. Markers of other machines are left alone.
        ''' </summary>
        Private Sub onNewBuchMBox(ByVal sPool As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder)
            TheTracer.funcIn(sAkte)
            Try
                Dim sRequest As String = makeRequestFilename(sPool, sAkte, dmsFolder)
                Dim sRequestOnDispatch As String = makeRequestOnDispatchFilename(sPool, sAkte, dmsFolder)
                If System.IO.File.Exists(sRequestOnDispatch) Then
                    Call KillFileSilentlyEvenOnProcessEnd(sRequestOnDispatch)
                End If
                If System.IO.File.Exists(sRequest) Then
                    Call KillFileSilentlyEvenOnProcessEnd(sRequest)
                End If
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut(sAkte)
        End Sub

        ''' <summary>
        ''' Read-only cleanup once dispatching has begun: the plain request is no longer needed.
        ''' </summary>
        Private Sub onNewRequestOnDispatchMBox(ByVal sPool As String, ByVal sAkte As String, ByVal dmsFolder As DMSDocumentFolder)
            TheTracer.funcIn(sAkte)
            Try
                Dim sRequest As String = makeRequestFilename(sPool, sAkte, dmsFolder)
                If System.IO.File.Exists(sRequest) Then
                    Call KillFileSilentlyEvenOnProcessEnd(sRequest)
                End If
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try
            TheTracer.funcOut(sAkte)
        End Sub

        ''' <summary>
        ''' Takes over a request file from an MBox directory. Any path containing both .eabreq and
        ''' E-AkteBuch is claimed, on-dispatch markers included. It is copied into the local request
        ''' directory unless shouldCreateRequest finds a request or marker already there. bResult is
        ''' set before the copy, so the file counts as handled even when copying fails; other paths
        ''' return False.
        ''' </summary>
        Public Shared Function takeOverFromMBox(ByVal sMBoxFile As String) As Boolean
            EA_DeBug("IN clsEAkteBuch.takeOverFromMBox(): ", sMBoxFile)
            Dim bResult As Boolean = False
            Try
                If sMBoxFile.IndexOf(C_REQUEST_EXT) >= 0 AndAlso sMBoxFile.IndexOf(C_BUCH_SUBDIR) >= 0 Then
                    bResult = True

                    Dim sPool As String = String.Empty
                    Dim sAkte As String = String.Empty
                    Dim sKey As String = clsEAkteBuch.extractKeyFromRequestFile(sMBoxFile)
                    Dim dmsFolder As DMSDocumentFolder = Nothing
                    clsEAkteBuch.extractKey(sKey, sPool, sAkte, dmsFolder)

                    ' The key holds the internal tokens from the name. extractKey turns them back
                    ' into regular values, so the builders can derive the local request name
                    ' again.
                    If clsEAkteBuch.shouldCreateRequest(sPool, sAkte, dmsFolder) Then
                        Dim sReqFile As String = clsEAkteBuch.makeRequestFilename(sPool, sAkte, dmsFolder)
                        System.IO.File.Copy(sMBoxFile, sReqFile)
                        EA_DeBug("clsEAkteBuch.takeOverFromMBox(): ", sAkte & " --> File übernommen.")
                    Else
                        EA_DeBug("clsEAkteBuch.takeOverFromMBox(): ", sAkte & " --> Buch bereits vorhanden bzw. in Erstellung")
                    End If
                End If
            Catch ex As Exception
                EA_DeBug("Err clsEAkteBuch.takeOverFromMBox(): ", ex.Message)
            End Try
            EA_DeBug("OUT clsEAkteBuch.takeOverFromMBox(): ", sMBoxFile)
            Return bResult
        End Function

        Public Shared Function isYourFile(ByVal sFile As String) As Boolean
            Dim bResult As Boolean = False
            Try
                ' Same test as takeOverFromMBox: True for .eabreq and .eabreq!ondispatch files
                ' below an E-AkteBuch path, and False for request-for-all files and for null,
                ' where the exception is swallowed.
                bResult = (sFile.IndexOf(C_REQUEST_EXT) >= 0) AndAlso (sFile.IndexOf(C_BUCH_SUBDIR) >= 0)
            Catch ex As Exception

            End Try
            Return bResult
        End Function
    End Class
End Namespace
