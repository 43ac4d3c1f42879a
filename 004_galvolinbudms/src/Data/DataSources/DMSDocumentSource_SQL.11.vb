' Counts and loads document rows from the tblElo_Aktenarchiv table for this SQL-based document
' source, and supplies full-text indexing support for it. Each query method builds its WHERE
' clause step by step as text. A hasCondition flag decides whether the next filter needs a leading
' AND, and every value travels as a command parameter. ModeFlags on the instance decide whether
' the pool filter applies and whether negative QUELLE rows are included. Loading queries hand the
' prepared command to tblElo_Aktenarchiv_GetData, which fills the caller's list, and then return
' the list's count. The full-text members lazily create and cache the engine and the detected
' engine kind.
Option Explicit On
Option Infer Off

Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Linq
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports talrevik.business.documentmanager.Interfaces
Imports talrevik.central.common.contracts.types.dms
Imports talrevik.central.global.definitions
Imports talrevik.business.documentmanager
Imports talrevik.central.generic.output
Imports talrevik.central.routines
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace Data.DataSources

   Partial Friend Class DMSDocumentSource_SQL
      Inherits DMSDocumentDataSourceBase
      Implements galvolin.bu.dms.Data.Protocol.IProtocolEvents
      Implements IDataSourceVB6Bridge
      Implements IAkteChangeInfo

#Region "Declarations"
#End Region

