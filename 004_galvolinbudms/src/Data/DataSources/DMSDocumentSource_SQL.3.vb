' Moves DMS data between SQL data sources and manages the folder tree stored in tblElo_TreeNodes,
' with folder names kept as rows in tblElo_Text. The copy helpers subscribe to the RowToBeCopied
' event while CopyDataTableTo runs, so each copied archive row can be collected or adjusted. They
' report progress through OnProgress and stop with OperationCanceledException when a listener sets
' Cancel. Folder methods first resolve a folder name to an IDText, reusing a matching text row in
' the current pool or inserting a new one, and then write tree nodes that point at that text.
' Document queries return a folder's top-level archive rows together with their direct child
' documents.
Imports System.Data.Common

Imports galvolin.bu.dms.Data.DBColumn
Imports galvolin.bu.dms.Data.DataSources.SQL

Imports rm.ra.global.definitions
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace Data.DataSources

    Partial Friend Class DMSDocumentSource_SQL : Inherits DMSDocumentDataSourceBase
        Implements galvolin.bu.dms.Data.Protocol.IProtocolEvents
        Implements IDataSourceVB6Bridge
        Implements IAkteChangeInfo

        ''' <summary>
        ''' Turns the current reader row into insert parameters for dsTarget. Each column's
        ''' properties are looked up by the reader's column name in the target table, so the
        ''' parameter list follows the reader's column order. A column unknown to the target
        ''' therefore fails in the lookup, not later at insert time.
        ''' </summary>
        Private Function DataReaderValuesToParameter(ByVal dsTarget As DMSDocumentSource_SQL, ByVal tabelname As String, rdr As Global.System.Data.Common.DbDataReader) As List(Of CommandParameter)
            ' The capacity is preset to FieldCount because exactly one parameter is added per
            ' column.
            Dim retrdr As New List(Of CommandParameter)(rdr.FieldCount)

            For i = 0 To rdr.FieldCount - 1

                Dim TableColumnProperties = dsTarget.GetDataTableFieldProperties(tabelname, rdr.GetName(i))

                retrdr.Add(TableColumnProperties.CreateCommandParameter(dsTarget, rdr.GetValue(i)))


            Next
            Return retrdr
        End Function
