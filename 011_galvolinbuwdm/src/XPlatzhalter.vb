' Fills letter and rubrum text with data of a file (Akte) and its participants, replacing "<$nn>"
' placeholders first and TVM field placeholders after them. ReplaceRubrum parses the file-number
' string and reads the participants into the madr arrays once per file. It maps each parsed
' placeholder number to one of six address slots, asks GetContent for its text, expands
' "<$B+>…<$B->" blocks per participant, deletes flagged RTF lines and strips "&&*" markers.
' ReplaceRubrumWDM cuts the text around the first "<" and the last ">", runs ReplaceRubrum on that
' part and then ReplaceWDM, section by section when "&&*Maske:" markers name other masks, with an
' HTML escape round trip and RTF umlaut conversion. The instance keeps state between calls (xAK,
' the participant arrays and counts, KorrespondenzKürzel, the recursion flag, mAnsprechpartner)
' besides the shared PLHalter arrays, and GibDINAdresse must run before GibAnsprechpartnerDaten,
' which only reads what it stored.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.stm
Imports galvolin.business.stammdaten
Imports galvolin.common.ramain
Imports System.ComponentModel.Composition

''' <summary>
''' <para>
''' Primäre Belegung: <see cref="xmodus"/>, <see cref="xAK"/><br/>
''' Sekundäre Belegung: <see cref="mbModusRTF"/>, <see cref="mbModusHTML"/>, <see cref="mAnsprechpartner"/> und
''' die Daten der unbenannten Bereiche
''' </para>
''' </summary>
Public Class XPlatzhalter
    Implements IDisposable

#Region "Classlevel declarations"

    ' Forward declarations
    Private Enum ErsetzungAktenbezeichnung
        ''' <summary>
        ''' Result of AktenbezeichnungErsetzenWie; GetContent placeholders 4 and 5 use it to choose
        ''' between the short designation, the long one (falling back to the short one when empty)
        ''' or both joined by a space.
        ''' </summary>
        KurzBezeichnung
        LangBezeichnung
        KurzUndLangBezeichnung
    End Enum

    ''' <summary>
    ''' Grammatical role derived by GibRolle from the AnredeSchlüssel of a client or opponent;
    ''' undefiniert stands for no address with a positive AdressID, and both ErsetzeBlock and
    ''' sucheEndungBeklagte skip the role handling for it.
    ''' </summary>
    Private Enum Beteiligtenrolle
        undefiniert = -1
        unbestimmt = 0
        maennlich = 1
        weiblich = 2
        Mehrzahl = 3
    End Enum

    ''' <summary>
    ''' Stored as Short so that ReplaceWDM can hand it to PLHalter.ReplaceUnknownWDMPlaceholder.
    ''' NUR_RUBRUM makes ReplaceRubrum use ReadRubrumDaten0 and return only the replaced items
    ''' joined with Chr(1); Standard is an alias of NORMAL, which is also the initial value of
    ''' xmodus.
    ''' </summary>
    Public Enum XPLATZHALTER_BETRIEBSMODUS As Short
        XPLATZHALTER_BETRIEBSMODUS_NORMAL = 1
        XPLATZHALTER_BETRIEBSMODUS_NUR_RUBRUM = 0
        Standard = XPLATZHALTER_BETRIEBSMODUS_NORMAL
        ' Modes of callers that fill texts without a user (bookings, subjects, sending): an empty
        ' value leaves no "??" stop mark.
        ZV_BUCHEN = 3
        ''' <summary>
        ''' Within this class these modes are never tested by name: ReplaceWDM treats every mode
        ''' other than NORMAL and NUR_RUBRUM alike and puts "&lt;&amp;&amp;:&gt;" instead of "??"
        ''' for an empty value.
        ''' </summary>
        REPORTING_TEXTVERARBEITUNG = 4
        RUNNING_BACKGROUND = 5
        PLATZHALTER_AKTE = 6
        GlobalWithWDM = 7
    End Enum


    ' operative Variablen dieses Objekts

    Public xmodus As XPLATZHALTER_BETRIEBSMODUS = XPLATZHALTER_BETRIEBSMODUS.XPLATZHALTER_BETRIEBSMODUS_NORMAL

    ''' <summary>
    ''' Parent window ID der Instanz
    ''' </summary>
    ''' <remarks>Wird aktuell nicht mehr belegt</remarks>
    Private xParentWindowID As Integer

    ' Die wichtigsten Daten für diese Funktion:
    Public KorrespondenzKürzel As String     ' Korrespondenzkürzel

    ''' <summary>
    ''' Set to 1 by ReplaceRubrum right before its one self-call; only Class_Initialize_Renamed
    ''' writes 0, so a given instance performs that second pass at most once over its whole
    ''' lifetime.
    ''' </summary>
    Private recursion As Integer
    ''' <summary>
    ''' Address for the lawyer slot, used by placeholders 21–30, or 41–50 in the mode without file;
    ''' created with AdressID "1" after participants were read and kept across calls.
    ''' </summary>
    Private madrAnwalt As XAdresse = Nothing
    ''' <summary>
    ''' The participant arrays are allocated by NBLiesBeteiligteFürRubs with the maximum
    ''' sub-participant count as upper bound and indexed by Rangfolge, so index 0 stays unused and
    ''' rank 1 is the first party.
    ''' </summary>
    Private madrMandant() As XAdresse
    Private madrGegner() As XAdresse
    Private madrGBEV() As XAdresse
    Private madrStreitVerk() As XAdresse
    ''' <summary>
    ''' Parallel to madrStreitVerk by position: entry n holds the opponent sub-participant whose
    ''' lUnterbeteiligte matched the rank recorded for the n-th Streitverkündeter.
    ''' </summary>
    Private madrStrVerkUB() As XAdresse
    ''' <summary>
    ''' Counts per group, index 0 unused: 1 clients, 2 opponents, 3 Streitverkündete. A 0 in index 1
    ''' means the current file has not been read and triggers reading; -1 means read but no clients.
    ''' ErsetzeBlock indexes it with the group number it gets back from ReadRubrumDatenMulti.
    ''' </summary>
    Private madrAnzahl(3) As Integer

    ''' <summary>
    ''' Trägt die Daten der Korrespondenzadresse.
    ''' </summary>
    Private mAnsprechpartner As PLHalter.AnsprechpartnerData

    ''' <summary>
    ''' Akte, deren Daten aktuell behandelt werden.
    ''' </summary>
    Private xAK As XAkte

    ''' <summary>
    ''' Both tracers are created in Init, which every constructor calls; all methods use them
    ''' without a null check.
    ''' </summary>
    Private oXPTrace As XPTrace
    Private _Tracer As clsTraceNet
    ''' <summary>
    ''' Only written to the trace in Init.
    ''' </summary>
    Private sAufrufer As String

#End Region

    ''' <summary>
    ''' Puts a participant into a rubrum slot. With a source address the slot takes that object;
    ''' with Nothing the slot keeps its own object and only its AdressID is cleared. Every path
    ''' returns True, so callers storing the result in karten mark the slot as done even when there
    ''' was no participant; exceptions are swallowed.
    ''' </summary>
    Private Function WeiseZu(ByRef xRubBeteiligter As XAdresse, ByVal xAktenBeteiligter As XAdresse) As Boolean
        ' weist die gefundenenen Daten dem Platzhalter zu
        Try
            If xAktenBeteiligter IsNot Nothing Then
                xRubBeteiligter = xAktenBeteiligter
            Else
                xRubBeteiligter.AdressID = String.Empty
            End If
        Catch ex As Exception
        End Try
        Return True
    End Function

