' Holds one line of the previous-year comparison view. Each booking passed to setValuePerDate is
' sorted into a current-year or a previous-year bucket, once for the selected period and once for
' the year to date. Calculate then has the parent clsView compute this row and derives the
' absolute and percentage change for both the period and the cumulative figures. Calculate only
' reads the accumulated fields, so all bookings must be set before it runs.
Imports galvolin.fib.Fibu

Namespace BWA
''' <summary>
''' Interface properties declared Private stay reachable through IViewRow; with Browsable(False)
''' they stay out of the displayed columns. DisplayName supplies the column headers.
''' </summary>
Public NotInheritable Class clsViewRowVorjahr
    Implements IViewRow

    Private _eType As eRowType
    Private _iIndex As Integer
    Private _iFirstSumIndex As Integer
    Private _sName As String
    Private _iAccounts() As Integer
    Private _sFormula As String
    Private _Parent As clsView
    ''' <summary>
    ''' Period amounts: the selected range, and the same range moved back one year.
    ''' </summary>
    Private _dFinancialYear As Decimal = 0
    Private _dPreviousYear As Decimal = 0
    Private _dAbsolute As Decimal = 0
    Private _fPercent As Single = 0
    ''' <summary>
    ''' Year-to-date counterparts, starting on 1 January of the range's start year and of the year
    ''' before.
    ''' </summary>
    Private _dCumulativeFinancialYear As Decimal = 0
    Private _dCumulativePreviousYear As Decimal = 0
    Private _dCumulativeAbsolute As Decimal = 0
    Private _fCumulativePercent As Single = 0
    ''' <summary>
    ''' No constructor parameter sets this, so it stays False unless assigned through the property.
    ''' </summary>
    Private _bPercent As Boolean
    Private _lRef As Integer
    Private _sSB As String
    Private _yAE As Byte
    Private _yVS As Byte

    Public Sub New(ByRef Parent As clsView, _
                   ByVal iIndex As Integer, _
                   ByVal eType As eRowType, _
                   ByVal sName As String, _
                   ByVal sFormula As String, _
                   ByVal ParamArray iAccounts() As Integer)

        Me._Parent = Parent
        Me._iIndex = iIndex
        Me._eType = eType
        Me._sName = sName
        Me._sFormula = sFormula
        Me._iAccounts = iAccounts
        Me._sSB = System.String.Empty

    End Sub

    <System.ComponentModel.Browsable(False)> _
    Private Property eType() As eRowType Implements IViewRow.eType
        Get
            Return Me._eType
        End Get
        Set(ByVal Value As eRowType)
            Me._eType = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Private Property iIndex() As Integer Implements IViewRow.iIndex
        Get
            Return Me._iIndex
        End Get
        Set(ByVal Value As Integer)
            Me._iIndex = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Private Property iFirstSumIndex() As Integer Implements IViewRow.iFirstSumIndex
        Get
            Return Me._iFirstSumIndex
        End Get
        Set(ByVal Value As Integer)
            Me._iFirstSumIndex = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("VORJAHRES-" & vbCrLf & "VERGLEICH")> _
    Public Property sName() As String Implements IViewRow.sName
        Get
            Return Me._sName
        End Get
        Set(ByVal Value As String)
            Me._sName = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Private Property iAccounts() As Integer() Implements IViewRow.iAccounts
        Get
            Return Me._iAccounts
        End Get
        Set(ByVal Value As Integer())
            Me._iAccounts = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Private Property sFormula() As String Implements IViewRow.sFormula
        Get
            Return Me._sFormula
        End Get
        Set(ByVal Value As String)
            Me._sFormula = Value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Private Property Parent() As clsView Implements IViewRow.Parent
        Get
            Return Me._Parent
        End Get
        Set(ByVal Value As clsView)
            Me._Parent = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Geschäftsjahr")> _
    Public Property dFinancialYear() As Decimal
        Get
            Return Me._dFinancialYear
        End Get
        Set(ByVal Value As Decimal)
            Me._dFinancialYear = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Vorjahr")> _
    Public Property dPreviousYear() As Decimal
        Get
            Return Me._dPreviousYear
        End Get
        Set(ByVal Value As Decimal)
            Me._dPreviousYear = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Absolut")> _
    Public Property dAbsolute() As Decimal
        Get
            Return Me._dAbsolute
        End Get
        Set(ByVal Value As Decimal)
            Me._dAbsolute = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Prozent")> _
    Public Property fPercent() As Single
        Get
            Return Me._fPercent
        End Get
        Set(ByVal Value As Single)
            Me._fPercent = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Geschäftsjahr")> _
    Public Property dCumulativeFinancialYear() As Decimal
        Get
            Return Me._dCumulativeFinancialYear
        End Get
        Set(ByVal Value As Decimal)
            Me._dCumulativeFinancialYear = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Vorjahr")> _
    Public Property dCumulativePreviousYear() As Decimal
        Get
            Return Me._dCumulativePreviousYear
        End Get
        Set(ByVal Value As Decimal)
            Me._dCumulativePreviousYear = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Absolut")> _
    Public Property dCumulativeAbsolute() As Decimal
        Get
            Return Me._dCumulativeAbsolute
        End Get
        Set(ByVal Value As Decimal)
            Me._dCumulativeAbsolute = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Prozent")> _
    Public Property fCumulativePercent() As Single
        Get
            Return Me._fCumulativePercent
        End Get
        Set(ByVal Value As Single)
            Me._fCumulativePercent = Value
        End Set
    End Property

    Public Sub Calculate() Implements IViewRow.Calculate

        Me._Parent.CalculateSum(Me)

        ' Absolute change is current minus previous. The percentage is 100*(current/previous - 1);
        ' for example, 120 against 100 gives +20 and 20 %, while 80 against 100 gives -20 %.
        Me._dAbsolute = Me._dFinancialYear - Me._dPreviousYear

        ' Without a previous-year amount, the percentage is not recomputed and keeps its prior
        ' value.
        If Me._dPreviousYear <> 0 Then
            Me._fPercent = CDec(100) * CDec(CDec(CDec(Me._dFinancialYear) / CDec(Me._dPreviousYear)) - 1)
        End If

        ' Same derivation for the year-to-date figures.
        Me._dCumulativeAbsolute = Me._dCumulativeFinancialYear - Me._dCumulativePreviousYear

        If Me._dCumulativePreviousYear <> 0 Then
            Me._fCumulativePercent = CDec(100) * CDec(CDec(CDec(Me._dCumulativeFinancialYear) / CDec(Me._dCumulativePreviousYear)) - 1)
        End If

    End Sub

    Public WriteOnly Property setValuePerDate(ByVal dtCheck As Date, _
                                              ByVal dtRange As clsFilterItem(Of Date), _
                                              ByVal iMonat As Integer) As Decimal Implements IViewRow.setValuePerDate
        Set(ByVal value As Decimal)

            ' Start of the current year-to-date window; the previous-year window begins one year
            ' earlier.
            Dim dtBeginOfYear As New Date(dtRange.von.Year, 1, 1)

            ' Bounds are inclusive. Because of the ElseIf, a booking counts as current year or
            ' previous year, never both. The previous-year window is the range moved back a year.
            ' When iMonat > 0, its end stretches to the last day of that month a year earlier; for
            ' example, a range ending 28 February moved back into a leap year also takes bookings
            ' of 29 February.
            If dtCheck >= dtRange.von And dtCheck <= dtRange.bis Then
                'Aktuelles Geschäftsjahr
                Me._dFinancialYear += value
            ElseIf dtCheck >= dtRange.von.AddYears(-1) And _
                   (dtCheck <= dtRange.bis.AddYears(-1) OrElse (iMonat > 0 AndAlso dtCheck <= New Date(dtRange.bis.Year - 1, dtRange.bis.Month, Date.DaysInMonth(dtRange.bis.Year - 1, dtRange.bis.Month)))) Then
                'Vorjahr
                Me._dPreviousYear += value
            End If

            'Kumulativ
            If dtCheck >= dtBeginOfYear And dtCheck <= dtRange.bis Then
                ' The cumulative buckets are checked independently of the period ones. Current
                ' year runs from 1 January to the range end. Otherwise, previous year runs from 1
                ' January a year earlier to the shifted end, or to the month end when iMonat > 0.
                Me._dCumulativeFinancialYear += value
            ElseIf dtCheck >= dtBeginOfYear.AddYears(-1) And _
                   (dtCheck <= dtRange.bis.AddYears(-1) OrElse (iMonat > 0 AndAlso dtCheck <= New Date(dtRange.bis.Year - 1, dtRange.bis.Month, Date.DaysInMonth(dtRange.bis.Year - 1, dtRange.bis.Month)))) Then
                Me._dCumulativePreviousYear += value
            End If

        End Set
    End Property


    ''' <summary>
    ''' Appends one account: ReDim Preserve keeps the old entries and the new one lands at the last
    ''' index, so two accounts become three.
    ''' </summary>
    Public Sub AddAccount(ByVal iAccount As Integer) Implements IViewRow.AddAccount

        ReDim Preserve Me._iAccounts(Me._iAccounts.Length)

        Me._iAccounts(Me._iAccounts.Length - 1) = iAccount

    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public Property bPercent() As Boolean Implements IViewRow.bPercent
        Get
            Return Me._bPercent
        End Get
        Set(ByVal Value As Boolean)
            Me._bPercent = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property lRef() As Integer Implements IViewRow.lRef
        Get
            Return Me._lRef
        End Get
        Set(ByVal Value As Integer)
            Me._lRef = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property sSB() As String Implements IViewRow.sSB
        Get
            Return Me._sSB
        End Get
        Set(ByVal Value As String)
            Me._sSB = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property yAE() As Byte Implements IViewRow.yAE
        Get
            Return Me._yAE
        End Get
        Set(ByVal Value As Byte)
            Me._yAE = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property yVS() As Byte Implements IViewRow.yVS
        Get
            Return Me._yVS
        End Get
        Set(ByVal Value As Byte)
            Me._yVS = Value
        End Set
    End Property
End Class
End Namespace
