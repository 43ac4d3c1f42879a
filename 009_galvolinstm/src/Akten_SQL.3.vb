' Reads case files from the database through readers returned by AdrAktDS.Fill_Data and turns them
' into objects or result rows. getAkte_sql resolves a case number to one tblAkten row, asks for a
' password if one is stored, and then fills the object from helper queries that are keyed by the
' file GUID; the read flags decide which parts it loads. LeseNamDateien_SQL and
' AktenVolltextsucheMSSQL build LIKE queries from user input and append their hits to collections
' the caller passes in. Errors are shown in message boxes. Most methods close the shared
' connection in Finally, but LeseStundensaetze and LeseSBsZurAkte do not.
Imports galvolin.common.ramain

Partial Friend Class Akten_SQL

    ''' <summary>
    ''' Returns an empty clsAkte, never Nothing, when the number is empty, ends in "-", cannot be
    ''' split, or matches no row. Otherwise it returns the object built from the matching tblAkten
    ''' row, with its child data loaded according to lLeseart. The default for lLeseart is
    ''' RaAlleDatenLesen.
    ''' </summary>
    Friend Function getAkte_sql(ByVal saktennummer As String, Optional ByVal lLeseart As clsAktenroutinen.raEnumlleseart = clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen) As clsAkte
        ' Advanced at each section so the error box title names the section where an exception
        ' occurred.
        Dim sLog As String = "0"
        Dim sAkteGuid As String = String.Empty
        ' Used as the start index for Substring, so a four-digit year keeps only its last two
        ' digits: "1998".Substring(2) gives "98". It is also passed to SubtractYearOffset.
        Dim iStartPosition As Integer = 2

        Dim tmp As New clsAkte
        Dim rs As System.Data.Common.DbDataReader = Nothing

        If String.IsNullOrEmpty(saktennummer) Then
            Return tmp
        End If
        ' A number that ends with the sub-file separator has no sub-file id, so no lookup is
        ' tried.
        If saktennummer.EndsWith("-") Then
            Return tmp
        End If
        If InStr(saktennummer, "/") < 0 Then
            Return tmp
        End If

        sLog = "1"
        Try

            ' Split_Akte supplies the year, running number and sub-file id. A Nothing Aktennummer
            ' means the input could not be parsed, and the Return inside this Try still runs the
            ' Finally cleanup.
            Dim akte = Split_Akte(saktennummer)
            Dim ilaufendeAktennummer As Integer = akte.Unterakte
            If akte.Aktennummer Is Nothing Then
                Return tmp
            End If

            sLog = "2"

            ' A trailing "~" marks an old-structure sub-file number. The number is looked up in
            ' tblFibuUnterakte and rewritten to its main-file form. Example: a row with main
            ' number 123, year 2019 and id 2 turns the input into "123/2019-2" and sets Nummer to
            ' 123 and the sub-file id to 2.
            If saktennummer.EndsWith("~") Then
                saktennummer = saktennummer.TrimEnd("~"c)
                rs = AdrAktDS.Fill_Data("select * from tblFibuUnterakte where iaktejahrgangUnterakte=" & akte.Jahrgang.ToString() & " and ilaufendeNummerunterakte=" & akte.Nummer.ToString())
                If rs.HasRows Then
                    While rs.Read()
                        ' CByte limits the sub-file id to 0–255. A larger stored value throws, and
                        ' the exception goes to the outer Catch.
                        saktennummer = String.Format("{0}/{1}-{2}", CInt(rs("ilaufendeNummerHauptakte")), CInt(rs("iAktejahrgangUnterakte")), CByte(rs("iIDUnterakte")))
                        Dim ilaufendeNummerhauptakte = CInt(rs("ilaufendeNummerHauptakte"))
                        Dim iIDUnterakte = CByte(rs("iIDUnterakte"))

                        trenneAkte(saktennummer, ilaufendeNummerhauptakte, akte.Jahrgang, iIDUnterakte, False, True)
                        akte.Nummer = ilaufendeNummerhauptakte
                        ilaufendeAktennummer = iIDUnterakte

                    End While
                End If
                rs.Close()
            ElseIf akte.Jahrgang < 1970 And akte.Jahrgang > 1920 Then

                ' A year after 1920 and before 1970 is treated as an old-structure sub-file
                ' reference. The match supplies the main-file number and sub-file id, and 50 is
                ' added to the year: 1955 becomes 2005.
                rs = AdrAktDS.Fill_Data("select * from tblFibuUnterakte where iaktejahrgangUnterakte=" & akte.Jahrgang.ToString() & " And ilaufendeNummerunterakte=" & akte.Nummer.ToString())
                If rs.HasRows Then
                    While rs.Read()
                        akte.Nummer = CInt(rs("ilaufendeNummerhauptakte"))
                        akte.Jahrgang += 50
                        ilaufendeAktennummer = CByte(rs("iIDUnterakte"))
                    End While
                End If
                rs.Close()
            End If
            sLog = "3"
            ' The final lookup uses year, running number and sub-file id, all of which may have
            ' been replaced by the old-structure steps above.
            Dim aktenSql = "SELECT * FROM tblakten WHERE iaktenjahrgang=" & akte.Jahrgang.ToString() & " And ilaufendenummer=" & akte.Nummer.ToString() & " And yIDunterakte=" & ilaufendeAktennummer.ToString()

            rs = AdrAktDS.Fill_Data(aktenSql)
            sLog = "4"
            ' A reader that is Nothing or already closed means the query produced nothing usable,
            ' so the empty object is returned.
            If rs Is Nothing OrElse rs.IsClosed Then Return tmp
            If Not rs.HasRows Then
                Return tmp
            End If
            sLog = "5"
            While rs.Read()

                sLog = "6"
                Try

                    ' A non-empty sspasswort opens frmPWD modally. OK marks the file as unlocked
                    ' (3). Any other result marks it as blocked (4) and resets dtAnlagedatum.
                    If rs("sspasswort").ToString().Length > 0 Then
                        Dim frmPasswort As New frmPWD

                        With frmPasswort
                            .sAkte = saktennummer
                            .sPasswort = rs("sspasswort").ToString()
                        End With

                        frmPasswort.ShowDialog()

                        If frmPasswort.DialogResult = DialogResult.OK Then
                            '*** Akte mit Passwort freigeschaltet
                            tmp.yAkteMitPasswort = 3

                        Else
                            '*** Akte mit Passwort blockiert
                            tmp.yAkteMitPasswort = 4
                            tmp.dtAnlagedatum = New DateTime
                        End If
                    End If
                    sLog = "7"
                Catch ex As Exception
                    ' A failure in the password step is only logged, and reading the row
                    ' continues.
                    Logger.AppendEx("read password", ex)

                End Try

                ' clsakte_wrapper builds the result from the current row. If several rows match,
                ' the last row read supplies both the object and the GUID that all later child
                ' queries use.
                tmp = clsakte_wrapper(rs)
                sAkteGuid = rs("GUIDAkte").ToString

            End While
            rs.Close()

            sLog = "8"
            ' Val returns 0 for an empty or non-numeric sub-file field, so only a real sub-file
            ' gets its internal Fibu sub-file number.
            If Val(tmp.sUnterakte) > 0 Then tmp.sUnterAkteZurHauptakte = liefereInterneUnteraktennummerFibu(tmp.sAktennummer)

            sLog = "9"

            ' LeseStundensaetze and LeseSBsZurAkte return Nothing after an error, so these members
            ' can be Nothing.
            tmp.lstStundensaetze = LeseStundensaetze(sAkteGuid)
            sLog = "10"
            tmp.colSBsZurAkte = LeseSBsZurAkte(sAkteGuid)

            sLog = "11"
            Dim tmpUnterakte As clsUnterakte
            ' A number without "-" is a main file. All old-structure sub-files that point to it
            ' are collected in id order and shown as running number plus a two-digit year.
            ' Example: 45 and 1998 give "45/98".
            If Not saktennummer.Contains("-") Then
                rs = AdrAktDS.Fill_Data("select * from tblFibuUnterakte where iaktejahrgangUnterakte=" & SubtractYearOffset(tmp.lAktenJahrgang, iStartPosition).ToString() & " And ilaufendeNummerHauptakte=" & tmp.lLaufendenummer.ToString() & " order by iIDUnterakte")
                sLog = "12"
                If rs.HasRows Then
                    While rs.Read()
                        tmpUnterakte = New clsUnterakte()
                        tmpUnterakte.sAktenNr = rs("ilaufendeNummerUnterakte").ToString() + "/" + rs("iakteJahrgangUnterakte").ToString().Substring(iStartPosition)
                        ' The list is created only when the first row arrives. With no rows it
                        ' stays Nothing and bUnterAktenAlteStruktur keeps its old value.
                        If tmp.colUnterAkteAlteStruktur Is Nothing Then tmp.colUnterAkteAlteStruktur = New List(Of clsUnterakte)
                        tmp.colUnterAkteAlteStruktur.Add(tmpUnterakte)
                        tmp.bUnterAktenAlteStruktur = True
                    End While
                End If
                rs.Close()
            Else
                sLog = "13"
                ' For a sub-file, the old-structure number belonging to this main file and id is
                ' looked up. If several rows match, the last one read wins.
                If Not String.IsNullOrEmpty(tmp.sUnterakte) Then
                    rs = AdrAktDS.Fill_Data("select * from tblFibuUnterakte where iaktejahrgangUnterakte=" & SubtractYearOffset(tmp.lAktenJahrgang, iStartPosition).ToString() & " And ilaufendeNummerHauptakte=" & tmp.lLaufendenummer.ToString() & " And iIDUnterakte=" & tmp.sUnterakte)
                    If rs.HasRows Then
                        While rs.Read()
                            tmp.sUnterAkteZurHauptakte = rs("ilaufendeNummerUnterakte").ToString() + "/" + rs("iakteJahrgangUnterakte").ToString().Substring(iStartPosition)
                        End While
                    End If
                    rs.Close()
                End If
            End If

            ' Each collection is assigned before its flag is checked, so parts that are not read
            ' come back empty rather than Nothing.
            tmp.colAktenbeteiligte = New colAktenbeteiligte
            sLog = "14"
            ' lLeseart is a bit set. Participants are read unless the RALeseKeineBeteiligte bit is
            ' set, and every bit of RaAlleDatenLesen being set forces the read anyway.
            If CBool(lLeseart And clsAktenroutinen.raEnumlleseart.RALeseKeineBeteiligte) = False Or (lLeseart And clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen) = clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen Then LeseBeteiligte(tmp.colAktenbeteiligte, sAkteGuid, "", False)

            tmp.colWiedervorlagen = New colWiedervorlagen
            sLog = "15"
            ' Reminders are loaded only when every bit of RaLeseWV is present in lLeseart.
            If (lLeseart And clsAktenroutinen.raEnumlleseart.RaLeseWV) = clsAktenroutinen.raEnumlleseart.RaLeseWV Then LeseWiedervorlagen(tmp.colWiedervorlagen, sAkteGuid, "")

            sLog = "16"
            ' History and share data are loaded only when the RaLeseInfo bits are all present in
            ' lLeseart.
            If (lLeseart And clsAktenroutinen.raEnumlleseart.RaLeseInfo) = clsAktenroutinen.raEnumlleseart.RaLeseInfo Then
                tmp.clsInfoDatei.colInfoDatei = New colInfoDatei
                LeseAktenhistorie(tmp.clsInfoDatei.colInfoDatei, sAkteGuid, "")

                tmp.clsInfoDatei.colSotietätsAnteile = New colSozietaetsAnteile
                ' Share portions are read only when runtime setting 184 contains "200".
                If RARuntime.Instance.RADat(184).IndexOf("200") > -1 Then LeseSozienAnteile(tmp.clsInfoDatei.colSotietätsAnteile, sAkteGuid, "")

            End If


        Catch ex As Exception
            ' The exception is logged and shown along with the section marker, and the partly
            ' filled tmp is still returned.
            Logger.AppendEx(" EXCEPTION ", ex)
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, 16 + 32 + 4096, "getAkte_sql Abschnitt:  " & sLog)

        Finally
            ' This runs on every exit from the Try, including the early Returns inside it, so the
            ' reader and the connection are closed. The Returns before the Try skip this step.
            If rs IsNot Nothing Then rs.Close()
            AdrAktDS.closeConnection()
        End Try

        Return tmp
    End Function

    ''' <summary>
    ''' Returns one entry per row with the trimmed staff name and its rate. The list is empty when
    ''' there are no rows and Nothing after an error. The shared connection is left open for the
    ''' caller.
    ''' </summary>
    Private Function LeseStundensaetze(ByVal sGUIDAkte As String) As List(Of clsAktenStundensaetze)
        Dim rs As System.Data.Common.DbDataReader

        Try

            ' The GUID is placed inside quotes in the SQL text, so it must not contain a single
            ' quote.
            rs = AdrAktDS.Fill_Data("SELECT * FROM tblAktenStundensaetze where GuidAkte='" + sGUIDAkte + "'")

            Dim colTMP As New List(Of clsAktenStundensaetze)
            Dim clsTMP As clsAktenStundensaetze

            If rs.HasRows Then
                While rs.Read

                    clsTMP = New clsAktenStundensaetze(rs("sSachbearbeiter").ToString().Trim(), CSng(rs("fStundensatz")))

                    colTMP.Add(clsTMP)
                    clsTMP = Nothing
                End While
            End If
            rs.Close()
            Return colTMP

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, 16 + 32 + 4096, "LeseStundensaetze")
            Return Nothing
        Finally
            If rs IsNot Nothing Then rs.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns the staff assigned to the file in lReihenfolge order, or Nothing after an error. The
    ''' connection is left open for the caller.
    ''' </summary>
    Private Function LeseSBsZurAkte(ByVal sGUIDAkte As String) As colSBsZurAkte
        Dim rs As System.Data.Common.DbDataReader = Nothing

        Try

            rs = AdrAktDS.Fill_Data("SELECT saktensachbearbeiter,lReihenfolge FROM tblAktenSachbearbeiter where GuidAkte='" + sGUIDAkte + "' order by lReihenfolge")
            Dim colTMP As New colSBsZurAkte
            Dim clsTMP As clsSBsZurAkte

            If rs.HasRows Then
                While rs.Read

                    clsTMP = New clsSBsZurAkte
                    clsTMP.lReihenfolge = CInt(rs("lReihenfolge"))
                    clsTMP.sAktensachbearbeiter = rs("saktensachbearbeiter").ToString().Trim()

                    colTMP.Add(clsTMP)
                    clsTMP = Nothing
                End While
            End If
            rs.Close()

            Return colTMP

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, 16 + 32 + 4096, "LeseSBsZurAkte")
            Return Nothing
        Finally
            If rs IsNot Nothing Then rs.Close()
        End Try

    End Function

    ''' <summary>
    ''' Searches client names, or opponent names when the input contains "*g", and appends the
    ''' matching files to colDaten. Closed files are skipped unless bAbgelegteZulässig is set.
    ''' Returns True on success and the default False after an error.
    ''' </summary>
    Friend Function LeseNamDateien_SQL(ByVal sSuchString As String, ByVal colDaten As colNamSuche, Optional bAbgelegteZulässig As Boolean = False) As Boolean

        Dim rs As System.Data.Common.DbDataReader = Nothing
        Dim TMP As clsGefundeneAkte
        Dim sMand As String = "smandant"

        Dim sAktenart As String = String.Empty         '*** wurde für Ass-Details erstellt
        Dim sreferat As String = String.Empty         '*** wurde für Ass-Details erstellt

        ' Single quotes are doubled before the term goes into SQL literals. This must happen
        ' before any other step adds quoted text.
        sSuchString = sSuchString.Replace("'", "''")
        sSuchString = Trim(LCase(sSuchString))
        ' When this developer flag is set, opponent searches and label searches compare after SQL
        ' functions strip special characters from both the column and the term.
        Dim specCharSearch = G.IsDevParamForSpecialCharSearchSet()
        If InStr(sSuchString, "*g") > 0 Then
            sSuchString = Replace(sSuchString, "*g", "")
            sMand = "sGegner"
            If specCharSearch Then
                sMand = G.AddSqlFunctionsToRemoveSpecialChars(sMand)
                sSuchString = G.RemoveSpecialCharsForSearch(sSuchString)
            End If


        End If

        Dim sAlternativbereich As String = String.Empty

        ' Any remaining "*" is removed, so only "*g" acts as a marker.
        sSuchString = Replace(sSuchString, "*", "")

        ' When setting 656 has no "R" and setting 283 contains this entry, the term is matched
        ' anywhere in the name but must also start with the same first letter. Example: "meier"
        ' gives smandant like '%meier%%' and smandant like 'm%'.
        If Not RARuntime.Instance.RADat(656).Contains("R") And RARuntime.Instance.RADat(283).Contains("A13093") Then
            sAlternativbereich = " and " + sMand + " like '" + Strings.Left(sSuchString, 1) + "%'"
            'Always for this client show only akten start with searchstring
            sSuchString = "%" + sSuchString + "%"
        Else
            ' Client searches also match the file's short label by prefix, combined with OR.
            If sMand = "smandant" Then
                If specCharSearch Then
                    Dim sqlcmd = G.AddSqlFunctionsToRemoveSpecialChars("saktenkurzbezeichnung")
                    sAlternativbereich = " or " + sqlcmd + " like '" + G.RemoveSpecialCharsForSearch(sSuchString) + "%'"
                Else
                    sAlternativbereich = " or saktenkurzbezeichnung like '" + sSuchString + "%'"
                End If

            End If

        End If

        Dim EingrenzAdrKreis As String = String.Empty
        Dim EingrenzAdrKreisEnde As String = String.Empty

        ' Unless setting 697 contains "G", the name condition is wrapped in parentheses and
        ' limited to running numbers below 100000. The parentheses make the limit apply to the OR
        ' branch too.
        If Not RARuntime.Instance.RADat(697).Contains("G") Then

            EingrenzAdrKreis = "("
            EingrenzAdrKreisEnde = ") AND iLaufendeNummer < 100000"

        End If

        Try
            rs = AdrAktDS.Fill_Data("SELECT * FROM tblAkten WHERE " & EingrenzAdrKreis & sMand & " like '" & sSuchString & "%'" + sAlternativbereich + EingrenzAdrKreisEnde + " ORDER BY sAktenKurzBezeichnung")

            If rs.HasRows Then

                While rs.Read()
                    '*** nur offene Akten anzeigen

                    If (CType(rs("iablagenummer"), Int32) = 0 And CType(rs("dtablage"), DateTime).Year < 1900) Or bAbgelegteZulässig Then
                        TMP = New clsGefundeneAkte
                        TMP.lReferat = CType(rs("iReferat"), Int32)
                        ' bAbgelegt is computed again for each row so the caller can mark closed
                        ' files when they are allowed through.
                        TMP.bAbgelegt = CInt(rs("iablagenummer")) > 0 Or CDate(rs("dtablage")).Year > 1900
                        TMP.sAktenArt = rs("sAktenkennzeichen").ToString
                        TMP.sAktenkurzbezeichnung = rs("sAktenkurzbezeichnung").ToString
                        TMP.sAktenlangbezeichnung = rs("sAktenbezeichnung").ToString
                        TMP.sAktenNr = rs("sAktenNummer").ToString
                        TMP.sAktensachbearbeiter = rs("sAktensachbearbeiter").ToString
                        ' Builds a tab-separated display line with the department padded to two
                        ' digits: 7 becomes "07".
                        TMP.sZeile = TMP.sAktenkurzbezeichnung & vbTab & TMP.sAktenNr & vbTab &
                                     TMP.sAktensachbearbeiter & vbTab & Format(CInt(TMP.lReferat), "00") & vbTab & TMP.sAktenArt & vbTab & TMP.sAktenlangbezeichnung

                        TMP.lAblagenummer = CType(rs("iablagenummer"), Int32)
                        TMP.llaufendenummer = CType(rs("ilaufendenummer"), Int32)

                        TMP.iAktenjahrgang = CType(rs("iaktenjahrgang"), Short)
                        TMP.yUnterakte = CType(rs("yIDUnterakte"), Byte) 'bugfix  VV-# 18146\20210122
                        colDaten.Add(TMP)

                    End If

                End While
            End If
            rs.Close()

            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, 16 + 32 + 4096, "LeseNamDateien_SQL")
        Finally
            If rs IsNot Nothing Then rs.Close()
            AdrAktDS.closeConnection()
        End Try

    End Function

    ''' <summary>
    ''' Searches every string and date column of tblAkten for one or two terms and adds one
    ''' AktentabRow per hit. Returns True on success and False after an error.
    ''' </summary>
    Public Function AktenVolltextsucheMSSQL(ByVal Suchbegriff1 As String,
                                           ByVal Suchbegriff2 As String,
                                           ByVal bOder_Verknüpfung As Integer,
                                           ByVal bGanzeswort As Boolean,
                                           ByVal bGrossKlein As Boolean,
                                           ByVal aktendata As STMdataset.AktentabDataTable,
                                           ByVal bMitAbgelegtenAkten As Boolean, ByVal svonjahrgang As String, ByVal sbisjahrgang As String) As Boolean
        ' --------------------------------------------------------
        ' aktenVolltextsucheMSSQL
        ' --------------------------------------------------------
        Dim rs As System.Data.Common.DbDataReader = Nothing
        Dim strSource As String = ""
        Dim SuchregelFelder_1 As String = ""
        Dim SuchregelFelder_2 As String = ""
        Dim SuchregelFelder_anfang_Begriff_1 As String = ""
        Dim SuchregelFelder_anfang_Begriff_2 As String = ""
        Dim gk As String = String.Empty

        Try


            ' The case-sensitive collation is appended after each quoted text pattern, so text
            ' comparisons respect case.
            If bGrossKlein Then
                'Für SQL-Server in Statement einbinden
                gk = " COLLATE Latin1_General_CS_AS"
            End If


            If Suchbegriff1.Length > 0 Then
                ' A date term becomes a SQL Server date in yyyy-mm-dd form with CONVERT style 102.
                ' Example: "1.2.2020" is normalised to "01.02.2020" and then becomes '2020-02-01'.
                If IsDate(Suchbegriff1) Then
                    'Nur eine benötigt wenn bis und von gleich sind

                    If Suchbegriff1.Length <> 10 Then
                        Dim dat As Date = DateValue(Suchbegriff1)
                        Suchbegriff1 = dat.ToString("dd.MM.yyyy")
                    End If

                    Suchbegriff1 = "CONVERT(DATETIME, '" & Right(Suchbegriff1, 4) & "-" & Mid(Suchbegriff1, 4, 2) & "-" & Left(Suchbegriff1, 2) & "', 102)"

                    ' ChrW(1) is a placeholder that the column loop below replaces with each
                    ' column name.
                    SuchregelFelder_anfang_Begriff_1 = "(" & ChrW(1) & " like " & Suchbegriff1 & ")"


                Else

                    ' Without whole-word matching, the term is wrapped in % so it matches anywhere
                    ' in the column.
                    If bGanzeswort = False Then Suchbegriff1 = "%" & Suchbegriff1 & "%"
                    SuchregelFelder_anfang_Begriff_1 = "(" & ChrW(1) & " like '" & Suchbegriff1.Replace("'", "''") & "'" & gk & ")"
                End If

            End If      'wenn Suchbegriff1 gefüllt

            If Suchbegriff2.Length > 0 Then

                If IsDate(Suchbegriff2) Then

                    'Nur eine benötigt wenn bis und von gleich sind

                    If Suchbegriff2.Length <> 10 Then
                        Dim datBis As Date = DateValue(Suchbegriff2)
                        Suchbegriff2 = datBis.ToString("dd.MM.yyyy")
                    End If

                    Suchbegriff2 = "CONVERT(DATETIME, '" & Right(Suchbegriff2, 4) & "-" & Mid(Suchbegriff2, 4, 2) & "-" & Left(Suchbegriff2, 2) & "', 102)"

                    SuchregelFelder_anfang_Begriff_2 = SuchregelFelder_anfang_Begriff_2 & "(" & ChrW(1) & " like " & Suchbegriff2 & ")"

                Else

                    If bGanzeswort = False Then Suchbegriff2 = "%" & Suchbegriff2 & "%"
                    SuchregelFelder_anfang_Begriff_2 = SuchregelFelder_anfang_Begriff_2 & "(" & ChrW(1) & " like '" & Suchbegriff2.Replace("'", "''") & "'" & gk & ")"
                End If

            End If      'wenn suchbegriff2 gefüllt

            Dim dt As New DataTable
            ' Only the schema is loaded, to list the columns and their .NET types.
            dt = AdrAktDS.Fill_Schema("select * from tblAkten")
            For i As Integer = 0 To dt.Columns.Count - 1

                Dim tagtype As String = dt.Columns(i).DataType.FullName.ToLower
                ' Only string and date columns are searched, and each gets its own condition
                ' joined with "or ".
                If tagtype = "system.string" Or tagtype = "system.datetime" Then
                    If Suchbegriff1.Length > 0 Then SuchregelFelder_1 += SuchregelFelder_anfang_Begriff_1.Replace(ChrW(1), "tblAkten." & dt.Columns(i).ColumnName) & " or "
                    If Suchbegriff2.Length > 0 Then SuchregelFelder_2 += SuchregelFelder_anfang_Begriff_2.Replace(ChrW(1), "tblAkten." & dt.Columns(i).ColumnName) & " or "
                End If
            Next
            dt = Nothing

            '*** Schluß-Klammer
            If Suchbegriff1.Length > 0 Then SuchregelFelder_1 = "(" & Left(SuchregelFelder_1, SuchregelFelder_1.Length - 3) & ")"
            ' Trimming three characters removes the final "or " before the group is wrapped in
            ' parentheses.
            If SuchregelFelder_anfang_Begriff_2.Length > 0 Then

                SuchregelFelder_2 = "(" & Left(SuchregelFelder_2, SuchregelFelder_2.Length - 3) & ")"

                '*** zwei Suchbegriffe und zwei Suchregel-Felder -> außenrum eine Klammer und Verknüpfung mit oder
                If Suchbegriff1.Length > 0 Then
                    ' The Integer flag counts as True when it is nonzero, which joins the two term
                    ' groups with OR. Zero joins them with AND.
                    If bOder_Verknüpfung Then
                        SuchregelFelder_1 = SuchregelFelder_1 & " or " & SuchregelFelder_2
                    Else
                        SuchregelFelder_1 = SuchregelFelder_1 & " and " & SuchregelFelder_2
                    End If
                End If

            End If
            strSource = "select * "
            strSource += "from tblakten"

            If SuchregelFelder_1.Length > 0 Then
                strSource += " where (" & SuchregelFelder_1 & ")"

            End If

            'es müssen aber auch offene Akten angezeigt werden (ca. 160000)
            If bMitAbgelegtenAkten = False Then
                ' Unless closed files are requested, only files with no archive date before 1900
                ' and archive number 0 are returned.
                strSource += " AND (year(dtAblage)<1900 and iAblagenummer=0)"
            End If

            If svonjahrgang.Length > 0 Then
                ' A two-digit year below 20 is read as 20xx, and any other value as 19xx: "05"
                ' gives 2005 and "98" gives 1998.
                strSource += " AND iaktenjahrgang>=" + Integer.Parse(IIf(Val(svonjahrgang) < 20, "20", "19").ToString + svonjahrgang, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
            If sbisjahrgang.Length > 0 Then
                strSource += " AND iaktenjahrgang<=" + Integer.Parse(IIf(Val(sbisjahrgang) < 20, "20", "19").ToString + sbisjahrgang, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            strSource += " order by iaktenjahrgang,ilaufendenummer,yidunterakte"
            rs = AdrAktDS.Fill_Data(strSource)

            If rs.HasRows = True Then

                While rs.Read

                    ' Each hit becomes a new row. Its sort key joins the year, the running number
                    ' padded to five digits and the sub-file id padded to two digits: 2019, 42 and
                    ' 1 give "20190004201".
                    Dim w As STMdataset.AktentabRow = aktendata.NewAktentabRow()

                    w.Aktenbezeichnung = rs("saktenbezeichnung").ToString
                    w.Ablagenummer = rs("iAblagenummer").ToString
                    ' An archive number of 0 means the file is not archived, so it is shown blank.
                    If w.Ablagenummer = "0" Then w.Ablagenummer = String.Empty
                    w.Aktenkurzbezeichnung = rs("sAktenkurzbezeichnung").ToString
                    w.Aktennummer = rs("sAktennummer").ToString
                    w.Aktenstandort = rs("sAktenstandort").ToString
                    w.Referat = rs("iReferat").ToString.PadLeft(2, "0"c)

                    'sortierschlüssel
                    w.Sortaktennummer = rs("iaktenjahrgang").ToString + rs("ilaufendenummer").ToString.PadLeft(5, "0"c) + rs("yidunterakte").ToString.PadLeft(2, "0"c)
                    w._Akten_SB = rs("sAktensachbearbeiter").ToString
                    ' Marks these rows as coming from the file table.
                    w.Fundstelle = "Akten"
                    aktendata.AddAktentabRow(w)

                End While
            End If
            rs.Close()

            Return True

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, 16 + 32 + 4096, "Aktenvolltextsuche")
            Return False

        Finally
            AdrAktDS.closeConnection()
        End Try

    End Function

    ''' <summary>
    ''' Appends the history entries of one file to colHistorie in iIDAktenhistorie order. If no GUID
    ''' is given, it is looked up from sAktennummer. Returns False when no GUID can be found or an
    ''' error occurs.
    ''' </summary>
    Friend Function LeseAktenhistorie(ByRef colHistorie As colInfoDatei, ByVal sGuidAkte As String, Optional ByVal sAktennummer As String = "") As Boolean

        Dim rs As System.Data.Common.DbDataReader = Nothing

        Try


            If sGuidAkte.Length = 0 Then
                sGuidAkte = Get_GuidAkte(sAktennummer).ToString
            End If

            ' An empty GUID, either given or looked up, returns False before any query runs.
            If sGuidAkte.Length = 0 Then Return False

            Dim TMP As clsInfo

            rs = AdrAktDS.Fill_Data("SELECT * FROM tblAktenHistorie where GUIDAkte='" + sGuidAkte + "' order by iIDAktenhistorie")

            If rs.HasRows Then
                While rs.Read

                    TMP = New clsInfo
                    TMP.dtInfoDatum = rs("dtAktenHistorienEintrag")

                    '*** Tätigkeitsnummer,
                    '*** entspricht art des Eintrages
                    TMP.lInfoTyp = CInt(rs("iTätigkeit"))
                    '*** laufende Infonummer
                    TMP.lLaufendeInfoNr = CInt(rs("iIDAktenhistorie"))

                    colHistorie.Add(TMP)

                End While
            End If
            rs.Close()
            ' Clearing rs keeps Finally from closing the reader a second time. Finally still
            ' closes the connection.
            rs = Nothing
            Return True
        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, 16 + 32 + 4096, "LeseAktenhistorie")
        Finally
            If rs IsNot Nothing Then rs.Close()
            AdrAktDS.closeConnection()
        End Try

    End Function

End Class
