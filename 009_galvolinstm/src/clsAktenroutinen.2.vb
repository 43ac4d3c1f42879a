' Reads a case file into a clsAkte, either from SQL Server or from the fixed-length "pr" record
' files under the pool's PR directory. getakte_net chooses the source, holds a named record lock
' while reading, and releases it on every return path. For file-based reads it calls lese_pr for
' the base record, then lese_pb, and then, according to the bit flags in the read mode, the
' participants, follow-ups, notes and info. lese_pr decodes one 160-byte record field by field,
' retrying on I/O errors. The second getakte_net overload only switches the instance-wide lock
' flag around a call to the first.
Imports Selvolio.Common.Utilities.AssemblyResolver
Imports SELVOLIO.EBrief.ACHelper
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports rm.dbtier
Imports rm.VB.Shared
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Enthält die Klasse, die alle Aktendaten verwaltet
''' </summary>
Partial Public Class clsAktenroutinen



    ''' <summary>
    ''' Liest die Akte in das Objekt und liest auch im Hintergrund noch die Zielakte, wenn die Verwaltungsakte angegeben wurde.
    ''' </summary>
    ''' <param name="sAktennummer"></param>
    ''' <param name="lleseart"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getakte_net(ByVal sAktennummer As String, Optional ByVal lleseart As raEnumlleseart = raEnumlleseart.RaAlleDatenLesen, Optional bMitMeldung As Boolean = True) As clsAkte
        Dim i As Integer
        Dim llfd As Integer
        Dim iJahr As Integer
        Dim iunter As Byte
        Dim clsakte As clsAkte
        Dim sPath As String = String.Empty
        Dim clsSperre As SperrenClass = Nothing
        Dim sSperreName As String = String.Empty

        ' Every early exit returns this object. Callers detect a failed read by an empty
        ' sAktennummer, not by Nothing.
        clsakte = New clsAkte
        ' When gSonderJura is off and the participant-model conversion stage is not reached,
        ' nothing is read and an empty object is returned. The message appears only if the data
        ' directory still exists.
        If gSonderJura = False Then
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Beteiligungsmodell) = False Then
                If Directory.Exists(RARuntime.Instance.RAPlatz.sDatPath) = True Then
                    MsgBox("Das Lesen der Akte ist nicht möglich, da noch mit der alten Beteiligtenverwaltung gearbeitet wird.", MsgBoxStyle.Critical)
                End If
                Return clsakte
            End If
        End If
        ' These instance flags are reset on each call. mbHauptAkteStattUnterAkte becomes True
        ' further down whenever a requested sub-file is missing and the main file is read instead,
        ' so callers can inspect it after the call.
        _IstUnterakte = False
        mbHauptAkteStattUnterAkte = False
        If mbDebug Then MsgBox("Getakte: " & sAktennummer)
        ' Fills llfd, iJahr and iunter from the requested number. The file-based path below works
        ' only with these three values.
        trenneAkte(sAktennummer, llfd, iJahr, iunter, False, bMitMeldung)


        ' Stored on the instance so that the helper routines can see the read mode of the current
        ' call.
        mlLeseArt = lleseart
        If mbDebug Then MsgBox("sAlternativerpath: " & msAlternativerPool)

        ' The alternative pool takes priority over the workstation's pool. For example, a pool of
        ' "D:\Pool" yields "D:\Pool\PR\". The trailing separator matters because lese_pr appends
        ' file names directly.
        If Not String.IsNullOrEmpty(msAlternativerPool) Then
            sPath = System.IO.Path.Combine(msAlternativerPool, "PR\")
        Else
            sPath = System.IO.Path.Combine(RAPLATZ.sPoolPath, "PR\")
        End If

        ' The lock name drops slashes and dashes, so "123/24-2" locks "A123242". Each failed
        ' attempt waits 50 ms. After 21 failures the user is asked; Retry starts another round,
        ' and any other answer leaves the loop and the read continues without the lock being held.
        If Not AktenDLL_KeinenDatensatzLock Then
            clsSperre = New SperrenClass
            clsSperre.bMitEigenemUnterverzeichnis = True
            sSperreName = "A" & sAktennummer.Replace("/", "").Replace("-", "")
            clsSperre.sAlternativerText = "Die Akte: " & sAktennummer & " ist von Benutzer: " & rabenutzer.sName & " gesperrt."
            While clsSperre.Sperren(sSperreName) = False
                i = i + 1
                RARuntime.Instance.RABSleep(50)
                If i > 20 Then
                    If MsgBox(clsSperre.SperrInfoLesen(sSperreName), MsgBoxStyle.OkCancel + MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Information") = MsgBoxResult.Retry Then
                        i = 0
                    Else
                        Exit While
                    End If
                End If
            End While
        End If
        ' With case data on SQL Server and no temporary switch-off, the whole read is delegated to
        ' aktenSql. Everything after this block is the file-based path only.
        If (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.AktenDatenAufSqlServer)) And (m_bAkten_Auf_SQL_Temporär_abgeschaltet = False) Then
            clsakte = aktenSql.getAkte_sql(sAktennummer, lleseart)

            ' A dash marks a sub-file. If SQL returns no number for it, the number is cut at the
            ' dash ("123/24-2" becomes "123/24") and the main file is read instead.
            If (sAktennummer.Contains("-")) AndAlso (clsakte.sAktennummer.Length = 0) Then
                If bMitMeldung Then MsgBox("Unterakte ist nicht angelegt. Verwende die Hauptakte.", MsgBoxStyle.Information)
                mbHauptAkteStattUnterAkte = True
                sAktennummer = StringExtensions.RASubString(sAktennummer, 0, sAktennummer.IndexOf("-"))
                clsakte = aktenSql.getAkte_sql(sAktennummer, lleseart)
            End If

            ' The lock is released right after the SQL read, before the checks on the result.
            If clsSperre IsNot Nothing Then
                clsSperre.Entsperren(sSperreName)
            End If
            clsSperre = Nothing
            If mbDebug Then
                MsgBox("GetakteSQL: " & sAktennummer)
            End If

            ' The read mode is recorded on the result so later code knows which parts were filled.
            ' VertrauensstellungenPruefen runs before every return except the "not created"
            ' branch.
            clsakte.lWieWurdeAkteGelesen = lleseart
            VertrauensstellungenPruefen(clsakte)
            Return clsakte
        End If
        ' From here on only the file-based read runs.
        clsakte.lWieWurdeAkteGelesen = lleseart


        ' A trailing "~" marks a sub-file: "123/24~" becomes "123/24" with bIsUnterakte set. For
        ' years after 2020 that flag makes lese_pr open the "pru-" file, and it is also passed to
        ' lese_Beteiligte and AktenMemoLesen.
        If sAktennummer.EndsWith("~") Then
            sAktennummer = sAktennummer.TrimEnd("~"c)
            clsakte.bIsUnterakte = True
        End If

        ' Reaching this point means the SQL branch was not taken, so only the temporary switch-off
        ' decides whether the flag is set.
        If (Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.AktenDatenAufSqlServer)) OrElse (m_bAkten_Auf_SQL_Temporär_abgeschaltet) Then
            If (m_bAkten_Auf_SQL_Temporär_abgeschaltet) Then
                clsakte.bAktenAufSQLServerAbgeschaltet = True
            End If
        End If

        ' For a sub number, the record number is looked up. If found, llfd is replaced by the
        ' internal number and the link text uses the year's last two digits, so i1 = 57 with a
        ' year of 2024 gives "57/24". If not found, the main number is rebuilt from llfd and
        ' iJahr, so 123 and 2024 give "123/24". Both need a year with at least four digits.
        If iunter > 0 Then
            If (Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.AktenDatenAufSqlServer)) Or (m_bAkten_Auf_SQL_Temporär_abgeschaltet) Then
                Dim i1 As Integer = LiefereInterneUnterAktenNummer(iJahr, llfd, iunter, sPath)
                If i1 > 0 Then
                    llfd = i1
                    iJahr = SubtractYearOffset(iJahr)
                    clsakte.sUnterAkteZurHauptakte = i1.ToString() & "/" & iJahr.ToString().Substring(2, 2)
                    clsakte.sUnterakte = iunter.ToString()
                Else
                    If bMitMeldung Then MsgBox("Unterakte ist nicht angelegt. Verwende die Hauptakte.", MsgBoxStyle.Information)
                    mbHauptAkteStattUnterAkte = True
                    clsakte.sUnterAkteZurHauptakte = String.Empty
                    clsakte.sUnterakte = String.Empty
                    clsakte.sHauptAkteZurUnterakte = String.Empty
                    sAktennummer = llfd.ToString() + "/" + iJahr.ToString().Substring(2, 2)
                End If
            End If
        Else
            ' Without a sub number, all link fields start empty, so values from an earlier read
            ' cannot leak in.
            clsakte.sUnterAkteZurHauptakte = String.Empty
            clsakte.sUnterakte = String.Empty
            clsakte.sHauptAkteZurUnterakte = String.Empty
        End If

        ' Any exception in the reads below lands in the Catch, which releases the lock and returns
        ' the partly filled object.
        Try
            'lese prndatei
            If mbDebug Then MsgBox("Lese_pr: " & llfd.ToString() & " " & iJahr.ToString() & " " & sPath)

            ' Set before lese_pr because lese_pr checks this number with IsUnterAktenNummer and
            ' shows it in the password dialog.
            clsakte.sAktennummer = sAktennummer
            ' If lese_pr returns False (no record, an init record, a rejected structure or a
            ' failed read), the case file counts as not created.
            If lese_pr(clsakte, llfd, iJahr, sPath) Then
                If mbDebug Then MsgBox("Lese_pb: " & llfd.ToString() & " " & iJahr.ToString() & " " & sPath)
                'einlesen Pbndatei
                If lese_pb(clsakte, llfd, iJahr, sPath) Then
                    With clsakte
                        .lLaufendenummer = llfd
                        .lAktenJahrgang = iJahr
                        ' A new participant collection is created on every read. It stays empty
                        ' when the RALeseKeineBeteiligte bit is set. All read-mode checks test
                        ' single bits with (mode And flag) = flag.
                        .colAktenbeteiligte = New colAktenbeteiligte
                        'die Beteiligten lesen
                        If (lleseart And raEnumlleseart.RALeseKeineBeteiligte) <> raEnumlleseart.RALeseKeineBeteiligte Then
                            If mbDebug Then MsgBox("Lese_Beteiligte: " & llfd.ToString() & " " & iJahr.ToString() & " " & sPath)
                            If lese_Beteiligte(llfd, iJahr, clsakte.colAktenbeteiligte, (lleseart And raEnumlleseart.RaLeseBetreff) = raEnumlleseart.RaLeseBetreff, sPath, clsakte.sUnterakte, clsakte.bIsUnterakte) Then
                                ' Subject lines missing from the participant data are taken from
                                ' the SQLite store. This needs the RaLeseBetreff bit and an "O" in
                                ' setting 697.
                                If ((lleseart And raEnumlleseart.RaLeseBetreff) = raEnumlleseart.RaLeseBetreff) AndAlso RARuntime.Instance.RADat(697).Contains("O") Then

                                    Dim sAktenNummerZumLesen As String = clsakte.sAktennummer
                                    Dim iLfdZumLesen As Integer
                                    Dim iJahrZumLesen As Integer
                                    Dim iUnterZumLesen As Byte

                                    ' For a sub-file, the numbers are split again from the case
                                    ' number as requested. This keeps the original running number
                                    ' and sub number rather than the internal number that replaced
                                    ' llfd above.
                                    If iunter > 0 Then
                                        trenneAkte(sAktenNummerZumLesen, iLfdZumLesen, iJahrZumLesen, iUnterZumLesen, False, bMitMeldung)
                                    Else
                                        iLfdZumLesen = llfd
                                        iJahrZumLesen = iJahr
                                        iUnterZumLesen = iunter
                                    End If

                                    ' The directory is cut just before "\pr\", matched
                                    ' case-insensitively, so "D:\Pool\PR\" becomes "D:\Pool". When
                                    ' the result equals the standard pool path, an empty directory
                                    ' is passed instead.
                                    Dim sDirSQLite As String = sPath

                                    ' Pfad enthält \pr am Ende
                                    Dim idx As Integer = sDirSQLite.IndexOf("\pr\", StringComparison.OrdinalIgnoreCase)
                                    If idx >= 0 Then
                                        sDirSQLite = sDirSQLite.Substring(0, idx)
                                    End If
                                    If sDirSQLite.Equals(RARuntime.Instance.RAPlatz.sPoolPath, StringComparison.OrdinalIgnoreCase) Then sDirSQLite = String.Empty
                                    Dim sf As New SubjectFunctionsSQLite(sDirSQLite)
                                    ' The connection is opened read-only for the year. Only
                                    ' participants whose first subject line is empty are filled.
                                    ' The result is indexed 0 to 2, so three lines are expected.
                                    ' The connection is closed only if it was opened.
                                    If sf.OpenConnection(iJahrZumLesen, SubjectFunctionsSQLite.SQLiteOpenMode.ReadOnly) Then
                                        For Each abt As clsAktenbeteiligter In clsakte.colAktenbeteiligte
                                            If String.IsNullOrEmpty(abt.sBetreffzeile1) Then
                                                Dim Betreff() As String = sf.ReadSubjectLines(iLfdZumLesen, iUnterZumLesen, abt.lBeteiligtenArt, abt.lRangfolge, abt.lUnterbeteiligte)
                                                abt.sBetreffzeile1 = Betreff(0)
                                                abt.sBetreffzeile2 = Betreff(1)
                                                abt.sBetreffzeile3 = Betreff(2)
                                            End If
                                        Next

                                        sf.CloseConnection()
                                    End If
                                End If
                            End If
                        End If
                    End With
                Else
                    ' A failed pb read clears the number so the caller sees a failed read. The
                    ' optional follow-up, Ab, info and note reads below still run.
                    If bMitMeldung Then MsgBox("Kann Datei pb nicht lesen", MsgBoxStyle.Information)
                    clsakte.sAktennummer = String.Empty
                End If
                'ist eine Wiedervorlage bearbeitet worden, dann von wv einlesen
                If (lleseart And raEnumlleseart.RaLeseWV) = raEnumlleseart.RaLeseWV Then
                    'lese prndatei
                    If mbDebug Then MsgBox("Lese_wv: " & llfd.ToString() & " " & iJahr.ToString() & " " & sPath)
                    ' If the follow-up read fails, the method returns at once, releasing the lock
                    ' and skipping the Ab, info and note reads.
                    If Not lese_wv(clsakte, llfd, iJahr, sPath) Then
                        If clsSperre IsNot Nothing Then
                            clsSperre.Entsperren(sSperreName)
                        End If
                        clsSperre = Nothing
                        VertrauensstellungenPruefen(clsakte)
                        Return clsakte
                    End If
                End If
                'online Aufschlag
                If ((lleseart And raEnumlleseart.RALeseOnlineAufschlag) = raEnumlleseart.RALeseOnlineAufschlag) _
                Or ((lleseart And raEnumlleseart.RaLeseAktenNotiz) = raEnumlleseart.RaLeseAktenNotiz _
                Or ((lleseart And raEnumlleseart.RALeseDiktatzeichenErsteller) = raEnumlleseart.RALeseDiktatzeichenErsteller) _
                    Or ((lleseart And raEnumlleseart.RaAlleDatenLesen) = raEnumlleseart.RaAlleDatenLesen)) Then
                    ' lese_Ab runs if any one of the four bits is set, including RaAlleDatenLesen.
                    lese_Ab(clsakte, llfd, iJahr, sPath)
                End If
                'lese Infodatei
                If (lleseart And raEnumlleseart.RaLeseInfo) = raEnumlleseart.RaLeseInfo Then
                    ' A failed info read also ends the method early, and the note is not read.
                    If Not lese_info(clsakte, llfd, iJahr, lleseart, sPath, iunter) Then
                        If clsSperre IsNot Nothing Then
                            clsSperre.Entsperren(sSperreName)
                        End If
                        clsSperre = Nothing
                        VertrauensstellungenPruefen(clsakte)
                        Return clsakte
                    End If
                End If
                'Akten-Notiz
                If (lleseart And raEnumlleseart.RaLeseAktenNotiz) = raEnumlleseart.RaLeseAktenNotiz Then
                    ' The note is read with the final case number and the sub-file flag, after any
                    ' fallback to the main file.
                    clsakte.sAktenNotiz = AktenMemoLesen(clsakte.sAktennummer, llfd, iJahr, sPath, clsakte.bIsUnterakte)
                End If
                ' Normal end of the file-based read: the lock is released and the trust check is
                ' applied.
                If clsSperre IsNot Nothing Then
                    clsSperre.Entsperren(sSperreName)
                End If
                clsSperre = Nothing
                VertrauensstellungenPruefen(clsakte)
                Return clsakte
            Else
                ' A missing record returns an empty number without VertrauensstellungenPruefen,
                ' unlike the other exits.
                clsakte.sAktennummer = String.Empty
                If bMitMeldung Then MsgBox("Akte ist nicht angelegt", MsgBoxStyle.Information)
                If clsSperre IsNot Nothing Then
                    clsSperre.Entsperren(sSperreName)
                End If
                clsSperre = Nothing
                Return clsakte
            End If
        Catch ex As Exception
            ' The message is shown only when bMitMeldung is set. The lock is still released and
            ' the object read so far is returned.
            If bMitMeldung Then MsgBox(ex.Message.ToString + vbNewLine + ex.StackTrace.ToString, MsgBoxStyle.SystemModal + MsgBoxStyle.Question + MsgBoxStyle.Critical, "getakte_net")
            If clsSperre IsNot Nothing Then clsSperre.Entsperren(sSperreName)
            clsSperre = Nothing
            VertrauensstellungenPruefen(clsakte)
            Return clsakte
        End Try

    End Function

    ''' <summary>
    ''' getakte_net with the record lock chosen by the caller (the E-Versand reads with blockierenAktivieren:=False):
    ''' False reads the case file without locking it, as AktenDLL_KeinenDatensatzLock does; the setting is restored.
    ''' </summary>
    Public Function getakte_net(ByVal sAktennummer As String, ByVal lleseart As raEnumlleseart, ByVal blockierenAktivieren As Boolean, Optional bMitMeldung As Boolean = True) As clsAkte
        ' The flag lives on the instance, so it is saved first. blockierenAktivieren = False sets
        ' AktenDLL_KeinenDatensatzLock to True, which skips the SperrenClass loop.
        Dim bOhneLock As Boolean = AktenDLL_KeinenDatensatzLock
        AktenDLL_KeinenDatensatzLock = Not blockierenAktivieren
        Try
            ' Passing bMitMeldung as the third argument selects the first overload, because it
            ' needs no optional parameter filled.
            Return getakte_net(sAktennummer, lleseart, bMitMeldung)
        Finally
            ' Finally restores the previous setting even when the read throws, so later calls lock
            ' as before.
            AktenDLL_KeinenDatensatzLock = bOhneLock
        End Try
    End Function
    ''' <summary>
    ''' Convenience form: splits the number itself, with messages enabled. An empty path falls back
    ''' to the pool's "pr\" directory, with a backslash added to the pool path if needed.
    ''' </summary>
    Private Function lese_pr(ByRef clsAkte As clsAkte, ByVal saktennummer As String, ByVal sPath As String) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim z As Byte
        'in die einzelnen informationen trennen
        trenneAkte(saktennummer, i, j, z, False, True)
        If sPath.Length = 0 Then
            sPath = RARuntime.Instance.RAAddBackSlash(RAPLATZ.sPoolPath) & "pr\"
        End If

        'lese Prnndatei
        Return lese_pr(clsAkte, i, j, sPath)
    End Function

    ''' <summary>
    ''' Holds the stream of the most recent lese_pr attempt. Each attempt assigns a new FileStream,
    ''' and the BinaryReader's Using block closes it.
    ''' </summary>
    Private dd As System.IO.FileStream
    ''' <summary>
    ''' Liest aus dem PR Daten ein
    ''' </summary>
    ''' <param name="clsakte"></param>
    ''' <param name="llfdnummer"></param>
    ''' <param name="vonjahr"></param>
    ''' <param name="spath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function lese_pr(ByRef clsakte As clsAkte, ByVal llfdnummer As Integer, ByVal vonjahr As Integer, ByVal spath As String) As Boolean


        Dim s As String
        Dim s2 As String
        Dim iz As Integer
        Dim bDatumGelesen As Boolean
        Dim dat As Date
        Dim bOK As Boolean
        Dim bInVorsteuerabzugsteht As Boolean
        Dim read As Boolean

        s = String.Empty
        s2 = String.Empty
        bOK = False
        read = True

        ' Record numbers start at 1, and record n begins at (n - 1) * 160. A number of 0 or less
        ' has no record and returns False before any file is touched.
        If llfdnummer <= 0 Then lese_pr = False : Exit Function
        ' An IOException retries every 500 ms. On the tenth failure the user is asked, and Retry
        ' starts the count again. Success and the other errors leave through Return.
        Do
            Try
                With clsakte

                    Dim zeit = Environment.TickCount
                    ' Files up to 2020 use a two-digit suffix, so 2019 gives "pr-19". Later years
                    ' use four digits, giving "pr-2024", or "pru-2024" for sub-files, but only
                    ' once the current year is also after 2020.
                    Dim sDateiName As String = spath & "pr-" & vonjahr.ToString.Substring(2, 2)
                    If DateTime.Today.Year > 2020 And vonjahr > 2020 Then
                        If IsUnterAktenNummer(clsakte.sAktennummer) Or clsakte.bIsUnterakte Then
                            sDateiName = spath & "pru-" & vonjahr
                        Else

                            sDateiName = spath & "pr-" & vonjahr
                        End If
                    End If
                    ' OpenOrCreate creates an empty file if none exists. The length check below
                    ' then fails and False is returned. Sharing read and write lets other users
                    ' keep the file open.
                    dd = New FileStream(sDateiName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using zfile As System.IO.BinaryReader = New BinaryReader(dd, System.Text.Encoding.Default)

                        ' The whole record must fit. For record 3, the file needs at least 480
                        ' bytes and reading starts at offset 320.
                        If dd.Length >= (llfdnummer * 160) Then
                            zfile.BaseStream.Position = (llfdnummer - 1) * 160
                            'anlagedatum
                            s = New String(zfile.ReadChars(4))

                            ' The first 4 bytes hold the creation date. If the P_CLIDDATUM bit is
                            ' set, it is cleared and the rest is taken as an OLE date serial. A
                            ' conversion error is swallowed and the text form is tried instead.
                            Dim idat As Integer = RARuntime.Instance.RAMakeLongFromString(s)

                            If (idat And P_CLIDDATUM) = P_CLIDDATUM Then
                                idat = idat And (Not P_CLIDDATUM)
                                Try
                                    clsakte.dtAnlagedatum = DateTime.FromOADate(idat)
                                    bDatumGelesen = True
                                Catch ex As Exception
                                End Try
                            End If
                            If Not bDatumGelesen Then
                                ' The text form is DDMM in the file's year: "0503" in 2024 gives 5
                                ' March 2024. A day of 0, a month value of 32 or more, or an
                                ' invalid date sets read to False. The whole record is then
                                ' skipped and bOK (False) is returned.
                                If Not (Val(Mid(s, 1, 2)) > 0 And Val(Mid(s, 3, 2)) < 32) Then
                                    read = False
                                End If

                                Try
                                    If read Then clsakte.dtAnlagedatum = DateSerial(vonjahr, CInt(s.Substring(2, 2)), CInt(s.Substring(0, 2)))
                                Catch
                                    read = False
                                End Try
                            End If

                            If read Then
                                'akten kennzeichen
                                .sAktenkennzeichen = System.Text.Encoding.GetEncoding(850).GetString(zfile.ReadBytes(1)).Replace("Ç", "€").ToUpper

                                'akte ist abgelegt
                                .bAkteIstAbgelegt = False

                                'zeigt sVorsteuerabzug an ob Vorsteuerabzug 'J'oder N ist
                                'sAblagenummer enthält Empfangsdatum
                                .sVorsteuerabzug = String.Empty
                                .sAktenkurzbezeichnung = RARuntime.Instance.RAToAnsi(New String(zfile.ReadChars(25))).Replace("Ç", "€")
                                ' A character of code 1 means a binary Int32 filing number
                                ' follows. Otherwise that character and the next four are parsed
                                ' as digits, so "1" and "2345" give 12345. Either way, 4 bytes are
                                ' consumed.
                                .sVorsteuerabzug = New String(zfile.ReadChars(1))
                                Dim sBetznr As String = String.Empty
                                If Asc(.sVorsteuerabzug) = 1 Then
                                    .lAblagenummer = zfile.ReadInt32()
                                Else
                                    s = New String(zfile.ReadChars(4))
                                    sBetznr = s
                                    .lAblagenummer = CInt(Val(.sVorsteuerabzug & s))
                                End If
                                ' The next 1 + 5 characters form a DDMMYY filing date, used only
                                ' when a filing number exists. For example, "150324" yields day
                                ' 15, month 3 and year 24.
                                .sVorsteuerabzug = String.Empty
                                s = New String(zfile.ReadChars(1))
                                If .lAblagenummer > 0 Then
                                    s2 = s
                                End If
                                s = New String(zfile.ReadChars(5))
                                If .lAblagenummer > 0 Then
                                    s2 = s2 & s
                                    If Val(s2) > 0 Then
                                        Try
                                            dat = DateSerial(Integer.Parse(s2.Substring(4, 2)), Integer.Parse(s2.Substring(2, 2)), Integer.Parse(s2.Substring(0, 2)))
                                        Catch ex As Exception
                                            LogDatei("Fehler beim Lesen des Ablagedatums aus pr-Daten " & ex.ToString(), LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler, Nothing)
                                        End Try
                                        ' Dates before 1970 are discarded. For filing numbers of
                                        ' up to 7 digits, characters 7 to 9 of the short date are
                                        ' prefixed. With a dd.MM.yyyy format, 15.03.2024 and 12345
                                        ' give 20212345, so the result depends on the culture's
                                        ' date format.
                                        If (IsDate(dat)) AndAlso Year(dat) >= 1970 Then
                                            .dtAblagedatum = dat
                                            If .lAblagenummer.ToString().Length <= 7 Then
                                                .lAblagenummer = CInt(Mid(dat.ToShortDateString(), 7, 3) & .lAblagenummer.ToString())
                                            End If
                                        Else
                                            .dtAblagedatum = DateTime.MinValue
                                        End If
                                    Else
                                        .dtAblagedatum = DateTime.MinValue
                                    End If

                                    'akte ist abgelegt
                                    .bAkteIstAbgelegt = True
                                Else
                                    ' Appending Chr(0) keeps Asc valid when sBetznr is empty,
                                    ' which happens in the binary branch. Only a leading "*" (code
                                    ' 42) makes the second character's code the minimum time;
                                    ' otherwise it is 0.
                                    If Asc(sBetznr & Chr(0)) = 42 Then
                                        .lMindestZeit = Asc(Mid(sBetznr, 2, 1))
                                    Else
                                        .lMindestZeit = 0
                                    End If

                                    'Prüfe sVorsteuerabzug
                                    .sVorsteuerabzug = .sVorsteuerabzug.ToUpper

                                    If .sVorsteuerabzug = "J" Then
                                        .bVorsteuerAbzug = True
                                    Else
                                        .bVorsteuerAbzug = False
                                    End If
                                End If

                                '16 Byte lesen
                                zfile.ReadBytes(16)

                                'das Sachbearbeiterfeld
                                .sAktensachbearbeiter = System.Text.Encoding.GetEncoding(850).GetString(zfile.ReadBytes(1)).Replace(Chr(3), Chr(128))
                                .lReferat = CInt(Val(New String(zfile.ReadChars(2))))
                                'sIstInitDatensatz = prüft ob der Akten INit Datensatz angelegt werden muß.
                                bInVorsteuerabzugsteht = ((clsakte.sAktenkurzbezeichnung.Trim() = gconstDatenInit) And (clsakte.lReferat = 0))

                                If Not bInVorsteuerabzugsteht Then

                                    ' If the file mark equals _ASCII_002, these 5 bytes replace it
                                    ' when setting 607 contains "A", and it is cleared otherwise.
                                    ' Either way, only the text before the first tab is kept.
                                    s = New String(zfile.ReadChars(5))
                                    '#0 akte
                                    If .sAktenkennzeichen = _ASCII_002 Then
                                        If RARuntime.Instance.RADat(607).Contains("A") Then
                                            .sAktenkennzeichen = s
                                        Else
                                            .sAktenkennzeichen = String.Empty
                                        End If
                                    End If
                                    .sAktenkennzeichen = .sAktenkennzeichen.Split(ControlChars.Tab)(0).Trim()

                                    If .sAktenkennzeichen = "N" Then
                                        .bNotarAkte = True
                                    Else
                                        .bNotarAkte = False
                                    End If
                                    .sAktenArt = .sAktenkennzeichen

                                    '31 byte 'Gegenst-wert   Faktor  akt-part RnVolleingabe einfgebühr rechgebühr
                                    zfile.ReadBytes(5)


                                    ' These 29 bytes follow 5 skipped bytes. A leading backspace
                                    ' means the record is a sub-file pointing to its main file.
                                    ' Otherwise the field may list old-style sub-files and the
                                    ' section.
                                    s = New String(zfile.ReadChars(29))

                                    s2 = s

                                    If s.StartsWith(vbBack) Then
                                        ' A non-sub main file from a year after 1969 that starts
                                        ' with this marker is rejected by returning False.
                                        If (Not IsUnterAktenNummer(clsakte.sAktennummer) And Not clsakte.bIsUnterakte) And (vonjahr > 1969) Then
                                            'Zum Fibunummerverwirrwarr
                                            'In älteren Akten von UWP in Gentoo schaut die Struktur der Akte am Anfang in gleicher Weise aus wie in einer Unterakte in neuerer Version
                                            'Diese Konversion hier ist nur für Akten von Jurastat XE
                                            Return False
                                        End If
                                        'Hauptakte zu Unterakte
                                        s = s.Substring(1)
                                        ' The main file number runs to the next backspace. Without
                                        ' one, trailing NULs and spaces are trimmed:
                                        ' "\b123/24\0\0" gives "123/24".
                                        Dim idx As Integer = s.IndexOf(vbBack)
                                        If idx > 0 Then

                                            s = StringExtensions.RASubString(s, 0, idx)
                                        Else
                                            s = s.TrimEnd(Chr(0), " "c)
                                        End If
                                        .sHauptAkteZurUnterakte = s
                                    Else
                                        'Unterakten
                                        .bUnterAktenAlteStruktur = False
                                        ' The old structure needs a backspace at position 6 and
                                        ' non-blank text in positions 7 to 24. Nine two-character
                                        ' slots at 7, 9, …, 23 each hold a sub-file number, and
                                        ' every nonzero slot adds an entry "number/" plus the
                                        ' adjusted year padded to two characters.
                                        If s.Substring(6, 1) = vbBack And s.Substring(7, 18).Trim().Length > 0 Then

                                            Dim iJahrZur As Integer = SubtractYearOffset(vonjahr)

                                            Dim sWeiter As String = iJahrZur.ToString.PadRight(2)
                                            Dim j As Integer = 7

                                            While j <= 23

                                                Dim isub As Integer = RARuntime.Instance.RAMakeIntegerFromString(s.Substring(j, 2))

                                                If isub > 0 Then
                                                    If .colUnterAkteAlteStruktur Is Nothing Then .colUnterAkteAlteStruktur = New List(Of clsUnterakte)

                                                    Dim cluntera As New clsUnterakte
                                                    cluntera.sAktenNr = isub.ToString() & "/" & sWeiter
                                                    .colUnterAkteAlteStruktur.Add(cluntera)
                                                    .bUnterAktenAlteStruktur = True
                                                End If
                                                j = j + 2
                                            End While

                                        End If

                                        'dezernatfeld 

                                        If InStr(RARuntime.Instance.RADat(642), "F") > 0 Then
                                            ' The section occupies positions 25 to 28 of the
                                            ' field, with NULs removed. It is read only when
                                            ' setting 642 contains "F".
                                            .sDezernat = s.Substring(25, 4).Replace(vbNullChar, "")
                                        End If
                                    End If

                                    'eventuell 10 byte gebühren oder 120 Byte Stundensätzen --> für 7.1
                                    s = System.Text.Encoding.GetEncoding(850).GetString(zfile.ReadBytes(1))
                                    ' A leading backspace means three hourly-rate slots follow,
                                    ' each a 2-character code plus a 4-byte Single. Blank or NUL
                                    ' codes skip their 4 bytes. Both branches consume 29 bytes (1
                                    ' + 3 × 6 + 10, or 1 + 28), so the password field stays at the
                                    ' same offset.
                                    If s.Substring(0, 1) = vbBack Then

                                        'alle Stundensätze lesen
                                        .lstStundensaetze = New List(Of clsAktenStundensaetze)
                                        For i As Integer = 0 To 2
                                            s = New String(zfile.ReadChars(2))
                                            Dim ist As String
                                            ist = s.Trim

                                            If s = Chr(0) & Chr(0) Or ist.Length = 0 Then
                                                s = System.Text.Encoding.GetEncoding(850).GetString(zfile.ReadBytes(4))
                                            Else
                                                .lstStundensaetze.Add(New clsAktenStundensaetze(ist, zfile.ReadSingle()))
                                            End If
                                        Next
                                        'lesen der restlichen 10 Byte 
                                        s = System.Text.Encoding.GetEncoding(850).GetString(zfile.ReadBytes(10))
                                    Else
                                        'lesen der restlichen 28 Byte 
                                        s = System.Text.Encoding.GetEncoding(850).GetString(zfile.ReadBytes(28))
                                    End If
                                    'Passwort
                                    s = System.Text.Encoding.GetEncoding(850).GetString(zfile.ReadBytes(29))

                                    ' The last 29 bytes bring the total read to 157 of the 160. A
                                    ' backspace marker followed by a non-empty value opens frmPWD.
                                    ' OK sets state 3; any other result sets state 4 and resets
                                    ' the creation date to DateTime(0).
                                    If s.Substring(0, 1) = vbBack Then
                                        .sPasswort = s.Substring(1, 28).Replace(vbNullChar, String.Empty).Trim

                                        If .sPasswort.Length > 0 Then

                                            'ist die akte mit einem passwort geschützt
                                            .yAkteMitPasswort = 2

                                            'PASSWORT EINGABEMASKE
                                            Dim dlg As New frmPWD
                                            dlg.sAkte = .sAktennummer
                                            dlg.sPasswort = .sPasswort
                                            dlg.ShowDialog()

                                            If dlg.DialogResult = DialogResult.OK Then
                                                .yAkteMitPasswort = 3
                                            Else
                                                .yAkteMitPasswort = 4
                                                'anlagedatum
                                                .dtAnlagedatum = New DateTime(0)
                                            End If
                                        End If
                                    ElseIf s.StartsWith("@") Then
                                        ' A field starting with "@" is kept as it is, minus
                                        ' _ASCII_000, with state 0. Both forms still return True.
                                        .yAkteMitPasswort = 0
                                        .sPasswort = s.Replace(_ASCII_000, String.Empty)


                                    End If

                                    'ok
                                    Return True
                                End If
                            End If
                        End If
                    End Using
                    ' Reached only when the record is too short or its date is unreadable.
                    Return bOK
                End With
            Catch ioex As IOException
                ' The count persists across loop passes. Only the tenth consecutive I/O failure
                ' prompts the user; earlier ones just wait 500 ms.
                iz = iz + 1
                If iz = 10 Then
                    If MsgBox("Akte: " + clsakte?.sAktennummer + Environment.NewLine + Environment.NewLine + ioex.Message + Environment.NewLine + Environment.NewLine + ioex.ToString(), MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.YesNo + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "lese_pr") = vbRetry Then
                        iz = 0
                        RARuntime.Instance.RABSleep(500)
                    Else
                        Return False
                    End If

                Else
                    RARuntime.Instance.RABSleep(500)
                End If
            Catch uaex As UnauthorizedAccessException

                ' Access errors prompt immediately, without counting. Retry waits and tries again;
                ' any other answer returns False.
                If (MsgBox("Akte: " + clsakte?.sAktennummer + Environment.NewLine + Environment.NewLine + uaex.Message + Environment.NewLine + Environment.NewLine + uaex.ToString(), MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.YesNo + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "lese_pr") = vbRetry) Then
                    iz = 0
                    RARuntime.Instance.RABSleep(500)
                Else
                    Return False
                End If

            Catch e As Exception
                ' Any other exception is shown and ends the read with False, with no retry.
                MsgBox("Akte: " + clsakte?.sAktennummer + Environment.NewLine + Environment.NewLine + e.ToString(), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "lese_pr")
                Return False
            End Try
        Loop While (iz < 10)
        ' Reached only if the loop ends, which the Return statements above normally prevent.
        Return False
    End Function

End Class
