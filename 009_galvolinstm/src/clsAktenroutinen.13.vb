' Finds, names and limits case files. A flag enum selects which parts of a case file are read. A
' name search queries the Akte table of the RAADRRel database, either through ADO recordsets or,
' when the new data access handler is active, through ADO.NET, and fills a colNamSuche with
' clsGefundeneAkte entries. A shared helper shortens case short names to 30 characters, and a
' sub-file can be added to its parent's trust relationship while a retried lock is held. The
' constructor derives the case file limit and the volume license from runtime settings and
' licensed modules.
Imports talrevik.uiInfrastructure.rauGroup
Imports SELVOLIO.Vertrauensstellungen
Imports SELVOLIO.Vertrauensstellungen.Datenhaltung

Imports galvolin.common.ramain
Imports galvolin.common.contracts.lib
Imports galvolin.common.contracts

Imports talrevik.business.dokumente.aw.einstellungen

Imports ADODB

Partial Public Class clsAktenroutinen

    ''' <summary>
    ''' VBFixedString makes the VB file functions treat sBetreff as exactly 227 characters, padding
    ''' or cutting the text when the structure is written or read.
    ''' </summary>
    Public Structure Betreffs
        <VBFixedString(227)> Public sBetreff As String
    End Structure

    Public Structure wv
        <VBFixedString(40)> Public sGrund As String
    End Structure

    ''' <summary>
    ''' These are read-mode flags. The basic parts are the single bits 2^1 to 2^6. RaAlleDatenLesen
    ''' is 2^7 - 1 = 127, which sets bits 0 to 6 and so contains each basic part. Most later members
    ''' are aliases of these values or of 0, so many names compare equal.
    ''' </summary>
    Public Enum raEnumlleseart
        RaLesePB = 2 ^ 1
        RaLeseKorr = 2 ^ 2
        RaLeseWV = 2 ^ 3
        RaLeseAktenNotiz = 2 ^ 4
        RaLeseBetreff = 2 ^ 5
        RaLeseInfo = 2 ^ 6
        RaAlleDatenLesen = 2 ^ 7 - 1
        alles_lesen = RaAlleDatenLesen
        ' Names 007 (accounting) reads files with.
        richtiggestellt = RaAlleDatenLesen
        LeseSuchbegriff = RaLeseBetreff
        Komplett = RaAlleDatenLesen
        KompletteAkte = RaAlleDatenLesen
        db_modusLesen = RaAlleDatenLesen
        Netzwerk = RaAlleDatenLesen
        nureinmal = keine
        EinzelneAktennummerausVollsichtTabelle = keine
        laEinträgeAktentabelle = keine
        Beteiligte = RaLesePB
        laBeteiligte = RaLesePB
        raInfoDatei = RaLeseInfo
        Sozietätsanteile = RaLeseInfo
        lMitSoziengrafik = RaLeseInfo
        ''' <summary>
        ''' This option and the RALese options below use bits 2^8 and higher, so RaAlleDatenLesen
        ''' does not include them; they have to be added with Or.
        ''' </summary>
        Nur_Anzahl = 2 ^ 12
        MitAktennummern = 2 ^ 13
        OhneLoeschMarkiertePfadCheck = 2 ^ 14
        RALeseKeineBeteiligte = 2 ^ 8
        RALeseKeinenAktenstand = 2 ^ 9
        RALeseOnlineAufschlag = 2 ^ 10
        RALeseDiktatzeichenErsteller = 2 ^ 11
        keine = 0
        Readinit = 0
        RaLeseBasisDetailPB = RaLesePB
        LADE_STAMM = 0
        ADRESSEN = 0
        bolDaten = RaAlleDatenLesen
        bolSQL_Daten = RaAlleDatenLesen
        lng_LeseAlles = RaAlleDatenLesen
        lsalle = RaAlleDatenLesen
        nur_lesen = 0
        lng_LeseAlleAktenBeteiligten = RaLesePB
        raEnumAkteInfos_lesen = RaLeseInfo
        lng_LeseAkteneinsatz = RaLeseInfo
        alles = RaAlleDatenLesen
        loadall = RaAlleDatenLesen
        LESEN_NR = 0
        RAL_READ_ONLY = 0
        raMitBeteiligten = 0
        loadWithAbrevationOnly = RALeseKeineBeteiligte
        getakte_ohne_einbehalt = RaLesePB
        standartlesen = RaLeseBasisDetailPB
        eLeseGesamt_F = RaAlleDatenLesen
        EnumOnlyBeteiligte = RaLesePB
        EnumReadOnly = keine
        ' The names SELVOLIO.Central (030) reads with: parties, the creator's dictation mark, or no parties.
        lese_beteso = RaLesePB
        lese_personencodes = RALeseDiktatzeichenErsteller
        lese_fuellverfolgte = RALeseKeineBeteiligte
        ' The modules the EAkte file browser (032) names for its case file box: the base data serve them.
        TDV = 0
        ELO = 0
        AMR = 0
        AF = 0
        ' The EAkte save dialog (038) reads the case file to show it only.
        AnzeigeReadOnly = RAL_READ_ONLY
        ' The names the E-Versand (028 Send/VersandWindowViewModel, 044) reads a case file with.
        alle = RaAlleDatenLesen
        kompLesenAlleNichtAbgelegte = RaAlleDatenLesen
        ''' <summary>
        ''' These bits also lie outside RaAlleDatenLesen.
        ''' </summary>
        ohnedateisystem_open = 2 ^ 21
        ObjektKopf = 2 ^ 22
        Rechtsgrundlagen = 2 ^ 24
        Verantwortliche = 2 ^ 25
        Verfahrensrechtsverhaeltnis = 2 ^ 26
    End Enum

