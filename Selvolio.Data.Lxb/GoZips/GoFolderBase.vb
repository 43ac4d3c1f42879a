' Selvolio.Data.Lxb (no part holds it): one container file of an LXB case file, unpacked on demand.
Imports System.IO
Imports Ionic.Zip
Imports Selvolio.Data.Lxb.DMS.GoZips.Interfaces

Namespace DMS.GoZips

    ''' <summary>
    ''' A container file (zip, encrypted with one of TheDecryptionPasswords) holds the documents of a
    ''' folder, each with an XML description, the folder's description file and nested containers
    ''' (sub folders). With externSubDirectories the sub folders of the root are the files beside
    ''' it named "root~ID.ext". Unpack extracts into a temporary directory, reads every description
    ''' and hands each document (and its attachments) to OnAddingGoDocument.
    ''' </summary>
    Public MustInherit Class GoFolderBase
        Implements IGoFolder

        ''' <summary>
        ''' Path of this container file; GetFolders derives both the nested-file pattern (from its
        ''' extension) and the "~ID" sibling pattern (from its name without extension) from it.
        ''' </summary>
        Private ReadOnly _fileName As String
        ''' <summary>
        ''' Nothing marks the root container; containers created by GetFolders receive the file name
        ''' of the container that listed them.
        ''' </summary>
        Private ReadOnly _parentID As String
        Private ReadOnly _externSubDirectories As Boolean
        ''' <summary>
        ''' Stays Nothing until Extract has succeeded, so it also serves as the IsUnpacked flag;
        ''' Dispose resets it, after which a later Unpack extracts again into a new directory.
        ''' </summary>
        Private _unpackDirectory As String
        ''' <summary>
        ''' Filled in pre-order by AddDocument: each document comes before its children, all in one
        ''' flat list.
        ''' </summary>
        Private ReadOnly _documents As New List(Of IGoDocument)
        ''' <summary>
        ''' Nothing until GetFolders first builds the list; from then on that list is returned as it
        ''' is.
        ''' </summary>
        Private _folders As List(Of IGoFolder)

        Public Sub New(fromFile As String, parentID As String, externSubDirectories As Boolean)
            _fileName = fromFile
            _parentID = parentID
            _externSubDirectories = externSubDirectories
        End Sub

        ''' <summary>Whether Unpack also unpacks all sub folders at once.</summary>
        Public Property ShouldUnpackAllFile As Boolean = True

        Public ReadOnly Property FileName As String Implements IGoFolder.FileName
            Get
                Return _fileName
            End Get
        End Property

        Public ReadOnly Property ParentID As String
            Get
                Return _parentID
            End Get
        End Property

        Public ReadOnly Property IsUnpacked As Boolean
            Get
                Return _unpackDirectory IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' May return Nothing, and Unpack then skips that XML file.
        ''' </summary>
        Public MustOverride Function deserializeLXBFrom(sFilename As String) As LXBDocumentBase
        ''' <summary>
        ''' GetFolders always passes this container's file name as parentID and False, so nested and
        ''' sibling containers never scan for "~ID" siblings themselves.
        ''' </summary>
        Public MustOverride Function createNewInstance(fromFile As String, parentID As String, externSubDirectories As Boolean) As IGoFolder
        Public MustOverride Function createNewGoDocument(lxbDoc As ILXBDocument) As IGoDocument
        ''' <summary>Called for each description read, so that reading does not count as a change.</summary>
        Public MustOverride Sub SetDocAsUnchanged(doc As ILXBDocument)
        ''' <summary>
        ''' Nothing is allowed: Extract then makes only the attempt without a password.
        ''' </summary>
        Public MustOverride ReadOnly Property TheDecryptionPasswords As IEnumerable(Of String)
        Public MustOverride ReadOnly Property TheDescriptionFilename As String
        Public MustOverride ReadOnly Property TheTracer As ILXBFuncTracer
        Public MustOverride Sub KillFile(sFile As String)
        ''' <summary>
        ''' Receives the unpack directory when the folder is disposed.
        ''' </summary>
        Public MustOverride Sub KillDirectoryOnProcessEnd(sDir As String)

        ''' <summary>
        ''' The base adds to the list GetDocuments returns, so an override that does not call MyBase
        ''' keeps the document out of GetDocuments.
        ''' </summary>
        Protected Overridable Sub OnAddingGoDocument(godoc As IGoDocument)
            _documents.Add(godoc)
        End Sub

        ''' <summary>Unpacks into targetDirectory (a new temporary directory when Nothing); a second call does nothing.</summary>
        Public Sub Unpack(targetDirectory As String)
            ' Keeps repeated calls from GetDocuments and GetFolders from extracting again.
            If IsUnpacked Then Return
            TheTracer.funcIn("{0}", _fileName)
            Try
                ' Without a target, each container gets its own directory, e.g. "lxb_" followed by
                ' 32 hex digits (Guid format "N") under the temp path.
                Dim target = If(targetDirectory, Path.Combine(Path.GetTempPath(), "lxb_" & Guid.NewGuid().ToString("N")))
                Directory.CreateDirectory(target)
                Extract(target)
                ' Set before the descriptions are read and before GetFolders runs: GetFolders
                ' calls Unpack, which then returns at once instead of extracting again, and
                ' GetFolders lists files from this directory.
                _unpackDirectory = target

                ' Only XML files at the top of the target are read; the description file is
                ' matched by name without regard to case and skipped.
                For Each xmlFile In Directory.GetFiles(target, "*.xml")
                    If String.Equals(Path.GetFileName(xmlFile), TheDescriptionFilename, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim doc = deserializeLXBFrom(xmlFile)
                    If doc IsNot Nothing Then AddDocument(doc, target)
                Next

                If ShouldUnpackAllFile Then
                    For Each folder In GetFolders()
                        ' Each child unpacks into its own temporary directory and, with its own
                        ' ShouldUnpackAllFile set, unpacks its children in turn; folders that are
                        ' not a GoFolderBase are skipped.
                        TryCast(folder, GoFolderBase)?.Unpack(Nothing)
                    Next
                End If
            Catch ex As Exception
                TheTracer.logErr(ex)
                Throw
            Finally
                TheTracer.funcOut("{0}", _fileName)
            End Try
        End Sub

        Private Sub AddDocument(doc As ILXBDocument, directory As String)
            ' A relative name is anchored to the unpack directory, e.g. "brief.pdf" becomes
            ' target\brief.pdf; empty and rooted names stay as they are.
            If Not String.IsNullOrEmpty(doc.DocumentFilename) AndAlso Not Path.IsPathRooted(doc.DocumentFilename) Then
                doc.DocumentFilename = Path.Combine(directory, doc.DocumentFilename)
            End If
            ' Runs after the path rewrite, so the rewrite is not seen as a change.
            SetDocAsUnchanged(doc)
            OnAddingGoDocument(createNewGoDocument(doc))
            If doc.Children IsNot Nothing Then
                For Each child In doc.Children
                    ' Children are resolved against the same directory and added after their
                    ' parent.
                    If child IsNot Nothing Then AddDocument(child, directory)
                Next
            End If
        End Sub

        ''' <summary>Tries each password (and none) until the whole container extracts.</summary>
        Private Sub Extract(target As String)
            ' The leading Nothing makes the first attempt without a password; an empty password is
            ' also extracted without one.
            Dim passwords As New List(Of String) From {Nothing}
            If TheDecryptionPasswords IsNot Nothing Then passwords.AddRange(TheDecryptionPasswords)
            Dim lastError As Exception = Nothing
            For Each pwd In passwords
                Try
                    ' Each attempt reopens the file and extracts every entry again with overwrite,
                    ' so files left by a failed attempt are replaced.
                    Using zip = ZipFile.Read(_fileName)
                        For Each entry In zip.Entries
                            If String.IsNullOrEmpty(pwd) Then
                                entry.Extract(target, ExtractExistingFileAction.OverwriteSilently)
                            Else
                                entry.ExtractWithPassword(target, ExtractExistingFileAction.OverwriteSilently, pwd)
                            End If
                        Next
                    End Using
                    Return
                Catch ex As Exception When TypeOf ex Is BadPasswordException OrElse TypeOf ex Is ZipException OrElse TypeOf ex Is Ionic.Zlib.ZlibException
                    lastError = ex
                End Try
            Next
            ' Reached only when every attempt failed; the last zip error is kept as the inner
            ' exception.
            Throw New InvalidDataException("Der Container " & _fileName & " lässt sich mit keinem Kennwort entpacken.", lastError)
        End Sub

        Public Function GetDocuments() As IEnumerable(Of IGoDocument) Implements IGoFolder.GetDocuments
            Unpack(Nothing)
            ' The live list is returned, so a later Dispose empties it for callers that hold it.
            Return _documents
        End Function

        ''' <summary>The nested containers, and for the root with external sub folders the "root~ID" files beside it.</summary>
        Public Function GetFolders() As IEnumerable(Of IGoFolder) Implements IGoFolder.GetFolders
            If _folders Is Nothing Then
                Unpack(Nothing)
                Dim folders As New List(Of IGoFolder)
                Dim ext = Path.GetExtension(_fileName)
                ' Nested containers share this container's extension, e.g. "akte.lxb" searches
                ' "*.lxb" in the unpack directory.
                For Each nested In Directory.GetFiles(_unpackDirectory, "*" & ext)
                    folders.Add(createNewInstance(nested, _fileName, False))
                Next
                If _externSubDirectories AndAlso _parentID Is Nothing Then
                    Dim dir = Path.GetDirectoryName(_fileName)
                    Dim baseName = Path.GetFileNameWithoutExtension(_fileName)
                    For Each sibling In Directory.GetFiles(dir, baseName & "~*" & ext)
                        ' For base name "akte", "akte~12.lxb" yields "12" (the +1 skips the "~")
                        ' and is taken; "akte~x1.lxb" and "akte~.lxb" are skipped.
                        Dim id = Path.GetFileNameWithoutExtension(sibling).Substring(baseName.Length + 1)
                        If id.Length > 0 AndAlso id.All(AddressOf Char.IsDigit) Then folders.Add(createNewInstance(sibling, _fileName, False))
                    Next
                End If
                _folders = folders
            End If
            Return _folders
        End Function

        ''' <summary>
        ''' Children are disposed before this folder; resetting _folders makes a later GetFolders
        ''' build the list again, which plain Dispose does not do.
        ''' </summary>
        Public Sub DisposeWithChildren() Implements IGoFolder.DisposeWithChildren
            If _folders IsNot Nothing Then
                For Each folder In _folders
                    folder.DisposeWithChildren()
                Next
                _folders = Nothing
            End If
            Dispose()
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only an unpacked folder has anything to release, so a second call does nothing.
            If _unpackDirectory IsNot Nothing Then
                KillDirectoryOnProcessEnd(_unpackDirectory)
                _unpackDirectory = Nothing
                _documents.Clear()
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
