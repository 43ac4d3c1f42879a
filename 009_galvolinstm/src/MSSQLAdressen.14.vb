' Brings the address tables of an SQL Server database up to the column layout the rest of the code
' expects, through one long sequence of checks in a single private function. Each check decides
' whether a column exists. It does so either from the set of field names read once through
' dbManager, or by opening a one-row ADODB query on the column and treating any exception as
' "missing". A missing column is then added with ALTER TABLE or by running an UpdateN.SQL script
' from the network program path. From Update3 on, each script step runs only while the Boolean
' result is still True, so the first failed script skips all later ones.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports talrevik.business.stammdaten.modmain_adressen
Imports talrevik.central.database
Imports talrevik.central.database.objects
Imports talrevik.central.routines
Imports RAException = talrevik.central.global.definitions.RAException

Partial Friend Class MSSQLAdressen

#Region "Membervariablen"

#End Region

#Region "erweitereDatenbank"
    ''' <summary>
    ''' Returns True when every script step that ran succeeded, and False after the first failed
    ''' script; that step has already shown the exception in a system-modal message box. The ALTER
    ''' statements in the early checks have no handler of their own, so an error from them leaves
    ''' the function as an exception instead of making the result False. adoconn is used only by the
    ''' probe queries on rsttest, and every schema change is sent to sDatabaseName.
    ''' </summary>
    Private Function erweitereDatenbankADONET(ByVal sDatabaseName As String, ByRef adoconn As ADODB.Connection) As Boolean

        Dim SELVOLIO As New galvolin.common.database.MSSQLFunktionen
        Dim rsttest As New ADODB.Recordset
        Dim bReturn As Boolean = True

        ' One recordset is reused for every probe. ADO raises an error when Open is called on a
        ' recordset that is already open, and the next Catch would misread that error as a missing
        ' column. For this reason every probe is followed by a close whenever the state flag shows
        ' the recordset open.
        rsttest.ActiveConnection = adoconn
        ' The probes only need the column list to compile, so a read-only, forward-only recordset
        ' is enough; no rows are changed through it.
        rsttest.LockType = ADODB.LockTypeEnum.adLockReadOnly
#Disable Warning BC42016
        rsttest.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsttest.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly
#Enable Warning BC42016

        ' The names are read once, before any column is added, so the set does not show columns
        ' added further down. The comparer ignores case, so the mixed-case names tested below
        ' match the lowercase names the helper returns. If reading fails, the helper shows a
        ' message and returns an empty array, and both Contains checks then come out False.
        Dim set_fld As HashSet(Of String) = GetAllFieldNamesADONET(dbManager, "tblAdressen").ToHashSet(StringComparer.OrdinalIgnoreCase)

        ' The NOT NULL column carries a default of 0, so rows that already exist receive 0 when it
        ' is added.
        If Not set_fld.Contains("iZustellungsVerschluesselung") Then
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add iZustellungsVerschluesselung int not null default(0)")
        End If

        Try
            ' The query compiles only if the column exists, so any exception from Open, whatever
            ' its cause, leads to the ALTER statements in the Catch.
            rsttest.Open("SELECT TOP 1 beAUser FROM tblAdressen")
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
            ' InStr returns 0 when the text is absent, so the message appears only when RADat(260)
            ' contains "debug". At this point it can only show the unchanged True result.
            If InStr(galvolin.common.ramain.RARuntime.Instance.RADat(260), "debug") > 0 Then
                MsgBox("erweiteredatenbank out 0 " & bReturn)
            End If
        Catch ex As Exception
            'Feld existiert nicht
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add beAUser nvarchar(64) not null default('')")
            ' Both tblAdressenAnsprechpartner columns are added on the strength of the tblAdressen
            ' probe alone. If that table already had them, the ALTER fails and the exception
            ' leaves the function.
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add beAID nvarchar(256) not null default('')")
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add beAUser nvarchar(64) not null default('')")
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add beAID nvarchar(256) not null default('')")

        End Try

        ' Both columns are keyed on sAppAkteEMailAdresse only. They are nullable, so existing rows
        ' get NULL and no default is needed.
        If Not set_fld.Contains("sAppAkteEMailAdresse") Then
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add sAppAkteEMailAdresse nvarchar(248) null")
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add sAppAktePasswort nvarchar(128) null")
        End If

        ' Closes the recordset if the beAUser probe left it open, before it is reused for the next
        ' probe.
        If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()

        Try
            rsttest.Open("SELECT TOP 1 bEMailAnfragenAutorisierung FROM tblAdressen")
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        Catch ex As Exception
            'Feld existiert nicht
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add bEMailAnfragenAutorisierung int not null default(0)")
            ' As with beAUser, the contact-person table gets the same column based only on the
            ' tblAdressen probe.
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add bEMailAnfragenAutorisierung int not null default(0)")
        End Try

        If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        Try
            ' The new uniqueidentifier column is nullable, so existing contact rows simply hold
            ' NULL until a value is written.
            rsttest.Open("SELECT TOP 1 GUIDAdresseAP FROM tblAdressenAnsprechpartner")
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
            If InStr(galvolin.common.ramain.RARuntime.Instance.RADat(260), "debug") > 0 Then
                MsgBox("erweiteredatenbank out 0 " & bReturn)
            End If
        Catch ex As Exception
            'Feld existiert nicht
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add GUIDAdresseAP UNIQUEIDENTIFIER Null")
        End Try

        If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        Try
            rsttest.Open("SELECT TOP 1 dtZustellungGeaendert FROM tblAdressen")
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
            If InStr(galvolin.common.ramain.RARuntime.Instance.RADat(260), "debug") > 0 Then
                MsgBox("erweiteredatenbank out 0 " & bReturn)
            End If
        Catch ex As Exception
            'Feld existiert nicht
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add dtZustellungGeaendert datetime Null")
            ' The three columns are added together, keyed only on dtZustellungGeaendert, and the
            ' two int columns default to 0 for existing rows.
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add lBenutzerNrZustellungGeaendert int not null default(0)")
            SELVOLIO.ExecuteScript(sDatabaseName, "alter table tblAdressen add iZustellung int not null default(0)")
        End Try

        If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        Try
            ' When this succeeds, the recordset stays open; the close after the block handles it.
            rsttest.Open("SELECT TOP 1 bEBriefkasten FROM tblAdressen")
        Catch ex As Exception
            Dim updateScript As System.Text.StringBuilder = Nothing
            Try
                ' A missing or unreadable script file throws inside this inner Try and is reported
                ' just like a failing script, setting the result to False.
                Dim s As New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update2.SQL", System.Text.Encoding.Default)
                updateScript = New System.Text.StringBuilder(s.ReadToEnd)
                s.Close()
                ' The scripts name the database SELVOLIO. When the pool path differs from the data
                ' path (compared case-insensitively), every case-sensitive match of that name is
                ' replaced with sDatabaseName. When the two paths are equal, the script runs as
                ' written.
                If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                    updateScript = updateScript.Replace(C_DATABASE, sDatabaseName)
                End If
                System.Text.RegularExpressions.Regex.Split(updateScript.ToString, "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' The whole script text is passed to ExecuteScript in one call, addressed to
                ' sDatabaseName.
                SELVOLIO.ExecuteScript(sDatabaseName, updateScript.ToString)
            Catch exc As Exception
                ' Setting the result to False here skips every later script step, because each one
                ' is guarded by If bReturn.
                MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank Update 2")
                bReturn = False
            End Try
        End Try
        If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()

        ' Runs only if Update2 did not fail, or was not needed because bEBriefkasten already
        ' existed.
        If bReturn Then
            Try
                rsttest.Open("SELECT TOP 1 sEBriefkastenNummer FROM tblAdressen")
            Catch ex As Exception
                Dim updateScript As System.Text.StringBuilder = Nothing
                Try
                    Dim s As New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update3.SQL", System.Text.Encoding.Default)
                    updateScript = New System.Text.StringBuilder(s.ReadToEnd)
                    s.Close()
                    ' Same database-name substitution as for Update2, applied to the Update3 text.
                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        updateScript = updateScript.Replace(C_DATABASE, sDatabaseName)
                    End If
                    System.Text.RegularExpressions.Regex.Split(updateScript.ToString, "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    SELVOLIO.ExecuteScript(sDatabaseName, updateScript.ToString)

                Catch exc As Exception
                    MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank Update 3")
                    bReturn = False
                End Try
            End Try
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        End If

        If bReturn Then
            Dim con As IDbConnection = Nothing
            Dim rsr As IDataReader = Nothing
            Try
                ' Probes again. If sEBriefkastenNummer is still missing after Update3, the
                ' exception lands in the Catch below and is reported under the Update 4 title.
                rsttest.Open("SELECT TOP 1 sEBriefkastenNummer FROM tblAdressen")
                ' For nvarchar, INFORMATION_SCHEMA reports character_maximum_length in characters,
                ' and the value is compared as text. A length of 16 gives "16" and runs update4,
                ' while a length of 64 gives "64" and skips it. When no row comes back, update4 is
                ' skipped as well. Whether the lowercase table name matches depends on the
                ' database collation.
                rsr = dbManager.GetDataReader("select column_name, data_type, character_maximum_length " &
                                              "from INFORMATION_SCHEMA.COLUMNS where table_name = 'tbladressen' and column_name = 'sEBriefkastenNummer'",
                                              CommandType.Text, Nothing, con)
                If rsr.Read Then
                    If rsr("character_maximum_length").ToString = "16" Then
                        ' The result of update4 becomes the overall result, so a failure there
                        ' stops Update5 through Update8.
                        bReturn = update4(sDatabaseName)
                    End If
                End If


            Catch exc As Exception
                MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank Update 4")
                bReturn = False
            Finally
                ' The reader is closed in Finally even after an exception, and con is closed only
                ' if GetDataReader left a connection in it.
                If rsr IsNot Nothing Then
                    rsr.Close()
                End If
                If con IsNot Nothing Then
                    con.Close()
                End If
                con = Nothing
            End Try
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        End If

        If bReturn Then
            Try
                ' This probe checks tblAdressenAnsprechpartner, not tblAdressen, so Update5 is
                ' tied to a column of the contact-person table.
                rsttest.Open("SELECT TOP 1 sRAEAdresse FROM tblAdressenAnsprechpartner")
            Catch ex As Exception
                Dim updateScript As System.Text.StringBuilder = Nothing
                Try
                    Dim s As New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update5.SQL", System.Text.Encoding.Default)
                    updateScript = New System.Text.StringBuilder(s.ReadToEnd)
                    s.Close()
                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        updateScript = updateScript.Replace(C_DATABASE, sDatabaseName)
                    End If
                    System.Text.RegularExpressions.Regex.Split(updateScript.ToString, "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    SELVOLIO.ExecuteScript(sDatabaseName, updateScript.ToString)
                Catch exc As Exception
                    MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank Update 5")
                    bReturn = False
                End Try
            End Try
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        End If

        If bReturn Then
            Try
                ' The probe for Update6 reads a column of tblAdressenBankverbindungen, so that
                ' table must exist for the probe to succeed.
                rsttest.Open("SELECT TOP 1 sBemerkung FROM tblAdressenBankverbindungen")
            Catch ex As Exception
                Dim updateScript As System.Text.StringBuilder = Nothing
                Try
                    Dim s As New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update6.SQL", System.Text.Encoding.Default)
                    updateScript = New System.Text.StringBuilder(s.ReadToEnd)
                    s.Close()
                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        updateScript = updateScript.Replace(C_DATABASE, sDatabaseName)
                    End If
                    System.Text.RegularExpressions.Regex.Split(updateScript.ToString, "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    SELVOLIO.ExecuteScript(sDatabaseName, updateScript.ToString)
                Catch exc As Exception
                    MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank Update 6")
                    bReturn = False
                End Try
            End Try
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        End If


        If bReturn Then
            Try
                ' Whether Update7 runs depends on whether this column name, including its umlaut,
                ' resolves in the database; any error here is treated as a missing column.
                rsttest.Open("SELECT TOP 1 bLöschSchutz FROM tblAdressen")
            Catch ex As Exception
                Dim updateScript As System.Text.StringBuilder = Nothing
                Try
                    Dim s As New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update7.SQL", System.Text.Encoding.Default)
                    updateScript = New System.Text.StringBuilder(s.ReadToEnd)
                    s.Close()
                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        updateScript = updateScript.Replace(C_DATABASE, sDatabaseName)
                    End If
                    System.Text.RegularExpressions.Regex.Split(updateScript.ToString, "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    SELVOLIO.ExecuteScript(sDatabaseName, updateScript.ToString)
                Catch exc As Exception
                    MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank Update 7")
                    bReturn = False
                End Try
            End Try
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        End If

        If bReturn Then
            Try
                ' Last probe. Update8 runs only if every earlier script step succeeded or was not
                ' needed.
                rsttest.Open("SELECT TOP 1 sCloudAccount FROM tblAdressen")

            Catch ex As Exception
                Dim updateScript As System.Text.StringBuilder = Nothing
                Try
                    Dim s As New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update8.SQL", System.Text.Encoding.Default)
                    updateScript = New System.Text.StringBuilder(s.ReadToEnd)
                    s.Close()
                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        updateScript = updateScript.Replace(C_DATABASE, sDatabaseName)
                    End If
                    System.Text.RegularExpressions.Regex.Split(updateScript.ToString, "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    SELVOLIO.ExecuteScript(sDatabaseName, updateScript.ToString)
                Catch exc As Exception
                    MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank Update 8")
                    bReturn = False
                End Try
            End Try
            If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        End If

        ' False means at least one script step failed and showed a message, and all later script
        ' steps were skipped.
        Return bReturn

    End Function
#End Region

    ''' <summary>
    ''' Opens a one-row query on the given recordset, which must be closed and hold an active
    ''' connection, and returns the field names in lowercase in column order. tablename is joined
    ''' into the SQL as is. The recordset is closed again before returning, so the caller can reuse
    ''' it.
    ''' </summary>
    Private Function getAllFieldNames(ByVal rsttest As ADODB.Recordset, ByVal tablename As String) As String()

#Disable Warning BC42016
        rsttest.Open("Select TOP 1 * FROM " & tablename)
#Enable Warning BC42016

        Dim names As String() = New String(rsttest.Fields.Count) {}
        Dim fld As ADODB.Field
        Dim i As Integer = 0

        ' Lowercasing the names lets callers compare them without caring how the columns are
        ' spelled in the table definition.
        For Each fld In rsttest.Fields
            names.SetValue(fld.Name.ToLower, i)
            i += 1
        Next
        If (rsttest.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen Then rsttest.Close()
        Return names

    End Function

    ''' <summary>
    ''' Reads only the column metadata of a one-row query through dbManager and returns the names in
    ''' lowercase. TOP 1 still yields the full column list for an empty table, because the schema
    ''' comes back without rows. On any error a message box appears and the array is returned as far
    ''' as it was filled; if GetDataReader itself throws, that means zero names.
    ''' </summary>
    Private Function GetAllFieldNamesADONET(ByVal dbManager As DBManager, ByVal TableName As String) As String()
        Dim con As System.Data.IDbConnection = Nothing
        Dim rsr As IDataReader = Nothing
        Dim Names() As String = Array.Empty(Of String)()

        Try
            rsr = dbManager.GetDataReader("SELECT TOP 1 * FROM " & TableName, CommandType.Text, Nothing, con)
            ' The array is resized to FieldCount before the loop, so each index from 0 to
            ' FieldCount - 1 exists when it is assigned.
            Array.Resize(Names, rsr.FieldCount)
            For n As Integer = 0 To rsr.FieldCount - 1
                Names(n) = rsr.GetName(n).ToLower
            Next
        Catch exc As Exception
            MsgBox("Tabelle " & TableName & System.Environment.NewLine & exc.Message & System.Environment.NewLine & exc.StackTrace, vbCritical + vbQuestion + vbSystemModal, "RAAdressen.GetAllFieldNamesADONET")
        Finally
            If rsr IsNot Nothing Then
                rsr.Close()
            End If
            If con IsNot Nothing Then
                ' The connection is released through dbManager instead of being closed directly,
                ' and only if GetDataReader returned one.
                dbManager.CloseConnection(con)
            End If
        End Try
        Return Names

    End Function

    ''' <summary>
    ''' Loads Update4.SQL from the network program path, applies the same database-name substitution
    ''' as the other script steps, and runs the text against sDatabaseName. Returns True after
    ''' ExecuteScript finishes without an exception. Any error, including a missing file, shows a
    ''' message box and returns False, and the caller turns that into its own result.
    ''' </summary>
    Private Function update4(ByVal sDatabaseName As String) As Boolean

        Dim SELVOLIO As New galvolin.common.database.MSSQLFunktionen

        Try
            Dim updateScript As System.Text.StringBuilder = Nothing
            Dim s As New System.IO.StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update4.SQL", System.Text.Encoding.Default)
            updateScript = New System.Text.StringBuilder(s.ReadToEnd)
            s.Close()
            If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                updateScript = updateScript.Replace(C_DATABASE, sDatabaseName)
            End If
            System.Text.RegularExpressions.Regex.Split(updateScript.ToString, "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            SELVOLIO.ExecuteScript(sDatabaseName, updateScript.ToString)
            Return True
        Catch exc As Exception
            MsgBox(exc.Message.ToString & vbCrLf & exc.StackTrace.ToString, vbCritical + vbQuestion + vbSystemModal, "MSSQLAdressen.erweitereDatenbank")
            Return False
        End Try

    End Function


End Class
