' Holds one row of a three-year comparison view. The row carries its type, name, formula text,
' account numbers and parent clsView, plus six decimal totals: the current period and the same
' period one and two years back, each as a period sum and as a year-to-date sum. Amounts are fed
' in one at a time through setValuePerDate, which sorts each one by its date into at most one
' period total and at most one year-to-date total. Calculate hands the row to the parent's
' CalculateSum, so the summing across rows lives in the parent.
Imports System.ComponentModel
Imports galvolin.fib.Fibu


Namespace BWA
    Public NotInheritable Class clsViewRowDreiJahr
        Implements IViewRow

        ''' <summary>
        ''' Stores the arguments unchanged. A ParamArray called with no accounts still yields an
        ''' empty array rather than Nothing, so AddAccount can read its Length on a freshly built
        ''' row. _sSB starts as an empty string, and the six totals start at zero.
        ''' </summary>
        Public Sub New(ByRef Parent As clsView, ByVal iIndex As Integer, ByVal eType As eRowType, ByVal sName As String, ByVal sFormula As String, ParamArray iAccounts As Integer())
            _Parent = Parent
            _iIndex = iIndex
            _eType = eType
            _sName = sName
            _sFormula = sFormula
            _iAccounts = iAccounts
            _sSB = String.Empty
        End Sub

        Private _eType As eRowType
        <Browsable(False)>
        Private Property eType As eRowType Implements IViewRow.eType
            Get
                Return _eType
            End Get
            Set(ByVal value As eRowType)
                _eType = value
            End Set
        End Property



        Private _iIndex As Integer
        <Browsable(False)>
        Private Property iIndex As Integer Implements IViewRow.iIndex
            Get
                Return _iIndex
            End Get
            Set(ByVal value As Integer)
                _iIndex = value
            End Set
        End Property
        Private _iFirstSumIndex As Integer
        <Browsable(False)>
        Public Property iFirstSumIndex As Integer Implements IViewRow.iFirstSumIndex
            Get
                Return _iFirstSumIndex
            End Get
            Set(ByVal value As Integer)
                _iFirstSumIndex = value
            End Set
        End Property
        Private _sName As String
        ''' <summary>
        ''' The vbCrLf splits the column header over two lines. Besides the six totals, this is the
        ''' only member without Browsable(False), so it is the only other one shown as a column.
        ''' </summary>
        <DisplayName("DREI-JAHRES-" & vbCrLf & "VERGLEICH")>
        Public Property sName As String Implements IViewRow.sName
            Get
                Return _sName
            End Get
            Set(ByVal value As String)
                _sName = value
            End Set
        End Property

        Private _iAccounts As Integer()
        <Browsable(False)>
        Private Property iAccounts As Integer() Implements IViewRow.iAccounts
            Get
                Return _iAccounts
            End Get
            Set(ByVal value As Integer())
                _iAccounts = value
            End Set
        End Property

        Private _sFormula As String
        <Browsable(False)>
        Private Property sFormula As String Implements IViewRow.sFormula
            Get
                Return _sFormula
            End Get
            Set(ByVal value As String)
                _sFormula = value
            End Set
        End Property

        Private _Parent As clsView
        <Browsable(False)>
        Private Property Parent As clsView Implements IViewRow.Parent
            Get
                Return _Parent
            End Get
            Set(ByVal value As clsView)
                _Parent = value
            End Set
        End Property

        ''' <summary>
        ''' The six totals are changed only by direct assignment or by setValuePerDate, and nothing
        ''' here resets them, so feeding the same amounts twice doubles them.
        ''' </summary>
        Private _dCurrentYear As Decimal = 0
        <MyDisplayName("????-0")>
        Public Property dCurrentYear As Decimal
            Get
                Return _dCurrentYear
            End Get
            Set(ByVal value As Decimal)
                _dCurrentYear = value
            End Set
        End Property

        Private _dPreviousYear As Decimal = 0
        <MyDisplayName("????-1")>
        Public Property dPreviousYear As Decimal
            Get
                Return _dPreviousYear
            End Get
            Set(ByVal value As Decimal)
                _dPreviousYear = value
            End Set
        End Property

        Private _dTwoYearsAgo As Decimal = 0
        <MyDisplayName("????-2")>
        Public Property dTwoYearsAgo As Decimal
            Get
                Return _dTwoYearsAgo
            End Get
            Set(ByVal value As Decimal)
                _dTwoYearsAgo = value
            End Set
        End Property

        Private _dCumulativeCurrentYear As Decimal = 0
        <MyDisplayName("????-0")>
        Public Property dCumulativeCurrentYear As Decimal
            Get
                Return _dCumulativeCurrentYear
            End Get
            Set(ByVal value As Decimal)
                _dCumulativeCurrentYear = value
            End Set
        End Property

        Private _dCumulativePreviousYear As Decimal = 0
        <MyDisplayName("????-1")>
        Public Property dCumulativePreviousYear As Decimal
            Get
                Return _dCumulativePreviousYear
            End Get
            Set(ByVal value As Decimal)
                _dCumulativePreviousYear = value
            End Set
        End Property

        Private _dCumulativeTwoYearsAgo As Decimal = 0
        <MyDisplayName("????-2")>
        Public Property dCumulativeTwoYearsAgo As Decimal
            Get
                Return _dCumulativeTwoYearsAgo
            End Get
            Set(ByVal value As Decimal)
                _dCumulativeTwoYearsAgo = value
            End Set
        End Property

        ''' <summary>
        ''' The summing for this row happens in the parent's CalculateSum, which receives this row
        ''' itself.
        ''' </summary>
        Public Sub Calculate() Implements IViewRow.Calculate
            _Parent.CalculateSum(Me)
        End Sub

        ''' <summary>
        ''' The setter adds value to totals chosen by dtCheck and keeps no record of the assigned
        ''' value itself. iMonat matters only when it is above zero: then the earlier-year windows
        ''' stretch to the end of bis's month.
        ''' </summary>
        Public WriteOnly Property setValuePerDate(ByVal dtCheck As Date, ByVal dtRange As clsFilterItem(Of Date), ByVal iMonat As Integer) As Decimal Implements IViewRow.setValuePerDate
            Set(value As Decimal)
                ' Year-to-date windows open on 1 January of von's year, whatever von's own month
                ' and day are.
                Dim dtBeginOfYear As New Date(dtRange.von.Year, 1, 1)

                ' currentYear
                If (dtCheck >= dtRange.von And dtCheck <= dtRange.bis) Then
                    ' Dates from von to bis inclusive count for the current period. Because of the
                    ' ElseIf chain, a date lands in at most one period total, and a date outside
                    ' all three windows is dropped.
                    _dCurrentYear += value
                ElseIf (dtCheck >= dtRange.von.AddYears(-1) And (dtCheck <= dtRange.bis.AddYears(-1) OrElse (iMonat > 0 AndAlso dtCheck <= New Date(dtRange.bis.Year - 1, dtRange.bis.Month, Date.DaysInMonth(dtRange.bis.Year - 1, dtRange.bis.Month))))) Then      ' previousYear
                    ' The previous-year window is von to bis shifted back one year. With iMonat
                    ' above zero, the upper end also reaches the last day of bis's month in that
                    ' year. Example: for a range from the 1st to the 15th of March of year Y, the
                    ' shifted end is 15 March of Y-1, but with iMonat set, dates up to 31 March of
                    ' Y-1 still count.
                    _dPreviousYear += value
                ElseIf (dtCheck >= dtRange.von.AddYears(-2) And (dtCheck <= dtRange.bis.AddYears(-2) OrElse (iMonat > 0 AndAlso dtCheck <= New Date(dtRange.bis.Year - 2, dtRange.bis.Month, Date.DaysInMonth(dtRange.bis.Year - 2, dtRange.bis.Month))))) Then     ' twoYearsAgo
                    ' This is the same test shifted by two years. Date.DaysInMonth for that year
                    ' supplies the month end, so a February end gives 28 or 29 according to the
                    ' year.
                    _dTwoYearsAgo += value
                End If

                If (dtCheck >= dtBeginOfYear And dtCheck <= dtRange.bis) Then
                    ' This second chain is independent of the first, so one amount can also land
                    ' in one cumulative total. The windows run from 1 January to bis in each of
                    ' the three years, with the same iMonat month-end stretch for the two earlier
                    ' years.
                    _dCumulativeCurrentYear += value
                ElseIf (dtCheck >= dtBeginOfYear.AddYears(-1) And (dtCheck <= dtRange.bis.AddYears(-1) OrElse (iMonat > 0 AndAlso dtCheck <= New Date(dtRange.bis.Year - 1, dtRange.bis.Month, Date.DaysInMonth(dtRange.bis.Year - 1, dtRange.bis.Month))))) Then      ' previousYear
                    _dCumulativePreviousYear += value
                ElseIf (dtCheck >= dtBeginOfYear.AddYears(-2) And (dtCheck <= dtRange.bis.AddYears(-2) OrElse (iMonat > 0 AndAlso dtCheck <= New Date(dtRange.bis.Year - 2, dtRange.bis.Month, Date.DaysInMonth(dtRange.bis.Year - 2, dtRange.bis.Month))))) Then     ' twoYearsAgo
                    _dCumulativeTwoYearsAgo += value
                End If
            End Set
        End Property

        Public Sub AddAccount(ByVal iAccount As Integer) Implements IViewRow.AddAccount
            ' Grows the array by one slot and appends the new account. Each call copies the whole
            ' array, and duplicates are not checked, so adding an account twice lists it twice.
            Array.Resize(_iAccounts, _iAccounts.Length + 1)
            _iAccounts(_iAccounts.Length - 1) = iAccount
        End Sub

        Private _bPercent As Boolean
        <Browsable(False)>
        Public Property bPercent As Boolean Implements IViewRow.bPercent
            Get
                Return _bPercent
            End Get
            Set(value As Boolean)
                _bPercent = value
            End Set
        End Property

        Private _lRef As Integer
        <Browsable(False)>
        Public Property lRef As Integer Implements IViewRow.lRef
            Get
                Return _lRef
            End Get
            Set(value As Integer)
                _lRef = value
            End Set
        End Property

        Private _sSB As String
        <Browsable(False)>
        Public Property sSB As String Implements IViewRow.sSB
            Get
                Return _sSB
            End Get
            Set(value As String)
                _sSB = value
            End Set
        End Property

        Private _yAE As Byte
        <Browsable(False)>
        Public Property yAE As Byte Implements IViewRow.yAE
            Get
                Return _yAE
            End Get
            Set(value As Byte)
                _yAE = value
            End Set
        End Property

        Private _yVS As Byte
        <Browsable(False)>
        Public Property yVS As Byte Implements IViewRow.yVS
            Get
                Return _yVS
            End Get
            Set(value As Byte)
                _yVS = value
            End Set
        End Property
    End Class
End Namespace
