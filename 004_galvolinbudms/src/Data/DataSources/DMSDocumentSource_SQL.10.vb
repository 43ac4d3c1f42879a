' Builds and runs parameterised SQL against tblElo_Aktenarchiv for document searches,
' record-number lookups, date-range counts, lists of distinct files and per-file document loads.
' Each query method opens its own connection creator and command. Filter text is assembled step by
' step, and every placeholder's value is added to that same command's Parameters. The filter
' helpers take the command as an argument and add their parameters to it, so they must be given
' the command that will later run the text they return. Pool and deleted-document restrictions
' come from the IgnorePool and IncludeDeletedDocs bits of Modeflags, except in the fast search and
' the per-file document query, where both are always applied. A separate routine uses a connection
' supplied by the caller to copy folder ids from parent records onto documents that already sit in
' a list.
Imports talrevik.central.global.definitions
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace Data.DataSources
Partial Friend Class DMSDocumentSource_SQL
    Inherits DMSDocumentDataSourceBase
    Implements galvolin.bu.dms.Data.Protocol.IProtocolEvents, IDataSourceVB6Bridge, IAkteChangeInfo


#Region "Fast Search"

#Enable Warning BC42105 ' Funktion auf alle Codepfade bringt keinen Wert zurück
#Enable Warning BC42105 ' Funktion auf alle Codepfade bringt keinen Wert zurück

