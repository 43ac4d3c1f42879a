' Tracks book requests that wait for creation by a server-side process and watches for the book
' files that process produces. clsEPostkorbBuchDispatcher binds the generic task dispatcher to the
' Postkorb book folders and extensions, and rebuilds request file names from the key that is
' encoded in a task file name. clsEABuch is the abstract base for book classes. Its shared
' constructor fixes whether bookkeeping is active and which license number goes into file names.
' It converts pool names, Aktenzeichen, user numbers and folders between user form and an internal
' file-name form. Derived classes supply directories, extensions and on* hooks, which initAsync
' feeds first with existing request files and then through FileSystemWatchers.
Imports talrevik.central.user.interface.components.clsModuleKeysEventlog
Imports galvolin.common.ramain

Namespace Data.EABuch



    ''' <summary> Zur Verwaltung und Änderung der vor-Server-Buch-Anfragen. D.h. es werden nur die Anfragen gethrieben, aber noch NICHT die Bücher neu erzeugt (Das macht der Server). </summary>
    ''' <remarks></remarks>
    Public Class clsEPostkorbBuchDispatcher
        Inherits clsTaskDispatcherBase

        Public Sub New()
            MyBase.New("clsEPostkorbBuchDispatcher")
        End Sub

        ''' <summary>
        ''' Root and task directory both come from clsEPostkorbBuch's shared values, so the
        ''' dispatcher scans exactly the folders the book class writes requests to.
        ''' </summary>
        Public Overrides ReadOnly Property TheRootDir As String
            Get
                Return clsEPostkorbBuch.__TheBuchDir__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskDir As String
            Get
                Return clsEPostkorbBuch.__TheBuchRequestDir__
            End Get
        End Property


        ''' <summary>
        ''' Prefixing "*" turns the extension into a wildcard filter for any file name ending in it;
        ''' TheTaskFilePattern does the same for plain requests.
        ''' </summary>
        Public Overrides ReadOnly Property TheTaskFileOnDispatchPattern() As String
            Get
                Return "*" & clsEPostkorbBuch.__TheBuchReqOnDispatchExt__
            End Get
        End Property

        Public Overrides ReadOnly Property TheTaskFileOnDispatchSuffix() As String
            Get
                Return clsEPostkorbBuch.__TheRequestOnDispatchSuffix__
            End Get
        End Property


        Public Overrides ReadOnly Property TheTaskFilePattern() As String
            Get
                Return "*" & clsEPostkorbBuch.__TheBuchReqExt__
            End Get
        End Property

        ''' <summary>
        ''' Parses the pool and user number out of the given task file name and rebuilds the
        ''' canonical request name from them. The Boolean result of extractTaskInfo is not checked,
        ''' so after a failed parse the reset values (pool " ", user -1) are what reach
        ''' makeRequestFilename.
        ''' </summary>
        Public Overrides Function toRequestFilename(sFilename As String) As String
            Dim sPoolPath As String = String.Empty
            Dim iBenutzerNr As Integer = -1
            Dim sBuchFile As String = String.Empty

            extractTaskInfo(sFilename, sPoolPath, iBenutzerNr, sBuchFile)
            Return clsEPostkorbBuch.makeRequestFilename(sPoolPath, iBenutzerNr)
        End Function

        ''' <summary>
        ''' Counterpart of toRequestFilename that rebuilds the on-dispatch name from the same key,
        ''' with the same fallback values when parsing fails.
        ''' </summary>
        Public Overrides Function toRequestOnDispatchFilename(sFilename As String) As String
            Dim sPoolPath As String = String.Empty
            Dim iBenutzekNr As Integer = -1
            Dim sBuchFile As String = String.Empty
            extractTaskInfo(sFilename, sPoolPath, iBenutzekNr, sBuchFile)
            Return clsEPostkorbBuch.makeRequestOnDispatchFilename(sPoolPath, iBenutzekNr)
        End Function

        ''' <summary>
        ''' Returns True only when a user number of zero or more was found and makeFilename produced
        ''' a non-empty book file name. Any exception is logged and leaves the result False.
        ''' </summary>
        Public Function extractTaskInfo(sTaskFile As String, ByRef sPoolPath As String, ByRef iBenutzerNr As Integer, ByRef sBuchFile As String) As Boolean
            extractTaskInfo = False

            TheTrace.funcIn(sTaskFile)
            Try

                ' The outputs are reset before parsing, so a caller never sees values left over in
                ' its ByRef variables from an earlier call.
                sPoolPath = " "
                iBenutzerNr = -1
                sBuchFile = String.Empty

                ' The key is cut from the request file name by clsEAkteBuch and split into pool
                ' and user number by clsEPostkorbBuch; if no number is found, iBenutzerNr keeps
                ' the -1 set above.
                clsEPostkorbBuch.extractKey(clsEAkteBuch.extractKeyFromRequestFile(sTaskFile), sPoolPath, iBenutzerNr)

                ' A negative number means no user was parsed, so no book name is built and the
                ' function returns False.
                If iBenutzerNr >= 0 Then
                    sBuchFile = clsEPostkorbBuch.makeFilename(sPoolPath, iBenutzerNr)
                End If

                extractTaskInfo = (sBuchFile.Length > 0)
            Catch ex As Exception
                TheTrace.logErr(ex)
            End Try
            ' funcOut sits outside the Try, so the outputs are traced on success and after a
            ' logged exception alike.
            TheTrace.funcOut($"{iBenutzerNr}, {sBuchFile}, {sPoolPath}")

        End Function


    End Class


