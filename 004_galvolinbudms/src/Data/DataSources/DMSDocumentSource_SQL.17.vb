' SQL Server part of the document data source. It registers the maintenance jobs lazily and offers
' count helpers that wrap any query in a COUNT(*) derived table. A nested connection creator opens
' a connection only when none exists, and later closes only the one it opened. Further parts are a
' cache entry for case-file info, connection-string security fragments, and parameterized queries
' on tblElo_AktenArchiv. Most queries get their command through CreatConnectionCreator, so they
' reuse an existing connection and join its open transaction, or else get a connection of their
' own for the duration of the Using block.
Imports System.Runtime.Caching
Imports System.Text
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.bu.dms.Data.Protocol
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.crypt
Imports galvolin.common.generic.output
Imports galvolin.common.generic.output.Interfaces
Imports galvolin.common.helper
Imports galvolin.common.out
Imports galvolin.common.ramain
Imports galvolin.common.trace

Namespace Data.DataSources
    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements IProtocolEvents
        Implements IDataSourceVB6Bridge
        Implements IAkteChangeInfo

        ''' <summary>
        ''' Builds the ordered list of job types and hands it to MaintainanceService.InitJobs, whose
        ''' result becomes AvailableMaintainanceJobs. The getter below calls this the first time the
        ''' backing field is still Nothing.
        ''' </summary>
        Private Sub InitAvailableMaintainanceJobs()
            ' DeleteFulltext is included only when DeleteFulltext.IsAvailable reports true for
            ' this source. Otherwise that slot holds Nothing instead of a type, so the array
            ' passed to InitJobs keeps its length and order either way.
            Dim joblist As Object() = {
                         GetType(Maintainance.SQL.InitDBNullFields),
                         GetType(Maintainance.SQL.CheckIndexes),
                         GetType(Maintainance.SQL.CreateIndexes),
                         GetType(Maintainance.SQL.CollectLostFiles),
                         GetType(Maintainance.SQL.CollectAndHandleLostFiles),
                         GetType(Maintainance.General.CheckFilesInDatabase),
                         GetType(Maintainance.General.CreateDmsPdfFiles),
                         GetType(Maintainance.SQL.CheckDruckdateien),
                         GetType(Maintainance.General.RepairFileFremdVerweis),
                         GetType(Maintainance.SQL.CheckWebAkte),
                         GetType(Maintainance.SQL.CheckVerfügungen),
                         GetType(Maintainance.SQL.CheckPostkorb),
                         GetType(Maintainance.General.PostkorbReset),
                         If(Maintainance.SQL.DeleteFulltext.IsAvailable(Me), GetType(Maintainance.SQL.DeleteFulltext), Nothing),
                         GetType(Maintainance.General.FinalDeleteDocuments),
                         GetType(Maintainance.General.ResaveDocuments),
                         GetType(Maintainance.General.clsKorrigiereFileAusErsatzPDF),
                         GetType(Maintainance.General.clsRepairTreeNodeTable)
                      }
            ' CheckSignatures and then UpdateSqlDB are appended after the literal list, so these
            ' two are always the last entries in the array passed to InitJobs.
            joblist = joblist.Concat(Enumerable.Repeat(Of Type)(GetType(Maintainance.SQL.CheckSignatures), 1)).ToArray
            joblist = joblist.Concat(Enumerable.Repeat(Of Type)(GetType(Maintainance.SQL.UpdateSqlDB), 1)).ToArray

            AvailableMaintainanceJobs = Maintainance.MaintainanceService.InitJobs(Me, joblist)
        End Sub

        Public Overrides Property AvailableMaintainanceJobs As Dictionary(Of String, Maintainance.IMaintainanceJob)
            Get
                ' Lazy initialization: the job dictionary is built on first read, not in a
                ' constructor, and the value is then read back through the base property.
                If _AvailableMaintainanceJobs Is Nothing Then
                    InitAvailableMaintainanceJobs()
                End If
                Return MyBase.AvailableMaintainanceJobs
            End Get
            Set(value As Dictionary(Of String, Maintainance.IMaintainanceJob))
                MyBase.AvailableMaintainanceJobs = value
            End Set
        End Property

#Region "DB Helper"

        ''' <summary>
        ''' Liefert die Dokumentenanzahl (Count-Statement) der ausgeführt gemachten SQL-Query.
        ''' </summary>
        ''' <param name="sql">Ein SQL Query, deren Count ermittelt werden soll.</param>
        Friend Shared Function GetCount(conreadOnly As System.Data.Common.DbConnection, sql As String) As Integer
            ' Turns any SELECT into a row count by using it as a derived table, so callers need
            ' not write a separate COUNT query. For example, "SELECT Nr FROM t;" becomes "SELECT
            ' COUNT(*) FROM (SELECT Nr FROM t) A;". The scalar result is converted implicitly to
            ' Integer on return.
            Using cmd As System.Data.Common.DbCommand = conreadOnly.CreateCommand()
                cmd.CommandType = CommandType.Text
                cmd.CommandTimeout = Main.Settings.iCommandTimeout
                Dim s = sql.ToString
                ' A trailing semicolon is cut off before wrapping, because a statement terminator
                ' inside the parentheses of the derived table would make the statement invalid.
                ' Only one final ";" is checked.
                If s.EndsWith(";") Then s = s.RALeft(s.Length - 1)
                cmd.CommandText = String.Format("SELECT COUNT(*) FROM ({0}) A;", s)
                Dim iCount = cmd.ExecuteScalar()
                Return iCount
            End Using
        End Function

        ''' <summary>
        ''' Counts the rows that an already prepared command would return. The command's text and
        ''' parameters are reused on a new command from the same connection, and the original
        ''' command is left untouched.
        ''' </summary>
        Friend Function GetCount(cmd As System.Data.Common.DbCommand) As Integer
            Using aCMD As System.Data.Common.DbCommand = cmd.Connection.CreateCommand
                aCMD.CommandType = CommandType.Text
                aCMD.CommandTimeout = Main.Settings.iCommandTimeout
                ' The count command joins the caller's transaction. It then sees the same
                ' uncommitted rows, and a connection with a pending transaction accepts it.
                If cmd.Transaction IsNot Nothing Then
                    aCMD.Transaction = cmd.Transaction
                End If
                Dim s = cmd.CommandText
                If s.EndsWith(";") Then s = s.RALeft(s.Length - 1)
                aCMD.CommandText = String.Format("SELECT COUNT(*) FROM ({0}) A;", s)
                ' Each parameter is recreated instead of added directly, because a DbParameter
                ' object can belong to only one command's collection. Name, type, size, scale,
                ' source column and value are carried over; other parameter settings keep their
                ' defaults.
                For Each param As System.Data.Common.DbParameter In cmd.Parameters
                    Dim pNew = aCMD.CreateParameter
                    pNew.ParameterName = param.ParameterName
                    pNew.DbType = param.DbType
                    pNew.Size = param.Size
                    pNew.Scale = param.Scale
                    pNew.SourceColumn = param.SourceColumn
                    pNew.Value = param.Value
                    aCMD.Parameters.Add(pNew)
                Next
                Dim iCount = aCMD.ExecuteScalar
                Return iCount
            End Using
        End Function

        ''' <summary>
        ''' Liefert die Dokumentenanzahl (Count-Statement) der ausgeführt gemachten SQL-Query.
        ''' </summary>
        ''' <param name="sql">Ein SQL Query, deren Count ermittelt werden soll.</param>
        Friend Shared Function GetCount(conreadOnly As IConnectionCreator, sql As String) As Integer
            ' Same wrapping as the DbConnection overload, but the command comes from an
            ' IConnectionCreator. With the ConnectionCreator below, the command also joins the
            ' data source's open transaction when the connection was not opened by the creator.
            Using cmd As System.Data.Common.DbCommand = conreadOnly.CreateCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandTimeout = Main.Settings.iCommandTimeout
                Dim s = sql.ToString
                If s.EndsWith(";") Then s = s.RALeft(s.Length - 1)
                cmd.CommandText = String.Format("SELECT COUNT(*) FROM ({0}) A;", s)
                Dim iCount = cmd.ExecuteScalar()
                Return iCount
            End Using
        End Function

        ''' <summary>
        ''' Fills the protocol event arguments and raises WriteProtocol with this data source as
        ''' sender, so listeners receive text and state in a single event.
        ''' </summary>
        Private Sub OnProtocol(e As ProtocolEventArgs, info As String, state As String)
            e.InfoText = info
            e.State = state
            RaiseEvent WriteProtocol(Me, e)
        End Sub


        ''' <summary>
        ''' Liefert die Anzahl an Dokumenten zur&uuml;ck, welche im Archiv selbst vorhanden sind. Hinweis: Es
        ''' sind nur die Dokumente innerhalb des tblElo_AktenArchiv gez&auml;hlt.
        ''' </summary>
        ''' <returns>Anzahl an Dokumenten im Archiv</returns>
        Friend Function GetDocumentsCount() As Integer
            ' Counts every row with a non-null Nr in tblElo_AktenArchiv. No Pool or Quelle filter
            ' is applied, so rows of all pools and any Quelle value are counted. The connection
            ' creator is disposed afterwards, which closes the connection only if it was opened
            ' here.
            Dim iCount As Integer
            Using conreadOnly As IConnectionCreator = CreatConnectionCreator()
                Using cmd As System.Data.Common.DbCommand = conreadOnly.CreateCommand()
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = Main.Settings.iCommandTimeout
                    cmd.CommandText = "SELECT COUNT(Nr) AS Anzahl FROM tblElo_AktenArchiv;"
                    iCount = cmd.ExecuteScalar()
                End Using
            End Using
            Return iCount
        End Function

        Public Overrides Function ToString() As String
            Dim s = MyBase.ToString
            ' Drops the first two characters of the base string and wraps the rest, together with
            ' ServerName and DatabaseName, in literal braces; the doubled braces are escaped
            ' braces in String.Format. A base string shorter than two characters makes Substring
            ' throw.
            Return String.Format("{{{0}, Servername={1}, DatabaseName={2}}}", s.Substring(2, s.Length - 2), ServerName, DatabaseName)
        End Function

        ''' <summary>
        ''' Scoped access to the data source's shared connection. It reuses the existing connection
        ''' and transaction when present. Otherwise it opens a connection, marks itself as its
        ''' owner, and closes it again on Dispose, so nested Using blocks do not close a connection
        ''' opened further out.
        ''' </summary>
        Private Class ConnectionCreator
            Implements IConnectionCreator

            Private m_DataSource As DMSDocumentSource_SQL
            Private _MyConnection As Boolean

            Public Sub New(DataSource As DMSDocumentSource_SQL)
                m_DataSource = DataSource
                ' Ownership is taken only when there was no connection object, it was not
                ' connected, and ConnectionConnect succeeded. A connection that already existed is
                ' left open on Dispose.
                If m_DataSource.Connection Is Nothing AndAlso Not m_DataSource.ConnectionIsConnected AndAlso m_DataSource.ConnectionConnect Then
                    _MyConnection = True
                End If
            End Sub

            ''' <summary>
            ''' The finalizer runs the same cleanup as Dispose. A creator that was never disposed
            ''' therefore still disconnects a connection it opened once it is collected.
            ''' </summary>
            Protected Overrides Sub Finalize()
                Dispose(True)
                MyBase.Finalize()
            End Sub

            Public ReadOnly Property Connection As System.Data.Common.DbConnection Implements IConnectionCreator.Connection
                Get
                    Return m_DataSource.Connection
                End Get
            End Property

            Public Function CreateCommand() As System.Data.Common.DbCommand Implements IConnectionCreator.CreateCommand
                Dim cmd = m_DataSource.Connection.CreateCommand
                ' Commands join m_Transaction only on a reused connection. A connection this
                ' creator opened itself did not exist when that transaction began. The nested
                ' class can read the private m_Transaction of its containing class.
                If Not _MyConnection AndAlso m_DataSource.m_Transaction IsNot Nothing Then
                    cmd.Transaction = m_DataSource.m_Transaction
                End If
                cmd.CommandTimeout = Main.Settings.iCommandTimeout
                Return cmd
            End Function

            Private disposedValue As Boolean = False ' Dient zur Erkennung redundanter Aufrufe.

            ' IDisposable
            Protected Overridable Sub Dispose(disposing As Boolean)
                ' disposedValue makes repeated Dispose calls do nothing. After the first call
                ' m_DataSource is Nothing, so using Connection or CreateCommand then throws a
                ' NullReferenceException.
                If Not Me.disposedValue Then
                    If disposing Then
                        If _MyConnection Then
                            If m_DataSource.Connection IsNot Nothing Then
                                m_DataSource.ConnectionDisconnect()
                            End If
                        End If
                        m_DataSource = Nothing
                    End If
                End If
                Me.disposedValue = True
            End Sub

            ' Dieser Code wird von Visual Basic hinzugefügt, um das verwaltbare Dispose-Muster richtig zu implementieren.
            Public Sub Dispose() Implements IDisposable.Dispose
                ' Ändern Sie diesen Code nicht. Ordnen Sie den Bereinigungscode in Dispose(disposing As Boolean) weiter oben ein.
                Dispose(True)
                ' Suppresses the finalizer so the cleanup in Dispose(Boolean) does not run a
                ' second time during garbage collection.
                GC.SuppressFinalize(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Per-case-file information that is kept in a shared cache keyed by Akte plus pool path.
        ''' It holds the opened info document and storage flags.
        ''' </summary>
        Friend Class TCacheableAktenInfo
            Public Shared Function ToKey(aktenNr As Aktennummer) As String
                ' The key is the formatted Akte directly followed by the pool path, with no
                ' separator. It matches sKey of an instance built from the same valid Aktennummer.
                Return String.Concat(aktenNr.Akte(), aktenNr.PoolPath())
            End Function

            Public Shared Function getFromCache(aktenNr As Aktennummer) As TCacheableAktenInfo
                Dim sKey = ToKey(aktenNr)
                Dim result As TCacheableAktenInfo = Nothing
                ' Reads from the shared __dicCAIs under __dicCAIsLock, so lookups do not run at
                ' the same time as code that holds the same lock. A missing key gives Nothing
                ' instead of an exception.
                SyncLock __dicCAIsLock
                    If __dicCAIs.Contains(sKey) Then
                        result = CType(__dicCAIs(sKey), TCacheableAktenInfo)
                    End If
                End SyncLock
                Return result
            End Function

            ''' <summary>
            ''' Das geöffnete Akten-Dokument
            ''' </summary>
            Public Property TheInfoDoc As DMSDocumentFields = Nothing
            ''' <summary>
            ''' Pool
            ''' </summary>
            Public Property sPoolPath As String = String.Empty
            ''' <summary>
            ''' Akte formatiert
            ''' </summary>
            Public Property sAkte As String = String.Empty
            ''' <summary>
            ''' Key der CacheItems = Akte + Pool
            ''' </summary>
            Public ReadOnly Property sKey As String
                Get
                    ' Equal to ToKey for the Aktennummer passed to the constructor. For an invalid
                    ' or Nothing Aktennummer both parts stay empty, so the key is the empty
                    ' concatenation.
                    Return sAkte & sPoolPath
                End Get
            End Property

            Public Property UseNewFS2022 As Boolean = False
            Public Property IsOutsourced As Boolean = False
            Public Property OutsourcedFilesChecked As Boolean = False

            Public Sub New(AktenNr As Aktennummer)
                ' Pool and Akte are taken only from a valid Aktennummer. Otherwise the instance
                ' keeps its empty defaults and no exception is raised.
                If AktenNr IsNot Nothing AndAlso AktenNr.IsValid Then
                    sPoolPath = AktenNr.PoolPath
                    sAkte = AktenNr.Akte
                End If
            End Sub

            ''' <summary>
            ''' Copies the cached state from another instance. OutsourcedFilesChecked is not copied,
            ''' so the target keeps its own value of that flag. The info document is shared by
            ''' reference, not duplicated.
            ''' </summary>
            Public Sub Copy(cai As TCacheableAktenInfo)
                TheInfoDoc = cai.TheInfoDoc
                sPoolPath = cai.sPoolPath
                sAkte = cai.sAkte
                UseNewFS2022 = cai.UseNewFS2022
                IsOutsourced = cai.IsOutsourced
            End Sub

        End Class

        Private Class cryptJob
            Public Property Document As DMSDocumentFields
            Public Property FileToCrypt As String
            Public Property ArchiveFile As String
        End Class

        Partial Friend Class ReaderEventArgs
            Inherits ProgressEventArgs
        End Class