#Region "BuildSQLFilters"

    ''' <summary>
    ''' Fügt zwei SQL-WHERE-Direktiven mit AND zusammen.
    ''' </summary>
    ''' <param name="string1">Erster String</param>
    ''' <param name="string2">Zweiter String</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Es werden Klammern um die Filter gesetzt aber keine Prüfungen durchgeführt, ob
    ''' sinnvolle SQL-Strings kombinierkt werden
    ''' </remarks>
    Protected Function SQLANDJoinStrings(ByVal string1 As String, ByVal string2 As String) As String
        ' An empty or Nothing argument counts as "no filter", so it never produces a dangling AND.
        ' For example, ("(Version>=@Von)", "") returns the first string unchanged, and two
        ' non-empty strings return "((Version>=@Von) AND (Version<@Bis))". Both empty gives
        ' String.Empty, which callers test with IsNullOrEmpty.
        If String.IsNullOrEmpty(string1) Then
            If String.IsNullOrEmpty(string2) Then
                Return String.Empty
            Else
                Return string2
            End If
        Else
            If String.IsNullOrEmpty(string2) Then
                Return string1
            Else
                Return String.Format("({0} AND {1})", string1, string2)
            End If
        End If
    End Function

    ''' <summary>
    ''' For each document that has a parent record, reads that parent's IDNode and stores it in the
    ''' document's OrdnerID. Documents in docList are changed in place and nothing is returned. The
    ''' connection belongs to the caller and is not opened or closed here.
    ''' </summary>
    Private Sub SetFolderIDsForDocumentChildren(ByVal con As System.Data.Common.DbConnection, ByVal docList As DMSDocumentListBase)
        Trace(oTrace, XPtraceSysDebug.FunctionIn, "SetFolderIDsForDocumentChildren")
        Try
            Using cmd = con.CreateCommand
                SetTransactionIfNecessary(cmd, True)
                Dim childIds As String = String.Empty
                ' Collects the parent record numbers into a comma list. Parents 12 and 40 give
                ' "12,40,", and the last character is removed below to leave "12,40". A parent
                ' that appears twice is listed twice, which IN tolerates. The numbers go straight
                ' into the SQL text rather than into parameters.
                For Each dokument In docList
                    If dokument.ParentDocRecordID <> 0 Then
                        childIds &= dokument.ParentDocRecordID & ","
                    End If
                Next
                ' If no document has a parent, no query runs and no OrdnerID is touched.
                If Not String.IsNullOrEmpty(childIds) Then
                    childIds = childIds.RALeft(childIds.Length - 1)

                    ' The command is reused from the caller's connection, so leftover parameters
                    ' are cleared before the plain-text IN query is set.
                    Dim sQuery = "SELECT Nr, IDNode FROM tblElo_Aktenarchiv WHERE Nr IN (" & childIds & ");"
                    With cmd
                        .Parameters.Clear()
                        .CommandText = sQuery
                        .CommandType = CommandType.Text
                    End With
                    Using t = New DataTable
                        Using adpt = DBProviderFactory.CreateDataAdapter
                            adpt.SelectCommand = cmd
                            Try
                                adpt.Fill(t)
                            Catch oledbex As OleDb.OleDbException
                                For Each err As OleDb.OleDbError In oledbex.Errors
                                    Select Case err.NativeError
                                        Case -2_147_217_885
                                            Exit For
                                        Case Else
                                            Throw
                                    End Select
                                Next
                            End Try
                        End Using
                        ' Maps each parent Nr to its IDNode. The first row wins when an Nr
                        ' repeats. A missing Nr reads as 0 and a missing IDNode as "0".
                        Dim nrFolderIDMap = New Dictionary(Of Integer, String)(t.Rows.Count)
                        For Each row As DataRow In t.Rows
                            'Store document nr and it's folder id (idnode), but do not overwrite values if nr appears twice
                            Dim key As Integer = row.GetValue(Of Integer)("Nr", 0)
                            If Not nrFolderIDMap.ContainsKey(key) Then
                                nrFolderIDMap.Add(key, row.GetValue(Of String)("IDNode", "0"))
                            End If
                        Next

                        ' A document whose parent Nr was not returned keeps its current OrdnerID.
                        ' A value is only assigned when it differs, so an unchanged document never
                        ' has its setter invoked.
                        For Each doc In docList
                            Dim folderId As String = "0"
                            If doc.ParentDocRecordID <> 0 Then
                                If nrFolderIDMap.TryGetValue(doc.ParentDocRecordID, folderId) Then
                                    If doc.OrdnerID <> folderId Then
                                        doc.OrdnerID = folderId
                                    End If
                                End If
                            End If
                        Next
                    End Using
                End If
            End Using
        Finally
            ' Sits in Finally, so the exit trace pairs with the entry trace even when the query
            ' throws.
            Trace(oTrace, XPtraceSysDebug.FunctionOut, "SetFolderIDsForDocumentChildren")
        End Try
    End Sub

    Protected Overridable Function GetDateFilter(ByVal cmd As System.Data.Common.DbCommand, ByVal options As DocumentsSearchOptions) As String
        Dim fromFilter As String = String.Empty
        Dim toFilter As String = String.Empty
        Dim dateFieldName As String = String.Empty

        With options

            If .Search_DateFrom.HasValue Then
                fromFilter = "(Version>=@Von)"
                AddNewParameter(cmd.Parameters, "@Von", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, .Search_DateFrom.Value)

            End If

            If .Search_DateTo.HasValue Then
                toFilter = "(Version<@Bis)"
                AddNewParameter(cmd.Parameters, "@Bis", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, .Search_DateTo.Value)

            End If

        End With

        Return SQLANDJoinStrings(fromFilter, toFilter)
    End Function


    ''' <summary>
    ''' Adds one group of conditions to ItemOrFilter for each inner array of
    ''' options.SearchText_OrArrayOfAndArray. Inside a group, every search text must match (AND),
    ''' and a text matches if it appears in any of the given fields (OR). Any single group is
    ''' enough, because the caller's ItemOrFilter joins with OR. Does nothing when check is False.
    ''' The search words come from the array, not from options.SearchText.
    ''' </summary>
    Private Sub SetFilter(ByVal check As Boolean,
                          ByVal options As DocumentsSearchOptions,
                          ByVal ItemOrFilter As SQLFilterBuilder,
                          ByVal cmd As System.Data.Common.DbCommand,
                          ByVal ParamArray fieldName() As String)
        Try
            If Not check Then Return

            Dim c As Integer = 0
            Dim d As Integer = 0

            ' c numbers the outer groups and d numbers every parameter added during this call.
            ' With groups [["a","b"],["c"]] and fields Dateiname and OrgDatei, the names are
            ' @SearchText0_0, 0_1 (a), 0_2, 0_3 (b), then @SearchText1_4 and 1_5 (c).
            For Each ArrayOrItems In options.SearchText_OrArrayOfAndArray
                Dim AndFilter As New SQLFilterBuilder("AND")
                For Each searchText In ArrayOrItems
                    'innerhalb loop is "or"
                    Dim i As Integer = 0
                    Dim OrFilter As New SQLFilterBuilder("OR")
                    For Each field In fieldName
                        AddNewParameter(cmd.Parameters, String.Format("@SearchText{0}_{1}", c, d), DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, searchText)
                        ' The % wildcards are concatenated in SQL around the parameter, so the
                        ' parameter carries the raw search text. The Bemerkung filter in the
                        ' caller does this differently and puts the wildcards into the value
                        ' itself.
                        OrFilter.AddLast(String.Format("{0} like '%'+@SearchText{1}_{2}+'%'", field, c, d))
                        i += 1
                        d += 1
                    Next

                    ' Empty inner or outer groups are not added, so an empty array contributes no
                    ' empty parentheses.
                    If OrFilter.Count > 0 Then
                        AndFilter.AddLast(OrFilter)
                    End If

                Next

                c += 1

                If AndFilter.Count > 0 Then
                    ItemOrFilter.AddLast(AndFilter)
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
#Enable Warning BC42105 ' Funktion auf alle Codepfade bringt keinen Wert zurück

#End Region

    ''' <summary>
    ''' Collects every active criterion into one AND list and runs the query only if at least one
    ''' user criterion was added. With no date, text, remark, Rubrik or Schlagwort given, no SQL
    ''' runs and the current RetList.Count is returned. The return value is the list's count after
    ''' loading, not a separate row count.
    ''' </summary>
    Friend Overrides Function QueryDocumentsFastSearch(ByVal options As DocumentsSearchOptions, ByVal RetList As DMSDocumentListBase) As Integer
        Trace(oTrace, XPtraceSysDebug.FunctionIn, "QueryDocuments", "by DocumentsSearchOptions")
        Try
            Using connCreator As IConnectionCreator = CreatConnectionCreator()
                Using cmd As Global.System.Data.Common.DbCommand = connCreator.CreateCommand()

                    Dim mainCMD As String = "SELECT * FROM tblElo_Aktenarchiv WHERE "

                    Dim AndFilter As New SQLFilterBuilder(" AND ")

                    With options

                        ' The date helper adds @Von/@Bis to this same cmd, so its returned text
                        ' and those parameters stay together.
                        Dim dateFilter = GetDateFilter(cmd, options)

                        If Not String.IsNullOrEmpty(dateFilter) Then
                            AndFilter.AddLast(dateFilter)
                        End If

                        '-------------------------------------------------------------
                        '-------------------------------------------------------------

                        If Not String.IsNullOrEmpty(.SearchText) Then

                            ' Each field choice that is switched on adds its own group of
                            ' alternatives, so a text matching in any chosen field qualifies. The
                            ' FileName choice searches two columns at once.
                            Dim OrFilter As New SQLFilterBuilder(" OR ")

                            SetFilter(.SearchTextIn_AbsenderEmpfaenger, options, OrFilter, cmd, "Empfaenger")

                            SetFilter(.SearchTextIn_Diktatzeichen, options, OrFilter, cmd, "Diktat")

                            SetFilter(.SearchTextIn_FileName, options, OrFilter, cmd, "Dateiname", "OrgDatei")

                            SetFilter(.SearchTextIn_Sachbearbeiter, options, OrFilter, cmd, "Sachbearb")

                            ' If SearchText is set but no field flag is on, OrFilter stays empty
                            ' and no text condition is added at all.
                            If OrFilter.Count > 0 Then
                                AndFilter.AddLast(OrFilter)
                            End If

                        End If

                        '-------------------------------------------------------------
                        '-------------------------------------------------------------
                        If Not String.IsNullOrEmpty(.SearchTextBemerkung) Then

                            ' Here the wildcards are part of the value, so a % or _ typed by the
                            ' user also acts as a LIKE wildcard.
                            AddNewParameter(cmd.Parameters, "@SearchTextBemerkung", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, "%" & .SearchTextBemerkung & "%")

                            AndFilter.AddLast("Bemerkung like @SearchTextBemerkung")
                        End If
                        '-------------------------------------------------------------
                        '-------------------------------------------------------------
                        If (.SearchTextRubrik IsNot Nothing) AndAlso (.SearchTextRubrik.Length > 0) Then
                            '-------------------------------------------------------------
                            Dim s As New System.Text.StringBuilder
                            ' Produces one parameter per entry, for example ["A","B"] gives
                            ' "Rubrik In (@Rubrik0,@Rubrik1)". Entries are bound as parameters and
                            ' never spliced into the text.
                            s.Append("Rubrik In (")

                            Dim idx As Integer = 0
                            For Each Rubrik In .SearchTextRubrik
                                If idx > 0 Then
                                    s.Append(",")
                                End If
                                s.Append("@Rubrik" & idx)
                                AddNewParameter(cmd.Parameters, "@Rubrik" & idx, DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, Rubrik)
                                idx += 1
                            Next
                            s.Append(")")
                            '-------------------------------------------------------------

                            AndFilter.AddLast(s)
                        End If
                        '-------------------------------------------------------------
                        '-------------------------------------------------------------
                        If (.SearchTextSchlagwort IsNot Nothing) AndAlso (.SearchTextSchlagwort.Length > 0) Then
                            '-------------------------------------------------------------
                            Dim s As New System.Text.StringBuilder
                            ' Same scheme as Rubrik, giving "Schlagwort In (@Schlagwort0,...)"
                            ' with one parameter per keyword.
                            s.Append("Schlagwort In (")

                            Dim idx As Integer = 0
                            For Each Schlagwort In .SearchTextSchlagwort
                                If idx > 0 Then
                                    s.Append(",")
                                End If
                                s.Append("@Schlagwort" & idx)
                                AddNewParameter(cmd.Parameters, "@Schlagwort" & idx, DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, Schlagwort)
                                idx += 1
                            Next
                            s.Append(")")

                            AndFilter.AddLast(s)
                        End If
                        '-------------------------------------------------------------
                        '-------------------------------------------------------------

                    End With

                    If AndFilter.Count > 0 Then

                        ' The non-deleted and current-pool conditions are only appended once a
                        ' user criterion exists, so they never start a query on their own.
                        ' Modeflags is not consulted here, which means deleted documents and other
                        ' pools are always excluded.
                        AndFilter.AddLast("Quelle>-1")
                        AndFilter.AddLast("Pool=@Pool")
                        AddNewParameter(cmd.Parameters, "@Pool", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, sPool)

                        ' mainCMD ends in "WHERE ", so the joined filter text must not be empty.
                        ' The Count check above guarantees this.
                        cmd.CommandText = mainCMD & AndFilter.ToString
                        cmd.CommandType = CommandType.Text

                        tblElo_Aktenarchiv_GetData(cmd, RetList)
                    End If

                    Return RetList.Count

                End Using
            End Using

        Catch ex As System.Exception
            ' The error is reported through Tools.ErrorMessage before it is thrown again to the
            ' caller.
            Tools.ErrorMessage(ex, True)
            Throw ex
        Finally
            Trace(oTrace, XPtraceSysDebug.FunctionOut, "QueryDocuments", "by DocumentsSearchOptions")
        End Try
    End Function

#End Region

#Region "private-like functions for UDMSSaveToSQL unit"

    ''' <summary>
    ''' Returns the Nr of every matching record. The WHERE clause grows step by step, and bAnd
    ''' records whether a condition is already present, so the next one is prefixed with " AND". A
    ''' given cAkte narrows the result to that file's number, year and sub-file and switches the
    ''' pool to the file's own pool. When cAkte is Nothing, the source's default pool is used.
    ''' </summary>
    Public Overrides Function QueryDocumentRecordIDs(ByVal DMSModes As DMSModes?, ByVal cAkte As Aktennummer) As List(Of Integer)
        Trace(oTrace, XPtraceSysDebug.FunctionIn, "QueryDocumentRecordIDs", "by DMSModes,Akte")
        Try
            Using connCreator As IConnectionCreator = CreatConnectionCreator()
                Using cmd As Global.System.Data.Common.DbCommand = connCreator.CreateCommand()

                    ' A flag counts as set only when its bit survives the And mask. For example,
                    ' Modeflags holding only IgnorePool gives bIncludeDeletedDocs = False, so
                    ' deleted rows are filtered out.
                    Dim bIncludeDeletedDocs As Boolean = (Me.Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                    Dim bIgnorePool As Boolean = (Me.Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                    Dim bAnd As Boolean = False
                    Dim sSQL As String
                    If bIgnorePool Then
                        sSQL = "SELECT Nr FROM tblElo_Aktenarchiv WHERE"
                        bAnd = False
                    Else
                        sSQL = "SELECT Nr FROM tblElo_Aktenarchiv WHERE (Pool=@Pool)"
                        bAnd = True
                    End If

                    If Not bIncludeDeletedDocs Then
                        If bAnd Then
                            sSQL = sSQL & " AND (QUELLE>-1)"
                        Else
                            sSQL = sSQL & " (QUELLE>-1)"
                            bAnd = True
                        End If
                    End If

                    With cmd
                        .Parameters.Clear()

                        Dim sShortPool As String = sPool
                        If cAkte IsNot Nothing Then
                            ' The pool value is derived from the file's PoolPath relative to
                            ' DatPath. It only matters when the pool is not ignored.
                            sShortPool = Main.GetShortPool(DatPath, cAkte.PoolPath)
                        End If


                        'Datenpool zuweisen
                        If Not bIgnorePool Then
                            AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, sShortPool)
                        End If

                        'Aktennummer beschränkung
                        If (cAkte IsNot Nothing) Then
                            If bAnd Then
                                sSQL &= " AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)"
                            Else
                                sSQL &= " (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)"
                                bAnd = True
                            End If
                            AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                            AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                            AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                        End If

                        ' A DMSModes of None, or no value, adds no Quelle condition. The IN
                        ' condition is only appended after an earlier condition has set bAnd.
                        If DMSModes.HasValue Then
                            If DMSModes.HasValue AndAlso Not DMSModes.Value.Equals(galvolin.bu.dms.DMSModes.None) Then
                                If bAnd Then
                                    If bAnd Then
                                        sSQL &= " AND"
                                    End If
                                    ' Maps the mode to its Quelle values, converts them to the
                                    ' data source's values and then to Integer. addINConditionFor
                                    ' receives the current SQL and cmd and returns the SQL with
                                    ' the IN condition appended.
                                    Dim quelleList = DMSDocumentFields.GetDMSModeQuelleList(DMSModes.Value)
                                    sSQL = addINConditionFor(mcs_DSProp_Quelle, DbType.Int16, MapQuelleToDataSourceQuelle(quelleList).Select(Function(item) CType(item, Integer)), sSQL, cmd)
                                End If
                            End If
                        End If

                        sSQL &= ";"
                        .CommandText = sSQL
                        .CommandType = CommandType.Text
                        ' A shared timeout from the settings applies, since the query may scan a
                        ' whole pool.
                        .CommandTimeout = Main.Settings.iCommandTimeout

                        Dim PilzList As New List(Of Integer)

                        Using MyDataReader = cmd.ExecuteReader()

                            Do While MyDataReader.Read
                                ' Cancellation is checked once per row. A cancel request throws
                                ' out of the loop, and the partly built list is discarded with the
                                ' exception.
                                ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested()
                                PilzList.Add(CType(MyDataReader("Nr"), Integer))
                            Loop

                        End Using

                        Return PilzList

                    End With

                End Using
            End Using


        Finally
            Trace(oTrace, XPtraceSysDebug.FunctionOut, "QueryDocumentRecordIDs", "by DMSModes,Akte")
        End Try

    End Function

    ''' <summary>
    ''' Counts records whose Version lies between the two dates, with both ends inclusive. By
    ''' contrast, the fast-search date filter excludes the upper bound. Count(Nr) counts only rows
    ''' where Nr is not null.
    ''' </summary>
    Public Overrides Function QueryDocumentCountByDate(ByVal datefrom As Date, ByVal dateto As Date) As Long
        Dim lCount As Long = 0

        Tracer.funcIn("{0} --  {1}", datefrom, dateto)

        Try
            Using connCreator As IConnectionCreator = CreatConnectionCreator()
                Using cmd As Global.System.Data.Common.DbCommand = connCreator.CreateCommand()

                    Dim bIncludeDeletedDocs As Boolean = (Me.Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                    Dim bIgnorePool As Boolean = (Me.Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                    Dim sSQL As String
                    ' bAnd starts as True because both query variants already end in a condition,
                    ' so the deleted-documents filter is always joined with AND.
                    Dim bAnd As Boolean = True

                    If bIgnorePool Then
                        Tracer.logInfo("Datenpool should be ignored...")
                        sSQL = "SELECT Count(Nr) AS Anzahl" &
                              " FROM tblElo_Aktenarchiv" &
                              " WHERE (Version>=@Von) AND (Version<=@Bis)"
                    Else
                        sSQL = "SELECT Count(Nr) AS Anzahl" &
                               " FROM tblElo_Aktenarchiv" &
                               " WHERE (Version>=@Von) AND (Version<=@Bis) AND (Pool=@Pool)"
                    End If

                    If Not bIncludeDeletedDocs Then
                        If bAnd Then
                            sSQL = sSQL & " AND (QUELLE>-1)"
                        Else
                            sSQL = sSQL & " (QUELLE>-1)"
                            bAnd = True
                        End If
                    Else
                        Tracer.logInfo("Count all including deleted Documents...")
                    End If

                    With cmd
                        .Parameters.Clear()


                        AddNewParameter(cmd.Parameters, "@Von", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, ConvertDateForCommandParameter(datefrom))
                        AddNewParameter(cmd.Parameters, "@Bis", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, ConvertDateForCommandParameter(dateto))

                        If Not bIgnorePool Then
                            Dim sShortPool As String = sPool
                            'Datenpool zuweisen
                            AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, sShortPool)
                        End If

                        sSQL &= ";"
                        .CommandText = sSQL
                        .CommandType = CommandType.Text
                        .CommandTimeout = Main.Settings.iCommandTimeout

                        ' ExecuteScalar returns the single Anzahl value, and CType converts
                        ' whatever numeric type the provider returns into Long.
                        lCount = CType(.ExecuteScalar(), Long)

                    End With

                End Using
            End Using

        Catch ex As Exception
            Tracer.logErr(ex)
            Throw
        Finally
            ' Logs the count in Finally, so it shows 0 when the query failed before lCount was
            ' assigned.
            Tracer.funcOut("DocumentCount: {0}", lCount)
        End Try

        Return lCount
    End Function

    ''' <summary>
    ''' Returns one Aktennummer for each distinct combination of AktenNr, Jahrgang, UAkte and Pool
    ''' found among documents dated in the range, with both bounds inclusive. The same file number
    ''' in two pools therefore appears twice. The pool condition, when active, uses the source's
    ''' default pool.
    ''' </summary>
    Public Overrides Function QueryAktenByDocumentDate(ByVal datefrom As Date, ByVal dateto As Date) As List(Of Aktennummer)
        Tracer.funcIn("{0} -- {1}", datefrom, dateto)
        Try
            Dim bIncludeDeletedDocs As Boolean = (Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
            Dim bIgnorePool As Boolean = (Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

            Dim sSQL As String = "SELECT DISTINCT AktenNr, Jahrgang, UAkte, Pool FROM tblElo_Aktenarchiv WHERE (Version>=@Von) And (Version<=@Bis)" &
                       If(bIncludeDeletedDocs, "", " AND (QUELLE>-1) ") & If(bIgnorePool, "", " AND (Pool=@Pool)")

            Dim akten = New List(Of Aktennummer)
            Using connCreator As IConnectionCreator = CreatConnectionCreator()
                Using cmd As Global.System.Data.Common.DbCommand = connCreator.CreateCommand
                    With cmd
                        .Parameters.Clear()

                        AddNewParameter(cmd.Parameters, "@Von", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, ConvertDateForCommandParameter(datefrom))
                        AddNewParameter(cmd.Parameters, "@Bis", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, ConvertDateForCommandParameter(dateto))
                        If Not bIgnorePool Then
                            AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, sPool)
                        End If

                        .CommandText = sSQL & ";"
                        .CommandType = CommandType.Text

                        ' GetDataTable may return Nothing, in which case the result is an empty
                        ' list rather than an error.
                        Using t As DataTable = GetDataTable(cmd)
                            If t IsNot Nothing Then
                                For Each row As DataRow In t.Rows
                                    ' Null columns fall back to 0, and a null Pool falls back to "
                                    ' ". That value is converted back to a full pool path before
                                    ' the Aktennummer is built.
                                    Dim aktnr = row.GetValue(Of Integer)("AktenNr", 0)
                                    Dim jahrgang = CType(row.GetValue(Of Short)("Jahrgang", 0), Short)
                                    Dim uakte = CType(row.GetValue(Of Byte)("UAkte", 0), Byte)
                                    Dim pool As String = Main.GetPoolPathFromShort(row.GetValue(Of String)("Pool", " "))
                                    akten.Add(New Aktennummer(pool, aktnr, jahrgang, uakte))
                                Next
                            End If
                        End Using
                    End With
                End Using
            End Using
            Tracer.funcOut("{0} -- {1}: {2} Akten", datefrom, dateto, akten.Count)
            Return akten
        Catch ex As Exception
            Tracer.logErr(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loads every non-deleted document of one file whose Version lies in the inclusive date range,
    ''' ignoring Modeflags. cAkte must not be Nothing, since it is used in the entry trace before
    ''' the Try. Returns whatever tblElo_Aktenarchiv_GetData returns after filling RetList.
    ''' </summary>
    Public Overrides Function QueryDocuments(ByVal cAkte As Aktennummer, ByVal datefrom As Date, ByVal dateto As Date, ByVal RetList As DMSDocumentListBase) As Integer
        Tracer.funcIn("Von: {0} bis: {1}, Akte:{2}", datefrom.Date, dateto.Date, cAkte.Akte(False))
        Try
            Using connCreator As IConnectionCreator = CreatConnectionCreator()
                Using cmd As Global.System.Data.Common.DbCommand = connCreator.CreateCommand()

                    Dim sSQL As String

                    sSQL = "SELECT * FROM tblElo_Aktenarchiv WHERE (Version>=@Von) AND (Version<=@Bis) AND (Quelle>-1) AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte) AND (Pool=@Pool)"

                    With cmd
                        .CommandText = sSQL & ";"

                        ' Parameter von (tblElo_Aktenarchiv.Version)
                        AddNewParameter(cmd.Parameters, "@Von", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, ConvertDateForCommandParameter(datefrom))

                        ' Parameter bis (tblElo_Aktenarchiv.Version)
                        AddNewParameter(cmd.Parameters, "@Bis", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, ConvertDateForCommandParameter(dateto))

                        ' aktndaten
                        AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                        ' The year goes in as Int16 from Jahrgang2 and the sub-file as Int32,
                        ' matching the parameter types used by QueryDocumentRecordIDs.
                        AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                        AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)

                        ' The pool comes from this file's PoolPath through the single-argument
                        ' GetShortPool, not from the source's default pool.
                        AddNewParameter(cmd.Parameters, "@Pool", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, Main.GetShortPool(cAkte.PoolPath))

                        .CommandType = CommandType.Text
                    End With

                    Return tblElo_Aktenarchiv_GetData(cmd, RetList)

                End Using
            End Using


        Finally
            ' Only the date part is logged here, while the query itself uses the full values after
            ' ConvertDateForCommandParameter.
            Tracer.funcOut("Von: {0} bis: {1}, Akte:{2}", datefrom.Date, dateto.Date, cAkte.Akte(False))
        End Try
    End Function

#End Region


End Class
End Namespace
