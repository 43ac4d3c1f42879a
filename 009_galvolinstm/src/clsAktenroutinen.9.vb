' Writes case-file data for the file-based storage mode: fixed-length binary records in the yearly
' "ab" and "pr" pool files, 227-byte subject records, and one text file per case memo. Every file
' write retries up to ten times with a 500 ms pause, then shows the exception and returns False.
' Callers pass a case number string, which trenneAkte splits into running number, year and
' sub-file byte. The record writers rely on the shared Nullstring field, which the string overload
' of schreibe_pr fills with 200 NUL characters. msAlternativerPool replaces the default pool path
' when set, and the SQL conversion state bypasses the file writers.
Imports Selvolio.Common.AssemblyResolveHelper

Imports Selvolio.Central
Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Partial Public Class clsAktenroutinen

#Region "Betreff-Funktionen"


#End Region


#Region "Aktenverwaltung"
    ''' <summary>
    ''' Writes one record of gconstMaxAkten_kostenlos bytes for case llfdNummer in the year's "ab"
    ''' file under spath. First it pads any gap up to that record, then it overwrites the record in
    ''' place. Returns True only when the write and flush succeed. It writes Nullstring and never
    ''' assigns it, so Nullstring must already be set.
    ''' </summary>
    Private Function schreibe_ab(mvarclsakte As clsAkte, llfdNummer As Integer, iJahrgang As Integer, spath As String) As Boolean
        Dim savSource As System.IO.FileStream = Nothing
        Dim dd As System.IO.BinaryWriter = Nothing
        Dim bStatus As Boolean = False
        Dim xydatei As String
        Dim i As Integer
        ' Opening is retried because other workstations may hold the file; ten failures show the
        ' exception and return False.
        For x As Integer = 0 To 9
            Try
                ' The default name uses two year digits, so 2019 gives "ab-19". A year with fewer
                ' than four digits makes Substring throw, and the loop treats that like a failed
                ' open.
                xydatei = spath & "ab-" & iJahrgang.ToString.Substring(2, 2)
                ' Only when the current date and the case year are both after 2020 does the name
                ' use the full year: "abu-2023" for sub-files, otherwise "ab-2023".
                If System.DateTime.Today.Year > 2020 And iJahrgang > 2020 And (modMain_akten.IsUnterAktenNummer(mvarclsakte.sAktennummer, 0) OrElse mvarclsakte.bIsUnterakte) Then
                    xydatei = spath & "abu-" & iJahrgang
                ElseIf System.DateTime.Today.Year > 2020 And iJahrgang > 2020 Then
                    xydatei = spath & "ab-" & iJahrgang
                End If
                ' OpenOrCreate keeps existing records, and FileShare.ReadWrite lets other readers
                ' and writers keep the file open meanwhile.
                savSource = New System.IO.FileStream(xydatei, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
                Exit For
            Catch exi As Exception
                If x < 9 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(exi.ToString, MsgBoxStyle.OkOnly, "schreibe_ab")
                    Return False
                End If
            End Try
        Next x
        ' Both the success path and the catch set x to 10, so this body runs only once; a write
        ' error is shown and returns False rather than being retried.
        For x As Integer = 0 To 9
            Try
                dd = New System.IO.BinaryWriter(savSource)
                With dd
                    ' The loop appends blank records until the file holds llfdNummer - 1 of them.
                    ' For example, with three records present and llfdNummer 6, i runs 4 to 5 and
                    ' appends two records, so the seek below never lands past the end.
                    For i = CInt(savSource.Length \ gconstMaxAkten_kostenlos) + 1 To llfdNummer - 1
                        'schnorchel bis Unbekannten Bereich
                        .BaseStream.Position = savSource.Length
                        .Write(ConvertString_ToByteArray(Nullstring, gconstMaxAkten_kostenlos))
                        .Flush()
                    Next
                    ' Record n starts at (n - 1) times the record size, so case 1 is at offset 0.
                    .BaseStream.Position = (llfdNummer - 1) * gconstMaxAkten_kostenlos
                    'Adresse
                    .Write(ConvertString_ToByteArray(Nullstring, 60))
                    'Online Aufschlag Art
                    .Write(ConvertString_ToByteArray(Chr(mvarclsakte.OnlineAufschlagArt), 1))
                    'Preis-Zeit-Faktor

                    .Write(ConvertString_ToByteArray(Nullstring, 3))
                    ' The surcharge is written as an 8-byte Double right after the 1-byte
                    ' surcharge type and three padding bytes.
                    .Write(CDbl(mvarclsakte.dOnlineAufschlag))

                    ' The agreement date is stored as the whole-day part of its OLE Automation
                    ' date, written as a 4-byte Integer.
                    .Write(CInt(Int(mvarclsakte.dtHonorarvereinbarung.ToOADate))) 'Honorarvereinbarungsdatum
                    'Aktenfarbe
                    .Write(mvarclsakte.lFarbeAktennotiz)
                    .Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sDiktatzeichenErsteller), 5))
                    .Write(ConvertString_ToByteArray(Nullstring, 15))
                    .Flush()
                End With
                ' Setting x to 10 ends the For loop after this pass.
                x = 10
                bStatus = True
            Catch exi As Exception
                MsgBox(exi.ToString)
                bStatus = False
                x = 10
            Finally
                ' The writer and stream are released after the single pass, whether it succeeded
                ' or not.
                dd.Close()
                savSource.Dispose()
            End Try
        Next x
        Return bStatus
    End Function
    ''' <summary>
    ''' Splits the case number into running number and year and defaults the path to the pool's "pr"
    ''' folder. It resets Nullstring and then delegates to the numeric overload.
    ''' </summary>
    Private Function schreibe_pr(mvarclsakte As clsAkte, saktennummer As String, spath As String, Optional bInit As Boolean = False) As Boolean
        Dim iLlfdnummer As Integer
        Dim iJahrgang As Integer
        Dim cUnter As Byte
        trenneAkte(saktennummer, iLlfdnummer, iJahrgang, cUnter, False, True)
        If spath.Length = 0 Then
            'dir pr zum RAPLATZ
            spath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "pr\"
        End If
        ' This 200-character NUL string is the shared padding source; the widest pad written from
        ' it is 130 bytes.
        Nullstring = New String(ChrW(0), 200)
        Return schreibe_pr(mvarclsakte, iLlfdnummer, iJahrgang, spath, bInit)
    End Function
    ''' <summary>
    ''' Writes the 160-byte "pr" record of one case, which holds the date, short name, filing and
    ''' department data, sub-file links, hourly rates and password. bInit writes only the date, the
    ''' name and 130 NUL bytes. When the short name changes, the names list is updated afterwards.
    ''' </summary>
    Private Function schreibe_pr(mvarclsakte As clsAkte, llfdNummer As Integer, iJahrgang As Integer, spath As String, Optional bInit As Boolean = False) As Boolean
        Dim x As Integer
        Dim savSource As System.IO.FileStream = Nothing
        Dim dd As System.IO.BinaryWriter = Nothing
        Dim bSchreibeOK As Boolean = False
        Dim i As Integer

        'Speichere die Namensliste
        Dim tmpAkte As clsAkte = Nothing
        ' The record is read before it is overwritten so that the old short name can be compared
        ' in the Finally block.
        If Not mbNamensListenNichtSchreiben Then
            tmpAkte = New clsAkte
            lese_pr(tmpAkte, llfdNummer, iJahrgang, spath)
        End If

        While x < 10
            Try
                ' Naming follows schreibe_ab: "pr-19" for older years, and "pru-2023" or "pr-2023"
                ' when the date and year are after 2020.
                Dim xydatei As String = spath & "pr-" & iJahrgang.ToString.Substring(2, 2)
                If System.DateTime.Today.Year > 2020 And iJahrgang > 2020 And (modMain_akten.IsUnterAktenNummer(mvarclsakte.sAktennummer, 0) OrElse mvarclsakte.bIsUnterakte) Then
                    xydatei = spath & "pru-" & iJahrgang
                ElseIf System.DateTime.Today.Year > 2020 And iJahrgang > 2020 Then
                    xydatei = spath & "pr-" & iJahrgang
                End If
                savSource = New System.IO.FileStream(xydatei, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
                Exit While
            Catch exi As Exception
                x = x + 1
                If x < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(exi.ToString)
                    Return False
                End If
            End Try
        End While
        x = 0
        Dim bAuchVorUnterAktenMarkieren As Boolean = False
        Try
            While x < 10
                Try
                    dd = New System.IO.BinaryWriter(savSource)
                    With dd
                        ' Gap records are 9 bytes of "*" plus today's date and 151 bytes of
                        ' Chr(255). With 480 bytes present (three records) and llfdNummer 6, i
                        ' runs 3 to 4 and appends two records.
                        For i = CInt(savSource.Length \ 160) To llfdNummer - 2
                            'schnorchel bis Unbekannten Bereich
                            'Durch die Kürzung der Namen (Bezeichnungen) kann es zu Lücken in pr Datei kommen
                            .BaseStream.Position = savSource.Length
                            .Write(ConvertString_ToByteArray("*" & Now.ToString("dd.MM.yy"), 9))
                            .Write(ConvertString_ToByteArray(New String(Chr(255), 151), 151))
                            .Flush()
                        Next
                        ' The record offset is (llfdNummer - 1) * 160; case 6 starts at byte 800.
                        .BaseStream.Position = (llfdNummer - 1) * 160
                        '------------152 Bytes--------------
                        'Aktenordnungsbezeichnung (KLZ + Laufende Nummer Jahrgang)
                        If bInit = False Then
                            Dim hDa As Integer = CInt(Int(mvarclsakte.dtAnlagedatum.ToOADate))
                            ' The creation day number is OR-combined with P_CLIDDATUM, so the flag
                            ' shares the same 4-byte Integer.
                            hDa = hDa Or P_CLIDDATUM
                            .Write(hDa)
                            ' If setting 607 contains "A" and the case mark has more than one
                            ' character, a single marker byte goes here, and the full mark is
                            ' written into the 5-byte field further down.
                            If RARuntime.Instance.RADat(607).Contains("A") AndAlso
                               mvarclsakte.sAktenkennzeichen.Length > 1 Then
                                bAuchVorUnterAktenMarkieren = True
                            End If
                            If bAuchVorUnterAktenMarkieren Then
                                .Write(System.Text.Encoding.GetEncoding(850).GetBytes(_ASCII_002))
                            Else
                                'Aktenkennzeichen flag
                                .Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktenkennzeichen), 1))
                            End If
                        Else
                            ' In init mode, the date is written as 4 text characters ("ddMM", e.g.
                            ' "0503") followed by one NUL, instead of the binary day number.
                            .Write(ConvertString_ToByteArray(mvarclsakte.dtAnlagedatum.ToString("ddMM").Trim, 4))
                            .Write(ConvertString_ToByteArray(Nullstring, 1))
                            'Kurzbezeichnung
                        End If
                        ' The trimmed short name is converted to OEM and written into a 25-byte
                        ' field.
                        .Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktenkurzbezeichnung.Trim), 25))
                        If bInit = False Then
                            '-------------38 Bytes ------------------------------------------
                            'Ablage am DATUM Nummer REFERat
                            If mvarclsakte.lAblagenummer > 0 Then
                                ' A filed case writes byte 1, the filing number and a 6-character
                                ' "ddMMyy" filing date.
                                .Write(ConvertString_ToByteArray(Chr(1), 1))
                                .Write(mvarclsakte.lAblagenummer)
                                .Write(ConvertString_ToByteArray(mvarclsakte.dtAblagedatum.ToString("ddMMyy"), 6))
                            Else
                                .Write(ConvertString_ToByteArray(" ", 1))
                                ' Unfiled cases write a space, then either "*" followed by
                                ' lMindestZeit as one character and "  G", or "    G", each
                                ' followed by five NUL bytes.
                                If mvarclsakte.lMindestZeit > 0 Then
                                    .Write(ConvertString_ToByteArray("*", 1))
                                    .Write(ConvertString_ToByteArray(Chr(mvarclsakte.lMindestZeit), 1))
                                    .Write(ConvertString_ToByteArray(Space(2) & "G", 3))
                                    .Write(ConvertString_ToByteArray(Nullstring, 5))
                                Else
                                    .Write(ConvertString_ToByteArray(Space(4) & "G", 5))
                                    .Write(ConvertString_ToByteArray(Nullstring, 5))
                                End If
                            End If
                            .Write(ConvertString_ToByteArray(Nullstring, 16))
                            .Write(ConvertString_ToByteArray("*", 1))
                            ' The department number is written as two digits, so 3 becomes "03".
                            .Write(ConvertString_ToByteArray(mvarclsakte.lReferat.ToString("00"), 2))
                            If bAuchVorUnterAktenMarkieren Then
                                .Write(ConvertString_ToByteArray(mvarclsakte.sAktenkennzeichen, 5))
                            Else
                                .Write(ConvertString_ToByteArray(String.Empty, 5))
                            End If
                            .Write(ConvertString_ToByteArray(Nullstring, 5))
                            Dim tmp As String = String.Empty

                            ' A parent case number is wrapped in ChrW(8) on both sides; without
                            ' one, six NUL characters fill that part.
                            If mvarclsakte.sHauptAkteZurUnterakte IsNot Nothing AndAlso mvarclsakte.sHauptAkteZurUnterakte.Trim.Length > 0 Then
                                tmp = ChrW(8) & mvarclsakte.sHauptAkteZurUnterakte & ChrW(8)
                            Else
                                tmp = Nullstring.Substring(0, 6)
                            End If
                            ' Old-style sub-file links append ChrW(8) and then two characters per
                            ' sub-file.
                            If mvarclsakte.colUnterAkteAlteStruktur IsNot Nothing AndAlso mvarclsakte.colUnterAkteAlteStruktur.Count > 0 Then
                                tmp = tmp & ChrW(8)
                                Dim iUnter As Integer = 0
                                For iUnter = 0 To mvarclsakte.colUnterAkteAlteStruktur.Count - 1
                                    Dim sUnterNr As String = mvarclsakte.colUnterAkteAlteStruktur.Item(iUnter).sAktenNr
                                    RARuntime.Instance.RASplitABC(sUnterNr, String.Empty, "/")
                                    tmp = tmp & (RARuntime.Instance.RAMakeStringFromInteger(CShort(sUnterNr)) & ChrW(0)).RASubString(0, 2)
                                Next
                                ' After the loop, iUnter equals the number of sub-files, so NUL
                                ' pairs fill up to nine slots. With three sub-files and the 6-NUL
                                ' prefix, 6 + 1 + 3*2 + 6*2 = 25 characters exactly fill the
                                ' field.
                                For iRest As Integer = iUnter To 8
                                    tmp = tmp & ChrW(0) & ChrW(0)
                                Next
                                .Write(ConvertString_ToByteArray(tmp, 25))
                            Else
                                .Write(ConvertString_ToByteArray(tmp & Nullstring, 25))
                            End If
                            'Dezernat nur nach Bedarf
                            If InStr(RARuntime.Instance.RADat(642), "F") > 0 Then
                                ' The department code is written only when setting 642 contains
                                ' "F". The code is padded with NUL, cut to five characters, and
                                ' then written with a width of 4.
                                .Write(ConvertString_ToByteArray((mvarclsakte.sDezernat & Nullstring).Substring(0, 5), 4))
                            Else
                                .Write(ConvertString_ToByteArray(Nullstring, 4))
                            End If
                            'Liste der Stundensätze inkl. Zählwerke
                            If mvarclsakte.lstStundensaetze.Count > 0 Then
                                ' The rate block is always 29 bytes: a ChrW(8) marker and up to
                                ' three 6-byte entries (2-character clerk code plus a 4-byte
                                ' Single), followed by padding.
                                .Write(ConvertString_ToByteArray(ChrW(8), 1))
                                For y As Integer = 0 To mvarclsakte.lstStundensaetze.Count - 1
                                    .Write(ConvertString_ToByteArray((mvarclsakte.lstStundensaetze.Item(y).Sachbearbeiter & Nullstring).Substring(0, 2), 2))
                                    .Write(CSng(mvarclsakte.lstStundensaetze.Item(y).Stundensatz))
                                    If y = mvarclsakte.lstStundensaetze.Count - 1 Or y = 2 Then
                                        ' The padding is 28 - (y + 1) * 6. One entry gives 1 + 6 +
                                        ' 22 = 29, and three entries give 1 + 18 + 10 = 29. The
                                        ' loop stops after the third entry even if more exist.
                                        .Write(ConvertString_ToByteArray(Nullstring, 28 - (y + 1) * 6))
                                        Exit For
                                    End If
                                Next
                            Else
                                .Write(ConvertString_ToByteArray(Nullstring, 29))
                            End If
                            ' A password starting with "@" is stored as "@" plus its next three
                            ' characters, or "000" when it is shorter than four, then 25 NUL
                            ' bytes. An empty password writes 29 NUL bytes.
                            If mvarclsakte.sPasswort.StartsWith("@") Then
                                .Write(ConvertString_ToByteArray("@", 1))
                                If mvarclsakte.sPasswort.Length < 4 Then
                                    'Unvollständige Passworteingabe ausgleichen
                                    'Gemäß Handbuch-Datenstruktur werden genau 3 Zeichen abgelegt
                                    .Write(ConvertString_ToByteArray(String.Empty.PadLeft(3, "0"c), 3))
                                ElseIf mvarclsakte.sPasswort.Length > 3 Then
                                    .Write(ConvertString_ToByteArray(mvarclsakte.sPasswort.Substring(1, 3), 3))
                                End If
                                .Write(ConvertString_ToByteArray(Nullstring, 25))
                            ElseIf mvarclsakte.sPasswort.Length = 0 Then
                                .Write(ConvertString_ToByteArray(Nullstring, 29))
                            End If

                            .Write(ConvertString_ToByteArray(Nullstring, 2))
                            .Write(ConvertString_ToByteArray(Space(1), 1))
                        Else
                            ' Init mode fills the rest of the record with 130 NUL bytes.
                            .Write(ConvertString_ToByteArray(Nullstring, 130))
                        End If
                        .Flush()
                    End With
                    bSchreibeOK = True
                    ' Success leaves the retry loop. A write error re-creates the writer on the
                    ' same stream after 500 ms, and after ten failures returns False.
                    x = 10
                Catch exi As Exception
                    x = x + 1
                    If x < 10 Then
                        RARuntime.Instance.RABSleep(500)
                    Else
                        MsgBox(exi.ToString)
                        Return False
                    End If
                End Try
            End While
        Finally
            'Namen eintragen
            'Änderungen berücksichtigen
            If Not mbNamensListenNichtSchreiben AndAlso tmpAkte.sAktenkurzbezeichnung <> mvarclsakte.sAktenkurzbezeichnung Then
                ' The names list is updated only when the short name changed. The old name is
                ' passed converted to ANSI and trimmed.
                Dim lAltNam As String = Trim(RARuntime.Instance.RAToAnsi(tmpAkte.sAktenkurzbezeichnung))
                ' The names key is the running number, "/" and the two-digit year, e.g. 6 and 2023
                ' give "6/23".
                Dim lNammer As String = llfdNummer.ToString & "/" & iJahrgang.ToString.RASubString(2, 2)
                AKTENDLL_Schreibe_Nam_MG(lNammer, mvarclsakte.sAktenkurzbezeichnung, lAltNam)
            End If
            ' Runs even when the catch returns False, so the writer and stream are always released
            ' here.
            dd.Close()
            savSource.Dispose()
        End Try
        Return bSchreibeOK
    End Function

    ''' <summary>
    ''' Registers a sub-file number with its parent case by appending it to the parent's old-style
    ''' sub-file list and rewriting the "pr" record. Runtime errors jump to fehler, which shows the
    ''' message and returns False.
    ''' </summary>
    Public Function PutUnterAktenBetreff(sAktennummer As String, sUnteraktenNummer As String) As Boolean
        Dim rv As New clsAkte
        On Error GoTo fehler
        Err.Clear()
        PutUnterAktenBetreff = False
        ' Once cases have been converted to SQL, nothing is written to files and True is returned.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_auf_SQL) Then
            Return True
        Else
            Dim sPool As String = String.Empty
            If msAlternativerPool.Length > 0 Then
                sPool = msAlternativerPool
            Else
                sPool = RAPLATZ.sPoolPath
            End If

            sPool = RARuntime.Instance.RAAddBackSlash(sPool) & "pr\"
            ' If the record cannot be read, the function keeps its initial False. Otherwise the
            ' result of rewriting through the string overload is returned, which also splits the
            ' number again and resets Nullstring.
            If lese_pr(rv, sAktennummer, sPool) Then
                Dim ui As New clsUnterakte
                ui.sAktenNr = sUnteraktenNummer
                If rv.colUnterAkteAlteStruktur Is Nothing Then rv.colUnterAkteAlteStruktur = New List(Of clsUnterakte)
                rv.colUnterAkteAlteStruktur.Add(ui)
                Return schreibe_pr(rv, sAktennummer, sPool)
            End If
        End If
        Exit Function
