' Builds and searches the list of participants of one file, each stored as a display row in
' m_colBeteil. Read loads the file with only its participants and hands it to
' FuelleBeteiligtenBox. For each participant that method loads the address, follows the
' representative reference through GetLetztenVertreter and collects e-mail addresses and
' salutations. It labels the participant with NBGibBezeichnung or its _xxx_443RAW_PF variant and
' lets AddBeteiligter compose and store the row text. getWahrscheinlicheBeteiligte and AddBet
' later match free text or an address number against that collection, caching single name hits in
' m_Col. ml_WelcheDaten, OhneTabs, NurMandanten and AlleAnsprechpartner shape every row, so they
' must be set before Read is called.
Imports System.Collections.Specialized
Imports System.IO
Imports galvolin.stm
Imports galvolin.bu.dms.Data
Imports galvolin.common.ramain

Namespace ui
    ''' <summary>
    ''' 26.03.2005: Abgeleitet von System.Object
    ''' </summary>
    Friend Class clsAktenBeteiligte
#Region "              D E K L A R A T I O N "

        'Die Marks sollen Cutnpaste fassen
        '===========================================================
        ' BEGIN MARK C_xxx_443RAW_PF
        Private C_xxx_443RAW_PF As Boolean
        ' END MARK C_xxx_443RAW_PF
        '===========================================================

#Region "  D E K L A R A T I O N  region"

        ''' <summary>
        ''' Role labels returned by GibGegnerBezeichnung and GibAuftraggeberBezeichnung. The
        ''' _xxx_443RAW_PF helpers reuse every one of them except c_GEGNER and c_MANDANT, and return
        ''' the short letters "M" or "G" instead of those two.
        ''' </summary>
        Private Const c_GLAEUBIGER   As String = "Gläubiger"
        Private Const c_SCHULDNER    As String = "Schuldner"
        Private Const c_BETEILIGTER  As String = "Beteiligter"
        Private Const c_GEGNER       As String = "Gegner"
        Private Const c_AUFTRAGGEBER As String = "Auftraggeber"
        Private Const c_MANDANT      As String = "Mandant"

        Private marrAktenKz As String()                                        ' Array enthält Aktenkennzeichen des Benutzers
        Private mlAktenKzGelesen As EnumGelesen                                ' Status der Aktenkz-Datei: bereits gelesen bzw. noch nicht gelesen

        ''' <summary>
        ''' Starts as Beteiligtendaten.Alle. FuelleBeteiligtenBox and AddBeteiligter test its
        ''' BDEMail, BDAdressNr, BDKuerzel, BDStatus and BDBetreff bits to decide which parts go
        ''' into each row's sName. The AngezeigteDaten setter only accepts values from 1 to 31.
        ''' </summary>
        Private ml_WelcheDaten As Beteiligtendaten                             ' Flag-Enum: Welche Infos im Namen übernommen werden.
        ''' <summary>
        ''' When set, row parts are joined with a single space, and the address number and Kürzel
        ''' are padded with ErgaenzeSpaces. Otherwise parts are joined with vbTab.
        ''' </summary>
        Public OhneTabs                   As Boolean                           ' Welche Trennzeichen?
        ''' <summary>
        ''' When set, only participants of type taMandant produce rows, e-mail collection is always
        ''' active, and AddBeteiligter writes the e-mail/salutation layout instead of the normal
        ''' display text.
        ''' </summary>
        Public NurMandanten               As Boolean
        ''' <summary>
        ''' Used only in the V02 development path. It makes every contact person with an unused
        ''' e-mail a separate row for each participant, not only when the participant's contact
        ''' number is 255 on its own address.
        ''' </summary>
        Public AlleAnsprechpartner        As Boolean = False

        'Die Bezeichnungen der weiteren Beteiligten entstehen durch die Übersetzungstabelle Masken\MasKorW.msk
        Private ms_WeitereBeteiligte As String                                 ' String, der übertragen wird.

        ''' <summary>
        ''' Die gelesenen Beteiligten
        ''' </summary>
        Private m_colBeteil As New colAktenBet
        ''' <summary>
        ''' Die Suchbegriffe (Nachname Vorname) und die dazu gefundenen Beteiligten
        ''' </summary>
        Private m_Col As New Dictionary(Of String, clsAktenBet)



#End Region

#End Region

#Region "                E I G E N S C H A F T E N "

#Region "  IstInEntwicklung "

        ''' <summary>
        ''' Taken from RARuntime.Instance.RAPlatz.sPoolPath when the instance is created and not
        ''' lower-cased. Only values assigned through PoolPath are lower-cased. Read passes it as
        ''' the alternative pool, and LeseMaskeWeitereBet tests it first as the mask file.
        ''' </summary>
        Private _PoolPath As String = RARuntime.Instance.RAPlatz.sPoolPath
#End Region

#Region "  New  "

        ''' <summary>
        ''' Reads the development flag once, so every label this instance produces uses one scheme.
        ''' Sets the defaults: all data fields, tab separators, all participant kinds, and "#" as
        ''' the further-participants mapping.
        ''' </summary>
        Public Sub New()
            ' C_xxx_443RAW_PF later selects NBGibBezeichnung_xxx_443RAW_PF in
            ' FuelleBeteiligtenBox. It also selects the "GV " label for representative rows and
            ' lets AddBeteiligter append the status label when e-mail output is off.
            If Tools.IstInEntwicklung("#443RAW-PF") Then
                C_xxx_443RAW_PF = True
            Else
                C_xxx_443RAW_PF = False
            End If
            mlAktenKzGelesen = EnumGelesen.NichtGelesen
            ml_WelcheDaten = Beteiligtendaten.Alle
            OhneTabs = NO
            NurMandanten = NO
            ' "#" is not empty, so GibBeschreibungWeitereBeteiligte does not load MasKorW.msk. It
            ' is also only one character long, so no search is done, and each code comes back
            ' unchanged until the property is set or cleared.
            ms_WeitereBeteiligte = "#"
        End Sub

#End Region
#Region "  WeitereBeteiligteString  "

        ''' <summary>
        ''' Weitere Beteiligtenübertragungs-String in Private ms_WeitereBeteiligte übergeben;
        ''' Enthält Weitere-Beteilgte-Kz und Weitere-Beteiligte=Kürzel, z.B.
        ''' #BGG|Bürgschaftsgläubiger#Versicherung|Versicherung XY#....
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property sWeitereBeteiligteBeschreibungZuKuerzel As String
            Get
                Return ms_WeitereBeteiligte
            End Get
            Set(value As String)
                ' No check is made on the value. Lookups search for "#" + code + "|" and take the
                ' text up to the next "#", so every entry needs a leading "#" and a closing "#".
                ' Assigning an empty string or Nothing makes the next lookup load MasKorW.msk.
                ms_WeitereBeteiligte = value
            End Set
        End Property
#End Region
#Region "  AngezeigteDaten  "

        ''' <summary>
        ''' die in Name zu übertragenden Datenfelder
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property AngezeigteDaten As Beteiligtendaten
            Get
                Return ml_WelcheDaten
            End Get
            Set(value As Beteiligtendaten)
                ' Only values from 1 to 31 are accepted. Zero, negative values and values from 32
                ' upwards are ignored without notice, and the previous selection stays.
                If value > 0 And value < 32 Then
                    ml_WelcheDaten = value
                End If
            End Set
        End Property
#End Region
#Region "  GibBeschreibungWeitereBeteiligte  "

        ''' <summary>
        ''' Gibt Bezeichnung für Weitere Beteiligtenkennzeichen zurück,
        ''' z.B. "Französisches Einschreiben" für "FreEin"
        ''' </summary>
        ''' <param name="vsKuerzel"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GibBeschreibungWeitereBeteiligte(ByVal vsKuerzel As String) As String
            ' Looks up the text for a further-participant code in ms_WeitereBeteiligte. Example
            ' with "#AB|Text#" and code "AB": IndexOf("#AB|") is 0, the "|" from 1 is at 3, and
            ' the "#" from 4 is at 8. Substring(4, 8 - 3 - 1) then gives "Text".
            Dim sZugehoerigerText As String = String.Empty
            Dim lHilfe            As Int32
            Dim lHilfe2           As Int32
            Dim retVal            As String = String.Empty
            'Die Zuordnungen stehen im String STR_WEITEREBETEILIGTE in der Masken-Tabelle
            ms_WeitereBeteiligte = ms_WeitereBeteiligte.RANoNothing()
            vsKuerzel = vsKuerzel.RANoNothing()
            ' An empty or Nothing code gets the generic label and never touches the mapping
            ' string.
            If vsKuerzel.IsEmpty Then
                retVal = "weiterer Beteiligter"
            Else
                ' The mask file is read only when the mapping is empty. Its result always begins
                ' with "#", even when no file is found, so it is not read again.
                If ms_WeitereBeteiligte.IsEmpty Then
                    ms_WeitereBeteiligte = LeseMaskeWeitereBet()
                End If

                'Lesen der Zuordnungen nur einmal
                If ms_WeitereBeteiligte.Length > 1 Then
                    'Suchen des Suchbegriffs
                    lHilfe = ms_WeitereBeteiligte.IndexOf("#" + vsKuerzel + "|")
                    ' The code must sit between "#" and "|", so code "AB" does not match the entry
                    ' "#ABC|".
                    If lHilfe >= 0 Then
                        'Einsetzen des Textes
                        lHilfe = ms_WeitereBeteiligte.IndexOf("|", lHilfe + 1)
                        lHilfe2 = ms_WeitereBeteiligte.IndexOf("#", lHilfe + 1)
                        ' Without a closing "#" after the text no description is taken, so the
                        ' last entry of the string must also end with "#".
                        If lHilfe2 >= 0 Then
                            sZugehoerigerText = ms_WeitereBeteiligte.Substring(lHilfe + 1, lHilfe2 - lHilfe - 1)
                        End If
                    End If
                End If
                ' Falls back to the code itself when it has no entry or an empty text. For
                ' example, "#AB|#" returns "AB".
                If sZugehoerigerText.IsEmpty Then
                    retVal = vsKuerzel
                Else
                    retVal = sZugehoerigerText
                End If
            End If
            Return retVal
        End Function
