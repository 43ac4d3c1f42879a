' Reads archive document rows from the SQL table tblElo_Aktenarchiv, resolves the relative archive
' directory for a file, and checks text values against the database's column sizes. Every query
' starts from the mode's source codes (widened by MapQuelleToDataSourceQuelle) and then adds
' filters for file, user, pool, date range and deleted state, using the instance's Modeflags,
' sPool and DatPath. QueryDocumentsDD and QueryDocumentsDDMode build their own commands. The Ex,
' record-ID and count variants each pass a started SELECT prefix to
' createCMD4QueryDocumentsDDMode, which appends the shared WHERE clause. Column metadata is
' fetched once per table and kept in ColumnProperties for later size checks and parameter
' creation.
Imports System.Data.Common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Exceptions
Imports galvolin.bu.dms.Data.DMSDocumentDocuDatenAuswertung
Imports galvolin.bu.dms.Data.TableMapper
Imports galvolin.bu.dms.Data.DataSources.Support
Imports galvolin.bu.dms.Data.TableMapper.Helper

Namespace Data.DataSources
    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements Protocol.IProtocolEvents
        Implements IDataSourceVB6Bridge
        Implements IAkteChangeInfo

#Region "Variables and Properties"

        ''' <summary>
        ''' Plain backing-field property for the relative archive subdirectory.
        ''' ArchivFilesRelativeSubDirFor falls back to it for files that do not use the 2022 layout.
        ''' </summary>
        Public Overrides Property ArchivFilesRelativeSubDir As String Implements IAkteChangeInfo.ArchivFilesRelativeSubDir
            Get
                Return _ArchivFilesRelativeSubDir
            End Get
            Set(value As String)
                _ArchivFilesRelativeSubDir = value
            End Set
        End Property

        ''' <summary>
        ''' Overload for a document: it passes the document's Akte on, or Nothing when doc is
        ''' Nothing, to the Aktennummer overload.
        ''' </summary>
        Public Overridable ReadOnly Property ArchivFilesRelativeSubDirFor(doc As DMSDocumentFields) As String
            Get
                Return ArchivFilesRelativeSubDirFor(doc?.Akte)
            End Get
        End Property
        Public Overridable ReadOnly Property ArchivFilesRelativeSubDirFor(akte As Aktennummer) As String
            Get
                ' The per-file info decides the layout. Files flagged UseNewFS2022 get a path
                ' under the 2022 base directory setting; all others get the instance-wide
                ' ArchivFilesRelativeSubDir.
                If getCacheableAktenInfo(akte).UseNewFS2022 Then
                    Dim Basedir = Main.Settings.sDMSRelativeSubDir2022
                    ' The short pool name is trimmed of a leading directory separator and trailing
                    ' whitespace so that it can be combined as a relative part.
                    Dim subdir = Main.GetShortPool(DatPath, akte.PoolPath).TrimStart(System.IO.Path.DirectorySeparatorChar).TrimEnd()
                    ' An empty or whitespace pool yields the bare 2022 base directory instead of a
                    ' combined path.
                    If (Not String.IsNullOrWhiteSpace(subdir)) Then
                        Return subdir.CombinePath(Basedir)
                    Else
                        Return Basedir
                    End If
                Else
                    Return Me.ArchivFilesRelativeSubDir
                End If
            End Get
        End Property

#End Region
#Region "Methods"
        ''' <summary>
        ''' Expands the logical source codes to the codes actually stored in the table. PapierArchiv
        ''' and MissingArchiv each become three values: the code itself, code+100 and code+200. All
        ''' other codes pass through unchanged. Order is kept, duplicates are not removed, and empty
        ''' input gives an empty list.
        ''' </summary>
        Friend Function MapQuelleToDataSourceQuelle(quellen As IEnumerable(Of DMSDocumentFields.EnumQuelle)) As IEnumerable(Of DMSDocumentFields.EnumQuelle)
            Dim internal_map =
                Function(quelle As DMSDocumentFields.EnumQuelle) As IEnumerable(Of DMSDocumentFields.EnumQuelle)
                    Select Case quelle
                        Case DMSDocumentFields.EnumQuelle.PapierArchiv,
                         DMSDocumentFields.EnumQuelle.MissingArchiv
                            ' Enum arithmetic: a code v produces v, v+100 and v+200, so rows
                            ' stored under either offset variant are matched too.
                            Return {quelle, quelle + 100, quelle + 200}
                        Case Else
                            Return {quelle}
                    End Select
                End Function
            Dim erg As New List(Of DMSDocumentFields.EnumQuelle)
            For Each quelle As DMSDocumentFields.EnumQuelle In quellen
                erg.AddRange(internal_map(quelle))
            Next
            Return erg
        End Function
