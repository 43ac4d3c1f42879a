' Loads and saves Wiedervorlage entries into colWiedervorlagenEx collections. At each call it
' picks between a SQL store and binary per-year files in the pool's PR folder, based on the
' runtime's conversion state. The public LeseWiedervorlagen overloads and Load all lead to one
' five-argument reader per store, which applies optional inclusive date bounds and an optional
' exact Sachbearbeiter match. LeseWiedervorlagenAllerPools repeats the read for every pool and
' tags each entry with its pool path. Save writes a collection back; the file writer calls
' SchreibeWVGrund to turn a reason text into a number kept in a WVGrund file of 40-byte records.
' Every member is Shared and no state is kept between calls.
Imports System.IO
Imports System.Text
Imports Selvolio.Central.Ui.Dialogs
Imports galvolin.common.ramain
Imports galvolin.common.contracts

''' <summary>
''' Holds only Shared routines, so callers use it without creating an instance; the two stores are
''' never mixed within one call.
''' </summary>
Public Class clsWiedervorlageroutinen

    ''' <summary>
    ''' Reads the current pool with no filters; each overload only adds more of the five Load
    ''' arguments and passes empty or Nothing for the rest.
    ''' </summary>
    Public Shared Function LeseWiedervorlagen() As colWiedervorlagenEx
        Dim cwRet As New colWiedervorlagenEx

        Load(cwRet, String.Empty, Nothing, Nothing, String.Empty)

        Return cwRet
    End Function

    ''' <summary>
    ''' An empty or Nothing path means the current pool; any other path is handed to the store
    ''' reader, which decides whether it differs from the current pool.
    ''' </summary>
    Public Shared Function LeseWiedervorlagen(alternativerPoolPath As String) As colWiedervorlagenEx
        Dim cwRet As New colWiedervorlagenEx

        Load(cwRet, alternativerPoolPath, Nothing, Nothing, String.Empty)

        Return cwRet
    End Function

    ''' <summary>
    ''' Either date may be Nothing; the readers treat a missing bound as open, so passing only
    ''' dateFrom returns everything on or after it.
    ''' </summary>
    Public Shared Function LeseWiedervorlagen(alternativerPoolPath As String, dateFrom As DateTime?, dateTo As DateTime?) As colWiedervorlagenEx
        Dim cwRet As New colWiedervorlagenEx

        Load(cwRet, alternativerPoolPath, dateFrom, dateTo, String.Empty)

        Return cwRet
    End Function

    ''' <summary>
    ''' An empty sachbearbeiter disables that filter; a non-empty one must match the stored value
    ''' exactly, including case.
    ''' </summary>
    Public Shared Function LeseWiedervorlagen(alternativerPoolPath As String, dateFrom As DateTime?, dateTo As DateTime?, sachbearbeiter As String) As colWiedervorlagenEx
        Dim cwRet As New colWiedervorlagenEx

        Load(cwRet, alternativerPoolPath, dateFrom, dateTo, sachbearbeiter)

        Return cwRet
    End Function

    ''' <summary>
    ''' Loads from every pool without date or Sachbearbeiter filters by delegating to the
    ''' three-argument overload.
    ''' </summary>
    Public Shared Function LeseWiedervorlagenAllerPools() As List(Of KeyValuePair(Of String, clsWiedervorlagenEx))
        Return LeseWiedervorlagenAllerPools(Nothing, Nothing, String.Empty)
    End Function

    Public Shared Function LeseWiedervorlagenAllerPools(dateFrom As DateTime?, dateTo As DateTime?) As List(Of KeyValuePair(Of String, clsWiedervorlagenEx))
        Return LeseWiedervorlagenAllerPools(dateFrom, dateTo, String.Empty)
    End Function

    ''' <summary>
    ''' Flattens the entries of all pools into one list of pairs whose key is the pool's sPath, so
    ''' callers can tell which pool an entry came from. A pool that fails to load adds nothing; the
    ''' errors are handled inside the store readers.
    ''' </summary>
    Public Shared Function LeseWiedervorlagenAllerPools(dateFrom As DateTime?, dateTo As DateTime?, sachbearbeiter As String) As List(Of KeyValuePair(Of String, clsWiedervorlagenEx))
        Dim cwRet As New List(Of KeyValuePair(Of String, clsWiedervorlagenEx))
        Dim rvpool As New DatenPoolCollection

        For i As Integer = 0 To rvpool.Count - 1
            Dim colWV As New colWiedervorlagenEx

            ' Pool 0 is read with an empty path, so the reader uses the current pool's own
            ' location instead of its sPath; every other pool is read from its sPath.
            If i = 0 Then
                Load(colWV, String.Empty, dateFrom, dateTo, sachbearbeiter)
            Else
                Load(colWV, rvpool.Item(i).sPath, dateFrom, dateTo, sachbearbeiter)
            End If

            ' Even for pool 0 the key is rvpool.Item(0).sPath, not the empty string used for
            ' loading, so every pair carries a real path.
            For Each wv As clsWiedervorlagenEx In colWV
                cwRet.Add(New KeyValuePair(Of String, clsWiedervorlagenEx)(rvpool.Item(i).sPath, wv))
            Next
        Next

        Return cwRet
    End Function

    ''' <summary>
    ''' Picks the store once per call: when the runtime reports the Generic conversion state,
    ''' entries come from SQL, otherwise from the binary PR files. The collection is filled in
    ''' place, and existing items are not cleared.
    ''' </summary>
    Public Shared Sub Load(ByRef colWVEx As colWiedervorlagenEx)
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Generic) Then
            lese_wv_sql(colWVEx)
        Else
            lese_wv_file(colWVEx)
        End If
    End Sub

    ''' <summary>
    ''' Same store choice as the one-argument Load, but passes pool path, date bounds and
    ''' Sachbearbeiter through to the chosen reader.
    ''' </summary>
    Public Shared Sub Load(ByRef colWVEx As colWiedervorlagenEx, alternativerPoolPath As String, dateFrom As DateTime?, dateTo As DateTime?, sachbearbeiter As String)
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Generic) Then
            lese_wv_sql(colWVEx, alternativerPoolPath, dateFrom, dateTo, sachbearbeiter)
        Else
            lese_wv_file(colWVEx, alternativerPoolPath, dateFrom, dateTo, sachbearbeiter)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same conversion-state test as Load, so a collection is written back to the store it
    ''' was read from as long as that state has not changed in between.
    ''' </summary>
    Public Shared Sub Save(ByRef colWVEx As colWiedervorlagenEx)
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Generic) Then
            schreibe_wv_sql(colWVEx)
        Else
            schreibe_wv_file(colWVEx)
        End If
    End Sub

    ''' <summary>
    ''' Shortcut overloads that fill the missing arguments with empty or Nothing before calling the
    ''' full SQL reader.
    ''' </summary>
    Public Shared Sub lese_wv_sql(ByRef cwRet As colWiedervorlagenEx)
        lese_wv_sql(cwRet, String.Empty, Nothing, Nothing, String.Empty)
    End Sub

    Public Shared Sub lese_wv_sql(ByRef cwRet As colWiedervorlagenEx, alternativerPoolPath As String)
        lese_wv_sql(cwRet, alternativerPoolPath, Nothing, Nothing, String.Empty)
    End Sub

    Public Shared Sub lese_wv_sql(ByRef cwRet As colWiedervorlagenEx, alternativerPoolPath As String, dateFrom As DateTime?, dateTo As DateTime?)
        lese_wv_sql(cwRet, alternativerPoolPath, dateFrom, dateTo, String.Empty)
    End Sub

    ''' <summary>
    ''' Builds one SELECT joining tblAkten and tblAktenWiedervorlagen, adds a WHERE clause only for
    ''' the filters that are set, and appends one clsWiedervorlagenEx per row in iIDWiedervorlage
    ''' order.
    ''' </summary>
    Public Shared Sub lese_wv_sql(ByRef cwRet As colWiedervorlagenEx, alternativerPoolPath As String, dateFrom As DateTime?, dateTo As DateTime?, sachbearbeiter As String)
        Dim rDR As Data.Common.DbDataReader = Nothing
        Dim dsAdrrel As AdrrelDS

        ' The paths are compared after adding a trailing backslash and upper-casing, so "X:\Pool"
        ' and "x:\pool\" count as the current pool and the data source is opened with an empty
        ' path.
        If Not String.IsNullOrEmpty(alternativerPoolPath) Then
            If RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper <> RARuntime.Instance.RAAddBackSlash(alternativerPoolPath).ToUpper Then
                dsAdrrel = New AdrrelDS("SELVOLIO", alternativerPoolPath, False, False, True)
            Else
                dsAdrrel = New AdrrelDS("SELVOLIO", String.Empty, False, False, True)
            End If
        Else
            dsAdrrel = New AdrrelDS("SELVOLIO", String.Empty, False, False, True)
        End If

        Try
            Dim strFilterClause As String = String.Empty

            ' IsDate on an empty nullable is False, so an unset bound adds no condition. The date
            ' text comes from ToString and therefore follows the current culture's format.
            If IsDate(dateFrom) Then
                strFilterClause = "dtWiedervorlage >= CONVERT(datetime, '" & dateFrom.ToString & "')"
            End If

            If IsDate(dateTo) Then
                If Not String.IsNullOrEmpty(strFilterClause) Then
                    strFilterClause &= " AND "
                End If
                strFilterClause &= "dtWiedervorlage <= CONVERT(datetime, '" & dateTo.ToString & "')"
            End If

            If Not String.IsNullOrEmpty(sachbearbeiter) Then
                If Not String.IsNullOrEmpty(strFilterClause) Then
                    strFilterClause &= " AND "
                End If
                ' Single quotes in the name are doubled so that a value such as O'Neil stays
                ' inside the SQL string literal.
                strFilterClause &= "sWiedervorlageSachbearbeiter = '" & sachbearbeiter.Replace("'", "''") & "'"
            End If

            ' With all three filters empty there is no WHERE at all; otherwise the conditions
            ' joined by AND are wrapped once, with spaces around them.
            If Not String.IsNullOrEmpty(strFilterClause) Then
                strFilterClause = " WHERE " & strFilterClause & " "
            End If

            rDR = dsAdrrel.Fill_Data("SELECT tblAktenWiedervorlagen.*, tblAkten.sAktenNummer FROM tblAkten INNER JOIN tblAktenWiedervorlagen ON tblAkten.GUIDAkte = tblAktenWiedervorlagen.GUIDAkte " & strFilterClause & " ORDER BY iIDWiedervorlage")

            ' Column ordinals are looked up once before the loop rather than per row; an empty
            ' result skips this block and leaves the collection unchanged.
            If rDR.HasRows Then
                Dim iSachbearbeiter As Integer = rDR.GetOrdinal("sWiedervorlageSachbearbeiter")
                Dim iwvDatum As Integer = rDR.GetOrdinal("dtWiedervorlage")
                Dim iwvGrund As Integer = rDR.GetOrdinal("iWiedervorlageGrund")
                Dim iwvTurnus As Integer = rDR.GetOrdinal("sWiedervorlageturnus")
                Dim iwvaufwand As Integer = rDR.GetOrdinal("iWiedervorlagezeitaufwand")
                Dim iAktenNummer As Integer = rDR.GetOrdinal("sAktenNummer")
                Dim iGUID As Integer = rDR.GetOrdinal("GuidWiedervorlage")

                While rDR.Read
                    Dim wv As New clsWiedervorlagenEx

                    wv.sWiedervorlageSB = rDR.GetString(iSachbearbeiter)
                    wv.dtWiedervorlagedatum = rDR.GetDateTime(iwvDatum)
                    wv.lWiedervorlageGrund = rDR.GetInt32(iwvGrund)
                    wv.sWiedervorlageturnus = rDR.GetString(iwvTurnus)
                    ' The Zeitaufwand column is read as a 16-bit integer and widened into the
                    ' entry's field; a column of another width would make GetInt16 throw and end
                    ' the read.
                    wv.lWiedervorlagezeitaufwand = rDR.GetInt16(iwvaufwand)
                    ' sAktenNummer comes from the joined tblAkten row, so entries with no matching
                    ' Akte are not returned at all by the inner join.
                    wv.sAktenNummer = rDR.GetString(iAktenNummer)
                    wv.GUID = rDR.GetGuid(iGUID)

                    cwRet.Add(wv)
                End While
            End If
        Catch ex As Exception
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "LeseWiedervorlagen")
        Finally
            ' Closes the reader on every path, including after an exception, so the data source is
            ' not left holding an open reader.
            If rDR IsNot Nothing Then
                rDR.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shortcut overloads for the file reader; like the SQL ones, they fill unset arguments with
    ''' empty or Nothing.
    ''' </summary>
    Private Shared Sub lese_wv_file(ByRef cwRet As colWiedervorlagenEx)
        lese_wv_file(cwRet, String.Empty, Nothing, Nothing, String.Empty)
    End Sub

    Private Shared Sub lese_wv_file(ByRef cwRet As colWiedervorlagenEx, alternativerPoolPath As String)
        lese_wv_file(cwRet, alternativerPoolPath, Nothing, Nothing, String.Empty)
    End Sub

    Private Shared Sub lese_wv_file(ByRef cwRet As colWiedervorlagenEx, alternativerPoolPath As String, dateFrom As DateTime?, dateTo As DateTime?)
        lese_wv_file(cwRet, alternativerPoolPath, dateFrom, dateTo, String.Empty)
    End Sub

    ''' <summary>
    ''' Scans every matching file in the PR folder and walks it in 100-byte slots numbered from 1.
    ''' Each slot can hold two entries (Index 0 and 1), and each entry that has a valid date and
    ''' passes the filters is added. Errors inside a slot are logged and that slot is skipped.
    ''' Errors opening or reading a whole file are counted across files.
    ''' </summary>
    Private Shared Sub lese_wv_file(ByRef cwRet As colWiedervorlagenEx, alternativerPoolPath As String, dateFrom As DateTime?, dateTo As DateTime?, sachbearbeiter As String)
        Dim lfd = 0
        Dim lfd1 = 0
        Dim strWV1 As String = String.Empty
        Dim strWVG1 As String = String.Empty
        Dim intWVZ1 As Integer = 0
        Dim strWVS1 As String = String.Empty
        Dim strSB1 As String = String.Empty
        Dim strSB2 As String = String.Empty
        Dim strWV2 As String = String.Empty
        Dim strWVG2 As String = String.Empty
        Dim intWVZ2 As Integer = 0
        Dim strWVS2 As String = String.Empty
        Dim strSB21 As String = String.Empty
        Dim strSB22 As String = String.Empty
        Dim lngAnzahlWV As Integer

        ' Defaults to the PR subfolder of the current pool; a non-empty alternative path replaces
        ' the pool root, not the PR part.
        Dim strWVPath = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "PR")
        If Not String.IsNullOrEmpty(alternativerPoolPath) Then
            strWVPath = IO.Path.Combine(alternativerPoolPath, "PR")
        End If

        Dim saWV As String()

        ' After 2020 the pattern "wv*-*" finds both the two-digit "wv-yy" files and the "wvu-yyyy"
        ' files the writer creates; before that only "wv-*" is matched.
        If Date.Today.Year > 2020 Then
            saWV = Directory.GetFiles(strWVPath, "wv*-*")
        Else
            saWV = Directory.GetFiles(strWVPath, "wv-*")
        End If

        For Each strWVFilename As String In saWV
            Try
                ' FileShare.ReadWrite lets other users keep writing the file while it is scanned,
                ' so a slot may be read mid-update.
                Using wvFs As New FileStream(strWVFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using wvReader As New BinaryReader(wvFs)
                        Dim lngAkte As Integer = 1

                        wvReader.BaseStream.Position = 0

                        ' lngAkte is both the slot number and the Akte number written into
                        ' sAktenNummer; the scan stops at 99999 slots at the latest.
                        While lngAkte < 99999
                            Try
                                ' A slot is read only if all 100 bytes exist. A file of 250 bytes
                                ' yields slots 1 and 2, and slot 3 needs 300 bytes, so the loop
                                ' ends there.
                                If wvFs.Length >= lngAkte * 100 Then
                                    wvReader.BaseStream.Position = (lngAkte - 1) * 100

                                    ' Only slots whose first byte, decoded with code page 850,
                                    ' equals this marker are parsed. Other slots are passed over,
                                    ' but the slot counter still moves on.
                                    If Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1)) = "²" Then
                                        Dim DatumWV1 As DateTime
                                        Dim bIsDateWV1 As Boolean
                                        Dim DatumWV2 As DateTime
                                        Dim bIsDateWV2 As Boolean
                                        Dim strWVG11, strWVG21, strWVS11 As String

                                        ' Byte layout as read here, counted from the slot start: 0
                                        ' marker, 1–8 first date, 9–10 first reason, 11 first
                                        ' Turnus, 12–13 first Zeitaufwand, 14 first SB character.
                                        ' Then 15–22 second date, 23–24 reason, 25 Turnus, 26–27
                                        ' Zeitaufwand, 28 SB character, 29–32 ignored. After that,
                                        ' 33 and 34 are the second SB characters of the two
                                        ' entries, 35–38 extra reason bytes, 39–62 ignored, 63 the
                                        ' reason-width flag and 64 ignored.
                                        Try
                                            ' NUL bytes are stripped before trimming, so an unused
                                            ' date field of zeros becomes an empty string and
                                            ' produces no entry.
                                            strWV1 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(8)).Replace(Chr(0), String.Empty).Trim

                                            If strWV1.Length > 1 Then lfd = CInt(Val(strWV1.Substring(0, 2)))
                                            ' A bare six-digit date ddmmyy with a day of 1 to 31
                                            ' is rewritten as dd.MM.yy; "150324" becomes
                                            ' DateSerial(24, 3, 15) formatted "15.03.24". lfd
                                            ' keeps the day for building the final date further
                                            ' down.
                                            If strWV1.Length = 6 AndAlso (lfd > 0 And lfd < 32) Then
                                                strWV1 = DateSerial(CInt(Val(Right(strWV1, 2))), CInt(Val(strWV1.Substring(2, 2))), lfd).ToString("dd.MM.yy")
                                            End If
                                        Catch ex As Exception
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-" & "Fehler beim Lesen vom Wiedervorlagedatum1: " & ex.ToString & " -Datei: " & strWVFilename & " -Akte: " & lngAkte.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                                        End Try

                                        ' TryParse uses the current culture, so whether "15.03.24"
                                        ' counts as valid depends on the machine's date settings.
                                        ' A false result means this half of the slot adds no
                                        ' entry.
                                        bIsDateWV1 = DateTime.TryParse(strWV1, DatumWV1)

                                        ' Non-empty text that is not a date is logged, while an
                                        ' empty field is silently treated as having no entry.
                                        If Not String.IsNullOrEmpty(strWV1) And Not bIsDateWV1 Then
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-" & "Fehler beim Lesen vom Wiedervorlagedatum1" & " -Datei: " & strWVFilename & " -Akte: " & lngAkte.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                                        End If

                                        ' Each reason byte becomes one character via Chr, so the
                                        ' two bytes can be handed as a string to
                                        ' RAMakeIntegerFromString or RAMakeLongFromString later.
                                        strWVG1 = Chr(wvReader.ReadByte)
                                        strWVG1 &= Chr(wvReader.ReadByte)

                                        strWVS1 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))
                                        ' BinaryReader reads the Zeitaufwand as a little-endian
                                        ' 16-bit value, so it always consumes exactly two bytes.
                                        intWVZ1 = wvReader.ReadInt16
                                        strSB1 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))

                                        ' The second date field goes through the same cleanup and
                                        ' six-digit conversion as the first, using lfd1 for its
                                        ' day.
                                        Try
                                            strWV2 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(8)).Replace(Chr(0), String.Empty).Trim

                                            If strWV2.Length > 1 Then lfd1 = CInt(Val(strWV2.Substring(0, 2)))
                                            If strWV2.Length = 6 AndAlso (lfd1 > 0 And lfd1 < 32) Then
                                                strWV2 = DateSerial(CInt(Val(Right(strWV2, 2))), CInt(Val(strWV2.Substring(2, 2))), lfd1).ToString("dd.MM.yy")
                                            End If
                                        Catch ex As Exception
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-" & "Fehler beim Lesen vom Wiedervorlagedatum2: " & ex.ToString & " -Datei: " & strWVFilename & " -Akte: " & lngAkte.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                                        End Try

                                        bIsDateWV2 = DateTime.TryParse(strWV2, DatumWV2)

                                        If Not String.IsNullOrEmpty(strWV2) And Not bIsDateWV2 Then
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-" & "Fehler beim Lesen vom Wiedervorlagedatum2" & " -Datei: " & strWVFilename & " -Akte: " & lngAkte.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                                        End If

                                        strWVG2 = Chr(wvReader.ReadByte)
                                        strWVG2 &= Chr(wvReader.ReadByte)

                                        strWVS2 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))
                                        intWVZ2 = wvReader.ReadInt16
                                        strSB21 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))
                                        ' These four bytes are read only to advance the stream;
                                        ' their content is discarded.
                                        Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(4))
                                        ' strSB2 and strSB22 are the second characters of the
                                        ' first and second entry's Sachbearbeiter, stored apart
                                        ' from the first characters.
                                        strSB2 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))
                                        strSB22 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))

                                        ' Two more reason bytes per entry, which are combined with
                                        ' the first two only when the flag byte read below is
                                        ' Chr(2).
                                        strWVG11 = Chr(wvReader.ReadByte)
                                        strWVG11 &= Chr(wvReader.ReadByte)

                                        strWVG21 = Chr(wvReader.ReadByte)
                                        strWVG21 &= Chr(wvReader.ReadByte)

                                        ' Twenty-four bytes are skipped so the next read lands on
                                        ' the reason-width flag.
                                        Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(24))

                                        strWVS11 = Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))
                                        Encoding.GetEncoding(850).GetString(wvReader.ReadBytes(1))

                                        If bIsDateWV1 Then
                                            Dim wv1 As clsWiedervorlagenEx = New clsWiedervorlagenEx

                                            ' With the flag set, the four reason characters form
                                            ' one long number; without it, only the first two form
                                            ' an integer reason.
                                            If strWVS11 = Chr(2) Then
                                                wv1.lWiedervorlageGrund = RARuntime.Instance.RAMakeLongFromString(strWVG1 & strWVG11)
                                            Else
                                                wv1.lWiedervorlageGrund = RARuntime.Instance.RAMakeIntegerFromString(strWVG1)
                                            End If

                                            wv1.lWiedervorlagezeitaufwand = intWVZ1
                                            wv1.sWiedervorlageturnus = strWVS1
                                            ' The date is rebuilt from the "dd.MM.yy" text (month
                                            ' at characters 3–4, year from the last two) with the
                                            ' day taken from lfd. Text that parsed but has another
                                            ' shape makes Substring throw, and the whole slot is
                                            ' then logged and skipped.
                                            wv1.dtWiedervorlagedatum = DateSerial(CInt(Val(Right(strWV1, 2))), CInt(Val(strWV1.Substring(3, 2))), lfd)
                                            ' The two stored characters are trimmed and joined, so
                                            ' a one-letter Sachbearbeiter with a blank second byte
                                            ' gives a one-character value.
                                            wv1.sWiedervorlageSB = strSB1.Trim & strSB2.Trim
                                            ' The Akte number is the slot number plus the last two
                                            ' characters of the file name: slot 5 of "wvu-2023"
                                            ' gives "5/23", and slot 5 of "wv-19" gives "5/19".
                                            wv1.sAktenNummer = lngAkte.ToString & "/" & strWVFilename.Substring(strWVFilename.Length - 2)
                                            ' Index records which half of the slot the entry came
                                            ' from, so the writer can put it back in the same
                                            ' place.
                                            wv1.Index = 0

#Region "Koppeln Treffer"
                                            ' The Sachbearbeiter must match exactly before the
                                            ' dates are checked; both date bounds are inclusive,
                                            ' and a missing bound does not restrict the date.
                                            If Not String.IsNullOrEmpty(sachbearbeiter) Then
                                                If sachbearbeiter = wv1.sWiedervorlageSB Then
                                                    If IsDate(dateFrom) And IsDate(dateTo) Then
                                                        If dateFrom.Value <= wv1.dtWiedervorlagedatum And dateTo.Value >= wv1.dtWiedervorlagedatum Then
                                                            cwRet.Add(wv1)
                                                        End If
                                                    ElseIf IsDate(dateFrom) And Not IsDate(dateTo) Then
                                                        If dateFrom.Value <= wv1.dtWiedervorlagedatum Then
                                                            cwRet.Add(wv1)
                                                        End If
                                                    ElseIf Not IsDate(dateFrom) And IsDate(dateTo) Then
                                                        If dateTo.Value >= wv1.dtWiedervorlagedatum Then
                                                            cwRet.Add(wv1)
                                                        End If
                                                    Else
                                                        cwRet.Add(wv1)
                                                    End If
                                                End If
                                            Else
                                                ' Without a Sachbearbeiter filter only the date
                                                ' bounds apply, with the same four cases as above.
                                                If IsDate(dateFrom) And IsDate(dateTo) Then
                                                    If dateFrom.Value <= wv1.dtWiedervorlagedatum And dateTo.Value >= wv1.dtWiedervorlagedatum Then
                                                        cwRet.Add(wv1)
                                                    End If
                                                ElseIf IsDate(dateFrom) And Not IsDate(dateTo) Then
                                                    If dateFrom.Value <= wv1.dtWiedervorlagedatum Then
                                                        cwRet.Add(wv1)
                                                    End If
                                                ElseIf Not IsDate(dateFrom) And IsDate(dateTo) Then
                                                    If dateTo.Value >= wv1.dtWiedervorlagedatum Then
                                                        cwRet.Add(wv1)
                                                    End If
                                                Else
                                                    cwRet.Add(wv1)
                                                End If
                                            End If

#End Region

                                            wv1 = Nothing
                                        End If

                                        ' The second half of the slot follows the same rules; it
                                        ' uses the second date, reason, Turnus, Zeitaufwand and SB
                                        ' characters but the same width flag.
                                        If bIsDateWV2 Then
                                            Dim wv2 As clsWiedervorlagenEx = New clsWiedervorlagenEx

                                            If strWVS11 = Chr(2) Then
                                                wv2.lWiedervorlageGrund = RARuntime.Instance.RAMakeLongFromString(strWVG2 & strWVG21)
                                            Else
                                                wv2.lWiedervorlageGrund = RARuntime.Instance.RAMakeIntegerFromString(strWVG2)
                                            End If

                                            wv2.lWiedervorlagezeitaufwand = intWVZ2
                                            wv2.sWiedervorlageturnus = strWVS2
                                            ' Built like the first entry's date, but with lfd1 as
                                            ' the day.
                                            wv2.dtWiedervorlagedatum = DateSerial(CInt(Val(Right(strWV2, 2))), CInt(Val(strWV2.Substring(3, 2))), lfd1)
                                            wv2.sWiedervorlageSB = strSB21.Trim & strSB22.Trim
                                            wv2.sAktenNummer = lngAkte.ToString & "/" & strWVFilename.Substring(strWVFilename.Length - 2)
                                            ' Index 1 marks the second half of the slot for the
                                            ' writer.
                                            wv2.Index = 1

#Region "Koppeln Treffer"
                                            If Not String.IsNullOrEmpty(sachbearbeiter) Then
                                                If sachbearbeiter = wv2.sWiedervorlageSB Then
                                                    If IsDate(dateFrom) And IsDate(dateTo) Then
                                                        If dateFrom.Value <= wv2.dtWiedervorlagedatum And dateTo.Value >= wv2.dtWiedervorlagedatum Then
                                                            cwRet.Add(wv2)
                                                        End If
                                                    ElseIf IsDate(dateFrom) And Not IsDate(dateTo) Then
                                                        If dateFrom.Value <= wv2.dtWiedervorlagedatum Then
                                                            cwRet.Add(wv2)
                                                        End If
                                                    ElseIf Not IsDate(dateFrom) And IsDate(dateTo) Then
                                                        If dateTo.Value >= wv2.dtWiedervorlagedatum Then
                                                            cwRet.Add(wv2)
                                                        End If
                                                    Else
                                                        cwRet.Add(wv2)
                                                    End If
                                                End If
                                            Else
                                                If IsDate(dateFrom) And IsDate(dateTo) Then
                                                    If dateFrom.Value <= wv2.dtWiedervorlagedatum And dateTo.Value >= wv2.dtWiedervorlagedatum Then
                                                        cwRet.Add(wv2)
                                                    End If
                                                ElseIf IsDate(dateFrom) And Not IsDate(dateTo) Then
                                                    If dateFrom.Value <= wv2.dtWiedervorlagedatum Then
                                                        cwRet.Add(wv2)
                                                    End If
                                                ElseIf Not IsDate(dateFrom) And IsDate(dateTo) Then
                                                    If dateTo.Value >= wv2.dtWiedervorlagedatum Then
                                                        cwRet.Add(wv2)
                                                    End If
                                                Else
                                                    cwRet.Add(wv2)
                                                End If
                                            End If

#End Region

                                            wv2 = Nothing
                                        End If
                                    End If

                                    'Akte prüfen
                                    lngAkte += 1
                                Else
                                    ' Reached when fewer than 100 bytes remain for this slot; ends
                                    ' the scan of this file.
                                    Exit While
                                End If
                            Catch ex As Exception
                                ' A failure anywhere in the slot is logged with file name and slot
                                ' number, and the counter still advances, so one bad slot does not
                                ' stop the file.
                                WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-" & "Fehler beim Lesen der Wiedervorlage: " & ex.ToString & " -Datei: " & strWVFilename & " -Akte: " & lngAkte.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                                lngAkte += 1
                            End Try

                        End While
                    End Using
                End Using
            Catch ex As Exception
                ' File-level failures are counted over the whole scan, not per file. The tenth
                ' shows a message box; the others pause for 500 ms before the loop moves on to the
                ' next file.
                lngAnzahlWV += 1
                If (lngAnzahlWV = 10) Then
                    MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "lese_wv")
                Else
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Writes each entry into its 100-byte slot in the per-year PR file of the current pool. It
    ''' opens the file with retries, pads the file with blank slots up to the target one, and then
    ''' rewrites only the half selected by wv.Index. Shared bytes of the slot are written as well.
    ''' </summary>
    Private Shared Sub schreibe_wv_file(ByRef colWVEx As colWiedervorlagenEx)
        ' A string of 200 NUL characters used as a fill source; ConvertString_ToByteArray takes
        ' only the requested number of bytes from it.
        Dim strAktenWV As String = New String(Chr(0), 200)
        Dim lngAkte As Integer

        For Each wv As clsWiedervorlagenEx In colWVEx
            Dim wvFs As FileStream = Nothing
            Dim wvWriter As BinaryWriter = Nothing
            Dim strWVG1 As String = String.Empty
            Dim strWVG2 As String = String.Empty
            ' The Akte number is parsed into Jahr, Nummer and Unterakte; Nummer selects the slot
            ' and Jahr selects the file.
            Dim aktenNr As New galvolin.ui.AktenNr(wv.sAktenNummer)

            Dim strWVFilename As String = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "PR")

            lngAkte = 0

            ' Up to ten attempts to open the file, 500 ms apart. After the tenth failure a message
            ' is shown and the whole Sub returns, so the entries still left in the collection are
            ' not written.
            While lngAkte < 10
                Try
                    ' From 2021 on, an Akte of a year after 2020 goes to "wvu-" plus the
                    ' four-digit year, whether or not it is an Unterakte.
                    If Date.Today.Year > 2020 And aktenNr.Jahr > 2020 And aktenNr.Unterakte = 1 Then
                        wvFs = New FileStream(Path.Combine(strWVFilename, "wvu-" & aktenNr.Jahr), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                    ElseIf Date.Today.Year > 2020 And aktenNr.Jahr > 2020 Then
                        wvFs = New FileStream(Path.Combine(strWVFilename, "wvu-" & aktenNr.Jahr), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                    Else
                        ' Older years use the last two digits: Jahr 2019 opens "wv-19".
                        wvFs = New FileStream(Path.Combine(strWVFilename, "wv-" & aktenNr.Jahr.ToString.Substring(2, 2)), FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
                    End If

                    lngAkte = 10
                Catch ex As Exception
                    lngAkte += 1
                    If lngAkte < 10 Then
                        RARuntime.Instance.RABSleep(500)
                    Else
                        MsgBox(ex.ToString)
                        Exit Sub
                    End If
                End Try
            End While

            lngAkte = 0

            ' The body runs once: success and failure both set lngAkte to 10, so this loop does
            ' not retry.
            While lngAkte < 10
                Try
                    wvWriter = New BinaryWriter(wvFs)

                    ' Appends blank slots so the target slot starts at the end of the file or
                    ' inside it. With 300 bytes (3 slots) and Nummer 6, slots 4 and 5 are
                    ' appended, giving 500 bytes, and slot 6 is then written at offset 500. If
                    ' Nummer is not beyond the existing slots, the loop does nothing.
                    For i As Integer = CInt(wvFs.Length \ 100) + 1 To aktenNr.Nummer - 1
                        wvWriter.BaseStream.Position = wvFs.Length
                        ' Each blank slot is 1+8+2+1+2+1+8+2+1+2+1+6+64+1 = 100 bytes, the same
                        ' size the reader steps by.
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 6))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(66), 64))
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1))
                        wvWriter.Flush()
                    Next

                    ' Positions at the start of slot Nummer and rewrites its leading marker byte.
                    wvWriter.BaseStream.Position = (aktenNr.Nummer - 1) * 100
                    wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1))

                    ' The first entry's block is 14 bytes: date, two reason bytes, Turnus,
                    ' Zeitaufwand and the first SB character. A deleted entry gets a blank date,
                    ' which the reader drops because the date no longer parses.
                    If wv.Index = 0 Then
                        If wv.Deleted Then
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        Else
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(wv.dtWiedervorlagedatum.ToString("dd.MM.yy"), 8))

                            ' When a reason text is set, it is first registered through
                            ' SchreibeWVGrund, and the returned number replaces
                            ' lWiedervorlageGrund before it is encoded.
                            If wv.sWiedervorlageGrundAlsTextOrginal.Length > 0 Then wv.lWiedervorlageGrund = SchreibeWVGrund(wv.lWiedervorlageGrund, wv.sWiedervorlageGrundAlsTextOrginal)
                            strWVG1 = RARuntime.Instance.RAMakeStringFromLong(wv.lWiedervorlageGrund)

                            ' Only the first two characters of the encoded reason go into this
                            ' block; characters 2 and 3 are written into the extension bytes
                            ' further down.
                            wvWriter.Write(RARuntime.Instance.RAMakeIntegerFromString(RASubString(strWVG1, 0, 2)))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(wv.sWiedervorlageturnus, 1))
                            wvWriter.Write(CShort(wv.lWiedervorlagezeitaufwand))
                            ' The Sachbearbeiter is converted to OEM, padded to two characters,
                            ' and only its first character is stored here.
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(wv.sWiedervorlageSB).PadRight(2).Substring(0, 1), 1))
                        End If
                    Else
                        ' When the entry is the other half, the first block is skipped so its
                        ' existing bytes remain unchanged.
                        wvWriter.BaseStream.Position += 14
                    End If

                    ' The second block mirrors the first for Index 1 and is skipped the same way
                    ' for Index 0.
                    If wv.Index = 1 Then
                        If wv.Deleted Then
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(8), 8))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 2))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        Else
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(wv.dtWiedervorlagedatum.ToString("dd.MM.yy"), 8))

                            If wv.sWiedervorlageGrundAlsTextOrginal.Length > 0 Then wv.lWiedervorlageGrund = SchreibeWVGrund(wv.lWiedervorlageGrund, wv.sWiedervorlageGrundAlsTextOrginal)
                            strWVG2 = RARuntime.Instance.RAMakeStringFromLong(wv.lWiedervorlageGrund)

                            wvWriter.Write(RARuntime.Instance.RAMakeIntegerFromString(RASubString(strWVG2, 0, 2)))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(wv.sWiedervorlageturnus, 1))
                            wvWriter.Write(CShort(wv.lWiedervorlagezeitaufwand))
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(wv.sWiedervorlageSB).PadRight(2).Substring(0, 1), 1))
                        End If
                    Else
                        wvWriter.BaseStream.Position += 14
                    End If

                    ' Four NUL bytes fill the gap before the stored second SB characters.
                    wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(strAktenWV, 4))

                    ' Second SB character of the first entry, or a blank when that entry is
                    ' deleted; this byte is skipped for an Index 1 entry.
                    If wv.Index = 0 Then
                        If wv.Deleted Then
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        Else
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(wv.sWiedervorlageSB).PadRight(2).Substring(1, 1), 1))
                        End If
                    Else
                        wvWriter.BaseStream.Position += 1
                    End If
                    ' Same as above for the second entry's second SB character.
                    If wv.Index = 1 Then
                        If wv.Deleted Then
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(" ", 1))
                        Else
                            wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(RARuntime.Instance.RAToOem(wv.sWiedervorlageSB).PadRight(2).Substring(1, 1), 1))
                        End If
                    Else
                        wvWriter.BaseStream.Position += 1
                    End If

                    ' Skips twenty bytes, leaving them as they are in the file.
                    wvWriter.BaseStream.Position += 20

                    Dim str As String

                    ' Characters 2 and 3 of each encoded reason go here, one byte each, with a
                    ' zero byte when the string is shorter. Only the string for the half being
                    ' written is filled, since the other one stays empty.
                    str = RASubString(strWVG1, 2, 1)
                    If str.Length > 0 Then
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(str, 1))
                    Else
                        wvWriter.Write(Chr(0))
                    End If
                    str = RASubString(strWVG1, 3, 1)
                    If str.Length > 0 Then
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(str, 1))
                    Else
                        wvWriter.Write(Chr(0))
                    End If

                    str = RASubString(strWVG2, 2, 1)
                    If str.Length > 0 Then
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(str, 1))
                    Else
                        wvWriter.Write(Chr(0))
                    End If
                    str = RASubString(strWVG2, 3, 1)
                    If str.Length > 0 Then
                        wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(str, 1))
                    Else
                        wvWriter.Write(Chr(0))
                    End If

                    ' The slot tail: 24 blank bytes, two Chr(2) bytes, 14 blank bytes and the
                    ' closing marker byte.
                    wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(66), 24))
                    wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(2), 1))
                    wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(2), 1))

                    wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Space(66), 14))
                    wvWriter.Write(clsAktenroutinen.ConvertString_ToByteArray(Chr(253), 1))

                    lngAkte = 10

                Catch ex As Exception
                    MsgBox(ex.ToString)
                    lngAkte = 10
                Finally
                    ' Writer and stream are released after every entry, whether or not the write
                    ' succeeded; the next entry opens the file again.
                    wvWriter.Close()
                    wvFs.Dispose()
                End Try
            End While

        Next
    End Sub

    ''' <summary>
    ''' Stores a reason text in the WVGrund file and returns its public number (record number + 99),
    ''' or 0 on failure. This variant goes through FileIOWrapper with record-level read/lock calls
    ''' instead of the runtime's random-access file functions. Its number logic is the same as in
    ''' SchreibeWVGrund.
    ''' </summary>
    Friend Shared Function SchreibeWVGrundNeu(lWVGrundNr As Integer, sWVGrundText As String) As Integer
        Dim bLocked As Boolean
        Dim bWrite As Boolean
        Dim lLof, lngBlocksize, lngAnzWG, lMax As Long
        Dim SchreibeGrund As wv
        Dim sDatei As String = String.Empty

        Try
            ' For 32760–32766, a given text that differs from the text stored under that number
            ' drops the number to 0, so a new reason is created instead of overwriting it.
            Select Case lWVGrundNr
                Case 32760 To 32766
                    If Not String.IsNullOrEmpty(sWVGrundText) Then
                        If sWVGrundText <> clsWiedervorlagen.WVGrundLesen(lWVGrundNr) Then
                            lWVGrundNr = 0
                        End If
                    End If
            End Select

            SchreibeGrund.sGrund = String.Empty

            ' Only 0 (new reason), 100–32099 and 32900–53687099 touch the file; any other number,
            ' for example 50 or an unchanged 32762, is returned as given.
            If lWVGrundNr = 0 Or (lWVGrundNr > 99 And lWVGrundNr < 32100) Or (lWVGrundNr > 32899 And lWVGrundNr < 53687100) Then
                Dim sPfad As String = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "PR")
                sPfad = RARuntime.Instance.RAAddBackSlash(sPfad)
                sPfad &= "pr"
                sDatei = RARuntime.Instance.RAAddBackSlash(sPfad) & "WVGrund"

                ' Public numbers are shifted down by 99 to record numbers, with 2 as the lowest:
                ' 150 becomes record 51, and 100 becomes record 2 because 1 is below that limit.
                If lWVGrundNr > 0 Then
                    lWVGrundNr -= 99
                    If lWVGrundNr < 2 Then lWVGrundNr = 2
                End If

                Dim fileWrapper As New FileIOWrapper

                ' Returns 0 when the wrapper cannot provide a stream, so nothing is written.
                Using wvGrundFs As FileStream = fileWrapper.OpenOrCreateFileStream(sDatei, "SchreibeWVGrund")
                    If wvGrundFs Is Nothing Then
                        Return 0
                    End If

                    lLof = New FileInfo(sDatei).Length
                    ' In a new, empty file record 1 receives the record number as the counter. A
                    ' new reason starts at record 2.
                    If lLof = 0 Then
                        If lWVGrundNr = 0 Then lWVGrundNr = 2
                        SchreibeGrund.sGrund = lWVGrundNr

                        fileWrapper.WriteRecord(wvGrundFs, SchreibeGrund.sGrund, 1, 40)

                        ' Records between the counter and the target are filled with Chr(200)
                        ' placeholders, so the text lands at its record offset with no gap.
                        If lWVGrundNr > 2 Then
                            SchreibeGrund.sGrund = Chr(200)
                            For lngBlocksize = 2 To lWVGrundNr - 1
                                fileWrapper.WriteRecord(wvGrundFs, SchreibeGrund.sGrund, CInt(lngBlocksize), 40)
                            Next
                        End If
                    Else
                        bLocked = False
                        lngAnzWG = 53687000
                        bWrite = False
                        ' An existing reason keeps its record. Only a number beyond the 53687000
                        ' limit wraps to record 2 and also rewrites the counter.
                        If lWVGrundNr > 1 Then
                            If lWVGrundNr > lngAnzWG Then
                                lWVGrundNr = 2
                                bWrite = True
                            End If
                        Else
                            ' A new reason reads the counter from record 1 while locking it. An
                            ' empty counter aborts with 0; otherwise the counter is parsed with
                            ' Val.
                            bLocked = True
                            SchreibeGrund.sGrund = fileWrapper.ReadAndLockRecord(wvGrundFs, 1, 40)
                            If String.IsNullOrEmpty(SchreibeGrund.sGrund) Then
                                Return 0
                            End If
                            lWVGrundNr = CInt(Val(SchreibeGrund.sGrund))

                            ' At exactly 1,280,000 bytes (32000 records of 40) with a counter of
                            ' 32000 or less, the counter jumps to 32800 and records 32001–32800
                            ' become placeholders. The next reason is then record 32801, public
                            ' number 32900, so public numbers 32100–32899 are skipped.
                            If lLof = 1280000 And lWVGrundNr <= 32000 Then
                                lWVGrundNr = 32800
                                lMax = (lLof \ 40) + 1
                                SchreibeGrund.sGrund = Chr(200)
                                For lngBlocksize = lMax To lWVGrundNr
                                    fileWrapper.WriteRecord(wvGrundFs, SchreibeGrund.sGrund, CInt(lngBlocksize), 40)
                                Next
                            ElseIf (lLof > 1312000) And (lWVGrundNr = 32000) Then
                                lWVGrundNr = 32800
                            End If
                            ' The new record is the counter plus one, wrapped to 2 beyond the
                            ' limit.
                            lWVGrundNr += 1
                            If lWVGrundNr > lngAnzWG Then lWVGrundNr = 2
                            bWrite = True
                        End If
                    End If

                    ' Writes the new counter, releasing the lock taken while reading it, or
                    ' writing without a lock when none was taken.
                    If bWrite Then
                        SchreibeGrund.sGrund = lWVGrundNr
                        If Not bLocked Then
                            fileWrapper.WriteRecord(wvGrundFs, SchreibeGrund.sGrund, 1, 40)
                        Else
                            fileWrapper.WriteAndUnlockRecord(wvGrundFs, SchreibeGrund.sGrund, 1, 40)
                        End If
                        ' lMax is the next record after the file's end: 400 bytes is 10 records,
                        ' so lMax is 11, and a counter of 14 fills records 11 to 13 with
                        ' placeholders.
                        lMax = (New FileInfo(sDatei).Length \ 40) + 1
                        If lWVGrundNr > lMax Then
                            SchreibeGrund.sGrund = Chr(200)
                            For lngBlocksize = lMax To lWVGrundNr - 1
                                fileWrapper.WriteRecord(wvGrundFs, SchreibeGrund.sGrund, CInt(lngBlocksize), 40)
                            Next
                        End If
                    End If

                    ' The text is trimmed and converted to OEM, unless it is already the
                    ' placeholder. A blank text is stored as the placeholder itself.
                    If lWVGrundNr > 1 Then
                        If sWVGrundText <> Chr(200) Then
                            sWVGrundText = RARuntime.Instance.RAToOem(sWVGrundText.Trim)
                        End If

                        If sWVGrundText.Trim.Length = 0 Then
                            sWVGrundText = Chr(200)
                        End If

                        SchreibeGrund.sGrund = sWVGrundText

                        fileWrapper.WriteRecord(wvGrundFs, SchreibeGrund.sGrund, lWVGrundNr, 40)
                    End If
                End Using

                ' Converts the record number back to the public number: record 51 returns 150.
                Return lWVGrundNr + 99
            End If

            Return lWVGrundNr
        Catch ex As TimeoutException
            ErrorDialog.Show("SchreibeWVGrund", "Der Vorgang wurde abgebrochen, weil die Datei gerade von einem anderen Benutzer bearbeitet wird.", "Schreibe Wiedervorlagengrund")
            Return 0
        Catch ex As Exception
            ErrorDialog.Show("SchreibeWVGrund Datei:" & sDatei, ex, "Schreibe Wiedervorlagengrund")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' One 40-character fixed-length field; VBFixedString makes FilePut and FileGet move exactly
    ''' one 40-byte record of the WVGrund file.
    ''' </summary>
    Public Structure wv
        <VBFixedString(40)>
        Dim sGrund As String
    End Structure

    ''' <summary>
    ''' Registers a reason text and returns its public number. When the configuration value
    ''' RADat(283) contains "#36080", it hands off to SchreibeWVGrundNeu; otherwise it uses the
    ''' runtime's random-access file functions with the same numbering rules.
    ''' </summary>
    Friend Shared Function SchreibeWVGrund(lWVGrundNr As Integer, sWVGrundText As String) As Integer
        If Not String.IsNullOrEmpty(RARuntime.Instance.RADat(283)) Then
            If RARuntime.Instance.RADat(283).Contains("#36080") Then Return SchreibeWVGrundNeu(lWVGrundNr, sWVGrundText)
        End If

        Dim sDatei As String = String.Empty
        Dim iFile As Integer
        Dim bLocked As Boolean
        Dim bWrite As Boolean
        Dim lngContErsetz, lMax, lLof As Long
        Dim lngBlocksize As Long
        Dim SchreibeGrund As wv

        Dim bFileOpen As Boolean = False

        ' Every runtime error jumps to Err_Besch, where a Resume repeats the failing statement.
        On Error GoTo Err_Besch

        Dim lngAnzWG As Long
        Select Case lWVGrundNr
            Case 32760 To 32766
                If Not String.IsNullOrEmpty(sWVGrundText) Then
                    If sWVGrundText <> clsWiedervorlagen.WVGrundLesen(lWVGrundNr) Then
                        lWVGrundNr = 0
                    End If
                End If
        End Select

        SchreibeGrund.sGrund = String.Empty

        If lWVGrundNr = 0 Or (lWVGrundNr > 99 And lWVGrundNr < 32100) Or (lWVGrundNr > 32899 And lWVGrundNr < 53687100) Then
            sDatei = IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "PR")
            sDatei = RARuntime.Instance.RAAddBackSlash(sDatei)
            sDatei &= "pr"
            sDatei = RARuntime.Instance.RAAddBackSlash(sDatei) & "WVGrund"

            If lWVGrundNr > 0 Then
                lWVGrundNr -= 99
                If lWVGrundNr < 2 Then lWVGrundNr = 2
            End If

            bFileOpen = False
            ' The file is opened as random access with 40-byte records and
            ' OpenShare.LockReadWrite, so other processes cannot open it while this function runs.
            iFile = FreeFile()
            lngContErsetz = 0

            FileOpen(iFile, sDatei, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.LockReadWrite, 40)
            bFileOpen = True

            lLof = LOF(iFile)
            If lLof = 0 Then
                If lWVGrundNr = 0 Then lWVGrundNr = 2
                SchreibeGrund.sGrund = lWVGrundNr

                ' Each record write is wrapped in Lock and Unlock of that single record.
                Lock(iFile, 1)
                FilePut(iFile, SchreibeGrund, 1)
                Unlock(iFile, 1)

                If lWVGrundNr > 2 Then
                    SchreibeGrund.sGrund = Chr(200)
                    For lngBlocksize = 2 To lWVGrundNr - 1
                        Lock(iFile, lngBlocksize)
                        FilePut(iFile, SchreibeGrund, lngBlocksize)
                        Unlock(iFile, lngBlocksize)
                    Next
                End If
            Else
                bLocked = False
                lngAnzWG = 53687000
                bWrite = False
                If lWVGrundNr > 1 Then
                    If lWVGrundNr > lngAnzWG Then
                        lWVGrundNr = 2
                        bWrite = True
                    End If
                Else
                    ' Record 1 stays locked from reading the counter until the new counter is
                    ' written below, so two callers cannot take the same number.
                    Lock(iFile, 1)
                    bLocked = True
                    FileGet(iFile, SchreibeGrund, 1)
                    lWVGrundNr = Val(SchreibeGrund.sGrund)

                    ' Same 32000-to-32800 jump as in SchreibeWVGrundNeu: it fills placeholders
                    ' when the file has exactly 32000 records and skips public numbers
                    ' 32100–32899.
                    If lLof = 1280000 And lWVGrundNr <= 32000 Then
                        lWVGrundNr = 32800
                        lMax = (lLof \ 40) + 1
                        SchreibeGrund.sGrund = Chr(200)
                        For lngBlocksize = lMax To lWVGrundNr
                            Lock(iFile, lngBlocksize)
                            FilePut(iFile, SchreibeGrund, lngBlocksize)
                            Unlock(iFile, lngBlocksize)
                        Next
                    ElseIf (lLof > 1312000) And (lWVGrundNr = 32000) Then
                        lWVGrundNr = 32800
                    End If
                    lWVGrundNr += 1
                    If lWVGrundNr > lngAnzWG Then lWVGrundNr = 2
                    bWrite = True
                End If
            End If

            ' Takes the lock on record 1 only when it is not already held from reading the
            ' counter; both paths unlock it after the write.
            If bWrite Then
                SchreibeGrund.sGrund = lWVGrundNr
                If Not bLocked Then
                    Lock(iFile, 1)
                End If
                FilePut(iFile, SchreibeGrund, 1)
                Unlock(iFile, 1)
                ' LOF in bytes divided by 40 gives the record count; the records from the next
                ' free one up to the target minus one become placeholders.
                lMax = (LOF(iFile) \ 40) + 1
                If lWVGrundNr > lMax Then
                    SchreibeGrund.sGrund = Chr(200)
                    For lngBlocksize = lMax To lWVGrundNr - 1
                        Lock(iFile, lngBlocksize)
                        FilePut(iFile, SchreibeGrund, lngBlocksize)
                        Unlock(iFile, lngBlocksize)
                    Next
                End If
            End If

            If lWVGrundNr > 1 Then
                If sWVGrundText <> Chr(200) Then
                    sWVGrundText = RARuntime.Instance.RAToOem(sWVGrundText.Trim)
                End If

                If sWVGrundText.Trim.Length = 0 Then
                    sWVGrundText = Chr(200)
                End If

                SchreibeGrund.sGrund = sWVGrundText

                ' The text is written at its own record number, which is the record the public
                ' number points to.
                Lock(iFile, lWVGrundNr)
                FilePut(iFile, SchreibeGrund, lWVGrundNr)
                Unlock(iFile, lWVGrundNr)
            End If

            FileClose(iFile)

            bFileOpen = False

            ' The +99 shift turns the record number back into the public reason number.
            lWVGrundNr += 99

            Return lWVGrundNr
        Else
            Return lWVGrundNr
        End If

' Reached only through an error, since both normal branches return earlier.
Err_Besch:
        If Err.Number Then
            Select Case Err.Number
                ' Errors 55 (file already open) and 70 (permission denied) are retried silently up
                ' to ten times, 100 ms apart. After that the user chooses Retry, which resets the
                ' count and resumes, or Cancel.
                Case 55, 70
                    lngContErsetz += 1
                    RARuntime.Instance.RABSleep(100)
                    If lngContErsetz < 10 Then
                        Resume
                    End If
                    Dim Answer As MsgBoxResult
                    Dim sMess As String = "Die Datei " & sDatei & " wird gerade von einem anderen Benutzer bearbeitet." & vbCr & "Zeile: " & Erl()
                    ' The message includes Erl, which gives a line number only where the code has
                    ' line labels.
                    Answer = MsgBox(sMess, MsgBoxStyle.RetryCancel Or MsgBoxStyle.SystemModal, "Funktion: SchreibeWVGrund")
                    If Answer = MsgBoxResult.Retry Then
                        lngContErsetz = 0
                        Resume
                    End If
                Case Else
                    Dim sMess As String = "Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl() & vbCr & "Datei: " & sDatei
                    MsgBox(sMess, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "Funktion: SchreibeWVGrund")
            End Select
            ' Any unrecovered error, including a Cancel, makes the function return 0.
            SchreibeWVGrund = 0
        End If

        ' Closes the file if it was opened before the error.
        If bFileOpen Then
            FileClose(iFile)
        End If

        On Error GoTo 0
    End Function

    ''' <summary>
    ''' For each entry, deletes the rows whose GUIDAkte equals the entry's GUID and then inserts one
    ''' new row, so the entry replaces what was stored under that key. If two entries share a GUID,
    ''' only the later row remains, because its delete removes the earlier insert.
    ''' </summary>
    Friend Shared Function schreibe_wv_sql(ByVal colWiedervorlagen As colWiedervorlagenEx) As Boolean
        Dim lngRVNummer As Integer
        Dim strSQL As String = String.Empty
        Dim dsAdrrel As New AdrrelDS("SELVOLIO", String.Empty, False, False, True)

        Try
            For Each wv As clsWiedervorlagenEx In colWiedervorlagen
                Dim AktenGUID As Guid = wv.GUID

                ' The GUID is used as the GUIDAkte key, taken from the GUID property of the entry.
                strSQL = "Delete from tblAktenWiedervorlagen where GUIDAkte='" & AktenGUID.ToString & "'"
                dsAdrrel.Delete_Data(strSQL)

                If Not colWiedervorlagen Is Nothing Then
                    If colWiedervorlagen.Count > 0 Then
                        strSQL = "Insert into tblAktenWiedervorlagen(GUIDAkte,dtWiedervorlage,iWiedervorlageGrund,sWiedervorlageTurnus,iWiedervorlageZeitaufwand"
                        strSQL &= ",sWiedervorlageSachbearbeiter,iIDWiedervorlage )" & "VALUES('" & AktenGUID.ToString & "',"
                        ' The date is written with ToShortDateString and therefore in the current
                        ' culture's short format, and the reason is written as a bare number.
                        strSQL &= "'" & wv.dtWiedervorlagedatum.ToShortDateString & "'," & wv.lWiedervorlageGrund.ToString & ","
                        ' Turnus is cut to one character and Sachbearbeiter to two, with single
                        ' quotes doubled, to match the widths used by the file format.
                        strSQL &= "'" & GetRestrictedText(wv.sWiedervorlageturnus, 1).Replace("'", "''") & "',"
                        ' Zeitaufwand is capped at 1439 before it is written.
                        strSQL &= +Math.Min(1439, wv.lWiedervorlagezeitaufwand) & ","
                        strSQL &= "'" & GetRestrictedText(wv.sWiedervorlageSB, 2).Replace("'", "''") & "',"
                        ' iIDWiedervorlage receives lngRVNummer, which is never assigned in this
                        ' method and so stays 0.
                        strSQL &= lngRVNummer.ToString & ")"

                        dsAdrrel.Insert_Data(strSQL, False, False)
                    End If
                End If
            Next
        Catch ex As Exception
            ' A failure shows the message and stands the loop down; entries processed before it
            ' have already been deleted and re-inserted.
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "SchreibeWiedervorlagen")
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing, and otherwise the first iMaxLength characters: ("Abc",
    ''' 2) gives "Ab", and shorter text is returned unchanged.
    ''' </summary>
    Private Shared Function GetRestrictedText(ByVal sText As String, ByVal iMaxLength As Integer) As String
        If sText Is Nothing Then
            Return String.Empty
        End If

        If sText.Length > iMaxLength Then
            sText = sText.Substring(0, iMaxLength)
        End If

        Return sText
    End Function

End Class