#Region "IstUnterAkte"
    Private _IstUnterakte As Boolean = False
#End Region

    ''' <summary>
    ''' Each field holds the one character that code page 850 yields for its single byte, decoded
    ''' once per instance.
    ''' </summary>
    Private _ASCII_000 As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {0})
    Private _ASCII_001 As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {1})
    Private _ASCII_002 As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {2})
    Private _ASCII_009 As String = System.Text.Encoding.GetEncoding(850).GetString(New Byte() {9})
    Private _SubstitutionTextASCII_010 As String = "_0A"
    Private _SubstitutionTextASCII_013 As String = "_0D"
    Private _SubstitutionTextASCII_095 As String = "_5F"

    Private m_AktenDLL_KeinenDatensatzLock As Boolean = True
    Private msAlternativerPool As String = String.Empty
    ''' <summary>
    ''' The Akten_SQL object is built on the first access to Value. Because the pool is empty,
    ''' CreateAkten_SQL uses the parameterless constructor.
    ''' </summary>
    Private _aktenSql As Lazy(Of Akten_SQL) = New Lazy(Of Akten_SQL)(Function() CreateAkten_SQL(""))
    Private m_AlteAktenkurzbezeichnung As String = String.Empty

#Region "Vertrauensstellungen"

    ''' <summary>
    ''' Searches case files whose client name, or opposing party name, starts with the search text.
    ''' Each matching row is added to colDaten, sorted by short name. The function returns True when
    ''' the search finishes, even with no hits. On an error it shows a message box and returns
    ''' False.
    ''' </summary>
    Private Function LeseNamDateien_ADRREL(ByVal sSuchString As String, ByVal colDaten As colNamSuche, Optional ByVal bAbgelegteZulässig As Boolean = False) As Boolean
        ' With the new data access handler, the ADO.NET variant does the whole search and its
        ' result is returned unchanged.
        If G.IsNewDataAccessHandler() Then
            Return LeseNamDateien_ADRREL_ADONET(sSuchString, colDaten, bAbgelegteZulässig)
        End If

        Dim TmpDatasetKostenstellen As New Recordset
        Dim sSuchFeld As String

        Dim objGefundeneAkte As clsGefundeneAkte
        Dim objAktenkatalog As Connection

        Dim strADRRelationFeldErgänzung As String = String.Empty

        On Error GoTo LeseNamDateien_ADRREL_error

        sSuchFeld = "smandant"

        objAktenkatalog = New ConnectionClass
        ' ADO measures this timeout in seconds.
        objAktenkatalog.ConnectionTimeout = 300
        objAktenkatalog.ConnectionString = RARuntime.Instance.RAPlatz.SQLConnectionString("RAADRRel")
        objAktenkatalog.Open()

        ' Example: " *GMeier* " becomes "*gmeier*". The "*g" marker switches the field to sGegner
        ' and is removed, leaving "meier*". The remaining stars are dropped, giving "meier", and
        ' the query uses like 'meier%'.
        sSuchString = Trim(LCase(sSuchString))

        If InStr(sSuchString, "*g") > 0 Then
            sSuchString = Replace(sSuchString, "*g", vbNullString)
            sSuchFeld = "sGegner"
        End If

        sSuchString = Replace(sSuchString, "*", vbNullString)
        ' Doubling single quotes keeps the text inside the quoted LIKE literal.
        sSuchString = Replace(sSuchString, "'", "''")

        With TmpDatasetKostenstellen
            ' The Sort on the recordset below needs a client-side cursor.
            .CursorLocation = CursorLocationEnum.adUseClient
            ' The extra column is selected only when setting 645 contains "C". The same test
            ' guards the read of lAblagenummer below, so both tests must change together.
            If InStr(RARuntime.Instance.RADat(645), "C") > 0 Then
                strADRRelationFeldErgänzung = ",lablagenummer"
            End If

            .Open("select DISTINCT Referat,art,kennzeichen,aktenkurz,aktenlang,aktennr,sachbearbeiter,laktennummer,laktenjahr,lunterakte" & strADRRelationFeldErgänzung & " from Akte where " & sSuchFeld & " like '" & sSuchString & "%'", objAktenkatalog)
            .Sort = "aktenkurz"
            Do While Not .EOF
                With .Fields

                    ' Not binds after =, so the second test equals bAbgelegteZulässig. Rows with
                    ' art True count as filed away and are kept only when that flag is True.
                    If CBool(.Item("art").Value) = False Or Not bAbgelegteZulässig = False Then
                        objGefundeneAkte = New clsGefundeneAkte

                        objGefundeneAkte.lReferat = .Item("Referat").Value
                        objGefundeneAkte.bAbgelegt = .Item("art").Value
                        objGefundeneAkte.sAktenArt = .Item("Kennzeichen").Value.ToString
                        objGefundeneAkte.sAktenkurzbezeichnung = .Item("AktenKurz").Value.ToString
                        objGefundeneAkte.sAktenlangbezeichnung = .Item("Aktenlang").Value.ToString
                        objGefundeneAkte.sAktenNr = .Item("Aktennr").Value.ToString
                        objGefundeneAkte.sAktensachbearbeiter = .Item("Sachbearbeiter").Value.ToString

                        ' Builds a display line of six tab-separated columns. Referat is
                        ' zero-padded to two digits, so 7 becomes "07".
                        objGefundeneAkte.sZeile = objGefundeneAkte.sAktenkurzbezeichnung & vbTab & _
                                                  objGefundeneAkte.sAktenNr & vbTab & _
                                                  objGefundeneAkte.sAktensachbearbeiter & vbTab & _
                                                  objGefundeneAkte.lReferat.ToString("00") & vbTab & _
                                                  objGefundeneAkte.sAktenArt & vbTab & _
                                                  objGefundeneAkte.sAktenlangbezeichnung

                        If InStr(RARuntime.Instance.RADat(645), "C") > 0 Then
                            objGefundeneAkte.lAblagenummer = .Item("lAblagenummer").Value
                        End If

                        objGefundeneAkte.llaufendenummer = .Item("lAktennummer").Value
                        objGefundeneAkte.iAktenjahrgang = .Item("LAktenjahr").Value
                        objGefundeneAkte.yUnterakte = .Item("lunterakte").Value
                        colDaten.Add(objGefundeneAkte)

                    End If

                End With

                .MoveNext()
            Loop
        End With

        Return True

