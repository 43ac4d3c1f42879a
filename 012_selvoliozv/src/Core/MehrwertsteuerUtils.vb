' Returns a VAT rate in percent, either from the central settings or from a date-based table, and
' converts between net, gross and tax amounts. GetMehrwertsteuersatzFromCentralSettings uses the
' table for today when the setting does not parse. The Decimal overloads round the gross to two
' places and take the tax as rounded gross minus net. The Double overloads compute without
' rounding.
Imports galvolin.common.ramain

Namespace Core

Public Module MehrwertsteuerUtils
    ''' <summary>
    ''' Gibt den aktuellen Mehrwertsteuersatz zurück - analog GetMehrwertsteuerSatz, aber die aktuellen Einstellungen aus der zentralen Konfiguration berücksichtigt
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMehrwertsteuersatzFromCentralSettings() As Decimal
        Dim mwst As Decimal

        ' Decimal.TryParse uses the current culture. An empty or non-numeric setting fails to
        ' parse and falls through to the date table.
        If Decimal.TryParse(RARuntime.Instance.RADat(2), mwst) Then
            Return mwst
        Else
            Return GetAktuellenMehrwertsteuersatz()
        End If
    End Function

    ''' <summary>
    ''' Gibt die korrekte Mehrwertsteuer zurück
    ''' </summary>
    ''' <param name="datum">Berechnungsdatum</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMehrwertsteuerSatz(datum As Date?) As Double

        ' A Nothing date means today. The recursive call always passes a value, so it recurses
        ' only once.
        If datum Is Nothing Then Return GetMehrwertsteuerSatz(Today)

        Dim value As Date = datum.Value
        ' The bounds are checked in ascending order and each is exclusive, so the first match
        ' wins. Reordering these lines would change the results.
        If value < #1/1/1978# Then Return 11 '|   11%
        If value < #7/1/1979# Then Return 12  '|   12%
        If value < #7/1/1983# Then Return 13  '|   13%
        If value < #1/1/1993# Then Return 14  '|   14%
        If value < #4/1/1998# Then Return 15  '|   15%
        If value < #1/1/2007# Then Return 16  '|   16%

        ' This inclusive window returns 16 instead of 19. It sits after the ascending chain
        ' because it lies above every earlier bound.
        If value >= #7/1/2020# AndAlso value <= #12/31/2020# Then Return 16

        Return 19 '|   19%
    End Function

    ''' <summary>
    ''' Bestimmt den MWSt-Satz für den aktuellen Tag
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAktuellenMehrwertsteuersatz() As Double
        Return GetMehrwertsteuerSatz(Today)
    End Function

    Public Function GetNettobetrag(Bruttobetrag#, MwstSatz#) As Double
        ' Example: a gross of 119 at 19 gives 11900 / 119 = 100.
        Return (Bruttobetrag * 100) / (100 + MwstSatz)
    End Function

    Public Function GetBruttobetrag(NettoBetrag#, MwstSatz#) As Double
        ' Example: a net of 100 at 19 gives 100 × 119 / 100 = 119.
        Return (NettoBetrag * (100 + MwstSatz)) / 100
    End Function

    Public Function GetBruttobetrag(netto As Decimal, mwstSatz As Decimal) As Decimal
        ' Math.Round on a Decimal rounds halves to even. Example: 10.01 at 19 gives 11.9119, which
        ' rounds to 11.91.
        Return Math.Round((netto * (100 + mwstSatz)) / 100, 2)
    End Function

    Public Function AsBrutto(netto As Decimal, mwstSatz As Decimal) As Decimal
        Return GetBruttobetrag(netto, mwstSatz)
    End Function

    ''' <summary>
    ''' The tax is computed straight from the rate without rounding. Example: 10.01 at 19 gives
    ''' 1.9019.
    ''' </summary>
    Public Function GetMehrwertsteuerbetrag(netto#, mwstSatz#) As Double
        Return netto * mwstSatz / 100
    End Function


    Public Function GetMehrwertsteuerbetrag(netto As Decimal, mwstSatz As Decimal) As Decimal
        ' Taking rounded gross minus net keeps net plus tax equal to the rounded gross. Example:
        ' 11.91 − 10.01 = 1.90.
        Return AsBrutto(netto, mwstSatz) - netto
    End Function

    Public Function Mehrwertstreuer(netto As Decimal, mwstSatz As Decimal) As Decimal
        Return GetMehrwertsteuerbetrag(netto, mwstSatz)
    End Function

End Module
End Namespace