#Region "Public-Funktionen"

    ''' <summary>
    ''' Findet in <paramref name="RubrumString"/> Platzhalter und ersetzt
    ''' Sie durch die Daten der bzw. des Beteiligten.
    ''' </summary>
    ''' <param name="cAkte">Die Akte, die die Daten als Grundlage dient.</param>
    ''' <param name="AktenNummer">Akteneinstiegsstring: Bsp. &amp;15/08,Ba.</param>
    ''' <param name="RubrumString">Rubrumsstring sollte Platzhalter enthalten.</param>
    ''' <returns>Der RubrumString mit ersetzten Platzhaltern.</returns>
    Public Function ReplaceRubrum(ByRef cAkte As clsAkte, ByVal AktenNummer As String, ByVal RubrumString As String) As String

        ' One slot per participant group for this call: 0 clients, 1 lawyer (or the second
        ' opponent group without file), 2 opponent, 3 GBEV (or lawyer without file), 4
        ' Streitverkündete, 5 their sub-participants. The slot for a placeholder is derived from k
        ' / 10 after the mapping in the loop.
        Dim xAdressen() As XAdresse = {New XAdresse, New XAdresse, New XAdresse, New XAdresse, New XAdresse, New XAdresse}

        Dim i As Integer, j As Integer, h As Integer, k As Integer, p As Integer, c As Integer
        Dim Rubrum() As PLHalter.RubrumType = Nothing
        Dim sektAnsprechpartner As String = String.Empty    ' Adressnummer-Sektion
        Dim sektBetreff As String = String.Empty            ' Sektion nach "*"
        Dim sektAktenzeichen As String = String.Empty       ' Sektion nach dem Zeilenvorschub
        Dim sektAnzahl As Integer                           ' Anzahl Sektionen
        ' One flag per xAdressen slot: once a slot has been filled in this call, later
        ' placeholders of the same group reuse it instead of assigning again.
        Dim karten(5) As Boolean
        ' Cache for representative data handed to GetContent; GibVertreterDaten creates it on
        ' first use, and it is cleared after the Try block.
        Dim colRubBet As Microsoft.VisualBasic.Collection = Nothing

        ' Set when the correspondence code is "x"; switches the placeholder mapping so that the
        ' parties change sides and the designation placeholders 4 and 5 swap.
        Dim bKeineAkte As Boolean
        ' Set when the file-number string has no leading "&"; only then are the "&&*" markers
        ' removed at the end.
        Dim bEntferneMarken As Boolean

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalter) Then
            oXPTrace.Monitor("ReplaceRubrum")
        End If

        ' Every Exit Try below returns RubrumString as it stands at that point and skips the
        ' re-run, the line deletion and the marker removal further down.
        Try

            ' Ist das Rubrum leer, dann geht es gleich an den Absender zurück
            If String.IsNullOrEmpty(RubrumString) Then
                ' Turns Nothing into an empty string, so this case never returns Nothing.
                RubrumString = String.Empty
                ' Die Routine ist hier zu Ende.
                Exit Try
            End If

            ' Keine Platzhalter im Rubrum - direkt zurück:
            If RubrumString.Contains("<$") = False Then
                Exit Try
            End If

            If String.IsNullOrWhiteSpace(RubrumString) Then
                Exit Try
            End If

            If AktenNummer Is Nothing Then AktenNummer = String.Empty

            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("ReplaceRubrum", "AktenNr: " & AktenNummer)
            ' Prüfen ob eine Adressnummer mitgegeben wurde
            p = InStr(AktenNummer, ";")
            If p Then
                ' Adressnummer vorhanden
                sektAnsprechpartner = Mid(AktenNummer, p + 1)
                AktenNummer = Left(AktenNummer, p - 1)

                ' Aufsplittung des Adressnummernstrings
                p = InStr(sektAnsprechpartner, "*")
                If p Then
                    ' Ein Betreff ist vorhanden

                    sektBetreff = Mid(sektAnsprechpartner, p + 1)
                    sektAnsprechpartner = Left(sektAnsprechpartner, p - 1)

                    p = InStr(sektBetreff, vbLf)
                    If p Then
                        ' Hier liegt ein Abschnitt vor:
                        sektAktenzeichen = Mid(sektBetreff, p + 1)
                        sektBetreff = Left(sektBetreff, p - 1)
                        ' Only the first line feed separates subject and aktenzeichen; later line
                        ' feeds and carriage returns are kept as ";" and "*", since the section is
                        ' later split only on Chr(1).
                        sektAktenzeichen = Replace(sektAktenzeichen, vbLf, ";")
                        sektAktenzeichen = Replace(sektAktenzeichen, vbCr, "*")
                    End If

                End If

                ' A non-numeric address part is dropped, e.g. "abc" becomes empty, so the subject
                ' lookup later gets no address number.
                If Not IsNumeric(sektAnsprechpartner) Then
                    sektAnsprechpartner = String.Empty
                End If

            End If

            ' Logs at most the first 90 characters, in pieces of 30.
            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("ReplaceRubrum", "AdressNr: " & sektAnsprechpartner)
                i = RubrumString.Length
                If i <= 30 Then
                    oXPTrace.Monitor(RubrumString)
                ElseIf i <= 60 Then
                    oXPTrace.Monitor(RubrumString.Substring(0, 30), RubrumString.Substring(30))
                ElseIf i <= 90 Then
                    oXPTrace.Monitor(RubrumString.Substring(0, 30), RubrumString.Substring(30, 30), RubrumString.Substring(60))
                Else
                    oXPTrace.Monitor(RubrumString.Substring(0, 30), RubrumString.Substring(30, 30), RubrumString.Substring(60, 30))
                End If
            End If

            ' Führendes "&" entfernen; ohne "&" werden am Ende die Marken "&&*" entfernt
            If AktenNummer.StartsWith("&") Then
                ' The internal callers (the re-run below and ReplaceRubrumWDM) always pass a
                ' leading "&", so only outside calls without it get the "&&*" markers removed.
                ' Example "&15/08,Ba" becomes "15/08,Ba" with the markers kept.
                AktenNummer = Mid(AktenNummer, 2)
            Else
                bEntferneMarken = True
            End If

            ' Eine Akte gegeben?
            If String.IsNullOrWhiteSpace(AktenNummer) Then
                Exit Try
            End If

            ' Fehler im Aktenkürzel?
            If AktenNummer.Contains(",") Then
                ' Comma and dot both become "/", so "15/08,Ba" turns into "15/08/Ba".
                AktenNummer = AktenNummer.Replace(",", "/")
            End If
            If AktenNummer.Contains(".") Then
                AktenNummer = AktenNummer.Replace(".", "/")
            End If

            ' p is the first "/". The correspondence code starts at the third character after it
            ' and the file ID keeps two characters after it: "15/08/Ba" gives ID "15/08" and code
            ' "/Ba", "15/08x" gives "15/08" and "x". With "-" there, e.g. "15/08-1Ba", the ID
            ' keeps two more characters ("15/08-1") and the code becomes "Ba".
            p = InStr(AktenNummer, "/")
            If p Then
                KorrespondenzKürzel = Mid(AktenNummer, p + 3)
                If KorrespondenzKürzel.StartsWith("-") Then
                    ' Das Kurzrubrum im Sachverhaltsmodus
                    KorrespondenzKürzel = Mid(KorrespondenzKürzel, 3)
                    AktenNummer = Left(AktenNummer, p + 4)
                Else
                    AktenNummer = Left(AktenNummer, p + 2)
                End If
            Else
                ' Without any "/" the string is not read as a file number and nothing is replaced.
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "Akennummer falsches Format!")
                Exit Try
            End If

            ' Code "x" is rewritten to "M" and sets bKeineAkte, which selects the alternate
            ' mapping in the loop below.
            If KorrespondenzKürzel = "x" Then KorrespondenzKürzel = "M" : bKeineAkte = True

            ' Akte initialisieren:
            InitialisiereAkte()


            ' Neue AK-Nummer übergeben:
            If xAK.AktenID <> AktenNummer Then
                ' für Rubrum - Protokoll
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "neue Akennummer", xAK.AktenID & " -> " & AktenNummer)
                ' A different file ID invalidates the participants held in the madr arrays;
                ' resetting the client count makes the block below read them again, while the same
                ' file keeps them across calls.
                madrAnzahl(1) = 0 ' um neue Beteiligte zu lesen
            End If

            ' If the XAkte reports AktenNummer 0 after the ID has been set, processing stops with
            ' the text unchanged.
            xAK.AktenID = AktenNummer
            If xAK.AktenNummer = 0 Then
                Exit Try
            End If

            ' *****************************************
            ' die Kartei "Beteiligte" wird eingelesen:
            ' *****************************************
            If NeueBet.fbNeueBeteiligtenverwaltung() Then

                ' sind noch keine Beteiligten gelesen -> kein Ersatzstück übergeben
                If madrAnzahl(1) = 0 Then
                    ' Akteninhalt lesen
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "lies Beteiligte")
                    ' Returns the client count and delivers the opponent count through j; both are
                    ' the highest Rangfolge found, not the number of entries.
                    i = NBLiesBeteiligteFürRubs(xAK, j)


                    ' Meldung: keine Beteiligten vorhanden
                    If i Then
                        madrAnzahl(1) = i         ' Anzahl Auftraggeber
                        madrAnzahl(2) = j         ' Anzahl Auftragnehmer

                        If madrStreitVerk IsNot Nothing Then
                            ' After NBLiesBeteiligteFürRubs the array has been resized to the
                            ' number of Streitverkündete, or to bound 0 when there are none, so
                            ' this value is their count.
                            madrAnzahl(3) = UBound(madrStreitVerk)      ' Anzahl Streitverkündete; -1 = keine
                        Else
                            madrAnzahl(3) = -1
                        End If

                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("ReplaceRubrum", "Anzahl SVK: " & madrAnzahl(3).ToString)
                        End If

                        ' The lawyer address with AdressID "1" is created only once; later reads
                        ' keep the existing object.
                        If madrAnwalt Is Nothing Then
                            madrAnwalt = New XAdresse
                            madrAnwalt.AdressID = "1"
                        End If

                    Else
                        ' -1 marks the file as read without clients; since only 0 triggers a read,
                        ' the same file is not read again on later calls.
                        madrAnzahl(1) = -1
                        madrAnzahl(2) = -1
                        madrAnzahl(3) = -1

                    End If
                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "behalte Beteiligte")
                End If

                ' Blocks are expanded before the placeholder parsing below, each block once per
                ' participant of its group, so the parser then sees the already expanded text.
                If RubrumString.Contains("<$B+>") Then
                    If Not ErsetzeBlockweise(RubrumString) Then
                        ' The message appears when ErsetzeBlockweise returns False, for instance
                        ' when a "<$B+>" has no "<$B->" after it or a "<$B->" is left over; the
                        ' text then stays as it was before the block step.
                        MsgBox("Beteiligtenblöcke fehlerhaft!", , "halterNET - <$B+><$B->")
                    End If
                End If

            End If

            ' RubrumStringabfolge analysieren auf Anzahl Platzhalter und
            ' Trennzeichen
            If xmodus = XPLATZHALTER_BETRIEBSMODUS.XPLATZHALTER_BETRIEBSMODUS_NUR_RUBRUM Then
                ' Both readers fill the 1-based Rubrum array with one entry per placeholder found;
                ' a positive result lets the replacement loop run.
                i = PLHalter.ReadRubrumDaten0(RubrumString, Rubrum)
            Else
                i = PLHalter.ReadRubrumDatenMulti(RubrumString, Rubrum, -1)
            End If

            If i > 0 Then

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "ReadRubrumdaten erfolgreich")

                ' The subject source has a fixed priority: an aktenzeichen section, split on
                ' Chr(1) into BetreffDataArray 1 to 3; otherwise the subject section; otherwise
                ' the correspondence code, the latter two each given to
                ' iGetBetreffFromKorrespondenzKürzel with the address number.
                If sektAktenzeichen.Length > 0 Then

                    c = InStr(sektAktenzeichen, Chr(1))          'bei Fremd-Aufruf werden die Betreff-Daten in die globale Platzhalter-Array-Structure geschrieben
                    If c Then
                        ' Example "A"+Chr(1)+"B"+Chr(1)+"C" gives entries "A", "B" and "C"; with
                        ' only one Chr(1) entry 3 stays empty.
                        PLHalter.BetreffDataArray(1) = Left(sektAktenzeichen, c - 1)
                        PLHalter.BetreffDataArray(2) = Mid(sektAktenzeichen, c + 1)
                        c = InStr(PLHalter.BetreffDataArray(2), Chr(1))
                        If c Then
                            PLHalter.BetreffDataArray(3) = Mid(PLHalter.BetreffDataArray(2), c + 1)
                            PLHalter.BetreffDataArray(2) = Left(PLHalter.BetreffDataArray(2), c - 1)
                        Else
                            PLHalter.BetreffDataArray(3) = ""
                        End If
                        ' A leading "*" empties entry 1; a leading "*" in entry 2 moves entry 1
                        ' into it and empties entry 1, so "A"+Chr(1)+"*x" ends as "", "A", "".
                        If Left(PLHalter.BetreffDataArray(1), 1) = "*" Then PLHalter.BetreffDataArray(1) = ""
                        If Left(PLHalter.BetreffDataArray(2), 1) = "*" Then PLHalter.BetreffDataArray(2) = PLHalter.BetreffDataArray(1) : PLHalter.BetreffDataArray(1) = ""
                    Else
                        PLHalter.BetreffDataArray(1) = ""
                        PLHalter.BetreffDataArray(2) = sektAktenzeichen
                        PLHalter.BetreffDataArray(3) = ""
                    End If

                ElseIf sektBetreff.Length Then

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "bestimme Betreff(alt 1)")
                    i = PLHalter.iGetBetreffFromKorrespondenzKürzel(cAkte, xAK, sektBetreff, sektAnsprechpartner)

                Else

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "bestimme Betreff(alt 2)")
                    i = PLHalter.iGetBetreffFromKorrespondenzKürzel(cAkte, xAK, KorrespondenzKürzel, sektAnsprechpartner)


                End If  ' Liegt eine Betreff-Info vor?

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "BehandleSternRubUndSternText")

                PLHalter.BehandleSternRubUndSternText()

                ' die Anzahl der Sektionen ermitteln
                For h = 0 To 5
                    karten(h) = False
                Next

                ' Rubrum is 1-based; index 0 holds no placeholder, so the loop runs from 1 to
                ' UBound.
                sektAnzahl = UBound(Rubrum)
                j = 1

                Do Until j > sektAnzahl

                    ' k becomes the offset handed to GetContent: 0 clients, 10 lawyer, 20
                    ' opponent, 30 GBEV, 70 and 80 Streitverkündete, -1 no group. GetContent
                    ' labels the participant cases as 11 + offset and so on, so placeholder 33
                    ' with k = 20 is handled as case 13, the first name.
                    k = -1
                    If Not bKeineAkte Then

                        '-----------------------
                        '=== Anwalts-Kanzlei ===
                        '-----------------------
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "I $" & Rubrum(j).Platzhalter_Renamed.ToString)
                        ' Normal mapping: 11–20 first client, 21–30 lawyer, 31–40 opponent, 41–50
                        ' GBEV.
                        Select Case Rubrum(j).Platzhalter_Renamed
                            '----------------------------
                            '=== Auftraggeber Rubrum ====
                            '----------------------------
                            Case 11 To 20
                                If Not karten(0) Then karten(0) = WeiseZu(xAdressen(0), madrMandant(1))
                                k = 0
                                '---------------------
                                '=== Anwaltsdaten ====
                                '---------------------
                            Case 21 To 30
                                ' The lawyer slot is set once, while its AdressID is still empty.
                                If xAdressen(1).AdressID = "" Then
                                    If madrAnwalt IsNot Nothing Then
                                        xAdressen(1) = madrAnwalt
                                    Else
                                        xAdressen(1).AdressID = "1"
                                    End If
                                End If
                                k = 10
                                '-----------------------------
                                '=== normaler Gegner usw. ====
                                '-----------------------------
                            Case 31 To 50
                                ' For file type "N" the opposing side comes from the client list:
                                ' slot 2 takes client rank 3 when GegnerAdresse is not "0", else
                                ' rank 2, and slot 3 takes rank 2 only when GegnerAdresse is not
                                ' "0". Other file types take opponent rank 1 and GBEV rank 1. When
                                ' GegnerAdresse2 is "0", placeholders 41–50 are set to 1000.
                                If Trim(xAK.GegnerAdresse2) <> "0" Then
                                    If Rubrum(j).Platzhalter_Renamed < 41 Then
                                        If Not karten(2) Then
                                            If xAK.AktenArt = "N" Then
                                                If Trim(xAK.GegnerAdresse) = "0" Then
                                                    WeiseZu(xAdressen(2), madrMandant(2))
                                                Else
                                                    WeiseZu(xAdressen(2), madrMandant(3))
                                                End If
                                            Else
                                                WeiseZu(xAdressen(2), madrGegner(1))
                                            End If
                                            karten(2) = True
                                        End If
                                        k = 20
                                    Else
                                        If Not karten(3) Then
                                            If xAK.AktenArt = "N" Then
                                                If Trim(xAK.GegnerAdresse) <> "0" Then
                                                    WeiseZu(xAdressen(3), madrMandant(2))
                                                Else
                                                    xAdressen(3).AdressID = ""
                                                End If
                                            Else
                                                WeiseZu(xAdressen(3), madrGBEV(1))
                                            End If
                                            karten(3) = True
                                        End If
                                        k = 30
                                    End If
                                Else
                                    If Rubrum(j).Platzhalter_Renamed < 41 Then
                                        If Not karten(2) Then
                                            If xAK.AktenArt = "N" Then
                                                xAdressen(2).AdressID = ""
                                            Else
                                                WeiseZu(xAdressen(2), madrGegner(1))
                                            End If
                                            karten(2) = True
                                        End If
                                        k = 20
                                    Else
                                        ' 1000 matches no case in GetContent, so this item comes
                                        ' out empty.
                                        Rubrum(j).Platzhalter_Renamed = 1000
                                    End If
                                End If

                        End Select

                    Else

                        '------- Zweigleisigkeit ohne Akte bzw. Aktenpartei ist Anwalt / Kanzlei
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "II $" & Rubrum(j).Platzhalter_Renamed.ToString)
                        ' Mapping without file: 31–40 take client rank 1, 41–50 the lawyer, 11–30
                        ' follow the opponent and GBEV logic of the normal mapping into slots 0
                        ' and 1, and the designation placeholders 4 and 5 are exchanged.
                        Select Case Rubrum(j).Platzhalter_Renamed

                            Case 31 To 40
                                If Not karten(2) Then
                                    karten(2) = WeiseZu(xAdressen(2), madrMandant(1))
                                End If
                                k = 20

                                '------- Zweigleisigkeit: Gegner --> Anwalt/Kanzlei
                            Case 41 To 50
                                If xAdressen(3).AdressID.Length = 0 Then
                                    If madrAnwalt IsNot Nothing Then
                                        xAdressen(3) = madrAnwalt
                                    Else
                                        xAdressen(3).AdressID = "1"
                                    End If
                                End If
                                k = 30

                            Case 11 To 30

                                If Trim(xAK.GegnerAdresse2) <> "0" Then
                                    If Rubrum(j).Platzhalter_Renamed < 21 Then
                                        If Not karten(0) Then
                                            If xAK.AktenArt = "N" Then
                                                If Trim(xAK.GegnerAdresse) = "0" Then
                                                    WeiseZu(xAdressen(0), madrMandant(2))
                                                Else
                                                    WeiseZu(xAdressen(0), madrMandant(3))
                                                End If
                                            Else
                                                WeiseZu(xAdressen(0), madrGegner(1))
                                            End If
                                            karten(0) = True
                                        End If
                                        k = 0
                                    Else
                                        If Not karten(1) Then
                                            If xAK.AktenArt = "N" Then
                                                If Trim(xAK.GegnerAdresse) <> "0" Then
                                                    WeiseZu(xAdressen(1), madrMandant(2))
                                                Else
                                                    xAdressen(1).AdressID = ""
                                                End If
                                            Else
                                                WeiseZu(xAdressen(1), madrGBEV(1))
                                            End If
                                            karten(1) = True
                                        End If
                                        k = 10
                                    End If
                                Else
                                    If Rubrum(j).Platzhalter_Renamed < 21 Then
                                        If Not karten(0) Then
                                            If xAK.AktenArt = "N" Then
                                                xAdressen(0).AdressID = ""
                                            Else
                                                WeiseZu(xAdressen(0), madrGegner(1))
                                            End If
                                            karten(0) = True
                                        End If
                                        k = 0
                                    Else
                                        Rubrum(j).Platzhalter_Renamed = 1000
                                    End If
                                End If

                                ' Zweigleisigkeit: Kurz- und umgedrehte Bezeichnung tauschen
                            Case 4
                                Rubrum(j).Platzhalter_Renamed = 5
                            Case 5
                                Rubrum(j).Platzhalter_Renamed = 4

                        End Select

                    End If

                    ' Wurde zuvor nichts entdeckt, so helfen nun nur die Prozesszeilen weiter:
                    If k = -1 Then

                        Select Case Rubrum(j).Platzhalter_Renamed
                            '----------------------------
                            '=== Streitverkündete =======
                            '----------------------------
                            Case 81 To 90
                                ' With fewer than one Streitverkündeter the slot only gets its
                                ' AdressID cleared; otherwise the first Streitverkündeter or his
                                ' sub-participant is used.
                                If Not karten(4) Then
                                    If madrAnzahl(3) < 1 Then
                                        karten(4) = WeiseZu(xAdressen(4), Nothing)
                                    Else
                                        karten(4) = WeiseZu(xAdressen(4), madrStreitVerk(1))
                                    End If
                                End If
                                k = 70

                            Case 91 To 100
                                If Not karten(5) Then
                                    If madrAnzahl(3) < 1 Then
                                        karten(5) = WeiseZu(xAdressen(5), Nothing)
                                    Else
                                        karten(5) = WeiseZu(xAdressen(5), madrStrVerkUB(1))
                                    End If
                                End If
                                k = 80

                        End Select

                    End If

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "III $" & Rubrum(j).Platzhalter_Renamed.ToString)

                    ' Slot from offset: k / 10 gives 0 to 3 directly, and 7 and 8 are folded to 4
                    ' and 5. For k = -1 the conversion of -0.1 gives 0, so ungrouped placeholders
                    ' get slot 0 and offset -1.
                    c = CType(k / 10, Integer)

                    If c = 7 Then
                        c = 4
                    ElseIf c = 8 Then
                        c = 5
                    End If

                    Rubrum(j).Item = GetContent(Rubrum(j).Platzhalter_Renamed, Rubrum(j).AB, k, xAdressen(c), colRubBet)
                    ' A placeholder flagged for line deletion that produced nothing is replaced by
                    ' ksDelSubst, which LoescheInhaltVonZeilen searches for after the re-run.
                    If Rubrum(j).bZeileLoeschen AndAlso Rubrum(j).Item.Length = 0 Then
                        ' eine Zeile soll nun gelöscht werden, der Platzhalter-String
                        ' kann aber so nicht stehen bleiben, da er wohl bei der weiteren
                        ' Bearbeitung gestört wird.
                        Rubrum(j).Item = ksDelSubst
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "Inhalt " + j.ToString, "Chr(1)Chr(1)Chr(1)")
                    Else
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrum", "Inhalt " + j.ToString, Rubrum(j).Item)
                    End If

                    j = j + 1

                    'loop end (schleife über alle platzhalter)
                Loop


                ' NUR_RUBRUM returns only the trimmed items, each preceded by Chr(1): items "A"
                ' and "B" give Chr(1)+"A"+Chr(1)+"B". The Exit Try skips the re-run, line deletion
                ' and marker removal.
                If xmodus = XPLATZHALTER_BETRIEBSMODUS.XPLATZHALTER_BETRIEBSMODUS_NUR_RUBRUM Then

                    RubrumString = String.Empty
                    For j = 1 To UBound(Rubrum)
                        RubrumString &= Chr(1) & Rubrum(j).Item.Trim
                    Next

                    Exit Try
                Else

                    If UBound(Rubrum) > 0 Then  'nur wenn platzhalter im Rubrum übergeben wurden
                        ' Writes the items back into the text at the placeholder positions
                        ' recorded in Rubrum.
                        RubrumString = PLHalter.ReplaceRubrumInZeile(RubrumString, Rubrum)
                    End If

                End If

            End If

            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("ReplaceRubrum", "after replace:")
                i = RubrumString.Length
                If i <= 30 Then
                    oXPTrace.Monitor(RubrumString)
                ElseIf i <= 60 Then
                    oXPTrace.Monitor(RubrumString.Substring(0, 30), RubrumString.Substring(30))
                ElseIf i <= 90 Then
                    oXPTrace.Monitor(RubrumString.Substring(0, 30), RubrumString.Substring(30, 30), RubrumString.Substring(60))
                Else
                    oXPTrace.Monitor(RubrumString.Substring(0, 30), RubrumString.Substring(30, 30), RubrumString.Substring(60, 30))
                End If
            End If


            '<$..> im Ergebnis von Textbausteinen möglich, also erneut versuchen
            If recursion = 0 AndAlso RubrumString.Contains("<$") Then
                ' The flag is set before the call so the nested ReplaceRubrum does not recurse
                ' again; the "&" prefix keeps the markers in the nested call and leaves their
                ' removal to this one. The nested call does its own line deletion, and this level
                ' checks again afterwards.
                recursion = 1
                RubrumString = ReplaceRubrum(cAkte, "&" & AktenNummer, RubrumString)
            End If

            ' Enthält der Rubrumstring Löschbefehle ?
            If InStr(RubrumString, ksDelSubst) > 0 Then
                ' Clears the visible text of every RTF line that contains the deletion marker,
                ' keeping its control words and braces.
                LoescheInhaltVonZeilen(RubrumString, ksDelSubst)
            End If


            ' Marken (außer "&&*Maske:") entfernen
            If bEntferneMarken Then
                ' Removes every "&&*" except those starting "&&*Maske:", which GetMaskWDM and
                ' ReplaceWDMwithMasks read later. Example "x&&*y&&*Maske:z" becomes
                ' "xy&&*Maske:z"; after a removal the search resumes at the same position, after a
                ' kept mask marker nine characters further on.
                p = InStr(RubrumString, "&&*")
                Do While p > 0

                    If Mid(RubrumString, p + 3, 6) = "Maske:" Then
                        p = InStr(p + 9, RubrumString, "&&*")
                    Else
                        RubrumString = Left(RubrumString, p - 1) + Mid(RubrumString, p + 3)
                        p = InStr(p, RubrumString, "&&*")
                    End If
                Loop
            End If
        Catch ex As Exception
            ' On an exception the text is returned in whatever state the replacement had reached.
            _Tracer.LogErr(ex)
        End Try
        ' Ende Unterprogramm ReplaceRubrum
        If colRubBet Is Nothing = False Then
            colRubBet.Clear()
            colRubBet = Nothing
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.FunctionLeave) Then
            oXPTrace.Monitor("ReplaceRubrum")
        End If
        Return RubrumString

    End Function

    ''' <summary>
    ''' Liefert je nach eingestellter Modalität die Art der Aktenbezeichnung für die Ersetzung im Betreff
    ''' </summary>
    Private Function AktenbezeichnungErsetzenWie() As ErsetzungAktenbezeichnung

        ' Reads the letters of configuration entry 134 with case-sensitive Contains: "K" is
        ' checked first, so "Kk" gives both designations, "k" alone the long one, anything else
        ' the short one.
        If RARuntime.Instance.RADat(134).Contains("K") Then
            Return ErsetzungAktenbezeichnung.KurzUndLangBezeichnung
        ElseIf RARuntime.Instance.RADat(134).Contains("k") Then
            Return ErsetzungAktenbezeichnung.LangBezeichnung
        Else
            Return ErsetzungAktenbezeichnung.KurzBezeichnung

        End If

    End Function

    ''' <summary>
    ''' Entferne Endlosrekursion bei den Feldern, welche das Ersetzen des Betreffs steuern (Index 1 bis 3)
    ''' </summary>
    ''' <param name="sBetreff">Der Betreff, aus dem die Rekursion entfernt werden soll.</param>
    ''' <remarks>Es wird alles entfernt, was eine Rekursion im Betreff auslösen kann.
    ''' Die Schreibweise der Platzhalter ist nicht sensibel.</remarks>
    Private Sub EndlosrekursionVerhindern(ByRef sBetreff As String)

        ' Removes placeholders that would insert subject data into a subject: "<$1>" to "<$3>" and
        ' "<$n4Bm>" for n 1 to 4, 8 and 9 and m 1 to 3, e.g. "<$14B2>", ignoring case. The
        ' condition below skips n from 5 to 7.
        Dim strPlatzhalter As String
        Dim strIndex As Integer
        Dim nRef As Integer

        ' Indexe 1 bis 3
        nRef = 1
        Do
            strPlatzhalter = "<$" & nRef & ">"
            If sBetreff.IndexOf(strPlatzhalter, StringComparison.OrdinalIgnoreCase) > -1 Then sBetreff = Replace(sBetreff, strPlatzhalter, "", , , CompareMethod.Text)
            nRef += 1
        Loop Until nRef > 3

        ' Unterbeteiligte
        For strIndex = 1 To 9
            If strIndex < 5 Or strIndex > 7 Then
                For nRef = 1 To 3
                    strPlatzhalter = "<$" & strIndex & "4B" & nRef & ">"
                    If sBetreff.IndexOf(strPlatzhalter, StringComparison.OrdinalIgnoreCase) > -1 Then
                        sBetreff = Replace(sBetreff, strPlatzhalter, "", , , CompareMethod.Text)
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' A subject starting with a single "*" is blanked, one starting with "**" is kept; otherwise
    ''' self-referring placeholders are removed when both "&lt;" and "&gt;" occur. Returns True when
    ''' the text changed, but GetContent ignores the result and uses only the ByRef text.
    ''' </summary>
    Private Function ErsetzePHimBetreff(ByRef sBetreff As String) As Boolean

        Dim r As Boolean = False

        If sBetreff.StartsWith("*") AndAlso sBetreff.StartsWith("**") = False Then
            sBetreff = String.Empty
            r = True
        Else

            If sBetreff.Contains("<") AndAlso sBetreff.Contains(">") Then
                Dim sTempBetreff As String = sBetreff
                EndlosrekursionVerhindern(sTempBetreff)
                If sTempBetreff <> sBetreff Then
                    sBetreff = sTempBetreff
                    r = True
                End If
            End If


        End If

        Return r

    End Function

    ''' <summary>
    ''' Returns the text for one placeholder number. Fixed numbers 1–10 and 56–77 refer to the file,
    ''' the user or the date; the numbers written as 11 + offset to 20 + offset refer to oAdr,
    ''' offset being the k chosen by the caller. Case order matters: fixed cases come first, so a
    ''' shifted label equal to one of them never matches. SonderFkt selects a variant, and the
    ''' result is trimmed and never Nothing.
    ''' </summary>
    Private Function GetContent(ByVal iNumberPH As Integer, _
                                ByVal SonderFkt As String, _
                                ByVal offset As Integer, _
                                ByRef oAdr As XAdresse, _
                                ByRef colVertreterData As Microsoft.VisualBasic.Collection) As String

        Dim strInhalt As String = String.Empty

        ' Diese Funktion korreliert mit frmParamKortext in der Umsetzung
        ' der Platzhalter; deswegen hier keine Änderungen am Namen
        ' der Platzhalter erlaubt.
        '
        Dim Line1 As String
        Dim Line2 As String
        Dim tim As String
        Dim xEsq As ErsetzungAktenbezeichnung
        Dim i As Integer

        Try

            If SonderFkt Is Nothing Then SonderFkt = String.Empty

            Select Case iNumberPH

                    'Betreff 1-3
                Case 1 To 3

                    ' BetreffDataArray is filled by ReplaceRubrum before its loop; placeholders
                    ' that would refer back to the subject are removed from the line.
                    strInhalt = Trim(PLHalter.BetreffDataArray(iNumberPH))

                    ' Betreff-ersetzungszeichen?
                    ErsetzePHimBetreff(strInhalt)
                    ' nur noch die Aktenkurzbezeichnung
                Case 4
                    ' Example: short "A ./. B" and long "Streitsache" give "A ./. B",
                    ' "Streitsache" or "A ./. B Streitsache" depending on the setting; an empty
                    ' long designation falls back to the short one.
                    xEsq = AktenbezeichnungErsetzenWie()
                    Line1 = Trim(xAK.AktenKurzBezeichnung)
                    If xEsq = ErsetzungAktenbezeichnung.KurzBezeichnung Then
                        strInhalt = Line1
                    Else

                        Line2 = Trim(xAK.AktenLangBezeichnung)

                        If xEsq = ErsetzungAktenbezeichnung.LangBezeichnung Then
                            ' wenn nichts drin steht, dann Kurzbezeichnung
                            If String.IsNullOrEmpty(Line2) Then
                                strInhalt = Line1
                            Else
                                strInhalt = Line2
                            End If
                        Else

                            strInhalt = (Line1 & Space(1) & Line2).Trim()

                        End If

                    End If

                    'nur noch die umgedrehte Kurzbezeichnung der Akte
                Case 5
                    ' Reversed designation via drehe. With both designations, configuration entry
                    ' 9 containing "d" reverses only the short part and appends the long one;
                    ' otherwise the joined text is reversed as a whole, so short "A/B" and long
                    ' "X" give "B/A X" with "d" and "B X/A" without.
                    xEsq = AktenbezeichnungErsetzenWie()
                    Line1 = Trim(xAK.AktenKurzBezeichnung)

                    If xEsq <> ErsetzungAktenbezeichnung.KurzBezeichnung Then

                        Line2 = xAK.AktenLangBezeichnung.Trim

                        If xEsq = ErsetzungAktenbezeichnung.KurzUndLangBezeichnung Then
                            If RARuntime.Instance.RADat(9).Contains("d") Then
                                strInhalt = drehe(Line1)
                                strInhalt = (strInhalt & Space(1) & Line2).Trim()
                            Else
                                strInhalt = (Line1 & " " & Line2).Trim()
                                strInhalt = drehe(strInhalt)
                            End If
                        Else    'xEsq=LangBezeichnung
                            'oder wenn nichts drin steht, dann Kurzbezeichnung
                            If String.IsNullOrEmpty(Line2) Then
                                strInhalt = drehe(Line1)
                            Else
                                strInhalt = drehe(Line2)
                            End If
                        End If
                    Else
                        strInhalt = drehe(Line1)
                    End If

                    'Aktennummer ohne Jahr
                Case 6
                    tim = Format(xAK.AktenID & "+", "")
                    strInhalt = Left(tim, Len(tim) - 1)

                    'ganze Aktenbezeichnung lang
                Case 7
                    ' Only "s", in either case, selects the designation including cost designation
                    ' and short rubrum.
                    If SonderFkt.ToLower = "s" Then
                        strInhalt = xAK.AktenLangBezeichnungGanz   'incl. Kostenbezeichnung u. Kurzrubrum
                    Else
                        strInhalt = xAK.AktenLangBezeichnung    'ohne Kostenbez. u. Kurzrubrum
                    End If
                    'ganze Aktenbezeichnung kurz
                Case 8
                    If SonderFkt.ToLower = "s" Then
                        strInhalt = xAK.AktenKurzBezeichnungGanz     'incl. Kostenbezeichnung u. Kurzrubrum
                    Else
                        strInhalt = xAK.AktenKurzBezeichnung    'ohne Kostenbez. u. Kurzrubrum
                    End If
                    'Anzahl der Auftraggeber
                Case 9
                    strInhalt = Format(xAK.AnzahlAuftraggeber, "")

                    'Streitwert
                Case 10
                    strInhalt = xAK.Gegenstandswert.Trim
                    ' A missing or zero value, e.g. "" or "0,00", becomes the stop mark "??".
                    If Val(strInhalt) = 0 Then strInhalt = "??"

                    'Anreden
                Case 11 + offset
                    'zwei Zeilen? 23.5.2011
                    If SonderFkt.Length = 2 Then
                        ' A two-character code must be A1, A2 or A3 and picks that part of
                        ' Selection split on "|", provided there are exactly three parts;
                        ' otherwise the result is empty, and any other two-character code yields a
                        ' "FALSCHER PH" text naming the shifted number.
                        strInhalt = String.Empty
                        Dim items() As String = Split(oAdr.Selection, "|")
                        If UBound(items) = 2 Then
                            Select Case SonderFkt
                                Case "A1" : strInhalt = items(0)
                                Case "A2" : strInhalt = items(1)
                                Case "A3" : strInhalt = items(2)
                                Case Else
                                    strInhalt = "FALSCHER PH: $" & CStr(11 + offset) & SonderFkt
                            End Select
                        End If
                    Else

                        ' Die Anrede des Beteiligter holen
                        If oAdr.AdressZeile1.Length > 0 Then
                            ' Salutation priority: AdressZeile1, then "Anwaltskanzlei" for
                            ' AnredeSchlüssel 6 when configuration entry 145 contains "B", then
                            ' AnredeCode. Code "n" passes the result through HerrnZuHerr, "r"
                            ' through AnwaltUndNurAnwalt.
                            strInhalt = oAdr.AdressZeile1
                            ' Für den Sonderbringer "Anwaltskanzlei"
                        ElseIf oAdr.AnredeSchlüssel = 6 AndAlso RARuntime.Instance.RADat(145).Contains("B") Then
                            strInhalt = "Anwaltskanzlei"
                        Else
                            strInhalt = oAdr.AnredeCode
                        End If
                        ' Invertierung von "Herrn" zu "Herr"
                        If SonderFkt.ToLower = "n" Then
                            strInhalt = BE_Lib.HerrnZuHerr(strInhalt)
                        ElseIf SonderFkt.ToLower = "r" Then
                            ' für einen Anwalt oder Notar nur die Berufsbezeichnung
                            strInhalt = AnwaltUndNurAnwalt(strInhalt)
                        End If

                    End If

                    'Vertreter
                Case 12 + offset
                    ' V1 and V2 deliver the cached address or contact line of the first
                    ' representative; V builds the representative text, in RTF form when the
                    ' instance runs in RTF mode; anything else gives AdressZusatz, plus the
                    ' representative text when the user's ini switch is set and the number in
                    ' Vertreter is positive.
                    Select Case SonderFkt
                        Case "V1", "V2"
                            ' erste verwendete Vertreter-Adresse
                            strInhalt = GibVertreterDaten(colVertreterData, oAdr.Vertreter, SonderFkt = "V2")

                        Case "V"
                            strInhalt = PLHalter.VertreterStringRubRum(oAdr, mbModusRTF)
                        Case Else
                            Line2 = String.Empty
                            strInhalt = oAdr.AdressZusatz
                            If VertreterAusweisen() Then
                                ' The leading "A" is removed on the address object itself, so
                                ' later placeholders for the same address see the stripped value.
                                If Left(oAdr.Vertreter, 1) = "A" Then oAdr.Vertreter = Mid(oAdr.Vertreter, 2)
                                If Val(oAdr.Vertreter) > 0 Then
                                    Line2 = PLHalter.VertreterStringRubRum(oAdr, False)
                                End If
                            End If
                            strInhalt &= Line2
                    End Select

                    'Vorname
                Case 13 + offset
                    Select Case SonderFkt
                        Case "V"
                            strInhalt = oAdr.Vorname
                        Case "A"
                            strInhalt = oAdr.VornameAlle
                        Case "N"
                            strInhalt = oAdr.Name
                        Case "X"
                            strInhalt = oAdr.NachVorName
                        Case Else
                            strInhalt = oAdr.VorNachName
                    End Select

                    'Betreff
                Case 14 + offset
                    ' B1 to B3 give the participant's subject lines with self-referring
                    ' placeholders removed; anything else falls back to the name.
                    Select Case SonderFkt
                        Case "B1"
                            strInhalt = oAdr.Betreffzeile1
                            ErsetzePHimBetreff(strInhalt)
                        Case "B2"
                            strInhalt = oAdr.Betreffzeile2
                            ErsetzePHimBetreff(strInhalt)
                        Case "B3"
                            strInhalt = oAdr.Betreffzeile3
                            ErsetzePHimBetreff(strInhalt)

                        Case Else
                            strInhalt = oAdr.Name
                    End Select

                    'Strasse
                Case 15 + offset
                    strInhalt = oAdr.Straße

                    'Ort
                Case 16 + offset
                    strInhalt = oAdr.Ort

                    'Kontaktdaten
                Case 17 + offset
                    Select Case SonderFkt
                        Case "F"
                            strInhalt = oAdr.Fax
                        Case "T"
                            strInhalt = oAdr.Telefon1
                        Case "E"
                            strInhalt = oAdr.Mail
                        Case "H"
                            strInhalt = oAdr.HomePage
                        Case "M"
                            strInhalt = oAdr.TelMobil
                        Case "U"
                            strInhalt = oAdr.Telefon2
                        Case Else
                            ' The default gives both numbers separated by two spaces.
                            strInhalt = oAdr.Telefon1 & Space(2) & oAdr.Fax
                    End Select


                    'Bankdaten
                Case 18 + offset
                    Select Case SonderFkt
                        Case "A"
                            ' A gives bank name with place plus "BLZ …"; B and C start from an
                            ' empty result, so AddZusatz adds no comma: "Kto.-Nr. 123", "BIC XYZ".
                            strInhalt = modMainWDM.ErgaenzeBankOrt(oAdr.BankName, oAdr.BankOrt)
                            AddZusatz(modMainWDM.FormatiereBLZ(oAdr.Bankleitzahl), strInhalt, "BLZ ", True)

                        Case "B"
                            AddZusatz(oAdr.Konto, strInhalt, "Kto.-Nr. ")
                        Case "C"
                            AddZusatz(oAdr.BankBIC, strInhalt, "BIC ")

                        Case "D"
                            strInhalt = BE_Lib.FormatIBAN(oAdr.BankIBAN).Trim

                        Case Else
                            strInhalt = GibBankDaten(oAdr)

                    End Select
                    'Sonst-Daten
                Case 19 + offset
                    Select Case SonderFkt

                        Case "B"
                            ' AnredeSchlüssel 4 switches from birth data to register data:
                            ' register court instead of birthplace here, HR number instead of
                            ' birth date in the default case.
                            If oAdr.AnredeSchlüssel = 4 Then
                                strInhalt = oAdr.Registergericht
                            Else
                                strInhalt = oAdr.GeburtsOrt
                            End If

                        Case "N"
                            strInhalt = oAdr.Staatsangehoerigkeit

                        Case "U"
                            strInhalt = oAdr.SteuerID
                        Case Else
                            If oAdr.AnredeSchlüssel = 4 Then
                                strInhalt = oAdr.HRNummer
                            Else
                                strInhalt = oAdr.GeburtsDatum
                            End If
                    End Select

                    'Sachbearbeiterdaten
                Case 20 + offset
                    ' Sondersonstfelder:
                    oAdr.Vertreter = Replace(oAdr.Vertreter, "A", "")
                    ' Together with the Replace above this normalises Vertreter on the object:
                    ' every "A" is removed and the text is cut at the first comma, so "A12,A15"
                    ' becomes "12"; the codes below read this value.
                    i = InStr(oAdr.Vertreter, ",")
                    If i > 0 Then
                        oAdr.Vertreter = Left(oAdr.Vertreter, i - 1)
                    End If
                    If SonderFkt.Length > 0 Then
                        Select Case SonderFkt
                            Case "D1" 'Adresse
                                ' D1 builds a one-line address, e.g. "Herr Max Muster, c/o, Weg 1,
                                ' 12345 Ort", with the salutation passed through HerrnZuHerr.
                                strInhalt = oAdr.AdressZeile1
                                If strInhalt.Length = 0 Then
                                    ' Für den Sonderbringer "Anwaltskanzlei"
                                    If oAdr.AnredeSchlüssel = 6 AndAlso RARuntime.Instance.RADat(145).Contains("B") Then
                                        strInhalt = "Anwaltskanzlei"
                                    Else
                                        strInhalt = oAdr.AnredeCode
                                    End If
                                End If
                                strInhalt = BE_Lib.HerrnZuHerr(strInhalt)
                                strInhalt = Trim$(strInhalt & Space(1) & oAdr.VorNachName)                    ' Name
                                AddZusatz(oAdr.AdressZusatz, strInhalt)   ' Zusatz
                                AddZusatz(oAdr.Straße, strInhalt)     ' Strasse
                                AddZusatz(oAdr.Ort, strInhalt)       '  Ort
                            Case "D2" ' Adresse II mit Angabe der Kontaktdaten
                                ' D2 builds the contact line, e.g. "Tel.: 1 oder 2, Mobil: 3, Fax:
                                ' 4" followed by the bank data; a missing first phone leaves only
                                ' the second.
                                strInhalt = oAdr.Telefon1
                                If strInhalt.Length > 0 Then
                                    If oAdr.Telefon2.Length > 0 Then
                                        strInhalt &= " oder " + oAdr.Telefon2
                                    End If
                                Else
                                    strInhalt = oAdr.Telefon2
                                End If
                                If strInhalt.Length > 0 Then
                                    strInhalt = "Tel.: " + strInhalt
                                End If
                                AddZusatz(oAdr.TelMobil, strInhalt, "Mobil: ") ' Mobil
                                AddZusatz(oAdr.Fax, strInhalt, "Fax: ") ' Fax
                                AddZusatz(oAdr.Mail, strInhalt, "E-Mail: ") ' Mail
                                AddZusatz(oAdr.HomePage, strInhalt, "Homepage: ") ' Home
                                Line2 = GibBankDaten(oAdr)
                                AddZusatz(Line2, strInhalt) ' Bank

                            Case "A" ' Ansprechpartner
                                strInhalt = oAdr.Vertreter

                            Case "B" ' Geburtsname
                                strInhalt = oAdr.GeburtsName
                            Case "E" ' EVS
                                strInhalt = oAdr.EVersandVorgabe
                            Case "G" ' Geburtstag mit Namen
                                ' G gives "geb. am <date>, <birth name>, <birthplace>" only for an
                                ' AnredeSchlüssel other than 4 and a non-empty birth date.
                                If oAdr.AnredeSchlüssel <> 4 Then
                                    If Len(oAdr.GeburtsDatum) > 0 Then
                                        strInhalt = "geb. am " + oAdr.GeburtsDatum
                                        AddZusatz(oAdr.GeburtsName, strInhalt)
                                        AddZusatz(oAdr.GeburtsOrt, strInhalt)
                                    End If
                                End If

                            Case "S"
                                strInhalt = oAdr.SteuerID
                            Case "V" ' Kundendaten
                                strInhalt = oAdr.Notiz

                            Case "C" ' Liste der Ansprechpartner
                                strInhalt = GetAllAnsprechpartnerZurAkte(oAdr)

                            Case Else ' Geburtsname oder Vorgang
                                ' Birth name and Vertreter are joined by " / " when both exist,
                                ' e.g. "Müller / 12".
                                strInhalt = oAdr.GeburtsName
                                If strInhalt.Length > 0 AndAlso oAdr.Vertreter.Length > 0 Then
                                    strInhalt &= " / "
                                End If
                                strInhalt &= oAdr.Vertreter
                        End Select
                    Else
                        strInhalt = oAdr.GeburtsName
                        If strInhalt.Length > 0 AndAlso oAdr.Vertreter.Length > 0 Then
                            strInhalt &= " / "
                        End If
                        strInhalt &= oAdr.Vertreter
                    End If

                Case 56 'aktuelles Datum
                    strInhalt = modRADatumF.GibRAdatum(Now(), False)
                Case 57 'Aktenzeichen
                    ' Only for a non-zero file number. Jahr is number and Jahrgang, e.g. 15 and
                    ' "08" give "15/08"; with entry 146 containing "AL" or entry 141 containing
                    ' "A" FaktenSchlummerVernuesselung builds the number, otherwise it is Jahr +
                    ' Sachbearbeiter + Referat, plus the file type when entry 100 contains "i".
                    If xAK.AktenNummer Then
                        Dim Jahr As String = CStr(Format(xAK.AktenNummer, "")) + "/" + Trim$(xAK.AktenJahrgang)
                        Dim Ref As String = xAK.ReferatsKennzeichen
                        Dim Art As String = xAK.AktenArt
                        Dim Sachbearbeiter As String = xAK.Sachbearbeiter1stell
                        If RARuntime.Instance.RADat(146).Contains("AL") OrElse RARuntime.Instance.RADat(141).Contains("A") Then
                            strInhalt = FaktenSchlummerVernuesselung(Jahr, Ref, Art, Sachbearbeiter)
                        Else
                            strInhalt = Jahr + Sachbearbeiter + Ref
                            If RARuntime.Instance.RADat(100).Contains("i") Then
                                strInhalt &= Art
                            End If
                        End If
                    End If
                Case 58 'UserID
                    ' An empty dictation code becomes the stop mark "??".
                    strInhalt = Trim$(RARuntime.Instance.RABenutzer.sDiktatzeichen)
                    If Len(strInhalt) = 0 Then strInhalt = "??"

                    'Sachvortext
                Case 69
                    If SonderFkt = "B" Then
                        strInhalt = xAK.AktenSBsafeID
                    Else
                        strInhalt = xAK.AktenSachLang
                    End If

                    'Kundendaten
                Case 70
                    ' Notes of client rank 1, taken from the arrays read by ReplaceRubrum.
                    If Not madrMandant(1) Is Nothing Then
                        strInhalt = madrMandant(1).Notiz
                    End If

                    'Ablagenummer
                Case 71
                    strInhalt = xAK.AblageNummer

                    'Ablagedatum
                Case 72
                    strInhalt = xAK.AblageDatum

                    'Aktenart
                Case 73
                    strInhalt = xAK.AktenArt

                    'Allgemeine Bemerkung
                Case 74
                    strInhalt = xAK.AllgBemerkung

                    'Anlagedatum
                Case 75
                    strInhalt = xAK.AnlageDatum

                    'Aufbewahrungsdauer
                Case 76
                    ' 3 gives "3 Jahre", 1 gives "1 Jahr", 0 or less gives nothing.
                    Dim ad As Integer = xAK.Aufbewahrungsdauer
                    If ad > 0 Then
                        strInhalt = ad.ToString & " Jahr"
                        If ad > 1 Then
                            strInhalt &= "e"
                        End If
                    End If

                Case 77
                    ' Values other than 1 and 2 count as not yet checked.
                    Select Case xAK.PruefungGwG
                        Case 1
                            strInhalt = "Kein Verpflichteter gem. § 2 Abs. 1 Nr. 10 GwG"
                        Case 2
                            strInhalt = "Verpflichteter gem. § 2 Abs. 1 Nr. 10 GwG"
                        Case Else
                            strInhalt = "Noch nicht erfolgt"
                    End Select

                Case Else
                    ' Unknown numbers, including the 1000 set by ReplaceRubrum, return an empty
                    ' string.
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetContent", "UNGÜLTIGER PLATZHALTER:", iNumberPH.ToString)

            End Select

        Catch ex As Exception
            ' An exception leaves strInhalt as far as it had been built; the Finally block still
            ' trims it.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then oXPTrace.Monitor("GetContent", iNumberPH.ToString + SonderFkt, ex.Message)

        Finally
            If strInhalt Is Nothing Then strInhalt = String.Empty Else strInhalt = strInhalt.Trim

        End Try

        Return strInhalt

    End Function

    ''' <summary>
    ''' Joins the names of the contact persons listed for the file, comma separated, e.g. "Herr A,
    ''' Frau B". Each stored index is translated with APGibInternenAusEchtemIndex; indices not
    ''' positive before or after that, and empty names, are skipped.
    ''' </summary>
    Private Function GetAllAnsprechpartnerZurAkte(oAdresse As XAdresse) As String

        GetAllAnsprechpartnerZurAkte = String.Empty

        If oAdresse.AnsprechpartnerAusAkte IsNot Nothing Then

            For Each iNdx As Integer In oAdresse.AnsprechpartnerAusAkte
                Dim sNam As String

                If iNdx > 0 Then
                    iNdx = oAdresse.APGibInternenAusEchtemIndex(iNdx)
                End If

                If iNdx > 0 Then
                    sNam = oAdresse(iNdx).Replace("Herrn ", "Herr ")
                Else
                    sNam = Nothing
                End If

                If String.IsNullOrEmpty(sNam) = False Then
                    If GetAllAnsprechpartnerZurAkte.Length > 0 Then GetAllAnsprechpartnerZurAkte &= ", "
                    GetAllAnsprechpartnerZurAkte &= sNam
                End If

            Next

        End If

    End Function

    ''' <summary>
    ''' Clears the visible text of each RTF line containing sSubst while keeping control words and
    ''' braces. The line runs from after the preceding "\par " (for the first line, from after the
    ''' last "}" before the line end) up to the next "\par ", which is kept.
    ''' </summary>
    Private Sub LoescheInhaltVonZeilen(ByRef sText As String, ByVal sSubst As String)

        Try

            ' Suche des Substituts
            Dim dll, dlr, d0, dlmy As Integer
            dll = InStr(sText, sSubst)
            Do While dll > 0

                ' Es gibt dann
                ' - ein Zeilenende; Beginn der Lösch-Zeile: dlr:
                ' - und ein folgendes Zeilenende; Ende der Lösch-Zeile d0:

                dlr = InStrRev(sText, "\par ", dll)
                ' d0 is the next "\par " at or after the marker, or one past the end when there is
                ' none.
                d0 = InStr(dll, sText, "\par ")
                If d0 = 0 Then d0 = Len(sText) + 1
                If d0 > dlr Then

                    ' Beginn der Lösch-Zeile anpassen
                    If dlr = 0 Then   ' erste Zeile:
                        ' For the first line the deletion starts after the last "}" before the
                        ' line end, or at position 1 without one.
                        dlmy = InStrRev(sText, "}", d0)
                        If dlmy = 0 Then
                            dlr = 1
                        Else
                            dlr = dlmy + 1
                        End If
                    Else              ' alle anderen:
                        ' Skips the five characters of "\par ".
                        dlr += 5
                    End If

                    ' hier wird gelöscht
                    Dim s As String = Mid$(sText, dlr, d0 - dlr)
                    ' Removes the marker and the escaped characters "\{", "\}" and "\\", which the
                    ' filter below would otherwise take for control syntax.
                    s = Replace(s, sSubst, "")
                    s = Replace(s, "\{", "")
                    s = Replace(s, "\}", "")
                    s = Replace(s, "\\", "")

                    ' zurücksetzen aller \' - Zeichen:
                    dlmy = InStr(s, "\'")
                    ' Drops each hex escape such as "\'e4" as four characters.
                    Do While dlmy > 0
                        s = Left(s, dlmy - 1) + Mid(s, dlmy + 4)
                        dlmy = InStr(s, "\'")
                    Loop

                    ' hier erfolgt nun die Reduktion aller Zeichen außer \xxxx - Befehlen
                    ' und den { } - Zeichen
                    If Len(s) > 0 Then                'Schleife zur Filterung
                        ' Walks the line: a control word is skipped up to and including the next
                        ' space, braces and line breaks are kept, every other character becomes
                        ' Chr(1) and is removed afterwards. A control word without a following
                        ' space ends the filtering and leaves the rest. Example "\b Hallo\b0 "
                        ' leaves "\b \b0 ".
                        Dim xs As Integer = 1
                        Do

                            Select Case Mid(s, xs, 1)
                                Case "\"
                                    dlmy = InStr(xs, s, " ")
                                    If dlmy <= 0 Then
                                        Exit Do
                                    Else
                                        xs = dlmy + 1
                                    End If
                                Case "{", "}", Chr(13), Chr(10)
                                    xs = xs + 1
                                Case Else
                                    ' Ersetzung eines Zeichens durch Lösch-Marke
                                    s = Left(s, xs - 1) + Chr(1) + Mid(s, xs + 1)
                                    xs = xs + 1
                            End Select

                        Loop Until xs > Len(s)

                        ' Lösch Marken entfernen
                        s = Replace(s, Chr(1), "")
                    End If


                    ' The cleaned line replaces the original; the search then continues one
                    ' character after the previous marker position.
                    sText = Left(sText, dlr - 1) & s & Mid(sText, d0)

                End If

                dll = InStr(dll + 1, sText, sSubst)

            Loop

        Catch ex As Exception

            _Tracer.LogErr(ex)

        End Try

    End Sub

#End Region


#Region "RTF-Funktionen"

#Region "Public Properties"

    Private Property Modus() As XPLATZHALTER_BETRIEBSMODUS
        Get
            Return xmodus
        End Get
        Set(value As XPLATZHALTER_BETRIEBSMODUS)
            xmodus = value
        End Set
    End Property

    Public Property ParentWindowID As Integer
        Get
            Return Me.xParentWindowID
        End Get
        Set(value As Integer)
            Me.xParentWindowID = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Liefert die wichtigsten Informationen des Ansprechpartners - so weit 
    ''' in <see cref="GibDINAdresse"/> bekannt.
    ''' </summary>
    ''' <param name="sAnredeName">Wenn Länge>0, dann wurde sie in <see cref="mAnsprechpartner"/> übertragen</param>
    ''' <param name="sBriefanrede">Wenn Länge>0, dann wurde sie in <see cref="mAnsprechpartner"/> übertragen</param>
    ''' <param name="sEMail">Wenn Länge>0, dann wurde sie in <see cref="mAnsprechpartner"/> übertragen</param>
    ''' <param name="sFax">Wenn Länge>0, dann wurde sie in <see cref="mAnsprechpartner"/> übertragen</param>
    ''' <param name="sdummy">Index des Ansprechpartners</param>
    ''' <returns>0/1--> keine Daten/Daten</returns>
    Public Function GibAnsprechpartnerDaten(ByRef sAnredeName As String, _
                                      ByRef sBriefanrede As String, _
                                      ByRef sEMail As String, _
                                      ByRef sFax As String, _
                                      ByRef sdummy As String) As Integer
        ' Reads what GibDINAdresse stored: each ByRef argument is overwritten only when the stored
        ' value is non-empty, so callers otherwise keep their defaults. sdummy always gets the
        ' index; the result is 0 for index 0, else 1.
        With mAnsprechpartner
            If Len(.sAnredeName) Then sAnredeName = .sAnredeName
            If Len(.sBriefanrede) Then sBriefanrede = .sBriefanrede
            If Len(.sEMail) Then sEMail = .sEMail
            If Len(.sFax) Then sFax = .sFax
            sdummy = .lIndex.ToString
            If .lIndex = 0 Then
                Return 0
            End If
        End With
        Return 1
    End Function

    ''' <summary>
    ''' Erzeugt den DIN-Basis-Adresstext inklusive der Anrede. 
    ''' </summary>
    ''' <param name="vsAktennummer">Aktennummer, unter der der Brief abgelegt werden soll.</param>
    ''' <param name="vsAdressnummer">Die Adressnummer (absoluter Datenindex).</param>
    ''' <param name="vsExtra">a) R1:  Statt DIN-Adresse RTF-Textstring erstellen
    ''' b) P1:  Postfach berücksichtigen
    ''' c) V0: Kein Vertreter
    ''' d) N1: alle Vornamen
    ''' e) A n: die ID oder die Liste der Ids des Ansprechpartners</param>
    ''' <returns>Adresstext oder Leerstring</returns>
    Public Function GibDINAdresse(ByVal vsAktennummer As String, ByVal vsAdressnummer As String, ByVal vsExtra As String) As String

        ' parameter starts at 0 and collects bdph flags with Or from the codes found in vsExtra.
        Dim parameter As xBriefdateiPH.bdphParameter
        Dim i, p As Integer
        Dim briefobj As xBriefdateiPH
        Dim dasWerteRuebergabeData As xBriefData
        Dim d As String = String.Empty   ' String der Rückgabewerte

        If vsAktennummer Is Nothing Then vsAktennummer = String.Empty
        If vsAdressnummer Is Nothing Then vsAdressnummer = String.Empty
        If vsExtra Is Nothing Then vsExtra = String.Empty

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalter) Then
            oXPTrace.Monitor("GibDINAdresse", "Aktennummer: " & vsAktennummer & " Adresse: " & vsAdressnummer & " Extra: " & vsExtra)
        End If

        Try

            ' Without an address number an empty string is returned and mAnsprechpartner stays
            ' untouched.
            If (Len(Trim(vsAdressnummer))) = 0 Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then
                    oXPTrace.Monitor("GibDINAdresse", "Adressnummer nicht gefunden")
                End If

                Exit Try
            End If

            briefobj = New xBriefdateiPH


            ' Upper-casing makes codes such as "r1" or "a3" work as well.
            vsExtra = UCase(vsExtra)            ' Groß-Kleinschreibung zurücksetzen

            ' RTF statt DIN-Text erzeugen
            If InStr(vsExtra, "R1") Then
                parameter = xBriefdateiPH.bdphParameter.bdphDINalsRTF
            End If

            ' Prüfen, ob ein Vertreter eingesetzt werden soll-nicht
            If InStr(vsExtra, "V0") Then
                parameter = parameter Or xBriefdateiPH.bdphParameter.bdphKeinVertreter
            End If

            ' Prüfen, ob das Postfach genommen werden soll:
            p = InStr(vsExtra, "P")
            ' Only the digit right after the first "P" counts: "P1" takes the post box, "P0" does
            ' not.
            If p Then
                If Val(Mid(vsExtra, p + 1, 1)) = 1 Then
                    parameter = parameter Or xBriefdateiPH.bdphParameter.bdphNimmPostfach
                End If
            End If

            ' Alle Vornamen im Adressblock verwenden:
            If InStr(vsExtra, "N1") <> 0 Then
                parameter = parameter Or xBriefdateiPH.bdphParameter.bdphAlleVornamen
            End If

            briefobj.bdphSchalter = parameter

            i = InStr(vsExtra, "A")  ' Ansprechpartnersteuerung
            ' Everything after the first "A" controls the contact person: ";M…" gives index -2;
            ' text containing ";" gives index 255 and the list up to the last ";" with a leading
            ' ";", so "A1;4;" yields ";1;4"; otherwise the number itself, with 0 or non-numeric
            ' text turned into -1.
            If i Then
                vsExtra = Mid(vsExtra, i + 1)
                If vsExtra.StartsWith(";M") Then
                    briefobj.lIndexAnsprechpartner = -2
                Else
                    i = InStrRev(vsExtra, ";")
                    If i Then
                        briefobj.lIndexAnsprechpartner = 255
                        briefobj.sIndexeAnsprechpartner = ";" & Left(vsExtra, i - 1)
                    Else
                        briefobj.lIndexAnsprechpartner = CInt(Val(vsExtra))
                        If briefobj.lIndexAnsprechpartner = CType(0, Integer) Then briefobj.lIndexAnsprechpartner = -1
                    End If
                End If
            End If

            briefobj.sAdressnummer = vsAdressnummer    ' absoluter DataIndex
            briefobj.sAktenNummer = vsAktennummer
            ' WerteAus computes the address for the given number and file using the switches and
            ' contact settings set above.
            dasWerteRuebergabeData = briefobj.WerteAus

            d = dasWerteRuebergabeData.sDINPlatzhalter

            With mAnsprechpartner
                ' lIndex is always overwritten, the other fields only with non-empty values, so
                ' text from an earlier call survives when the new call delivers none.
                .lIndex = dasWerteRuebergabeData.lIndexAnsprechpartner
                If Len(dasWerteRuebergabeData.sAnredeName) Then .sAnredeName = dasWerteRuebergabeData.sAnredeName
                If Len(dasWerteRuebergabeData.sBriefanrede) Then .sBriefanrede = dasWerteRuebergabeData.sBriefanrede
                If Len(dasWerteRuebergabeData.sEMail) Then .sEMail = dasWerteRuebergabeData.sEMail
                If Len(dasWerteRuebergabeData.sFax) Then .sFax = dasWerteRuebergabeData.sFax
            End With

        Catch ex As Exception
            _Tracer.LogErr(ex)
        End Try

        dasWerteRuebergabeData = Nothing
        briefobj = Nothing

        If oXPTrace.RADebugFlag(XPtraceSysDebug.FunctionLeave) Then
            ' Line breaks are shown as "|" in the trace.
            Dim rückgabe As String = d.Replace(vbCrLf, "|")
            oXPTrace.Monitor("GibDINAdresse", "Rückgabe:", rückgabe)
        End If

        Return d

    End Function