#Region "clsEABuch"


    ''' <summary> Abstrakte Basisklasse für alle Buch-Klassen </summary>
    ''' <remarks></remarks>
    Public MustInherit Class clsEABuch
        Implements IDisposable


#Region "Prop (Konstanten)"

        ''' <summary>
        ''' Interner Name für die Hauptpoolebene; Root der Baumstruktur ist ausgichten von Hauptpool==!
        ''' Pool-Level 0 := !
        ''' Pool-Level 1 := !_Akte
        ''' Pool-Level 2 := !_Akte_Benutzer, ...
        ''' </summary>
        ''' <remarks></remarks>
        Friend Const C_HAUPT_DATENPOOL As String = "!"

#End Region

#Region "Prop (Statics)"

        Friend Enum TBuchStatus
            Unknown
            OnRequestForCreation
            OnCreation
            Ready
        End Enum


        ''' <summary>
        ''' Both are written only in the shared constructor and are read through isEABuchActive and
        ''' TheRALizenzNrForFile.
        ''' </summary>
        Private Shared _bEABuchActive As Boolean
        Private Shared _sLizenzNr As String

        ''' <summary>
        ''' Each derived book class supplies its directories and extensions. initAsync builds its
        ''' watcher filters from them, and the on* hooks receive full file paths from the watchers
        ''' and from preInitGeneric.
        ''' </summary>
        Friend MustOverride ReadOnly Property TheBuchDir() As String
        Friend MustOverride ReadOnly Property TheBuchRequestDir() As String
        Friend MustOverride ReadOnly Property TheBuchDirMBox() As String
        Friend MustOverride ReadOnly Property TheBuchRequestDirMBox() As String
        Friend MustOverride ReadOnly Property TheBuchReqExt() As String
        Friend MustOverride ReadOnly Property TheBuchReqOnDispatchExt() As String
        Friend MustOverride ReadOnly Property TheBuchReqAllExt() As String
        Friend MustOverride Function onNewRequest(sFile As String) As Boolean
        Friend MustOverride Function onRemoveRequest(sFile As String) As Boolean
        Friend MustOverride Function onNewRequestOnDispatch(sFile As String) As Boolean
        Friend MustOverride Function onRemoveRequestOnDispatch(sFile As String) As Boolean
        Friend MustOverride Function onNewBuch(sFile As String) As Boolean
        Friend MustOverride Function onRemoveBuch(sFile As String) As Boolean
        Friend MustOverride Function onNewRequestAll(sFile As String) As Boolean
        Friend MustOverride Function onRemoveRequestAll(sFile As String) As Boolean

        ''' <summary> EAkte: Ist die Buchführung aktiv oder nicht... </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property isEABuchActive() As Boolean
            Get
                Return _bEABuchActive
            End Get
        End Property

        ''' Shared Property (Error Handling: Keine Access-Exeption)
        ''' <summary> Root für alle Eakten-Buch-Objekte (zentral) </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property TheEABuchRootDir() As String
            Get
                ' Computed on every access from the current sDatPath rather than cached, with
                ' "ar\EABuch" combined below it.
                Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "ar\EABuch")
            End Get
        End Property

        ''' <summary>
        ''' A separate tree under the same data path; initMBox creates it only for read-only users.
        ''' </summary>
        Public Shared ReadOnly Property TheEABuchRootDirMBox() As String
            Get
                Return IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "de-sync\imp\EABuch")
            End Get
        End Property

        ''' <summary> Correct format für die Benennung der File-Buch-Bezeichner </summary>
        ''' <remarks>Shared-Method</remarks>
        Public Shared ReadOnly Property TheRALizenzNrForFile() As String
            Get
                ' Never empty: the shared constructor substitutes "xx" when no license number is
                ' available and replaces slashes, so the value fits into a file name.
                Return _sLizenzNr
            End Get
        End Property

        ''' <summary> Normalisierung eines Poolnamen für interne Zwecke </summary>
        ''' <param name="sPoolName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function internalPoolName(sPoolName As String) As String
            ' Nothing, "" and "!" go straight to the internal main-pool name. Any other pool is
            ' shortened by Main.GetShortPool and stripped of leading and trailing slashes,
            ' backslashes and spaces; a short form of "\Akte\" becomes "Akte".
            If (Not String.IsNullOrEmpty(sPoolName)) AndAlso sPoolName <> C_HAUPT_DATENPOOL Then

                'Hauptpool (!) und alles was nur aus der PoolStem besteht (leere Subpools)
                'werden auf den zentralen buchInternen Namen des Hauptpools abgebildet
                Dim sInternPoolName As String = Main.GetShortPool(sPoolName) _
                                                    .Trim(IO.Path.AltDirectorySeparatorChar, IO.Path.DirectorySeparatorChar, " "c)

                ' If trimming leaves nothing, the pool consisted only of separators or spaces and
                ' falls through to the main-pool name "!".
                If Not String.IsNullOrEmpty(sInternPoolName) Then Return sInternPoolName
            End If

            Return C_HAUPT_DATENPOOL
        End Function

        ''' <summary> Rückpermutation des internen Namen für interne Zwecke </summary>
        ''' <param name="sPoolInternal"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function regularPoolName(sPoolInternal As String) As String
            Dim sRegular As String = sPoolInternal

            ' Inverse of internalPoolName for the main pool: "!" becomes " " before
            ' Main.GetPoolPathFromShort. Every other value is passed to it unchanged.
            If sPoolInternal = C_HAUPT_DATENPOOL Then
                sRegular = " " 'reguläre Form für unseren Bezeichner !
            End If

            Return Main.GetPoolPathFromShort(sRegular)
        End Function

        ''' <summary> Normalisierung eines Aktenzeichen für interne Zwecke </summary>
        ''' <param name="sAkte"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function internalAktenFormat(sAkte As String) As String
            ' Replaces every slash so the Aktenzeichen can be part of a file name, e.g. "12/2020"
            ' becomes "12_2020". A Nothing argument throws NullReferenceException.
            Return sAkte.Replace("/", "_")
        End Function

        ''' <summary> Normalisierung eines Benutzerkuerzels für interne Zwecke </summary>
        Friend Shared Function internalBenutzerNrFormat(iBenNr As Integer) As String
            ' Pads to at least three digits: 7 gives "007" and 1234 stays "1234".
            Return String.Format("{0:000}", iBenNr)
        End Function

        ''' <summary>
        ''' Internes Namensformat für einen Ordner (Korrekte Form wäre UO_ntf(Folder.Name)~folder.ID)
        ''' Aber Achtung 'ntf' entfernt die Verzeichnis-Einträge der Ordner, die über die Verzeichnis-Beschreibung
        ''' hergeleitet werden.
        ''' </summary>
        Friend Shared Function internalFolderFormat(dmsFolder As DMSDocumentFolder) As String
            ' Nothing gives an empty string, so callers can concatenate the result without a
            ' check.
            If dmsFolder Is Nothing Then Return String.Empty

            Dim sFileSystemFriendlyDocumentFolderName As String = dmsFolder.Name.MakeFileSystemFriendly
            ' Name and ID are joined by "~" after the "UO_" prefix; a folder named "Briefe" with
            ' ID 42, whose name MakeFileSystemFriendly leaves unchanged, becomes "UO_Briefe~42".
            Return $"UO_{sFileSystemFriendlyDocumentFolderName}~{dmsFolder.ID}"
        End Function

        ''' <summary> Internes Namensformat für einen Ordner zurückzusetzen in die Form (Anwender Version)  </summary>
        Friend Shared Function regularFolderFormat(sFolderInternal As String) As DMSDocumentFolder
            If String.IsNullOrEmpty(sFolderInternal) Then Return Nothing

            ' Removes every "UO_" and splits at "~". Only the second token, the ID, is used to
            ' build the folder; the name token merely has to be non-empty. With a "~" inside the
            ' name, the second token is part of the name rather than the ID.
            Dim sTokens() As String = sFolderInternal.Replace("UO_", String.Empty).Split("~"c)
            Dim folder As DMSDocumentFolder = Nothing
            Dim sFolderName As String = String.Empty
            Dim sFolderId As String = String.Empty

            If sTokens.Length > 0 Then
                sFolderName = sTokens(0)
                If sTokens.Length > 1 Then
                    sFolderId = sTokens(1)
                End If

                ' Both parts are required: "UO_Briefe" has no ID token and yields Nothing.
                If Not String.IsNullOrEmpty(sFolderName) AndAlso Not String.IsNullOrEmpty(sFolderId) Then
                    folder = New DMSDocumentFolder(sFolderId)
                End If
            End If

            Return folder
        End Function

        ''' <summary> Rückpermutation des internen Namen für interne Zwecke </summary>
        ''' <param name="sAkteInternal"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function regularAktenFormat(sAkteInternal As String) As String
            ' Every underscore becomes a slash, including underscores that were already in the
            ' Aktenzeichen before internalAktenFormat, so only Aktenzeichen without underscores
            ' survive the round trip unchanged.
            Return sAkteInternal.Replace("_"c, "/"c)
        End Function

        ''' <summary> Normalisierung eines Aktenzeichen für externe Zwecke </summary>
        ''' <param name="sBenutzerNr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function regularBenutzerNrFormat(sBenutzerNr As String) As Integer
            ' Nothing or "" map to -1, the same "no user" value that extractTaskInfo tests for.
            If String.IsNullOrEmpty(sBenutzerNr) Then Return -1
            ' Val reads the leading number and ignores the rest: "007" gives 7, "12x" gives 12,
            ' "abc" gives 0. A value beyond the Integer range makes CInt throw OverflowException.
            Return CInt(Val(sBenutzerNr))
        End Function

#End Region

#Region "ctor"

        ''' <summary> Logger-Instance incl. Init </summary>
        ''' <param name="sDerivate">Abgeleitete Klasse</param>
        ''' <remarks></remarks>
        Public Sub New(sDerivate As String)
            MyBase.New()
            ' Each instance gets its own tracer named after the derived class. TheBuchName and all
            ' logging go through it until Dispose clears it.
            _tracer = New clsTraceNet(sDerivate)
        End Sub

        Shared Sub New()

            ' Bookkeeping is active only when the workstation data path exists and the EAkte is
            ' not local. This line is outside the Try, so an exception here surfaces as a
            ' TypeInitializationException on first use of the class.
            _bEABuchActive = IO.Directory.Exists(RARuntime.Instance.RAPlatz.sDatPath) AndAlso Not DMSSettings.IstLokaleEAkte
            Try
                ' A failing license lookup is treated like an empty number and ends up as the
                ' placeholder below.
                _sLizenzNr = DMSLicenses.RALizenz.Nr
            Catch ex As Exception
                _sLizenzNr = ""
            End Try

            If String.IsNullOrEmpty(_sLizenzNr) Then
                _sLizenzNr = "xx"
            Else
                ' Slashes are replaced with underscores so the number can appear in file names.
                _sLizenzNr = _sLizenzNr.Replace("/", "_")
            End If

        End Sub
