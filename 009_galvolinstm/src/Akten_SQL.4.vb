' Reads file-related records from SQL Server through the shared AdrAktDS data source: parties with
' their contact persons, partner shares, follow-up dates, file status, notes and sub-file numbers
' for accounting. It also finds the range of file years and computes the next free file number for
' a year. Most readers build a SQL string with single quotes doubled, pass it to
' AdrAktDS.Fill_Data, walk the returned DbDataReader and close it in Finally, and several also
' close the AdrAktDS connection. Methods taking a GUID fall back to Get_GuidAkte with the file
' number when the GUID is empty. Every error is shown in a message box and becomes a False, empty
' or default result rather than being rethrown.
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Data

Imports System.Data.SqlClient


Imports rm.vertrauensstellungen.datenhaltung
Imports System.Windows.Forms
Imports System.Drawing.Image
Imports System.Environment
Imports talrevik.central.global
Imports SysGlobalAkten = talrevik.central.global.Akten
Imports SysGlobalFibu = talrevik.central.global.Finanzbuchhaltung
Imports SysGlobalWiedervorlagen = talrevik.central.global.Wiedervorlagen
Imports System.Data.Common
Imports Selvolio.Shared
Imports galvolin.common.ramain
Imports galvolin.common.contracts



Partial Friend Class Akten_SQL

    ''' <summary>
    ''' Missbrauche GUIDAkte als Guid-String um Beteiligte bzw GUIDAkte als string für Adresse abzuleiten.
    ''' </summary>
    Friend Function LeseBeteiligte(ByRef colAktenbeteiligte As colAktenbeteiligte, ByVal sGuidAkte As String, Optional ByVal sAktennummer As String = "", Optional bSchnelllesen As Boolean = False) As Boolean
        Dim dbAktsatz As DbDataReader = Nothing

        ' With no GUID given, the file number is resolved to one; if the result is still empty the
        ' method returns False without querying.
        If sGuidAkte.Length = 0 Then sGuidAkte = Get_GuidAkte(sAktennummer).ToString

        If sGuidAkte.Length = 0 Then
            LeseBeteiligte = False
            Exit Function
        End If
        Try
            ' Chooses between the joined query, which fills each party's contact list, and the
            ' plain single-table read, which leaves that list untouched.
            If MehrereAnsprechpartnerZuAktenbeteiligteAufSqlVerwenden() Then
                ' The left join keeps parties with no linked contacts, whose contact columns then
                ' come back NULL; the full join adds the contact's number as AnspNr. Ordering by
                ' party then link Index keeps each party's rows together and its contacts in Index
                ' order.
                Dim sSql = String.Format(
                    "
SELECT		tblAktenBeteiligte.*, tblAktenBeteiligteAnsprechpartner.GUIDBeteiligterAnsprechpartner, tblAktenBeteiligteAnsprechpartner.GUIDBeteiligter AS Expr1, tblAktenBeteiligteAnsprechpartner.GUIDAnsprechpartner, tblAktenBeteiligteAnsprechpartner.[Index], tblAdressenAnsprechpartner.iIDAnsprechpartner AS AnspNr 
FROM        tblAktenBeteiligte 
			LEFT OUTER JOIN tblAktenBeteiligteAnsprechpartner ON tblAktenBeteiligte.GUIDBeteiligter = tblAktenBeteiligteAnsprechpartner.GUIDBeteiligter 
			FULL OUTER JOIN tblAdressenAnsprechpartner ON tblAktenBeteiligteAnsprechpartner.GUIDAnsprechpartner = tblAdressenAnsprechpartner.GUIDAnsprechpartner 
WHERE       (tblAktenBeteiligte.GUIDAkte = '{0}')
ORDER BY    tblAktenBeteiligte.iIDBeteiligter, tblAktenBeteiligte.GUIDBeteiligter, tblAktenBeteiligteAnsprechpartner.[Index]
", sGuidAkte.Replace("'", "''"))
                dbAktsatz = AdrAktDS.Fill_Data(sSql)

                Using ds As New Data.DataSet
                    Using datatable As New Data.DataTable
                        ds.Tables.Add(datatable)
                        ' Each party repeats on one row per linked contact, so constraints are
                        ' switched off to keep the load from failing on repeated key values.
                        ds.EnforceConstraints = False
                        datatable.Load(dbAktsatz)
                        ' One group per party GUID, in order of first appearance. For example, a
                        ' party linked to contacts 3 and 5 arrives as two rows and becomes one
                        ' party with two list entries.
                        Dim beteiligteBuilder = datatable.AsEnumerable.GroupBy(Function(x) x("GUIDBeteiligter"))
                        For Each beteiligte In beteiligteBuilder
                            Dim dataRowList = beteiligte.ToList
                            If dataRowList.Count = 0 Then Continue For

                            ' The party fields are the same on every row of the group, so the
                            ' first row supplies them.
                            Dim beteiligter = CreateBeteiligterFromDataRow(dataRowList(0))
                            colAktenbeteiligte.Add(beteiligter)

                            If beteiligter.AnsprechpartnerListe Is Nothing Then
                                beteiligter.AnsprechpartnerListe = New List(Of clsAktenbeteiligterAnsprechpartner)
                            End If

                            ' Legacy 
                            Dim lAnsprechpartnerNr = -1
                            If beteiligter.lAnsprechpartnerNr > 0 Then
                                lAnsprechpartnerNr = beteiligter.lAnsprechpartnerNr
                                beteiligter.AnsprechpartnerListe.Add(New clsAktenbeteiligterAnsprechpartner(beteiligter.lAnsprechpartnerNr))
                                beteiligter.lAnsprechpartnerNr = 0
                            End If

                            For Each adressBeteiligter In dataRowList
                                ' A NULL contact GUID marks the row of a party without linked
                                ' contacts, which adds nothing.
                                If Not adressBeteiligter.IsNull("GUIDAnsprechpartner") Then
                                    If Not IsDBNull(adressBeteiligter("AnspNr")) Then
                                        Dim iAnsprechpartnerNr = CType(adressBeteiligter("AnspNr"), Integer)
                                        If iAnsprechpartnerNr > 0 AndAlso iAnsprechpartnerNr <> lAnsprechpartnerNr Then
                                            beteiligter.AnsprechpartnerListe.Add(New clsAktenbeteiligterAnsprechpartner(iAnsprechpartnerNr))
                                        End If
                                    End If

                                    ' A linked contact GUID with no local match gets a second
                                    ' lookup, but only when the address number lies strictly
                                    ' between 89000 and 200000 and the data path differs from the
                                    ' pool path. For example, 90000 qualifies, while 89000 and
                                    ' 200000 do not.
                                    If IsDBNull(adressBeteiligter("AnspNr")) AndAlso
                                       beteiligter.lAdressnummer > 89000 AndAlso
                                       beteiligter.lAdressnummer < 200000 AndAlso
                                       Not RARuntime.Instance.RAPlatz.sDatPath.ToUpper.Equals(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper) Then
                                        ' Returns Nothing after an error or when no row matches,
                                        ' and the contact is then skipped.
                                        Dim result = LeseGOAnsprechpartnerAdresse(adressBeteiligter("GUIDAnsprechpartner").ToString)
                                        If result IsNot Nothing Then
                                            Dim iAnsprechpartnerNr = CType(result, Integer)
                                            If iAnsprechpartnerNr > 0 AndAlso iAnsprechpartnerNr <> lAnsprechpartnerNr Then
                                                beteiligter.AnsprechpartnerListe.Add(New clsAktenbeteiligterAnsprechpartner(iAnsprechpartnerNr))
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End Using
                End Using
            Else
                ' Plain path: one party per row in iIDBeteiligter order, with the contact number
                ' left in lAnsprechpartnerNr.
                dbAktsatz = AdrAktDS.Fill_Data("SELECT * FROM tblAktenBeteiligte where GUIDAkte='" & sGuidAkte.Replace("'", "''") & "' order by iIDBeteiligter")
                If dbAktsatz.HasRows Then
                    Do While dbAktsatz.Read
                        colAktenbeteiligte.Add(CreateBeteiligterFromDbReader(dbAktsatz))
                    Loop
                End If
            End If
            ' Reached only after every row is read; after an exception the message box is shown
            ' and the function keeps its default False.
            LeseBeteiligte = True
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "LeseBeteiligte")
        Finally
            dbAktsatz.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds a suffix by removing the data path plus a backslash from the lower-cased pool path,
    ''' then strips "_" plus that suffix from the current connection string to reach the other
    ''' database. For example, pool c:\x\p1 with data c:\x gives p1, and a database named A_p1
    ''' becomes A. Returns the contact's iIDAnsprechpartner, or Nothing.
    ''' </summary>
    Private Function LeseGOAnsprechpartnerAdresse(guid As String) As Object
        Dim plat As String = modmain_adressen.RAPLATZ.sPoolPath.ToLower.Replace(modmain_adressen.RAPLATZ.sDatPath.ToLower & "\", "")
        Try
            Dim ConStr As String = AdrAktDS.DBConnection.ConnectionString.Replace("_" & plat, String.Empty)
            ' Mode 0 appends the stored SQL password to the derived connection string.
            If RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = 0 Then ConStr = ConStr & ";Password=" & RARuntime.Instance.RAPlatz.sSQLServerPWD & ";"
            Using SqlCon As New Data.SqlClient.SqlConnection(ConStr)
                SqlCon.Open()
                Dim COMMAND As String = "Select tblAdressenAnsprechpartner.iIDAnsprechpartner AS AnspNr FROM tblAdressenAnsprechpartner WHERE tblAdressenAnsprechpartner.GUIDAnsprechpartner=@GUIDAnsprechpartner"
                Dim cmd As New Data.SqlClient.SqlCommand(COMMAND, SqlCon)
                ' The GUID is passed as a parameter rather than spliced into the SQL text.
                cmd.Parameters.AddWithValue("@GUIDAnsprechpartner", guid)
                Return cmd.ExecuteScalar()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "LeseGOAnsprechpartnerAdresse: " & guid)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Runs the same lookup against the same derived connection as LeseGOAnsprechpartnerAdresse and
    ''' returns the same result.
    ''' </summary>
    Private Function SchreibeGOAnsprechpartnerAdresse(guid As String) As Object
        Dim plat As String = modmain_adressen.RAPLATZ.sPoolPath.ToLower.Replace(modmain_adressen.RAPLATZ.sDatPath.ToLower & "\", "")
        Try
            Dim ConStr As String = AdrAktDS.DBConnection.ConnectionString.Replace("_" & plat, String.Empty)
            If RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = 0 Then ConStr = ConStr & ";Password=" & RARuntime.Instance.RAPlatz.sSQLServerPWD & ";"
            Using SqlCon As New Data.SqlClient.SqlConnection(ConStr)
                SqlCon.Open()
                Dim COMMAND As String = "Select tblAdressenAnsprechpartner.iIDAnsprechpartner AS AnspNr FROM tblAdressenAnsprechpartner WHERE tblAdressenAnsprechpartner.GUIDAnsprechpartner=@GUIDAnsprechpartner"
                Dim cmd As New Data.SqlClient.SqlCommand(COMMAND, SqlCon)
                cmd.Parameters.AddWithValue("@GUIDAnsprechpartner", guid)
                Return cmd.ExecuteScalar()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "LeseGOAnsprechpartnerAdresse: " & guid)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Erstellt ein clsAktenbeteiligter aus einem reader
    ''' </summary>
    ''' <param name="dbReader">Referenz des Readers</param>
    ''' <returns>Beteiligter</returns>
    Public Function CreateBeteiligterFromDbReader(ByVal dbReader As DbDataReader) As clsAktenbeteiligter

        ' Column values are assigned through implicit conversions, so a NULL in a numeric column
        ' raises a cast error. DirectCast to Boolean likewise fails on NULL. yVorsteuerabzug is
        ' set to 1 only when the flag is true and otherwise keeps the class default. Text fields
        ' are taken untrimmed here.
        Dim reader As DbDataReader = dbReader
        Dim beteiligter As New clsAktenbeteiligter

        With beteiligter

            .lRangfolge = reader("iRangfolge")
            .lUnterbeteiligte = reader("iUnterbeteiligte")
            .lBeteiligtenArt = reader("iBeteiligtenArt")
            .sKennzeichen = reader("sBeteiligtenkennzeichen").ToString
            .sBetreffzeile1 = reader("sBetreffzeile1").ToString
            .sBetreffzeile2 = reader("sBetreffzeile2").ToString
            .sBetreffzeile3 = reader("sBetreffzeile3").ToString
            .lAnsprechpartnerNr = reader("iIDAnsprechpartner")
            .bDeaktiviert = DirectCast(reader("bDeaktiviert"), Boolean)
            If DirectCast(reader("bVorsteuerabzug"), Boolean) Then .yVorsteuerabzug = 1
            .dSelbstbeteiligung = reader("cSelbstbeteiligung")
            .lAdressnummer = reader("iAdressnummer")

        End With
        Return beteiligter
    End Function

    ''' <summary>
    ''' Same mapping as CreateBeteiligterFromDbReader, with the same NULL behaviour, but text fields
    ''' are trimmed; the joined read in LeseBeteiligte uses this version.
    ''' </summary>
    Public Function CreateBeteiligterFromDataRow(ByVal dataRow As DataRow) As clsAktenbeteiligter

        Dim datenReihe As DataRow = dataRow
        Dim beteiligter As New clsAktenbeteiligter

        With beteiligter

            .lRangfolge = datenReihe("iRangfolge")
            .lUnterbeteiligte = datenReihe("iUnterbeteiligte")
            .lBeteiligtenArt = datenReihe("iBeteiligtenArt")
            .sKennzeichen = datenReihe("sBeteiligtenkennzeichen").ToString.Trim
            .sBetreffzeile1 = datenReihe("sBetreffzeile1").ToString.Trim
            .sBetreffzeile2 = datenReihe("sBetreffzeile2").ToString.Trim
            .sBetreffzeile3 = datenReihe("sBetreffzeile3").ToString.Trim
            .lAnsprechpartnerNr = datenReihe("iIDAnsprechpartner")
            .bDeaktiviert = DirectCast(datenReihe("bDeaktiviert"), Boolean)
            If DirectCast(datenReihe("bVorsteuerabzug"), Boolean) Then .yVorsteuerabzug = 1
            .dSelbstbeteiligung = datenReihe("cSelbstbeteiligung")
            .lAdressnummer = datenReihe("iAdressnummer")

        End With
        Return beteiligter
    End Function

    ''' <summary>
    ''' Reads the partner shares of a file in iIDSozien order, one clsSozietaet per row.
    ''' </summary>
    Friend Function LeseSozienAnteile(ByRef colSozien As colSozietaetsAnteile, ByVal sGuidAkte As String, Optional ByVal sAktennummer As String = "") As Boolean
        Dim dbAktsatz As DbDataReader = Nothing

        Try
            ' Any failure while resolving the GUID returns False before a query is sent.
            Try
                If sGuidAkte.Length = 0 Then sGuidAkte = Get_GuidAkte(sAktennummer).ToString
                If sGuidAkte.Length = 0 Then
                    LeseSozienAnteile = False
                    Exit Function
                End If
            Catch ex As Exception
                LeseSozienAnteile = False
                Exit Function
            End Try

            dbAktsatz = AdrAktDS.Fill_Data("SELECT * FROM tblFibuSozienanteile where GUIDAkte='" & sGuidAkte.Replace("'", "''") & "' order by iIDSozien")
            If dbAktsatz.HasRows Then
                With dbAktsatz
                    Do While dbAktsatz.Read
                        Dim soz_beteiligter As New clsSozietaet

                        soz_beteiligter.sSachbearbeiterKürzel = dbAktsatz("sSB").ToString.Trim
                        soz_beteiligter.dAnteil = dbAktsatz("cAnteil")
                        colSozien.Add(soz_beteiligter)
                    Loop
                End With
            End If
            LeseSozienAnteile = True
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "LeseSozienAnteile")
        Finally
            dbAktsatz.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads the follow-up entries of a file in iIDWiedervorlage order and appends one
    ''' clsWiedervorlagen per row.
    ''' </summary>
    Friend Function LeseWiedervorlagen(ByRef colWiedervorlage As colWiedervorlagen, ByVal sGuidAkte As String, Optional ByVal sAktennummer As String = "") As Boolean
        Dim dbAktsatz As DbDataReader = Nothing

        If sGuidAkte.Length = 0 Then sGuidAkte = Get_GuidAkte(sAktennummer).ToString
        If sGuidAkte.Length = 0 Then
            LeseWiedervorlagen = False
            Exit Function
        End If
        Try

            dbAktsatz = AdrAktDS.Fill_Data("SELECT * FROM tblAktenWiedervorlagen where GUIDAkte='" & sGuidAkte.Replace("'", "''") & "' order by iIDWiedervorlage")
            If dbAktsatz.HasRows Then
                Do While dbAktsatz.Read
                    Dim wiedervorlg_akte As New clsWiedervorlagen
                    With dbAktsatz
                        wiedervorlg_akte.sWiedervorlageSB = .Item("sWiedervorlageSachbearbeiter").ToString.Trim
                        ' DirectCast requires a real date, so a NULL follow-up date ends the read
                        ' in the Catch with False.
                        wiedervorlg_akte.dtWiedervorlagedatum = DirectCast(.Item("dtWiedervorlage"), Date)
                        wiedervorlg_akte.lWiedervorlageGrund = .Item("iWiedervorlageGrund")
                        wiedervorlg_akte.sWiedervorlageturnus = .Item("sWiedervorlageturnus").ToString
                        wiedervorlg_akte.lWiedervorlagezeitaufwand = .Item("iWiedervorlagezeitaufwand")
                        wiedervorlg_akte.sWiedervorlageGrund = .Item("sWiedervorlageGrund").ToString.Trim
                        wiedervorlg_akte.sBemerkung = .Item("sBemerkung").ToString.Trim
                        wiedervorlg_akte.sGUID = .Item("GUIDWiedervorlage").ToString
                        colWiedervorlage.Add(wiedervorlg_akte)
                    End With
                Loop
            End If
            LeseWiedervorlagen = True
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "LeseWiedervorlagen")
            LeseWiedervorlagen = False
        Finally
            dbAktsatz.Close()
            ' Unlike LeseBeteiligte and LeseSozienAnteile, this method also closes the AdrAktDS
            ' connection after each call.
            Me.AdrAktDS.closeConnection()
        End Try
    End Function

    ''' <summary>
    ''' Fills the status text and the planned next action for a file number. With several matching
    ''' rows the last one wins. With none, both ByRef strings keep their incoming values and the
    ''' result is still True.
    ''' </summary>
    Friend Function aktenstandlesen(ByVal sAktennummer As String, ByRef sbemerkung As String, ByRef sGeplanteFolgeaktion As String) As Boolean
        Dim dbAktsatz As DbDataReader = Nothing

        Try

            dbAktsatz = AdrAktDS.Fill_Data("SELECT * FROM tblakten WHERE sAktennummer='" & sAktennummer.Replace("'", "''") & "'")

            If dbAktsatz.HasRows Then
                With dbAktsatz
                    Do While dbAktsatz.Read()
                        sbemerkung = .Item("sAktenstand").ToString
                        sGeplanteFolgeaktion = .Item("sKünftigeAktion").ToString
                    Loop
                End With
            End If
            dbAktsatz.Close()
            Aktenstandlesen = True
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "Aktenstandlesen")
            Aktenstandlesen = False
        Finally
            dbAktsatz.Close()
            AdrAktDS.closeConnection()
        End Try
    End Function
    ''' <summary>
    ''' Returns the accounting sub-file number as "running number/two-digit year", or an empty
    ''' string when no row matches or an error occurs.
    ''' </summary>
    Friend Function liefereInterneUnteraktennummerFibu(ByVal sAktennummer As String) As String
        Dim dbAktsatz As DbDataReader = Nothing
        Dim lHauptaktennummer As Int32
        Dim lJahrgang As Int32
        Dim lUnteraktennummer As Byte
        liefereInterneUnteraktennummerFibu = System.String.Empty
        Dim ersteStelleLaufendeNummer As Integer = 2

        Try
            ' trenneAkte splits the file number into main number, year and sub-file number through
            ' its ByRef arguments.
            trenneAkte(sAktennummer, lHauptaktennummer, lJahrgang, lUnteraktennummer, False, True)

            dbAktsatz = AdrAktDS.Fill_Data("select * from tblFibuUnterAkte where iaktejahrgangUnterakte=" _
                        & SubtractYearOffset(lJahrgang, ersteStelleLaufendeNummer).ToString _
                        & " and iLaufendeNummerHauptakte=" _
                        & lHauptaktennummer.ToString _
                        & " and iIDUnterakte=" _
                        & lUnteraktennummer.ToString)
            ' If SubtractYearOffset(lJahrgang) yields 2024 and the row holds 7, the result is
            ' 7/24, since Substring drops the first two digits; with several rows the last one
            ' wins.
            If dbAktsatz.HasRows Then
                With dbAktsatz
                    Do While dbAktsatz.Read
                        'Jahr abschneiden
                        liefereInterneUnteraktennummerFibu = .Item("ilaufendeNummerUnterakte").ToString _
                                          & "/" _
                                          & SubtractYearOffset(lJahrgang).ToString.Substring(ersteStelleLaufendeNummer)
                    Loop
                End With
            End If
            dbAktsatz.Close()
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "liefereInterneUnteraktennummerFibu")
            liefereInterneUnteraktennummerFibu = String.Empty
        Finally
            dbAktsatz.Close()
            AdrAktDS.closeConnection()
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest running number of a year, 0 when the year has no files, and also 0 after
    ''' an error since the result is then never set.
    ''' </summary>
    Friend Function LieferLetzteAktenNr_SQL(ByVal Jahrgang As Integer) As Integer
        Dim dbAktsatz As DbDataReader = Nothing

        Try

            dbAktsatz = AdrAktDS.Fill_Data("select Max(ilaufendeNummer) as LetzteAktenNummer from tblAkten where iaktenjahrgang=" & Jahrgang.ToString)

            If dbAktsatz.HasRows Then
                With dbAktsatz
                    dbAktsatz.Read()
                    ' MAX always returns one row, holding NULL when nothing matches, so NULL is
                    ' the empty case.
                    If dbAktsatz("LetzteAktenNummer") Is System.DBNull.Value Then
                        LieferLetzteAktenNr_SQL = 0
                    Else
                        LieferLetzteAktenNr_SQL = dbAktsatz("LetzteAktenNummer")
                    End If
                End With

            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "LieferLetzteAktenNr_SQL")

        Finally
            dbAktsatz.Close()
            AdrAktDS.closeConnection()
        End Try

    End Function

    ''' <summary>
    ''' Fills the first and last file year from MIN and MAX. On an empty table both are NULL, so the
    ''' ByRef values stay unchanged while the result is still True. Errors leave the result False.
    ''' </summary>
    Friend Function AktenJahrgängeErmitteln_SQL(ByRef iErsterJahrgang As Integer, ByRef iLetzterJahrgang As Integer) As Boolean
        Dim dbAktsatz As DbDataReader = Nothing

        Try

            dbAktsatz = AdrAktDS.Fill_Data("select Max(iaktenjahrgang) as lLetzterJahrgang,min(iaktenjahrgang) as lErsterJahrgang from tblAkten")

            If dbAktsatz.HasRows Then
                With dbAktsatz
                    dbAktsatz.Read()
                    ' The column names differ in case from the aliases; lookup by name on the
                    ' reader falls back to a case-insensitive match.
                    If dbAktsatz("lLetzterjahrgang") IsNot System.DBNull.Value Then
                        iLetzterJahrgang = dbAktsatz("lLetzterjahrgang")
                    End If
                    If dbAktsatz("lErsterjahrgang") IsNot System.DBNull.Value Then
                        iErsterJahrgang = dbAktsatz("lErsterjahrgang")
                    End If
                    AktenJahrgängeErmitteln_SQL = True
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "AktenJahrgängeErmitteln_SQL")

        Finally
            dbAktsatz.Close()
            AdrAktDS.closeConnection()
        End Try
    End Function


    ''' <summary>
    ''' Returns the note of the first file matching the number, or an empty string when none matches
    ''' or an error occurs.
    ''' </summary>
    Friend Function leseAktennotiz_sql(ByVal sAktennummer As String) As String
        Dim dbAktsatz As DbDataReader = Nothing

        Try

            dbAktsatz = AdrAktDS.Fill_Data("SELECT sAktennotiz FROM tblAkten where sAktennummer='" & sAktennummer.Replace("'", "''") & "'")

            If dbAktsatz.HasRows Then
                With dbAktsatz
                    dbAktsatz.Read()
                    leseAktennotiz_sql = dbAktsatz("saktennotiz").ToString
                End With
            Else
                leseAktennotiz_sql = String.Empty
            End If

        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "LeseAktennotiz_sql")
            leseAktennotiz_sql = String.Empty

        Finally
            dbAktsatz.Close()
            AdrAktDS.closeConnection()
        End Try
    End Function
    ''' <summary>
    ''' Creates a SqlParameter with the given type, size, direction and source column, disables null
    ''' mapping, and adds it to the collection; the value defaults to Nothing.
    ''' </summary>
    Private Sub AddNewParameter(Parameters As DbParameterCollection,
                                parameterName As String,
                                dbType As DbType,
                                size As Integer,
                                direction As ParameterDirection,
                                sourceColumn As String,
                                SourceVersion As DataRowVersion,
                                Optional Value As Object = Nothing)
        Dim param As New SqlClient.SqlParameter
        param.ParameterName = parameterName
        param.DbType = dbType
        param.Size = size
        param.Direction = direction
        param.SourceColumn = sourceColumn
        param.SourceVersion = SourceVersion
        param.SourceColumnNullMapping = False
        param.Value = Value
        Parameters.Add(param)
        param = Nothing
    End Sub

    ''' <summary>
    ''' Computes the next free file number for a year. A negative year means the current year.
    ''' Returns an empty structAkte when the number would exceed the allowed digits, and Nothing
    ''' after an error.
    ''' </summary>
    Friend Function Get_NextAktennummer(ByVal iJahrgang As Integer, ByVal lsSB As String) As structAkte
        Dim iNeueAktennummer As Integer
        Dim sNeueAktennummer As String = String.Empty
        Dim dbAktsatz As DbDataReader = Nothing
        Dim sSql As String = String.Empty
        Dim niedrigsteNummerKonvertiert As Integer = 0
        Dim nummernKreis As Integer
        If iJahrgang < 0 Then
            iJahrgang = Microsoft.VisualBasic.DateAndTime.Year(Microsoft.VisualBasic.DateAndTime.Now)
        End If
        ' When setting 649 contains "A", ermittleAnlageNummernkreis returns a SQL condition that
        ' is appended to the WHERE clause and sets the start value used when the year has no
        ' numbers yet.
        If RARuntime.Instance.RADat(649).IndexOf("A") > -1 Then
            sSql = ermittleAnlageNummernkreis(lsSB, niedrigsteNummerKonvertiert, nummernKreis)
        End If

        sSql = " SELECT Max(tblAkten.iLaufendeNummer) as ilfdnummer FROM tblAkten where iaktenjahrgang=" & iJahrgang & sSql

        Try
            dbAktsatz = AdrAktDS.Fill_Data(sSql)
            If dbAktsatz.HasRows Then
                Do While dbAktsatz.Read
                    If dbAktsatz.Item(0) Is System.DBNull.Value Then
                        ' For the year 2050, numbering starts at 1000 at the least.
                        iNeueAktennummer = niedrigsteNummerKonvertiert
                        If iJahrgang = 2050 And iNeueAktennummer < 1000 Then iNeueAktennummer = 1000
                    Else
                        ' For example, a highest number of 41 in 2024 gives 42 and, after
                        ' formatting, 42/24.
                        iNeueAktennummer = dbAktsatz.Item(0) + 1
                    End If
                    ' The limit is 999999 when six-digit file numbers are enabled and setting 697
                    ' contains "G", otherwise 99999, so 100000 is refused under the five-digit
                    ' limit.
                    If iNeueAktennummer > If(RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.AkteAuf6Stellen) AndAlso RARuntime.Instance.RADat(697).Contains("G"), 999999, 99999) Then
                        Return New structAkte
                    End If
                Loop
            Else
                iNeueAktennummer = 1
                If iJahrgang = 2050 And iNeueAktennummer < 1000 Then iNeueAktennummer = 1000
            End If

            ' Substring(2) keeps the last two digits of a four-digit year, for example 2024 gives
            ' 24.
            sNeueAktennummer = iNeueAktennummer.ToString & "/" & iJahrgang.ToString.Substring(2)

            Get_NextAktennummer = New structAkte(sNeueAktennummer, iJahrgang, iNeueAktennummer, 0, Nothing)

        Catch ex As Exception

            MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "Get_NextAktennummer")
            Get_NextAktennummer = Nothing

        Finally
            dbAktsatz.Close()
            ' This method closes DBConnection directly instead of calling closeConnection like the
            ' other readers.
            AdrAktDS.DBConnection.Close()

        End Try

    End Function

End Class
