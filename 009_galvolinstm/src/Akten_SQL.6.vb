' Saves a file record (Akte) and its dependent data in one transaction on the shared AdrAktDS
' connection. Save_Akte first settles the file number: it splits a given number or fetches the
' next free one. It then picks insert or update SQL, binds every field onto the shared command,
' and runs it. After that it writes any sub-file row, hourly rates, parties, follow-ups, handlers,
' history and partner shares in that order; any failing step rolls back and yields an empty
' string. SchreibeStundensaetze and SchreibeHistorie replace a file's rows by deleting them and
' inserting them again. schreibeAktennotiz_sql updates only the note, on its own, and closes the
' connection afterwards.
Option Explicit On
Option Strict On

Imports talrevik.central.database.tier
Imports talrevik.central.routines
Imports talrevik.central.user.interface.components
Imports galvolin.adressdatenDS
Imports galvolin.common
Imports galvolin.common.ramain
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Partial Friend Class Akten_SQL
    ''' <summary>
    ''' Returns the saved file number on success, with "-" and the sub-file number appended when one
    ''' exists. It returns "2627" when the main insert or update hits a duplicate key. It returns an
    ''' empty string for any other failure, including a number that cannot be resolved.
    ''' </summary>
    Private Function Save_Akte(ByVal clsakte As clsAkte,
                               ByVal bneu As Boolean,
                               ByVal leseArt As clsAktenroutinen.raEnumlleseart) As String

        Dim sMandant As String = String.Empty
        Dim sGegner As String = String.Empty
        Dim sTempSQL As String = String.Empty
        Dim sSQL As String = String.Empty
        ' Starts with an empty number, the current year, zero running and sub-file numbers and no
        ' Guid; these defaults survive only when no number is split or fetched below.
        Dim AkteZeile As New structAkte(String.Empty, Year(Now), 0, 0, Nothing)

        If bneu Then
            ' Only new files get the current user's dictation mark; updates keep whatever the
            ' object already holds.
            clsakte.sdiktatzeichenerfasser = RAclsBenutzer.Instance.sDiktatzeichen
        End If

        Try
            Try
                ' 1. Neuanlage oder Update?
                If clsakte.sAktennummer.Length > 0 Then
                    ' A file that already carries a number is split into its parts; only a new
                    ' file without a number draws the next free one for its year and handler.
                    AkteZeile = Split_Akte(clsakte.sAktennummer)
                Else
                    If bneu Then
                        AkteZeile = Get_NextAktennummer(clsakte.lAktenJahrgang, clsakte.sAktensachbearbeiter)
                    End If
                End If

                ' In VB an empty string equals Nothing, so both an unnumbered update and a failed
                ' number lookup end here, before any transaction is opened.
                If AkteZeile.Aktennummer = Nothing Then
                    Save_Akte = String.Empty
                    Exit Function
                End If

                ' Insert SQL is used only for a new file whose number has no Guid yet. A "new"
                ' file whose number already exists falls through to the update path, and because
                ' bneu stays True its number parameters are still bound.
                If bneu AndAlso (Get_GuidAkte(clsakte.sAktennummer.Trim) = Guid.Empty) Then
                    sTempSQL = Get_NewAkteSQLstring()
                Else
                    AkteZeile.GuidAkte = Get_GuidAkte(clsakte.sAktennummer.Trim)
                    ' Guid is a structure, so comparing with Nothing tests for Guid.Empty; an
                    ' update for an unknown number aborts here without touching the database.
                    If AkteZeile.GuidAkte = Nothing Then
                        Save_Akte = String.Empty
                        Exit Function
                    End If
                    sTempSQL = Get_UpdateAkteSQLstring()
                End If

                ' From here on every failure path must roll back, because the transaction stays
                ' open on AdrAktDS until CommitTransaktion.
                AdrAktDS.BeginTransaktion()

                ' 2. Hauptdaten schreiben
                With AdrAktDS.CmdCommand
                    .CommandText = sTempSQL
                    .CommandType = CommandType.Text
                    .Transaction = AdrAktDS.Get_Transaction

                    ' CmdCommand is shared with other methods, so leftover parameters from an
                    ' earlier statement are removed before this one is bound.
                    While .Parameters.Count > 0
                        .Parameters.RemoveAt(0)
                    End While
                    ' bei Neuanlage nächste Aktennummer
                    If bneu Then
                        ' Builds the full number with its sub-file suffix, e.g. sub-file 2 adds
                        ' "-2". When the parsed number reports a party type, the formatted form
                        ' from clsAktennummer replaces it.
                        If AkteZeile.Unterakte > 0 Then AkteZeile.Aktennummer += "-" + AkteZeile.Unterakte.ToString
                        Dim clsTempAkte As New clsAktennummer(AkteZeile.Aktennummer, True, True)
                        If clsTempAkte.BeteiligtenArt.Length > 0 Then _
                            AkteZeile.Aktennummer = clsTempAkte.GetAktennummerMitUnterakte
                        AddNewParameter(.Parameters, "@sAktennummer", DbType.String, 15, ParameterDirection.Input,
                                           "sAktennummer", DataRowVersion.Current, AkteZeile.Aktennummer.Trim)
                        AddNewParameter(.Parameters, "@iLaufendeNummer", DbType.Int32, 2, ParameterDirection.Input,
                                           "iLaufendeNummer", DataRowVersion.Current, AkteZeile.Nummer)
                        AddNewParameter(.Parameters, "@iaktenjahrgang", DbType.Int32, 2, ParameterDirection.Input, "iaktenjahrgang", DataRowVersion.Current, AkteZeile.Jahrgang)
                        AddNewParameter(.Parameters, "@yIDUnterakte", DbType.Byte, 2, ParameterDirection.Input,
                                           "yIDUnterakte", DataRowVersion.Current, AkteZeile.Unterakte)
                        ' A fresh Guid is created only when no existing one was found, so an
                        ' existing file keeps its identity.
                        If AkteZeile.GuidAkte = Guid.Empty Then
                            AkteZeile.GuidAkte = Guid.NewGuid
                        End If
                    End If
                    LogDatei("PutAkte -Hauptdaten- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Gestartet, Nothing)

                    AddNewParameter(.Parameters, "@GuidAkte", DbType.Guid, 9, ParameterDirection.Input, "GuidAkte",
                                       DataRowVersion.Current, AkteZeile.GuidAkte)
                    AddNewParameter(.Parameters, "@saktenkurzbezeichnung", DbType.String, 256, ParameterDirection.Input,
                                       "saktenkurzbezeichnung", DataRowVersion.Current, clsakte.ToEmpty(clsakte.sAktenkurzbezeichnung_1))
                    AddNewParameter(.Parameters, "@saktenbezeichnung", DbType.String, 256, ParameterDirection.Input, "saktenbezeichnung",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sAktenlangbezeichnung_1))
                    ' Mandant and Gegner start as Nothing and are filled only when
                    ' TrenneMandantGegner succeeds further down; otherwise they are sent as
                    ' Nothing.
                    AddNewParameter(.Parameters, "@sMandant", DbType.String, 256, ParameterDirection.Input,
                                        "sMandant", DataRowVersion.Current, Nothing)
                    AddNewParameter(.Parameters, "@sGegner", DbType.String, 256, ParameterDirection.Input,
                                        "sGegner", DataRowVersion.Current, Nothing)
                    AddNewParameter(.Parameters, "@sAktenBezeichnungZusatz", DbType.String, 256, ParameterDirection.Input, "sAktenBezeichnungZusatz",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sAktenBezeichnungZusatz))
                    AddNewParameter(.Parameters, "@saktenkennzeichen", DbType.String, 5, ParameterDirection.Input, "saktenkennzeichen",
                                        DataRowVersion.Current, clsakte.sAktenkennzeichen.Trim)
                    AddNewParameter(.Parameters, "@yaktenart", DbType.Byte, 2, ParameterDirection.Input, "yaktenart",
                                        DataRowVersion.Current, CByte(CInt(clsakte.lAktenTyp)))
                    AddNewParameter(.Parameters, "@yanzahlauftraggeber", DbType.Byte, 2, ParameterDirection.Input,
                                       "yanzahlauftraggeber", DataRowVersion.Current, clsakte.lAnzahlAuftraggeber)
                    AddNewParameter(.Parameters, "@sAktensachbearbeiter", DbType.String, 2, ParameterDirection.Input, "sAktensachbearbeiter",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sAktensachbearbeiter))
                    AddNewParameter(.Parameters, "@ireferat", DbType.Int16, 2, ParameterDirection.Input, "ireferat",
                                        DataRowVersion.Current, clsakte.lReferat)
                    AddNewParameter(.Parameters, "@bAkteAusDatenImport", DbType.Boolean, 1, ParameterDirection.Input, "bAkteAusDatenImport",
                                               DataRowVersion.Current, clsakte.bAkteAusDatenImport)
                    AddNewParameter(.Parameters, "@caktenumsatz", DbType.Currency, 4, ParameterDirection.Input, "caktenumsatz",
                                        DataRowVersion.Current, clsakte.cAktenumsatz)
                    AddNewParameter(.Parameters, "@cSaldoForderungskonto", DbType.Currency, 4, ParameterDirection.Input, "cSaldoForderungskonto",
                                        DataRowVersion.Current, clsakte.clsInfoDatei.curSaldoForderung)
                    AddNewParameter(.Parameters, "@cSaldoAktenkonto", DbType.Currency, 4, ParameterDirection.Input, "cSaldoAktenkonto",
                                        DataRowVersion.Current, clsakte.clsInfoDatei.curSaldoAktenkonto)
                    AddNewParameter(.Parameters, "@cGegenstandswert", DbType.Currency, 4, ParameterDirection.Input, "cGegenstandswert",
                                        DataRowVersion.Current, clsakte.cGegenstandswert)
                    AddNewParameter(.Parameters, "@dtablage", DbType.DateTime, 8, ParameterDirection.Input, "dtablage",
                                        DataRowVersion.Current, ToNullDatum(clsakte.dtAblagedatum))
                    AddNewParameter(.Parameters, "@dtanlage", DbType.DateTime, 8, ParameterDirection.Input,
                                        "dtanlage", DataRowVersion.Current, ToDBNull(clsakte.dtAnlagedatum))
                    AddNewParameter(.Parameters, "@iablagenummer", DbType.Int32, 2, ParameterDirection.Input, "iablagenummer",
                                       DataRowVersion.Current, clsakte.lAblagenummer)

                    AddNewParameter(.Parameters, "@yMindestzeit", DbType.Byte, 2, ParameterDirection.Input, "yMindestzeit",
                                       DataRowVersion.Current, clsakte.lMindestZeit)
                    AddNewParameter(.Parameters, "@sGerichtsstand", DbType.String, 1, ParameterDirection.Input, "sGerichtsstand",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sGerichtsstand))
                    AddNewParameter(.Parameters, "@shonorarschlüssel", DbType.String, 2, ParameterDirection.Input, "shonorarschlüssel",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sHonorarschlüssel, False))
                    AddNewParameter(.Parameters, "@sVerfahrensStatus", DbType.String, 3, ParameterDirection.Input, "sVerfahrensStatus",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sVerfahrensstatus))
                    AddNewParameter(.Parameters, "@sInsolvensverfahrensstatus", DbType.String, 1, ParameterDirection.Input, "sInsolvensverfahrensstatus",
                                      DataRowVersion.Current, clsakte.ToEmpty(clsakte.sInsolvensverfahrensstatus))
                    AddNewParameter(.Parameters, "@sMandatsStatus", DbType.String, 1, ParameterDirection.Input, "sMandatsStatus",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sMandatsstatus))
                    ' Placeholder that is always overwritten after binding, with the trimmed
                    ' status remark or an empty string.
                    AddNewParameter(.Parameters, "@sAktenstand", DbType.String, 5, ParameterDirection.Input, "sAktenstand",
                                        DataRowVersion.Current, Nothing)
                    AddNewParameter(.Parameters, "@sKünftigeAktion", DbType.String, 80, ParameterDirection.Input, "sKünftigeAktion",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.clsInfoDatei.sGeplanteFolgeaktion))
                    AddNewParameter(.Parameters, "@sAktenNotiz", DbType.String, 99999999, ParameterDirection.Input, "sAktenNotiz",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sAktenNotiz, False))
                    AddNewParameter(.Parameters, "@sAktenStandort", DbType.String, 40, ParameterDirection.Input, "sAktenStandort",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sAktenStandort))
                    AddNewParameter(.Parameters, "@sbemerkung", DbType.String, 63, ParameterDirection.Input, "sbemerkung",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sAktenBemerkung))
                    AddNewParameter(.Parameters, "@yonlineAufschlagart", DbType.Byte, 2, ParameterDirection.Input, "yonlineAufschlagart",
                                       DataRowVersion.Current, clsakte.OnlineAufschlagArt)
                    AddNewParameter(.Parameters, "@bwebakte", DbType.Boolean, 2, ParameterDirection.Input, "bwebakte",
                                       DataRowVersion.Current, clsakte.bWebAkte)
                    AddNewParameter(.Parameters, "@sDezernat", DbType.String, 4, ParameterDirection.Input, "sDezernat",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sDezernat))
                    AddNewParameter(.Parameters, "@sDiktatzeichenErsteller", DbType.String, 4, ParameterDirection.Input, "sDiktatzeichenErsteller",
                                       DataRowVersion.Current, clsakte.ToEmpty(clsakte.sDiktatzeichenErsteller))
                    AddNewParameter(.Parameters, "@iFarbeAktennotiz", DbType.Int32, 2, ParameterDirection.Input, "iFarbeAktennotiz",
                                           DataRowVersion.Current, clsakte.lFarbeAktennotiz)
                    AddNewParameter(.Parameters, "@bRSVDeckungszusage", DbType.Boolean, 2, ParameterDirection.Input, "bRSVDeckungszusage",
                                           DataRowVersion.Current, clsakte.bRSVDeckungszusage)
                    AddNewParameter(.Parameters, "@dtHonorarvereinbarung", DbType.DateTime, 8, ParameterDirection.Input, "dtHonorarvereinbarung",
                                        DataRowVersion.Current, ToDBNull(clsakte.dtHonorarvereinbarung))
                    AddNewParameter(.Parameters, "@bHonorarvereinbarung", DbType.Boolean, 2, ParameterDirection.Input, "bHonorarvereinbarung",
                                       DataRowVersion.Current, clsakte.bHonorarVereinbarung)
                    ' Any exception while binding the currency is ignored, so the statement then
                    ' runs without a @sWaehrung parameter.
                    Try
                        AddNewParameter(.Parameters, "@sWaehrung", DbType.String, 3, ParameterDirection.Input, "sWaehrung",
                                    DataRowVersion.Current, clsakte.ToEmpty(clsakte.sWaehrung))
                    Catch ex As Exception
                    End Try
                    AddNewParameter(.Parameters, "@dtEAkteArchivierung", DbType.DateTime, 8, ParameterDirection.Input, "dtEAkteArchivierung",
                                       DataRowVersion.Current, ToNullDatum(clsakte.dtEAkteArchivierung))
                    AddNewParameter(.Parameters, "@lAufbewahrungsfrist", DbType.Int32, 2, ParameterDirection.Input, "lAufbewahrungsfrist",
                                       DataRowVersion.Current, clsakte.lAufbewahrungsfrist)
                    AddNewParameter(.Parameters, "@bLoeschschutz", DbType.Boolean, 1, ParameterDirection.Input, "bLoeschschutz",
                                       DataRowVersion.Current, clsakte.bLoeschschutz)
                    AddNewParameter(.Parameters, "@lPruefungGwG", DbType.Int32, 2, ParameterDirection.Input, "lPruefungGwG",
                                       DataRowVersion.Current, clsakte.lPruefungGwG)
                    ' The password parameter is bound only when runtime setting 635 contains this
                    ' marker string.
                    If RARuntime.Instance.RADat(635).Contains("2023.03.24") Then
                        AddNewParameter(.Parameters, "@sPasswort", DbType.String, 255, ParameterDirection.Input, "sPasswort",
                                           DataRowVersion.Current, clsakte.ToEmpty(clsakte.sPasswort))
                    End If

                    ' Splits the short description into client and opponent; both fields are set
                    ' together or left as bound above.
                    If TrenneMandantGegner(clsakte.sAktenkurzbezeichnung, sMandant, sGegner) Then
                        .Parameters("@sMandant").Value = sMandant.Trim
                        .Parameters("@sGegner").Value = sGegner.Trim
                    End If
                    If Not clsakte.clsInfoDatei.sBemerkung Is Nothing Then
                        .Parameters("@sAktenstand").Value = clsakte.clsInfoDatei.sBemerkung.Trim
                    Else
                        .Parameters("@sAktenstand").Value = String.Empty
                    End If

                    ' A SqlException here is handled by the inner Catch; any other exception falls
                    ' to the outer handler.
                    .ExecuteNonQuery()

                    LogDatei("PutAkte -Hauptdaten- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Erfolgreich, Nothing)
                End With
            Catch exsql As SqlException
                AdrAktDS.RollbackTransaktion()
                ' 2627 is the SQL Server error for a unique key violation; returning it lets the
                ' caller tell a duplicate number apart from other failures, which return empty.
                If exsql.Number = 2627 Then 'doppelter Eintrag
                    Return exsql.Number.ToString
                Else
                    Return String.Empty
                End If
            End Try
            Try
                ' A sub-file row is written only for new files with a sub-file number. It takes
                ' the highest running number for the year and adds one, e.g. a highest value of 7
                ' gives 8, or starts at 1 when the year has no rows.
                If bneu AndAlso AkteZeile.Unterakte > 0 Then
                    Dim iLaufendeNummerUnterakte As Integer = 1
                    sTempSQL = "select Top 1  ilaufendeNummerUnterakte as LetzteAktenNummer from tblFibuUnterAkte where " _
                                & "iaktejahrgangUnterakte=" & SubtractYearOffset(AkteZeile.Jahrgang).ToString _
                                & " order by ilaufendeNummerUnterakte desc"

                    Using drAkte As DbDataReader = AdrAktDS.Fill_Data(sTempSQL) 'Lade das Datareader
                        If Not drAkte.HasRows Then
                        Else
                            drAkte.Read()
                            iLaufendeNummerUnterakte = CInt(drAkte.Item("LetzteAktenNummer")) + 1
                        End If
                    End Using

                    ' The values are concatenated into the SQL text; all four are numeric, with
                    ' the year passed through SubtractYearOffset exactly as in the lookup above.
                    sTempSQL = "Insert INTO tblFibuUnterakte " _
                              & "(iIDUnterakte,iAktejahrgangUnterakte,ilaufendeNummerUnterakte,iLaufendeNummerHauptakte) " _
                              & "values(" & CStr(AkteZeile.Unterakte) & "," _
                              & SubtractYearOffset(AkteZeile.Jahrgang).ToString _
                              & "," & CStr(iLaufendeNummerUnterakte) _
                              & "," & CInt(AkteZeile.Nummer) & ")"
                    AdrAktDS.Insert_Data(sTempSQL, True, False)
                End If
            Catch ex As Exception
                ' Any failure while writing the sub-file row undoes the main record as well.
                AdrAktDS.RollbackTransaktion()
                Return String.Empty
            End Try
            LogDatei("PutAkte -Schreibe Stundensätze- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
            ' Hourly rates are written on every save, whatever leseArt holds.
            If SchreibeStundensaetze(clsakte.lstStundensaetze, AkteZeile.GuidAkte) = False Then
                ' Fehler!
                AdrAktDS.RollbackTransaktion()
                Return String.Empty
            End If

            ' Parties are written when the "no parties" flag is absent, or when every
            ' RaAlleDatenLesen bit is set. For example, leseArt carrying only
            ' RALeseKeineBeteiligte skips this step.
            If (leseArt And clsAktenroutinen.raEnumlleseart.RALeseKeineBeteiligte) = 0 Or _
                      (leseArt And clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen) = clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen Then
                ' 3. Beteiligte
                LogDatei("PutAkte -Schreibe Beteiligte- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Gestartet, Nothing)

                If SchreibeBeteiligte(clsakte.colAktenbeteiligte, AkteZeile.GuidAkte) = False Then
                    ' Fehler!
                    AdrAktDS.RollbackTransaktion()
                    Return String.Empty
                End If
                ' Runs only after the parties were written; its own errors are swallowed, so
                ' logging cannot abort the save.
                LogBeteiligte(clsakte)
            End If

            ' Follow-ups are replaced only when the caller asked for them via RaLeseWV.
            If (leseArt And clsAktenroutinen.raEnumlleseart.RaLeseWV) = clsAktenroutinen.raEnumlleseart.RaLeseWV Then
                ' 4. Wiedervorlagen:
                LogDatei("PutAkte -Schreibe Wiedervorlagen- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
                If SchreibeWiedervorlagen(clsakte.colWiedervorlagen, AkteZeile.GuidAkte) = False Then
                    ' Fehler!
                    AdrAktDS.RollbackTransaktion()
                    Return String.Empty
                End If
            End If

            LogDatei("PutAkte -Schreibe Sachbearbeiter- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
            ' Handlers are written on every save, independent of leseArt.
            If SchreibeSachbearbeiter(clsakte.colSBsZurAkte, AkteZeile.GuidAkte) = False Then
                ' Fehler!
                AdrAktDS.RollbackTransaktion()
                Return String.Empty
            End If

            ' History is rewritten only with RaLeseInfo.
            If (leseArt And clsAktenroutinen.raEnumlleseart.RaLeseInfo) = clsAktenroutinen.raEnumlleseart.RaLeseInfo Then
                ' 5.Historie
                LogDatei("PutAkte -Schreibe Historie- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
                If SchreibeHistorie(clsakte.clsInfoDatei.colInfoDatei, AkteZeile.GuidAkte) = False Then
                    ' Fehler!
                    AdrAktDS.RollbackTransaktion()
                    Return String.Empty
                End If
            End If

            ' 6. Sozienanteile
            If RARuntime.Instance.RADat(184).IndexOf("200") > -1 Then
                ' Partner shares need both runtime setting 184 containing "200" and the RaLeseInfo
                ' flag.
                If (leseArt And clsAktenroutinen.raEnumlleseart.RaLeseInfo) = clsAktenroutinen.raEnumlleseart.RaLeseInfo Then
                    LogDatei("PutAkte -Schreibe Sozienanteile- Akte:" + AkteZeile.Aktennummer, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Gestartet, Nothing)
                    If SchreibeSozienanteile(clsakte.clsInfoDatei.colSotietätsAnteile, AkteZeile.GuidAkte) = False Then
                        ' Fehler!
                        AdrAktDS.RollbackTransaktion()
                        Return String.Empty
                    End If
                End If
            End If

            ' Commit happens only after every enabled step reported success.
            AdrAktDS.CommitTransaktion()
            If AkteZeile.Unterakte > 0 Then
                Return AkteZeile.Aktennummer + "-" + AkteZeile.Unterakte.ToString
            Else
                Return AkteZeile.Aktennummer
            End If
        Catch ex As Exception
            ' Catches everything not handled above, including failures from the step helpers. It
            ' rolls back, shows the error with its stack trace, and returns empty.
            AdrAktDS.RollbackTransaktion()
            MsgBox(ex.Message.ToString() & vbNewLine & ex.StackTrace.ToString(),
                   MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "MSSQLAkten.putAkte_sql Akte:" & AkteZeile.Aktennummer)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Writes one log entry per party through LogAktenBeteiligter. A missing file or party
    ''' collection logs nothing.
    ''' </summary>
    Private Shared Sub LogBeteiligte(ByVal akte As clsAkte)

        Try
            If akte Is Nothing OrElse akte.colAktenbeteiligte Is Nothing Then Exit Sub

            For Each ab As clsAktenbeteiligter In akte.colAktenbeteiligte
                LogAktenBeteiligter(akte, ab)
            Next
        Catch ex As Exception
            ' Logging Fehler dürfen nicht zum Datenverlust führen
        End Try
    End Sub
    ''' <summary>
    ''' Writes the note straight to tblAkten by file number, outside Save_Akte's transaction. It
    ''' returns True only when Update_Data reports exactly 1; an exception shows a message and
    ''' returns False.
    ''' </summary>
    Friend Function schreibeAktennotiz_sql(ByVal sAktennummer As String, ByVal sAktennotiz As String) As Boolean
        Try
            ' Single quotes are doubled so they stay inside the SQL literal, e.g. it's becomes
            ' it''s; the file number gets the same treatment below.
            Dim sSQL As String = "Update tblAkten Set sAktennotiz='" & Replace(sAktennotiz, "'", "''") & "'"

            sSQL &= " WHERE saktennummer = '" & Replace(sAktennummer, "'", "''") & "'"

            schreibeAktennotiz_sql = (AdrAktDS.Update_Data(sSQL) = 1)
        Catch ex As Exception
            MsgBox(ex.Message.ToString() & vbNewLine & ex.StackTrace.ToString(),
                              MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "SchreibeAktennotiz_sql")
            Return False
        Finally
            ' The connection is closed whether the update succeeded or failed.
            AdrAktDS.closeConnection()
        End Try
    End Function

    ''' <summary>
    ''' Replaces all hourly rates of a file by deleting its rows and inserting the list again. It
    ''' returns True when no exception occurs. On an exception the default False is returned after a
    ''' message box, and Save_Akte then rolls back.
    ''' </summary>
    Friend Function SchreibeStundensaetze(ByVal lstStundensaetze As List(Of clsAktenStundensaetze), ByVal GuidAkte As Guid) As Boolean
        Dim lCount As Integer
        Dim sTempSQL As String = String.Empty
        Dim iRetValue As Integer

        Try
            ' The delete runs even for an empty or missing list, so saving with no rates clears
            ' any stored ones.
            AdrAktDS.Delete_Data("Delete from tblAktenStundensaetze where GUIDAkte='" & GuidAkte.ToString & "'")

            If Not lstStundensaetze Is Nothing AndAlso lstStundensaetze.Count > 0 Then
                For lCount = 0 To lstStundensaetze.Count - 1
                    sTempSQL = "Insert tblAktenStundensaetze(GUIDAkte,GUIDAktenStundensatz,sSachbearbeiter,fStundensatz)"
                    ' Each row gets a new Guid. The decimal comma is swapped for a point so the
                    ' SQL literal parses, e.g. 95,5 becomes 95.5.
                    sTempSQL &= "VALUES('" & GuidAkte.ToString & "','" & Guid.NewGuid.ToString & "','" & Replace(lstStundensaetze(lCount).Sachbearbeiter.Trim, "'", "''") &
                                   "'," & lstStundensaetze(lCount).Stundensatz.ToString.Replace(",", ".") & ")"

                    iRetValue = CInt(AdrAktDS.Insert_Data(sTempSQL, False, False))
                    ' The loop stops after index 2, so at most three rates are stored; a list of
                    ' five writes only the first three.
                    Select Case lCount
                        Case 2
                            ' nur 3 Honorare -> dümmer gehts net
                            Exit For
                    End Select
                Next
            End If

            SchreibeStundensaetze = True

        Catch ex As Exception
            MsgBox(ex.Message.ToString() & vbNewLine & ex.StackTrace.ToString(),
                   MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "SchreibeStundensaetze: ")
        End Try

    End Function

    ''' <summary>
    ''' Replaces the history of a file by deleting its rows and inserting each entry again.
    ''' iIDAktenhistorie runs from 1 in collection order. It returns True unless an exception
    ''' occurs; then it shows a message box, returns False, and Save_Akte rolls back.
    ''' </summary>
    Friend Function SchreibeHistorie(ByVal colInfoDatei As colInfoDatei, ByVal GuidAkte As Guid) As Boolean
        Dim lCount As Integer
        Dim sTempSQL As String

        Try
            ' The delete runs before the emptiness check, so an empty or missing collection
            ' removes all stored history.
            AdrAktDS.Delete_Data("DELETE FROM tblAktenhistorie WHERE GUIDAkte = '" & GuidAkte.ToString & "'")

            If Not colInfoDatei Is Nothing AndAlso colInfoDatei.Count > 0 Then
                lCount = 0
                sTempSQL = String.Empty
                Dim iRetValue As Integer
                For Each hz As clsInfo In colInfoDatei
                    lCount += 1
                    ' Only the date part is sent, formatted with the current culture's short date
                    ' pattern, so any time of day is dropped.
                    sTempSQL = "INSERT INTO tblAktenhistorie (GUIDAkte, dtAktenHistorienEintrag, [iTätigkeit], iIDAktenhistorie) " _
                               & "VALUES('" & GuidAkte.ToString & "', '" & hz.dtInfoDatum.ToShortDateString _
                               & "', " & hz.lInfoTyp.ToString & ", " & lCount.ToString & ")"

                    iRetValue = CInt(AdrAktDS.Insert_Data(sTempSQL, False, False))
                Next
            End If

            SchreibeHistorie = True

        Catch ex As Exception
            MsgBox(ex.Message.ToString() & vbNewLine & ex.StackTrace.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "SchreibeHistorie: ")
        End Try
    End Function

End Class
