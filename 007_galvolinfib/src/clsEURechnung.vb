' Builds the tax section Teil5 of a VAT advance return. A JournalDaten calculation fills a list of
' Kennzahl entries, and manual amounts from m_htKennziffer are merged into it. The entries are
' then walked by group (iArt 1 to 5) to truncate bases, fill in missing taxes and write display
' rows into Teil5. Totals reach the caller through the ByRef sums, while several Kennzahlen are
' gathered in the m_Kennziffer fields and only appended to the returned list at the end.
' ManuelleEingabeSteuer and ManuelleEingabeVorSteuer run between these steps, after the group-3
' sum row and after the Kennzahl 61 row.
Imports galvolin.common.ramain

Partial Public Class clsEÜRechnung

    ''' <summary>
    ''' Per-Kennzahl totals that erstelle_Teil5 appends to its result. The base/tax pairs 46/47,
    ''' 52/53, 73/74, 78/79 and 84/85 are only added to there, never reset, so they keep any value
    ''' held before the call.
    ''' </summary>
    Private m_Kennziffer60 As Decimal
    Private m_Kennziffer46 As Decimal
    Private m_Kennziffer52 As Decimal
    Private m_Kennziffer73 As Decimal
    Private m_Kennziffer84 As Decimal
    Private m_Kennziffer47 As Decimal
    Private m_Kennziffer53 As Decimal
    Private m_Kennziffer74 As Decimal
    Private m_Kennziffer85 As Decimal
    Private m_Kennziffer78 As Decimal
    Private m_Kennziffer79 As Decimal
    ''' <summary>
    ''' When non-zero, erstelle_Teil5 reports it as Kennzahl 39 and subtracts it from the tax total.
    ''' </summary>
    Private m_Sondervorauszahlung As Decimal

    ''' <summary>
    ''' Keyed by Kennzahl text ("81" or "35"). Each value must be a Decimal array with the base at
    ''' index 0 and the tax at index 1, or the casts below fail. When Nothing, no manual amounts are
    ''' merged.
    ''' </summary>
    Private m_htKennziffer As Hashtable

    ''' <summary>
    ''' When True, Umsatzsteuer rows keep their journal tax instead of a recomputed one, and the
    ''' final row is labelled Umsatzsteuerschuld.
    ''' </summary>
    Private bIstEÜRechnung As Boolean

    ''' <summary>
    ''' cSummeSteuer and cSummeVorSteuerInnergemein are added to, never reset, so the caller's
    ''' starting values end up in the totals. Returns the Kennzahl list, extended with derived
    ''' entries.
    ''' </summary>
    Public Function erstelle_Teil5(ByVal datumVon As DateTime, ByVal datumBis As DateTime, ByVal fibuds As FibuDataset, ByRef cSummeSteuer As Decimal, ByRef cSummeVorSteuerInnergemein As Decimal) As List(Of ListUStVA_Kennzahl)

        Dim cSummeBrutto As Decimal
        Dim lstKennzahl As New List(Of ListUStVA_Kennzahl)
        Dim SteuerBerechnung As JournalDaten
        SteuerBerechnung = New JournalDaten(RARuntime.Instance.RAPlatz.sPoolPath)

        ' Cleared first so rows from an earlier call do not remain. If berechnesteuern returns
        ' False, Teil5 stays empty and the list is returned as that call left it.
        Teil5.Clear()

        If SteuerBerechnung.berechnesteuern(fibuds, toStringDatum(datumVon), toStringDatum(datumBis), lstKennzahl) Then


            '' Sonderkennzahl 81 wird anders ermittelt als die anderen Steuerberechnungen
            '' Position 17 in alter USTVA bzw. Zeile 12 in neuer USTVA
            Dim SteuerArt19_100 As ListUStVA_Kennzahl
            Dim SteuerArt_Randomprozent As ListUStVA_Kennzahl
            If Not m_htKennziffer Is Nothing Then
                If m_htKennziffer.ContainsKey("81") Then
                    ' SingleOrDefault requires at most one entry per Kennzahl; two entries with
                    ' "81" would throw InvalidOperationException.
                    SteuerArt19_100 = lstKennzahl.SingleOrDefault(Function(x) x.sKennzahl = "81")
                    If SteuerArt19_100 Is Nothing Then
                        SteuerArt19_100 = New ListUStVA_Kennzahl("Umsätze zu 19,00% MwSt", "19,00", "U19,00", clsFunktionen.eArtSteuer.Umsatzsteuer, "81")
                        lstKennzahl.Add(SteuerArt19_100)
                    End If
                    ' Manual amounts are added onto the journal amounts rather than replacing
                    ' them: journal 1000 plus manual 200 gives a base of 1200.
                    SteuerArt19_100.dUmsatz += CType(CType(m_htKennziffer("81"), Decimal())(0), Decimal)
                    SteuerArt19_100.dSteuer += CType(CType(m_htKennziffer("81"), Decimal())(1), Decimal)
                End If

                If m_htKennziffer.ContainsKey("35") Then
                    SteuerArt_Randomprozent = lstKennzahl.SingleOrDefault(Function(x) x.sKennzahl = "35")
                    If SteuerArt_Randomprozent Is Nothing Then
                        SteuerArt_Randomprozent = New ListUStVA_Kennzahl("Umsätze sonstiger Prozentsatz", "", "U99", clsFunktionen.eArtSteuer.Umsatzsteuer, "35")
                        lstKennzahl.Add(SteuerArt_Randomprozent)
                    End If
                    SteuerArt_Randomprozent.dUmsatz += CType(CType(m_htKennziffer("35"), Decimal())(0), Decimal)
                    SteuerArt_Randomprozent.dSteuer += CType(CType(m_htKennziffer("35"), Decimal())(1), Decimal)
                End If
            End If

            ' Walking every entry once per group orders Teil5 by iArt while keeping list order
            ' within each group. The sum row after group 3 therefore covers groups 1 to 3 only,
            ' and the deductions of groups 4 and 5 follow it.
            For i As Integer = 1 To 5
                For k As Integer = 0 To lstKennzahl.Count - 1
                    Dim kennzahl As ListUStVA_Kennzahl = lstKennzahl(k)
                    If kennzahl.iArt = i Then
                        Select Case i
                            Case 1  '' Umsatzsteuer c)
                                ' Fix truncates toward zero, so 1234.56 becomes 1234 and -12.9
                                ' becomes -12.
                                kennzahl.dUmsatz = Fix(kennzahl.dUmsatz)
                                ' For 100% rows the tax is also shown as the base, except for sort
                                ' key U9A.
                                If kennzahl.sSteuersatz = "100,00" Then
                                    If kennzahl.sSort <> "U9A" Then
                                        kennzahl.dUmsatz = kennzahl.dSteuer
                                    End If
                                Else
                                    ' The tax is recomputed from the truncated base, with the rate
                                    ' text parsed by CDec under the current culture. Under a
                                    ' German culture, base 1234 at "19,00" gives 234.46;
                                    ' Math.Round rounds midpoints to even.
                                    If kennzahl.sSteuersatz.Length > 0 And Not bIstEÜRechnung Then
                                        kennzahl.dSteuer = Math.Round(CDec(kennzahl.dUmsatz) * CDec(kennzahl.sSteuersatz) / 100, 2)
                                    End If
                                End If
                                cSummeSteuer += kennzahl.dSteuer
                                cSummeBrutto += kennzahl.dUmsatz
                                addiereZeileTeil(Teil5, kennzahl.sBeschreibung, kennzahl.sKennzahl, kennzahl.dUmsatz, kennzahl.sSteuersatz, kennzahl.dSteuer, kennzahl.sSort)
                            Case 2    '' Vorsteuer g)+aus innergemeinschaftlichen werden später gezeigt
                                ' Vorsteuer group. For 89, 95 and 93, a zero tax is filled in at a
                                ' fixed 19, 16 or 7 percent and the rate text is overwritten. For
                                ' example, 89 with base 500 and tax 0 gets 95.00.
                                kennzahl.dUmsatz = Fix(kennzahl.dUmsatz)
                                cSummeBrutto += kennzahl.dUmsatz
                                Select Case kennzahl.sKennzahl
                                    Case "89"
                                        If kennzahl.dSteuer = 0 Then
                                            kennzahl.sSteuersatz = "19"
                                            kennzahl.dSteuer = Math.Round(CDec(kennzahl.dUmsatz) * CDec(kennzahl.sSteuersatz) / 100, 2)
                                        End If
                                    Case "95"
                                        If kennzahl.dSteuer = 0 Then
                                            kennzahl.sSteuersatz = "16"
                                            kennzahl.dSteuer = Math.Round(CDec(kennzahl.dUmsatz) * CDec(kennzahl.sSteuersatz) / 100, 2)
                                        End If
                                    Case "93"
                                        If kennzahl.dSteuer = 0 Then
                                            kennzahl.sSteuersatz = "7"
                                            kennzahl.dSteuer = Math.Round(CDec(kennzahl.dUmsatz) * CDec(kennzahl.sSteuersatz) / 100, 2)
                                        End If
                                End Select
                                addiereZeileTeil(Teil5, kennzahl.sBeschreibung, kennzahl.sKennzahl, kennzahl.dUmsatz, kennzahl.sSteuersatz, kennzahl.dSteuer, kennzahl.sSort)
                                ' Every group-2 tax adds to this sum, which is later reported as
                                ' Kennzahl 61.
                                cSummeVorSteuerInnergemein = cSummeVorSteuerInnergemein + kennzahl.dSteuer
                            Case 3   '' Kennzahlen f) 
                                kennzahl.dUmsatz = Fix(kennzahl.dUmsatz)
                                cSummeBrutto += kennzahl.dUmsatz

                                ' With "TFS8485" in RADat(283), Kennzahlen 46, 52, 73, 78 and 84
                                ' get no Teil5 row. Their base goes into the matching field with
                                ' 19% tax in its partner, and the base is taken back out of the
                                ' gross sum. For example, 52 at 1000.40 is truncated to 1000,
                                ' adding 1000 to m_Kennziffer52 and 190 to m_Kennziffer53.
                                If RARuntime.Instance.RADat(283).Contains("TFS8485") Then
                                    Select Case kennzahl.sKennzahl
                                        Case "46"
                                            m_Kennziffer46 += kennzahl.dUmsatz
                                            kennzahl.dSteuer = Math.Round(kennzahl.dUmsatz * 19 / 100, 2)
                                            m_Kennziffer47 += kennzahl.dSteuer
                                            cSummeBrutto = cSummeBrutto - kennzahl.dUmsatz
                                        Case "52"
                                            m_Kennziffer52 += kennzahl.dUmsatz
                                            kennzahl.dSteuer = Math.Round(kennzahl.dUmsatz * 19 / 100, 2)
                                            m_Kennziffer53 += kennzahl.dSteuer
                                            cSummeBrutto = cSummeBrutto - kennzahl.dUmsatz
                                        Case "73"
                                            m_Kennziffer73 += kennzahl.dUmsatz
                                            kennzahl.dSteuer = Math.Round(kennzahl.dUmsatz * 19 / 100, 2)
                                            m_Kennziffer74 += kennzahl.dSteuer
                                            cSummeBrutto = cSummeBrutto - kennzahl.dUmsatz
                                        Case "78"
                                            m_Kennziffer78 += kennzahl.dUmsatz
                                            kennzahl.dSteuer = Math.Round(kennzahl.dUmsatz * 19 / 100, 2)
                                            m_Kennziffer79 += kennzahl.dSteuer
                                            cSummeBrutto = cSummeBrutto - kennzahl.dUmsatz
                                        Case "84"
                                            m_Kennziffer84 += kennzahl.dUmsatz
                                            kennzahl.dSteuer = Math.Round(kennzahl.dUmsatz * 19 / 100, 2)
                                            m_Kennziffer85 += kennzahl.dSteuer
                                            cSummeBrutto = cSummeBrutto - kennzahl.dUmsatz
                                        Case Else
                                            addiereZeileTeil(Teil5, kennzahl.sBeschreibung, kennzahl.sKennzahl, kennzahl.dUmsatz, "", "", kennzahl.sSort)
                                    End Select
                                Else
                                    ' Without that flag, Kennzahl 46 still counts in the gross sum
                                    ' but gets no row.
                                    If kennzahl.sKennzahl = "46" Then
                                    Else
                                        addiereZeileTeil(Teil5, kennzahl.sBeschreibung, kennzahl.sKennzahl, kennzahl.dUmsatz, "", "", kennzahl.sSort)
                                    End If
                                End If
                            ' Groups 4 and 5 are deductions. The tax is shown with a "./. " prefix
                            ' and subtracted from cSummeSteuer after the sum row has been written.
                            Case Else   '' Abzugsposten
                                addiereZeileTeil(Teil5, "./. " & kennzahl.sBeschreibung, kennzahl.sKennzahl, "", "", kennzahl.dSteuer, kennzahl.sSort)
                                cSummeSteuer -= kennzahl.dSteuer
                        End Select
                    End If
                Next k
                If i = 2 Then
                    addiereZeileTeil(Teil5)
                End If

                If i = 3 Then
                    ' The tax column of the sum adds Umsatzsteuer and the group-2 Vorsteuer
                    ' together.
                    addiereZeileTeil(Teil5, "Summe", "", cSummeBrutto, "", cSummeSteuer + cSummeVorSteuerInnergemein, "Summe")
                    addiereZeileTeil(Teil5)
                    ManuelleEingabeSteuer()
                End If
            Next i

            ' The 61 row and list entry appear only for a non-zero amount. cSummeSteuer is not
            ' changed here.
            If cSummeVorSteuerInnergemein <> 0 Then
                addiereZeileTeil(Teil5, "./. Vorsteuer aus innergemeinschaftlichen Erwerb", "61", cSummeVorSteuerInnergemein)
                lstKennzahl.Add(New ListUStVA_Kennzahl("", "", "", clsFunktionen.eArtSteuer.VorsteuerInnergemein, "61"))
                lstKennzahl(lstKennzahl.Count - 1).dSteuer = cSummeVorSteuerInnergemein
            End If
            ManuelleEingabeVorSteuer()

            ' These entries are appended whatever their values. Base amounts use the overload with
            ' True and tax amounts the two-argument one.
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer60, 60, True))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer52, 52, True))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer73, 73, True))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer84, 84, True))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer78, 78, True))

            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer46, 46, True))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer53, 53))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer79, 79))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer74, 74))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer85, 85))
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer47, 47))

            ' Kennzahl 67 is the sum of the five tax fields; with 53 = 190 and 47 = 95 and the
            ' rest zero, it is 285.
            lstKennzahl.Add(New ListUStVA_Kennzahl(m_Kennziffer53 + m_Kennziffer74 + m_Kennziffer85 + m_Kennziffer47 + m_Kennziffer79, 67))

            ' Kennzahl 39 and its row appear only for a non-zero amount, which lowers the final
            ' total.
            If Not m_Sondervorauszahlung = 0 Then
                lstKennzahl.Add(New ListUStVA_Kennzahl(m_Sondervorauszahlung, 39))
                addiereZeileTeil(Teil5, "./. Sondervorauszahlung", "39", m_Sondervorauszahlung)
                cSummeSteuer -= m_Sondervorauszahlung
            End If

            addiereZeileTeil(Teil5)
            ' Both labels carry Kennzahl 83 and the same amount; only the text differs.
            If bIstEÜRechnung Then
                addiereZeileTeil(Teil5, "= Umsatzsteuerschuld", "83", cSummeSteuer)
            Else
                addiereZeileTeil(Teil5, "Verbleibende Umsatzsteuer-Vorauszahlung", "83", cSummeSteuer)
            End If

            ' Entry 83 carries the final cSummeSteuer in dSteuer, after all deductions, and is
            ' typed VorsteuerInnergemein like entry 61.
            lstKennzahl.Add(New ListUStVA_Kennzahl("", "", "", clsFunktionen.eArtSteuer.VorsteuerInnergemein, "83"))
            lstKennzahl(lstKennzahl.Count - 1).dSteuer = cSummeSteuer

        End If

        Return lstKennzahl
    End Function

End Class
