Namespace Aktenkonto
    ''' <summary>
    ''' The balances of the case account computed last (clsAktoList.GetSalden), kept for the
    ''' parallel test (Paratest) to read.
    ''' </summary>
    Public Class AktoValues
        Private Shared _Instance As AktoValues

        Public Shared Function SingletonInstance() As AktoValues
            If _Instance Is Nothing Then _Instance = New AktoValues
            Return _Instance
        End Function

        Public Property SaldoAuslagen As Decimal
        Public Property SaldoGebuehren As Decimal
        Public Property SaldoFremdgeld As Decimal
    End Class
End Namespace