#End Region

#Region "Prop (Methods & Statics)"


        ''' <summary>
        ''' Default book extension, also used as the filter of the book watcher in initAsync;
        ''' derived classes may override it.
        ''' </summary>
        Friend Overridable ReadOnly Property TheBuchExt() As String
            Get
                Return ".pdf"
            End Get
        End Property


        Friend Overridable Sub init()

            TheTracer.funcIn()

            Try

                ' A Static local in an instance method exists once per instance, so the body runs
                ' at most once per object. When bookkeeping is inactive, it only marks itself as
                ' done.
                Static bInitialized As Boolean = False

                If bInitialized = True Then Exit Sub
                If isEABuchActive = False Then
                    bInitialized = True
                    Exit Sub
                End If

                bInitialized = True

            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try

            TheTracer.funcOut()

        End Sub

        Friend Overridable Sub initMBox()
            ' Only read-only users get the MBox folders. The shared root is created before the
            ' class-specific book and request folders, and creation errors are logged, not raised.
            If Not Main.Settings.IsReadOnlyUser Then Exit Sub

            TheTracer.funcIn()

            Try
                If Not IO.Directory.Exists(TheEABuchRootDirMBox) Then IO.Directory.CreateDirectory(TheEABuchRootDirMBox)
                If Not IO.Directory.Exists(TheBuchDirMBox) Then IO.Directory.CreateDirectory(TheBuchDirMBox)
                If Not IO.Directory.Exists(TheBuchRequestDirMBox) Then IO.Directory.CreateDirectory(TheBuchRequestDirMBox)
            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try

            TheTracer.funcOut()

        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Read through TheTracer, so after Dispose has set _tracer to Nothing this property throws
        ''' NullReferenceException.
        ''' </summary>
        Public ReadOnly Property TheBuchName() As String
            Get
                Return TheTracer.TheTraceName
            End Get
        End Property

        Public ReadOnly Property TheTracer() As clsTraceNet
            Get
                Return _tracer
            End Get
        End Property


