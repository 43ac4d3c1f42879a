' Builds a list of resubmission entries by scanning the binary per-year files in each pool's "pr"
' folder, where each file record holds up to two resubmission dates for one file number. The
' public Fill picks the pools. The private Fill walks the years and record slots and decodes each
' 100-byte record. Filtern applies the date and reason filters, then loads the file through
' clsAktenroutinen for the file-level filters and copies its data into the items. The filter
' object must be assigned through cFilter before Fill, because every filter step reads it;
' progress goes out through the three events and errors go to the central daily log.
Imports System.IO
Imports System.Text
Imports ADODB
Imports db = talrevik.business.database.dataaccess
Imports galvolin.common.ramain
Imports GALVOLIN.common.classes
Imports vertrauensstellungen = rm.vertrauensstellungen.datenhaltung

Public Class clsWiedervorlagenlisteFile
    Implements iWiedervorlageliste


    ''' <summary>
    ''' Raised once per scanned year with a caption and the highest record number as maximum;
    ''' Progress follows every 16 records, and BeendeProgress is raised once when the public Fill
    ''' has finished all passes.
    ''' </summary>
    Private Event Starteprogress As iWiedervorlageliste.StarteprogressEventHandler Implements iWiedervorlageliste.Starteprogress
    Private Event Progress As iWiedervorlageliste.ProgressEventHandler Implements iWiedervorlageliste.Progress
    Private Event BeendeProgress As iWiedervorlageliste.BeendeProgressEventHandler Implements iWiedervorlageliste.BeendeProgress


    ''' <summary>
    ''' Selection criteria; stays Nothing until cFilter is set, and Fill reads it without a check.
    ''' </summary>
    Private m_clsfilter As clsFilter
    ''' <summary>
    ''' Replaced at the start of each public Fill; its sAlternativerPool is set per pool and later
    ''' read by Filtern to look up reason texts and remarks in that pool.
    ''' </summary>
    Private cAktRout As New clsAktenroutinen

    ''' <summary>
    ''' When True, Fill scans every pool of DatenPoolCollection instead of only the workstation's
    ''' pool.
    ''' </summary>
    Private readAllPools As Boolean = False

    Public Property cFilter() As clsFilter Implements iWiedervorlageliste.cFilter
        Get
            Return m_clsfilter
        End Get
        Set(ByVal Value As clsFilter)
            m_clsfilter = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Chooses between the current pool only and all pools; the parameterless constructor keeps
    ''' False.
    ''' </summary>
    Public Sub New(readAllPools As Boolean)
        Me.readAllPools = readAllPools
    End Sub

    ''' <summary>
    ''' Runs the scan twice per pool, first over main-file records and then over sub-file records,
    ''' and returns the combined items.
    ''' </summary>
    Public Function Fill() As List(Of clsWiedervorlagenlisteItem) Implements iWiedervorlageliste.Fill
        Dim lstWV As New List(Of clsWiedervorlagenlisteItem)
        cAktRout = New clsAktenroutinen

        If readAllPools Then
            Dim pools As New DatenPoolCollection
            For i As Integer = 0 To pools.Count - 1
                ' Paths are compared case-insensitively after a trailing backslash is added, so
                ' "X:\Pool" and "x:\pool\" count as the same. For the workstation's own pool the
                ' alternative pool is cleared so lookups use the default; any other pool passes
                ' its path on.
                If RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath).ToUpper <> RARuntime.Instance.RAAddBackSlash(pools.Item(i).sPath).ToUpper Then
                    cAktRout.sAlternativerPool = pools.Item(i).sPath
                Else
                    cAktRout.sAlternativerPool = String.Empty
                End If
                ' Each call gets a fresh list and sorts only that list, so the result is a
                ' concatenation of sorted blocks per pool and per main/sub pass.
                lstWV.AddRange(Fill(False, New List(Of clsWiedervorlagenlisteItem), pools.Item(i).sPath))
                lstWV.AddRange(Fill(True, New List(Of clsWiedervorlagenlisteItem), pools.Item(i).sPath))
            Next
        Else
            ' Here the same list goes through both passes, so the final sort of the second pass
            ' orders main and sub-file items together.
            lstWV = Fill(False, lstWV, RARuntime.Instance.RAPlatz.sPoolPath)
            lstWV = Fill(True, lstWV, RARuntime.Instance.RAPlatz.sPoolPath)
        End If

        ' Not reached when a pass rethrows an error.
        RaiseEvent BeendeProgress()

        Return lstWV

    End Function
    ''' <summary>
    ''' Scans one pool for one record kind: main files when bUnterAkte is False, sub-files when
    ''' True. For each year in the requested range it opens the matching file, reads every record
    ''' slot up to the last allocated number, and hands the decoded entries to Filtern, which
    ''' appends accepted items to lstWV. The list is sorted after all years and returned; per-record
    ''' errors are logged and skipped, and any other error is logged and rethrown.
    ''' </summary>
    Private Function Fill(ByVal bUnterAkte As Boolean, ByVal lstWV As List(Of clsWiedervorlagenlisteItem), poolPath As String) As List(Of clsWiedervorlagenlisteItem)
        Dim iUktoOffset As Integer
        Dim lVonjahr As Integer
        Dim lBisjahr As Integer
        Dim lVonNummer As Integer
        Dim lBisNummer As Integer

        ' Sub-files of years up to 2020 are stored under the year minus 50, e.g. 2019 is read from
        ' the 1969 file; the offset is recalculated per year below.
        iUktoOffset = 0
        If bUnterAkte = True Then
            iUktoOffset = 50
        End If


        Try

            ' With neither bound given, all existing years and numbers 1 to 99999 are scanned.
            ' Otherwise Val takes the leading digits of each bound as the running number, e.g.
            ' "123/19" gives 123, and lAktenJahrgang supplies the year.
            If m_clsfilter.sVonAktennummer.Length = 0 And m_clsfilter.sBisAktennummer.Length = 0 Then
                cAktRout.AktenDLL_AktenJahrgängeErmitteln(lVonjahr, lBisjahr)
                lVonNummer = 1
                lBisNummer = 99999
            Else
                lVonjahr = lAktenJahrgang(m_clsfilter.sVonAktennummer)
                lVonNummer = CInt(Val(m_clsfilter.sVonAktennummer))

                lBisjahr = lAktenJahrgang(m_clsfilter.sBisAktennummer)
                lBisNummer = CInt(Val(m_clsfilter.sBisAktennummer))
            End If

            For acttjahr As Integer = lVonjahr To lBisjahr

                Dim startNr As Integer = 1
                ' The lower number bound applies only to the first year of the main-file pass;
                ' sub-file files are always scanned from record 1.
                If acttjahr = lVonjahr And bUnterAkte = False Then
                    startNr = lVonNummer
                End If
                ' From 2021 on, sub-files no longer use the minus-50 shift; they get their own
                ' file name instead, set below.
                If acttjahr > 2020 Then
                    iUktoOffset = 0
                Else
                    If bUnterAkte = True Then
                        iUktoOffset = 50
                    End If
                End If

                Dim lngLetzteAktenNr As Integer
                ' The highest allocated number for the shifted year bounds the record loop; for
                ' main files in the last year it is also capped by the upper number bound.
                lngLetzteAktenNr = cAktRout.AktenDLL_LieferLetzteAktenNr(acttjahr - iUktoOffset)

                If acttjahr = lBisjahr And bUnterAkte = False Then
                    If lngLetzteAktenNr > lBisNummer Then
                        lngLetzteAktenNr = lBisNummer
                    End If
                End If

                RaiseEvent Starteprogress("Durchsuche Wiedervorlagen für Jahrgang " & (acttjahr - iUktoOffset).ToString, lngLetzteAktenNr)
                ' The default name is "wv-" plus the last two digits of the shifted year, e.g.
                ' 1969 gives "wv-69", which is how older sub-files are reached. For years after
                ' 2020 the name uses the full year, with "wvu-" for sub-files and "wv-" for main
                ' files, e.g. "wvu-2023".
                Dim sWVDatei As String = poolPath & "\pr\wv-" & StringExtensions.RASubString((acttjahr - iUktoOffset).ToString, 2, 2)

                If Date.Today.Year > 2020 And acttjahr > 2020 Then
                    If bUnterAkte = True Then
                        sWVDatei = poolPath & "\pr\wvu-" & acttjahr
                    Else
                        sWVDatei = poolPath & "\pr\wv-" & acttjahr
                    End If
                End If

                If IO.File.Exists(sWVDatei) Then
                    ' Opened only after the existence check, so OpenOrCreate never creates a file
                    ' here; FileShare.ReadWrite lets other processes keep the file open for
                    ' writing while it is read.
                    Using writeStream As IO.FileStream = New IO.FileStream(sWVDatei, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                        Using iFileNum As System.IO.BinaryReader = New IO.BinaryReader(writeStream)

                            For iAktenNr As Integer = startNr To lngLetzteAktenNr
                                Try

                                    ' Progress is reported only every 16 records to limit event
                                    ' traffic.
                                    If iAktenNr Mod 16 = 0 Then
                                        RaiseEvent Progress(iAktenNr)
                                    End If
                                    Dim lngTag1 As Integer = 0
                                    Dim lngTag2 As Integer = 0
                                    Dim sDatum1 As String = String.Empty
                                    Dim sGrund1 As String = String.Empty
                                    Dim iZeit1 As Integer = 0
                                    Dim sZyklus1 As String = String.Empty
                                    Dim sSB1_A As String = String.Empty
                                    Dim sSB1_S As String = String.Empty

                                    Dim sDatum2 As String = String.Empty
                                    Dim sGrund2 As String = String.Empty
                                    Dim iZeit2 As Integer = 0
                                    Dim sZyklus2 As String = String.Empty
                                    Dim sSB2_A As String = String.Empty
                                    Dim sSB2_S As String = String.Empty

                                    Dim iGrund12 As String = String.Empty
                                    Dim iUnterAktennr As Integer = 0
                                    Dim placeHolder As String = String.Empty
                                    Dim ZusGrund21 As String = String.Empty
                                    Dim ZusGrund11 As String = String.Empty


                                    ' Record n occupies the 100 bytes starting at (n - 1) * 100,
                                    ' e.g. record 3 starts at byte 200. The reads below consume 85
                                    ' bytes, so each record is reached by seeking rather than by
                                    ' reading on.
                                    iFileNum.BaseStream.Position = (iAktenNr - 1) * 100

                                    ' A slot is used only when its first byte decodes to "²" in
                                    ' code page 850.
                                    Dim bLoeschKennzeichen As String = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))
                                    If bLoeschKennzeichen <> "²" Then
                                        Continue For '//gelöschte WV überspringen
                                    End If

                                    Dim actClsWV1 As clsWiedervorlagenlisteItem = Nothing
                                    Dim actClsWV2 As clsWiedervorlagenlisteItem = Nothing

                                    Dim _StringValue As String = ""

                                    Dim satzDatum1 As Date
                                    Dim satzDatum2 As Date

                                    Try
                                        ' Tag Monat der WvL1
                                        sDatum1 = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(8)).Replace(vbNullChar, String.Empty).Trim()
                                        ' The date field is 8 bytes with NULs removed and trimmed,
                                        ' and its first two characters are the day. A six-digit
                                        ' value such as "150324" is rebuilt with DateSerial from
                                        ' day 15, month 03 and two-digit year 24, then formatted
                                        ' as "15.03.24".
                                        If sDatum1.Length > 1 Then
                                            lngTag1 = CInt(Val(StringExtensions.RASubString(sDatum1, 0, 2)))
                                        End If

                                        If sDatum1.Length = 6 Then
                                            If lngTag1 > 0 And lngTag1 < 32 Then
                                                sDatum1 = DateSerial(CInt(Val(Right(sDatum1, 2))), CInt(Val(StringExtensions.RASubString(sDatum1, 2, 2))), lngTag1).ToString("dd.MM.yy")
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' A conversion error is only logged; the text is still
                                        ' checked by TryParse below.
                                        WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum1: " & ex.ToString & " -Jahrgang: " & acttjahr.ToString & " -Akte: " & iAktenNr.ToString, IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                    End Try

                                    ' The first entry is built only when TryParse accepts the text
                                    ' under the current culture. A non-empty value that fails is
                                    ' logged, while an empty one just means there is no first
                                    ' entry.
                                    Dim ergDate As Boolean = Date.TryParse(sDatum1, satzDatum1)
                                    If String.IsNullOrEmpty(sDatum1) = False And ergDate = False Then
                                        WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum1 -Jahrgang: " & acttjahr.ToString & " -Akte: " & iAktenNr.ToString, IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                    End If

                                    ' Two raw bytes are mapped with Chr rather than through code
                                    ' page 850; together with the two supplement bytes read later
                                    ' they form the reason code.
                                    sGrund1 = Chr(iFileNum.ReadByte()) & Chr(iFileNum.ReadByte())
                                    sZyklus1 = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))

                                    ' The time is a 16-bit little-endian value in minutes, since
                                    ' TimeStr receives it multiplied by 60.
                                    iZeit1 = iFileNum.ReadInt16


                                    sSB1_A = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))

                                    Try
                                        ' The second date is decoded and checked exactly like the
                                        ' first.
                                        sDatum2 = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(8)).Replace(vbNullChar, String.Empty).Trim()
                                        If sDatum2.Length > 1 Then
                                            lngTag2 = CInt(Val(StringExtensions.RASubString(sDatum2, 0, 2)))
                                        End If
                                        If sDatum2.Length = 6 Then
                                            If lngTag2 > 0 And lngTag2 < 32 Then
                                                sDatum2 = DateSerial(CInt(Val(Right(sDatum2, 2))), CInt(Val(StringExtensions.RASubString(sDatum2, 2, 2))), lngTag2).ToString("dd.MM.yy")
                                            End If
                                        End If
                                    Catch ex As Exception
                                        WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum2: " & ex.ToString & " -Jahrgang: " & acttjahr.ToString & " -Akte: " & iAktenNr.ToString, IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                    End Try

                                    Dim ergDate1 As Boolean = Date.TryParse(sDatum2, satzDatum2)
                                    If String.IsNullOrEmpty(sDatum2) = False And ergDate1 = False Then
                                        WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum2 -Jahrgang: " & acttjahr.ToString & " -Akte: " & iAktenNr.ToString, IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                    End If

                                    sGrund2 = Chr(iFileNum.ReadByte()) & Chr(iFileNum.ReadByte())
                                    sZyklus2 = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))

                                    iZeit2 = CInt(iFileNum.ReadInt16)

                                    sSB2_A = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))

                                    ' Four bytes are skipped before the second halves of both
                                    ' clerk codes.
                                    placeHolder = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(4))

                                    sSB1_S = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))
                                    sSB2_S = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))

                                    ' 17 characters of file location text, passed to Filtern as
                                    ' sAktenStandort.
                                    _StringValue = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(17)).Replace(vbNullChar, String.Empty).Trim()
                                    iUnterAktennr = CInt(Val(Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(3))))

                                    ZusGrund11 = Chr(iFileNum.ReadByte()) & Chr(iFileNum.ReadByte())
                                    ZusGrund21 = Chr(iFileNum.ReadByte()) & Chr(iFileNum.ReadByte())

                                    ' These bytes are skipped to reach the flag that decides how
                                    ' the reason code is assembled; the rest of the 100-byte slot
                                    ' is not read.
                                    placeHolder = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(24))
                                    iGrund12 = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))
                                    placeHolder = Encoding.GetEncoding(850).GetString(iFileNum.ReadBytes(1))

                                    'Wiedervorlage 1
                                    If ergDate = True Then
                                        actClsWV1 = New clsWiedervorlagenlisteItem()
                                        With actClsWV1
                                            ' With flag byte 2 the reason is built by
                                            ' RAMakeLongFromString from four characters, the two
                                            ' main ones plus two supplement characters; otherwise
                                            ' RAMakeIntegerFromString uses only the two main
                                            ' characters.
                                            If iGrund12 = Chr(2) Then
                                                .lWVGrund = RARuntime.Instance.RAMakeLongFromString(sGrund1 & ZusGrund11)
                                            Else
                                                .lWVGrund = RARuntime.Instance.RAMakeIntegerFromString(sGrund1)
                                            End If
                                            Try
                                                ' Stored minutes such as 570 become 34200 seconds,
                                                ' and TimeStr gives "09:30". Zero leaves lWVZeit
                                                ' unset, and text that CDate rejects falls back to
                                                ' midnight.
                                                If iZeit1 > 0 Then
                                                    .lWVZeit = CDate(TimeStr(Int(iZeit1) * 60))
                                                End If
                                            Catch ex As Exception
                                                .lWVZeit = CDate(TimeStr(Int(0) * 60))
                                            End Try

                                            .sWVZyklus = sZyklus1
                                            ' After the reformatting above, sDatum1 has the form
                                            ' "dd.MM.yy", so the month is read from position 3 and
                                            ' the year from the last two characters, while the day
                                            ' comes from the original first two characters.
                                            .dtWVDatum = DateSerial(CInt(Val(Right(sDatum1, 2))), CInt(Val(StringExtensions.RASubString(sDatum1, 3, 2))), lngTag1)

                                            ' The clerk code is split across two bytes of the
                                            ' record and joined after each part is trimmed.
                                            .sSB = sSB1_A.Trim & sSB1_S.Trim

                                            .sPoolPath = poolPath
                                        End With
                                    End If

                                    'Wiedervorlage 2
                                    If ergDate1 = True Then
                                        actClsWV2 = New clsWiedervorlagenlisteItem
                                        With actClsWV2
                                            If iGrund12 = Chr(2) Then
                                                .lWVGrund = RARuntime.Instance.RAMakeLongFromString(sGrund2 & ZusGrund21)
                                            Else
                                                .lWVGrund = RARuntime.Instance.RAMakeIntegerFromString(sGrund2)
                                            End If
                                            Try
                                                If iZeit2 > 0 Then
                                                    .lWVZeit = CDate(TimeStr(Int(iZeit2) * 60))
                                                End If
                                            Catch ex As Exception
                                                .lWVZeit = CDate(TimeStr(Int(0) * 60))
                                            End Try

                                            .sWVZyklus = sZyklus2
                                            .dtWVDatum = DateSerial(CInt(Val(Right(sDatum2, 2))), CInt(Val(StringExtensions.RASubString(sDatum2, 3, 2))), lngTag2)

                                            .sSB = sSB2_A.Trim & sSB2_S.Trim
                                            .sPoolPath = poolPath

                                        End With
                                    End If

                                    ' Filtern receives the shifted year, so an old sub-file record
                                    ' builds a number like "123/69". Both items may be Nothing, in
                                    ' which case Filtern adds nothing.
                                    lstWV = Filtern(acttjahr - iUktoOffset, iAktenNr, 0, actClsWV1, actClsWV2, lstWV, _StringValue, bUnterAkte)

                                Catch ex As Exception
                                    ' A failure in one record is logged with year and number, and
                                    ' the loop moves on to the next record.
                                    WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen der Wiedervorlage: " & ex.ToString & " -Jahrgang: " & acttjahr.ToString & " -Akte: " & iAktenNr.ToString, IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                End Try

                            Next
                        End Using
                    End Using

                End If

            Next
            ' Sorted by sSortField through WVComparer, which puts the entries of one file
            ' together, with entry 1 before entry 2.
            lstWV.Sort(New WVComparer)

        Catch ex As Exception
            ' Logged to the central daily log and then passed to the caller.
            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen der Wiedervorlagen: " & ex.ToString(), IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
            Throw ex
        End Try
        Return lstWV

    End Function

    ''' <summary>
    ''' Converts seconds to "HH:mm" by integer division, e.g. 34200 gives 9 hours plus 1800 seconds,
    ''' i.e. "09:30". Hours are not wrapped at 24.
    ''' </summary>
    Private Function TimeStr(ByVal Zeit As Integer) As String
        Dim std As Integer
        Dim min As Integer
        std = Zeit \ 3600
        min = Zeit Mod 3600
        min = min \ 60
        Return std.ToString("00") & ":" & min.ToString("00")
    End Function

    ''' <summary>
    ''' Inclusive on both bounds, and any time part of the bounds takes part in the comparison.
    ''' </summary>
    Private Function FilterDatum(ByVal dtWVDatum As Date) As Boolean
        Dim Erg As Boolean = dtWVDatum >= m_clsfilter.dtVonWVDatum And _
                dtWVDatum <= m_clsfilter.dtBisWVDatum
        Return Erg
    End Function
    ''' <summary>
    ''' The filter's lAktenTyp is a bit set: bit 1 admits type 1, bit 2 type 2 and bit 4 type 3, so
    ''' 5 admits types 1 and 3. Zero admits every type.
    ''' </summary>
    Private Function FilterAktenarten(ByVal lAktentyp As Integer) As Boolean
        If m_clsfilter.lAktenTyp = 0 Then
            'keine Aktenarten selektiert
            Return True
        ElseIf (m_clsfilter.lAktenTyp And 1) = 1 AndAlso lAktentyp = 1 Then
            Return True
        ElseIf (m_clsfilter.lAktenTyp And 2) = 2 AndAlso lAktentyp = 2 Then
            Return True
        ElseIf (m_clsfilter.lAktenTyp And 4) = 4 AndAlso lAktentyp = 3 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Loads the file behind an entry, fills the entry's file fields and applies the remaining
    ''' file-level filters. Returns False without filling anything when the file cannot be found,
    ''' or, for a sub-file, when its main file cannot be found. korrigierteAktenNr starts as the
    ''' given number and may be rewritten to the main-file form for sub-files.
    ''' </summary>
    Private Function FilternAkte(sAktennr As String, wv_Stand As String, ByRef clsWV As clsWiedervorlagenlisteItem, ByVal bUnterakte As Boolean, ByRef korrigierteAktenNr As String) As Boolean
        korrigierteAktenNr = sAktennr

        If bUnterakte = True Then
            ' Sub-files are looked up with a trailing "~" appended to the number.
            sAktennr = sAktennr & "~"
        End If

        Dim clsakte As clsAkte = cAktRout.getakte_net(sAktennr, clsAktenroutinen.raEnumlleseart.RaLesePB, False)

        'Akte nicht gefunden oder Hauptakte zu Unterakte nicht gefunden oder Hauptakte nicht gefunden
        If String.IsNullOrEmpty(clsakte.sAktennummer) Then
            Return False
        ElseIf String.IsNullOrEmpty(clsakte.sHauptAkteZurUnterakte) AndAlso bUnterakte Then
            Return False
        End If

        ' A filing date later than 1900 marks the file as filed, so default dates count as not
        ' filed.
        Dim Abgelegt As Boolean = clsakte.dtAblagedatum.Year > 1900
        SetWiedervorlageFields(sAktennr, clsWV, bUnterakte, korrigierteAktenNr, clsakte, Abgelegt)

        Return Filter(clsWV, clsakte, Abgelegt)
    End Function

    ''' <summary>
    ''' Copies key and descriptive fields from the loaded file into the entry. For a sub-file the
    ''' main file is loaded, and the sub-file's position in colUnterAkteAlteStruktur gives the sub
    ''' number, so the key becomes the main number plus "-" plus that position.
    ''' </summary>
    Private Sub SetWiedervorlageFields(ByRef sAktennr As String, ByRef clsWV As clsWiedervorlagenlisteItem, bUnterakte As Boolean, ByRef korrigierteAktenNr As String, clsakte As clsAkte, ByRef Abgelegt As Boolean)
        Dim sAktenKurzbez As String
        'lJahr-/ lNummer-/ lUkto- und sAktennummer-Feld je nach Hauptakt/Unterakt setzen
        If bUnterakte = True Then
            Dim clsHauptAkte As clsAkte = cAktRout.getakte_net(clsakte.sHauptAkteZurUnterakte, clsAktenroutinen.raEnumlleseart.RaLeseBasisDetailPB, False)
            ' If the main file has no such collection, the entry's key fields stay unset.
            If Not clsHauptAkte.colUnterAkteAlteStruktur Is Nothing Then
                For i As Integer = 0 To clsHauptAkte.colUnterAkteAlteStruktur.Count - 1
                    ' Val reads the leading digits of the looked-up number, e.g. "123/69~" gives
                    ' 123, which is matched against each listed running number; position 0 becomes
                    ' sub number 1.
                    If clsHauptAkte.colUnterAkteAlteStruktur(i).llaufendenummer = Val(sAktennr) Then
                        sAktennr = clsHauptAkte.sAktennummer & "-" & (i + 1).ToString
                        korrigierteAktenNr = sAktennr
                        clsWV.lUkto = i + 1
                        Exit For
                    End If
                Next
                clsWV.lJahr = clsHauptAkte.lAktenJahrgang
                clsWV.lNummer = clsHauptAkte.lLaufendenummer
                clsWV.sAktennummer = sAktennr
            End If
        Else
            clsWV.lJahr = clsakte.lAktenJahrgang
            clsWV.lNummer = clsakte.lLaufendenummer
            clsWV.lUkto = 0
            clsWV.sAktennummer = sAktennr
        End If
        ' Because sAktennr is ByRef, the caller's variable also receives the appended kind code.
        sAktennr &= clsakte.sAktenArt.ToUpper()

        'Aktenkurzbezeichnung mit Aktennotiz auffüllen
        sAktenKurzbez = clsakte.sAktenkurzbezeichnung.Trim()


        clsWV.sAktennotiz = clsakte.sAktenNotiz
        clsWV.sAktSB = clsakte.sAktensachbearbeiter
        clsWV.iReferat = clsakte.lReferat
        clsWV.sKennzeichen = UCase(clsakte.sAktenArt)
        clsWV.sAktenkurzBezeichnung = sAktenKurzbez
        clsWV.bAbgelegt = Abgelegt
    End Sub

    ''' <summary>
    ''' Applies the file-level criteria in order, each only while the result is still True: creation
    ''' date and filed state, file type, kind code, department, resubmission clerk, client address
    ''' and file clerk. An empty or Nothing criteria list means no restriction.
    ''' </summary>
    Private Function Filter(clsWV As clsWiedervorlagenlisteItem, clsakte As clsAkte, Abgelegt As Boolean) As Boolean
        Dim Erg As Boolean

        'Aktennummer filtern (von - bis)
        'ist nun schon erfolgt bei der Ermittlung der Sätze der Wiedervorlagendateien

        'nur eine bestimmte Aktenart ?
        Dim validDate As Boolean = clsakte.dtAnlagedatum.Year > 1900
        ' A creation date after 1900 is always required. With bNurAbgelegteAkten only filed files
        ' pass; otherwise filed files pass only when bMitAbgelegtenAkten is set.
        If m_clsfilter.bNurAbgelegteAkten = True Then
            Erg = validDate And Abgelegt
        Else
            Erg = validDate And (Abgelegt = False Or m_clsfilter.bMitAbgelegtenAkten)
        End If

        ''''''''''''''''''''''''Aktenart filtern (Zivil, Vormund, Straf)'''''''''''''''''''''''''''''''
        If (m_clsfilter.lAktenTyp > 0) And Erg = True Then
            Erg = FilterAktenarten(CInt(clsakte.lAktenTyp))
        End If

        ''''''''''''''Akten- Kennzeichen filtern ( Verf-/ Anzeigennummer)''''''''''''''''''''''
        If Erg = True Then
            Dim aktenkennzeichen As IList(Of String) = m_clsfilter.GetAktenkennzeichen()
            ' Kind codes are compared ordinally, so case matters; clerk names further down are
            ' compared ignoring case.
            If aktenkennzeichen?.Count > 0 Then Erg = aktenkennzeichen.ContainsEx(clsakte.sAktenArt, StringComparer.Ordinal)
        End If

        If Erg = True Then
            Dim referate As IList(Of Integer) = m_clsfilter.GetReferate()
            If referate?.Count > 0 Then Erg = referate.Contains(clsakte.lReferat)
        End If

        '''''''''''''''''''''''''Wiedervorlage Beauftragter filtern '''''''''''''''''''''''''''''''''
        If Erg = True Then
            Erg = FilterByWiedervorlageSachbearbeiter(clsWV)
        End If

        If m_clsfilter.lAdressnummerBeteiligter > 0 And Erg = True Then
            ' The first participant of kind RAMandant is compared first; if it does not match,
            ' every participant is scanned for a client with the wanted address.
            Erg = clsakte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.RAMandant, 1).lAdressnummer = m_clsfilter.lAdressnummerBeteiligter
            If Erg = False And clsakte.colAktenbeteiligte.Count > 0 Then
                For Each aktb As clsAktenbeteiligter In clsakte.colAktenbeteiligte
                    If aktb.lAdressnummer = m_clsfilter.lAdressnummerBeteiligter And aktb.lBeteiligtenArt = RABeteiligtenArt.RAMandant Then
                        Erg = True
                        Exit For
                    End If
                Next
            End If
        End If


        '''''''''''''''''''''''''''''' Aktensachbearbeiter auch filtern''''''''''''''''''''''''''''''''''''
        If Erg = True Then
            Dim sachbearbeiterFilter As IList(Of String) = m_clsfilter.GetSachbearbeiter()
            If sachbearbeiterFilter?.Count > 0 Then
                Erg = sachbearbeiterFilter.ContainsEx(clsakte.sAktensachbearbeiter, StringComparer.OrdinalIgnoreCase)
            End If
        End If

        Filter = Erg
    End Function

    ''' <summary>
    ''' Applies the resubmission clerk list to the entry's clerk code, and with no list every entry
    ''' passes. It is used alone for the second entry once the first has passed the file checks for
    ''' the same file.
    ''' </summary>
    Private Function FilterByWiedervorlageSachbearbeiter(clsWV As clsWiedervorlagenlisteItem) As Boolean
        Dim sachbearbeiterFilter As IList(Of String) = m_clsfilter.GetWVSachbearbeiter()
        If sachbearbeiterFilter?.Count > 0 Then
            Dim trimmedSachbearbeiter As String = Trim(clsWV.sSB)
            Return sachbearbeiterFilter.ContainsEx(trimmedSachbearbeiter, StringComparer.OrdinalIgnoreCase)
        End If
        Return True
    End Function


    ''' <summary>
    ''' Decides which of a record's two entries enter the list, loads the file once through
    ''' FilternAkte, fills reason texts, sort fields and remarks, and appends the accepted items to
    ''' lstWV, which it returns.
    ''' </summary>
    Private Function Filtern(ByVal iJahrgang As Integer, ByVal iLfdNr As Integer, ByVal iUnterakte As Integer, ByVal clsWV1 As clsWiedervorlagenlisteItem, ByVal clsWV2 As clsWiedervorlagenlisteItem, ByVal lstWV As List(Of clsWiedervorlagenlisteItem), ByVal sAktenStandort As String, ByVal bUnterakte As Boolean) As List(Of clsWiedervorlagenlisteItem)
        Dim bWV1 As Boolean
        Dim bWV2 As Boolean
        Dim sAktennr As String
        Dim korrigierteAktenNr As String
        ' The number text is the running number, "/" and the last two digits of the year, e.g. 123
        ' and 2019 give "123/19". Fill passes iUnterakte 0, so no suffix is added there.
        sAktennr = iLfdNr.ToString & "/" & (StringExtensions.RASubString(iJahrgang.ToString, 2, 2))
        If iUnterakte > 0 Then
            sAktennr = sAktennr & "-" & iUnterakte.ToString
        End If

        '-------------------------------------------------
        'Datumsfilter
        If Not clsWV1 Is Nothing Then
            ' An entry that is Nothing stays rejected, because its flag keeps its default False.
            bWV1 = FilterDatum(clsWV1.dtWVDatum)
        End If
        If Not clsWV2 Is Nothing Then
            bWV2 = FilterDatum(clsWV2.dtWVDatum)
        End If

        ' With this option, if only entry 2 is out of range but has a real date, entry 1 is
        ' dropped when entry 2 is later than now minus one day. If only entry 2 is in range, it is
        ' dropped when its date has already passed. If both are in range with real dates, only
        ' entry 1 is kept. If both dates are before 1900, entry 1 is forced in.
        If m_clsfilter.bNurAktenOhneWVoderNurMitAbgelaufenerWV = True Then

            '1.Sichern ungültiger Wiedervorlgen (Bedingung I get+go)
            If bWV1 = True And bWV2 = False AndAlso (Not clsWV2 Is Nothing AndAlso clsWV2.dtWVDatum.Year > 1900) Then
                'nur WV2 datumsmäßig ungültig
                If clsWV2.dtWVDatum > DateAdd("d", -1, Now) Then
                    bWV1 = False
                End If
            ElseIf bWV1 = False And bWV2 = True AndAlso (Not clsWV2 Is Nothing AndAlso clsWV2.dtWVDatum.Year > 1900) Then
                'nur WV1 datumsmäßig ungültig
                If clsWV2.dtWVDatum < Now Then
                    bWV2 = False
                End If
            ElseIf bWV1 = True And bWV2 = True AndAlso (Not clsWV1 Is Nothing AndAlso clsWV1.dtWVDatum.Year > 1900) AndAlso (Not clsWV2 Is Nothing AndAlso clsWV2.dtWVDatum.Year > 1900) Then
                'WV1&WV2 gültig
                bWV2 = False
            ElseIf (Not clsWV1 Is Nothing AndAlso clsWV1.dtWVDatum.Year < 1900) And (Not clsWV2 Is Nothing AndAlso clsWV2.dtWVDatum.Year < 1900) And bWV1 = False Then
                bWV1 = True
            ElseIf Not (bWV1 And bWV2) AndAlso ((Not clsWV1 Is Nothing AndAlso clsWV1.dtWVDatum.Year < 1900) And (Not clsWV2 Is Nothing AndAlso clsWV2.dtWVDatum.Year < 1900)) Then
                bWV1 = True
            End If
        End If

        'WVGrund filtern
        If bWV1 = True AndAlso m_clsfilter.lWVGrund > 0 Then
            bWV1 = (m_clsfilter.lWVGrund = clsWV1.lWVGrund)
        End If
        If bWV2 = True AndAlso m_clsfilter.lWVGrund > 0 Then
            bWV2 = (m_clsfilter.lWVGrund = clsWV2.lWVGrund)
        End If

        ' Remarks are read later by this number, which FilternAkte may rewrite to the main-file
        ' form for sub-files.
        korrigierteAktenNr = sAktennr
        ' Entry 1 is loaded with the file data. Its sort field is the year, the running number
        ' padded to five digits, the sub number and "1", e.g. 2019, 123 and 2 give "20190012321".
        ' The sort field is filled even when FilternAkte rejects the file.
        If bWV1 = True Then
            'Restliche Selektionsfilter anwenden
            bWV1 = FilternAkte(sAktennr, sAktenStandort, clsWV1, bUnterakte, korrigierteAktenNr)

            'Sortierfeld füllen
            clsWV1.sSortField = clsWV1.lJahr.ToString() & StringExtensions.RASubString(clsWV1.lNummer.ToString().PadLeft(5, CChar("0")), 0, 5) & clsWV1.lUkto.ToString() & "1"

            If Not clsWV2 Is Nothing Then
                ' Entry 2 belongs to the same file, so once entry 1 has passed only the clerk
                ' check remains; otherwise entry 2 goes through FilternAkte on its own.
                If bWV2 = True Then
                    If bWV1 = True Then
                        'Restliche Selektionsfilter anwenden
                        bWV2 = FilterByWiedervorlageSachbearbeiter(clsWV2)
                    Else
                        bWV2 = FilternAkte(sAktennr, sAktenStandort, clsWV2, bUnterakte, korrigierteAktenNr)
                    End If

                End If
                'AktenInfos eintragen
                clsWV2.sAktennotiz = clsWV1.sAktennotiz
                ' File data and key fields are copied from entry 1 whether or not entry 2 passed.
                clsWV2.sAktSB = clsWV1.sAktSB
                clsWV2.iReferat = clsWV1.iReferat
                clsWV2.sKennzeichen = clsWV1.sKennzeichen
                clsWV2.sAktenkurzBezeichnung = clsWV1.sAktenkurzBezeichnung
                clsWV2.bAbgelegt = clsWV1.bAbgelegt
                If readAllPools Then
                    ' For pools other than the workstation's, reason texts are read from that
                    ' pool.
                    clsWV2.sWVGrund = clsWiedervorlagen.WVGrundLesen(clsWV2.lWVGrund, cAktRout.sAlternativerPool)
                Else
                    clsWV2.sWVGrund = clsWiedervorlagen.WVGrundLesen(clsWV2.lWVGrund)
                End If

                'auch Aktenschlüsselfelder in Wiedervorlagensatz übertragen!!
                'Der Wiedervorlagenstamm besitzt diese Felder, nur die Einträge
                'in den WVL-Dateien werden nach dem Aktenschlüssel durchsucht.
                clsWV2.lJahr = clsWV1.lJahr
                clsWV2.lNummer = clsWV1.lNummer
                clsWV2.lUkto = clsWV1.lUkto
                clsWV2.sAktennummer = clsWV1.sAktennummer
                'Sortierfeld füllen
                clsWV2.sSortField = clsWV2.lJahr.ToString() & StringExtensions.RASubString(clsWV2.lNummer.ToString().PadLeft(5, CChar("0")), 0, 5) & clsWV2.lUkto.ToString() & "2"
                ' The reason text of an entry from a filed file gets the prefix "Akte abgelegt, ".
                If clsWV1.bAbgelegt = True Then
                    clsWV2.sWVGrund = "Akte abgelegt, " & clsWV2.sWVGrund
                End If
            End If

            If bWV1 = True Then
                If readAllPools Then
                    clsWV1.sWVGrund = clsWiedervorlagen.WVGrundLesen(clsWV1.lWVGrund, cAktRout.sAlternativerPool)
                Else
                    clsWV1.sWVGrund = clsWiedervorlagen.WVGrundLesen(clsWV1.lWVGrund)
                End If
                If clsWV1.bAbgelegt = True Then
                    clsWV1.sWVGrund = "Akte abgelegt, " & clsWV1.sWVGrund
                End If
            End If
        ElseIf bWV2 = True Then

            'nach Wiedervorlage 1 anderen Wiedervorlagegrund in var eintragen;
            'ansonsten ist var dürftig gefüllt und nach Aufruf der Wiedervorlage wird die falsche
            'AVWV gelöscht.
            bWV2 = FilternAkte(sAktennr, sAktenStandort, clsWV2, bUnterakte, korrigierteAktenNr)
            ' Only entry 2 passed the earlier checks; it is loaded and described the same way,
            ' with "2" ending its sort field.
            If readAllPools Then
                clsWV2.sWVGrund = clsWiedervorlagen.WVGrundLesen(clsWV2.lWVGrund, cAktRout.sAlternativerPool)
            Else
                clsWV2.sWVGrund = clsWiedervorlagen.WVGrundLesen(clsWV2.lWVGrund)
            End If
            'Sortierfeld füllen
            clsWV2.sSortField = clsWV2.lJahr.ToString() & StringExtensions.RASubString(clsWV2.lNummer.ToString().PadLeft(5, CChar("0")), 0, 5) & clsWV2.lUkto.ToString() & "2"

        End If

        'nur bei echt gefundenen Akten Bemerkungen und Sachbearbeiter abfragen!
        Dim colWV As New colWiedervorlagen
        ' Remarks for other pools are read from that pool's path.
        If readAllPools Then
            colWV.sAlternativerPoolpath = cAktRout.sAlternativerPool
        End If

        ' Two empty slots are added before WVBemerkungenLesen fills them by file number: slot 0
        ' belongs to entry 1 and slot 1 to entry 2. Nothing is read when both entries were
        ' rejected.
        If bWV1 Or bWV2 Then
            colWV.Add(New clsWiedervorlagen)
            colWV.Add(New clsWiedervorlagen)
            colWV.sAktennummer = korrigierteAktenNr
            cAktRout.WVBemerkungenLesen(colWV)
        End If

        If bWV1 = True Then
            If colWV.Count > 0 Then
                clsWV1.sBemerkung = colWV.Item(0).sBemerkung
            End If

            lstWV.Add(clsWV1)
        End If

        If bWV2 = True Then
            If colWV.Count > 1 Then
                clsWV2.sBemerkung = colWV.Item(1).sBemerkung
            End If

            lstWV.Add(clsWV2)
        End If


        Return lstWV
    End Function

    ''' <summary>
    ''' Orders entries by sort field with the VB string operators, which follow the project's Option
    ''' Compare setting.
    ''' </summary>
    Private Class WVComparer : Implements IComparer(Of clsWiedervorlagenlisteItem)
        'Sortierung
        Private Function Compare(x As clsWiedervorlagenlisteItem, y As clsWiedervorlagenlisteItem) As Integer Implements IComparer(Of clsWiedervorlagenlisteItem).Compare
            If x.sSortField > y.sSortField Then
                Return 1
            ElseIf x.sSortField < y.sSortField Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class

End Class
