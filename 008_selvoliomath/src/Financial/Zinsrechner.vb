' Computes simple interest on a fixed capital between two dates under five day-count methods, and
' derives a discount amount from that interest. The public entry points turn the
' bZusaetzlicherZinstag flag into a TIntervalltyp and call BerechneLineareVerzinsungInternal,
' which picks the method-specific calculation by TZinsmethode. When a SonderzinsEintrag table is
' given, the period is split at each entry's first day. Each segment is then computed at its own
' bounded rate, and the segment results are added with the Zinsergebnis + operator. The Simple
' overloads return only Ergebnis, and rounding goes through the IRundung helper taken once in the
' constructor.
Namespace Financial

Friend Class Zinsrechner
    Implements IZinsengine

#Region "Fields"

    ''' <summary>
    ''' Every rounding in this class calls Runde on this helper with 2 and rmKaufmaennisch.
    ''' </summary>
    Private ReadOnly _runder As IRundung

#End Region ' "Fields"

#Region "Constructors"

    ''' <summary>
    ''' The helper comes from Factory once per instance; the field is ReadOnly and is not replaced
    ''' later.
    ''' </summary>
    Public Sub New()
        _runder = Factory.GetRundungsrechner()
    End Sub

#End Region ' "Constructors"


#Region "Implementation of IZinsEngine"

    ''' <summary>
    ''' True for bZusaetzlicherZinstag counts both the first and the last day (itErsterLetzerTag);
    ''' False counts only the last day (itLetzterTag). No rate table and no rate bounds apply here.
    ''' </summary>
    Public Function BerechneLineareVerzinsung(dtStart As DateTime,
                                              dtEnd As DateTime,
                                              dStartKapital As Double,
                                              dZinssatz As Double,
                                              bZusaetzlicherZinstag As Boolean,
                                              methode As TZinsmethode,
                                              zeitraum As TZeitraum,
                                              Optional bRunden As Boolean = True) _
                                              As Zinsergebnis Implements IZinsengine.BerechneLineareVerzinsung
        Return BerechneLineareVerzinsungInternal(dtStart, dtEnd, dStartKapital, dZinssatz, If(bZusaetzlicherZinstag, TIntervalltyp.itErsterLetzerTag, TIntervalltyp.itLetzterTag), methode, zeitraum, bRunden)
    End Function

    ''' <summary>
    ''' Same flag mapping as the overload above, but only the interest amount Ergebnis is passed
    ''' back.
    ''' </summary>
    Public Function BerechneLineareVerzinsungSimple(dtStart As DateTime,
                                                    dtEnd As DateTime,
                                                    dStartKapital As Double,
                                                    dZinssatz As Double,
                                                    bZusaetzlicherZinstag As Boolean,
                                                    methode As TZinsmethode,
                                                    zeitraum As TZeitraum,
                                                    Optional bRunden As Boolean = True _
                                                ) As Double Implements IZinsengine.BerechneLineareVerzinsungSimple
        Return BerechneLineareVerzinsungInternal(dtStart, dtEnd, dStartKapital, dZinssatz, If(bZusaetzlicherZinstag, TIntervalltyp.itErsterLetzerTag, TIntervalltyp.itLetzterTag), methode, zeitraum, bRunden).Ergebnis
    End Function

    ''' <summary>
    ''' Returns only Ergebnis of the table-based overload, so the same rules for sonderzinsTabelle
    ''' apply.
    ''' </summary>
    Public Function BerechneLineareVerzinsungSimple(dtStart As DateTime,
                                                    dtEnd As DateTime,
                                                    dStartKapital As Double,
                                                    dZinssatz As Double,
                                                    dZinssatzMin As Double,
                                                    dZinssatzMax As Double,
                                                    bZusaetzlicherZinstag As Boolean,
                                                    sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                                    methode As TZinsmethode,
                                                    zeitraum As TZeitraum,
                                                    Optional bRunden As Boolean = True) _
                                                As Double Implements IZinsengine.BerechneLineareVerzinsungSimple
        Return BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, dZinssatzMin, dZinssatzMax, bZusaetzlicherZinstag, sonderzinsTabelle, methode, zeitraum, bRunden).Ergebnis
    End Function


    ''' <summary>
    ''' Splits dtStart..dtEnd at the table entries and sums the interest of each segment. Each
    ''' segment uses the base rate plus the entry's rate, bounded by dZinssatzMin and dZinssatzMax.
    ''' sonderzinsTabelle must not be Nothing, because Insert is called on it first; it is changed
    ''' during the call. The result holds one partial result per segment. Zinstage is the sum of all
    ''' segments, while Zinssatz, Tageszins and Zeitintervall come from the last segment.
    ''' </summary>
    Public Function BerechneLineareVerzinsung(dtStart As DateTime,
                                              dtEnd As DateTime,
                                              dStartKapital As Double,
                                              dZinssatz As Double,
                                              dZinssatzMin As Double,
                                              dZinssatzMax As Double,
                                              bZusaetzlicherZinstag As Boolean,
                                              sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                              methode As TZinsmethode,
                                              zeitraum As TZeitraum,
                                              Optional bRunden As Boolean = True _
                                         ) As Zinsergebnis Implements IZinsengine.BerechneLineareVerzinsung
        Dim result As New Zinsergebnis()
        Dim _ZinsSatz As Double = 0.0

        Dim _ErsterTagIntervall As DateTime = dtStart
        Dim _LetzterTagIntervall As DateTime
        Dim _Intervalltyp As TIntervalltyp = If(bZusaetzlicherZinstag, TIntervalltyp.itErsterLetzerTag, TIntervalltyp.itLetzterTag)
        ' _Intervalltyp2 is the day-count rule handed to each segment; it starts as the caller's
        ' rule and is adjusted per segment below.
        Dim _Intervalltyp2 As TIntervalltyp = _Intervalltyp

        ' Puts an entry with DateTime.MinValue and added rate 0.0 at index 0, so even a start date
        ' before every real entry has an entry to start from.
        sonderzinsTabelle.Insert(0, New SonderzinsEintrag(DateTime.MinValue, 0.0))
        Try
            ' The search, the loop and the Finally block all use the list returned here.
            sonderzinsTabelle = ZinsHelper.ClearSonderzinsTabelle(sonderzinsTabelle)

            '  den ersten Eintrag in der Tabelle finden, welcher für den Start-Datum verwendet wird
            Dim _StartIndex As Integer = 0
            For n As Integer = sonderzinsTabelle.Count - 1 To 1 Step -1
                Dim _We As SonderzinsEintrag = sonderzinsTabelle(n)
                If _We.ErsterTag = dtStart.Date Then
                    _StartIndex = n
                ElseIf _We.ErsterTag <= dtStart.Date Then
                    Exit For
                Else
                    _StartIndex = n - 1
                End If
            Next

            ' Stays True only while no segment has ended before dtEnd. Once a segment stops short,
            ' it remains False, and the interval rule is adjusted in that pass and every later
            ' one.
            Dim _bLast As Boolean = True
            ' Each pass covers one entry's segment. The last entry has no successor, so the days
            ' from its ErsterTag onwards are handled after the loop.
            For n As Integer = _StartIndex To sonderzinsTabelle.Count - 2
                Dim _We As SonderzinsEintrag = sonderzinsTabelle(n)
                Dim _WeNext As SonderzinsEintrag = sonderzinsTabelle(n + 1)

                ' The entry's rate is added to the base rate and then bounded: Max lifts it to
                ' dZinssatzMin and Min caps it at dZinssatzMax. With bounds 1 and 4, a sum of 5.5
                ' becomes 4; if dZinssatzMin exceeds dZinssatzMax, the result is dZinssatzMax.
                _ZinsSatz = _We.Zinssatz + dZinssatz
                _ZinsSatz = System.Math.Max(dZinssatzMin, _ZinsSatz)
                _ZinsSatz = System.Math.Min(dZinssatzMax, _ZinsSatz)
                ' The segment's last day is the day before the next entry starts, and dtEndTTT is
                ' the earlier of that day and dtEnd. Example: a next entry on 1 Jun and dtEnd on
                ' 20 Jul give 31 May.
                _LetzterTagIntervall = _WeNext.ErsterTag.AddDays(-1.0)
                Dim dtEndTTT As DateTime = If(dtEnd.CompareTo(_LetzterTagIntervall) <= 0, dtEnd, _LetzterTagIntervall)

                _bLast = _bLast AndAlso dtEnd.Equals(dtEndTTT)

                ' With itLetzterTag, the first segment leaves out its own start day. Each later
                ' segment starts on a day no earlier segment counted, so it switches to
                ' itErsterLetzerTag to keep that day. itErsterLetzerTag needs no change, because
                ' segments never share a day.
                If Not _bLast Then
                    ' der Intervall muss entsprechend eingestellt werden
                    If _Intervalltyp = TIntervalltyp.itErsterTag Then
                        _Intervalltyp2 = If(dtEndTTT < dtEnd, TIntervalltyp.itErsterLetzerTag, TIntervalltyp.itErsterTag)
                    ElseIf _Intervalltyp = TIntervalltyp.itLetzterTag Then
                        _Intervalltyp2 = If(n = _StartIndex, TIntervalltyp.itLetzterTag, TIntervalltyp.itErsterLetzerTag)
                    End If
                End If

                ' Each segment is rounded on its own, since True is passed regardless of bRunden,
                ' before being added. The + operator sums Ergebnis and Zinstage and records the
                ' segment in Teilergebnisse.
                result += BerechneLineareVerzinsungInternal(_ErsterTagIntervall, dtEndTTT, dStartKapital, _ZinsSatz, _Intervalltyp2, methode, zeitraum, True)

                ' Reaching dtEnd inside the table ends the calculation. The sum of the rounded
                ' segments is rounded again only if bRunden, and the Finally block still runs on
                ' this Return.
                If dtEndTTT = dtEnd Then
                    ' da bezw. dann ist das Ende erreicht.
                    If bRunden Then
                        result.Ergebnis = _runder.Runde(result.Ergebnis, 2, TRundungsmethode.rmKaufmaennisch)
                    End If
                    Return result
                End If

                ' If dtEnd has not been reached, dtEndTTT was the day before the next entry, so
                ' the next segment starts exactly on that entry's ErsterTag.
                _ErsterTagIntervall = dtEndTTT.AddDays(1.0)
            Next

        Finally
            ' Removes index 0 whether the block returns, finishes the loop or throws.
            sonderzinsTabelle.RemoveAt(0)
        End Try

        ' Covers the days from _ErsterTagIntervall to dtEnd that the loop did not reach, with
        ' _Intervalltyp2 as the last pass left it. If no pass ran, this is the whole period from
        ' dtStart with the caller's rule.
        result += BerechneLineareVerzinsungInternal(_ErsterTagIntervall, dtEnd, dStartKapital, _ZinsSatz, _Intervalltyp2, methode, zeitraum, True)
        If bRunden Then
            result.Ergebnis = _runder.Runde(result.Ergebnis, 2, TRundungsmethode.rmKaufmaennisch)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Passes Nothing as the table, so the overload below takes the plain interest path; the bounds
    ''' 0.0 and Double.MaxValue are then not used.
    ''' </summary>
    Public Function BerechneLineareAbzinsung(dtStart As DateTime,
                                             dtEnd As DateTime,
                                             dStartKapital As Double,
                                             dZinssatz As Double,
                                             bZusaetzlicherZinstag As Boolean,
                                             methode As TZinsmethode,
                                             zeitraum As TZeitraum,
                                             Optional bRunden As Boolean = True _
                                         ) As Zinsergebnis Implements IZinsengine.BerechneLineareAbzinsung

        Return BerechneLineareAbzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, 0.0, Double.MaxValue, bZusaetzlicherZinstag, Nothing, methode, zeitraum, bRunden)
    End Function

    Public Function BerechneLineareAbzinsung(dtStart As DateTime,
                                             dtEnd As DateTime,
                                             dStartKapital As Double,
                                             dZinssatz As Double,
                                             dZinssatzMin As Double,
                                             dZinssatzMax As Double,
                                             bZusaetzlicherZinstag As Boolean,
                                             sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                             methode As TZinsmethode,
                                             zeitraum As TZeitraum,
                                             Optional bRunden As Boolean = True _
                                         ) As Zinsergebnis Implements IZinsengine.BerechneLineareAbzinsung

        Dim result As Zinsergebnis = Nothing
        ' A Nothing table goes to the overload that needs no table, because the table-based one
        ' calls Insert on it.
        If sonderzinsTabelle Is Nothing Then
            result = BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag, methode, zeitraum, bRunden)
        Else
            result = BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, dZinssatzMin, dZinssatzMax, bZusaetzlicherZinstag, sonderzinsTabelle, methode, zeitraum, bRunden)
        End If

        Dim _Erg As Double = (1.0 - dStartKapital / (dStartKapital + result.Ergebnis)) * dStartKapital
        ' A negative discount falls back to the plain interest. Example: K 1000 and I -50 give
        ' about -52.63, so -50 is used instead.
        If _Erg < 0.0 Then
            _Erg = result.Ergebnis
        End If

        If bRunden Then
            _Erg = _runder.Runde(_Erg, 2, TRundungsmethode.rmKaufmaennisch)
        End If

        result.Ergebnis = _Erg
        ' The interest per day is recomputed from the discount over the day count of the interest
        ' run.
        result.Tageszins = result.Ergebnis / result.Zinstage
        Return result
    End Function

    ''' <summary>
    ''' Returns only Ergebnis of the matching BerechneLineareAbzinsung overload.
    ''' </summary>
    Public Function BerechneLineareAbzinsungSimple(dtStart As DateTime,
                                                   dtEnd As DateTime,
                                                   dStartKapital As Double,
                                                   dZinssatz As Double,
                                                   bZusaetzlicherZinstag As Boolean,
                                                   methode As TZinsmethode,
                                                   zeitraum As TZeitraum,
                                                   Optional bRunden As Boolean = True _
                                               ) As Double Implements IZinsengine.BerechneLineareAbzinsungSimple
        Return BerechneLineareAbzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag, methode, zeitraum, bRunden).Ergebnis
    End Function

    ''' <summary>
    ''' Returns only Ergebnis of the table-based discount overload, including its handling of a
    ''' Nothing table.
    ''' </summary>
    Public Function BerechneLineareAbzinsungSimple(dtStart As DateTime,
                                                   dtEnd As DateTime,
                                                   dStartKapital As Double,
                                                   dZinssatz As Double,
                                                   dZinssatzMin As Double,
                                                   dZinssatzMax As Double,
                                                   bZusaetzlicherZinstag As Boolean,
                                                   sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                                   methode As TZinsmethode,
                                                   zeitraum As TZeitraum,
                                                   Optional bRunden As Boolean = True _
                                               ) As Double Implements IZinsengine.BerechneLineareAbzinsungSimple
        Return BerechneLineareAbzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, dZinssatzMin, dZinssatzMax, bZusaetzlicherZinstag, sonderzinsTabelle, methode, zeitraum, bRunden).Ergebnis
    End Function

#End Region ' "Implementation of IZinsengine"

#Region "Private Methods"

    ''' <summary>
    ''' Every branch passes the same arguments on; a methode outside the five handled values throws
    ''' NotImplementedException.
    ''' </summary>
    Private Function BerechneLineareVerzinsungInternal(dtStart As DateTime,
                                                       dtEnd As DateTime,
                                                       dStartKapital As Double,
                                                       dZinssatz As Double,
                                                       intervalltyp As TIntervalltyp,
                                                       methode As TZinsmethode,
                                                       zeitraum As TZeitraum,
                                                       bRunden As Boolean) As Zinsergebnis

        Select Case methode
            Case TZinsmethode.zmEffektivzinsmethode
                Return BerechneLineareVerzinsungEffektiv(dtStart, dtEnd, dStartKapital, dZinssatz, intervalltyp, zeitraum, bRunden)

            Case TZinsmethode.zmDeutscheZinsmethode
                Return BerechneLineareVerzinsungDeutscheZinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, intervalltyp, zeitraum, bRunden)

            Case TZinsmethode.zmAmerikanischeZinsmethode
                Return BerechneLineareVerzinsungAmerikanischeZinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, intervalltyp, zeitraum, bRunden)

            Case TZinsmethode.zmEurozinsmethode
                Return BerechneLineareVerzinsungEurozinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, intervalltyp, zeitraum, bRunden)

            Case TZinsmethode.zmEnglischeZinsmethode
                Return BerechneLineareVerzinsungEnglischeZinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, intervalltyp, zeitraum, bRunden)

            Case Else
                Throw New NotImplementedException()
        End Select

    End Function

    ''' <summary>
    ''' Length of the calendar year: 366 in leap years, otherwise 365.
    ''' </summary>
    Private Function GetDaysOfYear(year As Integer) As Integer
        Return If(DateTime.IsLeapYear(year), 366, 365)
    End Function

    ''' <summary>
    ''' Counts actual days. Except for zzTag, it weights the days in the first and the last year by
    ''' that year's own length, and each full year in between counts as 1. The start day is added
    ''' for itErsterTag and itErsterLetzerTag, the end day for itLetzterTag and itErsterLetzerTag.
    ''' </summary>
    Private Function BerechneLineareVerzinsungEffektiv(dtStart As DateTime,
                                                       dtEnd As DateTime,
                                                       dStartKapital As Double,
                                                       dZinssatz As Double,
                                                       intervalltyp As TIntervalltyp,
                                                       zeitraum As TZeitraum,
                                                       bRunden As Boolean) As Zinsergebnis

        Dim _Zinsergebnis As New Zinsergebnis()

        Dim dtEndOfYear As Integer = GetDaysOfYear(dtStart.Year)

        ' Tage im ersten Jahr
        Dim _T1 As Integer = dtEndOfYear - dtStart.DayOfYear
        ' _T1 is the number of days after dtStart up to the year end. Example: 1 Mar 2023 is day
        ' 60 of 365, which gives 305, or 306 when the start day counts.
        Dim nOffset As Integer = If(intervalltyp = TIntervalltyp.itErsterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
        Dim N1 As Integer = _T1 + nOffset
        Dim _q1 As Double = N1 / dtEndOfYear

        ' Tage im letzten Jahr
        dtEndOfYear = GetDaysOfYear(dtEnd.Year)
        ' _T2 is the number of days in the end year before dtEnd; the offset adds dtEnd itself.
        Dim _T2 As Integer = dtEnd.DayOfYear - 1
        nOffset = If(intervalltyp = TIntervalltyp.itLetzterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
        Dim N2 As Integer = _T2 + nOffset
        Dim _q2 As Double = N2 / dtEndOfYear

        ' Adding every year from dtStart.Year+1 through dtEnd.Year and taking off the end year's
        ' length leaves N1 + N2 plus the full years between. Example: 26 Dec 2023 to 5 Jan 2024
        ' with itLetzterTag gives 5 + 5 - 366 + 366 = 10. Within one year the total is the
        ' DayOfYear difference minus 1 plus the offsets, so 10 Jan to 20 Jan gives 10.
        Dim _TageInsgesamt As Integer = N1 + N2 - dtEndOfYear
        For n As Integer = dtStart.Year + 1 To dtEnd.Year
            _TageInsgesamt += GetDaysOfYear(n)
        Next

        _Zinsergebnis.Zinstage = _TageInsgesamt

        _Zinsergebnis.Zeitintervall = New KeyValuePair(Of DateTime, DateTime)(dtStart, dtEnd)

        ' zzTag treats dZinssatz as a rate per day and applies it to the plain day count.
        If zeitraum = TZeitraum.zzTag Then
            _Zinsergebnis.Ergebnis = dStartKapital * dZinssatz * _TageInsgesamt / 100.0
        Else
            ' Other periods are scaled to a yearly rate and applied to the year fraction q1 + full
            ' years between + q2. Within one year, the -1.0 removes the year counted by both
            ' parts. Example: 1 Jan to 1 Jul 2023 with itLetzterTag gives 364/365 + 182/365 - 1 =
            ' 181/365; for 1000 at 5 that is 24.7945...
            Dim zs As Double
            Select Case zeitraum
                Case TZeitraum.zzJahr
                    zs = dZinssatz
                Case TZeitraum.zzHalbjahr
                    zs = dZinssatz * 2.0
                Case TZeitraum.zzQuartal
                    zs = dZinssatz * 4.0
                Case TZeitraum.zzMonat
                    zs = dZinssatz * 12.0
            End Select
            _Zinsergebnis.Ergebnis = dStartKapital * zs * (_q1 + dtEnd.Year - dtStart.Year - 1.0 + _q2) / 100.0
        End If

        _Zinsergebnis.Zinssatz = dZinssatz
        ' Tageszins is computed before Ergebnis is rounded, so it keeps the unrounded quotient;
        ' the other methods follow the same order.
        _Zinsergebnis.Tageszins = _Zinsergebnis.Ergebnis / _Zinsergebnis.Zinstage

        If bRunden Then
            _Zinsergebnis.Ergebnis = _runder.Runde(_Zinsergebnis.Ergebnis, 2, TRundungsmethode.rmKaufmaennisch)
        End If

        Return _Zinsergebnis
    End Function

    ''' <summary>
    ''' Counts every month as 30 days and the year as 360. Within one month, the count is the day
    ''' difference capped at 29, plus 1 only for itErsterLetzerTag. Otherwise it adds: the rest of
    ''' the start month (30 minus the start day, capped at 30); the days of the end month before
    ''' dtEnd (capped at 29); the offsets; 30 per full month between; and 360 per full year between.
    ''' </summary>
    Private Function BerechneLineareVerzinsungDeutscheZinsmethode(dtStart As DateTime,
                                                                  dtEnd As DateTime,
                                                                  dStartKapital As Double,
                                                                  dZinssatz As Double,
                                                                  intervalltyp As TIntervalltyp,
                                                                  zeitraum As TZeitraum,
                                                                  bRunden As Boolean) As Zinsergebnis

        Dim _Zinsergebnis As New Zinsergebnis()

        Dim nOffset As Integer
        Dim _t1 As Integer = 0
        ' Example: 1 Mar to 31 Mar with itLetzterTag has a difference of 30, which is capped to
        ' 29.
        If dtStart.Year = dtEnd.Year AndAlso dtStart.Month = dtEnd.Month Then
            nOffset = If(intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
            Dim nVon As Integer = dtEnd.Day - dtStart.Day
            Dim _t2 As Integer = System.Math.Min(nVon, 29)
            _t1 = nOffset + _t2
        Else
            Dim nVon As Integer = System.Math.Min(dtStart.Day, 30)
            nOffset = If(intervalltyp = TIntervalltyp.itErsterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
            ' Example: 15 Jan to 15 Mar 2023 with itLetzterTag counts 15 for January, 14 + 1 for
            ' March and 30 for February, giving 60.
            Dim _tStart As Integer = 30 - nVon + nOffset
            nVon = System.Math.Min(dtEnd.Day - 1, 29)
            nOffset = If(intervalltyp = TIntervalltyp.itErsterLetzerTag OrElse intervalltyp = TIntervalltyp.itLetzterTag, 1, 0)
            Dim _t2 As Integer = nVon + nOffset
            _t1 = _t2 + _tStart
            If dtStart.Year = dtEnd.Year Then
                _t1 = _t1 + System.Math.Max(0, dtEnd.Month - dtStart.Month - 1) * 30
            Else
                ' Across years, each month after the start month and each month before the end
                ' month counts 30. Example: Nov 2023 to Feb 2024 adds 30 for December and 30 for
                ' January.
                _t1 = _t1 + System.Math.Max(0, 12 - dtStart.Month) * 30 + System.Math.Max(0, dtEnd.Month - 1) * 30
            End If

            _t1 = _t1 + System.Math.Max(0, dtEnd.Year - dtStart.Year - 1) * 360
        End If

        _Zinsergebnis.Zinstage = _t1
        _Zinsergebnis.Zeitintervall = New KeyValuePair(Of DateTime, DateTime)(dtStart, dtEnd)

        Dim zs As Double
        ' zs turns dZinssatz into a yearly rate; zzTag multiplies by 360 to match the 360-day
        ' year.
        Select Case zeitraum
            Case TZeitraum.zzJahr
                zs = dZinssatz
            Case TZeitraum.zzHalbjahr
                zs = dZinssatz * 2.0
            Case TZeitraum.zzQuartal
                zs = dZinssatz * 4.0
            Case TZeitraum.zzMonat
                zs = dZinssatz * 12.0
            Case TZeitraum.zzTag
                zs = dZinssatz * 360.0
        End Select

        _Zinsergebnis.Zinssatz = dZinssatz
        ' Example: 1000 at 5 per year over 60 days gives 1000 * 0.05 * 60/360 = 8.333...
        _Zinsergebnis.Ergebnis = dStartKapital * (zs / 100.0) * (_t1 / 360.0)
        _Zinsergebnis.Tageszins = _Zinsergebnis.Ergebnis / _Zinsergebnis.Zinstage

        If bRunden Then
            _Zinsergebnis.Ergebnis = _runder.Runde(_Zinsergebnis.Ergebnis, 2, TRundungsmethode.rmKaufmaennisch)
        End If

        Return _Zinsergebnis
    End Function

    ''' <summary>
    ''' Uses actual calendar days for the partial years, but divides by 360 and scales a daily rate
    ''' by 360.
    ''' </summary>
    Private Function BerechneLineareVerzinsungEurozinsmethode(
                                     dtStart As DateTime,
                                     dtEnd As DateTime,
                                     dStartKapital As Double,
                                     dZinssatz As Double,
                                     intervalltyp As TIntervalltyp,
                                     zeitraum As TZeitraum,
                                     bRunden As Boolean) As Zinsergebnis

        Dim _Zinsergebnis As New Zinsergebnis()
        Dim dtEndOfYear As New DateTime(dtStart.Year, 12, 31)
        Dim dtBeginOfYear As New DateTime(dtEnd.Year - 1, 12, 31)

        Dim nY As Integer = dtEnd.Year - dtStart.Year - 1
        ' nN1 is the number of days from dtStart to 31 Dec of its year, without the start day; the
        ' offset adds the start day back. Example: 26 Dec gives 5.
        Dim nN1 As Integer = dtEndOfYear.Date.Subtract(dtStart.Date).Days
        Dim nOffset As Integer = If(intervalltyp = TIntervalltyp.itErsterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
        Dim nK1 As Integer = nN1 + nOffset

        ' Subtracting 31 Dec of the previous year gives the DayOfYear of dtEnd, and the -1 leaves
        ' the days before dtEnd. Example: 5 Jan gives 4.
        Dim nN2 As Integer = dtEnd.Date.Subtract(dtBeginOfYear.Date).Days - 1
        nOffset = If(intervalltyp = TIntervalltyp.itLetzterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
        Dim nK2 As Integer = nN2 + nOffset

        ' Partial years use actual days, and each full year between counts 360. Example: 31 Dec
        ' 2023 to 1 Jan 2024, last day counted: 0 + 1 + 0 = 1. Within one year both parts cover
        ' that year, so its real length comes off.
        Dim nTage As Integer = nK1 + nK2 + If(nY < 0, -GetDaysOfYear(dtStart.Year), nY * 360)

        _Zinsergebnis.Zinstage = nTage
        _Zinsergebnis.Zeitintervall = New KeyValuePair(Of DateTime, DateTime)(dtStart, dtEnd)

        Dim zs As Double
        Select Case zeitraum
            Case TZeitraum.zzJahr
                zs = dZinssatz
            Case TZeitraum.zzHalbjahr
                zs = dZinssatz * 2.0
            Case TZeitraum.zzQuartal
                zs = dZinssatz * 4.0
            Case TZeitraum.zzMonat
                zs = dZinssatz * 12.0
            Case TZeitraum.zzTag
                zs = dZinssatz * 360.0
        End Select

        _Zinsergebnis.Zinssatz = dZinssatz
        ' Example: 1000 at 5 per year over 181 days gives 1000 * 0.05 * 181/360 = 25.138...
        _Zinsergebnis.Ergebnis = dStartKapital * (zs / 100.0) * (nTage / 360.0)
        _Zinsergebnis.Tageszins = _Zinsergebnis.Ergebnis / _Zinsergebnis.Zinstage

        If bRunden Then
            _Zinsergebnis.Ergebnis = _runder.Runde(_Zinsergebnis.Ergebnis, 2, TRundungsmethode.rmKaufmaennisch)
        End If

        Return _Zinsergebnis
    End Function

    ''' <summary>
    ''' Counts like the Euro method, but each full year between is 365 days and the divisor is 365,
    ''' while leap days inside the partial years still count. Example: 1 Jan 2024 to 1 Jan 2025 with
    ''' itLetzterTag gives nK1 365, nK2 0 + 1 and nY 0. That makes 366 days and a year fraction of
    ''' 366/365.
    ''' </summary>
    Private Function BerechneLineareVerzinsungEnglischeZinsmethode(
                                     dtStart As DateTime,
                                     dtEnd As DateTime,
                                     dStartKapital As Double,
                                     dZinssatz As Double,
                                     intervalltyp As TIntervalltyp,
                                     zeitraum As TZeitraum,
                                     bRunden As Boolean) As Zinsergebnis

        Dim _Zinsergebnis As New Zinsergebnis()
        Dim dtEndOfYear As New DateTime(dtStart.Year, 12, 31)
        Dim dtBeginOfYear As New DateTime(dtEnd.Year - 1, 12, 31)

        Dim nY As Integer = dtEnd.Year - dtStart.Year - 1
        Dim nN1 As Integer = dtEndOfYear.Date.Subtract(dtStart.Date).Days
        Dim nOffset As Integer = If(intervalltyp = TIntervalltyp.itErsterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
        Dim nK1 As Integer = nN1 + nOffset

        Dim nN2 As Integer = dtEnd.Date.Subtract(dtBeginOfYear.Date).Days - 1
        nOffset = If(intervalltyp = TIntervalltyp.itLetzterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
        Dim nK2 As Integer = nN2 + nOffset

        ' nY is -1 within one year, where the real year length is subtracted; for nY of 0 or more,
        ' each full year between adds 365.
        Dim nTage As Integer = nK1 + nK2 + If(nY < 0, -GetDaysOfYear(dtStart.Year), nY * 365)

        _Zinsergebnis.Zinstage = nTage
        _Zinsergebnis.Zeitintervall = New KeyValuePair(Of DateTime, DateTime)(dtStart, dtEnd)

        Dim zs As Double
        Select Case zeitraum
            Case TZeitraum.zzJahr
                zs = dZinssatz
            Case TZeitraum.zzHalbjahr
                zs = dZinssatz * 2.0
            Case TZeitraum.zzQuartal
                zs = dZinssatz * 4.0
            Case TZeitraum.zzMonat
                zs = dZinssatz * 12.0
            Case TZeitraum.zzTag
                ' zzTag scales by 365 to match the divisor below.
                zs = dZinssatz * 365.0
        End Select

        _Zinsergebnis.Zinssatz = dZinssatz
        _Zinsergebnis.Ergebnis = dStartKapital * (zs / 100.0) * (nTage / 365.0)
        _Zinsergebnis.Tageszins = _Zinsergebnis.Ergebnis / _Zinsergebnis.Zinstage

        If bRunden Then
            _Zinsergebnis.Ergebnis = _runder.Runde(_Zinsergebnis.Ergebnis, 2, TRundungsmethode.rmKaufmaennisch)
        End If

        Return _Zinsergebnis
    End Function

    Private Function BerechneLineareVerzinsungAmerikanischeZinsmethode(dtStart As DateTime,
                                                                       dtEnd As DateTime,
                                                                       dStartKapital As Double,
                                                                       dZinssatz As Double,
                                                                       intervalltyp As TIntervalltyp,
                                                                       zeitraum As TZeitraum,
                                                                       bRunden As Boolean) As Zinsergebnis

        ' Berechnung analog Dt. Zinsmethode, wobei der Februar mit 28 bzw. im Schaltjahr mit 29 Tagen gerechnet wird.
        Dim _Zinsergebnis As New Zinsergebnis()

        Dim nOffset As Integer
        Dim _t1 As Integer = 0
        Dim nMonatstage As Integer = 30

        If dtStart.Year = dtEnd.Year AndAlso dtStart.Month = dtEnd.Month Then
            nOffset = If(intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
            Dim nVon As Integer = dtEnd.Day - dtStart.Day
            Dim _t2 As Integer = System.Math.Min(nVon, 29)
            _t1 = nOffset + _t2
        Else
            ' Only a February start month uses its real length of 28 or 29 days for the
            ' rest-of-month part. Example: 10 Feb to 10 Mar 2024 with itLetzterTag gives 29 - 10 +
            ' 9 + 1 = 29.
            If dtStart.Month = 2 Then
                nMonatstage = If(DateTime.IsLeapYear(dtStart.Year), 29, 28)
            End If
            Dim nVon As Integer = nMonatstage - System.Math.Min(dtStart.Day, 30)
            nOffset = If(intervalltyp = TIntervalltyp.itErsterTag OrElse intervalltyp = TIntervalltyp.itErsterLetzerTag, 1, 0)
            Dim _tStart As Integer = nVon + nOffset

            nVon = System.Math.Min(dtEnd.Day - 1, 29)
            nOffset = If(intervalltyp = TIntervalltyp.itErsterLetzerTag OrElse intervalltyp = TIntervalltyp.itLetzterTag, 1, 0)
            Dim _t2 As Integer = nVon + nOffset
            _t1 = _t2 + _tStart
            If dtStart.Year = dtEnd.Year Then
                _t1 = _t1 + System.Math.Max(0, dtEnd.Month - dtStart.Month - 1) * 30
            Else
                _t1 = _t1 + System.Math.Max(0, 12 - dtStart.Month) * 30 + System.Math.Max(0, dtEnd.Month - 1) * 30
            End If

            _t1 = _t1 + System.Math.Max(0, dtEnd.Year - dtStart.Year - 1) * 360
        End If

        ' Each year whose 1 Feb and 1 Mar both lie inside the period loses 2 days, or 1 in a leap
        ' year, which lowers February's 30 days in the month count. Example: 15 Jan to 15 Mar 2023
        ' with itLetzterTag counts 60 as in the German method, then 58 here. A period within one
        ' month never meets this condition.
        For n As Integer = dtStart.Year To dtEnd.Year
            Dim dtFebr1 As New DateTime(n, 2, 1)
            Dim dtMaer1 As New DateTime(n, 3, 1)
            If dtStart.Date <= dtFebr1 AndAlso dtEnd.Date >= dtMaer1 Then
                _t1 = If(DateTime.IsLeapYear(n), _t1 - 1, _t1 - 2)
            End If
        Next

        _Zinsergebnis.Zinstage = _t1
        _Zinsergebnis.Zeitintervall = New KeyValuePair(Of DateTime, DateTime)(dtStart, dtEnd)

        Dim zs As Double
        Select Case zeitraum
            Case TZeitraum.zzJahr
                zs = dZinssatz
            Case TZeitraum.zzHalbjahr
                zs = dZinssatz * 2.0
            Case TZeitraum.zzQuartal
                zs = dZinssatz * 4.0
            Case TZeitraum.zzMonat
                zs = dZinssatz * 12.0
            Case TZeitraum.zzTag
                ' zzTag scales by 360, matching the 360 divisor below.
                zs = dZinssatz * 360.0
        End Select

        _Zinsergebnis.Zinssatz = dZinssatz
        _Zinsergebnis.Ergebnis = dStartKapital * (zs / 100.0) * (_t1 / 360.0)
        _Zinsergebnis.Tageszins = _Zinsergebnis.Ergebnis / _Zinsergebnis.Zinstage

        If bRunden Then
            _Zinsergebnis.Ergebnis = _runder.Runde(_Zinsergebnis.Ergebnis, 2, TRundungsmethode.rmKaufmaennisch)
        End If


        Return _Zinsergebnis
    End Function

#End Region ' "Private Methods"


End Class

End Namespace
