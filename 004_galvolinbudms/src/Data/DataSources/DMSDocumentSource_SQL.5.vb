' Resolves archive paths and dates for DMS documents and stores WebAkte links in SQL tables for a
' document data source. The archive members branch on DMSSettings.useFileStructure2022: under that
' setting they follow the 2022 file parts and pattern, and otherwise they use the legacy two-root
' check with a configurable exclusion list. The WebAkte members map file numbers to room and root
' node ids, and they read and write the access, node and attachment tables. Most write helpers
' build their command once in m_CommandCollection, then only reset parameter values on later
' calls. They run the command inside a WriteConnection scope and enlist in m_Transaction when one
' is active.
Imports Selvolio.EAkte.Library.WF
Imports talrevik.business.windowsdatamanager
Imports talrevik.central.global.definitions
Imports galvolin.bu.dms.Data.ConnectionAndCommand
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.bu.dms.Data.FileSystem
Imports galvolin.bu.dms.Data.MemoryCache
Imports galvolin.bu.dms.Data.Protocol
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.controls
Imports galvolin.common.ramain
Imports galvolin.common.types
Imports galvolin.common.utils
Imports galvolin.common.utils.extensions
Imports galvolin.common.utils.file
Imports galvolin.common.utils.io
Imports galvolin.dt
Imports galvolin.dt.dmsdocument
Imports galvolin.dt.webakte
Imports galvolin.dt.webakte.contracts
Imports galvolin.psy.dt.aktedirdms

Namespace Data.DataSources


    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements IProtocolEvents,
                   IDataSourceVB6Bridge,
                   IAkteChangeInfo


#Region "Properties specific to DMSDocumentSource_SQL "





#End Region

        ''' <summary>
        ''' Under the 2022 structure the base check decides alone and the exclusion list is not
        ''' consulted. In legacy mode the file must sit below ArchivFilesRelativeSubDir or
        ''' "ae\Akten", and it must also pass isNotReallyAnArchiveFile. So a path under a root that
        ''' contains an excluded fragment counts as not archived.
        ''' </summary>
        Friend Overrides Function IstImArchiv(sFile As String, bCheckForPath_PoolAR As Boolean) As Boolean
            If DMSSettings.useFileStructure2022 Then
                Return MyBase.IstImArchiv(sFile, bCheckForPath_PoolAR)
            Else
                Dim bSuccess As Boolean

                bSuccess = MyBase.IstImArchiv({ArchivFilesRelativeSubDir, "ae\Akten"}, sFile, bCheckForPath_PoolAR)

                If bSuccess Then
                    bSuccess = Not isNotReallyAnArchiveFile(sFile)
                End If

                Return bSuccess
            End If
        End Function

