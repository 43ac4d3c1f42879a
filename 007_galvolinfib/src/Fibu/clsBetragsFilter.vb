' Decides whether one set of account balances passes a filter built from tri-state checkbox
' values. A property left Indeterminate is ignored, while Checked or Unchecked adds a condition.
' IsMatch applies the conditions in turn and skips the rest once one fails. CheckGuthabenForderung
' does the sign tests for expense, fee and third-party amounts, using the Guthaben and Forderung
' settings.
Namespace Fibu
Public Class clsBetragsFilter

    Public Property Auslagen As CheckState = CheckState.Indeterminate
    Public Property Gebuehren As CheckState = CheckState.Indeterminate
    Public Property Fremdgeld As CheckState = CheckState.Indeterminate
    Public Property VorschussRg As CheckState = CheckState.Indeterminate
    Public Property Guthaben As CheckState = CheckState.Indeterminate
    Public Property Forderung As CheckState = CheckState.Indeterminate
    Public Property Offen As CheckState = CheckState.Indeterminate
    Public Property MitBetrag As CheckState = CheckState.Indeterminate
    Public Function IsMatch(ByRef values As galvolin.fib.Aktenkonto.clsSalden) As Boolean
        Dim bolIstOkay As Boolean = True
        If bolIstOkay AndAlso Auslagen = CheckState.Checked Then bolIstOkay = CheckGuthabenForderung(values.dAuslagen)
        If bolIstOkay AndAlso Gebuehren = CheckState.Checked Then bolIstOkay = CheckGuthabenForderung(values.dGebuehren)
        If bolIstOkay AndAlso Fremdgeld = CheckState.Checked Then bolIstOkay = CheckGuthabenForderung(values.dFremdgeld)
        If bolIstOkay AndAlso VorschussRg = CheckState.Checked Then bolIstOkay = values.dVorschussrng <> 0
        ' Offen only filters when Unchecked, and then the open amount must be zero.
        If bolIstOkay AndAlso Offen = CheckState.Unchecked Then bolIstOkay = (values.dOffen = 0)
        ' MitBetrag Checked needs any of the five amounts nonzero, while Unchecked needs all five
        ' to be zero.
        If bolIstOkay AndAlso MitBetrag = CheckState.Checked Then
            'nur betragsweise Informationen übernehmen
            bolIstOkay = (values.dAuslagen <> 0) Or (values.dGebuehren <> 0) Or (values.dFremdgeld <> 0) Or (values.dVorschussrng <> 0) Or (values.dOffen <> 0)
        ElseIf bolIstOkay AndAlso MitBetrag = CheckState.Unchecked Then
            'nur NICHT Betragsinformationen übernehmen
            bolIstOkay = (values.dAuslagen = 0) And (values.dGebuehren = 0) And (values.dFremdgeld = 0) And (values.dVorschussrng = 0) And (values.dOffen = 0)
        End If
        Return bolIstOkay
    End Function
    ''' <summary>
    ''' If both are checked, any nonzero value passes; Guthaben alone needs a positive value,
    ''' Forderung alone a negative one, so -50 passes only under Forderung.
    ''' </summary>
    Private Function CheckGuthabenForderung(dValue As Decimal) As Boolean
        If Guthaben = CheckState.Checked And Forderung = CheckState.Checked Then
            Return (dValue <> 0)
        ElseIf Guthaben = CheckState.Checked Then
            Return (dValue > 0)
        ElseIf Forderung = CheckState.Checked Then
            Return (dValue < 0)
        End If
        ' With neither checked, every value fails, so a Checked amount category then matches
        ' nothing.
        Return False
    End Function


End Class
End Namespace
