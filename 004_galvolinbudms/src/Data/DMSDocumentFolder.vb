' Models one folder of an electronic file's folder tree and reads and changes it through a
' DMSDocumentDataSourceBase. Most operations come in pairs: one overload uses a data source passed
' in by the caller, and the other creates a default data source and disposes it when done.
' Subfolders and documents are loaded once, on first request, and cached in fields that each have
' their own lock object. Create and delete operations run inside a WriteConnection with an
' explicit transaction; on failure they roll back and rethrow as RADMSException. Reads go through
' MySysLock and shared connections. Loading a root folder walks the whole subtree recursively and
' reports progress through the Progress event.
Imports System.ComponentModel
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.Trace
Imports galvolin.common.contracts.Exceptions


Namespace Data


	Public Class DMSDocumentFolder : Implements IProgress

#Region "GUI-Properties"

		''' <summary>
		''' Setting the name marks the folder dirty, so a later Update writes it through
		''' ChangeFolder.
		''' </summary>
		Public Property Name As String
            Set(value As String)
                _Name = value
                _dirty = True
            End Set
            Get
                Return _Name

            End Get
        End Property

		Private _Name As String

        ''' <summary>
        ''' Unlike Name and ParentID, setting the ID does not mark the folder dirty, so a changed ID
        ''' alone is never sent by Update.
        ''' </summary>
        Public Property ID As String
            Set(value As String)
                _id = value
            End Set
            Get
                Return _id
            End Get
        End Property

        Private _id As String

        ''' <summary>
        ''' Setting the parent marks the folder dirty, so Update passes the new parent to
        ''' ChangeFolder.
        ''' </summary>
        Public Property ParentID As String
            Set(value As String)
                _parentID = value
                _dirty = True
            End Set
            Get
                Return _parentID
            End Get
        End Property

        Private _parentID As String