' Any runtime error ends up here, shows its number and text, and leaves the function with its
' default value False.
LeseNamDateien_ADRREL_error:

        MsgBox("Fehler: " & CStr(Err.Number) & " bei LeseNamDateien_ADRREL_error" & vbCr & ErrorToString)
        Exit Function
        Resume
    End Function

    ''' <summary>
    ''' Runs the same search, text rules and filter as the ADO path, but sorting is done by ORDER BY
    ''' in the query and the data reader is read forward once.
    ''' </summary>
    Private Function LeseNamDateien_ADRREL_ADONET(ByVal sSuchString As String, ByVal colDaten As colNamSuche, Optional ByVal bAbgelegteZulässig As Boolean = False) As Boolean
        Dim sSuchFeld As String = "smandant"
        Dim objGefundeneAkte As clsGefundeneAkte
        Dim strADRRelationFeldErgänzung As String = String.Empty

        On Error GoTo LeseNamDateien_ADRREL_error

        Dim NamDb As New DBManager("RAADRRel", RARuntime.Instance.RAPlatz.SQLConnectionString("RAADRRel"), "System.Data.SqlClient")
        Dim con As Data.IDbConnection = Nothing
        Dim dr As Data.IDataReader = Nothing

        sSuchString = Trim(LCase(sSuchString))
        If InStr(sSuchString, "*g") > 0 Then
            sSuchString = Replace(sSuchString, "*g", vbNullString)
            sSuchFeld = "sGegner"
        End If
        sSuchString = Replace(sSuchString, "*", vbNullString)
        sSuchString = Replace(sSuchString, "'", "''")

        If InStr(RARuntime.Instance.RADat(645), "C") > 0 Then
            strADRRelationFeldErgänzung = ",lablagenummer"
        End If

        dr = NamDb.GetDataReader("select DISTINCT Referat,art,kennzeichen,aktenkurz,aktenlang,aktennr,sachbearbeiter,laktennummer,laktenjahr,lunterakte" & strADRRelationFeldErgänzung & " from Akte where " & sSuchFeld &
                                 " like '" & sSuchString & "%' order by aktenkurz",
                                 Data.CommandType.Text, Nothing, con)

        Do While dr.Read()
            If CBool(dr.Item("art")) = False Or Not bAbgelegteZulässig = False Then
                objGefundeneAkte = New clsGefundeneAkte
                objGefundeneAkte.lReferat = dr.Item("Referat")
                objGefundeneAkte.bAbgelegt = dr.Item("art")
                objGefundeneAkte.sAktenArt = dr.Item("Kennzeichen").ToString
                objGefundeneAkte.sAktenkurzbezeichnung = dr.Item("AktenKurz").ToString
                objGefundeneAkte.sAktenlangbezeichnung = dr.Item("Aktenlang").ToString
                objGefundeneAkte.sAktenNr = dr.Item("Aktennr").ToString
                objGefundeneAkte.sAktensachbearbeiter = dr.Item("Sachbearbeiter").ToString
                objGefundeneAkte.sZeile = objGefundeneAkte.sAktenkurzbezeichnung & vbTab & _
                                          objGefundeneAkte.sAktenNr & vbTab & _
                                          objGefundeneAkte.sAktensachbearbeiter & vbTab & _
                                          objGefundeneAkte.lReferat.ToString("00") & vbTab & _
                                          objGefundeneAkte.sAktenArt & vbTab & _
                                          objGefundeneAkte.sAktenlangbezeichnung

                If InStr(RARuntime.Instance.RADat(645), "C") > 0 Then
                    objGefundeneAkte.lAblagenummer = dr.Item("lAblagenummer")
                End If
                objGefundeneAkte.llaufendenummer = dr.Item("lAktennummer")
                objGefundeneAkte.iAktenjahrgang = dr.Item("LAktenjahr")
                objGefundeneAkte.yUnterakte = dr.Item("lunterakte")
                colDaten.Add(objGefundeneAkte)
            End If
        Loop

        ' The reader and connection are closed both here and in the error handler, so both exits
        ' release them.
        LeseNamDateien_ADRREL_ADONET = True
        If dr IsNot Nothing Then
            dr.Close()
        End If
        If con IsNot Nothing Then
            con.Close()
        End If
        Exit Function