#Region "CopyDocumentsToTargetDataSource"

        ''' <summary>
        ''' Walks the already copied documents, verifying (or copying, when copyDocumentFilesToo is
        ''' set) their files in targetDataSource. Missing file names are appended to the
        ''' caller-owned FilesNotFound list, which this method never clears, so it can collect
        ''' results across calls.
        ''' </summary>
        Private Sub _CopyDocumentsToTargetDataSource_VerifyDocumentFiles(
            ByVal targetDataSource As DMSDocumentDataSourceBase,
            ByVal copyDocumentFilesToo As Boolean,
            ByVal FilesNotFound As LinkedList(Of String),
            ByVal documents As IEnumerable(Of DMSDocumentFields))
            Dim pe As New ProgressEventArgs
            If copyDocumentFilesToo Then
                pe.InfoText = "Dokumentdateien werden kopiert"
            Else
                pe.InfoText = "Dokumentdateien werden verifiziert"
            End If
            ' ProgressCurrent is raised before each report, so with ProgressMin 0 and three
            ' documents the listener sees 1, 2 and 3 against a maximum of 3.
            pe.ProgressCurrent = pe.ProgressMin
            ' Count is taken on the IEnumerable itself, so a lazily built sequence is enumerated
            ' here once more before the loop.
            pe.ProgressMax = documents.Count
            For Each doc In documents
                With pe
                    pe.ProgressCurrent += 1
                    pe.DMSDocumentFields = doc
                End With
                OnProgress(pe)
                ' Cancellation is checked before the file work for the current document, so a
                ' cancelled document is never touched. The message tells which of the two modes
                ' was interrupted.
                If pe.Cancel Then
                    If copyDocumentFilesToo Then
                        Throw New OperationCanceledException("Kopieren der Dokumentdateien wurde unterbrochen")
                    End If
                    Throw New OperationCanceledException("Verifizieren der Dokumentdateien wurde unterbrochen")
                End If
                Dim sFilesnextDocument = VerifyDocumentsFilesExistance(targetDataSource, copyDocumentFilesToo, doc)
                ' A document with no missing files may return Nothing or an empty sequence; both
                ' are skipped.
                If Not sFilesnextDocument.IsNullOrEmpty Then
                    For Each fileNotFound In sFilesnextDocument
                        FilesNotFound.AddLast(fileNotFound)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies the tblElo_AktenArchiv rows of one file from this source to targetSQLDs and
        ''' returns a DMSDocumentFields for every row copied. The row filter is the file's number,
        ''' Jahrgang2, sub-file and short pool.
        ''' </summary>
        Private Function _CopyDocumentsToTargetDataSource_CopyDocumentRecordsOnly(akte As Aktennummer, targetSQLDs As DMSDocumentSource_SQL) As IEnumerable(Of DMSDocumentFields)
            Dim DocumentsList As New LinkedList(Of DMSDocumentFields)
            Dim pe As New ProgressEventArgs With {.InfoText = "Dokumentendatensätze werden kopiert"}
            ' Runs once per copied row. RecordIDAfterCopy starts out as the source RecordID, so
            ' later steps have a value to work with even before any new ID is assigned.
            Dim rowHandler = Sub(s As Object, e As ReaderEventArgs)
                                 Dim t = e.GetDMSDocument(Me, akte)
                                 t.RecordIDAfterCopy = t.RecordID
                                 DocumentsList.AddLast(t)
                             End Sub
            ' The handler is attached only for the length of this copy and removed in Finally, so
            ' copies started elsewhere do not add to DocumentsList, even after an exception.
            AddHandler RowToBeCopied, rowHandler
            Try

                CopyDataTableTo(targetSQLDs, "tblElo_AktenArchiv",
                            New CommandBuilder.CommandParameter("AktenNr", akte.Nummer),
                            New CommandBuilder.CommandParameter("Jahrgang", akte.Jahrgang2),
                            New CommandBuilder.CommandParameter("UAkte", akte.UnterAkte),
                            New CommandBuilder.CommandParameter("Pool", akte.ShortDatenpool))
            Finally
                RemoveHandler RowToBeCopied, rowHandler
            End Try
            Return DocumentsList
        End Function

        ''' <summary>
        ''' Copies the tblElo_Text rows for the given text IDs into targetSQLDs inside one write
        ''' connection, committing in batches. A single shared IDText parameter is reused and only
        ''' its Value changes per ID.
        ''' </summary>
        Private Sub _CopyDocumentsToTargetDataSource_CopyTexttableTo(
            targetSQLDs As DMSDocumentSource_SQL,
            akte As Aktennummer, textIDs As List(Of Integer))
            Dim pe As New ProgressEventArgs With {.InfoText = "Datensätze der Unterordnertexte werden kopiert",
                .DMSDocumentFields = New DMSDocumentFields With {
                    .Akte = akte
                }
            }
            Dim rowHandler = Sub(s As Object, e As ReaderEventArgs)
                                 Dim t = e.GetDMSDocument(Me, akte)
                                 t.RecordIDAfterCopy = t.RecordID
                             End Sub
            ' Counts rows copied since the last commit; it decides when the running transaction is
            ' committed.
            Dim TransactionCountStart As Integer = 0
            Dim IDTextParameter As New CommandParameter("IDText", 0)
            pe.InfoText = "Datensätze der Unterordnertexte werden kopiert"
            pe.ProgressMax = textIDs.Count
            AddHandler RowToBeCopied, rowHandler
            Try
                TransactionCountStart = 0 'Nur zur Initialisierung
                pe.ProgressCurrent = 0
                ' The WriteConnection scope keeps one target connection open for all
                ' BeginTransaction and Commit calls below.
                Using New DataSources.WriteConnection(targetSQLDs)
                    targetSQLDs.BeginTransaction()
                    For Each IDText In textIDs
                        pe.ProgressCurrent += 1
                        OnProgress(pe)
                        ' A cancel raises an exception before the current ID is copied. Batches
                        ' committed earlier stay in the target, and the open transaction is not
                        ' committed here.
                        If pe.Cancel Then
                            Throw New OperationCanceledException("Kopieren der Datensätze der Unterordnertexte wurde unterbrochen")
                        End If
                        IDTextParameter.Value = IDText
                        Dim RecordCount = CopyDataTableTo(targetSQLDs, "tblElo_Text", IDTextParameter)
                        TransactionCountStart += RecordCount
                        ' Commits once more than 500 rows have built up, then opens a new
                        ' transaction. If every ID yields one row, the first commit comes after
                        ' the 501st ID.
                        If TransactionCountStart > 500 Then
                            TransactionCountStart = 0
                            targetSQLDs.Commit()
                            targetSQLDs.BeginTransaction()
                        End If
                    Next
                    ' Commits the last, partial batch, which can hold up to 500 rows.
                    targetSQLDs.Commit()
                End Using
            Finally
                RemoveHandler RowToBeCopied, rowHandler
            End Try
        End Sub

#End Region


#Region "EA Tree"


        ''' <summary>
        ''' Returns the direct children of sParentNodeID. Each child's display name comes from
        ''' tblElo_Text through IDNodeText, and the database sorts the children by that text.
        ''' </summary>
        Friend Overrides Function GetEATreeNodeItemCollection(sParentNodeID As String) As EATreeNodeItemCollection
            Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                Using Command As Global.System.Data.Common.DbCommand = ConnCreate.CreateCommand
                    With Command
                        ' The left join keeps nodes without a text row; their Text is null and the
                        ' reader call below falls back to an empty name.
                        .CommandText = "SELECT tblElo_TreeNodes.*, tblElo_Text.Text From tblElo_TreeNodes " &
                                        "left join tblElo_Text " &
                                        "on tblElo_Text.IDText=tblElo_TreeNodes.IDNodeText " &
                                       "WHERE (tblElo_TreeNodes.IDParentNode=@sParentNodeID) " &
                                       "ORDER BY tblElo_Text.Text;" ' DB-Sorting
                        .CommandType = CommandType.Text

                        AddNewParameter(
                           .Parameters, "@sParentNodeID", DbType.String, 50, ParameterDirection.Input, "IDParentNode", DataRowVersion.Current, Nothing)
                        .Parameters("@sParentNodeID").Value = StringExtensions.RANoNothing(sParentNodeID)

                        Dim items As EATreeNodeItemCollection

                        Dim Item As EATreeNodeItem
                        items = New EATreeNodeItemCollection
                        Tools.EA_DeBug("EATreeGetChildNodes", "ExecuteReader")
                        ' Each reader row becomes one EATreeNodeItem with its ID, parent ID and
                        ' name. An unknown parent ID gives an empty collection, not Nothing.
                        Using ReadDataReader As Global.System.Data.Common.DbDataReader = .ExecuteReader
                            While ReadDataReader.Read
                                Item = New EATreeNodeItem
                                Item.FolderID = ReadDataReader.GetValue("IDNode", 0)
                                Item.ParentFolderID = ReadDataReader.GetValue("IDParentNode", String.Empty)
                                Item.FolderName = ReadDataReader.GetValue("Text", String.Empty)
                                items.Add(Item)
                            End While
                            ReadDataReader.Close()
                        End Using

                        Return items
                    End With
                End Using
            End Using
        End Function


        ''' <summary>
        ''' Counts all tree nodes. COUNT always returns exactly one row, so the single Read before
        ''' GetValue is enough.
        ''' </summary>
        Friend Overrides Function CountEATreeEntries() As Integer
            Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                Using Command As Global.System.Data.Common.DbCommand = ConnCreate.CreateCommand
                    With Command
                        .CommandText = "SELECT COUNT(IDNode) AS Anzahl From tblElo_TreeNodes;"
                        .CommandType = CommandType.Text

                        Tools.EA_DeBug("CountEATreeEntries", "ExecuteReader")
                        Dim Anzahl As Integer = 0
                        Using ReadDataReader As Global.System.Data.Common.DbDataReader = .ExecuteReader
                            ReadDataReader.Read()
                            Anzahl = ReadDataReader.GetValue("Anzahl", 0)
                            ReadDataReader.Close()
                        End Using

                        Return Anzahl
                    End With
                End Using
            End Using
        End Function


        ''' <summary>
        ''' Reads the tree in pages ordered by IDNode. With iMinNodeID 101 and iTopN 50 it returns
        ''' at most 50 nodes whose IDNode is 101 or higher, lowest first, so a caller can continue
        ''' from the last ID returned plus one.
        ''' </summary>
        Friend Overrides Function GetEATreeTopNEntry(iTopN As Integer, iMinNodeID As Integer) As EATreeNodeItemCollection
            Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                Using Command As Global.System.Data.Common.DbCommand = ConnCreate.CreateCommand
                    With Command
                        ' getSelectWith_TOP_Clause adds the row limit to the select text; only the
                        ' trailing semicolon is appended here.
                        .CommandText = getSelectWith_TOP_Clause(
                            "tblElo_TreeNodes.*, " &
                             "tblElo_Text.Text From tblElo_TreeNodes " &
                                        "left join tblElo_Text " &
                                        "on tblElo_Text.IDText=tblElo_TreeNodes.IDNodeText " &
                                       "WHERE (tblElo_TreeNodes.IDNode>=@iMinNodeID) " &
                                       "ORDER BY tblElo_TreeNodes.IDNode",
                            iTopN,
                            False
                        ) & ";"
                        .CommandType = CommandType.Text


                        AddNewParameter(
                             .Parameters, "@iMinNodeID", DbType.Int32, 4, ParameterDirection.Input, "IDNode", DataRowVersion.Current, iMinNodeID)
                        .Parameters("@iMinNodeID").Value = iMinNodeID


                        Dim items As EATreeNodeItemCollection

                        Dim Item As EATreeNodeItem
                        items = New EATreeNodeItemCollection
                        Tools.EA_DeBug("GetEATreeTopNEntry", "ExecuteReader")
                        Using ReadDataReader As Global.System.Data.Common.DbDataReader = .ExecuteReader
                            While ReadDataReader.Read
                                Item = New EATreeNodeItem
                                Item.FolderID = ReadDataReader.GetValue("IDNode", 0)
                                Item.ParentFolderID = ReadDataReader.GetValue("IDParentNode", String.Empty)
                                Item.FolderName = ReadDataReader.GetValue("Text", String.Empty)
                                items.Add(Item)
                            End While
                            ReadDataReader.Close()
                        End Using

                        Return items
                    End With
                End Using
            End Using
        End Function ' GetEATreeTopNEntry


        ''' <summary>
        ''' Looks up one text by IDText. It returns an empty string both when no row matches and
        ''' when the stored Text is null.
        ''' </summary>
        Private Function EATreeGetTextFromID(ID As Integer) As String
            Dim Text As String = String.Empty

            Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                Using Command As Global.System.Data.Common.DbCommand = ConnCreate.CreateCommand
                    With Command
                        .CommandText = getSelectWith_TOP_Clause(
                        "tblElo_Text.Text From tblElo_Text " &
                                    "WHERE (tblElo_Text.IDText=@ID)",
                            1,
                            False
                        ) & ";"

                        .CommandType = CommandType.Text

                        AddNewParameter(
                           .Parameters, "@ID", DbType.Int32, 4, ParameterDirection.Input, "IDText", DataRowVersion.Current, ID)

                        Dim iFieldIndex As Int32 = 0

                        Tools.EA_DeBug("EATreeGetTextFromID", "ExecuteReader")
                        Using ReadDataReader As Global.System.Data.Common.DbDataReader = .ExecuteReader
                            If ReadDataReader.Read Then
                                With ReadDataReader
                                    ' The ordinal is looked up so the null check and the string
                                    ' read use the same column.
                                    iFieldIndex = .GetOrdinal("Text")
                                    If Not .IsDBNull(iFieldIndex) Then
                                        Text = .GetString(iFieldIndex)
                                    End If
                                End With
                            End If
                            ReadDataReader.Close()
                        End Using

                        Return Text
                    End With
                End Using
            End Using
        End Function

#End Region 'EA Tree

#Region "FolderFuncs"



        ''' <summary>
        ''' Creates a child node under parentFolder and returns it with the new node ID. Tabs are
        ''' removed from the name first. An existing text row with the same name in the pool is
        ''' reused rather than duplicated.
        ''' </summary>
        Friend Overrides Function CreateFolder(parentFolder As DMSDocumentFolder, name As String) As DMSDocumentFolder
            name = name.Replace(MainConstants.vbTab, "")
            Dim Foldertextid = GetFolderTextID(name)
            ' For an Integer, Nothing means 0, so this tests for no text row found, and the later
            ' check rejects a failed text insert.
            If Foldertextid = Nothing Then
                Foldertextid = AddNewFolderText(name)
            End If
            If Foldertextid <> Nothing Then

                Using New DataSources.WriteConnection(Me)
                    Using cmd = CreateInsertCommand("tblElo_TreeNodes",
                    New CommandParameter("IDParentNode", parentFolder.ID, 50),
                    New CommandParameter("IDNodeText", Foldertextid))
                        ' PerformInsertion's result is used as the new node ID; 0 is treated as a
                        ' failed insert and yields Nothing.
                        Dim result As Integer = Nothing
                        result = PerformInsertion(cmd)
                        If result <> Nothing Then
                            Return New DMSDocumentFolder(result.ToString, name, parentFolder.ID)
                        End If
                        Return Nothing
                    End Using
                End Using
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes a folder under its existing ID instead of a generated one, for example to keep
        ''' node IDs unchanged. Unlike CreateFolder it does not strip tabs from the name.
        ''' </summary>
        Protected Sub InsertFolder(folder As DMSDocumentFolder)
            Dim Foldertextid = GetFolderTextID(folder.Name)
            If Foldertextid = Nothing Then
                Foldertextid = AddNewFolderText(folder.Name)
            End If
            If Foldertextid <> Nothing Then
                Using New DataSources.WriteConnection(Me)
                    Try
                        ' Explicit IDNode values are accepted only while IDENTITY_INSERT is ON, so
                        ' it is switched on within the same write connection just before the
                        ' insert.
                        SetIdentityInsert("tblElo_TreeNodes", True)

                        Using cmd = CreateInsertCommand("tblElo_TreeNodes",
                   New CommandParameter("IDParentNode", folder.ParentID, 50),
                   New CommandParameter("IDNodeText", Foldertextid),
                   New CommandParameter("IDNode", folder.ID))

                            PerformInsertion(cmd)

                        End Using
                    Finally
                        ' Switching the setting back off is always attempted. An error here is
                        ' reported through Tools.ErrorMessage and not thrown, so it cannot replace
                        ' an exception coming from the insert.
                        Try
                            SetIdentityInsert("tblElo_TreeNodes", False)
                        Catch ex As Exception
                            Tools.ErrorMessage(ex)

                        End Try


                    End Try

                End Using
            End If

        End Sub

        ''' <summary>
        ''' Toggles SQL Server's IDENTITY_INSERT for tblname. The setting holds for the session, so
        ''' the command uses the open Connection and m_Transaction that the insert will use. Being
        ''' Overridable, a derived source can replace the statement.
        ''' </summary>
        Protected Overridable Sub SetIdentityInsert(ByVal tblname As String, ByVal bOn As Boolean)
            ' tblname is placed into the statement text unquoted, so callers pass only known table
            ' names.
            Dim statementFormat = "SET IDENTITY_INSERT {0} {1};"

            Using Command = Connection.CreateCommand
                If bOn Then
                    Command.CommandText = String.Format(statementFormat, tblname, "ON")
                Else
                    Command.CommandText = String.Format(statementFormat, tblname, "OFF")
                End If
                Command.CommandType = CommandType.Text
                Command.Transaction = m_Transaction
                Command.ExecuteNonQuery()
            End Using

        End Sub
        ''' <summary>
        ''' Returns the IDText of a text row with exactly this text in the current pool, trimmed at
        ''' the start, or 0 when none exists.
        ''' </summary>
        Private Function GetFolderTextID(text As String) As Integer
            Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                Using Command As Global.System.Data.Common.DbCommand = CommandBuilder.CreateSelectCommand(
                                          ConnCreate,
                                          "tblElo_Text",
                                          {"[IDText]"},
                                          {
                                                                New CommandBuilder.CommandParameter("Pool", sPool.TrimStart(), 50),
                                                                New CommandBuilder.CommandParameter("Text", text)
                                                             },
                       1, "", False)
                    Dim table As New DataTable
                    Using adapter = DBProviderFactory.CreateDataAdapter()

                        adapter.SelectCommand = Command
                        Try

                            adapter.Fill(table)
                            ' Only the first row matters; Exit Function returns the value just
                            ' assigned to the function name.
                            For Each row As DataRow In table.Rows
                                GetFolderTextID = row.GetValue("IDText", 0)
                                Exit Function
                            Next row

                        Catch oleex As System.Data.OleDb.OleDbException
                            ' For the one native error code listed, Exit Function returns the
                            ' function's default value 0, the same as "not found". Any other
                            ' provider error is rethrown unchanged.
                            For Each ErrorElement As System.Data.OleDb.OleDbError In oleex.Errors
                                Select Case ErrorElement.NativeError
                                    Case -2147217885
                                        Exit Function
                                    Case Else
                                        Throw
                                End Select
                            Next

                        End Try
                    End Using
                End Using
            End Using
            Return 0
        End Function
        ''' <summary>
        ''' Inserts a text row for the current pool and returns PerformInsertion's result. Callers
        ''' treat it as the new IDText, with 0 meaning no row.
        ''' </summary>
        Private Function AddNewFolderText(text As String) As Integer
            Using New DataSources.WriteConnection(Me)
                Using cmd = CreateInsertCommand("tblElo_Text",
                 New CommandParameter("Pool", sPool.TrimStart(), 50),
                 New CommandParameter("Text", text)
                )
                    AddNewFolderText = PerformInsertion(cmd)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' A root folder is never deleted; the call just reports success. For other folders the
        ''' result is True only when the delete removed at least one row with that IDNode.
        ''' </summary>
        Friend Overrides Function DeleteFolder(folderID As String) As Boolean
            If IsRootFolder(folderID) Then
                Return True 'Stammordner löschen returns Immer Erfolg
            Else
                Using New DataSources.WriteConnection(Me)
                    Using cmd = CreateDeleteCommand("tblElo_TreeNodes",
                             New CommandParameter("IDNode", folderID, 50))
                        Return cmd.ExecuteNonQuery > 0
                    End Using
                End Using
            End If
        End Function

        ''' <summary>
        ''' Returns the parent ID of a node. It returns Nothing for an empty ID, a root folder, a
        ''' node that is not found, and the one native OLE DB error code handled below.
        ''' </summary>
        Friend Overrides Function GetParentFolderID(folderID As String) As String

            Dim parentFolderID As String = Nothing
            If Not String.IsNullOrEmpty(folderID) Then
                If Not IsRootFolder(folderID) Then
                    Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                        Using Command As Global.System.Data.Common.DbCommand = ConnCreate.CreateCommand
                            With Command
                                .CommandText = getSelectWith_TOP_Clause("tblElo_TreeNodes.IDParentNode From tblElo_TreeNodes WHERE (IDNode=@IDNode)", 1, False) & ";"
                                .CommandType = CommandType.Text

                                AddNewParameter(
                           .Parameters, "@IDNode", DbType.Int32, 4, ParameterDirection.Input, "", DataRowVersion.Default, folderID.RAToInteger(0))
                                Dim table As New DataTable
                                Using adapter = DBProviderFactory.CreateDataAdapter()

                                    adapter.SelectCommand = Command
                                    Try
                                        adapter.Fill(table)
                                        ' Only the first row is read; the TOP 1 clause already
                                        ' limits the result to one row.
                                        For Each row As DataRow In table.Rows
                                            parentFolderID = row.GetValue(Of String)("IDParentNode", Nothing)
                                            Exit For
                                        Next row
                                        Return parentFolderID
                                    Catch oleex As System.Data.OleDb.OleDbException
                                        For Each ErrorElement As System.Data.OleDb.OleDbError In oleex.Errors
                                            Select Case ErrorElement.NativeError
                                                Case -2147217885
                                                    Return parentFolderID
                                                Case Else
                                                    Throw
                                            End Select
                                        Next
                                    End Try
                                End Using
                            End With
                        End Using
                    End Using

                End If
            End If
            Return parentFolderID
        End Function

        ''' <summary>
        ''' Renames or moves a non-root folder by pointing its node at a new parent and at the text
        ''' row for its name. folder.Name is stripped of tabs on the caller's object even when the
        ''' method then returns False.
        ''' </summary>
        Friend Overrides Function ChangeFolder(folder As DMSDocumentFolder) As Boolean
            folder.Name = folder.Name.Replace(MainConstants.vbTab, "")
            ' Root folders are not stored as tree nodes here, so they cannot be changed and the
            ' method returns False.
            If Not DMSDocumentFolder.IsRootFolder(Me, folder.ID) Then
                Dim Foldertextid = GetFolderTextID(folder.Name)
                If Foldertextid = Nothing Then
                    Foldertextid = AddNewFolderText(folder.Name)
                End If
                If Foldertextid <> Nothing Then
                    Using New DataSources.WriteConnection(Me)
                        Using cmd = CreateUpdateCommand("tblElo_TreeNodes",
                    {New CommandParameter("IDParentNode", folder.ParentID, 50),
                    New CommandParameter("IDNodeText", Foldertextid)
                    },
                 {New CommandParameter("IDNode", folder.ID.RAToInteger(Nothing))}
                        )

                            ' True only if a node with this IDNode was updated.
                            Return (cmd.ExecuteNonQuery > 0)

                        End Using
                    End Using
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the text of the given node, or Nothing when the node does not exist. A node
        ''' whose text row is missing gets an empty string.
        ''' </summary>
        Friend Overrides Function GetFolderName(folderid As String) As String
            Dim TreeName As String
            Dim foldername As String = Nothing
            Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                Using Command As Global.System.Data.Common.DbCommand = ConnCreate.CreateCommand
                    With Command
                        .CommandText = "SELECT tblElo_Text.Text From tblElo_TreeNodes " &
                                       "left join tblElo_Text " &
                                       "on tblElo_Text.IDText=tblElo_TreeNodes.IDNodeText " &
                                       "WHERE (tblElo_TreeNodes.IDNode=@NodeID) " &
                                       "ORDER BY tblElo_Text.Text;"
                        .CommandType = CommandType.Text

                        AddNewParameter(
                           .Parameters, "@NodeID", DbType.Int32, 4, ParameterDirection.Input, "", DataRowVersion.Default, folderid)
                        Tools.EA_DeBug("GetFolderName", "ExecuteReader")
                        Using r As Global.System.Data.Common.DbDataReader = .ExecuteReader
                            If r.Read Then
                                foldername = r.GetValue("Text", String.Empty)
                            End If
                            r.Close()
                        End Using
                    End With
                End Using
                TreeName = foldername
            End Using
            Return TreeName
        End Function


        ''' <summary>
        ''' Root folders are answered by the base class. For any other ID the answer is whether
        ''' tblElo_TreeNodes holds a row with that IDNode.
        ''' </summary>
        Friend Overrides Function SubFolderExists(folderID As String) As Boolean
            If IsRootFolder(folderID) Then
                Return MyBase.SubFolderExists(folderID)
            Else
                Using ConnCreate As IConnectionCreator = CreatConnectionCreator()
                    Using cmd = CommandBuilder.CreateSelectCommand(ConnCreate,
                                        "tblElo_TreeNodes",
                                         {"IDNode"},
                                          {New CommandParameter("IDNode", folderID)}, 1, "", False)
                        Dim table As New DataTable()
                        Using adapter = DBProviderFactory.CreateDataAdapter
                            adapter.SelectCommand = cmd

                            adapter.Fill(table)
                            Return (table.Rows.Count > 0)
                        End Using
                    End Using
                End Using
            End If
        End Function

#End Region 'FolderFuncs

#Region "DocumentFuncs"

        ''' <summary>
        ''' Fills RetList with the documents of a folder and returns the new count. This takes two
        ''' queries: the first gets the folder's own archive rows, and the second gets the rows
        ''' whose ParentDoc points at one of them.
        ''' </summary>
        Friend Overrides Function QueryDocuments(folderID As String,
                                          RetList As DMSDocumentListBase
                                          ) As Integer

            ' Paired with the ProtFuncQuit trace in Finally, so the exit is logged even when a
            ' query throws.
            oTrace.Trace(XPtraceSysDebug.ProtFuncEnter, "QueryDocuments")


            ' With IgnorePool set, no @Pool parameter is bound to either query.
            Dim bIgnorePool As Boolean = ((Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool)

            Try
                Using connCreator As IConnectionCreator = Me.CreatConnectionCreator()
                    Dim akte As Aktennummer = Nothing
                    Using cmd = connCreator.CreateCommand

                        With cmd
                            .Parameters.Clear()
                            If Not bIgnorePool Then AddNewParameter(
                                       .Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, Me.sPool)

                            Dim sSQL As String
                            ' A root folder stands for a whole file. Its documents are the rows
                            ' with IDNode 0 and ParentDoc 0 for the file decoded from the root
                            ' folder ID. Other folders match on IDNode alone.
                            If IsRootFolder(folderID) Then
                                Dim akte7ID = GetAktennummerFromRootFolderID(folderID)
                                sSQL = "SELECT * FROM tblElo_Aktenarchiv WHERE (QUELLE>=0) AND (Pool=@Pool) AND (IDNode=0) AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte) AND (ParentDoc=0);"
                                AddNewParameter(
                                               .Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, akte7ID.Nummer)

                                AddNewParameter(
                                               .Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, akte7ID.Jahrgang2)
                                AddNewParameter(
                                               .Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, akte7ID.UnterAkte)
                            Else
                                sSQL = "SELECT * FROM tblElo_Aktenarchiv WHERE (QUELLE>=0) AND (Pool=@Pool) AND (IDNode=@IDNode);"
                                AddNewParameter(
                                           .Parameters, "@IDNode", DbType.String, 50, ParameterDirection.Input, "IDNode", DataRowVersion.Original, (folderID))
                            End If


                            .CommandText = sSQL

                            .CommandType = CommandType.Text

                            Dim result = RetList.CreateInstance
                            Dim newdocs = RetList.CreateInstance
                            tblElo_Aktenarchiv_GetData(cmd, result)
                            Dim unionRet As IEnumerable(Of DMSDocumentFields) = result
                            ' Child documents are fetched only when the first query found
                            ' something; otherwise unionRet stays the first, possibly empty,
                            ' result.
                            If Not result Is Nothing AndAlso result.Count > 0 Then

                                ' The file for the child query comes from the first row found, so
                                ' every child row must belong to that same file.
                                akte = result.First.Akte
                                'IDs der gefunden Pos-Dokumente ermitteln
                                Dim IDstrings = String.Join(",", Array.ConvertAll(result.ToArray(), Function(doc)
                                                                                                         Return doc.RecordID.ToString
                                                                                                     End Function))

                                sSQL = $"SELECT * FROM tblElo_Aktenarchiv WHERE (QUELLE>=0) AND (Pool=@Pool) AND (ParentDoc in ({IDstrings})) AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte);"
                                ' The parameters are rebuilt because the child query binds the
                                ' file fields from akte and not the root folder's decoded values.
                                .Parameters.Clear()
                                If Not bIgnorePool Then AddNewParameter(
                                               .Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, Me.sPool)

                                AddNewParameter(
                                               .Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, akte.Nummer)

                                AddNewParameter(
                                               .Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, akte.Jahrgang2)
                                AddNewParameter(
                                               .Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, akte.UnterAkte)
                                .CommandText = sSQL

                                tblElo_Aktenarchiv_GetData(cmd, newdocs)


                                ' Union with DMSDocumentRecordIDComparer merges the two lists so
                                ' that a record returned by both queries appears once, with the
                                ' top-level rows first.
                                unionRet = result.Union(newdocs, New DMSDocumentRecordIDComparer)
                            End If
                            ' Rows are appended to whatever RetList already held, and the return
                            ' value is the list's total count, not just the rows added here.
                            RetList.AddRange(unionRet.Select(Of DMSDocumentFields)(Function(doc) doc).Distinct)
                            Return RetList.Count

                        End With

                    End Using
                End Using
            Finally
                oTrace.Trace(XPtraceSysDebug.ProtFuncQuit, "QueryDocuments")
            End Try
        End Function


#End Region 'DocumentFuncs
    End Class
End Namespace
