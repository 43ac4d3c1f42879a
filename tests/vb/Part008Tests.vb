' Tests three interest engines and the rounding and clamp helpers, each got through Factory.
' GetZinsberechnerSelvoLio gives a Double engine whose flags change the day count,
' GetZinsberechner gives the plain engine, and GetZinsberechnerAlternative gives a Decimal engine
' with per-segment breakdowns. A rate table built by Tab adds a rate from each date onward to the
' base rate, so a period splits into segments at the table dates. Double results are compared to
' six decimals.
Imports selvolio.math
Imports selvolio.math.Financial
Imports Xunit

''' <summary>008_selvoliomath through its Factory; expected amounts are worked out by hand in the comments.</summary>
Public Class Part008Tests

    ''' <summary>
    ''' Reads the arguments as date/rate pairs; an odd count leaves the last date without a rate and
    ''' throws at rows(i + 1).
    ''' </summary>
    Private Shared Function Tab(ParamArray rows As Object()) As List(Of SonderzinsEintrag)
        Dim result As New List(Of SonderzinsEintrag)
        For i As Integer = 0 To rows.Length - 1 Step 2
            result.Add(New SonderzinsEintrag(CDate(rows(i)), CDbl(rows(i + 1))))
        Next
        Return result
    End Function

    <Fact>
    Public Sub SelvoLioInterestOverAPeriod()
        ' 30/360: 15.01.-20.03.2024 = 15 + 30 + 20 = 65 days; 10000 * 3.6% / 360 = 1.00 a day.
        Dim r = Factory.GetZinsberechnerSelvoLio(False, False).BerechneLineareVerzinsung(#1/15/2024#, #3/20/2024#, 10000, 3.6, False, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr)
        Assert.Equal(65.0, r.Ergebnis, 6)
        Assert.Equal(65, r.Zinstage)
        Assert.Equal(1.0, r.Tageszins, 6)
        ' The Simple variant with the American method is not implemented on this engine.
        Assert.Throws(Of NotImplementedException)(Function() Factory.GetZinsberechnerSelvoLio(False, False).BerechneLineareVerzinsungSimple(#1/15/2024#, #3/20/2024#, 10000, 3.6, False, TZinsmethode.zmAmerikanischeZinsmethode, TZeitraum.zzJahr))
    End Sub

    <Fact>
    Public Sub SelvoLioFebruaryAs30DaysAndExtraDay()
        ' 28.02.-31.03.2023 (31st -> 30th): 32 days, 30 when February's last day counts as the 30th;
        ' the extra day adds one.
        Dim plain = Factory.GetZinsberechnerSelvoLio(False, False).BerechneLineareVerzinsung(#2/28/2023#, #3/31/2023#, 10000, 3.6, False, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr)
        Dim feb30 = Factory.GetZinsberechnerSelvoLio(True, False).BerechneLineareVerzinsung(#2/28/2023#, #3/31/2023#, 10000, 3.6, True, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr)
        Assert.Equal(32.0, plain.Ergebnis, 6)
        Assert.Equal(31, feb30.Zinstage)
        Assert.Equal(31.0, feb30.Ergebnis, 6)
    End Sub

    <Fact>
    Public Sub SelvoLioSpecialRateTableWithMinimum()
        ' Segments 15.01.-01.03. (46 days at 2 + 3.62) and 01.03.-20.03. (19 days at 2 + 4):
        ' 10000 * 5.62% * 46/360 = 71.81, 10000 * 6% * 19/360 = 31.67.
        Dim engine = Factory.GetZinsberechnerSelvoLio(False, False)
        Dim table = Tab(#1/1/2024#, 3.62, #3/1/2024#, 4.0)
        Dim r = engine.BerechneLineareVerzinsung(#1/15/2024#, #3/20/2024#, 10000, 2, 0, 100, False, table, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr)
        ' Each segment is rounded to cents before summing, so 71.81 + 31.67 = 103.48.
        Assert.Equal({71.81, 31.67}, r.Teilergebnisse.Select(Function(t) t.Ergebnis))
        Assert.Equal(103.48, r.Ergebnis, 6)
        ' A minimum of 7 lifts both segments: 10000 * 7% * 65/360 = 126.39 (89.44 + 36.94).
        Assert.Equal(126.38, engine.BerechneLineareVerzinsungSimple(#1/15/2024#, #3/20/2024#, 10000, 2, 7, 100, False, table, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr), 6)
        ' A start of 15.12.2023 lies before the table's first date of 01.01.2024, so no rate is
        ' known and the call throws.
        Assert.Throws(Of ArgumentException)(Function() engine.BerechneLineareVerzinsung(#12/15/2023#, #3/20/2024#, 10000, 2, 0, 100, False, table, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr))
    End Sub

    <Fact>
    Public Sub SelvoLioDiscounting()
        ' 01.01.-31.12.2024 with the extra day = 360 days: Z = 50, so 1000 * 50 / 1050 = 47.62.
        Assert.Equal(47.62, Factory.GetZinsberechnerSelvoLio(False, False).BerechneLineareAbzinsungSimple(#1/1/2024#, #12/31/2024#, 1000, 5, True, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr), 6)
    End Sub

    <Theory>
    <InlineData(TZinsmethode.zmEurozinsmethode, "2023-03-01", "2023-03-11", 10, 10.0)>
    <InlineData(TZinsmethode.zmEnglischeZinsmethode, "2024-03-01", "2024-03-11", 10, 9.86)>
    <InlineData(TZinsmethode.zmDeutscheZinsmethode, "2023-01-15", "2023-03-10", 55, 55.0)>
    <InlineData(TZinsmethode.zmAmerikanischeZinsmethode, "2023-01-15", "2023-03-10", 53, 53.0)>
    <InlineData(TZinsmethode.zmEffektivzinsmethode, "2023-07-01", "2024-07-01", 366, 360.49)>
    Public Sub PlainEngineDayCountPerMethod(methode As TZinsmethode, von As String, bis As String, tage As Integer, zins As Double)
        ' 10000 at 3.6%: Euro 10/360 -> 10.00; English 10/365 -> 9.86; German and American 1.00 a
        ' day; effective 360 * (183/365 + 183/366) = 360.49.
        Dim r = Factory.GetZinsberechner().BerechneLineareVerzinsung(Date.Parse(von), Date.Parse(bis), 10000, 3.6, False, methode, TZeitraum.zzJahr)
        Assert.Equal(tage, r.Zinstage)
        Assert.Equal(zins, r.Ergebnis, 6)
    End Sub

    <Fact>
    Public Sub PlainEngineRatePeriodTableAndUnroundedDiscount()
        Dim engine = Factory.GetZinsberechner()
        ' A monthly 0.3% is a yearly 3.6% under the English method too.
        Assert.Equal(9.86, engine.BerechneLineareVerzinsungSimple(#3/1/2024#, #3/11/2024#, 10000, 0.3, False, TZinsmethode.zmEnglischeZinsmethode, TZeitraum.zzMonat), 6)
        ' The table's only entry lies before the start: 2.6 + 1 = 3.6 for 10 Euro days = 10.00.
        Dim table = Tab(#1/1/2024#, 1.0)
        Assert.Equal(10.0, engine.BerechneLineareVerzinsungSimple(#2/1/2024#, #2/11/2024#, 10000, 2.6, 0, 100, False, table, TZinsmethode.zmEurozinsmethode, TZeitraum.zzJahr), 6)
        ' Without rounding the inner interest stays 1000 * 5% * 359/360, and K*Z/(K+Z) is taken of it.
        Dim z = 1000 * 0.05 * 359 / 360
        Assert.Equal(1000 * z / (1000 + z), engine.BerechneLineareAbzinsungSimple(#1/1/2024#, #12/31/2024#, 1000, 5, False, TZinsmethode.zmDeutscheZinsmethode, TZeitraum.zzJahr, False), 9)
        ' The plain engine has no February-as-30-days bank method, while the Decimal engine below
        ' supports it.
        Assert.Throws(Of NotImplementedException)(Function() engine.BerechneLineareVerzinsung(#1/1/2024#, #2/1/2024#, 1000, 5, False, TZinsmethode.zmBankenmethodeFebruar30Tage, TZeitraum.zzJahr))
    End Sub

    <Fact>
    Public Sub DecimalEngineWithBreakdown()
        ' Euro days: 10.-31.01. = 22 at min(2 + 3.62, 5) = 5, February = 29 at 4.5, 01.-20.03. = 20
        ' at 5 (raw 6): 30.56 + 36.25 + 27.78 = 94.59.
        Dim r = Factory.GetZinsberechnerAlternative().BerechneLineareVerzinsung(#1/10/2024#, #3/20/2024#, 10000D, 2D, Nothing, 5D, True, Zinsintervall.Jahr, TZinsmethode.zmEurozinsmethode, Tab(#1/1/2024#, 3.62, #2/1/2024#, 2.5, #3/1/2024#, 4.0), True)
        Assert.Equal({22, 29, 20}, r.Teilergebnisse.Select(Function(t) t.Zinstage))
        Assert.Equal({30.56D, 36.25D, 27.78D}, r.Teilergebnisse.Select(Function(t) t.Zinsbetrag))
        Assert.Equal(94.59D, r.Zinsbetrag)
        ' Zinssatz gives the rate after the cap of 5, and ZinssatzRaw gives the uncapped 2 + 4 of
        ' the last segment.
        Assert.Equal(5D, r.Zinssatz)
        Assert.Equal(6D, r.ZinssatzRaw)
        ' The inclusive end is the end date itself, so 20.03. counts as a day.
        Assert.Equal(#3/20/2024#, r.Teilergebnisse.Last().InclusiveEndDate.Value)
    End Sub

    <Fact>
    Public Sub DecimalEngineDiscountingAndErrors()
        Dim engine = Factory.GetZinsberechnerAlternative()
        ' 1100 at 10% over all of 2023 (both days): Z = 110, z = 1100 * 110 / 1210 = 100.
        Assert.Equal(100D, engine.BerechneLineareAbzinsung(#1/1/2023#, #12/31/2023#, 1100D, 10D, Nothing, Nothing, True, Zinsintervall.Jahr, TZinsmethode.zmEffektivzinsmethode, Nothing, True).Zinsbetrag)
        ' Bank method with February as 30 days: 01.02.-28.02.2023 = 30 days.
        Assert.Equal(30, engine.BerechneLineareVerzinsung(#2/1/2023#, #2/28/2023#, 100D, 1D, Nothing, Nothing, True, Zinsintervall.Tag, TZinsmethode.Bankenmethode_Februar_mit_30_Tage, Nothing).Zinstage)
        ' An end date before the start throws.
        Assert.Throws(Of ArgumentException)(Function() engine.BerechneLineareVerzinsung(#2/1/2023#, #1/1/2023#, 100D, 1D, Nothing, Nothing, True, Zinsintervall.Jahr, TZinsmethode.zmEurozinsmethode, Nothing))
        ' A minimum of 5 above the maximum of 4 throws.
        Assert.Throws(Of ArgumentException)(Function() engine.BerechneLineareVerzinsung(#1/1/2023#, #2/1/2023#, 100D, 1D, 5D, 4D, True, Zinsintervall.Jahr, TZinsmethode.zmEurozinsmethode, Nothing))
        ' A table that starts on 02.01.2023, after the period start, throws NotSupportedException
        ' here, where the SelvoLio engine throws ArgumentException.
        Assert.Throws(Of NotSupportedException)(Function() engine.BerechneLineareVerzinsung(#1/1/2023#, #2/1/2023#, 100D, 1D, Nothing, Nothing, True, Zinsintervall.Jahr, TZinsmethode.zmEurozinsmethode, Tab(#1/2/2023#, 1.0)))
    End Sub

    <Fact>
    Public Sub InterestOfOneDay()
        ' 10000 * 3.66% / 366 on a leap-year day = 1.00; Euro with a table entry of +1: 10000 * 4.6% / 360.
        Dim engine = Factory.GetZinsberechnerAlternative()
        ' Results are rounded to ten places before comparing, because the daily interest is a
        ' division that need not terminate.
        Assert.Equal(1D, Math.Round(engine.BerechneTageszins(#3/1/2024#, 10000D, 3.66D, Nothing, Nothing, Zinsintervall.Jahr, TZinsmethode.zmEffektivzinsmethode, Nothing), 10))
        Assert.Equal(Math.Round(460D / 360D, 10), Math.Round(engine.BerechneTageszins(#3/1/2024#, 10000D, 3.6D, Nothing, Nothing, Zinsintervall.Jahr, TZinsmethode.zmEurozinsmethode, Tab(#1/1/2024#, 1.0)), 10))
    End Sub

    <Fact>
    Public Sub RoundingRules()
        Dim runder = Factory.GetRundungsrechner()
        ' Without further arguments Runde rounds to two places, and the half at 2.675 goes up.
        Assert.Equal(2.68, runder.Runde(2.675))
        Assert.Equal(2.67, runder.Runde(2.665, 2, TRundungsmethode.rmKaufmaennisch))
        ' For the same 2.665 the mathematical method gives 2.66 where the commercial method gives
        ' 2.67.
        Assert.Equal(2.66, runder.Runde(2.665, 2, TRundungsmethode.rmMathematisch))
        ' kfm rounds the negative half away from zero.
        Assert.Equal(-2.68, runder.Runde(-2.675, 2, TRundungsmethode.kfm))
        ' rm10Cent rounds to a tenth even though two places are passed.
        Assert.Equal(2.7, runder.Runde(2.65, 2, TRundungsmethode.rm10Cent))
        ' A value outside the enum throws.
        Assert.Throws(Of ArgumentException)(Function() runder.Runde(1.0, 2, CType(99, TRundungsmethode)))
    End Sub

    <Fact>
    Public Sub ClampHelpers()
        ' Both bounds are inclusive.
        Assert.True(Utils.Between(5, 1, 5))
        Assert.False(Utils.Between(6, 1, 5))
        ' The fourth argument widens the bounds, so 1.05 lies within 1 + 0.1.
        Assert.True(Utils.Between(1.05, 0, 1, 0.1))
        ' Range clamps to the nearer bound, and a lower bound above the upper bound throws.
        Assert.Equal(10, Utils.Range(12, 0, 10))
        Assert.Equal(0.0, Utils.Range(-3.0, 0.0, 10.0))
        Assert.Throws(Of ArgumentException)(Function() Utils.Range(1, 5, 0))
    End Sub

End Class