#End Region

        ''' <summary>
        ''' Diese Funktion liefert einen Security-Token, der Administrative-Security Eigenschaften wie Admin Login und Admin-Password enthält. Der Inhalt ist je nach
        ''' Implementierung variabel.
        ''' </summary>
        ''' <returns>Gibt einen für das jeweilig aktuelle Rechenzentrum vollständigen Security-Token zurück</returns>
        Friend Overrides Function GetDefaultAdminSecurityToken() As Object
            ' Returns a connection-string fragment for administrative access. With Windows
            ' authentication it requests integrated SSPI security. Otherwise it builds Password
            ' and User ID from the workstation's sa settings in RARuntime.
            If m_bWindowsAuth = True Then
                Return "Integrated Security=SSPI;Persist Security Info=False"
            Else
                Return String.Format("Password={0};Persist Security Info=True;User ID={1};", RARuntime.Instance.RAPlatz.sSQL_sa_PWD, RARuntime.Instance.RAPlatz.sSQL_sa_Name)
            End If
        End Function

        ''' <summary>
        ''' Diese Funktion liefert einen Security-Token, der die user-spezifischen Security-Eigenschaften wie Username und Passwort enthält. Der Inhalt ist je nach Implemierung
        '''   variabel
        ''' </summary>
        ''' <returns>Gibt einen für das jeweilige aktuelle Rechenzentrum vollständigen Security-Token zurück</returns>
        Friend Overrides Function GetDefaultSecurityToken() As Object
            ' User-level counterpart of the admin token. It takes the ordinary SQL Server user
            ' name and password from RARuntime instead of the sa entries.
            If m_bWindowsAuth = True Then
                Return "Integrated Security=SSPI;Persist Security Info=False;"
            Else
                Return String.Format("Password={0};Persist Security Info=True;User ID={1};", RARuntime.Instance.RAPlatz.sSQLServerPWD, RARuntime.Instance.RAPlatz.sSQLServerBenutzer)
            End If
        End Function

        Protected Overridable ReadOnly Property ColumnProperties As Dictionary(Of String, TableColumnProperties)
            Get
                ' Exposes the per-table column metadata dictionary. The property is Overridable,
                ' so a subclass can supply its own dictionary.
                Return _TableColumnProperties
            End Get
        End Property

        ''' <summary>
        '''Ermittelt alle Archivdokumente im Zeitraum von-bis
        '''per Verfügungserstelldatum
        ''' </summary>
        Friend Overrides Function QueryDocumentsByDocVerfCreationDates(verfCreationDateStart As Date, verfCreationDateEnd As Date, vTypes() As DMSDocumentVefuegungFields.EnumType, isVerfCompleted As Boolean?, UserIDFrom As Integer?, UserIDTo As Integer?, Retlist As DMSDocumentListBase) As Integer
            ' Finds archive documents through their Verfügungen, using an inner query on
            ' tblElo_Verfuegt inside an outer IN clause. Every optional filter adds both a SQL
            ' fragment and its parameter to the same command. UserIDTo must have a value, because
            ' .Value is read without a check and throws if it is Nothing.
            Tracer.funcIn("From {0} To {1} isCompleted={2}")
            Try
                Dim bDoIncludeDeleted = Modeflags.HasFlag(DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs)
                Dim bIgnorePool = Modeflags.HasFlag(DMSDocumentDataSourceBase.ModeFlagsEnum.IgnorePool)
                Using conreadOnly As IConnectionCreator = CreatConnectionCreator()
                    Using cmd As System.Data.Common.DbCommand = conreadOnly.CreateCommand()
                        ' The bounds form a half-open range, Erstellt >= @Von and < @Bis. A start
                        ' at midnight and an end at the following midnight therefore covers
                        ' exactly one day, and the end instant itself is excluded.
                        AddNewParameter(cmd.Parameters, "@Von", DbType.DateTime, -1, ParameterDirection.Input, "",
                                        DataRowVersion.Default, ConvertDateForCommandParameter(verfCreationDateStart))
                        AddNewParameter(cmd.Parameters, "@Bis", DbType.DateTime, -1, ParameterDirection.Input,
                                        "", DataRowVersion.Default, ConvertDateForCommandParameter(verfCreationDateEnd))

                        Dim sSelectSql1 As String = " SELECT DISTINCT
                                                        [tblElo_Verfuegt].[DokumentID]
                                                        FROM [tblElo_AktenArchiv], [tblElo_Verfuegt] 
                                                        WHERE [tblElo_AktenArchiv].[Nr] = [tblElo_Verfuegt].[DokumentID]
                                                        AND [tblElo_Verfuegt].[Erstellt] >=@Von
                                                        AND [tblElo_Verfuegt].[Erstellt]<@Bis"

                        If UserIDFrom.HasValue Then
                            sSelectSql1 &= " AND [tblElo_Verfuegt].[VonBenutzer] = @UserIDFrom"
                            AddParameter(cmd, "@UserIDFrom", UserIDFrom.Value)
                        End If

                        ' A type filter is added only when vTypes is given and leaves out at least
                        ' one of the known _VerfTypes. Passing all types, or Nothing, adds no
                        ' Dateiname or Art condition.
                        If vTypes IsNot Nothing AndAlso _VerfTypes.Except(vTypes.Distinct).Any Then
                            ' A single All entry keeps rows whose Dateiname starts with '?' or
                            ' whose Art equals -499. Otherwise, if Postkorb is not requested, only
                            ' rows that fail both of these tests together are excluded.
                            If vTypes.Length = 1 AndAlso vTypes(0) = DMSDocumentVefuegungFields.EnumType.All Then
                                sSelectSql1 &= String.Format(" And (([tblElo_Verfuegt].[Dateiname] Like '?'+ '%') OR (Art={0}))", -499)

                            ElseIf Not vTypes.Any(Function(item) item = DMSDocumentVefuegungFields.EnumType.Postkorb) Then
                                sSelectSql1 &= String.Format(" And (([tblElo_Verfuegt].[Dateiname] Not Like '?'+ '%') OR (Art<>{0}))", -499)
                            End If
                        End If

                        ' Art matches the target user number with either sign. For UserIDTo = 7,
                        ' rows with Art 7 or -7 qualify.
                        sSelectSql1 &= " AND [tblElo_Verfuegt].[Art] IN(-@UserIDTo, @UserIDTo)"
                        AddParameter(cmd, "@UserIDTo", UserIDTo.Value)

                        ' The pool filter uses this source's sPool unless the IgnorePool mode flag
                        ' is set. Deleted documents, those with negative Quelle, are excluded
                        ' unless IncludeDeletedDocs is set.
                        If Not bIgnorePool Then
                            sSelectSql1 &= " AND ([tblElo_AktenArchiv].[Pool]=@Pool)"
                            AddNewParameter(cmd.Parameters, "@Pool", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, sPool)
                        End If

                        If Not bDoIncludeDeleted Then
                            sSelectSql1 &= " AND [tblElo_AktenArchiv].[Quelle]>=0"
                        End If

                        ' The inner query is embedded as text, so its parameters stay valid in the
                        ' single outer command. DISTINCT in the inner query together with IN
                        ' yields each archive row once, even with several matching Verfügungen.
                        Dim sSelectSql2 As String = String.Format("SELECT 
                                            [tblElo_AktenArchiv].[Nr]
                                            ,[AktenNr]
                                            ,[Jahrgang]
                                            ,[Empfaenger]
                                            ,[Bemerkung]
                                            ,[Sachbearb]
                                            ,[Diktat]
                                            ,[tblElo_AktenArchiv].[Dateiname]
                                            ,[OrgDatei]
                                            ,[Rubrik]
                                            ,[Schlagwort]
                                            ,[Pool]
                                            ,[Benutzer]
                                            ,[Quelle]
                                            ,[Status]
                                            ,[BetreffNr]
                                            ,[Version]
                                            ,[Geaendert]
                                            ,[DateiDruck]
                                            ,[NotizBenutzer]
                                            ,[BenPostfach]
                                            ,[ArchivID]
                                            ,[VerfuegID]
                                            ,[WDM_XML]
                                            ,[VText]
                                            ,[UAkte]
                                            ,[WebAkte]
                                            ,[EinfDatum]
                                            ,[IDNode]
                                            ,[UrQuell]
                                            ,[DDNr]
                                            ,[ParentDoc]
                                    FROM [tblElo_AktenArchiv]        
                                    WHERE [tblElo_AktenArchiv].[NR] IN ({0})", sSelectSql1)

                        cmd.CommandText = sSelectSql2
                        cmd.CommandType = CommandType.Text
                        tblElo_Aktenarchiv_GetData(cmd, Retlist)

                        ' The result is the list's count after tblElo_Aktenarchiv_GetData has
                        ' filled it, not a separate COUNT query.
                        Return Retlist.Count
                    End Using
                End Using
            Finally
                Tracer.funcOut("From {0} To {1} isCompleted={2}")
            End Try
        End Function


        Public Overrides Sub ResetFulltext()
            ' Removes the full-text index marker and progress files from the archive's data
            ' subdirectory. A history line is then written and the base reset is run.
            Dim sPath As String = IO.Path.Combine(DMSArchivPath, DataArchivRelativeSubDir)
            Dim sDelFiles() = {"ftidxstart", "ftdefectindicator.restart", "ftdefectindicator", "ftdefectindicator.pause", "vtmaxrecord.txt", "currentrecord.txt", "lastrecord.txt"}
            For Each sDelFile In sDelFiles
                Global.galvolin.common.out.General.FileSystem.KillFile(IO.Path.Combine(sPath, sDelFile), False)
            Next
            'now create a textfile to siplay, that fulltext was resetet
            Try
                Dim sFileName As String = IO.Path.Combine(sPath, "VT-ResetHistory.txt")
                Dim sHistoryInfo As String = String.Format("{0}: Fulltext resetet because not used, done on {1} by RAM-User: {2}" & vbNewLine, DateTime.Now, Environment.MachineName, RARuntime.Instance.RABenutzer.lNummer)
                IO.File.AppendAllText(sFileName, sHistoryInfo)
            Catch ex As Exception
                Tracer.logErr(ex)
            End Try

            MyBase.ResetFulltext()
        End Sub

        ''' <summary>
        ''' Builds a SELECT prefix with optional DISTINCT and SQL Server's TOP. For example, top = 5
        ''' with distinct and "Nr FROM t" gives "SELECT DISTINCT TOP 5 Nr FROM t". A top of zero or
        ''' less omits TOP. Because the method is Overridable, a subclass can emit a different limit
        ''' syntax.
        ''' </summary>
        Protected Overridable Function getSelectWith_TOP_Clause(ByVal sqlTextAfterSelect As String, top As Integer, Optional distinct As Boolean = False) As String
            Dim sb = New StringBuilder("SELECT ")
            If distinct Then sb.Append("DISTINCT ")
            If top > 0 Then
                sb.Append(String.Format("TOP {0} ", top))
            End If
            sb.Append(sqlTextAfterSelect)
            Return sb.ToString
        End Function

        Public Overrides ReadOnly Property SupportsVertrauensStellung As Boolean
            Get
                ' True only when the VSX parameter is active and the conversion-stand check for
                ' KS_7_0_22_22 succeeds. Otherwise the check is skipped and False is returned.
                Return If(DMSData.Aktennummer.IsVSXParamActive, RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.KS_7_0_22_22), False)
            End Get
        End Property

        Friend Overrides Function HasCaseFilesAnyDocWithVertrauensstellung(cAkte As Aktennummer) As Boolean
            Tracer.funcIn()
            Try
                ' '@%' is a literal LIKE pattern, not a parameter, and matches Sachbearb values
                ' that start with '@'. QUELLE>-1 leaves out deleted documents. The pool is matched
                ' in its short form from Main.GetShortPool.
                Dim sSelectSql As String =
                                   "SELECT TOP 1 Nr FROM tblElo_Aktenarchiv WHERE (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte) AND (Pool=@Pool) AND (QUELLE>-1) AND Sachbearb like '@%';"
                Using conreadOnly As IConnectionCreator = CreatConnectionCreator()
                    Using cmd As System.Data.Common.DbCommand = conreadOnly.CreateCommand()
                        With cmd
                            .Parameters.Clear()
                            AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                            AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                            AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                            AddNewParameter(cmd.Parameters, "@Pool", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, Main.GetShortPool(cAkte.PoolPath))
                            .CommandText = sSelectSql
                            .CommandType = CommandType.Text
                            ' When no row matches, ExecuteScalar returns Nothing, which CInt
                            ' converts to 0, so the result is False. A found row counts only if
                            ' its Nr is positive.
                            Return CInt(cmd.ExecuteScalar) > 0
                        End With
                    End Using
                End Using
            Finally
                Tracer.funcOut()
            End Try

        End Function

        Friend Overrides Function QueryDocsWithVertrauensstellung(cAkte As Aktennummer) As List(Of DMSDocumentFields)
            Tracer.funcIn("Akte: {0}", cAkte.Akte)
            Try
                ' Same case-file filter as HasCaseFilesAnyDocWithVertrauensstellung, but it loads
                ' all columns of every matching document instead of testing for one.
                Dim sSelectSql As String =
                                   "SELECT * FROM tblElo_Aktenarchiv WHERE (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte) AND (Pool=@Pool) AND (QUELLE>-1) AND Sachbearb like '@%';"
                Using conreadOnly As IConnectionCreator = CreatConnectionCreator()
                    Using cmd As System.Data.Common.DbCommand = conreadOnly.CreateCommand()
                        With cmd
                            .Parameters.Clear()
                            AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                            AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                            AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                            AddNewParameter(cmd.Parameters, "@Pool", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, Main.GetShortPool(cAkte.PoolPath))
                            .CommandText = sSelectSql
                            .CommandType = CommandType.Text
                            ' ToList is taken inside the Using block, so the returned List is
                            ' built before liste is disposed.
                            Using liste = New DMSDocumentList(Me)
                                tblElo_Aktenarchiv_GetData(cmd, liste)
                                Tracer.logInfo("Akte: {0}, VSX Count: {1}", cAkte.Akte, liste.Count)
                                Return liste.ToList
                            End Using
                        End With
                    End Using
                End Using
            Finally
                Tracer.funcOut("Akte: {0}", cAkte.Akte)
            End Try

        End Function

    End Class

End Namespace
