' Fee with the metadata a fee entry needs: the allowed rate range, how the dispute value is
' determined, whether it bears interest, booking and calculation types, and optional separate rate
' ranges for disputed and undisputed claims. Every constructor ends in the four-argument one with
' the interest flag, which builds the base fee and sets min = max = the client-adjusted rate. The
' five- and six-argument overloads then widen that range. SetInkassodienstleistung switches on the
' disputed/undisputed rate ranges. Once set, the code offers no way to switch them off again.
Namespace Gebühr
Public Class UiGebühr
    Inherits Gebühr

    Private _MindestQuote As Decimal
    Private _MaximalQuote As Decimal
    Private _StreitwertErmittlung As StreitwertErmittlungEnum
    Private _Verzinsbar As Boolean
    Private _Buchungsart As Selvolio.ZV.Core.ZvTypes.BuchungsartEnum
    Private _CheckMbAuslagen As Boolean
    Private _Gebuehrenart As Gebührenmanager.Gebührenart
    Private _Berechnungsart As Selvolio.ZV.Core.ZvTypes.BerechnungsartEnum
    Private _IsMbGebühr As Boolean
    Private _IsRvgGebuehr As Boolean
    Private _FaktorStreitwert As Decimal

    Private _isBestritteneForderungRelevant As Boolean
    Private _quoteBestritten As Quote
    Private _quoteUnbestritten As Quote

    Public Property Buchungsart() As Core.ZvTypes.BuchungsartEnum
        Get
            Return _Buchungsart
        End Get
        Set(ByVal Value As Core.ZvTypes.BuchungsartEnum)
            _Buchungsart = Value
        End Set
    End Property

    Public Property CheckMbAuslagen() As Boolean
        Get
            Return _CheckMbAuslagen
        End Get
        Set(ByVal Value As Boolean)
            _CheckMbAuslagen = Value
        End Set
    End Property

    Public Property Gebuehrenart() As Gebührenmanager.Gebührenart
        Get
            Return _Gebuehrenart
        End Get
        Set(ByVal Value As Gebührenmanager.Gebührenart)
            _Gebuehrenart = Value
        End Set
    End Property

    Public Property Berechnungsart() As Core.ZvTypes.BerechnungsartEnum
        Get
            Return _Berechnungsart
        End Get
        Set(ByVal Value As Core.ZvTypes.BerechnungsartEnum)
            _Berechnungsart = Value
        End Set
    End Property

    Public Property IsMbGebühr() As Boolean
        Get
            Return _IsMbGebühr
        End Get
        Set(ByVal Value As Boolean)
            _IsMbGebühr = Value
        End Set
    End Property

    Public Property IsRvgGebuehr() As Boolean
        Get
            Return _IsRvgGebuehr
        End Get
        Set(ByVal Value As Boolean)
            _IsRvgGebuehr = Value
        End Set
    End Property

	Public Property FaktorStreitwert() As Decimal
		Get
			Return _FaktorStreitwert
		End Get
		Set(ByVal Value As Decimal)
			_FaktorStreitwert = Value
		End Set
	End Property

	Public ReadOnly Property MindestQuote() As Decimal
        Get
            Return _MindestQuote
        End Get
    End Property
    Public ReadOnly Property MaximalQuote() As Decimal
        Get
            Return _MaximalQuote
        End Get
    End Property
    Public Enum StreitwertErmittlungEnum
        KeineVorgabe
        Hauptforderung
        HauptforderungOhneInkassokosten
        Gesamtforderung
    End Enum
    Public ReadOnly Property StreitwertErmittlung() As StreitwertErmittlungEnum
        Get
            Return _StreitwertErmittlung
        End Get
    End Property
    Public ReadOnly Property Verzinsbar() As Boolean
        Get
            Return _Verzinsbar
        End Get
    End Property


    Public Property IsBestritteneForderungRelevant As Boolean
        Get
            Return (_isBestritteneForderungRelevant)
        End Get
        Private Set(value As Boolean)
            _isBestritteneForderungRelevant = value
        End Set
    End Property

    Public Property QuoteBestritten As Quote
        Get
            Return (_quoteBestritten)
        End Get
        Private Set(value As Quote)
            _quoteBestritten = value
        End Set
    End Property

    Public Property QuoteUnbestritten As Quote
        Get
            Return (_quoteUnbestritten)
        End Get
        Private Set(value As Quote)
            _quoteUnbestritten = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to a single rate of 0.3, one client and Gesamtforderung as the dispute-value mode.
    ''' </summary>
    Public Sub New()
        Me.New(0.3D, 1, StreitwertErmittlungEnum.Gesamtforderung)
    End Sub
    Public Sub New(ByVal einzelQuote As Decimal)
        Me.New(einzelQuote, 1, StreitwertErmittlungEnum.Gesamtforderung)
    End Sub
    Public Sub New(ByVal einzelQuote As Decimal, ByVal se As StreitwertErmittlungEnum)
        Me.New(einzelQuote, 1, se)
    End Sub
    Public Sub New(ByVal einzelQuote As Decimal, ByVal anzahlAuftraggeber As Integer)
        Me.New(einzelQuote, anzahlAuftraggeber, StreitwertErmittlungEnum.Gesamtforderung)
    End Sub
    Public Sub New(ByVal einzelQuote As Decimal, ByVal anzahlAuftraggeber As Integer, ByVal minQuote As Decimal, ByVal maxQuote As Decimal, ByVal se As StreitwertErmittlungEnum)
        Me.New(einzelQuote, anzahlAuftraggeber, se)
        ' The given limits are shifted by the client increase of the base rate. For example, a
        ' single rate of 1.3 with 2 clients and limits 0.5 to 2.5 give a rate of 1.6 and a range
        ' of 0.8 to 2.8.
        _MindestQuote = minQuote + Gebührenerhöhung
        _MaximalQuote = maxQuote + Gebührenerhöhung
    End Sub
    Public Sub New(ByVal einzelQuote As Decimal, ByVal anzahlAuftraggeber As Integer, ByVal minQuote As Decimal, ByVal maxQuote As Decimal, ByVal se As StreitwertErmittlungEnum, ByVal verzinsbar As Boolean)
        Me.New(einzelQuote, anzahlAuftraggeber, minQuote, maxQuote, se)
        _Verzinsbar = verzinsbar
    End Sub
    Public Sub New(ByVal einzelQuote As Decimal, ByVal anzahlAuftraggeber As Integer, ByVal se As StreitwertErmittlungEnum)
        Me.New(einzelQuote, anzahlAuftraggeber, se, False)
    End Sub
    Public Sub New(ByVal einzelQuote As Decimal, ByVal anzahlAuftraggeber As Integer, ByVal se As StreitwertErmittlungEnum, ByVal verzinsbar As Boolean)
        MyBase.New(einzelQuote, anzahlAuftraggeber)
        ' The dispute-value factor starts at 1. With no limits given, the range is fixed at the
        ' adjusted rate itself.
        FaktorStreitwert = 1D
        _Verzinsbar = verzinsbar
        _MindestQuote = einzelQuote + Gebührenerhöhung
        _MaximalQuote = _MindestQuote
        _StreitwertErmittlung = se
    End Sub
    ''' <summary>
    ''' Both ranges are required. The relevance flag becomes True only here.
    ''' </summary>
    Public Sub SetInkassodienstleistung(quoteUnbestritten As Quote, quoteBestritten As Quote)
        If quoteBestritten Is Nothing Then
            Throw New ArgumentNullException("quoteBestritten")
        End If
        If quoteUnbestritten Is Nothing Then
            Throw New ArgumentNullException("quoteUnbestritten")
        End If

        Me.QuoteBestritten = quoteBestritten
        Me.QuoteUnbestritten = quoteUnbestritten
        IsBestritteneForderungRelevant = True
    End Sub

    ''' <summary>
    ''' Returns the label, so lists and combo boxes show the fee's name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Overrides Function ToString() As String
        Return Bezeichnung
    End Function

    ''' <summary>
    ''' Resets only the base fee fields. The UI metadata and ranges stay as they are.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
    End Sub
    ''' <summary>
    ''' Besides the base fee, only the dispute-value mode, the rate limits and the interest flag are
    ''' copied. The booking types, flags, factor and disputed/undisputed ranges keep the target's
    ''' values.
    ''' </summary>
    Public Sub Assign(ByVal g As UiGebühr)
        MyBase.Assign(g)
        _StreitwertErmittlung = g.StreitwertErmittlung
        _MindestQuote = g.MindestQuote
        _MaximalQuote = g.MaximalQuote
        _Verzinsbar = g.Verzinsbar
    End Sub
    Public Enum ErrorIndexEnum
        NoError
        BetragFehlt
        BezeichnungFehlt
        QuoteFehlt
    End Enum
    ''' <summary>
    ''' Checks run in the order amount, label, rate, and only the first failure is reported.
    ''' errorText is left unchanged when the fee is valid.
    ''' </summary>
    Public Function Validate(ByRef errorIndex As ErrorIndexEnum, ByRef errorText As String) As Boolean
        Dim betragFehlt As Boolean = (CDbl(Betrag) < 0.004999999999999)
        Dim bezeichnungFehlt As Boolean = String.IsNullOrEmpty(Bezeichnung)
        Dim quoteFehlt As Boolean = Quote = 0

        errorIndex = ErrorIndexEnum.NoError

        If betragFehlt Then
            errorText = "Gebührenbetrag fehlt"
            errorIndex = ErrorIndexEnum.BetragFehlt
        ElseIf bezeichnungFehlt Then
            errorText = "Gebührenbezeichnung fehlt"
            errorIndex = ErrorIndexEnum.BezeichnungFehlt
        ElseIf quoteFehlt Then
            errorText = "Quote fehlt"
            errorIndex = ErrorIndexEnum.QuoteFehlt
        End If

        Return (errorIndex = ErrorIndexEnum.NoError)
    End Function
End Class
End Namespace
