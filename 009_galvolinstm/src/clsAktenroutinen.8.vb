' Writes one case file's info record, parties record and master record into fixed-length binary
' files, one set per year, so they can be read back by position. Each function opens its target
' file in a retry loop with shared read/write access, appends blank records up to the sequence
' number, then seeks to (number - 1) × record length and overwrites that record. The records are
' 120, 1464 and 200 bytes long. When both today's year and the file year are after 2020, the file
' names carry the full year, and sub-files get separate "u" files. schreibe_info also calls
' AktenStandSchreiben, and schreibe_beteiligte can move long subject lines into numbered subject
' entries or a SQLite subject store.
Imports System.IO
Imports System.Math
Imports talrevik.central.database.Tier
Imports talrevik.common.Constdec_1
Imports galvolin.common.ramain

Partial Public Class clsAktenroutinen

#Region "Geschlossene files (Info und pb und beteiligte) oder Pool Akten formatieren von v.s. 6.11 für lesen in 7 "
    ''' <summary>
    ''' Writes the 120-byte info record for llfdNummer: an 11-byte account balance, an 11-byte claim
    ''' balance, a 17-byte share field, twenty 4-byte info entries and a closing NUL. Returns True
    ''' only when the record was written and flushed. Returns False when the file cannot be opened,
    ''' when the file status write fails, or when writing throws on the last attempt.
    ''' </summary>
    Private Function schreibe_info(mvarclsakte As clsAkte, llfdNummer As Integer, iJahrgang As Integer, spath As String, yunterakte As Byte) As Boolean

        Dim i As Integer
        Dim mystream As System.IO.FileStream = Nothing
        Dim mybw As IO.BinaryWriter = Nothing
        Dim nbln As Boolean = False
        ' The default name uses the last two digits of the year, so iJahrgang is expected to have
        ' four digits; for example, 2019 gives "info-19".
        Dim filename As String = spath & "info-" & iJahrgang.ToString.Substring(2, 2)
        ' The full year is used only when both today and the file year are after 2020, e.g.
        ' "info-2023". Sub-files go to "infou-2023", and years up to 2020 keep the two-digit name.
        If DateTime.Today.Year > 2020 And iJahrgang > 2020 And (yunterakte > 0 OrElse mvarclsakte.bIsUnterakte) Then
            filename = spath & "infou-" & iJahrgang
        ElseIf DateTime.Today.Year > 2020 And iJahrgang > 2020 Then
            filename = spath & "info-" & iJahrgang
        End If

        ' Makes up to 20 open attempts with 500 ms pauses between them. After the last failure a
        ' dialog offers Retry, which resets the counter for another 20 attempts; any other answer,
        ' or silent mode, returns False.
        While i < 20
            Try
                mystream = New System.IO.FileStream(filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.ReadWrite)
                i = 20
            Catch ex As Exception
                i += 1
                If i < 20 Then
                    Call RARuntime.Instance.RABSleep(500)
                Else
                    If m_silentmode = False Then
                        If MsgBox(ex.ToString & vbCrLf & "Aufrufer:" & My.Application.Info.AssemblyName, MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Critical, "Function schreibe_info Öffnen Filestream") = MsgBoxResult.Retry Then
                            i = 0
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            End Try
        End While
        i = 0
        While i < 20
            Try
                Dim mystring As String = String.Empty
                mybw = New System.IO.BinaryWriter(mystream)
                ' v is the number of the first record past the end of the file. Example: a
                ' 240-byte file holds records 1 and 2, so for llfdNummer 5 records 3 and 4 are
                ' appended as blanks and record 5 is then written at offset 480.
                Dim v As Integer = mystream.Length \ 120 + 1
                For l As Integer = v To llfdNummer - 1
                    mybw.BaseStream.Position = mystream.Length
                    ' A blank record is 39 spaces, 80 bytes of value 235 and one NUL, which
                    ' mirrors the layout below with all info slots empty.
                    mybw.Write(ConvertString_ToByteArray(Space(39), 39))
                    mybw.Write(ConvertString_ToByteArray(New String(Chr(235), 80), 80))
                    mybw.Write(ConvertString_ToByteArray(Nullstring, 1))
                    mybw.Flush()
                Next
                ' Records are addressed by position only, so llfdNummer must be 1 or greater for
                ' the offset to be valid.
                mybw.BaseStream.Position = (llfdNummer - 1) * 120
                With mvarclsakte.clsInfoDatei
                    ' Balances are formatted with two decimals and a dot as separator regardless
                    ' of culture, each in an 11-byte field.
                    mybw.Write(ConvertString_ToByteArray(.curSaldoAktenkonto.ToString("0.00").Replace(",", ".").Trim, 11))
                    mybw.Write(ConvertString_ToByteArray(.curSaldoForderung.ToString("0.00").Replace(",", ".").Trim, 11))

                    Dim slsdatbez As String = String.Empty
                    ' Setting 184, when not blank, selects the share marker. 100 or 50 writes a
                    ' backslash. 200 writes an asterisk followed by each partner's OEM initials,
                    ' padded to one or two characters per mbSachbearbeiterZweistellig, and their
                    ' share. Other values leave the field empty.
                    If RARuntime.Instance.RADat(184).Trim.Length > 0 Then
                        Select Case Val(RARuntime.Instance.RADat(184))
                            Case 100, 50
                                mystring = "\"
                            Case 200
                                mystring = "*"
                                Dim ccnt As Integer = 1
                                If mbSachbearbeiterZweistellig = True Then ccnt = 2
                                For Each saz1 As clsSozietaet In .colSotietätsAnteile
                                    ' Chr(lAnteil) stores the share as a single character code, so
                                    ' each share must fit one character.
                                    slsdatbez &= RARuntime.Instance.RAToOem(saz1.sSachbearbeiterKürzel).PadRight(ccnt) & Chr(saz1.lAnteil)
                                Next
                            Case Else
                                'Leer lassen
                        End Select
                    End If
                    ' The appended NULs fill out the 17-byte field when the marker text is
                    ' shorter.
                    mystring &= slsdatbez & New String(Chr(0), 17)

                    mybw.Write(ConvertString_ToByteArray(mystring, 17))

                    ' File status is written unless the read mode excludes it. A failure returns
                    ' False, and the Finally block still closes the writer and the stream.
                    If (mlLeseArt And raEnumlleseart.RALeseKeinenAktenstand) = 0 Then
                        If AktenStandSchreiben(mvarclsakte, llfdNummer, iJahrgang, yunterakte) = False Then
                            Return False
                        End If
                    End If
                    ' The record has only 20 slots, so the list on the caller's object is trimmed
                    ' by dropping items from its start until the last 20 remain; 23 entries lose
                    ' the first three.
                    If mvarclsakte.clsInfoDatei.colInfoDatei.Count > 20 Then
                        Do While 20 <> mvarclsakte.clsInfoDatei.colInfoDatei.Count
                            mvarclsakte.clsInfoDatei.colInfoDatei.RemoveAt(0)
                        Loop
                    End If
                    For l As Integer = 0 To 19
                        With .colInfoDatei
                            If l < .Count Then
                                With .Item(l)
                                    ' Each slot holds day, month, two-digit year and type as
                                    ' single bytes. The type must be in 0–255, or CByte throws and
                                    ' the attempt counts as failed.
                                    mybw.Write(CByte(.dtInfoDatum.ToString("dd")))
                                    mybw.Write(CByte(.dtInfoDatum.ToString("MM")))
                                    mybw.Write(CByte(.dtInfoDatum.ToString("yy")))
                                    mybw.Write(CByte(.lInfoTyp))
                                End With
                            Else
                                ' Unused slots get 235 in all four bytes, the same fill that a
                                ' blank record uses.
                                mybw.Write(CByte(235))
                                mybw.Write(CByte(235))
                                mybw.Write(CByte(235))
                                mybw.Write(CByte(235))
                            End If
                        End With
                    Next
                    mybw.Write(ConvertString_ToByteArray(vbNullChar, 1))
                End With
                mybw.Flush()
                ' The share field is logged only when setting 260 contains "Sozien".
                If RARuntime.Instance.RADat(260).Contains("Sozien") Then
                    LogDatei("Sozien schreiben:" & llfdNummer.ToString & "/" & iJahrgang.ToString & " " & mystring, LogDateien.Stammdaten, AktionLog.Notanwendbar, StatusLog.test, "")
                End If
                i = 20
                nbln = True
            Catch ex As Exception
                ' Failures after the stream is open count toward the same 20-attempt limit. On the
                ' 20th the exception is shown unless silent mode is on, and the result stays
                ' False.
                i += 1
                If i = 20 Then
                    If m_silentmode = False Then
                        MsgBox(ex.ToString & vbCrLf & "Aufrufer:" & My.Application.Info.AssemblyName, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Information, "Function schreibe_info")
                    End If
                    nbln = False
                Else
                    Call RARuntime.Instance.RABSleep(500)
                End If
            Finally
                ' Runs after every attempt, including the early Return from the file status step.
                mybw.Close()
                mystream.Dispose()
            End Try
        End While
        Return nbln
    End Function
    ''' <summary>
    ''' Writes the 1464-byte parties record: 30 slots of 48 bytes followed by 24 NUL bytes. A slot
    ''' holds the address number, a 4-byte code, contact, a tax/deactivation byte, sub-party, a
    ''' 29-byte subject field, party type, rank and deductible. Returns False if the file cannot be
    ''' opened or if writing keeps failing.
    ''' </summary>
    Private Function schreibe_beteiligte(ByVal mvarclsakte As clsAkte,
                                         ByVal llfdNummer As Integer,
                                         ByVal iJahrgang As Integer,
                                         ByVal spath As String
                                         ) As Boolean

        Dim i As Integer
        Dim mystream As System.IO.FileStream = Nothing
        Dim mybw As IO.BinaryWriter = Nothing
        Dim nbln As Boolean = False
        Dim filename As String
        Dim nBetreffNr As Integer = 0
        Dim nBetreffNrnext As Integer = 0
        Dim nBetreffSuffix As Integer
        Dim sAktennummer As String

        ' When setting 697 contains "O", overlong subject lines go to the SQLite subject store
        ' keyed by the parts of the file number, instead of to numbered subject entries.
        Dim nbWriteSubject As Boolean = RARuntime.Instance.RADat(697).Contains("O")
        Dim nbOpened As Boolean = False
        Dim objSubjFuncs As SubjectFunctionsSQLite = Nothing
        sAktennummer = mvarclsakte.sAktennummer

        If nbWriteSubject Then
            Dim yKennzeichen As Byte = 0
            ' trenneAkte splits the file number into number, next-number and suffix parts. The
            ' next-number part is passed to OpenConnection, and the other two key the stored
            ' lines.
            trenneAkte(sAktennummer, nBetreffNr, nBetreffNrnext, yKennzeichen, False, False)
            nBetreffSuffix = yKennzeichen

            ' The store location is the path before "\pr\". When that equals the workstation's
            ' pool path, an empty string is passed to SubjectFunctionsSQLite instead.
            Dim sPooldir As String = spath
            Dim iakpos As Integer = sPooldir.IndexOf("\pr\", StringComparison.OrdinalIgnoreCase)
            If iakpos >= 0 Then
                sPooldir = sPooldir.Substring(0, iakpos)
            End If
            If sPooldir.Equals(RARuntime.Instance.RAPlatz.sPoolPath, StringComparison.OrdinalIgnoreCase) Then sPooldir = String.Empty
            objSubjFuncs = New SubjectFunctionsSQLite(sPooldir)
            nbOpened = objSubjFuncs.OpenConnection(nBetreffNrnext)
        End If

        ' Unlike the info and pb files, the parties file always uses the full year, e.g.
        ' "bet-2019", and sub-files after 2020 go to "betu-". The year test reads lAktenJahrgang
        ' from the file object rather than iJahrgang.
        filename = spath & "bet-" & iJahrgang.ToString
        If DateTime.Today.Year > 2020 And mvarclsakte.lAktenJahrgang > 2020 And (IsUnterAktenNummer(mvarclsakte.sAktennummer, 0) OrElse mvarclsakte.bIsUnterakte) Then filename = spath & "betu-" & iJahrgang.ToString

        ' Makes ten open attempts with 500 ms pauses. After the tenth failure the exception is
        ' shown without a silent-mode check, and False is returned.
        While i < 10
            Try
                mystream = New System.IO.FileStream(filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.ReadWrite)
                i = 10
            Catch ex As Exception
                i += 1
                If i < 10 Then
                    Call RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "schreibe_beteiligte (stream)")
                    Return False
                End If
            End Try
        End While

        Try
            ' Logs the current record count (file length divided by 1464) together with the target
            ' number. Logging errors are ignored, so they cannot stop the write.
            Dim lsize As Long = mystream.Length \ 1464
            LogDatei(RARuntime.Instance.RAStripPath(filename) & " schreiben " & llfdNummer & " " & lsize, LogDateien.Stammdaten, AktionLog.Neuanlegen, StatusLog.test, Nothing)
        Catch ex As Exception
        End Try

        ' When the read mode includes subject lines, the 29-byte subject field is rewritten.
        ' Otherwise it is skipped, and the bytes already there remain.
        Dim nbleaveBetreffz2 As Boolean = (mlLeseArt And raEnumlleseart.RaLeseBetreff) = raEnumlleseart.RaLeseBetreff
        i = 0
        While i < 10
            Try
                mybw = New IO.BinaryWriter(mystream)
                ' Uses the same extension rule as the info file: records after the last full one,
                ' up to llfdNummer - 1, are appended as 30 blank slots plus the 24-byte tail.
                For l As Integer = (mystream.Length \ 1464 + 1) To llfdNummer - 1
                    mybw.BaseStream.Position = mystream.Length
                    For k As Integer = 0 To 29
                        mybw.Write(ConvertString_ToByteArray(Nullstring, 4))
                        mybw.Write(ConvertString_ToByteArray(Space(4), 4))
                        mybw.Write(ConvertString_ToByteArray(Nullstring, 40))
                    Next
                    mybw.Write(ConvertString_ToByteArray(Nullstring, 24))
                    mybw.Flush()
                Next
                mybw.BaseStream.Position = (llfdNummer - 1) * 1464
                For l As Integer = 0 To 29
                    ' Slots beyond the number of parties are written blank, and only the first 30
                    ' parties fit into the record.
                    If l < mvarclsakte.colAktenbeteiligte.Count Then
                        With mvarclsakte.colAktenbeteiligte(l)
                            ' Nothing values are replaced with empty strings on the party object
                            ' itself, so the byte conversions below never receive Nothing.
                            If .sKennzeichen Is Nothing Then .sKennzeichen = String.Empty
                            LogAktenBeteiligter(mvarclsakte, mvarclsakte.colAktenbeteiligte(l))
                            mybw.Write(.lAdressnummer)
                            mybw.Write(ConvertString_ToByteArray(.sKennzeichen, 4))
                            mybw.Write(ConvertString_ToByteArray(Chr(.lAnsprechpartnerNr), 1))
                            Dim itmp As Byte = .yVorsteuerabzug
                            ' Deactivation is folded into the tax byte by adding 10; a value of 1
                            ' for a deactivated party is stored as 11.
                            If .bDeaktiviert Then itmp += 10
                            mybw.Write(ConvertString_ToByteArray(Chr(itmp), 1))
                            mybw.Write(CShort(.lUnterbeteiligte))

                            Dim nbeteiligteclr As Integer = 29

                            If nbleaveBetreffz2 Then

                                Dim itbez As Integer = 0
                                If .sBetreffzeile1 Is Nothing Then .sBetreffzeile1 = String.Empty
                                If .sBetreffzeile2 Is Nothing Then .sBetreffzeile2 = String.Empty
                                If .sBetreffzeile3 Is Nothing Then .sBetreffzeile3 = String.Empty
                                ' With the subject store in use, the subject number is not read,
                                ' so itbez stays 0 and the long-line branch below decides what
                                ' happens.
                                If Not nbWriteSubject Then
                                    If Not Integer.TryParse(.sBetreffnummer, itbez) Then itbez = 0
                                End If
                                ' An existing subject number rewrites that numbered entry. If the
                                ' number exceeds the maximum kept in setting 112, that maximum is
                                ' raised to it.
                                If itbez > 0 Then
                                    If PutBetreff(itbez, .sBetreffzeile1, .sBetreffzeile2, .sBetreffzeile3) Then
                                        Dim smax As String = String.Empty
                                        If RARuntime.Instance.RADatDollarEx(112, smax) = 0 AndAlso itbez > CInt(Val(smax)) Then
                                            RARuntime.Instance.RAWriteDatDollar(112, itbez)
                                        End If
                                    End If
                                Else
                                    itbez = 0
                                    If (.sBetreffzeile1.Length > 29 Or .sBetreffzeile2.Length > 0 Or .sBetreffzeile3.Length > 0) Then
                                        If nbWriteSubject Then
                                            If nbOpened Then
                                                objSubjFuncs.WriteSubjectLines(nBetreffNr, nBetreffSuffix, .lBeteiligtenArt, .lRangfolge, .lUnterbeteiligte, sAktennummer, 0, .sBetreffzeile1, .sBetreffzeile2, .sBetreffzeile3)
                                                .sBetreffzeile1 = String.Empty
                                            End If
                                        Else

                                            If FreiBetreffNr_ermitteln(itbez) Then
                                                PutBetreff(itbez, .sBetreffzeile1, .sBetreffzeile2, .sBetreffzeile3)
                                            End If
                                        End If
                                    ElseIf (.sBetreffzeile1.Length = 0 AndAlso .sBetreffzeile2.Length = 0 AndAlso .sBetreffzeile3.Length = 0) Then
                                        If nbWriteSubject Then
                                            If nbOpened Then
                                                objSubjFuncs.DeleteSubjectLines(nBetreffNr, nBetreffSuffix, .lBeteiligtenArt, .lRangfolge, .lUnterbeteiligte)
                                            End If
                                        End If
                                    End If
                                End If
                                If itbez > 0 Then .sBetreffzeile1 = "#" & itbez
                                mybw.Write(ConvertString_ToByteArray(.sBetreffzeile1, nbeteiligteclr))
                            Else
                                ' Skips past the 29-byte subject field without writing it.
                                mybw.Seek(nbeteiligteclr, SeekOrigin.Current)
                            End If
                            mybw.Write(ConvertString_ToByteArray(Chr(.lBeteiligtenArt), 1))
                            mybw.Write(CShort(.lRangfolge))
                            ' CShort rounds to the nearest whole number, with halves going to
                            ' even, before Fix is applied. So 3.7 is stored as 4 in this two-byte
                            ' field.
                            Dim ivalint As Short = Fix(CShort(.dSelbstbeteiligung))
                            mybw.Write(ConvertString_ToByteArray(RARuntime.Instance.RAMakeStringFromInteger(ivalint) & Nullstring, 2))

                            ' Str always uses a dot, and the text is split at that dot. The
                            ' resulting text must convert to 0–255 for the one-byte field,
                            ' otherwise CByte throws and the attempt fails.
                            Dim sval As String = Str(.dSelbstbeteiligung)
                            RARuntime.Instance.RASplitABC(sval, sval, ".")
                            Dim btval As Byte = 0
                            If sval.Length > 0 Then
                                btval = CByte(sval)
                            End If

                            mybw.Write(ConvertString_ToByteArray(Chr(btval), 1))
                            mybw.Write(ConvertString_ToByteArray(Nullstring, 1))
                        End With
                    Else
                        mybw.Write(ConvertString_ToByteArray(Nullstring, 4))
                        mybw.Write(ConvertString_ToByteArray(Space(4), 4))
                        mybw.Write(ConvertString_ToByteArray(Nullstring, 40))
                    End If
                Next
                ' The 24-byte tail completes the record: 30 × 48 + 24 = 1464 bytes.
                mybw.Write(ConvertString_ToByteArray(Nullstring, 24))
                mybw.Flush()
                i = 10
                nbln = True
            Catch ex As Exception
                i += 1
                If i < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "schreibe_Beteiligte (binwriter)")
                    Return False
                End If
            Finally
                mybw.Close()
                mystream.Dispose()
            End Try
        End While
        ' The subject store connection is closed only if it was opened.
        If nbWriteSubject Then
            If nbOpened Then objSubjFuncs.CloseConnection()
        End If
        Return nbln
    End Function
    ''' <summary>
    ''' Writes the 200-byte master record, framed by byte 253 at both ends. It holds the
    ''' description, value, currency, archive date, retention and flags, remark, fee key, clerk,
    ''' status fields, cover data, type and attribute byte.
    ''' </summary>
    Private Function schreibe_pb(mvarclsakte As clsAkte, llfdNummer As Integer, iJahrgang As Integer, spath As String) As Boolean

        Dim i As Integer
        Dim mystream As System.IO.FileStream = Nothing
        Dim mybw As IO.BinaryWriter = Nothing
        Dim nbln As Boolean = False
        Dim filename As String

        While i < 10
            Try
                ' Uses the same naming rule as the info file: a two-digit year by default, or
                ' "pb-"/"pbu-" with the full year when both today and the year are after 2020. The
                ' name is recomputed on each open attempt.
                filename = spath & "pb-" & iJahrgang.ToString.Substring(2, 2)
                If DateTime.Today.Year > 2020 And iJahrgang > 2020 And (IsUnterAktenNummer(mvarclsakte.sAktennummer, 0) Or mvarclsakte.bIsUnterakte) Then
                    filename = spath & "pbu-" & iJahrgang
                Else
                    If DateTime.Today.Year > 2020 And iJahrgang > 2020 Then
                        filename = spath & "pb-" & iJahrgang
                    End If
                End If
                mystream = New System.IO.FileStream(filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.ReadWrite)
                i = 10
            Catch ex As Exception
                i += 1
                If i < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "schreibe_pb (stream)")
                    Return False
                End If
            End Try
        End While

        i = 0
        While i < 10
            Dim j As Integer = 0
            Try

                mybw = New IO.BinaryWriter(mystream)
                With mybw
                    ' Unlike the other two files, this range starts at the record count itself, so
                    ' the target record is also pre-filled. Example: for a 400-byte file and
                    ' llfdNummer 5, records 3 to 5 are appended, then record 5 is overwritten at
                    ' offset 800. A file already holding 5 records gets nothing appended.
                    For l As Integer = mystream.Length \ 200 To llfdNummer - 1
                        .BaseStream.Position = mystream.Length
                        ' A blank record is 253, 189 spaces, NUL, space, two NULs, space, four
                        ' NULs and 253, which totals 200 bytes.
                        .Write(ConvertString_ToByteArray(Chr(253), 1))
                        .Write(ConvertString_ToByteArray(Space(189), 189))
                        .Write(ConvertString_ToByteArray(Nullstring, 1))
                        .Write(ConvertString_ToByteArray(Space(1), 1))
                        .Write(ConvertString_ToByteArray(Nullstring, 2))
                        .Write(ConvertString_ToByteArray(Space(1), 1))
                        .Write(ConvertString_ToByteArray(Nullstring, 4))
                        .Write(ConvertString_ToByteArray(Chr(253), 1))
                        .Flush()
                    Next
                    .BaseStream.Position = (llfdNummer - 1) * 200
                    .Write(ConvertString_ToByteArray(Chr(253), 1))
                    ' Character &H80 is replaced with Chr(3) before OEM conversion; the remark
                    ' below gets the same treatment.
                    .Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktenlangbezeichnung.Replace(Chr(&H80), Chr(3))), 50))
                    ' Str gives a dot separator, which is turned into a comma for the 12-byte
                    ' value field.
                    .Write(ConvertString_ToByteArray(Str(mvarclsakte.cGegenstandswert).Trim.Replace(".", ","), 12))
                    .Write(ConvertString_ToByteArray(Chr(2) & mvarclsakte.sWaehrung & Chr(9), 5))
                    ' After this byte, the archive date follows as a four-byte whole day count
                    ' from ToOADate, with the time of day dropped by Floor.
                    .Write(CByte(2))

                    'Neue Felder
                    .Write(CInt(Math.Floor(mvarclsakte.dtEAkteArchivierung.ToOADate)))

                    ' lAufbewahrungsfrist and lPruefungGwG are each stored as a single byte via
                    ' ToByte_SetZeroIfOutOfRange.
                    Dim nbyte As Byte = ToByte_SetZeroIfOutOfRange(mvarclsakte.lAufbewahrungsfrist)

                    .Write(nbyte)
                    If mvarclsakte.bLoeschschutz Then
                        .Write(ConvertString_ToByteArray(Chr(1), 1))
                    Else
                        .Write(ConvertString_ToByteArray(vbNullChar, 1))
                    End If
                    nbyte = ToByte_SetZeroIfOutOfRange(mvarclsakte.lPruefungGwG)
                    .Write(nbyte)

                    ' The fields so far take 1+50+12+5+1+4+3 = 76 bytes. This 19-byte space filler
                    ' brings the offset to 95, where the 53-byte remark starts.
                    .Write(ConvertString_ToByteArray(Space(32), 19))
                    .Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktenBemerkung.Replace(Chr(&H80), Chr(3))), 53))
                    .Write(ConvertString_ToByteArray(Space(28), 28))
                    .Write(ConvertString_ToByteArray(mvarclsakte.sHonorarschlüssel, 2))

                    .Write(ConvertString_ToByteArray(RARuntime.Instance.RAToOem(mvarclsakte.sAktensachbearbeiter), 2))

                    .Write(ConvertString_ToByteArray(mvarclsakte.sMandatsstatus, 1))
                    .Write(ConvertString_ToByteArray(mvarclsakte.sInsolvensverfahrensstatus, 1))
                    ' The 8-byte cover field takes characters 26–30 of the short description,
                    ' padded to 30 so short values give spaces. Chr(1), the cover flag byte and a
                    ' NUL follow.
                    Dim sRsv As String = (mvarclsakte.sAktenkurzbezeichnung & Space(30)).Substring(0, 30).Substring(25, 5) & Chr(1)
                    Dim sDeckung As String = Chr(0)
                    If (mvarclsakte.bRSVDeckungszusage = True) Then
                        sDeckung = Chr(1)
                    End If
                    sRsv &= sDeckung & Chr(0)

                    .Write(ConvertString_ToByteArray(sRsv, 8))
                    .Write(ConvertString_ToByteArray(Chr(mvarclsakte.lAktenTyp), 1))

                    'Attribute-Byte setzen
                    j = 7
                    ' The attribute byte starts at 7. A web file adds 16 and a fee agreement adds
                    ' 128, so both together give 151.
                    If mvarclsakte.bWebAkte Then j = j Or 16
                    If mvarclsakte.bHonorarVereinbarung = True Then j = j Or 128
                    .Write(ConvertString_ToByteArray(Chr(j), 1))
                    If mvarclsakte.bAkteAusDatenImport Then
                        .Write(ConvertString_ToByteArray(Chr(1), 1))
                    Else
                        .Write(ConvertString_ToByteArray(vbNullChar, 1))
                    End If

                    .Write(ConvertString_ToByteArray(Nullstring, 1))
                    .Write(ConvertString_ToByteArray(mvarclsakte.sGerichtsstand, 1))
                    .Write(ConvertString_ToByteArray("0", 1))
                    ' The procedure status gets a NUL appended and takes 3 bytes, ending at offset
                    ' 199 before the closing 253.
                    .Write(ConvertString_ToByteArray(mvarclsakte.sVerfahrensstatus & Nullstring, 3))
                    .Write(ConvertString_ToByteArray(Chr(253), 1))
                    .Flush()
                End With
                i = 10
                nbln = True
            Catch ex As Exception
                ' As in the parties writer, the tenth failure shows the exception and returns
                ' False, while Finally closes the writer and the stream.
                i += 1
                If i < 10 Then
                    RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "schreibe_pb (binwriter)")
                    Return False
                End If
            Finally
                mybw.Close()
                mystream.Dispose()
            End Try
        End While
        Return nbln
    End Function
#End Region
End Class