#End Region


        '''' <summary>
        '''' ALT!
        '''' aber wird noch von v_AblageordnerBase verwendet in rm.Textview
        '''' </summary>
        '''' <remarks></remarks>
        Friend Property _Documents As IEnumerable(Of DMSDocumentFields) = Nothing
        ''' <summary>
        ''' Lock object that guards every read and write of _Documents in GetDocuments.
        ''' </summary>
        Friend Property _DocumentsSyncObject As Object = New Object

        ''' <summary>
        ''' Becomes True through the Name and ParentID setters. Constructors reset it after
        ''' assigning through those setters, and Update clears it once ChangeFolder has returned.
        ''' </summary>
        Private _dirty As Boolean
        ''' <summary>
        ''' Cached subfolders. Nothing means not loaded yet: GetChildren fills it once, and
        ''' CreateFolderChain resets it on the parent.
        ''' </summary>
        Protected _childern As DMSDocumentFolderCollection = Nothing
        ''' <summary>
        ''' Lock object that guards loading and reading _childern in GetChildren.
        ''' </summary>
        Protected _childernSyncObject As New Object

        Private Shared Tracer As New clsTraceNet("DMSFolder")

        ''' <summary>
        ''' Konstruktor für zu erstellende Objekte
        ''' </summary>
        ''' <param name="id"></param>
        ''' <param name="name"></param>
        ''' <param name="parentID"></param>
        ''' <remarks></remarks>
        Public Sub New(id As String, name As String, parentID As String)

            Me.ID = id
            Me.Name = name
            Me.ParentID = parentID
            ' The setters used above have set _dirty, so it is cleared here so that a freshly
            ' built object counts as unchanged.
            Me._dirty = False
        End Sub

		''' <summary>
		''' Konstruktor für Root-Folder einer Akte.
		''' </summary>
		''' <param name="aktennummer"></param>
		''' <remarks></remarks>
		Public Sub New(aktennummer As Aktennummer)
			' Uses its own data source, disposed at End Using. PoolPath must be set before
			' sAkteToParentNodeID so the root node is looked up in the Aktennummer's pool.
			Using dbDataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				dbDataSource.PoolPath = aktennummer.PoolPath

				Me.ID = dbDataSource.sAkteToParentNodeID(aktennummer)
				Me.ParentID = Nothing
				' The long description wins unless it is null or empty. For example, Akte "12",
				' long "" and short "Miete" gives "Akte 12 - Miete".
				Me.Name = String.Format("Akte {0} - {1}", aktennummer.Akte, If(String.IsNullOrEmpty(aktennummer.AktenBezeichnungLang), aktennummer.AktenBezeichnungKurz.RANoNothing, aktennummer.AktenBezeichnungLang))
			End Using

			Me._dirty = False
        End Sub

		''' <summary>
		''' Konstruktor für Root-Folder einer Akte.
		''' </summary>
		''' <param name="aktennummer"></param>
		''' <remarks></remarks>
		Public Sub New(ds As DMSDocumentDataSourceBase, aktennummer As Aktennummer)
			' Changes PoolPath on the caller's data source, and the new value stays set after the
			' constructor returns.
			ds.PoolPath = aktennummer.PoolPath

			Me.ID = ds.sAkteToParentNodeID(aktennummer)
			Me.ParentID = Nothing
			Me.Name = String.Format("Akte {0} - {1}", aktennummer.Akte, If(String.IsNullOrEmpty(aktennummer.AktenBezeichnungLang), aktennummer.AktenBezeichnungKurz.RANoNothing, aktennummer.AktenBezeichnungLang))

			Me._dirty = False
		End Sub

		Public Sub New(ds As DMSDocumentDataSourceBase, id As String)
			Me.ID = id
            ' For a root folder only the ID is set; Name and ParentID stay Nothing.
            If (ds.IsRootFolder(id) = False) Then
                Me.Name = ds.GetFolderName(id)
                Me.ParentID = ds.GetParentFolderID(id)
            End If
            Me._dirty = False
        End Sub

		''' <summary>
		''' Konstruktor für bestehende Objekte
		''' </summary>
		''' <remarks></remarks>
		Public Sub New(id As String)
			' Same lookup as the constructor that takes a data source, but with a default data
			' source that is disposed before the method returns.
			Using dbDataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Me.ID = id
				If (dbDataSource.IsRootFolder(id) = False) Then
					Me.Name = dbDataSource.GetFolderName(id)
					Me.ParentID = dbDataSource.GetParentFolderID(id)
				End If
			End Using
			Me._dirty = False
		End Sub

		''' <summary>
		''' liefert eine Liste der Unterordner.
		''' für den Ordner als Achtung, dies ist keine live-liste. 
		''' Das heißt, dass Änderungen erst aktiv gemacht werden müssen.
		''' Notlösung!!!
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
        Public Function GetChildren() As DMSDocumentFolderCollection
            ' The data source is disposed after the call, but the returned collection is already
            ' cached in _childern and stays usable.
            Using dbDataSource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Return GetChildren(dbDataSource)
            End Using

        End Function

        Public Function GetChildren(ds As DMSDocumentDataSourceBase) As DMSDocumentFolderCollection
            ' The lock is held for the whole database load, so concurrent callers wait, and the
            ' load runs only once per object. Later calls return the cache even when they pass a
            ' different data source.
            SyncLock _childernSyncObject
                If (_childern Is Nothing) Then
                    Using ds.CreateSharedConnection
                        ' A root folder loads its entire subtree and reports progress on this
                        ' object; any other folder loads only its direct children.
                        If IsRootFolder(ds, ID) Then
                            _childern = GetFoldersForRoot(ds, Me, ID)
                        Else
                            _childern = DMSDocumentFolder.GetFolders(ds, ID)
                        End If
                    End Using
                End If
            End SyncLock
            Return _childern
        End Function

        ''' <summary>
        ''' Passing Nothing as the root object means no progress events are raised for this load.
        ''' </summary>
        Public Shared Function GetFolders(aktennummer As Aktennummer) As DMSDocumentFolderCollection
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                ds.PoolPath = aktennummer.PoolPath

                Return GetFoldersForRoot(ds, Nothing, ds.sAkteToParentNodeID(aktennummer))
            End Using
        End Function

        Public Sub Delete(ds As DMSDocumentDataSourceBase)
            ' Delete runs in its own transaction on a write connection. Any failure rolls back and
            ' is wrapped in RADMSException with the original exception as inner exception.
            Using New WriteConnection(ds)
                ds.BeginTransaction()
                Try
                    ds.DeleteFolder(Me.ID)

                    ds.Commit()
                Catch ex As Exception
                    ds.Rollback()
                    Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Löschen eines neuen E-Akte Unterordners", ex)
                End Try
            End Using
        End Sub

		''' <summary>
		''' liefert eine Liste der Dokumente.
		''' für den Ordner als Achtung, dies ist keine live-liste. 
		''' Das heißt, dass Änderungen erst aktiv gemacht werden müssen.
		''' Notlösung!!!
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetDocuments(ds As DMSDocumentDataSourceBase) As IEnumerable(Of DMSDocumentFields)
			Tracer.funcIn(Me.ID)

            Dim shouldLoadDocument As Boolean = False
            SyncLock _DocumentsSyncObject
                shouldLoadDocument = (_Documents Is Nothing)
            End SyncLock
            If (shouldLoadDocument) Then
                ' MySysLock is held for all queries below, including the recursive child load.
                Using locker As New MySysLock(ds)
                    ' For a root folder the subtree is loaded first, then documents for all
                    ' folders are requested in one call.
                    If (IsRootFolder(ds, ID)) Then
                        Tracer.logInfo("Rootfolder")
                        Dim ProgTask As Task = Nothing

                        Dim parallelLoadTaskAction As Action(Of DMSDocumentDataSourceBase) =
                        Sub(datasource As DMSDocumentDataSourceBase)
                            Tracer.logInfo("parallel GetChildren Start")
                            GetChildren(datasource)
                            Tracer.logInfo("parallel GetChildren End")
                        End Sub

                        ' The delegate is invoked directly on the calling thread, so all
                        ' subfolders are cached in _childern before the document query starts.
                        parallelLoadTaskAction(ds)

                        Dim prog =
                        Sub(sender As Object, e As ProgressEventArgs)
                            Me.OnProgress(e)
                        End Sub
                        ' Forwards the data source's progress to this folder's subscribers. The
                        ' handler is removed in Finally so it does not stay attached to the
                        ' caller's data source.
                        AddHandler ds.Progress, prog
                        Try
                            Tracer.logInfo("QueryDocumentsForAllFolders ?")
                            ' Receives this folder itself. If _Documents is still Nothing
                            ' afterwards, the check further down loads this folder's own
                            ' documents.
                            ds.QueryDocumentsForAllFolders(Me)
                            Exit Try
                        Catch ex As NotImplementedException
                            Tracer.logInfo("QueryDocumentsForAllFolders not implemented")
                            Using docs As New DMSDocumentList(ds)
                                ds.QueryDocuments(Me.ID, docs)
                                SyncLock _DocumentsSyncObject
                                    ' The documents are copied into a List so that the cached
                                    ' result stays readable after the DMSDocumentList is disposed.
                                    _Documents = New List(Of DMSDocumentFields)(docs)
                                End SyncLock
                            End Using
                            Exit Try
                        Catch ex As Exception
                            Throw
                        Finally
                            If (ProgTask IsNot Nothing) Then
                                ProgTask.Wait()
                            End If
                            RemoveHandler ds.Progress, prog
                        End Try
                    End If


                    ' This path serves non-root folders, and also root folders for which the steps
                    ' above left _Documents unset.
                    If (_Documents Is Nothing) Then
                        Tracer.logInfo("not root. Getting documents")
                        Using docs As New DMSDocumentList(ds)
                            ds.QueryDocuments(ID, docs)
                            SyncLock _DocumentsSyncObject
                                _Documents = New List(Of DMSDocumentFields)(docs)
                            End SyncLock
                        End Using
                    End If
                End Using
            End If
            Tracer.funcOut(Me.ID)

            ' The cache is read under the same lock that guards its assignment.
            SyncLock _DocumentsSyncObject
                Return _Documents
            End SyncLock
        End Function


        Public Sub Delete()
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Delete(ds)
            End Using
        End Sub

        Public Function GetDocuments() As IEnumerable(Of DMSDocumentFields)
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Return GetDocuments(ds)
            End Using
        End Function

		''' <summary>
		''' Update eines DMSDocumentFields
		''' </summary>
		''' <remarks></remarks>
		<Description("")>
        Public Sub Update()
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Update(ds)
            End Using
        End Sub

        ''' <summary>
        ''' Writes only when Name or ParentID changed. If ChangeFolder throws, _dirty stays True, so
        ''' a later Update tries again.
        ''' </summary>
        Public Sub Update(ds As DMSDocumentDataSourceBase)
            If (Me._dirty = True) Then
                Using New MySysLock(ds)
                    ds.ChangeFolder(Me)
                End Using
                Me._dirty = False
            End If
        End Sub

		''' <summary>
		''' Removes the folder and its contents in one transaction. deleteMode is passed on
		''' unchanged to DeleteFolderWithAllContents.
		''' </summary>
		Public Sub DeleteWithAllContents(ds As DMSDocumentDataSourceBase, deleteMode As DMSDocument.DeleteMode)
			Using New WriteConnection(ds)
				ds.BeginTransaction()
				Try
					ds.DeleteFolderWithAllContents(Me.ID, deleteMode)

					ds.Commit()
				Catch ex As Exception
					ds.Rollback()
					Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Löschen eines E-Akte Unterordners", ex)
				End Try
			End Using
		End Sub

		''' <summary>
		''' Same as the overload that takes a data source, but on a default data source that is
		''' disposed afterwards.
		''' </summary>
		Public Sub DeleteWithAllContents(deleteMode As DMSDocument.DeleteMode)
			Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Using New WriteConnection(ds)
					ds.BeginTransaction()
					Try
						ds.DeleteFolderWithAllContents(Me.ID, deleteMode)

						ds.Commit()
					Catch ex As Exception
						ds.Rollback()
						Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Löschen eines E-Akte Unterordners", ex)
					End Try
				End Using
			End Using
		End Sub


		''' <summary>
		''' Uses DeleteMode.DBEintragUndDateiloeschen as the fixed mode.
		''' </summary>
		Public Sub DeleteWithAllContents(ds As DMSDocumentDataSourceBase)
			Using New WriteConnection(ds)
				ds.BeginTransaction()
				Try
					ds.DeleteFolderWithAllContents(Me.ID, DMSDocument.DeleteMode.DBEintragUndDateiloeschen)

					ds.Commit()
				Catch ex As Exception
					ds.Rollback()
					Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Löschen eines E-Akte Unterordners", ex)
				End Try
			End Using
		End Sub

		''' <summary>
		''' Combines the default data source with the fixed DBEintragUndDateiloeschen mode.
		''' </summary>
		Public Sub DeleteWithAllContents()
			Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Using New WriteConnection(ds)
					ds.BeginTransaction()
					Try
						ds.DeleteFolderWithAllContents(Me.ID, DMSDocument.DeleteMode.DBEintragUndDateiloeschen)

						ds.Commit()
					Catch ex As Exception
						ds.Rollback()
						Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Löschen eines E-Akte Unterordners", ex)
					End Try
				End Using
			End Using
		End Sub

		''' <summary>
		''' Returns only the direct subfolders of folderID. If the tree collection is Nothing, the
		''' result is an empty collection, not Nothing.
		''' </summary>
		Public Shared Function GetFolders(ds As DMSDocumentDataSourceBase, folderID As String) As DMSDocumentFolderCollection
			Dim retval As New DMSDocumentFolderCollection

			Using New MySysLock(ds)
				Using ds.CreateSharedConnection()
					Dim trees As EATreeNodeItemCollection = ds.GetEATreeNodeItemCollection(folderID)
					If trees IsNot Nothing Then
						For Each tree In trees
							' Built with the three-argument constructor, so each new folder starts
							' not dirty and with no children or documents loaded.
							retval.Add(New DMSDocumentFolder(
							tree.Value.FolderID.ToString(), 'ID
							tree.Value.FolderName,
							tree.Value.ParentFolderID))
						Next
					End If

					Return retval
				End Using
			End Using
		End Function

		''' <summary>
		''' Loads the direct children first, then fills each child's _childern cache recursively
		''' through GetSubFolders. rootFolderObject, which may be Nothing, receives progress for the
		''' top level.
		''' </summary>
		Private Shared Function GetFoldersForRoot(ds As DMSDocumentDataSourceBase, rootFolderObject As DMSDocumentFolder, folderID As String) As DMSDocumentFolderCollection
			Dim Result As DMSDocumentFolderCollection



			Result = DMSDocumentFolder.GetFolders(ds, folderID)

            Dim parallelLoadTaskAction As Action(Of DMSDocumentDataSourceBase) =
            Sub(datasource As DMSDocumentDataSourceBase)
                Tracer.logInfo("parallel GetSubFolders Start")
                ' One shared connection is opened for the whole recursive walk.
                Using datasource.CreateSharedConnection()
                    DMSDocumentFolder.GetSubFolders(datasource, rootFolderObject, Result)
                End Using
                Tracer.logInfo("parallel GetSubFolders End")
            End Sub
            parallelLoadTaskAction(ds)
            Return Result
		End Function

		''' <summary>
		''' unterordner from Root ermitteln, evtl. durch Progress unterstützen
		''' wird rekursiv aufgerufen
		''' </summary>
		''' <param name="ds">Datenbasis</param>
		''' <param name="rootFolderObject">Wurzelordner-Objekz, kann Nothing sein (wenn kein Progress)</param>
		''' <param name="folders"></param>
		''' <remarks></remarks>
		Private Shared Sub GetSubFolders(ds As DMSDocumentDataSourceBase, rootFolderObject As DMSDocumentFolder, folders As DMSDocumentFolderCollection)

			' Does nothing for a null or empty collection, which ends the recursion at leaf
			' folders.
			If folders.IsNullOrEmpty = False Then
				' progArgs is assigned only when rootFolderObject is set, and every use below
				' checks the same condition.
				Dim progArgs As ProgressEventArgs
				If (rootFolderObject IsNot Nothing) Then
					'rootfolderobject kann nur für Root übergeben werden
                    progArgs = New ProgressEventArgs
                    progArgs.ProgressMin = 0
                    ' Example: 3 folders give ProgressMax 3. Events go out with ProgressCurrent 0,
                    ' 1 and 2 before each folder, and a final one after the loop with 3.
                    progArgs.ProgressMax = folders.Count
                    progArgs.ProgressCurrent = 0
                End If

                For Each folder As DMSDocumentFolder In folders
                    If (rootFolderObject IsNot Nothing) Then
                        progArgs.InfoText = String.Format("Ordner '{0}' wird eingelesen", folder.Name)
                        rootFolderObject.OnProgress(progArgs)
                        progArgs.ProgressCurrent += 1
                    End If

                    ' Recurses through GetChildren, which caches this folder's subfolders. In that
                    ' call the folder itself is the progress target for its own children.
                    GetSubFolders(ds, folder) 'unterfolder des folders klären
                Next

                If (rootFolderObject IsNot Nothing) Then
                    rootFolderObject.OnProgress(progArgs)
                    progArgs.ProgressCurrent += 1
                End If
            End If
        End Sub

        Private Shared Sub GetSubFolders(ds As DMSDocumentDataSourceBase, folders As DMSDocumentFolderCollection)
            GetSubFolders(ds, Nothing, folders)
        End Sub

        ''' <summary>
        ''' Passes the folder both as progress target and as source of the child collection. A
        ''' Nothing folder ends the branch.
        ''' </summary>
        Private Shared Sub GetSubFolders(ds As DMSDocumentDataSourceBase, folder As DMSDocumentFolder)
            If (folder IsNot Nothing) Then
                GetSubFolders(ds, folder, folder.GetChildren(ds))
            End If
        End Sub

        ''' <summary>
        ''' Works on the caller's data source and leaves its PoolPath changed to the Aktennummer's
        ''' pool.
        ''' </summary>
        Public Shared Function GetFolders(ds As DMSDocumentDataSourceBase, aktennummer As Aktennummer) As DMSDocumentFolderCollection
            ds.PoolPath = aktennummer.PoolPath

            Return GetFoldersForRoot(ds, Nothing, ds.sAkteToParentNodeID(aktennummer))
        End Function

		<Obsolete("Die Variante ohne Aktennummer verwenden. Die Aktennnummer wird bei dieser Funktion ignoriert")>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
		Public Shared Function CreateFolder(ds As DMSDocumentDataSourceBase, akte As Aktennummer, parentFolder As DMSDocumentFolder, name As String) As DMSDocumentFolder
			Using New WriteConnection(ds)
				ds.BeginTransaction()
				Try
					Dim folder As DMSDocumentFolder = Nothing

					' A root folder for the Aktennummer is built as parent only when no
					' parentFolder is given and akte is set; otherwise parentFolder is passed
					' through as it is.
					If (parentFolder Is Nothing) AndAlso (akte IsNot Nothing) Then
						Dim rootFolder As New DMSDocumentFolder(ds, akte)
						folder = ds.CreateFolder(rootFolder, name)
					Else
						folder = ds.CreateFolder(parentFolder, name)
					End If
					ds.Commit()
					Return folder
				Catch ex As Exception
					ds.Rollback()
					Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Erstellen eines neuen E-Akte Unterordners", ex)
				End Try
			End Using
		End Function

		<Obsolete("Die Variante ohne Aktennummer verwenden. Die Aktennnummer wird bei dieser Funktion ignoriert")>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)>
		Public Shared Function CreateFolder(
			akte As Aktennummer, parentFolder As DMSDocumentFolder, name As String
			) As DMSDocumentFolder
			Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Return CreateFolder(ds, akte, parentFolder, name)
			End Using
		End Function

		''' <summary>
		''' Wraps the data source's CreateFolder in its own transaction and returns the folder it
		''' produced.
		''' </summary>
		Public Shared Function CreateFolder(ds As DMSDocumentDataSourceBase, parentFolder As DMSDocumentFolder, name As String) As DMSDocumentFolder
			Using New WriteConnection(ds)
				ds.BeginTransaction()
				Try
					Dim folder As DMSDocumentFolder = ds.CreateFolder(parentFolder, name)

					ds.Commit()

					Return folder
				Catch ex As Exception
					ds.Rollback()
					Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Erstellen eines neuen E-Akte Unterordners", ex)
				End Try
			End Using
		End Function


		''' <summary>
		''' Creates each missing level of a backslash-separated path in one transaction. Tabs are
		''' removed and empty fragments are dropped, so "A\\b\\" yields the fragments "A" and "b".
		''' </summary>
		Public Shared Function CreateFolderChain(ds As DMSDocumentDataSourceBase, parentFolder As DMSDocumentFolder, name As String) As IEnumerable(Of DMSDocumentFolder)
			name = name.Replace(MainConstants.vbTab, "")
			Dim folders As LinkedList(Of DMSDocumentFolder) = New LinkedList(Of DMSDocumentFolder)
            Using New WriteConnection(ds)
                ds.BeginTransaction()
                Try
                    Dim myParentFolder As DMSDocumentFolder
                    myParentFolder = parentFolder
                    ' Resets the parent's cached children so that a later GetChildren reloads
                    ' them, including folders created here.
                    myParentFolder._childern = Nothing 'check all childern of this folder
                    Dim actFolder As DMSDocumentFolder = Nothing
                    For Each nameFragment As String In name.Split(New Char() {"\"c}, StringSplitOptions.RemoveEmptyEntries)
                        ' The name match ignores case, so an existing "a" is reused for the
                        ' fragment "A". If several folders match, the first one returned by
                        ' GetFolders is used.
                        Dim subfolder As DMSDocumentFolder = (From c In GetFolders(ds, myParentFolder.ID) Where String.Equals(c.Name, nameFragment, StringComparison.OrdinalIgnoreCase)).FirstOrDefault

						If subfolder Is Nothing Then
							actFolder = ds.CreateFolder(myParentFolder, nameFragment)
						Else
							actFolder = subfolder
						End If

                        folders.AddLast(actFolder)
                        myParentFolder = actFolder
                    Next

                    ds.Commit()

                    ' The list holds one folder per fragment, from outermost to innermost. A name
                    ' made only of separators returns an empty list and creates nothing.
                    Return folders
                Catch ex As Exception
                    ds.Rollback()
                    Throw New galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Erstellen eines neuen E-Akte Unterordners", ex)
                End Try
			End Using
		End Function

		Public Shared Function CreateFolder(parentFolder As DMSDocumentFolder, name As String) As DMSDocumentFolder
			Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Return CreateFolder(ds, parentFolder, name)
			End Using
		End Function


		''' <summary>
		''' The ID goes through RANoNothing and RAToInteger(0). Converting the integer to Boolean
		''' then gives False for 0 and True for any other value, including negatives such as -1.
		''' </summary>
		Public Shared Function IsIDValid(id As String) As Boolean

			Return CType(id.RANoNothing.RAToInteger(0), Boolean)


		End Function

		Public Shared ReadOnly Property Empty As String
			Get
				Return String.Empty
			End Get
		End Property

		Public Shared Function IsRootFolder(folderID As String) As Boolean
			Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
				Using New MySysLock(ds)
					Return ds.IsRootFolder(folderID)
				End Using
			End Using
		End Function

		''' <summary>
		''' Checks for a root folder under MySysLock and a shared connection on the caller's data
		''' source.
		''' </summary>
		Public Shared Function IsRootFolder(ds As DMSDocumentDataSourceBase, folderID As String) As Boolean
			Using New MySysLock(ds)
				Using ds.CreateSharedConnection()
					Return ds.IsRootFolder(folderID)
				End Using
			End Using
		End Function

		''' <summary>
		''' Asks the data source whether folderID has subfolders, under the same lock and shared
		''' connection as IsRootFolder.
		''' </summary>
		Public Shared Function SubFolderExists(ds As DMSDocumentDataSourceBase, folderID As String) As Boolean
			Using New MySysLock(ds)
				Using ds.CreateSharedConnection()
					Return ds.SubFolderExists(folderID)
				End Using
			End Using
		End Function

        ''' <summary>
        ''' Same check on a default data source, which is disposed after the answer is read.
        ''' </summary>
        Public Shared Function SubFolderExists(folderID As String) As Boolean
            Using ds As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
                Using New MySysLock(ds)
                    Using ds.CreateSharedConnection()
                        Return ds.SubFolderExists(folderID)
                    End Using
                End Using
            End Using
        End Function


#Region "IProgress"
        Public Event Progress As ProgressEventHandler Implements IProgress.Progress

        ''' <summary>
        ''' Raised from GetDocuments, which forwards the data source's progress, and from
        ''' GetSubFolders during the recursive subfolder load.
        ''' </summary>
        Private Sub OnProgress(e As ProgressEventArgs)
            RaiseEvent Progress(Me, e)
		End Sub

		#End Region
	End Class

	''' <summary>
	''' Plain list of folders. It is used as the result of GetFolders and as the type of the
	''' _childern cache.
	''' </summary>
	Public Class DMSDocumentFolderCollection : Inherits List(Of DMSDocumentFolder)
	End Class
End Namespace