#Region "Querys with Mode"
        ''' <summary>
        ''' Loads the documents of the Posteingang and Standard modes into RetList, optionally
        ''' limited to one file and to one user's DDNr block. It returns the list's Count after the
        ''' fill.
        ''' </summary>
        Friend Overloads Overrides Function QueryDocumentsDD(cAkte As Aktennummer, userNumber As Integer?, RetList As DMSDocumentListBase) As Integer
            oTrace.Trace(XPtraceSysDebug.TraceEntry, "QueryDocumentsDD", "by Akte, userNumber")
            Try
                Using con As SQL.IConnectionCreator = CreatConnectionCreator()
                    Using cmd As DbCommand = con.CreateCommand
                        Dim quellen As IEnumerable(Of DMSDocumentFields.EnumQuelle) =
                                MapQuelleToDataSourceQuelle(
                                    DMSDocumentFields.GetDMSModeQuelleList(DMSModes.Posteingang Or DMSModes.Standard)
                                )

                        ' The source codes are written into the SQL text as integer literals, not
                        ' as parameters. The IN list therefore holds exactly the mapped enum
                        ' values.
                        Dim strQuellen = String.Join(",", Array.ConvertAll(quellen.ToArray(), Function(quelle) CInt(quelle).ToString()))
                        Dim sbSQLNoWhere = New Text.StringBuilder(
                            $"SELECT * FROM tblElo_Aktenarchiv WHERE (QUELLE IN ({strQuellen}))")

                        With cmd
                            ' True only when every bit of IgnorePool is set in Modeflags. A
                            ' concrete file below overrides this, so a file query is always
                            ' restricted to its pool.
                            Dim ignorePool = (Me.Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                            If cAkte IsNot Nothing Then
                                ignorePool = False
                                ' File identity is the triple of number, two-digit year and
                                ' sub-file, each passed as a typed parameter.
                                sbSQLNoWhere.Append(" AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)")
                                AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                                AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                                AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                            End If

                            If userNumber IsNot Nothing Then
                                ' Restricts DDNr to the numeric block of the user by appending six
                                ' zeros as text. For userNumber 5 the condition becomes DDNr >
                                ' 5000000 AND DDNr < 6000000, so both bounds are excluded.
                                sbSQLNoWhere.AppendFormat(" AND (DDNr > {0}000000) AND (DDNr<{1}000000)",
                                                          userNumber.Value, userNumber.Value + 1)
                            End If

                            Dim blIncludeDeletedDocs = (Me.Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                            If Not ignorePool Then
                                Dim sPL As String
                                If cAkte Is Nothing Then
                                    ' Without a file the instance's default pool is used; with a
                                    ' file, the pool is derived from the file's pool path relative
                                    ' to DatPath.
                                    sPL = Me.sPool
                                Else
                                    sPL = Main.GetShortPool(Me.DatPath, cAkte.PoolPath)
                                End If

                                AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "", DataRowVersion.Default, sPL)
                                sbSQLNoWhere.Append(" AND (Pool=@Pool)")
                            End If

                            ' Rows with negative Quelle are left out unless IncludeDeletedDocs is
                            ' set in Modeflags.
                            If blIncludeDeletedDocs = False Then sbSQLNoWhere.Append(" AND (Quelle>=0)")

                            sbSQLNoWhere.Append(";")
                            .CommandText = sbSQLNoWhere.ToString()
                            .CommandType = CommandType.Text
                        End With

                        'Response
                        Me.tblElo_Aktenarchiv_GetData(cmd, New DMSModesFilter(Me, DMSModes.Posteingang Or DMSModes.Standard), RetList)

                        Return RetList.Count
                    End Using
                End Using
            Finally
                oTrace.Trace(XPtraceSysDebug.TraceExit, "QueryDocumentsDD", "by Akte,userNumber")
            End Try
        End Function
        ''' <summary>
        ''' Erweiterte Version ersetzt QueryDocumentsDDMode, QueryDocumentsDDModeCountOnly und QueryRecordIDsDDModeEx und 
        ''' </summary>
        ''' <param name="DDUserNumber"><paramref name="DDUserNumber" /> wenn leer dann alle, ansonsten nur von diesem User</param>
        ''' <param name="userNumber"><paramref name="userNumber" /> wenn leer dann alle, ansonsten nur von diesem User</param>
        ''' <param name="dateFrom">Wenn leer bzw. Min dann wird die frühest mögliche Zeit verwendet</param>
        ''' <param name="dateTo">Wenn leer bzw. Max dann wird die letzte mögliche Zeit verwendet</param>
        ''' <param name="bPivotRecIDForward">Wenn Forward abfragt wird, dann ist dieser Parameter True => ansonsten False</param>
        ''' <param name="iPivotRecID"> ist die ID nur relevant, wenn <paramref name="bPivotRecIDForward" /> Has Value</param>
        Friend Overrides Function QueryDocumentsDDModeEx(
                                 DMSModes As DMSModes,
                                 cAkte As Aktennummer,
                                 DDUserNumber As Integer?, userNumber As Integer?,
                                 dateFrom As Date?, dateTo As Date?,
                                 bPivotRecIDForward As Boolean?, iPivotRecID As Integer,
                                 firstCount As Integer, RetList As DMSDocumentListBase
                               ) As Integer
            ' firstCount > 0 adds a TOP clause; zero or a negative value loads every matching row.
            ' The WHERE part is appended by createCMD4QueryDocumentsDDMode, so the prefix must end
            ' at the table name.
            Try
                Tracer.funcIn("Mode: {0}, PivotRecID: {1}, TOP: {2}", DMSModes, iPivotRecID, firstCount)
                Using con As SQL.IConnectionCreator = CreatConnectionCreator()
                    Dim sbSQLNoWhere As Text.StringBuilder
                    If firstCount > 0 Then
                        sbSQLNoWhere = New Text.StringBuilder($"SELECT TOP {firstCount} * FROM tblElo_Aktenarchiv")
                    Else
                        sbSQLNoWhere = New Text.StringBuilder("SELECT * FROM tblElo_Aktenarchiv")
                    End If
                    Using cmd As DbCommand = createCMD4QueryDocumentsDDMode(con, sbSQLNoWhere, DMSModes, cAkte, DDUserNumber, userNumber, dateFrom, dateTo, bPivotRecIDForward, iPivotRecID)
                        Me.tblElo_Aktenarchiv_GetData(cmd, RetList)

                        ' The count is stored in the function-name variable so that the final
                        ' Return after the Finally block hands it back.
                        QueryDocumentsDDModeEx = RetList.Count
                    End Using
                End Using
            Finally
                Tracer.funcOut("Mode: {0}, PivotRecID: {1}, TOP: {2}, Result: {3}", DMSModes, iPivotRecID, firstCount, RetList.Count)
            End Try
            Return QueryDocumentsDDModeEx
        End Function

        ''' <summary>
        ''' Same filter logic as QueryDocumentsDDModeEx, but only the Nr column is selected and the
        ''' values are collected into a plain list in reader order. With a pivot, that order follows
        ''' the ORDER BY Nr direction.
        ''' </summary>
        Public Overrides Function QueryRecordIDsDDModeEx(
                                DMSModes As DMSModes,
                                cAkte As Aktennummer,
                                DDUserNumber As Integer?, userNumber As Integer?,
                                dateFrom As Date?, dateTo As Date?,
                                bPivotRecIDForward As Boolean?, iPivotRecID As Integer,
                                firstCount As Integer
                              ) As List(Of Integer)
            Dim ret As New List(Of Integer)
            Try
                Tracer.funcIn("Mode: {0}, PivotRecID: {1}, TOP: {2}", DMSModes, iPivotRecID, firstCount)
                Using con As SQL.IConnectionCreator = CreatConnectionCreator()
                    Dim sbSQLNoWhere As Text.StringBuilder
                    If firstCount > 0 Then
                        sbSQLNoWhere = New Text.StringBuilder($"SELECT TOP {firstCount} Nr FROM tblElo_Aktenarchiv")
                    Else
                        sbSQLNoWhere = New Text.StringBuilder("SELECT Nr FROM tblElo_Aktenarchiv")
                    End If
                    Using cmd As DbCommand = createCMD4QueryDocumentsDDMode(con, sbSQLNoWhere, DMSModes, cAkte, DDUserNumber, userNumber, dateFrom, dateTo, bPivotRecIDForward, iPivotRecID)
                        Using reader As DbDataReader = cmd.ExecuteReader
                            While reader.Read()
                                ' Each Nr is converted to Integer; an empty result gives an empty
                                ' list, not Nothing.
                                ret.Add(CType(reader("Nr"), Integer))
                            End While
                        End Using
                    End Using
                End Using
            Finally
                Tracer.funcOut("Mode: {0}, PivotRecID: {1}, TOP: {2}, Result: {3}", DMSModes, iPivotRecID, firstCount, ret.Count)
            End Try
            Return ret
        End Function
        ''' <summary>
        ''' Counts matching rows with the shared filter. Nothing is passed for the pivot direction,
        ''' so no Nr bound and no ORDER BY are added to the aggregate query.
        ''' </summary>
        Public Overrides Function QueryDocumentsDDModeCountOnly(DMSModes As DMSModes, cAkte As Aktennummer,
                                                                DDUserNumber As Integer?, userNumber As Integer?,
                                                                dateFrom As Date?, dateTo As Date?) As Integer
            Dim RecCount As Long = 0
            Try

                Using con = CreatConnectionCreator()
                    Dim sbSQLNoWhere As New Text.StringBuilder("SELECT COUNT(NR) AS Anzahl FROM tblElo_Aktenarchiv")
                    Using cmd As DbCommand = createCMD4QueryDocumentsDDMode(con, sbSQLNoWhere, DMSModes, cAkte, DDUserNumber, userNumber, dateFrom, dateTo, Nothing, 0)
                        ' The scalar from COUNT is converted to Long here and narrowed to Integer
                        ' on return.
                        RecCount = CType(cmd.ExecuteScalar, Long)
                    End Using
                End Using

            Finally
                Tracer.funcOut("Mode: {0}, Result: {1}", DMSModes, RecCount)
            End Try
            Return CType(RecCount, Integer)
        End Function

        ''' <summary>
        ''' Variant with non-nullable numbers: a negative DDUserNumber or userNumber means "no
        ''' filter" for that criterion. It builds its own command and does not use
        ''' createCMD4QueryDocumentsDDMode.
        ''' </summary>
        Friend Overrides Function QueryDocumentsDDMode(DMSModes As DMSModes, cAkte As Aktennummer, DDUserNumber As Integer, userNumber As Integer,
                                                       RetList As DMSDocumentListBase) As Integer
            If cAkte Is Nothing Then
                Tracer.funcIn("Mode: {0}, Akte: {1}, userNumber: {2}", DMSModes, "Keine", userNumber)
            Else
                Tracer.funcIn("Mode: {0}, Akte: {1}, userNumber: {2}", DMSModes, cAkte?.Akte, userNumber)
            End If
            Try

                Using con = CreatConnectionCreator()
                    Using cmd As DbCommand = con.CreateCommand
                        Dim quellen As IEnumerable(Of DMSDocumentFields.EnumQuelle) =
                                MapQuelleToDataSourceQuelle(
                                    DMSDocumentFields.GetDMSModeQuelleList(DMSModes)
                                )

                        Dim strQuellen = String.Join(",", Array.ConvertAll(quellen.ToArray(), Function(quelle) CInt(quelle).ToString()))
                        Dim sbSQLNoWhere = New Text.StringBuilder(
                            $"SELECT * FROM tblElo_Aktenarchiv WHERE (QUELLE IN ({strQuellen}))")

                        With cmd
                            ' CBool of the masked value is True when any IgnorePool bit is set in
                            ' Modeflags.
                            Dim ignorePool = CBool(Me.Modeflags And ModeFlagsEnum.IgnorePool)

                            If cAkte IsNot Nothing Then
                                ignorePool = False
                                sbSQLNoWhere.Append(" AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)")
                                AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                                AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                                AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                            End If

                            If DDUserNumber >= 0 Then
                                ' The operator text held in DivOP is placed between DDNr and
                                ' 1000000, and the result is compared with DDUserNumber, which
                                ' appears as a literal in the SQL.
                                sbSQLNoWhere.AppendFormat(" AND (DDNr {0} 1000000 = {1})", DivOP, DDUserNumber)
                            End If

                            If userNumber >= 0 Then
                                sbSQLNoWhere.AppendFormat(" AND (Benutzer=@Benutzer)")
                                ' The user number is bound as a 16-bit parameter, with the source
                                ' column name taken from mcs_DSProp_Benutzer.
                                AddNewParameter(.Parameters, "@Benutzer", DbType.Int16, 0, ParameterDirection.Input, mcs_DSProp_Benutzer, DataRowVersion.Original, userNumber)
                            End If

                            Dim blIncludeDeletedDocs = CBool(Me.Modeflags And ModeFlagsEnum.IncludeDeletedDocs)

                            If Not ignorePool Then
                                Dim sPL As String
                                If cAkte Is Nothing Then
                                    sPL = Me.sPool
                                Else
                                    sPL = Main.GetShortPool(Me.DatPath, cAkte.PoolPath)
                                End If
                                AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "", DataRowVersion.Default, sPL)
                                sbSQLNoWhere.Append(" AND (Pool=@Pool)")
                            End If

                            If blIncludeDeletedDocs = False Then sbSQLNoWhere.Append(" AND (Quelle>=0)")

                            sbSQLNoWhere.Append(";")
                            .CommandText = sbSQLNoWhere.ToString()
                            .CommandType = CommandType.Text
                        End With

                        'Response
                        Me.tblElo_Aktenarchiv_GetData(cmd, RetList)

                        Return RetList.Count
                    End Using
                End Using

            Finally
                If cAkte Is Nothing Then
                    ' Cast to DMSUserNumbers only for a readable trace output; the reported result
                    ' is the list count after the fill.
                    Tracer.funcOut("Mode: {0}, Akte: {1}, userNumber: {2}, Result: {3}", DMSModes, "Keine", CType(userNumber, DMSUserNumbers), RetList.Count)
                Else
                    Tracer.funcOut("Mode: {0}, Akte: {1}, userNumber: {2}, Result: {3}", DMSModes, cAkte?.Akte, CType(userNumber, DMSUserNumbers), RetList.Count)
                End If
            End Try

        End Function
        ''' <summary>
        ''' Appends the shared WHERE clause to the caller's SELECT prefix and returns a new command
        ''' built on con. The caller owns and disposes the command. Conditions are appended in a
        ''' fixed order, and any ORDER BY comes last so that no AND follows it.
        ''' </summary>
        Private Function createCMD4QueryDocumentsDDMode(
                            con As SQL.IConnectionCreator, sbSQLNoWhere As Text.StringBuilder,
                            DMSModes As DMSModes,
                            cAkte As Aktennummer,
                            DDUserNumber As Integer?, userNumber As Integer?,
                            dateFrom As Date?, dateTo As Date?,
                            bPivotRecIDForward As Boolean?, iPivotRecID As Integer) As DbCommand
            createCMD4QueryDocumentsDDMode = con.CreateCommand
            With createCMD4QueryDocumentsDDMode
                Dim quellen = MapQuelleToDataSourceQuelle(DMSDocumentFields.GetDMSModeQuelleList(DMSModes))

                Dim strQuellen As String = String.Join(",", Array.ConvertAll(quellen.ToArray(), Function(quelle) CInt(quelle).ToString()))
                ' The WHERE keyword is added here, so callers must not include one in
                ' sbSQLNoWhere.
                sbSQLNoWhere.Append($" WHERE (QUELLE IN ({strQuellen}))")
                Dim ignorePool = (Me.Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                If cAkte IsNot Nothing Then
                    ignorePool = False
                    sbSQLNoWhere.Append(" AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)")
                    AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                    AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                    AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                End If

                ' A missing or minimum dateFrom leaves the lower bound open. Otherwise the time of
                ' day is dropped, so the bound starts at midnight of that day.
                If dateFrom IsNot Nothing AndAlso dateFrom > Date.MinValue Then
                    dateFrom = dateFrom.Value.Date
                    sbSQLNoWhere.Append(" And (Version>=@Von)")
                    AddNewParameter(createCMD4QueryDocumentsDDMode.Parameters, "@Von", DbType.Date, -1, ParameterDirection.Input, "", DataRowVersion.Default, dateFrom.Value.Date)
                End If

                ' Both the minimum and the maximum date count as an open upper bound; only a value
                ' strictly between them adds the Version<@Bis condition.
                If dateTo IsNot Nothing AndAlso dateTo > Date.MinValue AndAlso dateTo < Date.MaxValue Then
                    dateTo = dateTo.Value.Date + TimeSpan.FromHours(23.9)
                    sbSQLNoWhere.Append(" And (Version<@Bis)")
                    ' The parameter receives only the date part of dateTo, as a DbType.Date value.
                    AddNewParameter(createCMD4QueryDocumentsDDMode.Parameters, "@Bis", DbType.Date, -1, ParameterDirection.Input, "", DataRowVersion.Default, dateTo.Value.Date)
                End If

                ' Nullable checks: Nothing or a negative number skips the DDNr and user filters.
                If DDUserNumber IsNot Nothing AndAlso DDUserNumber >= 0 Then
                    sbSQLNoWhere.AppendFormat(" AND (DDNr {0} 1000000 = {1})", DivOP, DDUserNumber)
                End If
                If userNumber IsNot Nothing AndAlso userNumber >= 0 Then
                    sbSQLNoWhere.AppendFormat(" AND (Benutzer=@Benutzer)")
                    AddNewParameter(.Parameters, "@Benutzer", DbType.Int16, 0, ParameterDirection.Input, mcs_DSProp_Benutzer, DataRowVersion.Original, userNumber)
                End If

                If Not ignorePool Then
                    Dim sPL As String
                    If cAkte Is Nothing Then
                        sPL = Me.sPool
                    Else
                        sPL = Main.GetShortPool(DatPath, cAkte.PoolPath)
                    End If
                    sbSQLNoWhere.Append(" AND (Pool=@Pool)")
                    AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "", DataRowVersion.Default, sPL)
                End If

                Dim blIncludeDeletedDocs = (Me.Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                If blIncludeDeletedDocs = False Then sbSQLNoWhere.Append(" AND (Quelle>=0)")

                ' With a pivot, the rows are paged from iPivotRecID inclusive: forward takes
                ' Nr>=pivot in ascending order, backward takes Nr<=pivot in descending order.
                ' Combined with TOP, this yields a page starting at the pivot.
                If bPivotRecIDForward.HasValue Then
                    If bPivotRecIDForward Then
                        sbSQLNoWhere.Append(" AND (Nr>=@Nr) ORDER BY Nr ASC")
                    Else
                        sbSQLNoWhere.Append(" AND (Nr<=@Nr) ORDER BY Nr DESC")
                    End If
                    AddNewParameter(.Parameters, "@Nr", DbType.Int32, 0, ParameterDirection.Input, "Nr", DataRowVersion.Original, iPivotRecID)
                    Tracer.logInfo("ForwardSearch: {0}, Starting from: {1}", bPivotRecIDForward.Value, iPivotRecID)
                End If
                sbSQLNoWhere.Append(";")
                .CommandText = sbSQLNoWhere.ToString()
                .CommandType = CommandType.Text
                ' The timeout comes from the settings and applies to every query built through
                ' this helper.
                .CommandTimeout = Main.Settings.iCommandTimeout
            End With
        End Function
#End Region

        ''' <summary>
        ''' Returns the largest Geaendert value among the rows of one file in its pool. When no row
        ''' is found, DateTime.MaxValue is returned; the same value is also the fallback given to
        ''' the field read.
        ''' </summary>
        Public Overrides Function GetTimestampOfLastChange(akte As Aktennummer) As DateTime
            oTrace.Trace(XPtraceSysDebug.TraceEntry, "QueryDocumentsDD", "by Akte, userNumber")

            Try
                Using con = CreatConnectionCreator()
                    Dim sPL As String
                    ' The pool is chosen the same way as in the document queries: the default pool
                    ' without a file, else the short pool from the file's pool path.
                    If akte Is Nothing Then
                        sPL = Me.sPool
                    Else
                        sPL = Main.GetShortPool(Me.DatPath, akte.PoolPath)
                    End If
                    Using cmd = CommandBuilder.CreateSelectCommand(con, "tblElo_Aktenarchiv", {"Max(Geaendert) AS TimestampOfLastChange"},
                                                                   {New CommandBuilder.CommandParameter("AktenNr", akte.Nummer),
                                                                    New CommandBuilder.CommandParameter("Jahrgang", CType(akte.Jahrgang2, Integer)),
                                                                    New CommandBuilder.CommandParameter("UAkte", CType(akte.UnterAkte, Integer)),
                                                                    New CommandBuilder.CommandParameter("Pool", sPL)},
                                                                   1, "", False)

                        Using dt = New DataTable, dbi = DBProviderFactory.CreateDataAdapter
                            dbi.SelectCommand = cmd
                            dbi.Fill(dt)

                            For Each dr As DataRow In dt.Rows
                                ' MAX yields a single row, so the first row's value is returned
                                ' directly from inside the loop.
                                Return dr.GetValue(Of DateTime)("TimestampOfLastChange", DateTime.MaxValue)
                            Next
                        End Using
                    End Using

                End Using

            Finally
                oTrace.Trace(XPtraceSysDebug.TraceExit, "QueryDocumentsDD", "by Akte,userNumber")
            End Try
            Return DateTime.MaxValue
        End Function


