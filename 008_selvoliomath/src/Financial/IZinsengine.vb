' Declares the Double-based interest contract, in which the Abzinsung and Verzinsung calculations
' each come in a full form returning a Zinsergebnis and a Simple form returning only a Double.
' Each has a basic overload, and an extended overload that adds minimum and maximum rates and a
' list of SonderzinsEintrag entries. All of them share the date range, start capital, rate,
' extra-day flag, TZinsmethode and TZeitraum parameters, and they round unless bRunden is passed
' as False.
Imports selvolio.math.Financial

Namespace Financial

    Public Interface IZinsengine

        ''' <summary>
        ''' TZeitraum.Taeglich, T30_360 and ActActAbBGB212 have the same value as zzJahr, so an
        ''' implementation receives them as zzJahr and cannot treat them differently.
        ''' </summary>
        Overloads Function BerechneLineareAbzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean, methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Zinsergebnis

        ''' <summary>
        ''' The rate bounds are plain Doubles, so this overload has no way to mark a bound as
        ''' absent, unlike the nullable bounds of IZinsengineAlternative.
        ''' </summary>
        Overloads Function BerechneLineareAbzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, dZinssatzMin As Double, dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean, sonderzinsTabelle As IList(Of SonderzinsEintrag), methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Zinsergebnis

        Overloads Function BerechneLineareVerzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean, methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Zinsergebnis

        Overloads Function BerechneLineareVerzinsung(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, dZinssatzMin As Double, dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean, sonderzinsTabelle As IList(Of SonderzinsEintrag), methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Zinsergebnis

        Overloads Function BerechneLineareAbzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean, methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Double

        Overloads Function BerechneLineareAbzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, dZinssatzMin As Double, dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean, sonderzinsTabelle As IList(Of SonderzinsEintrag), methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Double

        Overloads Function BerechneLineareVerzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, bZusaetzlicherZinstag As Boolean, methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Double

        Overloads Function BerechneLineareVerzinsungSimple(dtStart As Date, dtEnd As Date, dStartKapital As Double, dZinssatz As Double, dZinssatzMin As Double, dZinssatzMax As Double, bZusaetzlicherZinstag As Boolean, sonderzinsTabelle As IList(Of SonderzinsEintrag), methode As TZinsmethode, zeitraum As TZeitraum, Optional bRunden As Boolean = True) As Double

    End Interface

End Namespace
