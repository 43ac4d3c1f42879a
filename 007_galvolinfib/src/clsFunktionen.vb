' Helper routines for the bookkeeping module: permission checks, checks for yearly booking data,
' splitting of file numbers, VAT extraction, statement-number storage in a per-year XML file, and
' generation of late-interest lines for a file account. The central path is leseAktenangaben. It
' walks a sorted DataView of journal rows, fetches file data through clsAktenroutinen, appends
' text to each row's Buchtext, and hands amounts to the three sozienanteileEintragen helpers,
' which add rows to the dataset's SozienTab. State shared across calls includes the cancel flag,
' the m_Aktengelesen level, the cached permission integers and Static locals in leseAktenangaben
' and holeSBName. Progress is reported through the three events, always in the order start, show
' and end.
Imports System.Data.OleDb
Imports System.IO
Imports selvolio.zv.core
Imports galvolin.dataModuleFibu
Imports Selvolio.ZV.Settings
Imports galvolin.common
Imports galvolin.common.ramain

Public NotInheritable Class clsFunktionen

    ''' <summary>
    ''' Each value is a bit number rather than a mask: isRecht tests bit 2^value of the cached
    ''' rights, so Buchen=0 checks mask 1 and Elster=12 checks mask 4096. Values 9 and 11 are not
    ''' assigned.
    ''' </summary>
    Public Enum eFibuRechte
    	Buchen = 0
    	JournalAnzeigen = 1
    	EÜRechnung = 2
    	Grafik = 3
    	KontenplanBearbeiten = 4
    	Sachkonten = 5
    	Finanzkontenübersicht = 6
    	Jahresabschluss = 7
    	Eigenverbrauch = 8
    	Elster = 12
    	Kontoimport = 10
        Mandantenumsatzliste = 13
    End Enum

    Public Enum eFibuIFunktionsart
        Journal = 0
        Saldenliste = 1
        altf = 2
        alts = 3
        AktenkontoBuchung = 4
        Kassenbuch = 5
        Tageweise = 6
        Kontenblätter = 7
        Umsatzliste = 8
        Kontoauszüge = 9
        EUER = 10
        EAusgangsrechnung = 11
        EEingangsrechnung = 12
        Kontenplan = 13
        Kontenverwaltung = 14
        Schnittstellen = 15
        Datev = 16
        Elster = 17
        Excel = 18
        Idea = 19
        Buchen = 20
        Afa = 21
        Sozien = 22
        Jahresabschluss = 23
        BWA = 24
        Kontoimport = 25
        Abstimmen = 26
        Grafik = 27
        JahresabschlussSaldenlisteVorVortrag = 28
        JahresabschlussSaldenlisteNachVortrag = 29
        Zahlungsliste = 30
        ZM = 31 'Zusammenfassende Meldung
        SaldenlistePDF = 32
        Opliste = 33
        ''' <summary>
        ''' Fibu-Aktivitätenliste
        ''' </summary>
        BetriebsErgebnis = 34
        ''' <summary>
        ''' SEPA-Zahlungsverkehr
        ''' </summary>
        Zahlungsverkehr = 35
    End Enum

    ''' <summary>
    ''' The values jump from 5 to 9, so code that stores or compares these numbers must not assume a
    ''' continuous range.
    ''' </summary>
    Public Enum eBuchungsArt
        baNurJournal = 0
        baSollstellung = 1
        baZahlung = 2
        baGutschrift = 3
        baGebuehrenrueckzahlung = 4
        baVorschuss = 5
        baSonstiges = 9
    End Enum

    Public Enum eArtSteuer
        Umsatzsteuer = 1
        UmsatzInnergemein = 2
        NichtSteuerbar = 3
        Vorsteuer = 4
        VorsteuerInnergemein = 5
        Kennzahl23 = 6
    End Enum

    ''' <summary>
    ''' Bit numbers in the same sense as eFibuRechte, passed to isRechtAkto; 6 and 10 to 12 are not
    ''' assigned.
    ''' </summary>
    Public Enum eAktoRechte
        Buchen = 0
        AnzeigeDrucken = 1
        Abrechnen = 2
        Sammeldruck = 3

        Mandatssaldenliste = 4
        Gesamtsalden = 5
        Loescchen = 7
        Saldenuebernahme = 8
        Bearbeiten = 9

        'Originäres Recht des alten AKTO
        UmbuchenDragDrop = 13

    End Enum

    ''' <summary>
    ''' The members take implicit values from 0 upward; BuchungenFürKontoVorhanden passes Keine so
    ''' the journal is loaded without group sums.
    ''' </summary>
    Public Enum eJournalGruppensummen
        Keine
        Fiko
        Sako
        MwStSatz
        Datum
        SB
        Akte
        Aktenkennzeichen
    End Enum

    ''' <summary>
    ''' Flags combined with Or and tested with And in leseAktenangaben. Every member is a distinct
    ''' power of two starting at 2, so even Keine is a set bit rather than zero, and ActenMitKurzBez
    ''' is only an alias of Aktenkurzbezeichnung (4). For example, Aktenkurzbezeichnung Or
    ''' BetreffGegner gives 4 + 32 = 36.
    ''' </summary>
    Public Enum eAktenAngaben
        Keine = 2 ^ 1
        Aktenkurzbezeichnung = 2 ^ 2
        BetreffMandant = 2 ^ 3
        BetreffRSV = 2 ^ 4
        BetreffGegner = 2 ^ 5
        KeineSozienLesen = 2 ^ 6
        ActenMitKurzBez = Aktenkurzbezeichnung
        Aktenkennzeichen = 2 ^ 7
    End Enum

    Public Enum eZiel
        Drucker = 0
        Excel = 1
        Clipboard = 2
    End Enum

    ''' <summary>
    ''' leseAktenangaben raises starteProgress once with the range 0 to Count-1, then ZeigeProgress
    ''' every 72 rows, then beendeProgress after the loop; a cancelled run raises no end event.
    ''' </summary>
    Public Delegate Sub starteProgressEventHandler(ByVal progMin As Integer, ByVal progMax As Integer, ByVal progValue As Integer)
    Public Event starteProgress As starteProgressEventHandler
    Public Delegate Sub ZeigeProgressEventHandler(ByVal progValue As Integer)
    Public Event ZeigeProgress As ZeigeProgressEventHandler
    Public Delegate Sub beendeProgressEventHandler()
    Public Event beendeProgress As beendeProgressEventHandler

    ''' <summary>
    ''' -1 means the value has not been read yet; the first rights check stores the value read from
    ''' the module INI, and every later check on this instance reuses it.
    ''' </summary>
    Private iRechteAktenkonto As Integer = -1, iRechteFinanzbuchhaltung As Integer = -1
    ''' <summary>
    ''' Checked once per row in leseAktenangaben, which then returns Nothing. Nothing in this class
    ''' resets it, so it stays set for later calls until the caller writes False.
    ''' </summary>
    Private m_bAbbruch As Boolean
    ''' <summary>
    ''' Read level for file data: 0 reads nothing, 1 reads the file record and 2 also reads the
    ''' parties for Betreff lines. leseAktenangaben only raises it, so a level reached in one call
    ''' persists into the next unless the caller resets it through the property.
    ''' </summary>
    Private m_Aktengelesen As Byte
    Private clsakt As stm.clsAktenroutinen

    Public WriteOnly Property bAbbruch() As Boolean
        Set(ByVal Value As Boolean)
            m_bAbbruch = Value
        End Set
    End Property

    Public Property Aktengelesen() As Byte
        Get
            Return m_Aktengelesen
        End Get
        Set(ByVal Value As Byte)
            m_Aktengelesen = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns " Name, Vorname" with a leading space for a known clerk abbreviation, or an empty
    ''' string when Exists finds none. Because the collection is a Static local, it is built on the
    ''' first call of each instance and then reused, so clerks added later are not seen by that
    ''' instance.
    ''' </summary>
    Public Function holeSBName(ByVal SBKuerzel As String) As String
        Static collsachb As stm.Sachbearbeiter.colSachbearbeiter
        Dim objsachbearbeiter As stm.Sachbearbeiter.clsSachbearbeiter

        If collsachb Is Nothing Then
            collsachb = New stm.Sachbearbeiter.colSachbearbeiter
        End If

        objsachbearbeiter = collsachb.Exists(SBKuerzel, stm.Sachbearbeiter.colSachbearbeiter.enumSachbearbeiterArt.RechtspflegerUndSachbearbeiter)

        If Not objsachbearbeiter Is Nothing Then
            Return " " & objsachbearbeiter.Name & ", " & objsachbearbeiter.Vorname
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Looks for the yearly booking file in the STEUER subfolder, named DAU plus the last two
    ''' digits of the year. A date in 2023 checks &lt;path&gt;\STEUER\DAU23. The message appears
    ''' only when the file is missing and bMsg is True.
    ''' </summary>
    Public Function DauExist(ByVal dtDate As Date, ByVal path As String, Optional ByVal bMsg As Boolean = True) As Boolean
        Dim es As String
        Dim u As Integer

        path = ramain.RARuntime.Instance.RAAddBackSlash(path) & "STEUER\"
        es = "DAU" & Right(Year(dtDate).ToString, 2)
        u = ramain.RARuntime.Instance.RAFileExist(path & es)

        DauExist = u <> 0

        If DauExist = False And bMsg = True Then
            MsgBox("Es gibt keine auswertbaren Buchungsdaten! ('" & es & "')", MsgBoxStyle.Information, "Eingabeüberprüfung")
        End If
    End Function

    ''' <summary>
    ''' A year of 0 means the current year. From 2002 on, the method returns the user's euro symbol;
    ''' earlier years get " DM" with a leading space.
    ''' </summary>
    Public Function GetWährung(Optional ByVal iJahrgang As Integer = 0) As String

        If iJahrgang = 0 Then iJahrgang = Year(Now)

        'Finanzbuchhaltung: Euro ab 2002
        If iJahrgang >= 2002 Then
            Return ramain.RARuntime.Instance.RABenutzer.sEuroZeichen
        End If
        Return " DM"
    End Function

    ''' <summary>
    ''' Splits a file number of the form "lfd/yy-sub" into its parts through the ByRef parameters.
    ''' Example: "123/21-2" gives 123 (Val stops at '/'), sub-file 2 and year 21, which becomes
    ''' 2021. "123/98" gives 1998. Only a hyphen after position 0 counts as a sub-file separator. A
    ''' sub-file value that does not fit a Byte ends in the Catch block. With jahrgang_zweistellig
    ''' set, the raw two-digit year is kept.
    ''' </summary>
    Public Sub trenneAkte(lsAkte As String, ByRef llfdNummer As Integer, ByRef iJahr As Integer, ByRef yUnterakte As Byte, Optional ByVal jahrgang_zweistellig As Boolean = False, Optional ByVal bMitMessage As Boolean = True)
        Dim sUnterakte As String = ""
        Try
            'Aktenlaufende Nummer
            llfdNummer = Val(lsAkte)

            'Unterakte
            If lsAkte.IndexOf("-") > 0 Then
                sUnterakte = lsAkte.Split("-"c)(1)
                lsAkte = lsAkte.Split("-"c)(0)
            End If

            yUnterakte = Val(sUnterakte)

            'Jahrgang

            'Im FOKO muss der Jahrgang unbedingt zw. 1900 und 2049 liegen
            iJahr = Val(Mid(lsAkte, InStr(lsAkte, "/") + 1))
            If jahrgang_zweistellig = False Then
                If iJahr < 50 Then
                    iJahr = iJahr + 2000
                ElseIf iJahr < 1900 Then
                    iJahr += 1900
                End If
            End If
        Catch ex As Exception
            If bMitMessage Then
                MsgBox(ex.Message.ToString & vbNewLine & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "trenneakte")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the VAT rate of the revenue account 8000 + lReferat for the current year; Referat 5
    ''' reads account 8005. A missing account raises an exception. A "0" is prefixed before parsing,
    ''' so "19" becomes "019" → 19 and an empty setting never reaches Parse. When the account has no
    ''' rate, the runtime's general rate in RADat(2) is used.
    ''' </summary>
    Public Shared Function getReferatSteuer(ByVal lReferat As Integer) As Decimal
        'für den lfd. akt. Veranlagungs- bzw. kl. Geschäftsbetrieb
        'wird der ger. MwSt-Satz des Referats zugewiesen

        Dim oKontenDaten As New KontenDaten(ramain.RARuntime.Instance.RAPlatz.sPoolPath)
        Dim cZeiger As KontenZeile = Nothing

        oKontenDaten.GetSachkonto(8000 + lReferat, cZeiger, Year(Now).ToString)

        If cZeiger Is Nothing Then Throw New Exception("Sachkonto: " & (8000 + lReferat).ToString & " ist nicht angelegt.")

        If (Not cZeiger.sMwSt Is Nothing) AndAlso (cZeiger.sMwSt.Trim.Length > 0) Then
            Return Decimal.Parse("0" & cZeiger.sMwSt)
        Else
            Return Decimal.Parse("0" & ramain.RARuntime.Instance.RADat(2))
        End If
    End Function

    ''' <summary>
    ''' Enriches every journal row in the view that has a file number with the file's short name,
    ''' reference mark and Betreff lines, according to the Aktenangaben flags. It appends these to
    ''' Buchtext and, unless KeineSozienLesen is set, writes partner-share rows to SozienTab. After
    ''' the file-linked pass, further passes add share rows for income rows without a file and for
    ''' expense accounts. The original RowFilter is restored at the end; Sort stays on Poolpath,
    ''' Aktennummer.
    ''' </summary>
    Public Function leseAktenangaben(ByVal AktenView As DataView, ByVal Aktenangaben As eAktenAngaben, ByRef fibuds As FibuDataset, Optional ByVal bJournal As Boolean = False, Optional ByVal bBGrafik As Boolean = False) As DataView

        ' These Static locals survive between calls on the same instance and remember the last
        ' file read, so consecutive rows of the same file do not trigger another read.
        Static sAkte As String = String.Empty
        Static sPool As String = String.Empty
        Static sSB As String = String.Empty
        Dim clsAkte As New stm.clsAkte
        Dim lDatumBeginn As Date, lDatumBis As Date
        Dim bBetreff As Boolean = False
        ' Saved so that the later passes can build their own filters on top of the caller's filter
        ' and put it back at the end.
        Dim sFilter As String = AktenView.RowFilter
        Dim andFilter As String = String.Empty
        Dim lZeit As TimeSpan

        If AktenView.RowFilter.Length > 0 Then andFilter = " and "

        ' The first pass sees only rows with a non-empty file number; rows without one are handled
        ' by the income pass further down.
        AktenView.RowFilter = AktenView.RowFilter & andFilter & "Aktennummer>''"

        ' Sorting by pool and file number keeps rows of one file adjacent, which makes the
        ' sAkte/sPool cache hit on repeated rows.
        AktenView.Sort = "Poolpath,Aktennummer"

        Try

            ' Clears the calculation mark on share rows left from earlier runs, so only rows added
            ' in this run count.
            For i As Integer = 0 To fibuds.SozienTab.Rows.Count - 1
                CType(fibuds.SozienTab.Rows(i), FibuDataset.SozienTabRow).bMitBerechnen = False
            Next

            Dim Zeilenlesen As New stm.clsAktenroutinen

            ' The base mode reads file-table entries only; Betreff flags add the parties, and
            ' share reading adds the partner data.
            Dim Leseart As stm.clsAktenroutinen.raEnumlleseart = stm.clsAktenroutinen.raEnumlleseart.laEinträgeAktentabelle


            ' Short name or reference mark needs the file record, so the level becomes 1. The
            ' Betreff check below may raise it to 2.
            If ((Aktenangaben And eAktenAngaben.Aktenkurzbezeichnung) = eAktenAngaben.Aktenkurzbezeichnung) _
                Or ((Aktenangaben And eAktenAngaben.Aktenkennzeichen) = eAktenAngaben.Aktenkennzeichen) Then
                m_Aktengelesen = 1
            End If

            If ((Aktenangaben And eAktenAngaben.BetreffGegner) = eAktenAngaben.BetreffGegner) _
                Or ((Aktenangaben And eAktenAngaben.BetreffMandant) = eAktenAngaben.BetreffMandant) _
                Or ((Aktenangaben And eAktenAngaben.BetreffRSV) = eAktenAngaben.BetreffRSV) Then
                Leseart = Leseart Or stm.clsAktenroutinen.raEnumlleseart.laBeteiligte
                ' bBetreff is set only when this call raises the level to 2, which forces a fresh
                ' read even for rows whose short name is already filled.
                If m_Aktengelesen < 2 Then
                    m_Aktengelesen = 2
                    bBetreff = True
                End If
            End If

            ' Share reading needs the file's partner shares, so at least level 1 is required.
            If Not ((Aktenangaben And eAktenAngaben.KeineSozienLesen) = eAktenAngaben.KeineSozienLesen) Then
                If m_Aktengelesen = 0 Then m_Aktengelesen = 1

                Leseart = Leseart Or stm.clsAktenroutinen.raEnumlleseart.lMitSoziengrafik
            End If

            RaiseEvent starteProgress(0, AktenView.Count - 1, 0)

            For i As Integer = 0 To AktenView.Count - 1
                ' Every 72nd row the method reports progress and lets Windows process messages,
                ' which is the only point where a cancel through bAbbruch can arrive during the
                ' loop.
                If i Mod 72 = 0 Then
                    RaiseEvent ZeigeProgress(i)
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' A cancel returns Nothing instead of the view.
                If m_bAbbruch = True Then Return Nothing

                With CType(AktenView(i).Row, FibuDataset.JournalTabRow)
                    'zuerst immer einmal die sichtbare Buchungstext-Spalte füllen...
                    .Buchtext = .Buchungstext_sicher
                    'Geändert, weil Akten mit gleicher lfd. Nummer aber unterschied-lichen Jahren so ausgelesen
                    'wurden als ob es die gleiche Akte wäre. Dadurch wurden Betreff bzw. Kurzbezeichnung nicht
                    'immer richtig aufgrund dieses Fehlers nicht gefüllt. Für Journal oder Spaltentext irrelevant
                    If .Aktennummer <> sAkte And m_Aktengelesen > 0 And (.Poolpath <> sPool Or sPool.Length = 0) Then
                        ' Within a new file, a read happens only when the short name is still
                        ' empty, Betreff text is wanted or shares are to be read. The cache keys
                        ' below are updated either way, and rows that are not read reuse the
                        ' clsAkte from the previous read.
                        If (.AktKurzBez.Length = 0) Or bBetreff Or (Aktenangaben And eAktenAngaben.KeineSozienLesen) <> eAktenAngaben.KeineSozienLesen Then

                            If .Poolpath.Length > 0 Then
                                ' A row from another pool reads its file from the data path plus
                                ' the pool folder; an empty string reads from the default pool.
                                Zeilenlesen.sAlternativerPool = ramain.RARuntime.Instance.RAPlatz.sDatPath & "\" & .Poolpath
                            Else
                                Zeilenlesen.sAlternativerPool = String.Empty
                            End If

                            clsAkte = Zeilenlesen.getakte_net(.Aktennummer, Leseart, False)

                        End If

                        sAkte = .Aktennummer
                        sPool = .Poolpath

                    End If

                    ' Fields are filled only when the last read returned a file number; a fresh
                    ' clsAkte without one leaves the row unchanged.
                    If ((clsAkte.sAktennummer) IsNot Nothing) And (CStr(clsAkte.sAktennummer).Length > 0) Then
                        .AktKurzBez = clsAkte.sAktenkurzbezeichnung
                        .Aktenkennzeichen = clsAkte.sAktenkennzeichen
                        ' Parties exist only at level 2. The call takes the first party of each
                        ' role, which is joined into up to three lines.
                        If m_Aktengelesen = 2 AndAlso clsAkte.colAktenbeteiligte IsNot Nothing Then

                            .sBetreffMandant = JoinBetreffs(clsAkte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.Mandant, 1))

                            .sBetreffGegner = JoinBetreffs(clsAkte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.Gegner, 1))

                            .sBetreffRSV = JoinBetreffs(clsAkte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.RA_StB_WP, 1))

                        End If

                        If .sBetreffMandant.Length > 0 Or .sBetreffGegner.Length > 0 Or .sBetreffRSV.Length > 0 Then
                            ' Placeholders in the Betreff lines are resolved against the file in
                            ' ZV_BUCHEN mode; each of the three texts is replaced separately.
                            Dim o As New galvolin.bu.wdm.XPlatzhalter(sAufruferInstanz:=Nothing)

                            o.xmodus = galvolin.bu.wdm.XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.ZV_BUCHEN
                            .sBetreffMandant = o.ReplaceRubrumWDM(clsAkte, .Aktennummer, .sBetreffMandant, "")
                            .sBetreffGegner = o.ReplaceRubrumWDM(clsAkte, .Aktennummer, .sBetreffGegner, "")
                            .sBetreffRSV = o.ReplaceRubrumWDM(clsAkte, .Aktennummer, .sBetreffRSV, "")

                            o = Nothing
                        End If
                    End If

                    ' The short name is added only outside journal mode. The appends run in a
                    ' fixed order on new lines: short name, Mandant, Gegner, RSV, then the share
                    ' text.
                    If ((Aktenangaben And eAktenAngaben.Aktenkurzbezeichnung) = eAktenAngaben.Aktenkurzbezeichnung) AndAlso .AktKurzBez.Length > 0 And Not bJournal Then
                        .Buchtext += vbNewLine & .AktKurzBez.ToString
                    End If

                    If ((Aktenangaben And eAktenAngaben.BetreffMandant) = eAktenAngaben.BetreffMandant) AndAlso .sBetreffMandant.Length > 0 Then
                        .Buchtext += vbNewLine & .sBetreffMandant.ToString
                    End If
                    If ((Aktenangaben And eAktenAngaben.BetreffGegner) = eAktenAngaben.BetreffGegner) AndAlso .sBetreffGegner.Length > 0 Then
                        .Buchtext += vbNewLine & .sBetreffGegner.ToString
                    End If
                    If ((Aktenangaben And eAktenAngaben.BetreffRSV) = eAktenAngaben.BetreffRSV) AndAlso .sBetreffRSV.Length > 0 Then
                        .Buchtext += vbNewLine & .sBetreffRSV.ToString
                    End If

                    If Not ((Aktenangaben And eAktenAngaben.KeineSozienLesen) = eAktenAngaben.KeineSozienLesen) Then

                        ' Only revenue accounts above 8000 and below 9000 get shares; with
                        ' bBGrafik the lower bound moves so that 8000 itself is included. For
                        ' example, 8400 qualifies and 4400 does not.
                        If .Sako > If(bBGrafik, "7999", "8000") And .Sako < "9000" Then
                            .sSozien = sozienanteileEintragen(fibuds,
                                                              .Aktennummer,
                                                              .ID,
                                                              .EinnahmeBrutto,
                                                              fibuds.SozienTab,
                                                              .bSoziengebucht,
                                                              .SB, .MwStBetrag,
                                                              CDec(Val(.MwStSatz)),
                                                              .Datum, .Sako,
                                                              clsAkte.clsInfoDatei.colSotietätsAnteile)
                            ' "ohne" marks a single 100 % row, which adds nothing to the visible
                            ' text.
                            If .sSozien.Length > 0 And .sSozien <> "ohne" Then
                                .Buchtext += vbNewLine & .sSozien
                            End If
                        End If
                    End If

                End With
            Next

            RaiseEvent beendeProgress()

            Call ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(16)

            ' The two passes below run only when shares are wanted; each replaces the first-pass
            ' filter built on the caller's original filter.
            If Not ((Aktenangaben And eAktenAngaben.KeineSozienLesen) = eAktenAngaben.KeineSozienLesen) Then

                lDatumBeginn = Now

                ' Income rows without a file number get one 100 % share row each, attributed to
                ' the row's clerk.
                AktenView.RowFilter = sFilter & If(sFilter.Length > 0, " and ", String.Empty) & " Aktennummer='' and Sako>8000 and Sako<9000"
                For j As Integer = 0 To AktenView.Count - 1
                    With CType(AktenView(j).Row, FibuDataset.JournalTabRow)
                        .sSozien = sozienanteileEintragen_Einnahmen(fibuds,
                                                                    .ID,
                                                                   .EinnahmeBrutto,
                                                                   fibuds.SozienTab,
                                                                        .bSoziengebucht,
                                                                        .SB, .MwStBetrag,
                                                                    .MwStSatz,
                                                                        .Datum,
                                                                        .Sako)
                    End With
                Next
                lDatumBis = Now
                lZeit = lDatumBis - lDatumBeginn
                Debug.Print("GS-ETragen: " & CInt(lZeit.TotalSeconds).ToString)

                lDatumBeginn = Now

                ' Expense accounts 4001 to 4999 get one 100 % share row each, whether or not a
                ' file number is present.
                AktenView.RowFilter = sFilter & If(sFilter.Length > 0, " and ", String.Empty) & "Sako>4000 and Sako<5000"
                For j As Integer = 0 To AktenView.Count - 1
                    With CType(AktenView(j).Row, FibuDataset.JournalTabRow)
                        .sSozien = sozienanteileEintragen_Ausgaben(fibuds,
                                                                   .Aktennummer,
                                                                   .ID,
                                                                   .Ausgabebrutto,
                                                                   fibuds.SozienTab,
                                                                        .SB, .MwStBetrag,
                                                                    .MwStSatz,
                                                                        .Datum,
                                                                        .Sako)
                    End With
                Next

            End If

            lDatumBis = Now
            lZeit = lDatumBis - lDatumBeginn
            Debug.Print("GS-ETragen: " & CInt(lZeit.TotalSeconds).ToString)

            ' Put back so the caller sees its own filter; the "Aktennummer>''" restriction and the
            ' pass filters are removed.
            AktenView.RowFilter = sFilter

        Catch ex As Exception
            ' An error is only shown; the view is still returned, with whatever rows were enriched
            ' before the error.
            MsgBox(ex.Message)

        End Try


        Return AktenView

    End Function

    Private Function JoinBetreffs(ByRef Beteiligter As stm.clsAktenbeteiligter) As String
        With Beteiligter
            If .sBetreffzeile1 Is Nothing Then Return String.Empty
            JoinBetreffs = .sBetreffzeile1
            If .sBetreffzeile2.Length > 0 Then JoinBetreffs &= vbNewLine & .sBetreffzeile2
            If .sBetreffzeile3.Length > 0 Then JoinBetreffs &= vbNewLine & .sBetreffzeile3

        End With
    End Function

    ''' <summary>
    ''' Writes share rows for one journal row. When the file has no shares or the booking is already
    ''' split, it adds one 100 % row with the full amount and the given VAT and returns "ohne".
    ''' Otherwise it adds one row per share above 0, with the amount rounded commercially and VAT
    ''' taken out of it at cMwStSatz. Example: gross 1190, share 40 % → 476.00, VAT at 19 →
    ''' 476·19/119 = 76.00. The return value is one text line per share with clerk, percentage and
    ''' amount; rounded parts may differ by a cent from the total.
    ''' </summary>
    Private Function sozienanteileEintragen(ByRef aFibuds As FibuDataset, ByVal sAktennummer As String, ByVal idJourTab As Integer, ByVal cBetrag As Decimal, ByRef sozietab As DataModuleFibu.FibuDataset.SozienTabDataTable, ByVal bSoziengebucht As Boolean, ByVal sSachbearbeiter As String, ByVal cMwStBetrag As Decimal, ByVal cMwStSatz As Decimal, ByVal dtDatum As Date, ByVal iSachkonto As Integer, ByVal colSotietätsAnteile As stm.colSozietaetsAnteile) As String

        Dim i As Integer, brAdd As Decimal
        Dim rcSozien As FibuDataset.SozienTabRow
        Dim eintrag As String = String.Empty

        Try

            If colSotietätsAnteile.Count = 0 Or bSoziengebucht = True Then

                rcSozien = aFibuds.SozienTab.NewSozienTabRow()

                With rcSozien
                    'ID-Verweis vom zugehörigen JournalTabRow
                    .zuIDJourTab = idJourTab
                    .SB = sSachbearbeiter
                    'Sozienanteil bei RA mit 100%
                    .cAnteil = 100
                    'der hundertprozentige Anteil entspricht dem Betrag der jeweils zugeh. Buchung
                    .cBetrag = cBetrag
                    'der Betrag ist eh brutto, weil der MwSt-Anteil im Sozienanteil zu rechnen ist (Berechnungsfaktor brutto/netto) 
                    .cMwSt = cMwStBetrag

                    brAdd += .cBetrag

                    .sAktennummer = sAktennummer
                    .iLfdNr = -1
                    ' The sort prefix "1" puts clerks with an assignment before the "2" rows
                    ' without one. The expense helper uses "5" and "6", so income rows always sort
                    ' ahead of expenses.
                    .SortSpalte = "1" & .SB
                    .Datum = dtDatum

                    If sSachbearbeiter.Length = 0 Then
                        .SB = "Ohne Zuordnung"
                        .SortSpalte = "2" & .SB
                    End If

                    .Einnahme = True
                    .bMitBerechnen = True

                    .iSachkonto = iSachkonto

                End With

                'z.B. für die RA-Grafik
                sozietab.AddSozienTabRow(rcSozien)

                eintrag = "ohne"

            Else

                For i = 0 To colSotietätsAnteile.Count - 1
                    'ID-Verweis vom zugehörigen JournalTabRow

                    If colSotietätsAnteile(i).dAnteil > 0 Then
                        rcSozien = aFibuds.SozienTab.NewSozienTabRow()

                        With rcSozien
                            .zuIDJourTab = idJourTab

                            .SB = colSotietätsAnteile(i).sSachbearbeiterKürzel
                            'Sozienanteil bei RA mit 100%
                            .cAnteil = colSotietätsAnteile(i).dAnteil
                            'der hundertprozentige Anteil entspricht dem Betrag der jeweils zugeh. Buchung
                            .cBetrag = ramain.RARuntime.Instance.RARundeKaufm(cBetrag * .cAnteil / 100)
                            .cMwSt = GetMWStBetrag(.cBetrag, cMwStSatz)

                            brAdd += .cBetrag

                            .sAktennummer = sAktennummer

                            ' iLfdNr keeps the share's index; single 100 % rows use -1.
                            .iLfdNr = i
                            .SortSpalte = "1" & .SB
                            .Datum = dtDatum

                            If eintrag.Length > 0 Then
                                eintrag += vbNewLine
                            End If
                            eintrag += (.SB & " " & (toStringN2(.cAnteil) & " %" & " = " & toStringN2(.cBetrag)))

                            .bMitBerechnen = True

                            .iSachkonto = iSachkonto

                        End With

                        'z.B. für die RA-Grafik
                        sozietab.AddSozienTabRow(rcSozien)

                    End If

                Next

            End If

            Return eintrag

        Catch ex As Exception
            ' Any failure yields an empty text, so the journal row shows no share line.
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Adds a 100 % income share row with no file number. The amount is only rounded, and the VAT
    ''' is taken out of it at cMwStSatz instead of using cMwStBetrag. The empty return value clears
    ''' sSozien on the calling row.
    ''' </summary>
    Private Function sozienanteileEintragen_Einnahmen(ByRef aFibuds As FibuDataset, ByVal idJourTab As Integer, ByVal cBetrag As Decimal, ByRef sozietab As DataModuleFibu.FibuDataset.SozienTabDataTable, ByVal bSoziengebucht As Boolean, ByVal sSachbearbeiter As String, ByVal cMwStBetrag As Decimal, ByVal cMwStSatz As Decimal, ByVal dtDatum As Date, ByVal iSachkonto As Integer) As String

        Dim rcSozien As FibuDataset.SozienTabRow

        Try

            rcSozien = aFibuds.SozienTab.NewSozienTabRow()
            With rcSozien
                'ID-Verweis vom zugehörigen JournalTabRow
                .zuIDJourTab = idJourTab
                .SB = sSachbearbeiter
                'Sozienanteil bei RA mit 100%
                .cAnteil = 100
                'der hundertprozentige Anteil entspricht dem Betrag der jeweils zugeh. Buchung
                .cBetrag = ramain.RARuntime.Instance.RARundeKaufm(cBetrag * .cAnteil / 100)
                .cMwSt = GetMWStBetrag(.cBetrag, cMwStSatz)
                .sAktennummer = ""
                .iLfdNr = -1
                .SortSpalte = "1" & .SB

                If sSachbearbeiter.Length = 0 Then
                    .SB = "Ohne Zuordnung"
                    .SortSpalte = "2" & .SB
                End If

                .Einnahme = True
                .Datum = dtDatum

                .bMitBerechnen = True

                .iSachkonto = iSachkonto

            End With

            'z.B. für die RA-Grafik
            sozietab.AddSozienTabRow(rcSozien)
            Return ""

        Catch ex As Exception
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Adds a 100 % expense share row with the passed VAT unchanged, marked as not income and
    ''' sorted under prefix "5"/"6". It returns "ohne" on success and "" on failure.
    ''' </summary>
    Private Function sozienanteileEintragen_Ausgaben(ByRef aFibuds As FibuDataset, ByVal sAktennummer As String, ByVal idJourTab As Integer, ByVal cBetrag As Decimal, ByRef sozietab As DataModuleFibu.FibuDataset.SozienTabDataTable, ByVal sSachbearbeiter As String, ByVal cMwStBetrag As Decimal, ByVal cMwStSatz As Decimal, ByVal dtDatum As Date, ByVal iSachkonto As Integer) As String

        Dim rcSozien As FibuDataset.SozienTabRow

        Try

            rcSozien = aFibuds.SozienTab.NewSozienTabRow

            With rcSozien
                'ID-Verweis vom zugehörigen JournalTabRow
                .zuIDJourTab = idJourTab
                .SB = sSachbearbeiter

                'Sozienanteil bei RA mit 100%
                .cAnteil = 100
                'der hundertprozentige Anteil entspricht dem Betrag der jeweils zugeh. Buchung
                .cBetrag = cBetrag
                .cMwSt = cMwStBetrag

                .sAktennummer = sAktennummer
                .iLfdNr = -1
                .SortSpalte = "5" & .SB
                .Datum = dtDatum

                If sSachbearbeiter.Length = 0 Then
                    .SB = "Ohne Zuordnung"
                    .SortSpalte = "6" & .SB
                End If

                .Einnahme = False
                .bMitBerechnen = True

                .iSachkonto = iSachkonto

            End With
            'z.B. für die RA-Grafik
            sozietab.AddSozienTabRow(rcSozien)
            Return "ohne"

        Catch ex As Exception
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Loads the stored rights integer on the first call (negative means not yet loaded) and
    ''' returns isRecht's answer for the bit number of the requested right.
    ''' </summary>
    Public Function isRechtAkto(ByVal iwelchesRecht As eAktoRechte, Optional ByVal bMitMeldung As Boolean = True) As Boolean

        If iRechteAktenkonto < 0 Then
            iRechteAktenkonto = ramain.RARuntime.Instance.RAReadRechteModulIni(1024, ramain.RARuntime.Instance.RAPlatz.sPoolPath, ramain.RARuntime.Instance.RABenutzer.lNummer)
        End If

        Return isRecht(iRechteFinanzbuchhaltung, iwelchesRecht, bMitMeldung)

    End Function

    ''' <summary>
    ''' Loads the finance rights once per instance and then answers from the cache; bMitMeldung
    ''' controls whether a denial shows a message.
    ''' </summary>
    Public Function isRechtFibu(ByVal iwelchesRecht As eFibuRechte, Optional ByVal bMitMeldung As Boolean = True) As Boolean

        If iRechteFinanzbuchhaltung < 0 Then
            iRechteFinanzbuchhaltung = ramain.RARuntime.Instance.RAReadRechteModulIni(8388608, ramain.RARuntime.Instance.RAPlatz.sPoolPath, ramain.RARuntime.Instance.RABenutzer.lNummer)
        End If

        Return isRecht(iRechteFinanzbuchhaltung, iwelchesRecht, bMitMeldung)

    End Function

    ''' <summary>
    ''' Builds the mask 2^bit; bit 12, for example, tests 4096. A result of 0 from RAIsModulRecht
    ''' counts as denied and shows the system-modal notice when requested.
    ''' </summary>
    Private Function isRecht(ByVal imodulrecht As Integer, ByVal iBitNumber As Integer, Optional ByVal bMitMeldung As Boolean = True) As Boolean

        If ramain.RARuntime.Instance.RAIsModulRecht(iRechteFinanzbuchhaltung, 2 ^ iBitNumber) = 0 Then
            If bMitMeldung = True Then MsgBox("Sie haben für diesen Programmteil bisher keine Berechtigung." & Chr(13) & "Bitte lassen Sie sich von Ihrem Systemverwalter das Recht für diesen Programmteil einräumen, wenn Sie mit dem Programmteil arbeiten müssen.", (MsgBoxStyle.Critical + MsgBoxStyle.OkOnly + MsgBoxStyle.SystemModal))
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Extracts the VAT contained in a gross amount and rounds it commercially: gross 119 at 19 →
    ''' 119·19/119 = 19.00; gross 107 at 7 → 7.00. A rate of 0 gives 0.
    ''' </summary>
    Public Shared Function GetMWStBetrag(cBrutto As Decimal, dSatz As Double) As Decimal
        Return ramain.RARuntime.Instance.RARundeKaufm(cBrutto * dSatz / (dSatz + 100))
    End Function

    ''' <summary>
    ''' Prefers the whole text of steuer\kanzlei.dat in the pool, read with the system ANSI code
    ''' page, when that file exists and is not empty. Otherwise it falls back to the runtime's
    ''' stored name; an empty stored name stays empty because Math.Max keeps the length at 0 or
    ''' more.
    ''' </summary>
    Public Function getKanzleiNameEÜ() As String

        'die Kanzlei.dat hat sich im Steuerverzeichnis befunden....

        Dim raf As New System.IO.FileInfo(RARuntime.Instance.RAPlatz.sPoolPath & IO.Path.DirectorySeparatorChar & "steuer" & IO.Path.DirectorySeparatorChar & "kanzlei.dat")

        If RARuntime.Instance.RAFileExist(raf.FullName) <> 0 Then
            If raf.Length > 0 Then
                Return FileIO.FileSystem.ReadAllText(raf.FullName, System.Text.Encoding.Default)
            End If
        End If

        ' The stored name without its last character, counted on the trimmed name.
        Dim sName As String = ramain.RARuntime.Instance.RAToAnsi(ramain.RARuntime.Instance.RADat(23)).Trim
        Return sName.Substring(0, Math.Max(sName.Length - 1, 0))

    End Function

    ''' <summary>
    ''' Builds a suffix of the form ", &lt;Text&gt; am dd.MM.yyyy HH:mm von XY", where XY is the
    ''' first two characters of the user's dictation code, from the current time.
    ''' </summary>
    Public Function AmUm(Optional ByVal Text As String = "gedruckt") As String
        Return ", " & Text & " am " & Now.ToString("dd.MM.yyyy HH:mm") & " von " & Left(RARuntime.Instance.RABenutzer.sDiktatzeichen, 2)
    End Function

    ''' <summary>
    ''' Maps one executable in the .NET program directory to the program keys it accepts.
    ''' </summary>
    Private Structure strucProgram
        Dim sExeFile As String
        Dim sKeys() As String
    End Structure

    ''' <summary>
    ''' Startet das zum Programmschlüssel gehörige Programm im Bin-Verzeichnis
    ''' </summary>
    Public Shared Function RunProgram(ByVal sProgKey As String, ByVal sArgs As String) As Boolean

        Dim myProzeß As New Diagnostics.Process
        Dim AllPrograms As New List(Of strucProgram)

        'Einrichtung der Programmliste zum Aufruf
        AllPrograms.Add(New strucProgram With {.sExeFile = "7.Aktenkonto.exe", .sKeys = {"C10", "C20", "C22"}})
        AllPrograms.Add(New strucProgram With {.sExeFile = "7.Kostenblatt.exe", .sKeys = {"C40", "C41"}})
        'Leer-F11-Fehler beheben: Der richtige Programmname ist 7.Finanzbuchhaltung.BWA.exe!
        AllPrograms.Add(New strucProgram With {.sExeFile = "7.Finanzbuchhaltung.BWA.exe", .sKeys = {"F19"}})

        For Each prog As strucProgram In AllPrograms
            If prog.sKeys.Contains(sProgKey) Then

                System.Windows.Forms.Application.UseWaitCursor = True

                myProzeß = Diagnostics.Process.Start(IO.Path.Combine(ramain.RARuntime.Instance.RAPlatz.sNETProgramDir, prog.sExeFile), "/M:" & sProgKey & " " & sArgs)

                System.Windows.Forms.Application.UseWaitCursor = False

                Exit For
            End If
        Next

        Return (myProzeß.Id <> 0)
    End Function

    ''' <summary>
    ''' Loads the whole journal of the given year into a fresh dataset and reports whether any row
    ''' has the account as Sako or Fiko. If loading fails, the result is False.
    ''' </summary>
    Public Function BuchungenFürKontoVorhanden(ByVal sJahr As String, ByVal sKontonummer As String) As Boolean

        Dim sfibuds As New FibuDataset
        Dim jDaten As New JournalDaten

        jDaten.afibuds = sfibuds
        Dim i = jDaten.journalFillBinary(sJahr, True, False, True, eJournalGruppensummen.Keine, "")

        If i = True Then

            sfibuds = jDaten.afibuds
            With sfibuds.JournalTab.DefaultView
                .RowFilter = "Sako='" & sKontonummer & "' or Fiko='" & sKontonummer & "'"
                If .Count > 0 Then Return True
            End With

        End If

        Return False

    End Function

    ''' <summary>
    ''' Stores the last statement number and the sheet flag per finance account in
    ''' pool\steuer\ausz&lt;year&gt;.xml. The file is read when present, the first row for the
    ''' account is updated or a new row is added, and the whole dataset is written back. Any error
    ''' is shown and returns False.
    ''' </summary>
    Public Shared Function SchreibeLetzteAuszugsnummer(ByVal Finanzkonto As Integer, ByVal LetzteAuszugsnummer As Integer, ByVal bMitBlatt As Boolean, ByVal Buchungsjahr As Integer) As Boolean

        'Auszugsnummernverlust, wenn die Router-Buchungen in der Saldenliste doppelt angezeigt werden
        '-> Aktualiesierte DataSources verwenden!
        Dim dsAuszugsnummer As New dataAuszugsnummer
        Dim xmlpath As String = ramain.RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\ausz" & Buchungsjahr.ToString & ".xml"

        Try

            If ramain.RARuntime.Instance.RAFileExist(xmlpath) <> 0 Then
                dsAuszugsnummer.ReadXml(xmlpath)
            End If

            With dsAuszugsnummer.Auszugsnummer.DefaultView
                .RowFilter = "Finanzkonto=" & Finanzkonto.ToString
                If .Count > 0 Then
                    With CType(.Item(0).Row, dataAuszugsnummer.AuszugsnummerRow)
                        .LetzteAuszugsnummer = LetzteAuszugsnummer
                        .bMitBlatt = bMitBlatt
                    End With
                Else
                    Dim neueZeile As dataAuszugsnummer.AuszugsnummerRow = dsAuszugsnummer.Auszugsnummer.NewAuszugsnummerRow
                    With neueZeile
                        .bMitBlatt = bMitBlatt
                        .Finanzkonto = Finanzkonto
                        .LetzteAuszugsnummer = LetzteAuszugsnummer
                    End With
                    dsAuszugsnummer.Auszugsnummer.AddAuszugsnummerRow(neueZeile)
                End If
            End With

            dsAuszugsnummer.WriteXml(xmlpath)

            Return True

        Catch exp As Exception
            MsgBox(exp.Message, MsgBoxStyle.Information, "Schreiben der letzten Auszugsnummer")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the last stored statement number plus 1 for the account and year, and sets bMitBlatt
    ''' from the stored row; if no row matches, bMitBlatt keeps the caller's value. A year of 0
    ''' returns 0. If the file is missing, a row with 0 exists only in memory, so the result is 1
    ''' and nothing is written. Example: stored 17 → 18. The account goes into the filter unquoted,
    ''' so it must be numeric text.
    ''' </summary>
    Public Shared Function NächsteAuszugsnummer(ByVal Finanzkonto As String, ByRef bMitBlatt As Boolean, ByVal Buchungsjahr As Integer) As Integer

        'Auszugsnummernverlust, wenn die Router-Buchungen in der Saldenliste doppelt angezeigt werden
        '-> Aktualiesierte DataSources verwenden!

        Dim dsAuszugsnummer As New dataAuszugsnummer
        Dim xmlpath As String = ""

        If Buchungsjahr = 0 Then
            Return 0
        Else
            xmlpath = ramain.RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\ausz" & Buchungsjahr.ToString & ".xml"
        End If

        If RARuntime.Instance.RAFileExist(xmlpath) <> 0 Then
            dsAuszugsnummer.ReadXml(xmlpath)
        Else
            Dim neueZeile As dataAuszugsnummer.AuszugsnummerRow = dsAuszugsnummer.Auszugsnummer.NewAuszugsnummerRow
            With neueZeile
                .bMitBlatt = False
                .Finanzkonto = Finanzkonto
                .LetzteAuszugsnummer = 0
            End With
            dsAuszugsnummer.Auszugsnummer.AddAuszugsnummerRow(neueZeile)
        End If

        With dsAuszugsnummer.Auszugsnummer.DefaultView
            .RowFilter = "Finanzkonto=" & Finanzkonto

            Dim iLetzte As Integer = 0

            If .Count > 0 Then
                iLetzte = CType(.Item(0).Row, dataAuszugsnummer.AuszugsnummerRow).LetzteAuszugsnummer
                bMitBlatt = CType(.Item(0).Row, dataAuszugsnummer.AuszugsnummerRow).bMitBlatt
            End If

            Return iLetzte + 1

        End With

    End Function

    ''' <summary>
    ''' Erstellt (Verzugs-)Zinsen Zeilen in der Aktendetailansicht
    ''' </summary>
    ''' <param name="lstAkto">Liste aller vorhandenen Aktenzeilen per DatenEingang</param>
    ''' <param name="curKontoSaldo">Konto-Saldo zum Kalkulationsdatum</param>
    ''' <param name="sAbZinsDatum">Start-Datum</param>
    ''' <param name="sZinssatz">Zinssatz in Prozent</param>
    Public Shared Sub Verzugszinsen(ByVal lstAkto As Aktenkonto.clsAktoList, ByVal curKontoSaldo As Decimal, ByVal sAbZinsDatum As DateTime, ByVal sZinssatz As Double)
        Dim engine As selvolio.math.Financial.IZinsengineAlternative = selvolio.math.Factory.GetZinsberechnerAlternative()
        Dim basisTabelle As IList(Of selvolio.math.Financial.SonderzinsEintrag) = Nothing

        Dim settingsZinsen = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings().Foko.Zinsen
        Dim lstVerzug As New List(Of Aktenkonto.clsAktoListItem)()
        Dim offeneGebuehren As Decimal = 0
        Dim gesamteVerzugszinsen As Decimal = 0
        Dim headerString = "+ Verzugszinsen ab " & sAbZinsDatum.ToShortDateString()

        'offene Gebühren soll mit "Ohne Sammelliste" / ohne AnfDatum und Mandanten (= nur aus dem akt. Akto) beginnen und über alle Aktenzeilen aufsummiert werden
        For Each item In lstAkto.OrderBy(Function(x) x.dtDatum)
            ' Only Gebuehr and Zahlung lines with a non-zero fee part change the open amount;
            ' lines dated before the start date change it without creating interest.
            If (item.eType = Aktenkonto.clsAktoListItem.eAktoItemType.Gebuehr AndAlso Decimal.Compare(item.dGebuehren, 0) <> 0) OrElse
               (item.eType = Aktenkonto.clsAktoListItem.eAktoItemType.Zahlung AndAlso Decimal.Compare(item.dGebuehren, 0) <> 0) Then

                'Zinsen bis zum aktuellen Aktenzeilendatum (Zinsen berechnen)
                If item.dtDatum > sAbZinsDatum Then
                    ' Only an open amount earns interest, as in the last period below.
                    If Decimal.Compare(offeneGebuehren, 0) > 0 Then
                        gesamteVerzugszinsen += CalcAndAdd(engine, basisTabelle, sAbZinsDatum, item.dtDatum, sZinssatz, offeneGebuehren, settingsZinsen, lstVerzug, lstAkto)
                    End If
                    sAbZinsDatum = item.dtDatum
                End If

                'Offene Spitze aktualiseren: Zahlungen:- / Gebuehren(=MwSt)+
                offeneGebuehren -= item.dGebuehren
            End If
        Next

        'Zinsen bis heute als letzter Schritt
        If (Decimal.Compare(offeneGebuehren, 0) > 0) Then
            gesamteVerzugszinsen += CalcAndAdd(engine, basisTabelle, sAbZinsDatum, DateTime.Today, sZinssatz, offeneGebuehren, settingsZinsen, lstVerzug, lstAkto)
        End If

        If (lstVerzug.Any()) Then
            ' The empty text lines before and after the block keep it visually apart from the
            ' account lines.
            lstAkto.Add(New Aktenkonto.clsAktoListItem(lstAkto) With {
                                    .eType = Aktenkonto.clsAktoListItem.eAktoItemType.Text
                                    })

            'Nun füllen wir die Verzugszinszeilen oder Überschrift+ZinssaldoZeile+SaldoZeile
            lstAkto.Add(New Aktenkonto.clsAktoListItem(lstAkto) With {
                                .eType = Aktenkonto.clsAktoListItem.eAktoItemType.Text,
                                .sText = headerString
                                })
            lstAkto.AddRange(lstVerzug)

            lstAkto.Add(New Aktenkonto.clsAktoListItem(lstAkto) With {
                        .eType = Aktenkonto.clsAktoListItem.eAktoItemType.Text,
                        .sText = "ZINSSALDO",
                        .dBetrag = Math.Round(gesamteVerzugszinsen, 2)
                        })

            ' A balance of 0 or below is shown as GESAMTFORDERUNG with |balance| plus interest; a
            ' positive balance is GUTHABEN with |balance| minus interest. Example: -500 with 12.34
            ' interest → 512.34. Chr(160) appends a non-breaking space.
            lstAkto.Add(New Aktenkonto.clsAktoListItem(lstAkto) With {
                        .eType = Aktenkonto.clsAktoListItem.eAktoItemType.Saldo,
                        .sText = If(Decimal.Compare(curKontoSaldo, 0) <= 0,
                                    "GESAMTFORDERUNG",
                                    "GUTHABEN") & Chr(160),
                        .dBetrag = If(Decimal.Compare(curKontoSaldo, 0) > 0,
                                        Decimal.Subtract(Math.Abs(curKontoSaldo), gesamteVerzugszinsen),
                                        Decimal.Add(Math.Abs(curKontoSaldo), gesamteVerzugszinsen)),
                        .eFontStyle = FontStyle.Bold
                        })

            lstAkto.Add(New Aktenkonto.clsAktoListItem(lstAkto) With {
                                    .eType = Aktenkonto.clsAktoListItem.eAktoItemType.Text})
        End If

    End Sub

    ''' <summary>
    ''' Computes linear interest for one period with the method chosen from the settings: the bank
    ''' method with February as 30 days or with 28/29 days, or otherwise Deutschland. It adds one
    ''' text line "rate% from - to aus amount" with the interest rounded to two places and returns
    ''' the unrounded interest, so Verzugszinsen sums exact values and rounds only for ZINSSALDO.
    ''' </summary>
    Private Shared Function CalcAndAdd(ByVal Zinsrechner As selvolio.math.Financial.IZinsengineAlternative,
                                   ByVal basisZinstabelle As IList(Of selvolio.math.Financial.SonderzinsEintrag),
                                   ByVal dtZinsDatumVon As DateTime,
                                   ByVal dtZinsDatumBis As DateTime,
                                   ByVal dZinsSatz As Decimal,
                                   ByVal dGebuehren As Decimal,
                                   ByVal zinssettings As Selvolio.ZV.Settings.ZvSettings.SettingsFoko.SettingsZinsen,
                                   ByRef lstVerzugszinsen As List(Of Aktenkonto.clsAktoListItem),
                                   ByRef lstAkto As Aktenkonto.clsAktoList) As Decimal

        Dim bankenmethode As Selvolio.Common.Settings.Setting(Of Boolean) = zinssettings.Bankenmethode
        Dim februar30Tage As Selvolio.Common.Settings.Setting(Of Boolean) = zinssettings.Februar30Tage
        Dim zinsmethode = If(bankenmethode.Value,
            If(februar30Tage.Value, selvolio.math.Financial.TZinsmethode.Bankenmethode_Februar_mit_30_Tage, selvolio.math.Financial.TZinsmethode.Bankenmethode_Februar_mit_28_und_29_Tage),
            selvolio.math.Financial.TZinsmethode.Deutschland)

        Dim zinstagZusaetzlich As Selvolio.Common.Settings.Setting(Of Boolean) = zinssettings.ZinstagZusaetzlich
        Dim lastDayIncluded As Boolean = zinstagZusaetzlich.Value
        Dim zinsresult = Zinsrechner.BerechneLineareVerzinsung(dtZinsDatumVon, dtZinsDatumBis,
                                        dGebuehren, dZinsSatz,
                                        Nothing, Nothing,
                                        lastDayIncluded,
                                        selvolio.math.Financial.Zinsintervall.Tag_im_Jahr, zinsmethode, basisZinstabelle, False)
        ' When the last day is not counted, the displayed end date moves back one day, so the line
        ' shows the last day that bears interest.
        If Not lastDayIncluded Then
            dtZinsDatumBis = dtZinsDatumBis.Subtract(TimeSpan.FromDays(1))
        End If

        lstVerzugszinsen.Add(New Aktenkonto.clsAktoListItem(lstAkto) With {
                .eType = Aktenkonto.clsAktoListItem.eAktoItemType.Text,
                .sText = String.Format("{0}% {1} - {2} aus {3}", modFunktionen.toStringN2(zinsresult.Zinssatz), dtZinsDatumVon.ToString("dd.MM.yyyy"), dtZinsDatumBis.ToString("dd.MM.yyyy"), RARuntime.Instance.RARunde(CDbl(dGebuehren))),
                .dBetrag = Math.Round(zinsresult.Zinsbetrag, 2)
                })

        Return zinsresult.Zinsbetrag
    End Function

    ''' <summary>
    ''' Function to decide whether to concat the file rename UA2020 ending...
    ''' </summary>
    ''' <returns>"u" on UA2020 logic needed, else string.empty</returns>
    Public Shared Function UA2020FilenameExtension(ByVal Aktennr As String) As String
        If Not IsUA2020Logic(Aktennr) Then Return String.Empty
        Return "u"   ' appendix to use as filename extension
    End Function

    ''' <summary>
    ''' Function to decide whether to implement the talrevik file rename UA2020 Logic...
    ''' </summary>
    ''' <returns>true/false: True = Logic executed for a subfile of an Akte from a year after 2020</returns>
    Public Shared Function IsUA2020Logic(ByVal Aktennr As String) As Boolean
        Dim bRegexForDe As Boolean = False

        If Aktennr.Contains("-") Then
            If Date.Today.Year > 2020 Then
                Dim AKTNR As New AktenNr(Aktennr)
                bRegexForDe = AKTNR.iJahrgang > 2020
            End If
        End If

        Return bRegexForDe
    End Function

End Class
