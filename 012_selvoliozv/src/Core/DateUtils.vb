Imports selvolio.zv.Sachstand
Imports Vb = Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports Selvolio.ZV.Settings

Namespace Core
Public Module DateUtils

    Public Enum GetNextDateEnum
        Vormonat
        AktuellerMonat
        Folgemonat
        incrementLfdHfSollstellung = AktuellerMonat
    End Enum

    ''' <summary>
    ''' The runtime instance is fetched once when the module is first used and is shared by every
    ''' call.
    ''' </summary>
    Private ReadOnly _RaRuntime As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance


    Public Function GetWeekOfYear(ByVal dt As Date) As Integer
        Dim tDateTimeFormat As System.Globalization.DateTimeFormatInfo
        tDateTimeFormat = System.Globalization.DateTimeFormatInfo.CurrentInfo
        ' The week rule comes from the current culture, but Monday is always used as the first
        ' day, so the result can differ between cultures.
        GetWeekOfYear = tDateTimeFormat.Calendar.GetWeekOfYear(dt, tDateTimeFormat.CalendarWeekRule, System.DayOfWeek.Monday)
    End Function

    ''' <summary>
    ''' Diese Funktion vergleicht zwei Datumswerte auf täglicher Basis.
    ''' </summary>
    ''' <param name="dt1">Datumswert</param>
    ''' <param name="dt2">Datumswert</param>
    ''' <returns>Rückgabewert: 1 [dt1>dt2]  0 [dt1=dt2]  -1 [dt1<dt2]</returns>
    Public Function CompareDateDaily(ByVal dt1 As Date, ByVal dt2 As Date) As Integer
        ' DateDiff by day counts calendar-day boundaries, so the time of day does not matter.
        Dim tDelta As Long = Vb.DateDiff(Vb.DateInterval.Day, dt1, dt2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        If tDelta = 0 Then
            Return 0
        ElseIf tDelta > 0 Then
            Return 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Diese Funktion vergleicht zwei Datumswerte auf wöchentlicher Basis.
    ''' </summary>
    ''' <param name="dt1">Datumswert</param>
    ''' <param name="dt2">Datumswert</param>
    ''' <returns>Rückgabewert: 1 [dt1>dt2]  0 [dt1=dt2]  -1 [dt1<dt2]</returns>
    Public Function CompareDateWeekly(ByVal dt1 As Date, ByVal dt2 As Date) As Integer
        ' Week boundaries are counted with Sunday as the first day of the week.
        Dim tDelta As Long = Vb.DateDiff(Vb.DateInterval.WeekOfYear, dt1, dt2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        If tDelta = 0 Then
            Return 0
        ElseIf tDelta > 0 Then
            Return 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Diese Funktion vergleicht zwei Datumswerte auf monatlicher Basis.
    ''' </summary>
    ''' <param name="dt1">Datumswert</param>
    ''' <param name="dt2">Datumswert</param>
    ''' <returns>Rückgabewert: 1 [dt1>dt2]  0 [dt1=dt2]  -1 [dt1<dt2]</returns>
    Public Function CompareDateMonthly(ByVal dt1 As Date, ByVal dt2 As Date) As Integer
        ' Both dates are set to the 1st of their month, so only the year and month decide the
        ' result.
        Dim tDelta As Long = Vb.DateDiff(DateInterval.Month, New Date(dt1.Year, dt1.Month, 1), New Date(dt2.Year, dt2.Month, 1), FirstDayOfWeek.Sunday,
                                         FirstWeekOfYear.Jan1)

        If tDelta = 0 Then
            Return 0
        ElseIf tDelta > 0 Then
            Return 1
        Else
            Return -1
        End If
    End Function


    ''' <summary>
    ''' Ermittelt das nächste Datum anhand des Intervals, des Wechseltermines und der Verschiebungsart.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <param name="werktag">Werktag</param>
    ''' <param name="count">Anzahl der Intervalle</param>
    ''' <param name="Datumsverschiebung">Datumsverschiebung</param>
    ''' <param name="intervalForComparison">Art des Vergleichs eines Datums</param>
    Public Function GetNextDateDaily(ByVal datum As Date, ByVal werktag As Byte, ByVal count As Integer, ByVal Datumsverschiebung As GetNextDateEnum,
                                     ByRef intervalForComparison As Vb.DateInterval) As Date

        intervalForComparison = DateInterval.Day
        Return Vb.DateAdd(DateInterval.Day, count, datum)
    End Function

    ''' <summary>
    ''' Ermittelt das nächste Datum anhand des Intervals, des Wechseltermines und der Verschiebungsart.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <param name="werktag">Werktag</param>
    ''' <param name="count">Anzahl der Intervalle</param>
    ''' <param name="Datumsverschiebung">Datumsverschiebung</param>
    ''' <param name="intervalForComparison">Art des Vergleichs eines Datums</param>
    Public Function GetNextDateWeekly(ByVal datum As Date, ByVal werktag As Byte, ByVal count As Integer, ByVal Datumsverschiebung As GetNextDateEnum,
                                      ByRef intervalForComparison As Vb.DateInterval) As Date

        ' The comparison interval stays Day even though whole weeks are added.
        intervalForComparison = DateInterval.Day
        Return Vb.DateAdd(DateInterval.WeekOfYear, count, datum)
    End Function

    ''' <summary>
    ''' Ermittelt das nächste Datum anhand des Intervals, des Wechseltermines und der Verschiebungsart.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <param name="werktag">Werktag</param>
    ''' <param name="count">Anzahl der Intervalle</param>
    ''' <param name="Datumsverschiebung">Datumsverschiebung</param>
    ''' <param name="intervalForComparison">Art des Vergleichs eines Datums</param>
    Public Function GetNextDateMonthly(ByVal datum As Date, ByVal werktag As Byte, ByVal count As Integer,
                                       ByVal Datumsverschiebung As GetNextDateEnum, ByRef intervalForComparison As Vb.DateInterval) As Date

        intervalForComparison = DateInterval.Month
        Dim tVorschlag As Date
        Dim newVorschlag As Date

        ' Vormonat and Folgemonat return the last calendar day of a month, with no working-day
        ' check. For 15.03., count 1: Vormonat gives 31.03. and Folgemonat gives 30.04.
        If Datumsverschiebung <> GetNextDateEnum.AktuellerMonat Then
            '1. Schritt: nächsten Wechseltermin bis zum letzten Tag des Vormonats ermitteln
            Dim offset As Integer = If(Datumsverschiebung = GetNextDateEnum.Vormonat, -1, 0)
            tVorschlag = Vb.DateAdd(DateInterval.Month, count + offset, datum)
            newVorschlag = New Date(tVorschlag.Year, tVorschlag.Month, Date.DaysInMonth(tVorschlag.Year, tVorschlag.Month))
        Else
            '2. Schritt: nächsten Wechseltermin ermitteln
            If werktag = 0 Then
                ' DateAdd by months caps the day at the month end, so 31.01. plus one month gives
                ' the last day of February.
                tVorschlag = Vb.DateAdd(DateInterval.Month, count, datum)

            ElseIf _RaRuntime.RABetween(werktag, 1, 21) Then 'Anzahl der Werktage (WTAGVOR - Datum)
                tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Month, count, datum))

            ElseIf werktag = 31 Then
                'Letzter Werktag des Vormonats (WTAGZUM - Datum)
                If datum.Day > 20 Then
                    tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Month, count, datum))
                Else
                    tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Month, count - 1, datum))
                End If
            End If
            newVorschlag = tVorschlag
        End If

        Return newVorschlag
    End Function

    ''' <summary>
    ''' Ermittelt das nächste Datum anhand des Intervals, des Wechseltermines und der Verschiebungsart.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <param name="werktag">Werktag</param>
    ''' <param name="count">Anzahl der Intervalle</param>
    ''' <param name="Datumsverschiebung">Datumsverschiebung</param>
    ''' <param name="intervalForComparison">Art des Vergleichs eines Datums</param>
    Public Function GetNextDateQuarter(ByVal datum As Date, ByVal werktag As Byte, ByVal count As Integer,
                                       ByVal Datumsverschiebung As GetNextDateEnum, ByRef intervalForComparison As Vb.DateInterval) As Date

        Dim tVorschlag As Date
        intervalForComparison = DateInterval.Quarter

        'nächsten Wechseltermin gemäß Vorganguserwartung ermitteln
        If werktag = 0 Then
            tVorschlag = Vb.DateAdd(DateInterval.Quarter, count, datum)
        ElseIf _RaRuntime.RABetween(werktag, 1, 21) Then
            'Anzahl der Werktage (WTAGVOR - Datum)
            tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Quarter, count, datum))
        ElseIf werktag = 31 Then
            'Letzter Werktag des Vormonats (WTAGZUM - Datum)
            If datum.Day > 20 Then
                tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Quarter, count, datum))
            Else
                ' 2 + 3 * (count - 1) months is the month before the next quarter date. For count
                ' 1 that is 2 months, so 10.01. gives the last working day of March.
                tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Month, 2 + 3 * (count - 1), datum))
            End If
        End If
        Return tVorschlag
    End Function


    ''' <summary>
    ''' Ermittelt das nächste Datum anhand des Intervals, des Wechseltermines und der Verschiebungsart.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <param name="werktag">Werktag</param>
    ''' <param name="count">Anzahl der Intervalle</param>
    ''' <param name="Datumsverschiebung">Datumsverschiebung</param>
    ''' <param name="intervalForComparison">Art des Vergleichs eines Datums</param>
    Public Function GetNextDateHalfYearly(ByVal datum As Date, ByVal werktag As Byte, ByVal count As Integer,
                                       ByVal Datumsverschiebung As GetNextDateEnum, ByRef intervalForComparison As Vb.DateInterval) As Date

        Dim tVorschlag As Date
        intervalForComparison = DateInterval.Quarter

        'nächsten Wechseltermin gemäß Vorganguserwartung ermitteln
        If werktag = 0 Then
            tVorschlag = Vb.DateAdd(DateInterval.Quarter, 2 * count, datum)
        ElseIf _RaRuntime.RABetween(werktag, 1, 21) Then
            'Anzahl der Werktage (WTAGVOR - Datum)
            tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Quarter, 2 * count, datum))
        ElseIf werktag = 31 Then
            'Letzter Werktag des Vormonats (WTAGZUM - Datum)
            If datum.Day > 20 Then
                tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Quarter, 2 * count, datum))
            Else
                ' 5 + 6 * (count - 1) months is the month before the next half-year date. For
                ' count 1 that is 5 months, so 10.01. gives the last working day of June.
                tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Month, 5 + 6 * (count - 1), datum))
            End If
        End If
        Return tVorschlag
    End Function

    ''' <summary>
    ''' Ermittelt das nächste Datum anhand des Intervals, des Wechseltermines und der Verschiebungsart.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <param name="werktag">Werktag</param>
    ''' <param name="count">Anzahl der Intervalle</param>
    ''' <param name="Datumsverschiebung">Datumsverschiebung</param>
    ''' <param name="intervalForComparison">Art des Vergleichs eines Datums</param>
    Public Function GetNextDateYearly(ByVal datum As Date, ByVal werktag As Byte, ByVal count As Integer, ByVal Datumsverschiebung As GetNextDateEnum,
                                      ByRef intervalForComparison As Vb.DateInterval) As Date

        Dim tVorschlag As Date
        intervalForComparison = DateInterval.Year

        'nächsten Wechseltermin gemäß Vorganguserwartung ermitteln
        If werktag = 0 Then
            tVorschlag = Vb.DateAdd(DateInterval.Year, count, datum)
        ElseIf _RaRuntime.RABetween(werktag, 1, 21) Then
            'Anzahl der Werktage (WTAGVOR - Datum)
            tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Year, count, datum))
        ElseIf werktag = 31 Then
            'Letzter Werktag des Vormonats (WTAGZUM - Datum)
            If datum.Day > 20 Then
                tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Year, count, datum))
            Else
                ' 11 + 12 * (count - 1) months is the month before the next yearly date. For count
                ' 1 that is 11 months, so 10.01. gives the last working day of December.
                tVorschlag = ErmittleWerktagsdatum(werktag, Vb.DateAdd(DateInterval.Month, 11 + 12 * (count - 1), datum))
            End If
        End If
        Return tVorschlag
    End Function


    ''' <summary>
    ''' Vergleicht zwei FoKo-HF-Sätze täglich ohne Berücksichtigung von Werktagen
    ''' </summary>
    ''' <param name="x">X</param>
    ''' <param name="y">Y</param>
    ''' <returns>0 - Wenn gleich, -1 wenn kleiner, 1 wenn größer</returns>
    Public Function CompareHfByDateTäglich(ByVal x As ClsFokoHfSatz, ByVal y As ClsFokoHfSatz) As Integer
        Return CompareHfByDateWöchentlich(x, y)
    End Function

    ''' <summary>
    ''' Vergleicht zwei FoKo-HF-Sätze wöchentlich ohne Berücksichtigung von Werktagen
    ''' </summary>
    ''' <param name="x">X</param>
    ''' <param name="y">Y</param>
    ''' <returns>0 - Wenn gleich, -1 wenn kleiner, 1 wenn größer</returns>
    Public Function CompareHfByDateWöchentlich(ByVal x As ClsFokoHfSatz, ByVal y As ClsFokoHfSatz) As Integer
        ' A record without a date sorts before one with a date, and two records without dates
        ' compare equal.
        If Not x.Datum.HasValue AndAlso Not y.Datum.HasValue Then
            Return 0
        ElseIf Not x.Datum.HasValue Then
            Return -1
        ElseIf Not y.Datum.HasValue Then
            Return 1
        Else
            ' Only the weekday is compared (Monday 1 to Sunday 7), so dates in different weeks or
            ' years can compare equal. The result ranges from -6 to 6.
            Return Vb.Weekday(x.Datum.Value, FirstDayOfWeek.Monday) - Vb.Weekday(y.Datum.Value, FirstDayOfWeek.Monday)
        End If
    End Function

    ''' <summary>
    ''' Vergleicht zwei FoKo-HF-Sätze monatlich ohne Berücksichtigung von Werktagen
    ''' </summary>
    ''' <param name="x">X</param>
    ''' <param name="y">Y</param>
    ''' <returns>0 - Wenn gleich, -1 wenn kleiner, 1 wenn größer</returns>
    Public Function CompareHfByDateMonatlich(ByVal x As ClsFokoHfSatz, ByVal y As ClsFokoHfSatz) As Integer
        If Not x.Datum.HasValue AndAlso Not y.Datum.HasValue Then
            Return 0
        ElseIf Not x.Datum.HasValue Then
            Return -1
        ElseIf Not y.Datum.HasValue Then
            Return 1
        Else
            Dim tXDate = x.Datum.Value
            Dim tYDate = y.Datum.Value
            ' A record with a working-day number is compared by that working day in its own month,
            ' with no Saturday shift. Records without one are compared by their exact date and
            ' time.
            If x.Werktag > 0 Then
                tXDate = DateUtils.ErmittleWerktagsdatum(x.Werktag, New Date(tXDate.Year, tXDate.Month, 1), False)
            End If
            If y.Werktag > 0 Then
                tYDate = DateUtils.ErmittleWerktagsdatum(y.Werktag, New Date(tYDate.Year, tYDate.Month, 1), False)
            End If

            If tXDate.Ticks = tYDate.Ticks Then
                Return 0
            Else
                Return If(Date.Compare(tXDate, tYDate) > 0, 1, -1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Vergleicht zwei FoKo-HF-Sätze vierteljährlich ohne Berücksichtigung von Werktagen
    ''' </summary>
    ''' <param name="x">X</param>
    ''' <param name="y">Y</param>
    ''' <returns>0 - Wenn gleich, -1 wenn kleiner, 1 wenn größer</returns>
    Public Function CompareHfByDateVierteljährlich(ByVal x As ClsFokoHfSatz, ByVal y As ClsFokoHfSatz) As Integer
        If Not x.Datum.HasValue AndAlso Not y.Datum.HasValue Then
            Return 0
        ElseIf Not x.Datum.HasValue Then
            Return -1
        ElseIf Not y.Datum.HasValue Then
            Return 1
        Else
            'Berücksichtigung der richtigen Monate innerhalb des 1. Quartals
            Dim tXMonth = 1 + (Vb.Month(x.Datum.Value) Mod 3)
            Dim tYMonth = 1 + (Vb.Month(y.Datum.Value) Mod 3)

            If tXMonth <> tYMonth Then
                Return tXMonth - tYMonth
            Else
                ' Equal ranks fall back to the monthly comparison, which compares the full dates
                ' including the year.
                Return CompareHfByDateMonatlich(x, y)
            End If
        End If
    End Function

    ''' <summary>
    ''' Vergleicht zwei FoKo-HF-Sätze halbjährlich ohne Berücksichtigung von Werktagen
    ''' </summary>
    ''' <param name="x">X</param>
    ''' <param name="y">Y</param>
    ''' <returns>0 - Wenn gleich, -1 wenn kleiner, 1 wenn größer</returns>
    Public Function CompareHfByDateHalbjährlich(ByVal x As ClsFokoHfSatz, ByVal y As ClsFokoHfSatz) As Integer
        If Not x.Datum.HasValue AndAlso Not y.Datum.HasValue Then
            Return 0
        ElseIf Not x.Datum.HasValue Then
            Return -1
        ElseIf Not y.Datum.HasValue Then
            Return 1
        Else
            'Berücksichtigung der richtigen Monate innerhalb des 1. Halbjahres
            Dim tXMonth = 1 + (Vb.Month(x.Datum.Value) Mod 6)
            Dim tYMonth = 1 + (Vb.Month(y.Datum.Value) Mod 6)

            If tXMonth <> tYMonth Then
                Return tXMonth - tYMonth
            Else
                Return CompareHfByDateMonatlich(x, y)
            End If
        End If
    End Function

    ''' <summary>
    ''' Vergleicht zwei FoKo-HF-Sätze jährlich ohne Berücksichtigung von Werktagen
    ''' </summary>
    ''' <param name="x">X</param>
    ''' <param name="y">Y</param>
    ''' <returns>0 - Wenn gleich, -1 wenn kleiner, 1 wenn größer</returns>
    Public Function CompareHfByDateJährlich(ByVal x As ClsFokoHfSatz, ByVal y As ClsFokoHfSatz) As Integer
        If Not x.Datum.HasValue AndAlso Not y.Datum.HasValue Then
            Return 0
        ElseIf Not x.Datum.HasValue Then
            Return -1
        ElseIf Not y.Datum.HasValue Then
            Return 1
        Else
            'Berücksichtigung der Tage im Jahr für verschiedene Jahre
            Dim tXStartOfYear = New Date(x.Datum.Value.Year, 1, 1)
            Dim tYStartOfYear = New Date(y.Datum.Value.Year, 1, 1)

            ' The zero-based day of the year is compared and the year is ignored. In a leap year,
            ' 01.03. is day 60, but in other years it is day 59.
            Dim tXDayOfYear = Vb.DateDiff(Vb.DateInterval.DayOfYear, tXStartOfYear, x.Datum.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            Dim tYDayOfYear = Vb.DateDiff(Vb.DateInterval.DayOfYear, tYStartOfYear, y.Datum.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            If tXDayOfYear = tYDayOfYear Then
                Return 0
            Else
                Return If(tXDayOfYear > tYDayOfYear, 1, -1)
            End If
        End If
    End Function
    ''' <summary>
    ''' Ermittelt den Anfang einer Woche (Montag).
    ''' </summary>
    ''' <param name="dt">zu kontrollierendes Datum (irgendein Tag der zu prüfenden Woche)</param>
    ''' <returns>Date mit dem Wochenbeginn-Datum</returns>
    Public Function GetStartOfWeek(ByVal dt As DateTime) As Date
        Dim tWeekday As DayOfWeek = dt.DayOfWeek
        If tWeekday = DayOfWeek.Sunday Then
            Return dt.AddDays(-6)
        End If
        ' DayOfWeek has Sunday as 0 and Monday as 1, so a Wednesday (3) goes back 2 days. Sunday
        ' is treated as the last day of the week. The time of day is kept.
        Return dt.AddDays(-tWeekday + 1)
    End Function

    ''' <summary>
    ''' Wandelt ein zweistelliges Jahresangabe in ein vierstelliges Jahr um. Die
    ''' Interpretation erfolgt wie bisher immer:
    ''' - zweistellige Jahresangaben ab 70 (geht von 1970 bis 1999)
    ''' - zweistellige Jahresangaben unter 70 (geht von 2000 bis 2069)
    ''' </summary>
    ''' <param name="year">zweistellige Jahresangabe</param>
    ''' <returns>vierstelliges Jahr</returns>
    Public Function GetFullYear(ByVal year As Integer) As Integer
        If year >= 100 Then
            Return year
        Else
            ' Year 69 becomes 2069 and year 70 becomes 1970. Negative input is also shifted, so -5
            ' becomes 1995.
            Return year + If(year >= 70, 1900, 2000)
        End If
    End Function

    ''' <summary>
    ''' Ergänzt das Jahr innerhalb eines Datums zu 4 Stellen. Die Umrechnung wird 
    ''' von 40 bis 99 auf 19xx durchgeführt. Von 00 bis 39 geht von 20xx.
    ''' </summary>
    ''' <param name="datum">zweistellige Jahresangabe</param>
    ''' <returns>vierstelliges Datum</returns>
    <Runtime.CompilerServices.Extension()>
    Public Function GetFullYear(ByVal datum As Date) As Date
        ' Years 0 to 39 become 2000 to 2039 and 40 to 99 become 1940 to 1999. Years 100 to 1939
        ' are moved forward by 100, so 1925 becomes 2025. Years above the year of
        ' ZvConsts.MaxZinsbeginndatum are moved back by 100. A 29.02. that moves into a non-leap
        ' year becomes 28.02.
        Select Case datum.Year
            Case < 40
                Return datum.AddYears(2000)
            Case < 100
                Return datum.AddYears(1900)
            Case < 1940     '19h werden als nicht existent betrachtet
                Return datum.AddYears(100)
            Case > ZvConsts.MaxZinsbeginndatum.Year 'wirft sonst Konvertierungsfehler beim Zahlungsplan in GetAlteForderungsAufstellungByBzBeginndatum
                Return datum.AddYears(-100)
            Case Else
                Return datum
        End Select
    End Function

    ''' <summary>
    ''' Prüft, ob ein Datum ein Werktag ist.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    Public Function IsWerktag(ByVal datum As DateTime) As Boolean
        Dim tWerktageProWoche = Configuration.Instance.WerktageProWoche

        ' DayOfWeek runs from Monday 1 to Saturday 6. With 5 working days, Monday to Friday pass,
        ' and with 6, Saturday passes too. Holidays are not checked here.
        Select Case datum.DayOfWeek
            Case DayOfWeek.Sunday
                Return False
            Case Else
                Return tWerktageProWoche + 1 > datum.DayOfWeek
        End Select
    End Function

    ''' <summary>
    ''' Ermittelt den Werktag anhand eines Datums und des Bezugsdatum des Werktages.
    ''' (VORGANG.10 / VORGANG.13)
    ''' </summary>
    ''' <param name="nrWerktag">Wert von 0 bis 21 für Werktag bzw. 31 für Letzter Werktag im Monat</param>
    ''' <param name="startDate">Referenzdatum</param>
    ''' <remarks>Die Korrekturmethode erwartet, dass ein gewünschtes Datum
    ''' (SERGANG.SER_DATUM) ohne Werktaginfo (folglich mit Tagesgenauigkeit) in &lt;datum&gt; übergeben wird, 
    ''' der Werktag als Byte (VORGANG.VRG_T164, 1..20 bzw. 31). Die Routine muss ermitteln, um welchen Werktag
    ''' es sich handelt (Berücksichtigung Wochenendtage und Feiertage) und den entsprechenden Werktag anhand der
    ''' vorgegebenn Regel zurückgeben.</remarks>
    ''' <returns>Datum des ermittelten Werktages.</returns>
    Public Function ErmittleWerktagsdatum(ByVal nrWerktag As Byte, ByVal startDate As Date,
                                          Optional ByVal bgb193Berücksichtigen As Boolean = True) As Date

        If nrWerktag = 0 Then
            Return startDate        'Wenn kein Werktag definiert --> keine Änderung des Datums.
        End If


        Dim tWerktageProWoche = Configuration.Instance.WerktageProWoche

        'Bezugsdatum analysieren
        Dim i, j2, j3 As Integer
        i = startDate.Year
        j2 = startDate.Month
        ' Only the year and month of startDate are used and its day is ignored. The working-day
        ' number is capped at 20 in February and 21 in other months, so 25 in February gives the
        ' 20th working day.
        j3 = If(j2 = 2, 20, 21)

        Dim deltaTage As Integer
        deltaTage = If(nrWerktag = 31, -1, 1)

        If nrWerktag < 31 Then
            nrWerktag = Math.Min(nrWerktag, j3)
        End If

        ' Forward counts start on the 1st and backward counts on the last day of the month.
        ' nrWerktag 31 is never reached by the counter and is handled by the negative branch.
        Dim refDate As New DateTime(i, j2, If(deltaTage > 0, 1, DateTime.DaysInMonth(i, j2)))
        Dim qWochentag As Integer = Vb.Weekday(refDate, FirstDayOfWeek.Monday)
        Dim j4 As Integer = 0

        ' The day counter j4 counts only days whose Monday-based weekday is within the configured
        ' working week and that have no holiday name. Forward runs stop when j4 reaches nrWerktag.
        ' Backward runs (31) make j4 negative and stop at the first working day found from the
        ' month end.
        Do
            'Kontrolle, ob Wochen(end)tag bzw. Feiertag.
            If qWochentag < tWerktageProWoche + 1 AndAlso String.IsNullOrEmpty(ErmittleFeiertagsbezeichnung(refDate)) Then
                j4 += deltaTage
            End If

            'Kontrolle des Iterationswertes
            If j4 = nrWerktag Then
                If tWerktageProWoche = 5 Then Exit Do
                ' With a six-day week, a count that ends on the last working weekday is not
                ' accepted. The loop steps on to Sunday, takes the count back by one and stops at
                ' the next counted day.
                If qWochentag <> tWerktageProWoche Then
                    If qWochentag <> 7 Then
                        Exit Do
                    End If
                    j4 -= deltaTage
                End If

            ElseIf deltaTage < 0 And j4 < 0 Then
                ' Backward search only: a last working day on a Saturday (possible only with six
                ' working days) is kept when bgb193Berücksichtigen is False. Otherwise it moves
                ' two days to Monday and past any following holidays, which can land in the next
                ' month.
                If qWochentag <> 6 Or Not bgb193Berücksichtigen Then
                    Exit Do
                End If

                refDate = refDate.AddDays(2)  'Eintrag entspricht einer Verschiebung um 2 Tage.

                Do While Len(ErmittleFeiertagsbezeichnung(refDate)) > 0
                    refDate = refDate.AddDays(1)
                Loop
                Exit Do
            End If

            refDate = refDate.AddDays(deltaTage)
            qWochentag = Vb.Weekday(refDate, FirstDayOfWeek.Monday)
        Loop

        Return refDate
    End Function

    ''' <summary>
    ''' Ermittlung des nächsten Werktages, ggf. anhand des übergebenen Datums.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <returns>Datum des nächsten Werktages.</returns>
    Public Function GetNextWerktag(ByVal datum As DateTime) As DateTime
        ' A date that is already a working day is returned unchanged, time of day included.
        Do While IsWeekendOrHoliday(datum)
            datum = datum.AddDays(1)
        Loop

        Return datum
    End Function

    ''' <summary>
    ''' Ermittlung des vorhergehenden Werktages, ggf. anhand des übergebenen Datums.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <returns>Datum des vorhergehenden Werktages.</returns>
    Public Function GetPreviousWerktag(ByVal datum As DateTime) As DateTime
        Do While IsWeekendOrHoliday(datum)
            datum = datum.AddDays(-1)
        Loop

        Return datum
    End Function

    ''' <summary>
    ''' Prüft, ob das übergebene Datum ein Wochenende oder ein Feiertag ist.
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <returns>True, wenn übergebenes Datum ein Wochenende oder Feiertag ist. False, wenn es ein Werktag ist.</returns>
    ''' <remarks>Tage vor dem Samstag werden ausgewertet als Werktage, Tage ab dem Samstag als Wochenende ausgewiesen.</remarks>
    Public Function IsWeekendOrHoliday(ByVal datum As Date) As Boolean
        ' Saturday always counts as weekend here, whatever the configured number of working days
        ' per week.
        If Vb.Weekday(datum, FirstDayOfWeek.Sunday) = 7 Then
            Return True
        ElseIf Vb.Weekday(datum, FirstDayOfWeek.Sunday) = 1 Then
            Return True
        ElseIf ErmittleFeiertagsbezeichnung(datum).Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Ermittelt die Bezeichnung zu dem übergebenen Feiertag
    ''' </summary>
    ''' <param name="datum">Datum</param>
    ''' <returns>String mit Feiertagsbezeichnung</returns>
    Public Function ErmittleFeiertagsbezeichnung(ByVal datum As Date) As String
        ' The profile value read under this key is a bit mask of optional holidays. Bit 1 is
        ' Heilige Drei Könige, 2 Fronleichnam, 4 Mariä Himmelfahrt, 8 Reformationstag, 16
        ' Allerheiligen and 32 Buß- und Bettag. It is read again on every call, so day-by-day
        ' loops read it once per day.
        Const key As String = "SELVOLIO Windows Terminverwaltung"

        Dim i As Integer = galvolin.common.ramain.RARuntime.Instance.RAGetProfileInteger(key, "FCODE", 0, "GLOBAL.INI")
        Dim sFeiertag As String = String.Empty
        Dim sDatum As String = datum.ToString("dd.MM.")
        Select Case sDatum
            Case "01.01."
                Return "Neujahr"
            Case "06.01."
                Return If((i And 1) = 1, "Heilige Drei Könige", sFeiertag)
            Case "01.05."
                Return "Maifeiertag"
            Case "15.08."
                Return If((i And 4) = 4, "Mariä Himmelfahrt", sFeiertag)
            Case "03.10."
                Return "Tag der deutschen Einheit"
            Case "31.10."
                Return If((i And 8) = 8 OrElse Vb.Year(datum) = 2017, "Reformationstag", sFeiertag)
            Case "01.11."
                Return If((i And 16) = 16, "Allerheiligen", sFeiertag)
            Case "25.12."
                Return "1. Weihnachtsfeiertag"
            Case "26.12."
                Return "2. Weihnachtsfeiertag"
            Case Else
                Dim year As Integer = datum.Year
                ' dof is the day offset from Easter Sunday, for example -2 for Karfreitag and 60
                ' for Fronleichnam. An offset of -1 falls inside -2 To 1 but matches no inner
                ' case, so it continues to the Buß- und Bettag check.
                Dim dof = Vb.DateDiff(Vb.DateInterval.Day, ErmittleOstersonntag(year), datum, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                Select Case dof
                    Case -2 To 1
                        Select Case dof
                            Case -2
                                Return "Karfreitag"
                            Case 0
                                Return "Ostersonntag"
                            Case 1
                                Return "Ostermontag"
                        End Select
                    Case 39
                        Return "Chr. Himmelfahrt"
                    Case 49
                        Return "Pfingstsonntag"
                    Case 50
                        Return "Pfingstmontag"
                    Case 60
                        Return If((i And 2) = 2, "Fronleichnam", sFeiertag)
                End Select

                'Buß- und Bettag
                If ((i And 32) = 32) AndAlso Vb.Month(datum) > 10 Then
                    Dim bb = New Date(year, 12, 24)
                    ' 24.12. minus (its Sunday-based weekday + 31) days gives the Wednesday before
                    ' 23.11. For 2023, 24.12. is a Sunday (1), so 32 days back gives 22.11.2023.
                    If datum = bb.AddDays(-(Vb.Weekday(bb, FirstDayOfWeek.Sunday) + 31)) Then
                        Return "Buß- und Bettag"
                    End If
                End If

                ' An empty string means no holiday. IsWeekendOrHoliday, IsWerktag checks and
                ' ErmittleWerktagsdatum all test for an empty result.
                Return sFeiertag
        End Select

    End Function

    ''' <summary>
    ''' Ermittelt den Ostersonntag für das übergebene Jahr.
    ''' </summary>
    ''' <param name="Jahr">Jahr</param>
    ''' <returns>Datum des Ostersonntags</returns>
    ''' <remarks>Quelle: Süddeutsche Zeitung, Leserbrief, 1989</remarks>
    Public Function ErmittleOstersonntag(ByRef Jahr As Integer) As Date

        Dim e, f, g, h, q, m, n, r As Integer
        Dim d As Integer
        Dim i As Integer

        e = Jahr
        g = e Mod 19
        h = Vb.Conversion.Int(e / 100)
        m = 15 + (3 * h + 3) \ 4 - (8 * h + 13) \ 25
        n = 2 - (3 * h + 3) \ 4
        f = (19 * g + m) Mod 30
        q = Vb.Conversion.Int(f / 29) + (f \ 28 - f \ 29) * (g \ 11)
        r = 21 + f - q
        i = 7 - (e + e \ 4 + n) Mod 7
        d = 7 - (r - i) Mod 7
        Dim daynumber = r + d
        Dim monthnumber = 3
        ' Day numbers above 31 continue into April, so 40 becomes 09.04.
        If daynumber > 31 Then
            daynumber -= 31
            monthnumber += 1
        End If
        ErmittleOstersonntag = New DateTime(e, monthnumber, daynumber)

    End Function

    ''' <summary>
    ''' Extrahiert das erste Datum mit Format dd.MM.yy oder dd.MM.yyyy aus einem String.
    ''' </summary>
    ''' <param name="value">String, aus welchem das Datum extrahiert werden soll.</param>
    ''' <returns>Das erste im String vermerkte Datum in Formaten "dd.MM.yy" oder "dd.MM.yyyy" 
    ''' oder Nothing, wenn im String kein (oder mehrere) Datum vermerkt sind.</returns>
    Public Function ExtractDateFromString(ByVal value As String) As Date?
        ' The unescaped "." matches any character, so "12-03-24" and "12/03/2024" also match. A
        ' result is returned only when exactly one match is found, and that match is parsed with
        ' the current culture.
        Dim dateExtractor As New Regex("[0-9]{2}.[0-9]{2}.[0-9]{2,4}")

        Dim tMatches As MatchCollection = dateExtractor.Matches(value)

        Dim newDate As DateTime
        If tMatches.Count = 1 AndAlso DateTime.TryParse(tMatches(0).ToString(), newDate) Then
            Return newDate
        Else
            Return Nothing
        End If
    End Function

    Public Function GetDateFromString(ByVal value As String) As Date?
        If String.IsNullOrEmpty(value) Then
            Return Nothing
        End If

        Dim newDate As DateTime
        ' Parsing uses the current culture, so the accepted formats depend on the machine
        ' settings.
        If DateTime.TryParse(value, newDate) Then
            Return newDate
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Konvertiert ein Datum im Sachstandsformat (ttmmjjjj) in das Format: tt-mm-jjjj
    ''' </summary>
    ''' <param name="zvDatum">Zu konvertierendes Datum im Format ttmmjjjj</param>
    ''' <returns>Zurückgeliefertes Datum als String im Format tt-mm-jjjj</returns>
    Public Function ZvDateToDateString(ByVal zvDatum As String) As String
        If zvDatum.Length = 8 Then
            ' The hyphen at index 4 is inserted first so that index 2 still points into the day
            ' and month part. "01022024" becomes "0102-2024" and then "01-02-2024".
            Return zvDatum.Insert(4, "-").Insert(2, "-")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Konvertiert ein Datum im Sachstandsformat (ttmmjjjj) in ein Datum.
    ''' </summary>
    ''' <param name="zvDatum">Zu konvertierendes Datum im Format ttmmjjjj</param>
    ''' <returns>Zurückgeliefertes Datum</returns>
    Public Function ZvDateToDate(ByVal zvDatum As String) As Date

        If zvDatum.Length = 8 Then
            Return Vb.DateValue(zvDatum.Insert(4, "-").Insert(2, "-"))
        Else
            ' Any length other than 8 reaches CDate of an empty string, which throws
            ' InvalidCastException.
            Return CDate(String.Empty)
        End If
    End Function

    ''' <summary>
    ''' Prüft ob das erste Datum größer ist der zweite und liefert entsprechend das größere Datum zurück.
    ''' </summary>
    ''' <param name="date1">Datum1</param>
    ''' <param name="date2">Datum2</param>
    ''' <returns>Größeres Datum der übergebenen Parameter</returns>
    Public Function Max(ByVal date1 As Date, ByVal date2 As Date) As Date
        ' For equal values date2 is returned. The same holds in Min.
        If Date.Compare(date1, date2) > 0 Then
            Return date1
        Else
            Return date2
        End If
    End Function

    ''' <summary>
    ''' Prüft ob das *nur* Datum (ohne Uhrzeit!) des ersten Datum größer ist als das *nur* Datum des zweiten.
    ''' Liefert *nur* Datum (ohne Uhrzeit!) des größeren Datum zurück.
    ''' </summary>
    ''' <param name="date1">Datum1</param>
    ''' <param name="date2">Datum2</param>
    ''' <returns>Größeres Datum (ohne Uhrzeit!) der übergebenen Parameter</returns>
    Public Function MaxByDate(ByVal date1 As Date, ByVal date2 As Date) As Date
        Return Max(date1.Date, date2.Date)
    End Function

    ''' <summary>
    ''' Prüft ob das erste Datum kleiner ist als der zweite und liefert entsprechend das kleinere Datum zurück.
    ''' </summary>
    ''' <param name="date1">Datum1</param>
    ''' <param name="date2">Datum2</param>
    ''' <returns>Kleiner Datum der übergebenen Parameter</returns>
    Public Function Min(ByVal date1 As Date, ByVal date2 As Date) As Date
        If Date.Compare(date1, date2) < 0 Then
            Return date1
        Else
            Return date2
        End If
    End Function

    ''' <summary>
    ''' Prüft ob das *nur* Datum (ohne Uhrzeit!) des ersten Datum kleiner ist als das *nur* Datum des zweiten.
    ''' Liefert *nur* Datum (ohne Uhrzeit!) des kleineren Datum zurück.
    ''' </summary>
    ''' <param name="date1">Datum1</param>
    ''' <param name="date2">Datum2</param>
    ''' <returns>Kleiner Datum (ohne Uhrzeit!) der übergebenen Parameter</returns>
    Public Function MinByDate(ByVal date1 As Date, ByVal date2 As Date) As Date
        Return Min(date1.Date, date2.Date)
    End Function

    Public Function Max(ByVal date1 As Date?, ByVal date2 As Date?) As Date?
        If date1.HasValue AndAlso date2.HasValue Then
            Return Max(date1.Value, date2.Value)
        Else
            ' If only one value is set, that one is returned. If neither is set, the result is
            ' Nothing.
            Return If(date1.HasValue, date1, date2)
        End If
    End Function

End Module
End Namespace
