' Brings the address tables of a SQL Server database up to the column layout the program expects,
' adding whatever is missing. Each step checks for one marker column, either in the field-name set
' read once at the start or by opening a one-row SELECT on it and treating an exception as "column
' missing". Missing columns are then added with ALTER TABLE statements or by running an update
' script file from the network program path. One shared recordset is reused for every check and
' must be closed before the next Open. The result flag starts True; once a script step fails it
' turns False, every later step is skipped, and the flag is returned.
Imports System.IO
Imports galvolin.common.ramain

Partial Class MSSQLAdressen

    ''' <summary>
    ''' sDatabaseName is passed to every ExecuteScript call and replaces the C_DATABASE placeholder
    ''' in the script files. adoconn only backs the checking recordset. Returns True unless a script
    ''' step fails, the update 4 check throws, or update4 returns False.
    ''' </summary>
    Private Function erweitereDatenbank(sDatabaseName As String, ByRef adoconn As ADODB.Connection) As Boolean

        Dim SQLF As New galvolin.common.database.MSSQLFunktionen
        ' The recordset only has to open or fail; apart from the DefinedSize read in the update 4
        ' step, no rows are read. So it is set up read-only, client-side and forward-only.
        Dim rsRES As New ADODB.Recordset
        Dim bReturn As Boolean = True
        rsRES.ActiveConnection = adoconn
        rsRES.LockType = ADODB.LockTypeEnum.adLockReadOnly
        rsRES.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsRES.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly

        'Tabelle tblAdressen
        Dim oTableFieldNames As HashSet(Of String)

        ' The field names are read once into a set that ignores case, so
        ' "izustellungsverschluesselung" also matches. The set is not refreshed after the ALTERs
        ' below, so it shows the table as it was when the method was entered.
        oTableFieldNames = getAllFieldNames(rsRES, "tblAdressen").ToHashSet(StringComparer.OrdinalIgnoreCase)


        ' "not null default(0)" fills existing rows with 0, so the ALTER works on a table that
        ' already holds data.
        If Not (oTableFieldNames.Contains("iZustellungsVerschluesselung")) Then
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add iZustellungsVerschluesselung int not null default(0)")

        End If


        Try
            ' If beAUser is missing, Open throws and the Catch adds beAUser and beAID to both
            ' tblAdressen and tblAdressenAnsprechpartner. Only tblAdressen is checked, so the two
            ' tables are treated as one unit.
            rsRES.Open("SELECT TOP 1 beAUser FROM tblAdressen")

            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()
            ' Shows a trace message when runtime setting 260 contains "debug". The flag shown is
            ' still True here, because no earlier step can clear it.
            If InStr(RARuntime.Instance.RADat(260), "debug") > 0 Then

                MsgBox("erweiteredatenbank out 0 " & bReturn)

            End If
        Catch ex As Exception


            ' These ALTERs run inside the Catch, so an exception from them is not handled here and
            ' leaves the method.
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add beAUser nvarchar(64) not null default('')")
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add beAID nvarchar(256) not null default('')")

            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add beAUser nvarchar(64) not null default('')")
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add beAID nvarchar(256) not null default('')")

        End Try

        ' Only the e-mail column is checked. The password column is added with it, so the two are
        ' expected to exist together.
        If Not (oTableFieldNames.Contains("sAppAkteEMailAdresse")) Then
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add sAppAkteEMailAdresse nvarchar(248) null")
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add sAppAktePasswort nvarchar(128) null")
        End If

        ' Opening a recordset that is already open raises an error, which the next check would
        ' read as a missing column. So the recordset is closed before every new Open.
        If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()

        'Tabelle tblAdressen
        Try
            rsRES.Open("SELECT TOP 1 bEMailAnfragenAutorisierung FROM tblAdressen")
            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()

        Catch Or_generic_Exception As Exception
            ' The same int column with default 0 is added to both tables, again decided only by
            ' its presence in tblAdressen.
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add bEMailAnfragenAutorisierung int not null default(0)")
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add bEMailAnfragenAutorisierung int not null default(0)")
        End Try

        If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()

        'Tabelle tblAdressenAnsprechpartner
        Try
            rsRES.Open("SELECT TOP 1 GUIDAdresseAP FROM tblAdressenAnsprechpartner")


            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()
            If InStr(RARuntime.Instance.RADat(260), "debug") > 0 Then

                MsgBox("erweiteredatenbank out 0 " & bReturn)

            End If
        Catch ex As Exception
            ' A nullable uniqueidentifier column, so existing contact rows get NULL and need no
            ' default.
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressenAnsprechpartner add GUIDAdresseAP UNIQUEIDENTIFIER Null")
        End Try

        If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()

        Try
            'Tabelle tblAdressen
            rsRES.Open("SELECT TOP 1 dtZustellungGeaendert FROM tblAdressen")
            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()
            If InStr(RARuntime.Instance.RADat(260), "debug") > 0 Then

                MsgBox("erweiteredatenbank out 0 " & bReturn)


            End If
        Catch Or_generic_Exception As Exception

            ' All three columns hang on dtZustellungGeaendert alone. Only the datetime column is
            ' nullable; the two int columns default to 0.
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add dtZustellungGeaendert datetime Null")
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add lBenutzerNrZustellungGeaendert int not null default(0)")
            SQLF.ExecuteScript(sDatabaseName, "alter table tblAdressen add iZustellung int not null default(0)")
        End Try

        If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()


        ' Unlike the steps from here on, this check runs whatever the flag is. When it succeeds,
        ' the recordset stays open until the close after the Try.
        Try
            'Tabelle tblAdressen
            rsRES.Open("SELECT TOP 1 bEBriefkasten FROM tblAdressen")
        Catch Or_generic_Exception As Exception

            Try
                ' The script is read with Encoding.Default from a fixed folder under
                ' RAPLATZ.sNetRAPath. A missing file throws, and the inner Catch reports it.
                Dim SR As New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update2.SQL", System.Text.Encoding.Default)
                Dim SBSQL As New Text.StringBuilder(SR.ReadToEnd)
                SR.Close()

                ' The placeholder is replaced only when the pool path and the data path differ.
                ' The ToUpper comparison treats "C:\Dat" and "c:\dat" as equal, so in that case
                ' the script runs unchanged.
                If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                    SBSQL = SBSQL.Replace(C_DATABASE, sDatabaseName)

                End If

                ' The pattern matches GO at the start of any line, after optional spaces, commas
                ' or tabs, in any case. The next line still hands the whole script text, GO lines
                ' included, to ExecuteScript in one call.
                Dim aSQL As String() = Text.RegularExpressions.Regex.Split(SBSQL.ToString, "^[ ,\t]{0,}GO", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)

                SQLF.ExecuteScript(sDatabaseName, SBSQL.ToString)

            Catch Or_generic_Exception1 As Exception

                ' A failed script is reported in a system-modal box with its stack trace. The flag
                ' is then cleared, which skips all later steps.
                MsgBox(Or_generic_Exception1.Message.ToString() & vbCrLf & Or_generic_Exception1.StackTrace.ToString, _
               MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
               "MSSQLAdressen.erweitereDatenbank Update 2")

                bReturn = False
            End Try
        End Try

        If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()

        ' From here on each step runs only while the flag is still True. The first failure
        ' therefore stops the chain, and the steps after it are not tried.
        If bReturn = True Then

            Try
                'Tabelle tblAdressen
                rsRES.Open("SELECT TOP 1 sEBriefkastenNummer FROM tblAdressen")
            Catch Or_generic_Exception As Exception

                Try
                    'SQL-DDL-Script lesen
                    Dim SR As New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update3.SQL", System.Text.Encoding.Default)
                    Dim SBSQL As New Text.StringBuilder(SR.ReadToEnd)
                    SR.Close()

                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        SBSQL = SBSQL.Replace(C_DATABASE, sDatabaseName)

                    End If

                    Dim aSQL As String() = Text.RegularExpressions.Regex.Split(SBSQL.ToString, "^[ ,\t]{0,}GO", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)

                    SQLF.ExecuteScript(sDatabaseName, SBSQL.ToString)

                Catch Or_generic_Exception1 As Exception

                    MsgBox(Or_generic_Exception1.Message.ToString() & vbCrLf & Or_generic_Exception1.StackTrace.ToString, _
                   MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                   "MSSQLAdressen.erweitereDatenbank Update 3")

                    bReturn = False
                End Try
            End Try

            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()

        End If

        If bReturn = True Then

            Try
                'Update vom 15.03.2005
                'E-Briefkasten-Nummer von 8 auf 16 Stellen verlaengern

                rsRES.Open("SELECT TOP 1 sEBriefkastenNummer FROM tblAdressen")

                ' This Open is expected to succeed, because the step before makes sure the column
                ' exists. update4 runs only when the column's defined size is exactly 16, and its
                ' result becomes the flag. Any other size leaves the flag True without calling it.
                If rsRES.Fields("sEBriefkastenNummer").DefinedSize = 16 Then
                    bReturn = update4(sDatabaseName)
                End If


            Catch Or_generic_Exception As Exception

                ' Reached when the column still cannot be selected or its Fields entry cannot be
                ' read. Unlike the script steps, there is no fallback here, only the message and a
                ' cleared flag.
                MsgBox(Or_generic_Exception.Message.ToString() & vbCrLf & Or_generic_Exception.StackTrace.ToString, _
               MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
               "MSSQLAdressen.erweitereDatenbank Update 4")

                bReturn = False

            End Try

            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()


        End If

        If bReturn = True Then

            Try
                'Update vom 07.03.2006
                'Feld sRAEAdresse in tblAdressenAnsprechpartner anlegen

                rsRES.Open("SELECT TOP 1 sRAEAdresse FROM tblAdressenAnsprechpartner")

            Catch Or_generic_Exception As Exception

                Try
                    'SQL-DDL-Script lesen
                    Dim SR As New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update5.SQL", System.Text.Encoding.Default)
                    Dim SBSQL As New Text.StringBuilder(SR.ReadToEnd)
                    SR.Close()

                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        SBSQL = SBSQL.Replace(C_DATABASE, sDatabaseName)

                    End If

                    Dim aSQL As String() = Text.RegularExpressions.Regex.Split(SBSQL.ToString, "^[ ,\t]{0,}GO", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)

                    SQLF.ExecuteScript(sDatabaseName, SBSQL.ToString)
                Catch Or_generic_Exception1 As Exception

                    MsgBox(Or_generic_Exception1.Message.ToString() & vbCrLf & Or_generic_Exception1.StackTrace.ToString, _
                   MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                   "MSSQLAdressen.erweitereDatenbank Update 5")

                    bReturn = False

                End Try


            End Try

            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()

        End If

        If bReturn = True Then

            Try

                'Update vom 21.07.2006 - Bemerkungsfeld
                'hinzugefuegt in tblAdressenBankverbindungen
                rsRES.Open("SELECT TOP 1 sBemerkung FROM tblAdressenBankverbindungen")


            Catch Or_generic_Exception As Exception

                Try

                    'SQL-DDL-Script lesen
                    Dim SR As New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update6.SQL", System.Text.Encoding.Default)
                    Dim SBSQL As New Text.StringBuilder(SR.ReadToEnd)
                    SR.Close()

                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        SBSQL = SBSQL.Replace(C_DATABASE, sDatabaseName)

                    End If

                    Dim aSQL As String() = Text.RegularExpressions.Regex.Split(SBSQL.ToString, "^[ ,\t]{0,}GO", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)

                    SQLF.ExecuteScript(sDatabaseName, SBSQL.ToString)
                Catch Or_generic_Exception1 As Exception

                    MsgBox(Or_generic_Exception1.Message.ToString() & vbCrLf & Or_generic_Exception1.StackTrace.ToString, _
                   MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                   "MSSQLAdressen.erweitereDatenbank Update 6")

                    bReturn = False

                End Try

            End Try


            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()


        End If

        If bReturn = True Then

            Try

                'Update vom 6.12.2017 Loeschschutz
                'hinzugefuegt in tblAdressen
                rsRES.Open("SELECT TOP 1 bLöschSchutz FROM tblAdressen")


            Catch Or_generic_Exception As Exception

                Try

                    'SQL-DDL-Script lesen
                    Dim SR As New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update7.SQL", System.Text.Encoding.Default)
                    Dim SBSQL As New Text.StringBuilder(SR.ReadToEnd)
                    SR.Close()

                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        SBSQL = SBSQL.Replace(C_DATABASE, sDatabaseName)

                    End If

                    Dim aSQL As String() = Text.RegularExpressions.Regex.Split(SBSQL.ToString, "^[ ,\t]{0,}GO", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)

                    SQLF.ExecuteScript(sDatabaseName, SBSQL.ToString)
                Catch Or_generic_Exception1 As Exception

                    MsgBox(Or_generic_Exception1.Message.ToString() & vbCrLf & Or_generic_Exception1.StackTrace.ToString, _
                   MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                   "MSSQLAdressen.erweitereDatenbank Update 7")

                    bReturn = False

                End Try

            End Try


            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()


        End If

        If bReturn = True Then

            Try

                'Update vom 13.1.2018 CA
                'hinzugefuegt in tblAdressen
                rsRES.Open("SELECT TOP 1 sCloudAccount FROM tblAdressen")


            Catch Or_generic_Exception As Exception

                Try

                    'SQL-DDL-Script lesen
                    Dim SR As New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update8.SQL", System.Text.Encoding.Default)
                    Dim SBSQL As New Text.StringBuilder(SR.ReadToEnd)
                    SR.Close()

                    If RAPLATZ.sPoolPath.ToUpper <> RAPLATZ.sDatPath.ToUpper Then
                        SBSQL = SBSQL.Replace(C_DATABASE, sDatabaseName)

                    End If

                    Dim aSQL As String() = Text.RegularExpressions.Regex.Split(SBSQL.ToString, "^[ ,\t]{0,}GO", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)

                    SQLF.ExecuteScript(sDatabaseName, SBSQL.ToString)
                Catch Or_generic_Exception1 As Exception

                    MsgBox(Or_generic_Exception1.Message.ToString() & vbCrLf & Or_generic_Exception1.StackTrace.ToString, _
                   MsgBoxStyle.SystemModal Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                   "MSSQLAdressen.erweitereDatenbank Update 8")

                    bReturn = False

                End Try

            End Try


            ' Closing here leaves the recordset closed on return in every path, whether the check
            ' succeeded or threw.
            If ((rsRES.State And ADODB.ObjectStateEnum.adStateOpen) = ADODB.ObjectStateEnum.adStateOpen) Then rsRES.Close()


        End If

        ' True only if no gated step failed. Failures in the first, ungated ALTER steps are not
        ' caught here; they leave the method as exceptions rather than as False.
        Return bReturn

    End Function

End Class
