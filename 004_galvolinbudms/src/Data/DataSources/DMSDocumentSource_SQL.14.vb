' Builds and runs SQL queries against tblElo_Aktenarchiv and tblElo_Verfuegt for this document
' data source: date, source, clerk and pool filtered document lists, distinct clerk names,
' Postkorb document lists and number sets, and per user counts of Postkorb documents. Each query
' method opens its own connection creator and command inside Using blocks and binds values through
' AddNewParameter or CommandBuilder.AddParameter. Full rows go to tblElo_Aktenarchiv_GetData,
' which fills the caller's list; the other methods read rows themselves and check the process
' cancellation token on each row. The Postkorb queries start from SQL templates built by
' GetPostkorbSQL and GetPostkorbSQLDSNrOnly, whose placeholders the caller must replace or bind.
' The date helpers at the end raise any value below _sqlServerMinDate to that minimum before it is
' used.
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports System.Text
Imports galvolin.common.contracts
Imports System.Data.SqlClient
Imports galvolin.bu.dms.Data.Protocol
Imports galvolin.bu.dms.Data.Entities
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts.Exceptions
Imports galvolin.bu.dms.Video
Imports galvolin.bu.dms.Data.Sources.VB6
Imports galvolin.bu.dms.Data.Retention
Imports System.Data.Common
Imports galvolin.bu.dms.Data.Postkorb
Imports galvolin.bu.dms.Data.Keys
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Links
Imports galvolin.bu.dms.Security
Imports galvolin.bu.dms.Users
Imports galvolin.common.contracts.Configuration
Imports galvolin.bu.dms.Data.Sources


