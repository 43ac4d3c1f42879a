' Posts bookings into the accounting files: open-item invoices, the journal file for the booking
' year, and the per-case account files. IBuchen_Buchen is the entry point and walks each main
' booking and its partial bookings in a fixed order: OPBuchen first, because it extends the
' booking text, then JournalBuchen, then AktenkontoBuchen or KostenblattBuchen. After that loop it
' may add interest, fee and ZV postings. The steps share state through the mutable clsHauptbuchung
' object and through the fields m_sMessage and iDateilänge, so a later step sees the text, amounts
' and partial-booking list as earlier steps left them.
Option Strict On
Option Explicit On
Imports talrevik.central.database.tier
Imports System.Reflection
Imports talrevik.business.stammdaten
Imports talrevik.business.finanzbuchhaltung
Imports talrevik.business.windowsdatamanager
Imports galvolin.common.ramain
Imports galvolin.stm
Imports galvolin.fib.OPListe
Public Class clsBuchenFile
    Implements IBuchen
    ''' <summary>
    ''' Progress events exposed through IBuchen for callers that track a posting run.
    ''' </summary>
    Event StarteProgress(cMax As Integer) Implements IBuchen.StarteProgress
    Event Progress(cPos As Integer) Implements IBuchen.Progress
    Event BeendeProgress() Implements IBuchen.BeendeProgress

    ''' <summary>
    ''' Number of the last invoice created by a Sollstellung in OPBuchen; cleared again for each
    ''' open-item entry.
    ''' </summary>
    Private m_sRechnungsnummer As String
    ''' <summary>
    ''' Status text for the caller: Buchungsstatus replaces it for each journal line and
    ''' AktenkontoBuchen appends to it.
    ''' </summary>
    Private m_sMessage As String
    ''' <summary>
    ''' Expected journal file length: Schreibebuchung sets it to the old file size plus the length
    ''' of each written field, and JournalBuchen_intern compares it with what it reads back
    ''' afterwards.
    ''' </summary>
    Private iDateilänge As Long
    ''' <summary>
    ''' Journal row built from the unconverted fields in Schreibebuchung while m_bStornoBuchung is
    ''' set.
    ''' </summary>
    Private m_NewStornoDatarow As FibuDataset.JournalTabRow
    ''' <summary>
    ''' Set once in the constructor; when true, Schreibebuchung passes the journal fields through
    ''' instCdy.xyz and wraps them in &lt;CN&gt; markers.
    ''' </summary>
    Private mbjournalVerschluesseln As Boolean
    Private m_bStornoBuchung As Boolean

    ''' <summary>
    ''' These dates and EUR_FAKTOR drive the amount conversion in AktenkontoBuchen for bookings
    ''' dated before DAT_EUR_AB.
    ''' </summary>
    Const DAT_DM_BIS As Date = #12/31/2001#
    Const DAT_EUR_AB As Date = #1/1/2002#
    Const EUR_FAKTOR As Decimal = 1.95583@

    Public Sub New()
        ' Reads the Journal entry of the DatenVerschluesselung section from global.ini in the
        ' benutzer folder; the flag is true only when the value is "ja", ignoring case.
        mbjournalVerschluesseln = RARuntime.Instance.RAGetProfile("DatenVerschluesselung", "Journal", String.Empty, RARuntime.Instance.RAPlatz.sDatPath & "\benutzer\global.ini").ToLower = "ja"
    End Sub

