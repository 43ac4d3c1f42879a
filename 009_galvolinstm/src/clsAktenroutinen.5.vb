' Reads the stored information for a case file from the data pool: a fixed 120-byte record in a
' yearly binary info file, a status text with remark and planned follow-up, and a memo text.
' lese_info fills the InfoDatei of the passed clsAkte with two balances, optional partner shares
' and dated info entries, and gets the remark fields through AktenStandLesen. AktenMemo resolves
' the pool path and internal number, then AktenMemoLesen builds the memo path. When the
' FC_SELVOLIO_100 conversion stand is active and SQL is not switched off, the status and memo come
' from aktenSql instead of files. Each reader makes up to ten attempts with RABSleep(500) between
' them and shows a system-modal message box on the tenth failure.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Selvolio.Adressen.Shared
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Partial Public Class clsAktenroutinen


    ''' <summary>
    ''' Reads the 1-based record llfdnummer. It returns True once a record is decoded and False when
    ''' the file is too short. After ten exceptions the loop ends and the default False is returned.
    ''' Shares and info entries are appended to colSotietätsAnteile and colInfoDatei, which are not
    ''' cleared here first.
    ''' </summary>
    Private Function lese_info(ByRef clsakte As clsAkte, ByVal llfdnummer As Integer, ByVal vonjahr As Integer, ByVal lLeseart As raEnumlleseart, ByVal spath As String, ByVal yunterakte As Byte) As Boolean
        Dim lRetStatus As Integer
        Dim lAnteilSumme As Integer
        Dim lRalLab As Integer

        Dim i As Integer
        ' Each pass reopens the file, so a lock or read error can clear on a later attempt.
        ' lRetStatus counts only the failed attempts.
        While lRetStatus < 10
            Try
                ' The name uses a two-digit year by default, so 2019 gives "info-19". When both
                ' the current year and vonjahr are after 2020 it becomes "info-2023", or
                ' "infou-2023" for a sub-file (yunterakte > 0). Substring(2, 2) always runs first,
                ' so a year with fewer than four digits throws into the retry path.
                Dim database As String = "info-" & vonjahr.ToString.Substring(2, 2)
                If DateTime.Today.Year > 2020 And vonjahr > 2020 And yunterakte > 0 Then
                    database = "infou-" & vonjahr
                ElseIf DateTime.Today.Year > 2020 And vonjahr > 2020 Then
                    database = "info-" & vonjahr
                End If

                ' spath is concatenated directly, so it must already end with a separator.
                ' FileShare.ReadWrite lets other processes keep the file open for writing while it
                ' is read here.
                Using fs As New IO.FileStream(spath & database, IO.FileMode.OpenOrCreate, IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    Using reader As IO.BinaryReader = New IO.BinaryReader(fs)
                        reader.BaseStream.Position = 0
                        ' The whole record must lie inside the file. For llfdnummer 3 the record
                        ' starts at offset 240, so the file needs at least 360 bytes. A shorter
                        ' file leads to the False result below.
                        If fs.Length >= (llfdnummer * 120) Then
                            Dim oInfoDatei As clsInfoDatei = clsakte.clsInfoDatei
                            Dim rowAsTextBuchstabe As String
                            '-----------Aktenkonto
                            reader.BaseStream.Position = ((llfdnummer - 1) * 120)
                            ' Record layout in read order: 11 bytes account balance, 11 bytes
                            ' claim balance, 17 bytes remark or shares field, then 20 four-byte
                            ' info slots. That uses 119 of the 120 bytes. Text fields are decoded
                            ' with code page 850, and Val takes only the leading number.
                            rowAsTextBuchstabe = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(11))
                            Try
                                oInfoDatei.curSaldoAktenkonto = Val(rowAsTextBuchstabe)
                            Catch ex As Exception
                                oInfoDatei.curSaldoAktenkonto = 0
                            End Try

                            '-----------Forderungspotenzial/Sachstand
                            Try
                                rowAsTextBuchstabe = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(11))
                                oInfoDatei.curSaldoForderung = Val(rowAsTextBuchstabe)
                            Catch ex As Exception
                                oInfoDatei.curSaldoForderung = 0
                            End Try

                            '-----------Bemerkung/Folge/Anteile
                            rowAsTextBuchstabe = System.Text.Encoding.GetEncoding(850).GetString(reader.ReadBytes(17))
                            ' Shares are decoded only when configuration entry 184 contains "200"
                            ' and the 17-byte field starts with "*" (code 42).
                            If InStr(RARuntime.Instance.RADat(184), "200") > 0 Then
                                Dim sozietaet As clsSozietaet
                                lAnteilSumme = 0
                                If Asc(rowAsTextBuchstabe) = 42 Then
                                    'SZ,Anteil
                                    If mbSachbearbeiterZweistellig Then
                                        ' In two-letter mode the trimmed text is read in groups of
                                        ' three characters: two for the abbreviation and one whose
                                        ' character code is the share. For example, "AB" followed
                                        ' by the character with code 25 gives share 25 for AB. A
                                        ' group with an empty abbreviation gets share 0 and is
                                        ' dropped.
                                        rowAsTextBuchstabe = Mid$(rowAsTextBuchstabe, 2).Trim()
                                        Do Until Len(rowAsTextBuchstabe) = 0
                                            sozietaet = New clsSozietaet

                                            With sozietaet
                                                .sSachbearbeiterKürzel = Mid$(rowAsTextBuchstabe, 1, 2).Trim()
                                                If Len(.sSachbearbeiterKürzel) > 0 Then
                                                    If Mid$(rowAsTextBuchstabe, 3, 1) <> String.Empty Then
                                                        .lAnteil = Asc(Mid$(rowAsTextBuchstabe, 3, 1))
                                                    End If
                                                Else
                                                    .lAnteil = 0
                                                End If
                                                If .lAnteil > 0 Then
                                                    clsakte.clsInfoDatei.colSotietätsAnteile.Add(sozietaet)
                                                    lAnteilSumme = lAnteilSumme + .lAnteil
                                                End If
                                            End With

                                            rowAsTextBuchstabe = Mid$(rowAsTextBuchstabe, 4)
                                            sozietaet = Nothing
                                        Loop
                                    Else
                                        ' In one-letter mode the groups are two characters long:
                                        ' the abbreviation, converted with RAToAnsi, followed by
                                        ' the share character.
                                        rowAsTextBuchstabe = Mid$(rowAsTextBuchstabe, 2)
                                        Do Until Len(rowAsTextBuchstabe) = 0
                                            sozietaet = New clsSozietaet

                                            With sozietaet
                                                .sSachbearbeiterKürzel = RARuntime.Instance.RAToAnsi(Trim(Mid$(rowAsTextBuchstabe, 1, 1)))

                                                ' Appending vbNullChar keeps Asc from failing on an
                                                ' empty abbreviation. The null gives code 0, which
                                                ' fails the test below and sets the share to 0.
                                                lRalLab = Asc(.sSachbearbeiterKürzel & vbNullChar)
                                                ' Accepted abbreviations are A to Z, Ä, Ö, Ü and the
                                                ' digits 0 to 9. Any other character, such as a
                                                ' space or a lowercase letter, gives share 0, and
                                                ' the group is not kept.
                                                If (lRalLab >= Asc("A") And lRalLab <= Asc("Z")) Or _
                                                   (lRalLab = Asc("Ö")) Or (lRalLab = Asc("Ä")) Or (lRalLab = Asc("Ü")) Or _
                                                   (lRalLab >= Asc("0") And lRalLab <= Asc("9")) Then
                                                    If Mid$(rowAsTextBuchstabe, 3, 1) <> String.Empty Then
                                                        .lAnteil = Asc(Mid$(rowAsTextBuchstabe, 2, 1))
                                                    End If
                                                Else
                                                    .lAnteil = 0
                                                End If
                                            End With

                                            If sozietaet.lAnteil > 0 Then
                                                lAnteilSumme = lAnteilSumme + sozietaet.lAnteil
                                                clsakte.clsInfoDatei.colSotietätsAnteile.Add(sozietaet)
                                            End If
                                            rowAsTextBuchstabe = Mid$(rowAsTextBuchstabe, 3)
                                            sozietaet = Nothing
                                        Loop
                                    End If
                                    ' If the summed positive shares exceed
                                    ' gconstMaxAkten_kostenlos, the whole share list is discarded
                                    ' rather than trimmed.
                                    If lAnteilSumme > gconstMaxAkten_kostenlos Then
                                        clsakte.clsInfoDatei.colSotietätsAnteile.Clear()
                                    End If
                                End If
                            End If


                            ' Skipped when lLeseart contains RALeseKeinenAktenstand. The status
                            ' text from AktenStandLesen takes precedence. The 17-byte field is
                            ' used only when that call fails and configuration entry 184 contains
                            ' "100".
                            If (lLeseart And raEnumlleseart.RALeseKeinenAktenstand) = 0 Then
                                If Not AktenStandLesen(clsakte, llfdnummer, vonjahr) Then
                                    If InStr(RARuntime.Instance.RADat(184), "100") > 0 Then
                                        ' The fallback remark must start with a backslash (code
                                        ' 92). The rest, with nulls removed and trimmed, becomes
                                        ' the remark, unless it then starts with "\" or ":". For
                                        ' example, "\Call client" gives "Call client", while "\\x"
                                        ' gives an empty remark.
                                        If Asc(rowAsTextBuchstabe) = 92 Then
                                            rowAsTextBuchstabe = Trim(Replace(Mid$(rowAsTextBuchstabe, 2), vbNullChar, ""))
                                        Else
                                            rowAsTextBuchstabe = ""
                                        End If
                                        If Len(rowAsTextBuchstabe) > 0 Then
                                            lRalLab = Asc(rowAsTextBuchstabe)
                                            If (lRalLab = Asc("\")) Or (lRalLab = Asc(":")) Then
                                                rowAsTextBuchstabe = ""
                                            End If
                                        End If
                                        If Len(rowAsTextBuchstabe) > 0 Then
                                            rowAsTextBuchstabe = RARuntime.Instance.RAToAnsi(rowAsTextBuchstabe)
                                        End If
                                        oInfoDatei.sBemerkung = rowAsTextBuchstabe
                                        oInfoDatei.sGeplanteFolgeaktion = String.Empty
                                    End If
                                End If
                            End If

                            ' The reader now stands at byte 39 of the record. Each of the 20 slots
                            ' holds day, month, two-digit year and info type as single bytes, and
                            ' 235 marks an unset byte.
                            For i = 0 To 19
                                Dim Tag As Byte = reader.ReadByte
                                Dim Monat As Byte = reader.ReadByte
                                Dim Jahr As Byte = reader.ReadByte
                                Dim InfoTyp As Byte = reader.ReadByte

                                Dim jahrhundert As Integer = 0
                                Dim relevanterInfoTyp As Integer
                                ' Configuration entry 192 names one info type to leave out. A
                                ' value of 0 or a non-numeric value keeps all types.
                                relevanterInfoTyp = Val(RARuntime.Instance.RADat(192))

                                ' Day and month both 235 with a year byte of 236 to 255 marks a
                                ' slot that is skipped entirely.
                                If (Tag = 235 And Monat = 235 And Jahr > 235) Then
                                    'da stimmt was nicht dann keinen info
                                Else
                                    If Jahr = 235 Then      ' eintrag fehlt
                                        Jahr = 0
                                    End If
                                    ' Years below 50 fall in the 2000s and the rest in the 1900s:
                                    ' 24 gives 2024 and 97 gives 1997. An unset year (235) becomes
                                    ' 0 and thus 2000.
                                    If Jahr < 50 Then
                                        jahrhundert = 2000 + Jahr
                                    Else
                                        jahrhundert = 1900 + Val(Format(Jahr, "00"))
                                    End If

                                    'Info - Strukturen anlegen
                                    If Monat <= 12 And Monat > 0 And Tag <= 31 And Tag > 0 Then

                                        ' Only the ranges were checked, so DateSerial rolls an
                                        ' impossible day into the next month. Day 31 of month 2 in
                                        ' 2023 gives 3 March 2023.
                                        Dim dtDatum As Date = DateSerial(jahrhundert, Monat, Tag)

                                        If Not InfoTyp = 235 And InfoTyp > 0 And IsDate(dtDatum) Then
                                            If relevanterInfoTyp = 0 Or
                                               (relevanterInfoTyp > 0 And Not relevanterInfoTyp = InfoTyp) Then
                                                Dim aClsinfo As New clsInfo
                                                aClsinfo.dtInfoDatum = dtDatum
                                                aClsinfo.lInfoTyp = InfoTyp
                                                ' lLaufendeInfoNr keeps the slot position, 1 to 20,
                                                ' even when earlier slots were skipped.
                                                aClsinfo.lLaufendeInfoNr = i + 1
                                                clsakte.clsInfoDatei.colInfoDatei.Add(aClsinfo)
                                                aClsinfo = Nothing
                                            End If
                                        End If
                                    End If
                                End If
                            Next i

                            lese_info = True
                            Exit While
                        End If

                        lese_info = False
                        Exit While
                    End Using
                End Using

            Catch ex As Exception
                lRetStatus = lRetStatus + 1
                If lRetStatus = 10 Then
                    ' On the tenth failure the message names the file number, the error and the
                    ' calling assembly. lRetStatus then equals 10, which ends the loop.
                    Dim sMSG As String = "Akte: " & clsakte?.sAktennummer & Environment.NewLine & Environment.NewLine
                    MsgBox(sMSG & ex.Message.ToString & vbCrLf & ex.StackTrace.ToString & vbCrLf & "Aufrufer: " & My.Application.Info.AssemblyName, vbSystemModal + vbQuestion + vbCritical, "lese_info")
                Else
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        End While
    End Function

    ''' <summary>
    ''' Loads the remark and planned follow-up action for a file and returns True when they were
    ''' found. Both fields are emptied first, so after a False result they are empty; lese_info
    ''' relies on this before its own fallback.
    ''' </summary>
    Public Function AktenStandLesen(ByVal cAkte As clsAkte, ByVal llfdnummer As Integer, ByVal vonjahr As Integer) As Boolean
        Dim Satz As String
        Dim lRetStatus As Integer
        Dim sAktenNrMemo() As String

        While lRetStatus < 10
            Try
                cAkte.clsInfoDatei.sBemerkung = String.Empty
                cAkte.clsInfoDatei.sGeplanteFolgeaktion = String.Empty

                ' When the FC_SELVOLIO_100 conversion stand is active and SQL is not temporarily
                ' switched off, the result comes from aktenSql and no file is read.
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.FC_SELVOLIO_100) And m_bAkten_Auf_SQL_Temporär_abgeschaltet = False Then
                    Return aktenSql.aktenstandlesen(cAkte.sAktennummer, cAkte.clsInfoDatei.sBemerkung, cAkte.clsInfoDatei.sGeplanteFolgeaktion)
                End If

                ' LiefereAktStandDateiname builds the text file path from the file number, running
                ' number, year and sub-file flag. A missing file returns False at once, with no
                ' retry.
                Satz = LiefereAktStandDateiname(cAkte.sAktennummer, llfdnummer, vonjahr, cAkte.bIsUnterakte)
                If RARuntime.Instance.RAFileExist(Satz) = 0 Then
                    Return False
                End If

                ' The text is read with the system default encoding and split on CRLF. The first
                ' line becomes the remark and the second the planned follow-up; further lines are
                ' ignored. An empty file still splits into one empty line, so the result is True.
                sAktenNrMemo = Split(FileIO.FileSystem.ReadAllText(Satz, System.Text.Encoding.Default), vbCrLf)
                If sAktenNrMemo.GetUpperBound(0) > -1 Then
                    cAkte.clsInfoDatei.sBemerkung = sAktenNrMemo(0)
                End If

                If sAktenNrMemo.GetUpperBound(0) > 0 Then
                    cAkte.clsInfoDatei.sGeplanteFolgeaktion = sAktenNrMemo(1)
                End If
                AktenStandLesen = True
                Exit While

            Catch ex As Exception
                ' The tenth failure shows the file number and the error, then returns False.
                ' Earlier failures wait RABSleep(500) before the next attempt.
                lRetStatus = lRetStatus + 1
                If lRetStatus = 10 Then
                    Dim sMSG As String = "Akte: " & cAkte?.sAktennummer & Environment.NewLine & Environment.NewLine
                    MsgBox(sMSG & ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, vbSystemModal + vbQuestion + vbCritical, "AktenStandLesen")
                    Return False
                End If
                RARuntime.Instance.RABSleep(500)
            End Try
        End While
    End Function

    ''' <summary>
    ''' Returns the memo text for the file number in sAktenNr. It returns an empty string when no
    ''' memo exists or when the number yields no year.
    ''' </summary>
    Public Function AktenMemo(ByVal sAktenNr As String) As String
        Dim sPath As String
        Dim lAktenNr As Integer
        Dim lJahrgang As Integer
        Dim bUnterAkte As Byte

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.FC_SELVOLIO_100) And m_bAkten_Auf_SQL_Temporär_abgeschaltet = False Then
            Return aktenSql.leseAktennotiz_sql(sAktenNr)
        Else
            ' trenneAkte splits sAktenNr into a running number, year and sub-file index. A year of
            ' 0 stops here before any path is built.
            trenneAkte(sAktenNr, lAktenNr, lJahrgang, bUnterAkte, False, True)
            If lJahrgang = 0 Then
                Return ""
            End If

            ' A non-empty msAlternativerPool takes priority over the workstation pool path. The
            ' "\pr\" appended below is stripped again by AktenMemoLesen.
            If msAlternativerPool.Length > 0 Then
                sPath = msAlternativerPool
            Else
                sPath = RAPLATZ.sPoolPath
            End If
            sPath = sPath & "\pr\"

            If bUnterAkte > 0 Then
                ' Sub-files are stored under an internal running number, which is looked up from
                ' the year and sub-file index.
                lAktenNr = LiefereInterneUnterAktenNummer(lJahrgang, lAktenNr, bUnterAkte, sPath)
            End If
            ' False is passed because AktenMemoLesen detects sub-files from the number itself
            ' through IsUnterAktenNummer.
            Return AktenMemoLesen(sAktenNr, lAktenNr, lJahrgang, sPath, False)
        End If
    End Function

    ''' <summary>
    ''' Builds the memo path from the pool path and reads the file. It returns an empty string for a
    ''' missing file and after ten failed attempts.
    ''' </summary>
    Private Function AktenMemoLesen(ByVal sAktennummer As String,
                                    ByVal lLaufendeNr As Integer,
                                    ByVal ljahrgang As Integer,
                                    ByVal spath As String,
                                    bIsUnterakte As Boolean) As String
        Dim i As Integer

        While i < 10
            Try
                If DateTime.Today.Year > 2020 And ljahrgang > 2020 And (IsUnterAktenNummer(sAktennummer, 0) Or bIsUnterakte) Then
                    spath = RARuntime.Instance.RAAddBackSlash(spath.ToLower.Replace("pr\", String.Empty)) & "memo\" & ljahrgang.ToString & "\u" & lLaufendeNr.ToString
                ElseIf DateTime.Today.Year > 2020 And ljahrgang > 2020 Then
                    spath = RARuntime.Instance.RAAddBackSlash(spath.ToLower.Replace("pr\", String.Empty)) & "memo\" & ljahrgang.ToString & "\" & lLaufendeNr.ToString
                Else
                    spath = RARuntime.Instance.RAAddBackSlash(spath.ToLower.Replace("pr\", String.Empty)) & "memo\" & ljahrgang.ToString.Substring(2, 2) & "\" & lLaufendeNr.ToString
                End If

                If RARuntime.Instance.RAFileExist(spath) Then

                    Dim sMemo As String = FileIO.FileSystem.ReadAllText(spath, System.Text.Encoding.Default)
                    ' Text that starts with an RTF header, checked without regard to case, is
                    ' returned trimmed. Plain text is returned unchanged.
                    If sMemo.ToString.ToLower.IndexOf("{\rtf1\ansi") = 0 Then
                        Return sMemo.Trim
                    End If
                    Return sMemo
                End If
                Return String.Empty

            Catch ex As Exception
                ' The tenth failure shows the error, without a file number, and returns an empty
                ' string. Earlier failures wait RABSleep(500) before the next attempt.
                i = i + 1
                If i = 10 Then
                    MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, vbSystemModal + vbQuestion + vbCritical, "Aktenmemo")
                    Return String.Empty
                End If
                RARuntime.Instance.RABSleep(500)
            End Try
        End While
        Return String.Empty
    End Function

End Class