#Region "Exclude Archive SubDirs from Archive"

        ''' <summary>
        ''' Lazily loaded on first access and then cached for the life of the instance, so edits to
        ''' the ini file are not seen until a new instance is created. The value is read from
        ''' section "E-Akte" of benutzer\global.ini under the workstation data path, falling back to
        ''' the default field. It is split on "|" and lowercased into a set, which removes
        ''' duplicates.
        ''' </summary>
        Protected ReadOnly Property ExcludeArchivReleativeSubDir As IEnumerable(Of String)
            Get
                If _exclArcRelSubDir Is Nothing Then

                    Dim sRes As String() =
                        RARuntime.Instance _
                            .RAGetProfile("E-Akte",
                                          "ExcludeArchivReleativeSubDir",
                                          _defExcludeArchivReleativeSubDir,
                                          RARuntime.Instance.RAPlatz.
                                              sDatPath.
                                              CombinePath("benutzer\global.ini")).
                            Split(CType("|", Char))

                    ' Each segment is stored as is, without trimming. An empty segment, such as
                    ' one produced by "a||b", becomes an empty entry, and an empty entry matches
                    ' every path in isNotReallyAnArchiveFile.
                    _exclArcRelSubDir = New HashSet(Of String)

                    For Each sSubDir As String In sRes
                        _exclArcRelSubDir.Add(sSubDir.ToLower)
                    Next
                End If
                Return _exclArcRelSubDir
            End Get
        End Property


        ''' <summary>
        ''' Matches each excluded fragment as a plain case-insensitive substring anywhere in the
        ''' path, file name included, and returns True on the first hit. For example, the entry
        ''' "tmp" excludes both "ar\21\tmp\a.doc" and "ar\21\03\tmp1.doc". Overridable so derived
        ''' sources can apply their own rule.
        ''' </summary>
        Protected Overridable Function isNotReallyAnArchiveFile(sFile As String) As Boolean
            sFile = sFile.ToLower
            For Each sExcludeSubDir In ExcludeArchivReleativeSubDir
                If sFile.IndexOf(sExcludeSubDir) >= 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

#End Region

        ''' <summary>
        ''' Derives the document date from an archived path and falls back to the base
        ''' implementation for non-archived files or unmatched paths. Two-digit years pivot at 50:
        ''' "07" becomes 2007, "50" becomes 2050, and "51" becomes 1951. The parts must form a valid
        ''' calendar date, because a month or day of 0 makes the DateTime constructor throw. The
        ''' result is created with an unspecified kind, so ToUniversalTime treats it as local time.
        ''' </summary>
        Friend Overrides Function GetDateTimeFromFilePath(filepath As String) As DateTime
            If IstImArchiv(filepath) Then
                Dim sPath As String, sRegEx As String
                Dim ma As System.Text.RegularExpressions.Match
                If DMSSettings.useFileStructure2022 Then
                    Dim fp As DMSDocumentDataSourceBase.tFileParts = GetDMSFileParts(filepath)

                    ' Only a recognised 2022 file type supplies the date here. Otherwise control
                    ' drops through to the legacy "ar\yy\mm\dd" regex below, so older paths still
                    ' resolve under the new setting.
                    If fp.FileType <> DMSFileType.Undefined Then
                        Dim yy As Integer = StringExtensions.RAToInteger(fp.YY, 0)
                        If yy <= 50 Then
                            yy = 2000 + yy
                        Else
                            yy = 1900 + yy
                        End If

                        Dim mm As Integer = StringExtensions.RAToInteger(fp.MM, 0)
                        Dim dd As Integer = StringExtensions.RAToInteger(fp.DD, 0)
                        Return New DateTime(yy, mm, dd).ToUniversalTime
                    End If
                End If

                sPath = GetFilePath(filepath, "", False, "")
                ' A path that fits the current pattern must have a backslash after the day folder,
                ' for example "ar\21\03\15\x.doc" gives 15 March 2021. Older paths may continue
                ' straight after the day digits, as in "ar\21\03\15x.doc".
                If ARFileMatchesCurrentPattern(filepath) Then
                    sRegEx = "ar\\(?'year'[0-9]{2,2})\\(?'month'[0-9]{2,2})\\(?'day'[0-9]{2,2})\\.*"
                Else
                    sRegEx = "ar\\(?'year'[0-9]{2,2})\\(?'month'[0-9]{2,2})\\(?'day'[0-9]{2,2}).*"
                End If

                Dim rx As New System.Text.RegularExpressions.Regex(sRegEx)
                ma = rx.Match(sPath)
                If ma.Success Then
                    Dim year, month, day As Integer

                    year = StringExtensions.RAToInteger(ma.GetValue("year", ""), 0)
                    If year <= 50 Then
                        year = 2000 + year
                    Else
                        year = 1900 + year
                    End If

                    month = StringExtensions.RAToInteger(ma.GetValue("month", ""), 0)

                    day = StringExtensions.RAToInteger(ma.GetValue("day", ""), 0)

                    Return (New DateTime(year, month, day)).ToUniversalTime
                End If
            End If

            Return MyBase.GetDateTimeFromFilePath(filepath)
        End Function


        ''' <summary>
        ''' Thin private pass-through to the base archive file name builder.
        ''' </summary>
        Private Function _GetNewArchivFile(doc As DMSDocumentFields,
                                           sDateiname As String) As String
            Return MyBase.GetNewArchivFile(doc, sDateiname)
        End Function

        ''' <summary>
        ''' Returns the first candidate name that, after renameFileFromArchivLW, is non-empty and
        ''' lies in the archive. The original value is tried before the current one, and Nothing is
        ''' returned for unsaved records (RecordID 0 or below). For the print file, the print names
        ''' are tried first. Only then are the main file names tried, and only those whose ".pdf"
        ''' sibling does not exist, so a main file that already has a PDF beside it is skipped.
        ''' </summary>
        Friend Overrides Function GetSomeExistingARFilename(doc As DMSDocumentFields, forMainFile As Boolean) As String
            GetSomeExistingARFilename = Nothing
            If doc.RecordID > 0 Then

                If forMainFile Then
                    For Each s As String In {doc._objDateiname.OriginalValue, doc._objDateiname.Value}
                        s = ArchivLWHelper.renameFileFromArchivLW(s)
                        If Not String.IsNullOrEmpty(s) Then
                            If Me.IstImArchiv(s) Then
                                GetSomeExistingARFilename = s
                                Exit For
                            End If
                        End If
                    Next
                Else
                    For Each s As String In {doc._objDateinameDruck.OriginalValue, doc._objDateinameDruck.Value}
                        s = ArchivLWHelper.renameFileFromArchivLW(s)
                        If Not String.IsNullOrEmpty(s) Then
                            If Me.IstImArchiv(s) Then
                                GetSomeExistingARFilename = s
                                Exit For
                            End If
                        End If
                    Next
                    If String.IsNullOrEmpty(GetSomeExistingARFilename) Then
                        For Each s As String In {doc._objDateiname.OriginalValue, doc._objDateiname.Value}
                            s = ArchivLWHelper.renameFileFromArchivLW(s)
                            If Not String.IsNullOrEmpty(s) Then
                                If Me.IstImArchiv(s) Then
                                    If Not Me.FileExists(System.IO.Path.ChangeExtension(s, ".pdf")) Then
                                        GetSomeExistingARFilename = s
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

            End If
        End Function


