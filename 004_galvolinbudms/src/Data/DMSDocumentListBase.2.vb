' Holds a list of DMSDocumentFields rows that a DMSDocumentDataSourceBase fills, narrows, deletes,
' saves and exports, and turns the data source's work into list-level events. Most query methods
' take a MySysLock on the data source, let it append rows to this list and then report Count. The
' options-based query is the exception: it combines a full-text engine's file hits with the
' Filter/CheckFilter metadata match, either as a fresh query or by narrowing the rows already
' held. Every Add goes through BeforeDMSDocumentAdded so that subscribers can veto rows. Delete
' and Export walk the list, raising Progress and honouring its Cancel flag, and Dispose
' disconnects the write connection only when the list created its own data source.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports talrevik.business.documentmanager.interfaces
Imports talrevik.central.global.definitions
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.RAM
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.out

Namespace Data
    ''' <summary>
    ''' Abstract list base: subclasses supply CreateInstance, which the query, Verfuegungen and
    ''' delete code use to build scratch lists of the same concrete type.
    ''' </summary>
    Public MustInherit Class DMSDocumentListBase
        Inherits List(Of DMSDocumentFields)
        Implements IDisposable

#Region "Properties"

#Region "DataSource"

        ''' <summary>
        ''' The data source behind every query, save and export of this list; it is set by the
        ''' constructors and reset to Nothing by Dispose, so the list can't query after it is
        ''' disposed.
        ''' </summary>
        Private m_DataSource As DMSDocumentDataSourceBase

#End Region

        ''' <summary>
        ''' True only when the parameterless constructor created the data source; Dispose
        ''' disconnects the write connection only in that case, so a data source handed in by the
        ''' caller stays connected.
        ''' </summary>
        Private m_bMyDataSource As Boolean = False

        Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
            Get
                Return m_DataSource
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Raised per row by the options-based narrowing queries, by the full-text new query, by
        ''' Delete and by Export; a handler stops the running loop by setting Cancel on the shared
        ''' ProgressEventArgs.
        ''' </summary>
        Public Event Progress As ProgressEventHandler

#Region "DMSDocumentAdded"

#Region "NotCancelAble"

        ''' <summary>
        ''' Raised by Add once the row is really in the list, and relayed from the DMSDocument used
        ''' during Delete, where the sender is that document rather than this list.
        ''' </summary>
        Public Event DMSDocumentAdded As DMSDocumentEventHandler

#End Region

#Region "CancelAble"

#Region "BeforeDMSDocumentAdded"

        ''' <summary>
        ''' Cancellable notice sent before each Add; a handler that sets Cancel on the
        ''' DMSDocumentChangedEventArgs keeps the row out of the list.
        ''' </summary>
        Public Event BeforeDMSDocumentAdded As EventHandler(Of DMSDocumentChangedEventArgs)

        ''' <summary>
        ''' When True, OnBeforeDMSDocumentAdded raises nothing, so no handler can veto and every Add
        ''' inserts its row.
        ''' </summary>
        Friend Property SuppressEventBeforeDMSDocumentAdded As Boolean

#End Region

#End Region

#End Region

        ''' <summary>
        ''' Relayed from DMSDocument.Delete through DMSDocumentsDeleteEvents; each relay also counts
        ''' one deletion for the private Delete's return value.
        ''' </summary>
        Public Event DMSDocumentDeleted As DMSDocumentEventHandler

        ''' <summary>
        ''' Raised for each row an options-based query keeps, with the QueryMatch flags that tell
        ''' which criteria matched.
        ''' </summary>
        Public Event DocumentCheckedByQuery As DMSDocumentQueryEventHandler

        ''' <summary>
        ''' Raised by Save for each row right after it is written but before the transaction
        ''' commits, so the row's RecordID isn't updated yet.
        ''' </summary>
        Public Event DMSDocumentSavedNotCommited As DMSDocumentEventHandler

        ''' <summary>
        ''' Raised by Save for each row after Commit, once the RecordID returned by the save has
        ''' been written back into the row.
        ''' </summary>
        Public Event DMSDocumentSavedCommited As DMSDocumentEventHandler

#Region "New & Init"

        ''' <summary>
        ''' Creates and owns a default data source; Dispose will disconnect its write connection.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            m_DataSource = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()

            m_bMyDataSource = True

        End Sub

        ''' <summary>
        ''' Uses a caller-supplied data source; m_bMyDataSource stays False, so Dispose leaves its
        ''' connection alone.
        ''' </summary>
        Public Sub New(DataSource As DMSDocumentDataSourceBase)

            MyBase.New()

            m_DataSource = DataSource

        End Sub

#End Region

#Region "Abstract and Create-Methods"

        ''' <summary>
        ''' Must return a new list of the concrete subclass; query code fills such lists as scratch
        ''' space and disposes them with Using.
        ''' </summary>
        Protected Friend MustOverride Function CreateInstance() As DMSDocumentListBase

        ''' <summary>
        ''' Items are created by the data source, so each source type decides which
        ''' DMSDocumentFields subclass it produces.
        ''' </summary>
        Protected Friend Overridable Function CreateItemInstance() As DMSDocumentFields

            Return m_DataSource.CreateDMSDocumentFieldsInstance

        End Function

#End Region

#Region "Query"

        ''' <summary>
        ''' Lets the data source append rows for one Akte and document-date range to this list and
        ''' returns Count afterwards, which is the list's total and not the number of rows this call
        ''' added.
        ''' </summary>
        Public Overridable Function QueryDocuments(cAkte As Aktennummer, datefrom As DateTime, dateto As DateTime) As Integer

            ' The begin and end traces bracket the call; the end trace sits in Finally so it is
            ' also written when the data source throws.
            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments")

            End If

            Try

                ' The lock is held only while the data source fills the list and is released by
                ' Using even on an exception.
                Using New MySysLock(DataSource)

                    Me.m_DataSource.QueryDocuments(cAkte, datefrom, dateto, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments")

                End If

            End Try

        End Function

        ''' <summary>
        ''' Same pattern as the Akte/date overload, but the data source selects by creation date
        ''' only.
        ''' </summary>
        Public Overridable Function QueryDocumentsByCreationDate(dateFrom As DateTime, dateTo As DateTime) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocumentsByCreationDate")

            End If

            Try

                Using New MySysLock(DataSource)

                    Me.m_DataSource.QueryDocumentsByCreationDate(dateFrom, dateTo, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocumentsByCreationDate")

                End If

            End Try

        End Function

        ''' <summary>
        ''' Calls the data source's general overload with no mode, no file names and firstCount 0,
        ''' the same entry point the file-name overloads use; this overload writes no trace.
        ''' </summary>
        Public Overridable Function QueryDocuments(cAkte As Aktennummer) As Integer

            Using New MySysLock(DataSource)

                Me.m_DataSource.QueryDocuments(Nothing, cAkte, Nothing, 0, Me)
                Return Count

            End Using

        End Function

        ''' <summary>
        ''' As the Akte-only overload, but a DMSModes value narrows the data source query; Nothing
        ''' leaves the mode open.
        ''' </summary>
        Public Overridable Function QueryDocuments(DMSModes As DMSModes?, cAkte As Aktennummer) As Integer

            Using New MySysLock(DataSource)

                Me.m_DataSource.QueryDocuments(DMSModes, cAkte, Nothing, 0, Me)
                Return Count

            End Using

        End Function

        ''' <summary>
        ''' SBDateiname mit *
        ''' </summary>
        ''' <param name="sDateiname">Wildcard "*"</param>
        Public Overridable Function QueryDocuments(DMSModes As DMSModes?, cAkte As Aktennummer, sDateiname As String) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname")

            End If

            Try

                Using New MySysLock(DataSource)

                    ' The single name becomes a one-element array so it can use the same data
                    ' source path as the files-array overloads.
                    Me.m_DataSource.QueryDocuments(DMSModes, cAkte, {sDateiname}, 0, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname")

                End If

            End Try

        End Function

        ''' <summary>
        ''' Passes the whole file-name array in one data source call, firstCount 0.
        ''' </summary>
        Public Overridable Function QueryDocuments(DMSModes As DMSModes?, cAkte As Aktennummer, files As String()) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname")

            End If

            Try

                Using New MySysLock(DataSource)

                    Me.m_DataSource.QueryDocuments(DMSModes, cAkte, files, 0, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname")

                End If

            End Try

        End Function

        ''' <summary>
        ''' The only Akte/mode overload that forwards firstCount; the others pass 0.
        ''' </summary>
        Public Overridable Function QueryDocuments(DMSModes As DMSModes?, cAkte As Aktennummer, files As String(), firstCount As Integer) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname,firstCount")

            End If

            Try

                Using New MySysLock(DataSource)

                    Me.m_DataSource.QueryDocuments(DMSModes, cAkte, files, firstCount, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname,firstCount")

                End If

            End Try

        End Function

        ''' <summary>
        ''' Record IDs are handed to the data source unchanged; Count after the call is returned.
        ''' </summary>
        Public Overridable Function QueryDocuments(iRecordIDs As Integer()) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by iRecordIDs")

            End If

            Try

                Using New MySysLock(DataSource)

                    Me.m_DataSource.QueryDocuments(iRecordIDs, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by iRecordIDs")

                End If

            End Try

        End Function

        ''' <summary>
        ''' User numbers are handed to the data source unchanged; Count after the call is returned.
        ''' </summary>
        Public Overridable Function QueryDocumentsByUser(benutzer As Integer()) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocumentsByUser")

            End If

            Try

                Using New MySysLock(DataSource)

                    Me.m_DataSource.QueryDocumentsByUser(benutzer, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocumentsByUser")

                End If

            End Try

        End Function

#Region "QueryDocuments with Options"

#Region "Control"

        ''' <summary>
        ''' Initial Query
        ''' </summary>
        Public Overridable Function QueryDocuments(options As DocumentsSearchOptions, NewQuery As Boolean) As Integer

            ' The lock covers opening the full-text engine, the whole query and closing the engine
            ' again.
            Using New MySysLock(DataSource)

                ' With no engine the null-conditional call yields Nothing, so cresult is Nothing;
                ' a False result from Open is treated the same way below.
                Dim cresult As Boolean? = Me.m_DataSource.FullTextEngine?.Open()

                Try

                    ' Example: with no engine, or with Open returning False, Nothing is passed,
                    ' and the internal overload then takes the metadata-only branch even if the
                    ' options ask for file contents.
                    Return Me.QueryDocuments(If(cresult.HasValue AndAlso cresult.Value, Me.m_DataSource.FullTextEngine, Nothing), options, NewQuery)

                Finally

                    ' Close is attempted in Finally so the engine is closed after success or
                    ' failure, and any exception from Close is swallowed so it can't replace the
                    ' query's own result or exception.
                    Try

                        Me.m_DataSource.FullTextEngine?.Close()

                    Catch ex As Exception
                        ' Do nothing sometime it does not close
                    End Try

                End Try

            End Using

        End Function

        ''' <param name="NewQuery">True=New Query, False = Query from this list</param>
        Friend Overridable Function QueryDocuments(fullTextEngine As Fulltext.IFullTextEngine, options As DocumentsSearchOptions, NewQuery As Boolean) As Integer

            ' Dispatches to one of four paths: full-text with a new query, full-text narrowing
            ' this list, metadata-only new query, or metadata-only narrowing; with Nothing options
            ' it returns 0 and leaves the list untouched.
            Try

                Dim iCount As Integer = 0

                If options IsNot Nothing Then

                    With options

                        ' One ProgressEventArgs is shared by whichever path runs, so a Cancel set
                        ' by any Progress handler ends that path's loop.
                        Dim eprogressargs As New ProgressEventArgs
                        eprogressargs.Cancel = False

                        EA_DeBug("QueryDocuments", "DMSDocumentListBase", "1")

                        ' The full-text path needs both an open engine and
                        ' SearchTextIn_FileContents; otherwise the metadata path runs even when an
                        ' engine is available.
                        If fullTextEngine IsNot Nothing AndAlso .SearchTextIn_FileContents Then

                            ' The engine's hits go into a set with a case-insensitive comparer, so
                            ' the later path lookups ignore letter case.
                            EA_DeBug("QueryDocuments", "DMSDocumentListBase", "2")

                            ' Part 1: Fulltext - FileContents
                            Dim filesFromFulltextSearch As New HashSet(Of String)(fullTextEngine.QueryDocuments(.SearchText_OrArrayOfAndArray),
                                                                            New StringCaseInsensetiveEqualityComparer)

                            If filesFromFulltextSearch Is Nothing Then filesFromFulltextSearch = New HashSet(Of String)


                            If NewQuery Then

                                EA_DeBug("QueryDocuments", "DMSDocumentListBase", "NewQuery")

                                ' 100 is the batch size: file names from the engine are sent to
                                ' the data source in groups of at most 100 paths.
                                iCount = QueryDocuments_FulltextSearch_NewQuery(options, 100, eprogressargs, filesFromFulltextSearch)

                            Else

                                EA_DeBug("QueryDocuments", "DMSDocumentListBase", "Not NewQuery")

                                ' Narrows the rows already in this list instead of running a new
                                ' data source query.
                                iCount = QueryDocuments_FulltextSearch(options, eprogressargs, filesFromFulltextSearch)

                            End If


                        Else

                            EA_DeBug("QueryDocuments", "DMSDocumentListBase", "3")

                            ' Part 2: Classic / File-Meta (No Fulltext)
                            If NewQuery Then

                                EA_DeBug("QueryDocuments", "DMSDocumentListBase", "NewQuery")

                                ' Rebuilds the list from the data source and keeps only rows that
                                ' pass Filter.
                                iCount = QueryNewDocumentsNoFulltext(options)

                            Else

                                EA_DeBug("QueryDocuments", "DMSDocumentListBase", "Not NewQuery")

                                ' Search in Me
                                Using DMSDoublikateList As DMSDocumentListBase = Me.CreateInstance

                                    Dim iMatch As DMSDocumentQueryEventArgs.QueryMatch

                                    ' ProgressMax is the row count before narrowing, one step per
                                    ' row.
                                    With eprogressargs
                                        .ProgressMax = Count
                                    End With

                                    EA_DeBug("QueryDocuments", "DMSDocumentListBase", "ForEach in Me")
                                    ' Rows that fail Filter are first collected in a scratch list,
                                    ' because removing items from a List(Of T) while a For Each
                                    ' runs over it throws InvalidOperationException.
                                    For Each vDoc As DMSDocumentFields In Me
                                        ' Progress is raised before each row; if a handler
                                        ' cancels, the loop ends and the rows not visited yet stay
                                        ' in the list without being filtered.
                                        RaiseEvent Progress(Me, eprogressargs)
                                        If (eprogressargs.Cancel) Then Exit For
                                        eprogressargs.DMSDocumentFields = vDoc
                                        ' Filter ORs flags into the value it gets, so it is reset
                                        ' to None for each row to keep flags from the previous row
                                        ' out.
                                        iMatch = DMSDocumentQueryEventArgs.QueryMatch.None
                                        If Not Me.Filter(options, vDoc, iMatch) Then
                                            DMSDoublikateList.Add(vDoc)
                                        Else
                                            RaiseEvent DocumentCheckedByQuery(Me, New DMSDocumentQueryEventArgs(vDoc, iMatch))
                                        End If
                                        eprogressargs.ProgressCurrent += 1
                                    Next

                                    ' Move from doublicate list to me
                                    EA_DeBug("QueryDocuments", "DMSDocumentListBase", "ForEach in Dellist")
                                    ' Removal happens only after the loop over Me has finished.
                                    For Each vDoc As DMSDocumentFields In DMSDoublikateList
                                        Me.Remove(vDoc)
                                    Next
                                    DMSDoublikateList.Clear()

                                    ' A last Progress with no current row marks the end of a
                                    ' finished run; it is skipped after a cancel.
                                    If Not (eprogressargs.Cancel) Then
                                        eprogressargs.DMSDocumentFields = Nothing
                                        RaiseEvent Progress(Me, eprogressargs)
                                    End If

                                End Using

                                ' The result is the number of rows left after narrowing.
                                iCount = Me.Count

                            End If

                        End If

                    End With

                End If

                Return iCount

            Catch ex As Exception

                ' The error is reported and then rethrown with Throw, which keeps the original
                ' stack trace.
                Tools.ErrorMessage(ex, True)
                Throw

            End Try

        End Function

#End Region

#Region "Single"

        ''' <summary>
        ''' EXACT Match only
        ''' </summary>
        Public Overridable Function QueryDocuments(sDateiname As String) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by sDateiname")

            End If

            Try

                Using New MySysLock(DataSource)

                    ' Same data source call as the Akte overloads, but with neither mode nor Akte,
                    ' so only the file name restricts the result.
                    Me.m_DataSource.QueryDocuments(Nothing, Nothing, {sDateiname}, 0, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname")

                End If

            End Try

        End Function

        ''' <summary>
        ''' STARTS WITH Match only, no wildcards fuer FAST-SEARCH
        ''' </summary>
        Public Overridable Function QueryDocuments(sDateiname As String, firstCount As Integer) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by sDateiname TOP " & firstCount)

            End If

            Try

                Using New MySysLock(DataSource)

                    ' Like the exact-match overload, but firstCount is passed on to the data
                    ' source.
                    Me.m_DataSource.QueryDocuments(Nothing, Nothing, {sDateiname}, firstCount, Me)
                    Return Count

                End Using

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by DMSModes,Akte,sDateiname")

                End If

            End Try

        End Function

#End Region

#Region "QueryDocuments Main Routines"

        ''' <returns>Count: Documents added to list</returns>
        Private Function QueryDocuments_FulltextSearch_NewQuery(options As DocumentsSearchOptions, ciSUBLISTSIZE As Integer, ByRef e As ProgressEventArgs, filesFromFulltextSearch As IEnumerable(Of String)) As Integer

            ' Rebuilds the list in two passes: first the full-text hits, queried in batches and
            ' checked by Filter with the content flag already set, then the metadata-only
            ' candidates that Filter accepts and that the first pass didn't add; returns the
            ' number of Add calls made.
            Me.Clear()

            Dim iCount As Integer
            Dim iMatch As DMSDocumentQueryEventArgs.QueryMatch

            Using DMSDocumentListBase As DMSDocumentListBase = Me.CreateInstance

                ' Metadata-only candidates are loaded into a scratch list up front and used only
                ' in the second pass.
                iCount = DMSDocumentListBase.QueryNewDocumentsNoFulltext(options)

                ' Keys are RecordID, a bar and Dateiname; for example RecordID 42 with Dateiname
                ' a.pdf gives "42|a.pdf", which keeps the second pass from adding a row the first
                ' pass already added.
                Dim AllfilesFoundByQuery As New HashSet(Of String)
                ' One progress step per full-text hit; Count() walks the whole sequence.
                e.ProgressMax = filesFromFulltextSearch.Count()

                ' Prepare Sublist
                Dim oSubList As New List(Of String)

                For Each sFileName As String In filesFromFulltextSearch
                    RaiseEvent Progress(Me, e)
                    If (e.Cancel) Then Exit For
                    e.InfoText = sFileName
                    ' Each engine name is turned into the data source's file path with an empty
                    ' pool path; a batch is sent when it reaches ciSUBLISTSIZE or at the last hit,
                    ' which relies on e.ProgressCurrent counting from 0 in step with this loop.
                    ' Example: 250 hits with size 100 send batches after hits 100 and 200 and a
                    ' last batch of 50 at index 249.
                    oSubList.Add(Me.m_DataSource.GetFilePath(sFileName, "", False, ""))

                    ' Proceed of Sub list
                    If oSubList.Count() = ciSUBLISTSIZE OrElse e.ProgressCurrent = filesFromFulltextSearch.Count() - 1 Then

                        ' Performance Enhancment - query docs for files of Fulltextsearch
                        Using DMSDocumentListBase_out As DMSDocumentListBase = Me.CreateInstance

                            ' One data source query per batch loads every document whose file
                            ' matches one of the batch's paths.
                            DMSDocumentListBase_out.QueryDocuments(Nothing, Nothing, oSubList.ToArray)

                            'Part 2 - Filename,BemerkungRubrikSchlagworte
                            For Each DMSDocumentFields As DMSDocumentFields In DMSDocumentListBase_out

                                ' Seeding the flag tells Filter that the content search already
                                ' matched, so the text-field group counts as passed and only the
                                ' other criteria can reject the row.
                                iMatch = DMSDocumentQueryEventArgs.QueryMatch.Fulltext_FileContents

                                If Me.Filter(options, DMSDocumentFields, iMatch) Then

                                    Me.Add(DMSDocumentFields)
                                    ' Records the row's key so the metadata pass below won't add
                                    ' it a second time.
                                    AllfilesFoundByQuery.Add(DMSDocumentFields.RecordID & "|" + DMSDocumentFields.Dateiname)
                                    iCount += 1

                                    RaiseEvent DocumentCheckedByQuery(Me, New DMSDocumentQueryEventArgs(DMSDocumentFields, iMatch))

                                End If

                            Next

                        End Using

                        ' The batch is emptied after each flush so the next batch starts from
                        ' zero.
                        oSubList.Clear()

                    End If

                    ' The counter moves only after the flush check, so during the check it still
                    ' holds the current hit's 0-based index.
                    e.ProgressCurrent += 1

                Next

                ' After a cancel the metadata pass is skipped, so the list holds only the
                ' full-text rows handled so far.
                If Not (e.Cancel) Then

                    e.InfoText = String.Empty
                    RaiseEvent Progress(Me, e)

                    If DMSDocumentListBase.Count > 0 Then

                        For Each vDoc As DMSDocumentFields In DMSDocumentListBase

                            iMatch = DMSDocumentQueryEventArgs.QueryMatch.None
                            ' The Boolean result is ignored; a candidate is taken when Filter
                            ' leaves any QueryMatch flag set and its key wasn't added by the
                            ' full-text pass.
                            Me.Filter(options, vDoc, iMatch)

                            If Not iMatch.Equals(DMSDocumentQueryEventArgs.QueryMatch.None) AndAlso
                                    Not AllfilesFoundByQuery.Contains(vDoc.RecordID & "|" + vDoc.Dateiname) Then

                                Me.Add(vDoc)

                                RaiseEvent DocumentCheckedByQuery(Me, New DMSDocumentQueryEventArgs(vDoc, iMatch))

                                iCount += 1

                            End If

                        Next

                    End If

                End If

            End Using

            Return iCount

        End Function

        ''' <summary>
        ''' Narrows the rows already in the list: a row stays when its file path is among the
        ''' full-text hits or when Filter still leaves a match flag set, and it is removed
        ''' otherwise.
        ''' </summary>
        Private Function QueryDocuments_FulltextSearch(options As DocumentsSearchOptions, ByRef e As ProgressEventArgs, filesFromFulltextSearch As HashSet(Of String)) As Integer

            Dim iMatch As DMSDocumentQueryEventArgs.QueryMatch

            Using DMSDoublikateList As DMSDocumentListBase = Me.CreateInstance

                With e
                    .ProgressMax = Me.Count
                End With

                For Each vDoc As DMSDocumentFields In Me

                    RaiseEvent Progress(Me, e)

                    If (e.Cancel) Then Exit For

                    e.DMSDocumentFields = vDoc

                    iMatch = DMSDocumentQueryEventArgs.QueryMatch.None

                    ' The path is built with the row's own Akte PoolPath; it has to equal the
                    ' engine's path text, apart from case, to count as a content hit.
                    If filesFromFulltextSearch.Contains(Me.m_DataSource.GetFilePath(vDoc.Dateiname, vDoc.Akte.PoolPath, False, "")) Then

                        iMatch = iMatch Or DMSDocumentQueryEventArgs.QueryMatch.Fulltext_FileContents

                    End If

                    ' Filter's return value is ignored and only the final flags count; a failing
                    ' date, Bemerkung, Rubrik or Schlagwort check resets the flags to None, which
                    ' drops the row even after a content hit.
                    Me.Filter(options, vDoc, iMatch)

                    If iMatch = DMSDocumentQueryEventArgs.QueryMatch.None Then

                        ' Non-matching rows are only collected here and removed after the loop,
                        ' since Me is being enumerated.
                        DMSDoublikateList.Add(vDoc)

                    Else

                        RaiseEvent DocumentCheckedByQuery(Me, New DMSDocumentQueryEventArgs(vDoc, iMatch))

                    End If

                    e.ProgressCurrent += 1

                Next

                'Part 2 - Akte,Sachbearbeiter
                ' Search in Me
                For Each vDoc As DMSDocumentFields In DMSDoublikateList

                    Me.Remove(vDoc)

                Next

                DMSDoublikateList.Clear()

                ' A last Progress with no current row is raised only when the run wasn't
                ' cancelled.
                If Not (e.Cancel) Then

                    e.DMSDocumentFields = Nothing
                    RaiseEvent Progress(Me, e)

                End If

                ' Returns the number of rows left, not the number removed.
                Return Me.Count

            End Using

        End Function

        ''' <summary>
        ''' Clears the list and then either lets a fast-search data source do the whole filtering,
        ''' or loads every document and runs Filter on each row locally.
        ''' </summary>
        Private Function QueryNewDocumentsNoFulltext(options As DocumentsSearchOptions) As Integer

            Dim iCount As Integer = 0
            Me.Clear()

            If Me.m_DataSource.Supports_FastSearch Then

                ' With fast search the data source applies the options itself and no
                ' DocumentCheckedByQuery events are raised.
                Me.m_DataSource.QueryDocumentsFastSearch(options, Me)

                Return Me.Count

            Else

                Using DMSDocumentListBase_out As DMSDocumentListBase = Me.CreateInstance

                    ' The typed Nothing picks the single-name overload, so a one-element array
                    ' holding Nothing reaches the data source, with no mode and no Akte; the loop
                    ' below runs only when at least one document came back.
                    If DMSDocumentListBase_out.QueryDocuments(Nothing, Nothing, CType(Nothing, String)) > 0 Then

                        Dim iMatch As DMSDocumentQueryEventArgs.QueryMatch

                        For Each DMSDocumentFields As DMSDocumentFields In DMSDocumentListBase_out

                            iMatch = DMSDocumentQueryEventArgs.QueryMatch.None

                            ' Only rows for which Filter returns True are added; each of them also
                            ' raises DocumentCheckedByQuery with its flags.
                            If Me.Filter(options, DMSDocumentFields, iMatch) Then

                                Me.Add(DMSDocumentFields)

                                RaiseEvent DocumentCheckedByQuery(Me, New DMSDocumentQueryEventArgs(DMSDocumentFields, iMatch))

                                iCount += 1

                            End If

                        Next

                    End If

                End Using

                ' Counts Add calls made, which includes any that a BeforeDMSDocumentAdded handler
                ' vetoed.
                Return iCount

            End If

        End Function

#End Region

#End Region

#End Region

#Region "QueryDocuments by Folder"

        ''' <summary>
        ''' A Nothing folder returns 0 without taking the lock or changing the list; otherwise the
        ''' folder's ID selects the documents.
        ''' </summary>
        Public Overridable Function QueryDocuments(folder As DMSDocumentFolder) As Integer

            If folder IsNot Nothing Then

                Using New MySysLock(DataSource)

                    Me.m_DataSource.QueryDocuments(folder.ID, Me)
                    Return Count

                End Using

            Else

                Return 0

            End If

        End Function

#End Region

#Region "QueryDocuments of these DMSDocuments"

        Public Overridable Function QueryDocumentsAJG(iJahrgang As Integer) As Integer

            Using New MySysLock(DataSource)

                ' The data source appends its rows for iJahrgang to this list; Count afterwards is
                ' returned.
                DataSource.QueryDocumentsAJG(iJahrgang, Me)
                Return Count

            End Using

        End Function

        Public Overridable Function QueryDocumentsAttachmentOf(dmsDoc As DMSDocumentFields) As Integer

            Using New MySysLock(DataSource)

                ' The data source appends the documents it links to dmsDoc; Count afterwards is
                ' returned.
                DataSource.QueryDocumentsAttachmentOf(dmsDoc, Me)
                Return Count

            End Using

        End Function

#End Region

#Region "QueryDocuments by WebAkte and other flags"

        Public Overridable Function QueryDocumentsWebAkte(documentDateFrom As DateTime, documentDateTo As DateTime, AnWebAkte As Boolean, VonWebAkte As Boolean, AnRechtsschutz As Boolean, AnKfzVersicherung As Boolean) As Integer

            Using New MySysLock(DataSource)

                ' Returns the data source's own return value instead of Count.
                Return DataSource.QueryDocumentsWebAkte(documentDateFrom, documentDateTo, AnWebAkte, VonWebAkte, AnRechtsschutz, AnKfzVersicherung, Me)

            End Using

        End Function

#End Region

#Region "Filter for FileMeta"

        ''' <summary>
        ''' Checks one row against the options in a fixed order: date range, search text over the
        ''' chosen fields, Bemerkung, Rubrik, Schlagwort. Each stage runs only while all earlier
        ''' ones passed. Match collects a flag per passed stage and is reset to None when a stage
        ''' fails. The result is True only when at least one criterion was applied and every applied
        ''' one passed.
        ''' </summary>
        Private Function Filter(options As DocumentsSearchOptions, doc As DMSDocumentFields, ByRef Match As DMSDocumentQueryEventArgs.QueryMatch) As Boolean

            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "Filter", String.Format("DMSDocumentListBase, {0}", doc.RecordID.ToString))

            Dim b As Boolean = False

            Try

                'Part 1 - Date,Uhrzeit
                With options

                    ' The Bemerkung text is wrapped in a one-element array for the array-based
                    ' Contains used below.
                    Dim aSTBem As String() = {(CType(.SearchTextBemerkung, String)).RANoNothing}
                    Dim iComparison As StringComparison = StringComparison.CurrentCultureIgnoreCase
                    ' bCompared starts True so that a stage without criteria doesn't block later
                    ' stages; bComparedGroup starts False, so a row checked against empty options
                    ' returns False.
                    Dim bCompared As Boolean = True
                    Dim bComparedGroup As Boolean = False

                    If bCompared Then

                        ' DateFrom is inclusive: a document dated exactly at DateFrom passes.
                        If .Search_DateFrom.HasValue Then

                            bComparedGroup = True

                            ' A document before DateFrom fails and clears every flag gathered so
                            ' far, including a content flag seeded by the caller.
                            If doc.Dokumentdatum >= .Search_DateFrom.Value Then Match = Match Or DMSDocumentQueryEventArgs.QueryMatch.Date_From : bCompared = True Else bCompared = False : Match = DMSDocumentQueryEventArgs.QueryMatch.None

                            If bCompared Then

                                If .Search_DateTo.HasValue Then

                                    ' The upper bound is DateTo plus one day, exclusive, so a
                                    ' DateTo at midnight of a day admits documents at any time on
                                    ' that day.
                                    If doc.Dokumentdatum < .Search_DateTo.Value.AddDays(1) Then Match = Match Or DMSDocumentQueryEventArgs.QueryMatch.Date_To Or DMSDocumentQueryEventArgs.QueryMatch.Date_From Else bCompared = False : Match = DMSDocumentQueryEventArgs.QueryMatch.None

                                End If

                            End If

                        ' With only DateTo set, the same one-day-inclusive upper bound applies
                        ' without a lower bound.
                        ElseIf .Search_DateTo.HasValue Then

                            bComparedGroup = True

                            If doc.Dokumentdatum < .Search_DateTo.Value.AddDays(1) Then

                                Match = Match Or DMSDocumentQueryEventArgs.QueryMatch.Date_To
                                bCompared = True

                            Else

                                bCompared = False
                                Match = DMSDocumentQueryEventArgs.QueryMatch.None

                            End If

                        End If

                    End If

                    ' The text stage runs only when SearchText is non-empty and the date stage
                    ' passed.
                    If bCompared AndAlso Not (String.IsNullOrEmpty(.SearchText)) Then

                        ' A content hit seeded by the caller already counts as a match for this
                        ' stage, so the field checks below can only add flags to it.
                        Dim bIstInDieserGruppe As Boolean = Match.Contains(DMSDocumentQueryEventArgs.QueryMatch.Fulltext_FileContents)

                        If bIstInDieserGruppe Then
                            bComparedGroup = True
                        End If

                        ' Each CheckFilter call marks the group as applied when its field is
                        ' enabled and sets the stage result on the first field that contains a
                        ' search term.
                        Me.CheckFilter(options, .SearchTextIn_AbsenderEmpfaenger, bComparedGroup, bIstInDieserGruppe, DMSDocumentQueryEventArgs.QueryMatch.Fulltext_AbsenderEmpfaenger, Match, doc.AbsenderEmpfaenger)
                        Me.CheckFilter(options, .SearchTextIn_Diktatzeichen, bComparedGroup, bIstInDieserGruppe, DMSDocumentQueryEventArgs.QueryMatch.Fulltext_Diktatzeichen, Match, doc.Diktatzeichen)
                        ' The file-name check looks at both DateinameOrg and Dateiname; a hit in
                        ' either sets the flag.
                        Me.CheckFilter(options, .SearchTextIn_FileName, bComparedGroup, bIstInDieserGruppe, DMSDocumentQueryEventArgs.QueryMatch.Fulltext_Filename, Match, doc.DateinameOrg, doc.Dateiname)
                        Me.CheckFilter(options, .SearchTextIn_Sachbearbeiter, bComparedGroup, bIstInDieserGruppe, DMSDocumentQueryEventArgs.QueryMatch.Fulltext_Sachbearbeiter, Match, doc.Sachbearbeiter)

                        ' The stage passes only through a content hit or a field hit; with
                        ' SearchText given but no field enabled and no content hit, the row fails
                        ' here.
                        bCompared = bIstInDieserGruppe

                    End If

                    If bCompared AndAlso Not (String.IsNullOrEmpty(.SearchTextBemerkung)) Then

                        bComparedGroup = True

                        ' Uses the StringExtensions array Contains with a current-culture,
                        ' case-insensitive comparison.
                        bCompared = doc.Bemerkung.Contains(aSTBem,
                                                           StringExtensions.SearchCriterion.None,
                                                           iComparison)

                        If bCompared Then

                            Match = Match Or DMSDocumentQueryEventArgs.QueryMatch.Bemerkung

                        End If

                    End If

                    ' Rubrik is checked only when its search array has at least one entry.
                    If bCompared AndAlso Not (.SearchTextRubrik Is Nothing OrElse .SearchTextRubrik.Length = 0) Then

                        bComparedGroup = True

                        bCompared = doc.Rubrik.Contains(.SearchTextRubrik,
                                                           StringExtensions.SearchCriterion.None,
                                                           iComparison)

                        If bCompared Then

                            Match = Match Or DMSDocumentQueryEventArgs.QueryMatch.Rubrik

                        End If

                    End If

                    ' Schlagwort is checked only when its search array has at least one entry.
                    If bCompared AndAlso Not (.SearchTextSchlagwort Is Nothing OrElse .SearchTextSchlagwort.Length = 0) Then

                        bComparedGroup = True

                        bCompared = doc.Schlagwort.Contains(.SearchTextSchlagwort,
                                                            StringExtensions.SearchCriterion.None,
                                                           iComparison)

                        If bCompared Then

                            Match = Match Or DMSDocumentQueryEventArgs.QueryMatch.Schlagwort

                        End If

                    End If

                    ' Any applied criterion that failed clears every flag, so callers that look
                    ' only at Match also see the rejection.
                    If Not (bCompared) AndAlso bComparedGroup Then Match = DMSDocumentQueryEventArgs.QueryMatch.None

                    ' Examples: only DateFrom set and the document older gives bCompared False and
                    ' bComparedGroup True, so False with None; no criteria at all gives True and
                    ' False, so False.
                    b = bCompared AndAlso bComparedGroup

                    Return b

                End With

            Catch ex As Exception

                Tools.ErrorMessage(ex, True)

                Throw ex

            Finally

                ' The end trace in Finally logs the result and the flags even when an exception is
                ' rethrown.
                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then
                    EA_DeBug("Filter", "DMSDocumentListBase", b.ToString, Match.ToString)
                End If

            End Try

        End Function

        ''' <summary>
        ''' Searches the given strings for the search text: the outer sequence of
        ''' SearchText_OrArrayOfAndArray holds alternatives, and each inner group is handed whole to
        ''' the array Contains. The first hit sets the group flag and matchToSet and returns.
        ''' </summary>
        Private Sub CheckFilter(options As DocumentsSearchOptions, [check] As Boolean, ByRef bCompared As Boolean, ByRef bIstInDieserGruppe As Boolean, matchToSet As DMSDocumentQueryEventArgs.QueryMatch, ByRef Match As DMSDocumentQueryEventArgs.QueryMatch, ParamArray stringToCheck() As String)

            ' Suche in allen strings, wenn ein string das gesuchte enthält und noch nicht verneint wurde ist es fülhrt zu einer Übereinstimmung
            If [check] Then

                ' Marks the group as applied as soon as the field is enabled, even when nothing
                ' matches, so a miss can make Filter fail.
                bCompared = True

                For Each searchtext As IEnumerable(Of String) In options.SearchText_OrArrayOfAndArray

                    Dim searchArray As String() = searchtext.ToArray()

                    For Each s As String In stringToCheck

                        ' The comparison is current-culture and ignores case, the same as for
                        ' Bemerkung, Rubrik and Schlagwort.
                        If s.Contains(searchArray, StringExtensions.SearchCriterion.None, StringComparison.CurrentCultureIgnoreCase) Then

                            bIstInDieserGruppe = True
                            Match = Match Or matchToSet
                            Return

                        End If

                    Next

                Next

            End If

        End Sub

#End Region

#Region "QueryDocumentsDeleted"

        ''' <summary>
        ''' Loads up to firstCount deleted documents through the data source, without a MySysLock,
        ''' and traces entry and exit in Finally.
        ''' </summary>
        Friend Overridable Function QueryDocumentsDeleted(firstCount As Integer) As Integer

            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "DMSDocumentListBase", "QueryDocumentsDeleted")

            Try

                Me.m_DataSource.QueryDeletedDocuments(firstCount, Me)
                Return Count

            Finally

                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Leave, "DMSDocumentListBase", "QueryDocumentsDeleted")

            End Try

        End Function

#End Region

#Region "QueryDocuments"

        ''' <summary>
        ''' Alle Dokumente vom Einreichungsdatum von Eingang bis Verfügung bzw. Verfügung bis (angegebenen) Rausdatum, bei den angegebenen Quellen holen.
        ''' </summary>
        ''' <param name="documentDateFrom">Eingangsdatum von</param>
        ''' <param name="documentDateTo">Eingangsdatum bis</param>
        ''' <param name="quellen">Quelle der Dokumente (Eingang, Ausgang etc.)</param>
        Public Overridable Function QueryDocuments(documentDateFrom As Date, documentDateTo As Date, quellen As DMSDocument.EnumQuelle()) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by Dates&Quellen")

            End If

            Try

                ' This overload calls the data source without a MySysLock and returns Count
                ' afterwards.
                Me.m_DataSource.QueryDocuments(documentDateFrom, documentDateTo, quellen, Me)

                Return Count

            Catch ex As Exception

                Tools.ErrorMessage(ex, True)
                Throw

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by Dates&Quellen")

                End If

            End Try

        End Function

        ''' <summary>
        ''' s.a.
        ''' </summary>
        ''' <param name="SBFilter">* Wildcard pro entry allowed</param>
        Public Overridable Function QueryDocuments(documentDateFrom As Date, documentDateTo As Date, quellen As DMSDocument.EnumQuelle(), SBFilter As String()) As Integer

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_Begin) Then

                EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by Dates&Quellen&SB")

            End If

            Try

                ' Returns the data source's own result for the date, Quelle and SB filter query,
                ' not Count.
                Return Me.m_DataSource.QueryDocuments(documentDateFrom, documentDateTo, quellen, SBFilter, Me)

            Catch ex As Exception

                Tools.ErrorMessage(ex, True)
                Throw

            Finally

                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.Procedure_End) Then

                    EA_DeBug("DMSDocumentListBase", "QueryDocuments", "by Dates&Quelle&SBn")

                End If

            End Try

        End Function

#End Region

#Region "QueryVerfuegungen by Dates"

        ''' <summary>
        ''' Loads documents by Verfuegung creation dates into a scratch list, attaches their
        ''' Verfuegungen and appends only the rows that have at least one; returns how many rows
        ''' were actually added.
        ''' </summary>
        Public Overridable Function QueryDocumentsByDocVerfCreationDates(verfCreationDateStart As Date, verfCreationDateEnd As Date, vTypes As DMSDocumentVefuegungFields.EnumType(), isCompleted As Boolean?, UserIDFrom As Integer?, UserIDTo As Integer?) As Integer

            Using New MySysLock(DataSource)

                Try

                    Dim vsdl As DMSDocumentListBase = Me.CreateInstance
                    Me.m_DataSource.QueryDocumentsByDocVerfCreationDates(verfCreationDateStart, verfCreationDateEnd, vTypes, isCompleted, UserIDFrom, UserIDTo, vsdl)
                    ' Has to run after the document query, since it attaches Verfuegungen to the
                    ' rows now in vsdl, filtered by vTypes and isCompleted.
                    vsdl.QueryVerfuegungen(vTypes, isCompleted)

                    Dim ieDoc As IEnumerable(Of DMSDocumentFields) = From item As DMSDocumentFields In vsdl Where item.VerfuegungCollection.Any

                    ' Taking Count before AddRange and subtracting afterwards counts only rows
                    ' that were really inserted, so rows vetoed by BeforeDMSDocumentAdded aren't
                    ' counted.
                    Dim lCount = Count

                    If ieDoc.Any Then Me.AddRange(ieDoc)

                    Return Me.Count - lCount

                Catch ex As Exception

                    Tools.ErrorMessage(ex, True)

                    Throw

                End Try

            End Using

        End Function


#End Region

#Region "QueryDocuments by Postkorb"

        Public Overridable Function QueryDocumentsEPostkorb(benutzernummer As Short) As Integer

            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "DMSDocumentListBase", "QueryDocumentsPostkorb, " & String.Format("Benutzernummer={0}", benutzernummer))

            Try

                ' Passes only the user number; Akte, SB filter and the two further arguments are
                ' Nothing, and no MySysLock is taken.
                Me.m_DataSource.QueryDocumentsEPostkorb(benutzernummer, Nothing, Nothing, Nothing, Nothing, Me)
                Return Count

            Finally

                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Leave, "DMSDocumentListBase", "QueryDocumentsPostkorb")

            End Try

        End Function

        Public Overridable Function QueryDocumentsEPostkorb(benutzernummer As Short, aktennummer As Aktennummer, sbFilter As String()) As Integer

            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "DMSDocumentListBase", "QueryDocumentsPostkorb, " & String.Format("Benutzernummer={0}", benutzernummer))

            Try

                ' Returns the data source's own result rather than Count.
                Return Me.m_DataSource.QueryDocumentsEPostkorb(benutzernummer, aktennummer, sbFilter, Nothing, Nothing, Me)

            Finally

                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Leave, "DMSDocumentListBase", "QueryDocumentsPostkorb")

            End Try

        End Function

        Public Overridable Function QueryDocumentsEPostkorb(userIds As IEnumerable(Of Short), aktennummer As Aktennummer, sbFilter As String(), dateFrom As Date?, dateTo As Date?) As Integer

            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "DMSDocumentListBase", "QueryDocumentsPostkorb, " & String.Format("Benutzernummer={0}", userIds))

            Try

                ' Returns the data source's own result; the last two arguments sent to the data
                ' source are Nothing.
                Return Me.m_DataSource.QueryDocumentsEPostkorb(userIds, aktennummer, sbFilter, Nothing, Nothing, Me)

            Finally

                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Leave, "DMSDocumentListBase", "QueryDocumentsPostkorb")

            End Try

        End Function

        Public Overridable Function QueryDocumentsEPostkorb(poolpath As String, benutzernummer As Short) As Integer

            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "DMSDocumentListBase", String.Format("QueryDocumentsPostkorb, Benutzernummer={0}, Pool={1}", benutzernummer, poolpath))

            ' The data source's current PoolPath is saved so that it can be put back after the
            ' query.
            Dim oldpoolparth As String = Me.m_DataSource.PoolPath

            Try

                ' The pool path is switched only for this query; Finally restores it even when the
                ' query throws, but other users of the same data source see the switched path
                ' while the call runs.
                Me.m_DataSource.PoolPath = poolpath
                Me.m_DataSource.QueryDocumentsEPostkorb(benutzernummer, Nothing, Nothing, Nothing, Nothing, Me)
                Return Count

            Finally

                Me.m_DataSource.PoolPath = oldpoolparth

                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Leave, "DMSDocumentListBase", "QueryDocumentsPostkorb")

            End Try

        End Function

#End Region

#Region "QueryDocumentsDD"

        Public Overridable Function QueryDocumentsDD(cAkte As Aktennummer, userNumber As Integer?) As Integer

            Using New MySysLock(DataSource)

                ' Forwards the Akte and optional user number to the data source under the lock and
                ' returns Count.
                Me.m_DataSource.QueryDocumentsDD(cAkte, userNumber, Me)
                Return Count

            End Using

        End Function

#End Region

#Region "QueryDocumentsDDMode"

        Public Overridable Function QueryDocumentsDDMode(DMSModes As DMSModes, cAkte As Aktennummer, DDUserNumber As Integer, userNumber As Integer) As Integer

            Using New MySysLock(DataSource)

                Me.m_DataSource.QueryDocumentsDDMode(DMSModes, cAkte, DDUserNumber, userNumber, Me)
                Return Count

            End Using

        End Function

        Public Overridable Function QueryDocumentsDDModeEx(DMSModes As DMSModes, cAkte As Aktennummer, DDUserNumber As Integer?, userNumber As Integer?, dateFrom As Date?, dateTo As Date?, bPivotRecIDForward As Boolean?, iPivotRecID As Integer, firstCount As Integer) As Integer

            Using New MySysLock(DataSource)

                ' All paging and filter arguments, including the pivot record ID, its direction
                ' and firstCount, go to the data source unchanged.
                Me.m_DataSource.QueryDocumentsDDModeEx(DMSModes, cAkte, DDUserNumber, userNumber, dateFrom, dateTo, bPivotRecIDForward, iPivotRecID, firstCount, Me)
                Return Count

            End Using

        End Function

#End Region

#Region "QueryVerfuegungen"

        Public Overridable Sub QueryVerfuegungen()

            Try

                Using New MySysLock(DataSource)

                    ' Attaches Verfuegungen to the rows already in this list; errors are reported
                    ' and rethrown.
                    DataSource.QueryVerfuegungen(Me)

                End Using

            Catch ex As Exception

                Tools.ErrorMessage(ex)
                Throw

            End Try

        End Sub

        Public Overridable Sub QueryVerfuegungen(vTypes As DMSDocumentVefuegungFields.EnumType(), isCompleted As Boolean?)

            Try

                Using New MySysLock(DataSource)

                    ' As above, but only Verfuegungen of the given types and completion state are
                    ' attached.
                    DataSource.QueryVerfuegungen(Me, vTypes, isCompleted)

                End Using

            Catch ex As Exception

                Tools.ErrorMessage(ex)
                Throw

            End Try

        End Sub

#End Region

#Region "QueryNotizen"

        Public Overridable Sub QueryNotizen()

            Try

                Using New MySysLock(DataSource)

                    ' Attaches Notizen to the rows already in this list; errors are reported and
                    ' rethrown.
                    DataSource.QueryNotizen(Me)

                End Using

            Catch ex As Exception

                Tools.ErrorMessage(ex)
                Throw

            End Try

        End Sub

#End Region

#Region "Delete"

        ''' <summary>
        ''' OHNE Fragen, ob gelöscht werden soll, auch die Dateien löschen
        ''' </summary>
        ''' <returns>Anzahl gelöschter Datensätze</returns>
        Public Function Delete() As Integer

            ' Deletes without any dialog, using the DB-entry-and-file mode and the default archive
            ' format.
            Return Me.Delete(AskForDeleteMode.DoNotAsk, DMSDocument.DeleteMode.DBEintragUndDateiloeschen, DMSDocument.SaveFormatEAkteDefault)

        End Function

        ''' <summary>
        ''' OHNE Fragen, ob gelöscht werden soll
        ''' </summary>
        ''' <returns>Anzahl gelöschter Datensätze</returns>
        Public Function Delete(DeleteMode As DMSDocument.DeleteMode) As Integer

            Return Me.Delete(AskForDeleteMode.DoNotAsk, DeleteMode, DMSDocument.SaveFormatEAkteDefault)

        End Function

        Public Function Delete(AskForDeleteMode As AskForDeleteMode, DeleteMode As DMSDocument.DeleteMode) As Integer

            Return Me.Delete(AskForDeleteMode, DeleteMode, DMSDocument.SaveFormatEAkteDefault)

        End Function

        Public Function Delete(AskForDeleteMode As AskForDeleteMode, DeleteMode As DMSDocument.DeleteMode, eArchivierungsFormat As EAkteDocumentType) As Integer

            ' Checks WebAkte access and optionally asks about text archiving, then deletes every
            ' row through the private overload; returns the number of deletions reported by the
            ' documents.
            Using New MySysLock(DataSource)

                Dim iCountDeleted As Integer = 0
                ' Without a WebAkte object the workstation is treated as having no WebAkte access.
                Dim bWebAkteEnabled As Boolean = If(Me.m_DataSource._clsWebAkte IsNot Nothing, (Me.m_DataSource._clsWebAkte).bWebAkte_Vorhanden, False)
                Dim iWA As Integer = 0, iDMSText As Integer = 0, iTextArchivierung As Integer = 0
                Dim SaveFormatEAkte As EAkteDocumentType = eArchivierungsFormat

                ' One pass counts WebAkte rows, rows that are DD or text, and among those the ones
                ' with a text-document extension.
                For Each objDMSDocumentFields As DMSDocumentFields In Me     ' Count should never greate MaxInt = 2,147.483.647

                    If objDMSDocumentFields.WebAkte <> DMSDocumentFields.StatusWebAkte.Keine Then iWA += 1

                    If objDMSDocumentFields.IsQuelleDDOrText Then

                        iDMSText += 1

                        Dim sExt As String = objDMSDocumentFields.Dateiname.GetFileExtensionLCase

                        ' The extension comes back in lower case, so a name ending in .DOCX is
                        ' counted too.
                        If (sExt = ".rtf" OrElse sExt = ".doc" OrElse sExt = ".docx") Then

                            iTextArchivierung += 1

                        End If

                    End If

                Next

                ' A single WebAkte row without WebAkte access blocks the whole deletion; after the
                ' message the method returns 0 and no row is deleted.
                If Not bWebAkteEnabled And iWA > 0 Then

                    MessageBox.Show("Unter den zu löschenden Dateien befindet sich mindestens eine WebAkten-Datei. Löschung nicht möglich, da dieser Arbeitsplatz über keinen WebAkten-Zugang verfügt.", "Löschen von Dokumenten", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else

                    Select Case AskForDeleteMode

                        Case AskForDeleteMode.DoNotAsk

                            ' No dialogs at all: the format stays as passed and no per-file
                            ' question is asked.
                            iCountDeleted = Me.Delete(SaveFormatEAkte, False, DeleteMode)

                        Case Else

                            ' Text-Archivierung fragen
                            If iTextArchivierung > 0 Then

                                ' When the format already has the TextArchiv bit, the user is only
                                ' informed; the bit test also covers formats that combine several
                                ' flags.
                                If (SaveFormatEAkte And EAkteDocumentType.TextArchiv) = EAkteDocumentType.TextArchiv Then

                                    MessageBox.Show("Die Druckdateien werden im Textformat ins Text-Archiv archiviert.", "Druckdateien archivieren", MessageBoxButtons.OK, MessageBoxIcon.Information)

                                ElseIf SaveFormatEAkte = EAkteDocumentType.ea Then

                                    ' The question comes only when the format is exactly ea; No is
                                    ' the default button, and Yes adds the TextArchiv bit for this
                                    ' deletion.
                                    If MessageBox.Show("Die Druckdateien werden im Textformat ins Text-Archiv verschoben." + System.Environment.NewLine +
                                                   "Archivieren im Text-Archiv?", "Druckdateien archivieren", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                                        SaveFormatEAkte = SaveFormatEAkte Or EAkteDocumentType.TextArchiv

                                    End If

                                End If

                            End If

                            ' Only AskForEveryFile makes each document ask before it is deleted;
                            ' other ask modes only raise the text-archiving question above.
                            iCountDeleted = Me.Delete(SaveFormatEAkte, AskForDeleteMode = Global.galvolin.bu.dms.Data.AskForDeleteMode.AskForEveryFile, DeleteMode)

                    End Select

                End If

                Return iCountDeleted

            End Using

        End Function

        ''' <summary>
        ''' Reuses one DMSDocument for all rows by copying each row's fields into it, deletes it
        ''' with the given mode and reports progress; rows stay in this list afterwards.
        ''' </summary>
        Private Function Delete(SaveFormatEAkte As EAkteDocumentType, bAskBeforeDel As Boolean, DeleteMode As DMSDocument.DeleteMode) As Integer

            Using dmsdoc As New DMSDocument(Me.m_DataSource)

                Dim DMSDocumentsDeleteEvents As New DMSDocumentsDeleteEvents

                dmsdoc.SaveFormatEAkte = SaveFormatEAkte
                ' Events chain from the document to the DMSDocumentsDeleteEvents relay and then to
                ' this list's own events; the relay also counts the deletions.
                AddHandler dmsdoc.DMSDocumentAdded, New EventHandler(Of DMSDocumentEventArgs)(AddressOf DMSDocumentsDeleteEvents.EventHandler_DocumentAdded)
                AddHandler dmsdoc.DMSDocumentDeleted, New EventHandler(Of DMSDocumentEventArgs)(AddressOf DMSDocumentsDeleteEvents.EventHandler_DocumentDeleted)
                AddHandler DMSDocumentsDeleteEvents.DMSDocumentAdded, AddressOf Me.EventHandler_DocumentAdded
                AddHandler DMSDocumentsDeleteEvents.DMSDocumentDeleted, AddressOf Me.EventHandler_DocumentDeleted

                Dim PromoteProgressevents As New ProgressEventArgs

                PromoteProgressevents.ProgressMin = 0
                ' Progress runs from 0 to Count - 1; with three rows ProgressCurrent takes 0, 1
                ' and 2.
                PromoteProgressevents.ProgressMax = Me.Count - 1
                Dim iCounter As Integer = 0

                For Each DMSDocumentFields As DMSDocumentFields In Me

                    PromoteProgressevents.ProgressCurrent = iCounter
                    PromoteProgressevents.InfoText = "Datensatz " & DMSDocumentFields.RecordID & " wird gelöscht"
                    PromoteProgressevents.DMSDocumentFields = DMSDocumentFields

                    ' Progress is raised before the row is deleted, and Cancel is checked only
                    ' afterwards, so the row that was current when a handler cancelled is still
                    ' deleted.
                    OnProgress(PromoteProgressevents)

                    dmsdoc.Copy(DMSDocumentFields)
                    dmsdoc.Delete(DeleteMode, bAskBeforeDel)

                    iCounter += 1
                    If PromoteProgressevents.Cancel Then Exit For

                Next

                ' Removing with newly created delegates works because delegates with the same
                ' target and method are equal.
                RemoveHandler DMSDocumentsDeleteEvents.DMSDocumentAdded, AddressOf Me.EventHandler_DocumentAdded
                RemoveHandler DMSDocumentsDeleteEvents.DMSDocumentDeleted, AddressOf Me.EventHandler_DocumentDeleted
                RemoveHandler dmsdoc.DMSDocumentAdded, New EventHandler(Of DMSDocumentEventArgs)(AddressOf DMSDocumentsDeleteEvents.EventHandler_DocumentAdded)
                RemoveHandler dmsdoc.DMSDocumentDeleted, New EventHandler(Of DMSDocumentEventArgs)(AddressOf DMSDocumentsDeleteEvents.EventHandler_DocumentDeleted)

                ' Returns the number of DMSDocumentDeleted events raised, which can be lower than
                ' the number of rows visited.
                Return DMSDocumentsDeleteEvents.iCountDeleted

            End Using

        End Function

        Private Sub EventHandler_DocumentAdded(sender As Object, e As DMSDocumentEventArgs)

            ' Passes the original sender, the DMSDocument, on instead of this list.
            RaiseEvent DMSDocumentAdded(sender, e)

        End Sub

        Private Sub EventHandler_DocumentDeleted(sender As Object, e As DMSDocumentEventArgs)

            RaiseEvent DMSDocumentDeleted(sender, e)

        End Sub

        ''' <summary>
        ''' Relays a DMSDocument's added and deleted events to the list and counts the deleted
        ''' events.
        ''' </summary>
        Private Class DMSDocumentsDeleteEvents

            Public Event DMSDocumentAdded As DMSDocumentEventHandler

            Public Event DMSDocumentDeleted As DMSDocumentEventHandler

            Friend iCountDeleted As Integer

            Friend Sub EventHandler_DocumentAdded(sender As Object, e As DMSDocumentEventArgs)

                RaiseEvent DMSDocumentAdded(sender, e)

            End Sub

            Friend Sub EventHandler_DocumentDeleted(sender As Object, e As DMSDocumentEventArgs)

                RaiseEvent DMSDocumentDeleted(sender, e)

                ' Counted after the event is relayed, one per deleted document.
                iCountDeleted += 1

            End Sub

        End Class

#End Region

#Region "IDisposable Support"

        ''' <summary>
        ''' Keeps Dispose(disposing) from running its cleanup more than once.
        ''' </summary>
        Private disposedValue As Boolean = False ' So ermitteln Sie überflüssige Aufrufe

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The write connection is disconnected only when this list created the data source and
            ' it is connected; the reference is dropped in either case.
            If Not Me.disposedValue Then
                If disposing Then
                    If Me.m_DataSource IsNot Nothing Then
                        If Me.m_bMyDataSource AndAlso m_DataSource.WriteConnectionIsConnected Then m_DataSource.WriteConnectionDisconnect()
                        Me.m_DataSource = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        Protected Overrides Sub Finalize()
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
            Me.Dispose(True)
            MyBase.Finalize()
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
            Me.Dispose(True)
            ' Keeps the finalizer from running a second cleanup after an explicit Dispose.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "On & Raise Events"

        ''' <summary>
        ''' Lets subclasses and friend code raise Progress; Delete and Export report through this
        ''' method.
        ''' </summary>
        Protected Friend Overridable Sub OnProgress(e As ProgressEventArgs)

            RaiseEvent Progress(Me, e)

        End Sub

        ''' <summary>
        ''' Add raises its DMSDocumentAdded through this method after inserting a row.
        ''' </summary>
        Protected Friend Overridable Sub OnDMSDocumentAdded(e As DMSDocumentEventArgs)

            RaiseEvent DMSDocumentAdded(Me, e)

        End Sub

        Protected Friend Overridable Sub OnDMSDocumentDeleted(e As DMSDocumentEventArgs)

            RaiseEvent DMSDocumentDeleted(Me, e)

        End Sub

        Protected Friend Overridable Sub OnDocumentCheckedByQuery(e As DMSDocumentQueryEventArgs)

            RaiseEvent DocumentCheckedByQuery(Me, e)

        End Sub

#End Region

#Region "Export"

        ''' <summary>
        ''' Copies one document into the destination data source. A new destination record gets the
        ''' source fields and file paths; an existing one gets the fields with its files replaced
        ''' through ReplaceARFileAndCrypt. Temporary source files are deleted afterwards.
        ''' </summary>
        Friend Sub ExportDMSDocument(DMSDocumentFields As DMSDocumentFields, DestinationDataSource As DMSDocumentDataSourceBase)

            Using DMSDocument As New DMSDocument(Me.m_DataSource, DMSDocumentFields)

                Using DestDMSDoc As New DMSDocument(DestinationDataSource)

                    With DestDMSDoc

                        ' Gets the source file without making a copy first.
                        Dim sDMSfile As String = DMSDocument.GetDMSFile(DMSDocument.FileCopyType.OrgFileNonCopy)
                        ' bDelete True means sDMSfile is a temporary file to delete after saving;
                        ' it becomes False once the file has been copied into the destination
                        ' DatPath.
                        Dim bDelete As Boolean = True
                        'vollqualifizierten Namen in einen Dateinamen umwandeln
                        If Not (String.IsNullOrEmpty(sDMSfile)) AndAlso Not (DMSDocument.IstImArchiv(DMSDocument.Dateiname)) Then
                            'wenn diese Datei noch nicht im SB Verzeichnis ist, dann über das Copy-Verfahren kopieren, ansonsten nur
                            'den Namen umwandeln
                            Dim stmp As String = System.IO.Path.Combine(DestinationDataSource.DatPath, sDMSfile.Replace(System.IO.Path.GetPathRoot(sDMSfile), String.Empty))

                            ' The target is DatPath plus the source path without its root; for
                            ' example C:\a\b.pdf with DatPath D:\dat becomes D:\dat\a\b.pdf, and
                            ' an older file there is deleted first.
                            If System.IO.File.Exists(stmp) Then
                                Tools.KillFileSilentlyEvenOnProcessEnd(stmp)
                            End If

                            RAFileHelper.CopyFile(sDMSfile, stmp)
                            sDMSfile = stmp
                            bDelete = False
                        End If

                        ' A print file is fetched as a preview copy only when the row has a
                        ' DateinameDruck.
                        Dim sDMSfileDruck As String = If(String.IsNullOrEmpty(DMSDocumentFields.DateinameDruck), String.Empty, DMSDocument.GetDMSFile(DMSDocument.FileCopyType.Preview))

                        ' Load returning 0 means the RecordID isn't in the destination, so the
                        ' fields are copied and the new paths are used as they are.
                        If .Load(DMSDocumentFields.RecordID) = 0 Then

                            .Copy(DMSDocumentFields)
                            'neuen Namen übernehmen
                            .Dateiname = sDMSfile
                            .DateinameDruck = sDMSfileDruck

                        Else

                            ' For an existing record the old file names are read before Copy
                            ' overwrites them, all under the destination's lock.
                            Using New MySysLock(DestinationDataSource)

                                Dim sOldFileNameSB As String = .Dateiname
                                Dim sOldFileNameDruck As String = .DateinameDruck

                                .Copy(DMSDocumentFields)

                                ' A temporary source file that exists replaces the destination's
                                ' old file through ReplaceARFileAndCrypt, without a source file
                                ' the old name is kept, and a file copied into DatPath is used by
                                ' its new path.
                                If bDelete Then

                                    If Not (String.IsNullOrEmpty(sDMSfile)) Then

                                        If System.IO.File.Exists(sDMSfile) Then

                                            ' Verschlüsseln und umbenennen wenn nach einer Änderung mit SB Verzeichnis/Archiv Änderungen unter Windows vorgenommen wurden
                                            .Dateiname = DestinationDataSource.ReplaceARFileAndCrypt(DMSDocumentFields, sDMSfile, sOldFileNameSB)

                                        End If

                                    Else

                                        'neuen Namen übernehmen
                                        .Dateiname = sOldFileNameSB

                                    End If
                                Else
                                    'neuer Dateiname
                                    .Dateiname = sDMSfile
                                End If


                                If DMSDocument.DateinameDruck.IsNotEmpty Then

                                    If String.IsNullOrEmpty(sOldFileNameDruck) Then
                                        sOldFileNameDruck = System.IO.Path.Combine(RARuntime.Instance.RAStripExtension(.Dateiname), sDMSfileDruck.GetFileExtensionLCase)
                                    End If

                                    ' The print file, when there is one, replaces the old print
                                    ' file the same way.
                                    If Not (String.IsNullOrEmpty(sDMSfileDruck)) Then
                                        .DateinameDruck = DestinationDataSource.ReplaceARFileAndCrypt(DMSDocumentFields, sDMSfileDruck, sOldFileNameDruck)
                                    End If

                                End If

                            End Using

                        End If

                        ' The full text is carried over only when the source data source has a
                        ' full-text engine.
                        If Me.m_DataSource.FullTextEngine IsNot Nothing Then

                            .Fulltext = DMSDocument.Fulltext

                        End If

                        .Save(False)

                        ' The temporary original is deleted only when it wasn't placed in DatPath;
                        ' the print file is deleted in every case.
                        If bDelete Then

                            Tools.KillFileSilentlyEvenOnProcessEnd(sDMSfile)

                        End If

                        ' Auf alle Fälle in SB löschen, wenn nicht eincopeiierte Datei
                        Tools.KillFileSilentlyEvenOnProcessEnd(sDMSfileDruck)

                    End With

                End Using

            End Using

        End Sub

        Public Function Export(DestinationDataSource As DMSDocumentDataSourceBase) As Integer

            ' Exports every row with file handling through ExportDMSDocument.
            Return Export(AddressOf Me.ExportDMSDocument, DestinationDataSource)

        End Function

        ''' <summary>
        ''' Exports the rows without files into an XML data source that writes into a new temporary
        ''' folder, copies the aarchiv.xml made there to xmlfile, replacing an existing file, and
        ''' deletes the temporary folder at the end.
        ''' </summary>
        Public Function ExportToXML(xmlfile As String) As Integer

            Dim DestinationDataSource As DMSDocumentDataSourceBase = New DMSDocumentSource_XML()
            Dim sDir As String = System.IO.Path.Combine(RARuntime.Instance.RATempPath, System.IO.Path.GetRandomFileName())

            DestinationDataSource.DMSArchivPath = sDir

            Dim iCount As Integer = 0

            Try

                iCount = Me.Export(AddressOf Me.ExportDMSDocumentNoFilesCopy, DestinationDataSource)

                'Datei aarchiv.xml verschieben
                Dim sXMLcreated As String = System.IO.Path.Combine(sDir, "aarchiv.xml")

                ' If no aarchiv.xml was created, xmlfile is left as it was, but the export count
                ' is still returned.
                If System.IO.File.Exists(sXMLcreated) Then

                    If System.IO.File.Exists(xmlfile) Then
                        System.IO.File.Delete(xmlfile)
                    End If

                    RAFileHelper.CopyFile(sXMLcreated, xmlfile)

                End If

            Catch ex As Exception

                Tools.ErrorMessage(ex, True)

                Throw ex

            Finally

                ' The temporary folder and everything in it are deleted in Finally, after success
                ' or failure.
                System.IO.Directory.Delete(sDir, True)

            End Try

            Return iCount

        End Function

        <Obsolete()>
        Private Sub CreateAktenSubFolders(akte As Aktennummer, DestinationDataSource As DMSDocumentDataSourceBase)

            ' Reads the folder trees of the Akte in both data sources so the destination can get
            ' the source's missing folders.
            Dim DMSDocumentListBaseFolder As FolderNode = FolderNode.GetFolders(Me.DataSource, akte)
            Dim DMSDocumentListBaseFolder_Ziel As FolderNode = FolderNode.GetFolders(DestinationDataSource, akte)

            CreateFolders(akte, DMSDocumentListBaseFolder, DMSDocumentListBaseFolder_Ziel, DestinationDataSource)

        End Sub

        <Obsolete()>
        Private Sub CreateFolders(akte As Aktennummer, srcFolder As FolderNode, destFolder As FolderNode, DestinationDataSource As DMSDocumentDataSourceBase)

            Dim dmsFolder As DMSDocumentFolder = Nothing

            ' Without a destination node a new root folder for the Akte is created in the
            ' destination.
            If destFolder Is Nothing Then
                dmsFolder = New DMSDocumentFolder(DestinationDataSource, akte)
            Else
                dmsFolder = destFolder.DocumentFolder
            End If

            If srcFolder.Children IsNot Nothing Then

                For Each de As KeyValuePair(Of String, FolderNode) In srcFolder.Children

                    Dim folderNew As FolderNode = Nothing

                    ' Three cases: no destination node, a node without children, or a node with
                    ' children where only names not found yet are created; each new folder keeps
                    ' the source folder's ID.
                    If destFolder Is Nothing Then
                        folderNew = New FolderNode(DestinationDataSource.CreateFolder(dmsFolder, de.Key, de.Value.DocumentFolder.ID))
                    ElseIf destFolder.Children Is Nothing Then
                        folderNew = New FolderNode(DestinationDataSource.CreateFolder(dmsFolder, de.Value.DocumentFolder.Name, de.Value.DocumentFolder.ID))
                    Else
                        If Not (destFolder.Children.TryGetValue(de.Key, folderNew)) Then
                            folderNew = New FolderNode(DestinationDataSource.CreateFolder(dmsFolder, de.Value.DocumentFolder.Name, de.Value.DocumentFolder.ID))
                        End If
                    End If

                    ' Recurses into the matching or freshly created destination node.
                    CreateFolders(akte, de.Value, folderNew, DestinationDataSource)

                Next

            End If

        End Sub

        <Obsolete()>
        Friend Function ExportWithFolderCreation(delegateExportDMSDocument As ExportDMSDocumentDelegate, DestinationDataSource As DMSDocumentDataSourceBase) As Integer

            ' Like Export, but first creates the folder trees for each distinct Akte in the
            ' destination, all inside the same transaction.
            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "Export", "DMSDocumentList")

            Try

                Using Writer As New WriteConnection(DestinationDataSource)

                    Dim iCounter As Integer = 0

                    If Writer.IsConnected Then

                        Try

                            DestinationDataSource.BeginTransaction()

                            EA_DeBug("Export", "Vor Export", "Count Src=" & Count)

                            Dim eEvents As New ProgressEventArgs
                            eEvents.ProgressMin = 0
                            eEvents.ProgressMax = Me.Count - 1

                            'ALLE Akten anlegen---------------------------------------------
                            Dim HashTableAkten As New Dictionary(Of String, Aktennummer)(Me.Count)

                            For Each DMSDocumentFields As DMSDocumentFields In Me

                                ' Akten are made distinct by SortKey, so the folders of an Akte
                                ' are created once however many rows it has.
                                If Not (HashTableAkten.ContainsKey(DMSDocumentFields.Akte.SortKey)) Then

                                    HashTableAkten.Add(DMSDocumentFields.Akte.SortKey, DMSDocumentFields.Akte)

                                End If

                            Next

                            For Each DictEntry As KeyValuePair(Of String, Aktennummer) In HashTableAkten

                                CreateAktenSubFolders(DictEntry.Value, DestinationDataSource)

                            Next
                            'ALLE Akten übertragen--------------------------------------------

                            For Each DMSDocumentFields As DMSDocumentFields In Me

                                eEvents.InfoText = "Datensatz Nr. " & DMSDocumentFields.RecordID & " wird exportiert"
                                eEvents.ProgressCurrent = iCounter
                                eEvents.DMSDocumentFields = DMSDocumentFields

                                OnProgress(eEvents)

                                If (eEvents.Cancel) Then

                                    Exit For

                                Else

                                    delegateExportDMSDocument.Invoke(DMSDocumentFields, DestinationDataSource)

                                    iCounter += 1

                                End If

                            Next

                            If Not (eEvents.Cancel) Then

                                DestinationDataSource.Commit()

                            Else

                                DestinationDataSource.Rollback()

                            End If

                            EA_DeBug("Export", "Nach Export", "Count Src=" & Count)

                        Catch ex As Exception

                            DestinationDataSource.Rollback()
                            Tools.ErrorMessageWithMessagebox(ex)

                        End Try

                        Return iCounter

                    End If

                End Using

            Catch ex As Exception

                Tools.ErrorMessageWithMessagebox(ex)

            Finally

                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Leave, "Export", "DMSDocumentList")

            End Try

            Return 0

        End Function

        <Obsolete()>
        Friend Sub ExportDMSDocumentAsArchiv(DMSDocumentFields As DMSDocumentFields, DestinationDataSource As DMSDocumentDataSourceBase)

            ' Copies one document into the destination as an archive record, together with its
            ' Verfuegungen and Notizen, linking them to the record ID returned by the save.
            Using DMSDocument As New DMSDocument(DMSDocumentFields), DestDMSDoc As New DMSDocument(DestinationDataSource, DMSDocumentFields)

                With DestDMSDoc

                    'vollqualifizierten Namen in einen Dateinamen umwandeln
                    Dim sDMSfile As String = Nothing
                    Dim sDMSfileDruck As String = Nothing

                    Try

                        sDMSfile = DMSDocument.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)

                        If Not (String.IsNullOrEmpty(sDMSfile)) AndAlso
                            Not (sDMSfile.GetFileExtensionLCase.Equals(".pdf")) Then

                            ' A PDF copy is made as the print file only when the original isn't a
                            ' PDF already.
                            sDMSfileDruck = DMSDocument.GetDMSFile(DMSDocument.FileCopyType.PDF)

                        End If

                        'DM+ 5.1.3 - aufgrund des Archiv-Import muss der Archiv-Modus immer auf TRUE (Dokument AUS DM+ nach Papierkorb verschieben)
                        .Quelle = .GetArchivQuelleIfArchived

                        'neuen Namen übernehmen
                        .Dateiname = sDMSfile
                        .DateinameDruck = sDMSfileDruck

                        ' Archiv CF-Vorgaben
                        Dim ForeignKey As String = String.Format("{1}!{0}", .RecordID, Main.GetKundenNummer)
                        Dim recidfromextendedkey As Integer

                        'Einfach testen, ob Datensatz bereits drin ist, if yes with New ForeignKey/Changes not Doeventsave, with New UID will be doevents-saved
                        Using New MySysLock(DataSource)

                            ' The foreign key is the value of Main.GetKundenNummer, an exclamation
                            ' mark and the source RecordID; for example RecordID 42 gives the
                            ' number followed by !42, and this looks up a record saved earlier
                            ' under that key.
                            recidfromextendedkey = DataSource.QueryDMSDocumentRecordIDFromForeignKey(ForeignKey)

                            ' No earlier record: the key is stored and RecordID 0 is set so the
                            ' save inserts; otherwise the found ID is set so the save updates that
                            ' record.
                            If recidfromextendedkey = 0 Then

                                .ForeignKey = ForeignKey
                                .RecordID = 0

                            Else

                                .RecordID = recidfromextendedkey

                            End If

                        End Using

                        ' The returned value becomes the parent ID of every copied Verfuegung and
                        ' Notiz below.
                        Dim retvalOfDMSDocumentSaveOperation As Integer = .Save(False, True, False)

                        Dim vdocVerfuegungs As ICollection(Of DMSDocumentVefuegungFields) = DMSDocument.QueryVerfuegungen

                        If vdocVerfuegungs IsNot Nothing AndAlso vdocVerfuegungs.Count > 0 Then

                            For Each DMSDocumentVefuegungFields As DMSDocumentVefuegungFields In vdocVerfuegungs

                                Using dmsVerfuegungsDoc As New DMSDocumentVerfuegung(DestinationDataSource, DMSDocumentVefuegungFields)

                                    dmsVerfuegungsDoc.DMSDocumentRecordID = retvalOfDMSDocumentSaveOperation
                                    dmsVerfuegungsDoc.Save()

                                End Using

                            Next

                        End If

                        Dim vdocNotizen As ICollection(Of DMSDocumentNotizFields) = DMSDocument.QueryNotizen

                        If vdocNotizen IsNot Nothing AndAlso vdocNotizen.Count > 0 Then

                            For Each DMSDocumentNotizFields As DMSDocumentNotizFields In vdocNotizen

                                Using dmsNotizenDoc As New DMSDocumentNotiz(DestinationDataSource, DMSDocumentNotizFields)

                                    dmsNotizenDoc.DMSDocumentRecordID = retvalOfDMSDocumentSaveOperation
                                    dmsNotizenDoc.Save()

                                End Using

                            Next

                        End If

                    Finally

                        ' The temporary copies are deleted in Finally, after success or failure.
                        If Not (String.IsNullOrEmpty(sDMSfile)) Then
                            MyFile.KillFile(sDMSfile, False)
                        End If

                        If Not (String.IsNullOrEmpty(sDMSfileDruck)) Then
                            MyFile.KillFile(sDMSfileDruck, False)
                        End If

                    End Try

                End With

            End Using

        End Sub

        ''' <summary>
        ''' Runs the delegate for each row inside one destination transaction under a
        ''' WriteConnection. A cancel rolls everything back, and an exception rolls back and shows a
        ''' message box without rethrowing. It returns the rows handled before a cancel or error
        ''' even though they were rolled back, and 0 when the destination can't connect.
        ''' </summary>
        Friend Function Export(delegateExportDMSDocument As ExportDMSDocumentDelegate, DestinationDataSource As DMSDocumentDataSourceBase) As Integer

            Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Enter, "Export", "DMSDocumentList")

            Try

                Using Writer As New WriteConnection(DestinationDataSource)

                    Dim iCounter As Integer = 0

                    If Writer.IsConnected Then

                        Try

                            DestinationDataSource.BeginTransaction()

                            EA_DeBug("Export", "Vor Export", "Count Src=" & Count)

                            Dim eEvents As New ProgressEventArgs()
                            eEvents.ProgressMin = 0
                            ' Progress runs from 0 to Count - 1, with ProgressCurrent equal to the
                            ' number of rows exported so far.
                            eEvents.ProgressMax = Me.Count - 1

                            For Each DMSDocumentFields As DMSDocumentFields In Me

                                eEvents.InfoText = "Datensatz Nr. " & DMSDocumentFields.RecordID & " wird exportiert"
                                eEvents.ProgressCurrent = iCounter
                                eEvents.DMSDocumentFields = DMSDocumentFields

                                ' Progress is raised before each row and Cancel is checked before
                                ' that row is exported, so a cancel skips the current row.
                                OnProgress(eEvents)

                                If (eEvents.Cancel) Then

                                    Exit For

                                Else

                                    delegateExportDMSDocument.Invoke(DMSDocumentFields, DestinationDataSource)
                                    iCounter += 1

                                End If

                            Next

                            ' Commit happens only when the loop ran without a cancel.
                            If Not (eEvents.Cancel) Then

                                DestinationDataSource.Commit()

                            Else

                                DestinationDataSource.Rollback()

                            End If

                            EA_DeBug("Export", "Nach Export", "Count Src=" & Count)

                        Catch ex As Exception

                            DestinationDataSource.Rollback()
                            Tools.ErrorMessageWithMessagebox(ex)

                        End Try

                        Return iCounter

                    End If

                End Using

            Catch ex As Exception

                Tools.ErrorMessageWithMessagebox(ex)

            Finally

                Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.Method_Leave, "Export", "DMSDocumentList")

            End Try

            Return 0

        End Function

        ''' <summary>
        ''' Copies only the fields of the row into a new destination record and saves it; no file is
        ''' copied.
        ''' </summary>
        Friend Sub ExportDMSDocumentNoFilesCopy(DMSDocumentFields As DMSDocumentFields, DestinationDataSource As DMSDocumentDataSourceBase)

            Using DestDMSDoc As New DMSDocument(DestinationDataSource)

                With DestDMSDoc

                    .Copy(DMSDocumentFields)
                    .Save(False, False, True)

                End With

            End Using

        End Sub

#End Region

#Region "Add and addrange"

        ''' <summary>
        ''' Because List(Of T).Add isn't virtual, this runs only when called through this type; code
        ''' that holds the list as List(Of DMSDocumentFields) calls the base Add, which skips the
        ''' veto and the event.
        ''' </summary>
        Public Overridable Overloads Sub Add(item As DMSDocumentFields)

            If ShouldAddDocument(item) Then
                MyBase.Add(item)

                OnDMSDocumentAdded(New DMSDocumentEventArgs(item))
            End If

        End Sub

        ''' <summary>
        ''' Checks if Document should be added to DMSDocumentListbase.
        ''' </summary>
        Protected Function ShouldAddDocument(item As DMSDocumentFields) As Boolean

            ' A fresh event argument is created per row, so Cancel starts cleared for each
            ' candidate.
            Dim e As New DMSDocumentChangedEventArgs(item)
            OnBeforeDMSDocumentAdded(e)

            Return Not e.Cancel
        End Function
#End Region

        Friend Sub OnBeforeDMSDocumentAdded(e As DMSDocumentChangedEventArgs)
            ' When suppressed, no handler is called and Cancel stays False, so the row is added.
            If Not SuppressEventBeforeDMSDocumentAdded Then
                RaiseEvent BeforeDMSDocumentAdded(Me, e)
            End If
        End Sub


        ''' <summary>
        ''' Adds row by row so that each one passes the veto and raises DMSDocumentAdded.
        ''' </summary>
        Public Overloads Overridable Sub AddRange(collection As IEnumerable(Of DMSDocumentFields))

            For Each DMSDocumentFields As DMSDocumentFields In collection

                Me.Add(DMSDocumentFields)

            Next

        End Sub

#Region "Save, Add, Update &  Delete"

        Public Overridable Sub Save()

            Me.Save(Me.DataSource)

        End Sub

        ''' <summary>
        ''' Saves every row inside one transaction and writes the returned record IDs back only
        ''' after Commit, so a rollback leaves the rows' RecordIDs unchanged; any error is reported,
        ''' rolled back and rethrown wrapped in RADMSException.
        ''' </summary>
        Private Sub Save(ds As DMSDocumentDataSourceBase)

            Dim RecIdPairs As New List(Of Pair(Of DMSDocumentFields, Integer))(Me.Count)

            ds.BeginTransaction()

            Try

                For Each DMSDocumentFields As DMSDocumentFields In Me

                    Using vdoc As New DMSDocument(ds, DMSDocumentFields)

                        ' Each save's result is kept as the row's future RecordID.
                        Dim RecIdPair As New Pair(Of DMSDocumentFields, Integer)(DMSDocumentFields, vdoc.Save)
                        RecIdPairs.Add(RecIdPair)

                        RaiseEvent DMSDocumentSavedNotCommited(Me, New DMSDocumentEventArgs(vdoc))

                    End Using

                Next

                ds.Commit()

                For Each Pair As Pair(Of DMSDocumentFields, Integer) In RecIdPairs

                    Pair.First.RecordID = Pair.Second
                    RaiseEvent DMSDocumentSavedCommited(Me, New DMSDocumentEventArgs(Pair.First))

                Next

            Catch ex As Exception

                Tools.ErrorMessage(ex, True)

                ds.Rollback()

                Throw New Global.galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Speichern der E-Akte Dokumentenliste.", ex)

            End Try

        End Sub

#End Region

#Region "AccessRight considered"

        ''' <summary>
        ''' -666 marks access rights as not considered; -1 selects CRechteEWF's checks without a
        ''' user number, and 0 to 255 selects the checks for that user number.
        ''' </summary>
        Private _iAccessRightsForUserNr As Integer = -666

        Public ReadOnly Property AccessRightsConsidered As Boolean
            Get
                Return (Not (_iAccessRightsForUserNr = -666))
            End Get
        End Property

        ''' <summary>
        ''' Examples: no argument or -1 stores -1, 12 stores 12, and 300 stores -666, which switches
        ''' the checks off.
        ''' </summary>
        Public Sub considerAccessRights(Optional iForBenNr As Integer = -1)

            If iForBenNr = -1 Then
                _iAccessRightsForUserNr = -1
            ElseIf iForBenNr >= 0 AndAlso iForBenNr <= 255 Then
                _iAccessRightsForUserNr = iForBenNr
            Else
                _iAccessRightsForUserNr = -666
            End If

        End Sub

        ''' <summary>
        ''' Switches the checks off and returns whether they were on before.
        ''' </summary>
        Public Function ignoreAccessRights() As Boolean

            Dim iOld As Integer = _iAccessRightsForUserNr
            _iAccessRightsForUserNr = -666

            Return Not (iOld = -666)

        End Function

        Protected Sub checkAccessRights()

            Dim lDocuments As New List(Of DMSDocumentFields)

            ' Keeps only rows whose Akte passes the SB and Referat checks; the list is then
            ' rebuilt with Clear and AddRange, so kept rows go through the veto and
            ' DMSDocumentAdded again.
            If Not (_iAccessRightsForUserNr = -666) OrElse Me.Count >= 1 Then

                If _iAccessRightsForUserNr = -1 Then

                    For Each dmsd As DMSDocumentFields In Me

                        If CRechteEWF.hasSBRight(dmsd.Akte.AktenSachbearbeiter) AndAlso
                        CRechteEWF.hasReferatRight(dmsd.Akte.Referat) Then

                            lDocuments.Add(dmsd)

                        End If

                    Next

                Else

                    For Each dmsd As DMSDocumentFields In Me

                        If CRechteEWF.hasSBRightX(_iAccessRightsForUserNr, dmsd.Akte.AktenSachbearbeiter) AndAlso
                        CRechteEWF.hasReferatRightX(_iAccessRightsForUserNr, dmsd.Akte.Referat) Then

                            lDocuments.Add(dmsd)

                        End If

                    Next

                End If

                Me.Clear()

                Me.AddRange(lDocuments)

                lDocuments.Clear()
                lDocuments = Nothing

            End If


        End Sub

        ''' <summary>
        ''' No-RER-Query for target user
        ''' </summary>
        Protected Sub checkAccessRightsPK(iTargetBenNr As Integer)

            Dim lDocuments As New List(Of DMSDocumentFields)

            If Not (_iAccessRightsForUserNr = -666) OrElse Me.Count >= 1 Then

                ' The Postkorb check takes the target user number as text.
                Dim sBenNr As String = iTargetBenNr.ToString()

                If _iAccessRightsForUserNr = -1 Then

                    For Each dmsd As DMSDocumentFields In Me

                        ' Adds the target user's Postkorb check to the SB and Referat checks;
                        ' otherwise it works like checkAccessRights.
                        If CRechteEWF.hasPostkorbRight(sBenNr) AndAlso
                        CRechteEWF.hasSBRight(dmsd.Akte.AktenSachbearbeiter) AndAlso
                        CRechteEWF.hasReferatRight(dmsd.Akte.Referat) Then

                            lDocuments.Add(dmsd)

                        End If

                    Next

                Else

                    For Each dmsd As DMSDocumentFields In Me

                        If CRechteEWF.hasPostkorbRightX(_iAccessRightsForUserNr, sBenNr) AndAlso
                        CRechteEWF.hasSBRightX(_iAccessRightsForUserNr, dmsd.Akte.AktenSachbearbeiter) AndAlso
                        CRechteEWF.hasReferatRightX(_iAccessRightsForUserNr, dmsd.Akte.Referat) Then

                            lDocuments.Add(dmsd)

                        End If

                    Next

                End If

                Me.Clear()

                Me.AddRange(lDocuments)

                lDocuments.Clear()
                lDocuments = Nothing

            End If


        End Sub

#End Region

#Region "Folder Obsolete"

        ''' <summary>
        ''' Folder tree of an Akte: each node wraps a DMSDocumentFolder and maps child names to
        ''' child nodes.
        ''' </summary>
        <Obsolete()>
        Private Class FolderNode

            Public Sub New()
            End Sub

            Public Sub New(folder As DMSDocumentFolder)
                Me.DocumentFolder = folder
            End Sub

            Public Property DocumentFolder As DMSDocumentFolder

            Public Property Children As Dictionary(Of String, FolderNode)

            ''' <summary>
            ''' Starts at the Akte's root folder and reads the subfolders recursively from ds.
            ''' </summary>
            Public Shared Function GetFolders(ds As DMSDocumentDataSourceBase, akte As Aktennummer) As FolderNode

                Dim f As New DMSDocumentFolder(akte)
                Dim g As New FolderNode(f)

                GetChildren(ds, f, g)

                Return g

            End Function

            Private Shared Sub GetChildren(ds As DMSDocumentDataSourceBase, f As DMSDocumentFolder, folder As FolderNode)

                If f IsNot Nothing Then

                    Dim lchildren As DMSDocumentFolderCollection = f.GetChildren(ds)

                    If lchildren IsNot Nothing Then

                        For Each c As DMSDocumentFolder In lchildren

                            ' The dictionary is created only when a folder has children, so leaf
                            ' nodes keep Children as Nothing and callers check for that.
                            If folder.Children Is Nothing Then folder.Children = New Dictionary(Of String, FolderNode)(lchildren.Count)
                            Dim subfolder As New FolderNode(c)
                            ' Only the first child with a given Name is stored; the subtree of a
                            ' later one with the same Name is still read but not kept.
                            If Not (folder.Children.ContainsKey(c.Name)) Then
                                folder.Children.Add(c.Name, subfolder)
                            End If

                            GetChildren(ds, c, subfolder)

                        Next

                    End If

                End If

            End Sub

        End Class
#End Region

        ''' <summary>
        ''' Signature of the per-row step that Export and ExportWithFolderCreation call for each row
        ''' in the list.
        ''' </summary>
        Friend Delegate Sub ExportDMSDocumentDelegate(DMSDocumentFields As DMSDocumentFields, DestinationDataSource As DMSDocumentDataSourceBase)

    End Class

End Namespace
