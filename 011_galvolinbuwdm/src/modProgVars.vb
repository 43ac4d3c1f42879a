' Provides the placeholder variables offered to a document-merge picker and turns each placeholder
' into text for a given legal file. InitWDMVars builds a Collection of name/description pairs
' once, on first access. RAW$ names cover office-wide data and RAA$ names cover the file and its
' participants, whose address fields come from InitAdrFields. AddAktenVars sorts these pairs into
' two picker tabs by prefix. GetVarValue strips the prefix and sends RAA$ names to a resolver that
' shares one module-level BeteiligtenVerwaltung cache: it reloads the file and its participant
' slots only when the file number changes, loads the address chosen by the variable name only when
' the address number changes, then reads the requested property. RAW$ values come from address
' number 1, read once and kept in static locals.
Imports System.Windows.Forms
Imports galvolin.bu.wdm.ui
Imports galvolin.stm
Imports galvolin.common.ramain

Friend Module modProgVars
    ''' <summary>
    ''' Backing store for the variable list. Each item is a clsVarDesc added without a key, so
    ''' entries keep insertion order and can only be found by iterating.
    ''' </summary>
    Private mcolWDMVars As Collection
    ''' <summary>
    ''' Builds the list on first read, so any caller sees a filled collection without calling
    ''' InitWDMVars itself.
    ''' </summary>
    Public ReadOnly Property colWDMVars As Collection
        Get
            If mcolWDMVars Is Nothing Then InitWDMVars()
            Return mcolWDMVars
        End Get
    End Property

    ''' <summary>
    ''' Upper bounds for how many numbered entries the variable list offers per role.
    ''' MAX_KORRADRESSEN and MAX_WEITEREBETEILIGTE are used only by the old-structure branch of
    ''' InitWDMVars. MAX_BEHOERDEN_GERICHTE also sizes the authority/court arrays in
    ''' BeteiligtenVerwaltung, so changing it changes both the list and the storage.
    ''' </summary>
    Public Const MAX_KORRADRESSEN = 4
    Public Const MAX_WEITEREBETEILIGTE = 14
    ''' <summary>
    ''' tAuftraggeberAdr and tGegnerAdr are declared with a literal 9 rather than these constants,
    ''' and the loader skips ranks above 9, so these values and those arrays have to be changed
    ''' together.
    ''' </summary>
    Public Const MAX_AUFTRAGGEBER = 9
    Public Const MAX_GEGNER = 9
    ''' <summary>
    ''' Sub-participants per client or opponent. The loader stores ranks up to 2 into the arrays
    ''' that ResetBeteiligte ReDims to indexes 0 to 2.
    ''' </summary>
    Public Const MAX_UNTERBETEILIGTE_AUFTRAGGEBER = 2
    Public Const MAX_UNTERBETEILIGTE_GEGNER = 2
    Public Const MAX_BEHOERDEN_GERICHTE = 6
    ''' <summary>
    ''' Used as Case labels in GetAktenVarValueNeueStrukturNeu. They must match the names registered
    ''' as RAA$AktenkurzbezeichnungKomplett and RAA$AktenlangbezeichnungKomplett once the prefix is
    ''' stripped.
    ''' </summary>
    Private Const AKTENKURZBEZEICHNUNGKOMPLETT As String = "AktenkurzbezeichnungKomplett"
    Private Const AKTENLANGBEZEICHNUNGKOMPLETT As String = "AktenlangbezeichnungKomplett"
    ''' <summary>
    ''' Appends one variable per address property for a participant, all sharing one base name; for
    ''' example, base RAA$Mandant2!RS gives RAA$Mandant2!RS.NName. The part after the dot must match
    ''' a Case label in the address Select of GetAktenVarValueNeueStrukturNeu, otherwise resolving
    ''' it shows the 'not supported' message. Each description is prefixed with sBaseDescription for
    ''' the picker.
    ''' </summary>
    Private Sub InitAdrFields(ByVal sBBaseFieldName As String, ByVal sBaseDescription As String)
        With mcolWDMVars
            .Add(VarDesc(sBBaseFieldName & ".Adressnummer", sBaseDescription & ": Adressnummer"))
            .Add(VarDesc(sBBaseFieldName & ".NName", sBaseDescription & ": Nachname"))
            .Add(VarDesc(sBBaseFieldName & ".VName", sBaseDescription & ": Vorname"))
            .Add(VarDesc(sBBaseFieldName & ".VNName", sBaseDescription & ": Vor- u. Nachname"))
            .Add(VarDesc(sBBaseFieldName & ".NVName", sBaseDescription & ": Nach- u. Vorname"))
            .Add(VarDesc(sBBaseFieldName & ".GebName", sBaseDescription & ": Geburtsname"))
            .Add(VarDesc(sBBaseFieldName & ".GebOrt", sBaseDescription & ": Geburtsort"))
            .Add(VarDesc(sBBaseFieldName & ".Ort", sBaseDescription & ": Ort"))
            .Add(VarDesc(sBBaseFieldName & ".OrtName", sBaseDescription & ": Ortname"))
            .Add(VarDesc(sBBaseFieldName & ".LKZ", sBaseDescription & ": Länderkennzeichen"))
            .Add(VarDesc(sBBaseFieldName & ".AkademTitel", sBaseDescription & ": Akademischer Titel"))
            .Add(VarDesc(sBBaseFieldName & ".AdressLayout", sBaseDescription & ": Adresslayout"))
            .Add(VarDesc(sBBaseFieldName & ".Strasse", sBaseDescription & ": Straße"))
            .Add(VarDesc(sBBaseFieldName & ".Telefon", sBaseDescription & ": Telefon"))
            .Add(VarDesc(sBBaseFieldName & ".Mobiltelefon", sBaseDescription & ": Mobiltelefon"))
            .Add(VarDesc(sBBaseFieldName & ".Geb", sBaseDescription & ": Geburtsdatum"))
            .Add(VarDesc(sBBaseFieldName & ".Beruf", sBaseDescription & ": Beruf"))
            .Add(VarDesc(sBBaseFieldName & ".Bank", sBaseDescription & ": Bankverbindung"))
            .Add(VarDesc(sBBaseFieldName & ".Staatsangehörigkeit", sBaseDescription & ": Staatsangehörigkeit"))
            .Add(VarDesc(sBBaseFieldName & ".PLZ", sBaseDescription & ": PLZ"))
            .Add(VarDesc(sBBaseFieldName & ".Fax", sBaseDescription & ": Telefax"))
            .Add(VarDesc(sBBaseFieldName & ".PostfachPLZ", sBaseDescription & ": Postfach-PLZ"))
            .Add(VarDesc(sBBaseFieldName & ".PostfachNr", sBaseDescription & ": Postfach-Nr."))
            .Add(VarDesc(sBBaseFieldName & ".HandelRegisterNr", sBaseDescription & ": Handelsregister-Nr."))
            .Add(VarDesc(sBBaseFieldName & ".IstImHandelRegister", sBaseDescription & ": Ist im Handelsregister registriert ?"))
            .Add(VarDesc(sBBaseFieldName & ".KontoNr", sBaseDescription & ": Kontonummer"))
            .Add(VarDesc(sBBaseFieldName & ".BLZ", sBaseDescription & ": BLZ"))
            .Add(VarDesc(sBBaseFieldName & ".KontoInhaber", sBaseDescription & ": Kontoinhaber"))
            .Add(VarDesc(sBBaseFieldName & ".Vorsteuer", sBaseDescription & ": vorsteuerabzugsfähig"))
            .Add(VarDesc(sBBaseFieldName & ".Selbstbeteiligung", sBaseDescription & ": Selbstbeteiligung"))
            .Add(VarDesc(sBBaseFieldName & ".HatSelbstbeteiligung", sBaseDescription & ": Selbstbeteiligung vorhanden ?"))
            .Add(VarDesc(sBBaseFieldName & ".Briefanrede", sBaseDescription & ": Briefanrede"))
            .Add(VarDesc(sBBaseFieldName & ".AnrSchl", sBaseDescription & ": Anredeschlüssel"))
            .Add(VarDesc(sBBaseFieldName & ".EMail", sBaseDescription & ": EMail-Adresse"))
            .Add(VarDesc(sBBaseFieldName & ".BName", sBaseDescription & ": Bankname"))
            .Add(VarDesc(sBBaseFieldName & ".Anrede", sBaseDescription & ": Anrede"))
            .Add(VarDesc(sBBaseFieldName & ".AnredeNominativ", sBaseDescription & ": Anrede Nominativ"))
            ' The contact-person entries are offered only when the global new participant
            ' structure flag is set. They rely on the contact-person number stored per slot.
            If bUseNeueBeteiligtenStruktur Then
                .Add(VarDesc(sBBaseFieldName & ".AnspAnrede", sBaseDescription & ": Anrede des Ansprechpartners"))
                .Add(VarDesc(sBBaseFieldName & ".AnspName", sBaseDescription & ": Name des Ansprechpartners"))
            End If
            .Add(VarDesc(sBBaseFieldName & ".1AdrZeile", sBaseDescription & ": 1. Adresszeile"))
            .Add(VarDesc(sBBaseFieldName & ".AdrZusatz", sBaseDescription & ": Adresszusatz"))
            .Add(VarDesc(sBBaseFieldName & ".BIC", sBaseDescription & ": Bank BIC"))
            .Add(VarDesc(sBBaseFieldName & ".IBAN", sBaseDescription & ": Bank IBAN"))
            .Add(VarDesc(sBBaseFieldName & ".Registergericht", sBaseDescription & ": Registergericht"))
        End With
    End Sub
    ''' <summary>
    ''' Fills mcolWDMVars in the order the picker will show it. Callers invoke it only while the
    ''' collection is Nothing; because the items have no keys, running it on a filled collection
    ''' would append a second copy of every entry.
    ''' </summary>
    Private Sub InitWDMVars()
        Dim I As Integer
        Dim sBBaseFieldName As String

        If mcolWDMVars Is Nothing Then mcolWDMVars = New Collection

        With mcolWDMVars
            ' RAW$ entries are office-wide and are resolved by GetWDMVarValue without a file
            ' number. RAA$ entries need a file and go to the file resolver.
            .Add(VarDesc("RAW$AktDatum", "Aktuelles Datum"))

            .Add(VarDesc("RAW$Kanzlei.Name", "Kanzlei: Name"))
            .Add(VarDesc("RAW$Kanzlei.NameLang", "Kanzlei: Name (Lang)"))
            .Add(VarDesc("RAW$Kanzlei.Ort", "Kanzlei: Ort"))
            .Add(VarDesc("RAW$Kanzlei.Strasse", "Kanzlei: Straße"))
            .Add(VarDesc("RAW$Kanzlei.Telefon", "Kanzlei: Telefon"))
            .Add(VarDesc("RAW$Kanzlei.Fax", "Kanzlei: Fax"))

            .Add(VarDesc("RAA$Aktennummer", "Aktennummer"))
            .Add(VarDesc("RAA$Aktenkurzbezeichnung", "Aktenkurzbezeichnung"))
            .Add(VarDesc("RAA$AktenkurzbezeichnungKomplett", "Aktenkurzbezeichnung vollständig"))
            .Add(VarDesc("RAA$Aktenlangbezeichnung", "Aktenlangbezeichnung"))
            .Add(VarDesc("RAA$AktenlangbezeichnungKomplett", "Aktenlangbezeichnung vollständig"))
            .Add(VarDesc("RAA$Aktensachbearbeiter", "Aktensachbearbeiter"))
            .Add(VarDesc("RAA$AktensachbearbeiterBezeichnung", "AktensachbearbeiterBezeichnung"))
            .Add(VarDesc("RAA$Referat", "Referat"))
            .Add(VarDesc("RAA$Aktenkennzeichen", "Aktenkennzeichen"))
            .Add(VarDesc("RAA$Gegenstandswert", "Gegenstandswert"))
            .Add(VarDesc("RAA$Aktenbemerkung", "Aktenbemerkung"))
            .Add(VarDesc("RAA$Kurzrubrum", "Kurzrubrum"))
            .Add(VarDesc("RAA$Vorsteuer", "Auftraggeber vorsteuerabzugsfähig"))
            ' The new structure numbers participants by slot. GetIndex leaves slot 1 unnumbered,
            ' so names run RAA$Mandant, RAA$Mandant2 up to RAA$Mandant9. Sub-addresses hang off
            ' the slot name after '!', which is how the resolver tells a client's own address from
            ' that client's legal-expenses insurer (!RS), correspondence lawyer (!KORR) or further
            ' sub-participants (!UB1, !UB2).
            If bUseNeueBeteiligtenStruktur Then
                For I = 1 To MAX_AUFTRAGGEBER
                    sBBaseFieldName = "RAA$Mandant" & GetIndex(I)
                    ' Five address blocks per client: the client, its insurer, its correspondence
                    ' lawyer and two sub-participants.
                    InitAdrFields(sBBaseFieldName, "Auftraggeber Nr. " & I.ToString)
                    InitAdrFields(sBBaseFieldName & "!RS", "Rechtsschutz")
                    InitAdrFields(sBBaseFieldName & "!KORR", "Korrespondenzanwalt")
                    For J As Integer = 1 To MAX_UNTERBETEILIGTE_AUFTRAGGEBER
                        InitAdrFields(sBBaseFieldName & "!UB" & J.ToString, "Sonstiger Unterbeteiligte Nr. " & J.ToString)
                    Next
                    ' The policy number is resolved from the Betreffzeile1 captured for the
                    ' client's legal-expenses insurer, not from an address field.
                    .Add(VarDesc(sBBaseFieldName & ".VersNr", "Auftraggeber Nr. " & CStr(I) & ": RS-Versicherungsscheinnummer"))
                Next
                For I = 1 To MAX_GEGNER
                    ' Opponents get their own address, an authorised representative (!BVM) and two
                    ' sub-participants; this side has no insurer or policy number.
                    sBBaseFieldName = "RAA$Gegner" & GetIndex(I)
                    InitAdrFields(sBBaseFieldName, "Gegner Nr. " & I.ToString)
                    InitAdrFields(sBBaseFieldName & "!BVM", "Bevollmächtigter")
                    For J As Integer = 1 To MAX_UNTERBETEILIGTE_GEGNER
                        InitAdrFields(sBBaseFieldName & "!UB" & J.ToString, "Sonstiger Unterbeteiligte Nr. " & J.ToString)
                    Next
                Next
                ' Further participants cover slots 1 to 18, which matches the tWBAdrNr array and
                ' the range checked when resolving RAA$WeitereBeteiligteN.
                For I = 1 To 18
                    InitAdrFields("RAA$WeitereBeteiligte" & GetIndex(I), "Weiterer Beteiligter Nr. " & I.ToString)
                Next
                ' Authorities and courts also expose .AZ, which is resolved from the file
                ' reference kept in sBehoerdenUndGerichteAZ rather than from the address.
                For I = 1 To MAX_BEHOERDEN_GERICHTE
                    sBBaseFieldName = "RAA$BehoerdenGerichte" & GetIndex(I)
                    InitAdrFields(sBBaseFieldName, "Behörde/Gericht Nr. " & I.ToString)
                    mcolWDMVars.Add(VarDesc(sBBaseFieldName & ".AZ", "Behörde/Gericht Nr. " & I.ToString & ": Aktenzeichen"))
                Next
            Else
                ' Old-structure names are numbered from 1 directly (RAA$Korr1, RAA$WB1) instead of
                ' going through GetIndex, so slot 1 carries its number here.
                .Add(VarDesc("RAA$1Instanz.Name", "I. Instanz: Name"))
                .Add(VarDesc("RAA$1Instanz.AZ", "I. Instanz: Aktenzeichen"))
                .Add(VarDesc("RAA$2Instanz.Name", "II. Instanz: Name"))
                .Add(VarDesc("RAA$2Instanz.AZ", "II. Instanz: Aktenzeichen"))
                InitAdrFields("RAA$Mandant", "Auftraggeber")
                InitAdrFields("RAA$Gegner", "Gegner")
                InitAdrFields("RAA$RSV-Mandant", "RSV-Auftraggeber")
                ' In the old structure the policy number hangs directly off the single client
                ' name.
                .Add(VarDesc("RAA$Mandant.VersNr", "Auftraggeber: RS-Versicherungsscheinnummer"))
                InitAdrFields("RAA$GrundbuchHR", "Grundbuch/HR")
                InitAdrFields("RAA$Bvm", "Bevollmächtigter")
                For I = 1 To MAX_KORRADRESSEN
                    InitAdrFields("RAA$Korr" & I, "Korrespondenzadresse " & I)
                Next
                For I = 1 To MAX_WEITEREBETEILIGTE
                    InitAdrFields("RAA$WB" & I, "Weiterer Beteiligter " & I)
                Next
            End If
            '---- WEITERE ADRESSEN (Aktenbeziehungen)
            .Add(VarDesc("RAA$SMAN!HPF", "Schadenmanager: Haftpflichtversicherung"))
            .Add(VarDesc("RAA$SMAN!HPF.SCHEINNR", "Schadenmanager: Haftpflichtversicherung: Versicherungssscheinnummer"))
            .Add(VarDesc("RAA$SMAN!HPF.AKTKZ", "Schadenmanager: Haftpflichtversicherung: Aktenkennzeichen"))
            .Add(VarDesc("RAA$SMAN!HPF.FAX", "Schadenmanager: Haftpflichtversicherung: Manueller Kontakt (Fax)"))
            .Add(VarDesc("RAA$SMAN!HPF.MAIL", "Schadenmanager: Haftpflichtversicherung: Manueller Kontakt (EMail)"))
            .Add(VarDesc("RAA$SMAN!TK", "Schadenmanager: Teilkaskoversicherung"))
            .Add(VarDesc("RAA$SMAN!TK.SCHEINNR", "Schadenmanager: Teilkaskoversicherung: Versicherungssscheinnummer"))
            .Add(VarDesc("RAA$SMAN!TK.AKTKZ", "Schadenmanager: Teilkaskoversicherung: Aktenkennzeichen"))
            .Add(VarDesc("RAA$SMAN!TK.FAX", "Schadenmanager: Teilkaskoversicherung: Manueller Kontakt (Fax)"))
            .Add(VarDesc("RAA$SMAN!TK.MAIL", "Schadenmanager: Teilkaskoversicherung: Manueller Kontakt (EMail)"))
            .Add(VarDesc("RAA$SMAN!VK", "Schadenmanager: Vollkaskoversicherung"))
            .Add(VarDesc("RAA$SMAN!VK.SCHEINNR", "Schadenmanager: Vollkaskoversicherung: Versicherungssscheinnummer"))
            .Add(VarDesc("RAA$SMAN!VK.AKTKZ", "Schadenmanager: Vollkaskoversicherung: Aktenkennzeichen"))
            .Add(VarDesc("RAA$SMAN!VK.FAX", "Schadenmanager: Vollkaskoversicherung: Manueller Kontakt (Fax)"))
            .Add(VarDesc("RAA$SMAN!VK.MAIL", "Schadenmanager: Vollkaskoversicherung: Manueller Kontakt (EMail)"))
            .Add(VarDesc("RAA$SMAN!SonstKFZVers", "Schadenmanager: Sonstige Kfz-Versicherung"))
            .Add(VarDesc("RAA$SMAN!SonstKFZVers.SCHEINNR", "Schadenmanager: Sonstige Kfz-Versicherung: Versicherungssscheinnummer"))
            .Add(VarDesc("RAA$SMAN!SonstKFZVers.AKTKZ", "Schadenmanager: Sonstige Kfz-Versicherung: Aktenkennzeichen"))
            .Add(VarDesc("RAA$SMAN!SonstKFZVers.FAX", "Schadenmanager: Sonstige Kfz-Versicherung: Manueller Kontakt (Fax)"))
            .Add(VarDesc("RAA$SMAN!SonstKFZVers.MAIL", "Schadenmanager: Sonstige Kfz-Versicherung: Manueller Kontakt (EMail)"))
            .Add(VarDesc("RAA$SMAN!SPARTE", "Schadenmanager: Schadenssparte"))
            .Add(VarDesc("RAA$SMAN!LAND", "Schadenmanager: Fahrzeugland"))

            ' The legal-expenses manager block follows the same scheme as the damage manager block
            ' above: the bare name plus .SCHEINNR, .AKTKZ, .FAX and .MAIL.
            .Add(VarDesc("RAA$RSMAN!RSV", "Rechtsschutzmanager: Rechtsschutzversicherung"))
            .Add(VarDesc("RAA$RSMAN!RSV.SCHEINNR", "Rechtsschutzmanager: Rechtsschutzversicherung: Versicherungssscheinnummer"))
            .Add(VarDesc("RAA$RSMAN!RSV.AKTKZ", "Rechtsschutzmanager: Rechtsschutzversicherung: Aktenkennzeichen"))
            .Add(VarDesc("RAA$RSMAN!RSV.FAX", "Rechtsschutzmanager: Rechtsschutzversicherung: Manueller Kontakt (Fax)"))
            .Add(VarDesc("RAA$RSMAN!RSV.MAIL", "Rechtsschutzmanager: Rechtsschutzversicherung: Manueller Kontakt (EMail)"))

        End With
        '---- DEPRECATED (daher hier nicht mehr angelegt):
        'RAA$SMAN-HPF (stattdessen: -> siehe oben)
        'RAA$SMAN-KASKO (stattdessen: -> siehe oben)
    End Sub
    ''' <summary>
    ''' Turns a slot number into a name suffix. 1 gives an empty string and any other value its
    ''' digits, so 1 gives "" and 3 gives "3", and the first slot keeps the plain name. The resolver
    ''' reads a missing suffix back as slot 1.
    ''' </summary>
    Private Function GetIndex(ByVal iIndex As Integer) As String
        Return IIf(iIndex > 1, iIndex, String.Empty).ToString()
    End Function

    ''' <summary>
    ''' Entry point for resolving one placeholder. The first four characters pick the source and are
    ''' stripped before dispatch; for example, RAA$Aktennummer reaches the file resolver as
    ''' Aktennummer. Any other prefix yields an empty string rather than an error, and sAktenNr is
    ''' used only for RAA$ names.
    ''' </summary>
    Public Function GetVarValue(ByVal sVarName As String, ByVal sAktenNr As String) As String
        Dim sRueck As String
        Select Case Left(sVarName, 4)
            Case "RAA$"
                sRueck = GetAktenVarValue(Mid(sVarName, 5), sAktenNr)
            Case "RAW$"
                sRueck = GetWDMVarValue(Mid(sVarName, 5))
            Case Else
                sRueck = String.Empty
        End Select
        Return sRueck
    End Function

    Private Function GetAktenVarValue(ByVal sVarName As String, ByVal sAktenNr As String) As String
        Return GetAktenVarValueNeueStrukturNeu(sVarName, sAktenNr)
    End Function

    ''' <summary>
    ''' Resolves a file variable in three stages that share the oBeteiligtenData cache. Stage one
    ''' loads the file and sorts its participants into numbered slots, but only if the file number
    ''' differs from the cached one. Stage two picks a slot from the variable name and makes its
    ''' address current with GetAdresseIfChanged. Stage three reads the value from the file or the
    ''' current address. Repeated lookups for the same file and participant therefore cause no
    ''' further loads.
    ''' </summary>
    Private Function GetAktenVarValueNeueStrukturNeu(ByVal sVarName As String, ByVal sAktenNr As String) As String
        Dim iIndex As Integer
        Dim sRueck As String = String.Empty
        Dim oBet As clsAktenbeteiligter
        Dim oBankverbindung As clsBankverbindung
        Dim iUB As Integer
        Dim iNr As Integer
        Dim sTeile As String()
        Dim sArt As String
        Dim sWert As String
        ' Set when the chosen slot is empty or out of range. Stage three then returns an empty
        ' string instead of reading whatever address is still current.
        Dim bError As Boolean = False

        Try
            ' An empty file number drops the whole cache, so the next call for any file reloads
            ' from scratch.
            If Len(sAktenNr) = 0 Then
                If oBeteiligtenData IsNot Nothing Then
                    oBeteiligtenData.Clear()
                    oBeteiligtenData = Nothing
                End If
                Return sRueck
            End If
            If oBeteiligtenData Is Nothing Then oBeteiligtenData = New BeteiligtenVerwaltung

            ' Default role for the name matching below. It is replaced by GEGNER, or emptied, when
            ' the name does not start with MANDANT.
            sArt = "MANDANT"
            ' The cache is keyed by sCurrentAktenNr, which GetAkte sets to the number stored on
            ' the loaded file.
            If sAktenNr <> oBeteiligtenData.sCurrentAktenNr Then
                ' If the file cannot be loaded, the cache is emptied and the call returns an empty
                ' string, so no participant data from another file is read.
                If Not oBeteiligtenData.GetAkte(sAktenNr) Then
                    oBeteiligtenData.Clear()
                    Return sRueck
                End If
                ' Slots are zeroed before refilling, so participants of the previous file cannot
                ' survive in slots the new file does not use.
                oBeteiligtenData.ResetBeteiligte()
                ' Only the participant list of the freshly loaded file is walked, and Nothing
                ' entries are skipped.
                For Each oBet In oBeteiligtenData.cAkte.colAktenbeteiligte
                    If oBet IsNot Nothing Then
                        With oBet
                            ' Each participant is placed by type. Main clients, opponents,
                            ' authorities and further participants go by rank (lRangfolge).
                            ' Insurers, correspondence lawyers and representatives go by
                            ' lUnterbeteiligte, the number of the client or opponent they belong
                            ' to. Sub-participants use both. Entries whose numbers exceed the
                            ' checks are skipped and get no variable.
                            Select Case .lBeteiligtenArt
                                Case RABeteiligtenArt.Mandant
                                    If .lRangfolge <= 9 Then
                                        iNr = .lRangfolge
                                        oBeteiligtenData.tAuftraggeberAdr(iNr).lMandant.SetValues(oBet)
                                        ' The input-tax flag is kept as J or N per client; for
                                        ' example, a non-zero yVorsteuerabzug on the client with
                                        ' rank 2 stores J in slot 2.
                                        sWert = IIf(oBet.yVorsteuerabzug <> 0, "J", "N").ToString
                                        oBeteiligtenData.tAuftraggeberAdr(iNr).sMandantVorsteuer = sWert
                                        ' Client 1's flag doubles as the file-level value returned
                                        ' for RAA$Vorsteuer.
                                        If iNr = 1 Then
                                            oBeteiligtenData.sMandantVorsteuer = oBeteiligtenData.tAuftraggeberAdr(1).sMandantVorsteuer
                                        End If
                                    End If
                                Case RABeteiligtenArt.RechtsschutzVersicherung
                                    If .lUnterbeteiligte <= 9 Then
                                        oBeteiligtenData.tAuftraggeberAdr(.lUnterbeteiligte).lRechtsschutz.SetValues(oBet)
                                        ' The insurer's Betreffzeile1 is kept as the client's
                                        ' policy number for Mandant.VersNr.
                                        oBeteiligtenData.tAuftraggeberAdr(.lUnterbeteiligte).sMandantRSVNr = oBet.sBetreffzeile1
                                    End If
                                Case RABeteiligtenArt.UnterbeteiligterMandant
                                    ' lRangfolge indexes the sub-participant array of the client
                                    ' numbered by lUnterbeteiligte; the array holds indexes 0 to 2
                                    ' after ResetBeteiligte.
                                    If .lRangfolge <= 2 And .lUnterbeteiligte <= 9 Then
                                        oBeteiligtenData.tAuftraggeberAdr(.lUnterbeteiligte).lSonstigeUnterbeteiligter(.lRangfolge).SetValues(oBet)
                                    End If
                                Case RABeteiligtenArt.Korrespondenzanwalt
                                    If .lUnterbeteiligte <= 9 Then
                                        oBeteiligtenData.tAuftraggeberAdr(.lUnterbeteiligte).lKorrespondenzAnwalt.SetValues(oBet)
                                    End If
                                Case RABeteiligtenArt.Gegner
                                    If .lRangfolge <= 9 Then
                                        oBeteiligtenData.tGegnerAdr(.lRangfolge).lGegner.SetValues(oBet)
                                    End If
                                Case RABeteiligtenArt.Bevollmaechtigter
                                    If .lUnterbeteiligte <= 9 Then
                                        oBeteiligtenData.tGegnerAdr(.lUnterbeteiligte).lBevollmaechtigter.SetValues(oBet)
                                    End If
                                Case RABeteiligtenArt.UnterbeteiligterGegner
                                    If .lRangfolge <= 2 And .lUnterbeteiligte <= 9 Then
                                        oBeteiligtenData.tGegnerAdr(.lUnterbeteiligte).lSonstigeUnterbeteiligter(.lRangfolge).SetValues(oBet)
                                    End If
                                Case RABeteiligtenArt.BehoerdeGericht
                                    ' Authorities and courts need a rank from 1 to 6. Their
                                    ' Betreffzeile1 becomes the file reference returned for .AZ.
                                    If oBet.lRangfolge > 0 AndAlso .lRangfolge <= 6 Then
                                        oBeteiligtenData.tBehoerdenUndGerichte(.lRangfolge).SetValues(oBet)
                                        oBeteiligtenData.sBehoerdenUndGerichteAZ(.lRangfolge) = oBet.sBetreffzeile1
                                    End If
                                Case RABeteiligtenArt.WeitererBeteiligter
                                    If .lRangfolge <= 18 Then
                                        oBeteiligtenData.tWBAdrNr(.lRangfolge).SetValues(oBet)
                                    End If
                                ' Witnesses, experts, notaries and other types are not stored, so
                                ' no variable reaches them.
                                Case RABeteiligtenArt.Zeuge
                                Case RABeteiligtenArt.Sachverstaendiger
                                Case RABeteiligtenArt.Notar
                                Case RABeteiligtenArt.Sonstige
                            End Select
                        End With
                    End If
                Next
            End If

            ' Authority/court and further-participant names carry their slot number right after
            ' the prefix, and Val reads the leading digits. For example, BehoerdenGerichte3.Name
            ' gives Val("3.Name") = 3, so iIndex is 2 and the slot is 3. With no digits Val gives
            ' 0, which becomes -1 and is mapped back to slot 1. The bounds given to RABetween
            ' correspond to slots 1 to 6 after adding 1.
            If sVarName Like "BehoerdenGerichte*" Then
                iIndex = CInt(Val(Mid(sVarName, 1 + Len("BehoerdenGerichte")))) - 1
                If iIndex = -1 Then iIndex = 0
                If RARuntime.Instance.RABetween(iIndex, 0, 5) Then
                    ' GetAdresseIfChanged returns True for an empty slot, which makes stage three
                    ' return nothing.
                    bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tBehoerdenUndGerichte(iIndex + 1))
                Else
                    bError = True
                End If
                ' Clearing sArt keeps these names away from the client-only branch of the
                ' Vorsteuer property below.
                sArt = String.Empty
            ElseIf sVarName Like "WeitereBeteiligte*" Then
                iIndex = CInt(Val(Mid(sVarName, 1 + Len("WeitereBeteiligte")))) - 1
                If iIndex = -1 Then iIndex = 0
                ' Further participants use slots 1 to 18 with the same +1 mapping as above.
                If RARuntime.Instance.RABetween(iIndex, 0, 17) Then
                    bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tWBAdrNr(iIndex + 1))
                Else
                    bError = True
                End If
                sArt = String.Empty
            ElseIf sVarName = "Kurzrubrum" Then
                ' The short rubrum is built once per file. SetKurzRubrum loads the client and
                ' opponent addresses itself and leaves the last one it loaded as the current
                ' address.
                oBeteiligtenData.SetKurzRubrum()
            Else
                ' Role matching uses the upper-cased name, so Mandant2 and MANDANT2 both count.
                ' Names starting with neither word, such as the file fields Aktennummer or
                ' Referat, end with sArt empty and load no address.
                If Not (UCase(sVarName) Like sArt & "*") Then
                    sArt = "GEGNER"
                    If Not (UCase(sVarName) Like sArt & "*") Then
                        sArt = String.Empty
                    End If
                End If
                If Len(sArt) > 0 Then
                    ' Worked example for RAA$Mandant2!RS.NName. The upper-cased name splits on '!'
                    ' into MANDANT2 and RS.NNAME. The text after the 7-letter MANDANT is "2",
                    ' giving slot 2, and because the second part starts with RS, slot 2's insurer
                    ' address is made current. Stage three later splits the original-case name on
                    ' '.' and returns the address's Nam for NName.
                    sTeile = Split(UCase(sVarName), "!")
                    ' Val reads only the leading digits of the rest; for example, MANDANT3.NNAME
                    ' gives "3.NNAME" and so 3. For an unnumbered name it reads 0, and that value
                    ' is passed to RAMaximum together with 1.
                    iIndex = CInt(RARuntime.Instance.RAMaximum(1, Val(Mid(sTeile(0), 1 + Len(sArt)))))
                    ' A second part exists only when the name contains '!', meaning it addresses a
                    ' sub-address of the slot rather than the client or opponent.
                    If UBound(sTeile) > LBound(sTeile) Then
                        If sTeile(1) Like "UB*" Then
                            ' The digits after UB pick the sub-participant; for example, UB2.NNAME
                            ' gives 2. The arrays hold indexes 0 to 2.
                            iUB = CInt(Val(Mid(sTeile(1), 3)))
                            Select Case sArt
                                Case "MANDANT"
                                    If oBeteiligtenData.tAuftraggeberAdr(iIndex).lSonstigeUnterbeteiligter Is Nothing Then
                                        bError = True
                                    Else
                                        bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tAuftraggeberAdr(iIndex).lSonstigeUnterbeteiligter(iUB))
                                    End If
                                Case "GEGNER"
                                    If oBeteiligtenData.tAuftraggeberAdr(iIndex).lSonstigeUnterbeteiligter Is Nothing Then
                                        bError = True
                                    Else
                                        bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tGegnerAdr(iIndex).lSonstigeUnterbeteiligter(iUB))
                                    End If
                            End Select
                        ElseIf sTeile(1) Like "RS*" Then
                            ' Insurer and correspondence lawyer exist only on the client side, so
                            ' these parts are ignored for opponent names.
                            If sArt = "MANDANT" Then
                                bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tAuftraggeberAdr(iIndex).lRechtsschutz)
                            End If
                        ElseIf sTeile(1) Like "KORR*" Then
                            If sArt = "MANDANT" Then
                                bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tAuftraggeberAdr(iIndex).lKorrespondenzAnwalt)
                            End If
                        ElseIf sTeile(1) Like "BVM*" AndAlso sArt = "GEGNER" Then
                            bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tGegnerAdr(iIndex).lBevollmaechtigter)
                        End If
                    Else
                        ' Without '!', the slot's own client or opponent address becomes current.
                        Select Case sArt
                            Case "MANDANT"
                                bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tAuftraggeberAdr(iIndex).lMandant)
                            Case "GEGNER"
                                bError = oBeteiligtenData.GetAdresseIfChanged(oBeteiligtenData.tGegnerAdr(iIndex).lGegner)
                        End Select
                    End If
                End If
            End If

            ' Stage three: file-level names are answered from the loaded file, and every other
            ' name is treated as an address property of the address made current above.
            Select Case sVarName
                Case "Aktennummer"
                    sRueck = oBeteiligtenData.cAkte.sAktennummer
                Case "Aktenkurzbezeichnung"
                    sRueck = oBeteiligtenData.cAkte.sAktenkurzbezeichnung
                Case AKTENKURZBEZEICHNUNGKOMPLETT
                    sRueck = oBeteiligtenData.cAkte.sAktenkurzbezeichnung_1
                Case AKTENLANGBEZEICHNUNGKOMPLETT
                    sRueck = oBeteiligtenData.cAkte.sAktenlangbezeichnung_1
                Case "Aktenlangbezeichnung"
                    sRueck = oBeteiligtenData.cAkte.sAktenlangbezeichnung
                Case "Aktensachbearbeiter"
                    sRueck = oBeteiligtenData.cAkte.sAktensachbearbeiter
                Case "AktensachbearbeiterBezeichnung"
                    sRueck = oBeteiligtenData.cAkte.sAktensachbearbeiterBezeichnung
                Case "Referat"
                    sRueck = CStr(oBeteiligtenData.cAkte.lReferat)
                Case "Aktenkennzeichen"
                    sRueck = oBeteiligtenData.cAkte.sAktenkennzeichen
                Case "Gegenstandswert"
                    ' The value amount is passed through RARuntime.RARunde before it is returned
                    ' as text.
                    sRueck = RARuntime.Instance.RARunde(oBeteiligtenData.cAkte.cGegenstandswert)
                Case "Aktenbemerkung"
                    sRueck = oBeteiligtenData.cAkte.sAktenBemerkung
                Case "Kurzrubrum"
                    ' Returns what SetKurzRubrum built above, which is an empty string when no
                    ' client address could be read.
                    sRueck = oBeteiligtenData.sKurzrubrum
                Case "Vorsteuer"
                    ' File-level input tax comes from client 1's flag. Anything other than J,
                    ' including an empty flag when there is no client 1, gives N.
                    sRueck = IIf(UCase(oBeteiligtenData.sMandantVorsteuer) = "J", "J", "N").ToString
                Case Else
                    ' Address properties are read only when stage two found a filled slot and an
                    ' address object exists; otherwise the result stays empty.
                    If Not bError AndAlso oBeteiligtenData.cAdresse IsNot Nothing Then
                        sTeile = Split(sVarName, ".")
                        ' A bare slot name without a property, such as Gegner2, is treated as
                        ' Gegner2.Adressnummer and returns the address number.
                        If UBound(sTeile) = LBound(sTeile) Then
                            sVarName &= ".Adressnummer"
                            sTeile = Split(sVarName, ".")
                        End If
                        ' Only names with exactly one dot are looked up. The property is matched
                        ' using the original spelling of sVarName, not the upper-cased form used
                        ' for role matching.
                        If UBound(sTeile) = 1 Then
                            With oBeteiligtenData.cAdresse
                                Select Case sTeile(1)
                                    Case "Adressnummer"
                                        sRueck = .Nr
                                    Case "NName"
                                        sRueck = .Nam
                                    Case "VName"
                                        sRueck = .Vor
                                    Case "VNName"
                                        sRueck = .Vor_Nachname
                                    Case "NVName"
                                        sRueck = .Nach_Vorname
                                    Case "GebName"
                                        sRueck = .GNam
                                    Case "Strasse"
                                        sRueck = .Stra
                                    Case "Ort"
                                        sRueck = .Ort
                                    Case "OrtName"
                                        sRueck = .OrtNam
                                    Case "LKZ"
                                        ' An empty country code is reported as D, which
                                        ' GetAdressLayout likewise leaves out of the layout.
                                        sRueck = IIf(Len(.Alkz) = 0, "D", .Alkz).ToString
                                    Case "AkademTitel"
                                        sRueck = .sAkademischerTitel
                                    Case "AdressLayout"
                                        sRueck = GetAdressLayout(oBeteiligtenData.cAdresse)
                                    Case "Telefon"
                                        sRueck = .Tel
                                    Case "Mobiltelefon"
                                        sRueck = .sMobilTelefon
                                    Case "Geb"
                                        sRueck = .GDat
                                    Case "GebOrt"
                                        sRueck = .sGeburtsOrt
                                    Case "Beruf"
                                        sRueck = .Ber
                                    Case "Staatsangehörigkeit"
                                        sRueck = .sStaatangehörigkeit
                                    Case "PLZ"
                                        sRueck = .PLZ
                                    Case "Fax"
                                        sRueck = .fax
                                    Case "PostfachPLZ"
                                        sRueck = .Postfach_PLZ
                                    Case "PostfachNr"
                                        sRueck = .Postfach_Nr
                                    Case "HandelRegisterNr"
                                        sRueck = .HandelRegisterNr
                                    Case "IstImHandelRegister"
                                        ' J when a commercial register number is present,
                                        ' otherwise N.
                                        sRueck = ToBoolString(Len(.HandelRegisterNr) <> 0)
                                    Case "KontoNr"
                                        ' Bank fields use the first bank connection of the
                                        ' address, or blanks when it has none (see
                                        ' GetBankverbindung).
                                        sRueck = GetBankverbindung(oBeteiligtenData.cAdresse).sKontonummer
                                    Case "BLZ"
                                        sRueck = GetBankverbindung(oBeteiligtenData.cAdresse).sBankleitzahl
                                    Case "KontoInhaber"
                                        sRueck = GetBankverbindung(oBeteiligtenData.cAdresse).sKontoinhaber
                                    Case "Vorsteuer"
                                        ' For a client name, the slot's stored flag wins. For any
                                        ' other name, the address is compared with client 1: if it
                                        ' has the same address number, the file-level flag is
                                        ' used; otherwise the address's own bVorsteuerabzug is
                                        ' returned as J or N.
                                        If sArt = "MANDANT" Then
                                            sRueck = IIf(UCase(oBeteiligtenData.tAuftraggeberAdr(iIndex).sMandantVorsteuer) = "J", "J", "N").ToString
                                        ElseIf oBeteiligtenData.tAuftraggeberAdr(1).lMandant.lAdresse = Val(.Nr) Then
                                            sRueck = IIf(UCase(oBeteiligtenData.sMandantVorsteuer) = "J", "J", "N").ToString
                                        Else
                                            sRueck = ToBoolString(.bVorsteuerabzug)
                                        End If
                                    Case "Selbstbeteiligung"
                                        ' Both names return J when a deductible amount other than
                                        ' zero is stored and N when it is zero.
                                        sRueck = ToBoolString(Not (.cSelbstbeteiligungsbetrag = 0))
                                    Case "HatSelbstbeteiligung"
                                        sRueck = ToBoolString(Not (.cSelbstbeteiligungsbetrag = 0))
                                    Case "Briefanrede"
                                        sRueck = .IAnr
                                    Case "AnrSchl"
                                        sRueck = .AnrSchl
                                    Case "Anrede"
                                        ' The salutation falls back to Code when Adr1 is empty.
                                        sRueck = IIf(Len(.Adr1) > 0, .Adr1, .Code).ToString
                                    Case "AnredeNominativ"
                                        sWert = IIf(Len(.Adr1) > 0, .Adr1, .Code).ToString
                                        ' The salutation from the line above is passed through
                                        ' BE_Lib.HerrnZuHerr.
                                        sRueck = BE_Lib.HerrnZuHerr(sWert)
                                    Case "EMail"
                                        sRueck = .MAIL
                                    Case "BName"
                                        oBankverbindung = GetBankverbindung(oBeteiligtenData.cAdresse)
                                        ' The bank text is returned only when a bank name exists,
                                        ' and is built by passing the name and the bank location
                                        ' to ErgaenzeBankOrt.
                                        If Len(oBankverbindung.sBankname) > 0 Then
                                            sRueck = ErgaenzeBankOrt(oBankverbindung.sBankname, oBankverbindung.sBankOrt)
                                        End If
                                    Case "BIC"
                                        sRueck = GetBankverbindung(oBeteiligtenData.cAdresse).sBIC
                                        ' The BIC gets the leading 'BIC ' only when one exists, so
                                        ' an empty BIC stays empty.
                                        If Len(sRueck) > 0 Then
                                            sRueck = "BIC " & sRueck
                                        End If
                                    Case "IBAN"
                                        ' The IBAN goes through BE_Lib.FormatIBAN and is trimmed.
                                        sRueck = BE_Lib.FormatIBAN(GetBankverbindung(oBeteiligtenData.cAdresse).sIBAN).Trim()
                                    Case "Bank"
                                        oBankverbindung = GetBankverbindung(oBeteiligtenData.cAdresse)
                                        sRueck = GetBankDaten(oBankverbindung)
                                    Case "VersNr"
                                        sRueck = oBeteiligtenData.tAuftraggeberAdr(iIndex).sMandantRSVNr
                                    ' AZ and Name are answered only for authority/court names. The
                                    ' single character after the 17-letter prefix is the slot, and
                                    ' a first part of exactly 17 characters, with no digit, means
                                    ' slot 1. For example, BehoerdenGerichte4.AZ reads "4" and
                                    ' returns the file reference stored for slot 4.
                                    Case "AZ", "Name"
                                        If sTeile(0) Like "BehoerdenGerichte*" Then
                                            If sTeile(0).Length = 17 Then
                                                iIndex = 1
                                            Else
                                                iIndex = CInt(Val(sTeile(0).Substring(17, 1)))
                                            End If
                                            If RARuntime.Instance.RABetween(iIndex, 1, 6) Then
                                                Select Case sTeile(1)
                                                    Case "AZ"
                                                        sRueck = oBeteiligtenData.sBehoerdenUndGerichteAZ(iIndex)
                                                    Case "Name"
                                                        sRueck = .Nam
                                                End Select
                                            End If
                                        End If
                                    Case "AnspAnrede", "AnspName"
                                        ' Contact-person data needs a contact number on the slot
                                        ' and a non-empty contact list on the address. The number
                                        ' set through IndexAP selects the item.
                                        If oBeteiligtenData.lAnsprechpartner > 0 AndAlso .colAnsprechpartner IsNot Nothing AndAlso .colAnsprechpartner.Count > 0 Then
                                            Dim oAnsprechpartner As clsAnsprechpartner = .colAnsprechpartner.Item(oBeteiligtenData.lAnsprechpartner)
                                            If oAnsprechpartner IsNot Nothing Then
                                                ' iNr 1 asks for the salutation and 0 for the name,
                                                ' matching the two cache cells of GetDataAP.
                                                iNr = CInt(IIf(sTeile(1) = "AnspAnrede", 1, 0))
                                                ' A contact person with its own address number is
                                                ' read from that address, with the result cached in
                                                ' oDataAP. Otherwise the salutation or surname
                                                ' stored on the contact record is used.
                                                If oAnsprechpartner.lAdressnummer <> 0 Then
                                                    sRueck = oBeteiligtenData.GetDataAP(iNr, oAnsprechpartner.lAdressnummer)
                                                ElseIf iNr = 1 Then
                                                    sRueck = oAnsprechpartner.sAnrede
                                                Else
                                                    sRueck = oAnsprechpartner.sNachname
                                                End If
                                            End If
                                        End If
                                    Case "1AdrZeile"
                                        sRueck = .Adr1
                                    Case "AdrZusatz"
                                        sRueck = .Zus
                                    Case "Registergericht"
                                        sRueck = .Registergericht
                                    ' Unknown property names are reported to the user and resolve
                                    ' to an empty string.
                                    Case Else
                                        MsgBox("Die Variable 'RAA$" & sVarName & "' wird vom Programm nicht unterstützt.", MsgBoxStyle.Critical)
                                End Select
                                ' A result is dropped whenever the current address number reads as
                                ' 0, so an address object without a valid number never yields
                                ' data.
                                If Not String.IsNullOrEmpty(sRueck) AndAlso Val(.Nr) = 0 Then
                                    sRueck = String.Empty
                                End If
                            End With
                        Else
                            ' Names with more than one dot are reported as unsupported.
                            MsgBox("Die Variable 'RAA$" & sVarName & "' wird vom Programm nicht unterstützt.", MsgBoxStyle.Critical)
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Any exception during loading or lookup is shown with the variable name as context.
            ' The call then returns whatever had been computed so far, usually an empty string.
            ZeigMirDenFehler("GetAktenVarValue", ex, sVarName)
        End Try
        Return sRueck
    End Function

    ''' <summary>
    ''' Per-client slot: the client's own address, the addresses attached to that client, and the
    ''' J/N input-tax flag and insurer policy number collected while loading the file.
    ''' </summary>
    Private Structure t_BeteiligteMandant
        Dim lMandant As tAktenbeteiligter
        Dim lRechtsschutz As tAktenbeteiligter
        Dim lKorrespondenzAnwalt As tAktenbeteiligter
        Dim lSonstigeUnterbeteiligter As tAktenbeteiligter()
        Dim sMandantVorsteuer As String
        Dim sMandantRSVNr As String
    End Structure

    ''' <summary>
    ''' Per-opponent slot; opponents carry no input-tax flag or policy number.
    ''' </summary>
    Private Structure t_BeteiligteGegner
        Dim lGegner As tAktenbeteiligter
        Dim lBevollmaechtigter As tAktenbeteiligter
        Dim lSonstigeUnterbeteiligter As tAktenbeteiligter()
    End Structure

    ''' <summary>
    ''' Reference to one participant's address: its address number and contact-person number, where
    ''' an address of 0 means the slot is empty. Because it is a structure, SetValues changes stored
    ''' data only when called on the array element or field itself, as the loader and
    ''' ResetBeteiligte do.
    ''' </summary>
    Private Structure tAktenbeteiligter
        Dim lAdresse As Integer
        Dim lAnprechpartnerNr As Integer
        Public Sub SetValues(ByVal oBet As clsAktenbeteiligter)
            Me.lAdresse = oBet.lAdressnummer
            Me.lAnprechpartnerNr = oBet.lAnsprechpartnerNr
        End Sub
        Public Sub SetValues(ByVal iAdressNr As Integer, ByVal iApNr As Integer)
            Me.lAdresse = iAdressNr
            Me.lAnprechpartnerNr = iApNr
        End Sub
    End Structure
    ''' <summary>
    ''' Single module-wide cache shared by all file-variable lookups. It holds one file at a time,
    ''' is created on first use and is dropped when an empty file number is passed.
    ''' </summary>
    Private oBeteiligtenData As BeteiligtenVerwaltung = Nothing
    ''' <summary>
    ''' Holds the loaded file, its participants sorted into numbered slots, and the one address
    ''' currently being read. lCurrentAdrNr and lAnsprechpartner record which address and contact
    ''' person cAdresse and oDataAP belong to, and GetAdresseIfChanged compares against them to skip
    ''' reloads.
    ''' </summary>
    Private Class BeteiligtenVerwaltung
        Public sCurrentAktenNr As String
        Public lCurrentAdrNr As Integer
        Public lAnsprechpartner As Integer
        Public cAkte As clsAkte = Nothing
        Public cAdresse As Adresse
        Public sMandantVorsteuer As String
        Public sKurzrubrum As String
        ''' <summary>
        ''' These arrays are declared by upper bound, so they hold indexes 0..9, 0..6 and 0..18.
        ''' ResetBeteiligte clears them only from index 1 upward.
        ''' </summary>
        Public tAuftraggeberAdr(9) As t_BeteiligteMandant
        Public tGegnerAdr(9) As t_BeteiligteGegner
        Public tBehoerdenUndGerichte(MAX_BEHOERDEN_GERICHTE) As tAktenbeteiligter
        Public sBehoerdenUndGerichteAZ(MAX_BEHOERDEN_GERICHTE) As String
        Public tWBAdrNr(18) As tAktenbeteiligter
        ''' <summary>
        ''' Created on the first address lookup and reused afterwards; Clear releases it.
        ''' </summary>
        Private AdressRoutinen As AdressenClass = Nothing
        ''' <summary>
        ''' Cache for the contact person's own address: cell 0 holds the name and cell 1 the
        ''' salutation, and Nothing means not loaded yet.
        ''' </summary>
        Private oDataAP(1) As String
        ''' <summary>
        ''' Setting the contact number also empties oDataAP, so contact data is reread for the new
        ''' contact. The value 255 is stored as 0, the same as no contact.
        ''' </summary>
        Private WriteOnly Property IndexAP As Integer
            Set(value As Integer)
                If value = 255 Then
                    lAnsprechpartner = 0
                Else
                    lAnsprechpartner = value
                End If
                oDataAP(0) = Nothing
                oDataAP(1) = Nothing
            End Set
        End Property
        ''' <summary>
        ''' Returns every slot to address 0 and contact 0, and gives each client and opponent a
        ''' fresh sub-participant array with indexes 0 to 2 that the loader can store into.
        ''' sKurzrubrum is set to Nothing so the short rubrum is rebuilt for the new file.
        ''' </summary>
        Public Sub ResetBeteiligte()
            Try
                ' Setting IndexAP to 0 also empties the contact data cache.
                IndexAP = 0
                sMandantVorsteuer = String.Empty
                sKurzrubrum = Nothing
                For I As Integer = 1 To 9
                    With tAuftraggeberAdr(I)
                        .lMandant.SetValues(0, 0)
                        .lRechtsschutz.SetValues(0, 0)
                        .lKorrespondenzAnwalt.SetValues(0, 0)
                        .sMandantRSVNr = String.Empty
                        .sMandantVorsteuer = String.Empty
                        ReDim .lSonstigeUnterbeteiligter(2)
                    End With
                Next
                For I As Integer = 1 To 9
                    tGegnerAdr(I).lGegner.SetValues(0, 0)
                    tGegnerAdr(I).lBevollmaechtigter.SetValues(0, 0)
                    ReDim tGegnerAdr(I).lSonstigeUnterbeteiligter(2)
                Next
                For I As Integer = 1 To MAX_BEHOERDEN_GERICHTE
                    tBehoerdenUndGerichte(I).SetValues(0, 0)
                    sBehoerdenUndGerichteAZ(I) = String.Empty
                Next
                For I As Integer = 1 To 18
                    tWBAdrNr(I).SetValues(0, 0)
                Next
            Catch ex As Exception
                MsgBox("Funktion ResetBeteilgte:" & vbCr & ex.Message, MsgBoxStyle.OkOnly, "Beteiligtenverwaltung - Fehler")
            End Try
        End Sub
        ''' <summary>
        ''' Starts with no file, so the first lookup always loads one. Sub-participant arrays stay
        ''' Nothing until ResetBeteiligte runs after a successful GetAkte.
        ''' </summary>
        Public Sub New()
            Me.sCurrentAktenNr = String.Empty
            Me.lCurrentAdrNr = 0
            Me.IndexAP = 0
            Me.sMandantVorsteuer = String.Empty
            Me.sKurzrubrum = Nothing
            Me.cAdresse = Nothing
        End Sub
        ''' <summary>
        ''' Loads the complete file (read mode alles) and records its stored number as the cache
        ''' key. It returns False when nothing comes back, when the file has no number, or when
        ''' loading throws; in the last case a message is shown. The caller then clears the cache.
        ''' </summary>
        Public Function GetAkte(ByVal sNewAktenNr As String) As Boolean
            Dim ret As Boolean = False
            Try
                Dim roAkten As New clsAktenroutinen
                ' The requested number is stored before loading. It is replaced by the stored
                ' number on success and emptied when no usable file comes back.
                Me.sCurrentAktenNr = sNewAktenNr
                Me.cAkte = roAkten.getakte_net(sNewAktenNr, clsAktenroutinen.raEnumlleseart.alles, True)
                If (Me.cAkte Is Nothing) OrElse (String.IsNullOrEmpty(cAkte.sAktennummer)) Then
                    Me.sCurrentAktenNr = String.Empty
                Else
                    Me.sCurrentAktenNr = Me.cAkte.sAktennummer
                    ret = True
                End If
            Catch ex As Exception
                MsgBox("Funktion GetAkte:" & vbCr & ex.Message, MsgBoxStyle.OkOnly, "Beteiligtenverwaltung - Fehler")
            End Try
            Return ret
        End Function
        ''' <summary>
        ''' Builds the short rubrum once per file as client 1's name, a slash, and opponent 1's
        ''' name, each formatted by GetName. For example, a client with title Dr. and name A and an
        ''' opponent named B give "Dr. A / B". It stays as the client name alone when opponent 1 is
        ''' empty or unreadable, and is empty when client 1 is missing. Either way it is no longer
        ''' Nothing, so later calls do not rebuild it.
        ''' </summary>
        Public Sub SetKurzRubrum()
            If (Me.sKurzrubrum Is Nothing) Then
                Dim lMandantAdrNr As Integer = Me.tAuftraggeberAdr(1).lMandant.lAdresse
                If lMandantAdrNr <> 0 Then
                    ' The client address is loaded with bResetAll, so a failed load sets
                    ' lCurrentAdrNr to 0 and the check below stops the build.
                    If (Me.lCurrentAdrNr <> lMandantAdrNr) Then
                        Me.GetAdresse(lMandantAdrNr, True)
                    End If
                    If (Me.lCurrentAdrNr <> 0) Then
                        Me.sKurzrubrum = Me.GetName()
                        If Not String.IsNullOrEmpty(Me.sKurzrubrum) Then
                            Dim lGegnerAdrNr2 As Integer = Me.tGegnerAdr(1).lGegner.lAdresse
                            ' Loading the opponent replaces the current address, so the contact
                            ' number is set to the opponent's to keep cAdresse and the contact
                            ' state matching.
                            If (lGegnerAdrNr2 > 0) AndAlso (Me.GetAdresse(lGegnerAdrNr2)) Then
                                Me.IndexAP = Me.tGegnerAdr(1).lGegner.lAnprechpartnerNr
                                Dim sGegnerName As String = Me.GetName()
                                If Not String.IsNullOrEmpty(sGegnerName) Then
                                    Me.sKurzrubrum &= " / " & sGegnerName
                                End If
                            ElseIf (lGegnerAdrNr2 > 0) Then
                                ' Die Adr. konnte nicht geholt werden -> AP nullen
                                Me.IndexAP = 0
                            End If
                        End If
                    End If
                End If
            End If
            If (Me.sKurzrubrum Is Nothing) Then
                Me.sKurzrubrum = String.Empty
            End If
        End Sub
        ''' <summary>
        ''' Returns the contact person's name (iDataID 0) or salutation (iDataID 1) from the
        ''' contact's own address. One lookup fills both cells, so the second request is served from
        ''' oDataAP until IndexAP changes. The salutation is Adr1, or Code, followed by the academic
        ''' title; for example, Herrn and Dr. give "Herrn Dr.". A failed lookup stores empty
        ''' strings, which are cached too, and an index other than 0 or 1 returns an error text.
        ''' </summary>
        Public Function GetDataAP(ByVal iDataID As Integer, ByVal iAdressNr As Integer) As String
            Dim ret As String = String.Empty
            Dim oAdress As Adresse = Nothing
            Dim bSet As Boolean = False

            If (iDataID < 0) OrElse (iDataID > 1) Then
                ret = "ERROR: falscher Index: " & iDataID.ToString
            ElseIf (Me.oDataAP(iDataID) IsNot Nothing) Then
                ret = Me.oDataAP(iDataID)
            ElseIf (iAdressNr > 0) Then
                Try
                    If (Me.AdressRoutinen Is Nothing) Then Me.AdressRoutinen = New AdressenClass
                    Me.AdressRoutinen.GetAdresse(iAdressNr.ToString, oAdress, "", "", True, False)
                    If (oAdress IsNot Nothing) AndAlso (Val(oAdress.Nr) > 0) Then
                        Me.oDataAP(0) = oAdress.Nam
                        Me.oDataAP(1) = IIf(Len(oAdress.Adr1) > 0, oAdress.Adr1, oAdress.Code).ToString
                        If Len(oAdress.sAkademischerTitel) > 0 Then
                            If Len(Me.oDataAP(1)) > 0 Then
                                Me.oDataAP(1) &= Space(1) & oAdress.sAkademischerTitel
                            Else
                                Me.oDataAP(1) = oAdress.sAkademischerTitel
                            End If
                        End If
                        bSet = True
                    End If
                Catch
                End Try
                If Not (bSet) Then
                    Me.oDataAP(0) = String.Empty
                    Me.oDataAP(1) = String.Empty
                End If
                ret = Me.oDataAP(iDataID)
            End If

            Return ret
        End Function
        ''' <summary>
        ''' Current address name with the academic title and a space in front; empty when no address
        ''' is current.
        ''' </summary>
        Private Function GetName() As String
            Dim ret As String = String.Empty
            If Me.cAdresse IsNot Nothing Then
                ret = IIf(Len(Me.cAdresse.sAkademischerTitel) > 0, Me.cAdresse.sAkademischerTitel & " ", String.Empty).ToString
                ret &= Me.cAdresse.Nam
            End If
            Return ret
        End Function
        ''' <summary>
        ''' Makes the slot's address current and returns True only when the slot is empty (address
        ''' 0). A different address number triggers a load and sets the contact number: to the
        ''' slot's contact on success, to 0 on failure. The same address with a different contact
        ''' only switches the contact. A failed load still returns False, so stage three relies on
        ''' its address-number check to return nothing.
        ''' </summary>
        Friend Function GetAdresseIfChanged(ByVal oBet As tAktenbeteiligter) As Boolean
            Dim bError As Boolean = False
            If (oBet.lAdresse = 0) Then
                bError = True
            ElseIf (Me.lCurrentAdrNr <> oBet.lAdresse) Then
                If (Me.GetAdresse(oBet.lAdresse)) Then
                    Me.IndexAP = oBet.lAnprechpartnerNr
                Else
                    Me.IndexAP = 0
                End If
            ElseIf (Me.lAnsprechpartner <> oBet.lAnprechpartnerNr) Then
                Me.IndexAP = oBet.lAnprechpartnerNr
            End If
            Return bError
        End Function
        ''' <summary>
        ''' Loads an address into cAdresse, recording its number first; a number of 0 or less counts
        ''' as success without loading. Success means an address came back whose Nr reads as
        ''' positive. On failure, bResetAll empties the current address, its number and the contact.
        ''' Otherwise cAdresse becomes a blank Adresse while lCurrentAdrNr keeps the requested
        ''' number, so GetAdresseIfChanged does not retry that number. Exceptions from the lookup
        ''' count as failure.
        ''' </summary>
        Friend Function GetAdresse(ByVal iNewAdressNr As Integer, Optional ByVal bResetAll As Boolean = False) As Boolean
            Dim ret As Boolean = False
            Try
                If (iNewAdressNr > 0) Then
                    Me.lCurrentAdrNr = iNewAdressNr
                    If (Me.AdressRoutinen Is Nothing) Then Me.AdressRoutinen = New AdressenClass
                    Me.AdressRoutinen.GetAdresse(iNewAdressNr.ToString, Me.cAdresse, "", "", True, False)
                    ret = (Me.cAdresse IsNot Nothing) AndAlso (Val(Me.cAdresse.Nr) > 0)
                Else
                    ret = True
                End If
            Catch ex As Exception
            Finally
                ' Finally runs whether or not the lookup threw, so the failure handling below also
                ' covers caught exceptions.
                If Not (ret) Then
                    If bResetAll Then
                        Me.cAdresse = Nothing
                        Me.lCurrentAdrNr = 0
                        Me.IndexAP = 0
                    Else
                        Me.cAdresse = New Adresse
                    End If
                End If
            End Try
            Return ret
        End Function
        ''' <summary>
        ''' Forgets the file, the current address, the contact and the address lookup object. The
        ''' slot arrays are left as they are and are refilled by ResetBeteiligte after the next
        ''' successful GetAkte.
        ''' </summary>
        Public Sub Clear()
            Me.sCurrentAktenNr = String.Empty
            Me.lCurrentAdrNr = 0
            Me.IndexAP = 0
            Me.sMandantVorsteuer = String.Empty
            Me.sKurzrubrum = Nothing
            Me.cAdresse = Nothing
            Me.AdressRoutinen = Nothing
            Me.cAkte = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Returns the first bank connection of an address, or a new one whose text fields are all
    ''' empty when the address has none. Reading Count inside Try also covers an address whose bank
    ''' collection is Nothing, so callers can read the fields without further checks.
    ''' </summary>
    Friend Function GetBankverbindung(ByRef oAdresse As galvolin.stm.Adresse) As clsBankverbindung
        Dim ret As clsBankverbindung
        Dim iAnzBankver As Integer
        Try
            iAnzBankver = oAdresse.colBankverbindung.Count
        Catch
            iAnzBankver = 0
        End Try
        If iAnzBankver > 0 Then 'BankVerbindung
            ret = oAdresse.colBankverbindung.Item(0)
        Else
            ret = New clsBankverbindung
            With ret
                .sBankleitzahl = String.Empty
                .sBankname = String.Empty
                .sBankOrt = String.Empty
                .sIBAN = String.Empty
                .sBIC = String.Empty
                .sKontoinhaber = String.Empty
                .sKontonummer = String.Empty
            End With
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Builds a one-line bank description, and only when a bank name exists. It starts with
    ''' ErgaenzeBankOrt applied to the name and location. When both BIC and IBAN are set it adds the
    ''' BIC and the formatted IBAN; otherwise it adds the formatted BLZ and the account number, each
    ''' only if filled. It ends with the account holder. For example, a bank name, account 123 and
    ''' holder H without a BIC end in ", Kto. 123, Inhaber: H".
    ''' </summary>
    Private Function GetBankDaten(ByVal oBankverbindung As clsBankverbindung) As String
        Dim sRueck As String = String.Empty
        With oBankverbindung
            Dim sBankName As String = .sBankname
            If Not String.IsNullOrEmpty(sBankName) Then
                Dim sBankOrt As String = .sBankOrt
                sRueck = ErgaenzeBankOrt(sBankName, sBankOrt)
                If Not String.IsNullOrEmpty(sRueck) Then
                    Dim sIBAN As String = .sIBAN
                    Dim sBIC As String = .sBIC
                    If String.IsNullOrEmpty(sBIC) OrElse String.IsNullOrEmpty(sIBAN) Then
                        Dim sValue As String = .sBankleitzahl
                        If Not String.IsNullOrEmpty(sValue) Then
                            sRueck &= ", BLZ " & FormatiereBLZ(sValue).Trim()
                        End If
                        sValue = .sKontonummer
                        If Not String.IsNullOrEmpty(sValue) Then
                            sRueck &= ", Kto. " & sValue
                        End If
                    Else
                        sRueck &= ", BIC " & sBIC
                        sRueck &= "," & BE_Lib.FormatIBAN(sIBAN)
                    End If
                    Dim sKontoInhaber = .sKontoinhaber
                    If Not String.IsNullOrEmpty(sKontoInhaber) Then
                        sRueck &= ", Inhaber: " & sKontoInhaber
                    End If
                End If
            End If
        End With
        Return sRueck
    End Function
    Private Function GetAktenVarValueNeueStrukturAlt(ByVal sVarName As String, ByVal sAktenNr As String) As String
        Return Nothing
    End Function
    ''' <summary>
    ''' Reports an exception through the central error dialog, with the calling function and the
    ''' variable name as context. If that dialog itself throws, a plain message box with the same
    ''' details is shown instead.
    ''' </summary>
    Private Sub ZeigMirDenFehler(ByVal sAufrufer As String, ByVal myEx As Exception, ByVal sZusatz As String)
        Dim sKapitel As String = "talrevik.business.windowsdatamanager.dll"

        Try
            If Not String.IsNullOrEmpty(sZusatz) Then
                sKapitel &= vbCr & "(" & sZusatz & ")"
            End If
            Selvolio.Central.Ui.Dialogs.ErrorDialog.Show(sAufrufer, myEx, "Platzhalter ersetzen", sKapitel)
        Catch
            If Not String.IsNullOrEmpty(sZusatz) Then
                sZusatz = " bei Wert " & sZusatz
            Else
                sZusatz = String.Empty
            End If
            MsgBox("Fehler in Funktion " & sAufrufer & sZusatz & ":" & vbCr & myEx.Message, MsgBoxStyle.OkOnly, sKapitel)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves office-wide variables. AktDatum is today's date with two-digit day and month and a
    ''' four-digit year, separated by dots. All Kanzlei values come from address number 1, loaded on
    ''' the first such call and kept in Static locals for the rest of the process. bInit is set even
    ''' if the load returns nothing, so the lookup is never repeated.
    ''' </summary>
    Private Function GetWDMVarValue(ByVal sVarName As String) As String
        Dim sRueck As String = ""
        Static structAdr As Adresse
        Static bInit As Boolean

        If sVarName = "AktDatum" Then
            sRueck = Date.Now.ToString("dd.MM.yyyy")
        Else
            If Not bInit Then
                Dim roAdressen As New AdressenClass
                roAdressen.GetAdresse("1", structAdr, "", "", True, False)
                bInit = True
            End If

            ' When address 1 could not be read, every Kanzlei name, known or not, returns an empty
            ' string without a message.
            If structAdr IsNot Nothing Then
                Select Case sVarName
                    Case "Kanzlei.Name"
                        With structAdr
                            ' The name is the salutation (Adr1, else Code) and Nam joined by one
                            ' space, and Trim removes the leftover space when Nam is empty.
                            ' NameLang does the same with Vor_Nachname.
                            sRueck = IIf(Len(.Adr1) > 0, .Adr1, .Code).ToString
                            If Len(sRueck) > 0 Then sRueck &= " "
                            sRueck = Trim(sRueck & .Nam)
                        End With
                    Case "Kanzlei.NameLang"
                        With structAdr
                            sRueck = IIf(Len(.Adr1) > 0, .Adr1, .Code).ToString
                            If Len(sRueck) > 0 Then sRueck &= " "
                            sRueck = Trim(sRueck & .Vor_Nachname)
                        End With
                    Case "Kanzlei.Ort"
                        sRueck = structAdr.Ort
                    Case "Kanzlei.Strasse"
                        sRueck = structAdr.Stra
                    Case "Kanzlei.Telefon"
                        sRueck = structAdr.Tel
                    Case "Kanzlei.Fax"
                        sRueck = structAdr.fax
                    Case Else
                        MsgBox("Die Variable 'RAW$" & sVarName & "' wird vom Programm nicht unterstützt.", MsgBoxStyle.Critical)
                End Select
            End If

        End If

        Return sRueck
    End Function

    ''' <summary>
    ''' Renders a Boolean as J or N, the form used by every yes/no variable here.
    ''' </summary>
    Public Function ToBoolString(ByVal BoolValue As Boolean) As String
        Return IIf(BoolValue, "J", "N").ToString
    End Function

    ''' <summary>
    ''' Builds a postal address block. The first line is the salutation and full name, followed by
    ''' the address addition and the street, each on its own line when filled. An extra line break
    ''' comes next, and the last line holds postcode and place. The salutation is Adr1, or Code
    ''' unless the salutation key reads as 4, and a country code other than D is put before the
    ''' postcode with a hyphen. For example, Herrn, A B, street S 1, country AT, postcode 1010,
    ''' place O give the lines "Herrn A B", "S 1", an empty line and "AT-1010 O".
    ''' </summary>
    Public Function GetAdressLayout(ByVal Adr As Adresse) As String
        Dim sRueck As String = String.Empty
        If Adr IsNot Nothing Then
            With Adr
                If .Adr1.TrimStart().Length = 0 Then
                    If Val(.AnrSchl) <> 4 Then
                        sRueck &= .Code
                    End If
                Else
                    sRueck &= .Adr1
                End If
                If sRueck.Length > 0 Then
                    sRueck &= " "
                End If
                sRueck &= GetLine(.Vor_Nachname)
                sRueck &= GetLine(.Zus)
                sRueck &= GetLine(.Stra) & vbCrLf
                ' The country test ignores leading spaces and case, but the code is written out as
                ' stored.
                Dim sLKZ As String = .Alkz.TrimStart().ToUpper()
                If sLKZ <> String.Empty AndAlso sLKZ <> "D" Then
                    sRueck &= .Alkz & "-"
                End If
                sRueck &= .PLZ & " " & .OrtNam
            End With
        End If
        Return sRueck
    End Function

    ''' <summary>
    ''' Small factory that pairs a variable name with its picker description.
    ''' </summary>
    Private Function VarDesc(ByVal sName As String, ByVal sBeschreibung As String) As clsVarDesc
        Dim oVarDesc As New clsVarDesc
        oVarDesc.sName = sName
        oVarDesc.sBeschreibung = sBeschreibung
        Return oVarDesc
    End Function

    ''' <summary>
    ''' Returns the text followed by a line break, or an empty string for empty text, so empty
    ''' address parts leave no blank line.
    ''' </summary>
    Private Function GetLine(ByVal sText As String) As String
        Dim sRueck As String = String.Empty
        If Not String.IsNullOrEmpty(sText) Then
            sRueck = sText & vbCrLf
        End If
        Return sRueck
    End Function

    ''' <summary>
    ''' Fills the variable picker. It creates an Aktendaten tab for RAA$ names and a Sonstiges tab
    ''' for RAW$ names, then adds each entry to the tab matching its first four characters, in the
    ''' order InitWDMVars created them. Every entry InitWDMVars creates carries one of these two
    ''' prefixes.
    ''' </summary>
    Public Sub AddAktenVars(ByVal oWDMVars As galvolin.bu.wdm.ui.WDMVars)
        Dim oVar As clsVarDesc
        Dim lIndexAkte As Integer
        Dim lIndexSonstiges As Integer

        ' Builds the list on first use, as colWDMVars does.
        If mcolWDMVars Is Nothing Then InitWDMVars()
        With oWDMVars

            lIndexAkte = oWDMVars.AddTab("Aktendaten", False, "RAA$",
                                         "Bitte wählen Sie aus den Aktenvariablen diejenige aus, die Sie einfügen möchten.",
                                         False, False, True)

            lIndexSonstiges = oWDMVars.AddTab("Sonstiges", False, "RAW$",
                                              "Bitte wählen Sie aus den sonstigen Variablen diejenige aus, die Sie einfügen möchten.",
                                              False, False, False)

            For Each oVar In mcolWDMVars
                If Left(oVar.sName, 4) = "RAA$" Then
                    .AddVar(lIndexAkte, oVar.sName, oVar.sBeschreibung)
                ElseIf Left(oVar.sName, 4) = "RAW$" Then
                    .AddVar(lIndexSonstiges, oVar.sName, oVar.sBeschreibung)
                End If
            Next
        End With

    End Sub

End Module