#Region "Query Member"

      Public Overrides Function QueryDocumentCount(ByVal DMSModes As DMSModes?, ByVal cAkte As Aktennummer) As Long
         Dim n As Long = 0

         Tracer.funcIn()
         Try
            Using oConDB As IConnectionCreator = Me.CreatConnectionCreator
               Using cmd As DbCommand = oConDB.CreateCommand

                  ' Bitmask tests: a flag counts as set only when its bits are all present in
                  ' Modeflags.
                  Dim isIncludeDeleted As Boolean = (Me.Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                  Dim ignorePool As Boolean = (Me.Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                  Dim hasCondition As Boolean = False
                  Dim sSQL As String
                  ' Without the pool filter the statement ends in a bare WHERE, so the next filter
                  ' must be added without a leading AND. hasCondition tracks which form to use.
                  If ignorePool Then
                     Tracer.logInfo("Datenpool should be ignored...")
                     sSQL = "SELECT Count(Nr) AS Anzahl FROM tblElo_Aktenarchiv WHERE"
                     hasCondition = False
                  Else
                     sSQL = "SELECT Count(Nr) AS Anzahl FROM tblElo_Aktenarchiv WHERE (Pool=@Pool)"
                     hasCondition = True
                  End If

                  ' QUELLE
                  If Not isIncludeDeleted Then
                     If hasCondition Then
                        sSQL &= " AND (QUELLE>-1)"
                     Else
                        sSQL &= " (QUELLE>-1)"
                        hasCondition = True
                     End If
                  Else
                     Tracer.logInfo("Counte all including deleted Documents...")
                  End If

                  With cmd
                     .Parameters.Clear()

                     ' A given Akte overrides the instance pool with the short pool derived from
                     ' the Akte's own pool path.
                     Dim sPoolToUse As String = sPool
                     If cAkte IsNot Nothing Then
                        sPoolToUse = Main.GetShortPool(DatPath, cAkte.PoolPath)
                     End If

                     If Not ignorePool Then
                        AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, sPoolToUse)
                     End If

                     If cAkte IsNot Nothing Then
                        Tracer.logInfo("Akte: {0}", cAkte.Akte)
                        If hasCondition Then
                           sSQL &= " AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)"
                        Else
                           sSQL &= " (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)"
                           hasCondition = True
                        End If
                        AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                        AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                        AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                     End If

                     ' A mode value of 0 means no mode filter. Otherwise the modes are mapped to
                     ' data-source QUELLE codes and added as an IN list. This only happens when an
                     ' earlier condition already exists.
                     If DMSModes IsNot Nothing AndAlso DMSModes.HasValue Then
                        If Not DMSModes.Value.Equals(CType(0, DMSModes)) Then
                           Tracer.logInfo("DMSModes: {0}", DMSModes.ToString)
                           If hasCondition Then
                              If hasCondition Then
                                 sSQL &= " AND"
                              End If
                              Dim lQuellen As IEnumerable(Of Integer) = MapQuelleToDataSourceQuelle(DMSDocumentFields.GetDMSModeQuelleList(DMSModes.Value)).Select(Function(item) CInt(item))
                              sSQL = addINConditionFor(Of Integer)(mcs_DSProp_Quelle, DbType.Int16, lQuellen, sSQL, cmd)
                           End If
                        End If
                     End If

                     sSQL &= ";"
                     .CommandText = sSQL
                     .CommandType = CommandType.Text
                     .CommandTimeout = Main.Settings.iCommandTimeout

                     ' ExecuteScalar returns the single Anzahl value. CLng converts it to the Long
                     ' result.
                     n = CLng(.ExecuteScalar())
                  End With
               End Using
            End Using
         Catch ex As Exception
            Tracer.logErr(ex)
         Finally
            Tracer.funcOut("DocumentCount: {0}", n)
         End Try
         Return n
      End Function

      ''' <summary>
      ''' Parameterless overload. It counts every row that passes the shared pool and QUELLE filters
      ''' from _AddPoolAndQuelle. The "(1=1)" gives that helper a condition to append to.
      ''' </summary>
      Public Overrides Function QueryDocumentCount() As Long
         Dim nRecs As Long = 0

         Tracer.funcIn()
         Using oConDB As IConnectionCreator = Me.CreatConnectionCreator
            Try
               Using cmd As DbCommand = oConDB.CreateCommand
                  With cmd
                     Dim sSQL As String = String.Format("SELECT Count(Nr) AS Anzahl FROM tblElo_AktenArchiv WHERE (1=1)")
                     sSQL = _AddPoolAndQuelle(cmd, sSQL)

                     sSQL &= ";"
                     .CommandText = sSQL
                     .CommandType = CommandType.Text

                     ' A failure while executing returns 0 at once, so the closing funcOut trace
                     ' is skipped on that path.
                     Try
                        nRecs = CLng(.ExecuteScalar())
                     Catch ex As Exception
                        Return 0
                     End Try
                  End With
               End Using
            Catch ex As Exception
               Tracer.logErr(ex)
            End Try
         End Using

         Tracer.funcOut("DocumentCount: {0}", nRecs)
         Return nRecs
      End Function

      ''' <summary>
      ''' Loads documents that match the optional modes, Akte and file names into RetList and
      ''' returns RetList.Count. Exceptions are not caught here; they propagate after the closing
      ''' trace.
      ''' </summary>
      Friend Overrides Function QueryDocuments(ByVal DMSModes As DMSModes?, ByVal cAkte As Aktennummer, ByVal files() As String, ByVal firstCount As Integer, ByVal RetList As DMSDocumentListBase) As Integer

         oTrace.Trace(XPtraceSysDebug.Level1, "QueryDocuments", "by DMSModes,Akte,sDateiname")
         Try
            Using oConDB As IConnectionCreator = Me.CreatConnectionCreator
               Using cmd As DbCommand = oConDB.CreateCommand
                  Dim isIncludeDeleted As Boolean = (Me.Modeflags And ModeFlagsEnum.IncludeDeletedDocs) = ModeFlagsEnum.IncludeDeletedDocs
                  Dim ignorePool As Boolean = (Me.Modeflags And ModeFlagsEnum.IgnorePool) = ModeFlagsEnum.IgnorePool

                  Dim hasCondition As Boolean = False
                  Dim sSQL As String = ""
                  If ignorePool Then
                     ' firstCount > 0 inserts a TOP clause. For example, 10 gives "SELECT TOP 10 *
                     ' ...". With 0 or less, the statement carries no limit and returns all
                     ' matches.
                     sSQL = String.Format("SELECT {0} * FROM tblElo_Aktenarchiv WHERE", If(firstCount > 0, "TOP " & firstCount, ""))
                     hasCondition = False
                  Else
                     sSQL = String.Format("SELECT {0} * FROM tblElo_Aktenarchiv WHERE (Pool=@Pool)", If(firstCount > 0, "TOP " & firstCount, ""))
                     hasCondition = True
                  End If

                  ' QUELLE
                  If Not isIncludeDeleted Then
                     If hasCondition Then
                        sSQL &= " AND (QUELLE>-1)"
                     Else
                        sSQL &= " (QUELLE>-1)"
                        hasCondition = True
                     End If
                  End If

                  With cmd
                     .Parameters.Clear()

                     Dim sPoolToUse As String = sPool
                     If cAkte IsNot Nothing Then
                        sPoolToUse = Main.GetShortPool(DatPath, cAkte.PoolPath)
                     End If

                     If Not ignorePool Then
                        AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, sPoolToUse)
                     End If

                     If cAkte IsNot Nothing Then
                        If hasCondition Then
                           sSQL &= " AND (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)"
                        Else
                           sSQL &= " (AktenNr=@AktenNr) AND (Jahrgang=@Jahrgang) AND (UAkte=@UAkte)"
                           hasCondition = True
                        End If
                        AddNewParameter(.Parameters, "@AktenNr", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, cAkte.Nummer)
                        AddNewParameter(.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, cAkte.Jahrgang2)
                        AddNewParameter(.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, cAkte.UnterAkte)
                     End If

                     ' The file filter is used only when the array's first entry is non-empty.
                     ' Each name is reduced through GetVersioningRootFile and GetFilePath before
                     ' matching. ToArray materializes the mapped names once, so both IN lists
                     ' reuse the same values.
                     If files IsNot Nothing AndAlso files.Length > 0 AndAlso Not String.IsNullOrEmpty(files(0)) Then
                        If hasCondition Then
                           sSQL &= " AND"
                        End If
                        ' The outer parenthesis groups the Dateiname IN list with the optional
                        ' DateiDruck IN list. The preview-file OR alternative therefore cannot
                        ' escape the surrounding AND conditions.
                        sSQL &= " ("
                        Dim lValues As IEnumerable(Of String) = files.Select(Function(f) GetFilePath(GetVersioningRootFile(f), "")).ToArray
                        sSQL = addINConditionFor(Of String)("Dateiname", DbType.String, lValues, sSQL, cmd)

                        If (Me.Modeflags And ModeFlagsEnum.IncludePreviewFile) = ModeFlagsEnum.IncludePreviewFile Then
                           sSQL &= " OR"
                           ' Parameter names derive from the field name, so @DateiDruck0 and
                           ' @Dateiname0 do not collide even though both lists carry the same
                           ' values.
                           sSQL = addINConditionFor(Of String)("DateiDruck", DbType.String, lValues, sSQL, cmd)
                        End If
                        sSQL &= " )"
                        hasCondition = True
                     End If

                     If DMSModes IsNot Nothing AndAlso DMSModes.HasValue Then
                        If Not DMSModes.Value.Equals(CType(0, DMSModes)) Then
                           If hasCondition Then
                              If hasCondition Then
                                 sSQL &= " AND"
                              End If
                              Dim lQuellen As IEnumerable(Of Integer) = MapQuelleToDataSourceQuelle(DMSDocumentFields.GetDMSModeQuelleList(DMSModes.Value)).Select(Function(item) CInt(item))
                              sSQL = addINConditionFor(Of Integer)(mcs_DSProp_Quelle, DbType.Int16, lQuellen, sSQL, cmd)
                           End If
                        End If
                     End If

                     ' When a TOP limit is set, rows are sorted by Geaendert descending, so the
                     ' limit keeps the most recently changed documents.
                     If firstCount > 0 Then
                        sSQL &= " ORDER BY Geaendert DESC"
                     End If
                     sSQL &= ";"
                     .CommandText = sSQL
                     .CommandType = CommandType.Text

                     ' For a non-zero mode, GetData also receives a DMSModesFilter built from this
                     ' instance and the mode value. Otherwise it receives the command and list
                     ' only.
                     If DMSModes IsNot Nothing AndAlso DMSModes.HasValue Then
                        If Not DMSModes.Value.Equals(CType(0, DMSModes)) Then
                           tblElo_Aktenarchiv_GetData(cmd, New DMSModesFilter(Me, DMSModes.Value), RetList)
                        Else
                           tblElo_Aktenarchiv_GetData(cmd, RetList)
                        End If
                     Else
                        tblElo_Aktenarchiv_GetData(cmd, RetList)
                     End If

                     Return RetList.Count
                  End With
               End Using
            End Using
         Finally
            oTrace.Trace(XPtraceSysDebug.Level2, "QueryDocuments", "by DMSModes,Akte,sDateiname")
         End Try

      End Function

      ''' <summary>
      ''' Loads all documents of one file year, subject to the shared pool and QUELLE filters.
      ''' </summary>
      Friend Overrides Function QueryDocumentsAJG(ByVal iJahrgang As Integer, ByVal RetList As DMSDocumentListBase) As Integer
         oTrace.Trace(XPtraceSysDebug.Level1, "QueryDocumentsAJG", "Aktenjahrgang: " & iJahrgang.ToString)
         Try
            Using oConDB As IConnectionCreator = Me.CreatConnectionCreator
               Using cmd As DbCommand = oConDB.CreateCommand
                  ' Only the last two digits are stored, so 2023 is queried as 23. Because the
                  ' parameter itself is reassigned, the closing trace also logs 23.
                  iJahrgang = iJahrgang Mod 100
                  Dim sSQL As String = "SELECT * FROM tblElo_Aktenarchiv WHERE (Jahrgang=@Jahrgang)"
                  AddNewParameter(cmd.Parameters, "@Jahrgang", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, iJahrgang)
                  sSQL = _AddPoolAndQuelle(cmd, sSQL)

                  sSQL &= ";"
                  cmd.CommandText = sSQL
                  cmd.CommandType = CommandType.Text

                  tblElo_Aktenarchiv_GetData(cmd, RetList)
                  Return RetList.Count
               End Using
            End Using
         Finally
            oTrace.Trace(XPtraceSysDebug.Level2, "QueryDocumentsAJG", "Aktenjahrgang: " & iJahrgang.ToString)
         End Try
      End Function

      ''' <summary>
      ''' Loads the attachments of a document: rows in the same Akte and folder whose ParentDoc is
      ''' the document's record ID.
      ''' </summary>
      Friend Overrides Function QueryDocumentsAttachmentOf(ByVal dmsDoc As DMSDocumentFields, ByVal RetList As DMSDocumentListBase) As Integer
         oTrace.Trace(XPtraceSysDebug.Level1, "QueryDocumentsAttachmentOf", "DSNr: " & dmsDoc.RecordID.ToString)
         Try
            ' A record ID of 0 returns 0 without touching the database or RetList.
            If dmsDoc.RecordID = 0 Then Return 0

            Using oConDB As IConnectionCreator = Me.CreatConnectionCreator
               Using cmd As DbCommand = oConDB.CreateCommand
                  Dim sSQL As String = "SELECT * FROM tblElo_Aktenarchiv WHERE(AktenNr=@AktenNrOnly) AND (Jahrgang=@JG2) AND (UAkte=@UAkte) AND (ParentDoc=@ParentDocID) AND (IDNode=@OrdnerID)"
                  AddNewParameter(cmd.Parameters, "@AktenNrOnly", DbType.Int32, 0, ParameterDirection.Input, "AktenNr", DataRowVersion.Original, dmsDoc.Akte.Nummer)
                  AddNewParameter(cmd.Parameters, "@JG2", DbType.Int16, 0, ParameterDirection.Input, "Jahrgang", DataRowVersion.Original, dmsDoc.Akte.Jahrgang2)
                  AddNewParameter(cmd.Parameters, "@UAkte", DbType.Int32, 0, ParameterDirection.Input, "UAkte", DataRowVersion.Original, CInt(dmsDoc.Akte.UnterAkte))
                  AddNewParameter(cmd.Parameters, "@ParentDocID", DbType.Int32, 0, ParameterDirection.Input, "ParentDoc", DataRowVersion.Original, dmsDoc.RecordID)
                  ' The folder ID is converted with RAToInteger, with 0 passed as its argument,
                  ' before being bound to IDNode.
                  AddNewParameter(cmd.Parameters, "@OrdnerID", DbType.Int32, 0, ParameterDirection.Input, "IDNode", DataRowVersion.Original, dmsDoc.OrdnerID.RAToInteger(0))
                  sSQL = _AddPoolAndQuelle(cmd, sSQL)

                  sSQL &= ";"
                  cmd.CommandText = sSQL
                  cmd.CommandType = CommandType.Text

                  tblElo_Aktenarchiv_GetData(cmd, RetList)
                  Return RetList.Count
               End Using
            End Using
         Finally
            oTrace.Trace(XPtraceSysDebug.Level2, "QueryDocumentsAttachmentOf", "DSNr: " & dmsDoc.RecordID.ToString)
         End Try
      End Function

      ''' <summary>
      ''' Alle gelöschten Dokumente abfragen (mit Pool-Filter und limitiert auf maximale Anzahl)
      ''' </summary>
      ''' <param name="firstCount">Ermittle Top + wieviele Dokumente? => 0 um alle zu finden!</param>
      ''' <param name="RetList">Rückgabeliste mit oder ohne Anzahllimitierung</param>
      ''' <returns>Anzahl der gelöschten Dokumente, die durch firstCount limitiert ist!</returns>
      Friend Overrides Function QueryDeletedDocuments(ByVal firstCount As Integer, ByVal RetList As DMSDocumentListBase) As Integer
         oTrace.Trace(XPtraceSysDebug.Level1, "QueryDeletedDocuments")
         Try
            Using oConDB As IConnectionCreator = Me.CreatConnectionCreator
               Using cmd As DbCommand = oConDB.CreateCommand
                  ' Uses the instance pool directly and ignores the pool and deleted-document
                  ' ModeFlags. Only rows with a negative QUELLE outside the listed codes qualify.
                  ' No ORDER BY is added, so which rows TOP keeps is up to the server.
                  Dim sSQL As String = String.Format("SELECT {0} * FROM tblElo_Aktenarchiv WHERE (QUELLE<0) AND NOT Quelle IN (-4711, -1, -4, -36) AND (Pool=@Pool)",
                                                     If(firstCount > 0, "TOP " & firstCount, ""))

                  With cmd
                     .Parameters.Clear()
                     AddNewParameter(.Parameters, "@Pool", DbType.String, 50, ParameterDirection.Input, "Pool", DataRowVersion.Original, Me.sPool)

                     sSQL &= ";"
                     .CommandText = sSQL
                     .CommandType = CommandType.Text

                     tblElo_Aktenarchiv_GetData(cmd, RetList)

                  End With
                  Return RetList.Count
               End Using
            End Using
         Finally
            oTrace.Trace(XPtraceSysDebug.Level2, "QueryDeletedDocuments")
         End Try
      End Function

      Private Function addINConditionFor(Of T)(ByVal sFieldname As String, dbValueType As DbType, arrValues As IEnumerable(Of T), ByVal sSQLIn As String, ByVal cmd As DbCommand) As String
         Dim oCondition As String = sSQLIn
         Dim bValid As Boolean = False
         Dim sParamName As String
         If arrValues IsNot Nothing AndAlso arrValues.Count > 0 Then
            Dim n As Integer = 0
            For Each fileItem As T In arrValues
               ' Nothing entries are skipped without advancing n, so the parameter suffixes stay
               ' consecutive.
               If fileItem Is Nothing Then Continue For
               If Not bValid Then
                  oCondition &= " (" & sFieldname & " IN ("
               End If
               sParamName = String.Format("@{0}{1}", sFieldname, n)
               oCondition &= (sParamName & ",")
               ' Every value is bound as its string form passed through GetFilePath with size 255,
               ' for Integer lists as well as file names.
               AddNewParameter(cmd.Parameters, sParamName, dbValueType, 255, ParameterDirection.Input, "", DataRowVersion.Original, GetFilePath(fileItem.ToString, ""))
               n += 1
               bValid = True
            Next
            If bValid Then
               ' Drops the trailing comma left after the last parameter name before the two
               ' closing parentheses are added.
               If oCondition.EndsWith(",") Then
                  oCondition = oCondition.RALeft(oCondition.Length - 1)
               End If
               oCondition &= "))"
            End If
         End If
         Return oCondition
      End Function

#End Region

#Region "Volltext"
      ''' <summary>
      ''' Creates the engine on first read from the active full-text setting and FullTextPath, then
      ''' stores it in the base property for later reads.
      ''' </summary>
      Public Overrides Property FullTextEngine As Data.Fulltext.IFullTextEngine
         Get
            oTrace.Trace(XPtraceSysDebug.Level1, "[GET]FullTextEngine")
            Try
               If MyBase.FullTextEngine Is Nothing Then
                  MyBase.FullTextEngine = Data.Fulltext.FulltextEngineFactory.CreateInstance(AktiveVolltextSuche, FullTextPath)
                  If MyBase.FullTextEngine IsNot Nothing Then
                     ' m_bMyFulltext records that this instance created the engine, as opposed to
                     ' receiving one through the setter.
                     m_bMyFulltext = True
                  End If
               End If
            Catch ex As Exception
               Tools.ErrorMessage(ex, True)
               ' The error is rethrown only when no debugger is attached. Under a debugger the
               ' getter continues and returns whatever the base property holds, which may be
               ' Nothing.
               If Not Debugger.IsAttached Then
                  Throw
               End If
            Finally
               oTrace.Trace(XPtraceSysDebug.Level2, "[GET]FullTextEngine")
            End Try
            Return MyBase.FullTextEngine
         End Get
         Set(value As Data.Fulltext.IFullTextEngine)
            MyBase.FullTextEngine = value
         End Set
      End Property

      Private ReadOnly Property FullTextPath As String
         Get
            ' The index location is the data archive subdirectory beneath the DMS archive path.
            Return IO.Path.Combine(Me.DMSArchivPath, Me.DataArchivRelativeSubDir)
         End Get
      End Property

      ''' <summary>
      ''' Fetches up to MaxDocCount record numbers for indexing, starting from MinRecordID. Returns
      ''' Nothing if the user stops after an error, and otherwise the collected list, which is empty
      ''' if no attempt succeeded.
      ''' </summary>
      Private Function FullTextGetNextRows(ByVal MaxDocCount As Integer, ByVal MinRecordID As Integer) As List(Of Integer)
         Dim l As New List(Of Integer)

         ' The loop runs at most iCommandTimeout + 1 attempts because both bounds are inclusive. A
         ' successful attempt leaves via Exit For.
         For n As Integer = 0 To Main.Settings.iCommandTimeout  ' timeout - innerhalb Retry-Mechanismus

            Try
               Dim sDocInFKey As String = ""

               If Tools.IstInEntwicklung("#39620") Then
                  Dim iMinJahr As Integer = DMSSettings.MinFulltextIndexingYear
                  ' An optional minimum year is reduced to two digits to match Jahrgang. For
                  ' example, 2019 adds " AND (Jahrgang>=19)".
                  If iMinJahr > 0 Then
                     sDocInFKey = String.Format(" AND (Jahrgang>={0})", iMinJahr Mod 100)
                  End If
               End If

               ' A runtime setting chooses the direction. Without it, numbers above MinRecordID
               ' are taken in ascending order. With it, numbers below MinRecordID are taken in
               ' descending order, so MinRecordID then acts as an upper bound.
               If Not galvolin.common.ramain.RARuntime.Instance.RADat(283).Contains("#24782") Then
                  Using dTable As DataTable = GetDataTable(String.Format("SELECT DISTINCT Top {0} Nr FROM tblElo_AktenArchiv GROUP BY Nr HAVING (MIN(Nr)>{1}){2} ORDER BY Nr;", MaxDocCount.ToString, MinRecordID.ToString, sDocInFKey))
                     If dTable IsNot Nothing Then
                        For Each oRow As DataRow In dTable.Rows
                           l.Add(oRow.GetValue(Of Integer)("Nr", 0))
                        Next
                     End If
                  End Using

               Else

                  ' desc order by für Volltextindex das nur neuen Dokumente geholt werden alt zu Neu , StartID ist höchste vorhandene ID
                  Using dTable As DataTable = GetDataTable(String.Format("SELECT DISTINCT Top {0} Nr FROM tblElo_AktenArchiv GROUP BY Nr HAVING (MIN(Nr)<{1}){2} ORDER BY Nr DESC;", MaxDocCount.ToString, MinRecordID.ToString, sDocInFKey))
                     If dTable IsNot Nothing Then
                        For Each oRow As DataRow In dTable.Rows
                           l.Add(oRow.GetValue(Of Integer)("Nr", 0))
                        Next
                     End If
                  End Using
               End If

               Exit For ' Try succeeded!
            Catch ex As Exception
               Tools.ErrorMessage(ex, True)
               ' After each failure the caller is asked whether to stop, with 2000 passed as the
               ' argument. Stopping returns Nothing at once; otherwise the next attempt runs.
               If ExternCalls.ShouldStopCurrentOperation(2000) Then
                  Return Nothing
               Else
                  Continue For
               End If
            End Try
         Next

         Return l
      End Function


      ''' <summary>
      ''' Ermittelt die höchste vergebene Aktenarchiv-DocID.
      ''' </summary>
      ''' <returns>Index der letzten DocID.</returns>
      Private Function GetMaxDocumentsRecordID() As Integer
         ' MAX over an empty table gives a NULL row. GetValue is called with 0 as its default, and
         ' a missing table or row also falls through to 0.
         Using dTable As DataTable = GetDataTable("SELECT MAX(Nr) AS MaxNr FROM tblElo_AktenArchiv;")
            If dTable IsNot Nothing Then
               For Each oRow As DataRow In dTable.Rows
                  Return oRow.GetValue(Of Integer)("MaxNr", 0)
               Next
            End If
         End Using

         Return 0
      End Function

      ''' <summary>
      ''' SQL-Server Vollextindexing aktiv?
      ''' </summary>
      Public Overrides ReadOnly Property SupportedFulltextEngine As DMSSettings.VollTextsuche
         Get
            ' The result is cached in _SupportedFulltextEngine, where 0 means not yet determined.
            ' After the first read, the server is not queried again.
            If (_SupportedFulltextEngine = 0) Then

               Dim bInstalled As Boolean
               Using oConDB As IConnectionCreator = Me.CreatConnectionCreator
                  Using cmd As DbCommand = oConDB.CreateCommand
                     ' FULLTEXTSERVICEPROPERTY('IsFullTextInstalled') returns 1 when SQL Server's
                     ' full-text component is installed.
                     cmd.CommandText = "select FULLTEXTSERVICEPROPERTY('IsFullTextInstalled')"
                     cmd.CommandType = CommandType.Text
                     bInstalled = (CInt(cmd.ExecuteScalar) = 1)
                  End Using
               End Using

               ' SQL full-text is chosen only when a runtime setting enables it and the component
               ' is installed. Every other case falls back to Lucene.
               If (galvolin.common.ramain.RARuntime.Instance.RADat(684).Contains("#42439")) Then
                  If (bInstalled) Then
                     _SupportedFulltextEngine = DMSSettings.VollTextsuche.SQL
                  Else
                     _SupportedFulltextEngine = DMSSettings.VollTextsuche.Lucene
                  End If
               Else
                  _SupportedFulltextEngine = DMSSettings.VollTextsuche.Lucene
               End If

            End If
            Return _SupportedFulltextEngine
         End Get
      End Property
#End Region

#Region " IDisposable Support "

      ''' <summary>
      ''' On the first explicit dispose, the command collection is cleared and released and the
      ''' transaction reference is dropped. The base Dispose is called on every invocation.
      ''' </summary>
      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         If Not Me.disposedValue Then
            If disposing Then
               If m_CommandCollection IsNot Nothing Then
                  m_CommandCollection.Clear()
               End If
               m_CommandCollection = Nothing
               Me.m_Transaction = Nothing
            End If

         End If
         MyBase.Dispose(disposing)
      End Sub

#End Region

#Region "Root-Tabellen Query-Member"
#End Region


#Region "Dataset-Struktur"
      Friend Overrides ReadOnly Property Supports_FastSearch As Boolean
         Get
            ' Always reports fast search as available for this source.
            Return True
         End Get
      End Property

#End Region

   End Class

End Namespace
