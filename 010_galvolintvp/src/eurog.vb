' Computes fees from value tables chosen by raGEBUEHRENART, and a separate three-tier percentage
' fee. For most types EUROGebuehr builds a bracket table and sums steps through it. For the PKH
' types it looks up a fixed amount by value band and falls back to the matching table type below
' the lowest band. Each computed amount passes once through the shared tail that applies the
' reduction factor and RARuntime.Instance.RARundeKaufm. EUROHebeGebuehr applies the same factor
' and rounding to a percentage scale with a minimum of 1.
Imports galvolin.common.ramain

Module eurog

    ''' <summary>
    ''' The values are not contiguous; EUROGebuehr handles each listed member and returns 0 for any
    ''' other value.
    ''' </summary>
    Public Enum raGEBUEHRENART
        GKG = 3
        BRAGO = 5
        PKH = 6
        KostO = 7
        GKG_7_2013 = 8
        RVG_7_2013 = 9
        PKH_7_2013 = 10
        KostO_7_2013 = 11
        GKG_1_2021 = 12
        RVG_1_2021 = 13
        PKH_1_2021 = 14
    End Enum

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Berechenung der Gebühren alter Gebührentypen (abhängig von Kappungsgrenzen, änderlich)
    ''' </summary>
    '''
    ''' <param name="xIndex">Index für einzelne Gebührenberechnungen  für Werte siehe raGEBUEHRENART</param>
    ''' <param name="dWert">Wert</param>
    ''' <param name="dKuerzungsfaktor">Hiermit kann der ermittelte Wert mit einem Faktor multipliziert werden</param>
    '''
    ''' <returns>Gebühr nach template</returns>
    ''' -------------------------------------------------------------------------------------------------
    Public Function EUROGebuehr(ByVal xIndex As raGEBUEHRENART, ByVal dWert As Double, Optional ByVal dKuerzungsfaktor As Double = 1#) As Double
        '-----------------------------------------------------------------------------------------
        ' Berechenung der Gebühren alter Gebührentypen (abhängig von Kappungsgrenzen, änderlich)
        '-----------------------------------------------------------------------------------------
        Dim g As Integer
        ' Last table index in use; the bracket loop runs from 2 up to it.
        Dim iTemp As Integer
        ' dG and dGV are the lower and upper limit of the current bracket, dR the fee for all full
        ' brackets below it, and dK the result.
        Dim dG As Double, dR As Double, dK As Double, dGV As Double
        Dim vsfehler As String
        ' c is the fee per started step and l the step width in units of 100. w holds the bracket
        ' limits, in units of 100 up to index 7 and 10,000 from index 8 on, scaled as in GEBUneu.
        Dim c(13) As Integer, l(13) As Integer
        Dim w(13) As Integer

        ' 5,000,000,000 is also where the last bracket ends in every table whose last limit is
        ' 500000, which is all of them except KostO_7_2013.
        If dWert > 5000000000# Then
            vsfehler = "Der Gegenstands- oder Geschäftswert ist zu groß!" & vbCr & vbCr & "Der größte mögliche Wert ist 5.000.000.000."
            ' Err.Raise throws, so no fee is computed for such values.
            Err.Raise(-2147220991, , vsfehler)
        End If

        dK = 0

        Select Case xIndex
            ' Gerichtskostengesetz 2001
            Case raGEBUEHRENART.GKG
                w(1) = 0
                w(2) = 3
                w(3) = 15
                w(4) = 50
                w(5) = 100
                w(6) = 250
                w(7) = 500
                w(8) = 20
                w(9) = 50
                w(10) = 500000
                l(1) = 0
                l(2) = 3
                l(3) = 3
                l(4) = 5
                l(5) = 10
                l(6) = 30
                l(7) = 50
                l(8) = 150
                l(9) = 300
                l(10) = 500
                c(1) = 0
                c(2) = 25
                c(3) = 10
                c(4) = 8
                c(5) = 15
                c(6) = 23
                c(7) = 29
                c(8) = 100
                c(9) = 150
                c(10) = 150
                iTemp = 10
                ' Gerichtskostengesetz 02.01.2013
            Case raGEBUEHRENART.GKG_7_2013
                w(1) = 0
                w(2) = 5
                w(3) = 20
                w(4) = 100
                w(5) = 250
                w(6) = 500
                ' Index 7 ends at 200,000; index 8, in units of 10,000, ends at 500,000.
                w(7) = 2000
                w(8) = 50
                w(9) = 500000
                l(1) = 0
                l(2) = 5
                l(3) = 5
                l(4) = 10
                l(5) = 30
                l(6) = 50
                l(7) = 150
                l(8) = 300
                l(9) = 500
                c(1) = 0
                c(2) = 35
                c(3) = 18
                c(4) = 19
                c(5) = 26
                c(6) = 35
                c(7) = 120
                c(8) = 179
                c(9) = 180
                iTemp = 9
                ' Gerichtskostengesetz 01.01.2021
            Case raGEBUEHRENART.GKG_1_2021
                w(1) = 0
                w(2) = 5
                w(3) = 20
                w(4) = 100
                w(5) = 250
                w(6) = 500
                w(7) = 2000
                w(8) = 50
                w(9) = 500000
                l(1) = 0
                l(2) = 5
                l(3) = 5
                l(4) = 10
                l(5) = 30
                l(6) = 50
                l(7) = 150
                l(8) = 300
                l(9) = 500
                c(1) = 0
                c(2) = 38
                c(3) = 20
                c(4) = 21
                c(5) = 29
                c(6) = 38
                c(7) = 132
                c(8) = 198
                c(9) = 198
                iTemp = 9
                ' Bundesrat Anwaltsgebührenordnung vom 18.06.1957
            Case raGEBUEHRENART.BRAGO
                w(1) = 0
                w(2) = 3
                w(3) = 15
                w(4) = 50
                w(5) = 100
                w(6) = 250
                w(7) = 500
                w(8) = 20
                w(9) = 50
                w(10) = 500000
                l(1) = 0
                l(2) = 3
                l(3) = 3
                l(4) = 5
                l(5) = 10
                l(6) = 30
                l(7) = 50
                l(8) = 150
                l(9) = 300
                l(10) = 500
                c(1) = 0
                c(2) = 25
                c(3) = 20
                c(4) = 28
                c(5) = 37
                c(6) = 40
                c(7) = 72
                c(8) = 77
                c(9) = 118
                c(10) = 150
                iTemp = 10
                'Rechtsanwaltsvergütungsgesetz 07.01.2013
            Case raGEBUEHRENART.RVG_7_2013
                w(1) = 0
                w(2) = 5
                w(3) = 20
                w(4) = 100
                w(5) = 250
                w(6) = 500
                w(7) = 2000
                w(8) = 50
                w(9) = 500000
                l(1) = 0
                l(2) = 5
                l(3) = 5
                l(4) = 10
                l(5) = 30
                l(6) = 50
                l(7) = 150
                l(8) = 300
                l(9) = 500
                c(1) = 0
                c(2) = 45
                c(3) = 35
                c(4) = 51
                c(5) = 46
                c(6) = 75
                c(7) = 85
                c(8) = 120
                c(9) = 150
                iTemp = 9
                'Rechtsanwaltsvergütungsgesetz 01.01.2021
            Case raGEBUEHRENART.RVG_1_2021
                w(1) = 0
                w(2) = 5
                w(3) = 20
                w(4) = 100
                w(5) = 250
                w(6) = 500
                w(7) = 2000
                w(8) = 50
                w(9) = 500000
                l(1) = 0
                l(2) = 5
                l(3) = 5
                l(4) = 10
                l(5) = 30
                l(6) = 50
                l(7) = 150
                l(8) = 300
                l(9) = 500
                c(1) = 0
                c(2) = 49
                c(3) = 39
                c(4) = 56
                c(5) = 52
                c(6) = 81
                c(7) = 94
                c(8) = 132
                c(9) = 165
                iTemp = 9
                ' Prozesskosten-Hilfe-Gesebüher-Verordnung
            Case raGEBUEHRENART.PKH
                ' Each band excludes its lower edge, so exactly 30000 falls to the next band and
                ' gets 354.
                Select Case (dWert)
                    Case Is > 30000
                        dK = 391
                        ' GoTo weiter skips the bracket loop but still applies the reduction
                        ' factor and rounding.
                        GoTo weiter
                    Case Is > 25000
                        dK = 354
                        GoTo weiter
                    Case Is > 22000
                        dK = 318
                        GoTo weiter
                    Case Is > 19000
                        dK = 293
                        GoTo weiter
                    Case Is > 16000
                        dK = 272
                        GoTo weiter
                    Case Is > 13000
                        dK = 257
                        GoTo weiter
                    Case Is > 10000
                        dK = 246
                        GoTo weiter
                    Case Is > 9000
                        dK = 242
                        GoTo weiter
                    Case Is > 8000
                        dK = 238
                        GoTo weiter
                    Case Is > 7000
                        dK = 234
                        GoTo weiter
                    Case Is > 6000
                        dK = 230
                        GoTo weiter
                    Case Is > 5000
                        dK = 225
                        GoTo weiter
                    Case Is > 4500
                        dK = 219
                        GoTo weiter
                    Case Is > 4000
                        dK = 212
                        GoTo weiter
                    Case Is > 3500
                        dK = 204
                        GoTo weiter
                    Case Is > 3000
                        dK = 195
                        GoTo weiter
                    Case Else
                        ' At 3000 or less the BRAGO result is returned as computed. The same
                        ' factor is passed on, and because the recursive call already applied
                        ' factor and rounding, this call does not reach its own tail.
                        Return EUROGebuehr(raGEBUEHRENART.BRAGO, dWert, dKuerzungsfaktor)
                End Select
                'Prozesskosten-Hilfe-Gesebüher-Verordnung 07.01.2013
            Case raGEBUEHRENART.PKH_7_2013
                Select Case (dWert)
                    Case Is > 30000
                        dK = 447
                        GoTo weiter
                    Case Is > 25000
                        dK = 412
                        GoTo weiter
                    Case Is > 22000
                        dK = 377
                        GoTo weiter
                    Case Is > 19000
                        dK = 363
                        GoTo weiter
                    Case Is > 16000
                        dK = 349
                        GoTo weiter
                    Case Is > 13000
                        dK = 335
                        GoTo weiter
                    Case Is > 10000
                        dK = 321
                        GoTo weiter
                    Case Is > 9000
                        dK = 307
                        GoTo weiter
                    Case Is > 8000
                        dK = 297
                        GoTo weiter
                    Case Is > 7000
                        dK = 287
                        GoTo weiter
                    Case Is > 6000
                        dK = 277
                        GoTo weiter
                    Case Is > 5000
                        dK = 267
                        GoTo weiter
                    Case Is > 4000
                        dK = 257
                        GoTo weiter
                    Case Else
                        ' At 4000 or less the RVG_7_2013 table applies, with the factor passed on
                        ' as for PKH.
                        Return EUROGebuehr(raGEBUEHRENART.RVG_7_2013, dWert, dKuerzungsfaktor)
                End Select
                'Prozesskosten-Hilfe-Gesebüher-Verordnung 01.01.2021
            Case raGEBUEHRENART.PKH_1_2021
                Select Case (dWert)
                    Case Is > 50000
                        dK = 659
                        GoTo weiter
                    Case Is > 45000
                        dK = 609
                        GoTo weiter
                    Case Is > 40000
                        dK = 570
                        GoTo weiter
                    Case Is > 35000
                        dK = 531
                        GoTo weiter
                    Case Is > 30000
                        dK = 492
                        GoTo weiter
                    Case Is > 25000
                        dK = 453
                        GoTo weiter
                    Case Is > 22000
                        dK = 414
                        GoTo weiter
                    Case Is > 19000
                        dK = 399
                        GoTo weiter
                    Case Is > 16000
                        dK = 384
                        GoTo weiter
                    Case Is > 13000
                        dK = 369
                        GoTo weiter
                    Case Is > 10000
                        dK = 354
                        GoTo weiter
                    Case Is > 9000
                        dK = 339
                        GoTo weiter
                    Case Is > 8000
                        dK = 328
                        GoTo weiter
                    Case Is > 7000
                        dK = 317
                        GoTo weiter
                    Case Is > 6000
                        dK = 306
                        GoTo weiter
                    Case Is > 5000
                        dK = 295
                        GoTo weiter
                    Case Is > 4000
                        dK = 284
                        GoTo weiter
                    Case Else
                        ' At 4000 or less the RVG_1_2021 table applies, with the factor passed on.
                        Return EUROGebuehr(raGEBUEHRENART.RVG_1_2021, dWert, dKuerzungsfaktor)
                End Select
                ' Kostenordnung
            Case raGEBUEHRENART.KostO
                ' The first bracket is a single step of 1000, from 0 to 1000.
                w(1) = 0
                w(2) = 10
                w(3) = 50
                w(4) = 500
                w(5) = 50000
                w(6) = 250000
                w(7) = 500000
                w(8) = 25000
                w(9) = 500000
                l(1) = 0
                l(2) = 10
                l(3) = 10
                l(4) = 30
                l(5) = 100
                l(6) = 250
                l(7) = 500
                l(8) = 2500
                l(9) = 5000
                c(1) = 0
                c(2) = 10
                c(3) = 8
                c(4) = 6
                c(5) = 15
                c(6) = 16
                c(7) = 11
                c(8) = 7
                c(9) = 7
                iTemp = 9
                ' Kostenordnung 7.12.2012
            Case raGEBUEHRENART.KostO_7_2013
                ' Thirteen entries; from index 8 the limits are in units of 10,000, so the
                ' brackets reach 300,000,000 at index 13.
                w(1) = 0
                w(2) = 5
                w(3) = 20
                w(4) = 100
                w(5) = 250
                w(6) = 500
                w(7) = 2000
                w(8) = 50
                w(9) = 500
                w(10) = 1000
                w(11) = 2000
                w(12) = 3000
                w(13) = 30000

                l(1) = 0
                l(2) = 5
                l(3) = 5
                l(4) = 10
                l(5) = 30
                l(6) = 50
                l(7) = 150
                l(8) = 300
                l(9) = 500
                l(10) = 2000
                l(11) = 2500
                l(12) = 5000
                l(13) = 10000

                c(1) = 0
                c(2) = 15
                c(3) = 4
                c(4) = 6
                c(5) = 8
                c(6) = 10
                c(7) = 27
                c(8) = 50
                c(9) = 80
                c(10) = 130
                c(11) = 150
                c(12) = 280
                c(13) = 120

                iTemp = 13
            Case Else
                ' Unknown types return 0 directly, without factor or rounding.
                Return 0
        End Select

        ' Same bracket walk as GEBUneu. Example GKG_7_2013, value 1000: pass 2 spans 0 to 500 and
        ' adds 35 for one 500-wide step; pass 3 spans 500 to 2000 and stops.
        For g = 2 To iTemp
            dG = w(g - 1) * 100
            dGV = w(g) * 100
            If (g > 8) Then dG = dG * 100
            If (g > 7) Then dGV = dGV * 100
            ' Scaled in place, once per index; the line after the loop needs the scaled width of
            ' the bracket where the loop stopped.
            l(g) = l(g) * 100
            ' A value equal to the upper limit belongs to this bracket.
            If dWert <= dGV Then Exit For 'hier ist Schluß

            ' Fee for every step of a bracket lying wholly below the value.
            dR = dR + c(g) * (dGV - dG) / l(g)
        Next

        ' Adds the started steps in the stopping bracket by rounding (value - lower) / step up,
        ' with 0.005 keeping an exact multiple from counting one more. For the example,
        ' Int(999.995 / 500) = 1, so dK = 35 + 18 = 53.
        dK = dR + c(g) * Int(((dWert - dG - 0.005) + l(g)) / l(g))

' Both bracket results and fixed PKH amounts arrive here.
weiter:     'hier wird die Kürzung berücksichtigt
        ' The factor applies to the full amount before rounding.
        dK = dK * dKuerzungsfaktor
        dK = RARuntime.Instance.RARundeKaufm(dK)
        Return dK
    End Function

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Berechnung Gebühr für Hebeschein
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Function EUROHebeGebuehr(ByVal dWert As Double, Optional ByVal dKuerzungsfaktor As Double = 1#) As Double
        '-----------------------------------------------------------------------------------------
        ' Berechnung Gebühr für Hebeschein
        '-----------------------------------------------------------------------------------------
        Dim dUmsatz As Double, dU As Double

        dUmsatz = dWert

        ' The tiers join without a jump: 2500 gives 25 and 10000 gives 62.5.
        Select Case (dUmsatz)
            Case Is <= 2500 '   15.000 DM
                dU = dWert * 0.01
            Case Is <= 10000 '   60.000 DM
                dU = 25 + ((dWert - 2500) * 0.005)
            Case Else
                ' Above 10000: 62.5 plus 0.25 % of the excess, e.g. 20000 gives 62.5 + 25 = 87.5.
                dU = 62.5 + ((dWert - 10000) * 0.0025)
        End Select

        ' Always multiplied, even by factors of 1 or more, then rounded once. The minimum of 1
        ' comes last, so the factor cannot push the fee below it.
        dU = dU * dKuerzungsfaktor
        dU = RARuntime.Instance.RARundeKaufm(dU)

        'Mindestgebühr 1.--DM
        If dU < 1 Then dU = 1

        Return dU
    End Function

End Module