Namespace Data.DataSources

    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements IDataSourceVB6Bridge
        Implements IProtocolEvents
        Implements IAkteChangeInfo

        ''' <summary>
        ''' Adds one condition per supplied filter and returns whatever tblElo_Aktenarchiv_GetData
        ''' returns after it fills RetList. The ModeFlags bitmask decides whether the pool filter
        ''' and the Quelle filter are applied.
        ''' </summary>
        Friend Overrides Function QueryDocuments(ByVal documentDateFrom As Date, ByVal documentDateTo As Date, ByVal quellen As DMSDocument.EnumQuelle(), ByVal SBFilter As String(), ByVal RetList As DMSDocumentListBase) As Integer
            Tracer.funcIn("Von: {0} bis: {1}, Quellen:{2}", documentDateFrom.Date, documentDateTo.Date, quellen?.ToString())
            ' A flag is set only when its bit is present in ModeFlags; other bits in the mask do
            ' not affect the result.
            Dim bIncludeDeleted As Boolean = (ModeFlags And DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs) = DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs
            Dim bIgnorePool As Boolean = (ModeFlags And DMSDocumentDataSourceBase.ModeFlagsEnum.IgnorePool) = DMSDocumentDataSourceBase.ModeFlagsEnum.IgnorePool

            Try
                Using ccrea As IConnectionCreator = CreatConnectionCreator()
                    Using nCommand As DbCommand = ccrea.CreateCommand
                        ' The always-true "(1=1)" lets every optional condition below be appended
                        ' with " And", whichever conditions end up present.
                        Dim sql As New StringBuilder("SELECT * FROM tblElo_Aktenarchiv WHERE (1=1)")

                        If bIgnorePool = False Then
                            sql.Append(" And (Pool=@Pool)")
                            AddNewParameter(nCommand.Parameters, "@Pool", DbType.String, , , , , sPool)
                        End If

                        ' Date.MinValue means there is no lower bound. The time part is removed,
                        ' so documents from the whole start day match.
                        If documentDateFrom > Date.MinValue Then
                            documentDateFrom = documentDateFrom.Date
                            sql.Append(" And (Version>=@Von)")
                            '[D7-1084] Add parameter in custom format fix
                            AddNewParameter(nCommand.Parameters, "@Von", DbType.String, , , , , DateToSqlDBStringDate(documentDateFrom))
                        End If
                        ' The upper bound is taken from the end day plus 23.9 hours, which is
                        ' 23:54:00. Because the comparison is a strict "<", a row stamped 23:55 on
                        ' the end day is excluded. Date.MaxValue, like Date.MinValue, means there
                        ' is no upper bound.
                        If documentDateTo > Date.MinValue AndAlso documentDateTo < Date.MaxValue Then
                            documentDateTo = documentDateTo.Date + TimeSpan.FromHours(23.9)
                            ' This bound, like @Von, is passed as a string produced by
                            ' DateToSqlDBStringDate rather than as a date typed parameter.
                            sql.Append(" And (Version<@Bis)")
                            '[D7-1084] Add parameter in custom format fix
                            AddNewParameter(nCommand.Parameters, "@Bis", DbType.String, , , , , DateToSqlDBStringDate(documentDateTo))
                        End If
                        ' The requested sources are mapped to data source values and written into
                        ' the SQL as Int16 literals. When sources are given, the
                        ' IncludeDeletedDocs flag is not used at all.
                        If quellen IsNot Nothing AndAlso quellen.Any Then
                            sql.Append(String.Format(" And (Quelle in ({0}))", String.Join(",", MapQuelleToDataSourceQuelle(quellen).Cast(Of Int16))))
                        Else
                            ' With no source list, the Quelle>-1 condition is added unless
                            ' IncludeDeletedDocs is set, so rows with a negative Quelle appear
                            ' only when that flag is on.
                            If bIncludeDeleted = False Then
                                sql.Append(" And (Quelle>-1)")
                            End If
                        End If
                        ' Each clerk name gets its own parameter. For example, two names produce
                        ' "Sachbearb in (@SB0,@SB1)", bound in array order. A null or empty array
                        ' adds no clerk condition.
                        If SBFilter IsNot Nothing AndAlso SBFilter.Any Then
                            Dim sbNames As New List(Of String)(SBFilter.Length)
                            For i As Integer = 0 To SBFilter.Length - 1
                                sbNames.Add($"@SB{i}")
                                AddNewParameter(nCommand.Parameters, $"@SB{i}", DbType.String, , , , , SBFilter(i))
                            Next
                            sql.Append(String.Format(" And (Sachbearb in ({0}))", String.Join(",", sbNames)))
                        End If

                        sql.Append(";")
                        nCommand.CommandText = sql.ToString
                        nCommand.CommandType = CommandType.Text
                        ' The command is passed with its parameters already bound, and the helper
                        ' runs it.
                        Return tblElo_Aktenarchiv_GetData(nCommand, RetList)
                    End Using
                End Using
            Finally
                Tracer.funcOut()
            End Try
        End Function


        ''' <summary>
        ''' Returns each distinct Sachbearb value from tblElo_Aktenarchiv. The same ModeFlags bits
        ''' used by QueryDocuments control the pool condition and the Quelle condition.
        ''' </summary>
        Friend Overrides Function QuerySBsFromAllDocuments() As String()
            Tracer.funcIn()
            Try
                Dim bIncludeDeleted As Boolean = (ModeFlags And DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs) = DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs
                Dim bIgnorePool As Boolean = (ModeFlags And DMSDocumentDataSourceBase.ModeFlagsEnum.IgnorePool) = DMSDocumentDataSourceBase.ModeFlagsEnum.IgnorePool

                Using ccrea As IConnectionCreator = CreatConnectionCreator()
                    Using nCommand As DbCommand = ccrea.CreateCommand
                        With nCommand
                            Dim sql As String = "SELECT DISTINCT Sachbearb FROM tblElo_Aktenarchiv WHERE (1=1)"

                            If bIgnorePool = False Then
                                sql += " AND (Pool=@Pool)"
                            End If
                            If bIncludeDeleted = False Then
                                ' "Quelle >= 0" selects the same integer rows as the "Quelle>-1"
                                ' condition used elsewhere.
                                sql += " And (Quelle >= 0)"
                            End If
                            sql += ";"
                            .CommandText = sql
                            ' @Pool is bound in every case, including when IgnorePool leaves it
                            ' out of the SQL text.
                            AddNewParameter(nCommand.Parameters, "@Pool", DbType.String, , , , , sPool)
                            .CommandType = CommandType.Text
                        End With
                        ' The capacity of 250 only presizes the list. More names are still
                        ' collected.
                        Dim ret As New List(Of String)(250)
                        Using nrdr As DbDataReader = nCommand.ExecuteReader()
                            ' With no rows the loop is skipped, and an empty array is returned
                            ' rather than Nothing.
                            If nrdr.HasRows Then
                                While nrdr.Read()
                                    ' A requested cancellation throws here, and the Using blocks
                                    ' still close the reader, the command and the connection
                                    ' creator.
                                    ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested() ' Cancelation check
                                    ret.Add(nrdr.GetString(0))
                                End While
                            End If
                            Return ret.ToArray
                        End Using
                    End Using
                End Using
            Finally
                Tracer.funcOut()
            End Try
        End Function

        Friend Overrides Function QueryDocumentsEPostkorb(ByVal benutzerNummer As Int16, ByVal akte As Aktennummer, ByVal SBFilter As String(), ByVal dateFrom As Date?, ByVal dateTo As Date?, ByVal RetList As DMSDocumentListBase) As Integer
            Return QueryDocumentsEPostkorb(Enumerable.Repeat(benutzerNummer, 1), akte, SBFilter, dateFrom, dateTo, RetList)
        End Function
        ''' <summary>
        ''' Gets the SQL template from GetPostkorbSQL, binds the values for each enabled filter, and
        ''' fills RetList. Then it may remove rows whose RecordID is repeated, and returns the list
        ''' count after that step.
        ''' </summary>
        Friend Overrides Function QueryDocumentsEPostkorb(ByVal UserIds As IEnumerable(Of Int16), ByVal akte As Aktennummer, ByVal SBFilter As String(), ByVal dateFrom As Date?, ByVal dateTo As Date?, ByVal RetList As DMSDocumentListBase) As Integer
            oTrace.Trace(XPtraceSysDebug.FunctionIn, "QueryDocumentsEPostkorb")
            Try
                Using ccrea As IConnectionCreator = CreatConnectionCreator()
                    Using nCommand As DbCommand = ccrea.CreateCommand
                        With nCommand
                            ' The date filter is enabled only when both dateFrom and dateTo have
                            ' values; one bound alone is ignored. The user filter is enabled when
                            ' UserIds is not null or empty.
                            Dim sql As String = GetPostkorbSQL(SBFilter IsNot Nothing AndAlso SBFilter.Length > 0,
                                                               dateFrom.HasValue AndAlso dateFrom.HasValue AndAlso dateTo.HasValue AndAlso dateTo.HasValue,
                                                               Not UserIds.IsNullOrEmpty(), akte IsNot Nothing)
                            ' Pool is bound with a size of 50, the source column "Pool" and
                            ' DataRowVersion.Original.
                            AddNewParameter(nCommand.Parameters, "@Pool", DbType.String, 50, , "Pool", DataRowVersion.Original, sPool)

                            If Not UserIds.IsNullOrEmpty Then
                                ' Rewrites the template's "=@PKBen" into an IN list. For example,
                                ' three users give " IN (@PKBen0,@PKBen1,@PKBen2)". The loop below
                                ' binds the users in the same order as Int32 parameters. UserIds
                                ' is enumerated more than once, once for Count and once for the
                                ' loop.
                                sql = sql.Replace("=@PKBen", $" IN ({String.Join(",", Enumerable.Range(0, UserIds.Count).Select(Function(item) $"@PKBen{item}"))})")
                                Dim i As Long = 0
                                For Each item In UserIds
                                    AddNewParameter(nCommand.Parameters, $"@PKBen{i}", DbType.Int32, , , , , item)
                                    i += 1
                                Next
                            End If


                            ' Both dates are bound as DbType.Date after taking .Date, so the value
                            ' sent for @Bis carries no time of day.
                            If dateFrom.HasValue AndAlso dateFrom.HasValue AndAlso dateTo.HasValue AndAlso dateTo.HasValue Then
                                dateFrom = dateFrom.Value.Date
                                AddNewParameter(nCommand.Parameters, "@Von", DbType.Date, , , , , dateFrom.Value.Date)
                                dateTo = dateTo.Value.Date + TimeSpan.FromHours(23.9)
                                AddNewParameter(nCommand.Parameters, "@Bis", DbType.Date, , , , , dateTo.Value.Date)
                            End If

                            If SBFilter IsNot Nothing AndAlso SBFilter.Length > 0 Then
                                ' Builds "@SB0,@SB1,..." with commas only between names. The
                                ' builder capacity is just a size estimate.
                                Dim sbparas As New StringBuilder(6 * SBFilter.Length)
                                For i As Integer = 0 To SBFilter.Length - 1
                                    Dim psname As String = $"@SB{i}"
                                    sbparas.Append(psname)
                                    If i < SBFilter.Length - 1 Then
                                        sbparas.Append(",")
                                    End If
                                    AddNewParameter(nCommand.Parameters, psname, DbType.String, , , , , SBFilter(i))
                                Next
                                ' The template contains {SBFILTER} only when the clerk filter flag
                                ' was true, which is the same condition checked here.
                                sql = sql.Replace("{SBFILTER}", sbparas.ToString())
                            End If

                            If akte IsNot Nothing Then
                                ' The file number, year and sub-file are bound as three separate
                                ' parameters that match the template's AktenNr, Jahrgang and UAkte
                                ' conditions.
                                AddNewParameter(nCommand.Parameters, "@AktenNr", DbType.Int32, 0, , "AktenNr", DataRowVersion.Original, akte.Nummer)
                                AddNewParameter(nCommand.Parameters, "@Jahrgang", DbType.Int16, 0, , "Jahrgang", DataRowVersion.Original, akte.Jahrgang2)
                                AddNewParameter(nCommand.Parameters, "@UAkte", DbType.Int32, 0, , "UAkte", DataRowVersion.Original, akte.UnterAkte)
                            End If


                            .CommandText = sql
                            .CommandType = CommandType.Text
                        End With
                        ' The count returned by the helper is discarded, because the result is
                        ' counted only after the optional duplicate removal.
                        tblElo_Aktenarchiv_GetData(nCommand, RetList)

                        ' Unless runtime setting 684 contains "x1", repeated RecordIDs are removed
                        ' from RetList in place. RetList must be a List(Of DMSDocumentFields) for
                        ' this cast to succeed.
                        If Not RARuntime.Instance.RADat(684).Contains("x1") Then
                            postkorbMakeItDistinct(CType(RetList, List(Of DMSDocumentFields)))
                        End If

                        Return RetList.Count
                    End Using
                End Using
            Finally
                oTrace.Trace(XPtraceSysDebug.FunctionOut, "QueryDocumentsEPostkorb")
            End Try

        End Function

        ''' <summary>
        ''' Removes later entries whose RecordID matches an earlier one, keeping the first of each
        ''' and the original order. For example, IDs 5,7,5,9,7 become 5,7,9. The pairwise scan grows
        ''' with the square of the list length.
        ''' </summary>
        Private Sub postkorbMakeItDistinct(ByVal RetList As List(Of DMSDocumentFields))

            Dim index = 0
            Try
                While (index < RetList.Count)
                    Dim curr As DMSDocumentFields = RetList(index)
                    Dim nextIndex As Integer = index + 1

                    While (nextIndex < RetList.Count)
                        ' After a removal nextIndex is not advanced, because the following entry
                        ' has moved into that position.
                        If RetList(nextIndex).RecordID = curr.RecordID Then
                            RetList.RemoveAt(nextIndex)
                        Else
                            nextIndex = (nextIndex + 1)
                        End If

                    End While
                    index = (index + 1)

                End While
            Catch ex As Exception
                ' Any exception ends the scan early and is only written out when the ProgramError
                ' debug flag is on, so the list can be left partly deduplicated.
                If oTrace.RADebugFlag(XPtraceSysDebug.ProgramError) Then
                    oTrace.Monitor(ex.Message)
                End If
            End Try
        End Sub

        Private Function GetPostkorbSQL(ByVal sbFilter As Boolean, ByVal bDateFilter As Boolean, ByVal bBenutzerFilter As Boolean, ByVal bAkteFilter As Boolean) As String
            ' bVersion starts True and is cleared only when setting 644 lacks "PoKA" and
            ' CheckDataUpdate returns True. In every other case the method throws RADMSException.
            Dim bVersion As Boolean = True
            Dim sNeededVersion As String = "D1.04"
            Dim sql As String


            If RARuntime.Instance.RADat(644).Contains("PoKA") = False Then
                If CheckDataUpdate(sNeededVersion, False) = True Then bVersion = False
            End If
            If bVersion Then
                Throw New RADMSException($"E-Postkorb Optimierungen wurden nicht durchgeführt.")
            End If

            Dim sqlSub As String = String.Empty
            ' The inner SELECT DISTINCT joins tblElo_Verfuegt, so a document with several routing
            ' rows appears once in x. The outer join back to tblElo_AktenArchiv then returns its
            ' full row. Only rows with QUELLE > -1 and Status < 0 qualify.
            sqlSub = "SELECT tblElo_AktenArchiv.* FROM (SELECT DISTINCT tblElo_AktenArchiv.Nr From tblElo_AktenArchiv INNER Join tblElo_Verfuegt On tblElo_AktenArchiv.Nr=tblElo_Verfuegt.DokumentID WHERE (tblElo_AktenArchiv.QUELLE > -1) And "
            sqlSub &= "(tblElo_AktenArchiv.Status<0) AND "
            sqlSub &= "(tblElo_AktenArchiv.Pool =@Pool) "
            If bBenutzerFilter Then
                ' The exact text "=@PKBen" matters, because QueryDocumentsEPostkorb replaces it
                ' with an IN list.
                sqlSub &= "And (ART=@PKBen) "
            Else
                sqlSub &= "And (ART>=0) "
            End If
            If bDateFilter Then
                sqlSub &= " AND (tblElo_AktenArchiv.Version>=@Von) AND (tblElo_AktenArchiv.Version<@Bis)"
            End If
            If sbFilter Then
                sqlSub &= " AND (tblElo_AktenArchiv.SachBearb IN ({SBFILTER}))"
            End If
            If bAkteFilter Then
                sqlSub &= " AND (tblElo_AktenArchiv.AktenNr=@AktenNr) AND (tblElo_AktenArchiv.Jahrgang=@Jahrgang) AND (tblElo_AktenArchiv.UAkte=@UAkte)"
            End If
            ' The subquery's alias x is joined on Nr, so the outer query yields at most one row
            ' per document number.
            sqlSub &= ")  AS x INNER JOIN tblElo_AktenArchiv ON x.Nr = tblElo_AktenArchiv.Nr"

            sql = sqlSub
            Return sql

        End Function

        ''' <summary>
        ''' Returns only the document numbers of matching Postkorb documents, as a HashSet, which
        ''' also drops any repeated numbers. A negative benutzerNummer means all users and adds no
        ''' user condition.
        ''' </summary>
        Friend Overrides Function QueryEPostkorbDSNrOnly(ByVal benutzerNummer As Int16, ByVal akte As Aktennummer, ByVal SBFilter() As String, ByVal dateFrom As Date?, ByVal dateTo As Date?) As HashSet(Of Integer)

            oTrace.Trace(XPtraceSysDebug.FunctionIn, "QueryEPostkorbDSNrOnly")
            Dim RetList As HashSet(Of Integer) = New HashSet(Of Integer)
            Try
                Using ccrea As IConnectionCreator = CreatConnectionCreator()
                    Using nCommand As DbCommand = ccrea.CreateCommand
                        With nCommand
                            Dim bBenutzerFilter As Boolean = benutzerNummer >= 0 'Alle
                            ' False is passed for the Benutzer condition, so @BENUTZER never
                            ' appears in the SQL. The Postkorb user filter is carried by the last
                            ' argument instead.
                            Dim sql As String = GetPostkorbSQLDSNrOnly(SBFilter IsNot Nothing AndAlso SBFilter.Length > 0,
                                                               dateFrom.HasValue AndAlso dateFrom.HasValue AndAlso dateTo.HasValue AndAlso dateTo.HasValue,
                                                               False,
                                                               akte IsNot Nothing, bBenutzerFilter)
                            ' @PKBen is bound only when the template contains the "ART=@PKBen"
                            ' condition.
                            If bBenutzerFilter Then AddNewParameter(nCommand.Parameters, "@PKBen", DbType.Int32, , , , , benutzerNummer)
                            AddNewParameter(nCommand.Parameters, "@Pool", DbType.String, 50, , "Pool", DataRowVersion.Original, sPool)

                            If dateFrom.HasValue AndAlso dateFrom.HasValue AndAlso dateTo.HasValue AndAlso dateTo.HasValue Then
                                dateFrom = dateFrom.Value.Date
                                ' As in the full query, @Bis is bound as a DbType.Date taken from
                                ' .Date, so the added hours do not reach the database.
                                dateTo = dateTo.Value.Date + TimeSpan.FromHours(23.9)
                                AddNewParameter(nCommand.Parameters, "@Von", DbType.Date, , , , , dateFrom.Value.Date)
                                AddNewParameter(nCommand.Parameters, "@Bis", DbType.Date, , , , , dateTo.Value.Date)
                            End If

                            If SBFilter IsNot Nothing AndAlso SBFilter.Length > 0 Then
                                Dim sbparas As New StringBuilder(6 * SBFilter.Length)
                                For i As Integer = 0 To SBFilter.Length - 1
                                    Dim psname As String = $"@SB{i}"
                                    sbparas.Append(psname)
                                    If i < SBFilter.Length - 1 Then
                                        sbparas.Append(",")
                                    End If
                                    AddNewParameter(nCommand.Parameters, psname, DbType.String, , , , , SBFilter(i))
                                Next
                                sql = sql.Replace("{SBFILTER}", sbparas.ToString())
                            End If

                            If akte IsNot Nothing Then
                                AddNewParameter(nCommand.Parameters, "@AktenNr", DbType.Int32, 0, , "AktenNr", DataRowVersion.Original, akte.Nummer)
                                AddNewParameter(nCommand.Parameters, "@Jahrgang", DbType.Int16, 0, , "Jahrgang", DataRowVersion.Original, akte.Jahrgang2)
                                AddNewParameter(nCommand.Parameters, "@UAkte", DbType.Int32, 0, , "UAkte", DataRowVersion.Original, akte.UnterAkte)
                            End If

                            .CommandText = sql
                            .CommandType = CommandType.Text
                            Using dataread As DbDataReader = .ExecuteReader
                                While dataread.Read
                                    ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested() ' Cancelation check
                                    ' Reading "Nr" by name picks the outer query's column, and
                                    ' CInt converts the returned value to Integer.
                                    RetList.Add(CInt(dataread("Nr"))) 'HINT: Getting fields by name is 3-4 times slower than by index number, but fetches the correct row in case of sub queries and similar
                                End While
                            End Using
                        End With
                    End Using
                End Using

                ' Empty results give an empty set, not Nothing.
                Return RetList
            Finally
                oTrace.Trace(XPtraceSysDebug.FunctionOut, "QueryEPostkorbDSNrOnly")
            End Try

        End Function

        ''' <summary>
        ''' Builds the number-only variant of the Postkorb SQL. Without a user, ART is limited to 0
        ''' through 255. The pool condition comes after the ART condition here, unlike in
        ''' GetPostkorbSQL.
        ''' </summary>
        Private Function GetPostkorbSQLDSNrOnly(ByVal sbFilter As Boolean, ByVal bDateFilter As Boolean, ByVal bBenutzerFilter As Boolean, ByVal bAkteFilter As Boolean, ByVal bPKBen As Boolean) As String
            Dim sql As String = String.Empty
            sql = "SELECT tblElo_AktenArchiv.Nr FROM (SELECT DISTINCT tblElo_AktenArchiv.Nr From tblElo_AktenArchiv INNER Join tblElo_Verfuegt On tblElo_AktenArchiv.Nr=tblElo_Verfuegt.DokumentID WHERE (tblElo_AktenArchiv.QUELLE > -1) And "
            sql &= "(tblElo_AktenArchiv.Status < 0)"
            If bPKBen Then

                sql &= " AND (ART=@PKBen) "

            Else

                sql &= " AND (ART >= 0) AND (ART <= 255) "
            End If
            sql &= " AND (tblElo_AktenArchiv.Pool =@Pool) "

            If bDateFilter Then
                sql &= " AND (tblElo_AktenArchiv.Version>=@Von) AND (tblElo_AktenArchiv.Version<@Bis)"
            End If
            If sbFilter Then
                sql &= " AND (tblElo_AktenArchiv.SachBearb IN ({SBFILTER}))"
            End If
            If bAkteFilter Then
                sql &= " AND (tblElo_AktenArchiv.AktenNr=@AktenNr) AND (tblElo_AktenArchiv.Jahrgang=@Jahrgang) AND (tblElo_AktenArchiv.UAkte=@UAkte)"
            End If
            If bBenutzerFilter Then
                ' This condition needs a @BENUTZER parameter. The only caller here passes False
                ' for this flag.
                sql &= " AND (tblElo_AktenArchiv.Benutzer=@BENUTZER)"
            End If

            ' The outer join back to tblElo_AktenArchiv returns only Nr, one row per document
            ' number from x.
            sql &= ")  AS x INNER JOIN tblElo_AktenArchiv ON x.Nr = tblElo_AktenArchiv.Nr;"

            Return sql
        End Function

        ''' <summary>
        ''' Counts tblElo_Verfuegt rows per Art for documents of one file in the current pool with
        ''' Quelle &gt; -1 and Status &lt; 0. Art is limited to 0 through 250. COUNT counts routing
        ''' rows, so a document routed twice to the same Art counts twice.
        ''' </summary>
        Friend Overrides Function QueryPostkorbUserForAkte(ByVal akte As Aktennummer) As List(Of EPKUser4AkteResultItem)
            oTrace.Trace(XPtraceSysDebug.FunctionIn, "QueryPostkorbUserForAkte")
            Dim result As New List(Of EPKUser4AkteResultItem)
            Try
                Using ccrea As IConnectionCreator = CreatConnectionCreator()
                    Using nCommand As DbCommand = ccrea.CreateCommand
                        With nCommand
                            Dim sql As String = "SELECT Art, COUNT(Art) as Anzahl FROM tblElo_Verfuegt WHERE Art>=0 AND Art<=250 AND DokumentID IN (SELECT Nr FROM tblElo_AktenArchiv WHERE (Quelle > -1) And (AktenNr=@AktenNr) And (Jahrgang=@Jahrgang) And (UAkte=@UAkte) And Pool=@Pool"
                            sql &= " AND (tblElo_AktenArchiv.Status<0)"
                            sql &= ") GROUP BY Art;"
                            ' CommandBuilder.AddParameter is given only a name and a value, unlike
                            ' AddNewParameter, which is also given explicit types.
                            CommandBuilder.AddParameter(nCommand, "@AktenNr", akte.Nummer)
                            CommandBuilder.AddParameter(nCommand, "@Jahrgang", akte.Jahrgang2)
                            CommandBuilder.AddParameter(nCommand, "@UAkte", akte.UnterAkte)
                            CommandBuilder.AddParameter(nCommand, "@Pool", sPool)
                            .CommandText = sql
                            .CommandType = CommandType.Text
                            Using nrdr As DbDataReader = .ExecuteReader()
                                While nrdr.Read
                                    ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested() ' Cancelation check
                                    Dim d As New EPKUser4AkteResultItem
                                    d.Akte = akte
                                    ' Art and Anzahl are assigned straight from the reader without
                                    ' explicit conversion.
                                    d.PostkorbBenutzer = nrdr("Art")
                                    d.DocumentCount = nrdr("Anzahl")
                                    result.Add(d)
                                End While
                            End Using
                        End With
                    End Using
                End Using
            Finally
                oTrace.Trace(XPtraceSysDebug.FunctionOut, "QueryPostkorbUserForAkte")
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns one item per combination of Art, AktenNr, Jahrgang and UAkte, with the number of
        ''' matching documents. A null or empty UserIds keeps every Art above -1.
        ''' </summary>
        Friend Overrides Function QueryPostkorbSummaryForUser(ByVal UserIds As IEnumerable(Of Short)) As IEnumerable(Of Postkorb.EPKUser4AkteResultItem)
            Tracer.funcIn()
            Try
                Dim result As New List(Of EPKUser4AkteResultItem)
                Using ccrea As IConnectionCreator = CreatConnectionCreator()
                    Using nCommand As DbCommand = ccrea.CreateCommand()
                        With nCommand
                            Dim sql As String = "SELECT tblElo_Verfuegt.Art, Count(tblElo_AktenArchiv.Nr) AS Anzahl, tblElo_AktenArchiv.AktenNr, tblElo_AktenArchiv.Jahrgang, tblElo_AktenArchiv.UAkte
                         FROM tblElo_AktenArchiv INNER JOIN tblElo_Verfuegt ON tblElo_AktenArchiv.Nr = tblElo_Verfuegt.DokumentID
                         WHERE (tblElo_AktenArchiv.Pool=@Pool) AND (tblElo_AktenArchiv.Quelle>-1) AND (tblElo_Verfuegt.Art>-1)"
                            sql &= " AND (tblElo_AktenArchiv.Status<0)"

                            CommandBuilder.AddParameter(nCommand, "@Pool", sPool)
                            If UserIds IsNot Nothing AndAlso UserIds.Any Then
                                ' The Short user IDs are written into the SQL as comma-separated
                                ' number literals, not as parameters.
                                sql &= String.Format(" AND (tblElo_Verfuegt.Art IN({0}))", String.Join(",", UserIds))
                            End If
                            sql &= " GROUP BY tblElo_Verfuegt.Art, tblElo_AktenArchiv.AktenNr, tblElo_AktenArchiv.Jahrgang, tblElo_AktenArchiv.UAkte;"
                            .CommandText = sql
                            .CommandType = CommandType.Text
                            Using nrdr As DbDataReader = .ExecuteReader()
                                While nrdr.Read
                                    ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested() ' Cancelation check
                                    Dim d As New EPKUser4AkteResultItem
                                    ' The file key is rebuilt from the row using PoolPath, with
                                    ' UAkte converted by CByte and Jahrgang by CShort.
                                    d.Akte = New Aktennummer(PoolPath, CInt(nrdr("AktenNr")), CShort(nrdr("Jahrgang")), CByte(nrdr("UAkte")))
                                    d.PostkorbBenutzer = CInt(nrdr("Art"))
                                    d.DocumentCount = CInt(nrdr("Anzahl"))
                                    result.Add(d)
                                End While
                            End Using
                        End With
                    End Using
                End Using
                Return result
            Finally
                Tracer.funcOut()
            End Try
        End Function

        ''' <summary>
        ''' Returns each distinct Art value from 0 through 999 that has a routed document in the
        ''' pool with Quelle &gt; -1 and Status &lt; 0. The list can optionally be restricted to
        ''' UserIds, which are written into the SQL as number literals.
        ''' </summary>
        Friend Overrides Function QueryPostkorbUser(ByVal UserIds As IEnumerable(Of Short)) As IEnumerable(Of Short)
            Tracer.funcIn()
            Try
                Dim result As New List(Of Short)
                Using ccrea As IConnectionCreator = CreatConnectionCreator()
                    Using nCommand As DbCommand = ccrea.CreateCommand()
                        With nCommand
                            Dim sql As String = "SELECT DISTINCT tblElo_Verfuegt.Art 
                         FROM tblElo_AktenArchiv INNER JOIN tblElo_Verfuegt ON tblElo_AktenArchiv.Nr = tblElo_Verfuegt.DokumentID
                         WHERE (tblElo_AktenArchiv.Pool=@Pool) AND (tblElo_AktenArchiv.Quelle>-1) AND (tblElo_Verfuegt.Art>-1) AND (tblElo_Verfuegt.Art<1000)"
                            sql &= " AND (tblElo_AktenArchiv.Status<0)"
                            CommandBuilder.AddParameter(nCommand, "@Pool", sPool)
                            If UserIds IsNot Nothing AndAlso UserIds.Any Then
                                sql &= String.Format(" AND (tblElo_Verfuegt.Art IN({0}))", String.Join(",", UserIds))
                            End If
                            sql &= ";"
                            .CommandText = sql
                            .CommandType = CommandType.Text
                            Using nrdr As DbDataReader = .ExecuteReader()
                                While nrdr.Read
                                    ExternCalls.ProcessCancelationToken.ThrowIfCancellationRequested() ' Cancelation check
                                    ' Each Art value is added as read, which relies on an implicit
                                    ' conversion to Short.
                                    result.Add(nrdr("Art"))
                                End While
                            End Using
                        End With
                    End Using
                End Using
                Return result
            Finally
                Tracer.funcOut()
            End Try
        End Function

        ''' <summary>
        ''' Produces a leading space followed by the date as eight digits, year then month then day,
        ''' in single quotes, ready to splice into SQL text. The method is Overridable so other
        ''' database variants can change the format.
        ''' </summary>
        Protected Overridable Function FormatSQLDate(ByVal [date] As DateTime) As String
            Return String.Format(" '{0}'", [date].ToString("yyyyMMdd"))
        End Function

        ''' <summary>
        ''' Format the given date in the database specific way for suitable for use as a parameter in a query (does not add mark symbols)
        ''' </summary>
        ''' <param name="dtDate"></param>
        Protected Overridable Function ConvertDateForCommandParameter(ByVal dtDate As Date) As Object
            'HINT[D7-1084]:Workaround for using SQLServer Date objects
            If dtDate < _sqlServerMinDate Then dtDate = _sqlServerMinDate
            ' Values below _sqlServerMinDate have already been raised to it, so Date.MinValue
            ' comes back as that minimum, boxed as Object.
            Return dtDate
        End Function

        Friend Overridable Function DateToSqlDBStringDate(ByVal dt As Date) As String
            If dt < _sqlServerMinDate Then dt = _sqlServerMinDate
            Return dt.ToString("yyyy-MM-ddTHH:mm:ss.fff")
        End Function

    End Class

End Namespace
