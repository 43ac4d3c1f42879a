' Holds one key with an amount and an optional second amount, and both value constructors rewrite
' key "1" to "0".
Namespace Aktenkonto
Public Class clsSaldenMwSt
    Public sKey As String
    Public dValue As Decimal
    Public dBetragKontoabgleich As Decimal

    ''' <summary>
    ''' Skips the key rewrite, so sKey stays Nothing and both amounts stay 0.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(sKey As String, dValue As Decimal)
        If sKey = "1" Then sKey = "0" 'Schutzanpassung für falsche Umsatzsteuerschlüssel
        Me.sKey = sKey
        Me.dValue = dValue
        ' Nothing converts to 0D for a Decimal, so this equals the default.
        dBetragKontoabgleich = Nothing
    End Sub

    Public Sub New(sKey As String, dValue As Decimal, dBetragKontoabgleich As Decimal)
        If sKey = "1" Then sKey = "0" 'Schutzanpassung für falsche Umsatzsteuerschlüssel
        Me.sKey = sKey
        Me.dValue = dValue
        Me.dBetragKontoabgleich = dBetragKontoabgleich
    End Sub
End Class
End Namespace
