' Read-only queries over claim accounts keyed by ZvAktennummer: listing every account, mapping
' accounts to integer lists, finding accounts by address number or search text, reading balances,
' and finding accounts without action between two dates. Single answers come wrapped in
' ILoadResult and per-account maps in IBulkLoadResult.
Imports Selvolio.ZV.Akten
Imports Selvolio.ZV.Core

Namespace Foko
Public Interface IFokoInfoProvider

    Function GetAllZvAktennummern() As ILoadResult(Of IEnumerable(Of ZvAktennummer))

    Function GetAllFokoBeteiligte() As IBulkLoadResult(Of ZvAktennummer, IEnumerable(Of Integer))
    Function GetAllFokoBeteiligte(fokos As IEnumerable(Of ZvAktennummer)) As IBulkLoadResult(Of ZvAktennummer, IEnumerable(Of Integer))

    Function GetFokosWithAddress(zvAktennummer As ZvAktennummer, adressnummer As Integer) As _
        ILoadResult(Of IEnumerable(Of ZvAktennummer))

    Function GetFokosContainingSearchstring(zvAktennummer As ZvAktennummer, search As String) As _
        ILoadResult(Of IEnumerable(Of ZvAktennummer))

    ''' <summary>
    ''' Obsolete with the error flag set, so any call fails to compile; callers must pass
    ''' Aktennummer objects instead.
    ''' </summary>
    <Obsolete("Überladung mit Aktennummer-Klasse verwenden", True)>
    Function GetFokoSaldo(aktennummernAsString As IEnumerable(Of String)) As IBulkLoadResult(Of ZvAktennummer, Decimal)
    Function GetFokoSaldo(aktennummern As IEnumerable(Of Aktennummer)) As IBulkLoadResult(Of ZvAktennummer, Decimal)


    ''' <summary>
    ''' Both bounds are nullable Date values.
    ''' </summary>
    Function GetFokosWithoutAction(dateFrom As Date?, dateTo As Date?) As ILoadResult(Of IEnumerable(Of ZvAktennummer))

End Interface
End Namespace
