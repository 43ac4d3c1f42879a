' Defines the columns of a fill table whose rows are pairs of a Forderungsart and its
' SaldensummeEntry. The constructor registers five entries: claim type, initial, paid and open
' amounts, and payment rate. Each entry gets a key, a function giving the display value, a header,
' an alignment and a cell format. The numeric entries also get a second function giving the raw
' value. GetForderungsartString supplies the text for the claim type entry.
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Definitions
Imports Selvolio.ZV.UI
Imports galvolin.common.ramain

Namespace Salden

    ''' <summary>
    ''' Hilfsklasse zu Befüllung der Füllliste für <see cref="SaldensummeEntry"/>
    ''' </summary>
    Public Class SaldensummeEntryTableFill

        Inherits ExcelFillBase(Of KeyValuePair(Of Forderungsart, SaldensummeEntry))

        ''' <summary>
        ''' Number format with thousands grouping and two decimals, so 1234.5 is shown as 1,234.50
        ''' where the comma is the grouping sign.
        ''' </summary>
        Private Const _currencyFormat As String = "#,0.00"
        ''' <summary>
        ''' The at sign is the spreadsheet text format, so the claim type label stays plain text.
        ''' </summary>
        Private Const _textFormat As String = "@"
        Private Const _keyForderungsart As String = "keyForderungsart"
        Private Const _keyAnfaenglicheBetraege As String = "keyAnfaenglicheBetraege"
        Private Const _keyGezahlteBetraege As String = "key_gezahlteBetraege"
        Private Const _keyOffeneBetraege As String = "keyOffeneBetraege"
        Private Const _keyZahlungsquote As String = "keyZahlungsquote"
        ''' <summary>
        ''' Read in the constructor from the current user's settings; the null-conditional call
        ''' leaves it Nothing instead of throwing when no symbol is set.
        ''' </summary>
        Private ReadOnly _euroSymbol As String

        Private ReadOnly Property KeyForderungsart As String
            Get
                Return _keyForderungsart
            End Get
        End Property

        Private ReadOnly Property KeyAnfaenglicheBetraege As String
            Get
                Return _keyAnfaenglicheBetraege
            End Get
        End Property

        Private ReadOnly Property KeyGezahlteBetraege As String
            Get
                Return _keyGezahlteBetraege
            End Get
        End Property

        Private ReadOnly Property KeyOffeneBetraege As String
            Get
                Return _keyOffeneBetraege
            End Get
        End Property

        Private ReadOnly Property KeyZahlungsquote As String
            Get
                Return _keyZahlungsquote
            End Get
        End Property

        Public Sub New()
            _euroSymbol = RARuntime.Instance.RABenutzer.sEuroZeichen?.Trim()
            ' The label entry has only a display function, no separate raw-value function.
            AddEntry(KeyForderungsart,
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) GetForderungsartString(kvp.Key),
                     "Forderungsart",
                     Alignment.Left, _textFormat, False)

            ' The format appends a non-breaking space and the escaped literal characters A and B
            ' after the amount, so they are printed as text rather than read as format codes.
            AddEntry(KeyAnfaenglicheBetraege,
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) kvp.Value.AnfaenglicherBetraege.InEuro(2),
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) kvp.Value.AnfaenglicherBetraege,
                     "Anfängliche Beträge",
                     Alignment.Right,
                     $"{_currencyFormat}{ChrW(160)}\A\B", True)

            AddEntry(KeyGezahlteBetraege, Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) kvp.Value.GezahlteBetraege.InEuro(2),
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) kvp.Value.GezahlteBetraege,
                     "Gezahlte Beträge",
                     Alignment.Right,
                     _currencyFormat, True)

            AddEntry(KeyOffeneBetraege,
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) kvp.Value.OffeneBetraege.InEuro(2),
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) kvp.Value.OffeneBetraege,
                     "Offene Beträge",
                     Alignment.Right,
                     _currencyFormat, True)

            ' Both functions yield 0 when the initial amount is zero or less, which avoids
            ' dividing by zero. With 200 initial and 50 paid, the display function gives 25 with a
            ' percent unit and the raw function gives 0.25. The percent sign in the cell format
            ' multiplies by 100, so that cell also shows 25.00 %.
            AddEntry(KeyZahlungsquote,
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) (If(kvp.Value.AnfaenglicherBetraege > 0, 100 * kvp.Value.GezahlteBetraege / kvp.Value.AnfaenglicherBetraege, 0)).InUnit(2, "%"),
                     Function(kvp As KeyValuePair(Of Forderungsart, SaldensummeEntry)) (If(kvp.Value.AnfaenglicherBetraege > 0, kvp.Value.GezahlteBetraege / kvp.Value.AnfaenglicherBetraege, 0)),
                     "Zahlungsquote",
                     Alignment.Right,
                     $"#,0.00{ChrW(160)}%", False)
        End Sub

        ''' <summary>
        ''' Maps each listed claim type to its German label; any other value gets "unbekannt".
        ''' </summary>
        Private Shared Function GetForderungsartString(forderungsart As Forderungsart) As String
            Select Case forderungsart
                Case Forderungsart.Hauptforderung
                    Return "Hauptforderung"
                Case Forderungsart.HauptforderungsZinsen
                    Return "Hauptforderungszinsen"
                Case Forderungsart.KostenZinsen
                    Return "Kostenzinsen"
                ' Kosten is labelled as the total, apart from the interest-bearing and
                ' non-interest-bearing cost rows.
                Case Forderungsart.Kosten
                    Return "Kosten (gesamt)"
                Case Forderungsart.UnverzinslicheKosten
                    Return "Unverzinsliche Kosten"
                Case Forderungsart.VerzinslicheKosten
                    Return "Verzinsliche Kosten"
                Case Else
                    Return "unbekannt"
            End Select
        End Function

    End Class

End Namespace
