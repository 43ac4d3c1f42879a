' Maintains masks and pool variables across a root database and per-pool databases. Each public
' Admin member raises error 416 outside administration mode and returns False without a licence,
' then hands off to a Friend implementation. Variable records keep the masks using them as a
' string of "<id>" tokens: GetUsedString builds it, AddNewVars writes it, and CanDeleteVar and the
' IsVarInMaske cache read it. Mask text is read from the root masks table, and on the non-SQL
' backend it is written to both the root and the pool copy under separate transactions. msDBName
' is shared state: each operation sets it to the database it is working on and clears it again in
' Finally.
Imports System.Data.Common
Imports System.IO
Imports galvolin.bu.wdm.Helper
Imports galvolin.common.ramain

Partial Public Class WDMClass

    'Wertet aus, von welcher Maske eine Pool-Variable ausgewählt ist

#Region "Masken Management"

    ''' <summary>
    ''' 修改maske
    ''' 只修改masken table, maskentext不做修改
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Globalization", "CA1303:Do not pass literals as localized parameters", MessageId:="Microsoft.VisualBasic.Information.Err.Raise(System.Int32)")>
    Public Function AdminRenameMaske(lMaskenId As Integer, sMaskenName As String, sMaskenBeschreibung As String) As Boolean
        ' Administration mode is checked before the licence, so the mode error wins; a missing
        ' licence fails silently with False.
        If Not gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminRenameMaske steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If

        If Not mbLicence Then Return False

        Return RenameMaske(lMaskenId, sMaskenName, sMaskenBeschreibung)
    End Function

    ''' <summary>
    ''' 修改maske
    ''' 只修改masken table, maskentext不做修改
    ''' </summary>
    Friend Function RenameMaske(lMaskenId As Integer, sMaskenName As String, sMaskenBeschreibung As String) As Boolean

        Try
            ' msDBName is cleared on entry and again in Finally, so no stale database name
            ' outlives the call.
            msDBName = String.Empty
            Dim lPoolId As Integer
            Using dbConnection As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                Using dbCommand As DbCommand = dbConnection.CreateCommand()
                    dbCommand.CommandType = CommandType.Text

                    ' The mask's pool id is read first because DoCommand needs it alongside the
                    ' update command.
                    dbCommand.CommandText = "SELECT [lPoolId] FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = @lMaskenId;"
                    With dbCommand
                        .AddParameter("@lMaskenId", lMaskenId)
                        ' With no matching mask, ExecuteScalar yields Nothing, which converts to 0
                        ' here.
                        lPoolId = .ExecuteScalar()


                        .CommandText = "UPDATE " & _DataProvider.TBLMASKEN & " SET sMaskenName=@sMaskenName, sMaskenBeschreibung=@sMaskenBeschreibung WHERE lMaskenId=@lMaskenId;"
                        ' The same command object is reused for the update, so the select's
                        ' parameters must be dropped; otherwise @lMaskenId would be added twice.
                        .Parameters.Clear()
                        .AddParameter("@sMaskenName", sMaskenName)
                        .AddParameter("@sMaskenBeschreibung", sMaskenBeschreibung)
                        .AddParameter("@lMaskenId", lMaskenId)

                        Dim rowsAffected As Integer = _DataProvider.DoCommand(dbCommand, False, lPoolId)

                        ' rowsAffected is tested as a Boolean, so any nonzero count refreshes
                        ' vLastWrite. An unknown id updates nothing, and True is still returned
                        ' below.
                        If rowsAffected Then vLastWrite = _DataProvider.GetLastWrite(RootDBName)
                    End With
                End Using
            End Using

            Return True
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "RenameMaske", Nothing)
        Finally
            msDBName = String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Admin entry point for syncing variables. An optional mask id of 0 means mask usage is not
    ''' recorded.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Globalization", "CA1303:Do not pass literals as literal parameters", MessageId:="Microsoft.VisualBasic.Information.Err.Raise(System.Int32)")>
    Public Function AdminAddNewVars(Optional lMaskenId As Integer = 0) As Boolean
        If Not gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminAddNewVars steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If

        If Not mbLicence Then Return False

        Return AddNewVars(lMaskenId)
    End Function

    'Einfügen der neuen oder mit neuen Einstellungen des Pool retournierten Variable
    Friend Function AddNewVars(Optional ByVal lMaskenId As Integer = 0) As Boolean
        Try
            msDBName = String.Empty
            ' CheckInit runs before Daten is read for the pool id and values.
            CheckInit()
            Dim sName As String
            msDBName = Me(Me.Daten.PoolID, 0)
            Using dbConnection As DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(Daten.PoolID), False)
                ' The helper loads every variable row of the pool database into memory and owns
                ' the transaction that every insert, delete and update below is enlisted in, up to
                ' the single commit at the end.
                Using oTrans As New _DataTableHelper(_DataProvider, dbConnection, "SELECT * FROM " & _DataProvider.TBLVARS)

                    For Each WDMDaten As WDMDatenClass In Me.Daten.Values
                        Dim sUsed As String
                        ' Virtual variables are never written to the variables table.
                        If (WDMDaten.Status And VARSTAT.VIRTUAL) = 0 Then
                            'Suche des Datensatzes des Imports
                            sName = UCase(WDMDaten.Name)
                            ' Len is used as a Boolean, so variables with an empty name are
                            ' skipped. Names are stored upper-cased, and CanDeleteVar upper-cases
                            ' when it searches.
                            If Len(sName) Then
                                ' Single quotes are doubled for the DataTable filter expression,
                                ' e.g. A'B becomes [sName] = 'A''B'.
                                Dim rowsOfVart() As DataRow = oTrans.DataTable.Select("[sName] = '" & sName.Replace("'", "''") & "'")
                                ' When no row matches, a new record is inserted; otherwise the
                                ' existing one is deleted or updated.
                                If rowsOfVart.Length = 0 Then

                                    'ohne dieses Wird Nothing "<Nothing>" eingesetzt
                                    If lMaskenId > 0 Then
                                        ' For a new variable, sUsed is just this mask's token when
                                        ' it is used, e.g. mask 7 with Used True gives "<7>", and
                                        ' empty otherwise.
                                        sUsed = GetUsedString(lMaskenId, "", WDMDaten.Used).RANoNothing()
                                    Else
                                        sUsed = ""
                                    End If

                                    Dim listOfWriteParameter As New List(Of CommandParameter)({New Helper.CommandParameter("sName", sName), New Helper.CommandParameter("sBeschreibung", WDMDaten.Beschreibung), New Helper.CommandParameter("lTyp", WDMDaten.VarTyp), New Helper.CommandParameter("sUsed", sUsed)})
                                    ' On the SQL backend the variables table carries lPoolId, so
                                    ' both the inserted values and the lookup keys below include
                                    ' it.
                                    If mbSQL Then listOfWriteParameter.Add(New Helper.CommandParameter("lPoolId", Daten.PoolID))

                                    'Einfügen einer neuen Variablen-Zeile in die Datentabelle
                                    Using oCommand As DbCommand = CommandBuilder.CreateInsertCommand(dbConnection, oTrans.Transaction, _DataProvider.TBLVARS, listOfWriteParameter)
                                        oTrans.DataTable.NewRow()
                                        oCommand.ExecuteNonQuery()
                                    End Using
                                Else
                                    ' Name, plus the pool on SQL, identifies the record for the
                                    ' delete or update command.
                                    Dim listOfFindParameter As New List(Of CommandParameter)({New Helper.CommandParameter("sName", sName)})
                                    If mbSQL Then listOfFindParameter.Add(New Helper.CommandParameter("lPoolId", Daten.PoolID))

                                    ' The DELETE status removes the stored record. Marking the
                                    ' in-memory row deleted keeps the loaded table consistent,
                                    ' while the delete command does the actual removal.
                                    If (WDMDaten.Status And VARSTAT.DELETE) = VARSTAT.DELETE Then
                                        'Soll gelöscht werden des Datensatz des Imports
                                        rowsOfVart(0).Delete()

                                        Using oCommand As DbCommand = CommandBuilder.CreateDeleteCommand(dbConnection, oTrans.Transaction, _DataProvider.TBLVARS, listOfFindParameter, "")
                                            oCommand.ExecuteNonQuery()
                                        End Using
                                    Else
                                        ' Existing records are only changed when a mask id is
                                        ' given; with 0 they are left untouched.
                                        If lMaskenId > 0 Then
                                            'Aktualisierung des Datensatzes des Imports
                                            If CInt(rowsOfVart(0)("lTyp")) <> WDMDaten.VarTyp Then rowsOfVart(0)("lTyp") = WDMDaten.VarTyp
                                            If rowsOfVart(0)("sBeschreibung").ToString <> WDMDaten.Beschreibung Then rowsOfVart(0)("sBeschreibung") = WDMDaten.Beschreibung

                                            ' Type and description come from the row after the
                                            ' comparisons above. sUsed is recomputed: e.g. stored
                                            ' "<3><7>" for mask 7 becomes "<3>" when no longer
                                            ' used and stays "<3><7>" when still used.
                                            Dim listOfWriteParameter As New List(Of CommandParameter)({New Helper.CommandParameter("sBeschreibung", rowsOfVart(0)("sBeschreibung")), New Helper.CommandParameter("lTyp", rowsOfVart(0)("lTyp")), New Helper.CommandParameter("sUsed", GetUsedString(lMaskenId, rowsOfVart(0)("sUsed").ToString, WDMDaten.Used).RANoNothing())})
                                            Using oCommand As DbCommand = CommandBuilder.CreateUpdateCommand(dbConnection, oTrans.Transaction, _DataProvider.TBLVARS, listOfWriteParameter, listOfFindParameter, "")
                                                oCommand.ExecuteNonQuery()
                                            End Using
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' The info table is stamped inside the same transaction, so it is committed
                    ' together with the variable changes.
                    _DataProvider.WriteInfoTable(dbConnection, oTrans.Transaction, Nothing, Now, Nothing)
                    oTrans.Transaction.Commit()
                End Using
            End Using
            Return True

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "AddNewVars", Nothing)
        Finally
            msDBName = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Makes the token "&lt;id&gt;" for the mask, removes every occurrence of it from the old
    ''' string, then appends it once if used. For example "&lt;7&gt;&lt;3&gt;" with id 7 and bUsed
    ''' True gives "&lt;3&gt;&lt;7&gt;". The angle brackets keep "&lt;1&gt;" from matching inside
    ''' "&lt;11&gt;".
    ''' </summary>
    Private Function GetUsedString(lMaskenId As Integer, sOldUsedString As String, bUsed As Boolean) As String
        Dim sUsedText As String = "<" & lMaskenId & ">"

        sOldUsedString = sOldUsedString.RANoNothing.Replace(sUsedText, String.Empty)

        If bUsed Then sOldUsedString = sOldUsedString & sUsedText

        Return sOldUsedString
    End Function