#End Region

#Region "Private variables and functions"

    ''' <summary>
    ''' Creates xAK on first use and clears the shared subject lines only then; an existing XAkte,
    ''' including the fresh one set at the end of ReplaceRubrumWDM, leaves BetreffDataArray as it
    ''' is.
    ''' </summary>
    Private Sub InitialisiereAkte()
        ' Initialisieren / Aktion bei NULL / Nothing
        If xAK Is Nothing Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("InitialisiereAkte", "New XAkte")
            ' Akte instantiieren
            xAK = New XAkte
            xAK.AktenID = String.Empty
            ' Platzhalter-Array als Fremdaufrufer initialisieren
            PLHalter.BetreffDataArray(1) = ""
            PLHalter.BetreffDataArray(2) = ""
            PLHalter.BetreffDataArray(3) = ""
        End If
    End Sub

#Region "RTF-WDM"

    ''' <summary>
    ''' Finds the last "&amp;&amp;*Maske:" marker, returns the trimmed text between it and the next
    ''' "\par " as mask name and removes marker and name from sText, keeping the "\par ". Example
    ''' "x&amp;&amp;*Maske: ABC\par y" returns "ABC" and leaves "x\par y"; 9 is the length of
    ''' "&amp;&amp;*Maske:". Without a following "\par " nothing changes.
    ''' </summary>
    Private Function GetMaskWDM(ByRef sText As String) As String

        GetMaskWDM = String.Empty

        Dim lStartPos = sText.LastIndexOf("&&*Maske:", StringComparison.OrdinalIgnoreCase)
        If lStartPos > -1 Then
            Dim iEndOffs = sText.IndexOf("\par ", lStartPos)
            If iEndOffs > lStartPos Then
                GetMaskWDM = sText.Substring(lStartPos + 9, iEndOffs - lStartPos - 9).Trim()
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetMaskWDM", GetMaskWDM)
                sText = sText.Substring(0, lStartPos) & sText.Substring(iEndOffs)
            End If
        End If

    End Function

    ''' <summary>
    ''' Splits the text at the first "&amp;&amp;*Maske:" marker: the part before it is replaced with
    ''' the current mask, the rest from its "\par " on recursively with the mask named in the
    ''' marker. Example with sMask "M1": "T1&amp;&amp;*Maske:M2\par T2" gives ReplaceWDM of "T1"
    ''' with M1 followed by ReplaceWDM of "\par T2" with M2.
    ''' </summary>
    Private Function ReplaceWDMwithMasks(AktenNummer As String, sText As String, sMask As String) As String

        Dim iStartPos = sText.IndexOf("&&*Maske:", StringComparison.OrdinalIgnoreCase)
        If iStartPos > -1 Then
            Dim iEndOffs = sText.IndexOf("\par ", iStartPos)
            If iEndOffs > iStartPos Then
                Dim sMask2 = sText.Substring(iStartPos + 9, iEndOffs - iStartPos - 9).Trim()
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Next Mask:", sMask2)
                Return ReplaceWDM(AktenNummer, sText.Substring(0, iStartPos), sMask) & ReplaceWDMwithMasks(AktenNummer, sText.Substring(iEndOffs), sMask2)
            Else
                ' A marker without a following "\par " stops the splitting with a message, and the
                ' text from here on is returned without WDM replacement.
                MsgBox("FEHLER: '&&*Maske:' vorhanden ohne '\par '", , "ReplaceWDMwithMasks")
                Return sText
            End If
        Else
            Return ReplaceWDM(AktenNummer, sText, sMask)
        End If

    End Function
#End Region

    ''' <summary>
    ''' Findet in dem <paramref name="RubrumWDMString"/> Platzhalter, ersetzt sie über die
    ''' <see cref="ReplaceRubrum"/>-Funktion und ersetzt anschließend die WDM-Platzhalter durch 
    ''' die zugehörigen Daten der Akte. 
    ''' </summary>
    ''' <param name="cAkte">Die Akte, die die Daten als Grundlage dient.</param>
    ''' <param name="AktenNummer">Korrespondenzkürzel der Akte. Bsp.: 15/08.I1</param>
    ''' <param name="RubrumWDMString">Durchsucht auf Platzhalter.</param>
    ''' <param name="WDMMaske">Name der zu verwendenden Maske; leer = aus dem Text bzw. der Akte ermitteln.</param>
    Public Function ReplaceRubrumWDM(ByRef cAkte As clsAkte, ByVal AktenNummer As String, ByVal RubrumWDMString As String, Optional WDMMaske As String = "") As String

        Dim rText As String = Nothing
        Dim bCheck As Boolean
        Dim sBefor As String
        Dim sAfter As String
        Dim sFieldOfWDM As String
        Dim lOffs As Integer
        Dim lLen As Integer
        Dim bHTMLpreparationRequired As Boolean = False
        Dim bAddMaskAtEnd As Boolean = False

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalter) Then
            oXPTrace.Monitor("ReplaceRubrumWDM")
        End If

        ' Returns the input unchanged when there is no file number, only whitespace or no "<" at
        ' all.
        If String.IsNullOrEmpty(AktenNummer) Then
            bCheck = False
        ElseIf String.IsNullOrWhiteSpace(RubrumWDMString) Then
            bCheck = False
        Else
            bCheck = RubrumWDMString.Contains("<")
        End If

        If bCheck = False Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.FunctionLeave) Then
                oXPTrace.Monitor("ReplaceRubrumWDM", "keine Ersetzungen")
            End If
            Return RubrumWDMString
        End If

        If mbModusHTML AndAlso RubrumWDMString.Contains("&lt;") AndAlso RubrumWDMString.Contains("&gt;") Then
            ' In HTML mode real tags are parked as Chr(2) and Chr(3), and escaped "&lt;" and
            ' "&gt;" become "<" and ">", so placeholders typed as visible text can be found:
            ' "<b>&lt;$13&gt;</b>" becomes Chr(2)+"b"+Chr(3)+"<$13>"+… The reverse step at the end
            ' escapes first and restores the tags afterwards; the other order would escape the
            ' real tags too.
            bHTMLpreparationRequired = True
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrumWDM", "HTML Modus")
            RubrumWDMString = RubrumWDMString.Replace("<", Chr(2)).Replace(">", Chr(3)).Replace("&lt;", "<").Replace("&gt;", ">")
        End If

        If WDMMaske Is Nothing Then WDMMaske = String.Empty

        Try

            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("ReplaceRubrumWDM", "AktenNr: " & AktenNummer)
                oXPTrace.Monitor("ReplaceRubrumWDM", "Maske: " & WDMMaske)
            End If

            InitialisiereAkte()


            ' Text vor dem ersten Platzhalter abtrennen
            lOffs = InStr(RubrumWDMString, "<")
            ' sBefor is everything before the first "<", sFieldOfWDM everything from it; lLen is
            ' the position of the last ">" within that part.
            sBefor = Left(RubrumWDMString, lOffs - 1)
            sFieldOfWDM = Mid(RubrumWDMString, lOffs)
            lLen = InStrRev(sFieldOfWDM, ">")
            If lLen > 0 Then
                ' wir haben ein schließendes Zeichen für das WDM Feld gefunden ; folglich String manipulieren

                If String.IsNullOrEmpty(WDMMaske) And (bHTMLpreparationRequired = False) Then
                    ' Without a given mask, and not in HTML mode, the mask comes from a marker in
                    ' sBefor, which is removed there; bAddMaskAtEnd then lets later markers in the
                    ' field switch masks.
                    bAddMaskAtEnd = True
                    WDMMaske = GetMaskWDM(sBefor)
                End If

                ' The field ends one character after the last ">": for "<$13> rest" lLen is 5, the
                ' field becomes "<$13> " and sAfter "rest".
                sAfter = Mid(sFieldOfWDM, lLen + 2)
                sFieldOfWDM = Left(sFieldOfWDM, lLen + 1)

                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("ReplaceRubrumWDM", "Aufruf ReplaceRubrum: &" & AktenNummer)
                End If

                RubrumWDMString = ReplaceRubrum(cAkte, "&" + AktenNummer, sFieldOfWDM)
                ' WDM replacement runs only if placeholder brackets remain after ReplaceRubrum.
                If RubrumWDMString.Contains("<") AndAlso RubrumWDMString.Contains(">") Then
                    If bAddMaskAtEnd Then
                        RubrumWDMString = ReplaceWDMwithMasks(AktenNummer, RubrumWDMString, WDMMaske)
                    Else
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrumWDM", "Aufruf ReplaceWDM: " & AktenNummer & ", Maske: " & WDMMaske)
                        RubrumWDMString = ReplaceWDM(AktenNummer, RubrumWDMString, WDMMaske)
                    End If
                ElseIf oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("ReplaceRubrumWDM", "ReplaceWDM skipped")
                End If
                rText = sBefor & RubrumWDMString & sAfter
            Else

                ' Without any ">" the rest still goes through both steps; ReplaceWDM then leaves
                ' it unchanged, since it needs both "<" and ">".
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrumWDM", "Aufruf ReplaceRubrum: &" & AktenNummer)

                RubrumWDMString = ReplaceRubrum(cAkte, "&" + AktenNummer, sFieldOfWDM)

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrumWDM", "Aufruf ReplaceWDM: " & AktenNummer & ", Maske: " & WDMMaske)
                RubrumWDMString = ReplaceWDM(AktenNummer, RubrumWDMString, WDMMaske)

                rText = sBefor & RubrumWDMString

            End If

            ' Replaces the file object of this call, so the next call starts from a fresh XAkte.
            xAK = New XAkte


        Catch ex As Exception

            _Tracer.LogErr(ex)
            BE_Lib.GenerateError(Err.Number, "ReplaceRubrumWDM")
            ' rText falls back to the text as far as it had been processed.
            If rText Is Nothing Then rText = RubrumWDMString

        End Try


        If mbModusRTF Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrumWDM", "Umlautwandlung")
            ' The umlaut conversion covers the whole result, including sBefor and sAfter.
            rText = PLHalter.UmlautNachRTF(rText)
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceRubrumWDM", "keine RTF-Wandlung")
        End If

        If bHTMLpreparationRequired Then
            rText = rText.Replace("<", "&lt;").Replace(">", "&gt;").Replace(Chr(2), "<").Replace(Chr(3), ">")
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.FunctionLeave) Then
            oXPTrace.Monitor("ReplaceRubrumWDM")
        End If

        Return rText

    End Function

    ''' <summary>
    ''' Replaces TVM field placeholders with the values of the file's data pool. The correspondence
    ''' code is split off, the mask chosen (given, or the file's Referat) and resolved to a pool,
    ''' the pool data loaded with GetDaten, and each field matched either by name search when no
    ''' placeholders were recorded or against PLHalter.PLArray. ReplaceUnknownWDMPlaceholder runs
    ''' last on the result.
    ''' </summary>
    Public Function ReplaceWDM(ByVal AktenNummer As String, ByVal RubrumWDMString As String, Optional WDMMaske As String = "") As String

        Dim i As Integer, k As Integer, m As Integer, zl As Integer, q As Integer
        Dim u As Short
        Dim akahmaske As String
        Dim stltab As String
        Dim zaehler As Integer
        Dim bashrep As String
        Dim WDM As WDMClass = Nothing
        Dim bIsNewWDM As Boolean = False
        Dim rPHMARKER As String ' Platzhaltermarker
        Dim rNCPlVal As String ' Ersatz des Platzhalters

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalter) Then
            oXPTrace.Monitor("ReplaceWDM")
        End If

        ' Ist-Sicherheitsmaßnahmen
        If RubrumWDMString Is Nothing Then RubrumWDMString = String.Empty
        If AktenNummer Is Nothing Then AktenNummer = String.Empty

        Try

            ' Prüfen ob eine Adressnummer mitgegeben wurde
            q = InStr(AktenNummer, ";")
            ' Only the part before ";" counts as file number here; address and subject parts are
            ' ignored.
            If q Then
                ' Adressnummer vorhanden
                AktenNummer = Left(AktenNummer, q - 1)
            End If

            ' Each of these early exits also skips ReplaceUnknownWDMPlaceholder, so the text comes
            ' back exactly as given.
            If String.IsNullOrWhiteSpace(AktenNummer) Then
                ' Akte nicht bestimmt, also Ende
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "Funktionsabbruch wegen fehlender Aktennummer")
                Exit Try
            End If

            If String.IsNullOrWhiteSpace(RubrumWDMString) Then
                ' Ersetzungswert nicht definiert, also Ende
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "Funktionsabbruch: kein Ersetzungswert übergeben")
                Exit Try
            End If

            ' Text, der keinerlei Ersetzung bedarf
            If RubrumWDMString.Contains("<") = False OrElse RubrumWDMString.Contains(">") = False Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "Funktionsabbruch: nichts zu ersetzen")
                Exit Try
            End If


            ' Etwas zu tun:

            If AktenNummer <> "Start" Then

                ' Fehler im Aktenkürzel? 
                If AktenNummer.Contains(",") Then
                    AktenNummer = AktenNummer.Replace(",", "/")
                End If
                If AktenNummer.Contains(".") Then
                    AktenNummer = AktenNummer.Replace(".", "/")
                End If

                ' Korrespondenzkürzel abtrennen:
                If Val(Right$(AktenNummer, 1)) = CType(0, Double) And Right$(AktenNummer, 1) <> "0" Then
                    ' A trailing non-digit is the correspondence code, e.g. "15/08B" gives "B" and
                    ' "15/08"; otherwise a trailing "I1" or "I2" is cut off, e.g. "15/08/I1" gives
                    ' "I1" and "15/08/". Val of a single non-digit is 0, hence the extra check
                    ' against "0".
                    KorrespondenzKürzel = Right$(AktenNummer, 1)
                    AktenNummer = Left$(AktenNummer, Len(AktenNummer) - 1)
                Else
                    If Right$(AktenNummer, 2) = "I1" OrElse Right$(AktenNummer, 2) = "I2" Then
                        KorrespondenzKürzel = Right$(AktenNummer, 2)
                        AktenNummer = Left$(AktenNummer, Len(AktenNummer) - 2)
                    Else
                        KorrespondenzKürzel = String.Empty
                    End If
                End If

                InitialisiereAkte()

                ' An empty mask or "??" means the file's Referat is used, for which xAK.AktenID is
                ' set first.
                If String.IsNullOrEmpty(WDMMaske) OrElse WDMMaske = "??" Then

                    xAK.AktenID = AktenNummer

                    akahmaske = Trim$(xAK.ReferatsKennzeichen)

                Else
                    akahmaske = Trim$(WDMMaske)
                End If

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "Referat: " & akahmaske)

                ' The shared variable table is recreated with bounds 150 and 1 on every run.
                ReDim PLHalter.wdm_variablen(150, 1)

                ' The new TVM data is used only when the conversion state has been reached and
                ' WDMClass reports status 2; status 1 shows a message and continues with bIsNewWDM
                ' False, so pool 0 is used.
                If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.TVMNET) Then
                    ' neue VS
                    WDM = New WDMClass()

                    Select Case WDM.Status
                        Case 0 ' AltVS genutzt
                        Case 1 ' Konvertierung läuft an einem anderen Arbeitsplatz
                            MsgBox("Ersetzen von TVM-Platzhaltern nicht möglich." & vbCr & _
                                   "Die Daten des TVM werden an einem Arbeitsplatz gerade konvertiert." & vbCr & vbCr & _
                                   "Bitte versuchen Sie es später noch einmal!", MsgBoxStyle.Exclamation, _
                                   "galvolin.bu.wdm - Hinweis")
                        Case 2  ' Konvertierung durchgeführt
                            bIsNewWDM = True
                    End Select

                Else
                    bIsNewWDM = False

                End If

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "Neuer WDM: " & bIsNewWDM.ToString)

                ' PLHalter.ReplaceRTFUmlaut is applied before any name matching whenever the text
                ' contains an RTF hex escape.
                If RubrumWDMString.Contains("\'") Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "Umlautwandlung...")
                    PLHalter.ReplaceRTFUmlaut(RubrumWDMString)
                End If

                Dim mask As WDMMaskenClass
                Dim pool As WDMPoolClass

                If bIsNewWDM Then

                    WDM.RefreshMaskenList(True)
                    ' Masks are keyed by upper-case name. Without a matching mask the Referat is
                    ' read as a number and looked up as pool, a non-numeric Referat becoming 0; no
                    ' pool means pool 0.
                    If WDM.Masken.ContainsKey(akahmaske.ToUpper) Then
                        mask = WDM.Masken.Item(akahmaske.ToUpper)
                    Else
                        mask = Nothing
                    End If

                    If mask Is Nothing Then
                        ' Versuche den Pool direkt über die Refnr, die dem Pool entspricht
                        pool = WDM.PoolList.PoolByReferat(CInt(Val(akahmaske)))
                        If pool Is Nothing Then
                            m = 0
                        Else
                            m = pool.PoolId
                        End If
                    Else
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "Maske: " & mask.Name)
                        m = mask.PoolId
                    End If
                Else
                    m = 0
                End If

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ReplaceWDM", "PoolID: " & m.ToString)

                WDM.VarNameSortOrder = WDMClass.eVARNAMESORTORDER.VNSORT_BY_LEN_DESC

                ' der Aufruf kann dauern, wenn Pool groß ist:
                WDM.GetDaten(m, AktenNummer)

                ' zl is the number of placeholders recorded in PLHalter.PLArray, 1-based. The new
                ' path searches each of them in the text as "<(nnn)Original>", nnn being its
                ' three-digit index, e.g. "<(001)Name>".
                zl = PLHalter.SearchPlatzhalterInRubrumWDMString(RubrumWDMString)

                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("ReplaceWDM", "Anzahl gefundener Platzhalter: " & zl.ToString)
                End If

                If WDM.Daten.bWDMVarsInitialized = False Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ReplaceWDM", "InitializeWDMVars...")
                    End If
                    WDM.Daten.InitializeWDMVars()
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ReplaceWDM", "InitializeWDMVars done")
                    End If
                End If

                Dim schalter As Boolean
                ' Field-by-field tracing happens only when debugging is on and parameter 256 is
                ' active.
                Dim bmy As Boolean = oXPTrace.RADebugFlag AndAlso BE_Lib.AufParameterAktiv(256)

                Dim wDMDaten As WDMDatenClass
                Dim dicKeys() As String

                ' The keys are copied into an array and each entry is then fetched by key.
                ReDim dicKeys(WDM.Daten.Count - 1)
                WDM.Daten.Keys.CopyTo(dicKeys, 0)

                For iKey As Integer = 0 To UBound(dicKeys)

                    wDMDaten = WDM.Daten.Item(dicKeys(iKey))
                    stltab = wDMDaten.Name

                    If zl = 0 Then
                        ' alter Replace

                        bashrep = wDMDaten.Value
                        ' Old path: a blank value becomes "??"; amounts are formatted with two
                        ' decimals and group separators of the current culture, e.g. 1234.5 as
                        ' 1,234.50 or 1.234,50.
                        If String.IsNullOrWhiteSpace(bashrep) Then
                            bashrep = "??"
                        End If
                        If wDMDaten.VarTyp = WDMDatenClass.VARTYPES.VAR_BETRAG AndAlso String.IsNullOrWhiteSpace(bashrep) = False AndAlso bashrep <> "??" Then
                            Try

                                bashrep = Format(Val(CDbl(bashrep)), "#,##0.00")

                            Catch ex As Exception
                                If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then oXPTrace.Monitor("ReplaceWDM", "Format Betrag", ex.Message)

                            End Try
                        End If

                        ' Finds the first occurrence of the name after "<", "<&", "<$" or "< " and
                        ' takes the spaces between name and ">" as padding, provided ">" follows
                        ' within 76 characters. Example "<Name   >": k − i = 8, m = 4, u = 1, so
                        ' three spaces. All four prefix forms are then replaced with that padding;
                        ' occurrences with other padding stay.
                        m = Len(stltab)
                        i = InStr(1, RubrumWDMString, "<" + stltab, vbTextCompare)
                        u = 1
                        If i = 0 Then
                            i = InStr(1, RubrumWDMString, "<&" + stltab, vbTextCompare)
                            u = 2
                            If i = 0 Then
                                i = InStr(1, RubrumWDMString, "<$" + stltab, vbTextCompare)
                                u = 2
                                If i = 0 Then
                                    i = InStr(1, RubrumWDMString, "< " + stltab, vbTextCompare)
                                    u = 2
                                End If
                            End If
                        End If

                        If i > 0 Then
                            k = InStr(i, RubrumWDMString, ">")
                            If k - i > 0 And k - i < 77 Then
                                stltab = Space$(k - i - (m + u))
                            Else
                                stltab = Space$(0)
                            End If
                        Else
                            stltab = Space$(0)
                        End If

                        RubrumWDMString = Replace(RubrumWDMString, "<" & wDMDaten.Name & stltab & ">", bashrep, , , vbTextCompare)
                        RubrumWDMString = Replace(RubrumWDMString, "< " & wDMDaten.Name & stltab & ">", bashrep, , , vbTextCompare)
                        RubrumWDMString = Replace(RubrumWDMString, "<&" & wDMDaten.Name & stltab & ">", bashrep, , , vbTextCompare)
                        RubrumWDMString = Replace(RubrumWDMString, "<$" & wDMDaten.Name & stltab & ">", bashrep, , , vbTextCompare)


                    Else                       ' NEUER Replace

                        ' New path: from here akahmaske holds the replacement value, not the mask
                        ' name.
                        If stltab Is Nothing Then
                            If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then
                                oXPTrace.Monitor("ReplaceWDM", "WDMDaten.Value.Name Is NOTHING")
                            End If
                            stltab = String.Empty
                        End If

                        If bmy Then oXPTrace.Monitor("suche:", stltab)

                        ' Alle gefundenen Platzhalter mit dem aktuellen TVM-Feld vergleichen
                        For zaehler = 1 To zl

                            schalter = False

                            ' A recorded placeholder matches when its Zusatzzeichen plus the field
                            ' name equals its trimmed name, ignoring case.
                            If String.IsNullOrEmpty(PLHalter.PLArray(zaehler).Name) Then

                                If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then oXPTrace.Monitor("ReplaceWDM", "PLArray(" & zaehler.ToString & "i).Name Is NOTHING")
                                akahmaske = Nothing

                            ElseIf String.IsNullOrEmpty(stltab) Then

                                akahmaske = Nothing

                            ElseIf String.Equals(PLHalter.PLArray(zaehler).Zusatzzeichen + stltab, PLHalter.PLArray(zaehler).Name.Trim, StringComparison.OrdinalIgnoreCase) Then

                                ' gefunden
                                schalter = True

                                Try
                                    ' hole Wert des Platzhalters
                                    bashrep = wDMDaten.Value
                                Catch ex As Exception
                                    If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then
                                        oXPTrace.Monitor("ReplaceWDM", "GetValue", ex.Message)
                                    End If
                                    bashrep = String.Empty
                                End Try


                                ' An empty value gives "??" in NORMAL and NUR_RUBRUM unless the
                                ' placeholder is flagged as no stop point, and "<&&:>" otherwise.
                                ' Amounts go through WandleInBetrag; text in RTF mode has CRLF
                                ' turned into "\par ".
                                If String.IsNullOrWhiteSpace(bashrep) Then
                                    If (xmodus = XPLATZHALTER_BETRIEBSMODUS.XPLATZHALTER_BETRIEBSMODUS_NORMAL Or xmodus = XPLATZHALTER_BETRIEBSMODUS.XPLATZHALTER_BETRIEBSMODUS_NUR_RUBRUM) And PLHalter.PLArray(zaehler).bKeineStoppstelle = False Then
                                        akahmaske = "??"
                                    Else
                                        'andere Stoppmarke
                                        akahmaske = "<&&:>"
                                    End If

                                ElseIf wDMDaten.VarTyp = WDMDatenClass.VARTYPES.VAR_BETRAG Then
                                    akahmaske = WandleInBetrag(bashrep)

                                Else   'Nicht-Nummer
                                    akahmaske = bashrep
                                    If mbModusRTF AndAlso akahmaske.Contains(vbCrLf) Then
                                        akahmaske = akahmaske.Replace(vbCrLf, "\par ")
                                    End If
                                End If

                            Else
                                akahmaske = Nothing
                            End If


                            If schalter Then

                                If oXPTrace.RADebugFlag Then oXPTrace.Monitor(stltab, akahmaske)

                                ' rPHMARKER beinhaltet den Ausdruck für die Suche <(zähler)abc>
                                rPHMARKER = "<" & "(" & Format(zaehler, "000") & ")" & PLHalter.PLArray(zaehler).Original & ">"
                                ' rNCPlVal beinhaltet den Platzhalterwert
                                rNCPlVal = PLHalter.PLArray(zaehler).GeschweifteKlammern & akahmaske

                                ' The value, prefixed with the placeholder's GeschweifteKlammern,
                                ' replaces its marker, ignoring case.
                                RubrumWDMString = Replace(RubrumWDMString, rPHMARKER, rNCPlVal, , , vbTextCompare)

                            End If

                        Next

                    End If

                Next

                ' aufräumen
                Try

                    ' Releases the pool data and masks; a failure here is only traced.
                    pool = Nothing
                    mask = Nothing

                    If WDM IsNot Nothing Then

                        If WDM.Daten IsNot Nothing Then
                            WDM.Daten.Clear()
                            WDM.Daten = Nothing
                        End If

                        If WDM.Masken IsNot Nothing Then
                            WDM.Masken.Clear()
                            WDM.Masken = Nothing
                        End If

                        WDM = Nothing
                    End If

                Catch ex As Exception
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then
                        oXPTrace.Monitor("ReplaceWDM", "clean up", ex.Message)
                    End If
                End Try

            Else
                ' Start-Lizenz
                If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then
                    ' Under the "Start" file number no field is replaced, but the pass below still
                    ' runs.
                    oXPTrace.Monitor("ReplaceWDM", "Start-Lizenz nicht unterstützt!")
                End If
            End If

            ' Runs on every path that gets past the early exits, including "Start", with the mode
            ' passed as Short.
            RubrumWDMString = PLHalter.ReplaceUnknownWDMPlaceholder(RubrumWDMString, CType(xmodus, Short))

        Catch ex As Exception

            _Tracer.LogErr(ex)

        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.FunctionLeave) Then
            oXPTrace.Monitor("ReplaceWDM")
        End If

        Return RubrumWDMString

    End Function

#End Region

#End Region

#Region "Funktionsteile"

#Region "WDM"

    Private Function VertreterAusweisen() As Boolean

        Dim iniDatei As String
        Dim s, x As String

        With RARuntime.Instance
            ' Reads "VertRubRum" in section "Allgemein" of 32TEXT.INI in the user's folder
            ' BENUTZER\<number> under the pool path; a missing or non-numeric entry gives 0 and
            ' thus False. It is read again for every placeholder that asks.
            iniDatei = .RAAddBackSlash(.RAPlatz.sPoolPath) & "BENUTZER\" & .RABenutzer.lNummer.ToString & "\32TEXT.INI"
            s = .RAGetProfile("Allgemein", "VertRubRum", "", iniDatei)

            x = s
        End With

        VertreterAusweisen = Val(x) <> CType(0, Double)

    End Function

    Private Function WandleInBetrag(ByVal sWert As String) As String

        ' Empty text counts as 0, and unparsable text is traced and gives 0 too, so the result is
        ' always a number with two decimals and the current culture's separators.
        Dim d As Double = 0

        Try

            If String.IsNullOrEmpty(sWert) Then sWert = "0"
            d = CType(sWert, Double)

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then
                oXPTrace.Monitor("WandleInBetrag", sWert, ex.Message)
            End If

        End Try

        Return d.ToString("#,##0.00")

    End Function
#End Region

#End Region

#Region "Initialisation"
    ''' <summary>
    ''' Called from Init; resets the recursion guard and sets the deletion marker.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        recursion = 0
        ksDelSubst = ""

    End Sub
    ''' <summary>
    ''' RTF mode affects the representative text, multi-line values in ReplaceWDM and the final
    ''' umlaut conversion.
    ''' </summary>
    Public Sub New(ByVal bModusRTF As Boolean, Optional ByVal sAufruferInstanz As String = Nothing)
        MyBase.New()
        Me.mbModusRTF = bModusRTF

        Init(sAufruferInstanz)
    End Sub

    ''' <summary>
    ''' HTML mode enables the escape round trip in ReplaceRubrumWDM.
    ''' </summary>
    Public Sub New(ByVal bModusRTF As Boolean, ByVal bModusHTML As Boolean, Optional ByVal sAufruferInstanz As String = Nothing)
        MyBase.New()
        Me.mbModusRTF = bModusRTF
        Me.mbModusHTML = bModusHTML

        Init(sAufruferInstanz)
    End Sub

    ''' <summary>
    ''' Both output modes stay False.
    ''' </summary>
    Public Sub New(Optional ByVal sAufruferInstanz As String = Nothing)
        MyBase.New()
        Init(sAufruferInstanz)
    End Sub

    ''' <summary>
    ''' Shared by all constructors; creates the tracers every method relies on.
    ''' </summary>
    Private Sub Init(ByVal sAufruferInstanz As String)

        If sAufruferInstanz IsNot Nothing Then
            sAufrufer = sAufruferInstanz
        Else
            sAufrufer = String.Empty
        End If

        oXPTrace = New XPTrace("XPlatzhalter", XPtraceAssemblyDebug.FormLib)
        _Tracer = New clsTraceNet("", oXPTrace)

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalter) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        Class_Initialize_Renamed()

    End Sub
