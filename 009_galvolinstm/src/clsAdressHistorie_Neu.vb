' Keeps a change history for addresses, either in SQL Server through an MSSQLAdressen object or in
' pipe-delimited text files under the data pool's adr\his folder. SQL is used when the conversion
' state reaches VERSION_14_0 and bLesenSQLHistorieAbschalten is False; otherwise the text files
' are used. Many addresses share one file, chosen by the last two digits of the address number.
' AddHistorie appends single lines. ErsetzeHistorie locks a file, reads it whole with
' LeseHistorie, swaps one address's entries and rewrites it with SchreibeHistorie.
' ErsetzeSchreiben and ErsetzeLesen escape CR, LF and pipe so that each entry stays on one line
' with 11 fields.
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Class clsAdressHistorie_Neu

    'z040 NEU13_38

    Private mbLesenSQLHistorieAbschalten As Boolean

    ''' <summary>
    ''' When non-empty, this path replaces RAPLATZ.sPoolPath as the base folder for the history
    ''' files.
    ''' </summary>
    Private msAlternativerDatenpool As String = String.Empty

    ''' <summary>
    ''' Setting this to True forces the text-file path, even when the conversion state would select
    ''' SQL.
    ''' </summary>
    Public Property bLesenSQLHistorieAbschalten As Boolean
        Get
            Return mbLesenSQLHistorieAbschalten
        End Get
        Set(value As Boolean)
            mbLesenSQLHistorieAbschalten = value
        End Set
    End Property

    Public Property sAlternativerDatenpool As String
        Get
            Return msAlternativerDatenpool
        End Get
        Set(value As String)
            msAlternativerDatenpool = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the history file path and creates its folder if needed, so callers can read or write
    ''' without checking it first.
    ''' </summary>
    Private Function GetTheFileName(lAdressnummer As Integer) As String

        Dim sVerzeichnis As String = String.Concat(RAPLATZ.sPoolPath, "\adr\his")

        If (msAlternativerDatenpool.Length > 0) Then
            sVerzeichnis = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(msAlternativerDatenpool) & "adr\his\"
        End If

        If Not System.IO.Directory.Exists(sVerzeichnis) Then
            System.IO.Directory.CreateDirectory(sVerzeichnis)
        End If

        ' Example: address 1234 is padded to "001234", and its last two characters give His34.txt,
        ' the same file as address 34 or 99934.
        Return String.Concat(sVerzeichnis, "\His", Right(lAdressnummer.ToString("000000"), 2), ".txt")

    End Function

    ''' <summary>
    ''' Lesen der Adresshisrorie
    ''' </summary>
    ''' <param name="lAdressnummer">Adressnummer</param>
    ''' <param name="DateiKomplett">Obwohl die Rückgabe eine LISTE ist, wird im Fall der Altdaten die ganze Datei eingelesen,
    ''' aber nur der Eintrag der übergebenen Adresse zur Anzeige in der maske ermittelt. Beim Export darf aber nicht gefiltert werden.</param>
    Friend Function LeseHistorie(lAdressnummer As Integer, Optional DateiKomplett As Boolean = False) As List(Of clsAdressHistorieDaten)

        'z040 NEU13_38

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.VERSION_14_0) And Not mbLesenSQLHistorieAbschalten Then

            ' The SQL access object is created on first use and reused by later calls.
            If (mMSSQLAdressen Is Nothing) Then
                mMSSQLAdressen = New MSSQLAdressen
            End If
            Return mMSSQLAdressen.GetAdressHistorieMSSQL(lAdressnummer.ToString)

        Else

            Dim lstHist As New List(Of clsAdressHistorieDaten)
            Dim sAnzeig As String

            sAnzeig = GetTheFileName(lAdressnummer)

            If System.IO.File.Exists(sAnzeig) Then

                Dim sLines As String() = System.IO.File.ReadAllLines(sAnzeig, System.Text.Encoding.Default)
                Dim sEintrag As String()

                ' Starts at index 3 to skip the three header lines that SchreibeHistorie writes
                ' before the entries; lines that do not split into exactly 11 fields, such as
                ' blank ones, are ignored.
                For i As Integer = 3 To sLines.Length - 1

                    Dim tAdressHistorie As New clsAdressHistorieDaten
                    sEintrag = sLines(i).Split("|"c)

                    If sEintrag.Length = 11 Then

                        tAdressHistorie.sAdressnummer = sEintrag(0)
                        tAdressHistorie.sStrasse = ErsetzeLesen(sEintrag(1))
                        tAdressHistorie.sLKZ = ErsetzeLesen(sEintrag(2))
                        tAdressHistorie.sPLZ = ErsetzeLesen(sEintrag(3))
                        tAdressHistorie.sOrt = ErsetzeLesen(sEintrag(4))
                        tAdressHistorie.sPostfachNr = ErsetzeLesen(sEintrag(5))
                        tAdressHistorie.sPostfachPLZ = ErsetzeLesen(sEintrag(6))
                        tAdressHistorie.sPostfachOrt = ErsetzeLesen(sEintrag(7))
                        tAdressHistorie.sBemerkung = ErsetzeLesen(sEintrag(8))
                        ' CDate parses with the current culture, the same culture used when the
                        ' date was written as text.
                        tAdressHistorie.dtDatum = CDate(sEintrag(9))
                        tAdressHistorie.sDiktatzeichen = sEintrag(10)

                        lstHist.Add(tAdressHistorie)

                    End If

                Next

                ' With DateiKomplett, entries of every address in the shared file are returned,
                ' which ErsetzeHistorie needs to rewrite the file without losing other addresses;
                ' otherwise only entries whose stored number text equals the unpadded number are
                ' kept.
                If DateiKomplett Then
                    Return lstHist
                Else
                    Return lstHist.FindAll(Function(c) c.sAdressnummer = lAdressnummer.ToString())
                End If

            Else

                ' A missing file yields an empty list rather than Nothing.
                Return lstHist

            End If

        End If

    End Function

    ''' <summary>
    ''' Rewrites the whole file as three header lines followed by one escaped line per entry; in SQL
    ''' mode nothing is written and True is returned.
    ''' </summary>
    Private Function SchreibeHistorie(iAdressnummer As Integer, lstHist As List(Of clsAdressHistorieDaten)) As Boolean

        'z040 NEU13_38

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.VERSION_14_0) And Not mbLesenSQLHistorieAbschalten Then

            Return True

        Else

            Dim sSave As String = "sAdressnummer|sStrasse|sLKZ|sPLZ|sOrt|sPostfachNr|sPostfachPLZ|sPostfachOrt|sBemerkung|dtDatum|sDiktatzeichen" & Chr(13) & Chr(10)
            sSave &= "200|200|200|200|200|200|200|200|200|7|200" & Chr(13) & Chr(10)
            sSave &= "7|50|10|10|50|12|10|50|255|8|10" & Chr(13) & Chr(10)

            For Each tHist As clsAdressHistorieDaten In lstHist
                sSave &= tHist.sAdressnummer & "|"
                sSave &= ErsetzeSchreiben(tHist.sStrasse) & "|"
                sSave &= ErsetzeSchreiben(tHist.sLKZ) & "|"
                sSave &= ErsetzeSchreiben(tHist.sPLZ) & "|"
                sSave &= ErsetzeSchreiben(tHist.sOrt) & "|"
                sSave &= ErsetzeSchreiben(tHist.sPostfachNr) & "|"
                sSave &= ErsetzeSchreiben(tHist.sPostfachPLZ) & "|"
                sSave &= ErsetzeSchreiben(tHist.sPostfachOrt) & "|"
                sSave &= ErsetzeSchreiben(tHist.sBemerkung) & "|"
                sSave &= tHist.dtDatum & "|"
                sSave &= ErsetzeSchreiben(tHist.sDiktatzeichen) & Chr(13) & Chr(10)
            Next

            ' WriteAllText replaces the file's previous content completely.
            System.IO.File.WriteAllText(GetTheFileName(iAdressnummer), sSave, System.Text.Encoding.Default)
            Return True

        End If

    End Function

    ''' <summary>
    ''' Returns False without writing when the address number is zero or not numeric.
    ''' </summary>
    Public Function AddHistorie(tAdresse As Adresse,
                                 sBemerkung As String) As Boolean

        'Bewegungsdaten eintragen -> anhängen in adr\his\HisXX.txt
        'z040 NEU13_38

        If (Val(tAdresse.Nr) = 0) Then Return False

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.VERSION_14_0) And Not mbLesenSQLHistorieAbschalten Then

            Dim blRet As Boolean
            Dim strGUIDZurAdresse As String

            If (mMSSQLAdressen Is Nothing) Then
                mMSSQLAdressen = New MSSQLAdressen
            End If

            ' The history row is linked to the address through the GUID looked up from its number.
            strGUIDZurAdresse = mMSSQLAdressen.GUIDZurAdresse(tAdresse.Nr)
            blRet = mMSSQLAdressen.AddHistorie(tAdresse, sBemerkung, strGUIDZurAdresse)

            Return True

        Else

            ' Any error shows a message with description, number and Erl, and then Resume Next
            ' continues after the failing statement.
            On Error GoTo AddHistorie_Error

            With tAdresse
                Dim sSave As String

                ' Each field is cut to a fixed maximum length before escaping; PLZ values and the
                ' Diktatzeichen also have null characters removed.
                sSave = .Nr.RASubString(0, 7) & "|"
                sSave &= ErsetzeSchreiben(.Stra.RASubString(0, 50)) & "|"
                sSave &= ErsetzeSchreiben(.Alkz.RASubString(0, 10)) & "|"
                sSave &= ErsetzeSchreiben(.PLZ.Replace(vbNullChar, "").RASubString(0, 10)) & "|"
                sSave &= ErsetzeSchreiben(.OrtNam.RASubString(0, 50)) & "|"
                sSave &= ErsetzeSchreiben(.Postfach_Nr.RASubString(0, 12)) & "|"
                sSave &= ErsetzeSchreiben(.Postfach_PLZ.Replace(vbNullChar, "").RASubString(0, 10)) & "|"
                sSave &= ErsetzeSchreiben(.Postfach_Ort.RASubString(0, 50)) & "|"
                sSave &= ErsetzeSchreiben(sBemerkung.RASubString(0, 255)) & "|"
                ' Now is turned into text with the current culture, which is the form LeseHistorie
                ' reads back with CDate.
                sSave &= Now & "|"
                sSave &= rabenutzer.sDiktatzeichen.Replace(vbNullChar, "").RASubString(0, 5) & Chr(13) & Chr(10)

                ' Append is True, so the line is added to the end of the shared file and the
                ' earlier entries stay.
                FileIO.FileSystem.WriteAllText(GetTheFileName(CInt(tAdresse.Nr)), sSave, True, System.Text.Encoding.Default)

            End With

            Return True

AddHistorie_Error:

            MsgBox("AddHistorie:" & Chr(13) & Chr(10) & Err.Description & Str(Err.Number) & Chr(13) & Chr(10) & Erl(), MsgBoxStyle.Exclamation)
            Resume Next

        End If

    End Function

    ' Adresshistorie: einzelner Eintrag überschreiben
    Friend Function ErsetzeHistorie(iAdressnummer As Integer, lstHist As List(Of clsAdressHistorieDaten)) As Boolean

        'z040 NEU13_38

        Dim iTry As Integer

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.VERSION_14_0) And Not mbLesenSQLHistorieAbschalten Then ' SQL
        End If

        ' Sperren
        Dim sDateiZu As String = "His" & Right(iAdressnummer.ToString("000000"), 2)
        ' The lock name uses the same two-digit key as the file name, so every address sharing a
        ' file also shares the lock.
        Dim sp As New SperrenClass
        iTry = 0
        ' Retries every 100 ms; after 10 failed attempts, about one second, it shows who holds the
        ' lock and returns False without changing anything.
        Do Until sp.Sperren(sDateiZu)
            iTry += 1
            RARuntime.Instance.RABSleep(100) '30.04.2009
            If iTry = 10 Then
                MsgBox(sp.SperrInfoLesen(sDateiZu), MsgBoxStyle.Information, "Adresshistorie")
                Return False
            End If
        Loop

        ' Aktuellen Datensatz lesen
        Dim lstAltHist As List(Of clsAdressHistorieDaten) = LeseHistorie(iAdressnummer, True)
        ' Only this address's old entries are removed, so the given list replaces its whole
        ' history while the other addresses in the file are kept.
        lstAltHist.RemoveAll(Function(c) c.sAdressnummer = iAdressnummer.ToString())

        ' neue Einträge hinzufügen
        ' und schreiben
        lstAltHist.AddRange(lstHist)
        SchreibeHistorie(iAdressnummer, lstAltHist)

        ' entsperren
        sp.Entsperren(sDateiZu)
        sp = Nothing

        Return True

    End Function

    ' Daten in Datei bereinigen
    Public Shared Function ErsetzeSchreiben(sEintrag As String) As String
        ' Example: "A|B" with a line break becomes "A_124B_13_10", so the text keeps the file's
        ' line and field structure; it is Shared so it can be called without an instance.
        Return sEintrag.Replace(Chr(13), "_13").Replace(Chr(10), "_10").Replace("|", "_124")
    End Function

    ' Daten beim Lesen wieder herstellen
    Private Function ErsetzeLesen(sEintrag As String) As String
        ' Reverses ErsetzeSchreiben, turning "_13", "_10" and "_124" back into CR, LF and pipe.
        Return sEintrag.Replace("_13", Chr(13)).Replace("_10", Chr(10)).Replace("_124", "|")
    End Function

End Class