LeseNamDateien_ADRREL_error:
        If dr IsNot Nothing Then
            dr.Close()
        End If
        If con IsNot Nothing Then
            con.Close()
        End If
        MsgBox("Fehler: " & CStr(Err.Number) & " bei LeseNamDateien_ADRREL_error" & vbCr & ErrorToString)
        Exit Function
        Resume
    End Function

    ''' <summary>
    ''' Shortens a case short name to at most 30 characters. A trailing sub-file suffix and the
    ''' slash separator are kept whole. The part before the slash and the part after it share the
    ''' remaining room, and the part after keeps a minimum share when the part before is long. Text
    ''' of 30 characters or fewer, and empty text, are returned unchanged.
    ''' </summary>
    Public Shared Function AktenKurzbezeichnungKuerzen(ByVal Text As String) As String
        'Maximale Länge = 30 
        Dim GesamtMinus As Integer = 0

        If Not String.IsNullOrEmpty(Text) AndAlso Text.Length > 30 Then
            Dim GesamtMinuendSlashSachbearbeiter = String.Empty
            Dim GesamtMinuendVorSlash = String.Empty
            Dim GesamtMinuendNachSlash = String.Empty
            Dim GesamtMinuendUnterakte = String.Empty
            ' Matches a suffix such as " -3" or " -12" at the very end. It is cut off here and
            ' appended again at the end.
            Dim match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(Text, ".*(?<UA> -\d{1,2})$")
            If match.Success Then
                GesamtMinuendUnterakte = match.Groups("UA").Value
                Text = Text.Substring(0, match.Groups("UA").Index)
            End If
            GesamtMinus = 30 - GesamtMinuendUnterakte.Length

            Dim iPosSlash As Integer = Text.IndexOf("/")
            If iPosSlash >= 0 Then
                GesamtMinuendSlashSachbearbeiter = "/"

                GesamtMinuendVorSlash = Text.Substring(0, iPosSlash)
                ' The separator collects at most one dot and one space on each side of the slash,
                ' so "x. / y" keeps "./ " between the parts. Because the dot test comes first, a
                ' space before a dot is trimmed away instead.
                If GesamtMinuendVorSlash.EndsWith(".") Then
                    GesamtMinuendSlashSachbearbeiter = "." & GesamtMinuendSlashSachbearbeiter
                    GesamtMinuendVorSlash = GesamtMinuendVorSlash.Substring(0, GesamtMinuendVorSlash.Length - 1)

                End If
                If GesamtMinuendVorSlash.EndsWith(" ") Then
                    GesamtMinuendSlashSachbearbeiter = " " & GesamtMinuendSlashSachbearbeiter
                End If

                GesamtMinuendVorSlash = GesamtMinuendVorSlash.TrimEnd()

                GesamtMinuendNachSlash = Text.Substring(iPosSlash + 1)
                If GesamtMinuendNachSlash.StartsWith(".") Then
                    GesamtMinuendSlashSachbearbeiter = GesamtMinuendSlashSachbearbeiter & "."
                    GesamtMinuendNachSlash = GesamtMinuendNachSlash.Substring(1)
                End If
                If GesamtMinuendNachSlash.StartsWith(" ") Then
                    GesamtMinuendSlashSachbearbeiter = GesamtMinuendSlashSachbearbeiter & " "
                End If

                GesamtMinuendNachSlash = GesamtMinuendNachSlash.TrimStart()
                GesamtMinus = GesamtMinus - GesamtMinuendSlashSachbearbeiter.Length
                Dim iHalbeLänge = GesamtMinus \ 2
                Dim iOffset As Integer = 0
                Dim iHalbeLängeVorSlash = iHalbeLänge
                Dim iHalbeLängeNachSlash = iHalbeLänge
                ' An odd budget gives the extra character to the longer part, or to the part
                ' before the slash on a tie.
                If GesamtMinus Mod 2 = 1 Then iOffset = 1

                If iOffset > 0 Then
                    If GesamtMinuendVorSlash.Length >= GesamtMinuendNachSlash.Length Then
                        iHalbeLängeVorSlash = iHalbeLängeVorSlash + 1
                    Else
                        iHalbeLängeNachSlash = iHalbeLängeNachSlash + 1
                    End If
                End If
                ' Room that one part cannot use goes to the other.
                If GesamtMinuendVorSlash.Length < iHalbeLängeVorSlash Then
                    iHalbeLängeNachSlash = iHalbeLängeNachSlash + (iHalbeLängeVorSlash - GesamtMinuendVorSlash.Length)
                    iHalbeLängeVorSlash = GesamtMinuendVorSlash.Length
                Else
                    If GesamtMinuendNachSlash.Length < iHalbeLängeNachSlash Then
                        iHalbeLängeVorSlash = iHalbeLängeVorSlash + (iHalbeLängeNachSlash - GesamtMinuendNachSlash.Length)
                        iHalbeLängeNachSlash = GesamtMinuendNachSlash.Length
                    End If
                    ' This is the least room the part after the slash keeps while room is shifted
                    ' to a longer part before it. It is 10 minus the suffix length, or without a
                    ' suffix 10 minus half the separator length rounded up.
                    Dim MinimalerFreierPlatz As Integer = 10
                    If GesamtMinuendUnterakte.Length > 0 Then
                        MinimalerFreierPlatz = MinimalerFreierPlatz - GesamtMinuendUnterakte.Length 'Platz für die Unterakte
                    Else
                        MinimalerFreierPlatz = MinimalerFreierPlatz - GesamtMinuendSlashSachbearbeiter.Length \ 2
                        If GesamtMinuendSlashSachbearbeiter.Length Mod 2 = 1 Then MinimalerFreierPlatz = MinimalerFreierPlatz - 1
                    End If

                    ' Example: a 34-character part, " / " and a 12-character part give a budget of
                    ' 27. The split starts at 14 and 13, becomes 15 and 12, and the loop moves
                    ' room until 19 and 8, because the minimum is 10 - 2 = 8. The result is 19 + 3
                    ' + 8 = 30 characters.
                    While (GesamtMinuendVorSlash.Length > iHalbeLängeVorSlash) AndAlso
                          (iHalbeLängeNachSlash > MinimalerFreierPlatz)
                        iHalbeLängeVorSlash += 1
                        iHalbeLängeNachSlash -= 1
                    End While
                End If
                If GesamtMinuendVorSlash.Length > iHalbeLängeVorSlash Then
                    GesamtMinuendVorSlash = GesamtMinuendVorSlash.Substring(0, iHalbeLängeVorSlash)
                End If
                If GesamtMinuendNachSlash.Length > iHalbeLängeNachSlash Then
                    GesamtMinuendNachSlash = GesamtMinuendNachSlash.Substring(0, iHalbeLängeNachSlash)
                End If
                Text = GesamtMinuendVorSlash & GesamtMinuendSlashSachbearbeiter & GesamtMinuendNachSlash & GesamtMinuendUnterakte
            Else
                ' Without a slash, the text is simply cut to the budget and the suffix is
                ' appended, so a 40-character text ending in " -12" becomes 26 + 4 characters.
                Text = Text.Substring(0, GesamtMinus) & GesamtMinuendUnterakte
            End If
        End If
        Return Text
    End Function


    ''' <summary>
    ''' Adds a sub-file number to the trust relationship of its parent case file. FehlerText
    ''' receives the lock message and a German instruction whenever adding fails. The function
    ''' returns True at once when the feature is off. It returns False when the number is not a
    ''' sub-file number, when the trust functions cannot be created, or when the parent has no trust
    ''' relationship; in those cases FehlerText stays empty.
    ''' </summary>
    Public Function UnterakteZurVertrauensstellungHinzufügen(ByVal UnteraktenNr As String, ByRef FehlerText As String) As Boolean
        Dim ret As Boolean = False
        FehlerText = String.Empty

        ' The same "G" test in setting 698 sets _VertrauensstellungenPruefen in the constructor.
        If Not RARuntime.Instance.RADat(698).Contains("G") Then
            Return True
        End If

        If UnteraktenNr Is Nothing Then UnteraktenNr = String.Empty
        Dim slashIndex As Integer = 0
        If IsUnterAktenNummer(UnteraktenNr, slashIndex) Then
            ' The parent number is the first slashIndex - 1 characters that IsUnterAktenNummer
            ' reports.
            Dim AktenNr As String = UnteraktenNr.Substring(0, slashIndex - 1)

            ' The trust functions are created once on demand. Any failure leaves them Nothing, so
            ' every trust step below is skipped.
            If VertrauensstellungenFunc Is Nothing Then
                Try
                    VertrauensstellungenDatenhaltungInitialisieren()
                Catch ex As IO.FileNotFoundException
                    If Not VertrauensstellungenFunc Is Nothing Then
                        VertrauensstellungenFunc = Nothing
                    End If
                Catch ex As Exception
                    If Not VertrauensstellungenFunc Is Nothing Then
                        VertrauensstellungenFunc = Nothing
                    End If
                End Try
            End If
            If Not VertrauensstellungenFunc Is Nothing Then
                Dim VerStellung = VertrauensstellungErmitteln(AktenNr)
                If Not VerStellung Is Nothing Then
                    Dim versuchsCounter As Integer = 0
                    Dim Text As String = String.Empty
                    ' Up to 30 attempts are made to create the lock file, with RABSleep(100)
                    ' between them. The sub-file is added only while the lock is held, and the
                    ' lock is closed right after.
                    While versuchsCounter < 30
                        Text = String.Empty
                        If VertrauensstellungenSperrDateiAnlegen(Text) Then
                            ret = VertrauensstellungUnterakteHinzufügen(UnteraktenNr)
                            VertrauensstellungenSperrDateiSchliessen()
                            Exit While
                        Else
                            versuchsCounter += 1
                            RARuntime.Instance.RABSleep(100)
                        End If
                    End While
                    ' Only the lock text from the last attempt is reported.
                    If Text.Length > 0 Then
                        FehlerText = Text & System.Environment.NewLine
                    End If
                    If Not ret Then
                        FehlerText += "Die Unterakte " & UnteraktenNr & " konnte nicht zur Vertrauensstellung " & Chr(34) & VerStellung.Bezeichnung
                        FehlerText += Chr(34) & " hinzugefügt werden. Für die störungsfreie Nutzung der Unterakte bitte umgehend die Programmfunktion " & Chr(34) & "Vertrauensstellungen"
                        FehlerText += Chr(34) & " aufrufen und die Unterakte zur Vertrauensstellung " & Chr(34) & VerStellung.Bezeichnung & "" & Chr(34) & " " & "hinzufügen."
                    End If
                End If
            End If

        End If
        Return ret
    End Function

#End Region

#Region "Berechtigungsprüfungen"

    Private Function BenutzerBerechtigungAkten(ByVal BenutzerBerechtigung As Object) As Boolean
        Return DirectCast(BenutzerBerechtigung, Benutzerberechtigungen).SchutzObjekte.Exists(Function(x As SchutzObjekt) x = SchutzObjekt.Akte)
    End Function

    Private Function BenutzerBerechtigungDokumente(ByVal BenutzerBerechtigung As Object) As Boolean
        Return DirectCast(BenutzerBerechtigung, Benutzerberechtigungen).SchutzObjekte.Exists(Function(x As SchutzObjekt) x = SchutzObjekt.Dokument)
    End Function

    ''' <summary>
    ''' Returns the first entry whose BenutzerNummer equals UserID.
    ''' </summary>
    Private Function BenutzerberechtigungFinden(ByVal Vertrauensstellung As Object, ByVal UserID As Integer) As Object
        Return DirectCast(Vertrauensstellung, Vertrauensstellung).BenutzerBerechtigungen.Find(Function(x As Benutzerberechtigungen) x.BenutzerNummer = UserID)
    End Function

    Private Function VertrauensstellungErmitteln(ByVal CaseFileNr As String) As Object
        Return VertrauensstellungenFunc.VertrauensstellungErmitteln(CaseFileNr)
    End Function

    Private Function VertrauensstellungUnterakteHinzufügen(ByVal SubCaseFileNr As Object) As Boolean
        Return VertrauensstellungenFunc.UnterakteHinzufügen(SubCaseFileNr)
    End Function

    ''' <summary>
    ''' An empty or Nothing pool selects the default Akten_SQL constructor.
    ''' </summary>
    Private Function CreateAkten_SQL(pool As String) As Akten_SQL
        Return If(String.IsNullOrEmpty(pool), New Akten_SQL(), New Akten_SQL(pool))
    End Function

    Private Sub VertrauensstellungenDatenhaltungInitialisieren()
        VertrauensstellungenFunc = New VertrauensstellungenFunktionen
    End Sub

    Private Function VertrauensstellungenSperrDateiAnlegen(ByRef LockInfoText As String) As Boolean
        Return VertrauensstellungenFunc.SperrDateiAnlegen(LockInfoText)
    End Function

    Private Sub VertrauensstellungenSperrDateiSchliessen()
        VertrauensstellungenFunc.SperrDateiSchliessen()
    End Sub

#End Region

    ''' <summary>
    ''' Reads the user's workstation settings when no pool path is known yet, then sets the
    ''' per-process flags and limits from the runtime's settings and licenses.
    ''' </summary>
    Public Sub New()
        If modmain_adressen.RAPLATZ.sPoolPath Is Nothing Then
            RARuntime.Instance.RAReadPlatz_Benutzerini()
        End If

        AufbewahrungsdauerReferateGelesen = False

        If RARuntime.Instance.RAGetProfileBoolean("AKTENVERWALTUNG", "SACHBEARBEITER_ZWEISTELLIG", False, "GLOBAL.INI") Then
            mbSachbearbeiterZweistellig = True
        Else
            mbSachbearbeiterZweistellig = False
        End If

        msAlternativerPool = ""

        If RARuntime.Instance.RADat(260).IndexOf("DEBUG") >= 0 Then
            mbDebug = True
        End If

        gbVolumenLizenz = False

        ' An installation whose setting 23 contains "Ra-Demonstration" is limited to 200 case
        ' files.
        If InStr(RARuntime.Instance.RADat(23), "Ra-Demonstration") > 0 Then
            glAktenBegrenzung = 200
        Else
            glAktenBegrenzung = 0
        End If

        ' The module checks run in this order and each later match overwrites the limit. Module 89
        ' therefore yields 50 even when 93 or 94 are licensed too.
        If RARuntime.Instance.RAlLizenz2001 > 1 Then
            If RARuntime.Instance.RAb_ModulIstLizenziert(93) Then
                glAktenBegrenzung = gconstMaxAkten_kostenlos
            End If
            If RARuntime.Instance.RAb_ModulIstLizenziert(94) Then
                glAktenBegrenzung = 200
            End If
            If RARuntime.Instance.RAb_ModulIstLizenziert(89) Then
                glAktenBegrenzung = 50
            End If
        End If

        ' The volume license applies only with no case file limit and once conversion state 15 is
        ' reached.
        If glAktenBegrenzung = 0 AndAlso RARuntime.Instance.RAbWelcherKonvertierungsStand(CType(15, Konvertierungsstand)) Then
            gbVolumenLizenz = True
        End If

        If RARuntime.Instance.RADat(698).Contains("G") Then
            _VertrauensstellungenPruefen = True
        Else
            _VertrauensstellungenPruefen = False
        End If
    End Sub

    Public Sub New(ByVal bJuramode As Boolean)
        ' Runs the full default setup first, then switches on gSonderJura.
        Me.New()
        gSonderJura = True
    End Sub

#Region "Volumenlizenz und Akten begrenzung"




    ''' <summary>
    ''' Years after 2017 allow two previous years: 2018 gives 2016. 2017 itself gives 2016 through
    ''' the one-year branch.
    ''' </summary>
    Public Function ErstesVorjahrErmitteln(ByVal lAktuellesJahr As Integer) As Integer
        If lAktuellesJahr > 2017 Then
            Return lAktuellesJahr - 2 'Zwei Vorjahre zugelassen
        Else
            Return lAktuellesJahr - 1 'Ein Vorjahr zugelassen 
        End If
    End Function

    ''' <summary>
    ''' Lists the years from lErstesVorjahr to the year before lAktuellesJahr, separated by ", ",
    ''' and puts them and the current year into the placeholders of the volume license text. For
    ''' example, 2016 and 2018 give "2016, 2017" and "2018". If the first year is not below the
    ''' current year, the list is empty.
    ''' </summary>
    Public Function HinweistextZulaessigeJahreBeiVolumenlizenzErzeugen(ByVal lErstesVorjahr As Integer, ByVal lAktuellesJahr As Integer) As String
        Dim strArbeitEintext As String = gcsTEXT_VOLUMENLIZENZ_JAHRE
        Dim lStelleLong As Long
        Dim strZulässigeJahre As String = String.Empty

        For lStelleLong = lErstesVorjahr To lAktuellesJahr - 1
            If Len(strZulässigeJahre) > 0 Then
                strZulässigeJahre = strZulässigeJahre & ", "
            End If

            strZulässigeJahre = strZulässigeJahre & lStelleLong
        Next lStelleLong


        strArbeitEintext = Replace(Replace(strArbeitEintext, GCSPLATZHALTER_VORJAHRE, strZulässigeJahre), GCSPLATZHALTER_AKTUELLESJAHR, lAktuellesJahr)

        Return strArbeitEintext
    End Function

#End Region


End Class