#End Region

#Region "ReplaceRubrum - Blockersetzer"

    ''' <summary>
    ''' zerteilt den Rubrumsblock in diverse mit Trennmarker und übergibt die Abschnitte
    ''' dem Ersetzer.
    ''' </summary>
    ''' <param name="vsText"></param>
    ''' <returns></returns>
    Private Function ErsetzeBlockweise(ByRef vsText As String) As Boolean

        ' Splits at "<$B+>" and works from the last piece backwards: each piece must contain
        ' "<$B->"; the part before it is expanded by ErsetzeBlock and, with the rest, appended to
        ' the previous piece, so nested blocks expand innermost first. Example "A<$B+>X<$B->C"
        ' gives "A" + expanded "X" + "C". A piece without "<$B->", or a leftover one in piece 0,
        ' returns False with vsText unchanged.
        Dim i, diBrack As Integer, daS() As String

        Try
            daS = Split(vsText, "<$B+>")
            i = UBound(daS)
            Do
                diBrack = InStr(daS(i), "<$B->")
                If diBrack Then
                    Dim dsBlock As String = Left(daS(i), diBrack - 1)
                    dsBlock = ErsetzeBlock(dsBlock)
                    daS(i - 1) += dsBlock + Mid(daS(i), diBrack + 5)
                    daS(i) = ""
                    i -= 1
                Else
                    Exit Try
                End If
            Loop Until i = 0

            diBrack = InStr(daS(0), "<$B->")
            If diBrack = 0 Then
                ' Block komplett..
                vsText = daS(0)
                Return True
            End If
            Return False

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ' Fehlermeldung nicht unterdrücken
            '----------------------------------- 
            BE_Lib.GenerateError(Err.Number, "ErsetzeBlockweise")
        End Try

    End Function

    ''' <summary>
    ''' ersetzt die übergebene Zeichenkette mit der übergebenen Anzahl 
    ''' von Ausdrücken
    ''' </summary>
    ''' <param name="vsText"></param>
    ''' <returns></returns>
    Private Function ErsetzeBlock(ByVal vsText As String) As String

        ' Expands one block once per participant of the group its placeholders belong to and
        ' concatenates the copies. The group number comes back in i from ReadRubrumDatenMulti: 1
        ' clients, 2 opponents, 3 Streitverkündete.
        Dim i, j As Integer
        Dim dlStart, dlEnde As Integer
        Dim Rubrum() As PLHalter.RubrumType = Nothing
        Dim RubrumReiner As String = String.Empty  ' Spezialrubrum
        Dim dsAus As String = String.Empty           ' Rückgabewert

        Dim Rol As Beteiligtenrolle
        Dim pRol As clsParteirollenPh = Nothing

        Try
            i = 0
            ' Anzahl der Mandantengruppen ermitteln
            PLHalter.ReadRubrumDatenMulti(vsText, Rubrum, i)

            ' A group number of 0 leaves the block text unchanged.
            If i Then
                ' Gruppen gefunden;
                If madrAnzahl(i) > 0 Then

                    ' Each copy gets the placeholders of participant j, the party-role endings
                    ' (not for group 3), the GBEV section check (group 2) and numbering j, or 0
                    ' when the group has only one participant.
                    For j = 1 To madrAnzahl(i)
                        RubrumReiner = vsText
                        ' eine Beteiligtengruppe auf vollzähligkeit untersuchen und
                        ' die Platzhalter ersetzen
                        ErsetzeRubrumImBlock(Rubrum, j)

                        RubrumReiner = PLHalter.ReplaceRubrumInZeile(RubrumReiner, Rubrum)



                        ' ab hier die Parteirollensubstitution
                        If i <> 3 AndAlso _
                            RubrumReiner.Contains("<@") Then

                            ' Role of client j for group 1, of opponent j for group 2; tartikel
                            ' receives it as active or passive role, the other one as 0.
                            Rol = GibRolle(j, i = 1)

                            If Rol <> Beteiligtenrolle.undefiniert Then

                                If pRol Is Nothing Then pRol = New clsParteirollenPh
                                pRol.tartikel(CType(IIf(i = 1, Rol, 0), Integer), CType(IIf(i = 2, Rol, 0), Integer), RubrumReiner, True)

                            End If

                        End If


                        ' der Block <$GBEV+><$GBEV-> wird nur ausgegeben,
                        ' wenn der GBEV vorhanden ist.

                        If i = 2 Then
                            dlStart = InStr(RubrumReiner, _
                              "<$GBEV+>")
                            If dlStart Then
                                dlEnde = InStr(dlStart + 8, _
                                  RubrumReiner, "<$GBEV->")
                                If dlEnde Then
                                    ' The "<$GBEV+>…<$GBEV->" section is dropped when GBEV j has
                                    ' an empty AdressID; otherwise only its markers are removed. 8
                                    ' is the length of a marker.
                                    If madrGBEV(j).AdressID = "" Then
                                        RubrumReiner = Left(RubrumReiner, _
                                          dlStart - 1) & _
                                          Mid(RubrumReiner, dlEnde + 8)
                                    End If
                                End If
                                RubrumReiner = Replace(RubrumReiner, _
                                  "<$GBEV+>", String.Empty)
                                RubrumReiner = Replace(RubrumReiner, _
                                  "<$GBEV->", String.Empty)
                            End If

                        End If


                        If madrAnzahl(i) = 1 Then
                            RubrumReiner = NeueBet.MacheNummerierung(RubrumReiner, 0)
                        Else
                            RubrumReiner = NeueBet.MacheNummerierung(RubrumReiner, j)
                        End If
                        dsAus &= RubrumReiner
                    Next

                Else
                    ' Without participants the block is replaced by the numbering of an empty
                    ' string instead of the block text.
                    RubrumReiner = NeueBet.MacheNummerierung(RubrumReiner, 0)

                    dsAus = RubrumReiner
                End If
            Else
                dsAus = vsText
            End If

            Return dsAus

        Catch ex As Exception

            _Tracer.LogErr(ex)

            BE_Lib.GenerateError(Err.Number, "ErsetzeBlock")
            Return vsText
        End Try

    End Function

    Private Function GibRolle(ByVal iBetIndex As Integer, ByVal bAktiv As Boolean) As Beteiligtenrolle

        ' A role is determined only for an address whose AdressID is numeric and above 0,
        ' otherwise undefiniert. Keys 1, 3 and 5 give maennlich, 2, 4, 7 and 10 weiblich, 6 and 8
        ' Mehrzahl, any other key unbestimmt.
        Dim r As Beteiligtenrolle = Beteiligtenrolle.undefiniert
        Dim oAdr As XAdresse


        If bAktiv Then
            oAdr = madrMandant(iBetIndex)
        Else
            oAdr = madrGegner(iBetIndex)
        End If

        If oAdr IsNot Nothing AndAlso Val(oAdr.AdressID) > 0 Then
            Select Case oAdr.AnredeSchlüssel

                Case 1, 3, 5
                    r = Beteiligtenrolle.maennlich

                Case 2, 4, 7, 10
                    r = Beteiligtenrolle.weiblich

                Case 6, 8
                    r = Beteiligtenrolle.Mehrzahl

                Case Else
                    r = Beteiligtenrolle.unbestimmt

            End Select

        End If

        Return r

    End Function

    ''' <summary>
    ''' sortiert die Beteiligten + Anwalt in die PH-Struktur ein
    ''' </summary>
    ''' <param name="RubrumArray"></param>
    ''' <param name="vlBetIndex">Index der aktuellen klasseninternen Beteiligten</param>
    Private Sub ErsetzeRubrumImBlock(ByRef RubrumArray() As PLHalter.RubrumType, _
                                     ByVal vlBetIndex As Integer)
        ' Fills every item of the block for participant vlBetIndex. The address switches at the
        ' first placeholder of each group; k starts at 100 so the first client placeholder
        ' switches, and placeholders outside any group keep the last address and offset. The
        ' representative cache lives for one call.
        Dim i As Integer, oAdr As XAdresse = Nothing, k As Integer
        Dim m As Boolean
        Dim BeteiligtenDaten As Microsoft.VisualBasic.Collection = Nothing
        Try
            k = 100
            For i = 1 To UBound(RubrumArray)
                If Not m Then
                    Select Case RubrumArray(i).Platzhalter_Renamed
                        Case 11 To 20
                            If k Then
                                oAdr = madrMandant(vlBetIndex)
                                k = 0
                            End If
                        Case 21 To 30
                            If k <> 10 Then
                                oAdr = madrAnwalt
                                k = 10
                            End If
                        Case 31 To 40
                            If k <> 20 Then
                                oAdr = madrGegner(vlBetIndex)
                                k = 20
                            End If
                        Case 41 To 50
                            If k <> 30 Then
                                oAdr = madrGBEV(vlBetIndex)
                                k = 30
                            End If
                        Case 81 To 90
                            If k <> 70 Then
                                oAdr = madrStreitVerk(vlBetIndex)
                                k = 70
                            End If
                        Case 91 To 100
                            If k <> 80 Then
                                oAdr = madrStrVerkUB(vlBetIndex)
                                k = 80
                            End If
                        Case Else
                    End Select
                End If
                ' Same deletion rule as in ReplaceRubrum: an empty item flagged for line deletion
                ' becomes ksDelSubst.
                RubrumArray(i).Item = GetContent(RubrumArray(i).Platzhalter_Renamed, RubrumArray(i).AB, k, oAdr, BeteiligtenDaten)

                If RubrumArray(i).bZeileLoeschen Then
                    If Len(RubrumArray(i).Item) = 0 Then
                        ' eine Zeile soll nun gelöscht werden, der Platzhalter-String
                        ' kann aber so nicht stehen bleiben, da er wohl bei der weiteren
                        ' Bearbeitung gestört wird.
                        RubrumArray(i).Item = ksDelSubst
                    End If
                End If
            Next

        Catch ex As Exception

            _Tracer.LogErr(ex)
            ' Fehlermeldung nicht unterdrücken
            '----------------------------------- 
            BE_Lib.GenerateError(Err.Number, "ErsetzeRubrumImBlock")
        Finally
            If BeteiligtenDaten IsNot Nothing Then BeteiligtenDaten.Clear()
        End Try
    End Sub

#End Region

#Region "ReplaceRubrum ohne WDM"
    ' Codes:
    Private disposedValue As Boolean = False        ' Fehler "Doppelte Aufrufe" erkennen
    ''' <summary>
    ''' Set only by the constructors.
    ''' </summary>
    Private mbModusRTF As Boolean = False
    Private mbModusHTML As Boolean = False
    ''' <summary>
    ''' Deletion marker, set in Class_Initialize_Renamed, written into empty items and searched by
    ''' LoescheInhaltVonZeilen.
    ''' </summary>
    Private ksDelSubst As String

    ''' <summary>
    ''' Liefert die erste Vertreteradresse aus dem Vertreterfeld.
    ''' </summary>
    ''' <param name="sVertreter">Inhalt des Feldes Vertreter</param>
    ''' <returns>Leerstring oder die erste im Vertreter
    ''' enthaltene Adressnummer</returns>
    Private Function GibErsteVertreterAdresse(ByVal sVertreter As String) As String

        ' Example "A12,A15" gives "12"; every "A" is removed, not just the first.
        GibErsteVertreterAdresse = String.Empty
        If Len(sVertreter) Then
            GibErsteVertreterAdresse = Replace(sVertreter, "A", String.Empty)
            Dim di As Integer = InStr(GibErsteVertreterAdresse, ",")
            If di > 0 Then
                GibErsteVertreterAdresse = Left(GibErsteVertreterAdresse, di - 1)
            End If
        End If


    End Function

    ''' <summary>
    ''' Liefert die Anschrift bzw. die Kontaktangaben zur ersten Vertreteradresse
    ''' </summary>
    ''' <param name="colData">Collection für die Daten des Vertreters</param>
    ''' <param name="sAdr">Kommaseparierte Adressnummern; idR mit A am Anfang</param>
    ''' <param name="bZweiteZeile">True = Kontaktangaben, False = Anschrift</param>
    ''' <returns>Name Strasse Ort bzw. Telefon, Mobil, Fax, Mail, Homepage und Bankdaten</returns>
    Private Function GibVertreterDaten(ByRef colData As Microsoft.VisualBasic.Collection, _
                                       ByVal sAdr As String, _
                                       ByVal bZweiteZeile As Boolean) As String

        ' Caches "address|contacts" per representative number in colData, which is created when
        ' Nothing and handed back through ByRef. V1 (bZweiteZeile False) takes the part before
        ' "|", V2 the part after; a failed lookup reads the data again.
        Dim sVertr As String
        Dim d As String
        GibVertreterDaten = String.Empty

        sVertr = GibErsteVertreterAdresse(sAdr)
        If sVertr.Length > 0 Then

            Try
                d = Nothing
                If colData Is Nothing Then
                    colData = New Microsoft.VisualBasic.Collection
                ElseIf colData.Contains(sVertr) Then
                    d = colData.Item(sVertr)
                End If
            Catch ex As Exception
                d = Nothing
            End Try

            If d Is Nothing Then
                d = LiesVertreterDaten(sVertr)
                colData.Add(d, sVertr)
            End If

            ' Daten übertragen
            Dim iZeile As Integer = InStr(d, "|")
            If iZeile Then
                If bZweiteZeile Then
                    GibVertreterDaten = Mid(d, iZeile + 1)
                Else
                    GibVertreterDaten = Left(d, iZeile - 1)
                End If
            End If
        End If

    End Function

    Private Function LiesVertreterDaten(ByVal sAdrNr As String) As String

        Dim d As String
        Dim e As String  ' Telefonstring
        Dim oAdr As XAdresse
        Dim sBank As String ' Bankenstring

        ' Daten auflesen
        d = "|"

        ' Loads the address by setting its AdressID and returns "Name, Zusatz, Straße, Ort|Tel.: 1
        ' oder 2, Mobil: …, bank data"; an empty ID or any exception gives "|", so callers always
        ' find the separator.
        Try

            oAdr = New XAdresse
            oAdr.AdressID = sAdrNr

            If Not oAdr.AdressID = "" Then
                If Trim$(oAdr.AdressZeile1) <> "" Then
                    d = oAdr.AdressZeile1
                Else
                    If oAdr.AnredeSchlüssel = 6 Then
                        If RARuntime.Instance.RADat(145).Contains("B") Then
                            ' Für den Sonderbringer "Anwaltskanzlei"
                            d = "Anwaltskanzlei"
                        Else
                            d = oAdr.AnredeCode
                        End If
                    Else
                        d = oAdr.AnredeCode
                    End If
                End If
                d = BE_Lib.HerrnZuHerr(d)
                d = (d & " " & oAdr.VorNachName).Trim        ' Name
                AddZusatz(oAdr.AdressZusatz, d)   ' Zusatz
                AddZusatz(oAdr.Straße, d)     ' Strasse
                AddZusatz(oAdr.Ort, d)       '  Ort

                e = oAdr.Telefon1

                If Len(e) > 0 Then
                    If Len(oAdr.Telefon2) > 0 Then
                        e &= " oder " + oAdr.Telefon2
                    End If
                Else
                    e = oAdr.Telefon2
                End If
                If Len(e) > 0 Then
                    e = "Tel.: " + e
                End If
                AddZusatz(oAdr.TelMobil, e, "Mobil: ") ' Mobil

                AddZusatz(oAdr.Fax, e, "Fax: ") ' Fax

                AddZusatz(oAdr.Mail, e, "E-Mail: ") ' Mail

                AddZusatz(oAdr.HomePage, e, "Homepage: ") ' Home
                sBank = GibBankDaten(oAdr)
                AddZusatz(sBank, e)
                d = d & "|" & e

            End If

            oAdr = Nothing
        Catch ex As Exception
            d = "|"
        End Try

        Return d

    End Function

    ''' <summary>
    ''' fügt ein Komma an, wenn der Text nicht leer ist
    ''' </summary>
    ''' <param name="sText">Inhalt der verkettet werden soll</param>
    ''' <returns></returns>
    Private Function AddKomma(ByVal sText As String) As String
        ' Adds ", " only to non-empty text, so a first part never starts with a comma.
        If sText.Length > 0 Then
            sText &= ", "
        End If
        Return sText
    End Function

    ''' <summary>
    ''' Addiert Zeichen an eine Zeichenkette
    ''' </summary>
    ''' <param name="sZusatz">Textstring, der drangehängt wird</param>
    ''' <param name="sSource">ByRef Eigenschaft dem ein Wert drangehängt werden soll</param>
    ''' <param name="sVorsatz">Optionaler Vorsatz, welcher vor den Zusatz gefügt wird</param>
    Private Sub AddZusatz(ByVal sZusatz As String, ByRef sSource As String, Optional ByVal sVorsatz As String = "")
        ' Overload that does not trim the target.
        AddZusatz(sZusatz, sSource, sVorsatz, False)
    End Sub

    ''' <summary>
    ''' Addiert Zeichen an eine Zeichenkette
    ''' </summary>
    ''' <param name="sZusatz">Textstring, der drangehängt wird</param>
    ''' <param name="sSource">ByRef Eigenschaft dem ein Wert drangehängt werden soll</param>
    ''' <param name="sVorsatz">Vorsatz, welcher vor den Zusatz gefügt wird</param>
    ''' <param name="bTrimSource">Soll der Zielstring getrimmt werden?</param>
    Private Sub AddZusatz(ByVal sZusatz As String, ByRef sSource As String, ByVal sVorsatz As String, ByVal bTrimSource As Boolean)
        ' Appends nothing for an empty sZusatz; otherwise ", " (only when sSource is not empty),
        ' the prefix and the text. Example ("123", "Bank", "BLZ ") gives "Bank, BLZ 123".
        If String.IsNullOrEmpty(sZusatz) = False Then
            If bTrimSource Then sSource = Trim(sSource)
            sSource = AddKomma(sSource) + sVorsatz + sZusatz
        End If
    End Sub


    ''' <summary>
    ''' Bereitet den Banktext auf
    ''' </summary>
    ''' <param name="xaD"></param>
    ''' <returns></returns>
    Private Function GibBankDaten(ByRef xaD As XAdresse) As String

        ' BLZ and account number are used only when neither BIC nor IBAN exists; then the BIC is
        ' added, the formatted IBAN follows after ", ", and the account holder ends the text:
        ' "Bank, BIC X, <IBAN>, Inhaber: Y".
        Dim sBank As String = modMainWDM.ErgaenzeBankOrt(xaD.BankName, xaD.BankOrt)

        If Len(xaD.BankBIC) = CType(0, Integer) AndAlso _
           Len(xaD.BankIBAN) = CType(0, Integer) Then
            AddZusatz(modMainWDM.FormatiereBLZ(xaD.Bankleitzahl), sBank, "BLZ ", True) 'Bankleitzahl
            AddZusatz(xaD.Konto, sBank, "Kto.-Nr. ", True) 'Kontonr
        End If

        AddZusatz(xaD.BankBIC, sBank, "BIC ", True) 'BIC

        If Len(xaD.BankIBAN) > 0 Then
            sBank = Trim(sBank) & ", " & Trim(BE_Lib.FormatIBAN(xaD.BankIBAN))
        End If

        AddZusatz(xaD.KontoInhaber, sBank, "Inhaber: ", True)  'Kontoinhaber

        Return sBank

    End Function

    Private Function NBLiesBeteiligteFürRubs(ByRef xAK As XAkte, ByRef vlAnzG As Integer) As Integer

        ' Reads the active participants of the file into the madr arrays and returns the highest
        ' client rank, the highest opponent rank going out through vlAnzG. Errors jump to
        ' Fehlerbeh, which calls GenerateError and returns 0.
        Dim dlAnzM As Integer, dlAnzG As Integer, dlAnzUB As Integer, dlRang As Integer
        Dim dsArr() As Integer = Nothing

        On Error GoTo Fehlerbeh
        Dim AkSel As galvolin.stm.clsAkte = xAK.KlasseAkte

        Dim dlMaxBetUbAnz As Integer = NeueBet.GibMaximaleAnzahlUnterbeteiligte()

        ' The arrays are sized to the maximum sub-participant count; a client or opponent
        ' Rangfolge above that raises an error handled at Fehlerbeh.
        ReDim madrMandant(dlMaxBetUbAnz)
        ReDim madrGegner(dlMaxBetUbAnz)
        ReDim madrGBEV(dlMaxBetUbAnz)
        ' Anzahl der Streitverkündeten
        dlAnzUB = 0
        ReDim madrStreitVerk(dlMaxBetUbAnz)
        ReDim dsArr(dlMaxBetUbAnz)

        ' Clients and opponents go to their Rangfolge index; GBEV entries use lUnterbeteiligte
        ' when set, else Rangfolge, and are kept only within bounds; general participants marked
        ' "VK" are appended in order with their rank noted in dsArr.
        For i As Integer = 0 To AkSel.colAktenbeteiligte.Count - 1

            Dim Bet As clsAktenbeteiligter = AkSel.colAktenbeteiligte(i)

            If Bet IsNot Nothing AndAlso Not Bet.bDeaktiviert Then

                Select Case Bet.lBeteiligtenArt
                    Case RABeteiligtenArt.Ansprechpartner
                        ' Ansprechpartner können nicht verarbeitet werden
                    Case RABeteiligtenArt.Anspruchsteller
                        dlRang = Bet.lRangfolge
                        madrMandant(dlRang) = NeueBet.GetXAdress(Bet)
                        If dlRang > dlAnzM Then dlAnzM = dlRang
                    Case RABeteiligtenArt.Anspruchsgegner
                        dlRang = Bet.lRangfolge
                        madrGegner(dlRang) = NeueBet.GetXAdress(Bet)
                        If dlRang > dlAnzG Then dlAnzG = dlRang
                    Case RABeteiligtenArt.Klageerweiterung
                        ' Der Sonderfall der Gebührenberechtigten
                        If Bet.lUnterbeteiligte Then
                            dlRang = Bet.lUnterbeteiligte
                        Else
                            dlRang = Bet.lRangfolge
                        End If
                        If dlRang > 0 And dlRang <= dlMaxBetUbAnz Then
                            madrGBEV(dlRang) = NeueBet.GetXAdress(Bet)
                        End If
                    Case RABeteiligtenArt.Allgemein
                        ' spezielle Arten:
                        If Bet.sKennzeichen IsNot Nothing AndAlso Bet.sKennzeichen.Trim = "VK" Then
                            If dlAnzUB > -1 Then
                                dlRang = Bet.lRangfolge
                                dlAnzUB = dlAnzUB + 1
                                madrStreitVerk(dlAnzUB) = NeueBet.GetXAdress(Bet)
                                dsArr(dlAnzUB) = dlRang
                            End If
                        End If
                End Select
            End If
        Next

        ' Second pass: each active opponent sub-participant whose lUnterbeteiligte equals a noted
        ' rank goes to the same position in madrStrVerkUB; the gaps are then filled with empty
        ' addresses.
        If dlAnzUB > 0 Then
            ReDim Preserve madrStreitVerk(dlAnzUB)
            ReDim madrStrVerkUB(dlAnzUB)
            ' STREITVERK.- UNTERBETEILIGTER finden
            For i As Integer = 0 To AkSel.colAktenbeteiligte.Count - 1

                Dim Bet As clsAktenbeteiligter = AkSel.colAktenbeteiligte(i)
                If Bet IsNot Nothing AndAlso Bet.lBeteiligtenArt = RABeteiligtenArt.Anspruchsgegner_Unterbeteiligung AndAlso (Bet.lUnterbeteiligte <> 0 And Not Bet.bDeaktiviert) Then
                    dlRang = 0

                    ' Ermittlung des Index im Array
                    For ind As Integer = 1 To dlAnzUB
                        If dsArr(ind) = Bet.lUnterbeteiligte Then
                            dlRang = ind
                            Exit For
                        End If
                    Next

                    ' Unterbeteiligten zuordnen!
                    If dlRang > 0 Then
                        Bet.sKennzeichen.Trim()
                        madrStrVerkUB(dlRang) = NeueBet.GetXAdress(Bet)
                    End If
                End If
            Next

            ' Sind in der DB keine Adressen eingetragen, so müssen XAdressen
            ' statt Nothing eingetragen werden
            For i As Integer = 1 To dlAnzUB
                If madrStrVerkUB(i) Is Nothing Then
                    madrStrVerkUB(i) = New XAdresse
                    madrStrVerkUB(i).AdressID = String.Empty
                End If
            Next

        ElseIf dlAnzUB = 0 Then
            ' Without Streitverkündete both arrays shrink to bound 0, which ReplaceRubrum reads as
            ' count 0.
            ReDim madrStreitVerk(0)
            ReDim madrStrVerkUB(0)
        End If

        If dlAnzUB > -1 Then
            ReDim dsArr(0)
        End If

        ' Gaps below the highest rank get empty XAdresse objects, so ranks 1 to the count never
        ' hold Nothing; clients with ranks 1 and 3 leave rank 2 empty. GBEV gaps are filled up to
        ' the opponent count.
        For i As Integer = 1 To dlAnzM
            If madrMandant(i) Is Nothing Then
                madrMandant(i) = New XAdresse
                madrMandant(i).AdressID = String.Empty
            End If
        Next i

        For i As Integer = 1 To dlAnzG
            If madrGegner(i) Is Nothing Then
                madrGegner(i) = New XAdresse
                madrGegner(i).AdressID = String.Empty
            End If
            If madrGBEV(i) Is Nothing Then
                madrGBEV(i) = New XAdresse
                madrGBEV(i).AdressID = String.Empty
            End If
        Next i

        vlAnzG = dlAnzG

        Return dlAnzM

