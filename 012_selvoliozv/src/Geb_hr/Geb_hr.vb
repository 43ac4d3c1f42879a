' Base fee model: a label, an amount and a rate (quota) that grows with the number of clients.
' SetQuote is the only place that calculates the rate. Construction, SetAnzahlAuftraggeber and
' ClearInternal all go through it, while Assign copies the stored values without recalculating.
Namespace Gebühr
<Serializable()> _
Public MustInherit Class Gebühr

    Private Const GebührenerhöhungNr1008 As Decimal = 0.3D
    Private Const GrenzwertGebührenerhöhung As Decimal = 2D

    Private _quote As Decimal
    Private _einzelQuote As Decimal

    Private _anzahlAuftraggeber As Integer
    Private _Bezeichnung As String
    Private _Betrag As Decimal
    Private _ReduzierungMaximaleAuslagen As Nullable(Of Decimal)
    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal Value As String)
            _Bezeichnung = Value
        End Set
    End Property

    Public Property Betrag() As Decimal
        Get
            Return _Betrag
        End Get
        Set(ByVal Value As Decimal)
            _Betrag = Value
        End Set
    End Property

    Public Property ReduzierungMaximaleAuslagen() As Nullable(Of Decimal)
        Get
            Return _ReduzierungMaximaleAuslagen
        End Get
        Set(value As Nullable(Of Decimal))
            _ReduzierungMaximaleAuslagen = value
        End Set
    End Property

    Public ReadOnly Property AnzahlAuftraggeber() As Integer
        Get
            Return _anzahlAuftraggeber
        End Get
    End Property

    Public ReadOnly Property Quote() As Decimal
        Get
            Return _quote
        End Get
    End Property

    ''' <summary>
    ''' Only the increase from the client count, which is never negative. For example, a rate of 1.6
    ''' on a single rate of 1.3 gives 0.3.
    ''' </summary>
    Public ReadOnly Property Gebührenerhöhung() As Decimal
        Get
            Dim ge = _quote - _einzelQuote
            If ge < 0 Then ge = 0
            Return ge
        End Get
    End Property
    ''' <summary>
    ''' CInt rounds to the nearest whole number, with halves going to the even one. For example, a
    ''' rate of 2.2 becomes 22.
    ''' </summary>
    Public ReadOnly Property QuoteAsZehntelsatz() As Integer
        Get
            Return CInt(Quote * 10)
        End Get
    End Property

    Protected Sub New()
        ClearInternal()
    End Sub

    Public Sub New(ByVal einzelQuote As Decimal, ByVal anzahlAuftraggeber As Integer)
        ClearInternal()
        SetQuote(einzelQuote, anzahlAuftraggeber)
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("Betrag: {0}, Quote: {1}, Anzahl: {2}", Betrag, Quote, AnzahlAuftraggeber)
    End Function

    ''' <summary>
    ''' Copies the stored rates directly, so the target ends up with the same rate even if it was
    ''' never derived from the current client count.
    ''' </summary>
    Public Sub Assign(ByVal g As Gebühr)
        ClearInternal()
        Bezeichnung = g.Bezeichnung
        Betrag = g.Betrag
        ReduzierungMaximaleAuslagen = g.ReduzierungMaximaleAuslagen
        _einzelQuote = g._einzelQuote
        _quote = g.Quote
        _anzahlAuftraggeber = g.AnzahlAuftraggeber
    End Sub
    ''' <summary>
    ''' Keeps the current single rate and recalculates the total rate for the new count.
    ''' </summary>
    Public Sub SetAnzahlAuftraggeber(ByVal anzahl As Integer)
        SetQuote(_einzelQuote, anzahl)
    End Sub
    Public Sub SetQuote(ByVal einzelquote As Decimal, ByVal anzahlAuftraggeber As Integer)
        _einzelQuote = einzelquote
        ' Counts below 1 are raised to 1. Each client after the first adds 0.3, capped at 2.0, and
        ' only when the single rate is positive. For example, 1.3 with 4 clients gives 1.3 + 0.9 =
        ' 2.2, and with 8 clients 1.3 + 2.0 = 3.3.
        _anzahlAuftraggeber = Math.Max(1, anzahlAuftraggeber)
        If einzelquote > 0D Then
            Dim erhoehung As Decimal = If(_anzahlAuftraggeber > 1, Math.Min(GrenzwertGebührenerhöhung, CDec(_anzahlAuftraggeber - 1) * GebührenerhöhungNr1008), 0D)
            _quote = _einzelQuote + erhoehung
        Else
            _quote = _einzelQuote
        End If
    End Sub
    ''' <summary>
    ''' Resets the label, the amount and the rate to 0 for one client. ReduzierungMaximaleAuslagen
    ''' is left as is.
    ''' </summary>
    Private Sub ClearInternal()
        Bezeichnung = String.Empty
        Betrag = 0.0D
        SetQuote(0D, 1)
    End Sub
    Public Overridable Sub Clear()
        ClearInternal()
    End Sub
End Class
End Namespace
