' Collects balance-list entries through Add and derives totals from them. Aktensaldiert folds
' entries that share a file number into one numbered row each. The count and cost methods sum over
' the raw entries. Summen holds one SaldensummeEntry per Forderungsart, and the two total
' properties read four of these categories. The constructor builds a thirteen-month window of
' payment periods.
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Akten


Namespace Salden
Public Class SaldenlisteResult

  Private ReadOnly _eintraege As New List(Of SaldenlisteEntry)
  Private ReadOnly _summen As IReadOnlyDictionary(Of Forderungsart, SaldensummeEntry) = InitSummen()

  Public ReadOnly Property Eintraege As IEnumerable(Of SaldenlisteEntry)
    Get
      Return _eintraege
    End Get
  End Property

  Public ReadOnly Property Aktensaldiert As IEnumerable(Of SaldenlisteEntry)
    Get
      ' The counter lives in the closure, so each read of the property starts again at 1. Numbers
      ' follow group order as the sequence is enumerated.
      Dim nummer As Integer = 0
      ' GroupBy keeps groups in order of first appearance. The query is lazy, so each enumeration
      ' builds new merged entries.
      Return _eintraege.GroupBy(Function(entry) entry.ZvAktennummer.AsAktennummer).Select(
        Function(group)
          Dim aktennummer As ZvAktennummer = ZvAktennummer.GetFromAktennummer(group.Key)
          Dim first As SaldenlisteEntry = group.First
          ' The group's first entry seeds a new entry under the rebuilt file number. The remaining
          ' entries are merged into it in list order.
          Dim result As SaldenlisteEntry = New SaldenlisteEntry(aktennummer, first)

          For Each entry As SaldenlisteEntry In group.Skip(1)
            result.Merge(entry)
          Next

          nummer += 1
          result.LaufendeNummer = nummer
          Return result
        End Function)
    End Get
  End Property

  Public ReadOnly Property Summen As IReadOnlyDictionary(Of Forderungsart, SaldensummeEntry)
    Get
      Return _summen
    End Get
  End Property

  Public ReadOnly Property OffeneGesamtforderungen As Double
    Get
      ' InitSummen gives every Forderungsart an entry, so these lookups cannot miss. Only the four
      ' named categories are added.
      Return Summen(Forderungsart.Hauptsache).OffeneBetraege + Summen(Forderungsart.Zinsen).OffeneBetraege +
             Summen(Forderungsart.Kosten).OffeneBetraege + Summen(Forderungsart.Vollstreckbarkeitserklaerung).OffeneBetraege
    End Get
  End Property

  Public ReadOnly Property Zahlungen As Double
    Get
      Return Summen(Forderungsart.Hauptsache).GezahlteBetraege + Summen(Forderungsart.Zinsen).GezahlteBetraege +
             Summen(Forderungsart.Kosten).GezahlteBetraege + Summen(Forderungsart.Vollstreckbarkeitserklaerung).GezahlteBetraege
    End Get
  End Property

  Public ReadOnly Property Hebungen As Zahlungssalden

  Public Property DatumZahlungssaldoLetztesJahr As DateTime

  Public Sub New(berechnungsDatum As Date)
    ' Range(-11, 13) yields -11 to 1. Starting from the first of month M, this lists month starts
    ' from eleven months before M to the month after M.
    Hebungen = New Zahlungssalden(Enumerable.Range(-11, 13).Select(Function(i) New Date(berechnungsDatum.Year, berechnungsDatum.Month, 1).AddMonths(i)))
  End Sub

  Public Property Exportzusatzfelder As Exportzusatzfelder

  Public Property ExportAktennummernformat As AktennummernFormat = AktennummernFormat.IST

  Private Function InitSummen() As IReadOnlyDictionary(Of Forderungsart, SaldensummeEntry)
    Dim summen As IEnumerable(Of Forderungsart) = [Enum] _
          .GetValues(GetType(Forderungsart)) _
          .OfType(Of Forderungsart)()

    ' Each enum value maps to its own new SaldensummeEntry. The read-only wrapper fixes the keys,
    ' but the entries themselves can still be changed.
    Return New ObjectModel.ReadOnlyDictionary(Of Forderungsart, SaldensummeEntry)(summen.ToDictionary(Function(
                                                  key)
                                                                                                      Return key
                                                                                                    End Function,
                                                                                                    Function(
                                                  key)
                                                                                                      Return New SaldensummeEntry()
                                                                                                    End Function))
  End Function

  Public Sub Add(eintrag As SaldenlisteEntry)
    ' Rejecting Nothing keeps null entries out of the sums and grouping.
    If eintrag Is Nothing Then
      Throw New ArgumentNullException(NameOf(eintrag))
    End If

    _eintraege.Add(eintrag)
  End Sub

  Public Function GetKontenanzahl() As Integer
    If Not _eintraege.Any Then Return 0

    Return _eintraege.Sum(Function(entry) entry.AnzahlKonten)
  End Function


  Public Function GetRAKosten() As Double

    If Not _eintraege.Any Then
      Return 0
    End If

    Return _eintraege.Sum(Function(entry) entry.RAKosten)
  End Function


  Public Function GetBuchungen() As Integer

    If Not _eintraege.Any Then
      Return 0
    End If

    Return _eintraege.Sum(Function(entry) entry.AnzahlBuchungen)
  End Function
End Class
End Namespace