Fehlerbeh:
        BE_Lib.GenerateError(Err.Number, "NBLiesBet")

        Return CInt(0)

    End Function

    ''' <summary>
    ''' Liefert für einen Anwalt oder Notar nur die Berufsbezeichnung.
    ''' </summary>
    ''' <param name="sItem"></param>
    ''' <returns></returns>
    ''' <remarks>Die Funktionsweise entspricht HerrnZuHerr;
    ''' entfernt wird zusätzlich "Herr " bzw. "Frau " vor Rechtsanwalt, 
    ''' Rechtsanwältin, Notar und Notarin.</remarks>
    Private Function AnwaltUndNurAnwalt(ByVal sItem As String) As String

        ' If HerrnZuHerr yields exactly one of the four titles below, the five characters "Herr "
        ' or "Frau " are cut off, so "Herr Notar" becomes "Notar"; anything else is returned as
        ' HerrnZuHerr made it.
        AnwaltUndNurAnwalt = BE_Lib.HerrnZuHerr(sItem)

        If AnwaltUndNurAnwalt.Contains(" ") Then

            Select Case AnwaltUndNurAnwalt
                Case "Herr Rechtsanwalt", _
                     "Herr Notar", _
                     "Frau Rechtsanwältin", _
                     "Frau Notarin"

                    AnwaltUndNurAnwalt = AnwaltUndNurAnwalt.Substring(5)

                Case Else

            End Select
        End If

    End Function

    Private Sub sucheEndungBeklagte(ByRef Zeile As String, ByVal iRolle As Beteiligtenrolle, ByVal bAktiv As Boolean)

        Dim s, dst As String
        Dim i As Integer

        ' Replaces "<@NA>" and "<@NP>" by a word ending: A uses iRolle for the active side, P for
        ' the passive one; maennlich gives "r", weiblich and Mehrzahl nothing, unbestimmt "??".
        ' Example "Beklagte<@NP>" with bAktiv False and maennlich gives "Beklagter". Markers not
        ' meant for this side stay in place.
        s = String.Empty
        i = -1

        If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalter) Then
            oXPTrace.Monitor("sucheEndungBeklagte", "aktiv = " & bAktiv.ToString, iRolle.ToString)
        End If

        Do
            i = Zeile.IndexOf("<@N", i + 1)
            If i > -1 Then
                ' Muster gefunden
                dst = Zeile.Substring(i + 3, 2)
                Dim rlVari As Beteiligtenrolle
                If dst = "A>" Then
                    If bAktiv Then
                        rlVari = iRolle
                    Else
                        rlVari = Beteiligtenrolle.undefiniert
                    End If
                ElseIf dst = "P>" Then
                    If bAktiv Then
                        rlVari = Beteiligtenrolle.undefiniert
                    Else
                        rlVari = iRolle
                    End If
                Else
                    rlVari = Beteiligtenrolle.undefiniert
                End If

                If rlVari <> Beteiligtenrolle.undefiniert Then

                    Select Case rlVari
                        Case Beteiligtenrolle.maennlich
                            dst = "r"
                        Case Beteiligtenrolle.weiblich, _
                             Beteiligtenrolle.Mehrzahl
                            dst = String.Empty
                        Case Beteiligtenrolle.unbestimmt
                            dst = "??"
                    End Select

                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("sucheEndungBeklagte", "Beklagte" & dst)
                    End If

                    ' The text up to the marker plus the ending is moved to s, and the search
                    ' restarts at the beginning of what is left after the five marker characters.
                    s &= Zeile.Substring(0, i) & dst

                    Zeile = Zeile.Substring(i + 5)
                    i = -1
                End If

            Else
                Exit Do
            End If
        Loop

        s &= Zeile
        If oXPTrace.RADebugFlag(XPtraceSysDebug.FunctionLeave) Then
            oXPTrace.Monitor("sucheEndungBeklagte")
        End If
        Zeile = s

    End Sub

    Private Function drehe(ByVal Bez As String) As String
        Dim Punkt As Integer

        ' Swaps the parts around the first "/": "A/B" gives "B/A", "A / B" gives "B / A", and with
        ' "./." the characters right around it are dropped, so "Meier ./. Schulz" gives
        ' "Schulz./.Meier" after trimming. Text without "/" comes back trimmed.
        Punkt = InStr(Bez, "/")
        If Punkt > 0 Then
            If InStr(Bez, "./.") > CType(0, Integer) Or InStr(Bez, " / ") > CType(0, Integer) Then
                If InStr(Bez, "./.") > CType(0, Integer) Then
                    drehe = Microsoft.VisualBasic.Right(Bez, Len(Bez) - Punkt - 1) & "./." & Microsoft.VisualBasic.Left(Bez, Punkt - 2)
                Else
                    drehe = Microsoft.VisualBasic.Right(Bez, Len(Bez) - Punkt - 1) & " / " & Microsoft.VisualBasic.Left(Bez, Punkt - 2)
                End If
            Else
                drehe = Microsoft.VisualBasic.Right(Bez, Len(Bez) - Punkt) & "/" & Microsoft.VisualBasic.Left(Bez, Punkt - 1)
            End If
        Else
            drehe = Bez
        End If

        drehe = Trim(drehe)

    End Function

    ''' <summary>
    ''' Bildet das Aktenzeichen je nach Einstellung mit Monat bzw. laufender Nummer.
    ''' </summary>
    ''' <param name="strAktenNr"></param>
    ''' <param name="strReferat"></param>
    ''' <param name="strKennz"></param>
    ''' <param name="strSachbearbeiter"></param>
    ''' <returns></returns>
    Private Function FaktenSchlummerVernuesselung(ByVal strAktenNr As String,
                                                  ByVal strReferat As String,
                                                  ByVal strKennz As String,
                                                  ByVal strSachbearbeiter As String) As String

        ' Builds the file number in one of two formats chosen by configuration entries 141 ("A",
        ' checked first) and 146 ("AL"); without either, strAktenNr is returned as it is, and a
        ' missing argument returns an empty string.
        Dim strMonat As String = String.Empty
        Dim strJahr As String
        Dim strAutoToken As String
        Dim nGenerationsBereich As Integer
        Dim nTrennzeichen As Integer
        Dim strReferatUndSachbear As String
        Dim strSachbearbUndOppen As String
        Dim strSchluss As String

        Const iV_Seps As Integer = 0
        Const iV_Sepsa As Integer = 1
        Const iV_Sepsan As Integer = 2

        Dim iVers_switch As Integer = iV_Seps

        Try
            ' Parameter verifizieren
            If strAktenNr Is Nothing Or strReferat Is Nothing _
               Or strKennz Is Nothing Or strSachbearbeiter Is Nothing Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.PLHalterError) Then oXPTrace.Monitor("AktenNrVerschluess", "Parameter fehlt = Abbruch")
                Exit Try
            End If

            If RARuntime.Instance.RADat(141).Contains("A") Then
                ' Laufende Nummer wird verwendet

                iVers_switch = iV_Sepsan
            ElseIf RARuntime.Instance.RADat(146).Contains("AL") Then
                ' Monat wird verwendet, aber keine laufende Nummer

                iVers_switch = iV_Sepsa
            End If


            If iVers_switch Then

                ' The part before "/" gives the token (its numeric value) and the initial
                ' strMonat, the part after it the year. Sepsan: year + Sachbearbeiter + token,
                ' e.g. "15/08" and "MM" give "08MM15". Sepsa: characters two and three of
                ' Sachbearbeiter + Referat, token, first Sachbearbeiter character, year and
                ' Referat from its second character, e.g. "MM" and "12" give "M115M082".
                nTrennzeichen = InStr(strAktenNr, "/")
                nGenerationsBereich = CType(Val(strAktenNr), Integer)
                strAutoToken = CStr(nGenerationsBereich)
                strMonat = Left$(strAktenNr, (nTrennzeichen - 1))
                strJahr = Mid$(strAktenNr, (nTrennzeichen + 1))

                If iVers_switch = iV_Sepsa Then
                    strReferatUndSachbear = (strSachbearbeiter & strReferat).Substring(0, 3)
                    strSachbearbUndOppen = strReferatUndSachbear.Substring(1) & strAutoToken & strSachbearbeiter.Substring(0, 1) & strJahr & strReferat.Substring(1)
                Else
                    strSachbearbUndOppen = strJahr & strSachbearbeiter & strAutoToken
                End If


                Dim s As Boolean = RARuntime.Instance.RADat(100).Contains("i")
                ' With entry 147 containing "ab" the first two characters move to the end and the
                ' token goes in front, so "08MM15" becomes "15MM1508". The file type is appended
                ' when entry 100 contains "i".
                If RARuntime.Instance.RADat(147).Contains("ab") Then


                    If s And (iVers_switch = iV_Sepsa) Then
                        strSachbearbUndOppen &= strKennz
                    End If

                    ' neue Art
                    strSchluss = Left$(strSachbearbUndOppen, 2)

                    strMonat = strAutoToken & strSachbearbUndOppen.Substring(2) & strSchluss
                Else
                    strMonat = strSachbearbUndOppen
                End If

                If s Then
                    strMonat = strMonat & strKennz
                End If

            Else

                strMonat = strAktenNr

            End If

        Catch ex As Exception

            ' On an exception, such as Substring on a Sachbearbeiter or Referat that is too short,
            ' the value strMonat holds at that moment is returned.
            _Tracer.LogErr(ex)

        End Try

        Return strMonat

    End Function

    Private Sub Class_Terminate_Renamed()
        xAK = Nothing
    End Sub
#End Region


#Region "IDisposable"

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is released here; the method only sets disposedValue.
        If Not Me.disposedValue Then
            If disposing Then

            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)

        ' Every Dispose call also forces a full garbage collection.
        System.GC.Collect()

    End Sub

#End Region

End Class
