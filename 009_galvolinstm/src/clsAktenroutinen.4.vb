' Reads follow-up entries and file settings from fixed-length binary record files, and reads and
' writes follow-up remarks kept in a separate text file for each file number. lese_wv finds record
' llfdnummer in the year's wv file and turns up to two stored entries into clsWiedervorlagen
' objects appended to oAkte.colWiedervorlagen. It then calls WVBemerkungenLesen, which gives
' remark lines to those entries by position. WVBemerkungenSchreiben writes that same
' one-line-per-entry layout back, so entry order must match between writing and reading. lese_Ab
' reads a different slice of the matching record in the year's AB file. Both binary readers retry
' a failed attempt up to ten times, and the text routines retry on error 70.
Imports System.IO
Imports System.Text
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.database

Partial Public Class clsAktenroutinen


    ''' <summary>
    ''' Returns True only when the record's first byte is the "²" marker. A missing file (created
    ''' empty by OpenOrCreate), a record past the end of the file, a wrong marker or an error while
    ''' decoding all give False. Failures while building the path or opening the file are retried up
    ''' to ten times, with RABSleep(500) between tries.
    ''' </summary>
    Friend Function lese_wv(ByRef oAkte As clsAkte, ByVal llfdnummer As Integer, ByVal vonjahr As Integer, ByVal spath As String) As Boolean
        ' These fields belong to the first entry; the variables ending in 1 hold the second entry
        ' of the same record.
        Dim lTag As Integer = 0
        Dim sDatum As String = String.Empty
        Dim sWVGrund As String = String.Empty
        Dim lWZA As Integer = 0
        Dim sTurnus As String = String.Empty
        Dim sSB As String = String.Empty
        Dim lTag1 As Integer = 0
        Dim sDatum1 As String = String.Empty
        Dim sTurnus1 As String = String.Empty
        Dim sSB1 As String = String.Empty
        Dim sWVGrund1 As String = String.Empty
        Dim lWZA1 As Integer = 0
        Dim sSBZusatz As String = String.Empty
        Dim sSBZusatz1 As String = String.Empty

        ' lzr and lzr2 are reused for each two-byte reason code, which is read as raw bytes and
        ' turned into characters with Chr.
        Dim lzr As Byte
        Dim lzr2 As Byte

        Dim lAnz As Integer = 0
        While (lAnz < 10)
            Try
                ' The default name uses the last two digits of the year, e.g. vonjahr 2019 gives
                ' "wv-19"; the branches below switch to the full year.
                Dim sspathF As String = spath & "wv-" & vonjahr.ToString.Substring(2, 2)

                ' When both today's year and the requested year are after 2020, sub-files (found
                ' by number or by bIsUnterakte) use "wvu-2023" style names and all other files use
                ' "wv-2023" style names. And does not short-circuit, so every operand, including
                ' IsUnterAktenNummer, is evaluated.
                If DateTime.Today.Year > 2020 _
                        And vonjahr > 2020 _
                        And (IsUnterAktenNummer(oAkte.sAktennummer) _
                                 Or oAkte.bIsUnterakte = True) Then
                    sspathF = spath & "wvu-" & vonjahr
                ElseIf DateTime.Today.Year > 2020 _
                        And vonjahr > 2020 Then
                    sspathF = spath & "wv-" & vonjahr
                End If

                ' FileShare.ReadWrite lets other processes keep the file open for reading and
                ' writing; a sharing failure here falls to the outer Catch and is retried.
                Using _filestream As New FileStream(sspathF, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using _binaryreaderDatei = New BinaryReader(_filestream)
                        _binaryreaderDatei.BaseStream.Position = 0
                        ' Records are gconstMaxAkten_kostenlos bytes long and llfdnummer is
                        ' 1-based. With a record length L, record 3 starts at 2L and needs a file
                        ' of at least 3L bytes.
                        If _filestream.Length >= llfdnummer * gconstMaxAkten_kostenlos Then
                            Try
                                With oAkte

                                    _binaryreaderDatei.BaseStream.Position = (llfdnummer - 1) * gconstMaxAkten_kostenlos
                                    ' Byte 0 of the record is a marker; without "²" in code page
                                    ' 850 the record counts as unused and False is returned.
                                    If Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1)) = "²" Then

                                        '***********************
                                        ' Lesen der 1. WV
                                        '***********************

                                        Try
                                            ' Bytes 1 to 8 hold the first date as text, with nulls
                                            ' and blanks removed.
                                            sDatum = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(8)) ' Word1
                                            sDatum = sDatum.Replace(vbNullChar, String.Empty).Trim

                                            ' The first two characters are the day, e.g. "150324"
                                            ' gives lTag 15.
                                            If sDatum.Length > 1 Then lTag = Val(sDatum.Substring(0, 2))

                                            ' If sDatum Damit Leere Felder nicht als Ungültiges Datum erkannt werden
                                            If sDatum.Length = 6 _
                                            AndAlso (lTag > 0 And lTag < 32) Then
                                                ' A six-digit ddMMyy value is rewritten in dotted
                                                ' form, e.g. "150324" becomes DateSerial(24, 3, 15)
                                                ' formatted as "15.03.24", so the later TryParse and
                                                ' Substring(3, 2) work on that form.
                                                sDatum = DateSerial(Val(Right(sDatum, 2)), Val(sDatum.Substring(2, 2)), lTag).ToString("dd.MM.yy") ' Jahr+Monat retten
                                            End If
                                        Catch ex As Exception
                                            ' The 8 bytes are already consumed when Val or
                                            ' DateSerial fails, so after logging, reading goes on
                                            ' at the right offset.
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum1: " & ex.ToString & " -Jahrgang: " & oAkte.lAktenJahrgang.ToString & " -Akte: " & llfdnummer.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                        End Try

                                        Dim dtWvDatum1 As DateTime
                                        ' TryParse uses the current culture, and only a date that
                                        ' parses here produces an entry below. An empty field
                                        ' gives neither an entry nor a log line.
                                        Dim bDatum1Gueltig As Boolean = DateTime.TryParse(sDatum, dtWvDatum1)
                                        If String.IsNullOrEmpty(sDatum) = False _
                                            And bDatum1Gueltig = False Then
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum1 -Jahrgang: " & oAkte.lAktenJahrgang.ToString & " -Akte: " & llfdnummer.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                        End If

                                        ' Bytes 9 and 10 are the two characters of the short
                                        ' reason code.
                                        lzr = _binaryreaderDatei.ReadByte
                                        lzr2 = _binaryreaderDatei.ReadByte
                                        sWVGrund = Chr(lzr) & Chr(lzr2)

                                        ' Byte 11 is the interval, bytes 12 and 13 a little-endian
                                        ' Int16 time value, and byte 14 the SB character.
                                        sTurnus = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1)) ' Word4

                                        lWZA = _binaryreaderDatei.ReadInt16

                                        sSB = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1)) ' Word6

                                        '***********************
                                        ' Lesen der 2. WV
                                        '***********************

                                        Try
                                            ' The second entry repeats the same 14-byte layout at
                                            ' bytes 15 to 28.
                                            sDatum1 = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(8)) ' Word1
                                            sDatum1 = sDatum1.Replace(vbNullChar, String.Empty).Trim

                                            If sDatum1.Length > 1 Then lTag1 = Val(sDatum1.Substring(0, 2))

                                            ' Damit Leere Felder nicht als Ungültiges Datum erkannt werden
                                            If sDatum1.Length = 6 _
                                                AndAlso (lTag1 > 0 And lTag1 < 32) Then
                                                sDatum1 = DateSerial(Val(Right(sDatum1, 2)), Val(sDatum1.Substring(2, 2)), lTag1).ToString("dd.MM.yy") ' Jahr+Monat retten
                                            End If
                                        Catch ex As Exception
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum2: " & ex.ToString & " -Jahrgang: " & oAkte.lAktenJahrgang.ToString & " -Akte: " & llfdnummer.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                        End Try
                                        Dim dtWvDatum2 As DateTime
                                        Dim bDatum2Gueltig As Boolean = DateTime.TryParse(sDatum1, dtWvDatum2)
                                        If String.IsNullOrEmpty(sDatum1) = False _
                                            And bDatum2Gueltig = False Then
                                            WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen vom Wiedervorlagedatum2 -Jahrgang: " & oAkte.lAktenJahrgang.ToString & " -Akte: " & llfdnummer.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                        End If

                                        lzr = _binaryreaderDatei.ReadByte
                                        lzr2 = _binaryreaderDatei.ReadByte
                                        sWVGrund1 = Chr(lzr) & Chr(lzr2)

                                        sTurnus1 = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1)) ' Word4

                                        lWZA1 = _binaryreaderDatei.ReadInt16

                                        sSB1 = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1)) ' Word6

                                        ' Bytes 29 to 32 are skipped; bytes 33 and 34 add a second
                                        ' SB character to the first and second entry.
                                        Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(4))
                                        sSBZusatz = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1))
                                        sSBZusatz1 = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1))
                                        ' Bytes 35 to 51 hold the location; bytes 52 to 54 hold
                                        ' the number of clients as text read with Val, so
                                        ' non-numeric text gives 0.
                                        .sAktenStandort = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(17)).Replace(vbNullChar, String.Empty).Trim
                                        .lAnzahlAuftraggeber = Val(Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(3)))

                                        ' Bytes 55 to 58 hold the extra two characters of each
                                        ' reason code, used only in the long form below.
                                        lzr = _binaryreaderDatei.ReadByte
                                        lzr2 = _binaryreaderDatei.ReadByte
                                        Dim sWVGrundLang As String = Chr(lzr) & Chr(lzr2)

                                        lzr = _binaryreaderDatei.ReadByte
                                        lzr2 = _binaryreaderDatei.ReadByte
                                        Dim sWVGrundLang1 As String = Chr(lzr) & Chr(lzr2)

                                        ' Bytes 59 to 82 are skipped, byte 83 selects the
                                        ' reason-code form and byte 84 is skipped, so 85 bytes are
                                        ' read from the record start.
                                        Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(24))
                                        Dim strSBMoreChars = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1))
                                        Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(1))

                                        ' Existing entries are kept, and the entries read here are
                                        ' appended after them.
                                        If .colWiedervorlagen Is Nothing Then .colWiedervorlagen = New colWiedervorlagen

                                        If bDatum1Gueltig Then
                                            Dim nWiedervorlage As New clsWiedervorlagen
                                            With nWiedervorlage
                                                ' When byte 83 is Chr(2), the reason code is built
                                                ' from four characters (short plus long part)
                                                ' through RAMakeLongFromString; otherwise it comes
                                                ' from the two short ones through
                                                ' RAMakeIntegerFromString.
                                                If strSBMoreChars = "" & Chr(2) Then
                                                    .lWiedervorlageGrund = RARuntime.Instance.RAMakeLongFromString(sWVGrund & sWVGrundLang)
                                                Else
                                                    .lWiedervorlageGrund = RARuntime.Instance.RAMakeIntegerFromString(sWVGrund)
                                                End If
                                                .lWiedervorlagezeitaufwand = lWZA
                                                .sWiedervorlageturnus = sTurnus
                                                ' Parses the dotted dd.MM.yy form: Right(2) is the
                                                ' year and Substring(3, 2) the month, e.g.
                                                ' "15.03.24" gives month 03 and year 24. The day
                                                ' comes from lTag, read earlier.
                                                .dtWiedervorlagedatum = DateSerial(Val(Right(sDatum, 2)), Val(sDatum.Substring(3, 2)), lTag)
                                                ' The SB code is the trimmed main character followed
                                                ' by the trimmed extra character from byte 33 (byte
                                                ' 34 for the second entry).
                                                .sWiedervorlageSB = sSB.Trim & sSBZusatz.Trim
                                            End With
                                            .colWiedervorlagen.Add(nWiedervorlage)
                                            nWiedervorlage = Nothing
                                        End If

                                        ' Entries are added in file order, first then second, and
                                        ' WVBemerkungenLesen assigns remark lines by this index.
                                        If bDatum2Gueltig Then
                                            Dim nWiedervorlage As New clsWiedervorlagen
                                            With nWiedervorlage
                                                If strSBMoreChars = "" & Chr(2) Then
                                                    .lWiedervorlageGrund = RARuntime.Instance.RAMakeLongFromString(sWVGrund1 & sWVGrundLang1)
                                                Else
                                                    .lWiedervorlageGrund = RARuntime.Instance.RAMakeIntegerFromString(sWVGrund1)
                                                End If
                                                .lWiedervorlagezeitaufwand = lWZA1
                                                .sWiedervorlageturnus = sTurnus1
                                                .dtWiedervorlagedatum = DateSerial(Val(Right(sDatum1, 2)), Val(sDatum1.Substring(3, 2)), lTag1)
                                                .sWiedervorlageSB = sSB1.Trim() & sSBZusatz1.Trim
                                            End With
                                            .colWiedervorlagen.Add(nWiedervorlage)
                                            nWiedervorlage = Nothing
                                        End If

                                        ' sAktennummer must be set before WVBemerkungenLesen,
                                        ' which builds the remark file name from it.
                                        .colWiedervorlagen.sAktennummer = .sAktennummer
                                        If Len(msAlternativerPool) > 0 Then oAkte.colWiedervorlagen.sAlternativerPoolpath = msAlternativerPool

                                        ' read files with wvbemerkungen here
                                        WVBemerkungenLesen(.colWiedervorlagen)

                                        ' Returning inside the Using blocks still closes the
                                        ' reader and the stream.
                                        Return True
                                    End If
                                    Return False
                                End With
                            Catch ex As Exception
                                ' Any failure after the file is open is logged and ends the method
                                ' with False, without a retry.
                                WriteLogFile(DateTime.Now.ToString("HH:mm:ss") & "-Fehler beim Lesen der Wiedervorlage: " & ex.ToString & " -Jahrgang: " & oAkte.lAktenJahrgang.ToString & " -Akte: " & llfdnummer.ToString, Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & DateTime.Now.ToString("yyyyMMdd") & ".log"))
                                Return False
                            End Try
                        Else
                            Return False
                        End If
                    End Using
                End Using
            Catch ex As Exception
                ' This is reached when the path cannot be built or the file cannot be opened.
                lAnz += 1
                If lAnz = 10 Then

                    ' After the tenth failure, a system-modal box shows the file number and the
                    ' exception, and the While ends so the function returns its default False.
                    MsgBox(
                Join(
                    {
                        "Akte: " & oAkte?.sAktennummer,
                        Environment.NewLine,
                        Environment.NewLine,
                        ex.Message.ToString(),
                        vbCrLf,
                        ex.StackTrace.ToString()
                    },
                    ""
                ),
                MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "lese_wv"
                       )

                Else
                    ' message at last loop...
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        End While
    End Function

    ''' <summary>
    ''' Builds the remark file path. A sub-file suffix found by IsUnterAktenNummer is cut off and
    ''' the rest is split on "/" by RASplitABC. The name is sAktenNr, a dash, the last two
    ''' characters of sSeq, the suffix and "~bemerkungen.txt", joined to sPath through
    ''' RAAddBackSlash.
    ''' </summary>
    Private ReadOnly Property sDateinameWVBemerkungen(ByVal sAktenNr As String, ByVal sPath As String) As String
        Get
            Dim lStart As Long
            Dim sSeq As String = String.Empty
            Dim sUnteraktennummer As String

            ' lStart is where the sub-file part begins: everything from there on is the suffix,
            ' and everything before it is the main number.
            If IsUnterAktenNummer(sAktenNr, lStart) Then
                sUnteraktennummer = Mid(sAktenNr, lStart)
                sAktenNr = Left(sAktenNr, lStart - 1)
            Else
                sUnteraktennummer = String.Empty
            End If

            RARuntime.Instance.RASplitABC(sAktenNr, sSeq, "/")
            ' The "~" before "bemerkungen" is what WVBemerkungenSchreiben searches for when it
            ' deletes all files of a file number.
            Return RARuntime.Instance.RAAddBackSlash(sPath) & sAktenNr & "-" & Right(sSeq, 2) & sUnteraktennummer & "~bemerkungen.txt"
        End Get
    End Property

    ''' <summary>
    ''' Gives line i of the remark file to entry i of colWV in collection order. Lines beyond the
    ''' entry count are ignored, and a missing file leaves all remarks untouched.
    ''' </summary>
    Friend Sub WVBemerkungenLesen(ByVal colWV As colWiedervorlagen)
        On Error GoTo L0
        Dim lAnz As Long
        Dim lRet As Long
        Dim lLÜ As Long = 0
        Dim sDateiname As String = sDateinameWVBemerkungen(colWV.sAktennummer, colWV.sZusatzVerzeichnis)
        ' WVBemerkungenSchreiben writes this marker pair in place of a line break inside one
        ' remark, so each remark stays on a single line.
        Dim _SubstitutionTextASCIILineBreak As String = _SubstitutionTextASCII_013 & _SubstitutionTextASCII_010
        lRet = RARuntime.Instance.RAFileExist(sDateiname)
        If lRet Then
            Dim saTextBemerkungen() As String
            ' Encoding.Default matches the encoding WVBemerkungenSchreiben writes with.
            saTextBemerkungen = IO.File.ReadAllLines(sDateiname, System.Text.Encoding.Default)
            lLÜ = 0
            While (lLÜ < saTextBemerkungen.Length)
                If colWV.Count > lLÜ Then
                    ' Underscore markers are restored only in lines that held a line-break marker,
                    ' mirroring the writer, which escapes underscores only in remarks that contain
                    ' line breaks.
                    If saTextBemerkungen(lLÜ).Contains(_SubstitutionTextASCIILineBreak) Then
                        saTextBemerkungen(lLÜ) = saTextBemerkungen(lLÜ).Replace(_SubstitutionTextASCIILineBreak, Environment.NewLine)
                        If saTextBemerkungen(lLÜ).Contains(_SubstitutionTextASCII_095) Then
                            saTextBemerkungen(lLÜ) = saTextBemerkungen(lLÜ).Replace(_SubstitutionTextASCII_095, "_")
                        End If
                    End If
                    ' An empty line sets an empty remark, which is how the writer records entries
                    ' without one.
                    colWV(lLÜ).sBemerkung = saTextBemerkungen(lLÜ)
                    lLÜ += 1
                Else
                    ' exceptions state that list index is out of bounds, for the list lWV
                    Exit While
                End If
            End While
        End If
        ' Keeps the normal path out of the error handler.
        Exit Sub
