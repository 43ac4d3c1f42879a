' Scans a case's account bookings for payments taxed at 19% and appends info lines showing the
' difference to a 16% rate, each with a journal record. KorrekturInfo1916 walks the booking list,
' expanding split external-provider payments into their parts, and collects matching entries
' through KorrekturInfo1916AddZahlung. InfoZeile1916AusListe totals the fee and advance amounts of
' a collected list. EinfuegenInfoZeile1916GebührenGuthaben turns a nonzero total into a new
' KorrekturInfo1916 booking, inserts it into the same list and writes it to the journal through
' clsKorrekturInfo1916Protokoll. ProtokollEntfernen deletes that journal file.
Imports galvolin.common
Imports galvolin.fib.Aktenkonto
Public Class clsKorrekturInfo1916
    Public Shared Sub ProtokollEntfernen()

        Try
            ' Any error while checking for or deleting the journal file is swallowed, so the
            ' caller never sees a failure.
            If IO.File.Exists(clsKorrekturInfo1916Protokoll.PfadUndDateiName) Then IO.File.Delete(clsKorrekturInfo1916Protokoll.PfadUndDateiName)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' True only for booking types "1S" and "gK"; KorrekturInfo1916AddZahlung uses it to exclude
    ''' these from the collected payments.
    ''' </summary>
    Private Shared Function KorrekturInfo1916Ignore(sBuchungsArt As String) As Boolean

        If sBuchungsArt = "1S" Then
            Return True
        ElseIf sBuchungsArt = "gK" Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Shared Sub KorrekturInfo1916(AktenNummer As String, AktenkontoBuchungenListe As clsAktoList)

        Dim Korrektur1916VorschussZahlungListe As New List(Of clsAktoListItem)
        Dim Korrektur1916GebührenZahlungListe As New List(Of clsAktoListItem)

        Dim iIndex As Integer = 0

        Try
            If AktenkontoBuchungenListe.Where(Function(buchungen) buchungen.sBuchArt = "80" And buchungen.fMwSt = 16).Count = 0 AndAlso False Then Exit Sub

            ' A booking that carries sub-items in arrExtItems is judged only through those
            ' sub-items; any other booking is judged as a whole.
            For Each AktoBuchunListenItemKorr In AktenkontoBuchungenListe
                iIndex += 1

                If AktoBuchunListenItemKorr.arrExtItems IsNot Nothing AndAlso AktoBuchunListenItemKorr.arrExtItems.Count > 0 Then
                    'Zerpflückte Zahlungen des externen Dienstleisters z.B. Gerichtsvollzieher
                    For Each AktoBuchunListenItem As clsAktoListItem In AktoBuchunListenItemKorr.arrExtItems
                        KorrekturInfo1916AddZahlung(AktoBuchunListenItem, Korrektur1916GebührenZahlungListe)
                    Next
                Else
                    'Zahlung eines Anwalts 
                    KorrekturInfo1916AddZahlung(AktoBuchunListenItemKorr, Korrektur1916GebührenZahlungListe)
                End If

            Next

            If Korrektur1916VorschussZahlungListe.Count > 0 Or Korrektur1916GebührenZahlungListe.Count > 0 Then
                'Nach dem letzen Buchungssatz die Info-Zeilen über die 16% einfügen




                InfoZeile1916AusListe(AktenNummer, AktenkontoBuchungenListe, Korrektur1916VorschussZahlungListe, Date.Now(), AktenkontoBuchungenListe.Count, " Vorschussguthaben Corona-Steuerhilfe insgesamt ", True)
                InfoZeile1916AusListe(AktenNummer, AktenkontoBuchungenListe, Korrektur1916GebührenZahlungListe, Date.Now(), AktenkontoBuchungenListe.Count, " Gebührenguthaben Corona-Steuerhilfe insgesamt ", False)

            End If




        Catch ex As Exception
            ' Errors are appended to akto1916.log in the pool's akt folder, with file number,
            ' message and stack trace, only when setting 253 contains "%L"; otherwise they are
            ' dropped.
            If galvolin.common.ramain.RARuntime.Instance.RADat(253).Contains("%L") Then FileIO.FileSystem.WriteAllText(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath & "\akt\akto1916.log", "Akte: " & AktenNummer & vbTab & ex.Message & vbTab & ex.StackTrace & vbCrLf, True, System.Text.Encoding.Default)
        End Try


    End Sub


    Private Shared Sub KorrekturInfo1916AddZahlung(AktoListItem As clsAktoListItem, Korrektur1916GebührenZahlungListe As List(Of clsAktoListItem))
        ' A booking qualifies only at exactly 19% tax and with one of the listed booking types;
        ' "4*" and "0*" are compared literally, so the asterisk is not a wildcard.
        If (AktoListItem.fMwSt = 19) And (AktoListItem.sBuchArt = "4*" Or AktoListItem.sBuchArt = "4g" Or AktoListItem.sBuchArt = "9R" Or AktoListItem.sBuchArt = "0*" Or AktoListItem.sBuchArt = "60") And Not KorrekturInfo1916Ignore(AktoListItem.sBuchArt) Then
            Korrektur1916GebührenZahlungListe.Add(AktoListItem)
        End If

    End Sub

    Private Shared Sub EinfuegenInfoZeile1916GebührenGuthaben(AktenNummer As String, AktenkontoBuchungenListe As clsAktoList, GebührenGuthaben As Decimal, Datum As Date, EinfuegenIndex As Integer, InfoText As String, Bereinigen As Boolean)

        Try
            ' A zero total inserts no line and writes no journal record.
            If GebührenGuthaben = 0 Then Exit Sub

            Dim mng As String = "MwSt"

            ' The tax label switches from "MwSt" to "USt" when setting 186 contains "U".
            If galvolin.common.ramain.RARuntime.Instance.RADatDollar(186).IndexOf("U") >= 0 Then
                mng = "USt"
            End If

            Dim Buchungssatz As New clsAktoListItem()
            Buchungssatz.dtDatum = Datum
            Buchungssatz.eType = clsAktoListItem.eAktoItemType.KorrekturInfo1916


            Dim GebührenGuthaben2 As Decimal = GebührenGuthaben
            Buchungssatz.dBetrag = Math.Round(GebührenGuthaben / CDec(1.19), 2, MidpointRounding.ToEven)
            Dim Brutto As Decimal = Math.Round(GebührenGuthaben / CDec(1.19), 2, MidpointRounding.ToEven)
            Dim Netto As Decimal = Math.Round(GebührenGuthaben / CDec(1.16), 2, MidpointRounding.ToEven)
            ' Worked example for a total of 119.00: dBetrag and Brutto are 119.00 / 1.19 = 100.00,
            ' Netto is 119.00 / 1.16 = 102.59, so fMwSt becomes 100.00 - 102.59 = -2.59.
            Buchungssatz.fMwSt = Math.Round(Brutto - Netto, 2, MidpointRounding.ToEven)

            Buchungssatz.KorrekturInfo1916BetragOrg = GebührenGuthaben2
            Buchungssatz.sText = mng & InfoText & Format(GebührenGuthaben2, "N2") & "€ : " & Format(Buchungssatz.fMwSt, "N2") & "€"
            AktenkontoBuchungenListe.Insert(EinfuegenIndex, Buchungssatz)

            Dim Korr1916Protokoll As New clsKorrekturInfo1916ProtokollRecord()
            Dim Protokoll As New clsKorrekturInfo1916Protokoll()
            Korr1916Protokoll.A = AktenNummer
            Korr1916Protokoll.B19 = GebührenGuthaben2
            Korr1916Protokoll.N19 = Buchungssatz.dBetrag
            Korr1916Protokoll.U19 = Buchungssatz.fMwSt
            Korr1916Protokoll.D = Datum.Ticks
            Korr1916Protokoll.T = Buchungssatz.sText
            ' With Bereinigen set, earlier journal records for the same file number are removed
            ' before this one is added.
            Protokoll.Schreiben(Korr1916Protokoll, Bereinigen)


        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub InfoZeile1916AusListe(AktenNummer As String, AktenkontoBuchungenListe As clsAktoList, BuchungListeAktenkonto1916 As List(Of clsAktoListItem), Datum As Date, EinfuegenIndex As Integer, InfoText As String, Bereinigen As Boolean)

        Try


            If BuchungListeAktenkonto1916 Is Nothing Then Exit Sub



            Dim GebührenGuthaben As Decimal = Nothing

            For Each Buchungssatz In BuchungListeAktenkonto1916
                ' Comparing with Nothing means comparing with the default value, so the total
                ' starts at zero, zero amounts are skipped, and both the fee and the advance of
                ' one booking are added.
                If Buchungssatz.dGebuehren <> Nothing Then
                    GebührenGuthaben += Buchungssatz.dGebuehren
                End If

                If Buchungssatz.dVorschuss <> Nothing Then
                    GebührenGuthaben += Buchungssatz.dVorschuss
                End If

            Next

            EinfuegenInfoZeile1916GebührenGuthaben(AktenNummer, AktenkontoBuchungenListe, GebührenGuthaben, Datum, EinfuegenIndex, InfoText, Bereinigen)




        Catch ex As Exception

        End Try

    End Sub

End Class
