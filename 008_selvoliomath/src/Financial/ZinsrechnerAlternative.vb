' Computes simple (linear) interest on an amount between two dates, switching rates along a table
' of special-rate entries when one is given. The date range is first cut into consecutive
' sub-periods. Each sub-period carries its own rate, clamped to the minimum and maximum, and its
' own rule for which edge days count. The nested day-count helper turns each sub-period's dates
' into interest days and a year fraction for the chosen method, and the amount is multiplied by
' rate and time units. The sub-results are optionally rounded and summed into one combined result
' that keeps them as parts, and discounting and the one-day interest reuse the same path.
Namespace Financial
Friend Class ZinsrechnerAlternative
    Implements IZinsengineAlternative

    ''' <summary>
    ''' Turns one date range into a count of interest days and a fraction of years for one day-count
    ''' method and one edge-day rule. Both values are computed on first read and cached, so an
    ''' instance serves one fixed range. For the 360-day methods, InYears reads InDays, so the edge
    ''' days are already applied there.
    ''' </summary>
    Private Class ZeitraumzerlegungHelper
        Private ReadOnly _methode As TZinsmethode
        Private ReadOnly _startDate As Date
        Private ReadOnly _endDate As Date
        Private ReadOnly _rand As RandtageBeruecksichtigen

        ''' <summary>
        ''' Nothing means not yet computed; GetTotalYears fills it once on first access.
        ''' </summary>
        Private _inYears As Decimal? = Nothing
        Public ReadOnly Property InYears As Decimal
            Get
                If _inYears Is Nothing Then
                    _inYears = GetTotalYears()
                End If

                Return _inYears.Value
            End Get
        End Property

        Private _inDays As Integer? = Nothing
        Public ReadOnly Property InDays As Integer
            Get
                If _inDays Is Nothing Then
                    ' Counts with both edge days first, then removes the excluded edges: None
                    ' drops two days (never below zero), and any other non-Beide rule drops one.
                    ' Example: 1 Jan to 10 Jan under the effective method gives 10, with Erster 9,
                    ' with None 8; a single day gives 1, or 0 with Erster or None.
                    Dim totalDaysHelper = GetTotalDaysIfRandIsBoth()

                    ' adjust days for rand
                    If _rand = RandtageBeruecksichtigen.Beide Then
                        _inDays = totalDaysHelper
                    ElseIf _rand = RandtageBeruecksichtigen.None Then
                        _inDays = System.Math.Max(totalDaysHelper - 2, 0)
                    Else
                        _inDays = totalDaysHelper - 1
                    End If
                End If
                Return _inDays.Value
            End Get
        End Property

        Public Sub New(methode As TZinsmethode, startDate As Date, endDate As Date, rand As RandtageBeruecksichtigen)
            ' Only the calendar dates are compared and stored, so time of day is ignored; this
            ' ordering also keeps the month-stepping loops below finite.
            If startDate.Date > endDate.Date Then
                Throw New ArgumentException("startDate must not be later than endDate")
            End If

            _methode = methode
            _startDate = startDate.Date
            _endDate = endDate.Date
            _rand = rand
        End Sub

        ' days assuming rand is RandtageBeruecksichtigen.Beide
        Private Function GetTotalDaysIfRandIsBoth() As Integer
            ' A one-day range counts as one day under every method, before the method switch.
            If _startDate = _endDate Then
                Return 1
            End If

            Select Case _methode
                Case TZinsmethode.zmEffektivzinsmethode, TZinsmethode.zmEurozinsmethode
                    ' Actual calendar days, inclusive of both ends: 1 Jan to 31 Jan gives 30 + 1 =
                    ' 31.
                    Dim diff = _endDate - _startDate
                    Return diff.Days + 1
                Case TZinsmethode.zmBankenmethodeFebruar30Tage
                    Return GetTotalDaysBankenmethodeFebruar30Tage()
                Case TZinsmethode.zmBankenmethodeOhneFebruar30Tage
                    Return GetTotalDaysBankenmethode()
                Case Else
                    Throw New NotImplementedException("methode " & _methode.ToString() & " nicht implementiert")
            End Select
        End Function

        ''' <summary>
        ''' 30/360 count where a month-end date counts as day 30, except the last day of February,
        ''' which keeps its real day (28 or 29).
        ''' </summary>
        Private Function GetTotalDaysBankenmethode() As Integer
            Dim days As Integer = 0

            Dim pruefeDatum = _startDate
            ' Adds 30 for each month stepped from the start month until the end month is reached.
            ' Only year and month are compared, so AddMonths clamping a 31st to a shorter month
            ' does not change the count.
            While Not IsSameMonth(pruefeDatum, _endDate)
                days += 30
                pruefeDatum = pruefeDatum.AddMonths(1)
            End While

            ' Innerhalb desselben Monats
            Dim dayFromStartDate = If(IsLastDayOfFebruary(_startDate) OrElse Not IsLastDayOfMonth(_startDate), _startDate.Day, 30)
            Dim dayFromEndDate = If(IsLastDayOfFebruary(_endDate) OrElse Not IsLastDayOfMonth(_endDate), _endDate.Day, 30)

            ' Inclusive difference of the adjusted days; it can be negative and then reduces the
            ' month total. Example: 31 Jan to 28 Feb 2023 gives 30 + (28 - 30 + 1) = 29, and 28
            ' Feb to 31 Mar 2023 gives 30 + (30 - 28 + 1) = 33.
            days += (dayFromEndDate - dayFromStartDate + 1)
            Return days
        End Function

        ''' <summary>
        ''' Same month stepping as GetTotalDaysBankenmethode, but every month end, February
        ''' included, counts as day 30.
        ''' </summary>
        Private Function GetTotalDaysBankenmethodeFebruar30Tage() As Integer
            Dim days As Integer = 0

            Dim pruefeDatum = _startDate
            While Not IsSameMonth(pruefeDatum, _endDate)
                days += 30
                pruefeDatum = pruefeDatum.AddMonths(1)
            End While

            ' Innerhalb desselben Monats
            Dim dayFromStartDate = If(IsLastDayOfMonth(_startDate), 30, _startDate.Day)
            Dim dayFromEndDate = If(IsLastDayOfMonth(_endDate), 30, _endDate.Day)

            ' Example: 28 Feb to 31 Mar 2023 gives 30 + (30 - 30 + 1) = 31, two days fewer than
            ' the variant that keeps February's real last day.
            days += (dayFromEndDate - dayFromStartDate + 1)
            Return days
        End Function

        Private Function IsLastDayOfFebruary(dateToCheck As Date) As Boolean
            Return dateToCheck.Month = 2 AndAlso IsLastDayOfMonth(dateToCheck)
        End Function

        ''' <summary>
        ''' True when the following day lies in another month, which covers 28 or 29 February
        ''' without a leap-year check.
        ''' </summary>
        Private Function IsLastDayOfMonth(dateToCheck As Date) As Boolean
            Return dateToCheck.Month <> dateToCheck.AddDays(1).Month
        End Function

        Private Function IsSameMonth(date1 As Date, date2 As Date) As Boolean
            Return date1.Year = date2.Year AndAlso date1.Month = date2.Month
        End Function

        ''' <summary>
        ''' The effective method uses actual days per calendar year. Every other supported method
        ''' divides the edge-adjusted InDays by 360, so 180 days give 0.5.
        ''' </summary>
        Private Function GetTotalYears() As Decimal
            Select Case _methode
                Case TZinsmethode.zmEffektivzinsmethode
                    Return GetTotalYearsEffektivmethode()
                Case TZinsmethode.zmEurozinsmethode
                    Return InDays / 360D
                Case TZinsmethode.zmBankenmethodeFebruar30Tage
                    Return InDays / 360D
                Case TZinsmethode.zmBankenmethodeOhneFebruar30Tage
                    Return InDays / 360D
                Case Else
                    Throw New NotImplementedException("methode " & _methode.ToString() & " nicht implementiert")
            End Select
        End Function

        ''' <summary>
        ''' Actual/actual fraction: the included days are split at calendar-year boundaries, and
        ''' each chunk is divided by the length of its own year. The edges come from the Erster and
        ''' Letzter flags directly rather than from InDays.
        ''' </summary>
        Private Function GetTotalYearsEffektivmethode() As Decimal
            Dim accumulatedDates As Date

            ' exclude the start date of the period if the rand is not considered for the "start" part
            Dim firstAccumulationDay As Date
            If Not _rand.HasFlag(RandtageBeruecksichtigen.Erster) Then
                firstAccumulationDay = _startDate.AddDays(1).Date
            Else
                firstAccumulationDay = _startDate
            End If
            accumulatedDates = firstAccumulationDay

            ' exclude the end date of the period if the rand is not considered for the "end" part
            Dim lastAccumulationDay As Date
            If Not _rand.HasFlag(RandtageBeruecksichtigen.Letzter) Then
                lastAccumulationDay = _endDate.AddDays(-1).Date
            Else
                lastAccumulationDay = _endDate
            End If

            Dim fractionOfYears As Decimal

            ' If both edges are excluded from a one-day range, the first included day lies after
            ' the last one, the loop adds nothing and the result is 0.
            While accumulatedDates <= lastAccumulationDay
                Dim daysPerYear As Integer = If(Date.IsLeapYear(accumulatedDates.Year), 366, 365)
                Dim daysToAddNow As Integer
                ' The last chunk counts up to the final included day and steps past it to end the
                ' loop. Earlier chunks run to 31 December and continue at 1 January of the next
                ' year.
                If (accumulatedDates.Year = lastAccumulationDay.Year) Then
                    daysToAddNow = (lastAccumulationDay - accumulatedDates).Days + 1

                    accumulatedDates = lastAccumulationDay.AddDays(1)
                Else
                    daysToAddNow = daysPerYear - accumulatedDates.DayOfYear + 1

                    accumulatedDates = New Date(accumulatedDates.Year + 1, 1, 1)
                End If
                ' Example: 31 Dec 2023 to 1 Jan 2024 with both edges gives 1/365 + 1/366.
                fractionOfYears += CDec(daysToAddNow) / CDec(daysPerYear)
            End While

            Return fractionOfYears
        End Function
    End Class

    ''' <summary>
    ''' One sub-period with its edge-day rule, its rate after minimum/maximum clamping and the same
    ''' rate before clamping; all values are fixed at construction.
    ''' </summary>
    Private Class ZeitraumZinssatz
        Public ReadOnly Property Start As Date
            Get
                Return _Start
            End Get
        End Property
        Private _Start As Date

        Public ReadOnly Property Ende As Date
            Get
                Return _Ende
            End Get
        End Property
        Private _Ende As Date

        Public ReadOnly Property ZinssatzInProzent As Decimal
            Get
                Return _ZinssatzInProzent
            End Get
        End Property
        Private _ZinssatzInProzent As Decimal

        Public ReadOnly Property ZinssatzRaw As Decimal
            Get
                Return _ZinssatzRaw
            End Get
        End Property
        Private _ZinssatzRaw As Decimal

        ' Durch Sonderzinssätze kann es mehrere RandTage geben, deshalb darf der Rand NICHT über die Range als Iterationsvariable eingerichtet werden
        Public ReadOnly Property RandTage As RandtageBeruecksichtigen
            Get
                Return _RandTage
            End Get
        End Property
        Private _RandTage As RandtageBeruecksichtigen

        Public Sub New(von As Date, bis As Date, rand As RandtageBeruecksichtigen, zinssatzInProzent As Decimal, zinssatzInProzentOhneMinMax As Decimal)
            _Start = von
            _Ende = bis
            _RandTage = rand
            _ZinssatzInProzent = zinssatzInProzent
            _ZinssatzRaw = zinssatzInProzentOhneMinMax
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}-{1}, {2}, {3}", [Start], Ende, ZinssatzInProzent, RandTage)
        End Function
    End Class

    ''' <summary>
    ''' Builds the sub-periods, computes each one separately and sums them, so a rate change inside
    ''' the range applies only to its own days.
    ''' </summary>
    Public Function BerechneLineareVerzinsung(dateVon As Date, dateBis As Date, betrag As Decimal, zinssatzInProzent As Decimal, mindestZinssatzInProzent As Decimal?, hoechstZinssatzInProzent As Decimal?, zinstagZusaetzlich As Boolean, intervall As Zinsintervall, methode As TZinsmethode, sonderzinstabelle As IEnumerable(Of SonderzinsEintrag), Optional bRunden As Boolean = False) As ZinsergebnisAlternative Implements IZinsengineAlternative.BerechneLineareVerzinsung
        If dateVon.Date > dateBis.Date Then
            Throw New ArgumentException("dateVon darf nicht nach dateBis liegen.")
        End If

        ' Checked only when both limits are given. ApplyMinMax applies the maximum after the
        ' minimum, so with a minimum above the maximum the result would be the maximum.
        If mindestZinssatzInProzent IsNot Nothing AndAlso hoechstZinssatzInProzent IsNot Nothing AndAlso mindestZinssatzInProzent > hoechstZinssatzInProzent Then
            Throw New ArgumentException("mindestZinssatzInProzent darf nicht größer als als hoechstZinssatzInProzent sein.")
        End If

        Dim zeitraumZinssaetze = GetAllZeitraumZinssatz(dateVon, dateBis, zinstagZusaetzlich, zinssatzInProzent, mindestZinssatzInProzent, hoechstZinssatzInProzent, sonderzinstabelle)
        Dim teilErgebnisse As New List(Of ZinsergebnisAlternative)
        For Each zeitraum As ZeitraumZinssatz In zeitraumZinssaetze
            Dim zErgebnis = GetZinsergebnis(zeitraum, betrag, intervall, methode)
            teilErgebnisse.Add(zErgebnis)
        Next zeitraum

        ' Ergebnisse runden
        If bRunden Then
            ' Each part is rounded before summing, so the total equals the sum of the rounded
            ' parts. System.Math.Round with two digits rounds midpoints to even by default.
            For Each teilErgebnis In teilErgebnisse
                teilErgebnis.Zinsbetrag = System.Math.Round(teilErgebnis.Zinsbetrag, 2)
            Next teilErgebnis
        End If

        Return CombineZinsergebnisse(teilErgebnisse)
    End Function

    ''' <summary>
    ''' Treats betrag as principal plus interest and returns the interest result for the principal
    ''' contained in it.
    ''' </summary>
    Public Function BerechneLineareAbzinsung(dateVon As Date, dateBis As Date, betrag As Decimal, zinssatzInProzent As Decimal, mindestZinssatzInProzent As Decimal?, hoechstZinssatzInProzent As Decimal?, zinstagZusaetzlich As Boolean, intervall As Zinsintervall, methode As TZinsmethode, sonderzinstabelle As IEnumerable(Of SonderzinsEintrag), Optional bRunden As Boolean = False) As ZinsergebnisAlternative Implements IZinsengineAlternative.BerechneLineareAbzinsung
        Dim verzinsungsergebnis = BerechneLineareVerzinsung(dateVon, dateBis, betrag, zinssatzInProzent, mindestZinssatzInProzent, hoechstZinssatzInProzent, zinstagZusaetzlich, intervall, methode, sonderzinstabelle)
        ' The unrounded first pass gives interest Z on betrag as if betrag were the principal.
        ' Under the same linear rate, betrag * Z / (betrag + Z) is the part of betrag that is
        ' interest. Example: betrag 110 at 10% gives Z = 11, share 110 * 11 / 121 = 10, principal
        ' 100.
        Dim zinsbetragAusSumme = (betrag * verzinsungsergebnis.Zinsbetrag) / (betrag + verzinsungsergebnis.Zinsbetrag)
        Dim neuerBetragOhneZins = betrag - zinsbetragAusSumme

        ' The second pass runs on the principal and applies the rounding flag; its Zinsbetrag is
        ' the discount, 10 in the example above.
        Return BerechneLineareVerzinsung(dateVon, dateBis, neuerBetragOhneZins, zinssatzInProzent, mindestZinssatzInProzent, hoechstZinssatzInProzent, zinstagZusaetzlich, intervall, methode, sonderzinstabelle, bRunden)
    End Function


    ''' <summary>
    ''' Interest for the single day dateOfInterest: the range is one day with both edges counted, so
    ''' InDays is 1 and the year fraction is 1/360, or 1/365 or 1/366 under the effective method.
    ''' </summary>
    Public Function BerechneTageszins(dateOfInterest As Date, betrag As Decimal, zinssatzInProzent As Decimal, mindestZinssatzInProzent As Decimal?, hoechstZinssatzInProzent As Decimal?, intervall As Zinsintervall, methode As TZinsmethode, sonderzinstabelle As IEnumerable(Of SonderzinsEintrag)) As Decimal Implements IZinsengineAlternative.BerechneTageszins
        ' With a special-rate table, the first sub-period carries the entry in force on that day
        ' plus the base rate.
        Dim tagesZeitraum = GetAllZeitraumZinssatz(dateOfInterest, dateOfInterest, True, zinssatzInProzent, mindestZinssatzInProzent, hoechstZinssatzInProzent, sonderzinstabelle).First()

        Dim zerlegung = New ZeitraumzerlegungHelper(methode, tagesZeitraum.Start, tagesZeitraum.Ende, tagesZeitraum.RandTage)

        Return GetZinsbetrag(zerlegung, betrag, tagesZeitraum.ZinssatzInProzent, intervall)
    End Function

    ''' <summary>
    ''' Splits dateVon..dateBis into consecutive, non-overlapping inclusive sub-periods: one per
    ''' special-rate entry in force during the range, or a single period when there is no table.
    ''' </summary>
    Private Function GetAllZeitraumZinssatz(dateVon As Date, dateBis As Date, zinstagZusaetzlich As Boolean, zinssatzInProzent As Decimal, mindestZinssatzInProzent As Decimal?, hoechstZinssatzInProzent As Decimal?, sonderzinstabelle As IEnumerable(Of SonderzinsEintrag)) As IEnumerable(Of ZeitraumZinssatz)
        Dim zinssaetzeFuerAlleZeitraeume As New List(Of ZeitraumZinssatz)
        ' Without a table the base rate applies throughout; the first day always counts, and the
        ' final day counts only when zinstagZusaetzlich is set.
        If sonderzinstabelle Is Nothing OrElse sonderzinstabelle.Any = False Then
            zinssaetzeFuerAlleZeitraeume.Add(New ZeitraumZinssatz(dateVon, dateBis, If(zinstagZusaetzlich, RandtageBeruecksichtigen.Beide, RandtageBeruecksichtigen.Erster), ApplyMinMax(zinssatzInProzent, mindestZinssatzInProzent, hoechstZinssatzInProzent), zinssatzInProzent))
        Else
            ' Geltenden Sonderzinseintrag für DateVon suchen (hier ist der Sonderzins wichtig, nicht mehr Randtage etc.)
            Dim zinssatzStart As SonderzinsEintrag = sonderzinstabelle.Where(Function(x) x.ErsterTag <= dateVon).OrderBy(Function(x) x.ErsterTag).LastOrDefault()
            ' An entry starting on or before dateVon is required, so the range must begin inside
            ' the table.
            If zinssatzStart Is Nothing Then
                Throw New NotSupportedException("Sonderzionstabelle enthält keinen Eintrag für " & dateVon.ToShortDateString())
            End If

            ' Alle Einträge getrennt seit DateVon und bis einschließlich Datebis holen
            ' Weil Unterperioden berechnet werden müssen
            Dim zinsEintraegeAbVon As List(Of SonderzinsEintrag) = sonderzinstabelle.Where(Function(x) x.ErsterTag >= zinssatzStart.ErsterTag AndAlso x.ErsterTag <= dateBis).OrderBy(Function(x) x.ErsterTag).ToList()
            ' Example: dateVon 10 Mar, dateBis 20 Aug, entries from 1 Jan (2) and 1 Jul (3), base
            ' rate 5: the periods are 10 Mar–30 Jun at 7 and 1 Jul–20 Aug at 8. Two entries with
            ' the same ErsterTag give a period ending the day before it starts, which the
            ' day-count helper rejects.
            For i As Integer = 0 To zinsEintraegeAbVon.Count - 1
                ' Was ist der geltende Anfang der Periode(n)?
                Dim perStart As Date = If(i = 0, dateVon, zinsEintraegeAbVon(i).ErsterTag)

                ' Was ist der geltende Anfangstag des nächsten VERZINSUNGS-Zeitraums (bzw. Ende oder Sonderzinssaetze)?
                Dim perEnde As Date = If(i = zinsEintraegeAbVon.Count - 1, dateBis, zinsEintraegeAbVon(i + 1).ErsterTag.AddDays(-1))

                ' Table rates are added to the base rate, not used in its place; the unclamped sum
                ' is kept as the raw rate.
                Dim effektiverZinssatz = Convert.ToDecimal(zinsEintraegeAbVon(i).Zinssatz) + zinssatzInProzent

                Dim maxMinZinssatz = ApplyMinMax(effektiverZinssatz, mindestZinssatzInProzent, hoechstZinssatzInProzent)
                ' welche ränder sollen in diesem teilzeitraum berücksichtigt werden
                Dim randTage As RandtageBeruecksichtigen = RandtageBeruecksichtigen.None
                ' Each period ends the day before the next begins, so inner periods count both
                ' edges to lose no day. Only the last period drops its final day, and only when
                ' zinstagZusaetzlich is not set.
                If i = zinsEintraegeAbVon.Count - 1 AndAlso zinstagZusaetzlich = False Then
                    randTage = RandtageBeruecksichtigen.Erster
                Else
                    randTage = RandtageBeruecksichtigen.Beide
                End If

                zinssaetzeFuerAlleZeitraeume.Add(New ZeitraumZinssatz(perStart, perEnde, randTage, maxMinZinssatz, effektiverZinssatz))
            Next
        End If
        Return zinssaetzeFuerAlleZeitraeume
    End Function

    ''' <summary>
    ''' Applies the minimum first, then the maximum, then a floor of zero. Example: 7 with limits 2
    ''' and 6 gives 6; -1.5 with no minimum gives 0.
    ''' </summary>
    Private Function ApplyMinMax(originalZinssatz As Decimal, minimum As Decimal?, maximum As Decimal?) As Decimal
        Dim result = originalZinssatz
        If minimum IsNot Nothing AndAlso minimum > result Then
            result = minimum.Value
        End If
        If maximum IsNot Nothing AndAlso maximum < result Then
            result = maximum.Value
        End If

        ' Nicht übermäßig negativ:
        Return System.Math.Max(result, 0D)
    End Function

    ''' <summary>
    ''' Builds the part result for one sub-period: its days, clamped and raw rate, its interest and
    ''' the one-day interest at the period's end date.
    ''' </summary>
    Private Function GetZinsergebnis(zeitraumHelper As ZeitraumZinssatz, betrag As Decimal, intervall As Zinsintervall, methode As TZinsmethode) As ZinsergebnisAlternative
        Dim zerlegung = New ZeitraumzerlegungHelper(methode, zeitraumHelper.Start, zeitraumHelper.Ende, zeitraumHelper.RandTage)

        Dim teilErgebnis = New ZinsergebnisAlternative(zeitraumHelper.Start, zeitraumHelper.Ende, zeitraumHelper.RandTage)
        teilErgebnis.Zinstage = zerlegung.InDays
        teilErgebnis.Zinssatz = zeitraumHelper.ZinssatzInProzent
        teilErgebnis.ZinssatzRaw = zeitraumHelper.ZinssatzRaw

        ' A period with zero interest days, such as a single-day last period that counts only its
        ' first edge, gets no interest computed here.
        If teilErgebnis.Zinstage <> 0 Then
            teilErgebnis.Zinsbetrag = GetZinsbetrag(zerlegung, betrag, zeitraumHelper.ZinssatzInProzent, intervall)
        End If
        ' Limits and table are passed as Nothing because the rate is already combined and clamped.
        ' The one-day interest uses Ende, so the effective method takes that year's length.
        teilErgebnis.Tageszins = BerechneTageszins(zeitraumHelper.Ende, betrag, zeitraumHelper.ZinssatzInProzent, Nothing, Nothing, intervall, methode, Nothing)

        Return teilErgebnis
    End Function

    ''' <summary>
    ''' Linear interest: betrag × rate/100 × number of interval units. Monat uses twelve times the
    ''' year fraction, and Tag uses the raw day count, so the rate is then a daily rate. Example:
    ''' 1000 at 5 over 180 days under a 360-day method gives 1000 × 0.05 × 0.5 = 25.
    ''' </summary>
    Private Function GetZinsbetrag(zerlegung As ZeitraumzerlegungHelper, betrag As Decimal, zinssatzInProzent As Decimal, intervall As Zinsintervall) As Decimal
        Dim zinseinheiten As Decimal = 0D
        Select Case intervall
            Case Zinsintervall.Jahr
                zinseinheiten = zerlegung.InYears
            Case Zinsintervall.Monat
                zinseinheiten = zerlegung.InYears * 12D
            Case Zinsintervall.Tag
                zinseinheiten = CDec(zerlegung.InDays)
            Case Else
                Throw New NotImplementedException("Zinszeitraum: " & intervall.ToString() & " nicht implementiert")
        End Select

        Return betrag * 0.01D * zinssatzInProzent * zinseinheiten
    End Function

    ''' <summary>
    ''' Sums days and interest over all parts and takes the earliest start and latest end. Rate, raw
    ''' rate and one-day interest come from the last part in input order, which
    ''' GetAllZeitraumZinssatz produces chronologically. An empty input returns the newly
    ''' constructed result without filling any values.
    ''' </summary>
    Private Function CombineZinsergebnisse(teilergebnisse As IEnumerable(Of ZinsergebnisAlternative)) As ZinsergebnisAlternative
        Dim ze = New ZinsergebnisAlternative()

        If teilergebnisse.Any Then
            ze.StartDate = teilergebnisse.Min(Function(teil) teil.StartDate)
            ze.EndDate = teilergebnisse.Max(Function(teil) teil.EndDate)
            ze.Zinsbetrag = teilergebnisse.Sum(Function(teil) teil.Zinsbetrag)
            ze.Zinstage = teilergebnisse.Sum(Function(teil) teil.Zinstage)

            Dim lastTeil = teilergebnisse.Last()
            ze.Zinssatz = lastTeil.Zinssatz
            ze.ZinssatzRaw = lastTeil.ZinssatzRaw
            ze.Tageszins = lastTeil.Tageszins

            ' Parts are stored as clones sorted by start date.
            For Each teil In teilergebnisse.OrderBy(Function(t) t.StartDate)
                ze.Teilergebnisse.Add(teil.Clone(True))
            Next

            ' Rand vererben
            If (teilergebnisse.First().Randtage And RandtageBeruecksichtigen.Erster) = RandtageBeruecksichtigen.Erster Then
                ze.Randtage = ze.Randtage Or RandtageBeruecksichtigen.Erster
            End If
            ' The combined result gains the Erster flag only if the first part has it and the
            ' Letzter flag only if the last part has it; inner edges are not reflected.
            If (teilergebnisse.Last().Randtage And RandtageBeruecksichtigen.Letzter) = RandtageBeruecksichtigen.Letzter Then
                ze.Randtage = ze.Randtage Or RandtageBeruecksichtigen.Letzter
            End If
        End If

        Return ze
    End Function

    ''' <summary>
    ''' Requires a non-empty list with no null parts. Parts with interest days must follow each
    ''' other by their inclusive dates without gap or overlap, and no two parts may share a start
    ''' date or an end date.
    ''' </summary>
    Private Sub PerformSanitycheckForTeilergebnisse(teilergebnisse As IEnumerable(Of ZinsergebnisAlternative))
        If Not teilergebnisse.Any() Then
            Throw New InvalidOperationException("teilergebnisse is empty")
        End If

        If teilergebnisse.Any(Function(teil) teil Is Nothing) Then
            Throw New InvalidOperationException("One teilergebnis is null")
        End If

        Dim zeitraeume = teilergebnisse.Where(Function(teil) teil.Zinstage > 0).OrderBy(Function(teil) teil.StartDate).ToList()

        ' Each part's inclusive end plus one day must equal the next part's inclusive start.
        For i As Integer = 0 To zeitraeume.Count - 2
            If zeitraeume(i).InclusiveEndDate.Value.AddDays(1).Date <> zeitraeume(i + 1).InclusiveStartDate.Value.Date Then
                Throw New InvalidOperationException("Teilergebnisse are not consecutive")
            End If
        Next

        If teilergebnisse.GroupBy(Function(teil) teil.StartDate).Count <> teilergebnisse.Count OrElse teilergebnisse.GroupBy(Function(teil) teil.EndDate).Count <> teilergebnisse.Count Then
            Throw New InvalidOperationException("Several teilergebnisse have the same start- or enddate.")
        End If
    End Sub
End Class
End Namespace