fehler:
        ' Erl() reports a line number only where the code has line labels.
        MsgBox("Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl(), vbExclamation Or vbSystemModal, "Funktion: PutUnterAktenBetreff")
    End Function


    ''' <summary>
    ''' Writes the three subject lines for subject number BetreffNr into a 227-byte record. Numbers
    ''' of zero or below write nothing and return False.
    ''' </summary>
    Friend Function PutBetreff(BetreffNr As Integer, zl1 As String, zl2 As String, zl3 As String) As Boolean
        Dim savSource As System.IO.FileStream = Nothing
        Dim dd As System.IO.BinaryWriter = Nothing
        Dim bStatus As Boolean = False
        Dim i As Integer
        Dim x As Integer
        Dim BetreffDatei As String = String.Empty
        Dim zeile1 As String
        If BetreffNr > 0 Then

            ' ErmitteleBetreffdatei fills in the file name and returns the record number within
            ' that file, and the file name is then placed under the alternative or default pool
            ' path.
            i = ErmitteleBetreffdatei(BetreffNr, BetreffDatei)
            If (msAlternativerPool.Length > 0) Then
                BetreffDatei = RARuntime.Instance.RAAddBackSlash(msAlternativerPool) & BetreffDatei
            Else
                BetreffDatei = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & BetreffDatei
            End If
            For x = 0 To 9
                Try
                    ' No FileShare is given here, so the stream is opened with the framework's
                    ' default sharing mode.
                    savSource = New System.IO.FileStream(BetreffDatei, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write)
                    Exit For
                Catch exi As Exception
                    If x < 9 Then
                        RARuntime.Instance.RABSleep(500)
                    Else
                        MsgBox(exi.ToString)
                        Return False
                    End If
                End Try
            Next x
            x = 0
            While x < 10
                Try
                    dd = New System.IO.BinaryWriter(savSource)
                    With dd
                        ' Missing records before record i are filled with 227 spaces, using the
                        ' same gap logic as schreibe_ab.
                        For j As Integer = CInt(savSource.Length \ 227) + 1 To i - 1
                            'schnorchel bis Unbekannten Bereich
                            .BaseStream.Position = savSource.Length
                            dd.Write(ConvertString_ToByteArray(Space(227), 227))
                            .Flush()
                        Next
                        .BaseStream.Position = (i - 1) * 227
                        ' Each line is padded with spaces or cut to exactly 75 characters, so the
                        ' three lines occupy 225 characters.
                        zeile1 = (zl1 & Space(75)).Substring(0, 75)
                        zeile1 &= (zl2 & Space(75)).Substring(0, 75)
                        zeile1 &= (zl3 & Space(75)).Substring(0, 75)

                        ' Chr(128) is replaced by ChrW(3) before the OEM conversion.
                        zeile1 = RARuntime.Instance.RAToOem(zeile1.Replace(Chr(128), ChrW(3)))
                        ' The closing "# " brings the record to 227 characters.
                        zeile1 &= "# "
                        .Write(ConvertString_ToByteArray(zeile1, 227))
                        .Flush()
                    End With
                    bStatus = True
                    x = 10
                Catch exi As Exception
                    x = x + 1
                    If x < 10 Then
                        RARuntime.Instance.RABSleep(500)
                    Else
                        MsgBox(exi.ToString)
                        Return False
                    End If
                Finally
                    ' The writer and stream are closed after every pass, including the successful
                    ' one.
                    dd.Close()
                    savSource.Close()
                End Try
            End While
            Return bStatus
        End If

    End Function

#End Region

#Region "Akten Memo"
    ''' <summary>
    ''' Stores a case memo: in SQL mode it goes through aktenSql, otherwise to a text file under the
    ''' pool's "memo" folder. Empty text deletes an existing empty memo file. Exceptions are retried
    ''' ten times with 500 ms pauses.
    ''' </summary>
    Public Function AktenMemoSchreiben(sAktenNr As String, sText As String) As Boolean
        Dim iLlfdNummer As Integer
        Dim iYear As Integer
        Dim iErr As Integer
        While iErr < 10
            Try
                Dim cSubState As Byte
                trenneAkte(sAktenNr, iLlfdNummer, iYear, cSubState, False, True)
                ' A year of 0 after splitting means the number could not be parsed, and nothing is
                ' written.
                If iYear = 0 Then Return False
                ' SQL is used unless m_bAkten_Auf_SQL_Temporär_abgeschaltet switches it off for
                ' now.
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Akten_auf_SQL) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
                    ' SCHREIBEN

                    Return aktenSql.schreibeAktennotiz_sql(sAktenNr, sText)

                Else
                    Dim sPool As String
                    If msAlternativerPool.Length > 0 Then
                        sPool = RARuntime.Instance.RAAddBackSlash(msAlternativerPool)
                    Else
                        sPool = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath)
                    End If
                    ' For sub-files, the running number is replaced by the internal sub-file
                    ' number found through the "pr" folder, and the year offset is removed.
                    If cSubState > 0 Then
                        iLlfdNummer = LiefereInterneUnterAktenNummer(iYear, iLlfdNummer, cSubState, sPool & "pr\")
                        iYear = SubtractYearOffset(iYear)
                    End If

                    sPool = sPool & "memo\"
                    If System.DateTime.Today.Year > 2020 And iYear > 2020 And (cSubState > 0 OrElse _IstUnterakte = True) Then
                        sPool = sPool & iYear.ToString & "\"
                        RARuntime.Instance.RACreatePath(sPool.ToLower)
                        sPool = sPool & "u" & iLlfdNummer
                    ElseIf System.DateTime.Today.Year > 2020 And iYear > 2020 Then
                        sPool = sPool & iYear.ToString & "\"
                        RARuntime.Instance.RACreatePath(sPool.ToLower)
                        sPool = sPool & iLlfdNummer
                    Else
                        sPool = sPool & Right(iYear, 2) & "\"
                        RARuntime.Instance.RACreatePath(sPool.ToLower)
                        sPool = sPool & iLlfdNummer
                    End If

                    ' Falls eine RTF-Datei mit halbverarbeiteten ANSI-Zeichen 
                    ' einzulesen ist, in der die Sonderzeichen bereits RTF-encodiert 
                    ' sind, wird die Konvertierung übersprungen.
                    If Not InStr(LCase(Trim(sText)), "{\rtf1\ansi\") = 1 Then
                        ' Text not starting with "{\rtf1\ansi\" (ignoring case and surrounding
                        ' spaces) is converted to OEM; RTF text is only trimmed.
                        sText = RARuntime.Instance.RAToOem(sText)
                    Else
                        sText = sText.Trim
                    End If

                    ' Empty text deletes the memo file only if it exists with length 0, clearing
                    ' the read-only attribute on a second try. A non-empty existing file is left
                    ' as it is, and True is returned either way.
                    If Len(sText) = 0 Then
                        If RARuntime.Instance.RAFileExist(sPool) <> 0 Then
                            If FileLen(sPool) = 0 Then
                                Try
                                    Kill(sPool)
                                Catch ex As Exception
                                    Try
                                        'Fehler beim Löschen von leeren Aktennotiz-Dateien mit Schreibschutz
                                        System.IO.File.SetAttributes(sPool, IO.FileAttributes.Normal)
                                        Kill(sPool)
                                    Catch exKill As Exception
                                    End Try
                                End Try
                            End If
                        End If
                        Return True
                    End If


                    If gbAktenDLL_DebugMode Then
                        RARuntime.Instance.RAMsgBoxEx("AktenNr: " & sAktenNr & Chr(13) & vbLf & "Datei: " & sPool & Chr(13) & vbLf & "Modus: Binary", vbInformation Or vbSystemModal, "", "", 0)
                    End If

                    ' The existing file is overwritten, not appended to, using the system's
                    ' default ANSI encoding.
                    Microsoft.VisualBasic.FileIO.FileSystem.WriteAllText(sPool, sText, False, System.Text.Encoding.Default)

                    Return True
                End If
            Catch exi As Exception
                ' The split, path and write steps are all repeated on retry; the tenth failure
                ' shows the message and stack trace and returns False.
                iErr = iErr + 1
                If iErr = 10 Then
                    MsgBox(exi.Message.ToString & vbNewLine & exi.StackTrace.ToString, vbExclamation Or vbSystemModal, "lese_pb")
                    Return False
                Else
                    RARuntime.Instance.RABSleep(500)
                End If
            End Try
        End While
        Return True
    End Function

#End Region

End Class