#End Region
#Region "  ColBeteiligte  "

        ''' <summary>
        ''' Collection der gelesenen Beteiligten (Dictionary)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ColBeteiligte As colAktenBet
            Get
                ' Exposes the same collection instance the class fills. AddBeteiligter and AddBet
                ' only append to it, and no method of this class clears it, so repeated Read calls
                ' accumulate rows.
                Return m_colBeteil
            End Get
        End Property
#End Region


        ''' <summary>
        ''' Argument sName ist Name einer Person, 
        ''' result(0 enthält die Person mit dem einen höheren punkt und die Punktzahl
        ''' </summary>
        Public Function getWahrscheinlicheBeteiligte(ByVal sName As String, Optional ByVal bOnlyFirstOne As Boolean = True) As List(Of clsAktenBet)
            ' Removes role suffixes from the name. With bOnlyFirstOne it first returns a cached
            ' hit from m_Col. Otherwise it scores every stored participant with CheckText, once
            ' against surname and first name and once with the town added, and keeps the higher
            ' score. It sorts the scores in descending order and returns the participants with a
            ' positive score, only the best one when bOnlyFirstOne is set. The result is Nothing,
            ' not an empty list, when nothing is stored or nothing scores.
            Dim lPunkte          As New List(Of KeyValuePair(Of Double, String))
            Dim vDiffs           As Double() = New Double(8) {}
            Dim oRes             As clsAktenBet = Nothing
            Dim retVal           As New List(Of clsAktenBet)


            ' wir suchen erstmal nach (Auftraggeber), (Beteiligter) usw.
            ' und schneiden alles ab
            sName = sName.RANoNothing.Replace("(Auftraggeber)", String.Empty)
            ' Replace is exact and case-sensitive, so numbered labels such as "(2.Gegner)" stay in
            ' the text. Spaces left around a removed suffix do no harm, because CheckText drops
            ' them when it splits.
            sName = sName.RANoNothing.Replace("(Beteiligter)", String.Empty)
            sName = sName.RANoNothing.Replace("(Gegner)", String.Empty)
            sName = sName.RANoNothing.Replace("(Gläubiger)", String.Empty)
            sName = sName.RANoNothing.Replace("(Mandant)", String.Empty)
            sName = sName.RANoNothing.Replace("(Schuldner)", String.Empty)

            ' Callers such as AddBet must test for Nothing, because an empty collection does not
            ' give an empty list.
            If m_colBeteil.Count <= 0 Then
                Return Nothing
            End If


            ' wird auch für Auswahlbox bemüht
            If bOnlyFirstOne Then
                ' The cache key is the cleaned name, compared with the Dictionary's default
                ' case-sensitive comparer.
                oRes = Me.Item(sName)
            End If
            If Not oRes Is Nothing Then
                retVal.Add(oRes)
                Return retVal
            End If

            For Each kvp As KeyValuePair(Of String, clsAktenBet) In m_colBeteil
                Dim o As clsAktenBet = kvp.Value
                ' A name that is empty after cleaning matches the first participant without
                ' sNach_Vorname, with score 1, and stops the scan. If there is none, lPunkte stays
                ' empty and Nothing is returned.
                If Len(sName) = 0 Then
                    If o.sNach_Vorname.IsEmpty Then
                        lPunkte.Add(New KeyValuePair(Of Double, String)(1, kvp.Key))
                        Exit For
                    End If
                Else
                    ' Example: name "Müller Hans" against "Müller" and "Hans" removes both tokens
                    ' and gives 2/2 = 1. The variant with sOrt lets text such as "Müller Hans
                    ' Berlin" reach 1 as well, where the name-only score drops to 0.
                    vDiffs(0) = CheckText(sName, o.sNachname, o.sVorname)
                    vDiffs(1) = CheckText(sName, o.sNachname, o.sVorname, o.sOrt)

                    lPunkte.Add(New KeyValuePair(Of Double, String)(
                                Tools.Maximum(New Double() {vDiffs(0), vDiffs(1)}),
                                kvp.Key))
                End If
                o = Nothing
            Next

            ' Sorts by score, highest first. List.Sort is not stable, so participants with equal
            ' scores can come in any order.
            lPunkte.Sort(New KeyValuePair_KeyDouble(False))
            For i As Int32 = 0 To lPunkte.Count() - 1
                ' CheckText turns scores below 0.5 into 0, so only matches of at least one half,
                ' or the score 1 from the empty-name case, are returned.
                If lPunkte(i).Key > 0 Then
                    retVal.Add(m_colBeteil(lPunkte(i).Value))

                    If (bOnlyFirstOne) Then
                        ' A cached hit for the same cleaned name returns before this point, so the
                        ' first successful search for a name is the one stored for later calls.
                        m_Col.Add(sName, m_colBeteil(lPunkte(i).Value))
                        Exit For
                    End If
                End If
            Next

            If retVal.Count <= 0 Then Return Nothing
            Return retVal
        End Function

        ''' <summary>
        ''' Orders score/key pairs by their Double key. The sign of the difference gives -1, 0 or 1,
        ''' and passing False reverses the order. For example, with keys 0.5 and 1, Compare(0.5, 1)
        ''' gives 1, so 1 sorts first.
        ''' </summary>
        Private Class KeyValuePair_KeyDouble
            Inherits Comparer(Of KeyValuePair(Of Double, String))

            Private m_bAscending As Boolean

            Public Sub New(bAscending As Boolean)
                m_bAscending = bAscending
            End Sub
            Public Overrides Function Compare(x As KeyValuePair(Of Double, String), y As KeyValuePair(Of Double, String)) As Int32
                Return If(m_bAscending, Math.Sign(x.Key - y.Key), Math.Sign(y.Key - x.Key))
            End Function
        End Class

        ''' <summary>
        ''' Joins the search text after splitting it on the delimiters, then removes each non-empty
        ''' token of each compare value from it. A token counts as a hit when the removal changes
        ''' the text, and every token tried adds one to lAnzahlOrte. Scanning stops as soon as the
        ''' text is used up, so tokens left unchecked do not lower the ratio. Split is called
        ''' directly on every compare value, so none may be Nothing.
        ''' </summary>
        Private Function CheckText(ByVal sName As String, ByVal ParamArray sCompareTo As String()) As Double
            ' z.B. Vorname Nachname Ort
            Dim sParams()    As String
            Dim sBase        As String = sName.RANoNothing
            Dim sOthers      As String()
            Dim iCount       As Int64 = 0
            Dim sRes         As String = String.Empty
            Dim lAnzahlOrte  As Int32 = 0
            ' Trennzeichen am offensichtlichen Stellen
            Static DelimiterChars As Char() = {" "c, ","c, ";"c, "-"c, "_"c, "+"c, "/"c}

            ' erstmal vereinheitlichen
            sParams = sBase.Split(DelimiterChars)
            sBase = ""
            For i As Int32 = sParams.GetLowerBound(0) To sParams.GetUpperBound(0)
                sBase &= sParams(i)
            Next

            For i As Int32 = sCompareTo.GetLowerBound(0) To sCompareTo.GetUpperBound(0)
                ' CompareTo wird vereinheitlicht
                sOthers = sCompareTo(i).Split(DelimiterChars)

                For k As Int32 = sOthers.GetLowerBound(0) To sOthers.GetUpperBound(0)
                    ' und jetzt wird verglichen
                    If sOthers(k).Length > 0 Then

                        lAnzahlOrte += 1
                        ' Replace removes every occurrence of the token, so a token that appears
                        ' twice still counts as only one hit.
                        sRes = sBase.Replace(sOthers(k), String.Empty)
                        If Not sBase.Equals(sRes) Then
                            iCount += 1
                        End If
                        sBase = sRes

                    End If
                    If (String.IsNullOrEmpty(sBase)) Then Exit For
                Next
                If (String.IsNullOrEmpty(sBase)) Then Exit For
            Next

            ' ein nicht zugeordneter Rest wird nach unten bewertet
            If sBase.Length > 0 Then
                ' Leftover text costs one hit and adds one place. Example: "Hans Müller Berlin"
                ' against "Müller" and "Hans" leaves "Berlin", so the score is (2 - 1) / 3 = 0.33.
                iCount -= 1
                lAnzahlOrte += 1
            End If


            ' Integer division is avoided because "/" yields a Double. Math.Max keeps the divisor
            ' at least 1 when no token was tried. Results below 0.5 become 0, so the caller can
            ' filter with "> 0".
            CheckText = iCount / (Math.Max(1, lAnzahlOrte))
            If CheckText < 0.5 Then CheckText = 0
        End Function

        ''' <summary>
        ''' Returns the readable label for one participant, chosen first by its kind and then by the
        ''' file type, the insolvency status, the Kennzeichen and the counts. Client and opponent
        ''' labels get an index prefix only when more than one client or opponent exists. Exceptions
        ''' are reported through Tools.ErrorMessage, and whatever sReturn held by then is returned.
        ''' </summary>
        Public Function NBGibBezeichnung(ByVal vlBeteilArt As RABeteiligtenArt,
       ByVal vlAktentyp        As clsAkte.EnumAktentyp,
       ByVal vsIStatus         As String,
       ByVal vsKennz           As String,
       ByVal vlAnzM            As Integer,
       ByVal vlAnzG            As Integer,
       ByVal vlIndex           As Integer) As String

            'vsKennz: Kennzeichen für Mandanten (M1-999), Gegner (G1-999)
            Dim lHilfe   As Integer
            Dim Hilfe    As String
            Dim Hilfe2   As String
            Dim sEndung  As String = String.Empty
            Dim sReturn  As String = String.Empty

            Try

                Select Case vlBeteilArt
                    Case RABeteiligtenArt.taFinanzamt ' 6
                        Select Case vsKennz
                            Case "FA" : sReturn = "Finanzamt"
                            Case "GB" : sReturn = "Grundbuchamt"
                            Case "HR" : sReturn = "Handelsregister"
                            ' VB string comparison treats Nothing as equal to an empty string, so
                            ' a Nothing Kennzeichen also gives "Behörde/Gericht".
                            Case String.Empty : sReturn = "Behörde/Gericht"
                            Case Else
                                'Insolvenzstatus bzw. Instanz
                                Hilfe = Mid(vsKennz, 2)
                                lHilfe = 0
                                ' "I" followed by an integer is a status or instance code. "I1" in
                                ' an insolvency file gives "Insolvenzgericht", and "I2" gives
                                ' "2.Instanz". A lone "I" fails the TryParse and is returned as it
                                ' is.
                                If vsKennz.StartsWith("I") And Integer.TryParse(Hilfe, lHilfe) Then
                                    If Hilfe = "1" And vlAktentyp = clsAkte.EnumAktentyp.taInsolvenzverfahren Then
                                        sReturn = "Insolvenzgericht"
                                    Else
                                        sReturn = Hilfe & ".Instanz"
                                    End If
                                Else
                                    sReturn = vsKennz
                                End If
                        End Select
                    Case RABeteiligtenArt.taMandant
                        sReturn = GibAuftraggeberBezeichnung(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                    Case RABeteiligtenArt.taGegner
                        sReturn = GibGegnerBezeichnung(vlAktentyp, vsIStatus, vlAnzG, vlIndex)
                    Case RABeteiligtenArt.taGegnerbevollm
                        ' With several opponents the label includes the numbered opponent label.
                        ' Example: two opponents, index 1, ordinary file gives "Bevollmächtigter
                        ' 1.Gegner".
                        If vlAnzG > 1 Then
                            Hilfe2 = "Bevollmächtigter " & GibGegnerBezeichnung(vlAktentyp, vsIStatus, vlAnzG, vlIndex)
                        Else
                            Select Case vlAktentyp
                                Case clsAkte.EnumAktentyp.taUVFallAkte ' = 2
                                    Hilfe2 = c_BETEILIGTER
                                Case clsAkte.EnumAktentyp.taInsolvenzverfahren
                                    ' Mirrors GibAuftraggeberBezeichnung, where status S or T
                                    ' makes the client the Schuldner, so the opposing counsel is
                                    ' labelled for the Gläubiger side, and G the other way round.
                                    Select Case vsIStatus
                                        Case "S", "T"
                                            Hilfe2 = "Gläubigerbevollmächtigter"
                                        Case "G"
                                            Hilfe2 = "Schuldnerbevollmächtigter"
                                        Case Else
                                            Hilfe2 = "Bevollmächtigter"
                                    End Select
                                Case Else
                                    Hilfe2 = "Gegnerbevollmächtigter"
                            End Select
                        End If
                        sReturn = Hilfe2
                    Case RABeteiligtenArt.taRechtsschutz
                        ' The client label is appended only with more than one client, for example
                        ' "Rechtsschutz 2.Mandant". File type taUVFallAkte uses "Grundbuch/HR"
                        ' instead of "Rechtsschutz".
                        If vlAnzM > 1 Then
                            sEndung = " " & GibAuftraggeberBezeichnung(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                        End If
                        If vlAktentyp = clsAkte.EnumAktentyp.taUVFallAkte Then
                            sReturn = "Grundbuch/HR" & sEndung
                        Else
                            sReturn = "Rechtsschutz" & sEndung
                        End If
                    Case RABeteiligtenArt.taWeitereBetSonstige
                        sReturn = GibBeschreibungWeitereBeteiligte(vsKennz)

                    ' All other kinds are labelled by their Kennzeichen. UBM and UBG are prefixed
                    ' to the client or opponent label, KOAN gets the client label when there are
                    ' several clients, and other codes are returned with "/M" or "/G" plus the
                    ' index for the two lawyer kinds. Example: taRechtsanwaltMan, code "RA", three
                    ' clients, index 2 gives "RA/M2".
                    Case Else
                        'insbesondere hier INIT , EXIT, ABZUG wird nicht übergeben
                        Select Case vsKennz
                            Case "UBM"
                                sReturn = "Unterbeteiligter " & GibAuftraggeberBezeichnung(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                            Case "UBG"
                                sReturn = "Unterbeteiligter " & GibGegnerBezeichnung(vlAktentyp, vsIStatus, vlAnzG, vlIndex)
                            Case "KOAN"
                                If vlAnzM > 1 Then
                                    sEndung = " " & GibAuftraggeberBezeichnung(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                                End If
                                sReturn = "Korrespondenzanwalt" & sEndung
                            Case Else
                                If Len(vsKennz) = 0 Then
                                    ' An empty Kennzeichen is shown as "N.N." so the row never has
                                    ' an empty label.
                                    vsKennz = "N.N."
                                End If
                                If vlBeteilArt = RABeteiligtenArt.taRechtsanwaltMan Then
                                    If vlAnzM > 1 Then
                                        sEndung = "/M" & vlIndex
                                    End If
                                    sReturn = vsKennz & sEndung
                                Else
                                    If vlBeteilArt = RABeteiligtenArt.taRechtsanwaltGeg Then
                                        If vlAnzG > 1 Then
                                            sEndung = "/G" & vlIndex
                                        End If
                                        sReturn = vsKennz & sEndung
                                    Else
                                        sReturn = vsKennz
                                    End If
                                End If
                        End Select
                End Select
            Catch objE As Exception
                Tools.ErrorMessage(objE, True)
            End Try
            Return sReturn
        End Function

        Public Property PoolPath As String
            Get
                Return _PoolPath
            End Get

            Set
                ' Stored lower-cased. This applies only to values assigned here, not to the
                ' initial value from RARuntime.
                _PoolPath = Value.ToLower
            End Set
        End Property
        ''' <summary>
        ''' Short-code counterpart of NBGibBezeichnung with the same branch structure, returning
        ''' abbreviations such as "FA", "GBA", "RS" or "GRA" plus an index. On Error Resume Next
        ''' continues after any failing statement instead of reporting it. The numeric parameters
        ''' are Long, so FuelleBeteiligtenBox's enum and Integer values widen into them.
        ''' </summary>
        Public Function NBGibBezeichnung_xxx_443RAW_PF(ByVal vlBeteilArt As RABeteiligtenArt,
                      ByVal vlAktentyp        As Long,
                      ByVal vsIStatus         As String,
                      ByVal vsKennz           As String,
                      ByVal vlAnzM            As Long,
                      ByVal vlAnzG            As Long,
                      ByVal vlIndex           As Long) As String

            Dim Hilfe  As String
            Dim Hilfe2 As String

            NBGibBezeichnung_xxx_443RAW_PF = ""
            On Error Resume Next
            Select Case vlBeteilArt
                Case RABeteiligtenArt.taFinanzamt ' 6
                    Select Case vsKennz
                        Case "FA" : NBGibBezeichnung_xxx_443RAW_PF = "FA"
                        Case "GB" : NBGibBezeichnung_xxx_443RAW_PF = "GBA"
                        Case "HR" : NBGibBezeichnung_xxx_443RAW_PF = "HR"
                        ' vbNullString is Nothing, and VB string comparison treats it like an
                        ' empty string, so both hit this case.
                        Case vbNullString : NBGibBezeichnung_xxx_443RAW_PF = "Behörde/Gericht"
                        Case Else
                            Hilfe = Mid(vsKennz, 2)
                            'Insolvenzstatus
                            If Left(vsKennz, 1) = "I" And IsNumeric(Hilfe) Then
                                ' 3 is the value the enum comments elsewhere in this class give
                                ' for taInsolvenzverfahren. "I1" stays "I1" there, while "I2"
                                ' becomes "2I" everywhere.
                                If Hilfe = "1" And vlAktentyp = 3 Then
                                    NBGibBezeichnung_xxx_443RAW_PF = "I1"
                                Else
                                    NBGibBezeichnung_xxx_443RAW_PF = Hilfe & "I"
                                End If
                            Else
                                NBGibBezeichnung_xxx_443RAW_PF = vsKennz
                            End If
                    End Select
                Case RABeteiligtenArt.taMandant
                    NBGibBezeichnung_xxx_443RAW_PF = GibAuftraggeberBezeichnung_xxx_443RAW_PF(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                Case RABeteiligtenArt.taGegner
                    NBGibBezeichnung_xxx_443RAW_PF = GibGegnerBezeichnung_xxx_443RAW_PF(vlAktentyp, vsIStatus, vlAnzG, vlIndex)
                Case RABeteiligtenArt.taGegnerbevollm
                    If vlAnzG > 1 Then
                        ' Str puts a leading space before positive numbers, for example Str(2) = "
                        ' 2", so Trim is needed to get "GRA2". Unlike NBGibBezeichnung, the file
                        ' type is not considered here.
                        Hilfe2 = "GRA" & Trim(Str(vlIndex))
                    Else
                        Hilfe2 = "GRA"
                    End If
                    NBGibBezeichnung_xxx_443RAW_PF = Hilfe2
                Case RABeteiligtenArt.taRechtsschutz
                    If vlAnzM > 1 Then
                        NBGibBezeichnung_xxx_443RAW_PF = "RS" & Trim(Str(vlIndex))
                    Else
                        NBGibBezeichnung_xxx_443RAW_PF = "RS"
                    End If
                Case RABeteiligtenArt.taWeitereBetSonstige
                    NBGibBezeichnung_xxx_443RAW_PF = GibBeschreibungWeitereBeteiligte_xxx_443RAW_PF(vsKennz)
                Case Else
                    'insbesondere hier INIT , EXIT, ABZUG wird nicht übergeben
                    Select Case vsKennz
                        Case "UBM"
                            NBGibBezeichnung_xxx_443RAW_PF = "UBM " & GibAuftraggeberBezeichnung_xxx_443RAW_PF(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                        Case "UBG"
                            NBGibBezeichnung_xxx_443RAW_PF = "UBG " & GibGegnerBezeichnung_xxx_443RAW_PF(vlAktentyp, vsIStatus, vlAnzG, vlIndex)
                        Case "KOAN"
                            Hilfe = String.Empty
                            If vlAnzM > 1 Then
                                Hilfe = " " & GibAuftraggeberBezeichnung_xxx_443RAW_PF(vlAktentyp, vsIStatus, vlAnzM, vlIndex)
                            End If
                            NBGibBezeichnung_xxx_443RAW_PF = "KOAN" & Hilfe
                        Case Else
                            Hilfe = String.Empty
                            If Len(vsKennz) = 0 Then
                                vsKennz = "N.N."
                            End If
                            If vlBeteilArt = RABeteiligtenArt.taRechtsanwaltMan Then
                                If vlAnzM > 1 Then
                                    Hilfe = "/M" & Trim(Str(vlIndex))
                                End If
                                NBGibBezeichnung_xxx_443RAW_PF = vsKennz & Hilfe
                            ElseIf vlBeteilArt = RABeteiligtenArt.taRechtsanwaltGeg Then
                                If vlAnzG > 1 Then
                                    Hilfe = "/G" & Trim(Str(vlIndex))
                                End If
                                NBGibBezeichnung_xxx_443RAW_PF = vsKennz & Hilfe
                            Else
                                NBGibBezeichnung_xxx_443RAW_PF = vsKennz
                            End If
                    End Select
            End Select
        End Function

        ''' <summary>
        ''' Short client label: "Beteiligter" for file type 2, the status-based role for type 3, and
        ''' "M" otherwise. With several clients the index is appended without a dot. Example: two
        ''' clients, index 2, ordinary file gives "M2", and in a type 2 file "Beteiligter2".
        ''' </summary>
        Private Function GibAuftraggeberBezeichnung_xxx_443RAW_PF(ByVal vlAktentyp As Long,
                                 ByVal vsIStatus         As String,
                                 ByVal vlAnzM            As Long,
                                 ByVal vlIndex           As Long) As String

            Select Case vlAktentyp
                Case 2
                    GibAuftraggeberBezeichnung_xxx_443RAW_PF = c_BETEILIGTER

                Case 3
                    'Inso..
                    Select Case vsIStatus
                        Case "S", "T" : GibAuftraggeberBezeichnung_xxx_443RAW_PF = c_SCHULDNER
                        Case "G" : GibAuftraggeberBezeichnung_xxx_443RAW_PF = c_GLAEUBIGER
                        Case Else : GibAuftraggeberBezeichnung_xxx_443RAW_PF = c_AUFTRAGGEBER
                    End Select
                Case Else
                    GibAuftraggeberBezeichnung_xxx_443RAW_PF = "M"
            End Select
            If vlAnzM > 1 Then
                GibAuftraggeberBezeichnung_xxx_443RAW_PF = GibAuftraggeberBezeichnung_xxx_443RAW_PF & Trim(Str(vlIndex))
            End If
        End Function


        ''' <summary>
        ''' Short opponent label. In type 3 files every status except "G", including an empty one,
        ''' gives "Gläubiger". Otherwise "G" plus the index when there are several opponents, for
        ''' example "G3".
        ''' </summary>
        Private Function GibGegnerBezeichnung_xxx_443RAW_PF(ByVal vlAktentyp As Long,
                               ByVal vsIStatus         As String,
                               ByVal vlAnzG            As Long,
                               ByVal vlIndex           As Long) As String

            Select Case vlAktentyp
                Case 2
                    GibGegnerBezeichnung_xxx_443RAW_PF = c_BETEILIGTER
                Case 3
                    'Inso..
                    If vsIStatus <> "G" Then
                        GibGegnerBezeichnung_xxx_443RAW_PF = c_GLAEUBIGER
                    Else
                        GibGegnerBezeichnung_xxx_443RAW_PF = c_SCHULDNER
                    End If
                Case Else
                    GibGegnerBezeichnung_xxx_443RAW_PF = "G"
            End Select
            If vlAnzG > 1 Then
                GibGegnerBezeichnung_xxx_443RAW_PF = GibGegnerBezeichnung_xxx_443RAW_PF & Trim(Str(vlIndex))
            End If
        End Function
        ''' <summary>
        ''' Same lookup as GibBeschreibungWeitereBeteiligte but with 1-based InStr and Mid, and "WB"
        ''' for an empty code. Example with "#AB|Text#": InStr gives 1, then the "|" at 4 and the
        ''' "#" at 9, so Mid(s, 5, 4) is "Text". Len and InStr treat Nothing as empty, so no
        ''' RANoNothing is needed.
        ''' </summary>
        Public Function GibBeschreibungWeitereBeteiligte_xxx_443RAW_PF(ByVal vsKuerzel As String) As String
            Dim sZugehoerigerText As String = String.Empty
            Dim lHilfe            As Integer
            Dim lHilfe2           As Integer
            If Len(vsKuerzel) = 0 Then
                GibBeschreibungWeitereBeteiligte_xxx_443RAW_PF = "WB"
            Else
                'Die Zuordnungen stehen im String STR_WEITEREBETEILIGTE in der Masken-Tabelle
                If Len(ms_WeitereBeteiligte) = 0 Then
                    ms_WeitereBeteiligte = LeseMaskeWeitereBet()
                End If
                'Lesen der Zuordnungen nur einmal
                If Len(ms_WeitereBeteiligte) > 1 Then
                    'Suchen des Suchbegriffs
                    lHilfe = InStr(ms_WeitereBeteiligte, "#" & vsKuerzel & "|")
                    If lHilfe > 0 Then
                        'Einsetzen des Textes
                        lHilfe = InStr(lHilfe + 1, ms_WeitereBeteiligte, "|")
                        lHilfe2 = InStr(lHilfe + 1, ms_WeitereBeteiligte, "#")
                        If lHilfe2 > 0 Then
                            sZugehoerigerText = Mid(ms_WeitereBeteiligte, lHilfe + 1, lHilfe2 - lHilfe - 1)
                        End If
                    End If
                End If
                If Len(sZugehoerigerText) = 0 Then
                    GibBeschreibungWeitereBeteiligte_xxx_443RAW_PF = vsKuerzel
                Else
                    GibBeschreibungWeitereBeteiligte_xxx_443RAW_PF = sZugehoerigerText
                End If
            End If

        End Function

        Friend Function AddBet(sAdresstext As String) As clsAktenBet
            ' An address number of 0 makes the other overload use text matching.
            Return AddBet(sAdresstext, 0)
        End Function
        ''' <summary>
        ''' Parameter geht in m_Col, in lAdresse steht die Adressnummer
        ''' Suche erfolgt passend, nicht mit Wildcard
        ''' </summary>
        ''' <param name="sAdresstext"></param>
        ''' <param name="lAdresse">ist vorgegebene Adressenummer aus der Tabelle oder 0, dann wird versucht, die Adresse aufzulösen</param>
        ''' <returns>Gefundene AkBet oder Nothing</returns>
        ''' <remarks></remarks>
        Friend Function AddBet(sAdresstext As String, lAdresse As Integer) As clsAktenBet
            ' With lAdresse 0 the best text match is returned, and it is also cached by
            ' getWahrscheinlicheBeteiligte. Otherwise the collection is searched for that address
            ' number. When it is absent, a new entry of kind NoneBetArt is built from the loaded
            ' address and appended. oReturn is not set to that entry, so this call returns Nothing
            ' and a later call with the same number finds it in the loop.
            Dim oReturn As clsAktenBet = Nothing

            If lAdresse = 0 Then
                ' The default bOnlyFirstOne makes the list hold at most one element, so element 0
                ' is the best match.
                Dim oRes As List(Of clsAktenBet) = getWahrscheinlicheBeteiligte(sAdresstext)
                If Not oRes Is Nothing Then
                    oReturn = oRes(0)
                    oRes = Nothing
                End If
            Else
                For Each kvp As KeyValuePair(Of String, clsAktenBet) In m_colBeteil
                    If kvp.Value.lAdressnummer = lAdresse Then
                        oReturn = kvp.Value
                        Exit For
                    End If
                Next

                If oReturn Is Nothing Then
                    Dim oAdress As New Adresse
                    Dim oPartner As New AdressenClass()

                    oPartner.GetAdresse(CStr(lAdresse), oAdress, "", "", True, False)

                    ' Create new, with only a few ingoing values.
                    Dim aktenBet As New clsAktenBet()
                    aktenBet.BeteiligtenArt = RABeteiligtenArt.NoneBetArt
                    aktenBet.lAdressnummer = lAdresse
                    ' The name is stored as "surname, first name". This differs from the formatted
                    ' row text AddBeteiligter writes into sName.
                    aktenBet.sName = oAdress.Nam.Trim & ", " & oAdress.Vor.Trim()
                    aktenBet.sNach_Vorname = oAdress.Nach_Vorname
                    aktenBet.sVor_Nachname = oAdress.Vor_Nachname
                    aktenBet.sVorname = oAdress.Vor
                    aktenBet.sNachname = oAdress.Nam
                    aktenBet.sOrt = oAdress.Ort

                    m_colBeteil.Add(aktenBet)
                End If

            End If
            Return oReturn
        End Function

#Region "  FuelleBeteiligtenBox  "
        ''' <summary>
        ''' Füllt die Collection der Beteiligten
        ''' </summary>
        ''' <param name="myAkte"></param>
        ''' <returns>Anzahl der Zeilen</returns>
        ''' <remarks></remarks>
        Friend Function FuelleBeteiligtenBox(ByRef myAkte As Global.galvolin.stm.clsAkte) As Integer

            ' Walks the file's participants and appends one or more rows per participant through
            ' AddBeteiligter. It returns the number of participant rows counted in lZeile; the
            ' rows added for a legal representative are not counted. E-mail addresses already used
            ' are collected in arrEmail, so an address shared by several participants produces
            ' only one e-mail row. Errors are shown in a message box, and the function then
            ' returns the count last assigned, or 0.
            Dim strAuswahlKuerzel        As String
            Dim strKuerzel               As String
            Dim nextBet                  As Global.galvolin.stm.clsAktenbeteiligter
            Dim nextAnsP                 As Global.galvolin.stm.clsAnsprechpartner
            Dim oAdresse                 As Global.galvolin.stm.Adresse = Nothing
            Dim strAdress                As String
            Dim lAktenTyp                As Global.galvolin.stm.clsAkte.EnumAktentyp
            Dim strStatus                As String = String.Empty
            Dim lZeile                   As Integer
            Dim lHilfe                   As Integer
            Dim lAnzM                    As Integer
            Dim lAnzG                    As Integer
            Dim strTrenner               As String
            Dim StrMEmail                As String = String.Empty
            Dim StrAnsprPEmail           As String = String.Empty
            Dim strMPartnerEmail         As String = String.Empty
            Dim strAnrede                As String = String.Empty
            Dim strAnredeM               As String = String.Empty

            ' Für die Verhinderung von Dopplungen, wenn mehrere Mandanten an einer Adresse dranhängen.
            Dim arrEmail        As New StringCollection

            Dim lMandantenAnz   As Integer
            Dim bReturn         As Boolean
            Dim bAlleAnsprP     As Boolean
            Dim strRetAdresse   As String = String.Empty
            Dim strAnsPRetAdrs  As String
            Dim bDoZeile        As Boolean
            Dim bPrint          As Boolean

            ' Array mit Email, Ansprechpartner, Herkunft und Anrede (ab Index 1)
            Dim arrAnsPrPerMail() As AnsprechPrEMail = Nothing
            Dim lRow            As Integer
            Dim bSonderformat   As Boolean
            Dim oAddress        As New Global.galvolin.stm.AdressenClass

            Try
                lAktenTyp = myAkte.lAktenTyp
                ' The insolvency status is read only for file type 3. Other types pass an empty
                ' status to the label methods.
                If lAktenTyp = 3 Then strStatus = myAkte.sInsolvensverfahrensstatus
                '...Beteiligten füllen
                If Not (myAkte.colAktenbeteiligte Is Nothing) Then
                    ' These counts decide whether labels carry an index. Only values above 1 add
                    ' one.
                    lAnzM = myAkte.colAktenbeteiligte.CountBeteiligte(RABeteiligtenArt.taMandant)
                    lAnzG = myAkte.colAktenbeteiligte.CountBeteiligte(RABeteiligtenArt.taGegner)

                    If OhneTabs Then
                        strTrenner = " "
                    Else
                        strTrenner = vbTab
                    End If


                    bDoZeile = YES
                    ' E-mail is collected when the BDEMail bit is set or only clients are listed.
                    bPrint = (((ml_WelcheDaten And Beteiligtendaten.BDEMail) = Beteiligtendaten.BDEMail) Or NurMandanten)
                    ' With this special format every client gets a row even without an e-mail, and
                    ' AddBeteiligter puts the address number and court code in front.
                    bSonderformat = NurMandanten And ((ml_WelcheDaten And Beteiligtendaten.BDAdressNr) = Beteiligtendaten.BDAdressNr)

                    ' colAktenbeteiligte is used as a List(Of clsAktenbeteiligter) for indexed
                    ' access in its stored order.
                    For lRow = 0 To CType(myAkte.colAktenbeteiligte, List(Of Global.galvolin.stm.clsAktenbeteiligter)).Count() - 1
                        nextBet = CType(myAkte.colAktenbeteiligte, List(Of Global.galvolin.stm.clsAktenbeteiligter))(lRow)
                        strAdress = nextBet.lAdressnummer.ToString()
                        oAddress.GetAdresse(strAdress, oAdresse, "", "", True, False)
                        ' Participants whose address number comes back empty are skipped and add
                        ' no row.
                        If oAdresse.Nr.IsNotEmpty Then
                            ' GetLetztenVertreter may load other addresses into oAdresse. When it
                            ' returns a number, the participant's own address is loaded again, and
                            ' that number is kept for the extra representative row added after the
                            ' participant's first row.
                            strRetAdresse = GetLetztenVertreter(oAddress, oAdresse)
                            If Len(strRetAdresse) > 0 Then
                                oAddress.GetAdresse(strAdress, oAdresse, "", "", True, False)
                            End If
                            If (bPrint) Then

                                ' The V02 path resets the e-mail count and sizes the array to two
                                ' slots, of which only index 1 and up are used. Every contact
                                ' person is listed when AlleAnsprechpartner is set, or when the
                                ' loaded address is the participant's own and its contact number
                                ' is 255.
                                If (Tools.IstInEntwicklung("V02")) Then
                                    lMandantenAnz = 0
                                    ReDim arrAnsPrPerMail(1)
                                    If (AlleAnsprechpartner) Then
                                        bAlleAnsprP = True
                                    Else
                                        bAlleAnsprP = (oAdresse.Nr = strAdress And nextBet.lAnsprechpartnerNr = 255)
                                    End If
                                Else
                                    ' The non-V02 path keeps one e-mail per participant in plain
                                    ' strings and clears them for each participant.
                                    StrMEmail = String.Empty
                                    StrAnsprPEmail = String.Empty
                                    strAnredeM = String.Empty
                                    bAlleAnsprP = NO
                                End If

                                If (bAlleAnsprP) Then
                                    'eigene Adresse zuerst, dann die Ansprechpartner
                                    ' Die eigene Mailadresse hat Vorrang
                                    If oAdresse.MAIL.IsNotEmpty AndAlso Not arrEmail.Contains(oAdresse.MAIL) Then
                                        lMandantenAnz = 1
                                        arrAnsPrPerMail(1).sEmail = oAdresse.MAIL
                                        If oAdresse.Nr <> strAdress Then
                                            arrAnsPrPerMail(1).sEmailHerkunft = "(Vertreter: " & oAdresse.Nach_Vorname & ") "
                                        End If
                                    End If

                                    If CType(oAdresse.colAnsprechpartner, List(Of Global.galvolin.stm.clsAnsprechpartner)).Count > 0 Then
                                        For Each nextAnsP In CType(oAdresse.colAnsprechpartner, List(Of Global.galvolin.stm.clsAnsprechpartner))
                                            If nextAnsP.E_Mail.IsNotEmpty AndAlso Not arrEmail.Contains(nextAnsP.E_Mail) Then
                                                lMandantenAnz += 1
                                                ' The array is enlarged only from the second entry
                                                ' on, since index 1 already exists. Example: own
                                                ' e-mail plus two new contact e-mails give a count
                                                ' of 3 and slots 0 to 3.
                                                If lMandantenAnz > 1 Then
                                                    ReDim Preserve arrAnsPrPerMail(lMandantenAnz)
                                                End If
                                                With nextAnsP

                                                    arrAnsPrPerMail(lMandantenAnz).sEmail = .E_Mail
                                                    ' "Herrn" becomes "Herr" for the display name. Other
                                                    ' forms are kept, and Trim removes the space when
                                                    ' the form is empty.
                                                    If .sAnrede = "Herrn" Then
                                                        arrAnsPrPerMail(lMandantenAnz).sAnsprP = "Herr " & .sNachname
                                                    Else
                                                        arrAnsPrPerMail(lMandantenAnz).sAnsprP = (.sAnrede & " " & .sNachname).Trim()
                                                    End If

                                                    If oAdresse.Nr <> strAdress Then
                                                        arrAnsPrPerMail(lMandantenAnz).sEmailHerkunft = "(Ansprechp. d. Vertr.: " & arrAnsPrPerMail(lMandantenAnz).sAnsprP & ") "
                                                    Else
                                                        arrAnsPrPerMail(lMandantenAnz).sEmailHerkunft = "(Ansprechpartner: " & arrAnsPrPerMail(lMandantenAnz).sAnsprP & ") "
                                                    End If


                                                    ' The letter salutation is stored per row. If it is
                                                    ' empty, the address's IAnr is used later when only
                                                    ' clients are listed.
                                                    arrAnsPrPerMail(lMandantenAnz).sAnredeM = .sBriefanrede
                                                End With
                                            End If
                                        Next  ' For Each Partner

                                    End If

                                Else

                                    ' Without the all-contacts mode, a contact's e-mail is used
                                    ' only on the participant's own address. Another loaded
                                    ' address gets a "(Vertreter: …)" origin text instead.
                                    If oAdresse.Nr = strAdress Then
                                        ' zuerst Ansprechpartner
                                        If nextBet.lAnsprechpartnerNr > 0 Then
                                            nextAnsP = oAdresse.colAnsprechpartner.Item(nextBet.lAnsprechpartnerNr)

                                            If Not nextAnsP Is Nothing AndAlso nextAnsP.E_Mail.IsNotEmpty Then
                                                If Tools.IstInEntwicklung("V02") Then
                                                    lMandantenAnz = 1
                                                    With nextAnsP

                                                        arrAnsPrPerMail(1).sEmail = .E_Mail
                                                        If .sAnrede = "Herrn" Then
                                                            arrAnsPrPerMail(1).sAnsprP = "Herr " & .sNachname
                                                        Else
                                                            arrAnsPrPerMail(1).sAnsprP = (.sAnrede & " " & .sNachname).Trim()
                                                        End If
                                                        arrAnsPrPerMail(1).sEmailHerkunft = "(Ansprechpartner: " & arrAnsPrPerMail(1).sAnsprP & ") "
                                                        StrAnsprPEmail = arrAnsPrPerMail(1).sEmailHerkunft
                                                        arrAnsPrPerMail(1).sAnredeM = .sBriefanrede
                                                    End With
                                                Else
                                                    With nextAnsP

                                                        StrMEmail = .E_Mail
                                                        If .sAnrede = "Herrn" Then
                                                            strAnsPRetAdrs = "Herr " & .sNachname
                                                        Else
                                                            strAnsPRetAdrs = (.sAnrede & " " & .sNachname).Trim()
                                                        End If
                                                        StrAnsprPEmail = "(Ansprechpartner: " & strAnsPRetAdrs & ") "
                                                        strAnredeM = .sBriefanrede
                                                    End With
                                                End If

                                            End If
                                            nextAnsP = Nothing
                                        End If
                                        If Tools.IstInEntwicklung("V02") Then
                                            ' Falls back to the address's own e-mail when no
                                            ' contact supplied one.
                                            If lMandantenAnz = 0 AndAlso oAdresse.MAIL.IsNotEmpty Then
                                                lMandantenAnz = 1
                                                arrAnsPrPerMail(1).sEmail = oAdresse.MAIL
                                            End If
                                        End If
                                    Else
                                        If Tools.IstInEntwicklung("V02") Then
                                            If oAdresse.MAIL.IsNotEmpty Then
                                                lMandantenAnz = 1
                                                arrAnsPrPerMail(1).sEmail = oAdresse.MAIL
                                                arrAnsPrPerMail(1).sEmailHerkunft = "(Vertreter: " & oAdresse.Nach_Vorname & ") "
                                                StrAnsprPEmail = arrAnsPrPerMail(1).sEmailHerkunft
                                            End If

                                        Else
                                            StrAnsprPEmail = "(Vertreter: " & oAdresse.Nach_Vorname & ") "
                                        End If
                                    End If

                                    If Tools.IstInEntwicklung("V02") Then
                                        ' A repeated e-mail is blanked, so the row is skipped
                                        ' below unless the special format forces it.
                                        If lMandantenAnz = 1 AndAlso arrEmail.Contains(arrAnsPrPerMail(1).sEmail) Then
                                            arrAnsPrPerMail(1).sEmail = String.Empty
                                        End If
                                    Else

                                        If StrMEmail.IsEmpty Then
                                            ' The non-V02 path also falls back to the address
                                            ' e-mail, then blanks it when an earlier row already
                                            ' used it.
                                            StrMEmail = oAdresse.MAIL
                                        End If
                                        If StrMEmail.IsNotEmpty AndAlso arrEmail.Contains(StrMEmail) Then
                                            StrMEmail = String.Empty
                                        End If
                                    End If

                                End If


                                If bSonderformat Then
                                    bDoZeile = YES
                                Else
                                    If Tools.IstInEntwicklung("V02") Then
                                        ' With e-mail collection on and no special format, a row
                                        ' is written only if an unused e-mail remains. Without
                                        ' bPrint, bDoZeile keeps its initial YES for every
                                        ' participant.
                                        bDoZeile = arrAnsPrPerMail(1).sEmail.IsNotEmpty()
                                    Else
                                        bDoZeile = StrMEmail.IsNotEmpty()

                                    End If
                                End If


                            End If
                            If bDoZeile Then
                                If Tools.IstInEntwicklung(("V02")) Then
                                    ' At least one pass is made, even when no e-mail was
                                    ' collected, so the participant row itself is still written.
                                    If lMandantenAnz = 0 Then lMandantenAnz = 1
                                Else
                                    lMandantenAnz = 1
                                End If

                                For k As Integer = 1 To lMandantenAnz
                                    bReturn = False

                                    ' The Kürzel is "M" or "g" plus the rank, followed by the
                                    ' trimmed Kennzeichen, for example "M2" for client rank 2
                                    ' without a Kennzeichen. When only clients are listed, every
                                    ' other kind sets bReturn and is skipped.
                                    Select Case nextBet.lBeteiligtenArt
                                        Case RABeteiligtenArt.taMandant
                                            strKuerzel = "M" & nextBet.lRangfolge.ToString
                                        Case RABeteiligtenArt.taGegner
                                            strKuerzel = "g" & nextBet.lRangfolge.ToString
                                            If NurMandanten Then bReturn = True
                                        Case Else
                                            'Kürzel ohne vorangehendes M
                                            strKuerzel = String.Empty
                                            If NurMandanten Then bReturn = True
                                    End Select
                                    strKuerzel &= Trim(nextBet.sKennzeichen)

                                    If Not bReturn Then
                                        lZeile += 1

                                        ' The label index is the sub-participant number when it is
                                        ' non-zero, otherwise the rank. Example: rank 3 with
                                        ' several opponents gives "3.Gegner".
                                        If nextBet.lUnterbeteiligte <> 0 Then
                                            lHilfe = nextBet.lUnterbeteiligte
                                        Else
                                            lHilfe = nextBet.lRangfolge
                                        End If

                                        If C_xxx_443RAW_PF Then
                                            strAuswahlKuerzel = NBGibBezeichnung_xxx_443RAW_PF(nextBet.lBeteiligtenArt, lAktenTyp, strStatus, strKuerzel, lAnzM, lAnzG, lHilfe)
                                        Else
                                            strAuswahlKuerzel = NBGibBezeichnung(nextBet.lBeteiligtenArt, lAktenTyp, strStatus, strKuerzel, lAnzM, lAnzG, lHilfe)
                                        End If


                                        If NurMandanten Then
                                            'Briefanrede vorher auf Leerstring prüfen
                                            If Tools.IstInEntwicklung("V02") Then
                                                ' In NurMandanten mode each row takes its own
                                                ' salutation and e-mail from slot k. An empty
                                                ' salutation is replaced by the address's IAnr.
                                                If String.IsNullOrEmpty(arrAnsPrPerMail(k).sAnredeM) Then
                                                    arrAnsPrPerMail(k).sAnredeM = oAdresse.IAnr
                                                End If
                                                strAnrede = arrAnsPrPerMail(k).sAnredeM
                                                strMPartnerEmail = arrAnsPrPerMail(k).sEmail
                                            Else
                                                If Len(strAnredeM) = 0 Then
                                                    strAnredeM = oAdresse.IAnr
                                                End If
                                                strAnrede = strAnredeM
                                                strMPartnerEmail = StrMEmail


                                            End If

                                        End If

                                        ' AddBeteiligter builds and stores the row and records the
                                        ' e-mail in arrEmail, so later participants skip it.
                                        AddBeteiligter(oAdresse, nextBet, strAuswahlKuerzel, strKuerzel, bSonderformat, lZeile, arrEmail, strTrenner, strMPartnerEmail, strAnrede, StrAnsprPEmail, lAktenTyp)

                                        ' Gesetzlicher Vertreter wird als eigene Zeile hinzugefügt
                                        If Len(strRetAdresse) > 0 Then
                                            ' The representative's address replaces oAdresse, and
                                            ' its row gets an empty Kürzel, so AddBeteiligter
                                            ' falls back to the Kennzeichen. The e-mail is passed
                                            ' only when e-mails are collected. Clearing
                                            ' strRetAdresse limits this to one extra row per
                                            ' participant.
                                            oAddress.GetAdresse(strRetAdresse, oAdresse, "", "", True, False)
                                            Dim strGV As String

                                            If C_xxx_443RAW_PF Then
                                                strGV = "GV " & strAuswahlKuerzel
                                            Else
                                                strGV = "Gesetzlicher Vertreter"
                                            End If
                                            AddBeteiligter(oAdresse, nextBet, strGV, "", bSonderformat, lZeile, arrEmail, strTrenner,
                                                    If(bPrint, oAdresse.MAIL, ""),
                                                    oAdresse.IAnr, "", lAktenTyp)
                                            strRetAdresse = ""
                                        End If

                                    End If
                                Next
                            End If
                        End If
                        ' Assigned on every pass, so the return value is the running row count,
                        ' also when an exception ends the loop early.
                        FuelleBeteiligtenBox = lZeile
                    Next ' Schleife
                End If
                oAdresse = Nothing

            Catch objE As Exception
                ' Errors are shown to the user rather than passed to the caller, so Read cannot
                ' tell whether filling failed.
                Tools.ErrorMessageWithMessagebox(objE)
            End Try

        End Function
#End Region

#Region "  Read //Open//Get "
        ''' <summary>
        ''' Parameter PoolPath (wird meistens festgelegt )
        ''' </summary>
        ''' <param name="sAktenNr"></param>
        Friend Sub Read(ByVal sAktenNr As String)
            ' Empty numbers and numbers that DMSData.Aktennummer.IstBenutzerAkte accepts are
            ' skipped. Otherwise the file is read from PoolPath with only its participants,
            ' read-only and without a record lock, and its rows are appended to the existing
            ' collection.
            If sAktenNr.IsNotEmpty Then
                Tools.EA_DeBug("clsAktebBeteiligte.Read", "Akte=" & sAktenNr)
                If Not DMSData.Aktennummer.IstBenutzerAkte(sAktenNr) Then

                    Dim myAkteRout     As New clsAktenroutinen
                    myAkteRout.AktenDLL_KeinenDatensatzLock = True

                    myAkteRout.sAlternativerPool = PoolPath
                    Tools.EA_DeBug("clsAktebBeteiligte.Read", "pool=" & myAkteRout.sAlternativerPool)
                    Dim myAkte         As clsAkte = myAkteRout.getakte_net(sAktenNr, clsAktenroutinen.raEnumlleseart.EnumOnlyBeteiligte Or
                                                    clsAktenroutinen.raEnumlleseart.EnumReadOnly, YES)

                    Call FuelleBeteiligtenBox(myAkte)
                End If
            End If
        End Sub
#End Region

#End Region

#Region "              P R I V A T E      M E T H O D E N "

        ''' <summary>
        ''' Liefert den zu einem Suchbegriff bereits gefundenen Beteiligten
        ''' </summary>
        ''' <returns></returns>
        Private Function Item(ByVal sName As String) As clsAktenBet

            ' Exact key lookup in the name cache filled by getWahrscheinlicheBeteiligte. It
            ' returns Nothing when the name was never matched.
            If m_Col.ContainsKey(sName) Then
                Return m_Col.Item(sName)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Pads with twice the missing length, and longer text is returned unchanged, never cut.
        ''' Example: (7, "123", left) gives eight spaces before "123", and (5, "M1", right) gives
        ''' "M1" followed by six spaces. vsSource must not be Nothing, because its Length is read.
        ''' </summary>
        Private Function ErgaenzeSpaces(vlLenMax As Integer, vsSource As String, vbRechts As Boolean) As String
            Dim vlLenSource  As Integer = vsSource.Length()
            Dim sRetVal      As String = String.Empty

            If vlLenSource >= vlLenMax Then
                sRetVal = vsSource
            ElseIf vbRechts Then
                sRetVal = vsSource & New String(" "c, (vlLenMax - vlLenSource) * 2)
            Else
                sRetVal = New String(" "c, (vlLenMax - vlLenSource) * 2) & vsSource
            End If
            Return sRetVal
        End Function
#Region "  GibGegnerBezeichnung "

        ''' <summary>
        ''' "Beteiligter" for UV files, and in insolvency files "Gläubiger" unless the status is
        ''' "G". Otherwise "Gegner". With several opponents the index and a dot come first, for
        ''' example "2.Gegner". vsIStatus.Equals is called on the argument, so it must not be
        ''' Nothing in insolvency files.
        ''' </summary>
        Private Function GibGegnerBezeichnung(ByVal vlAktentyp As clsAkte.EnumAktentyp, ByVal vsIStatus As String, ByVal vlAnzG As Int32, ByVal vlIndex As Int32) As String
            Dim retVal As String = String.Empty

            Select Case vlAktentyp
                Case clsAkte.EnumAktentyp.taUVFallAkte '( = 2
                    retVal = c_BETEILIGTER

                Case clsAkte.EnumAktentyp.taInsolvenzverfahren '( = 3
                    'Inso..
                    If Not vsIStatus.Equals("G") Then
                        retVal = c_GLAEUBIGER
                    Else
                        retVal = c_SCHULDNER
                    End If

                Case Else
                    retVal = c_GEGNER
            End Select

            If vlAnzG > 1 Then
                retVal = vlIndex.ToString() & "." & retVal
            End If
            Return retVal
        End Function
#End Region

#Region "  GibAuftraggeberBezeichnung "

        ''' <summary>
        ''' Status S or T makes the client "Schuldner" and G makes it "Gläubiger". Any other status,
        ''' including Nothing through the Select Case string comparison, gives "Auftraggeber".
        ''' Example: three clients, index 1, ordinary file gives "1.Mandant".
        ''' </summary>
        Private Function GibAuftraggeberBezeichnung(ByVal vlAktentyp As clsAkte.EnumAktentyp, ByVal vsIStatus As String, ByVal vlAnzM As Int32, ByVal vlIndex As Int32) As String
            '"Beteiligter", wenn man im Beteiligtendialog in diese Zeile klickt.
            '"Schuldner/Gläubiger, wenn oberer Verfahrensbeteiligter im Strukturbaum geklickt wird
            '… dessen Kennzeichen M ist, aber als Gläubiger/Schuldner erkannt wird.
            Dim retVal As String = String.Empty

            Select Case vlAktentyp
                Case clsAkte.EnumAktentyp.taUVFallAkte ' = 2
                    retVal = c_BETEILIGTER

                Case clsAkte.EnumAktentyp.taInsolvenzverfahren '( = 3
                    'Inso..
                    Select Case vsIStatus
                        Case "S", "T" : retVal = c_SCHULDNER
                        Case "G" : retVal = c_GLAEUBIGER
                        Case Else : retVal = c_AUFTRAGGEBER
                    End Select

                Case Else
                    retVal = c_MANDANT
            End Select

            If vlAnzM > 1 Then
                retVal = vlIndex.ToString() & "." & retVal
            End If
            Return retVal
        End Function
#End Region

#Region "  LeseMaskeWeitereBet "
        'Masken\MasKorW.msk Kennzeichen Tab Bezeichnung
        Private Function LeseMaskeWeitereBet() As String
            ' Builds the "#code|text#" mapping string, always starting with "#". PoolPath is
            ' tested first as the file. When RAFileExist reports 0 for it, mas\MasKorW.msk under
            ' the data path is tried, and when that is missing too, just "#" is returned. Lines
            ' without a tab, and codes that are empty or longer than four characters after
            ' trimming, are skipped. A read error shows a message box and returns the entries
            ' collected so far.
            Dim strMaske As String
            Dim strZeile As String
            Dim strKennz As String
            Dim strGelesen As String = String.Empty

            Try 'Suchen namens MasKorW in PoolPath, sonst im dat-Pfad unter mas, sonst raus...
                strGelesen = "#"
                strMaske = PoolPath
                If RARuntime.Instance.RAFileExist(strMaske) = 0 Then
                    strMaske = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "mas\MasKorW.msk"
                    If RARuntime.Instance.RAFileExist(strMaske) = 0 Then
                        LeseMaskeWeitereBet = strGelesen
                        Exit Function
                    End If
                End If
                'Anfügen der Einträge in der MasKorW.msk zum Laden der Zuordnungen
                For Each strZeile In File.ReadAllLines(strMaske)
                    ' Tab abschneiden
                    Dim iIndex As Integer = strZeile.IndexOf(vbTab)
                    If iIndex >= 0 Then
                        strKennz = strZeile.RALeft(iIndex - 1).Trim()
                        Select Case strKennz.Length()
                            Case 1 To 4
                                ' Every entry ends with "#", so a following entry's "#code|"
                                ' search and the search for the closing "#" both work.
                                strGelesen = strGelesen & strKennz & "|" & Trim(Mid(strZeile, iIndex + 1)) & "#"
                        End Select
                    End If

                Next
            Catch objE As Exception
                MsgBox("Fehler (" & objE.Message & ") beim Lesen der MasKorW.msk.", MsgBoxStyle.Exclamation)
            End Try

            Return strGelesen
        End Function
#End Region

#Region "  AddBeteiligter "
        ''' <summary>
        ''' Creates one clsAktenBet from the loaded address and the participant, with a DKS key, the
        ''' name fields, and a display text in sName chosen by NurMandanten and the ml_WelcheDaten
        ''' bits. It records the e-mail in arrEmail and appends the entry to m_colBeteil.
        ''' bAlleMandanten receives FuelleBeteiligtenBox's special-format flag.
        ''' </summary>
        Private Sub AddBeteiligter(ByVal oAdresse As Global.galvolin.stm.Adresse,
                                   ByVal nextBet As Global.galvolin.stm.clsAktenbeteiligter,
                                   ByVal sBezeichnung As String,
                                   ByVal sNBKuerzel As String,
                                   ByVal bAlleMandanten As Boolean,
                                   ByVal lCount As Integer,
                                   ByVal arrEmail As StringCollection,
                                   ByVal sTrenner As String,
                                   ByVal sEmail As String,
                                   ByVal sAnredeM As String,
                                   ByVal sEmailHerkunft As String,
                                   ByVal lAktenType As Global.galvolin.stm.clsAkte.EnumAktentyp)

            Dim oNewBeteil As New clsAktenBet
            Dim bPrint As Boolean
            Dim strListText As String 'für späteres Anfügen des Betreffs
            Dim strPartnerGericht As String

            ' Same condition FuelleBeteiligtenBox uses to decide whether e-mails are collected.
            bPrint = ml_WelcheDaten.Contains(Beteiligtendaten.BDEMail) Or
            NurMandanten

            ' Das Gericht hinzufügen.
            strPartnerGericht = Tools.getGerichtKuerzel(oAdresse.Vor_Nachname)


            'legt Kuerzel fest
            If Len(sNBKuerzel) = 0 Then
                ' Representative rows arrive with an empty Kürzel and take the participant's
                ' trimmed Kennzeichen instead.
                sNBKuerzel = Trim(nextBet.sKennzeichen)
            End If
            With oNewBeteil
                Dim strKZG As String = nextBet.sKennzeichen
                ' A missing Kennzeichen is built as "M" or upper-case "G" plus the rank for the
                ' DKS key. Other kinds keep an empty one.
                If String.IsNullOrEmpty(strKZG) Then
                    If nextBet.lBeteiligtenArt = RABeteiligtenArt.taMandant Then
                        strKZG = "M" & nextBet.lRangfolge.ToString

                    ElseIf nextBet.lBeteiligtenArt = RABeteiligtenArt.taGegner Then
                        strKZG = "G" & nextBet.lRangfolge.ToString
                    End If

                End If
                .sBetDKSKey = DKSVonAnBeteiligtenArtMAP.makeBeteiligtenDKSKey(nextBet.lBeteiligtenArt, strKZG, lAktenType)
                .sKennzeichenDK = strKZG



                .lAdressnummer = oAdresse.Nr.RAToInteger(0)
                .BeteiligtenArt = nextBet.lBeteiligtenArt
                .sVor_Nachname = oAdresse.Vor_Nachname

                .sNach_Vorname = oAdresse.Nach_Vorname
                .sNachname = oAdresse.Nam
                .sVorname = oAdresse.Vor
                .sOrt = oAdresse.Ort
                If NurMandanten Then
                    ' The NurMandanten layout is "e-mail<TAB>salutation". With the special format
                    ' it becomes "number<sep>court<sep>e-mail<TAB>salutation<TAB>Kürzel".
                    .sName = sEmail & vbTab & sAnredeM
                    If bAlleMandanten Then
                        .sName = oAdresse.Nr & sTrenner &
                              strPartnerGericht & sTrenner & .sName & vbTab & sNBKuerzel
                    End If

                Else
                    'Spaces für die Adresse, sonst ist die Akte nicht mehr sortierbar
                    If ml_WelcheDaten.Contains(Beteiligtendaten.BDAdressNr) Then
                        If OhneTabs Then
                            ' Example: address "123" becomes eight spaces, "123" and one space, so
                            ' the numbers line up when rows are sorted as text.
                            .sName = ErgaenzeSpaces(7, oAdresse.Nr, NO) & " "                            ' Adressnummer (7 Stellen) links auffüllen
                        Else
                            .sName = oAdresse.Nr & vbTab
                        End If
                    End If

                    'Spaces für die Kurzbezeichnung
                    If ml_WelcheDaten.Contains(Beteiligtendaten.BDKuerzel) Then
                        If OhneTabs Then
                            ' Example: "M1" is padded to "M1" plus six spaces, followed by two
                            ' more spaces before the court code.
                            .sName = .sName & ErgaenzeSpaces(5, sNBKuerzel, YES) & "  " 'Kennzeichen (in der Akte) auf 5 Stellen
                        Else
                            .sName = .sName & sNBKuerzel & vbTab
                        End If

                    End If

                    .sName = .sName & strPartnerGericht

                    'jetzt der Beteiligtenart-Text
                    If ml_WelcheDaten.Contains(Beteiligtendaten.BDStatus) Then
                        ' With e-mails collected, the whole text so far is wrapped as "label
                        ' (text): e-mail". Without them, the label in brackets is appended only in
                        ' the C_xxx_443RAW_PF scheme.
                        If bPrint Then
                            If Not String.IsNullOrEmpty(sBezeichnung) Then
                                .sName = sBezeichnung & " (" & .sName & "): " & sEmail
                            End If

                        Else
                            If Not String.IsNullOrEmpty(sBezeichnung) Then
                                sBezeichnung = sTrenner & "(" & sBezeichnung & ")"
                            End If
                            If C_xxx_443RAW_PF Then
                                .sName = .sName & sBezeichnung
                            End If

                        End If
                    End If
                    ' In the V02 path the e-mail is recorded and appended only when e-mails are
                    ' collected. In the other path it is recorded under the same condition but
                    ' appended whenever it is non-empty. With OhneTabs the origin text comes
                    ' before the e-mail, otherwise after it.
                    If Tools.IstInEntwicklung("V02") Then
                        If bPrint Then
                            arrEmail.Add(sEmail)
                            If Len(sEmail) > 0 Then
                                If (OhneTabs) Then
                                    .sName = .sName & sTrenner & sEmailHerkunft & vbTab & sEmail
                                Else
                                    .sName = .sName & sTrenner & sEmail & sTrenner & sEmailHerkunft
                                End If

                            End If
                        End If
                    Else
                        If bPrint Then arrEmail.Add(sEmail)
                        If Len(sEmail) > 0 Then
                            If OhneTabs Then
                                .sName = .sName & sTrenner & sEmailHerkunft & vbTab & sEmail
                            Else
                                .sName = .sName & sTrenner & sEmail & sTrenner & sEmailHerkunft
                            End If
                        End If

                    End If

                    'Betreff dazu: den ersten nicht leeren nehmen
                    'Wenn Betreff mit "*" beginnt wird er nicht angezeigt
                    If (ml_WelcheDaten And Beteiligtendaten.BDBetreff) = Beteiligtendaten.BDBetreff Then
                        ' Takes the first subject line that is neither empty nor starts with "*".
                        ' The third line is used even when empty and dropped only when it starts
                        ' with "*". Example: "*intern", "", "Kauf" appends "|Kauf".
                        strListText = Trim(nextBet.sBetreffzeile1)
                        If Len(strListText) = 0 Or strListText.StartsWith("*") Then
                            strListText = Trim(nextBet.sBetreffzeile2)
                            If Len(strListText) = 0 Or strListText.StartsWith("*") Then
                                strListText = Trim(nextBet.sBetreffzeile3)
                                If strListText.StartsWith("*") Then
                                    strListText = Nothing
                                End If
                            End If
                        End If
                        .sName = .sName & "|" & strListText

                    End If
                End If
            End With

            m_colBeteil.Add(oNewBeteil)
            oNewBeteil = Nothing

        End Sub
#End Region

#Region "  GetLetztenVertreter "
        ''' <summary>
        ''' Strips leading "A" characters from the address's Ver reference one at a time and loads
        ''' the address named by the rest into oAdresse after each step. The first address whose
        ''' number gives a non-zero RAToInteger(0) ends the loop, because id starts as "@" and
        ''' cannot contain it yet. The original address is then reloaded and an empty string
        ''' returned. Otherwise the last loaded number is returned, with oAdresse left on that
        ''' address.
        ''' </summary>
        Private Function GetLetztenVertreter(AdressenClass As Global.galvolin.stm.AdressenClass, ByRef oAdresse As Global.galvolin.stm.Adresse) As String
            Dim strVertres As String
            Dim id As String
            Dim oldAdrs As String
            Dim strRetAdresse As String = String.Empty
            Dim done As Boolean

            ' oAdresse is passed ByRef, so the caller's variable ends up holding whichever address
            ' was loaded last.
            If oAdresse Is Nothing Then Return String.Empty
            strVertres = oAdresse.Ver.RANoNothing()
            oldAdrs = oAdresse.Nr
            id = "@"
            done = NO
            If Not (strVertres Is Nothing) Then
                While strVertres.StartsWith("A") And Not done
                    strVertres = strVertres.Substring(1)
                    Dim strVertretenAdrs As String = strVertres
                    AdressenClass.GetAdresse(strVertretenAdrs, oAdresse, "", "", True, False)

                    strRetAdresse = oAdresse.Nr
                    If oAdresse.Nr.RAToInteger(0) <> 0 Then
                        If id.Contains("@" & oAdresse.Nr & "@") And oAdresse.Nr <> oldAdrs Then
                            id = id & oAdresse.Nr & "@"
                        Else
                            If oAdresse.Nr <> oldAdrs Then
                                AdressenClass.GetAdresse(oldAdrs, oAdresse, "", "", True, False)
                            End If
                            strRetAdresse = String.Empty
                            done = YES
                        End If

                    End If
                End While
            End If
            Return strRetAdresse

        End Function
#End Region

#End Region

        ''' <summary>
        ''' One e-mail row for a participant: the address, the contact's display name, the origin
        ''' text shown beside it, and the letter salutation. FuelleBeteiligtenBox fills it from
        ''' index 1.
        ''' </summary>
        Private Structure AnsprechPrEMail
            Dim sEmail As String
            Dim sAnsprP As String
            Dim sEmailHerkunft As String
            Dim sAnredeM As String
        End Structure

        ''' <summary>
        ''' Values for mlAktenKzGelesen. The constructor sets NichtGelesen.
        ''' </summary>
        Private Enum EnumGelesen As Integer
            NichtGelesen = 0
            Gelesen = 1
            Fehler = 2
        End Enum
    End Class
End Namespace