#End Region

        Private _tracer As clsTraceNet

        Private _buchWatcher As IO.FileSystemWatcher
        Private _buchReqWatcher As IO.FileSystemWatcher
        Private _buchReqOnDispatchWatcher As IO.FileSystemWatcher
        Private _buchReqAllWatcher As IO.FileSystemWatcher

#Region "Methods"

        ''' <summary>
        ''' Disposes the book, request and on-dispatch watchers and the tracer, ignoring any
        ''' exception. Finally clears these fields in every case, so a second call finds nothing to
        ''' dispose.
        ''' </summary>
        Private Sub myDispose()
            Try
                If _buchWatcher IsNot Nothing Then _buchWatcher.Dispose()
                If _buchReqOnDispatchWatcher IsNot Nothing Then _buchReqOnDispatchWatcher.Dispose()
                If _buchReqWatcher IsNot Nothing Then _buchReqWatcher.Dispose()
                If _tracer IsNot Nothing Then _tracer.Dispose()
            Catch ex As Exception

            Finally
                _tracer = Nothing
                _buchWatcher = Nothing
                _buchReqWatcher = Nothing
                _buchReqOnDispatchWatcher = Nothing
            End Try
        End Sub

        ''' <summary> Verarbeitung vorhandener Requests und Start der FileSystemWatcher </summary>
        Private Sub initAsync()

            TheTracer.funcIn()

            Try

                ' Requests already on disk are handed to the hooks before any watcher exists, so
                ' they are processed even though no Created event will ever fire for them.
                preInitGeneric(Me.TheBuchRequestDir, "*" & Me.TheBuchReqExt, AddressOf Me.onNewRequest)
                preInitGeneric(Me.TheBuchRequestDir, "*" & Me.TheBuchReqOnDispatchExt, AddressOf Me.onNewRequestOnDispatch)

                ' The FileSystemWatcher constructor throws when the directory does not exist. The
                ' catch below then logs it, and this watcher and the ones after it stay Nothing.
                _buchWatcher = New IO.FileSystemWatcher(Me.TheBuchDir, "*" & Me.TheBuchExt)

                With _buchWatcher
                    AddHandler .Created, AddressOf fswOnNewbuch
                    AddHandler .Renamed, AddressOf Me.fswOnDeleteBuch
                    AddHandler .Deleted, AddressOf Me.fswOnDeleteBuch
                End With

                _buchReqWatcher = New IO.FileSystemWatcher(Me.TheBuchRequestDir, "*" & Me.TheBuchReqExt)
                With _buchReqWatcher
                    AddHandler .Created, AddressOf Me.fswOnNewRequest
                    AddHandler .Renamed, AddressOf Me.fswOnRenameRequest
                    AddHandler .Deleted, AddressOf Me.fswOnDeleteRequest
                End With

                _buchReqOnDispatchWatcher = New IO.FileSystemWatcher(Me.TheBuchRequestDir, "*" & Me.TheBuchReqOnDispatchExt)
                With _buchReqOnDispatchWatcher
                    AddHandler .Created, AddressOf Me.fswOnNewReqOnDispatch
                    AddHandler .Renamed, AddressOf Me.fswOnRenameReqOnDispatch
                    AddHandler .Deleted, AddressOf Me.fswOnDeleteReqOnDispatch
                End With

                _buchReqAllWatcher = New IO.FileSystemWatcher(Me.TheBuchRequestDir, "*" & Me.TheBuchReqAllExt)
                With _buchReqAllWatcher
                    AddHandler .Created, AddressOf Me.fswOnNewRequestAll
                    AddHandler .Renamed, AddressOf Me.fswOnDeleteRequestAll
                    AddHandler .Deleted, AddressOf Me.fswOnDeleteRequestAll
                End With

                ' Events are enabled only after every handler is attached, so no event can arrive
                ' at a watcher that is only half set up.
                _buchReqAllWatcher.EnableRaisingEvents = True

                _buchWatcher.EnableRaisingEvents = True
                _buchReqWatcher.EnableRaisingEvents = True
                _buchReqOnDispatchWatcher.EnableRaisingEvents = True

            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try

            TheTracer.funcOut()

        End Sub

        Private Sub preInitGeneric(sDir As String, sFilter As String, handler As Func(Of String, Boolean))

            TheTracer.funcIn()

            Try
                ' GetFiles returns a snapshot; a missing directory throws, which is logged in the
                ' outer catch.
                Dim requestList As String() = IO.Directory.GetFiles(sDir, sFilter)
                For Each sRawRequestFile As String In requestList
                    ' A file listed in the snapshot may already have been removed by the time the
                    ' loop reaches it, so it is skipped.
                    If Not IO.File.Exists(sRawRequestFile) Then Continue For
                    ' Each handler call is isolated, so one failing file neither stops the loop
                    ' nor is logged. The Boolean result of the handler is ignored.
                    Try
                        handler.Invoke(sRawRequestFile)
                    Catch
                    End Try
                Next sRawRequestFile

            Catch ex As Exception
                TheTracer.logErr(ex)
            End Try

            TheTracer.funcOut()

        End Sub


        ''' <summary>
        ''' Launches the program-directory executable with the "/p:EABuchErstellen" argument through
        ''' the FileSystem helper. Every exception is swallowed, so callers get no sign of a failed
        ''' start.
        ''' </summary>
        Protected Shared Sub startDispatcherProcess()

            Try
                Dim sDispatchExe As String = IO.Path.Combine(RARuntime.Instance.RAPlatz.sNETProgramDir, "32dms.exe")
                Dim sArguments As String = "/p:EABuchErstellen"

                Global.galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(sDispatchExe, sArguments)

            Catch ex As Exception

            End Try

        End Sub

        Private Sub fswOnNewbuch(sender As Object, e As IO.FileSystemEventArgs)
            Me.onNewBuch(e.FullPath)
        End Sub

        Private Sub fswOnDeleteBuch(sender As Object, e As IO.FileSystemEventArgs)
            Me.onRemoveBuch(e.FullPath)
        End Sub

        Private Sub fswOnNewRequest(sender As Object, e As IO.FileSystemEventArgs)
            Me.onNewRequest(e.FullPath)
        End Sub

        ''' <summary>
        ''' A request renamed, for example to the on-dispatch extension, is first removed as a
        ''' request and then registered as on-dispatch under its new path e.FullPath.
        ''' </summary>
        Private Sub fswOnRenameRequest(sender As Object, e As IO.FileSystemEventArgs)
            'cross-File-move |--> reMake as task-file (called FSWatcher after UI-Start)
            Me.onRemoveRequest(e.FullPath)
            Me.onNewRequestOnDispatch(e.FullPath)
        End Sub

        Private Sub fswOnDeleteRequest(sender As Object, e As IO.FileSystemEventArgs)
            Me.onRemoveRequest(e.FullPath)
        End Sub

        Private Sub fswOnNewReqOnDispatch(sender As Object, e As IO.FileSystemEventArgs)
            Me.onNewRequestOnDispatch(e.FullPath)
        End Sub

        Private Sub fswOnRenameReqOnDispatch(sender As Object, e As IO.FileSystemEventArgs)
            ' If the new name still contains the on-dispatch extension, it is simply registered
            ' again. Otherwise it was renamed away from on-dispatch, so it is removed as
            ' on-dispatch and registered as a plain request.
            If e.FullPath.IndexOf(Me.TheBuchReqOnDispatchExt) >= 0 Then
                Me.onNewRequestOnDispatch(e.FullPath)
            Else
                'cross-File-move |--> reMake as task-file (called FSWatcher after UI-Start)
                Me.onRemoveRequestOnDispatch(e.FullPath)
                Me.onNewRequest(e.FullPath)
            End If
        End Sub

        Private Sub fswOnDeleteReqOnDispatch(sender As Object, e As IO.FileSystemEventArgs)
            Me.onRemoveRequestOnDispatch(e.FullPath)
        End Sub

        Private Sub fswOnNewRequestAll(sender As Object, e As IO.FileSystemEventArgs)
            Me.onNewRequestAll(e.FullPath)
        End Sub

        Private Sub fswOnRenameRequestAll(sender As Object, e As IO.FileSystemEventArgs)
            Me.onRemoveRequestAll(e.FullPath)
        End Sub

        Private Sub fswOnDeleteRequestAll(sender As Object, e As IO.FileSystemEventArgs)
            Me.onRemoveRequestAll(e.FullPath)
        End Sub


#End Region


#Region "IDisposable Support"
        ''' <summary>
        ''' Guards Dispose so that myDispose runs at most once, however often Dispose is called.
        ''' </summary>
        Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' myDispose runs only on the explicit path (disposing True); the flag is set either
            ' way, so later calls do nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    Me.myDispose()
                End If

            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Explicit disposal releases the managed resources and tells the GC that no finalization
        ''' is needed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

#End Region

End Namespace
