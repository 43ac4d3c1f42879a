' Maintains and searches plain-text name index files that map party names to case numbers, kept
' under the NamM (client) and NamG (opponent) folders of the pool directory. The two writers split
' a case designation into its client and opponent parts with TeileGegnerMandant, format each part
' as one index line with ErstelleNamGNamMZeile and append it to a file named by
' ErstelleDateiNamen, retrying the whole attempt up to ten times. The reader picks a file with
' DateinameFürNam, scans its lines for the search text, decodes the case number from each hit and
' loads that case to fill a colNamSuche list. When conversion stage 16 is reached and
' m_bAkten_Auf_SQL_Temporär_abgeschaltet is False, the writers return True without touching any
' file and the reader defers to the SQL search. msAlternativerPool, when non-empty, replaces
' RAPLATZ.sPoolPath as the base folder for reads and writes.
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Partial Public Class clsAktenroutinen

#Region "Properties"


#End Region

    ''' <summary>
    ''' Convenience overload that always writes to disk (Write = True) and discards the ByRef file
    ''' name and entry outputs.
    ''' </summary>
    Public Function AkteInIndexdateienSchreiben(AktenNr As String, Akte As clsAkte, Optional AktenKurzbezeichnung As String = "") As Boolean
        Return AkteInIndexdateienSchreiben(AktenNr, Akte, AktenKurzbezeichnung, True, "", "", "", "")
    End Function

    ''' <summary>
    ''' With Write = False nothing is appended; instead each built line and its bare lowercased file
    ''' name (without pool folder) are returned through the ByRef parameters, so a caller can write
    ''' them itself. Returns False only after the tenth failed attempt.
    ''' </summary>
    Public Function AkteInIndexdateienSchreiben(ByVal sAktenNr As String, ByVal clsAkte As clsAkte, Optional ByVal msAktenkurzbezeichnung As String = "", Optional Write As Boolean = True, Optional ByRef ClientIndexFileName As String = "", Optional ByRef ClientIndexFileEntry As String = "", Optional ByRef OpponentIndexFileName As String = "", Optional ByRef OpponentIndexFileEntry As String = "") As Boolean

        Dim sK2DNamM As String = String.Empty
        Dim sK2DNamG As String = String.Empty

        Dim iCountError As Integer
        Dim objBet As clsAktenbeteiligter

        Dim sGegner As String = String.Empty
        Dim sMandant As String = String.Empty
        Dim sAktenBezeichnung As String = String.Empty
        Dim sZeile As String = String.Empty
        Dim sDatei As String = String.Empty

        Dim sPool As String


        ' In SQL mode the index files are no longer used, so the call counts as success without
        ' writing anything.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(16) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
            Return True
        End If
        ' iCountError counts failed attempts; success sets it to 10 to leave the loop, and a
        ' failure on the tenth attempt (iCountError already 9) returns False.
        While iCountError < 10
            Try
                ' Namenskürzel -#
                sAktenBezeichnung = clsAkte.sAktenkurzbezeichnung.Trim().Replace(Chr(0), String.Empty).Replace("ß", "SS")
                ' This copy keeps a trailing " -digit" suffix and becomes the fifth column; any
                ' "|" is removed because "|" separates that column in the written line.
                Dim Aktenkurzbezeichnung As String = sAktenBezeichnung

                If InStr(Aktenkurzbezeichnung, "|") > 0 Then
                    Aktenkurzbezeichnung = Replace(Aktenkurzbezeichnung, "|", String.Empty)
                End If

                ' Like " -#" matches a space, a hyphen and exactly one digit, so "MEIER -2"
                ' becomes "MEIER" while "MEIER -12" is kept as it is.
                If Right(sAktenBezeichnung, 3) Like " -#" Then sAktenBezeichnung = Left$(sAktenBezeichnung, Len(sAktenBezeichnung) - 3)

                msAktenkurzbezeichnung = msAktenkurzbezeichnung.Trim().Replace("ß", "SS")
                ' Skipped for case numbers containing "-" and when mbFastnamMnamG is True. The
                ' passed short designation takes precedence over the one read from the case;
                ' colons are stripped before the call, and the parameter is then cleared.
                If mbFastnamMnamG = False And InStr(sAktenNr, "-") = 0 Then
                    If msAktenkurzbezeichnung.Length > 0 Then
                        AktenDLL_LöscheNamMNamG(sAktenNr, msAktenkurzbezeichnung.Replace(":", String.Empty))
                    Else
                        AktenDLL_LöscheNamMNamG(sAktenNr, sAktenBezeichnung.Replace(":", String.Empty))
                    End If
                    msAktenkurzbezeichnung = String.Empty
                End If

                ' sGegner and sMandant are filled from the cleaned designation; either may come
                ' back empty, which skips its whole block below.
                Call TeileGegnerMandant(sAktenBezeichnung, sGegner, sMandant)

                ' Same pool choice as in the reader, so written and searched files resolve to the
                ' same folder.
                If msAlternativerPool.Length > 0 Then
                    sPool = msAlternativerPool
                Else
                    sPool = RAPLATZ.sPoolPath
                End If
                sPool = RARuntime.Instance.RAAddBackSlash(sPool)

                ' ------------------------------------------------------------------------------------------------------
                ' ------------------------------- Aktenbearbeiter (Klient / Mandant) -----------------------------------
                ' ------------------------------------------------------------------------------------------------------
                If sMandant.Length > 0 Then
                    ' The returned line already ends in vbNewLine, which is why each extra column
                    ' below first strips it and then appends it again.
                    sZeile = ErstelleNamGNamMZeile(sAktenNr, sMandant)

                    ' Zusätzliche (4. Spalte) enthält das referenzierte Objekt -> Adresse
                    sK2DNamM = String.Empty
                    ' Collects the address numbers of every participant of kind Mandant with a
                    ' positive address number, comma separated, e.g. addresses 17 and 42 give
                    ' "17,42".
                    For Each objBet In clsAkte.colAktenbeteiligte
                        If objBet.lAdressnummer > 0 And objBet.lBeteiligtenArt = RABeteiligtenArt.Mandant Then
                            If Len(sK2DNamM) > 0 Then
                                sK2DNamM = sK2DNamM & ","
                            End If
                            sK2DNamM = sK2DNamM & CStr(objBet.lAdressnummer)
                        End If
                    Next

                    ' The address list is appended only when at least one address was found,
                    ' introduced by Chr(255); the reader cuts the line at Chr(255) and at "|"
                    ' before parsing the case number.
                    If Len(sK2DNamM) > 0 Then
                        sZeile = sZeile.Replace(vbNewLine, "") & Chr(255) & sK2DNamM & vbNewLine
                    End If

                    ' Zusätzliche (5. Spalte) enthält die KurzBez von Vollmachtgeber (Mandant)
                    sZeile = sZeile.Replace(vbNewLine, "") & "|" & Aktenkurzbezeichnung & vbNewLine

                    ' Client
                    sDatei = ErstelleDateiNamen(sMandant)
                    ' An empty file name from ErstelleDateiNamen silently skips this party.
                    If sDatei.Length > 0 Then

                        If (Write) Then

                            sDatei = sPool & "NamM\" & sDatei

                            If gbAktenDLL_DebugMode Then
                                MsgBox("Datei: " & sDatei & vbCr & "Modus: Append | Eintrag->" & sZeile, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "Datei öffnen")
                            End If

                            ' Appends rather than rewrites, so the file accumulates one line per
                            ' call.
                            FileIO.FileSystem.WriteAllText(sDatei, sZeile, True, System.Text.Encoding.Default)

                        Else

                            ' Only the bare file name is returned here; the pool and NamM folder
                            ' are prefixed only in the write branch.
                            ClientIndexFileEntry = sZeile
                            ClientIndexFileName = sDatei.ToLower()

                        End If

                    End If

                End If

                ' ------------------------------------------------------------------------------------------------------
                ' ------------------------------------------ Gegner ----------------------------------------------------
                ' ------------------------------------------------------------------------------------------------------
                If sGegner.Length = 1 AndAlso sGegner = "=" Then
                    ' An opponent part of exactly "=" means the opponent is the client, so the
                    ' client's name is indexed in the NamG folder as well.
                    sGegner = sMandant
                End If
                If sGegner.Length > 0 Then
                    sZeile = ErstelleNamGNamMZeile(sAktenNr, sGegner)
                    sDatei = ErstelleDateiNamen(sGegner)

                    ' Zusätzliche (4. Spalte) enthält das referenzierte Objekt -> Adresse
                    sK2DNamG = String.Empty
                    ' Same address collection as for the client, but for participants of kind
                    ' Gegner.
                    For Each objBet In clsAkte.colAktenbeteiligte
                        If objBet.lAdressnummer > 0 And objBet.lBeteiligtenArt = RABeteiligtenArt.Gegner Then
                            If Len(sK2DNamG) > 0 Then
                                sK2DNamG = sK2DNamG & ","
                            End If
                            sK2DNamG = sK2DNamG & CStr(objBet.lAdressnummer)
                        End If
                    Next

                    If Len(sK2DNamG) > 0 Then
                        sZeile = sZeile.Replace(vbNewLine, "") & Chr(255) & sK2DNamG & vbNewLine
                    End If

                    ' Zusätzliche (5. Spalte) enthält die KurzBez von Vollmachtgeber (Client)
                    sZeile = sZeile.Replace(vbNewLine, "") & "|" & Aktenkurzbezeichnung & vbNewLine

                    ' The file name was computed before the line was built; an empty name again
                    ' skips this party.
                    If sDatei.Length > 0 Then
                        If (Write) Then
                            sDatei = sPool & "NamG\" & sDatei

                            If gbAktenDLL_DebugMode Then
                                MsgBox("Datei: " & sDatei & vbCr & "Modus: Append | Eintrag->" & sZeile, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "Datei öffnen")
                            End If

                            FileIO.FileSystem.WriteAllText(sDatei, sZeile, True, System.Text.Encoding.Default)
                        Else
                            OpponentIndexFileEntry = sZeile
                            OpponentIndexFileName = sDatei.ToLower()
                        End If
                    End If
                End If

                ' Reaching this line means both parties were handled, so the loop ends and True is
                ' returned.
                iCountError = 10
            Catch ex As Exception
                ' Each retry sleeps 100 ms and starts again from the top of the Try block. The
                ' final message names the file last in use, if any, together with the case, client
                ' and opponent.
                If iCountError >= 9 Then
                    Dim sError As String = ex.Message
                    If Len(sDatei) > 0 Then
                        sError = sError & vbCr & "Datei: " & sDatei
                    End If
                    sError = sError & vbCr & "Akte: " & sAktenNr & ", " & clsAkte.sAktenkurzbezeichnung & vbCr & "Mandant: " & sMandant & vbCr & "Gegner: " & sGegner
                    MsgBox(sError, MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, "Fehler in Funktion: Schreibe_Nam_MG")
                    Return False
                Else
                    iCountError = iCountError + 1
                    'Wait ein paar m/s
                    RARuntime.Instance.RABSleep(100)
                End If
            End Try
        End While

        Return True
    End Function
    ''' <summary>
    ''' Variant that takes the designation as a string and writes only the plain line from
    ''' ErstelleNamGNamMZeile: no address column, no short-designation column and no Write = False
    ''' mode. Retry, pool choice and SQL short-circuit match AkteInIndexdateienSchreiben.
    ''' </summary>
    Public Function AKTENDLL_Schreibe_Nam_MG(ByVal sAktenNr As String, ByVal sAktenBezeichnung As String, Optional ByVal msAktenkurzbezeichnung As String = "") As Boolean

        Dim iCountError As Integer

        Dim sGegner As String = String.Empty
        Dim sMandant As String = String.Empty
        Dim sZeile As String = String.Empty
        Dim sDatei As String = String.Empty

        Dim sPool As String


        If RARuntime.Instance.RAbWelcherKonvertierungsStand(16) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
            Return True
        End If
        While iCountError < 10
            Try
                ' Namenskürzel -#
                sAktenBezeichnung = sAktenBezeichnung.Trim().Replace(Chr(0), String.Empty).Replace("ß", "SS")
                ' Same " -digit" stripping as above, applied here directly to the passed
                ' designation.
                If Right(sAktenBezeichnung, 3) Like " -#" Then sAktenBezeichnung = Left$(sAktenBezeichnung, Len(sAktenBezeichnung) - 3)

                msAktenkurzbezeichnung = msAktenkurzbezeichnung.Trim().Replace("ß", "SS")
                ' Same conditional call as in the other writer, with the passed short designation
                ' taking precedence over the cleaned designation.
                If mbFastnamMnamG = False And InStr(sAktenNr, "-") = 0 Then
                    If msAktenkurzbezeichnung.Length > 0 Then
                        AktenDLL_LöscheNamMNamG(sAktenNr, msAktenkurzbezeichnung.Replace(":", String.Empty))
                    Else
                        AktenDLL_LöscheNamMNamG(sAktenNr, sAktenBezeichnung.Replace(":", String.Empty))
                    End If
                    msAktenkurzbezeichnung = String.Empty
                End If

                Call TeileGegnerMandant(sAktenBezeichnung, sGegner, sMandant)

                If msAlternativerPool.Length > 0 Then
                    sPool = msAlternativerPool
                Else
                    sPool = RAPLATZ.sPoolPath
                End If
                sPool = RARuntime.Instance.RAAddBackSlash(sPool)

                ' ------------------------------------------------------------------------------------------------------
                ' ------------------------------- Aktenbearbeiter (Klient / Mandant) -----------------------------------
                ' ------------------------------------------------------------------------------------------------------
                If sMandant.Length > 0 Then
                    sZeile = ErstelleNamGNamMZeile(sAktenNr, sMandant)

                    ' Client
                    sDatei = ErstelleDateiNamen(sMandant)
                    If sDatei.Length > 0 Then
                        sDatei = sPool & "NamM\" & sDatei

                        If gbAktenDLL_DebugMode Then
                            MsgBox("Datei: " & sDatei & vbCr & "Modus: Append | Eintrag->" & sZeile, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "Datei öffnen")
                        End If

                        ' The line is appended unchanged, ending in vbNewLine.
                        FileIO.FileSystem.WriteAllText(sDatei, sZeile, True, System.Text.Encoding.Default)
                    End If

                End If

                ' ------------------------------------------------------------------------------------------------------
                ' ------------------------------------------ Gegner ----------------------------------------------------
                ' ------------------------------------------------------------------------------------------------------
                If sGegner.Length = 1 AndAlso sGegner = "=" Then
                    sGegner = sMandant
                End If
                If sGegner.Length > 0 Then
                    sZeile = ErstelleNamGNamMZeile(sAktenNr, sGegner)
                    sDatei = ErstelleDateiNamen(sGegner)

                    If sDatei.Length > 0 Then
                        sDatei = sPool & "NamG\" & sDatei

                        If gbAktenDLL_DebugMode Then
                            MsgBox("Datei: " & sDatei & vbCr & "Modus: Append | Eintrag->" & sZeile, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, "Datei öffnen")
                        End If

                        FileIO.FileSystem.WriteAllText(sDatei, sZeile, True, System.Text.Encoding.Default)
                    End If
                End If

                iCountError = 10
            Catch ex As Exception
                ' Same ten-attempt rule as above, with the message showing the passed designation.
                If iCountError >= 9 Then
                    Dim sError As String = ex.Message
                    If Len(sDatei) > 0 Then
                        sError = sError & vbCr & "Datei: " & sDatei
                    End If
                    sError = sError & vbCr & "Akte: " & sAktenNr & ", " & sAktenBezeichnung & vbCr & "Mandant: " & sMandant & vbCr & "Gegner: " & sGegner
                    MsgBox(sError, MsgBoxStyle.Exclamation + MsgBoxStyle.SystemModal, "Fehler in Funktion: Schreibe_Nam_MG")
                    Return False
                Else
                    iCountError = iCountError + 1
                    'Wait ein paar m/s
                    RARuntime.Instance.RABSleep(100)
                End If
            End Try
        End While

        Return True
    End Function
    ''' <summary>
    ''' Builds one index line: the name in upper case and OEM code page, "*", one character encoding
    ''' the last two digits of the case number, the leading number and an optional "-" suffix, ended
    ''' by vbNewLine. Returns an empty string after showing any error.
    ''' </summary>
    Public Function ErstelleNamGNamMZeile(Aktennr As String, Name As String) As String

        '// Erstelle eine Zeile für Nam_G / Nam_M ausgehend für Name
        Try
            Dim A As Integer
            Dim Zusatz As String = String.Empty
            ' Zusatz receives the part split off at "-"; a non-empty part is written back with its
            ' "-" so the reader can split it again.
            Call RARuntime.Instance.RASplitABC(Aktennr, Zusatz, "-")

            If Zusatz.Length > 0 Then
                Zusatz = "-" + Zusatz
            End If

            ' Val reads only the leading digits, e.g. "123/24" gives 24 here and 123 in the return
            ' line. Values below 70 are shifted by gconstMaxAkten_kostenlos before Chr turns them
            ' into a single character; the reader undoes the shift when the character code is
            ' below 70.
            A = CInt(Val(Microsoft.VisualBasic.Right(Aktennr, 2)))
            If A < 70 Then
                A = A + gconstMaxAkten_kostenlos
            End If

            ' When this mode is on, the reader strips the same characters from the search text, so
            ' both sides compare the same form.
            If G.IsCaseFileSearch_WithoutSpecialCharsMod_Active() Then
                Name = G.RemoveSpecialCharsForSearch(Name)
            End If

            ' Upper case and OEM conversion must match the reader, which converts its search text
            ' the same way before searching.
            Return RARuntime.Instance.RAToOem(UCase$(Name)) + "*" + Chr(A) + CStr(Val(Aktennr)) + Zusatz + vbNewLine
        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation, "Fehler bei ErstelleNamGNamMZeile")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Fills colAkten with the cases whose index lines match sSuchText. "*g" in the text selects
    ''' the opponent folder; otherwise the client folder is searched. Returns True once a pass had a
    ''' non-empty file name and search text, even if the file is missing or nothing matched;
    ''' otherwise returns the initial False.
    ''' </summary>
    Public Function AktenDLL_LeseNamDateien(sSuchText As String, ByRef colAkten As colNamSuche, Optional ByRef bMitAbgelegtenAkten As Boolean = False) As Boolean

        Dim bWeiterLesen As Boolean = True
        Dim bGelesen As Boolean = False
        Dim sDatei As String
        Dim sPool As String
        Dim sErg As String = String.Empty
        Dim sAktenNr As String
        Dim sKurz As String = String.Empty
        Dim sNamder As String
        Dim sZusatz As String = String.Empty
        Dim Aktenkurzbezeichnung As String = String.Empty

        ' Hier werden die idx dateien (nam_g/nam_m etc) in eine Suchliste kopiert..
        Dim objGefundeneAkte As clsGefundeneAkte
        Dim lPos, lEnd, iAkte, lFort, lReferat As Integer
        Dim bByte As Boolean
        Dim iCountError As Integer

        Dim bGefunden As Boolean = False

        AktenDLL_LeseNamDateien = False

        ' The caller's collection is always replaced, so results never mix with an earlier search.
        colAkten = New colNamSuche

        ' In SQL mode the search result comes from aktenSql, and only the trust-relationship check
        ' below is applied to it.
        If RARuntime.Instance.RAbWelcherKonvertierungsStand(16) And Not m_bAkten_Auf_SQL_Temporär_abgeschaltet Then
            bGefunden = aktenSql.LeseNamDateien_SQL(sSuchText, colAkten, bMitAbgelegtenAkten)

            If colAkten.Count > 0 Then
                For Each dr As clsGefundeneAkte In colAkten
                    ' Vertrauensstellungen prüfen
                    Dim akte As New clsAkte With {.sAktennummer = dr.sAktenNr}
                    akte.sAktenkurzbezeichnung_1 = dr.sAktenkurzbezeichnung
                    akte.sAktenlangbezeichnung_1 = dr.sAktenlangbezeichnung
                    VertrauensstellungenPruefen(akte)
                    ' Only when a trust relationship exists and the current user lacks the
                    ' Aktendaten permission are the result fields overwritten with the checked
                    ' values.
                    If akte.Vertrauensstellung.Vorhanden = True AndAlso Not akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten Then
                        ' Kurzbezeichnung entfernen
                        dr.sAktenkurzbezeichnung = akte.sAktenkurzbezeichnung_1
                        ' Akten-Langbezeichnung entfernen
                        dr.sAktenlangbezeichnung = akte.sAktenlangbezeichnung_1
                        ' Zeile bereinigen
                        Dim aZeile As String() = dr.sZeile.Split(_ASCII_009.ToCharArray()(0))
                        If aZeile.GetUpperBound(0) > 4 Then
                            aZeile(0) = dr.sAktenkurzbezeichnung
                            aZeile(5) = dr.sAktenlangbezeichnung
                            dr.sZeile = String.Join(_ASCII_009, aZeile)
                        End If
                    End If

                Next
            End If

            Return bGefunden
        End If

        ' RADat(645) containing "C" routes the whole search to LeseNamDateien_ADRREL.
        If InStr(RARuntime.Instance.RADat(645), "C") > 0 Then Return LeseNamDateien_ADRREL(sSuchText, colAkten, bMitAbgelegtenAkten)

        ' bByte is False when RADat(656) contains "R"; the search is then anchored to line starts
        ' by prefixing vbNewLine to the file text and to the search text.
        If InStr(RARuntime.Instance.RADat(656), "R") = 0 Then
            bByte = True
        Else
            bByte = False
        End If

        sSuchText = Trim$(LCase$(sSuchText))

        ' "*g" selects the nam g folder; all other "*" are then dropped and "ß" becomes "ss",
        ' matching the "SS" the writers store.
        If InStr(sSuchText, "*g") > 0 Then
            sSuchText = Replace(sSuchText, "*g", String.Empty)
            sNamder = "g"
        Else
            sNamder = "m"
        End If

        sSuchText = Replace(sSuchText, "*", String.Empty)
        sSuchText = Replace(sSuchText, "ß", "ss")

        Dim k As Integer = InStr(sSuchText, "ä")
        Dim o As Integer = InStr(sSuchText, "ö")
        Dim u As Integer = InStr(sSuchText, "ü")

        ' If the text starts with ä, ö or ü, a second spelling with ae, oe or ue is kept, e.g.
        ' "äpfel" gives "aepfel", and searched in a second pass via Retry.
        If k = 1 Or o = 1 Or u = 1 Then
            Aktenkurzbezeichnung = sSuchText
            If k = 1 Then
                Aktenkurzbezeichnung = "ae" & Strings.Mid(Aktenkurzbezeichnung, 2)
            ElseIf o = 1 Then
                Aktenkurzbezeichnung = "oe" & Strings.Mid(Aktenkurzbezeichnung, 2)
            ElseIf u = 1 Then
                Aktenkurzbezeichnung = "ue" & Strings.Mid(Aktenkurzbezeichnung, 2)
            End If
        Else
            Aktenkurzbezeichnung = String.Empty
        End If

Retry:
        ' The file is derived from the search text itself, so each spelling may select a different
        ' file.
        sDatei = DateinameFürNam(sSuchText, sSuchText)

        If sDatei.Length > 0 And sSuchText.Length > 0 Then
            If msAlternativerPool.Length > 0 Then
                sPool = msAlternativerPool
            Else
                sPool = RAPLATZ.sPoolPath
            End If
            ' The folder is "nam" plus "g" or "m" under the chosen pool.
            sPool = RARuntime.Instance.RAAddBackSlash(sPool) & "nam" & sNamder
            sDatei = RARuntime.Instance.RAAddBackSlash(sPool) & sDatei

            If RARuntime.Instance.RAFileExist(sDatei) Then
                iCountError = 0
                sErg = String.Empty
                ' Up to ten read attempts 100 ms apart; after the tenth failure a message is shown
                ' and sErg stays empty, so nothing is found in this file.
                While (True)
                    Try
                        sErg = FileIO.FileSystem.ReadAllText(sDatei, System.Text.Encoding.Default)
                    Catch e As Exception
                        iCountError = iCountError + 1
                        If iCountError < 10 Then
                            RARuntime.Instance.RABSleep(100)
                        Else
                            MsgBox("Fehler  beim Öffnen der Datei " + sDatei, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Funktion: AktenDLL_LeseNamDateien")
                            Exit While
                        End If
                        Continue While
                    End Try
                    Exit While
                End While

                If (lReferat = 0) AndAlso sErg.Length > 0 Then
                    ' Prefixing vbNewLine lets the first line of the file match the
                    ' newline-anchored search text.
                    If bByte = False Then
                        sErg = vbNewLine + sErg
                    End If


                    sSuchText = UCase$(sSuchText)
                    k = InStr(sSuchText, "Ä")
                    o = InStr(sSuchText, "Ö")
                    u = InStr(sSuchText, "Ü")
                    ' An umlaut after the first character produces a second spelling. VB Replace
                    ' with start 2 returns the text from position 2 on, so the first character is
                    ' put back: "MÄRZ" gives "M" & "AERZ" = "MAERZ".
                    If k > 1 Or o > 1 Or u > 1 Then
                        sKurz = sSuchText
                        If k > 1 Then
                            sKurz = Strings.Left(sKurz, 1) & Replace(sKurz, "Ä", "AE", 2)
                        End If
                        If o > 1 Then
                            sKurz = Left$(sKurz, 1) & Replace(sKurz, "Ö", "OE", 2)
                        End If
                        If u > 1 Then
                            sKurz = Left$(sKurz, 1) & Replace(sKurz, "Ü", "UE", 2)
                        End If
                    Else
                        sKurz = String.Empty
                    End If

                    ' Runs once for the search text and once more for sKurz when it is set.
                    While (True)
                        If G.IsCaseFileSearch_WithoutSpecialCharsMod_Active() Then
                            sSuchText = G.RemoveSpecialCharsForSearch(sSuchText)
                        End If

                        ' Conversion must follow the writer's UCase plus OEM form, or no line
                        ' matches.
                        If bByte = False Then sSuchText = vbNewLine + sSuchText
                        sSuchText = RARuntime.Instance.RAToOem(sSuchText)
                        lPos = 1
                        Do
                            ' InStr gives a prefix match on the name, so "MUE" also finds
                            ' "MUELLER*"; without the vbNewLine prefix a match can start anywhere
                            ' in a line.
                            lPos = InStr(lPos, sErg, sSuchText)
                            If lPos <= 0 Then Exit Do

                            ' Skips the two characters of vbNewLine so lPos points at the start of
                            ' the matched line.
                            If bByte = False Then lPos = lPos + 2
                            lFort = InStr(lPos, sErg, "*")

                            ' A "*" beyond the end of the current line belongs to another line, so
                            ' the hit is ignored.
                            lEnd = InStr(lPos, sErg, vbNewLine)
                            If lEnd > 0 Then
                                ' Ist der Punkt hinter dem Ende...
                                If lFort > lEnd Then lFort = 0
                            End If


                            If lFort > 0 Then
                                ' Appending Chr(0) keeps Asc from getting an empty string when "*"
                                ' is the last character. Codes below 70 get 32 added, e.g. Chr(56)
                                ' gives 88 and Chr(90) stays 90.
                                iAkte = Asc(Mid$(sErg, lFort + 1, 1) + Chr(0))
                                If iAkte < 70 Then iAkte = iAkte + 32
                                ' Moves past "*" and the encoded character to the first digit of
                                ' the number.
                                lFort = lFort + 2


                                If lEnd > 0 Then
                                    sAktenNr = Mid$(sErg, lFort, lEnd - lFort)
                                Else
                                    sAktenNr = Mid$(sErg, lFort)
                                End If

                                ' Cuts off the address column after Chr(255) and the
                                ' short-designation column after "|", then splits off the "-"
                                ' suffix.
                                RARuntime.Instance.RASplitABC(sAktenNr, String.Empty, Chr(255))
                                RARuntime.Instance.RASplitABC(sAktenNr, String.Empty, "|")

                                RARuntime.Instance.RASplitABC(sAktenNr, sZusatz, "-")

                                ' Rebuilds the number with a two-digit suffix, e.g. "123" and 90
                                ' give "123/90", or "123/90-" plus the suffix when one exists.
                                sAktenNr = sAktenNr & "/" & Right$("0" & CStr(iAkte), 2)

                                If Len(sZusatz) > 0 Then sAktenNr = sAktenNr & "-" & sZusatz

                                ' The lock flag is set only while the case is read and restored in
                                ' Finally, even when getakte_net throws.
                                Dim oVor As Boolean = AktenDLL_KeinenDatensatzLock
                                Dim akte As clsAkte
                                Try
                                    AktenDLL_KeinenDatensatzLock = True
                                    akte = getakte_net(sAktenNr, CType(258, raEnumlleseart), False)
                                    ' For a case hidden by a trust relationship, the number is set
                                    ' explicitly so that the length check below still keeps the
                                    ' hit.
                                    If akte.Vertrauensstellung.Vorhanden AndAlso akte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.Aktendaten = False Then akte.sAktennummer = sAktenNr
                                Finally
                                    AktenDLL_KeinenDatensatzLock = oVor
                                End Try


                                ' Archived cases are returned only when bMitAbgelegtenAkten is
                                ' True.
                                If akte.sAktennummer.Length > 0 AndAlso (akte.bAkteIstAbgelegt = False Or bMitAbgelegtenAkten = True) Then

                                    objGefundeneAkte = New clsGefundeneAkte

                                    With akte
                                        objGefundeneAkte.iAktenjahrgang = .lAktenJahrgang
                                        objGefundeneAkte.llaufendenummer = .lLaufendenummer
                                        objGefundeneAkte.bAbgelegt = .bAkteIstAbgelegt
                                        objGefundeneAkte.lReferat = .lReferat
                                        objGefundeneAkte.sAktenArt = .sAktenArt
                                        objGefundeneAkte.lAblagenummer = .lAblagenummer
                                        objGefundeneAkte.sAktenkurzbezeichnung = .sAktenkurzbezeichnung
                                        objGefundeneAkte.sAktenlangbezeichnung = .sAktenlangbezeichnung
                                        objGefundeneAkte.sAktenNr = sAktenNr
                                        objGefundeneAkte.sAktensachbearbeiter = .sAktensachbearbeiter
                                        ' Tab-separated display line; the SQL branch above edits
                                        ' fields 0 and 5 of this same layout.
                                        objGefundeneAkte.sZeile = .sAktenkurzbezeichnung & vbTab & sAktenNr & vbTab & .sAktensachbearbeiter & vbTab & Strings.Right("0" & .lReferat, 2) & vbTab & .sAktenArt & vbTab & .sAktenlangbezeichnung
                                    End With
                                    colAkten.Add(objGefundeneAkte)


                                End If


                            End If
                            ' The last line has no vbNewLine; otherwise scanning resumes after the
                            ' CRLF that ends the current line.
                            If lEnd <= 0 Then Exit Do
                            lPos = lEnd + 2
                        Loop
                        '  Suchen wir auch nach Adressen mit Orthografischem Probleme...
                        If Len(sKurz) > 0 Then
                            ' sKurz is cleared before the second pass so the loop runs at most
                            ' twice.
                            sSuchText = sKurz
                            sKurz = String.Empty
                        Else
                            Exit While
                        End If
                    End While
                End If
            End If
            ' bWeiterLesen is never changed here, so bGelesen becomes True whenever this block was
            ' entered.
            bGelesen = bGelesen Or bWeiterLesen
        End If

        ' Second pass for a leading-umlaut spelling; clearing Aktenkurzbezeichnung first makes
        ' sure Retry runs only once more.
        If Len(Aktenkurzbezeichnung) > 0 Then
            sSuchText = Aktenkurzbezeichnung
            Aktenkurzbezeichnung = String.Empty
            GoTo Retry
        End If

        If bGelesen = True Then
            Return True
        End If

    End Function

End Class