L0:
        If Err.Number Then
            Select Case Err.Number
                ' Error 70 (permission denied, here a sharing violation) waits via
                ' RABSleep(gconstMaxAkten_kostenlos) up to 29 times. Resume Next then carries on
                ' with the statement after the one that failed.
                Case 70 'share-verletzung
                    lAnz = lAnz + 1
                    If lAnz < 30 Then
                        RARuntime.Instance.RABSleep(gconstMaxAkten_kostenlos)
                        Resume Next
                    End If
            End Select
        End If
        ' Any other error, or the 30th error 70, ends the method without passing the error to the
        ' caller.
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Writes remarks one line per entry in collection order, the layout WVBemerkungenLesen relies
    ''' on.
    ''' </summary>
    Private Function WVBemerkungenSchreiben(ByVal colWV As colWiedervorlagen) As Boolean
        On Error GoTo L0

        Dim lAnz As Long
        Dim lRet As Long
        Dim sDateiname As String

        Dim sBemerkung As String
        Dim sDir As String
        Dim sBemerkungGesamt As String
        Dim clsWV As clsWiedervorlagen

        Dim _SubstitutionTextASCIILineBreak As String = _SubstitutionTextASCII_013 & _SubstitutionTextASCII_010

        sBemerkungGesamt = String.Empty
        ' Entries without a remark still add an empty line, so later remarks keep their index;
        ' e.g. remarks "" and "B" give CRLF & "B" & CRLF.
        For Each clsWV In colWV
            If Len(clsWV.sBemerkung) > 0 Then
                sBemerkung = clsWV.sBemerkung
                ' Only multi-line remarks are escaped: underscores are replaced first, then line
                ' breaks are replaced by the marker pair.
                If sBemerkung.Contains(Environment.NewLine) Then
                    If sBemerkung.Contains("_") Then
                        sBemerkung = sBemerkung.Replace("_", _SubstitutionTextASCII_095)
                    End If
                    sBemerkung = sBemerkung.Replace(Environment.NewLine, _SubstitutionTextASCIILineBreak)
                End If
                sBemerkungGesamt &= sBemerkung
            End If
            sBemerkungGesamt &= vbCrLf
        Next

        If Len(sBemerkungGesamt) > 0 Then
            ' The loop repeats while the text still ends in vbCrLf, so the example above ends as
            ' CRLF & "B", and a collection with no remarks at all ends with empty text.
            While Right(sBemerkungGesamt, 2) = vbCrLf
                RARuntime.Instance.RARechtsEinsKuerzer(sBemerkungGesamt)
                RARuntime.Instance.RARechtsEinsKuerzer(sBemerkungGesamt)
            End While
        End If

        ' The name depends on colWV.sAktennummer and sZusatzVerzeichnis, the same inputs
        ' WVBemerkungenLesen uses.
        sDateiname = sDateinameWVBemerkungen(colWV.sAktennummer, colWV.sZusatzVerzeichnis)
        If Len(sBemerkungGesamt) > 0 Then
            sDir = RARuntime.Instance.RAStripFilename(sDateiname)
            ' A missing directory is created before the write, and the directory path is passed
            ' lowercased.
            If RARuntime.Instance.RADirExist(sDir) = 0 Then RARuntime.Instance.RACreatePath(sDir.ToLower)
            ' The whole file is overwritten, using Encoding.Default.
            IO.File.WriteAllText(sDateiname, sBemerkungGesamt, System.Text.Encoding.Default)
        Else
            ' With no remark text the existing file is deleted; a failing Kill is ignored, and the
            ' handler is restored right after.
            lRet = RARuntime.Instance.RAFileExist(sDateiname)
            If lRet Then
                On Error Resume Next
                Kill(sDateiname)
                On Error GoTo L0
            End If
        End If
        ' With an empty collection, every file named like the remark file up to and including "~"
        ' is deleted, e.g. "…\123-24~bemerkungen.txt" gives the pattern "…\123-24~*.*".
        If colWV.Count = 0 Then
            Dim sFileD As String
            Dim lPos As Long

            sFileD = sDateiname
            lPos = InStr(sFileD, "~")
            If lPos > 0 Then
                sFileD = Left(sFileD, lPos) & "*.*"
                lRet = RARuntime.Instance.RAFileExist(sFileD)
                If lRet Then
                    On Error Resume Next
                    Kill(sFileD)
                    On Error GoTo L0
                End If
            End If
        End If

        ' The normal flow falls through into L0; with Err.Number 0 nothing happens there and True
        ' is returned.
        WVBemerkungenSchreiben = True