#Region "webAkte "

        ''' <summary>
        ''' Under the 2022 structure, null or empty input is False. Leading separators are trimmed
        ''' from local paths so a pattern anchored at the start of a relative path still matches
        ''' "\ar\...". UNC paths keep their leading "\\", because trimming it would change their
        ''' meaning. Matching ignores case.
        ''' </summary>
        Friend Overrides Function ARFileMatchesCurrentPattern(relativeARFilePath As String) As Boolean
            If DMSSettings.useFileStructure2022 Then
                If String.IsNullOrEmpty(relativeARFilePath) Then
                    Return False
                End If

                If Not UNC.IsUNCPath(relativeARFilePath) Then
                    relativeARFilePath = relativeARFilePath.TrimStart(System.IO.Path.DirectorySeparatorChar)
                End If

                Dim rx As New System.Text.RegularExpressions.Regex(CurrentFilePattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Return rx.Match(relativeARFilePath).Success

            Else
                Return MyBase.ARFileMatchesCurrentPattern(relativeARFilePath)
            End If

        End Function

        ''' <summary>
        ''' Chooses between the two archive path patterns of the base class by the same setting that
        ''' the path and date members branch on.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentFilePattern As String
            Get
                If DMSSettings.useFileStructure2022 Then
                    Return DMSDocumentDataSourceBase._ArFile_Pattern_From2022
                Else
                    Return DMSDocumentDataSourceBase._ArFile_Pattern_TillEndOf2021
                End If
            End Get
        End Property


        ''' <summary>
        ''' In 2022 mode the date folders come from the day, month and year parts of the document
        ''' file name. When those parts are missing or do not parse as a date, the fallback is the
        ''' insertion date if it lies more than one hour before forDate, and forDate otherwise. For
        ''' Akten on the new structure the result is the lowercased Akte directory under the archive
        ''' root plus "yy\mm\dd", for example "...\23\11\05". Other Akten go to the base, with the
        ''' parsed name date or forDate.
        ''' </summary>
        Friend Overrides Function GetNewArchivFileRelativeDirectory(doc As DMSDocumentFields,
                                                                    sDateiname As String,
                                                                    forDate As DateTime) As String
            If DMSSettings.useFileStructure2022 Then
                Dim dd As String = String.Empty
                Dim mm As String = String.Empty
                Dim yy As String = String.Empty

                Dim fp As DMSDocumentDataSourceBase.tFileParts = GetDMSFileParts(doc.Dateiname)

                If fp.FileType <> DMSFileType.Undefined Then
                    dd = fp.DD
                    mm = fp.MM
                    yy = fp.YY
                End If

                Dim dtAusDokname As DateTime
                ' Parsing uses the current culture. With empty parts the string is just "..",
                ' which fails and so forces the fallback.
                If Not DateTime.TryParse(String.Format("{0}.{1}.{2}", dd, mm, yy),
                                          dtAusDokname) Then
                    If doc.EinfuegeDatum < forDate - TimeSpan.FromHours(1) Then
                        ' The format "dd.MM.yy" always yields eight characters such as "05.11.23",
                        ' so offsets 0, 3 and 6 take day, month and year.
                        Dim s As String = doc.EinfuegeDatum.ToString("dd.MM.yy")
                        dd = s.Substring(0, 2)
                        mm = s.Substring(3, 2)
                        yy = s.Substring(6, 2)
                    Else
                        Dim s As String = forDate.ToString("dd.MM.yy")
                        dd = s.Substring(0, 2)
                        mm = s.Substring(3, 2)
                        yy = s.Substring(6, 2)
                    End If
                    dtAusDokname = forDate
                End If

                If getCacheableAktenInfo(doc.Akte).UseNewFS2022 Then
                    Dim sAktRelDir As String = doc.Akte.ProperAktenSB4FS(True, Nothing, "~~")
                    sAktRelDir = StringExtensions.CombinePath(Me.ArchivFilesRelativeSubDirFor(doc.Akte), sAktRelDir).ToLower

                    Dim sRelNewDir As String = String.Format("{1}{0}{2}{0}{3}",
                                                             System.IO.Path.DirectorySeparatorChar,
                                                             yy, mm, dd)

                    Return System.IO.Path.Combine(sAktRelDir, sRelNewDir)

                Else
                    Return MyBase.GetNewArchivFileRelativeDirectory(doc, sDateiname, dtAusDokname)
                End If
            Else
                Return MyBase.GetNewArchivFileRelativeDirectory(doc, sDateiname, forDate)
            End If
        End Function

        ''' <summary>
        ''' Returns 0 when the file does not exist instead of throwing. Otherwise the length is read
        ''' through the IFileSystem view of IoFile, so the same file system abstraction as the
        ''' existence check is used.
        ''' </summary>
        Public Overrides Function GetFileLength(absoluteFilePath As String) As Integer
            If MyBase.FileExists(absoluteFilePath) Then
                Return Convert.ToInt32(CType(Me.IoFile, IFileSystem).GetFileSystemInfo(absoluteFilePath).Length)
            Else
                Return 0
            End If
        End Function

#Region " tblelo__webaccess "

        ''' <summary>
        ''' Removes one user's access row for a room and returns the affected row count. Callers
        ''' treat 0 as success too. The command and its parameters are created once per instance and
        ''' cached under the const key, so later calls only assign values.
        ''' </summary>
        Private Function tblWebAccess_Delete(WebAkteID As CWebAkteID,
                                             UserID As Integer) As Integer

            Const col As String = "tblWebAccess_Delete"

            If Not m_CommandCollection.ContainsKey(col) Then
                m_CommandCollection.Add(col, Connection.CreateCommand)
                With m_CommandCollection(col)
                    .CommandText = "DELETE FROM tblELO__WebAccess WHERE (UserID= @UserID) AND (RoomID=@RoomID);"
                    .CommandType = CommandType.Text

                    Me.AddNewParameter(.Parameters, "@UserID", DbType.Int32, 0, ParameterDirection.Input, "UserID", DataRowVersion.Original, Nothing)
                    Me.AddNewParameter(.Parameters, "@RoomID", DbType.Int32, 0, ParameterDirection.Input, "RoomID", DataRowVersion.Original, Nothing)
                End With
            End If

            With m_CommandCollection(col)
                .Parameters("@UserID").Value = UserID
                .Parameters("@RoomID").Value = WebAkteID.RoomID

                ' The WriteConnection scope wraps execution, and the command joins the active
                ' transaction, if any, so the delete commits or rolls back with the surrounding
                ' work.
                Using New WriteConnection(Me)

                    If m_Transaction IsNot Nothing Then
                        .Transaction = m_Transaction
                    End If

                    Return .ExecuteNonQuery
                End Using
            End With

        End Function

#End Region

#Region " tblelo__webofficeakten "

        ''' <summary>
        ''' Deletes the mapping row for one room and root node pair and returns the affected row
        ''' count, using the same cached-command and transaction pattern as the access delete.
        ''' </summary>
        Private Function tblWebOfficeAkten_DeleteAkte(WebAkteID As CWebAkteID) As Integer

            Const col As String = "tblWebOfficeAkten_DeleteAkte"

            If Not m_CommandCollection.ContainsKey(col) Then
                m_CommandCollection.Add(col, Connection.CreateCommand)
                With m_CommandCollection(col)
                    .CommandText = "DELETE FROM tblELO__WebOfficeAkten WHERE (RaumID = @RaumID) AND (NodeID=@NodeID);"
                    .CommandType = CommandType.Text

                    Me.AddNewParameter(.Parameters, "@RaumID", DbType.Int32, 0, ParameterDirection.Input, "RaumID", DataRowVersion.Original, Nothing)
                    Me.AddNewParameter(.Parameters, "@NodeID", DbType.Int32, 0, ParameterDirection.Input, "NodeID", DataRowVersion.Original, Nothing)
                End With
            End If

            With m_CommandCollection(col)
                .Parameters("@RaumID").Value = WebAkteID.RoomID
                .Parameters("@NodeID").Value = WebAkteID.RootNodeID

                Using New WriteConnection(Me)

                    If m_Transaction IsNot Nothing Then
                        .Transaction = m_Transaction
                    End If

                    Return .ExecuteNonQuery
                End Using
            End With

        End Function

        ''' <summary>
        ''' Fills a new table with at most one mapping row for the file number in the web pool. The
        ''' table is empty, not Nothing, when no row matches. Command and adapter are disposed here,
        ''' while the connection belongs to the caller.
        ''' </summary>
        Private Function tblWebOfficeAkten_GetRecord(con As SQL.IConnectionCreator,
                                                     Aktennummer As Aktennummer) As DataTable

            tblWebOfficeAkten_GetRecord = New DataTable

            Using com As System.Data.Common.DbCommand = getCommandFor_tblWebOfficeAkten_GetRecord(con, Aktennummer, sWebPool),
                  dapt As System.Data.Common.DbDataAdapter = Me.DBProviderFactory.CreateDataAdapter

                dapt.SelectCommand = com
                dapt.Fill(tblWebOfficeAkten_GetRecord)
            End Using

        End Function

        ''' <summary>
        ''' Matches on number, two-digit year, sub file and pool, limited to one row through the
        ''' provider-specific TOP helper. The returned command is owned by the caller, who must
        ''' dispose it.
        ''' </summary>
        Public Function getCommandFor_tblWebOfficeAkten_GetRecord(con As IConnectionCreator,
                                                                   Aktennummer As Aktennummer,
                                                                   pool As String) As System.Data.Common.DbCommand

            getCommandFor_tblWebOfficeAkten_GetRecord = con.CreateCommand

            With getCommandFor_tblWebOfficeAkten_GetRecord
                .CommandText =
                    Me.getSelectWith_TOP_Clause("* FROM tblELO__WebOfficeAkten " &
                                                "WHERE (Nr=@Nr) AND (Jahr=@Jahr) AND (UAkte=@UAkte)" &
                                                " AND (Pool=@Pool)", 1, False) & ";"
                .CommandType = CommandType.Text

                Me.AddNewParameter(.Parameters, "@Nr", DbType.Int32, 4, ParameterDirection.Input, "Nr", DataRowVersion.Original, Aktennummer.Nummer)

                Me.AddNewParameter(.Parameters, "@Jahr", DbType.Int32, 4, ParameterDirection.Input, "Jahr", DataRowVersion.Original, Aktennummer.Jahrgang2)

                Me.AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 4, ParameterDirection.Input, "UAkte", DataRowVersion.Original, Aktennummer.UnterAkte)

                Me.AddNewParameter(.Parameters, "@Pool", DbType.String, 255, ParameterDirection.Input, "Pool", DataRowVersion.Original, pool)

            End With
        End Function

        ''' <summary>
        ''' Reverse lookup restricted to the web pool, and to rows whose Jahr and Nr are both
        ''' non-zero. RaumID and NodeId are added as criteria only when they are non-zero. With both
        ''' ids zero the query is limited only by pool and the non-zero checks, so it returns
        ''' whichever such row comes first.
        ''' </summary>
        Private Function tblWebOfficeAkten_GetRecord(id As CWebAkteID) As DataTable
            Using con As SQL.IConnectionCreator = CreatConnectionCreator()
                Dim criterias As New List(Of CommandBuilder.CommandParameter)(
                        {
                        New CommandBuilder.CommandParameter("Pool", sWebPool),
                        New CommandBuilder.CommandParameter("Jahr", 0) With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.NotEquals},
                        New CommandBuilder.CommandParameter("Nr", 0) _
                            With {.ComparsionOperator = CommandBuilder.CommandComparsionOperator.NotEquals}
                        }
                    )
                If id.RoomID <> 0 Then
                    criterias.Add(New CommandBuilder.CommandParameter("RaumID", id.RoomID))
                End If

                If id.RootNodeID <> 0 Then
                    criterias.Add(New CommandBuilder.CommandParameter("NodeId", id.RootNodeID))
                End If

                Using com = CommandBuilder.CreateSelectCommand(con, "tblELO__WebOfficeAkten", Nothing, criterias, 1, "", False)
                    Dim res As New DataTable
                    Using dapt = Me.DBProviderFactory.CreateDataAdapter
                        dapt.SelectCommand = com
                        dapt.Fill(res)
                    End Using
                    Return res
                End Using

            End Using
        End Function

        ''' <summary>
        ''' Returns the room id and passes the root node id out through the ByRef argument. Both are
        ''' -1 when no id object is returned.
        ''' </summary>
        Private Function tblWebOfficeAkten_GetRaumID(AktenNr As Aktennummer,
                                                     ByRef ReturnRootNodeID As Integer) As Integer


            Dim Id As CWebAkteID = WebAkteGetWebAkte(AktenNr)
            If Id IsNot Nothing Then
                ReturnRootNodeID = Id.RootNodeID
                Return Id.RoomID
            Else
                ReturnRootNodeID = -1
                Return -1
            End If
        End Function

#End Region

        ''' <summary>
        ''' A document counts as part of a WebAkte as soon as any node row references its record id.
        ''' </summary>
        Friend Overrides Function WebAkteIsDMSDocumentInWebAkte(DMSDocumentRecordID As Integer) As Boolean
            Return tblKnoten_IsInTable(DMSDocumentRecordID)
        End Function

        Friend Overrides Function WebAkteAddDMSDocument(cAkte As Aktennummer,
                                                        cWebAkteID As CWebAkteID,
                                                        DMSDocumentRecordID As Integer,
                                                        lNodeID As Integer,
                                                        sType As String,
                                                        sChilds As String,
                                                        sHeader As String,
                                                        sIsNew As String) As Integer
            ' The base contract orders the document id before the node data, and tblKnoten_Insert
            ' expects it last, so the arguments are reordered here.
            Return tblKnoten_Insert(cAkte, cWebAkteID, lNodeID, sType, sChilds, sHeader, sIsNew, DMSDocumentRecordID)
        End Function

#Region " tblknoten "

        ''' <summary>
        ''' Stellt anhand der DokID fest, ob der Knoten in der WebAkte ist.
        ''' </summary>
        ''' <param name="lDokID">DokID des Dokumentes</param>
        ''' <returns>Ja / Nein</returns>
        Private Function tblKnoten_IsInTable(lDokID As Integer) As Boolean
            tblKnoten_IsInTable = False
            ' The id is an Integer concatenated into the SQL text, and only one row is requested
            ' because existence is all that is needed.
            Using tbl As DataTable = Me.GetDataTable(Me.getSelectWith_TOP_Clause("* FROM tblELO__Knoten WHERE DokumentID = " & lDokID, 1, False) & " ;")
                If tbl IsNot Nothing Then
                    tblKnoten_IsInTable = (tbl.Rows.Count > 0)
                End If
            End Using

        End Function

        ''' <summary>
        ''' Inserts one node row linking a document to a room and root node. A Nothing file number
        ''' stores zeros for number, year and sub file, with the year as Short to match the Int16
        ''' parameter. The affected count is normalised to 1 on a single-row insert and 0 otherwise.
        ''' </summary>
        Friend Function tblKnoten_Insert(cAkte As Aktennummer,
                                         cWebAkteID As CWebAkteID,
                                         lNodeID As Integer,
                                         sType As String,
                                         sChilds As String,
                                         sHeader As String,
                                         sIsNew As String,
                                         lDokID As Integer) As Integer

            Const col As String = "tblKnoten_Insert"

            If Not m_CommandCollection.ContainsKey(col) Then
                m_CommandCollection.Add(col, Connection.CreateCommand)
                With m_CommandCollection(col)
                    .CommandText = "INSERT INTO tblELO__Knoten (Aktennr, Jahrgang, UAkte, Roomid, RootNodeID, NodeID, Type, Childs, IsNew, DokumentID, Header) VALUES (@Aktennr, @Jahrgang, @UAkte, @Roomid, @RootNodeID, @NodeID, @Type, @Childs, @IsNew, @DokumentID, @Header);"
                    .CommandType = CommandType.Text

                    Me.AddNewParameter(.Parameters, "@Aktennr", DbType.Int32, 4, ParameterDirection.Input, "Aktennr", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 2, ParameterDirection.Input, "Jahrgang", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 4, ParameterDirection.Input, "UAkte", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@Roomid", DbType.Int32, 4, ParameterDirection.Input, "Roomid", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@RootNodeID", DbType.Int32, 4, ParameterDirection.Input, "RootNodeID", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@NodeID", DbType.Int32, 4, ParameterDirection.Input, "NodeID", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@Type", DbType.String, 255, ParameterDirection.Input, "Type", DataRowVersion.Original, Nothing)
                    Me.AddNewParameter(.Parameters, "@Childs", DbType.String, 255, ParameterDirection.Input, "Childs", DataRowVersion.Original, Nothing)
                    Me.AddNewParameter(.Parameters, "@IsNew", DbType.String, 255, ParameterDirection.Input, "IsNew", DataRowVersion.Original, Nothing)
                    Me.AddNewParameter(.Parameters, "@DokumentID", DbType.Int32, 4, ParameterDirection.Input, "DokumentID", DataRowVersion.Original, Nothing)
                    Me.AddNewParameter(.Parameters, "@Header", DbType.String, 255, ParameterDirection.Input, "Header", DataRowVersion.Original, Nothing)
                End With
            End If

            With m_CommandCollection(col)

                If cAkte Is Nothing Then
                    .Parameters("@Aktennr").Value = 0
                    .Parameters("@Jahrgang").Value = CShort(0)
                    .Parameters("@UAkte").Value = 0
                Else
                    .Parameters("@Aktennr").Value = cAkte.Nummer
                    .Parameters("@Jahrgang").Value = cAkte.Jahrgang2
                    .Parameters("@UAkte").Value = cAkte.UnterAkte
                End If
                .Parameters("@Roomid").Value = cWebAkteID.RoomID
                .Parameters("@RootNodeID").Value = cWebAkteID.RootNodeID
                .Parameters("@NodeID").Value = lNodeID
                .Parameters("@Type").Value = sType
                .Parameters("@Childs").Value = sChilds
                .Parameters("@IsNew").Value = sIsNew
                .Parameters("@DokumentID").Value = lDokID
                .Parameters("@Header").Value = sHeader

                Using New WriteConnection(Me)

                    If m_Transaction IsNot Nothing Then
                        .Transaction = m_Transaction
                    End If

                    tblKnoten_Insert = .ExecuteNonQuery
                    If tblKnoten_Insert = 1 Then
                        tblKnoten_Insert = 1
                    Else
                        tblKnoten_Insert = 0
                    End If
                End Using
            End With
        End Function

#End Region

        ''' <summary>
        ''' Returns a WebAkte based on a AkteNr-object
        ''' </summary>
        Friend Overrides Function WebAkteGetWebAkte(AkteNr As Aktennummer) As CWebAkteID
            ' Always returns a new id object. RoomID and RootNodeID keep their defaults when the
            ' database cannot be reached or no mapping row exists. Errors are shown in a message
            ' box and then rethrown to the caller.
            WebAkteGetWebAkte = New CWebAkteID

            Try

                If CanConnect() Then
                    Using con As SQL.IConnectionCreator = Me.CreatConnectionCreator()
                        Using tbl As DataTable = tblWebOfficeAkten_GetRecord(con, AkteNr)
                            If tbl IsNot Nothing AndAlso tbl.Rows.Count > 0 Then
                                ' Missing or null columns default to 0 through GetValue.
                                WebAkteGetWebAkte.RoomID = Extensions.GetValue(Of Integer)(tbl.Rows(0), "RaumID", 0)
                                WebAkteGetWebAkte.RootNodeID = Extensions.GetValue(Of Integer)(tbl.Rows(0), "NodeID", 0)
                            End If
                        End Using
                    End Using
                End If

            Catch ex As Exception
                Tools.ErrorMessageWithMessagebox(ex)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns the Akte the WebAkte belongs to.
        ''' </summary>
        Friend Overrides Function WebAkteGetWebAkte(WebAkteID As CWebAkteID) As Aktennummer
            ' Returns Nothing when no mapping row matches. The sub file value is narrowed with
            ' CByte, which throws for values outside 0 to 255.
            WebAkteGetWebAkte = Nothing

            Using tbl As DataTable = tblWebOfficeAkten_GetRecord(WebAkteID)
                If tbl IsNot Nothing AndAlso tbl.Rows.Count > 0 Then
                    WebAkteGetWebAkte = New Aktennummer(Extensions.GetValue(Of String)(tbl.Rows(0), "Pool", ""),
                                                        Extensions.GetValue(Of Integer)(tbl.Rows(0), "Nr", 0),
                                                        Extensions.GetValue(Of Short)(tbl.Rows(0), "Jahr", CShort(0)),
                                                        CByte(Extensions.GetValue(Of Integer)(tbl.Rows(0), "UAkte", 0))
                                                       )
                End If
            End Using

        End Function

        Friend Overrides Function WebAkteDeleteWebAkte(WebAkteID As CWebAkteID) As Boolean
            ' Any non-negative affected count is success, so deleting a mapping that did not exist
            ' still returns True.
            Return tblWebOfficeAkten_DeleteAkte(WebAkteID) >= 0
        End Function

        Friend Overrides Function WebAkteDeleteWebAkteAccess(WebAkteID As CWebAkteID,
                                                             User As WebAkteUser) As Boolean
            ' Without a user or with UserID 0 nothing is deleted, and Nothing converts to False
            ' for this Boolean result.
            If User IsNot Nothing AndAlso User.UserID <> 0 Then
                Return tblWebAccess_Delete(WebAkteID, User.UserID) >= 0
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Lists the web users that hold access rows for the room by joining the access table to
        ''' the user table. An empty collection means no rows. Debug flag 04 traces entry and flag
        ''' 05 traces exit, and the Finally block makes sure the exit trace runs even when the query
        ''' fails.
        ''' </summary>
        Friend Overrides Function WebAkteGetWebAkteUserAccess(WebAkteID As CWebAkteID) As WebAkteUserCollection

            If oTrace.RADebugFlag(XPtraceSysDebug.XPtraceSysDebug04) Then
                oTrace.Monitor("WebAkteGetWebAkteUserAccess")
            End If

            WebAkteGetWebAkteUserAccess = New WebAkteUserCollection()

            Using con As SQL.IConnectionCreator = Me.CreatConnectionCreator()

                Try
                    Using com As System.Data.Common.DbCommand = con.CreateCommand
                        With com
                            ' RoomID is an Integer formatted straight into the statement, so no
                            ' parameter is bound here.
                            .CommandText = String.Format("SELECT tblElo__WebOffice.* FROM " &
                                           "tblElo__WebAccess INNER JOIN tblElo__WebOffice" &
                                           " ON tblElo__WebAccess.UserID = tblElo__WebOffice.UserId WHERE " &
                                           "((tblElo__WebAccess.RoomID)={0});", WebAkteID.RoomID)
                            .CommandType = CommandType.Text
                            Using rd As System.Data.Common.DbDataReader = .ExecuteReader
                                If rd IsNot Nothing Then
                                    If rd.HasRows Then
                                        Do While rd.Read
                                            Dim user As New WebAkteUser
                                            With user

                                                ' A monitor line precedes each column read so a
                                                ' conversion failure in the trace can be tied to the
                                                ' column that caused it.
                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "UserID")
                                                .UserID = Extensions.GetValue(Of Integer)(rd, "UserID", 0)

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "MandantAdr")
                                                .Adresse = Extensions.GetValue(Of Integer)(rd, "MandantAdr", 0)

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "Login")
                                                .Login = Extensions.GetValue(Of String)(rd, "Login", "")

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "Name")
                                                .Name = Extensions.GetValue(Of String)(rd, "Name", "")

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "EMail")
                                                .EMail = Extensions.GetValue(Of String)(rd, "EMail", "")

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "Type")
                                                ' Defaults when the column is missing: Type 2, and
                                                ' mail options -1. Flags are stored as text and
                                                ' parsed with a fallback of 0.
                                                .Type = CType(Extensions.GetValue(Of Integer)(rd, "Type", 2), WebAkteUser.WebAkteUserType)

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "Flags")
                                                Dim s As String = Extensions.GetValue(Of String)(rd, "Flags", "")
                                                .Flags = CType(s.RAToInteger(0), WebAkteUser.WebAkteUserFlags)

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "MailOptionText")
                                                .MailOptionText = CType(Extensions.GetValue(Of Integer)(rd, "MailOptionText", -1), WebAkteUser.WebAkteUserMailOptions)

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "MailOptionFoko")
                                                .MailOptionFoko = CType(Extensions.GetValue(Of Integer)(rd, "MailOptionFoko", -1), WebAkteUser.WebAkteUserMailOptions)

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "Pool")
                                                .Pool = Extensions.GetValue(Of String)(rd, "Pool", "")

                                                oTrace.Monitor("WebAkteGetWebAkteUserAccess", "Adding ...")
                                                WebAkteGetWebAkteUserAccess.Add(user)

                                            End With
                                        Loop
                                    End If
                                    rd.Close()
                                End If
                            End Using
                        End With
                    End Using

                Finally
                    If oTrace.RADebugFlag(XPtraceSysDebug.XPtraceSysDebug05) Then
                        oTrace.Monitor("WebAkteGetWebAkteUserAccess")
                    End If
                End Try
            End Using

        End Function