#Region "Bewegungsdaten buchen"
    ''' <summary>
    ''' Returns False at the first failing step, and postings already written for earlier bookings
    ''' or steps stay in place. The caller's objects are changed along the way (text, amounts and
    ''' the Teilbuchungen list).
    ''' </summary>
    Private Function IBuchen_Buchen(lstBuchungen As List(Of clsHauptbuchung)) As Boolean Implements IBuchen.Buchen
        For I As Integer = 0 To lstBuchungen.Count - 1
            For J As Integer = 0 To lstBuchungen(I).listTeilbuchungen.Count - 1
                ' Open items are handled before the journal so that invoice numbers added by
                ' OPBuchen appear in the journal and account texts. The "|" separates the original
                ' text from those additions.
                If lstBuchungen(I).listTeilbuchungen(J).listOPBuchungen.Count > 0 Then
                    If lstBuchungen(I).sBerechtigung <> "Aktenkonto abrechnen" And Right(lstBuchungen(I).sBuchungsText, 1) <> "|" Then
                        lstBuchungen(I).sBuchungsText &= "|"
                    End If
                    ' Only collective ZH settlements pass the current partial index; otherwise
                    ' OPBuchen always works on Teilbuchung 0.
                    If lstBuchungen(I).SammelAbrechnungZH = True Then
                        If OPBuchen(lstBuchungen(I), J) = False Then Return False
                    Else
                        If OPBuchen(lstBuchungen(I)) = False Then Return False
                    End If

                End If
                If J > 0 Then
                    'es gibt höchstens eine Bestands-Teilbuchung, wenn es um die Bankkonten geht 
                    lstBuchungen(I).cGesamtBetrag = 0
                End If
                ' A partial booking without a ledger account (lSachKonto 0 or less) writes no
                ' journal line.
                If lstBuchungen(I).listTeilbuchungen(J).lSachKonto > 0 Then
                    If JournalBuchen(lstBuchungen(I), J) = False Then Return False
                End If

                ' Collective settlements post each partial booking to the account file. Otherwise
                ' only the first partial booking is posted, and only when it has a case number and
                ' no collection fee is being charged; the fee branch below posts it instead.
                If lstBuchungen(I).SammelAbrechnungZH Then
                    If AktenkontoBuchen(lstBuchungen(I), J) = False Then Return False
                ElseIf J = 0 AndAlso lstBuchungen(I).listTeilbuchungen(J).sAktennummer.Length > 0 AndAlso lstBuchungen(I).HebegebuehrBerechnen = False Then
                    ' Honorarauslagen go to a cost sheet instead of the account file only when
                    ' RADat(607) contains "J".
                    If lstBuchungen(I).listTeilbuchungen(J).cHonorarauslagen <> 0 And RARuntime.Instance.RADat(607).Contains("J") Then
                        If KostenblattBuchen(lstBuchungen(I)) = False Then Return False
                    Else
                        If AktenkontoBuchen(lstBuchungen(I)) = False Then Return False
                    End If
                End If
            Next

            ' Turns the same main booking into a single interest entry: the list is cut to its
            ' first element, type "8Z", amount in Gebühren, and lFinanzKonto 0 so that
            ' AktenkontoBuchen uses the case number as the counter text. The fee block below then
            ' sees this changed object.
            If lstBuchungen(I).Kostenzinsen.Kostenzinsen <> 0 Then
                'Kostenzinsen ins Aktenkonto buchen
                While lstBuchungen(I).listTeilbuchungen.Count > 1
                    lstBuchungen(I).listTeilbuchungen.RemoveAt(1)
                End While
                lstBuchungen(I).sAktenBuchungsArt = "8Z"
                lstBuchungen(I).cGesamtBetragAkte = lstBuchungen(I).Kostenzinsen.Kostenzinsen
                lstBuchungen(I).sBuchungsText = lstBuchungen(I).Kostenzinsen.Buchungstext
                lstBuchungen(I).lFinanzKonto = 0
                lstBuchungen(I).listTeilbuchungen(0).cFremdgeld = 0
                lstBuchungen(I).listTeilbuchungen(0).cGebuehren = lstBuchungen(I).cGesamtBetragAkte
                lstBuchungen(I).listTeilbuchungen(0).cMwstSatz = 0
                If AktenkontoBuchen(lstBuchungen(I)) = False Then Return False
            End If

            ' Posts the main booking first, since the loop skipped it, then reuses the object for
            ' an "Ho" fee entry with the fee as negative Gebühren. For example, Betrag 50 gives
            ' cGebuehren -50.
            If lstBuchungen(I).HebegebuehrBerechnen Then
                If AktenkontoBuchen(lstBuchungen(I)) = False Then Return False
                While lstBuchungen(I).listTeilbuchungen.Count > 1
                    lstBuchungen(I).listTeilbuchungen.RemoveAt(1)
                End While
                lstBuchungen(I).sAktenBuchungsArt = "Ho"
                lstBuchungen(I).cGesamtBetragAkte = lstBuchungen(I).Hebegebuehr.Betrag
                lstBuchungen(I).sBuchungsText = lstBuchungen(I).Hebegebuehr.Buchungstext
                lstBuchungen(I).lFinanzKonto = 0
                lstBuchungen(I).listTeilbuchungen(0).cFremdgeld = 0
                lstBuchungen(I).listTeilbuchungen(0).cGebuehren = -lstBuchungen(I).cGesamtBetragAkte
                lstBuchungen(I).listTeilbuchungen(0).cMwstSatz = lstBuchungen(I).Hebegebuehr.MwStSatz
                If AktenkontoBuchen(lstBuchungen(I)) = False Then Return False

                ' Offsetting turns the entry into "h*": Fremdgeld -|fee| plus an added second
                ' Teilbuchung with Gebühren +|fee|. For Betrag 50 this gives Fremdgeld -50 and
                ' Gebühren +50. With two partial bookings, AktenkontoBuchen takes its combined
                ' path.
                If lstBuchungen(I).Hebegebuehr.Ausgleichen = True Then
                    lstBuchungen(I).sAktenBuchungsArt = "h*"
                    lstBuchungen(I).sBuchungsText = "Umb Fremdgeld/Hebegebühr"
                    lstBuchungen(I).listTeilbuchungen(0).cFremdgeld = -Math.Abs(lstBuchungen(I).cGesamtBetragAkte)
                    lstBuchungen(I).listTeilbuchungen(0).cGebuehren = 0
                    lstBuchungen(I).listTeilbuchungen(0).cMwstSatz = 0

                    'Bruttohebegebühr als Gebühr hinzufügen
                    Dim clstb As New clsTeilBuchung
                    clstb.cGebuehren = Math.Abs(lstBuchungen(I).cGesamtBetragAkte)
                    clstb.cMwstSatz = lstBuchungen(I).Hebegebuehr.MwStSatz
                    lstBuchungen(I).listTeilbuchungen.Add(clstb)
                    ' The amount is cleared because the account line is built from the Zusatzdaten
                    ' totals of both partial bookings.
                    lstBuchungen(I).cGesamtBetragAkte = 0

                    If AktenkontoBuchen(lstBuchungen(I)) = False Then Return False
                End If

            End If

            ' The second argument tells the claim-account posting whether the first partial
            ' booking carries Honorarauslagen.
            If lstBuchungen(I).bZVbuchen Then
                If clsFokoFunktionen.ForderungskontoBuchen(lstBuchungen(I).ZVBuchung, (lstBuchungen(I).listTeilbuchungen(0).cHonorarauslagen <> 0)) = False Then Return False
            End If
        Next

        Return True
    End Function

    Public Function Buchen(clsBuchung As clsHauptbuchung) As Boolean Implements IBuchen.Buchen

    End Function

    ReadOnly Property Buchungsmeldung As String Implements IBuchen.Buchungsmeldung
        Get
            Return m_sMessage
        End Get
    End Property

    ReadOnly Property Rechnungsnummer As String Implements IBuchen.Rechnungsnummer
        Get
            Return m_sRechnungsnummer
        End Get
    End Property

    ''' <summary>
    ''' Handles every open-item entry of one partial booking according to BuchungsArt: a payment
    ''' against an invoice, a credit note, or a new invoice. Invoice numbers are appended to
    ''' clsHaupt.sBuchungsText, and the last step strips a trailing comma. Returns False when
    ''' Zahlung fails, when Gutschrift returns RGNR_DEFAULT, or when the credit update fails.
    ''' </summary>
    Private Function OPBuchen(clsHaupt As clsHauptbuchung, Optional iteil As Integer = 0) As Boolean
        Dim sRechnungsnummer As String = String.Empty
        Dim bNewRechnung As Boolean
        With clsHaupt.listTeilbuchungen(iteil)
            For I As Integer = 0 To .listOPBuchungen.Count - 1

                m_sRechnungsnummer = String.Empty
                bNewRechnung = False

                ' A payment is applied only when a deduction is given and the entry refers to a
                ' real invoice rather than RGNR_DEFAULT.
                If clsHaupt.BuchungsArt = clsFunktionen.eBuchungsArt.baZahlung Then
                    'es gibt immer nur einen Dataset
                    If .listOPBuchungen(I).listOPBuchTeilSatz(0).Abzugsbetrag <> 0 And .listOPBuchungen(I).RgNr <> OPBuchSatz.RGNR_DEFAULT Then
                        ' ID and amounts are taken from the first partial record before Fill_Data
                        ' is called with the invoice number, so Zahlung receives the values
                        ' supplied by the caller.
                        Dim iZahlteilsatzID As Integer = .listOPBuchungen(I).listOPBuchTeilSatz(0).TeilsatzID
                        Dim cZahlung As Decimal = .listOPBuchungen(I).listOPBuchTeilSatz(0).Abzugsbetrag
                        Dim cZahlungsAuslagen As Decimal = .listOPBuchungen(I).listOPBuchTeilSatz(0).AbzugAuslagen

                        'document[i]to beim import seiten waren rgdaten[i]gefüllt
                        '(story 235)
                        .listOPBuchungen(I).Fill_Data(.listOPBuchungen(I).RgNr)

                        If .listOPBuchungen(I).Zahlung(iZahlteilsatzID, cZahlung, cZahlungsAuslagen) = False Then
                            Return False
                        End If
                        ' Appends the invoice number once, with " R" when a partial-record ID
                        ' above zero is used. For example, RgNr 123 with ID 2 adds " 123 R,". The
                        ' trailing comma is removed at the end of the method.
                        If clsHaupt.sBerechtigung <> "Aktenkonto abrechnen" And clsHaupt.sBuchungsText.Contains(.listOPBuchungen(I).RgNr & If(iZahlteilsatzID > 0, " R", "")) = False Then
                            clsHaupt.sBuchungsText &= " " & .listOPBuchungen(I).RgNr & If(iZahlteilsatzID > 0, " R", "") & ","
                        End If
                        bNewRechnung = True
                    End If
                    'Hier darf nichts Schließen stehen. Ein aktennnummer kann auf unterschiedliche
                    'Rechnungstypen stellbar sein (z.B- auf Verbindlichkeit und OP).
                ElseIf clsHaupt.BuchungsArt = clsFunktionen.eBuchungsArt.baGutschrift Then
                    ' Values are kept before Fill_Data so that the credit amount and the original
                    ' number are the caller's.
                    Dim iSplitID As Integer = .listOPBuchungen(I).listOPBuchTeilSatz(0).TeilsatzID
                    Dim cSplitAbzug As Decimal = .listOPBuchungen(I).listOPBuchTeilSatz(0).Abzugsbetrag
                    Dim sRechNummer As String = .listOPBuchungen(I).RgNr

                    'document[i]to beim import seiten waren rgdaten[i]gefüllt
                    '(story 235)
                    .listOPBuchungen(I).Fill_Data(.listOPBuchungen(I).RgNr)
                    ' A credit counts as partial unless it equals the full invoice amount exactly.
                    ' For example, RgBetrag 200 with deduction 200 gives a full credit, and
                    ' deduction 50 gives a partial one.
                    Dim bGutschriftPartiell As Boolean = True
                    If .listOPBuchungen(I).RgBetrag = cSplitAbzug Then
                        bGutschriftPartiell = False
                    End If

                    ' Gutschrift returns the number of the new credit document, and RGNR_DEFAULT
                    ' means it failed.
                    .sRechnungsnummer = .listOPBuchungen(I).Gutschrift(cSplitAbzug, iSplitID)
                    If .sRechnungsnummer = OPBuchSatz.RGNR_DEFAULT Then Return False

                    'nun muss die offene Gutschrift korrigiert werden
                    Dim clsOPButeilsatz As OPBuchSatz
                    ' The invoice is loaded again as a new object, and its first partial record's
                    ' open amount is reduced by the credited sum. For example, open 200 minus 50
                    ' leaves 150.
                    clsOPButeilsatz = New OPBuchSatz(.listOPBuchungen(I).RgNr)
                    clsOPButeilsatz.Stornobetrag = cSplitAbzug
                    With clsOPButeilsatz.listOPBuchTeilSatz(0)
                        .BetragOffen -= cSplitAbzug
                        If clsOPButeilsatz.Update_Rechnung(1) = False Then Return False
                    End With
                    If clsHaupt.sBuchungsText.Contains(.listOPBuchungen(I).RgNr & If(iSplitID > 0, " R", "")) = False Then
                        clsHaupt.sBuchungsText &= " " & .listOPBuchungen(I).RgNr & If(iSplitID > 0, " R", "")
                    End If
                    clsHaupt.sBuchungsText &= " durch Rechnung " & .sRechnungsnummer


                    ' Removes every "|" and puts a single one at the very end. For example, "Text|
                    ' 123 durch Rechnung 456" becomes "Text 123 durch Rechnung 456|".
                    clsHaupt.sBuchungsText = clsHaupt.sBuchungsText.Replace("|", "") & "|"

                    'document[i]to beim import seiten waren rgdaten[i]gefüllt
                    '(story 235)
                    Dim rgDaten As New business.fib.Rechnungen.RGDaten
                    rgDaten.RgNummer = sRechNummer
                    rgDaten.Akte = .sAktennummer
                    rgDaten.Betrag = toStringN2(cSplitAbzug)
                    rgDaten.Datum = .listOPBuchungen(I).RgDatum
                    rgDaten.Empfängername = .listOPBuchungen(I).listOPBuchTeilSatz(0).Adresse
                    rgDaten.Programmteil = clsHaupt.sBerechtigung
                    rgDaten.StornoRGNummer = .sRechnungsnummer
                    rgDaten.StornoDatum = rgDaten.Datum
                    rgDaten.TeilStorno = bGutschriftPartiell
                    rgDaten.StornoBetrag = rgDaten.Betrag
                    Dim clsRGOrdner As New business.fib.Rechnungen.clsEintragenInRGOrdner
                    Try
                        clsRGOrdner.BelegEintragen(rgDaten)
                    Catch ex As Exception

                    End Try
                    bNewRechnung = True
                ElseIf clsHaupt.BuchungsArt = clsFunktionen.eBuchungsArt.baSollstellung Then  'neue RG stellen
                    ' Save_NewRechnung returns the new number, or RGNR_DEFAULT when no invoice was
                    ' stored.
                    m_sRechnungsnummer = .listOPBuchungen(I).Save_NewRechnung
                    If m_sRechnungsnummer <> OPBuchSatz.RGNR_DEFAULT Then
                        bNewRechnung = True
                        ' " Rg." is added before the number only when the booking carries a ZV
                        ' mark.
                        If clsHaupt.sZVKennzeichen.Length > 0 Then
                            clsHaupt.sBuchungsText &= " Rg."
                        End If
                        clsHaupt.sBuchungsText &= " " & m_sRechnungsnummer
                        .sRechnungsnummer = m_sRechnungsnummer

                        ' For advance invoices with Auslagen, the absolute GKV part is added to
                        ' the text with the user's currency sign.
                        If .listOPBuchungen(I).Typ = OPTyp.optVorschuss And .listOPBuchungen(I).RGAuslagen <> 0 Then
                            clsHaupt.sBuchungsText &= "  (davon GKV: " & toStringN2(Math.Abs(.listOPBuchungen(I).RGAuslagen)) & RARuntime.Instance.RABenutzer.sEuroZeichen & ")"
                        End If
                    End If
                    ' The folder entry uses .sRechnungsnummer of the partial booking, and any
                    ' exception from BelegEintragen is swallowed.
                    Dim rgDaten As New business.fib.Rechnungen.RGDaten
                    rgDaten.RgNummer = .sRechnungsnummer
                    rgDaten.Akte = .sAktennummer
                    rgDaten.Betrag = toStringN2(.listOPBuchungen(I).RgBetrag)
                    rgDaten.Datum = .listOPBuchungen(I).RgDatum
                    rgDaten.Empfängername = .listOPBuchungen(I).listOPBuchTeilSatz(0).Adresse
                    rgDaten.Programmteil = clsHaupt.sBerechtigung
                    rgDaten.StornoRGNummer = ""
                    Dim clsRGOrdner As New business.fib.Rechnungen.clsEintragenInRGOrdner
                    Try
                        clsRGOrdner.BelegEintragen(rgDaten)
                    Catch ex As Exception

                    End Try

                End If
            Next

        End With
        ' Removes one trailing comma left by the payment branch. For example, "Zahlung| 123,"
        ' becomes "Zahlung| 123", while text ending in a digit is kept unchanged.
        clsHaupt.sBuchungsText = Mid(clsHaupt.sBuchungsText, 1, Len(Trim(clsHaupt.sBuchungsText)) - 1) & Replace(Right(Trim(clsHaupt.sBuchungsText), 1), ",", String.Empty)

        Return True
    End Function

    ''' <summary>
    ''' Writes one journal line for a partial booking into the year file under the STEUER folder,
    ''' checks the file length, updates the ledger balances with SakoAdd and sets m_sMessage. It
    ''' returns True without writing anything when module 41 is not licensed.
    ''' </summary>
    Private Function JournalBuchen_intern(clsHaupt As clsHauptbuchung, ByVal lfdNrTeilbuchung As Integer, bSoziengebucht As Boolean) As Boolean
        Dim iPos As Integer
        Dim sDateiname As String
        Dim sAnzeige As String

        If RARuntime.Instance.RAb_ModulIstLizenziert(41) = False Then Return True

        ' Reset so that a missing journal file counts as length 0 in the check after writing.
        iDateilänge = 0
        With clsHaupt
            ' The real financial account is kept in iPos. 1300 is written into the line when there
            ' is none or when the entry is an account reconciliation, and the original value is
            ' restored right after writing.
            iPos = .lFinanzKonto
            If .lFinanzKonto = 0 Or .listTeilbuchungen(lfdNrTeilbuchung).bKontoabgleich Then
                .lFinanzKonto = 1300
            End If

            ' "n" (any case) asks for a new document number. The stored last number in
            ' RADatDollar(8) advances only when the new one follows it directly: stored 41 and
            ' Beleg 42 advances it, while Beleg 50 leaves it at 41.
            If .sBelegnummer.ToLower = "n" Then
                .sBelegnummer = clsBuchen.sBildeneueBelegnummer()
            End If
            If Val(.sBelegnummer) = Val(RARuntime.Instance.RADatDollar(8)) + 1 Then
                RARuntime.Instance.RAWriteDatDollar(8, .sBelegnummer)
            End If

            ' Built before writing so that the error message describes the booking as it was meant
            ' to be written.
            sAnzeige = "Folgende Buchung ist nicht gebucht: " & toStringDatum(.dtBuchungsDatum) _
                    & " " & .sBuchungsText & " " & .cGesamtBetrag.ToString & RARuntime.Instance.RABenutzer.sEuroZeichen & " " _
                    & .listTeilbuchungen(lfdNrTeilbuchung).lSachKonto.ToString("0000") & " " & .lFinanzKonto.ToString

            If RARuntime.Instance.RADat(642).Contains("O") Then
                MsgBox("Buchen Addison nicht implementiert", vbInformation)
            End If

            ' One journal file per year, named DAU plus two characters of the booking year taken
            ' with RASubString.
            sDateiname = RARuntime.Instance.RAPlatz.sPoolPath & "\STEUER\" _
                & "DAU" & RASubString(.dtBuchungsDatum.Year.ToString, 2, 2)

            'Bucht und zeigt Differenz
            Schreibebuchung(clsHaupt, lfdNrTeilbuchung, sDateiname, bSoziengebucht)
            .lFinanzKonto = iPos
            Dim sRead As String = FileIO.FileSystem.ReadAllText(sDateiname, System.Text.Encoding.Default)
            ' A read-back text shorter than the expected length minus one is treated as a failed
            ' append, unless RADatDollar(111) contains "J".
            If sRead.Length < iDateilänge - 1 And Not RARuntime.Instance.RADatDollar(111).Contains("J") Then
                MsgBox("Speicherfehler bei Journalbuchung. " _
                       & "Dateilängen " & sRead.Length.ToString & "/" & iDateilänge.ToString & sAnzeige, MsgBoxStyle.Critical)
                Return False
            End If

            ' A failed balance update is only reported; the journal line stays and the function
            ' still returns True.
            Dim clsLib As New KontenDaten(RARuntime.Instance.RAPlatz.sPoolPath)
            With .listTeilbuchungen(lfdNrTeilbuchung)
                If clsLib.SakoAdd(clsHaupt.dtBuchungsDatum, .cEinnahmen, .cAusgaben, clsHaupt.lFinanzKonto, .lSachKonto) = False Then
                    MsgBox("SakoAdd: Fehler beim aktualisieren der Kontenbestände in der Datei SACHKO! Bitte lassen Sie bei nächster Gelegenheit die Funktion 'Sachkonten-Saldenliste abstimmen' ablaufen.", MsgBoxStyle.Critical)
                End If
            End With

            m_sMessage = Buchungsstatus(clsHaupt, lfdNrTeilbuchung)
            Return True
        End With
    End Function

    ''' <summary>
    ''' Chooses between one journal line and a split by partner shares. A split happens only when
    ''' RADat(642) contains "Q", the booking is not already marked as split, RADat(184) contains
    ''' "200", a case number exists and the ledger account lies between 8001 and 8999. Otherwise one
    ''' line is written, carrying the booking's own bSoziengebucht flag on the first path and False
    ''' on the second.
    ''' </summary>
    Private Function JournalBuchen(clsHaupt As clsHauptbuchung, ByVal lfdNrTeilbuchung As Integer) As Boolean
        With clsHaupt
            Dim iSachkonto As Integer = .listTeilbuchungen(lfdNrTeilbuchung).lSachKonto

            If RARuntime.Instance.RADat(642).Contains("Q") = False Or .bSoziengebucht Then
                JournalBuchen_intern(clsHaupt, lfdNrTeilbuchung, .bSoziengebucht)
            Else
                If RARuntime.Instance.RADat(184).Contains("200") = False Or .listTeilbuchungen(lfdNrTeilbuchung).sAktennummer.Length = 0 _
                    Or iSachkonto < 8001 Or iSachkonto > 8999 Then
                    JournalBuchen_intern(clsHaupt, lfdNrTeilbuchung, False)
                Else
                    Dim clsAR As New clsAktenroutinen
                    Dim clsAkte As New clsAkte

                    ' The case file is read together with its partner shares. A case number of two
                    ' characters or fewer is treated as not found, and one unmarked line is
                    ' written.
                    clsAkte = clsAR.getakte_net(.listTeilbuchungen(lfdNrTeilbuchung).sAktennummer, clsAktenroutinen.raEnumlleseart.Sozietätsanteile, True)
                    If clsAkte.sAktennummer.Length > 2 Then
                        'Sozi-Datensätze
                        Dim iAnzahlSoziengebucht As Integer = CType(clsAkte.clsInfoDatei.colSotietätsAnteile, List(Of clsSozietaet)).Count

                        ' A case without shares still gets one line, marked as split (True) so the
                        ' Chr(152) tag is written.
                        If iAnzahlSoziengebucht > 0 Then
                            'wird aufgeteilt nach Sozi-Anteilen
                            Dim cBetrag As Decimal
                            Dim cInitialBetrag As Decimal
                            cInitialBetrag = .listTeilbuchungen(lfdNrTeilbuchung).cEinnahmen
                            cBetrag = cInitialBetrag

                            ' Every share but the last is income × share / 100, rounded with
                            ' RARunde, and the last takes the remainder so the lines add up to the
                            ' original. For example, 100 with shares 33.33, 33.33 and 33.34 gives
                            ' 33.33, 33.33 and 33.34.
                            For I As Integer = 0 To iAnzahlSoziengebucht - 1
                                If I < iAnzahlSoziengebucht - 1 Then
                                    .listTeilbuchungen(lfdNrTeilbuchung).cEinnahmen = CDec(RARuntime.Instance.RARunde(cInitialBetrag * CType(clsAkte.clsInfoDatei.colSotietätsAnteile, List(Of clsSozietaet))(I).dAnteil / 100))
                                    cBetrag -= .listTeilbuchungen(lfdNrTeilbuchung).cEinnahmen
                                Else
                                    'letzter Datensatz wird mit Rest gefüllt
                                    .listTeilbuchungen(lfdNrTeilbuchung).cEinnahmen = cBetrag
                                End If
                                ' Each line carries the partner's code. Afterwards the Teilbuchung
                                ' keeps the last share's amount and code.
                                .listTeilbuchungen(lfdNrTeilbuchung).sSachbearbeiter = CType(clsAkte.clsInfoDatei.colSotietätsAnteile, List(Of clsSozietaet))(I).sSachbearbeiterKürzel
                                JournalBuchen_intern(clsHaupt, lfdNrTeilbuchung, True)

                                ' Only the first split line carries the total, because
                                ' Schreibebuchung writes the total field only when it is nonzero.
                                .cGesamtBetrag = 0
                            Next
                        Else
                            'ohne Sozien gebucht
                            JournalBuchen_intern(clsHaupt, lfdNrTeilbuchung, True)
                        End If

                    Else
                        JournalBuchen_intern(clsHaupt, lfdNrTeilbuchung, False)
                    End If
                End If
            End If
            ' Moves the date stored with the last invoice number forward if this booking is later.
            buchdatumaktuell(.dtBuchungsDatum)

        End With
        Return True
    End Function


    'Davor ist schon alles geprüft. Wird ein Kostenblatt angelegt, kann es in den Dialogen
    'EinzelBuchen, Verkürzte + Komplettgebühr und Diverse Akten-Buchungen
    Private Function KostenblattBuchen(clsHaupt As clsHauptbuchung) As Boolean
        ' Creates one Honorarauslagen cost item for the first partial booking, with the user's
        ' dictation code and the journal VAT rate, and saves it.
        Dim clsKosten As New galvolin.fib.Kosten.clsKostenDaten
        Dim clskostenIntem As galvolin.fib.Kosten.IKostenItem
        With clsHaupt
            clskostenIntem = clsKosten.NewItem(.listTeilbuchungen(0).sAktennummer, .dtBuchungsDatum, .listTeilbuchungen(0).sSachbearbeiter _
                               , .sBuchungsText, galvolin.fib.Kosten.eKostenArt.dtHonorarauslagen, .listTeilbuchungen(0).cHonorarauslagen)
            clskostenIntem.DZ = RARuntime.Instance.RABenutzer.sDiktatzeichen
            clskostenIntem.MwStSatz = CSng(.listTeilbuchungen(0).cMwstSatzHonorarauslagenJournal)
            clsKosten.Save()
        End With
        Return True
    End Function
    Private Function AktenkontoBuchen(clsHaupt As clsHauptbuchung, Optional iTeilSatz As Integer = 0) As Boolean
        Dim sDatumship As String
        Dim sAnfangAkte As String
        Dim sTextship As String
        Dim sAktennummer As String
        Dim suNummer As String = String.Empty
        Dim lLogfileLength As Long = 0

        ' sAktennummerzuBuchen keeps the number as given, for the file name and messages.
        ' sAktennummer becomes the internal form used inside the record.
        sAktennummer = clsHaupt.listTeilbuchungen(iTeilSatz).sAktennummer
        Dim sAktennummerzuBuchen As String = sAktennummer

        ' Sub-case numbers ("-") are split with RASplitABC, mapped to the internal sub-case
        ' number, and reduced to Val(number) & "/" & its last two characters.
        If sAktennummer.Contains("-") Then
            Dim clsAkten As New clsAktenroutinen

            RARuntime.Instance.RASplitABC(sAktennummer, suNummer, "-")
            sAktennummer = sAktennummer & "-" & suNummer
            sAktennummer = clsAkten.LiefereInterneUnterAktenNummer(sAktennummer)

            sAktennummer = Val(sAktennummer) & "/" & Right(sAktennummer, 2)
        End If

        With clsHaupt
            ' Taken once before the loop because the loop overwrites sAktenBuchungsArt with aK, gK
            ' or fK.
            Dim bNullbuchung As Boolean = .sAktenBuchungsArt = "[agf]K"

            Dim index As Integer = 0
            While index < .listTeilbuchungen.Count
                Dim sZusatzdaten As String = String.Empty
                Dim sGebVobetrag As String = "%"
                ' The default VAT text is the integer rate of the selected partial booking;
                ' sGebVobetrag starts as "%" for the split-fee list.
                Dim sMwstSatz As String = CInt(.listTeilbuchungen(iTeilSatz).cMwstSatz).ToString

                ' Collective settlements write only that partial booking's Auslagen and Gebühren
                ' as Zusatzdaten, with decimal points. For example, Auslagen 12,5 becomes "a12.5".
                If .SammelAbrechnungZH Then
                    sGebVobetrag = String.Empty
                    If .listTeilbuchungen(iTeilSatz).cAuslagen <> 0 Then
                        sZusatzdaten = "a" & .listTeilbuchungen(iTeilSatz).cAuslagen.ToString.Replace(",", ".")
                    End If
                    If .listTeilbuchungen(iTeilSatz).cGebuehren <> 0 Then
                        sZusatzdaten &= "g" & .listTeilbuchungen(iTeilSatz).cGebuehren.ToString.Replace(",", ".")
                    End If
                Else
                    ' Each partial booking becomes its own entry. The type follows the last
                    ' nonzero field checked, so Fremdgeld wins over Gebühren and Gebühren over
                    ' Auslagen. For example, Auslagen 10 and Gebühren 20 give type "gK", amount 20
                    ' and that booking's VAT rate.
                    If bNullbuchung Then
                        sMwstSatz = "0"
                        sGebVobetrag = String.Empty
                        If .listTeilbuchungen(index).cAuslagen <> 0 Then
                            .cGesamtBetragAkte = .listTeilbuchungen(index).cAuslagen
                            .sAktenBuchungsArt = "aK"
                        End If
                        If .listTeilbuchungen(index).cGebuehren <> 0 Then
                            .cGesamtBetragAkte = .listTeilbuchungen(index).cGebuehren
                            .sAktenBuchungsArt = "gK"
                            sMwstSatz = .listTeilbuchungen(index).cMwstSatz.ToString
                        End If
                        If .listTeilbuchungen(index).cFremdgeld <> 0 Then
                            .cGesamtBetragAkte = .listTeilbuchungen(index).cFremdgeld
                            .sAktenBuchungsArt = "fK"
                        End If
                        index += 1
                    Else
                        ' The combined path applies when there are several partial bookings and
                        ' the type is not "1A", or when the type's character taken by RASubString
                        ' at position 1 is "*".
                        Dim bVorsplittenMöglich As Boolean = (.listTeilbuchungen.Count > 1 And .sAktenBuchungsArt <> "1A") Or RASubString(.sAktenBuchungsArt, 1, 1) = "*"
                        If RARuntime.Instance.RADat(283).Contains("K") Then
                            bVorsplittenMöglich = (.listTeilbuchungen.Count > 1 And .sAktenBuchungsArt <> "1A") Or RASubString(.sAktenBuchungsArt, 1, 1) = "*"
                        End If

                        If bVorsplittenMöglich Then
                            Dim cAuslagen As Decimal
                            Dim cGebuehren As Decimal
                            Dim cFremdgeld As Decimal
                            Dim iAnzahlGebuehren As Integer
                            ' Sums Auslagen, Gebühren and Fremdgeld over all partial bookings and
                            ' lists every fee entry as a rate character followed by its amount
                            ' padded to nine characters.
                            For I As Integer = 0 To .listTeilbuchungen.Count - 1
                                With .listTeilbuchungen(I)
                                    cAuslagen += .cAuslagen
                                    cGebuehren += .cGebuehren
                                    If (.cGebuehren <> 0 Or .cVorschussrechnung <> 0) Then
                                        Dim iWert As Integer = CInt(.cMwstSatz)
                                        sMwstSatz = iWert.ToString
                                        ' A rate of 0 is written as Chr(1), so the rate character
                                        ' is never Chr(0).
                                        If iWert = 0 Then iWert = 1
                                        sGebVobetrag &= Chr(iWert) & .cGebuehren.ToString.Replace(",", ".").PadRight(9)
                                        iAnzahlGebuehren += 1
                                    End If
                                    cFremdgeld += .cFremdgeld
                                End With
                            Next
                            If iAnzahlGebuehren <= 1 Then
                                sGebVobetrag = String.Empty
                            End If
                            ' For example, Auslagen 12,5 and Gebühren 100 give "a12.5g100".
                            If cAuslagen <> 0 Then sZusatzdaten = "a" & cAuslagen.ToString.Replace(",", ".")
                            If cGebuehren <> 0 Then sZusatzdaten &= "g" & cGebuehren.ToString.Replace(",", ".")
                            If cFremdgeld <> 0 Then sZusatzdaten &= "f" & cFremdgeld.ToString.Replace(",", ".")
                            'bei Einzelbuchung.vbp[i]uk im Atom ist nur nachzuschauen: 
                            'wenn 80 und Gebühr gesetzt und auslagen 0, dann dürfen Zusatzdaten weg
                            If cGebuehren <> 0 And cAuslagen = 0 And cFremdgeld = 0 And .sAktenBuchungsArt = "80" Then
                                sZusatzdaten = String.Empty
                            End If
                            If RARuntime.Instance.RADat(283).Contains("K") = False AndAlso .sAktenBuchungsArt = "xx" Then
                                sZusatzdaten = String.Empty
                            End If

                        Else
                            sGebVobetrag = String.Empty
                        End If
                    End If

                End If
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


                ' When RADat(253) contains "%L", a separator header and later the finished record
                ' are also appended to akto.log in the pool's akt folder.
                Dim bUnformatiert As Boolean = RARuntime.Instance.RADat(253).Contains("%L")
                If bUnformatiert = True Then
                    Dim sBuchungsString As String = New String("-"c, 96) & vbCrLf & "BUCHUNG " _
                        & sAktennummer & ". Am: " & Now & ". Benutzernummer: " & RARuntime.Instance.RABenutzer.lNummer & vbCrLf _
                        & New String("-"c, 96)
                    FileIO.FileSystem.WriteAllText(RARuntime.Instance.RAPlatz.sPoolPath & "\akt\akto.log", sBuchungsString, True, System.Text.Encoding.Default)
                End If
                Dim sVoBetrag As String
                ' The booking date must format to six characters, otherwise nothing is written.
                sDatumship = .dtBuchungsDatum.ToString("ddMMyy")
                If sDatumship.Length <> 6 Then
                    MsgBox("Ungültiges Datum", MsgBoxStyle.Critical)
                    Return False
                End If

                sVoBetrag = String.Empty
                ' The case number part is the digits of Val(number) without its last two, followed
                ' by the last two characters of the trimmed number. For "1234/21" the result ends
                ' in "21".
                Dim dWert As Double = Val(sAktennummer)
                Dim sWert As String = dWert.ToString
                If sWert.Length > 2 Then
                    sVoBetrag = RASubString(sWert, 0, sWert.Length - 2)
                End If
                sVoBetrag &= Right(sAktennummer.Trim, 2)

                sAnfangAkte = "#" & sVoBetrag & sDatumship


                ' The variable now holds the amount line. For collective settlements it is
                ' Gebühren + Auslagen of the selected partial booking.
                If .SammelAbrechnungZH Then
                    sDatumship = (.listTeilbuchungen(iTeilSatz).cGebuehren + .listTeilbuchungen(iTeilSatz).cAuslagen).ToString.Replace(",", ".") 'nur für Geld-Teil
                Else
                    ' A euro booking dated before DAT_EUR_AB is converted with EUR_FAKTOR only
                    ' when the account has no non-balance entries after DAT_DM_BIS. For example,
                    ' 100 becomes 195.583 before RARundeKaufm. The converted value stays in
                    ' cGesamtBetragAkte.
                    If .dtBuchungsDatum < DAT_EUR_AB AndAlso .Waehrung = clsHauptbuchung.eWaehrung.EURO Then
                        Dim clsAkto As New galvolin.fib.Aktenkonto.clsAktoList(clsHaupt.listTeilbuchungen(iTeilSatz).sAktennummer)
                        'Es dürften keine mehr kommen, aber rausfiltern wg. Stornobuchungsprüfung und falschem Datum in Datenbank
                        If clsAkto.Where(Function(x) x.dtDatum > DAT_DM_BIS AndAlso x.eType <> galvolin.fib.Aktenkonto.clsAktoListItem.eAktoItemType.Saldo).Any = False Then
                            'Aktenkonto hat EURO als Währung, umrechnen
                            .cGesamtBetragAkte = CDec(RARuntime.Instance.RARundeKaufm(.cGesamtBetragAkte * EUR_FAKTOR))
                        End If
                    End If
                    sDatumship = .cGesamtBetragAkte.ToString
                End If
                ' The amount, Zusatzdaten and type are joined. For example, "30" & "a10g20" & "gK"
                ' gives "30a10g20gK".
                sDatumship &= sZusatzdaten & .sAktenBuchungsArt

                Dim bSozi As Integer
                ' Counter text: the case number when there is no financial account or the type is
                ' "xx", the counter case number on a transfer, otherwise the financial account
                ' number. A ZV mark overrides all three.
                If .lFinanzKonto = 0 Or .sAktenBuchungsArt = "xx" Then
                    sTextship = .listTeilbuchungen(iTeilSatz).sAktennummer
                ElseIf .listTeilbuchungen(0).sGegenAktennummerBeiUmbuchung.Length > 0 Then
                    sTextship = .listTeilbuchungen(0).sGegenAktennummerBeiUmbuchung
                Else
                    bSozi = .lFinanzKonto
                    sTextship = bSozi.ToString
                End If

                'bei Zahlungseingang gibt es eine sonderbehandlung für die ZV und Inkasso wg. Gebühren- und Rückstandssoll 
                If .sZVKennzeichen.Length > 0 Then
                    sTextship = .sZVKennzeichen
                End If

                ' The booking text is placed between asterisks, followed by Chr(253) and either
                ' the fee list or the VAT rate.
                sTextship &= "*" & RARuntime.Instance.RAToOem(.sBuchungsText.Trim) & "*"
                If sGebVobetrag.Length > 0 Then
                    sTextship &= Chr(253) & sGebVobetrag
                Else
                    sTextship &= Chr(253) & sMwstSatz
                End If


                ' For ZV marks "kein", "0" or "z" with type "70", the first partial booking's
                ' Auslagen are also stored as a non-integrated entry, with the sub-case number in
                ' iRsvd1.
                If (.sZVKennzeichen = "kein" Or .sZVKennzeichen = "0" Or .sZVKennzeichen = "z") And .sAktenBuchungsArt = "70" Then

                    Dim NichtDarstellbar As New Aktenbuchung_Nichtintegriert
                    NichtDarstellbar.rAuslagen = CDbl(-.listTeilbuchungen(0).cAuslagen)
                    NichtDarstellbar.rBetrag = CDbl(.listTeilbuchungen(0).cAuslagen)
                    NichtDarstellbar.sAktennummer = sAktennummer
                    NichtDarstellbar.sBuchungstext = RARuntime.Instance.RAToOem(.sBuchungsText)
                    NichtDarstellbar.dtDatum = .dtBuchungsDatum
                    NichtDarstellbar.sDiktatzeichen = "z"
                    NichtDarstellbar.sWährung = "EUR"
                    NichtDarstellbar.iRsvd1 = CShort(Val(suNummer))
                    Dim clsNichtintegeriert As New clsNichtintegeriert
                    clsNichtintegeriert.Schreibe_nicht_integriert(NichtDarstellbar)
                End If
                ' Commas are turned into points so the amount line does not depend on the number
                ' format.
                sDatumship = Replace(sDatumship, ",", ".")

                sTextship = Replace(sTextship, vbCr, String.Empty)
                sTextship = Replace(sTextship, vbLf, String.Empty)

                Dim lStart As String = Left(.sAktenBuchungsArt, 2)
                If lStart = "&&" Then
                    sDatumship = "&" & RARuntime.Instance.RAToOem(.sBuchungsText).Trim & "&&"
                    sTextship = "&"

                ElseIf lStart = "&" & Chr(253) OrElse lStart = "&" & Chr(254) Then
                    sDatumship = Left(.sAktenBuchungsArt, 2) & RARuntime.Instance.RAToOem(.sBuchungsText).Trim & "&&"
                    sTextship = "&"
                End If
                If .sDiktatzeichen IsNot Nothing Then
                    If .sDiktatzeichen.Length > 0 Then
                        sTextship &= Chr(254) & .sDiktatzeichen
                    End If
                End If

                If .lFinanzKonto <> 0 Then
                    sTextship &= Chr(255) & clsHaupt.Guid.ToString
                End If

                If .listTeilbuchungen(iTeilSatz).iDMSDocumentIDs.Length > 0 Then
                    sTextship &= Chr(245) & String.Join("|", .listTeilbuchungen(iTeilSatz).iDMSDocumentIDs)
                End If

                Dim bLetzteBuchungNeuesAktenkonto As Boolean = False

                'Aktenkonto 2020
                If RARuntime.Instance.RADat(260).Contains("AKTNEU") Then
                    ' When the new account format is active and SchreibeNeueBuchungXML returns
                    ' True, no text file is written.
                    Dim clsAkto As New galvolin.fib.Aktenkonto.clsAktoListFile(Nothing)
                    bLetzteBuchungNeuesAktenkonto = clsAkto.SchreibeNeueBuchungXML(sAktennummerzuBuchen, sAnfangAkte, sDatumship, sTextship)
                End If

                If bLetzteBuchungNeuesAktenkonto = False Then
                    Dim sAktenFileName As String = AktenkontoDateiName(sAktennummerzuBuchen)
                    ' The file size before writing is the reference for the success check.
                    If FileIO.FileSystem.FileExists(sAktenFileName) Then
                        lLogfileLength = FileIO.FileSystem.GetFileInfo(sAktenFileName).Length
                    End If

                    Dim sSchreiben As String = sAnfangAkte & vbNewLine _
                           & sDatumship & vbNewLine & sTextship & vbNewLine

                    ' Up to ten append attempts. The write counts as failed when the file size is
                    ' unchanged afterwards, and then the user is told, the record goes to the
                    ' backup log if RADat(283) contains "P", and False is returned.
                    Dim iZeile As Integer = 0
                    Dim sMfx As String = String.Empty
                    While iZeile < 10
                        Try
                            FileIO.FileSystem.WriteAllText(sAktenFileName, sSchreiben, True, System.Text.Encoding.Default)
                            iZeile = 10
                        Catch ex As Exception
                            sMfx = ex.Message
                            iZeile += 1
                        End Try
                    End While
                    'Test auf Buchungserfolg: wurde Datei beim Schreiben einer Zeile vergrößert?
                    If lLogfileLength = FileIO.FileSystem.GetFileInfo(sAktenFileName).Length Then
                        MsgBox("Folgende Buchung wurde nicht ins Aktenkonto gebucht:" & vbCr & vbCr _
                               & sAktennummerzuBuchen & "   " & RARuntime.Instance.RARunde(.cGesamtBetrag) & " ", MsgBoxStyle.OkOnly)
                        If RARuntime.Instance.RADat(283).Contains("P") Then
                            BackupFailedData(sAnfangAkte, sDatumship, sTextship, "Aktenkonto buchen: " & sMfx, sAktennummer)
                        End If
                        Return False
                    End If

                    'added Zusatzdaten information from dialog "Diverse Akteneinträge" in the last row to the aktenkomto
                    If .sZusatztext.Trim.Length > 0 And Not Left(.sAktenBuchungsArt, 2).Equals("&&") Then
                        ' Extra text from the dialog is written as a second record with the same
                        ' header, "&text&&" and "&", unless the entry itself is a "&&" text entry.
                        iZeile = 0

                        While iZeile < 10
                            Try
                                FileIO.FileSystem.WriteAllText(sAktenFileName, sAnfangAkte & vbCrLf & "&" & RARuntime.Instance.RAToOem(.sZusatztext).Trim & "&&" & vbCrLf & "&" & vbCrLf, True, System.Text.Encoding.Default)
                                Exit While
                            Catch
                                iZeile += 1
                            End Try
                        End While
                    End If
                End If

                ' Appended to the journal status that Buchungsstatus left in m_sMessage.
                m_sMessage &= vbCr & "Gespeichert im Aktenkonto"

                ' Text-only entries do not change the overall balances; the case balance is
                ' updated for every entry.
                If Left(.sAktenBuchungsArt, 2) <> "&&" Then
                    Gesamtsalden(clsHaupt)
                End If
                AktSaldo(clsHaupt)
                If bUnformatiert = True Then
                    Dim sBuchungsString = sAnfangAkte & vbCrLf & sDatumship & vbCrLf & sTextship & vbCrLf
                    FileIO.FileSystem.WriteAllText(RARuntime.Instance.RAPlatz.sPoolPath & "\akt\akto.log", sBuchungsString, True, System.Text.Encoding.Default)
                End If

                ' Only the "[agf]K" mode loops over the partial bookings; every other type ends
                ' after one record.
                If bNullbuchung = False Then Exit While
            End While
        End With
        Return True
    End Function


    ''' <summary>
    ''' Appends a failure line with text (by default "Buchung fehlgeschlagen"), case number, program
    ''' file, user and timestamp to AktoBuch.log, followed by the three record lines when any of
    ''' them has content. Any error while logging is ignored.
    ''' </summary>
    Private Sub BackupFailedData(row1 As String, row2 As String, row3 As String, Text As String, Akte As String)

        Dim fileLogfile As String = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePath, "AktoBuch.log")
        Try
            Using fs As New IO.FileStream(fileLogfile, IO.FileMode.Append)
                Using sw As New IO.StreamWriter(fs, System.Text.Encoding.Default)
                    If Text.Length = 0 Then Text = "Buchung fehlgeschlagen"
                    sw.WriteLine("+++ " & Text & " +++ " & Akte & " +++ " & Programmteil() & " +++ " & RARuntime.Instance.RABenutzer.sName & " (" & RARuntime.Instance.RABenutzer.lNummer & ") +++ " & Format(Now, "dd.MM.yyyy HH:mm:ss") & " +++")
                    If (row1 & row2 & row3).Length > 0 Then
                        sw.WriteLine(row1)
                        sw.WriteLine(row2)
                        sw.WriteLine(row3)
                    End If
                End Using
            End Using
        Catch   'not important
        End Try
    End Sub
    ''' <summary>
    ''' Returns the file name of the entry assembly, used in the backup log line.
    ''' </summary>
    Private Function Programmteil() As String
        Dim dllName As String = Assembly.GetEntryAssembly().Location
        Dim FolderPath As String = IO.Path.GetDirectoryName(dllName)
        Return IO.Path.GetFileName(dllName)
    End Function
    ''' <summary>
    ''' Delegates the conversion of account files to XML to clsAktoListFile and returns its result.
    ''' </summary>
    Function konvertiereAktenkontennachXML() As Boolean
        Dim clssAkto As New galvolin.fib.Aktenkonto.clsAktoListFile(Nothing)
        konvertiereAktenkontennachXML = clssAkto.KonvertierungNachXML
    End Function
    ''' <summary>
    ''' Sends the first partial booking's Auslagen + Gebühren + Fremdgeld as "*amount E" to
    ''' AktenDLL_einfo. For example, 10 + 20 + 0 gives "*30E". Errors are shown as an information
    ''' message and not passed on.
    ''' </summary>
    Private Shared Sub AktSaldo(clsHaupt As clsHauptbuchung)
        Try
            With clsHaupt.listTeilbuchungen(0)
                Dim betrag As Decimal = .cAuslagen + .cGebuehren + .cFremdgeld
                Dim sBetragship As String = "*" & betrag.ToString.Replace(",", ".") & "E"
                Dim clsaktro As New clsAktenroutinen
                clsaktro.AktenDLL_einfo(-1, .sAktennummer, sBetragship, "")
            End With

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Function aktsaldo")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the account file path for a case number, creating the folder when needed, or an
    ''' empty string on any exception. Sub-case numbers get an extension from
    ''' UA2020FilenameExtension and are mapped to their internal number first.
    ''' </summary>
    Public Shared Function AktenkontoDateiName(sAktennummer As String) As String
        Dim clsAR As New clsAktenroutinen
        Dim sfileExtension As String = String.Empty
        Dim sAktenOrig As String = sAktennummer.Trim
        Try
            If sAktennummer.Contains("-") Then
                'UA
                sfileExtension = clsFunktionen.UA2020FilenameExtension(sAktennummer)
                sAktennummer = clsAR.LiefereInterneUnterAktenNummer(sAktennummer)
                sAktennummer = Val(sAktennummer) & "/" & Right(sAktennummer, 2)
            End If
            'Neue funktionalität in Aktenkonto 2020
            If RARuntime.Instance.RADat(260).Contains("AKTNEU") Then
                ' New format: a folder per year under "aktneu", and a file named year plus the
                ' number padded to six digits. For example, number 42 gives "000042".
                Dim aktNR As New AktenNr(sAktennummer)
                Dim sDir = RARuntime.Instance.RAPlatz.sPoolPath & "\aktneu\" & aktNR.iJahrgang.ToString()
                If FileIO.FileSystem.DirectoryExists(sDir) = False Then FileIO.FileSystem.CreateDirectory(sDir)
                Return sDir & "\" & aktNR.iJahrgang.ToString() & " " & aktNR.iNummer.ToString("000000")

            Else
                ' Old format: archived or filed cases use the "del" subfolder. The name is the
                ' last two characters of Str(Val(number) + 100), so 1234 gives "34" and 5 gives
                ' "05". Numbers that share their last two digits therefore use the same file.
                If clsBuchen.gbArchivierteAnzeigen Or clsAR.getakte_net(sAktenOrig, clsAktenroutinen.raEnumlleseart.KompletteAkte, True).bAkteIstAbgelegt Then
                    If FileIO.FileSystem.DirectoryExists(RARuntime.Instance.RAPlatz.sPoolPath & "\akt\del") = False Then FileIO.FileSystem.CreateDirectory(RARuntime.Instance.RAPlatz.sPoolPath & "\akt\del")
                    Return RARuntime.Instance.RAPlatz.sPoolPath & "\akt\del\" _
                           & Right(Str(Val(sAktennummer) + 100), 2) & sfileExtension
                Else
                    Return RARuntime.Instance.RAPlatz.sPoolPath & "\akt\" _
                           & Right(Str(Val(sAktennummer) + 100), 2) & sfileExtension
                End If
            End If
        Catch ex As Exception
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Adds the booking's change amounts to the four running totals kept in RADatDollar 10, 11, 12
    ''' and 641 and writes them back with Str. For example, a stored 1500.5 plus 20 is written as "
    ''' 1520.5".
    ''' </summary>
    Public Shared Sub Gesamtsalden(clsHaupt As clsHauptbuchung)
        With clsHaupt

            Dim cAuslagen As Double = Val(RARuntime.Instance.RADatDollar(10)) + .cAenderstandAuslagen
            Dim cGebuehren As Double = Val(RARuntime.Instance.RADatDollar(11)) + .cAenderstandGebuehren
            Dim cFremdgeld As Double = Val(RARuntime.Instance.RADatDollar(12)) + .cAenderstandFremdgeld
            Dim cVorschuss As Double = Val(RARuntime.Instance.RADatDollar(641)) + .cAenderstandVorschussrechnung

            RARuntime.Instance.RAWriteDatDollar(10, Str(cAuslagen))
            RARuntime.Instance.RAWriteDatDollar(11, Str(cGebuehren))
            RARuntime.Instance.RAWriteDatDollar(12, Str(cFremdgeld))
            RARuntime.Instance.RAWriteDatDollar(641, Str(cVorschuss))
        End With
    End Sub

    ''' <summary>
    ''' RADatDollar(191) is padded to 20 characters. When it starts with "#", characters 11 to 18
    ''' hold a dd.MM.yy date, and that date is replaced by the booking date if it is earlier.
    ''' Unparsable dates are ignored.
    ''' </summary>
    Private Sub buchdatumaktuell(buchdatum As Date)

        Dim sLetzteRgNr As String = Left(RARuntime.Instance.RADatDollar(191) & Space(20), 20)        'letztes 20 stell. Rgnr.
        If Left(sLetzteRgNr, 1) = "#" Then
            Try
                If DateValue(Mid(sLetzteRgNr, 11, 8)) < buchdatum Then
                    Mid(sLetzteRgNr, 11, 8) = Format(buchdatum, "dd.MM.yy")
                    RARuntime.Instance.RAWriteDatDollar(191, sLetzteRgNr)
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Builds the journal status line: Sachbearbeiter, ledger account as four digits, financial
    ''' account, document number and VAT rate. The partial amount (income, or expenses when there is
    ''' no income) is included only when its absolute value differs from the total. For example,
    ''' total 300 with part 100 shows 100.
    ''' </summary>
    Private Function Buchungsstatus(clsHaupt As clsHauptbuchung, ByVal lfdNrTeilbuchung As Integer) As String

        Dim cTeilBetrag As Decimal

        With clsHaupt
            If .listTeilbuchungen(lfdNrTeilbuchung).cEinnahmen <> 0 Then
                cTeilBetrag = .listTeilbuchungen(lfdNrTeilbuchung).cEinnahmen
            Else
                cTeilBetrag = .listTeilbuchungen(lfdNrTeilbuchung).cAusgaben
            End If

            Buchungsstatus = "Im Journal: "
            If Math.Abs(.cGesamtBetrag) <> Math.Abs(cTeilBetrag) Then
                Buchungsstatus = Buchungsstatus & FormatNumber(cTeilBetrag, -1, , , ) & " " & RARuntime.Instance.RABenutzer.sEuroZeichen & " "
            End If

            Buchungsstatus = Buchungsstatus & .listTeilbuchungen(lfdNrTeilbuchung).sSachbearbeiter & " " _
                & .listTeilbuchungen(lfdNrTeilbuchung).lSachKonto.ToString("0000") & " " _
                & .lFinanzKonto.ToString & " " & .sBelegnummer & " " _
                & .listTeilbuchungen(lfdNrTeilbuchung).cMwstSatz.ToString & "%" & vbCrLf

        End With
    End Function


    ''' <summary>
    ''' Builds the seven journal fields and appends them as seven CRLF-terminated lines, retrying up
    ''' to ten times with RABSleep(500) between attempts. It also adds the field lengths to
    ''' iDateilänge for the check in JournalBuchen_intern.
    ''' </summary>
    Private Function Schreibebuchung(clsHaupt As clsHauptbuchung, ByVal lfdNrTeilbuchung As Integer _
            , sdateiname As String, bSoziengebucht As Boolean) As Boolean

        Dim sZeile(6) As String
        Dim sRead As String
        Dim sSachKonto As String
        With clsHaupt
            ' Field 0 is day and month plus "#". Field 1 is the text without "|", replaced by
            ' "Kontoabgleich" for reconciliations and prefixed by the case number and Chr(231).
            sZeile(0) = .dtBuchungsDatum.ToString("ddMM") & "#"               'datum#######
            sZeile(1) = RARuntime.Instance.RAToOem(.sBuchungsText.Replace("|", ""))        'Ablagedatei

            With .listTeilbuchungen(lfdNrTeilbuchung)
                If .bKontoabgleich Then
                    sZeile(1) = "Kontoabgleich"
                End If
                If .sAktennummer.Length > 0 Then
                    sZeile(1) = .sAktennummer & Chr(231) & sZeile(1)
                End If

                ' Field 2 is the income amount with "H" or the expense amount with "S", using a
                ' decimal point. For example, 119,50 income becomes "119.50H". Chr(255) and the
                ' booking GUID follow.
                If .cEinnahmen <> 0 Then
                    sZeile(2) = .cEinnahmen.ToString.Replace(",", ".") & "H"
                Else
                    sZeile(2) = .cAusgaben.ToString.Replace(",", ".") & "S"
                End If
                sZeile(2) &= Chr(255) & clsHaupt.Guid.ToString
                sSachKonto = .sSachbearbeiter
                sSachKonto = RARuntime.Instance.RAToOem(RASubString(sSachKonto, 0, 2)).Trim
                ' Field 3 is the first two characters of the Sachbearbeiter in OEM form plus the
                ' ledger account as four digits, for example 800 gives "0800", and Chr(152) for
                ' lines from a partner split.
                sZeile(3) = sSachKonto & .lSachKonto.ToString("0000") & If(bSoziengebucht, Chr(152), "")
                ' The VAT rate is replaced by the journal rate for Honorarauslagen when that rate
                ' is above zero, and by Chr(253) plus the VAT amount when the amount is nonzero.
                sZeile(5) = .cMwstSatz.ToString.Trim
                If .cMwstSatzHonorarauslagenJournal > 0 Then sZeile(5) = .cMwstSatzHonorarauslagenJournal.ToString.Trim

                If .cMwstBetrag <> 0 Then
                    sZeile(5) = Chr(253) & .cMwstBetrag.ToString.Replace(",", ".")
                End If
            End With

            ' Field 4 is the financial account, then Chr(254) and the total only when the total is
            ' nonzero ("v" when it is distributed), then Chr(253) "ZM" when set.
            sZeile(4) = .lFinanzKonto.ToString
            If .cGesamtBetrag <> 0 Then
                sZeile(4) &= Chr(254) & .cGesamtBetrag.ToString.Replace(",", ".")
                If .bGesamtbetragVerteilt Then sZeile(4) &= "v"
            End If
            If .listTeilbuchungen(lfdNrTeilbuchung).bZM Then 'prüfen auf das ganze Feld
                sZeile(4) &= Chr(253) & "ZM"
            End If

            ' Field 6 is the document number, Chr(1), and the first two characters of the
            ' dictation code.
            sZeile(6) = .sBelegnummer & Chr(1) & RASubString(.sDiktatzeichen, 0, 2)



            ' The expected length starts at the current file size, and each field's length is
            ' added below.
            If FileIO.FileSystem.FileExists(sdateiname) Then
                iDateilänge = FileIO.FileSystem.GetFileInfo(sdateiname).Length
            End If
            ' The storno row is built from the plain fields, before any conversion below.
            Dim instCdy As New galvolin.stm.cdy

            'StornoBuchung und normale buchung überschreiben. shp kopie.
            If m_bStornoBuchung Then
                Dim JournalDS As New JournalDaten
                m_NewStornoDatarow = JournalDS.bildeneueJournalrow(m_NewStornoDatarow _
                    , sZeile, 0, .dtBuchungsDatum.Year.ToString, False, String.Empty)
            End If

            ' With the journal flag set, fields 1 to 6 pass through instCdy.xyz, with "<CN>"
            ' before field 1 and "</CN>" after field 6.
            If mbjournalVerschluesseln = True Then
                sZeile(1) = "<CN>" & instCdy.xyz(sZeile(1), "<JOURNAL_SCHLUESSEL>", True)
                sZeile(2) = instCdy.xyz(sZeile(2), "<JOURNAL_SCHLUESSEL>", True)
                sZeile(3) = instCdy.xyz(sZeile(3), "<JOURNAL_SCHLUESSEL>", True)
                sZeile(4) = instCdy.xyz(sZeile(4), "<JOURNAL_SCHLUESSEL>", True)
                sZeile(5) = instCdy.xyz(sZeile(5), "<JOURNAL_SCHLUESSEL>", True)
                sZeile(6) = instCdy.xyz(sZeile(6), "<JOURNAL_SCHLUESSEL>", True) & "</CN>"

            End If
            sRead = String.Empty
            For I As Integer = 0 To 6
                sRead &= sZeile(I) & vbCrLf
                iDateilänge += sZeile(I).Length
            Next
            Dim iZeile As Integer = 0
            While iZeile < 10
                Try
                    FileIO.FileSystem.WriteAllText(sdateiname, sRead, True, System.Text.Encoding.Default)
                    Return True
                Catch ex As Exception
                    If iZeile < 10 Then
                        iZeile += 1
                        RARuntime.Instance.RABSleep(500)
                    Else
                        MsgBox("Journalbuchung konnte nicht gespeichert werden", MsgBoxStyle.Information)
                        Return False
                    End If
                End Try
            End While

        End With
        Return True
    End Function
#End Region
End Class
