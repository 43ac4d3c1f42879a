' Builds and runs the SQL that lists the follow-ups (Wiedervorlagen) of files (Akten) matching the
' filter in cFilter, and turns each result row into a clsWiedervorlagenlisteItem. Fill chooses
' between two queries. One reads files alone, for files without follow-ups or with only expired
' ones. The other joins files to their follow-ups, with a WHERE clause built by baueFilterstring.
' The query runs against cADRRelDS as it stands, or, when the instance was built with
' readAllPools, against every pool of DatenPoolCollection in turn, replacing cADRRelDS for each.
' cFilter must be set before Fill is called.
Imports galvolin.common.base
Imports galvolin.common.ramain
Imports System.Data.Common

Public Class clsWiedervorlagenlisteSQL
    Implements iWiedervorlageliste

    ''' <summary>
    ''' Filter state read by Fill and baueFilterstring without a null check; if it is missing, the
    ''' resulting exception is caught inside their Try blocks, shown in a message box, and Fill
    ''' returns an empty list.
    ''' </summary>
    Private m_clsfilter As clsFilter
    Public Property cFilter As clsFilter Implements iWiedervorlageliste.cFilter
        Get
            Return Me.m_clsfilter
        End Get
        Set(value As clsFilter)
            Me.m_clsfilter = value
        End Set
    End Property
    ''' <summary>
    ''' Methode liest die Wiedervorlagen zum gesetzten Filter ein
    ''' und liefert eine List of clsWiedervorlagenlisteItem zurück.
    ''' </summary>
    Public Function Fill() As List(Of clsWiedervorlagenlisteItem) Implements iWiedervorlageliste.Fill
        ' The logged time is the Milliseconds component of the span since construction, so it
        ' stays within 0 to 999 and wraps every second: after 1.25 s it shows 250 ms.
        If _XPTrace.RADebugFlag Then
            _XPTrace.Monitor("Fill", "In", readAllPools.ToString, (New TimeSpan(DateTime.Now.Ticks - _StartTicks)).Milliseconds.ToString & " ms")
        End If
        Dim retList As New List(Of clsWiedervorlagenlisteItem)
        Dim lsFilter = ""
        Dim lsAPath = ""
        ' The default query returns one row per follow-up. The reason code is turned into text so
        ' the mapping can CInt it back. The time in minutes becomes HH:MM by integer division: 135
        ' gives 135/60 = 2, shown as "02", and 135 - 120 = 15, shown as "15", so "02:15", which
        ' CDate later reads into lWVZeit. The babgelegt column is the text '-1' or '0', which
        ' CBool reads as True or False.
        Dim lssql =
                "SELECT tblAktenWiedervorlagen.sBemerkung,sAktenNummer,sAktenSachbearbeiter AS sAktSB,sWiedervorlageSachbearbeiter AS sSB, " &
                    "iReferat,dtWiedervorlage AS dtWVDatum,sAktenKennzeichen AS sKennzeichen, " &
                    "sAktenKurzBezeichnung AS sBezeichnung,CONVERT(nvarchar(60),iWiedervorlagegrund) AS sWVGrund, " &
                    "RIGHT('00' + RTRIM(CONVERT(nchar(2), iWiedervorlageZeitaufwand / 60)), 2) " &
                    " + ':' + RIGHT('00' + RTRIM(CONVERT(nchar(2),iWiedervorlageZeitaufwand - iWiedervorlageZeitaufwand/60 * 60)), 2) AS lWVZeit," &
                    "sWiedervorlageTurnus AS sWVZyklus, " &
                    "iLaufendeNummer AS lNummer,yIDUnterakte AS lUkto,iAktenjahrgang AS lJahr,'' AS sAktennotiz, " &
                    "CASE WHEN year(dtablage) >= 1970 THEN '-1' ELSE '0' END AS babgelegt, GUIDWiedervorlage  " &
                    ",sWiedervorlageGrund " &
                    "FROM tblAkten INNER JOIN " &
                    "tblAktenWiedervorlagen ON tblAkten.GUIDAkte=tblAktenWiedervorlagen.GUIDAkte "
        Try
            Dim lstrDateStringFrom As String
            ' Files-only mode swaps the joined query for one over tblAkten alone, with empty or
            ' zero placeholders in the follow-up columns. baueFilterstring is not called here, so
            ' dtBisWVDatum is the only filter value used.
            If Me.m_clsfilter.bNurAktenOhneWVoderNurMitAbgelaufenerWV Then
                lstrDateStringFrom = Me.m_clsfilter.dtBisWVDatum.ToString("dd.MM.yyyy")
                ' ToString yields dd.MM.yyyy. Right 4, Mid 4,2 and Left 2 rebuild that as
                ' yyyy-MM-dd inside CONVERT with style 102, so the server reads year, month and
                ' day in a fixed order.
                lstrDateStringFrom = "CONVERT(DATETIME, '" & Right(lstrDateStringFrom, 4) & "-" & Mid(lstrDateStringFrom, 4, 2) & "-" & Left(lstrDateStringFrom, 2) & "', 102)"
                lssql = "SELECT tblAktenWiedervorlagen.sBemerkung, sAktenNummer,sAktenSachbearbeiter AS sAktSB,'' AS sSB, " &
                    "iReferat,'' AS dtWVDatum,sAktenKennzeichen AS sKennzeichen, " &
                    "sAktenKurzBezeichnung AS sBezeichnung,'' AS sWVGrund, " &
                    "0 AS lWVZeit," &
                    "'' AS sWVZyklus, " &
                    "iLaufendeNummer AS lNummer,yIDUnterakte AS lUkto,iAktenjahrgang AS lJahr,'' AS sAktennotiz, " &
                    "CASE WHEN year(dtablage) >= 1970 THEN '-1' ELSE '0' END AS babgelegt,'' as GUIDWiedervorlage  " &
                    ",'' as sWiedervorlageGrund " &
                    "FROM tblAkten "
                ' AND binds tighter than OR, so the WHERE reads (not archived AND no follow-up) OR
                ' (a follow-up before the date AND none after it). The archive test covers only
                ' the first branch. A follow-up dated exactly on the limit counts as neither
                ' before nor after it.
                lsFilter = lsFilter + lssql + " where  year(dtablage) < 1970 and ( NOT tblakten.GuidAkte in (select tblAktenWiedervorlagen.GuidAkte from tblAktenWiedervorlagen)) "
                lsFilter = lsFilter + " or (tblakten.GuidAkte in (select tblAktenWiedervorlagen.GuidAkte from tblAktenWiedervorlagen  where dtWiedervorlage<" & lstrDateStringFrom
                lsFilter = lsFilter + " )and not tblakten.GuidAkte in (select tblAktenWiedervorlagen.GuidAkte from tblAktenWiedervorlagen  where dtWiedervorlage>" & lstrDateStringFrom & "))"
                lsFilter = lsFilter + " order by iAktenjahrgang,iLaufendenummer,yIDunterakte"
            Else
                ' If baueFilterstring fails, it has already shown its own error; Fill then returns
                ' the empty list without running a query.
                If Not baueFilterstring(lsAPath) Then Return retList
                ' The built clause is wrapped in parentheses so that the OR appended next cannot
                ' split it.
                lsFilter = lssql & " where (" & lsAPath & ")"
                ' In this mode the other follow-ups of every file number matched by the filter are
                ' listed too, through a subquery that reuses the same clause.
                If Me.m_clsfilter.bZweiteWVAnzeigen Or Me.m_clsfilter.bZukueftigeWVAnzeigen Then
                    lstrDateStringFrom = Me.m_clsfilter.dtVonWVDatum.ToString("dd.MM.yyyy")
                    lstrDateStringFrom = "CONVERT(DATETIME, '" & Right(lstrDateStringFrom, 4) & "-" & Mid(lstrDateStringFrom, 4, 2) & "-" & Left(lstrDateStringFrom, 2) & "', 102)"
                    ' For future follow-ups the date becomes " and not dtWiedervorlage<date".
                    ' Because AND binds tighter than OR, it limits only the added rows to those on
                    ' or after dtVonWVDatum; rows matched by the filter itself stay.
                    If Me.m_clsfilter.bZukueftigeWVAnzeigen Then lstrDateStringFrom = " and not dtWiedervorlage<" & lstrDateStringFrom
                    lsFilter = lsFilter & " or saktennummer in (select saktennummer FROM tblAkten INNER JOIN " &
                        "tblAktenWiedervorlagen ON tblAkten.GUIDAkte=tblAktenWiedervorlagen.GUIDAkte where " & lsAPath & ") " & lstrDateStringFrom
                End If
                ' Sorting by year, running number and sub-file keeps each file's rows together.
                ' The joined query adds iIDWiedervorlage to order a file's follow-ups by ID.
                lsFilter = lsFilter + " order by iAktenjahrgang,iLaufendenummer,yIDunterakte,iIDWiedervorlage"
            End If
            Dim lcc As Integer = 0
            ' Counts system objects carrying either table name. A data source is queried only when
            ' the count is exactly 2.
            Dim lssqlTableNames As String = "SELECT Count(id) AS TablesCount FROM sysobjects WHERE name = 'tblAkten' OR name = 'tblAktenWiedervorlagen'"
            ' readAllPools is declared As Object, so this test relies on a late-bound conversion
            ' to Boolean.
            If readAllPools Then
                Dim lDPCol As New DatenPoolCollection
                ' Each pass replaces the shared cADRRelDS field, so after the loop the field
                ' refers to the last pool rather than the source the instance started with.
                For i As Integer = 0 To lDPCol.Count - 1
                    Dim lPoolPath As String = lDPCol(i).sPath
                    If i = 0 Then
                        cADRRelDS = New AdrrelDS("SELVOLIO", "", False, False, False) 'Return Defaultpool here in order to comply with ebrief-pool decision
                    Else
                        cADRRelDS = New AdrrelDS("SELVOLIO", lPoolPath, False, False, True)
                    End If
                    ' Reset for each pool so that a count of 2 from the previous pool cannot let
                    ' this pool pass.
                    lcc = 0
                    Dim dbr As DbDataReader = cADRRelDS.Fill_Data(lssqlTableNames)
                    If dbr IsNot Nothing Then
                        If dbr.HasRows Then
                            dbr.Read()
                            lcc = CInt(dbr("TablesCount"))
                            dbr.Close()
                        End If
                    End If
                    If lcc <> 2 Then Continue For 'Klasse hat keinen Zugriff auf passendes Programmsystem
                    Dim dataReader As DbDataReader = cADRRelDS.Fill_Data(lsFilter)
                    If dataReader IsNot Nothing Then
                        If dataReader.HasRows Then
                            While dataReader.Read()
                                ' Columns map by their aliases. The reason column is numeric text
                                ' read into lWVGrund, while the reason text comes from
                                ' sWiedervorlageGrund.
                                Dim item As New clsWiedervorlagenlisteItem()
                                item.sAktennummer = dataReader("sAktennummer").ToString
                                item.sAktSB = dataReader("sAktSB").ToString
                                item.sSB = dataReader("sSB").ToString
                                item.iReferat = CInt(Val(dataReader("iReferat")))
                                item.dtWVDatum = CDate(dataReader("dtWVDatum"))
                                item.sKennzeichen = dataReader("sKennzeichen").ToString
                                item.sAktenkurzBezeichnung = dataReader("sBezeichnung").ToString
                                item.lWVGrund = CInt(dataReader("sWVGrund"))
                                item.lWVZeit = CDate(dataReader("lWVZeit"))
                                item.sWVZyklus = dataReader("sWVZyklus").ToString
                                item.lNummer = CInt(Val(dataReader("lNummer")))
                                item.lUkto = CInt(Val(dataReader("lUkto")))
                                item.lJahr = CInt(dataReader("lJahr"))
                                item.sAktennotiz = dataReader("sAktennotiz").ToString
                                item.bAbgelegt = CBool(dataReader("bAbgelegt"))
                                item.GUIDWiedervorlage = DirectCast(dataReader("GuidWiederVorlage"), Guid)
                                item.sWVGrund = dataReader("sWiedervorlageGrund").ToString
                                ' A stored reason text wins. Only an empty one is replaced by the
                                ' text WVGrundLesen returns for the numeric code.
                                If item.sWVGrund.Length = 0 Then item.sWVGrund = clsWiedervorlagen.WVGrundLesen(item.lWVGrund)
                                item.sBemerkung = dataReader("sBemerkung").ToString
                                ' Each item records the pool it came from, so rows from different
                                ' pools stay distinguishable.
                                item.sPoolPath = lPoolPath
                                retList.Add(item)
                            End While
                        End If
                    End If
                Next
            Else
                ' The single-source path uses cADRRelDS as set by its field initializer.
                Dim dbr As DbDataReader = cADRRelDS.Fill_Data(lssqlTableNames)
                If dbr IsNot Nothing Then
                    If dbr.HasRows Then
                        dbr.Read()
                        lcc = CInt(dbr("TablesCount"))
                        dbr.Close()
                    End If
                End If
                If lcc = 2 Then
                    Dim dataReader As DbDataReader = cADRRelDS.Fill_Data(lsFilter)
                    If dataReader IsNot Nothing Then
                        If dataReader.HasRows Then
                            While dataReader.Read()
                                Dim item As New clsWiedervorlagenlisteItem()
                                item.sAktennummer = dataReader("sAktennummer").ToString
                                item.sAktSB = dataReader("sAktSB").ToString
                                item.sSB = dataReader("sSB").ToString
                                item.iReferat = CInt(Val(dataReader("iReferat")))
                                item.dtWVDatum = CDate(dataReader("dtWVDatum"))
                                item.sKennzeichen = dataReader("sKennzeichen").ToString
                                item.sAktenkurzBezeichnung = dataReader("sBezeichnung").ToString
                                item.lWVGrund = CInt(dataReader("sWVGrund"))
                                item.lWVZeit = CDate(dataReader("lWVZeit"))
                                item.sWVZyklus = dataReader("sWVZyklus").ToString
                                item.lNummer = CInt(Val(dataReader("lNummer")))
                                item.lUkto = CInt(Val(dataReader("lUkto")))
                                item.lJahr = CInt(dataReader("lJahr"))
                                item.sAktennotiz = dataReader("sAktennotiz").ToString
                                item.bAbgelegt = CBool(dataReader("bAbgelegt"))
                                item.GUIDWiedervorlage = DirectCast(dataReader("GuidWiederVorlage"), Guid)
                                item.sWVGrund = dataReader("sWiedervorlageGrund").ToString
                                If item.sWVGrund.Length = 0 Then item.sWVGrund = clsWiedervorlagen.WVGrundLesen(item.lWVGrund)
                                item.sBemerkung = dataReader("sBemerkung").ToString
                                ' No pool loop runs here, so each item gets the pool path of
                                ' RARuntime.Instance.RAPlatz.
                                item.sPoolPath = RARuntime.Instance.RAPlatz.sPoolPath
                                retList.Add(item)
                            End While
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error, including a failed conversion on a single row, is shown in a system-modal
            ' box. Fill then returns the items read before it, so one bad row ends reading
            ' part-way through.
            MsgBox(ex.Message.ToString & ControlChars.NewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "WVListe")
        End Try
        If _XPTrace.RADebugFlag Then
            _XPTrace.Monitor("Fill", "Out", String.Empty, (New TimeSpan(DateTime.Now.Ticks - _StartTicks)).Milliseconds.ToString & " ms")
        End If
        ' Never Nothing: the list is empty when no source qualifies, the filter fails or an error
        ' comes before the first row.
        Return retList
    End Function

    ''' <summary>
    ''' Appends one condition to lssql (ByRef) for each filled-in filter field and returns True.
    ''' Each block adds " and " only if lssql already has text, so the first condition opens the
    ''' clause. sVonAktennummer, sBisAktennummer, sMandant_Aktenkurz and sAktenStandort are read
    ''' through .Length without a null check. On any exception the message is shown and False is
    ''' returned, with lssql holding whatever was appended so far.
    ''' </summary>
    Private Function baueFilterstring(ByRef lssql As String) As Boolean
        Dim lstrDateString As String = ""
        Dim lstrFilterstring As String = ""
        Try
            With Me.m_clsfilter
                ' The year comes from WVAllgemein.lAktenJahrgang and the running number from Val,
                ' which reads only the leading digits: Val("123/24") gives 123. Both bounds are
                ' computed even when the strings are empty.
                Dim lVANaktenjahr As String = WVAllgemein.lAktenJahrgang(Me.m_clsfilter.sVonAktennummer).ToString
                Dim lVANUBakto As String = Val(Me.m_clsfilter.sVonAktennummer).ToString
                Dim lBISAktenjahr As String = WVAllgemein.lAktenJahrgang(Me.m_clsfilter.sBisAktennummer).ToString
                Dim lBISNUBakto As String = Val(Me.m_clsfilter.sBisAktennummer).ToString
                If .sVonAktennummer.Length > 0 Then
                    ' The lower bound compares year and number as a pair: a later year, or the
                    ' same year with a number at least the given one.
                    lssql = "(iaktenjahrgang>" & lVANaktenjahr & " or (iaktenjahrgang=" & lVANaktenjahr & " and iLaufendeNummer>=" & lVANUBakto & "))"
                End If
                If .sBisAktennummer.Length > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql = lssql + "(iaktenjahrgang<" & lBISAktenjahr & " or (iaktenjahrgang=" & lBISAktenjahr & " and iLaufendeNummer<=" & lBISNUBakto & "))"
                End If
                ' With neither flag set, only unarchived files pass (Ablagenummer 0 and no real
                ' archive date). bNurAbgelegteAkten keeps only archived files. bMitAbgelegtenAkten
                ' alone adds no condition.
                If Not .bMitAbgelegtenAkten And Not .bNurAbgelegteAkten Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql = lssql + "(iAblagenummer=0 and year(dtAblage)<1900)"
                ElseIf .bNurAbgelegteAkten Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql = lssql + "(iAblagenummer>0 and year(dtAblage)>1900)"
                End If
                ' The creation-date range applies only when both years are at least 1970; a single
                ' bound is ignored. The date-only literal means midnight, so the upper bound drops
                ' times later on that day.
                If Year(.dtBisAnlagedatum) >= 1970 And Year(.dtVonAnlagedatum) >= 1970 Then
                    If lssql.Length > 0 Then lssql += " and "
                    lstrDateString = .dtVonAnlagedatum.ToString("dd.MM.yyyy")
                    lstrDateString = "CONVERT(DATETIME, '" & Right(lstrDateString, 4) & "-" & Mid(lstrDateString, 4, 2) & "-" & Left(lstrDateString, 2) & "', 102)"
                    lssql += "dtAnlage>=" & lstrDateString

                    lstrDateString = .dtBisAnlagedatum.ToString("dd.MM.yyyy")
                    lstrDateString = "CONVERT(DATETIME, '" & Right(lstrDateString, 4) & "-" & Mid(lstrDateString, 4, 2) & "-" & Left(lstrDateString, 2) & "', 102)"
                    lssql += " And dtAnlage<=" & lstrDateString
                End If

                ' The follow-up date range needs both years above 1900 and compares the joined
                ' follow-up's dtWiedervorlage inclusively.
                If Year(.dtBisWVDatum) > 1900 And Year(.dtVonWVDatum) > 1900 Then
                    If lssql.Length > 0 Then
                        lssql += " and (("
                    Else
                        lssql += " (("
                    End If
                    lstrDateString = .dtVonWVDatum.ToString("dd.MM.yyyy")
                    lstrDateString = "CONVERT(DATETIME, '" & Right(lstrDateString, 4) & "-" & Mid(lstrDateString, 4, 2) & "-" & Left(lstrDateString, 2) & "', 102)"
                    lssql += "dtWiedervorlage>=" & lstrDateString & ""
                    lstrDateString = .dtBisWVDatum.ToString("dd.MM.yyyy")
                    lstrDateString = "CONVERT(DATETIME, '" & Right(lstrDateString, 4) & "-" & Mid(lstrDateString, 4, 2) & "-" & Left(lstrDateString, 2) & "', 102)"
                    lssql += " And dtWiedervorlage<=" & lstrDateString & ")) "
                End If
                ' A reason code of 0 means no reason filter.
                If .lWVGrund > 0 Then
                    If lssql.Length > 0 Then
                        lssql += " and ("
                    Else
                        lssql += " ("
                    End If
                    lssql = lssql + "iWiedervorlagegrund=" & .lWVGrund.ToString & " )"
                End If
                ' Keeps files archived within the range or not archived at all, so this range
                ' never excludes unarchived files.
                If Year(.dtBisAblagedatum) >= 1970 And Year(.dtVonAblagedatum) >= 1970 Then
                    If lssql.Length > 0 Then
                        lssql += " and (("
                    Else
                        lssql += " (("
                    End If
                    lstrDateString = .dtVonAblagedatum.ToString("dd.MM.yyyy")
                    lstrDateString = "CONVERT(DATETIME, '" & Right(lstrDateString, 4) & "-" & Mid(lstrDateString, 4, 2) & "-" & Left(lstrDateString, 2) & "', 102)"
                    lssql += "dtAblage>=" & lstrDateString

                    lstrDateString = .dtBisAblagedatum.ToString("dd.MM.yyyy")
                    lstrDateString = "CONVERT(DATETIME, '" & Right(lstrDateString, 4) & "-" & Mid(lstrDateString, 4, 2) & "-" & Left(lstrDateString, 2) & "', 102)"
                    lssql += " And dtablage<=" & lstrDateString & ") or (year(dtablage)<1900 and iablagenummer=0))"
                End If

                ' An OR list wrapped in parentheses so it acts as a single AND term: referate 3
                ' and 7 give (ireferat=3 or ireferat=7).
                Dim referate As IList(Of Integer) = .GetReferate()
                If Not referate Is Nothing AndAlso referate.Count > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql += WrapInParenthesis(String.Join(" or ", referate.Select(Function(r) "ireferat=" & r.ToString)))
                End If

                Dim sachbearbeiter As IList(Of String) = .GetSachbearbeiter()
                If Not sachbearbeiter Is Nothing AndAlso sachbearbeiter.Count > 0 Then
                    lssql += If(lssql.Length > 0, " AND", String.Empty) + " ("
                    ' Single quotes are doubled so a name stays one literal: a'b becomes 'a''b'.
                    ' The same list serves both IN clauses, so a file matches through its main
                    ' case worker or any one in tblAktenSachbearbeiter.
                    Dim sbsep As String = String.Join(",", sachbearbeiter.Select(Function(sb) "'" & Replace(sb, "'", "''") & "'"))
                    lssql += "tblAkten.sAktenSachbearbeiter IN (" & sbsep & ") OR tblAkten.GUIDAkte IN (" &
                        "SELECT tblAktenSachbearbeiter.GuidAkte FROM tblAktenSachbearbeiter " &
                        "WHERE tblAktenSachbearbeiter.sAktenSachbearbeiter IN (" & sbsep & ")))"
                End If

                Dim sachbearbeiterWV As IList(Of String) = .GetWVSachbearbeiter()
                If Not sachbearbeiterWV Is Nothing AndAlso sachbearbeiterWV.Count > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    ' Matches against the follow-up's own case worker, not the file's.
                    lssql += WrapInParenthesis(String.Join(" or ", sachbearbeiterWV.Select(Function(wvSb) "sWiedervorlageSachbearbeiter='" & Replace(wvSb, "'", "''") & "'")))
                End If

                Dim aktenkennzeichen As IList(Of String) = .GetAktenkennzeichen()
                If Not aktenkennzeichen Is Nothing AndAlso aktenkennzeichen.Count > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql += WrapInParenthesis(String.Join(" or ", aktenkennzeichen.Select(Function(akz) "saktenkennzeichen='" & Replace(akz, "'", "''") & "'")))
                End If

                If .lAktenTyp > 0 Then
                    If lssql.Length > 0 Then
                        lssql += " and ("
                    Else
                        lssql += " ("
                    End If

                    ' lAktenTyp is a bit set: 1 selects yAktenart=1, 2 selects 2 and 4 selects 3.
                    ' A value of 5 gives "yAktenart=1 or  (yaktenart=3)".
                    If (m_clsfilter.lAktenTyp And 1) = 1 Then
                        lstrFilterstring = "yAktenart=1"
                    End If
                    If (m_clsfilter.lAktenTyp And 2) = 2 Then
                        If lstrFilterstring.Length > 0 Then lstrFilterstring += " or "
                        lstrFilterstring += " yaktenart=2"
                    End If
                    If (m_clsfilter.lAktenTyp And 4) = 4 Then
                        If lstrFilterstring.Length > 0 Then lstrFilterstring += " or "
                        lstrFilterstring += " (yaktenart=3"
                        ' When sArtInsolvenzakte is set, type-3 files must also have that exact
                        ' status.
                        If Not .sArtInsolvenzakte Is Nothing Then
                            lstrFilterstring += " and sInsolvensverfahrensstatus='" & .sArtInsolvenzakte.Replace("'", "''") & "'"
                        End If
                        lstrFilterstring += ")"
                    End If
                    lssql += lstrFilterstring & ")"
                End If

                If .lAdressnummerBeteiligter > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    ' Keeps files that have a participant with the given address number.
                    lssql += "tblakten.Guidakte in (select tblaktenbeteiligte.Guidakte from tblAktenBeteiligte where iadressnummer=" & .lAdressnummerBeteiligter.ToString & ")"
                End If
                If .bNurAktenOhneWiedervorlage Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql += " NOT tblakten.GuidAkte in (select tblAktenWiedervorlagen.GuidAkte from tblAktenWiedervorlagen)"
                End If
                If .sMandant_Aktenkurz.Length > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    ' LIKE with a trailing % makes this a prefix match. Quotes are doubled, but %
                    ' or _ in the value still act as wildcards.
                    lssql += "smandant like '" & .sMandant_Aktenkurz.Replace("'", "''") & "%'"
                End If
                ' Only Nothing skips this condition; an empty string gives LIKE '%', which matches
                ' every non-null name.
                If .sMandantoGegner_Aktenkurz IsNot Nothing Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql += "sAktenkurzbezeichnung like '" & .sMandantoGegner_Aktenkurz.Replace("'", "''") & "%'"
                End If
                ' The referat range is used only when both bounds are above 0, and both bounds are
                ' inclusive.
                If .lBisReferat > 0 And .lVonReferat > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql += "iReferat>=" & .lVonReferat.ToString & " and iReferat<=" & .lBisReferat.ToString
                End If
                If .sSachstand IsNot Nothing AndAlso .sSachstand.Length > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql += " sAktenstand like '" & .sSachstand.Replace("'", "''") & "%'"
                End If
                ' The storage location must match exactly.
                If .sAktenStandort.Length > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    lssql += " sAktenstandort='" & .sAktenStandort.Replace("'", "''") & "'"
                End If
                If .lInfoNummer > 0 Then
                    If lssql.Length > 0 Then lssql += " and "
                    ' Keeps files whose history holds an entry with this activity number.
                    lssql += "tblAkten.GuidAkte in (select Guidakte from tblAktenHistorie where iTätigkeit=" & .lInfoNummer.ToString & ")"
                End If
                Dim infos As IList(Of Integer) = .GetInfos()
                If Not infos Is Nothing AndAlso infos.Count > 0 Then
                    lssql += If(lssql.Length > 0, " AND", String.Empty)
                    ' The values go in as quoted literals: 12 and 40 become '12','40'.
                    Dim sinf As String = String.Join(",", infos.Select(Function(i) "'" & i & "'"))
                    lssql += " tblAkten.GuidAkte in (select Guidakte from tblAktenHistorie where iTätigkeit in (" & sinf & "))"
                End If
            End With
            Return True
        Catch ex As Exception
            MsgBox(ex.Message.ToString & ControlChars.NewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "BaueFilterstring")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Groups an OR list so it binds as a single term among the AND-joined conditions.
    ''' </summary>
    Private Function WrapInParenthesis(ByVal str As String) As String
        Return "(" + str + ")"
    End Function

    Public Sub New(ByVal readAllPools As Boolean)
        ' Chains to New() first so the trace exists and field initializers have run, then stores
        ' the pool mode that Fill reads.
        Me.New()
        Me.readAllPools = readAllPools
    End Sub

    ''' <summary>
    ''' Default False: Fill then queries only cADRRelDS.
    ''' </summary>
    Private readAllPools As Object = False
    ''' <summary>
    ''' Construction time; every trace timing is measured from here.
    ''' </summary>
    Private _StartTicks As Long = DateTime.Now.Ticks
    Private _XPTrace As galvolin.common.xptrace.XPTrace = Nothing
    ''' <summary>
    ''' Data source for single-source mode. In all-pools mode Fill overwrites it once per pool.
    ''' </summary>
    Private cADRRelDS As AdrrelDS = New AdrrelDS("SELVOLIO", "", False, False, True)

    Public Sub New()
        ' Monitor output is written only when RADebugFlag of this trace is set.
        _XPTrace = New galvolin.common.xptrace.XPTrace("stm.WVListeSQL", galvolin.common.contracts.XPtraceAssemblyDebug.RAWVListeSQL)
        If _XPTrace.RADebugFlag Then
            _XPTrace.Monitor("New", "Out", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"), (New TimeSpan(DateTime.Now.Ticks - _StartTicks)).Milliseconds.ToString & " ms")
        End If
    End Sub

    Public Event Starteprogress As iWiedervorlageliste.StarteprogressEventHandler Implements iWiedervorlageliste.Starteprogress
    Public Event Progress As iWiedervorlageliste.ProgressEventHandler Implements iWiedervorlageliste.Progress
    Public Event BeendeProgress As iWiedervorlageliste.BeendeProgressEventHandler Implements iWiedervorlageliste.BeendeProgress
End Class
