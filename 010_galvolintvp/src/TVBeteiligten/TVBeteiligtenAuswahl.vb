' Picks the participants of a case file (Akte) for a document and turns each into a
' clsTVBeteiligtendaten of $-placeholder texts, plus one clsTVAktenstammdaten of file-wide fields.
' ExecuteWerteEingabeAus takes one of two paths. It either loads the file and resolves an
' abbreviation through GibBeteiligtentypAusKuerzel and AktenDatenGebenTest, or it shows the
' frmBetWahlS dialog in AktenDatenGebenB. Both paths copy participants into
' arrBeteiligtenAktendaten with UebertrageBeteiligtendaten, read file data, then fill objects with
' LeseBeteiligtendaten into mcol_Beteiligte. Setter properties must be set before the call;
' results are read afterwards from Beteiligtencollection, Aktenstammdaten, BeteiligtenDatenArray
' and Fehlermeldung.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.pilotconfig
Imports galvolin.common.ramain
Imports galvolin.bu.wdm
Imports galvolin.arch
Imports galvolin.reporting

Namespace TVBeteiligten

    ''' <summary>
    ''' AktenDaten abrufen, Word DateiName ergänzen
    ''' </summary>
    Public Class TVBeteiligtenAuswahl

        Implements IDisposable

        ''' <summary>
        ''' Signature of OnCenterForm. Handlers receive either this instance or the dialog that
        ''' forwarded the request, together with the form that is about to be shown modally.
        ''' </summary>
        Public Delegate Sub CenterFormEventHandler(ByVal sender As Object, ByVal e As TVBeteiligtenAuswahl.CenterFormEventArgs)

        ''' <summary>
        ''' Raised just before each dialog opened here is shown: the participant-choice dialog, the
        ''' participant tree and the contact-person selection. CenterForm also relays the choice
        ''' dialog's own OnCenterDialog requests through this event.
        ''' </summary>
        Public Event OnCenterForm As CenterFormEventHandler

        ''' <summary>
        ''' Bit flags collected in mlSonderkuerzel by LiesAnzahlBeteiligter. A set bit means some
        ''' participant carries the literal mark R, A or B, so the bare one-letter abbreviation
        ''' keeps that meaning instead of being mapped to RSV, I1 or I2. The values are powers of
        ''' two so they can be ORed, e.g. R and B present gives 1 Or 4 = 5.
        ''' </summary>
        Private Enum Sonderkuerzel
            SK_RistR = 1
            SK_AistA = 2
            SK_BistB = 4
        End Enum

        ''' <summary>
        ''' Call mode kept in ml_Aufrufart. Normal makes the code read full register address data
        ''' for each participant, while other modes mostly copy address number and subject lines
        ''' only. AktenDatenGebenB reads Sonderform like Normal, and ExecuteWerteEingabeAus resets
        ''' it to Normal after that dialog path.
        ''' </summary>
        Public Enum TVAufrufart
            Normal = 0
            AdresseLang = 1
            AdresseKurz = 2
            Anschriftenform = 3
            Sonderform = 10
        End Enum

        ''' <summary>
        ''' Only stored and returned through the Aufrufer property; no code in this class branches
        ''' on it.
        ''' </summary>
        Public Enum TVAufrufer
            Aufrufer_Word = 0
            Aufrufer_KTV = 1
            Aufrufer_Sonstige = 2
            Aufrufer_Writer = 3
        End Enum

        ''' <summary>
        ''' Participant category produced from an abbreviation by GibBeteiligtentypAusKuerzel.
        ''' WandleTVBeteiligtenartInRABeteiligtenArt maps it to stm.RABeteiligtenArt. LeerAdresse,
        ''' which comes from ?, bypasses the file's participants and yields one blank placeholder
        ''' participant.
        ''' </summary>
        Public Enum TVBeteiligtentyp
            Auftraggeber_Beteiliger_Schuldner = 0
            Rechtsschutz = 1
            Gegner_Glaeubiger = 2
            Gegnerbevollmächtigter = 3
            Instanz = 4
            Korrespondenz = 5
            Alle = 10
            Ungueltig = -1
            LeerAdresse = 20
        End Enum
        ''' <summary>
        ''' Flag values tested with And in LeseBeteiligtendaten. OhneAnrede empties the salutation
        ''' $9; KeinVertreter stops following the representative chain and drops the stored contact
        ''' person. Both can be combined, e.g. 2 Or 4 = 6.
        ''' </summary>
        Public Enum eSonderlogikBK
            Normalzustand = 0
            OhneAnrede = 2
            KeinVertreter = 4
        End Enum
        ''' <summary>
        ''' Prefix put in front of subject line $11 of a legal-expenses insurer participant when
        ''' runtime setting RADat(39) contains no asterisk.
        ''' </summary>
        Private Const mksRechtsschutzZusatz As String = "Rechtsschutz- / Schadennummer"
        ''' <summary>
        ''' Upper bound of marrBetCount. Participant kinds above it, as well as zero or negative
        ''' kinds, are not counted.
        ''' </summary>
        Private Const mkiMaxValueRABeteiligtenArt As Integer = 35

        Private ml_Aufrufer As TVAufrufer
        Private ml_Aufrufart As TVAufrufart
        ''' <summary>
        ''' Dictation sign passed to ExecuteWerteEingabeAus. It becomes $8 of the file data, or ??
        ''' when empty.
        ''' </summary>
        Private ms_BenutzerDiktatzeichen As String
        ''' <summary>
        ''' Whether designations are swapped around their slash by NBdrehe. The dialog path
        ''' overwrites it with the dialog's own choice before the file data is read.
        ''' </summary>
        Private mb_AktenkurzbezeichnungDrehen As Boolean
        ''' <summary>
        ''' When set, subject lines $11, $12 and $18 of every participant come from the first client
        ''' (M1). The flag is switched off again when that client slot has no address.
        ''' </summary>
        Private mb_Mandantenbetreff As Boolean
        Private mo_Aktenstammdaten As clsTVAktenstammdaten
        ''' <summary>
        ''' Output collection, exposed as Beteiligtencollection. Each run adds the built objects
        ''' with the running number 1..n as second argument, and nothing here empties it between
        ''' calls.
        ''' </summary>
        Private mcol_Beteiligte As clsTVBeteiligtenCollection
        ''' <summary>
        ''' Non-zero makes LeseBeteiligtendaten re-read the final address with a different
        ''' GetAdresse argument set and apply the caller's contact preset. It is raised to 1
        ''' automatically whenever more than one address is chosen.
        ''' </summary>
        Private ml_GenerellPostfach As Integer
        ''' <summary>
        ''' Country code treated as domestic. LeseBeteiligtendaten replaces an empty value by D on
        ''' first use, and addresses with any other code get an upper-cased town part in $4a.
        ''' </summary>
        Private ms_FilterLaenderkuerzel As String = String.Empty
        ''' <summary>
        ''' Extra abbreviation remembered by GibBeteiligtentypAusKuerzel, e.g. I1, GB, ADRESSE or an
        ''' unknown abbreviation kept whole. AktenDatenGebenTest compares it with trimmed
        ''' sKennzeichen values. Only the constructor resets it to empty.
        ''' </summary>
        Private ms_ZusatzKuerzel As String = String.Empty
        ''' <summary>
        ''' Collected error texts, newest first and separated by CR, exposed through Fehlermeldung.
        ''' The constructor sets it to Nothing, which Len treats as empty.
        ''' </summary>
        Private gsGesammelteFehler As String = String.Empty
        ''' <summary>
        ''' Set through LeerePlatzhalterEntfernen. When True, LeereBKPlatzhalterEntfernen returns
        ''' True regardless of runtime setting 280.
        ''' </summary>
        Private mbLeerePhAusBKentfernen As Boolean
        ''' <summary>
        ''' Contact-person preset from the caller. A value above 0 and below 255 forces that contact
        ''' number, -1 means explicitly none, and 0 keeps the file's own choice. In general mailbox
        ''' mode any negative value means none.
        ''' </summary>
        Private ml_AnsprechpartnerIndex As Integer
        ''' <summary>
        ''' First client's subject lines, copied into every participant when mb_Mandantenbetreff is
        ''' set. The constructor sets all three to Nothing.
        ''' </summary>
        Private ms_Mandantenbetreff1 As String = String.Empty
        Private ms_Mandantenbetreff2 As String = String.Empty
        Private ms_Mandantenbetreff3 As String = String.Empty
        ''' <summary>
        ''' The index is the numeric RABeteiligtenArt. Element 0 is never written, and values
        ''' outside 1..35 are skipped. Elements 1 and 2 serve as client and opponent totals in
        ''' AktenDatenGebenTest.
        ''' </summary>
        Private marrBetCount(mkiMaxValueRABeteiligtenArt) As Integer ' Array zur Zählung der einzelnen Beteiligtenarten
        ''' <summary>
        ''' Set when the abbreviation was literally GBEV. Once set, a request for opposing counsel
        ''' no longer falls back to opponents when none are recorded.
        ''' </summary>
        Private mbExplizitGBEV As Boolean
        ''' <summary>
        ''' Makes LiesAnzahlBeteiligter count only once per instance. Nothing after the constructor
        ''' resets it, so later runs keep the counts and flags gathered first.
        ''' </summary>
        Private mbAnzahlGelesen As Boolean
        ''' <summary>
        ''' Combination of Sonderkuerzel bits; 0 means no participant carries R, A or B as a special
        ''' mark.
        ''' </summary>
        Private mlSonderkuerzel As Sonderkuerzel
        ''' <summary>
        ''' The file being processed. The constructor stores one, ExecuteWerteEingabeAus replaces it
        ''' (with the loaded file, an empty clsAkte, or the dialog's file), and its Finally block
        ''' sets it to Nothing. Methods that read it therefore only work inside such a call.
        ''' </summary>
        Private myZentralakte As galvolin.stm.clsAkte
        ''' <summary>
        ''' Number of addresses chosen during AktenDatenGebenTest. 0 means still unresolved, which
        ''' drives the fallback searches and the tree dialog.
        ''' </summary>
        Private glAnzGewaehlteAdressen As Integer

        ''' <summary>
        ''' Returns the list-mode data from the last confirmed choice dialog. It is Nothing until
        ''' AktenDatenGebenB receives an OK.
        ''' </summary>
        Public ReadOnly Property BeteiligtenDatenArray() As BeteiligtenStrukturen.BeteiligtenRSdata()
            Get
                Return arrBeteiligtenRS
            End Get
        End Property

        ' Für die Datenübergabe während des Zeichnens des Baumes.
        Private arrBeteiligtenAktendaten() As BeteiligtenStrukturen.TVBeteiligterZurAkte
        ''' <summary>
        ''' Filled from the dialog's BeteiligtenRS. In Normal mode with several addresses, elements
        ''' 1..n are completed with name, street, town, mail and fax.
        ''' </summary>
        Private arrBeteiligtenRS() As BeteiligtenStrukturen.BeteiligtenRSdata = Nothing

        ' Es wird noch die Beschreibung bei Sonderkürzeln benötigt
        Private gsWeitereBet As String = String.Empty

        ''' <summary>
        ''' INI path handed on to frmBetWahlS and frmMultiAuswahlf.
        ''' </summary>
        Private sIniFile As String = String.Empty
        Private sOwnInstanz As String = String.Empty
        Private sHilfe As String = String.Empty

        ' Xptrace
        Private oXPTrace As XPTrace
        ''' <summary>
        ''' Caller name given to the constructor; it is only written to the trace.
        ''' </summary>
        Private sAufrufer As String = String.Empty

        Public ReadOnly Property AktenbezeichnungDrehen() As Boolean
            Get
                Return mb_AktenkurzbezeichnungDrehen
            End Get
        End Property

        ''' <summary>
        ''' Resets the per-instance state, creates the trace object under the name clsBetAw and
        ''' stores file, INI path and help file. A help file of Nothing leaves sHilfe empty.
        ''' </summary>
        Public Sub New(ByVal oAkte As galvolin.stm.clsAkte, ByVal IniFile As String, ByVal sHilfedatei As String, Optional ByVal sAufrufInstanz As String = Nothing)
            Dim i As Integer
            ms_BenutzerDiktatzeichen = ""
            mb_AktenkurzbezeichnungDrehen = False
            ml_GenerellPostfach = 0
            mcol_Beteiligte = New clsTVBeteiligtenCollection
            gsGesammelteFehler = Nothing
            ms_Mandantenbetreff1 = Nothing
            ms_Mandantenbetreff2 = Nothing
            ms_Mandantenbetreff3 = Nothing
            ms_ZusatzKuerzel = String.Empty
            mbExplizitGBEV = False
            ' Element 0 is not touched because counting never writes there.
            For i = 1 To mkiMaxValueRABeteiligtenArt
                marrBetCount(i) = 0
            Next
            mbAnzahlGelesen = False
            mlSonderkuerzel = 0

            sIniFile = IniFile
            sOwnInstanz = "clsBetAw"
            If sAufrufInstanz IsNot Nothing Then
                sAufrufer = sAufrufInstanz
            End If
            ' The trace object must exist before any other method runs, as nearly every method
            ' checks its flags first.
            oXPTrace = New XPTrace(sOwnInstanz, XPtraceAssemblyDebug.STARTUP)
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                oXPTrace.Monitor("New", sAufrufer)
            End If
            ' Hilfedatei entgegennehmen
            If sHilfedatei IsNot Nothing Then sHilfe = sHilfedatei
            myZentralakte = oAkte
        End Sub

        ''' <summary>
        ''' True when the runtime reports conversion state K_SQL or parameter 69 is active. This
        ''' decides the sub-participant limit and whether VorauswahlAP_SQL preselects contact
        ''' persons.
        ''' </summary>
        Private Function SindAktenAufSQL() As Boolean
            ' aus Konvertierungswizard
            Return RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.K_SQL) Or Helper.AufParameterAktiv(69, 0)
        End Function
        ''' <summary>
        ''' Upper bound for sub-participant numbers: 99 with SQL storage, else 9.
        ''' AktenDatenGebenTest sizes its counting arrays and the comma list passed to the tree with
        ''' it.
        ''' </summary>
        Private Function GibMaximaleAnzahlUnterbeteiligte() As Integer
            ' gibt die maximale Anzahl der mög. Unterbeteiligten zu einem Beteiligten zurück
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                oXPTrace.Monitor("GibMaxAnzUnterbet")
            End If
            Dim iMax As Integer
            If SindAktenAufSQL() Then
                iMax = 99
            Else
                iMax = 9
            End If
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                oXPTrace.Monitor("GibMaxAnzUnterbet", "Ergebnis = " & iMax.ToString)
            End If
            Return iMax
        End Function

        ''' <summary>
        ''' Turns a correspondence abbreviation into a category and returns a numeric suffix through
        ''' vlBeteiligtenIndex. Special marks go to ms_ZusatzKuerzel. Examples: M2 gives the client
        ''' category with index 2; I3 gives Instanz with mark I3 and index 0; X5 stays X5 and gives
        ''' Alle with mark X5.
        ''' </summary>
        Private Function GibBeteiligtentypAusKuerzel(ByVal vsKuerzel As String, ByRef vlBeteiligtenIndex As Integer) As TVBeteiligtentyp

            Dim sIndex As String
            Dim oListe As clsBeteiligtenListe
            Dim lRet As TVBeteiligtentyp
            ' No abbreviation at all means the first client.
            If Len(vsKuerzel) = 0 Then
                vsKuerzel = "M1"
            ElseIf Len(vsKuerzel) = 1 Then ' Wenn Kürzel nur 1 Stelle hat!
                Select Case vsKuerzel
                    Case "A"
                        LiesAnzahlBeteiligter()
                        If (Not IstSonderkuerzelVorhanden(Sonderkuerzel.SK_AistA)) Then vsKuerzel = "I1"
                    Case "B"
                        LiesAnzahlBeteiligter()
                        If (Not IstSonderkuerzelVorhanden(Sonderkuerzel.SK_BistB)) Then vsKuerzel = "I2"
                    Case "I"
                        oListe = New clsBeteiligtenListe
                        oListe.sWeitereBeteiligteBeschreibungZuKuerzel = gsWeitereBet
                        If "I" = oListe.GibBeschreibungWeitereBeteiligte("I") Then vsKuerzel = "I1"
                        oListe = Nothing
                    Case "R"
                        LiesAnzahlBeteiligter()
                        If IstSonderkuerzelVorhanden(Sonderkuerzel.SK_RistR) = False Then vsKuerzel = "RSV"
                End Select
            End If
            ' Kürzel gegen Tabellenwerte prüfen
            Select Case vsKuerzel
                Case "FA", "GB", "HR", "I1", "I2", "I3", "I4"
                    ' Diese 7 Kürzel sind unter M-Adressen zu führende Firmenadr. mit spezieller Funktion
                    ms_ZusatzKuerzel = vsKuerzel
                    vsKuerzel = "I"
            End Select
            ' Two characters ending in a non-zero digit: the digit becomes the index. Only the
            ' letters M, G, g, I, R, k and i keep letter plus index. Any other letter keeps the
            ' digit in the abbreviation and resets the index, e.g. F1 stays F1. R2 becomes RSV
            ' with index 2, and G0 is left untouched.
            If Len(vsKuerzel) = 2 Then
                sIndex = Right$(vsKuerzel, 1)
                If IsNumeric(sIndex) = True Then
                    If sIndex <> "0" Then
                        vlBeteiligtenIndex = CInt(Val(sIndex))
                        vsKuerzel = Microsoft.VisualBasic.Left(vsKuerzel, 1)
                        If InStr("MGgIRki", vsKuerzel) = 0 Then
                            ' nur M1, G1, g1 usw. für Arbeiten mit Kürzel
                            vsKuerzel = vsKuerzel & sIndex
                            vlBeteiligtenIndex = 0
                        Else
                            ' Rx nicht anbieten
                            If vsKuerzel = "R" Then vsKuerzel = "RSV"
                        End If
                    End If
                End If
            ElseIf Len(vsKuerzel) = 3 Then
                ' Three characters ending in two digits: only k and i take the number as index,
                ' e.g. k12 gives Korrespondenz with index 12. Other letters keep the digits, e.g.
                ' M12 stays M12 and ends in Alle. RSV and GBEV have no numeric tail and pass
                ' through unchanged.
                sIndex = Right$(vsKuerzel, 2)
                If IsNumeric(sIndex) = True Then
                    If sIndex <> "00" Then
                        vlBeteiligtenIndex = CInt(Val(sIndex))
                        vsKuerzel = Microsoft.VisualBasic.Left(vsKuerzel, 1)
                        If InStr("ki", vsKuerzel) = 0 Then
                            ' nur k1, i1, k2, i2 usw. für Arbeiten mit Kürzel
                            vsKuerzel = vsKuerzel & sIndex
                            vlBeteiligtenIndex = 0
                        End If
                    End If
                End If
            End If
            ' Final classification of the reduced abbreviation; anything not listed lists all
            ' participants and keeps the abbreviation as a mark.
            Select Case vsKuerzel
                Case "M"
                    lRet = TVBeteiligtentyp.Auftraggeber_Beteiliger_Schuldner
                Case "g"
                    lRet = TVBeteiligtentyp.Gegner_Glaeubiger
                ' G and GBEV both mean opposing counsel. Only the four-letter form sets
                ' mbExplizitGBEV, which blocks the fallback to opponents.
                Case "G", "GBEV"
                    lRet = TVBeteiligtentyp.Gegnerbevollmächtigter
                    'Dazugefügt wegen Problem: 'G' zeigt Case 'GB.. und jetzt GBEV
                    If Len(vsKuerzel) = 4 Then
                        mbExplizitGBEV = True
                    End If
                Case "RSV"
                    lRet = TVBeteiligtentyp.Rechtsschutz
                Case "I"
                    If String.IsNullOrEmpty(ms_ZusatzKuerzel) = False Then
                        lRet = TVBeteiligtentyp.Instanz
                    Else
                        lRet = TVBeteiligtentyp.Alle
                        ms_ZusatzKuerzel = vsKuerzel
                    End If
                Case "i" 'egal ob Gericht oder nicht, alle Instanzen auflisten
                    lRet = TVBeteiligtentyp.Instanz
                Case "k"
                    lRet = TVBeteiligtentyp.Korrespondenz
                Case "?"
                    lRet = TVBeteiligtentyp.LeerAdresse
                ' Unknown abbreviations land here, including ADRESSE set by
                ' ExecuteWerteEingabeAus, and are later matched against participant marks.
                Case Else
                    lRet = TVBeteiligtentyp.Alle
                    ms_ZusatzKuerzel = vsKuerzel
            End Select
            Return lRet
        End Function

        ''' <summary>
        ''' When True, empty placeholders stay empty instead of being filled with ??, whatever
        ''' runtime setting 280 says.
        ''' </summary>
        Public WriteOnly Property LeerePlatzhalterEntfernen As Boolean
            Set(value As Boolean)
                mbLeerePhAusBKentfernen = value
            End Set
        End Property

        ''' <summary>
        ''' Domestic country code used by LeseBeteiligtendaten; addresses with another country code
        ''' get an upper-cased town part in $4a.
        ''' </summary>
        Public WriteOnly Property FilterLaenderkuerzel As String
            Set(value As String)
                ms_FilterLaenderkuerzel = value
            End Set
        End Property
        ''' <summary>
        ''' General mailbox preset (see ml_GenerellPostfach). It may be raised to 1 internally when
        ''' several addresses are chosen.
        ''' </summary>
        Public WriteOnly Property GenerellPostfach As Integer
            Set(value As Integer)
                ml_GenerellPostfach = value
            End Set
        End Property
        ''' <summary>
        ''' All errors collected over the instance's lifetime, newest first. ExecuteWerteEingabeAus
        ''' does not clear it.
        ''' </summary>
        Public ReadOnly Property Fehlermeldung As String
            Get
                Return gsGesammelteFehler
            End Get
        End Property

        ''' <summary>
        ''' Mode of the last ExecuteWerteEingabeAus call; after a Sonderform call on the dialog path
        ''' it reads Normal.
        ''' </summary>
        Public ReadOnly Property AufrufArt As TVAufrufart
            Get
                Return ml_Aufrufart
            End Get
        End Property
        Public Property Aufrufer As TVAufrufer
            Get
                Return ml_Aufrufer
            End Get
            Set(value As TVAufrufer)
                ml_Aufrufer = value
            End Set
        End Property

        ''' <summary>
        ''' Contact-person preset read by AktenDatenGebenTest and LeseBeteiligtendaten: a positive
        ''' value below 255 forces that contact, -1 means none, 0 keeps the file's choice.
        ''' </summary>
        Public Property AnsprechpartnerIndex As Integer
            Get
                Return ml_AnsprechpartnerIndex
            End Get
            Set(value As Integer)
                ml_AnsprechpartnerIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Collection that receives the built participant objects; it grows with every successful
        ''' call and is never emptied here.
        ''' </summary>
        Public ReadOnly Property Beteiligtencollection As clsTVBeteiligtenCollection
            Get
                Return mcol_Beteiligte
            End Get
        End Property

        ''' <summary>
        ''' File-wide placeholder data of the last run. It is Nothing after a cancelled or failed
        ''' selection in AktenDatenGebenTest.
        ''' </summary>
        Public ReadOnly Property Aktenstammdaten As clsTVAktenstammdaten
            Get
                Return mo_Aktenstammdaten
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' --- folgende Funktion liest die Anzahl der Beteiligten aus
        Private Sub LiesAnzahlBeteiligter()
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                oXPTrace.Monitor("LiesAnzahlBeteiligter")
            End If
            ' The body runs once per instance. It counts every participant with an address number
            ' by kind into marrBetCount and sets the R/A/B flags. Entries that are Nothing or have
            ' address 0 are skipped, so empty slots neither count nor set a flag.
            If mbAnzahlGelesen = False Then
                Dim oAB As stm.clsAktenbeteiligter
                Dim l As Integer
                Dim lBetArt As stm.RABeteiligtenArt
                Dim sKZ As String
                For l = 0 To myZentralakte.colAktenbeteiligte.Count - 1
                    oAB = myZentralakte.colAktenbeteiligte(l)
                    If oAB Is Nothing Then Continue For
                    If oAB.lAdressnummer = 0 Then Continue For
                    lBetArt = oAB.lBeteiligtenArt
                    ' Kinds outside 1..35 would fall outside the array and are left out of the
                    ' counts.
                    If lBetArt > 0 AndAlso lBetArt <= mkiMaxValueRABeteiligtenArt Then
                        marrBetCount(lBetArt) += 1
                    End If

                    ' Auszählen der Rechtschutz und Adresse Zähler
                    sKZ = Trim(oAB.sKennzeichen)
                    Select Case sKZ
                        Case "R"
                            ' An R mark on the insurer itself does not set the flag, so a bare R
                            ' still means RSV. With the flag set, R is instead matched as a mark
                            ' across all participants.
                            If oAB.lBeteiligtenArt <> stm.RABeteiligtenArt.RechtsschutzversichererBGverband Then ' Besteht bereits eine echte RSV Adresse?
                                If IstSonderkuerzelVorhanden(Sonderkuerzel.SK_RistR) = False Then mlSonderkuerzel = mlSonderkuerzel Or Sonderkuerzel.SK_RistR
                            End If
                        Case "A"
                            If IstSonderkuerzelVorhanden(Sonderkuerzel.SK_AistA) = False Then mlSonderkuerzel = mlSonderkuerzel Or Sonderkuerzel.SK_AistA
                        Case "B"
                            If IstSonderkuerzelVorhanden(Sonderkuerzel.SK_BistB) = False Then mlSonderkuerzel = mlSonderkuerzel Or Sonderkuerzel.SK_BistB
                    End Select
                Next l

                ' Set after the loop, so a participant list read later in the same instance is not
                ' counted again.
                mbAnzahlGelesen = True
            End If
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                oXPTrace.Monitor("LiesAnzahlBeteiligter")
            End If
        End Sub

        ''' <summary>
        ''' Entry point that returns how many participants were added, or 0 on cancel or error. With
        ''' a file number and a sSternMethode other than B or EB, the file is loaded and resolved
        ''' without the choice dialog. Otherwise the choice dialog picks file and participants and
        ''' returns the file number through vsAktennr. Errors go to Fehlermeldung.
        ''' </summary>
        Public Function ExecuteWerteEingabeAus( _
            ByRef vsAktennr As String, _
            ByVal vsKuerzel As String, _
            ByRef vlAdressNr As Integer, _
            ByVal vAufrufart As TVAufrufart, _
            ByVal vsDiktatzeichen As String, _
            ByVal sHelpfile As String, _
            Optional ByVal vbKurzbezDrehen As Boolean = False, _
            Optional ByVal vbMandantenbetreff As Boolean = False, _
            Optional ByVal sSternMethode As String = "", _
            Optional ByVal sBarcode As String = Nothing, _
            Optional ByVal oDialogAppearingHandler As galvolin.tvp.ui.frmBetWahlS.OnDialogAppearingEventHandler = Nothing, _
            Optional ByVal iBKNr As Integer = 1, _
            Optional ByVal sEingabeParams As String = Nothing, _
            Optional ByRef AP As String = Nothing _
            , Optional ByRef HTMLBriefkopfPfad As String = Nothing _
            , Optional ByVal Sonderlogik As eSonderlogikBK = eSonderlogikBK.Normalzustand _
            , Optional ByRef sGerichtskennzeichen As String = "" _
        ) As Integer

            Dim lTvbe As TVBeteiligtentyp
            Dim lBeteiligtenart As Integer
            Dim lAnzahl As Integer = 0
            Dim sAPIndex_Akte As String = String.Empty

            Try
                ms_BenutzerDiktatzeichen = vsDiktatzeichen
                ' EB also switches the dialog into HTML mode, and the chosen letterhead comes back
                ' through HTMLBriefkopfPfad.
                If (Not String.IsNullOrEmpty(vsAktennr)) AndAlso (Not sSternMethode = "B" AndAlso Not sSternMethode = "EB") Then
                    'Normaler Zustand
                    Dim errText As String

                    ' Parameter 20365 selects AktenLesenMitVertrauensstellung, whose own error
                    ' text is reported. The other reader uses clsAktenroutinen with
                    ' AktenDLL_KeinenDatensatzLock set and reports a fixed text when the file is
                    ' missing.
                    If Helper.AufParameterAktiv(20365, 0) Then
                        Dim c = New AktenLesenMitVertrauensstellung()
                        myZentralakte = c.GetAkte(vsAktennr)
                        errText = c.ErrorMessageText
                    Else
                        Dim oAkten As stm.clsAktenroutinen
                        oAkten = New stm.clsAktenroutinen()
                        oAkten.AktenDLL_KeinenDatensatzLock = True
                        myZentralakte = oAkten.getakte_net(vsAktennr, stm.clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)
                        oAkten = Nothing
                        errText = "Akte nicht angelegt!"
                    End If

                    ' A file without a file number counts as not found; errText is only used in
                    ' this case.
                    If myZentralakte Is Nothing OrElse String.IsNullOrEmpty(myZentralakte.sAktennummer) Then
                        If String.IsNullOrEmpty(errText) Then errText = "Unbenannter Fehler!"
                        MerkeFehler(errText)
                    Else
                        mb_AktenkurzbezeichnungDrehen = vbKurzbezDrehen
                        mb_Mandantenbetreff = vbMandantenbetreff
                        ml_Aufrufart = vAufrufart
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("ExecuteWerteEingabeAus", "AdrNr/Kuerzel:", vlAdressNr & "/" & vsKuerzel)
                        End If
                        Dim iStrOP As Integer
                        Dim ilAdrBet As Integer

                        ' Umstellung auf neuen Beteiligtenbaum benötigt auch alten rückwärtskompatiblen Modus
                        If vsKuerzel IsNot Nothing Then
                            ' Sub-participant form such as G(12): the two characters after (
                            ' become iStrOP and the abbreviation is cut before the parenthesis,
                            ' giving G and 12. M(3) gives M and 3.
                            If vsKuerzel.EndsWith(")") Then 'Beteiligtenart aus Index bei Unterbeteiligten herauslesen
                                Dim istrCP As Integer = InStr(vsKuerzel, "(")
                                If istrCP <> 0 Then
                                    iStrOP = CInt(Val(Mid(vsKuerzel, istrCP + 1, 2)))
                                    vsKuerzel = Microsoft.VisualBasic.Left(vsKuerzel, istrCP - 1)
                                End If
                            End If
                        End If

                        ' Leervorlage geht in die Adressnummer, mit Adressnummer ist das Kürzel nicht leer
                        If vlAdressNr > 0 AndAlso Len(vsKuerzel) = 0 Then
                            vsKuerzel = "ADRESSE"
                        End If
                        ' ADRESSE, set just above when only an address number is given, makes the
                        ' parser return Alle. AktenDatenGebenTest then accepts that address under
                        ' any kind.
                        lTvbe = GibBeteiligtentypAusKuerzel(vsKuerzel, ilAdrBet)
                        Select Case lTvbe
                            Case TVBeteiligtentyp.Ungueltig
                                MerkeFehler("Korrespondenzkürzel ungültig!")
                            Case TVBeteiligtentyp.LeerAdresse
                                lAnzahl = LeseDatenLeereAdresse()
                            Case Else
                                ' nun kann die Funktion aufgerufen werden
                                lBeteiligtenart = WandleTVBeteiligtenartInRABeteiligtenArt(lTvbe)
                                ' The parenthesised number travels as a negative index, which
                                ' AktenDatenGebenTest reads as the n-th match of the given
                                ' address; e.g. G(3) passes -3. A value of 1 is dropped because
                                ' the first match is taken anyway.
                                If iStrOP > 1 And ilAdrBet = 0 Then
                                    ilAdrBet = -1 * iStrOP
                                End If
                                lAnzahl = AktenDatenGebenTest(CType(lBeteiligtenart, galvolin.stm.RABeteiligtenArt), vlAdressNr, ilAdrBet, sHelpfile, oDialogAppearingHandler, AP, Sonderlogik)
                        End Select
                    End If
                Else
                    ' An empty clsAkte keeps myZentralakte from being Nothing until the dialog
                    ' supplies the chosen file.
                    HTMLBriefkopfPfad = String.Empty
                    myZentralakte = New stm.clsAkte()
                    mb_AktenkurzbezeichnungDrehen = vbKurzbezDrehen
                    mb_Mandantenbetreff = vbMandantenbetreff
                    ml_Aufrufart = vAufrufart
                    ' nun folgt die Auswahl der Aktenbeteiligten, es wird keine Akte im Baum markiert
                    lAnzahl = AktenDatenGebenB(vsAktennr, sHelpfile, sBarcode, oDialogAppearingHandler, iBKNr, sAPIndex_Akte, sEingabeParams, AP, sSternMethode = "EB", HTMLBriefkopfPfad, Sonderlogik, sGerichtskennzeichen)
                    ' Sonderform only applies to this dialog call, so AufrufArt reports Normal
                    ' afterwards.
                    If ml_Aufrufart = TVBeteiligtenAuswahl.TVAufrufart.Sonderform Then
                        ml_Aufrufart = TVBeteiligtenAuswahl.TVAufrufart.Normal
                    End If
                End If

            Catch ex As Exception
                ' Shows a message box and records the error; lAnzahl keeps whatever it held before
                ' the exception, normally 0.
                GenerateErrorBackground("WerteEingabeAus")
            Finally
                ' Releases the file after every call, success or not; the next call must set it
                ' again.
                myZentralakte = Nothing
            End Try

            Return lAnzahl
        End Function

        ''' <summary>
        ''' One-to-one category mapping; Instanz maps to Korrespondenzanwälte, the kind
        ''' UebertrageBeteiligtendaten marks as court. An unlisted value returns the enum's zero
        ''' value.
        ''' </summary>
        Private Function WandleTVBeteiligtenartInRABeteiligtenArt(ByVal vBeteiligtenart As TVBeteiligtentyp) As stm.RABeteiligtenArt
            ' hier kann nur ein Rückgabewert zurückgegeben werden
            Dim lBeteiligtenart As galvolin.stm.RABeteiligtenArt
            Select Case vBeteiligtenart
                Case TVBeteiligtentyp.Auftraggeber_Beteiliger_Schuldner
                    lBeteiligtenart = stm.RABeteiligtenArt.Auftraggeber_Beteiliger_Schuldner
                Case TVBeteiligtentyp.Rechtsschutz
                    lBeteiligtenart = stm.RABeteiligtenArt.RechtsschutzversichererBGverband
                Case TVBeteiligtentyp.Gegner_Glaeubiger
                    lBeteiligtenart = stm.RABeteiligtenArt.Gegner_Glaeubiger
                Case TVBeteiligtentyp.Gegnerbevollmächtigter
                    lBeteiligtenart = stm.RABeteiligtenArt.Gegnerbevollmächtigter
                Case TVBeteiligtentyp.Instanz
                    lBeteiligtenart = stm.RABeteiligtenArt.Korrespondenzanwälte
                Case TVBeteiligtentyp.Korrespondenz
                    lBeteiligtenart = stm.RABeteiligtenArt.Korrespondenzbeteiligter
                Case TVBeteiligtentyp.Alle
                    lBeteiligtenart = stm.RABeteiligtenArt.allAktenbeteiligten
            End Select
            Return lBeteiligtenart
        End Function

        ''' <summary>
        ''' Builds one placeholder participant for the ? abbreviation. File data is still read, most
        ''' address fields show ??, and the salutation is the fixed 'Sehr geehrte??'. Returns 1, or
        ''' 0 when an exception occurs; the object is added with number 1.
        ''' </summary>
        Private Function LeseDatenLeereAdresse() As Integer
            Dim lAnzahl As Integer = 0

            Try
                mo_Aktenstammdaten = New clsTVAktenstammdaten
                LeseAktenstammdaten(mo_Aktenstammdaten, ms_BenutzerDiktatzeichen, mb_AktenkurzbezeichnungDrehen)
                Dim oBE As clsTVBeteiligtendaten

                'Beteiligtenobjekt mit Platzhalter füllen
                oBE = New clsTVBeteiligtendaten
                oBE.lAdressnummer = 0
                oBE.sBeteiligtenKuerzel = Nothing
                oBE.sFunktion = "N.N."
                oBE.bGericht = False
                oBE.lAktenInfoStatusWert = 0
                oBE.sDollar1 = "??"
                oBE.sDollar2 = "??"
                oBE.sDollar5 = "??"
                oBE.sDollar3 = "??"
                oBE.sDollar4 = "??"
                oBE.sDollar4a = "??"
                oBE.sDollar4b = Nothing

                oBE.sDollar9 = "Sehr geehrte??"
                oBE.sDollar10 = mo_Aktenstammdaten.sDollar10
                oBE.sDollar10s = mo_Aktenstammdaten.sDollar10s
                oBE.sDollar10q = mo_Aktenstammdaten.sDollar10q
                oBE.sDollar11 = "??"
                oBE.sDollar12 = Nothing
                oBE.sDollar13 = Nothing
                oBE.sDollar14 = Nothing
                oBE.sDollar15 = Nothing
                oBE.sDollar16 = Nothing
                oBE.sDollar17 = Nothing
                oBE.sDollar18 = Nothing
                oBE.sDollar20 = Nothing
                oBE.sDollar26 = Nothing
                oBE.sDollarFRaute = Nothing
                oBE.sDollarMRaute = Nothing
                oBE.sDollarLK = Nothing
                oBE.lAnsprechpartnerIndex = 0
                mcol_Beteiligte.Add(oBE, 1)
                oBE = Nothing

                lAnzahl = 1
            Catch ex As Exception
                GenerateErrorBackground("LeseDatenLeereAdresse")
            End Try
            Return lAnzahl
        End Function
        ''' <summary>
        ''' Creates fresh file data through LeseAktenstammdaten. It then repeats the ?? filling for
        ''' $19, $19k, $22, $25, $7 and $8 unless empty placeholders are removed. Errors only show a
        ''' message box and are not added to Fehlermeldung.
        ''' </summary>
        Private Sub AktenstammdatenLesen()
            Try
                mo_Aktenstammdaten = New clsTVAktenstammdaten
                LeseAktenstammdaten(mo_Aktenstammdaten, ms_BenutzerDiktatzeichen, mb_AktenkurzbezeichnungDrehen)
                If Not LeereBKPlatzhalterEntfernen() Then
                    With mo_Aktenstammdaten
                        If Len(.sDollar19) = 0 Then .sDollar19 = "??"
                        If Len(.sDollar19k) = 0 Then .sDollar19k = "??"
                        If Len(.sDollar22) = 0 Then .sDollar22 = "??"
                        If Len(.sDollar25) = 0 Then .sDollar25 = "??"
                        ' Wenn kein Datum, dann eintragen, sonst kommt im letzten Feld immer ?? und nicht das Tagesdatum
                        If Len(.sDollar7) = 0 Then .sDollar7 = "??"
                        If Len(.sDollar8) = 0 Then .sDollar8 = "??"
                    End With
                End If
            Catch ex As Exception
                MsgBox("AktenstammdatenLesen" & vbCr & Err.Description, MsgBoxStyle.Critical)
            End Try
        End Sub

        ''' <summary>
        ''' Dialog path. frmBetWahlS lets the user choose file and participants, and the same
        ''' placeholder objects as in AktenDatenGebenTest are then built. Returns the dialog's
        ''' address count, or 0 on cancel. The file number passed in is preselected and the chosen
        ''' one comes back through sAktenNr; in HTML mode the letterhead comes back through HtmlBK.
        ''' </summary>
        <STAThread()>
        Private Function AktenDatenGebenB( _
            ByRef sAktenNr As String, _
            ByVal sHelpfile As String, _
            Optional ByVal sBarcode As String = Nothing _
            , Optional ByVal oDialogAppearing As galvolin.tvp.ui.frmBetWahlS.OnDialogAppearingEventHandler = Nothing _
            , Optional ByVal iBKNr As Integer = 1 _
            , Optional ByRef sGewählteAdressen As String = Nothing _
            , Optional ByVal sEingabeParams As String = Nothing _
            , Optional ByRef AP As String = Nothing _
            , Optional ByVal HTMLMode As Boolean = False _
            , Optional ByRef HtmlBK As String = Nothing _
            , Optional ByVal SonderlogikBK As eSonderlogikBK = eSonderlogikBK.Normalzustand _
            , Optional ByRef sGerichtskennzeichen As String = "" _
        ) As Integer
            Dim i As Integer
            Dim iVert As Integer

            Try
                If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                    oXPTrace.Monitor("AktenDatenGebenB", ml_Aufrufart.ToString)
                End If
                ' bei Aufruf des Dialoges wird nun lAnzahlAdressen auf 0 gesetzt
                AktenDatenGebenB = 0
                ' Element 0 stays unused; participant arrays here are 1-based.
                ReDim arrBeteiligtenAktendaten(0)

                Dim oDialog As New galvolin.tvp.ui.frmBetWahlS(sEingabeParams, sIniFile, sHilfe, ml_Aufrufart, oDialogAppearing, HTMLMode)
                ' Relays the dialog's own centering requests through OnCenterForm; the handler is
                ' removed again during cleanup below.
                AddHandler oDialog.OnCenterDialog, AddressOf CenterForm
                RaiseEvent OnCenterForm(Me, New TVBeteiligtenAuswahl.CenterFormEventArgs(oDialog))

                ' A caller callback may change caption and icon. Only non-Nothing values are
                ' applied, and only when the callback set Changed.
                If oDialogAppearing IsNot Nothing Then
                    Dim args As New galvolin.tvp.ui.frmBetWahlS.DialogAppearingEventArgs(oDialog.Text, oDialog.Icon)
                    oDialogAppearing(oDialog, args)

                    If args.Changed Then
                        If args.DialogIcon IsNot Nothing Then
                            oDialog.Icon = args.DialogIcon
                        End If
                        If args.DialogText IsNot Nothing Then
                            oDialog.Text = args.DialogText
                        End If
                    End If
                End If

                If sAktenNr <> String.Empty Then
                    oDialog.SetAktenNummer(sAktenNr)
                End If

                If sBarcode IsNot Nothing Then
                    oDialog.Barcode = sBarcode
                End If
                oDialog.BKNr = iBKNr.ToString

                ' Everything below runs only on OK; on cancel the result stays 0 and only the
                ' cleanup runs.
                If oDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If HTMLMode = True Then HtmlBK = oDialog.EBriefBK
                    myZentralakte = oDialog.Akte
                    AktenDatenGebenB = oDialog.AnzahlAdressen
                    arrBeteiligtenAktendaten = oDialog.BeteiligtenAktendaten
                    arrBeteiligtenRS = oDialog.BeteiligtenRS
                    sAktenNr = oDialog.AktenNummer
                    ' An OK with zero addresses leaves file data and collection untouched.
                    If AktenDatenGebenB <> 0 Then
                        mb_AktenkurzbezeichnungDrehen = oDialog.AktenbezeichnungDrehen
                        ' File data has to be read after myZentralakte was replaced by the
                        ' dialog's file.
                        AktenstammdatenLesen()

                        ' Es folgt das Setzen der letzten Aktennummer, hier, weil nun die Aktennummer
                        ' feststeht, unabh. davon, ob der Beteiligte klar identifiziert werden konnte
                        ' oder noch eine Entscheidung nötig war.
                        SetzeLetzteAktenNr(mo_Aktenstammdaten.sDollar25)
                        ' Wenn eine Briefkopfnummer angeklickt ist, diese verwenden
                        If oDialog.BKNr.Length <> 0 Then mo_Aktenstammdaten.sBriefkopf = oDialog.BKNr

                        ' List mode, used only in Normal mode with several addresses and RS data.
                        ' The RS entries are completed with register data, no placeholder objects
                        ' are built, and mcol_Beteiligte stays unchanged.
                        If ml_Aufrufart = TVAufrufart.Normal AndAlso AktenDatenGebenB > 1 AndAlso arrBeteiligtenRS IsNot Nothing Then
                            ' alle Adressstrukturen auffüllen
                            Dim cSTMAdr As New galvolin.stm.AdressenClass
                            For i = 1 To AktenDatenGebenB
                                LiesAdressdatenFuerBeteiligtenRS(arrBeteiligtenRS(i), cSTMAdr)
                            Next
                        Else
                            ' Sized count+1 so indexes 1..n line up with arrBeteiligtenAktendaten.
                            Dim oBE(AktenDatenGebenB) As clsTVBeteiligtendaten ' Beteiligtenobjekt zuweisen
                            ' Takes the subject lines from the first client; without a client
                            ' address the option is switched off and each participant keeps its
                            ' own lines.
                            If mb_Mandantenbetreff Then
                                Dim ordAkBeM1 = myZentralakte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.Auftraggeber_Beteiliger_Schuldner, 1)
                                If ordAkBeM1 IsNot Nothing AndAlso ordAkBeM1.lAdressnummer <> 0 Then
                                    ms_Mandantenbetreff1 = ordAkBeM1.sBetreffzeile1
                                    ms_Mandantenbetreff2 = ordAkBeM1.sBetreffzeile2
                                    ms_Mandantenbetreff3 = ordAkBeM1.sBetreffzeile3
                                Else
                                    mb_Mandantenbetreff = False
                                End If
                            End If
                            For i = 1 To AktenDatenGebenB 'alle markierten Adressen
                                oBE(i) = New clsTVBeteiligtendaten
                                ' Modes other than Normal and Sonderform only copy address,
                                ' representative number and subject lines. sGerichtskennzeichen
                                ' ends up holding the first subject line of the last participant
                                ' copied.
                                If ml_Aufrufart <> TVAufrufart.Normal AndAlso ml_Aufrufart <> TVBeteiligtenAuswahl.TVAufrufart.Sonderform Then
                                    oBE(i).lAdressnummer = arrBeteiligtenAktendaten(i).lAdressNr
                                    oBE(i).lVertreterAdrNr = arrBeteiligtenAktendaten(i).lAdressNrVertreter
                                    oBE(i).sDollar11 = arrBeteiligtenAktendaten(i).sBetreff1
                                    oBE(i).sDollar12 = arrBeteiligtenAktendaten(i).sBetreff2
                                    oBE(i).sDollar18 = arrBeteiligtenAktendaten(i).sBetreff3
                                    sGerichtskennzeichen = arrBeteiligtenAktendaten(i).sBetreff1
                                Else
                                    ' Several chosen addresses force general mailbox mode for all
                                    ' of them.
                                    If AktenDatenGebenB > 1 Then ml_GenerellPostfach = 1
                                    If LeseBeteiligtendaten(oBE(i), arrBeteiligtenAktendaten(i), ml_GenerellPostfach, sHelpfile, oDialogAppearing, SonderlogikBK) Then ' Beteiligtendaten lesen

                                        ' AP receives the contact index list of the participant
                                        ' read last.
                                        AP = arrBeteiligtenAktendaten(i).sAnsprechpartnerIndexe

                                        ' Aktenstammdaten werden mit Text des 1. Gerichtes gefüllt
                                        oBE(i).sDollar10 = mo_Aktenstammdaten.sDollar10
                                        oBE(i).sDollar10s = mo_Aktenstammdaten.sDollar10s
                                        oBE(i).sDollar10q = mo_Aktenstammdaten.sDollar10q

                                        ' Court handling. Unless setting 189 contains D, 'In
                                        ' Sachen' plus an RTF paragraph mark is put before $10,
                                        ' and before $10s when no subject line starts with *.
                                        ' Unless setting 18 contains g, dashes are added: $11 '1 O
                                        ' 5' becomes '- 1 O 5 -', or $12 when $11 starts with *.
                                        If arrBeteiligtenAktendaten(i).bGericht Then
                                            sGerichtskennzeichen = arrBeteiligtenAktendaten(i).sBetreff1
                                            oBE(i).bGericht = True
                                            If GE_InSachen() Then
                                                If Len(oBE(i).sDollar10) <> 0 Then oBE(i).sDollar10 = "In Sachen\par " & oBE(i).sDollar10
                                                If Len(oBE(i).sDollar10s) <> 0 AndAlso Not (oBE(i).sDollar11.StartsWith("*") Or oBE(i).sDollar12.StartsWith("*")) Then oBE(i).sDollar10s = "In Sachen\par " & oBE(i).sDollar10s
                                                If GE_Spiegelstriche() AndAlso Len(oBE(i).sDollar11) <> 0 Then
                                                    If Left(oBE(i).sDollar11, 1) = "*" Then
                                                        If Len(oBE(i).sDollar12) <> 0 Then oBE(i).sDollar12 = "- " & oBE(i).sDollar12 & " -"
                                                    Else
                                                        oBE(i).sDollar11 = "- " & oBE(i).sDollar11 & " -"
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If Not LeereBKPlatzhalterEntfernen() Then
                                            If Len(oBE(i).sDollar10) = 0 Then oBE(i).sDollar10 = "??"
                                            If Len(oBE(i).sDollar10s) = 0 Then oBE(i).sDollar10s = "??"
                                            If Len(oBE(i).sDollar10q) = 0 Then oBE(i).sDollar10q = "??"
                                            If Len(oBE(i).sDollar11) = 0 Then oBE(i).sDollar11 = "??"
                                            If Not LeereBetreffzeilenLoeschen() Then
                                                If Len(oBE(i).sDollar12) = 0 Then oBE(i).sDollar12 = "??"
                                                If Len(oBE(i).sDollar18) = 0 Then oBE(i).sDollar18 = "??"
                                            End If
                                        End If
                                        ' Legal-expenses insurers in non-notary files get a prefix
                                        ' on $11. Without * in setting 39 it is the fixed
                                        ' mksRechtsschutzZusatz; with * it is the text after the *
                                        ' in the setting's ANSI form.
                                        If arrBeteiligtenAktendaten(i).bIstRSV AndAlso Not myZentralakte.bNotarAkte Then
                                            ' Beteiligter ist Rechtsschutz
                                            iVert = InStr(RARuntime.Instance.RADat(39), "*")
                                            If iVert = 0 Then
                                                oBE(i).sDollar11 = Trim(mksRechtsschutzZusatz & " " & oBE(i).sDollar11)
                                            Else
                                                oBE(i).sDollar11 = Trim(Mid(RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(39)), iVert + 1) & " " & oBE(i).sDollar11)
                                            End If
                                        End If
                                    End If
                                End If
                            Next i
                            ' Added only after all objects were built, in selection order, with
                            ' the running number i.
                            For i = 1 To AktenDatenGebenB 'alle markierten Adressen
                                mcol_Beteiligte.Add(oBE(i), i)
                            Next i
                        End If
                    End If
                End If

                ' Cleanup on both OK and cancel: close the dialog, unhook both handlers and
                ' dispose it.
                If oDialog IsNot Nothing Then
                    oDialog.Close()
                    RemoveHandler oDialog.OnCenterDialog, AddressOf CenterForm
                    If oDialogAppearing IsNot Nothing Then RemoveHandler oDialog.OnDialogAppearing, oDialogAppearing
                    oDialog.Dispose()
                    oDialog = Nothing
                End If

            Catch Ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.ErrOccured) Then
                    oXPTrace.Monitor("AktenDatenGebenB", "Fehler", Ex.Message)
                End If
                ' Errors are only recorded, not shown. The count assigned so far is still
                ' returned.
                MerkeFehler(Err.Description)
            End Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                oXPTrace.Monitor("AktenDatenGebenB", "Anz: " & AktenDatenGebenB.ToString)
            End If
        End Function

        ''' <summary>
        ''' Completes one list entry from the register: name, street and town always, mail and fax
        ''' only where the entry has none. An address without a number leaves the entry as it is.
        ''' Errors show a message box, and the caller goes on with the next entry.
        ''' </summary>
        Private Sub LiesAdressdatenFuerBeteiligtenRS(ByRef oTVBet As BeteiligtenStrukturen.BeteiligtenRSdata, ByRef Adressen As galvolin.stm.AdressenClass)
            Dim oAdr As galvolin.stm.Adresse = Nothing

            Try
                Adressen.GetAdresse(oTVBet.iAdressNr.ToString, oAdr, "", "", Not RARuntime.Instance.RADat(173).Contains("K"), True)
                If oAdr IsNot Nothing AndAlso Not String.IsNullOrEmpty(oAdr.Nr) Then
                    oTVBet.sAdresseName = oAdr.Vor_Nachname
                    oTVBet.sAdresseStrasse = oAdr.Stra
                    oTVBet.sAdressePLZundOrt = oAdr.Ort
                    If String.IsNullOrEmpty(oTVBet.sMail) Then oTVBet.sMail = oAdr.MAIL
                    If String.IsNullOrEmpty(oTVBet.sFax) Then oTVBet.sFax = oAdr.fax
                End If
            Catch ex As Exception
                MsgBox(ex.Message, vbOKOnly + vbOKOnly, "LiesAdressdatenFuerBeteiligtenRS")
            End Try

        End Sub

        ''' <summary>
        ''' Wraps the dialog's event argument into this class's CenterFormEventArgs and re-raises
        ''' it, keeping the dialog as sender.
        ''' </summary>
        Private Sub CenterForm(ByVal sender As Object, ByVal e As galvolin.tvp.CenterFormEventArgs)
            RaiseEvent OnCenterForm(sender, New TVBeteiligtenAuswahl.CenterFormEventArgs(e.Dialog))
        End Sub

        ''' <summary>
        ''' The 'In Sachen' prefix for courts is on unless runtime setting 189 contains D.
        ''' </summary>
        Private Function GE_InSachen() As Boolean
            Return Not RARuntime.Instance.RADat(189).Contains("D")
        End Function
        ''' <summary>
        ''' Dashes around a court's file reference are on unless runtime setting 18 contains g.
        ''' </summary>
        Private Function GE_Spiegelstriche() As Boolean
            Return Not RARuntime.Instance.RADat(18).Contains("g")
        End Function

        ''' <summary>
        ''' Dialog-free resolution. It first matches the given address number, then a mark or
        ''' sub-participant number. Failing those, the kind counts decide whether one, none or
        ''' several participants qualify, and several open the tree dialog. Chosen participants are
        ''' copied by UebertrageBeteiligtendaten, then filled and added to mcol_Beteiligte. Returns
        ''' the number added, or 0 on cancel or when nothing fits.
        ''' </summary>
        Private Function AktenDatenGebenTest(ByVal vRABeteiligtenart As stm.RABeteiligtenArt, ByRef vlAdresse As Integer, ByVal vlBeteiligtenIndex As Integer, ByVal sHelpfile As String _
            , Optional ByVal oDialogAppearing As galvolin.tvp.ui.frmBetWahlS.OnDialogAppearingEventHandler = Nothing _
            , Optional ByRef AP As String = Nothing _
            , Optional ByVal SonderlogikBK As eSonderlogikBK = eSonderlogikBK.Normalzustand _
        ) As Integer
            ' Funktion nimmt die einzelnen Beteiligten auf.

            'Mit vlAdresse wird der definierte Beteiligte ausgewählt, vlBeteiligtenIndex zählt
            'innerhalb des Beteiligtentyps die vorhandenen Exemplare herunter.
            'Bei vlAdresse > 0 wird das vlBeteiligtenIndex ignoriert

            Dim lBeteiligtenart As Integer
            ' Reused for several meanings: a collection size during the scans, then the candidate
            ' count, where -1 means the requested participant does not exist and 0 means none was
            ' found.
            Dim lSndex As Integer
            Dim lZaehler As Integer
            Dim bEndeZkNotFound As Boolean
            Dim lReturn As Integer = 0
            Dim lAnzahl As Integer = 0
            Dim lBetReihUnterbeteiligter As Integer
            Dim iVert As Integer
            Dim iAdrArt As Integer
            Dim iBetart As stm.ui.XPABTree.eBeteiligtenArten
            Dim ioAkBe As galvolin.stm.clsAktenbeteiligter = Nothing
            Dim ordAkBe As galvolin.stm.clsAktenbeteiligter = Nothing
            Dim oTestBet As galvolin.stm.clsAktenbeteiligter = Nothing
            Dim ioBeteiligterZurAkte As galvolin.stm.clsAktenbeteiligter = Nothing
            Dim ordVAkBe As galvolin.stm.clsAktenbeteiligter = Nothing

            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                oXPTrace.Monitor("AktenDatenGeben", "Art/AdrNr/Index:", CStr(vRABeteiligtenart) & "/" & vlAdresse & "/" & vlBeteiligtenIndex)
            End If
            ' Starts at -1 because the While loops increment before reading the 0-based
            ' collection.
            Dim lIndex As Integer = -1
            Dim giAnzUnterbetMandanten As Integer
            Dim giAnzUnterbetGegner As Integer
            Dim ginMaxPossibleUnterbeteiligte As Integer = GibMaximaleAnzahlUnterbeteiligte()
            ' Beteiligtenarrays
            Dim ioBetMand(ginMaxPossibleUnterbeteiligte) As Integer 'MP
            Dim ioBetGegn(ginMaxPossibleUnterbeteiligte) As Integer 'GG

            LiesAnzahlBeteiligter() ' einmal die Beteiligtenanzahl lesen
            ' Client (kind 1) and opponent (kind 2) totals, passed as vlAnzM and vlAnzG when
            ' status texts are built.
            giAnzUnterbetMandanten = marrBetCount(1)
            giAnzUnterbetGegner = marrBetCount(2)

            glAnzGewaehlteAdressen = 0

            ' hier wird eine Adresse gesucht
            If vlBeteiligtenIndex < 0 Then
                ' A negative index requests the n-th occurrence of the given address. It moves to
                ' lReturn and the index is cleared so the address scan below runs.
                lReturn = Math.Abs(vlBeteiligtenIndex)
                vlBeteiligtenIndex = 0
            End If

            ' Scans all participants carrying this address number. Matches that fit kind or mark
            ' are counted in lZaehler. The first non-fitting match is kept as fallback until a
            ' fitting one replaces it. With lReturn set, the lReturn-th fitting match ends the
            ' scan. Example: address on M1, M2, M3 with lReturn 2: M1 gives count 1, M2 reaches 2
            ' and is taken.
            If vlAdresse > 0 And vlBeteiligtenIndex = 0 Then
                ' ein bestimmter, spezifizierter Beteiligter
                lSndex = myZentralakte.colAktenbeteiligte.Count
                Dim i As Integer
                For i = 0 To myZentralakte.colAktenbeteiligte.Count - 1
                    oTestBet = myZentralakte.colAktenbeteiligte(i)
                    If oTestBet Is Nothing Then
                        Continue For
                    End If
                    If oTestBet.lAdressnummer = vlAdresse Then
                        Dim isOK As Boolean = False
                        ' Ist eine Adresse mit Kürzel spezifiziert?
                        If Not String.IsNullOrEmpty(ms_ZusatzKuerzel) Then
                            ' ADRESSE accepts the address under any kind. For courts the mark must
                            ' match as well, with Alle only the mark decides, and any other kind
                            ' is accepted.
                            If ms_ZusatzKuerzel = "ADRESSE" Then
                                isOK = True
                            ElseIf vRABeteiligtenart = stm.RABeteiligtenArt.Korrespondenzanwälte Then
                                If oTestBet.lBeteiligtenArt = stm.RABeteiligtenArt.Korrespondenzanwälte Then
                                    If Trim(oTestBet.sKennzeichen) = ms_ZusatzKuerzel Then
                                        ' Das ist die richtige Adresse zum Kürzel
                                        isOK = True
                                    End If
                                End If
                            ElseIf vRABeteiligtenart = stm.RABeteiligtenArt.allAktenbeteiligten Then
                                isOK = (Trim(oTestBet.sKennzeichen) = ms_ZusatzKuerzel)
                            Else
                                isOK = True
                            End If
                        Else
                            ' Hier wird die übergebene Adresse bearbeitet
                            If vRABeteiligtenart = stm.RABeteiligtenArt.Gegnerbevollmächtigter Then
                                ' Das ist der etwas unangenehme Sonderbereich
                                isOK = Not mbExplizitGBEV And oTestBet.lBeteiligtenArt = stm.RABeteiligtenArt.Gegner_Glaeubiger Or oTestBet.lBeteiligtenArt = stm.RABeteiligtenArt.Gegnerbevollmächtigter
                            Else
                                ' das ist der einfache Fall eines spezifizierten Beteiligtentyps
                                isOK = (oTestBet.lBeteiligtenArt = vRABeteiligtenart)
                            End If
                        End If
                        If isOK Or (lZaehler = 0) Then
                            If Not isOK Then
                                ' Merken der ersten Adresse zum erwünschten Typ
                                lZaehler = 1
                                ' Merken, dass noch keine Adresse mit Kürzel gefunden wurde
                                bEndeZkNotFound = True
                                ioAkBe = oTestBet
                            Else
                                If bEndeZkNotFound Then
                                    ' Ist die erste Adresse mit Zusatzkuerzel
                                    bEndeZkNotFound = False
                                    ioAkBe = oTestBet
                                Else
                                    ' Zähle auf
                                    If lZaehler = 0 Then ioAkBe = oTestBet
                                    lZaehler += 1
                                End If
                                If lReturn <> 0 Then
                                    ' hier wird noch der Index abgefragt
                                    If lZaehler = lReturn Then
                                        ioAkBe = oTestBet
                                        lZaehler = 1
                                        If oXPTrace.RADebugFlag() Then
                                            oXPTrace.Monitor("AktenDatenGeben", "Index gefunden")
                                        End If
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ' One slot for the single result; element 0 unused.
                ReDim arrBeteiligtenAktendaten(1)
                ' No participant carries this address, but it is still taken as a single entry
                ' with status N.N. and empty subject lines.
                If lZaehler = 0 Then
                    ' den gesuchten Beteiligten als N.N. übernehmen
                    With arrBeteiligtenAktendaten(1)
                        .lAdressNr = vlAdresse
                        .lAnsprechpartnerIndex = 0
                        .sBetreff1 = Nothing
                        .sBetreff2 = Nothing
                        .sBetreff3 = Nothing
                        .sRechtschutzbetreff = Nothing
                        .sZusatzkuerzel = Nothing
                        .sStatus = "N.N."
                        .bGericht = False
                        .bIstRSV = False
                        .lAktenInfo = 0
                    End With
                    glAnzGewaehlteAdressen = 1
                    ' Bei N.N. sollten die Mandantenbetreffzeilen gezogen werden
                    mb_Mandantenbetreff = True
                Else
                    'Es wurde eine Adresse gefunden -> Betreffzeilen ziehen!
                    If lZaehler > 1 Then
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("AktenDatenGeben", "Anzahl gefunden: " & lZaehler)
                        End If
                        lZaehler = 1
                    End If
                    UebertrageBeteiligtendaten(arrBeteiligtenAktendaten(1), ioAkBe, 0, giAnzUnterbetMandanten, giAnzUnterbetGegner)
                    ioAkBe = Nothing
                    ' A non-zero caller preset overrides the file's contact person. Without one,
                    ' the multi-choice marker 255 becomes 0 when general mailbox mode is on.
                    If ml_AnsprechpartnerIndex Then
                        arrBeteiligtenAktendaten(1).lAnsprechpartnerIndex = ml_AnsprechpartnerIndex
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("AktenDatenGeben", "Set Index AP: " & ml_AnsprechpartnerIndex.ToString)
                        End If
                    Else
                        If arrBeteiligtenAktendaten(1).lAnsprechpartnerIndex = 255 AndAlso ml_GenerellPostfach Then
                            arrBeteiligtenAktendaten(1).lAnsprechpartnerIndex = 0
                        End If
                    End If
                    glAnzGewaehlteAdressen = 1
                End If
                oTestBet = Nothing
            End If
            ' erst einmal war nur eine Bearbeitung einer vorgegebenen Adresse, wenn was gefunden, dann aufhören
            ' Adressen originär suchen
            If glAnzGewaehlteAdressen = 0 Then
                ' Mark search for Alle or the court kind. Participants whose trimmed mark equals
                ' ms_ZusatzKuerzel are counted, and exactly one is taken directly. Several keep
                ' their count in lSndex for the tree dialog, filtered to their common kind or to
                ' all kinds (0). With no match, lSndex still holds the collection size, so the
                ' tree over all kinds follows when there is more than one participant.
                If (vRABeteiligtenart = stm.RABeteiligtenArt.allAktenbeteiligten Or vRABeteiligtenart = stm.RABeteiligtenArt.Korrespondenzanwälte) AndAlso Not String.IsNullOrEmpty(ms_ZusatzKuerzel) Then
                    lSndex = myZentralakte.colAktenbeteiligte.Count
                    While lIndex < lSndex - 1
                        lIndex = lIndex + 1
                        ioAkBe = myZentralakte.colAktenbeteiligte(lIndex)
                        If ioAkBe Is Nothing Then
                            Continue While
                        Else
                            If Trim(ioAkBe.sKennzeichen) = ms_ZusatzKuerzel Then
                                lZaehler = lZaehler + 1
                                ordAkBe = ioAkBe
                                If lZaehler = 1 Then
                                    lBeteiligtenart = ordAkBe.lBeteiligtenArt
                                Else
                                    If ordAkBe.lBeteiligtenArt <> lBeteiligtenart Then
                                        lBeteiligtenart = 0
                                    End If
                                End If
                            End If
                        End If
                    End While
                    ioAkBe = Nothing
                    ReDim arrBeteiligtenAktendaten(1)
                    If lZaehler <> 0 Then
                        If lZaehler = 1 Then
                            UebertrageBeteiligtendaten(arrBeteiligtenAktendaten(1), ordAkBe, 0, giAnzUnterbetMandanten, giAnzUnterbetGegner)
                            ordAkBe = Nothing
                            glAnzGewaehlteAdressen = 1
                        Else
                            lSndex = lZaehler
                            ordAkBe = Nothing
                        End If
                    End If

                ElseIf vlBeteiligtenIndex > 1 Then
                    ' M-/G-Nummerierung das 1. Vorkommen des Beteiligten mit Suchkennzeichen vlBeteiligtenIndex
                    ' heraussuchen, da Typ bekannt, ist vlAdresse erst einmal egal
                    lSndex = myZentralakte.colAktenbeteiligte.Count
                    ' Finds the participant of the requested kind whose sub-participant number, or
                    ' its rank when that is 0, equals the index, and stops at the first hit. For
                    ' opposing counsel, an opponent with that rank is kept as fallback.
                    While lIndex < lSndex - 1 And ordAkBe Is Nothing
                        lIndex = lIndex + 1
                        ioAkBe = myZentralakte.colAktenbeteiligte(lIndex)
                        If ioAkBe.lBeteiligtenArt = vRABeteiligtenart Then
                            ' Wenn der Index der Aktenstruktur gefüllt ist, diesen weiterreichen
                            If ioAkBe.lUnterbeteiligte <> 0 Then
                                lBetReihUnterbeteiligter = ioAkBe.lUnterbeteiligte
                            Else
                                ' Falls nur Rangnummern vorhanden, diese weitergeben
                                lBetReihUnterbeteiligter = ioAkBe.lRangfolge
                            End If

                            If lBetReihUnterbeteiligter = vlBeteiligtenIndex Then ordAkBe = ioAkBe
                        Else
                            If vRABeteiligtenart = stm.RABeteiligtenArt.Gegnerbevollmächtigter AndAlso (ioAkBe.lBeteiligtenArt = stm.RABeteiligtenArt.Gegner_Glaeubiger And ioAkBe.lRangfolge = vlBeteiligtenIndex) Then
                                ' Alte Struktur behandeln und Gegner herausgeben
                                ordVAkBe = ioAkBe
                            End If
                        End If
                    End While
                    ioAkBe = Nothing
                    If ordAkBe Is Nothing Then ordAkBe = ordVAkBe
                    If ordAkBe IsNot Nothing Then
                        ReDim arrBeteiligtenAktendaten(1)
                        UebertrageBeteiligtendaten(arrBeteiligtenAktendaten(1), ordAkBe, 0, giAnzUnterbetMandanten, giAnzUnterbetGegner)
                        ordAkBe = Nothing
                        glAnzGewaehlteAdressen = 1
                    Else
                        ' Nothing found: the index is dropped so the count-based decision below
                        ' takes over.
                        vlBeteiligtenIndex = 0
                    End If
                End If
            End If

            ' Aktenstammdaten laden
            AktenstammdatenLesen()

            ' Count-based decision when nothing is chosen yet. lSndex becomes the number of
            ' candidates: 1 takes it directly, more opens the tree, and 0 or -1 ends with an
            ' error.
            If glAnzGewaehlteAdressen = 0 Then
                ' hier wurde keine Adresse eingegeben, oder die Eingabe wurde nicht verwendet
                If vRABeteiligtenart > 0 And lSndex = 0 Then
                    lBeteiligtenart = CInt(vRABeteiligtenart)
                    lSndex = marrBetCount(lBeteiligtenart)
                    ' lBeteiligtenart is switched to opponents as well, so a tree opened below
                    ' lists opponents.
                    If (lSndex = 0) And (lBeteiligtenart = stm.RABeteiligtenArt.Gegnerbevollmächtigter) And Not mbExplizitGBEV Then
                        ' wenn keine Gegnerbevollmächtigten da sind, gibt es erst mal die Gläubiger
                        lBeteiligtenart = 2
                        lSndex = marrBetCount(lBeteiligtenart)
                    End If

                    ' With an index: an index beyond the count means not present (-1), except for
                    ' opposing counsel, where it may point to an opponent; otherwise exactly one
                    ' candidate. E.g. M1 in a file without clients gives -1 and 'Beteiligter nicht
                    ' vorhanden'.
                    If vlBeteiligtenIndex > 0 Then
                        If (vRABeteiligtenart <> stm.RABeteiligtenArt.Gegnerbevollmächtigter) And (vlBeteiligtenIndex > lSndex) Then
                            lSndex = -1
                        Else
                            lSndex = 1
                        End If
                    Else
                        ' das gilt aber nicht, wenn es sich um Korrespondenzanwälte handelt,
                        ' die durch ein Kürzel gekennzeichnet werden müssen
                        If String.IsNullOrEmpty(ms_ZusatzKuerzel) Then
                            ' A single candidate without an index is taken as index 1.
                            If lSndex = 1 Then
                                vlBeteiligtenIndex = 1
                            End If
                        Else
                            ' Searches the kind's participants 1..count for the first one with the
                            ' requested mark; found gives 1, otherwise -1.
                            lIndex = 0
                            While lIndex < lSndex And ioAkBe Is Nothing
                                lIndex = lIndex + 1
                                ioAkBe = myZentralakte.colAktenbeteiligte.LiefereBeteiligten(lBeteiligtenart, lIndex)
                                If Trim(ioAkBe.sKennzeichen) <> ms_ZusatzKuerzel Then
                                    ioAkBe = Nothing
                                End If
                            End While
                            If ioAkBe Is Nothing Then
                                lSndex = -1
                            Else
                                lSndex = 1
                            End If
                        End If
                    End If
                ElseIf lSndex = 0 Then
                    ' alle Beteiligten können gezogen werden
                    lBeteiligtenart = 0
                    ' Kind 0 lists every participant; WandleBeteiligtentypID turns 0 into its
                    ' default 63.
                    lSndex = myZentralakte.colAktenbeteiligte.Count
                End If

                ' Several candidates: the tree dialog lets the user choose, with a caption naming
                ' the call mode.
                If lSndex > 1 Then
                    ' Das folgt nun, wenn mehrere Adressen gefunden wurden: alle auflisten
                    Dim ebenenZusatzText As String

                    iBetart = WandleBeteiligtentypID(lBeteiligtenart)

                    Select Case ml_Aufrufart
                        Case TVBeteiligtenAuswahl.TVAufrufart.AdresseKurz
                            ebenenZusatzText = "Beteiligtenauswahl [Kurzform]"
                        Case TVBeteiligtenAuswahl.TVAufrufart.AdresseLang
                            ebenenZusatzText = "Beteiligtenauswahl [Langform]"
                        Case TVBeteiligtenAuswahl.TVAufrufart.Anschriftenform
                            ebenenZusatzText = "Beteiligtenauswahl [Anschriftenform]"
                        Case Else
                            ebenenZusatzText = "Beteiligtenauswahl"
                    End Select

                    ' The tree receives the whole file and shows it filtered by the kind converted
                    ' to tree flags.
                    Dim oAusWahl As New galvolin.tvp.ui.frmBeteiligtenAuswahl(myZentralakte, sHilfe, ebenenZusatzText)

                    RaiseEvent OnCenterForm(Me, New TVBeteiligtenAuswahl.CenterFormEventArgs(oAusWahl))

                    If oDialogAppearing IsNot Nothing Then
                        Dim args As New galvolin.tvp.ui.frmBetWahlS.DialogAppearingEventArgs(oAusWahl.Text, oAusWahl.Icon)
                        oDialogAppearing(oAusWahl, args)

                        If args.Changed Then
                            If args.DialogText IsNot Nothing Then
                                oAusWahl.Text = args.DialogText
                            End If
                            If args.DialogIcon IsNot Nothing Then
                                oAusWahl.Icon = args.DialogIcon
                            End If
                        End If
                    End If

                    With oAusWahl

                        .Mehrfachauswahl = True
                        .aBetBaum1.BeteiligteAnzeigen(myZentralakte, iBetart)

                        ' im SQL-System kein Limit bzgl. der Unterbeteiligten
                        NBGibAnzahlUnterbeteiligte(myZentralakte, ioBetMand, ioBetGegn)

                        ' Sub-participant counts go to the tree as one text. The client counts for
                        ' numbers 1..max come first, then a pipe, then the opponent counts, all
                        ' comma-separated; with max 9 e.g. 2,1,0,0,0,0,0,0,0|1,0,0,0,0,0,0,0,0.
                        ' Only numbers 1..9 are ever counted.
                        Dim sBetZahl As String
                        sBetZahl = ioBetMand(1).ToString
                        For lIndex = 2 To ginMaxPossibleUnterbeteiligte
                            sBetZahl = sBetZahl & "," & ioBetMand(lIndex)
                        Next
                        sBetZahl = sBetZahl & "|" & ioBetGegn(1).ToString
                        For lIndex = 2 To ginMaxPossibleUnterbeteiligte
                            sBetZahl = sBetZahl & "," & ioBetGegn(lIndex)
                        Next

                        .Beteiligte = sBetZahl
                        .AnzahlMandanten = marrBetCount(1)
                        .AnzahlGegner = marrBetCount(2)

                        ' glAnzGewaehlteAdressen wird von frmBeteiligtenAuswahl zurückgegeben
                        ReDim arrBeteiligtenAktendaten(0)

                        ' The dialog reports how many participants it selected; cancel counts as
                        ' none.
                        If .ShowDialog = DialogResult.OK Then
                            glAnzGewaehlteAdressen = .AnzahlAusgewählte
                        Else
                            glAnzGewaehlteAdressen = 0
                        End If

                        ' Cancelled or nothing chosen: the file data is dropped and 0 returned
                        ' before anything is added.
                        If glAnzGewaehlteAdressen = 0 Then
                            mo_Aktenstammdaten = Nothing
                            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                                oXPTrace.Monitor("AktenDatenGeben", "Cancel")
                            End If
                            Return 0
                        Else
                            ' The dialog's selection list is 0-based while the result array is
                            ' 1-based, hence lIndex - 1.
                            ReDim arrBeteiligtenAktendaten(.AnzahlAusgewählte) 'Nummern starten bei 1

                            For lIndex = 1 To .AnzahlAusgewählte
                                ioBeteiligterZurAkte = .AusgewählteBeteiligte(lIndex - 1)

                                ' Status texts use the dialog's client and opponent counts, which
                                ' were set from marrBetCount above.
                                UebertrageBeteiligtendaten(arrBeteiligtenAktendaten(lIndex), ioBeteiligterZurAkte _
                                    , 0, .AnzahlMandanten, .AnzahlGegner)
                            Next

                        End If

                    End With

                    If glAnzGewaehlteAdressen = 0 Then
                        ' Abbruch ist gewollt
                        mo_Aktenstammdaten = Nothing
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                            oXPTrace.Monitor("AktenDatenGeben", "cancel")
                        End If
                        Return 0
                    ElseIf glAnzGewaehlteAdressen > 1 Then
                        ' bei mehreren Adressen immer erstmal generell Postfach setzen
                        ml_GenerellPostfach = 1
                    End If

                    ' gucken, ob wir direkt weitermachen können
                ElseIf lSndex = 1 Then
                    ' Single candidate not yet fetched: it is read by kind and index. For opposing
                    ' counsel without an address, the opponent with the same index is taken and
                    ' the requested kind changes accordingly.
                    If ioAkBe Is Nothing Then
                        ioAkBe = myZentralakte.colAktenbeteiligte.LiefereBeteiligten(lBeteiligtenart, vlBeteiligtenIndex)

                        ' Gegnerbevollmächtigter gefordert, aber keiner vorhanden: Gegner verwenden
                        If vRABeteiligtenart = galvolin.stm.RABeteiligtenArt.Gegnerbevollmächtigter AndAlso ioAkBe.lAdressnummer = 0 Then
                            vRABeteiligtenart = galvolin.stm.RABeteiligtenArt.Gegner_Glaeubiger

                            ioAkBe = myZentralakte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.Gegner_Glaeubiger, vlBeteiligtenIndex)
                        End If
                    End If
                    ' An address number of 0 means an empty slot and ends with an error. Otherwise
                    ' the address number goes back to the caller through vlAdresse and one slot is
                    ' filled.
                    If ioAkBe.lAdressnummer = 0 Then
                        lSndex = 0
                        MerkeFehler("Beteiligter nicht vorhanden")
                        mo_Aktenstammdaten = Nothing
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                            oXPTrace.Monitor("AktenDatenGeben", "Beteiligter nicht vorhanden")
                        End If
                        Return 0
                    Else
                        ' Eine Adresse gefunden -> Betreffzeilen ziehen!
                        vlAdresse = ioAkBe.lAdressnummer
                        ReDim arrBeteiligtenAktendaten(1)
                        glAnzGewaehlteAdressen = 1

                        UebertrageBeteiligtendaten(arrBeteiligtenAktendaten(1), ioAkBe _
                            , 0, giAnzUnterbetMandanten, giAnzUnterbetGegner)

                        ioAkBe = Nothing
                    End If
                Else
                    ' -1 means the requested index or mark does not exist; 0 means the file has no
                    ' participant of that kind.
                    If lSndex = -1 Then
                        MerkeFehler("Beteiligter nicht vorhanden")
                    Else
                        MerkeFehler("Keinen entsprechenden Beteiligten gefunden")
                    End If
                    mo_Aktenstammdaten = Nothing
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                        oXPTrace.Monitor("AktenDatenGeben", "kein Beteiligter")
                    End If
                    Return 0
                End If
            End If

            ' Das ist hier der Punkt, wo die Beteiligtendaten übertragen werden
            ' glAnzGewaehlteAdressen > 0
            Dim oBE(glAnzGewaehlteAdressen) As clsTVBeteiligtendaten ' Beteiligtenobjekt zuweisen

            ' Client subject lines come from the first client; an empty client slot switches the
            ' option off.
            If mb_Mandantenbetreff Then
                Dim ordAkBeM1 = myZentralakte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.Auftraggeber_Beteiliger_Schuldner, 1)
                If ordAkBeM1.lAdressnummer <> 0 Then
                    ms_Mandantenbetreff1 = ordAkBeM1.sBetreffzeile1
                    ms_Mandantenbetreff2 = ordAkBeM1.sBetreffzeile2
                    ms_Mandantenbetreff3 = ordAkBeM1.sBetreffzeile3
                Else
                    mb_Mandantenbetreff = False
                End If
            End If

            ' One placeholder object per chosen participant, built as in AktenDatenGebenB, except
            ' that any non-Normal mode here copies only address and subject lines.
            For iAdrArt = 1 To glAnzGewaehlteAdressen 'alle markierten Adressen

                oBE(iAdrArt) = New clsTVBeteiligtendaten
                If ml_Aufrufart <> TVAufrufart.Normal Then
                    oBE(iAdrArt).lAdressnummer = arrBeteiligtenAktendaten(iAdrArt).lAdressNr
                    oBE(iAdrArt).sDollar11 = arrBeteiligtenAktendaten(iAdrArt).sBetreff1
                    oBE(iAdrArt).sDollar12 = arrBeteiligtenAktendaten(iAdrArt).sBetreff2
                    oBE(iAdrArt).sDollar18 = arrBeteiligtenAktendaten(iAdrArt).sBetreff3
                Else
                    ' When reading fails and a specific address was requested, the run ends with 0
                    ' and nothing is added.
                    If LeseBeteiligtendaten(oBE(iAdrArt), arrBeteiligtenAktendaten(iAdrArt), ml_GenerellPostfach, sHelpfile, oDialogAppearing, SonderlogikBK) Then ' Beteiligtendaten lesen

                        AP = arrBeteiligtenAktendaten(iAdrArt).sAnsprechpartnerIndexe

                        ' Aktenstammdaten werden mit Text des 1. Gerichtes gefüllt
                        oBE(iAdrArt).sDollar10 = mo_Aktenstammdaten.sDollar10
                        oBE(iAdrArt).sDollar10s = mo_Aktenstammdaten.sDollar10s
                        oBE(iAdrArt).sDollar10q = mo_Aktenstammdaten.sDollar10q

                        ' Same court formatting as in AktenDatenGebenB; sGerichtskennzeichen is
                        ' not set on this path.
                        If arrBeteiligtenAktendaten(iAdrArt).bGericht Then

                            oBE(iAdrArt).bGericht = True
                            If GE_InSachen() Then
                                If Len(oBE(iAdrArt).sDollar10) <> 0 Then oBE(iAdrArt).sDollar10 = "In Sachen\par " & oBE(iAdrArt).sDollar10
                                If Len(oBE(iAdrArt).sDollar10s) <> 0 AndAlso Not (oBE(iAdrArt).sDollar11.StartsWith("*") Or oBE(iAdrArt).sDollar12.StartsWith("*")) Then oBE(iAdrArt).sDollar10s = "In Sachen\par " & oBE(iAdrArt).sDollar10s
                                If GE_Spiegelstriche() AndAlso Len(oBE(iAdrArt).sDollar11) <> 0 Then
                                    If Left(oBE(iAdrArt).sDollar11, 1) = "*" Then
                                        If Len(oBE(iAdrArt).sDollar12) <> 0 Then oBE(iAdrArt).sDollar12 = "- " & oBE(iAdrArt).sDollar12 & " -"
                                    Else
                                        oBE(iAdrArt).sDollar11 = "- " & oBE(iAdrArt).sDollar11 & " -"
                                    End If
                                End If
                            End If
                        End If

                        If Not LeereBKPlatzhalterEntfernen() Then
                            If Len(oBE(iAdrArt).sDollar10) = 0 Then oBE(iAdrArt).sDollar10 = "??"
                            If Len(oBE(iAdrArt).sDollar10s) = 0 Then oBE(iAdrArt).sDollar10s = "??"
                            If Len(oBE(iAdrArt).sDollar10q) = 0 Then oBE(iAdrArt).sDollar10q = "??"

                            If Len(oBE(iAdrArt).sDollar11) = 0 Then oBE(iAdrArt).sDollar11 = "??"

                            If Not LeereBetreffzeilenLoeschen() Then
                                If Len(oBE(iAdrArt).sDollar12) = 0 Then oBE(iAdrArt).sDollar12 = "??"
                                If Len(oBE(iAdrArt).sDollar18) = 0 Then oBE(iAdrArt).sDollar18 = "??"
                            End If
                        End If

                        If arrBeteiligtenAktendaten(iAdrArt).bIstRSV AndAlso Not myZentralakte.bNotarAkte Then
                            ' Beteiligter ist Rechtsschutz
                            iVert = InStr(RARuntime.Instance.RADat(39), "*")
                            If iVert = 0 Then
                                oBE(iAdrArt).sDollar11 = Trim(mksRechtsschutzZusatz & " " & oBE(iAdrArt).sDollar11)
                            Else
                                oBE(iAdrArt).sDollar11 = Trim(Mid(RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(39)), iVert + 1) & " " & oBE(iAdrArt).sDollar11)
                            End If
                        End If
                    ElseIf vlAdresse > 0 Then
                        ' aussteigen bei Fehler
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                            oXPTrace.Monitor("AktenDatenGeben", "failed")
                        End If
                        Return 0
                    End If
                End If
            Next iAdrArt
            ' alle anfügen

            For iAdrArt = 1 To glAnzGewaehlteAdressen 'alle markierten Adressen
                ' Objects are added only after all were built, so an early return above leaves the
                ' collection unchanged.
                mcol_Beteiligte.Add(oBE(iAdrArt), iAdrArt)
                lAnzahl += 1

                If oXPTrace.RADebugFlag() Then
                    With oBE(iAdrArt)
                        oXPTrace.Monitor("AktenDatenGeben", "$10=" & IIf(.sDollar10 Is Nothing, "NOTHING", .sDollar10).ToString)
                        oXPTrace.Monitor("AktenDatenGeben", "$10S=" & IIf(.sDollar10s Is Nothing, "NOTHING", .sDollar10s).ToString)
                        oXPTrace.Monitor("AktenDatenGeben", "$10Q=" & IIf(.sDollar10q Is Nothing, "NOTHING", .sDollar10q).ToString)
                    End With
                End If
            Next iAdrArt

            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                oXPTrace.Monitor("AktenDatenGeben")
            End If

            Return lAnzahl
        End Function

        ''' <summary>
        ''' Turns 'Herr ' into 'Herrn ' in a contact line when the salutation is Herrn or empty,
        ''' e.g. 'z. H. Herr N.' becomes 'z. H. Herrn N.'.
        ''' </summary>
        Private Sub HerrZuHerrn(ByVal sAnrede As String, ByRef sAnsP As String)
            If sAnrede = "Herrn" Or Len(sAnrede) = 0 Then
                sAnsP = sAnsP.Replace("Herr ", "Herrn ")
            End If
        End Sub

        ''' <summary>
        ''' Reads the register address of one chosen participant and fills voBeteiligtendaten:
        ''' representative chain, contact persons, name and salutation, address lines, country,
        ''' first bank account, subject lines and status. Returns False without filling when an
        ''' address is missing; an exception shows a message and also returns False. It may open the
        ''' contact selection and writes the choice back into voAktenbeteiligter.
        ''' </summary>
        Private Function LeseBeteiligtendaten(ByRef voBeteiligtendaten As clsTVBeteiligtendaten, ByRef voAktenbeteiligter As BeteiligtenStrukturen.TVBeteiligterZurAkte, ByVal vlGenerellPostfach As Integer _
            , ByVal sHelpfile As String _
            , Optional ByVal oDialogAppearingHandler As galvolin.tvp.ui.frmBetWahlS.OnDialogAppearingEventHandler = Nothing _
            , Optional ByVal Sonderlogik As eSonderlogikBK = eSonderlogikBK.Normalzustand _
        ) As Boolean

            ' Diese Funktion lädt die Beteiligtendaten in eine TVBeteiligtendaten-Struktur

            Dim bLeseBeteiligtendatenIstOK As Boolean = False
            Dim sBrief As String
            Dim vsWohnOrt As String
            Dim sAPString As String
            Dim i As Integer
            Dim iAP As Integer
            Dim APIndex As Integer
            Dim bEigeneAdresse As Boolean
            Dim bVertreter As Boolean
            Dim oTVAdr As galvolin.stm.Adresse = New galvolin.stm.Adresse
            Dim dialogAuswahl As galvolin.tvp.ui.frmMultiAuswahlf = Nothing

            Try
                Dim oRegAdr As galvolin.stm.AdressenClass
                oRegAdr = New galvolin.stm.AdressenClass

                ' Generell Postfach der Adresse
                Dim vlGenerellPostfachAdr As Integer
                vlGenerellPostfachAdr = vlGenerellPostfach

                ' A representative recorded on the participant is read instead of the
                ' participant's own address.
                Dim gfAdressnummer As String
                ' Damit können auch bei Vertretern geschäftsrelevante Daten gezogen werden
                If voAktenbeteiligter.lAdressNrVertreter > 0 Then
                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("LeseBeteiligtendaten", "GetAdresse Vertreter")
                    End If
                    gfAdressnummer = CStr(voAktenbeteiligter.lAdressNrVertreter)
                Else
                    gfAdressnummer = CStr(voAktenbeteiligter.lAdressNr)
                End If

                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("LeseBeteiligtendaten", "GetAdresse B")
                End If
                ' This read serves the existence check and supplies the Ver link followed below.
                oRegAdr.GetAdresse(gfAdressnummer, oTVAdr, "", "", True, False)
                If Val(oTVAdr.Nr) = 0 Then
                    MerkeFehler("Adresse nicht vorhanden!")
                    Return False
                Else
                    Dim bKeinVertreter As Boolean

                    bKeinVertreter = (Sonderlogik And eSonderlogikBK.KeinVertreter) = eSonderlogikBK.KeinVertreter
                    If Not bKeinVertreter Then
                        ' Vertreterkette verfolgen
                        Dim sAlrVer As String
                        ' Visited numbers are kept as #n#m#. Only Ver values starting with A are
                        ' followed, A20 giving 20. A repeated number restores the start number and
                        ' records an error, e.g. 10, A20, A10 stops with number 10.
                        sAlrVer = "#" & gfAdressnummer & "#"
                        Do While Val(oTVAdr.Ver) > 0 OrElse Left(oTVAdr.Ver, 1) = "A"
                            If Left(oTVAdr.Ver, 1) <> "A" Then Exit Do
                            If Val(oTVAdr.Ver) = 0 And Len(oTVAdr.Ver) > 1 Then
                                oTVAdr.Ver = Mid$(oTVAdr.Ver, 2)
                            End If
                            If InStr(sAlrVer, "#" & oTVAdr.Ver & "#") = 0 Then
                                sAlrVer = sAlrVer & oTVAdr.Ver & "#"
                                gfAdressnummer = oTVAdr.Ver
                                If oXPTrace.RADebugFlag() Then
                                    oXPTrace.Monitor("LeseBeteiligtendaten", "GetAdresse C")
                                End If
                                oRegAdr.GetAdresse(gfAdressnummer, oTVAdr, "", "", True, False)
                            Else
                                gfAdressnummer = Mid$(sAlrVer, 2, InStr(2, sAlrVer, "#") - 2)
                                MerkeFehler("Bei den Vertreteradressen liegt ein Zirkelverweis vor!" & Chr(13) & "Es wird die ursprüngliche Adresse (Nr. " & gfAdressnummer & ") verwendet.")
                                Exit Do
                            End If
                        Loop
                    End If

                    ' Decides whether the address read last is the participant's own or a
                    ' representative's; bVertreter later adjusts the status text.
                    If Val(oTVAdr.Nr) = voAktenbeteiligter.lAdressNr Then
                        bEigeneAdresse = True
                    Else
                        bVertreter = True
                    End If

                    oRegAdr.PostfachAnzeigeArt = 1

                    ' Re-reads the final address in general mailbox mode always; otherwise only
                    ' when setting 173 contains K, or for a representative's address.
                    If vlGenerellPostfachAdr <> 0 Then
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("LeseBeteiligtendaten", "GetAdresse D")
                        End If
                        oRegAdr.GetAdresse(gfAdressnummer, oTVAdr, "", "", Not RARuntime.Instance.RADat(173).Contains("K"), True)
                    Else
                        If (RARuntime.Instance.RADat(173).Contains("K")) Then
                            ' die normalen Eingabedaten der Geschäftsadressen bereitstellen
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("LeseBeteiligtendaten", "GetAdresse E")
                            End If
                            oRegAdr.GetAdresse(gfAdressnummer, oTVAdr, "", "", False, False)
                        Else
                            If (Not bEigeneAdresse) Then
                                If oXPTrace.RADebugFlag() Then
                                    oXPTrace.Monitor("LeseBeteiligtendaten", "GetAdresse F")
                                End If
                                oRegAdr.GetAdresse(gfAdressnummer, oTVAdr, "", "", True, False)
                            End If
                        End If
                    End If

                    If Val(oTVAdr.Nr) = 0 Then
                        MerkeFehler("Adresse nicht vorhanden!")
                        Return False
                    Else
                        bLeseBeteiligtendatenIstOK = True

                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("LeseBeteiligtendaten", "APIndex Akte: " & voAktenbeteiligter.lAnsprechpartnerIndex)
                        End If
                        If bKeinVertreter Then
                            ' im Falle "kein Vertreter" wird zwar die Geschäftsadresse gezogen, eine dazugehörige
                            ' automatische Ansprechpartnerauswahl aber unterlassen
                            voAktenbeteiligter.lAnsprechpartnerIndex = 0
                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("LeseBeteiligtendaten", "APIndex wird ignoriert (=0)")
                            End If
                        Else

                            ' Caller preset in general mailbox mode: any positive preset replaces
                            ' the stored contact, and a negative one means none.
                            If ml_GenerellPostfach AndAlso ml_AnsprechpartnerIndex Then
                                If ml_AnsprechpartnerIndex <= 0 Then
                                    voAktenbeteiligter.lAnsprechpartnerIndex = 0
                                Else
                                    voAktenbeteiligter.lAnsprechpartnerIndex = ml_AnsprechpartnerIndex
                                End If
                                If oXPTrace.RADebugFlag() Then
                                    oXPTrace.Monitor("LeseBeteiligtendaten", "APIndex geänd: " & voAktenbeteiligter.lAnsprechpartnerIndex)
                                End If

                            Else

                                ' Ab hier wird mit dem übergebenen Ansprechpartnerindex gearbeitet
                                If ml_AnsprechpartnerIndex < 255 AndAlso Not ml_AnsprechpartnerIndex <= 0 Then
                                    ' Ansprechpartner wurde übergeben
                                    voAktenbeteiligter.lAnsprechpartnerIndex = ml_AnsprechpartnerIndex
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("LeseBeteiligtendaten", "APIndex neu: " & voAktenbeteiligter.lAnsprechpartnerIndex)
                                    End If
                                ElseIf ml_AnsprechpartnerIndex = -1 Then
                                    ' Explizit keiner (=-1) = 0
                                    voAktenbeteiligter.lAnsprechpartnerIndex = 0
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("LeseBeteiligtendaten", "APIndex neu: " & voAktenbeteiligter.lAnsprechpartnerIndex)
                                    End If
                                End If

                            End If
                        End If

                        ' The object gets the contact index before any selection dialog; the
                        ' dialog result overwrites it.
                        voBeteiligtendaten.lAnsprechpartnerIndex = voAktenbeteiligter.lAnsprechpartnerIndex

                        ' A non-zero index means contact data is wanted: ±255 marks several
                        ' contacts, other values one contact number, -1 none.
                        If voAktenbeteiligter.lAnsprechpartnerIndex Then

                            Dim oAB As galvolin.stm.clsAnsprechpartner
                            oAB = New galvolin.stm.clsAnsprechpartner

                            If Math.Abs(voAktenbeteiligter.lAnsprechpartnerIndex) = 255 Then
                                'Bei Multiauswahl sollen die in der Aktenbeteiligung definierten Nummern ausgelesen werden
                                Dim bAuswahlModus As Boolean
                                ' -255 is a preselected multi-choice and opens the dialog with the
                                ' stored contacts ticked. +255 opens it only when the stored list
                                ' is shorter than two characters.
                                bAuswahlModus = voAktenbeteiligter.lAnsprechpartnerIndex = -255
                                'Bei Konvertierungsdaten sind möglicherweise die auszuwählenden Ansprechpartner im Index
                                'angegeben, aber in der Indexliste noch nichts. Dann auch auf Multiauswahl gehen.
                                If bAuswahlModus OrElse Len(voAktenbeteiligter.sAnsprechpartnerIndexe) < 2 Then
                                    Dim lALB As Integer
                                    lALB = oTVAdr.colAnsprechpartner.Count

                                    ' Without any contact persons at the address no dialog opens
                                    ' and the index stays as stored.
                                    If lALB <> 0 Then
                                        'Array für Ansprechpartnerauswahl bilden
                                        Dim arrAnsprechpartner(lALB) As String
                                        Dim sVorbelAP As String

                                        If oTVAdr IsNot Nothing Then
                                            ' Entry 0 is the header 'name (address number):MULTI'.
                                            ' Entries from 1 are contact lines plus a tab and the
                                            ' contact number, and in selection mode a further tab
                                            ' and T or F. The array grows when a contact number
                                            ' would not fit.
                                            arrAnsprechpartner(0) = oTVAdr.Vor_Nachname & " (" & voAktenbeteiligter.lAdressNr.ToString & "):MULTI"
                                        Else
                                            arrAnsprechpartner(0) = "Adresse" & voAktenbeteiligter.lAdressNr.ToString & ":MULTI"
                                        End If

                                        ' Vorbelegung: Liste aller Ansprechpartner-Indizes der Aktenbeteiligung, durch Semikolon
                                        ' getrennt; Semikolon anfügen, um einfach auf Vorhandensein in der Liste zu prüfen.
                                        sVorbelAP = ";" & voAktenbeteiligter.sAnsprechpartnerIndexe & ";"
                                        iAP = 1  'Nummer, unter der der Ansprechpartner geführt wird
                                        For Each oAB In oTVAdr.colAnsprechpartner
                                            If UBound(arrAnsprechpartner) <= oAB.lAnsprechpartnerNr Then ReDim Preserve arrAnsprechpartner(oAB.lAnsprechpartnerNr + 1)

                                            arrAnsprechpartner(iAP) = Helper.GetAnsprechpartnerString(oAB, False)
                                            'es kann auch sein, dass kein Ansprechpartner hinzugefügt wird
                                            If arrAnsprechpartner(iAP).Length > 0 Then
                                                arrAnsprechpartner(iAP) &= vbTab & oAB.lAnsprechpartnerNr.ToString

                                                If bAuswahlModus Then
                                                    'Vorbelegung mit den in der Aktenbeteiligung ausgewählten Ansprechpartnern
                                                    If sVorbelAP.Contains(";" & oAB.lAnsprechpartnerNr.ToString() & ";") Then
                                                        sAPString = "T"
                                                    Else
                                                        sAPString = "F"
                                                    End If
                                                    arrAnsprechpartner(iAP) &= vbTab & sAPString
                                                End If
                                            End If
                                            iAP = iAP + 1
                                        Next
                                        oAB = Nothing

                                        dialogAuswahl = New galvolin.tvp.ui.frmMultiAuswahlf(galvolin.tvp.ui.frmMultiAuswahlf.e_gfModus.e_gfMod_Ansprechpartner, sIniFile, sHelpfile, Nothing, oDialogAppearingHandler)
                                        dialogAuswahl.Modus = galvolin.tvp.ui.frmMultiAuswahlf.e_gfModus.e_gfMod_Ansprechpartner

                                        If oDialogAppearingHandler IsNot Nothing Then
                                            Dim args As New galvolin.tvp.ui.frmBetWahlS.DialogAppearingEventArgs(dialogAuswahl.Text, dialogAuswahl.Icon)
                                            oDialogAppearingHandler(dialogAuswahl, args)

                                            If args.Changed Then
                                                If args.DialogIcon IsNot Nothing Then
                                                    dialogAuswahl.Icon = args.DialogIcon
                                                End If
                                                If args.DialogText IsNot Nothing Then
                                                    dialogAuswahl.Text = args.DialogText
                                                End If
                                            End If
                                        End If

                                        ' Hier geht die Auswahl los
                                        RaiseEvent OnCenterForm(Me, New TVBeteiligtenAuswahl.CenterFormEventArgs(dialogAuswahl))

                                        ' 255 means several contacts, listed in AuswahlMulti. Any
                                        ' other result is one contact number or 0, and the index
                                        ' list is cleared.
                                        iAP = dialogAuswahl.ZeigeAnsprechpartnerAuswahl(arrAnsprechpartner)

                                        voAktenbeteiligter.lAnsprechpartnerIndex = iAP
                                        voBeteiligtendaten.lAnsprechpartnerIndex = iAP
                                        If iAP = 255 Then
                                            voAktenbeteiligter.sAnsprechpartnerIndexe = dialogAuswahl.AuswahlMulti
                                        Else
                                            voAktenbeteiligter.sAnsprechpartnerIndexe = String.Empty
                                        End If
                                        voBeteiligtendaten.sAnsprechpartnerIndexe = voAktenbeteiligter.sAnsprechpartnerIndexe
                                        If dialogAuswahl IsNot Nothing Then
                                            'aufräumen
                                            dialogAuswahl.Dispose()
                                            dialogAuswahl = Nothing
                                        End If
                                    End If
                                Else
                                    iAP = voAktenbeteiligter.lAnsprechpartnerIndex
                                End If
                            Else
                                iAP = voAktenbeteiligter.lAnsprechpartnerIndex
                            End If

                            ' Contact texts are built only for a positive index. The ZuHänden
                            ' entry of 32DRUCK.INI (default 1) decides whether 'z. H. ' is put
                            ' before the contact line.
                            If iAP > 0 Then
                                Dim bAPZuhaenden As Boolean
                                Dim L_Dat As String
                                L_Dat = RARuntime.Instance.RAGetProfile("Allgemein", "ZuHänden", "1", "32DRUCK.INI")
                                bAPZuhaenden = (Val(L_Dat) <> 0)
                                ' Several contacts: salutations are joined by RTF paragraph marks,
                                ' later ones starting lower-case, mails by ;, faxes by ' o. ' and
                                ' contact lines by ', '. Mid then cuts each leading separator (1,
                                ' 4 and 2 characters). Split element 0 is skipped because lists
                                ' from VersetzeTrennerNachVorne start with ;.
                                If voAktenbeteiligter.lAnsprechpartnerIndex = 255 Then
                                    ' mehrere Ansprechpartner
                                    voBeteiligtendaten.sAnsprechpartnerIndexe = voAktenbeteiligter.sAnsprechpartnerIndexe
                                    voBeteiligtendaten.sDollar9 = String.Empty
                                    voBeteiligtendaten.sDollarMRaute = String.Empty
                                    voBeteiligtendaten.sDollarFRaute = String.Empty
                                    voBeteiligtendaten.sDollar5 = String.Empty

                                    If Len(voAktenbeteiligter.sAnsprechpartnerIndexe) <> 0 Then

                                        'In der Aktenbeteiligung sind die ausgewählten Ansprechpartner per Index gespeichert.
                                        'Jetzt wird der Adressstring mit den ausgewählten Ansprechpartnern zusammengesetzt.
                                        Dim arrAPIndex() As String
                                        arrAPIndex = Split(voAktenbeteiligter.sAnsprechpartnerIndexe, ";")
                                        Dim isU As Integer
                                        isU = UBound(arrAPIndex)
                                        For i = 1 To isU
                                            APIndex = CInt(arrAPIndex(i))
                                            oAB = oTVAdr.colAnsprechpartner.Item(APIndex)

                                            If oAB IsNot Nothing Then
                                                Dim cAP = oAB

                                                sAPString = Helper.GetAnsprechpartnerString(oAB, True)
                                                If Len(cAP.sBriefanrede) <> 0 Then
                                                    If Len(voBeteiligtendaten.sDollar9) <> 0 Then
                                                        voBeteiligtendaten.sDollar9 = voBeteiligtendaten.sDollar9 & "\par " & MacheErstenBuchstabenKleinOderGross(cAP.sBriefanrede, False)
                                                    Else
                                                        voBeteiligtendaten.sDollar9 = cAP.sBriefanrede
                                                    End If
                                                End If
                                                If Len(cAP.E_Mail) <> 0 Then
                                                    voBeteiligtendaten.sDollarMRaute = voBeteiligtendaten.sDollarMRaute & ";" & cAP.E_Mail
                                                End If
                                                If Len(cAP.sFax) <> 0 Then
                                                    voBeteiligtendaten.sDollarFRaute = voBeteiligtendaten.sDollarFRaute & " o. " & cAP.sFax
                                                End If
                                                If Len(sAPString) <> 0 Then
                                                    If bAPZuhaenden Then sAPString = "z. H. " & sAPString
                                                    If oXPTrace.RADebugFlag() Then
                                                        oXPTrace.Monitor("LeseBeteiligten", "AP Anrede(2):", cAP.sAnrede)
                                                    End If

                                                    HerrZuHerrn(cAP.sAnrede, sAPString)

                                                    ' The department is put in front, giving
                                                    ' department/z. H. Herrn N.
                                                    If Len(cAP.sAbteilung) Then
                                                        sAPString = cAP.sAbteilung & "/" & sAPString
                                                    End If
                                                End If
                                                If Len(sAPString) <> 0 Then
                                                    voBeteiligtendaten.sDollar5 = voBeteiligtendaten.sDollar5 & ", " & sAPString
                                                End If
                                                oAB = Nothing
                                            End If
                                        Next
                                        voBeteiligtendaten.sDollarMRaute = Mid(voBeteiligtendaten.sDollarMRaute, 2)
                                        voBeteiligtendaten.sDollarFRaute = Mid(voBeteiligtendaten.sDollarFRaute, 5)
                                        voBeteiligtendaten.sDollar5 = Mid(voBeteiligtendaten.sDollar5, 3)

                                    End If

                                Else

                                    'Normaler Fall (einer aus der Liste der Aktenbeteiligung)
                                    oAB = oTVAdr.colAnsprechpartner.Item(voAktenbeteiligter.lAnsprechpartnerIndex)
                                    ' Single contact: its salutation, mail and fax replace the
                                    ' address values, and its contact line becomes $5.
                                    If oAB IsNot Nothing Then
                                        Dim cAP = oAB
                                        sAPString = Helper.GetAnsprechpartnerString(oAB, True)

                                        voBeteiligtendaten.sDollar9 = cAP.sBriefanrede
                                        voBeteiligtendaten.sDollarMRaute = cAP.E_Mail
                                        voBeteiligtendaten.sDollarFRaute = cAP.sFax

                                        If Len(sAPString) <> 0 Then
                                            If bAPZuhaenden Then
                                                sAPString = "z. H. " & sAPString
                                            End If
                                            If oXPTrace.RADebugFlag() Then
                                                oXPTrace.Monitor("LeseBeteiligten", "AP Anrede(1):", cAP.sAnrede)
                                            End If

                                            HerrZuHerrn(cAP.sAnrede, sAPString)

                                            'Ansprechpartner mit Abteilungsbez. ausgeben
                                            If Len(cAP.sAbteilung) Then
                                                sAPString = cAP.sAbteilung & "/" & sAPString
                                            End If
                                        End If
                                        voBeteiligtendaten.sDollar5 = sAPString
                                        oAB = Nothing
                                    End If
                                End If
                            End If

                        End If

                        ' The number actually read, which is the representative's when the chain
                        ' was followed.
                        voBeteiligtendaten.lAdressnummer = CInt(Val(oTVAdr.Nr))

                        ' Name zusammensetzen
                        sBrief = Trim(oTVAdr.Vor)
                        ' $2 joins first name and name with one space and has no leading space
                        ' when the first name is empty.
                        If Len(sBrief) <> 0 Then sBrief = sBrief & " "
                        sBrief = sBrief & Trim(oTVAdr.Nam)

                        voBeteiligtendaten.sDollar2 = sBrief

                        voBeteiligtendaten.sDollar2x = Trim(oTVAdr.Nach_Vorname)
                        'Name gekürzt für die Verwendung in Textblöcken als Gliederungstitel etc.
                        voBeteiligtendaten.sDollar2k = Helper.GetNameGekuerzt(oTVAdr.Vor _
                            , oTVAdr.Nam _
                            , oTVAdr.sAkademischerTitel)

                        ' Salutation falls back to the address's own IAnr when no contact supplied
                        ' one.
                        If Len(voBeteiligtendaten.sDollar9) = 0 Then
                            voBeteiligtendaten.sDollar9 = oTVAdr.IAnr
                        End If
                        ' A name containing 'Finanzamt' gets the standard salutation when its
                        ' salutation is shorter than two characters. Courts (instance participants
                        ' or address numbers 90001..99999) follow setting 606. All others are
                        ' reformatted by SehrWORD.
                        If InStr(1, voBeteiligtendaten.sDollar2, "Finanzamt", vbTextCompare) > 0 Then
                            If Len(voBeteiligtendaten.sDollar9) < 2 Then
                                voBeteiligtendaten.sDollar9 = Helper.GetStandardAnrede
                            End If
                        ElseIf IstEsGerichtsadresse(voAktenbeteiligter.bGericht, voBeteiligtendaten.lAdressnummer) Then
                            ' Without Q in setting 606: for court-like names or notes, a
                            ' salutation key empties the salutation and its absence uses IAnr;
                            ' other courts get the standard one if empty. With Q, only an empty
                            ' salutation is filled, standard or IAnr depending on the key.
                            If Not RARuntime.Instance.RADat(606).Contains("Q") Then

                                If Helper.HandeltEsSichUmEinGerichtOderSo(voBeteiligtendaten.sDollar2, oTVAdr.Notiz) Then
                                    ' Wenn ein Anredeschlüssel vorhanden ist, wird die Anrede geleert
                                    If Val(oTVAdr.AnrSchl) <> 0 Then
                                        If Len(voBeteiligtendaten.sDollar9) <> 0 Then
                                            voBeteiligtendaten.sDollar9 = String.Empty
                                        End If
                                    Else : voBeteiligtendaten.sDollar9 = oTVAdr.IAnr
                                    End If
                                ElseIf Len(voBeteiligtendaten.sDollar9) = 0 Then
                                    voBeteiligtendaten.sDollar9 = Helper.GetStandardAnrede
                                End If
                            Else
                                ' Wenn es keine Anrede gibt, hier eine alternative Vorgabe abhängig vom Anredeschlüssel
                                If Len(voBeteiligtendaten.sDollar9) = 0 Then
                                    If Val(oTVAdr.AnrSchl) <> 0 Then
                                        voBeteiligtendaten.sDollar9 = Helper.GetStandardAnrede
                                    Else : voBeteiligtendaten.sDollar9 = oTVAdr.IAnr
                                    End If
                                End If

                            End If

                        Else
                            sBrief = voBeteiligtendaten.sDollar9
                            voBeteiligtendaten.sDollar9 = SehrWORD(sBrief, voBeteiligtendaten.sDollar2)
                        End If

                        'Wenn Feld leer, nicht noch ein Komma ausgeben
                        If voBeteiligtendaten.sDollar9 = "," Then
                            voBeteiligtendaten.sDollar9 = String.Empty
                        ElseIf (Sonderlogik And eSonderlogikBK.OhneAnrede) = eSonderlogikBK.OhneAnrede Then
                            ' explizite Vorgabe: Anrede löschen, um leere Textpositionen zu vermeiden
                            voBeteiligtendaten.sDollar9 = String.Empty
                        End If

                        ' Address supplement, mail and fax fill $5, M# and F# only when no contact
                        ' person set them.
                        If Len(voBeteiligtendaten.sDollar5) = 0 Then
                            voBeteiligtendaten.sDollar5 = oTVAdr.Zus
                        End If
                        If Len(voBeteiligtendaten.sDollarMRaute) = 0 Then
                            voBeteiligtendaten.sDollarMRaute = oTVAdr.MAIL
                        End If

                        If Len(voBeteiligtendaten.sDollarFRaute) = 0 Then
                            voBeteiligtendaten.sDollarFRaute = oTVAdr.fax
                        End If

                        ' $26 is the participant's own address number, even when a
                        ' representative's address was read.
                        voBeteiligtendaten.sDollar26 = CStr(voAktenbeteiligter.lAdressNr)
                        ' First address line: Adr1, else Code when setting 642 contains P, else
                        ' sErsteAdressZeile. A bare Herr becomes Herrn; anything else goes through
                        ' Helper.GibFirmaOderNicht.
                        sBrief = Trim(oTVAdr.Adr1)
                        If Len(sBrief) = 0 Then
                            If RARuntime.Instance.RADat(642).Contains("P") Then
                                sBrief = Trim(oTVAdr.Code)
                            Else
                                sBrief = oTVAdr.sErsteAdressZeile
                            End If
                        End If

                        If sBrief = "Herr" Then
                            sBrief = sBrief & "n"
                        Else
                            Helper.GibFirmaOderNicht(sBrief, CInt(oTVAdr.Nr))
                        End If
                        voBeteiligtendaten.sDollar1 = sBrief

                        voBeteiligtendaten.sDollar3 = oTVAdr.Stra
                        ' Town line: Ort if present, else country code, dash, PLZ and town. A '- '
                        ' left by an empty PLZ collapses: A, 1010, Wien gives A-1010 Wien; A
                        ' without PLZ gives A Wien.
                        vsWohnOrt = oTVAdr.Ort
                        If Len(vsWohnOrt) = 0 Then
                            If Len(oTVAdr.Alkz) <> 0 Then
                                vsWohnOrt = oTVAdr.Alkz & "-"
                            End If
                            vsWohnOrt = vsWohnOrt & oTVAdr.PLZ & " " & oTVAdr.OrtNam
                            ' alle "-" nach einer Postleitzahl entfernen
                            vsWohnOrt = Replace(vsWohnOrt, "- ", " ")
                            vsWohnOrt = Trim(vsWohnOrt)
                        End If
                        voBeteiligtendaten.sDollar4 = vsWohnOrt
                        voBeteiligtendaten.sDollar4b = oTVAdr.sLänderName

                        ' With a country name the country prefix is stripped (A-1010 Wien becomes
                        ' 1010 Wien). A foreign address gets the part after the PLZ in capitals in
                        ' $4a, e.g. 1010 WIEN. A domestic one puts the plain town into $4b with
                        ' $4a empty, and $LK gets the country code. Without a country name, $4b
                        ' holds the whole town line.
                        sBrief = vsWohnOrt
                        If Len(oTVAdr.sLänderName) <> 0 Then
                            ' Landesvorwahl am Ort schon vorhanden?
                            i = Len(oTVAdr.Alkz)
                            If i > 0 AndAlso Left(sBrief, i) = oTVAdr.Alkz Then
                                sBrief = LTrim(Mid(sBrief, i + 2))
                            End If
                            If Len(ms_FilterLaenderkuerzel) = 0 Then ms_FilterLaenderkuerzel = "D"
                            If oTVAdr.Alkz <> ms_FilterLaenderkuerzel Then
                                ' Ort nach der Postleitzahl in Großbuchstaben
                                i = Len(oTVAdr.PLZ)
                                sBrief = Left(sBrief, i) & UCase(Mid(sBrief, i + 1))
                                voBeteiligtendaten.sDollar4a = sBrief
                            Else
                                voBeteiligtendaten.sDollar4a = String.Empty
                                voBeteiligtendaten.sDollar4b = sBrief
                            End If
                            voBeteiligtendaten.sDollarLK = oTVAdr.Alkz ' Land
                        Else
                            voBeteiligtendaten.sDollar4a = String.Empty ' Ortsziel
                            voBeteiligtendaten.sDollar4b = vsWohnOrt ' Ortsziel
                            voBeteiligtendaten.sDollarLK = String.Empty   ' Land
                        End If

                        ' erste Bankverbindung ziehen
                        Dim ilAnzBV As Integer
                        Dim ssBL As String
                        Dim ssBezBankAlt As String
                        Dim ssOrtBank As String
                        Dim ssKtonummer As String

                        ' Only the first bank account is used. $13 joins bank name, town, sort
                        ' code and account number with ', ' and skips empty parts, e.g. name and
                        ' account only give 'Bank, 123'.
                        ilAnzBV = oTVAdr.colBankverbindung.Count
                        If ilAnzBV > 0 Then
                            ssBL = oTVAdr.colBankverbindung(0).sBankleitzahl ' 1. Bankleitzahl
                            ssBezBankAlt = oTVAdr.colBankverbindung(0).sBankname  ' 1. Bankname
                            ssOrtBank = oTVAdr.colBankverbindung(0).sBankOrt ' 1. Bankort
                            ssKtonummer = oTVAdr.colBankverbindung(0).sKontonummer ' Kontonummer
                        Else
                            ssBL = String.Empty
                            ssBezBankAlt = String.Empty
                            ssOrtBank = String.Empty
                            ssKtonummer = String.Empty
                        End If
                        With voBeteiligtendaten
                            .sDollar14 = ssBezBankAlt
                            .sDollar15 = ssOrtBank
                            .sDollar16 = ssBL
                            .sDollar17 = ssKtonummer
                            .sDollar13 = .sDollar14
                            If Len(.sDollar15) Then
                                If Len(.sDollar13) Then .sDollar13 = .sDollar13 & ", "
                                .sDollar13 = .sDollar13 & .sDollar15
                            End If
                            If Len(.sDollar16) Then
                                If Len(.sDollar13) Then .sDollar13 = .sDollar13 & ", "
                                .sDollar13 = .sDollar13 & .sDollar16
                            End If
                            If Len(.sDollar17) Then
                                If Len(.sDollar13) Then .sDollar13 = .sDollar13 & ", "
                                .sDollar13 = .sDollar13 & .sDollar17
                            End If
                        End With

                        ' Subject lines come from the first client when that option survived;
                        ' otherwise they are the participant's own.
                        If mb_Mandantenbetreff Then
                            voBeteiligtendaten.sDollar11 = ms_Mandantenbetreff1
                            voBeteiligtendaten.sDollar12 = ms_Mandantenbetreff2
                            voBeteiligtendaten.sDollar18 = ms_Mandantenbetreff3
                        Else
                            'andernfalls Zuordnung des ausgewählten Beteiligten
                            voBeteiligtendaten.sDollar11 = voAktenbeteiligter.sBetreff1
                            voBeteiligtendaten.sDollar12 = voAktenbeteiligter.sBetreff2
                            voBeteiligtendaten.sDollar18 = voAktenbeteiligter.sBetreff3
                        End If
                        voBeteiligtendaten.sDollar20 = voAktenbeteiligter.sRechtschutzbetreff
                        voBeteiligtendaten.sBeteiligtenKuerzel = voAktenbeteiligter.sZusatzkuerzel
                        voBeteiligtendaten.sFunktion = voAktenbeteiligter.sStatus

                        ' For a representative's address, Helper.VertrittEinmal adjusts the status
                        ' text.
                        If bVertreter AndAlso Len(voBeteiligtendaten.sFunktion) > 0 Then
                            voBeteiligtendaten.sFunktion = Helper.VertrittEinmal(voBeteiligtendaten.sFunktion)
                        End If

                        voBeteiligtendaten.bGericht = voAktenbeteiligter.bGericht
                        voBeteiligtendaten.lAktenInfoStatusWert = voAktenbeteiligter.lAktenInfo
                    End If
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.ErrOccured) Then
                    oXPTrace.Monitor("LeseBeteiligten", "Fehler", ex.Message)
                End If
                GenerateErrorBackground("LeseBeteiligten")
            End Try

            Return bLeseBeteiligtendatenIstOK
        End Function
        ''' <summary>
        ''' Fills the file-wide placeholders: the date format $6, and, when a file is set, type,
        ''' reference $7, the designation variants $10/$10l/$10k/$10s/$10q, location, clerk $19/$19k
        ''' and remark $B. Empty values become ?? unless empty placeholders are removed. Errors only
        ''' show a message box.
        ''' </summary>
        Private Function LeseAktenstammdaten(ByRef voAktenstammdaten As clsTVAktenstammdaten, ByVal vsDiktatzeichen As String, ByVal vbKurzbezDrehen As Boolean) As Boolean
            ' Lesen der nichtperiodischen Daten einer bestimmten Akte
            ' $8 = Diktatzeichen des Benutzers
            ' $10 = Akten-Kurzbez. + Dreh-Langbez.
            ' $22 = Telefonnummer (Durchwahl) des Benutzers
            ' $25 = Aktennummer
            Try
                With voAktenstammdaten
                    .sDollar6 = RADatumsformat.GibRAdatumsformat(True)
                    .sDollar8 = vsDiktatzeichen
                    .sDollar22 = RARuntime.Instance.RAGetProfile(RARuntime.Instance.RABenutzer.lNummer, "Durchwahl", "", "Benutzer.ini")

                    If Not (myZentralakte Is Nothing) Then
                        Dim sAkKurzB As String
                        Dim sAktensachbearbeiter As String

                        .lAktentyp = myZentralakte.lAktenTyp

                        'Sachbearbeiter
                        sAktensachbearbeiter = myZentralakte.sAktensachbearbeiter
                        ' Built after myZentralakte is set, because NBGibDollar7 reads the file
                        ' directly.
                        .sDollar7 = NBGibDollar7(0)

                        sAkKurzB = myZentralakte.sAktenkurzbezeichnung
                        If Not String.IsNullOrEmpty(sAkKurzB) AndAlso oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("LeseAktenstammdaten", "Akte-Kurzbez (" & sAkKurzB.Length.ToString & "):  " & sAkKurzB)
                        End If

                        ' $10 then combines short and long designation according to setting 134
                        ' (see NBGibAktenbezeichnung).
                        .sDollar10l = myZentralakte.sAktenlangbezeichnung  'lang
                        ' Kurz + Lang in $10 mischen
                        .sDollar10 = NBGibAktenbezeichnung(sAkKurzB, .sDollar10l, vbKurzbezDrehen)

                        .sDollar10s = myZentralakte.sAktenkurzbezeichnung_1
                        .sDollar10q = myZentralakte.sAktenlangbezeichnung_1
                        .sDollarAOrt = myZentralakte.sAktenStandort(True)

                        ' When swapping, $10k is the swapped short designation. $10s reuses it if
                        ' it equals the short one, otherwise it is swapped on its own.
                        If vbKurzbezDrehen Then
                            .sDollar10k = NBdrehe(sAkKurzB)
                            If sAkKurzB = .sDollar10s Then
                                .sDollar10s = .sDollar10k
                            Else
                                .sDollar10s = NBdrehe(.sDollar10s)
                            End If
                        Else
                            .sDollar10k = sAkKurzB
                        End If

                        'Aktensachbearbeiter: Bezeichnung oder Kürzel
                        myZentralakte.bAktenSBVornameNachname = Not RARuntime.Instance.RADat(242).Contains("E")
                        ' The file property set just above from setting 242 (without E, first and
                        ' last name) changes how this designation is returned; $19k keeps the
                        ' clerk's short sign.
                        .sDollar19 = myZentralakte.sAktensachbearbeiterBezeichnung
                        .sDollar19k = sAktensachbearbeiter 'Kürzel

                        .sDollar25 = myZentralakte.sAktennummer

                        '$B
                        .sDollarB = myZentralakte.sAktenBemerkung
                    End If
                    ' $8 gets ?? even when empty placeholders are to be removed.
                    If Len(.sDollar8) = 0 Then
                        .sDollar8 = "??"
                    End If

                    If Not LeereBKPlatzhalterEntfernen() Then

                        If Len(.sDollar7) = 0 Then .sDollar7 = "??"
                        ' Feld mit "??" gefüllt, wenn leer
                        If Len(.sDollar10) = 0 Then .sDollar10 = "??"
                        If Len(.sDollar10s) = 0 Then .sDollar10s = "??"
                        If Len(.sDollar10q) = 0 Then .sDollar10q = "??"

                        If Len(.sDollar19) = 0 Then .sDollar19 = "??"
                        If Len(.sDollar19k) = 0 Then .sDollar19k = "??"

                        If Len(.sDollar22) = 0 Then .sDollar22 = "??"

                        If Len(.sDollar25) = 0 Then .sDollar25 = "??"
                    End If
                End With

                If oXPTrace.RADebugFlag() Then
                    With voAktenstammdaten
                        oXPTrace.Monitor("LeseAktenstammdaten", "Länge=" & IIf(.sDollar10 Is Nothing, String.Empty, .sDollar10).ToString.Length.ToString, _
                        "$10=" & IIf(.sDollar10 Is Nothing, String.Empty, .sDollar10).ToString)
                        oXPTrace.Monitor("LeseAktenstammdaten", "Länge=" & IIf(.sDollar10k Is Nothing, String.Empty, .sDollar10k).ToString.Length.ToString, _
                        "$10k=" & IIf(.sDollar10k Is Nothing, String.Empty, .sDollar10k).ToString)
                        oXPTrace.Monitor("LeseAktenstammdaten", "Länge=" & IIf(.sDollar10l Is Nothing, String.Empty, .sDollar10l).ToString.Length.ToString, _
                        "$10l=" & IIf(.sDollar10l Is Nothing, String.Empty, .sDollar10l).ToString)
                        oXPTrace.Monitor("LeseAktenstammdaten", "Länge=" & IIf(.sDollar10s Is Nothing, String.Empty, .sDollar10s).ToString.Length.ToString, _
                        "$10s=" & IIf(.sDollar10s Is Nothing, String.Empty, .sDollar10s).ToString)
                        oXPTrace.Monitor("LeseAKtenstammdaten", "Länge=" & IIf(.sDollar10q Is Nothing, String.Empty, .sDollar10q).ToString.Length.ToString, _
                        "$10q=" & IIf(.sDollar10q Is Nothing, String.Empty, .sDollar10q).ToString)
                    End With
                End If

            Catch ex As Exception
                MsgBox(Err.Description, 0, Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' True only if every bit of vlSK is set in mlSonderkuerzel; for the single-bit values used
        ''' here that is just that flag.
        ''' </summary>
        Private Function IstSonderkuerzelVorhanden(ByVal vlSK As Sonderkuerzel) As Boolean
            IstSonderkuerzelVorhanden = ((mlSonderkuerzel And vlSK) = vlSK)
        End Function
        ''' <summary>
        ''' Uses the VB Err object, which a Catch block fills from the caught exception, to show a
        ''' message box and record the same text in Fehlermeldung.
        ''' </summary>
        Private Sub GenerateErrorBackground(Optional ByVal vsVerursacher As String = "")
            Dim sFehlertext As String

            If Len(vsVerursacher) <> 0 Then
                sFehlertext = "Error#: " & Err.Number & vbCr & Err.Description & vbCr & "Verursacher: " & vsVerursacher
            Else
                sFehlertext = "Error#: " & Err.Number & vbCr & Err.Description
            End If
            MsgBox(sFehlertext)
            MerkeFehler(sFehlertext)
        End Sub

        ''' <summary>
        ''' Writes the file number as the runtime's last file number only when it differs from the
        ''' stored one.
        ''' </summary>
        Private Sub SetzeLetzteAktenNr(ByVal vsAktNr As String)

            If vsAktNr <> RARuntime.Instance.RALetzte_Aktennummer_holen Then
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("SetzeLetzteAktenNr", "Neue Aktennr wird geschrieben")
                End If
                RARuntime.Instance.RALetzte_Aktennummer_schreiben(vsAktNr)
            Else
                If oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("SetzeLetzteAktenNr", "Aktennr wurde nicht geändert")
                End If
            End If
        End Sub

        Private Function LeereBetreffzeilenLoeschen() As Boolean
            LeereBetreffzeilenLoeschen = Not RARuntime.Instance.RADat(280).Contains("L")
        End Function
        ''' <summary>
        ''' True means empty placeholders stay empty: set by the property, or when setting 280
        ''' contains no K.
        ''' </summary>
        Private Function LeereBKPlatzhalterEntfernen() As Boolean
            If mbLeerePhAusBKentfernen Then
                LeereBKPlatzhalterEntfernen = True
            Else
                LeereBKPlatzhalterEntfernen = Not RARuntime.Instance.RADat(280).Contains("K")
            End If
        End Function
        ''' <summary>
        ''' Newest message first: with B stored, adding A gives A, CR, B.
        ''' </summary>
        Private Sub MerkeFehler(ByVal vsText As String)

            If Len(gsGesammelteFehler) Then
                gsGesammelteFehler = vsText & Chr(13) & gsGesammelteFehler
            Else
                gsGesammelteFehler = vsText
            End If

        End Sub

        ''' <summary>
        ''' Normalises a ;-separated list to start with ; and not end with one, e.g. 3;12; becomes
        ''' ;3;12, so Split yields an empty first element. Empty or Nothing becomes ;.
        ''' </summary>
        Private Function VersetzeTrennerNachVorne(ByVal vsKette As String) As String

            If Right(vsKette, 1) = ";" Then vsKette = Microsoft.VisualBasic.Left(vsKette, Len(vsKette) - 1) 'wegen Sicherheit
            If Microsoft.VisualBasic.Left(vsKette, 1) <> ";" Then vsKette = ";" & vsKette

            VersetzeTrennerNachVorne = vsKette

        End Function

        ''' <summary>
        ''' Only for SQL storage, fills the contact preselection from AnsprechpartnerListe. First
        ''' entry 255 with more entries: the rest become the list and the number -255. 255 alone:
        ''' number 255 and no list. Otherwise all entries form the list with number 255, e.g. 4 and
        ''' 7 give '4;7;'. Returns True whenever a non-empty list was evaluated.
        ''' </summary>
        Private Function VorauswahlAP_SQL(ByRef oAktBet As galvolin.stm.clsAktenbeteiligter) As Boolean
            Dim bErgebnis As Boolean = False
            Dim sAuswahl As String = String.Empty

            Try
                If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                    oXPTrace.Monitor("VorauswahlAP_SQL")
                End If
                If SindAktenAufSQL() Then
                    If oAktBet.AnsprechpartnerListe IsNot Nothing Then
                        If oAktBet.AnsprechpartnerListe.Count > 0 Then
                            Dim sNr As String
                            Dim iAP As Integer
                            Dim iStart As Integer
                            If oAktBet.AnsprechpartnerListe(0).AnsprechpartnerNr = 255 Then
                                oAktBet.lAnsprechpartnerNr = 255
                                If oAktBet.AnsprechpartnerListe.Count > 1 Then
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("VorauswahlAP_SQL", "pre-multi-choice")
                                    End If
                                    iStart = 1
                                Else
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("VorauswahlAP_SQL", "show list")
                                    End If
                                    iStart = -1
                                End If
                            Else
                                If oXPTrace.RADebugFlag() Then
                                    oXPTrace.Monitor("VorauswahlAP_SQL", "single-choice")
                                End If
                                iStart = 0
                                oAktBet.lAnsprechpartnerNr = 255
                            End If
                            If iStart <> -1 Then
                                For iAP = iStart To oAktBet.AnsprechpartnerListe.Count - 1
                                    sNr = CStr(oAktBet.AnsprechpartnerListe(iAP).AnsprechpartnerNr)
                                    If oXPTrace.RADebugFlag() Then
                                        oXPTrace.Monitor("VorauswahlAP_SQL", "next: " & sNr)
                                    End If
                                    sAuswahl = sAuswahl & sNr & ";"
                                Next
                                oAktBet.sAusgewaehlteAnsprechpartner = sAuswahl
                                If iStart = 1 AndAlso sAuswahl.Length > 0 Then
                                    oAktBet.lAnsprechpartnerNr = -255
                                End If
                            End If
                            bErgebnis = True
                        ElseIf oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("VorauswahlAP_SQL", "List empty")
                        End If
                    ElseIf oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("VorauswahlAP_SQL", "List Nothing")
                    End If
                ElseIf oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("VorauswahlAP_SQL", "no SQL")
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.ErrOccured) Then
                    oXPTrace.Monitor("VorauswahlAP_SQL", sAuswahl, ex.Message)
                End If
                bErgebnis = False
            End Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                oXPTrace.Monitor("VorauswahlAP_SQL", CStr(bErgebnis))
            End If
            Return bErgebnis
        End Function

        ''' <summary>
        ''' A participant with contact number 0 and no stored list is set to -1, which
        ''' LeseBeteiligtendaten reads as explicitly no contact person.
        ''' </summary>
        Public Sub AnsprechpartnerAuswahlKeinerBleibtKeiner(ByRef oBeteiligter As galvolin.stm.clsAktenbeteiligter)
            'Bei 0 ist möglicherweise ein bewusst leer gelassener Ansprechpartner gewollt
            If oBeteiligter.lAnsprechpartnerNr = 0 AndAlso String.IsNullOrEmpty(oBeteiligter.sAusgewaehlteAnsprechpartner) Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                    oXPTrace.Monitor("AuswahlAP_kbk", "explizit keiner")
                End If
                oBeteiligter.lAnsprechpartnerNr = -1
            End If
        End Sub

        ''' <summary>
        ''' Copies one participant into the flat TVBeteiligterZurAkte record: address, contact index
        ''' and list, subject lines, an extra line from related participants, trimmed mark, status
        ''' text, info status, and court and insurer flags. vlBeteiligtentyp is only traced. On
        ''' Error Resume Next lets later steps run after a failing one, leaving that field as it
        ''' was.
        ''' </summary>
        Public Sub UebertrageBeteiligtendaten(ByRef oTVBeteiligter As BeteiligtenStrukturen.TVBeteiligterZurAkte _
            , ByVal oBeteiligter As stm.clsAktenbeteiligter, ByVal vlBeteiligtentyp As Integer, ByVal vlAnzM As Integer, ByVal vlAnzG As Integer)

            Dim sAkStaText As String = String.Empty
            On Error Resume Next
            Dim oAkBe As stm.clsAktenbeteiligter
            Dim oBeteilArr As clsBeteiligtenListe
            Dim ilBeteiligerIndex As Integer

            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethEnter) Then
                oXPTrace.Monitor("UebertragBeteiligtdaten", "Typ = " & vlBeteiligtentyp)
            End If

            oTVBeteiligter.lAdressNr = oBeteiligter.lAdressnummer
            ' Preselection runs only when no representative is set yet and the participant has
            ' neither contact number nor list.
            If oTVBeteiligter.lAdressNrVertreter = 0 Then
                If oBeteiligter.lAnsprechpartnerNr = 0 AndAlso String.IsNullOrEmpty(oBeteiligter.sAusgewaehlteAnsprechpartner) Then
                    If VorauswahlAP_SQL(oBeteiligter) Then
                        'alles schon erledigt
                    End If
                ElseIf oXPTrace.RADebugFlag() Then
                    oXPTrace.Monitor("UebertragBeteiligtdaten", "AP Index = " & oBeteiligter.lAnsprechpartnerNr.ToString)
                End If
            End If

            oTVBeteiligter.lAnsprechpartnerIndex = oBeteiligter.lAnsprechpartnerNr
            ' ±255 means several contacts, and the list is normalised to start with ;. Any other
            ' number carries no list.
            If Math.Abs(oTVBeteiligter.lAnsprechpartnerIndex) = 255 Then
                oTVBeteiligter.sAnsprechpartnerIndexe = VersetzeTrennerNachVorne(oBeteiligter.sAusgewaehlteAnsprechpartner)
            Else
                oTVBeteiligter.sAnsprechpartnerIndexe = Nothing
            End If
            oTVBeteiligter.sBetreff1 = oBeteiligter.sBetreffzeile1
            oTVBeteiligter.sBetreff2 = oBeteiligter.sBetreffzeile2
            oTVBeteiligter.sBetreff3 = oBeteiligter.sBetreffzeile3
            ' In notary files, the first subject line of the first court participant marked GB or
            ' HR fills sRechtschutzbetreff. In other files, a client takes it from the insurer
            ' whose sub-participant number equals the client's rank.
            If myZentralakte.lAktenTyp = galvolin.stm.clsAkte.EnumAktentyp.Notarakte Then
                Dim iB As Integer
                Dim icB As Integer
                icB = myZentralakte.colAktenbeteiligte.CountBeteiligte(galvolin.stm.RABeteiligtenArt.Korrespondenzanwälte)
                For iB = 0 To icB
                    oAkBe = myZentralakte.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.Korrespondenzanwälte, iB)
                    If Not oAkBe Is Nothing Then
                        Select Case Trim(oAkBe.sKennzeichen)
                            Case "GB", "HR"
                                oTVBeteiligter.sRechtschutzbetreff = oAkBe.sBetreffzeile1
                                Exit For
                        End Select
                    End If
                Next iB
                oAkBe = Nothing
            Else
                If oBeteiligter.lBeteiligtenArt = stm.RABeteiligtenArt.Auftraggeber_Beteiliger_Schuldner Then
                    Dim iRspIndex As Integer
                    Dim i As Integer
                    iRspIndex = oBeteiligter.lRangfolge
                    For i = 0 To iRspIndex
                        oAkBe = myZentralakte.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.RechtsschutzversichererBGverband, i)
                        If Not oAkBe Is Nothing Then
                            If oAkBe.lUnterbeteiligte = oBeteiligter.lRangfolge Then
                                oTVBeteiligter.sRechtschutzbetreff = oAkBe.sBetreffzeile1
                                Exit For
                            End If
                        End If
                    Next i
                    oAkBe = Nothing
                End If
            End If

            oTVBeteiligter.sZusatzkuerzel = Trim(oBeteiligter.sKennzeichen)

            ' Insolvency files pass their procedure status into the status text.
            If myZentralakte.lAktenTyp = galvolin.stm.clsAkte.EnumAktentyp.Insolvensakte Then
                sAkStaText = myZentralakte.sInsolvensverfahrensstatus
            End If

            ' The sub-participant number if set, else the rank; e.g. a second client without a sub
            ' number gives 2.
            If oBeteiligter.lUnterbeteiligte Then
                ilBeteiligerIndex = oBeteiligter.lUnterbeteiligte
            Else
                ilBeteiligerIndex = oBeteiligter.lRangfolge
            End If

            ' The list object takes gsWeitereBet in and returns it updated, so descriptions found
            ' for marks carry over to later participants.
            oBeteilArr = New clsBeteiligtenListe
            oBeteilArr.sWeitereBeteiligteBeschreibungZuKuerzel = gsWeitereBet
            oTVBeteiligter.sStatus = oBeteilArr.NBGibBezeichnung(oBeteiligter.lBeteiligtenArt, _
                myZentralakte.lAktenTyp, sAkStaText, oTVBeteiligter.sZusatzkuerzel, vlAnzM, vlAnzG, ilBeteiligerIndex)

            If oTVBeteiligter.sZusatzkuerzel = "Vertreter" Then
                oTVBeteiligter.sZusatzkuerzel = String.Empty
            End If

            gsWeitereBet = oBeteilArr.sWeitereBeteiligteBeschreibungZuKuerzel
            oBeteilArr = Nothing
            oTVBeteiligter.lAktenInfo = NBGibStatusFuerAktenInfo(oBeteiligter.lBeteiligtenArt)

            ' The court flag is the Korrespondenzanwälte kind, the same kind an Instanz request
            ' maps to.
            oTVBeteiligter.bGericht = oBeteiligter.lBeteiligtenArt = stm.RABeteiligtenArt.Korrespondenzanwälte
            oTVBeteiligter.bIstRSV = oBeteiligter.lBeteiligtenArt = stm.RABeteiligtenArt.RechtsschutzversichererBGverband

            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                oXPTrace.Monitor("UebertragBeteiligtdaten")
            End If

        End Sub

        ''' <summary>
        ''' Reformats a two-part salutation for RTF. ', sehr' keeps the comma and moves the rest to
        ''' a new paragraph, so 'Sehr geehrte Damen und Herren, sehr geehrter Herr' becomes 'Sehr
        ''' geehrte Damen und Herren,\par sehr geehrter Herr'. A CR before 'sehr' becomes a
        ''' paragraph mark and the address name is inserted before the first comma. Nothing returns
        ''' an empty string.
        ''' </summary>
        Private Function SehrWORD(ByVal vsBriefanrede As String, ByVal vsAdrName As String) As String
            Dim ilRSPos As Integer
            Dim vsRetWert As String = String.Empty

            If oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("SehrWORD", vsAdrName, vsBriefanrede)
            End If

            If Len(vsBriefanrede) <> 0 Then
                ilRSPos = InStr(vsBriefanrede, ", sehr")
                If ilRSPos <> 0 Then
                    vsBriefanrede = Microsoft.VisualBasic.Left(vsBriefanrede, ilRSPos) & "\par " & Mid(vsBriefanrede, ilRSPos + 2)
                Else
                    ilRSPos = InStr(vsBriefanrede, vbCr & "sehr")
                    If ilRSPos <> 0 Then
                        vsBriefanrede = Microsoft.VisualBasic.Left(vsBriefanrede, ilRSPos - 1) & "\par sehr " & Mid(vsBriefanrede, ilRSPos + 6)
                        vsBriefanrede = vsBriefanrede & ","
                        ilRSPos = InStr(vsBriefanrede, ",")
                        vsBriefanrede = Microsoft.VisualBasic.Left(vsBriefanrede, ilRSPos - 1) & " " & vsAdrName & Mid(vsBriefanrede, ilRSPos)
                    End If
                End If
            End If

            If vsBriefanrede IsNot Nothing Then
                vsRetWert = vsBriefanrede
            End If
            Return vsRetWert
        End Function

        ''' <summary>
        ''' Builds the file reference $7. When settings 146 and 141 do not select the encoded form
        ''' and GLOBAL.INI enables Dollar7benu, up to five digits of FormatDollar7 pick the parts.
        ''' Otherwise a default form is used, or the encoded form when those settings match.
        ''' </summary>
        Private Function NBGibDollar7(ByVal vlWho As Integer) As String
            ' Diese Funktion setzt $7 aus Aktennummer, Sachbearbeiter, Referat usw. nach dem
            ' eingestellten Format zusammen.

            Dim sDollar7 As String = String.Empty
            Dim sFormat As String
            Dim SSdbDir As String
            Dim LfNrString As String
            Dim AkNr6 As String
            Dim ArtString As String
            Dim AkNrLS As String
            Dim iForLen As Integer = 5
            Dim ii As Integer
            Dim fBe As Boolean
            Dim sSpacehalter As String = String.Empty
            Dim ldummi As Integer

            fBe = RARuntime.Instance.RADat(146).Contains("AL") Or RARuntime.Instance.RADat(141).Contains("A")

            If Not fBe Then
                ' Platzhalter Letzte Aktennummer mit Nummer aus der Kurzbezeichnung ergänzen
                If Helper.Contains(RARuntime.Instance.RAPlatz.sDatPath, "jura") _
                    Or Helper.AufParameterAktiv(80, 0) Then
                    ' When the data path check or parameter 80 applies, the digits after ' §' in
                    ' the short designation become a dash suffix with leading zeros dropped, e.g.
                    ' '§0042a' gives -42.
                    ldummi = InStr(myZentralakte.sAktenkurzbezeichnung, " §")
                    If ldummi > 0 Then

                        Dim lknrraw As String = Mid(myZentralakte.sAktenkurzbezeichnung, ldummi + 2)
                        Dim lknr As String
                        If Len(lknrraw) > 0 Then
                            For ii = 1 To Len(lknrraw)
                                lknr = Mid(lknrraw, ii, 1)
                                If Val(lknr) > 0 Or lknr = "0" Then
                                    sSpacehalter = sSpacehalter & lknr
                                    If sSpacehalter = "0" Then
                                        sSpacehalter = String.Empty
                                    End If
                                Else
                                    Exit For
                                End If
                            Next
                            ' ii goes back to 0 so the default form below still applies unless the
                            ' format loop runs.
                            ii = 0
                            If Len(sSpacehalter) > 0 Then
                                sSpacehalter = "-" & sSpacehalter
                            End If
                        End If
                    End If
                End If

                If Helper.DatenpoolAktiv() Then
                    SSdbDir = RARuntime.Instance.RAPlatz.sPoolPath
                Else
                    SSdbDir = RARuntime.Instance.RAPlatz.sDatPath
                End If
                SSdbDir = RARuntime.Instance.RAAddBackSlash(SSdbDir) & "BENUTZER\GLOBAL.INI"
                ' The format comes from BENUTZER\GLOBAL.INI in the pool directory when the data
                ' pool is active, else in the data directory.
                If Val(RARuntime.Instance.RAGetProfile("WINWORD2000", "Dollar7benu", "", SSdbDir)) = 1 Then
                    ' Formatstring holen
                    sFormat = RARuntime.Instance.RAGetProfile("WINWORD2000", "FormatDollar7", "1230", SSdbDir)
                    If sFormat.Length < iForLen Then iForLen = sFormat.Length

                    For ii = 1 To iForLen
                        ' Each digit appends one part: 1 number plus suffix, 2 clerk, 3 two-digit
                        ' department, 4 file type, 6 number without year, 7 two-digit year, 8 pool
                        ' folder name; other digits add nothing. Format 1230 with number 123/21,
                        ' clerk AB, department 5 gives 123/21AB05.
                        Select Case CInt(Mid(sFormat, ii, 1))
                            Case 0

                            Case 1
                                sDollar7 = sDollar7 & myZentralakte.sAktennummer & sSpacehalter
                            Case 2
                                sDollar7 = sDollar7 & myZentralakte.sAktensachbearbeiter
                            Case 3
                                sDollar7 = sDollar7 & Format(myZentralakte.lReferat, "00")
                            Case 4
                                sDollar7 = sDollar7 & myZentralakte.sAktenArt
                            Case 6
                                sDollar7 = sDollar7 & GetAktenNummer(myZentralakte.sAktennummer)
                            Case 7
                                ' Format "yy"
                                sDollar7 = sDollar7 & CDate("01.01." & GetAktenJahr(myZentralakte.sAktennummer)).ToString("yy")
                            Case 8
                                If Helper.DatenpoolAktiv() Then
                                    sDollar7 = sDollar7 & System.IO.Path.GetFileName(RARuntime.Instance.RAPlatz.sPoolPath).ToUpper()
                                End If
                        End Select
                    Next
                    ' With i in setting 100 the file type is appended, unless digit 4 already
                    ' placed it.
                    If RARuntime.Instance.RADat(100).Contains("i") Then
                        'nur wenn die Aktenart nicht schon im Format enthalten ist
                        If Not sFormat.Contains("4") Then
                            sDollar7 = sDollar7 & myZentralakte.sAktenArt
                        End If
                    End If
                End If
            End If

            ' ii is 0 only when the format loop did not run, so the default form applies then; a
            ' file number whose Val is 0 leaves $7 empty.
            If ii = 0 Then
                With myZentralakte
                    If Val(.sAktennummer) Then

                        LfNrString = Format(.lReferat, "00")

                        ' Encoded form: Helper.AktenNummerVerschluesseln writes into a
                        ' 20-character buffer, which is cut to the returned length.
                        If fBe Then
                            AkNr6 = .sAktennummer
                            ArtString = .sAktenArt
                            AkNrLS = Space(20)
                            Dim iLength As Integer
                            iLength = Helper.AktenNummerVerschluesseln( _
                                AkNrLS _
                                , AkNr6 _
                                , LfNrString _
                                , ArtString _
                                , myZentralakte.sAktensachbearbeiter _
                                , -1 _
                                , oXPTrace _
                                , True _
                            )
                            AkNrLS = Left(AkNrLS, iLength)
                            sDollar7 = AkNrLS
                        Else
                            ' Default form: number, space, clerk, two-digit department, e.g.
                            ' 123/21 AB05, plus the file type when setting 100 contains i.
                            sDollar7 = .sAktennummer & Space(1) & .sAktensachbearbeiter & LfNrString
                            If RARuntime.Instance.RADat(100).Contains("i") Then
                                sDollar7 = sDollar7 & .sAktenArt
                            End If
                        End If

                    End If
                End With
            End If
            Return sDollar7
        End Function
        ''' <summary>
        ''' Part before the first / plus the last dash suffix: 123/21-7 gives 123-7. Without / only
        ''' the suffix remains (-7), and with neither the result is empty.
        ''' </summary>
        Private Function GetAktenNummer(ByVal sAktennummer As String) As String

            Dim ii As Integer
            Dim lretNummber As String = String.Empty

            If sAktennummer IsNot Nothing Then
                ii = sAktennummer.IndexOf("/")
                If ii >= 0 Then
                    lretNummber = sAktennummer.Substring(0, ii)
                End If
                ii = sAktennummer.LastIndexOf("-")
                If ii >= 0 Then
                    lretNummber = lretNummber & sAktennummer.Substring(ii)
                End If
            End If
            Return lretNummber
        End Function
        ''' <summary>
        ''' Text between the first / and the last dash after it: 123/21-7 gives 21 and 123/2021
        ''' gives 2021. Without / the result is empty.
        ''' </summary>
        Private Function GetAktenJahr(ByVal sAktennummer As String) As String
            Dim ii As Integer
            Dim sAktzjahr As String = String.Empty

            If sAktennummer IsNot Nothing Then
                ii = sAktennummer.IndexOf("/")
                If ii >= 0 Then
                    sAktzjahr = sAktennummer.Substring(ii)
                End If
                ii = sAktzjahr.LastIndexOf("-")
                If ii >= 0 Then
                    sAktzjahr = sAktzjahr.Substring(0, ii)
                End If
            End If
            sAktzjahr = sAktzjahr.Replace("/", String.Empty)

            Return sAktzjahr
        End Function

        ''' <summary>
        ''' Instance participants are always courts; otherwise address numbers 90001..99999 count as
        ''' court addresses.
        ''' </summary>
        Private Function IstEsGerichtsadresse(ByVal bBeteiligterIstInstanz As Boolean, ByVal vlAdressNummer As Integer) As Boolean
            If bBeteiligterIstInstanz Then
                IstEsGerichtsadresse = True
            Else
                IstEsGerichtsadresse = ((vlAdressNummer > 90000) And (vlAdressNummer < 100000))
            End If
        End Function

        ''' <summary>
        ''' Combines short and long designation by setting 134. With K: short, space, long; when
        ''' swapping, setting 9 with d swaps only the short part first, else the whole text. With
        ''' only a lower-case k, the long one replaces the short one when present. Without k the
        ''' short one is used, swapped if requested.
        ''' </summary>
        Private Function NBGibAktenbezeichnung(ByVal sKurzBez As String, ByVal sLangBez As String, ByVal vbDrehen As Boolean) As String

            Dim sAkBez As String
            sAkBez = sKurzBez
            If InStr(UCase$(RARuntime.Instance.RADat(134)), "K") Then
                Dim sDrehi As String
                sDrehi = sLangBez
                If RARuntime.Instance.RADat(134).Contains("K") Then
                    If Not vbDrehen Then
                        sAkBez = sAkBez & " " & sDrehi
                    Else
                        If RARuntime.Instance.RADat(9).Contains("d") Then
                            sAkBez = NBdrehe(sAkBez)
                            sAkBez = sAkBez & " " & sDrehi
                        Else
                            sAkBez = sAkBez & " " & sDrehi
                            sAkBez = NBdrehe(sAkBez)
                        End If
                    End If
                Else
                    If sDrehi <> "" Then sAkBez = sDrehi
                    If vbDrehen Then sAkBez = NBdrehe(sAkBez)
                End If
            Else
                If vbDrehen Then sAkBez = NBdrehe(sAkBez)
            End If
            NBGibAktenbezeichnung = sAkBez

        End Function
        ''' <summary>
        ''' Swaps the parts around the first /: 'A ./. B' gives 'B ./. A', 'A / B' gives 'B / A',
        ''' 'A/B' gives 'B/A'. For the spaced forms the offsets take one character on each side of
        ''' the slash, and the result is trimmed.
        ''' </summary>
        Private Function NBdrehe(ByVal Bez As String) As String
            Dim iAkBez As Integer
            iAkBez = InStr(Bez, "/")
            If iAkBez Then
                If InStr(Bez, "./.") Then
                    ' erweitert um Leerstruktur
                    Dim bDruck As Boolean = Bez.Contains(" ./. ")
                    NBdrehe = Right$(Bez, Len(Bez) - iAkBez - 1) & IIf(bDruck, " ./. ", "./.").ToString & Left$(Bez, iAkBez - 2)
                Else
                    ' hier noch Trick für "Rechtsschutz- / Schadennummer"
                    If InStr(Bez, " / ") Then
                        NBdrehe = Right$(Bez, Len(Bez) - iAkBez - 1) & " / " & Left$(Bez, iAkBez - 2)
                    Else
                        NBdrehe = Right$(Bez, Len(Bez) - iAkBez) & "/" & Left$(Bez, iAkBez - 1)
                    End If
                End If
            Else
                NBdrehe = Bez
            End If

            Return NBdrehe.Trim()
        End Function

        ''' <summary>
        ''' Info status per kind: client 1, opponent and opposing counsel 3, insurer 4, court 0,
        ''' correspondence and any other kind 2.
        ''' </summary>
        Private Function NBGibStatusFuerAktenInfo(ByVal vlBeteilArt As stm.RABeteiligtenArt) As Integer
            Select Case vlBeteilArt
                Case galvolin.stm.RABeteiligtenArt.Auftraggeber_Beteiliger_Schuldner : Return 1
                Case galvolin.stm.RABeteiligtenArt.Gegner_Glaeubiger, galvolin.stm.RABeteiligtenArt.Gegnerbevollmächtigter : Return 3
                Case galvolin.stm.RABeteiligtenArt.RechtsschutzversichererBGverband : Return 4
                Case galvolin.stm.RABeteiligtenArt.Korrespondenzanwälte : Return 0
                Case galvolin.stm.RABeteiligtenArt.Korrespondenzbeteiligter : Return 2
            End Select
            Return 2
        End Function

        ''' <summary>
        ''' Maps a numeric participant kind to the tree's filter value; unlisted kinds, including
        ''' the 0 used for all participants, give 63.
        ''' </summary>
        Private Function WandleBeteiligtentypID(ByVal vlID As Integer) As stm.ui.XPABTree.eBeteiligtenArten
            Select Case vlID
                Case 4
                    Return 32
                Case 2
                    Return 8
                Case 9
                    Return 4
                Case 6
                    Return 16
                Case 1
                    Return 1
                Case 3
                    Return 2
            End Select
            Return 63
        End Function

        ''' <summary>
        ''' Changes only an ASCII first letter by 32 (A–Z or a–z). Umlauts and other characters stay
        ''' as they are, and empty input returns an empty string.
        ''' </summary>
        Private Function MacheErstenBuchstabenKleinOderGross(ByVal vsText As String, ByVal vbGross As Boolean) As String
            Dim liAsc As Integer
            Dim lsErgebnis As String = String.Empty

            If Len(vsText) Then
                liAsc = Microsoft.VisualBasic.Strings.Asc(Microsoft.VisualBasic.Left(vsText, 1))
                If vbGross Then
                    If (liAsc >= 97) And (liAsc <= 122) Then
                        lsErgebnis = Microsoft.VisualBasic.Strings.Chr(liAsc - 32) & Mid(vsText, 2)
                    Else
                        lsErgebnis = vsText
                    End If
                ElseIf (liAsc >= 65) And (liAsc <= 90) Then
                    lsErgebnis = Microsoft.VisualBasic.Strings.Chr(liAsc + 32) & Mid(vsText, 2)
                Else
                    lsErgebnis = vsText
                End If
            End If

            Return lsErgebnis
        End Function

        ''' <summary>
        ''' Counts participants per sub-participant number 1..9: kinds 3, 32 and 33 into varrMU,
        ''' kinds 9 and 34 into varrGU. Only elements 1..9 are reset and counted, so both arrays
        ''' need at least ten elements. Errors are only traced.
        ''' </summary>
        Public Sub NBGibAnzahlUnterbeteiligte(ByRef myAkte As galvolin.stm.clsAkte, ByRef varrMU() As Integer, ByRef varrGU() As Integer)
            Try
                Dim oAkBe As galvolin.stm.clsAktenbeteiligter
                Dim lBetTyp As galvolin.stm.RABeteiligtenArt
                Dim iBeteilIndex As Integer
                Dim i As Integer
                For i = 1 To 9 ' eins bis neun Indices
                    varrMU(i) = 0
                    varrGU(i) = 0
                Next i
                For i = 0 To myAkte.colAktenbeteiligte.Count - 1
                    oAkBe = myAkte.colAktenbeteiligte(i)
                    iBeteilIndex = oAkBe.lUnterbeteiligte
                    If iBeteilIndex > 0 And iBeteilIndex < 10 Then
                        lBetTyp = oAkBe.lBeteiligtenArt
                        Select Case lBetTyp
                            Case 3, 32, 33
                                varrMU(iBeteilIndex) = varrMU(iBeteilIndex) + 1
                            Case 9, 34
                                varrGU(iBeteilIndex) = varrGU(iBeteilIndex) + 1
                        End Select
                    End If
                Next i

            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.ErrOccured) Then
                    oXPTrace.Monitor("NBGibAnzUnterbet", "Fehler", ex.Message)
                End If
            End Try
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The first call marks the instance as disposed; later calls do nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(XPtraceSysDebug.MethLeave) Then
                        oXPTrace.Monitor("Dispose", sAufrufer)
                        oXPTrace.Dispose()
                        oXPTrace = Nothing
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Carries the form that is about to be shown to OnCenterForm handlers; the form is fixed
        ''' in the constructor.
        ''' </summary>
        Public Class CenterFormEventArgs
            Inherits EventArgs
            Private oDialog As Windows.Forms.Form
            Public ReadOnly Property Dialog() As Windows.Forms.Form
                Get
                    Return oDialog
                End Get
            End Property
            Public Sub New(ByVal oForm As Windows.Forms.Form)
                oDialog = oForm
            End Sub
        End Class
    End Class

End Namespace