L0:
        If Err.Number Then
            Select Case Err.Number
                ' Error 70 is handled the same way as in WVBemerkungenLesen. When the handler
                ' gives up, the result stays False unless it was already set.
                Case 70 'share-verletzung
                    lAnz = lAnz + 1
                    If lAnz < 30 Then
                        RARuntime.Instance.RABSleep(gconstMaxAkten_kostenlos)
                        Resume Next
                    End If
            End Select
        End If
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Reads a file's accounting settings from its record in the year's AB file. Unlike lese_wv
    ''' there is no marker byte, so any record inside the file returns True. Every exception,
    ''' including read errors, leads to a retry, up to ten attempts.
    ''' </summary>
    Private Function lese_Ab(ByRef oAkte As clsAkte, ByVal llfdnummer As Integer, ByVal vonjahr As Integer, ByVal spath As String) As Boolean
        Dim lAnz As Integer

        lAnz = 0
        While (lAnz < 10)
            Try
                ' Names follow lese_wv ("AB-19", "ABU-2023", "AB-2023"), but the switch to
                ' full-year names depends on oAkte.lAktenJahrgang instead of vonjahr.
                Dim sPathAktennotizen As String = spath & "AB-" & vonjahr.ToString.Substring(2, 2)

                If DateTime.Today.Year > 2020 _
                        And oAkte.lAktenJahrgang > 2020 _
                        And (IsUnterAktenNummer(oAkte.sAktennummer) _
                                 Or oAkte.bIsUnterakte = True) Then
                    sPathAktennotizen = spath & "ABU-" & vonjahr
                ElseIf DateTime.Today.Year > 2020 _
                        And oAkte.lAktenJahrgang > 2020 Then
                    sPathAktennotizen = spath & "AB-" & vonjahr
                End If

                Using _filestream As New FileStream(sPathAktennotizen, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using _binaryreaderDatei = New BinaryReader(_filestream)


                        _binaryreaderDatei.BaseStream.Position = 0
                        ' This is the same record length and 1-based numbering rule as in lese_wv.
                        If _filestream.Length >= llfdnummer * gconstMaxAkten_kostenlos Then
                            With oAkte
                                ' The fields start 60 bytes (&H3C) into the record: one type byte,
                                ' three skipped bytes, an 8-byte Double, two Int32 values and 5
                                ' text bytes, 25 bytes in all.
                                _binaryreaderDatei.BaseStream.Position = (llfdnummer - 1) * gconstMaxAkten_kostenlos + &H3C ' Datensatz soundso
                                ' Auslagenart laut Kalkulation
                                .OnlineAufschlagArt = _binaryreaderDatei.ReadByte
                                _binaryreaderDatei.ReadBytes(3)
                                'OleAufschlag
                                .dOnlineAufschlag = _binaryreaderDatei.ReadDouble
                                'Datum der Honorarvereinbarung
                                Dim lDate As Integer = _binaryreaderDatei.ReadInt32
                                ' Values outside 0 to 2958465, the highest whole day
                                ' Date.FromOADate accepts, become 0, which FromOADate turns into
                                ' its base date instead of throwing.
                                If lDate < 0 OrElse lDate > 2958465 Then lDate = 0
                                .dtHonorarvereinbarung = Date.FromOADate(lDate)
                                'Farbekennzeichnung der Aktennotiz
                                .lFarbeAktennotiz = _binaryreaderDatei.ReadInt32
                                'letzter String, device für die Registrierung Logistik >5 Zeichen
                                .sDiktatzeichenErsteller = Encoding.GetEncoding(850).GetString(_binaryreaderDatei.ReadBytes(5)).Replace(_ASCII_000, String.Empty).Trim

                                Return True
                            End With
                        Else
                            Return False
                        End If
                    End Using
                End Using
            Catch ex As Exception
                ' Each failure is retried after RABSleep(500). After the tenth, a system-modal
                ' message box appears and the function returns its default False.
                lAnz = lAnz + 1
                If lAnz = 10 Then
                    MsgBox(
                Join(
                    {
                        "Akte: " & oAkte?.sAktennummer,
                        Environment.NewLine,
                        Environment.NewLine,
                        ex.Message.ToString(),
                        vbCrLf,
                        ex.StackTrace.ToString()
                    },
                    ""
                ),
                MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "lese_ab"
                       )

                Else
                    ' message at last loop...
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        End While
    End Function

End Class
