' Maps claim accounts to integer lists or decimal balances; the balance map can be limited to
' given account strings.
Imports Selvolio.ZV.Akten

Namespace Privacy
Public Interface IPrivacyManager

    Function GetFokoAddressRelation() As IDictionary(Of ZvAktennummer, IEnumerable(Of Integer))
    Function GetFokoBalanceRelation() As IDictionary(Of ZvAktennummer, Decimal)
    Function GetFokoBalanceRelation(aktennummern As IEnumerable(Of String)) As IDictionary(Of ZvAktennummer, Decimal)

End Interface
End Namespace