#End Region

#Region "Datachangedlistener"
        ''' <summary>
        ''' Exposes the listener held in _DataChangedListener; this getter never creates one.
        ''' </summary>
        Friend Overrides ReadOnly Property DataChangedListener As DMSDocumentChanged.DataChangedListener
            Get
                Return _DataChangedListener
            End Get
        End Property

        ''' <summary>
        ''' This SQL source always reports support for web files.
        ''' </summary>
        Friend Overrides ReadOnly Property SupportsWebAkte As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Wartungsmethoden"
        ''' <summary>
        ''' Looks up size and type information for a column and caches it in ColumnProperties. Keys
        ''' are lowercase and bracketed. For example, table tblElo_Aktenarchiv with column Pool
        ''' gives the key "[tblelo_aktenarchiv].[pool]". Returns Nothing when the column is not
        ''' found in the table.
        ''' </summary>
        Protected Function GetDataTableFieldProperties(tblName As String, columnName As String) As TableColumnProperties
            Const colNameFormat = "{0}.[{1}]"
            ' An unbracketed table name is wrapped in brackets so that the cache key and the SQL
            ' text use the same form.
            If Not tblName.StartsWith("[") Then tblName = $"[{tblName}]"

            tblName = tblName.ToLower
            Dim keyOfNextCol = $"{tblName}.[{columnName}]".ToLower
            Dim propOfNextCol As TableColumnProperties = Nothing
            If (Not ColumnProperties.TryGetValue(keyOfNextCol, propOfNextCol)) Then
                Using connection = CreatConnectionCreator()
                    Using cmd = connection.CreateCommand
                        ' The always-false condition returns no rows, but the reader still carries
                        ' the full column schema.
                        Dim SQL = $"select * from {tblName} where 1 = 0;"
                        cmd.CommandText = SQL
                        cmd.CommandType = CommandType.Text
                        Using rdr = cmd.ExecuteReader()
                            Dim scmTable = rdr.GetSchemaTable()
                            For Each columnSchemaRow As DataRow In scmTable.Rows
                                ' The CLR type from the schema is translated to a DbType through
                                ' Main.typeMap, which decides which parameter factory the column
                                ' gets.
                                Dim columnDataType = Main.typeMap(columnSchemaRow.Field(Of Type)("DataType"))
                                Dim columnName2 As String = columnSchemaRow.Field(Of String)("ColumnName")
                                Dim keyOfCurrentCol = String.Format(colNameFormat, tblName, columnName2).ToLower

                                Select Case columnDataType
                                    Case DbType.Date, DbType.DateTime, DbType.DateTime2
                                        ' Every column of the table is cached on the first miss,
                                        ' so later lookups on the same table need no further
                                        ' query.
                                        ColumnProperties.Add(keyOfCurrentCol,
                                                             New TableColumnProperties(columnDataType,
                                                                                       columnName2,
                                                                                       columnSchemaRow.Field(Of Integer)("ColumnSize"),
                                                                                       AddressOf CreateCommandParameterForDate))
                                    Case Else
                                        ColumnProperties.Add(keyOfCurrentCol,
                                                             New TableColumnProperties(columnDataType,
                                                                                       columnName2,
                                                                                       columnSchemaRow.Field(Of Integer)("ColumnSize"),
                                                                                       AddressOf CreateCommandParameterDefault))
                                End Select
                            Next
                        End Using
                    End Using
                    ' The lookup is repeated after the table has been loaded; if the column still
                    ' does not exist, propOfNextCol stays Nothing.
                    ColumnProperties.TryGetValue(keyOfNextCol, propOfNextCol)
                End Using
            End If
            Return propOfNextCol
        End Function
        ''' <summary>
        ''' Builds a parameter that keeps the column's DbType and passes the value through
        ''' unchanged; the instance argument is not used.
        ''' </summary>
        Private Shared Function CreateCommandParameterDefault(ds As DMSDocumentSource_SQL, fieldName As String, dataType As System.Data.DbType, value As Object) As CommandBuilder.CommandParameter
            Return New CommandBuilder.CommandParameter With {.Name = fieldName, .Type = dataType, .Value = value}
        End Function
        ''' <summary>
        ''' Date columns are sent as text. A DBNull value becomes an empty string, and any other
        ''' value is converted with CDate and formatted through DateToSqlDBStringDate of the given
        ''' instance.
        ''' </summary>
        Private Shared Function CreateCommandParameterForDate(ds As DMSDocumentSource_SQL, fieldName As String, dataType As System.Data.DbType, value As Object) As CommandBuilder.CommandParameter
            Return New CommandBuilder.CommandParameter With {.Name = fieldName,
                                                             .Type = DbType.String,
                                                             .Value = If(value IsNot Nothing AndAlso IsDBNull(value), "", ds.DateToSqlDBStringDate(CDate(value)))}
        End Function

        ''' <summary>
        ''' Fits a text value to the column's maximum size. With cutting enabled, the value is
        ''' shortened; otherwise a DataTooLargeForDatabaseFieldException is thrown.
        ''' </summary>
        Private Function GetValue(tblName As String, columnName As String, inputValue As String, Optional cutOffToMaxSize As Boolean = True) As String
            Dim propOfNextCol As TableColumnProperties = GetDataTableFieldProperties(tblName, columnName)

            ' The comparison is on character count. For example, a 60-character value for a column
            ' of size 50 keeps its first 50 characters when cutOffToMaxSize is True.
            If propOfNextCol.Size < inputValue.Length Then
                If cutOffToMaxSize Then
                    inputValue = inputValue.Substring(0, propOfNextCol.Size)
                Else
                    Throw New DataTooLargeForDatabaseFieldException($"Der übergebene Wert ""{inputValue}"" " &
                                                                    $"an Spalte {columnName} der Tabelle {tblName} überschreitet die maximale Feldlänge von {propOfNextCol.Size} Zeichen. " &
                                                                    $"Bitte überprüfen Sie ob die übergebenen Daten auch die richtigen sind.")
                End If
            End If

            Return inputValue
        End Function

#End Region
    End Class
End Namespace
