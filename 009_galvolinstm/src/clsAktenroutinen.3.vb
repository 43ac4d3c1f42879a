' Reads fixed-length binary records from per-year pool files and fills a case object, its list of
' parties, their subject lines and an internal sub-case number. The record number (llfdnummer or
' BetreffNr) selects an offset by record size, and each reader walks the record's fields in file
' order, so a field's position depends on every read before it. From 2021, the file name uses the
' four-digit year and, for sub-cases, a "u" suffix; before that it uses the two-digit year.
' lese_Beteiligte calls GetBetreff for parties whose subject field holds a "#" reference. Opening
' or reading is retried up to ten times with 500 ms pauses.
Imports System.IO
Imports System.Text
Imports Selvolio.Central.Ui.Dialogs
Imports galvolin.common
Imports galvolin.common.Contracts.ServicesODB
Imports galvolin.common.contracts
Imports galvolin.scripting
Imports galvolin.stm.Akten_neu
Imports galvolin.stm.Voreinstellungen_neue

Partial Public Class clsAktenroutinen

    ''' <summary>
    ''' Fills clsakte from record llfdnummer of the pb file, 200 bytes per record. It returns True
    ''' only when the file is long enough for that record; a short or newly created empty file
    ''' returns False without retrying.
    ''' </summary>
    Private Function lese_pb(ByRef clsakte As clsAkte, ByVal llfdnummer As Integer, ByVal vonjahr As Integer, ByVal spath As String) As Boolean
        Dim spath_temp As String
        Dim k, zeichen As Integer
        Dim ergebnis As String
        Dim bGefunden As Boolean = False

        For k = 0 To 9
            Try
                ' The default name uses the two-digit year, so vonjahr 2019 gives "pb-19". When
                ' vonjahr is after 2020 (and today is too), 2022 gives "pb-2022", or "pbu-2022" if
                ' the number or the flag marks a sub-case.
                spath_temp = spath & "pb-" & vonjahr.ToString.Substring(2, 2)
                Dim iUaNr As Int32 = 0
                If (System.DateTime.Today.Year > 2020 And vonjahr > 2020) And (IsUnterAktenNummer(clsakte.sAktennummer, iUaNr) Or clsakte.bIsUnterakte = True) Then
                    spath_temp = spath & "pbu-" & vonjahr
                ElseIf System.DateTime.Today.Year > 2020 And vonjahr > 2020 Then
                    spath_temp = spath & "pb-" & vonjahr
                End If
                ' OpenOrCreate means a missing file is created empty and then simply yields no
                ' record.
                Using oFstream As New FileStream(spath_temp, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                    ' Code page 850 is single-byte, so each ReadChars(n) below consumes exactly n
                    ' bytes and keeps the field offsets aligned.
                    Using oBreader As BinaryReader = New BinaryReader(oFstream, System.Text.Encoding.GetEncoding(850))
                        Select Case oFstream.Length
                            Case Is >= (llfdnummer * 200)
                                With oBreader
                                    ' Byte 0 of the record is skipped. The reads that follow cover
                                    ' bytes 1 to 199. For example, llfdnummer 3 starts at 401 and
                                    ' needs a length of at least 600.
                                    .BaseStream.Position = (llfdnummer - 1) * 200 + 1
                                    clsakte.sAktenlangbezeichnung = New String(.ReadChars(50)) ' Aktenlbez
                                    clsakte.sAktenlangbezeichnung = clsakte.sAktenlangbezeichnung.Replace(Chr(3), Chr(128)).Trim
                                    ' Admin-Daten: Kostenmerkmale
                                    ' 1 Box Gegenstandswert
                                    ergebnis = New String(.ReadChars(12))
                                    ' The value is stored with a decimal comma, and Val only
                                    ' accepts a dot, so "1234,50" becomes 1234.5.
                                    clsakte.cGegenstandswert = Val(ergebnis.Replace(",", "."))
                                    ' Archivierung merken
                                    ergebnis = New String(.ReadChars(5))
                                    Dim lDatum As Integer
                                    Dim yAufbew As Byte
                                    ' Only a field that starts with Chr(2) carries data. Its
                                    ' remaining four characters, after the RASplitABC call, become
                                    ' sWaehrung; otherwise sWaehrung is empty.
                                    If ergebnis.StartsWith(Chr(2)) Then
                                        ergebnis = ergebnis.Substring(1)
                                        Call galvolin.common.ramain.RARuntime.Instance.RASplitABC(ergebnis, "", vbTab)
                                    Else
                                        ergebnis = ""
                                    End If
                                    clsakte.sWaehrung = ergebnis
                                    Dim bTypeOk = .ReadByte
                                    lDatum = .ReadInt32
                                    yAufbew = .ReadByte
                                    ' The archiving date (an OLE Automation date) and the
                                    ' retention period are taken only when the marker byte is 2. A
                                    ' date that cannot be converted is logged, but the retention
                                    ' value is still applied.
                                    If bTypeOk = 2 Then
                                        Try
                                            clsakte.dtEAkteArchivierung = System.DateTime.FromOADate(lDatum)
                                        Catch ex As System.Exception
                                            LogDatei("konnte Eakte-Archivierungsdatum nicht bilden aus ausgelesenem Wert: " & lDatum, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler, Nothing)
                                        End Try
                                        clsakte.lAufbewahrungsfrist = yAufbew
                                    End If
                                    clsakte.bLoeschschutz = Asc(New String(.ReadChars(1))) = 1
                                    clsakte.lPruefungGwG = .ReadByte
                                    ' Reserved bytes are read and discarded so that the next field
                                    ' starts at its fixed offset.
                                    .ReadBytes(19)
                                    clsakte.sAktenBemerkung = New String(.ReadChars(53))
                                    clsakte.sAktenBemerkung = clsakte.sAktenBemerkung.Replace(Chr(3), Chr(128)).Trim
                                    .ReadBytes(28)
                                    clsakte.sHonorarschlüssel = New String(.ReadChars(2))
                                    clsakte.sHonorarschlüssel = clsakte.sHonorarschlüssel.Trim
                                    ' The clerk is replaced only when the current value is "*". In
                                    ' every case the two characters are read, so the position
                                    ' stays correct.
                                    If clsakte.sAktensachbearbeiter = "*" Then
                                        clsakte.sAktensachbearbeiter = New String(.ReadChars(2))
                                        clsakte.sAktensachbearbeiter = clsakte.sAktensachbearbeiter.Replace(vbNullChar, String.Empty).Trim
                                    Else
                                        Dim lsachb = New String(.ReadChars(2))
                                    End If
                                    clsakte.sMandatsstatus = New String(.ReadChars(1))
                                    clsakte.sMandatsstatus = clsakte.sMandatsstatus.Replace(vbNullChar, String.Empty)
                                    clsakte.sInsolvensverfahrensstatus = New String(.ReadChars(1))
                                    clsakte.sInsolvensverfahrensstatus = clsakte.sInsolvensverfahrensstatus.Replace(vbNullChar, String.Empty)
                                    Dim aKurz = System.Text.Encoding.GetEncoding(1252).GetString(.ReadBytes(4))
                                    Dim aKurzZusatz = System.Text.Encoding.GetEncoding(1252).GetString(.ReadBytes(2))
                                    Dim aKurz1 = .ReadBytes(2)
                                    ' The stored short name is appended only when the second extra
                                    ' byte equals _ASCII_001. Otherwise the flag byte is cleared,
                                    ' so bRSVDeckungszusage ends up False.
                                    If aKurzZusatz.Substring(1, 1) = _ASCII_001 Then
                                        clsakte.sAktenkurzbezeichnung &= aKurz.Replace(_ASCII_000, " ") & aKurzZusatz.Substring(0, 1).Replace(_ASCII_000, " ")
                                    Else
                                        aKurz1(0) = 0
                                    End If
                                    clsakte.sAktenkurzbezeichnung = clsakte.sAktenkurzbezeichnung.Trim
                                    clsakte.bRSVDeckungszusage = (aKurz1(0) And 1) = 1
                                    clsakte.lAktenTyp = .ReadByte
                                    If Not [Enum].IsDefined(GetType(clsAkte.EnumAktentyp), clsakte.lAktenTyp) Then
                                        '#166 Auslandsgebühren-Berechtigung . Damit wir kein Übertrag in clsAktendaten.lAktenTyp bekommen, wenn dort z.B. 10 steht wegen Ausland
                                        clsakte.lAktenTyp = clsAkte.EnumAktentyp.Nicht_Definiert
                                    End If
                                    ' A type that is still undefined is derived so it never stays
                                    ' Nicht_Definiert. Insolvency status S, G or T gives
                                    ' Insolvensakte, then identifier "N" gives Notarakte, and
                                    ' anything else gives Rechtsanwaltsakte. For example, byte 10
                                    ' with status "G" becomes Insolvensakte.
                                    If clsakte.lAktenTyp = clsAkte.EnumAktentyp.Nicht_Definiert Then
                                        Select Case clsakte.sInsolvensverfahrensstatus
                                            Case "S", "G", "T"
                                                clsakte.lAktenTyp = clsAkte.EnumAktentyp.Insolvensakte
                                        End Select
                                        If clsakte.lAktenTyp = clsAkte.EnumAktentyp.Nicht_Definiert AndAlso clsakte.sAktenkennzeichen = "N" Then
                                            clsakte.lAktenTyp = clsAkte.EnumAktentyp.Notarakte
                                        End If
                                        If clsakte.lAktenTyp = clsAkte.EnumAktentyp.Nicht_Definiert AndAlso clsakte.sAktenkennzeichen <> "N" Then
                                            clsakte.lAktenTyp = clsAkte.EnumAktentyp.Rechtsanwaltsakte
                                        End If
                                    End If
                                    ergebnis = New String(.ReadChars(1))
                                    ' Appending a null char keeps Asc from failing when ReadChars
                                    ' returns nothing at the end of the stream; the result is then
                                    ' 0.
                                    zeichen = Asc(ergebnis & vbNullChar)
                                    clsakte.bWebAkte = (zeichen And 16) = 16 'BITTE NICHT VERWENDEN
                                    clsakte.bHonorarVereinbarung = (zeichen And 128) = 128
                                    clsakte.bAkteAusDatenImport = Asc(New String(.ReadChars(1))) = 1
                                    .ReadBytes(1)
                                    clsakte.sGerichtsstand = New String(.ReadChars(1))
                                    .ReadBytes(1) ' nach #Gerichtsstand gibt es noch ein Leerzeichen
                                    clsakte.sVerfahrensstatus = New String(.ReadChars(3))
                                    clsakte.sVerfahrensstatus = clsakte.sVerfahrensstatus.Replace(vbNullChar, "")
                                    .ReadBytes(1)
                                    ' Any non-empty fee key forces bHonorarVereinbarung to True,
                                    ' whatever bit 128 said.
                                    If Len(clsakte.sHonorarschlüssel) > 0 Then
                                        If clsakte.bHonorarVereinbarung = False Then clsakte.bHonorarVereinbarung = True
                                    End If
                                    bGefunden = True
                                End With
                            Case Else
                        End Select
                    End Using
                End Using
                Return bGefunden
            Catch ex As Exception
                ' Each failure waits 500 ms and tries again. The tenth failure returns False
                ' without a message.
                If k = 9 Then
                    Return False
                End If
                galvolin.common.ramain.RARuntime.Instance.RABSleep(500)
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Appends to colBeteiligte the parties in record llfdnummer of the bet file. Each record is
    ''' 1464 bytes and holds 30 slots of 48 bytes, so 1440 bytes are read and the last 24 are not.
    ''' </summary>
    Private Function lese_Beteiligte(ByVal llfdnummer As Integer, ByVal vonjahr As Integer, ByVal colBeteiligte As colAktenbeteiligte, ByVal bBetrefflesen As Boolean, ByVal spath As String, sUnterakte As String, bIsUnterakte As Boolean) As Boolean
        Dim k As Integer
        Dim spath_temp As String
        Dim aktenbet As clsAktenbeteiligter
        Dim kk As Integer
        Dim j As Integer
        Dim baktenbetzeile As Byte
        Dim baktenbetart As Byte
        Dim enkreihe As Short
        Dim ybetfunktion As Byte
        Dim baktenbetrangfolge As Short
        Dim bk As String
        Dim bl As String
        Dim ba As String
        Dim ySelbstbeteiligungCent As Byte

        For k = 0 To 9
            Try
                ' Unlike pb, this file always uses the four-digit year, for example "bet-2019".
                ' After 2020, a non-empty sUnterakte or the sub-case flag switches to "betu-".
                spath_temp = spath & "bet-" & vonjahr.ToString
                If (System.DateTime.Today.Year > 2020 And vonjahr > 2020) AndAlso (String.IsNullOrEmpty(sUnterakte) = False OrElse bIsUnterakte = True) Then
                    spath_temp = spath & "betu-" & vonjahr
                End If
                Using oFstream As New FileStream(spath_temp, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using oBreader As New BinaryReader(oFstream)
                        ' A record beyond the end of the file returns False with nothing added.
                        If oFstream.Length >= llfdnummer * 1464 Then
                            oBreader.BaseStream.Position = (llfdnummer - 1) * 1464
                            For kk = 0 To 29
                                j = oBreader.ReadInt32
                                bk = System.Text.Encoding.GetEncoding(0).GetString(oBreader.ReadBytes(4))
                                baktenbetzeile = oBreader.ReadByte
                                baktenbetart = oBreader.ReadByte
                                enkreihe = oBreader.ReadInt16
                                bl = System.Text.Encoding.GetEncoding(0).GetString(oBreader.ReadBytes(29))
                                ybetfunktion = oBreader.ReadByte
                                baktenbetrangfolge = oBreader.ReadInt16
                                ba = System.Text.Encoding.GetEncoding(0).GetString(oBreader.ReadBytes(2))
                                ySelbstbeteiligungCent = oBreader.ReadByte
                                ' Reads and drops the slot's last byte so that the next slot
                                ' starts 48 bytes later.
                                System.Text.Encoding.GetEncoding(850).GetString(oBreader.ReadBytes(1))

                                ' Only slots with a positive address number and a non-zero
                                ' function are kept. Empty slots are skipped.
                                If j > 0 And ybetfunktion <> 0 Then
                                    aktenbet = New clsAktenbeteiligter()
                                    aktenbet.lAdressnummer = j
                                    aktenbet.lAnsprechpartnerNr = baktenbetzeile
                                    aktenbet.lBeteiligtenArt = ybetfunktion
                                    aktenbet.lRangfolge = baktenbetrangfolge
                                    aktenbet.sKennzeichen = bk.Trim
                                    aktenbet.sBetreffzeile1 = String.Empty
                                    aktenbet.sBetreffzeile2 = String.Empty
                                    aktenbet.sBetreffzeile3 = String.Empty

                                    If bBetrefflesen = True Then
                                        If bl.Substring(0, 1) = "#" AndAlso galvolin.common.ramain.RARuntime.Instance.RADat(697).Contains("O") = False Then
                                            aktenbet.sBetreffnummer = bl.Substring(1).Trim
                                            Dim aBetreffZeilen(2) As String 'Array für die 3 Betreffzeilen
                                            ' If the lookup fails, all three lines keep the empty
                                            ' strings set above.
                                            If GetBetreff(CInt(aktenbet.sBetreffnummer), aBetreffZeilen) Then
                                                aktenbet.sBetreffzeile1 = aBetreffZeilen(0).Trim
                                                aktenbet.sBetreffzeile2 = aBetreffZeilen(1).Trim
                                                aktenbet.sBetreffzeile3 = aBetreffZeilen(2).Trim
                                            End If
                                        Else
                                            aktenbet.sBetreffnummer = String.Empty
                                            aktenbet.sBetreffzeile1 = Trim(bl)
                                        End If
                                    End If
                                    aktenbet.lUnterbeteiligte = enkreihe
                                    ' The type byte packs two values. The units digit is the
                                    ' input-tax setting, and any value above 9 also marks the
                                    ' party as deactivated. For example, 12 gives a setting of 2
                                    ' and deactivated.
                                    aktenbet.yVorsteuerabzug = CByte(baktenbetart Mod 10)
                                    If baktenbetart > 9 Then
                                        aktenbet.bDeaktiviert = True
                                    End If
                                    ' The whole amount comes from the two-byte field, and the cent
                                    ' byte adds hundredths. For example, "15" with 50 cents gives
                                    ' 15.5.
                                    aktenbet.dSelbstbeteiligung = galvolin.common.ramain.RARuntime.Instance.RAMakeIntegerFromString(ba)
                                    If ySelbstbeteiligungCent > 0 Then
                                        aktenbet.dSelbstbeteiligung = aktenbet.dSelbstbeteiligung + 0.01 * ySelbstbeteiligungCent
                                    End If
                                    colBeteiligte.Add(aktenbet)
                                End If
                            Next
                            lese_Beteiligte = True
                        Else
                            lese_Beteiligte = False
                        End If
                        ' Exit For after a finished read, whether found or not, ends the retry
                        ' loop and disposes the reader and stream.
                        Exit For
                    End Using
                End Using
            Catch ex As Exception
                '!versuch nochmal
                If k = 9 Then
                    ' Only after the tenth failed attempt is the error shown in a modal box, and
                    ' the function returns False.
                    MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal + MsgBoxStyle.Question, "lese_Beteiligte")
                    lese_Beteiligte = False
                    Exit Function
                End If
                galvolin.common.ramain.RARuntime.Instance.RABSleep(500)
            End Try
        Next
    End Function

    ''' <summary>
    ''' Fills betreff(0) to betreff(2) with the three subject lines of entry BetreffNr, so the
    ''' caller must pass an array of at least three elements. A number of zero or less skips
    ''' everything and returns the default False.
    ''' </summary>
    Private Function GetBetreff(ByVal BetreffNr As Integer, ByRef betreff() As String) As Boolean
        Dim k As Integer
        Dim aDateiname As String = String.Empty

        If BetreffNr > 0 Then
            Dim sAPoolPath = modmain_adressen.RAPLATZ.sPoolPath
            ' A non-empty alternative pool overrides the standard pool path.
            If msAlternativerPool IsNot Nothing Then
                If msAlternativerPool.Length > 0 Then
                    sAPoolPath = msAlternativerPool
                End If
            End If

            ' ErmitteleBetreffdatei supplies the file name through aDateiname. Its return value
            ' replaces BetreffNr as the record index within that file.
            BetreffNr = ErmitteleBetreffdatei(BetreffNr, aDateiname)

            For k = 0 To 9
                Try
                    Using oFstream As New FileStream(galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(sAPoolPath) & aDateiname, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                        Using oBreader As BinaryReader = New BinaryReader(oFstream)
                            If oFstream.Length >= (BetreffNr - 1) * 227 Then
                                ' Records are 227 bytes. Three 75-byte lines in code page 850 are
                                ' read, and the last two bytes are not used.
                                oBreader.BaseStream.Position = (BetreffNr - 1) * 227
                                betreff(0) = System.Text.Encoding.GetEncoding(850).GetString(oBreader.ReadBytes(75)).Replace(Chr(3), Chr(128))
                                betreff(1) = System.Text.Encoding.GetEncoding(850).GetString(oBreader.ReadBytes(75)).Replace(Chr(3), Chr(128))
                                betreff(2) = System.Text.Encoding.GetEncoding(850).GetString(oBreader.ReadBytes(75)).Replace(Chr(3), Chr(128))
                                GetBetreff = True
                            Else
                                GetBetreff = False
                            End If
                            ' A completed attempt ends the retry loop. Only after ten failures is
                            ' a message shown and False returned.
                            Exit For
                        End Using
                    End Using
                Catch ex As Exception
                    If k = 9 Then
                        MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "getbetreff")
                        GetBetreff = False
                        Exit Function
                    End If
                    galvolin.common.ramain.RARuntime.Instance.RABSleep(500)
                End Try
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns the internal sub-case number in the form "number/yy". Once the AKTEN_2021 conversion
    ''' level is reached and SQL storage is not temporarily switched off, the answer comes from
    ''' aktenSql instead of the files.
    ''' </summary>
    Public Function LiefereInterneUnterAktenNummer(sAktennummer As String) As String
        Dim lJahr As Integer
        Dim lFortlfd As Integer
        Dim yUak As Byte
        Dim sPath As String = String.Empty
        If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.AKTEN_2021) _
            And bAkten_Auf_SQL_Temporär_abgeschaltet = False Then

            Return aktenSql.liefereInterneUnteraktennummerFibu(sAktennummer)
        End If
        ' Splits the case number into running number, year and sub-case index, which together
        ' select the pr file, the record and the slot.
        trenneAkte(sAktennummer, lFortlfd, lJahr, yUak, False, True)
        If msAlternativerPool.Length > 0 Then
            sPath = msAlternativerPool
        Else
            sPath = modmain_adressen.RAPLATZ.sPoolPath
        End If
        sPath &= "\pr\"
        ' For example, if the file slot holds 7 and SubtractYearOffset returns 2023, the result is
        ' "7/23". If nothing is found, the number part is "0".
        Return LiefereInterneUnterAktenNummer(lJahr, lFortlfd, yUak, sPath).ToString & "/" & modMain_akten.SubtractYearOffset(lJahr).ToString.Substring(2, 2)
    End Function

    ''' <summary>
    ''' Reads a two-digit sub-case number from record llfdNummer of the pr file, where each record
    ''' is 160 bytes. It returns 0 when the record is missing or not marked.
    ''' </summary>
    Private Function LiefereInterneUnterAktenNummer(ByVal ijahrgang As Integer, ByVal llfdNummer As Integer, ByVal yunterakte As Byte, ByVal spath As String) As Integer
        Dim ubuffer As String = String.Empty
        Dim u As Integer = 0
        Dim k As Integer
        Dim spath_temp As String
        For k = 0 To 9
            Try
                spath_temp = spath & "pr-" & ijahrgang.ToString.Substring(2, 2)
                If System.DateTime.Today.Year > 2020 And ijahrgang > 2020 Then
                    spath_temp = spath & "pr-" & ijahrgang
                End If
                Using oFstream As New FileStream(spath_temp, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using oBreader As BinaryReader = New BinaryReader(oFstream, System.Text.Encoding.Default)
                        oBreader.BaseStream.Position = 0
                        If oFstream.Length >= llfdNummer * 160 Then
                            ' The 29-character block starts at byte 70 of the record.
                            oBreader.BaseStream.Position = (llfdNummer - 1) * 160 + 70
                            ubuffer = New String(oBreader.ReadChars(29))
                            ' Character 6 must be Chr(8) and characters 7 to 24 must not be blank.
                            ' Only then is the slot for yunterakte read, two characters at
                            ' position 5 + 2·yunterakte as RASubString counts. For example,
                            ' yunterakte 3 gives position 11.
                            If ubuffer.Substring(6, 1) = Chr(8) And ubuffer.Substring(7, 18).Trim.Length > 0 Then
                                u = galvolin.common.ramain.RARuntime.Instance.RAMakeIntegerFromString(galvolin.common.ramain.RARuntime.Instance.RASubString(ubuffer, 5 + yunterakte * 2, 2))
                            End If
                        End If
                    End Using
                End Using
                Return u
            Catch ex As Exception
                ' Unlike the other readers, this catch does not retry. The first exception shows a
                ' message and returns 0, so the loop runs only once.
                MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "ermittleUANummer")
                Return 0
            End Try
        Next
    End Function

End Class