#Region " tblattachments "
        ''' <summary>
        ''' Liefert die Anzahl der eingefügten Records. (0 oder 1)
        ''' </summary>
        Friend Overrides Function WebAkteAddAttachmentToDB(DocumentNodeID As Integer,
                                                           AttachmentID As Long,
                                                           sFilename As String,
                                                           sContentType As String) As Integer
            ' Inserts one attachment row for a document node, using the cached command and the
            ' active transaction. The result is 1 on a single-row insert and 0 otherwise.
            Const col As String = "WebAkteAddAttachmentToDB"

            If Not m_CommandCollection.ContainsKey(col) Then

                m_CommandCollection.Add(col, Connection.CreateCommand)
                With m_CommandCollection(col)
                    .CommandText = "INSERT INTO tblELO__Attachments (docnodeid, ID, FileName, contentType) VALUES (@docnodeid, @ID, @FileName, @contentType);"
                    .CommandType = CommandType.Text

                    Me.AddNewParameter(.Parameters, "@docnodeid", DbType.Int32, 4, ParameterDirection.Input, "docnodeid", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@ID", DbType.Int32, 4, ParameterDirection.Input, "ID", DataRowVersion.Current, Nothing)
                    Me.AddNewParameter(.Parameters, "@FileName", DbType.String, 255, ParameterDirection.Input, "FileName", DataRowVersion.Original, Nothing)
                    Me.AddNewParameter(.Parameters, "@contentType", DbType.String, 255, ParameterDirection.Input, "contentType", DataRowVersion.Original, Nothing)
                End With
            End If

            With m_CommandCollection(col)
                .Parameters("@docnodeid").Value = DocumentNodeID
                .Parameters("@ID").Value = AttachmentID
                .Parameters("@FileName").Value = sFilename
                .Parameters("@contentType").Value = sContentType


                Using New WriteConnection(Me)

                    If m_Transaction IsNot Nothing Then
                        .Transaction = m_Transaction
                    End If

                    WebAkteAddAttachmentToDB = .ExecuteNonQuery
                    If WebAkteAddAttachmentToDB = 1 Then
                        WebAkteAddAttachmentToDB = 1
                    Else
                        WebAkteAddAttachmentToDB = 0
                    End If
                End Using
            End With
        End Function

        Friend Overrides Function WebAkteIsAttachmentInDB(DocumentNodeID As Integer,
                                                          AttachmentID As Integer) As Boolean
            ' Both ids are numeric values concatenated into the SQL text, and at most one row is
            ' fetched to test existence.
            Using tbl As DataTable = Me.GetDataTable(Me.getSelectWith_TOP_Clause("* FROM tblELO__Attachments WHERE (DocNodeID=" & DocumentNodeID & ") AND ID = " & AttachmentID, 1, False) & ";")
                If tbl IsNot Nothing Then
                    Return tbl.Rows.Count > 0
                End If
            End Using

            Return False
        End Function

#End Region


        ''' <summary>
        ''' The COM wrapper decides whether deletion is allowed. Any exception while creating or
        ''' querying it results in False, so a failing wrapper blocks deletion instead of permitting
        ''' it.
        ''' </summary>
        Friend Overrides Function DeleteWebAkteAllowed() As Boolean
            Try
                Using www As New galvolin.bu.dms.Data.COMWrapper.clsWebAkteCOMWrapper()
                    If www IsNot Nothing Then
                        Return www.bDeleteWebAkteAllowed
                    Else
                        Return False
                    End If
                End Using
            Catch
                Return False
            End Try
        End Function

#End Region

    End Class


End Namespace