#End Region

    ''' <summary>
    ''' Admin entry point for the delete check, with the same mode and licence gate as the other
    ''' Admin functions.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Globalization", "CA1303:Do not pass literals as literal parameters", MessageId:="Microsoft.VisualBasic.Information.Err.Raise(System.Int32)")>
    Public Function AdminCanDeleteVar(sVarName As String, bInMaske As Boolean, Optional lMaskenId As Integer = 0) As Boolean
        If Not gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminCanDeleteVar steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If

        If Not mbLicence Then Return False

        Return CanDeleteVar(sVarName, bInMaske, lMaskenId)
    End Function

    'Testet, ob eine Variable gelöscht werden kann (nicht in einer Maske und im richtigen Pool
    Friend Function CanDeleteVar(sVarName As String, bInMaske As Boolean, Optional lMaskenId As Integer = 0) As Boolean
        Try
            Dim lMaskenAnzahl As Integer
            Dim lVartextAnzahl As Integer
            msDBName = String.Empty

            ' msDBName is set to the pool database because the supplement file search below
            ' derives its folder and pattern from it.
            Using dbConnection As DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(Daten.PoolID), False)
                msDBName = Me(Me.Daten.PoolID, 0)
                CheckInit()

                Dim bAbort As Boolean = False

                'Abfrage nach den Masken, in denen die Variable in Verwendung ist
                Dim listOfFindParameter As List(Of CommandParameter) = _CreateWhereCommandParameterList(Daten.PoolID, False)

                ' Upper-casing matches how AddNewVars stores variable names.
                listOfFindParameter.Add(New Helper.CommandParameter("sName", sVarName.ToUpper))

                Using oCommand As DbCommand = CommandBuilder.CreateSelectCommand(dbConnection, _DataProvider.TBLVARS, New String() {"sUsed"}, listOfFindParameter, 1, "", False)
                    Dim sUsed As String
                    ' With no matching record, sUsed stays empty and the mask count stays 0.
                    sUsed = oCommand.ExecuteScalar()

                    If Not String.IsNullOrEmpty(sUsed) Then
                        'Anzahl der Maskenzeichen hilft, falls es sich dabei um eigene Maske handelt
                        sUsed = GetUsedString(lMaskenId, sUsed, False)
                        ' Each token starts with "<", so counting that character counts the masks.
                        lMaskenAnzahl = sUsed.Count(Function(item) item = "<")
                    End If
                End Using

                'Abfrage der Anzahl der Datensätze, bei denen diese Variable auftritt
                listOfFindParameter = _CreateWhereCommandParameterList(Daten.PoolID, True)

                ' In the data table, variable names are stored with VARPREFIX in front, so the
                ' lookup adds it.
                listOfFindParameter.Add(New Helper.CommandParameter("sName", VARPREFIX & sVarName))

                Using oCommand As DbCommand = CommandBuilder.CreateSelectCommand(dbConnection, _DataProvider.TBLDATEN, New String() {"Count(*) as RecordCount"}, listOfFindParameter, "", False)
                    ' The builder brackets column names, which would make the aggregate invalid,
                    ' so the brackets around it are stripped again.
                    oCommand.CommandText = oCommand.CommandText.Replace("[Count(*) as RecordCount]", "Count(*) as RecordCount")
                    ' Rows whose Value is empty are not counted; a NULL Value also fails this test
                    ' in SQL.
                    oCommand.CommandText += " AND NOT [Value] LIKE ''"

                    lVartextAnzahl = oCommand.ExecuteScalar()

                    ' Supplement databases sit next to the pool file as base name, hyphen,
                    ' anything, same extension; e.g. pool.mdb gives the pattern pool-*.mdb. Each
                    ' one is queried with the same command and its count is added to the total.
                    If CanUseSupplementDBs() Then
                        Dim Pattern As String = Path.GetFileNameWithoutExtension(msDBName)
                        Pattern = Pattern & "-*" & Path.GetExtension(msDBName)
                        For Each s As String In Directory.GetFiles(Path.GetDirectoryName(msDBName), Pattern)
                            Dim res As Integer
                            Using dbConnSupplement As DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionStringFromDBName(s), False)
                                ' Only the connection is swapped; the command text and parameters
                                ' stay as built above.
                                oCommand.Connection = dbConnSupplement
                                res = oCommand.ExecuteScalar()
                            End Using
                            lVartextAnzahl += res
                        Next
                    End If


                    ' Event handlers receive both counts and whether the variable is in a mask;
                    ' bAbort is checked afterwards to decide the result.
                    RaiseEvent QueryDeleteVar(sVarName, bInMaske, lMaskenAnzahl, lVartextAnzahl, bAbort)

                    ' True only when not aborted; an abort falls through to End Function, which
                    ' returns False.
                    If Not bAbort Then
                        Return True
                    End If
                End Using

            End Using

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CanDeleteVar", Nothing)
        End Try
    End Function

#Region "MaskenText performance"

    'Wird aufgerufen, wenn die Creation des Funktionsgenerators durchgelaufen ist
    Friend Sub BeginIsVarInMaskeCheck()
        ' CheckInit runs outside the Try, so its failure is not logged here.
        CheckInit()
        Try
            Using dbConnection As DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(Daten.PoolID), False)
                Dim listOfFindParameter As List(Of CommandParameter) = _CreateWhereCommandParameterList(Daten.PoolID, False)
                Using oCommand As DbCommand = CommandBuilder.CreateSelectCommand(dbConnection, _DataProvider.TBLVARS, New String() {"sName", "sUsed"}, listOfFindParameter, "", False)
                    Using oReader As DbDataReader = oCommand.ExecuteReader()
                        ' The cache is built per pool and compares case-insensitively, so
                        ' IsVarInMaske finds names however they are cased.
                        _VarNameUsedPerPoolDictionary = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        If oReader.HasRows Then
                            Do While oReader.Read()
                                ' Add throws on a name that repeats within the pool when case is
                                ' ignored, and the exception goes to the catch below.
                                _VarNameUsedPerPoolDictionary.Add(CStr(oReader("sName")), CStr(oReader("sUsed")))
                            Loop
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "BeginIsVarInMaskeCheck", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Answers from the cache built by BeginIsVarInMaskeCheck; it must be called between Begin and
    ''' End.
    ''' </summary>
    Friend Function IsVarInMaske(sVarName As String, lMaskenId As Integer) As Boolean
        Dim bResult As Boolean = False

        ' An empty name returns False before the cache is checked, even outside a Begin/End block.
        If Not String.IsNullOrEmpty(sVarName) Then
            Dim sUsedString As String = Nothing

            If _VarNameUsedPerPoolDictionary Is Nothing Then
                Throw New TVMIsVarInMaskException("Aufruf der Funktion """ & NameOf(IsVarInMaske) & """ muss innerhalb eines """ & NameOf(BeginIsVarInMaskeCheck) & """ und """ & NameOf(EndIsVarInMaskeCheck) & """ Blocks liegen")
            End If

            If _VarNameUsedPerPoolDictionary.TryGetValue(sVarName, sUsedString) Then
                ' InStr returns 0 when the token is absent. E.g. sUsed "<3><12>" gives True for
                ' mask 12 and False for mask 1. A name missing from the cache gives False.
                bResult = (InStr(sUsedString, String.Format("<{0}>", lMaskenId)) <> 0)
            End If
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Dropping the cache makes any later IsVarInMaske call throw until Begin runs again; calling
    ''' this twice does nothing the second time.
    ''' </summary>
    Friend Sub EndIsVarInMaskeCheck()
        If _VarNameUsedPerPoolDictionary IsNot Nothing Then
            _VarNameUsedPerPoolDictionary.Clear()
            _VarNameUsedPerPoolDictionary = Nothing
        End If
    End Sub

#End Region

    'Lesen des Maskentexts
    Public Property MaskenText(lMaskenId As Integer) As String
        Get
            ' Without a licence the getter returns an empty string and does not touch the
            ' database.
            Dim sResult As String = String.Empty
            msDBName = String.Empty
            If mbLicence Then
                CheckInit()
                Try
                    msDBName = RootDBName
                    Using dbConnection As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                        Using dbCommand As DbCommand = dbConnection.CreateCommand()
                            dbCommand.CommandType = CommandType.Text
                            ' The id is concatenated as an Integer, so only digits reach the SQL
                            ' text.
                            dbCommand.CommandText = "SELECT [sMaskenText] FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & CStr(lMaskenId)

                            Using dr As DbDataReader = dbCommand.ExecuteReader
                                If dr.HasRows AndAlso dr.Read() Then
                                    ' Only the first matching row is used; a DBNull text becomes
                                    ' an empty string through ToString, and surrounding spaces are
                                    ' trimmed.
                                    sResult = dr.Item("sMaskenText").ToString.Trim
                                End If
                            End Using
                        End Using
                    End Using
                Catch ex As Exception
                    _Tracer.LogErr(ex)
                    ThrowException(ex, "MaskenText", Nothing)
                Finally
                    msDBName = String.Empty
                End Try
            End If
            Return sResult
        End Get
        'Schreiben des Maskentexts
        Friend Set(value As String)
            ' On the SQL backend only the root masks table is written; otherwise both the root and
            ' the pool copy are updated.
            If mbSQL = True Then
                MaskenText_SQL(lMaskenId) = value
            Else
                Dim lPoolId As Integer

                Try
                    msDBName = String.Empty

                    CheckInit()
                    ' One timestamp is captured so that the root and pool copies get the same
                    ' LastChanged value.
                    Dim LastChanged As DateTime = Now()

                    'main table application.mdb
                    msDBName = RootDBName

                    Using dbConnection As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)

                        Using tableTrans As New _DataTableHelper(_DataProvider, dbConnection, "SELECT [lMaskenId], [lPoolId], [sMaskenText], [sPublisher], [LastChanged], [lBenutzerNr] FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & CStr(lMaskenId))
                            ' An unknown mask id writes nothing and raises no error.
                            If tableTrans.DataTable.Rows.Count > 0 Then
                                With tableTrans.DataTable.Rows(0)   'Updaten der Datensätze
                                    ' The pool id from the root row decides which pool database
                                    ' receives the copy.
                                    lPoolId = tableTrans.DataTable.Rows(0)("lPoolId")
                                    .Item("sMaskenText") = value
                                    .Item("sPublisher") = msPublisher
                                    .Item("LastChanged") = LastChanged
                                    .Item("lBenutzerNr") = RARuntime.Instance.RABenutzer.lNummer

                                End With

                                ' The root change is sent within its transaction but is not
                                ' committed until the pool copy succeeds.
                                tableTrans.UpdateDataTable()

                                ' msDBName now names the pool database while its copy is updated.
                                msDBName = Me(lPoolId, 0)

                                Using dbConnection2 As DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)

                                    Using tableTrans2 As New _DataTableHelper(_DataProvider, dbConnection2, "SELECT [lMaskenId], [sMaskenText], [sPublisher], [LastChanged], [lBenutzerNr] FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & CStr(lMaskenId))

                                        ' If the pool has no row for this mask, the root
                                        ' transaction is rolled back below, so neither copy
                                        ' changes.
                                        If tableTrans2.DataTable.Rows.Count > 0 Then    'Updaten der Datensätze
                                            Try
                                                With tableTrans2.DataTable.Rows(0)

                                                    .Item("sMaskenText") = value
                                                    .Item("sPublisher") = msPublisher
                                                    .Item("LastChanged") = LastChanged
                                                    .Item("lBenutzerNr") = RARuntime.Instance.RABenutzer.lNummer
                                                End With

                                                tableTrans2.UpdateDataTable()

                                                ' Both info tables are stamped before either commit.
                                                _DataProvider.WriteInfoTable(dbConnection2, tableTrans2.Transaction, Nothing, Now, Nothing)
                                                _DataProvider.WriteInfoTable(dbConnection, tableTrans.Transaction, Nothing, Now, Nothing)
                                                ' The pool commits first, then the root, with
                                                ' msDBName switched back to the root before its
                                                ' commit.
                                                tableTrans2.Transaction.Commit()

                                                msDBName = RootDBName
                                                tableTrans.Transaction.Commit()
                                                ' vLastWrite is read back from the root database
                                                ' after the root commit.
                                                vLastWrite = _DataProvider.GetLastWrite(RootDBName)

                                            Catch ex As Exception
                                                ' On failure, both transactions are rolled back
                                                ' before the error is handed on.
                                                tableTrans2.Transaction.Rollback()
                                                tableTrans.Transaction.Rollback()
                                                ThrowException(ex, "MaskenText", Nothing)
                                            End Try

                                        Else
                                            tableTrans.Transaction.Rollback()
                                        End If
                                    End Using
                                End Using
                            End If
                        End Using
                    End Using

                Catch ex As Exception
                    _Tracer.LogErr(ex)
                    ThrowException(ex, "MaskenText", Nothing)
                Finally
                    msDBName = String.Empty
                End Try
            End If
        End Set
    End Property

    'Schreiben des Maskentexts
    Private WriteOnly Property MaskenText_SQL(lMaskenId As Integer) As String
        Set(value As String)
            Dim lPoolId As Integer

            msDBName = String.Empty

            Try
                CheckInit()
                Dim LastChanged As DateTime = Now()

                'main table application.mdb
                msDBName = RootDBName

                Using dbConnection As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    Using tableTrans As New _DataTableHelper(_DataProvider, dbConnection, "SELECT [lMaskenId], [lPoolId], [sMaskenText], [sPublisher], [LastChanged], [lBenutzerNr] FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & CStr(lMaskenId))
                        ' As in the non-SQL path, an unknown mask id leaves the table unchanged.
                        If tableTrans.DataTable.Rows.Count > 0 Then
                            Try

                                'Updaten der Datensätze
                                With tableTrans.DataTable.Rows(0)
                                    lPoolId = .Item("lPoolId")
                                    .Item("sMaskenText") = value
                                    .Item("sPublisher") = msPublisher
                                    .Item("LastChanged") = LastChanged
                                    .Item("lBenutzerNr") = RARuntime.Instance.RABenutzer.lNummer
                                End With

                                ' The row is sent, the info table stamped, and both committed in
                                ' one transaction on the root connection.
                                tableTrans.UpdateDataTable()

                                _DataProvider.WriteInfoTable(dbConnection, tableTrans.Transaction, Nothing, Now, Nothing)

                                tableTrans.Transaction.Commit()

                                ' vLastWrite takes the local time here instead of being read back
                                ' from the database.
                                vLastWrite = Now

                            Catch ex As Exception
                                tableTrans.Transaction.Rollback()
                                ThrowException(ex, "MaskenText_SQL", Nothing)
                            End Try
                        End If
                    End Using
                End Using

            Catch ex As Exception
                _Tracer.LogErr(ex)
                ThrowException(ex, "MaskenText_SQL", Nothing)
            Finally

                msDBName = String.Empty

            End Try
        End Set
    End Property

    'Schreiben des Maskentexts für die Applikation
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Globalization", "CA1303:Do not pass literals as localized parameters", MessageId:="Microsoft.VisualBasic.Information.Err.Raise(System.Int32)")>
    Public Property AdminMaskenText(lMaskenId As Integer) As String
        Get
            ' Reading needs no administration mode; the licence check happens inside MaskenText.
            Return MaskenText(lMaskenId)
        End Get
        Set(value As String)
            ' Writing needs administration mode; without a licence the value is silently ignored.
            If Not gbAdmin Then
                Err.Raise(416, , "Die Funktion Let AdminMaskenText steht nur im Administrationsmodus zur Verfügung.")
            Else
                If mbLicence Then MaskenText(lMaskenId) = value
            End If
        End Set
    End Property

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Globalization", "CA1303:Do not pass literals as literal parameters", MessageId:="Microsoft.VisualBasic.Information.Err.Raise(System.Int32)")>
    Public Function AdminWriteMaskenFields(lMaskenId As Integer, Optional MaskenGUID As Object = Nothing, Optional lStatus As Object = Nothing, Optional sPublisher As Object = Nothing, Optional LastChanged As Object = Nothing) As Boolean
        ' Same gate as the other Admin functions. The optional fields are passed on unchanged as
        ' Object to WriteMaskenFields.
        If Not gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminWriteMaskenFields steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If

        If Not mbLicence Then Return False

        Return WriteMaskenFields(lMaskenId, MaskenGUID, lStatus, sPublisher, LastChanged)
    End Function

End Class
