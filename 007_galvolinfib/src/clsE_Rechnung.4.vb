' Builds two report sections from the journal table in fibuds and from manually entered Kennziffer
' values. erstelle_teil4 empties Teil4, totals EinnahmeBrutto and Ausgabebrutto per Sako account
' for a date range, and writes an account row, a year-total row and a blank row for each account.
' ManuelleEingabeSteuer and ManuelleEingabeVorSteuer append rows to Teil5 from the m_Kennziffer
' fields, so those fields must hold their values before either is called.
Imports talrevik.classes
Imports System.Data.OleDb
Imports galvolin.classes.sachbearbeiter
Imports galvolin
Imports talrevik.modRoutinen
Imports talrevik.classes.stammdaten
Imports ra7wdm

Partial Public Class clsEÜRechnung

#Region "ManuelleEingabeSteuer"

#End Region

#Region "ManuelleEingabeVorSteuer"

#End Region


    Private Function erstelle_teil4(Kontenliste As List(Of KontenZeile), datumVon As Date, datumBis As Date) As Boolean

        'Teil 4  Zahlungsrechnung nach § 4 Abs.3 i.V.m. § 11 Satz 1 und Satz 2 EStG 

        Teil4.Clear()

        'Gruppiere alle Konten - addiere alle Beträge auf

        Dim gruppierteKonten = (From row As FibuDataset.JournalTabRow In fibuds.JournalTab
                                Where row.Datum >= datumVon And row.Datum <= datumBis
                                Group By konto = row.Sako
                                Into Zugang = Sum(row.EinnahmeBrutto), Abgang = Sum(row.Ausgabebrutto)
                                Select konto, Zugang, Abgang).ToList

        ' Uses the same date filter as gruppierteKonten but sorts by Sako, so the loop writes
        ' accounts in account-number order. The period figures are then looked up by account in
        ' the first list.
        Dim gruppierteKontenJahr = (From row As FibuDataset.JournalTabRow In fibuds.JournalTab
                        Where row.Datum >= datumVon And row.Datum <= datumBis
                        Order By row.Sako
                        Group By konto = row.Sako
                        Into Zugang = Sum(row.EinnahmeBrutto), Abgang = Sum(row.Ausgabebrutto)
                        Select konto, Zugang, Abgang).ToList


        For konto = 0 To gruppierteKontenJahr.Count - 1
            Dim kontoJahr As String = gruppierteKontenJahr(konto).konto

            Dim zugang As Decimal = 0
            Dim abgang As Decimal = 0

            Dim zugangJahr As Decimal
            Dim abgangJahr As Decimal

            'Suche das Konto in gruppierteKonten
            Dim kontoLinq = gruppierteKonten.FindAll(Function(sachKonto)

                                                         If sachKonto.konto = kontoJahr Then
                                                             Return "True"
                                                         Else
                                                             Return "False"
                                                         End If
                                                     End Function)

            ' Only the first match is used. If the account has no match, zugang and abgang stay 0.
            If kontoLinq.Count > 0 Then
                zugang = kontoLinq(0).Zugang
                abgang = kontoLinq(0).Abgang
            End If

            kontoLinq = Nothing

            zugangJahr = gruppierteKontenJahr(konto).Zugang
            abgangJahr = gruppierteKontenJahr(konto).Abgang

            ' Account 1300 also collects rows where it is the bank account (KtoBank) rather than
            ' the Sako. Only positive amounts with Altjahr = 0 count.
            If kontoJahr = "1300" Then

                zugang += (From p As FibuDataset.JournalTabRow In fibuds.JournalTab
                                  Where p.Datum >= datumVon And p.Datum <= datumBis And p.IsTIDUmsatzBuch = 0 And p.KtoBank = kontoJahr And p.EinnahmeBrutto > 0 And p.Altjahr = 0 Select p.EinnahmeBrutto).Sum

                abgang += (From p As FibuDataset.JournalTabRow In fibuds.JournalTab
                                  Where p.Datum >= datumVon And p.Datum <= datumBis And p.IsTIDUmsatzBuch = 0 And p.KtoBank = kontoJahr And p.Ausgabebrutto > 0 And p.Altjahr = 0 Select p.Ausgabebrutto).Sum

                zugangJahr += (From p As FibuDataset.JournalTabRow In fibuds.JournalTab
                                  Where p.Datum >= datumVon And p.Datum <= datumBis And p.KtoBank = kontoJahr And p.EinnahmeBrutto > 0 And p.Altjahr = 0 Select p.EinnahmeBrutto).Sum

                abgangJahr += (From p As FibuDataset.JournalTabRow In fibuds.JournalTab
                                  Where p.Datum >= datumVon And p.Datum <= datumBis And p.KtoBank = kontoJahr And p.Ausgabebrutto > 0 And p.Altjahr = 0 Select p.Ausgabebrutto).Sum

            End If

            ' This label is kept when the account number is missing from Kontenliste.
            Dim kontoName As String = "nicht angelegt"

            Dim kontoLinqName As List(Of KontenZeile)

            kontoLinqName = Kontenliste.FindAll(Function(sachKonto As KontenZeile)

                                                    If sachKonto.sKontonummer = kontoJahr Then
                                                        Return "True"
                                                    Else
                                                        Return "False"
                                                    End If
                                                End Function)

            If kontoLinqName.Count > 0 Then
                kontoName = kontoLinqName(0).sBezeichnung
            End If

            kontoLinqName = Nothing

            ' The balance is receipts minus payments. For example, zugang 500 and abgang 200 give
            ' 300; a negative result means payments exceeded receipts.
            addiereZeileTeil(Teil4, kontoJahr & " " & kontoName.ToUpper, zugang, abgang, zugang - abgang)

            ' The label always starts at 01.01 of datumVon's year, written as two digits. With
            ' datumVon in 2023 and datumBis 30.06.2023, it reads "Jahressumme von 01.01.23 bis
            ' 30.06.23".
            addiereZeileTeil(Teil4, "Jahressumme von 01.01." & Year(datumVon).ToString.Substring(2, 2) & " bis " & datumBis.ToString("dd.MM.yy"), zugangJahr, abgangJahr, zugangJahr - abgangJahr)

            ' Called without amounts to add an empty separator row after each account block.
            addiereZeileTeil(Teil4)
        Next


        Return True
    End Function

    ''' <summary>
    ''' Each §13b item gets a row in Teil5 only if at least one of its values is non-zero. The row
    ''' carries a label, a form code, the two amounts and a short tag.
    ''' </summary>
    Private Function ManuelleEingabeSteuer() As Boolean

        Dim speicherKennnummern As Boolean

        ' Code 60 has a single amount, so its second amount column is passed as 0.
        If m_Kennziffer60 <> 0 Then
            addiereZeileTeil(Teil5,
                             "Umsätze § 13b UStG",
                             "60",
                            m_Kennziffer60, 0, "U60")
            speicherKennnummern = True
        End If

        If m_Kennziffer46 <> 0 Or m_Kennziffer47 <> 0 Then
            addiereZeileTeil(Teil5,
                             "Steuerpflichtige sonstige Leistungen eines im übrigen Gemeinschaftsgebiet ansässigen Unternehmers (§ 13b Abs. 1 UStG)",
                             "46",
                            m_Kennziffer46, m_Kennziffer47, "U46")
            speicherKennnummern = True
        End If


        If m_Kennziffer52 <> 0 Or m_Kennziffer53 <> 0 Then
            addiereZeileTeil(Teil5,
                             "Andere Leistungen eines im Ausland ansässigen Unternehmers (§ 13b Abs. 2 Nr. 1 und 5 Buchst. a UStG)",
                             "52",
                            m_Kennziffer52, m_Kennziffer53, "U53")
            speicherKennnummern = True
        End If

        If m_Kennziffer73 <> 0 Or m_Kennziffer74 <> 0 Then
            addiereZeileTeil(Teil5,
                             "Lieferungen sicherungsübereigneter Gegenstände und Umsätze, die unter das GrEStG fallen (§ 13b Abs. 2 Nr. 2 und 3 UStG)",
                             "73",
                            m_Kennziffer73, m_Kennziffer74, "U73")

            speicherKennnummern = True
        End If

        If m_Kennziffer78 <> 0 Or m_Kennziffer79 <> 0 Then
            addiereZeileTeil(Teil5,
                             "Lieferungen von Mobilfunkgeräten, Tablet-Computern, Spielekonsolen und integrierten Schaltkreisen (§ 13b Abs. 2 Nf. 10 UStG)",
                             "78",
                            m_Kennziffer78, m_Kennziffer79, "U78")

            speicherKennnummern = True
        End If

        If m_Kennziffer84 <> 0 Or m_Kennziffer85 <> 0 Then
            addiereZeileTeil(Teil5,
                             "Andere Leistungen (§ 13b Abs. 2 Nr. 4, 5 Buchst. b und Nr. 6 bis 9 und 11 UStG",
                             "84",
                            m_Kennziffer84, m_Kennziffer85, "U84")
            speicherKennnummern = True
        End If

        ' A blank separator row is added only if at least one row was written above.
        If speicherKennnummern Then
            addiereZeileTeil(Teil5)
        End If

    End Function

    Private Function ManuelleEingabeVorSteuer() As Boolean

        ' Adds the second amounts of the 46, 52, 73, 78 and 84 items (fields 47, 53, 74, 79 and
        ' 85) and reports the total as Vorsteuer under code 67 with 0 in the first amount column.
        ' For example, 47 = 19 and 85 = 38 give 57. Code 60 adds nothing to this total.
        If m_Kennziffer47 + m_Kennziffer53 + m_Kennziffer74 + m_Kennziffer85 + m_Kennziffer79 <> 0 Then
            addiereZeileTeil(Teil5,
                             "./. Vorsteuer § 13b UStG",
                             "67",
                              0, m_Kennziffer47 + m_Kennziffer53 + m_Kennziffer74 + m_Kennziffer79 + m_Kennziffer85, "V67")
        End If


    End Function

End Class
