Namespace Financial
''' <summary>
''' Simple-interest engine behind IZinsengine. The public methods delegate to BerechneZinsbetrag,
''' and discounting runs that calculation twice.
''' </summary>
Friend Class ZinsrechnerSelvoLio
    Implements IZinsengine

#Region "Variablen Deklarationen"

    ''' <summary>
    ''' Year length per method. Only the German entry is read in this class. The Euro, English and
    ''' American formulas use a literal 360 or 365, and the effective method takes 365 or 366 from
    ''' GetDaysPerYear, so its -1 never serves as a divisor.
    ''' </summary>
    Private ReadOnly _daysPerYear As IDictionary(Of TZinsmethode, Integer) =
            New Dictionary(Of TZinsmethode, Integer) From {
                    {TZinsmethode.zmDeutscheZinsmethode, 360},
                    {TZinsmethode.zmEffektivzinsmethode, -1},
                    {TZinsmethode.zmEurozinsmethode, 360},
                    {TZinsmethode.zmEnglischeZinsmethode, 365},
                    {TZinsmethode.zmAmerikanischeZinsmethode, 360}
                }

    ''' <summary>
    ''' Every cent rounding in this class goes through this instance, with two decimals and
    ''' TRundungsmethode.rmKaufmaennisch.
    ''' </summary>
    Private ReadOnly _runder As IRundung = Factory.GetRundungsrechner()
    ''' <summary>
    ''' False unless the two-argument constructor sets it; read only by ErmittleBankenZinstage.
    ''' </summary>
    Private ReadOnly _febMit30Tagen As Boolean = False
    ''' <summary>
    ''' Distinct from the bZusaetzlicherZinstag parameter of the public methods: it only moves
    ''' segment boundaries and switches on the extra day for later segments in the special-rate
    ''' loop. False after the parameterless constructor.
    ''' </summary>
    Private ReadOnly _zinstagZusätzlich As Boolean

#End Region ' Variablen Deklarationen

    'New for Factory
    Protected Sub New()
    End Sub

    '' keep constructor for factory tests
    ''' <summary>
    ''' Konstruktor für die Zinsberechnung abhängig der in
    ''' Programmierung- Tarifberechnungen - Zinsberechnung definierten Optionen.
    ''' </summary>
    ''' <param name="febMit30Tagen">
    ''' Festlegung, ob Februar immer mit 30 Tagen, in Schaltjahren mit 29 Tagen oder
    ''' per Datum mit Monatsultimo gerechnet wird.
    ''' </param>
    ''' <param name="zinstagZusätzlich">
    ''' Legt fest, ob bei vollem Zinstermin am Fälligkeitstermin ein zusätzlicher Zinstag
    ''' berechnet wird.
    ''' </param>
    Public Sub New(febMit30Tagen As Boolean, zinstagZusätzlich As Boolean)
        ' Chaining runs the field initializers first; the ReadOnly flags are overwritten
        ' afterwards, which only a constructor may do.
        Me.New()
        Me._febMit30Tagen = febMit30Tagen
        Me._zinstagZusätzlich = zinstagZusätzlich

    End Sub

#Region "Interface"

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> zum Zinssatz <c>dZinssatz</c> nach der
    ''' Zinsmethode <c>methode</c> entstehen.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <param name="bRunden">Berechnung mit Rundung (default) bzw. ohne Rundung
    ''' (nur für Provisionsberechnung).</param>
    ''' <returns>Ergebnisstruktur.</returns>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareVerzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                              dZinssatz As Double, bZusaetzlicherZinstag As Boolean,
                                              methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Zinsergebnis Implements IZinsengine.BerechneLineareVerzinsung
        ' There is no special-rate table, so the bound values 0 and TMinMax.Unbekannt reach
        ' RespectBorders only when the day count is zero.
        Return BerechneZinsbetrag(dtStart, dtEnd, dStartKapital, dZinssatz, 0, Types.TMinMax.Unbekannt,
                                  bZusaetzlicherZinstag, zeitraum, methode, Nothing, bRunden)
    End Function

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> nach dem Sonderzinsstaffel <c>sonderzinsTabelle</c>
    ''' und der Zinsmethode <c>methode</c> entstehen.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="dZinssatzMin">Mindestzinssatz.</param>
    ''' <param name="dZinssatzMax">Höchstzinssatz.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="sonderzinsTabelle">Staffel der Sonderzinstermine.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <param name="bRunden">Berechnung mit Rundung (default) bzw. ohne Rundung
    ''' (nur für Provisionsberechnung).</param>
    ''' <returns>Ergebnisstruktur.</returns>
    ''' <exception cref="System.ArgumentException">
    ''' Für ein Datum des Zeitraums konnte kein Basiszins ermittelt werden.
    ''' </exception>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareVerzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                              dZinssatz As Double, dZinssatzMin As Double,
                                              dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean,
                                              sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                              methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Zinsergebnis Implements IZinsengine.BerechneLineareVerzinsung
        ' Only one bound is ever passed on. A positive minimum takes precedence, and the maximum
        ' is used only when no minimum is set and it is below 100. Example: min 2 and max 8 apply
        ' only the minimum 2. Min 0 and max 100 apply neither, leaving TMinMax.Unbekannt with
        ' threshold 0.
        Dim minMaxIndex As Types.TMinMax = Types.TMinMax.Unbekannt
        Dim zinsSchwelle As Double = 0
        If dZinssatzMin > 0 Then
            minMaxIndex = Types.TMinMax.Minimum
            zinsSchwelle = dZinssatzMin
        ElseIf dZinssatzMax < 100 Then
            minMaxIndex = Types.TMinMax.Maximum
            zinsSchwelle = dZinssatzMax
        End If
        ' The argument order of BerechneZinsbetrag puts zeitraum before methode, unlike the public
        ' signatures.
        Return BerechneZinsbetrag(dtStart, dtEnd, dStartKapital, dZinssatz, zinsSchwelle, minMaxIndex,
                                  bZusaetzlicherZinstag, zeitraum, methode, sonderzinsTabelle, bRunden)
    End Function

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> nach der Zinsmethode <c>methode</c> entstehen.
    ''' Zurückgegeben wird das Ergebnis der Verzinsung als Double. Wenn Zins- /
    ''' Zinsertragswerte (Werte, die in Summen auftreten)benötigt werden, muss die
    ''' nicht einfache Methdoe verwendet werden.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <param name="bRunden">Berechnung mit Rundung (default) bzw. ohne Rundung
    ''' (nur für Provisionsberechnung).</param>
    ''' <returns>Double.</returns>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareVerzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                                    dZinssatz As Double, bZusaetzlicherZinstag As Boolean,
                                                    methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Double Implements IZinsengine.BerechneLineareVerzinsungSimple
        ' Only Ergebnis is returned; day count, daily interest, rate and interval are dropped.
        Return BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag,
                                         methode, zeitraum, bRunden).Ergebnis
    End Function

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> nach dem Sonderzinsstaffel
    ''' <c>sonderzinsTabelle</c> und der Zinsmethode <c>methode</c> entstehen.
    ''' Zurückgegeben wird das Ergebnis der Verzinsung als Double. Wenn Zins- /
    ''' Zinsertragswerte (Werte, die in Summen auftreten) benötigt werden,
    ''' muss die nicht einfache Methode verwendet werden.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="dZinssatzMin">Mindestzinssatz.</param>
    ''' <param name="dZinssatzMax">Höchstzinssatz.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="sonderzinsTabelle">Staffel der Sonderzinstermine.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <param name="bRunden">Berechnung mit Rundung (default) bzw. ohne Rundung
    ''' (nur für Provisionsberechnung).</param>
    ''' <returns>Double.</returns>
    ''' <exception cref="System.ArgumentException">
    ''' Für ein Datum des Zeitraums konnte kein Basiszins ermittelt werden.
    ''' </exception>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareVerzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                                    dZinssatz As Double, dZinssatzMin As Double,
                                                    dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean,
                                                    sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                                    methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Double Implements IZinsengine.BerechneLineareVerzinsungSimple
        Return BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, dZinssatzMin, dZinssatzMax,
                                         bZusaetzlicherZinstag, sonderzinsTabelle, methode, zeitraum, bRunden).Ergebnis
    End Function

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> nach der Zinsmethode <c>methode</c> entstehen.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <returns>Ergebnisstruktur</returns>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareAbzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                             dZinssatz As Double, bZusaetzlicherZinstag As Boolean,
                                             methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Zinsergebnis Implements IZinsengine.BerechneLineareAbzinsung
        ' With a Nothing table the overload below takes the no-table path, so the bounds 0 and
        ' Double.MaxValue are never evaluated.
        Return BerechneLineareAbzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, 0, Double.MaxValue,
                                        bZusaetzlicherZinstag, Nothing, methode, zeitraum, bRunden)
    End Function

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> nach dem Sonderzinsstaffel <c>sonderzinsTabelle</c>
    ''' und der Zinsmethode <c>methode</c> entstehen.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="dZinssatzMin">Mindestzinssatz.</param>
    ''' <param name="dZinssatzMax">Höchstzinssatz.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="sonderzinsTabelle">Staffel der Sonderzinstermine. Für den Wert <c>Nothing</c>
    ''' für <c>sonderzinsTabelle</c> wird eine Abzinsung ohne Sonderzinse ausgeführt.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <returns>Ergebnisstruktur</returns>
    ''' <exception cref="System.ArgumentException">
    ''' Für ein Datum des Zeitraums konnte kein Basiszins ermittelt werden.
    ''' </exception>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareAbzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                             dZinssatz As Double, dZinssatzMin As Double,
                                             dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean,
                                             sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                             methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Zinsergebnis Implements IZinsengine.BerechneLineareAbzinsung
        Dim erg As Zinsergebnis = Nothing
        ' The table decides the path: Nothing computes plain interest, anything else uses the
        ' bounded special-rate calculation.
        If sonderzinsTabelle Is Nothing Then
            erg = Me.BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag, methode, zeitraum, bRunden)
        Else
            erg = Me.BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, dZinssatzMin, dZinssatzMax,
                                               bZusaetzlicherZinstag, sonderzinsTabelle, methode, zeitraum, bRunden)
        End If

        ' Rational discount: with dStartKapital taken as the amount due at dtEnd, the discount is
        ' K * Z / (K + Z). Example: K = 1000 and interest Z = 50 give 1000 * 50 / 1050 =
        ' 47.619..., rounded 47.62.
        Dim zz As Double = (1 - dStartKapital / (dStartKapital + erg.Ergebnis)) * dStartKapital
        ' A negative discount is replaced by the plain interest amount of the first pass.
        If zz < 0 Then
            zz = erg.Ergebnis
        End If
        ' Rounded before the subtraction so the present value used below is already a cent amount.
        If bRunden Then
            zz = _runder.Runde(zz, 2, TRundungsmethode.rmKaufmaennisch)
        End If
        ' Present value: 1000 - 47.62 = 952.38. The second pass recomputes days, daily interest
        ' and rate on this value, so the returned structure describes the present value, but
        ' Ergebnis is then overwritten with the discount. At 5 for one German year, 952.38 yields
        ' 47.62 again, the same as the discount.
        dStartKapital = dStartKapital - zz
        If sonderzinsTabelle Is Nothing Then
            ' bRunden is not passed, so this pass always rounds; only the discount in Ergebnis
            ' follows the caller's bRunden.
            erg = Me.BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag, methode, zeitraum)
            erg.Ergebnis = zz
        Else
            erg = Me.BerechneLineareVerzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, dZinssatzMin, dZinssatzMax,
                                               bZusaetzlicherZinstag, sonderzinsTabelle, methode, zeitraum)
            erg.Ergebnis = zz
        End If

        Return erg
    End Function

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> nach der Zinsmethode <c>methode</c> entstehen.
    ''' Zurückgegeben wird das Ergebnis der Verzinsung als Double. Wenn Zins- /
    ''' Zinsertragswerte (Werte, die in Summen auftreten)benötigt werden, muss die
    ''' nicht einfache Methdoe verwendet werden.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <returns>Ergebnisstruktur</returns>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareAbzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                                   dZinssatz As Double, bZusaetzlicherZinstag As Boolean,
                                                   methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Double Implements IZinsengine.BerechneLineareAbzinsungSimple
        ' Only the discount is returned; the structure computed on the present value is dropped.
        Return BerechneLineareAbzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag,
                                        methode, zeitraum, bRunden).Ergebnis
    End Function

    ''' <summary>
    ''' Berechnet die Zinsen, die aus der Anlage <c>dStartKapital</c> in der Zeit
    ''' von <c>dtStart</c> bis <c>dtEnd</c> nach dem Sonderzinsstaffel
    ''' <c>sonderzinsTabelle</c> und der Zinsmethode <c>methode</c> entstehen.
    ''' Zurückgegeben wird das Ergebnis der Verzinsung als Double. Wenn Zins- /
    ''' Zinsertragswerte (Werte, die in Summen auftreten) benötigt werden,
    ''' muss die nicht einfache Methode verwendet werden.
    ''' </summary>
    ''' <param name="dtStart">Zinsberechnung von-Termin.</param>
    ''' <param name="dtEnd">Zinsberechnung bis-Termin.</param>
    ''' <param name="dStartKapital">Kapital der Grundposition.</param>
    ''' <param name="dZinssatz">Der Zinssatz in Prozent.</param>
    ''' <param name="dZinssatzMin">Mindestzinssatz.</param>
    ''' <param name="dZinssatzMax">Höchstzinssatz.</param>
    ''' <param name="bZusaetzlicherZinstag">Ob bei vollem Zinstermin am
    ''' Fälligkeitstermin ein zusätzlicher Zinstag berechnet wird.</param>
    ''' <param name="sonderzinsTabelle">Staffel der Sonderzinstermine.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <returns>Double.</returns>
    ''' <exception cref="System.ArgumentException">
    ''' Für ein Datum des Zeitraums konnte kein Basiszins ermittelt werden.
    ''' </exception>
    ''' <exception cref="System.NotImplementedException"> Noch nicht implementierte
    ''' Zinsmethode</exception>
    Public Function BerechneLineareAbzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double,
                                                   dZinssatz As Double, dZinssatzMin As Double,
                                                   dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean,
                                                   sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                                   methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) _
        As Double Implements IZinsengine.BerechneLineareAbzinsungSimple
        Return BerechneLineareAbzinsung(dtStart, dtEnd, dStartKapital, dZinssatz, dZinssatzMin, dZinssatzMax,
                                        bZusaetzlicherZinstag, sonderzinsTabelle, methode, zeitraum, bRunden).Ergebnis
    End Function

#End Region ' Interface

    ''' <summary>
    ''' The German and Euro methods treat the 31st as the 30th, so 31.01. becomes 30.01.; other
    ''' methods keep the date. The caller's variable is changed through ByRef.
    ''' </summary>
    Private Sub KorrigiereDatum(methode As TZinsmethode, ByRef datum As Date)
        If methode = TZinsmethode.zmDeutscheZinsmethode OrElse methode = TZinsmethode.zmEurozinsmethode Then
            If datum.Day > 30 Then
                datum = datum.AddDays(-1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Core routine behind all public methods. Without a table, the whole period uses one rate and
    ''' no min/max bound. With a table, each covered entry forms a segment using base rate plus
    ''' special rate, bounded per segment. Throws ArgumentException when a boundary date has no
    ''' table entry, and NotImplementedException for unsupported methods.
    ''' </summary>
    Private Function BerechneZinsbetrag(altDatum As Date,
                                        neuDatum As Date,
                                        betrag As Double,
                                        zinssatz As Double,
                                        zinsSchwelle As Double,
                                        minMaxIndex As Types.TMinMax,
                                        zinstagZusätzlich As Boolean,
                                        zeitraum As TZeitraum,
                                        methode As TZinsmethode,
                                        sonderzinsTabelle As IList(Of SonderzinsEintrag),
                                        Optional bRunden As Boolean = True) _
       As Zinsergebnis
        Dim anfangsIndex, endeIndex, zinstageAbschnitt As Integer

        Dim absZinssatz As Double = zinssatz
        Dim endAktuelleZins, zinstageProTag As Double

        Dim bisDatum As Date = Date.MinValue
        Dim von As Date = Date.MinValue
        Dim erg As New Zinsergebnis
        Dim zinsErgebnis As Double = 0

        ' Time of day is dropped so every day count below works on calendar dates.
        altDatum = altDatum.Date
        neuDatum = neuDatum.Date

        ' This must run before GetZinstage and CheckZinstagZusätzlich. Under the German method
        ' 30.01. and 31.01. become equal dates, and the extra-day rule then yields exactly one
        ' day.
        KorrigiereDatum(methode, altDatum)
        KorrigiereDatum(methode, neuDatum)

        ' GetZinstage supports only the German, Euro and effective methods. Any other method
        ' throws NotImplementedException here, before the calculation branches below.
        Dim zinstage As Integer = GetZinstage(altDatum, neuDatum, methode)

        ' Example: 01.03. to 11.03. counts 10 days, or 11 with the extra day; identical dates
        ' count 1.
        If zinstagZusätzlich Then
            zinstage = CheckZinstagZusätzlich(zinstage, altDatum, neuDatum)
        End If
        ' Only an exact zero returns early. A negative count, where the end lies before the start,
        ' falls through. No segment or branch then adds interest, so Ergebnis is 0 while Zinstage
        ' stays negative.
        If zinstage = 0 Then
            absZinssatz = zinssatz
            ' The reported rate includes the special rate at the start date and the bounds, unlike
            ' the final result below, which reports the base rate.
            If sonderzinsTabelle IsNot Nothing Then
                absZinssatz = absZinssatz + ZinsHelper.GetZinssatz(sonderzinsTabelle, altDatum)
            End If
            absZinssatz = ZinsHelper.RespectBorders(absZinssatz, zinsSchwelle, minMaxIndex)
            erg.Ergebnis = 0
            erg.Tageszins = 0
            erg.Zinstage = 0
            erg.Zinssatz = absZinssatz
            erg.Zeitintervall = New KeyValuePair(Of Date, Date)(altDatum, neuDatum)
            Return erg
        End If

        If sonderzinsTabelle IsNot Nothing Then
            ' Die Indizes für die SonderzinsStaffel suchen, bei der die Zeitspanne
            ' beginnt bzw. beendet wird.
            anfangsIndex = ZinsHelper.FindZinsIndex(sonderzinsTabelle, altDatum)
            endeIndex = ZinsHelper.FindZinsIndex(sonderzinsTabelle, neuDatum)
            ' A negative index means the table has no entry for that date; both boundary dates
            ' must be covered.
            If anfangsIndex < 0 Then
                Throw (New ArgumentException(String.Format(
                    "Für das Datum ({0}) konnte kein Basiszins ermittelt werden.", altDatum)))
            End If

            If endeIndex < 0 Then
                Throw (New ArgumentException(String.Format(
                    "Für das Datum ({0}) konnte kein Basiszins ermittelt werden.", neuDatum)))
            End If

            ' Each table entry between the two indices is one segment. The first starts at
            ' altDatum, the last ends at neuDatum, and inner ones run from their ErsterTag to the
            ' next entry's ErsterTag. Example: 15.01. to 20.03. with entries from 01.01. and
            ' 01.03. gives German counts of 46 for 15.01.–01.03. and 19 for 01.03.–20.03. Together
            ' that is the whole-period 65, because a shared boundary date is counted once. If
            ' endeIndex is below anfangsIndex, no segment is computed.
            For i = anfangsIndex To endeIndex
                ' Reset per segment, so a skipped segment adds 0 to the total instead of repeating
                ' the previous amount.
                zinsErgebnis = 0
                If i = anfangsIndex Then
                    von = altDatum
                Else
                    von = sonderzinsTabelle(i).ErsterTag
                    'Der erste gültige Zinstag wird aus der Startposition ermittelt.
                    If _zinstagZusätzlich Then
                        ' When _zinstagZusätzlich is set, inner segments end the day before the
                        ' next ErsterTag, so every later segment needs its own extra day to close
                        ' that gap. Once True, the parameter stays True for all remaining
                        ' segments; the first segment keeps the caller's flag.
                        zinstagZusätzlich = True
                    End If
                End If

                If i = endeIndex Then
                    bisDatum = neuDatum
                Else
                    ' This boundary follows the field _zinstagZusätzlich, not the caller's
                    ' bZusaetzlicherZinstag.
                    bisDatum = If(_zinstagZusätzlich, sonderzinsTabelle(i + 1).ErsterTag.AddDays(-1),
                                  sonderzinsTabelle(i + 1).ErsterTag)
                End If

                ' ErsterTag, or the day before it, can be a 31st and needs the same correction as
                ' the outer dates.
                KorrigiereDatum(methode, von)
                KorrigiereDatum(methode, bisDatum)

                zinstageAbschnitt = GetZinstage(von, bisDatum, methode)

                If zinstagZusätzlich Then
                    zinstageAbschnitt = Me.CheckZinstagZusätzlich(zinstageAbschnitt, von, bisDatum)
                End If

                ' Bounds are applied per segment after the special rate is added. Example: base 4
                ' plus special 2 gives 6 before RespectBorders.
                absZinssatz = zinssatz + sonderzinsTabelle(i).Zinssatz
                absZinssatz = ZinsHelper.RespectBorders(absZinssatz, zinsSchwelle, minMaxIndex)
                ' Segments with non-positive capital, rate or day count contribute nothing and are
                ' not added to erg.
                If betrag > 0 AndAlso (absZinssatz > 0) AndAlso (zinstageAbschnitt > 0) Then
                    Select Case methode
                        Case TZinsmethode.zmDeutscheZinsmethode
                            ' Daily amount for 30/360 is K * p / (100 * 360). Example: 10000 at
                            ' 3.6 gives 1.00 per day, and 46 days give 46.00.
                            zinstageProTag = (betrag * absZinssatz) / (100.0 * _daysPerYear(methode))
                            zinsErgebnis = zinstageAbschnitt * zinstageProTag
                            If bRunden Then
                                ' Each segment is rounded on its own, so the total is a sum of
                                ' cent amounts and can differ by a few cents from rounding the
                                ' unsegmented amount.
                                zinsErgebnis = _runder.Runde(zinsErgebnis, 2, TRundungsmethode.rmKaufmaennisch)
                            End If
                        Case TZinsmethode.zmEurozinsmethode
                            ' The Euro amount uses actual days between the dates, not
                            ' zinstageAbschnitt; the extra day arrives as a flag instead.
                            zinsErgebnis = BerechneEuroZins(von, bisDatum, betrag, absZinssatz, zinstagZusätzlich, bRunden)
                            Dim nichtAnwenden = True
                            ' Equal dates with the extra day forced on give one day's interest,
                            ' unrounded, stored as Tageszins. Example: 10000 at 3.6 gives 1.00.
                            zinstageProTag = BerechneEuroZins(bisDatum, bisDatum, betrag, absZinssatz, nichtAnwenden, False)
                        Case TZinsmethode.zmEffektivzinsmethode
                            ' TZeitraum.zzJahr is fixed here; BerechneKalenderZins ignores
                            ' zeitraum in any case.
                            zinsErgebnis = BerechneKalenderZins(von, bisDatum, betrag, absZinssatz, zinstagZusätzlich, TZeitraum.zzJahr, bRunden)
                            Dim nichtAnwenden = True
                            ' Equal dates plus the extra day give 1/365 of the annual interest, or
                            ' 1/366 in a leap year.
                            zinstageProTag = BerechneKalenderZins(bisDatum, bisDatum, betrag, absZinssatz, nichtAnwenden, TZeitraum.zzJahr, False)
                        Case TZinsmethode.zmAmerikanischeZinsmethode
                            zinsErgebnis = BerechneAmiZins(von, bisDatum, betrag, absZinssatz, zinstagZusätzlich, TZeitraum.zzJahr, bRunden)
                            Dim nichtAnwenden = True
                            zinstageProTag = BerechneAmiZins(bisDatum, bisDatum, betrag, absZinssatz, nichtAnwenden, TZeitraum.zzJahr, False)
                        Case TZinsmethode.zmEnglischeZinsmethode
                            zinsErgebnis = BerechneUkZins(von, bisDatum, betrag, absZinssatz, zinstagZusätzlich, TZeitraum.zzJahr, bRunden)
                            Dim nichtAnwenden = True
                            zinstageProTag = BerechneUkZins(bisDatum, bisDatum, betrag, absZinssatz, nichtAnwenden, TZeitraum.zzJahr, False)
                        Case Else
                            Throw New NotImplementedException()
                    End Select
                    Dim erg2 As New Zinsergebnis
                    erg2.Ergebnis = zinsErgebnis
                    erg2.Tageszins = zinstageProTag
                    erg2.Zinssatz = absZinssatz
                    erg2.Zinstage = zinstageAbschnitt
                    erg2.Zeitintervall = New KeyValuePair(Of Date, Date)(von, bisDatum)
                    ' Segments are combined through the + operator of Zinsergebnis. The fields
                    ' assigned after the loop then replace Ergebnis, Tageszins, Zinstage, Zinssatz
                    ' and Zeitintervall.
                    erg += erg2
                End If
                ' Running total of the segment amounts, rounded when bRunden is set; it becomes
                ' Ergebnis.
                endAktuelleZins += zinsErgebnis
            Next
        Else
            ' Without a table the calculation uses the whole-period day count including the extra
            ' day, the raw base rate, and no min/max bound.
            zinstageAbschnitt = zinstage
            absZinssatz = zinssatz
            ' zinstageAbschnitt only gates the calculation here. Apart from the German and per-day
            ' branches, the helpers count days from the dates themselves.
            If betrag > 0 AndAlso absZinssatz > 0 AndAlso (zinstageAbschnitt > 0) Then
                ' zeitraum decides how dZinssatz is read. zzMonat is a rate per month, multiplied
                ' by 12 for the year; zzTag is per mille per day; anything else is annual.
                Select Case zeitraum
                    Case TZeitraum.zzMonat
                        Select Case methode
                            Case TZinsmethode.zmDeutscheZinsmethode
                                ' Example: 10000 at 0.5 per month is 6 per year, so 10000 * 6 /
                                ' 36000 = 1.6667 per day, and 30 days give 50.00.
                                zinstageProTag = (betrag * absZinssatz * 12) / (100.0 * _daysPerYear(methode))
                                endAktuelleZins = zinstageAbschnitt * zinstageProTag
                                If bRunden Then
                                    endAktuelleZins = _runder.Runde(endAktuelleZins, 2, TRundungsmethode.rmKaufmaennisch)
                                End If
                            Case TZinsmethode.zmEurozinsmethode
                                endAktuelleZins = BerechneEuroZins(altDatum, neuDatum, betrag, absZinssatz * 12,
                                                                   zinstagZusätzlich, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneEuroZins(neuDatum, neuDatum, betrag, absZinssatz * 12,
                                                                  nichtAnwenden, False)
                            Case TZinsmethode.zmEffektivzinsmethode
                                endAktuelleZins = BerechneKalenderZins(altDatum, neuDatum, betrag, absZinssatz * 12,
                                                                       zinstagZusätzlich, TZeitraum.zzJahr, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneKalenderZins(neuDatum, neuDatum, betrag, absZinssatz * 12,
                                                                      nichtAnwenden, TZeitraum.zzJahr, False)
                            Case TZinsmethode.zmAmerikanischeZinsmethode
                                endAktuelleZins = BerechneAmiZins(altDatum, neuDatum, betrag, absZinssatz * 12,
                                                                  zinstagZusätzlich, TZeitraum.zzJahr, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneAmiZins(neuDatum, neuDatum, betrag, absZinssatz * 12,
                                                                 nichtAnwenden, TZeitraum.zzJahr, False)
                            Case TZinsmethode.zmEnglischeZinsmethode
                                endAktuelleZins = BerechneUkZins(altDatum, neuDatum, betrag, absZinssatz * 12, zinstagZusätzlich, TZeitraum.zzJahr, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneUkZins(neuDatum, neuDatum, betrag, absZinssatz * 12, nichtAnwenden, TZeitraum.zzJahr, False)
                            Case Else
                                Throw New NotImplementedException()
                        End Select
                    Case TZeitraum.zzTag
                        ' Per mille per day, independent of the method's year length. Example:
                        ' 10000 at 0.1 gives 1.00 per day, and 30 days give 30.00. The day count
                        ' still comes from the method.
                        zinstageProTag = betrag * absZinssatz / 1000.0
                        endAktuelleZins = zinstageAbschnitt * zinstageProTag
                        If bRunden Then
                            endAktuelleZins = _runder.Runde(endAktuelleZins, 2, TRundungsmethode.rmKaufmaennisch)
                        End If
                    Case Else
                        Select Case methode
                            Case TZinsmethode.zmDeutscheZinsmethode
                                zinstageProTag = (betrag * absZinssatz) / (100.0 * _daysPerYear(methode))
                                endAktuelleZins = zinstageAbschnitt * zinstageProTag
                                If bRunden Then
                                    endAktuelleZins = _runder.Runde(endAktuelleZins, 2, TRundungsmethode.rmKaufmaennisch)
                                End If
                            Case TZinsmethode.zmEurozinsmethode
                                endAktuelleZins = BerechneEuroZins(altDatum, neuDatum, betrag, absZinssatz, zinstagZusätzlich, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneEuroZins(neuDatum, neuDatum, betrag, absZinssatz, nichtAnwenden, False)
                            Case TZinsmethode.zmEffektivzinsmethode
                                ' zeitraum is passed but has no effect in BerechneKalenderZins,
                                ' BerechneAmiZins or BerechneUkZins.
                                endAktuelleZins = BerechneKalenderZins(altDatum, neuDatum, betrag, absZinssatz, zinstagZusätzlich, zeitraum, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneKalenderZins(neuDatum, neuDatum, betrag, absZinssatz, nichtAnwenden, zeitraum, False)
                            Case TZinsmethode.zmAmerikanischeZinsmethode
                                endAktuelleZins = BerechneAmiZins(altDatum, neuDatum, betrag, absZinssatz, zinstagZusätzlich, zeitraum, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneAmiZins(neuDatum, neuDatum, betrag, absZinssatz, nichtAnwenden, zeitraum, False)
                            Case TZinsmethode.zmEnglischeZinsmethode
                                endAktuelleZins = BerechneUkZins(altDatum, neuDatum, betrag, absZinssatz, zinstagZusätzlich, zeitraum, bRunden)
                                Dim nichtAnwenden = True
                                zinstageProTag = BerechneUkZins(neuDatum, neuDatum, betrag, absZinssatz, nichtAnwenden, zeitraum, False)
                            Case Else
                                Throw New NotImplementedException()
                        End Select
                End Select
            End If
        End If
        ' The final fields describe the whole period. Zinstage is the whole-period count including
        ' the extra day, and Zinssatz is the base rate without special rate or bounds. Tageszins
        ' is the daily amount of the last computed segment, and the interval holds the corrected
        ' dates.
        erg.Ergebnis = endAktuelleZins
        erg.Tageszins = zinstageProTag
        erg.Zinstage = zinstage
        erg.Zinssatz = zinssatz
        erg.Zeitintervall = New KeyValuePair(Of Date, Date)(altDatum, neuDatum)
        Return erg
    End Function

    ''' <summary>
    ''' Identical dates always count 1 and a positive count gains 1. A zero count for different
    ''' dates and a negative count stay unchanged.
    ''' </summary>
    Private Function CheckZinstagZusätzlich(zinstage As Integer, altDatum As Date, neuDatum As Date) As Integer
        If altDatum.Equals(neuDatum) Then
            zinstage = 1
        ElseIf zinstage > 0 Then
            zinstage = zinstage + 1
        End If
        Return zinstage
    End Function

    ''' <summary>
    ''' Berechnet die im Bürgerlichen Recht übliche Anzahl Tage zwischen zwe Daten.
    ''' </summary>
    ''' <param name="startDatum">Datum des Ausgangstags.</param>
    ''' <param name="endDatum">Datum des Endtags.</param>
    ''' <returns>Anzahl der Kalendertage zwischen Start- und Endtag, in der Regel
    ''' nach 30-Tage-Monats-System.</returns>
    ''' <remarks>Entspricht in der Regel der von Excel in 30-Tage-Monats-System
    ''' ermittelten Anzahl von Kalendertagen bei Wahl des US-Standards.</remarks>
    Private Function ErmittleBankenZinstage(startDatum As Date, endDatum As Date) As Integer
        ' 30/360 count: days are capped at 30, each month counts 30 and each year 360. Example:
        ' 15.01.2024 to 31.03.2024 gives (90 + 30) - (30 + 15) = 75. An end before the start gives
        ' a negative count.
        Dim daysPerYear As Integer = _daysPerYear(TZinsmethode.zmDeutscheZinsmethode)
        Dim startTag As Integer = System.Math.Min(30, startDatum.Day)
        Dim endTag As Integer = System.Math.Min(30, endDatum.Day)

        Dim startMonat As Integer = startDatum.Month
        Dim endeMonat As Integer = endDatum.Month
        Dim startJahr As Integer = startDatum.Year
        Dim endeJahr As Integer = endDatum.Year

        ' The last day of February, the 28th or the 29th in leap years, counts as the 30th.
        ' Example: 28.02.2023 to 31.03.2023 gives 30 days with the option and 32 without.
        If _febMit30Tagen Then
            If startMonat = 2 Then
                startTag = GetFebruartage30(startTag, startJahr)
            End If
            If endeMonat = 2 Then
                endTag = GetFebruartage30(endTag, endeJahr)
            End If
        End If
        Return (endeJahr * daysPerYear + endeMonat * 30 + endTag) -
               (startJahr * daysPerYear + startMonat * 30 + startTag)
    End Function

    ''' <summary>
    ''' Only the actual last day of February becomes 30; the caller applies this only for month 2.
    ''' </summary>
    Private Function GetFebruartage30(tag As Integer, jahr As Integer) As Integer
        Dim result As Integer = tag
        Dim febAnzTage = If(Date.IsLeapYear(jahr), 29, 28)
        If tag = febAnzTage Then
            result = 30
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns 365 or 366; jahr is not changed despite ByRef.
    ''' </summary>
    Private Function GetDaysPerYear(ByRef jahr As Integer) As Integer
        Dim result As Integer

        If Date.IsLeapYear(jahr) Then
            result = 366
        Else
            result = 365
        End If
        Return result
    End Function

    ''' <summary>
    ''' Actual days over 360, plus one day when ztPlus is set. Example: 01.02.2023 to 01.03.2023 is
    ''' 28 days, so 10000 at 3.6 gives 28.00. For the Euro method the caller has already turned a
    ''' 31st into the 30th.
    ''' </summary>
    Private Function BerechneEuroZins(ByRef altDatum As Date, ByRef neuDatum As Date, ByRef HFb As Double, ByRef HFz As Double,
                                      ByRef ztPlus As Boolean, bRunden As Boolean) As Double
        Dim z As Double
        Dim temp As Double
        temp = (CInt(DateDiff(DateInterval.Day, altDatum, neuDatum) + If(ztPlus, 1, 0)) * HFb * HFz) / 100 / 360
        If bRunden Then
            z = _runder.Runde(temp, 2, TRundungsmethode.rmKaufmaennisch)
        Else
            z = temp
        End If
        Return z
    End Function


    ''' <summary>
    ''' zeitraum is ignored; rounding happens in BerechneLineareVerzinsungInternal.
    ''' </summary>
    Private Function BerechneKalenderZins(ByRef altDatum As Date, ByRef neuDatum As Date,
                                          ByRef HFb As Double, ByRef HFz As Double,
                                          ByRef ztPlus As Boolean, ByVal zeitraum As TZeitraum, bRunden As Boolean) As Double

        Return BerechneLineareVerzinsungInternal(TZinsmethode.zmEffektivzinsmethode, altDatum, neuDatum, HFb, HFz, ztPlus, bRunden)

    End Function


    Private Function BerechneAmiZins(ByRef altDatum As Date, ByRef neuDatum As Date, ByRef HFb As Double, ByRef HFz As Double,
                                      ByRef ztPlus As Boolean, zeitraum As TZeitraum, bRunden As Boolean) As Double

        Return BerechneLineareVerzinsungInternal(TZinsmethode.zmAmerikanischeZinsmethode, altDatum, neuDatum, HFb, HFz, ztPlus, bRunden)

    End Function

    Private Function BerechneUkZins(ByRef altDatum As Date, ByRef neuDatum As Date, ByRef HFb As Double, ByRef HFz As Double,
                          ByRef ztPlus As Boolean, zeitraum As TZeitraum, bRunden As Boolean) As Double

        Return BerechneLineareVerzinsungInternal(TZinsmethode.zmEnglischeZinsmethode, altDatum, neuDatum, HFb, HFz, ztPlus, bRunden)

    End Function


    ''' <summary>
    ''' Dispatches by method without date correction or day-count checks, and rounds to cents at the
    ''' end when bRunden is set. The German case uses its own 30/360 count, which ignores the
    ''' February option of ErmittleBankenZinstage.
    ''' </summary>
    Public Function BerechneLineareVerzinsungInternal(methode As TZinsmethode,
                                                      dtStart As Date, dtEnd As Date,
                                                      dStartKapital As Double,
                                                      dZinssatz As Double,
                                                      bZusaetzlicherZinstag As Boolean, bRunden As Boolean) As Double
        Dim res As Double = 0
        Select Case methode
            Case TZinsmethode.zmEffektivzinsmethode 'Kalenderzinsen
                res = BerechneLineareVerzinsungEffektiv(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag)
            Case TZinsmethode.zmDeutscheZinsmethode 'Bankenzins
                res = BerechneLineareVerzinsungDeutscheZinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag)
            Case TZinsmethode.zmAmerikanischeZinsmethode
                res = BerechneLineareVerzinsungAmerikanischeZinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag)
            Case TZinsmethode.zmEurozinsmethode
                res = BerechneLineareVerzinsungEurozinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag)
            Case TZinsmethode.zmEnglischeZinsmethode
                res = Me.BerechneLineareVerzinsungEnglischeZinsmethode(dtStart, dtEnd, dStartKapital, dZinssatz, bZusaetzlicherZinstag)
            Case Else
                Throw New NotImplementedException()
        End Select
        If bRunden Then
            Return _runder.Runde(res, 2, TRundungsmethode.rmKaufmaennisch)
        Else
            Return res
        End If

    End Function


    'Bezeichnung Berechnung Linearer Zins deshalb, weil lineare Verzinsungserkennung hier verzogen betrachtet wird
    'und linear gerechnet wird
    Private Function BerechneLineareVerzinsungEffektiv(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean) As Double
        Dim zuschaetzlicherZinstag As Integer = 0
        If bZusaetzlicherZinstag Then
            zuschaetzlicherZinstag = 1
        End If

        Dim realDaysPerYear As Integer
        Dim tagesProzent1 As Decimal
        Dim tagesProzent2 As Decimal
        realDaysPerYear = GetDaysPerYear(dtStart.Year)
        ' Year fraction: the rest of the start year, plus the full years between, plus the elapsed
        ' part of the end year, each over its own year length. Within one year, (365 - doyStart +
        ' doyEnd) / 365 - 1 reduces to (doyEnd - doyStart) / 365. Example: 01.07.2023 (day 182) to
        ' 01.07.2024 (day 183 of 366) gives 183/365 + 183/366 = 1.00137 years, so 1000 at 5 gives
        ' 50.07.
        tagesProzent1 = Decimal.Divide(realDaysPerYear - dtStart.DayOfYear + zuschaetzlicherZinstag, realDaysPerYear)
        realDaysPerYear = GetDaysPerYear(dtEnd.Year)
        tagesProzent2 = Decimal.Divide(dtEnd.DayOfYear, realDaysPerYear)

        Return dStartKapital * dZinssatz * CDbl(Decimal.Add(
                                                Decimal.Subtract(
                                                    Decimal.Subtract(
                                                        Decimal.Add(tagesProzent1, dtEnd.Year), dtStart.Year),
                                                    Decimal.One),
                                                tagesProzent2)
                                              ) /
               100
    End Function

    ''' <summary>
    ''' This 30/360 count is computed here directly and ignores _febMit30Tagen.
    ''' </summary>
    Private Function BerechneLineareVerzinsungDeutscheZinsmethode(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean) As Double
        Dim daysPerYear As Integer = _daysPerYear(TZinsmethode.zmDeutscheZinsmethode)
        Dim zuschaetzlicherZinstag As Integer = 0
        If bZusaetzlicherZinstag Then
            zuschaetzlicherZinstag = 1
        End If
        Dim tage1 As Integer
        Dim tage2 As Integer
        Dim endAnzTage As Integer = 0
        ' Within one month the day difference is capped at 29, plus the extra day, so 01.01. to
        ' 31.01. gives 29.
        If dtStart.Year = dtEnd.Year AndAlso dtStart.Month = dtEnd.Month Then
            tage1 = zuschaetzlicherZinstag
            tage2 = System.Math.Min(dtEnd.Day - dtStart.Day, 29)
            endAnzTage = tage1 + tage2
        Else
            ' Otherwise it adds the rest of the start month, the end day capped at 30, 30 per full
            ' month between and 360 per full year between. Example: 15.11.2023 to 10.02.2025 gives
            ' 15 + 10 + 30 + 30 + 360 = 445.
            tage1 = 30 - System.Math.Min(dtStart.Day, 30) + zuschaetzlicherZinstag
            tage2 = System.Math.Min(dtEnd.Day, 30)
            endAnzTage = tage2 + tage1
            If dtStart.Year = dtEnd.Year Then
                endAnzTage += System.Math.Max(0, dtEnd.Month - dtStart.Month - 1) * 30
            Else
                endAnzTage += System.Math.Max(0, 12 - dtStart.Month) * 30 + System.Math.Max(0, dtEnd.Month - 1) * 30
            End If
            endAnzTage += System.Math.Max(0, dtEnd.Year - dtStart.Year - 1) * daysPerYear
        End If
        Return dStartKapital * (dZinssatz / 100) * (endAnzTage / daysPerYear)
    End Function

    Private Function BerechneLineareVerzinsungEurozinsmethode(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean) As Double
        Dim zuschaetzlicherZinstag As Integer = 0
        If bZusaetzlicherZinstag Then
            zuschaetzlicherZinstag = 1
        End If
        Dim letzterTagVomJahr As New DateTime(dtStart.Year, 12, 31)
        Dim ersterTagVomJahr As New DateTime(dtEnd.Year - 1, 12, 31)

        ' Actual days are counted in the start and end years, but every full year in between
        ' counts as 360 days; the divisor is 360.
        Dim anzTage As Integer = dtEnd.Year - dtStart.Year - 1
        Dim anzTageJahrStart As Integer = zuschaetzlicherZinstag + letzterTagVomJahr.Date.Subtract(dtStart.Date).Days
        Dim anzTageJahrEnd As Integer = dtEnd.Date.Subtract(ersterTagVomJahr.Date).Days
        Return dStartKapital * (dZinssatz / 100) * ((anzTageJahrStart + anzTageJahrEnd + If(anzTage < 0, -GetDaysPerYear(dtStart.Year), anzTage * 360)) / CDbl(360))
    End Function

    Private Function BerechneLineareVerzinsungEnglischeZinsmethode(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean) As Double
        Dim zuschaetzlicherZinstag As Integer = 0
        If bZusaetzlicherZinstag Then
            zuschaetzlicherZinstag = 1
        End If
        Dim letzterTagVomJahr As New DateTime(dtStart.Year, 12, 31)
        Dim ersterTagVomJahr As New DateTime(dtEnd.Year - 1, 12, 31)

        ' Same split as the Euro method, with 365 per full year in between and divisor 365.
        Dim anzTage As Integer = dtEnd.Year - dtStart.Year - 1
        Dim anzTageJahrStart As Integer = zuschaetzlicherZinstag + letzterTagVomJahr.Date.Subtract(dtStart.Date).Days
        Dim anzTageJahrEnd As Integer = dtEnd.Date.Subtract(ersterTagVomJahr.Date).Days
        Return dStartKapital * (dZinssatz / 100) * ((anzTageJahrStart + anzTageJahrEnd + If(anzTage < 0, -GetDaysPerYear(dtStart.Year), anzTage * 365)) / 365)
    End Function

    ''' <summary>
    ''' Starts from the same 30/360 count as the German method and then brings February down to its
    ''' real length.
    ''' </summary>
    Private Function BerechneLineareVerzinsungAmerikanischeZinsmethode(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean) As Double
        Dim daysPerYear As Integer = 360
        Dim zuschaetzlicherZinstag As Integer = 0
        If bZusaetzlicherZinstag Then
            zuschaetzlicherZinstag = 1
        End If
        Dim tage1 As Integer
        Dim tage2 As Integer
        Dim endAnzTage As Integer = 0
        If dtStart.Year = dtEnd.Year AndAlso dtStart.Month = dtEnd.Month Then
            tage1 = zuschaetzlicherZinstag
            tage2 = System.Math.Min(dtEnd.Day - dtStart.Day, 29)
            endAnzTage = tage1 + tage2
        Else
            tage1 = 30 - System.Math.Min(dtStart.Day, 30) + zuschaetzlicherZinstag
            tage2 = System.Math.Min(dtEnd.Day, 30)
            endAnzTage = tage2 + tage1
            If dtStart.Year = dtEnd.Year Then
                endAnzTage += System.Math.Max(0, dtEnd.Month - dtStart.Month - 1) * 30
            Else
                endAnzTage += System.Math.Max(0, (12 - dtStart.Month)) * 30 + System.Math.Max(0, dtEnd.Month - 1) * 30
            End If
            endAnzTage += System.Math.Max(0, dtEnd.Year - dtStart.Year - 1) * daysPerYear
        End If
        Dim y As Integer
        ' For each year in which the period covers 1 February to 1 March, the 30-day February is
        ' shortened by 2 days, or by 1 in a leap year. Example: 01.02.2023 to 01.03.2023 counts
        ' 30, minus 2 gives 28; in 2024, minus 1 gives 29. A period starting after 1 February
        ' skips that year.
        Dim februarLeapYear As New DateTime(dtStart.Year, 2, 1)
        Dim januarLeapYear As New DateTime(dtStart.Year, 3, 1)
        For y = dtStart.Year To dtEnd.Year
            If dtStart.Date <= februarLeapYear AndAlso dtEnd.Date >= januarLeapYear Then
                If DateTime.IsLeapYear(y) Then
                    endAnzTage -= 1
                Else
                    endAnzTage -= 2
                End If
            End If

            februarLeapYear = februarLeapYear.AddYears(1)
            januarLeapYear = januarLeapYear.AddYears(1)
        Next

        Return dStartKapital * (dZinssatz / 100) * (endAnzTage / daysPerYear)
    End Function


    ''' <summary>
    ''' Gibt die an den Tagestabellen der Zinsrechnung gültigen Zinstage an, wenn die Zinsen
    ''' für einen Zeitraum, der durch <c>altDat</c> und <c>neuDat</c> begrenzt wird,
    ''' berechnet werden. Bei der deutschen und der Eurozinsmethode werden die Zinstage
    ''' nach dem 30-Tage-Monats-System errechnet, bei der Effektivzinsmethode
    ''' werden die Zinstage als Differenz der Kalendertage ermittelt.
    ''' </summary>
    ''' <param name="altDat">Anfangsdatum des Zeitraums.</param>
    ''' <param name="neuDat">Enddatum des Zeitraums.</param>
    ''' <param name="methode">Zinsmethode.</param>
    ''' <returns>Anzahl der Zinstage.</returns>
    Public Function GetZinstage(altDat As Date, neuDat As Date, methode As TZinsmethode) As Integer
        ' kalenderTage is used only for the effective method. German and Euro use the 30/360
        ' count, and every other method throws NotImplementedException.
        Dim result As Integer
        Dim kalenderTage As Integer = CInt(DateDiff(DateInterval.Day, altDat, neuDat))
        If (methode = TZinsmethode.zmDeutscheZinsmethode) OrElse
            (methode = TZinsmethode.zmEurozinsmethode) Then
            result = ErmittleBankenZinstage(altDat, neuDat)
        ElseIf methode = TZinsmethode.zmEffektivzinsmethode Then
            result = kalenderTage
        Else
            Throw (New NotImplementedException("Zinsmethode " & methode.ToString & " nicht implementiert"))
        End If
        Return result
    End Function

End Class
End Namespace
