''' <summary>
''' Computes fees from value-dependent step tables and from a three-tier percentage scale. GEBUneu
''' picks one table by index and walks its brackets in ascending order. It sums the fee for every
''' full bracket below the value, then adds the fee for the steps begun in the bracket that holds
''' it. It scales the sum by the caller's reduction factor and rounds it with
''' GemeinsameFunktionen.AufEineStelleGerundet. HebeGebuehrRAundNotar uses the same rounding,
''' reduction factor and a minimum of 1 on a 1 % / 0.5 % / 0.25 % scale. Neither function keeps
''' state between calls.
''' </summary>
Module Gebuehren_alt

#Region "alte Gebührentabelle"

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gebührenermittlung bis 30.06.2006
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Function GEBUneu(ByVal vlIndex As Long, ByVal vdGegenstandswert As Double, ByVal vdKuerzungNeueBL As Double) As Double
        ' Number of the last table entry in use; the bracket loop runs from index 2 up to it, and
        ' index 1 only supplies the zero start of the first bracket.
        Dim lAnzahl As Integer
        Dim i As Integer
        Dim j, dUntereWertGrenze, dObereWertGrenze As Double
        ' Fee added for each started step inside bracket i, before the reduction factor is
        ' applied.
        Dim lStaffel(11) As Integer
        ' Step width of bracket i in units of 100; the loop multiplies each entry by 100 on the
        ' pass that reaches that index.
        Dim lCent(11) As Integer
        ' Upper limit of bracket i and lower limit of bracket i+1. Entries up to index 7 are in
        ' units of 100, entries from index 8 on in units of 10,000.
        Dim lGebuehr(11) As Integer

        ' Each index fills its own limits, steps and fees. Indexes 4 and 6 return a fixed amount
        ' for values above 50000 before any table is built.
        Select Case vlIndex
            ' Seven brackets in units of 100 end at 50,000,000; entries 8 to 10 in units of 10,000
            ' extend the table to 1,000,000,000.
            Case 1
                lGebuehr(1) = 0
                lGebuehr(2) = 5
                lGebuehr(3) = 20
                lGebuehr(4) = 100
                lGebuehr(5) = 1000
                lGebuehr(6) = 100000
                lGebuehr(7) = 500000
                lGebuehr(8) = 10000
                lGebuehr(9) = 50000
                lGebuehr(10) = 100000
                lCent(1) = 0
                lCent(2) = 5
                lCent(3) = 5
                lCent(4) = 20
                lCent(5) = 50
                lCent(6) = 200
                lCent(7) = 500
                lCent(8) = 1000
                lCent(9) = 5000
                lCent(10) = 10000
                lStaffel(1) = 0
                lStaffel(2) = 15
                lStaffel(3) = 3
                lStaffel(4) = 14
                lStaffel(5) = 10
                lStaffel(6) = 30
                lStaffel(7) = 33
                lStaffel(8) = 20
                lStaffel(9) = 15
                lStaffel(10) = 15
                lAnzahl = 10

            ' Shares all limits and step widths with index 8; only the per-step fees in lStaffel
            ' differ.
            Case 2
                lGebuehr(1) = 0
                lGebuehr(2) = 3
                lGebuehr(3) = 30
                lGebuehr(4) = 100
                lGebuehr(5) = 200
                lGebuehr(6) = 1000
                lGebuehr(7) = 4000
                lGebuehr(8) = 100
                lGebuehr(9) = 10000
                lCent(1) = 0
                lCent(2) = 3
                lCent(3) = 3
                lCent(4) = 5
                lCent(5) = 10
                lCent(6) = 50
                lCent(7) = 150
                lCent(8) = 300
                lCent(9) = 500
                lCent(10) = 500
                lStaffel(1) = 0
                lStaffel(2) = 40
                lStaffel(3) = 15
                lStaffel(4) = 26
                lStaffel(5) = 31
                lStaffel(6) = 65
                lStaffel(7) = 75
                lStaffel(8) = 120
                lStaffel(9) = 150
                lStaffel(10) = 150
                lAnzahl = 9

            ' Same limits and steps as index 2 with different per-step fees.
            Case 8
                lGebuehr(1) = 0
                lGebuehr(2) = 3
                lGebuehr(3) = 30
                lGebuehr(4) = 100
                lGebuehr(5) = 200
                lGebuehr(6) = 1000
                lGebuehr(7) = 4000
                lGebuehr(8) = 100
                lGebuehr(9) = 10000
                lCent(1) = 0
                lCent(2) = 3
                lCent(3) = 3
                lCent(4) = 5
                lCent(5) = 10
                lCent(6) = 50
                lCent(7) = 150
                lCent(8) = 300
                lCent(9) = 500
                lCent(10) = 500
                lStaffel(1) = 0
                lStaffel(2) = 15
                lStaffel(3) = 9
                lStaffel(4) = 9
                lStaffel(5) = 12
                lStaffel(6) = 36
                lStaffel(7) = 90
                lStaffel(8) = 180
                lStaffel(9) = 150
                lStaffel(10) = 150
                lAnzahl = 9

            Case 4
                ' The table ends at 50000, where it yields 550 (295 + 15 + 80 + 100 + 60). Above
                ' that the fixed 560 is returned as is, without the reduction factor or rounding
                ' that the table path applies.
                If vdGegenstandswert > 50000 Then
                    GEBUneu = 560
                    Exit Function
                Else
                    lGebuehr(1) = 0
                    lCent(1) = 0
                    lStaffel(1) = 0

                    ' The first bracket is a single step of 5500, so any value from just above 0
                    ' up to 5500 yields 295 before the factor.
                    lGebuehr(2) = 55
                    lCent(2) = 55
                    lStaffel(2) = 295

                    lGebuehr(3) = 60
                    lCent(3) = 5
                    lStaffel(3) = 15

                    lGebuehr(4) = 100
                    lCent(4) = 5
                    lStaffel(4) = 10

                    lGebuehr(5) = 200
                    lCent(5) = 10
                    lStaffel(5) = 10

                    lGebuehr(6) = 500
                    lCent(6) = 50
                    lStaffel(6) = 10

                    lAnzahl = 6
                End If

            Case 5
                ' Typ: Beglaubigung nach KostO (05.2001)
                lGebuehr(1) = 0
                lCent(1) = 0
                lStaffel(1) = 0

                lGebuehr(2) = 6
                lCent(2) = 6
                lStaffel(2) = 50

                lGebuehr(3) = 30
                lCent(3) = 6
                lStaffel(3) = 40

                lGebuehr(4) = 100
                lCent(4) = 10
                lStaffel(4) = 55

                lGebuehr(5) = 200
                lCent(5) = 20
                lStaffel(5) = 70

                lGebuehr(6) = 500
                lCent(6) = 50
                lStaffel(6) = 80

                lGebuehr(7) = 1000
                lCent(7) = 100
                lStaffel(7) = 140

                lGebuehr(8) = 40
                lCent(8) = 300
                lStaffel(8) = 160

                lGebuehr(9) = 100
                lCent(9) = 600
                lStaffel(9) = 250

                ' The last limit scales to 10,000,000,000 here, against 100,000,000 in index 3.
                lGebuehr(10) = 1000000
                lCent(10) = 1000
                lStaffel(10) = 300

                lAnzahl = 10

            Case 6
                ' Typ: Verkehrswertgebühr nach § 47 Satz 3 KostO 1.7.2001
                If vdGegenstandswert > 50000 Then
                    ' Like index 4, returned without reduction or rounding. The table reaches 725
                    ' at exactly 50000 (390 + 45 + 50 + 240).
                    GEBUneu = 765
                    Exit Function
                Else
                    lGebuehr(1) = 0
                    lCent(1) = 0
                    lStaffel(1) = 0

                    ' As in index 4, the first bracket is one step, here 0 to 7000 at 390.
                    lGebuehr(2) = 70
                    lCent(2) = 70
                    lStaffel(2) = 390

                    lGebuehr(3) = 100
                    lCent(3) = 10
                    lStaffel(3) = 15

                    lGebuehr(4) = 200
                    lCent(4) = 20
                    lStaffel(4) = 10

                    lGebuehr(5) = 500
                    lCent(5) = 50
                    lStaffel(5) = 40

                    lAnzahl = 5
                End If

            ' Entries 8 and 9 are in units of 10,000, so the last two brackets end at 500,000,000
            ' and 10,000,000,000.
            Case 7
                lGebuehr(1) = 0
                lCent(1) = 0
                lStaffel(1) = 0

                lGebuehr(2) = 20
                lCent(2) = 20
                lStaffel(2) = 20

                lGebuehr(3) = 100
                lCent(3) = 20
                lStaffel(3) = 15

                lGebuehr(4) = 1000
                lCent(4) = 50
                lStaffel(4) = 10

                lGebuehr(5) = 100000
                lCent(5) = 200
                lStaffel(5) = 30

                lGebuehr(6) = 500000
                lCent(6) = 500
                lStaffel(6) = 33

                lGebuehr(7) = 1000000
                lCent(7) = 1000
                lStaffel(7) = 20

                lGebuehr(8) = 50000
                lCent(8) = 5000
                lStaffel(8) = 15

                lGebuehr(9) = 1000000
                lCent(9) = 10000
                lStaffel(9) = 15

                lAnzahl = 9

            ' Same first nine limits and all step widths as index 5; the per-step fees and the
            ' last limit differ.
            Case 3
                lGebuehr(1) = 0
                lCent(1) = 0
                lStaffel(1) = 0

                lGebuehr(2) = 6
                lCent(2) = 6
                lStaffel(2) = 50

                lGebuehr(3) = 30
                lCent(3) = 6
                lStaffel(3) = 20

                lGebuehr(4) = 100
                lCent(4) = 10
                lStaffel(4) = 15

                lGebuehr(5) = 200
                lCent(5) = 20
                lStaffel(5) = 30

                lGebuehr(6) = 500
                lCent(6) = 50
                lStaffel(6) = 45

                lGebuehr(7) = 1000
                lCent(7) = 100
                lStaffel(7) = 60

                lGebuehr(8) = 40
                lCent(8) = 300
                lStaffel(8) = 200

                lGebuehr(9) = 100
                lCent(9) = 600
                lStaffel(9) = 295

                lGebuehr(10) = 10000
                lCent(10) = 1000
                lStaffel(10) = 300

                lAnzahl = 10
        End Select

        ' Each pass sets both limits and the scaled step for bracket i, so after Exit For these
        ' variables describe the bracket holding the value. Example, index 1 and value 501: pass 2
        ' spans 0 to 500 and adds 15 for its one 500-wide step. Pass 3 spans 500 to 2000 and
        ' stops, and the final line adds 3 for one started step, giving 18 before factor and
        ' rounding.
        For i = 2 To lAnzahl
            dUntereWertGrenze = lGebuehr(i - 1) * 100
            ' A second factor of 100 applies to the lower limit when it comes from entry 8 or
            ' later (i > 8) and to the upper limit from i > 7, so each entry is scaled the same
            ' way in both roles.
            If i > 8 Then dUntereWertGrenze = dUntereWertGrenze * 100
            dObereWertGrenze = lGebuehr(i) * 100
            If i > 7 Then dObereWertGrenze = dObereWertGrenze * 100
            ' Scaled in the array itself, once per index; the final line depends on the scaled
            ' width of the bracket where the loop stopped.
            lCent(i) = lCent(i) * 100
            ' A value equal to the upper limit still belongs to this bracket.
            If vdGegenstandswert <= dObereWertGrenze Then Exit For

            ' Fee for all steps of a bracket lying wholly below the value. In every table here
            ' each bracket width is a whole multiple of its step, so the quotient is a whole
            ' count.
            j = j + lStaffel(i) * (dObereWertGrenze - dUntereWertGrenze) / lCent(i)
        Next
        ' Int((v - lower - 0.005 + step) / step) rounds (v - lower) / step up, and the 0.005 keeps
        ' an exact multiple from counting one step too many. For index 1, value 500 gives
        ' Int(999.995 / 500) = 1, and value 501 in the next bracket gives Int(500.995 / 500) = 1.
        ' The factor applies to the whole sum before rounding to one decimal.
        GEBUneu = GemeinsameFunktionen.AufEineStelleGerundet(((j + lStaffel(i) * Int(((vdGegenstandswert - dUntereWertGrenze - 0.005) + lCent(i)) / lCent(i))) * vdKuerzungNeueBL))
    End Function

#End Region

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' RA und Notargebühren für Hebeschein
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Function HebeGebuehrRAundNotar(ByVal vdOrigWert As Double, ByVal vlIndex As Long, ByVal vdKuerzungNeueBL As Double) As Double
        ' Rechtsanwälte und Notare bei Hebeschein (zu § 20 BRAGebO und § 49 b Abs. 1 BRAO):
        Dim sTempwert As Double

        sTempwert = vdOrigWert
        ' Zur Berücksichtigung der Kommastellen die folgenden Rechnungen:
        If sTempwert <= 5000 Then
            ' 1 % up to 5000; the tiers meet without a jump, at 50 for 5000 and 125 for 20000.
            sTempwert = sTempwert * 0.01
        Else
            If sTempwert > 20000 Then
                ' Above 20000: 125 plus 0.25 % of the excess, e.g. 30000 gives 125 + 25 = 150.
                sTempwert = 125 + (sTempwert - 20000) * 0.0025
            Else
                ' Between 5000 and 20000: 50 plus 0.5 % of the excess.
                sTempwert = 50 + ((sTempwert - 5000) * 0.005)
            End If
        End If
        ' Rounded before the reduction and again after it, so the factor works on the already
        ' rounded amount.
        sTempwert = GemeinsameFunktionen.AufEineStelleGerundet(sTempwert)
        '----- Kürzung aller Gebühren Nur Neupreise -----
        If vdKuerzungNeueBL < 1 Then
            ' Factors of 1 or more leave the amount unchanged, unlike EUROHebeGebuehr, which
            ' always multiplies.
            sTempwert = sTempwert * vdKuerzungNeueBL
            sTempwert = GemeinsameFunktionen.AufEineStelleGerundet(sTempwert)
        End If
        'Mindestgebühr 1.--DM
        If sTempwert < 1 Then sTempwert = 1
        ' Index 28 adds 0.0049, which stays just below the 0.005 margin at which
        ' AufEineStelleGerundet raises the tenth. It then rounds and applies the minimum once
        ' more.
        If vlIndex = 28 Then
            sTempwert = sTempwert + 0.0049
            sTempwert = GemeinsameFunktionen.AufEineStelleGerundet(sTempwert)
            'Mindestgebühr 1.--DM
            If sTempwert < 1 Then sTempwert = 1
        End If
        Return sTempwert
    End Function

End Module
