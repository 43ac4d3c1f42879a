' Represents one row of an income/expense report view, holding its name, formula, account numbers
' and two amounts: one for the selected date range and one for the year to date. Dated amounts
' reach a row through setValuePerDate. Calculate first has the parent view compute this row's sum.
' If the row is flagged as a percent base, Calculate then recalculates later sum and computed rows
' and writes every row's share of this row's amount into one of three percentage columns. Which
' column is used depends on the row's position among the percent-flagged rows of the parent.
Namespace BWA

    Public NotInheritable Class clsViewRowEA
        Implements IViewRow

        ''' <summary>
        ''' Stores the arguments as given, with no validation; the ParamArray array becomes the
        ''' row's account list directly, and sSB starts empty rather than Nothing.
        ''' </summary>
        Public Sub New(ByRef Parent As clsView, iIndex As Integer, eType As eRowType, sName As String, sFormula As String, bPercent As Boolean, ParamArray iAccounts As Integer())
            Me._Parent = Parent
            Me._iIndex = iIndex
            Me._eType = eType
            Me._sName = sName
            Me._sFormula = sFormula
            Me._bPercent = bPercent
            Me._iAccounts = iAccounts
            Me._sSB = String.Empty
        End Sub

        Private _eType As eRowType
        <ComponentModel.Browsable(False)>
        Private Property eType As eRowType Implements IViewRow.eType
            Get
                Return Me._eType
            End Get
            Set(value As eRowType)
                Me._eType = value
            End Set
        End Property
        Private _iIndex As Integer
        <ComponentModel.Browsable(False)>
        Private Property iIndex As Integer Implements IViewRow.iIndex
            Get
                Return Me._iIndex
            End Get
            Set(value As Integer)
                Me._iIndex = value
            End Set
        End Property
        Private _iFirstSumIndex As Integer
        <ComponentModel.Browsable(False)>
        Public Property iFirstSumIndex As Integer Implements IViewRow.iFirstSumIndex
            Get
                Return Me._iFirstSumIndex
            End Get
            Set(value As Integer)
                Me._iFirstSumIndex = value
            End Set
        End Property
        Private _sName As String
        <ComponentModel.DisplayName("Einnahmen-" & vbCrLf & "Ausgaben-BWA")>
        Public Property sName As String Implements IViewRow.sName
            Get
                Return Me._sName
            End Get
            Set(value As String)
                Me._sName = value
            End Set
        End Property
        Private _iAccounts() As Integer
        <ComponentModel.Browsable(False)>
        Private Property iAccounts As Int32() Implements IViewRow.iAccounts
            Get
                Return Me._iAccounts
            End Get
            Set(value As Int32())
                Me._iAccounts = value
            End Set
        End Property
        Private _sFormula As String
        <ComponentModel.Browsable(False)>
        Private Property sFormula As String Implements IViewRow.sFormula
            Get
                Return Me._sFormula
            End Get
            Set(value As String)
                Me._sFormula = value
            End Set
        End Property
        Private _Parent As clsView
        <ComponentModel.Browsable(False)>
        Private Property Parent As clsView Implements IViewRow.Parent
            Get
                Return Me._Parent
            End Get
            Set(value As clsView)
                Me._Parent = value
            End Set
        End Property

        ''' <summary>
        ''' Stays Nothing until setValuePerDate or a caller assigns it, so an untouched row shows an
        ''' empty cell rather than zero.
        ''' </summary>
        Private _dValue As Decimal? = Nothing
        <ComponentModel.DisplayName("Betrag €")>
        Public Property dValue As Decimal?
            Get
                Return Me._dValue
            End Get
            Set(value As Decimal?)
                Me._dValue = value
            End Set
        End Property

        Private _fOverallPerformance As Single? = Nothing
        <ComponentModel.DisplayName("% Gesamterlöse")>
        Public Property fOverallPerformance As Single?
            Get
                Return Me._fOverallPerformance
            End Get
            Set(value As Single?)
                Me._fOverallPerformance = value
            End Set
        End Property
        Private _fOverallCosts As Single? = Nothing
        <ComponentModel.DisplayName("% Gesamtkosten")>
        Public Property fOverallCosts As Single?
            Get
                Return Me._fOverallCosts
            End Get
            Set(value As Single?)
                Me._fOverallCosts = value
            End Set
        End Property
        Private _fManpowerCosts As Single? = Nothing
        <ComponentModel.DisplayName("% Betr.-Einnahmen")>
        Public Property fManpowerCosts As Single?
            Get
                Return Me._fManpowerCosts
            End Get
            Set(value As Single?)
                Me._fManpowerCosts = value
            End Set
        End Property

        ''' <summary>
        ''' Covers 1 January of the range's start year through the range end; it carries the same
        ''' display header as dValue.
        ''' </summary>
        Private _dCumulativeValue As Decimal? = Nothing
        <ComponentModel.DisplayName("Betrag €")>
        Public Property dCumulativeValue As Decimal?
            Get
                Return Me._dCumulativeValue
            End Get
            Set(value As Decimal?)
                Me._dCumulativeValue = value
            End Set
        End Property

        Private _fCumulativeOverallPerformance As Single? = Nothing
        <ComponentModel.DisplayName("% Gesamterlöse")>
        Public Property fCumulativeOverallPerformance As Single?
            Get
                Return Me._fCumulativeOverallPerformance
            End Get
            Set(value As Single?)
                Me._fCumulativeOverallPerformance = value
            End Set
        End Property
        Private _fCumulativeOverallCosts As Single? = Nothing
        <ComponentModel.DisplayName("% Gesamtkosten")>
        Public Property fCumulativeOverallCosts As Single?
            Get
                Return Me._fCumulativeOverallCosts
            End Get
            Set(value As Single?)
                Me._fCumulativeOverallCosts = value
            End Set
        End Property
        Private _fCumulativeManpowerCosts As Single? = Nothing
        <ComponentModel.DisplayName("% Betr.-Einnahmen")>
        Public Property fCumulativeManpowerCosts As Single?
            Get
                Return Me._fCumulativeManpowerCosts
            End Get
            Set(value As Single?)
                Me._fCumulativeManpowerCosts = value
            End Set
        End Property

        ''' <summary>
        ''' Must run after the amounts are loaded. A percent row's own dValue must be final before
        ''' it is used as the divisor, which is why CalculateSum runs first.
        ''' </summary>
        Public Sub Calculate() Implements IViewRow.Calculate
            Dim tVR As clsViewRowEA
            Dim iI As Integer

            Me._Parent.CalculateSum(Me)

            If Me._bPercent = True Then
                For Each tVR In Me._Parent
                    ' Later sum and computed rows are recalculated here, before their percentage
                    ' is taken, so each quotient uses a current amount; rows at or before this
                    ' index are not recomputed.
                    If tVR.iIndex > Me._iIndex AndAlso (tVR.eType = eRowType.rtSumme OrElse tVR.eType = eRowType.rtBerech) Then
                        tVR.Calculate()
                    End If

                    ' A Nothing amount makes this comparison Nothing, which If treats as False, so
                    ' both an empty and a zero base skip the division.
                    If Me._dValue <> 0 Then
                        iI = Me.RowIndexToPercentColIndex(Me._iIndex)
                        ' Example: if this row is the second percent-flagged row, iI is 2, and a
                        ' row worth 250 against a base of 1000 gets fManpowerCosts 25; any result
                        ' other than 1 to 3 writes nothing.
                        Select Case iI
                            Case 1
                                tVR.fOverallPerformance = CSng((tVR.dValue * 100) / Me._dValue)
                            Case 2
                                tVR.fManpowerCosts = CSng((tVR.dValue * 100) / Me._dValue)
                            Case 3
                                tVR.fOverallCosts = CSng((tVR.dValue * 100) / Me._dValue)

                        End Select
                    End If
                Next
                ' Second pass does the same for year-to-date amounts; rows are not recalculated
                ' again here.
                For Each tVR In Me._Parent
                    If Me._dCumulativeValue <> 0 Then
                        Select Case Me.RowIndexToPercentColIndex(Me._iIndex)
                            Case 1
                                tVR.fCumulativeOverallPerformance = CSng((tVR.dCumulativeValue * 100) / Me._dCumulativeValue)
                            Case 2
                                tVR.fCumulativeManpowerCosts = CSng((tVR.dCumulativeValue * 100) / Me._dCumulativeValue)
                            Case 3
                                tVR.fCumulativeOverallCosts = CSng((tVR.dCumulativeValue * 100) / Me._dCumulativeValue)
                        End Select
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns the 1-based position of the given index among the parent's percent-flagged rows,
        ''' in enumeration order. Example: with percent rows at indexes 3, 10 and 25, index 10 gives
        ''' 2. If no match is found, the loop ends and the count of percent rows is returned.
        ''' </summary>
        Private Function RowIndexToPercentColIndex(iIndex As Integer) As Integer
            Dim tVR As IViewRow
            Dim iI As Integer

            iI = 0
            For Each tVR In Me._Parent.Where(Function(x) x.bPercent = True)
                iI = iI + 1
                If tVR.iIndex = iIndex Then
                    Exit For
                End If
            Next

            Return iI
        End Function

        ''' <summary>
        ''' Adds one posted amount dated dtCheck to the period total and the year-to-date total,
        ''' each only when the date falls inside its own window.
        ''' </summary>
        WriteOnly Property setValuePerDate(dtCheck As Date, dtRange As fib.Fibu.clsFilterItem(Of Date), iMonat As Integer) As Decimal Implements IViewRow.setValuePerDate
            Set(value As Decimal)
                Dim dtYear As Date

                dtYear = New Date(dtRange.von.Year, 1, 1)
                ' Both totals become 0 on the first posting offered, even one outside every
                ' window, so a row that received postings shows 0 rather than empty.
                If Me._dValue Is Nothing Then
                    Me._dValue = 0
                End If
                ' Both bounds are inclusive. Example: with a range of 1 to 30 April, a 15 March
                ' posting skips this total but is added to the cumulative one below.
                If dtCheck >= dtRange.von And dtCheck <= dtRange.bis Then
                    Me._dValue += value
                End If
                If Me._dCumulativeValue Is Nothing Then
                    Me._dCumulativeValue = 0
                End If
                If dtCheck >= dtYear And dtCheck <= dtRange.bis Then
                    Me._dCumulativeValue += value
                End If
            End Set
        End Property

        Public Sub AddAccount(iAccount As Integer) Implements IViewRow.AddAccount
            ' Using the old length as the new upper bound grows the array by exactly one slot.
            ' Example: three accounts become four, with the new one at index 3; an empty
            ' ParamArray array grows to one element.
            ReDim Preserve Me._iAccounts(Me._iAccounts.Length)
            Me._iAccounts(Me._iAccounts.Length - 1) = iAccount
        End Sub

        ''' <summary>
        ''' Marks the row as a percentage base. Its order among flagged rows decides which of the
        ''' three percentage columns it fills.
        ''' </summary>
        Private _bPercent As Boolean
        <ComponentModel.Browsable(False)>
        Public Property bPercent As Boolean Implements IViewRow.bPercent
            Get
                Return Me._bPercent
            End Get
            Set(value As Boolean)
                Me._bPercent = value
            End Set
        End Property

        Private _lRef As Integer
        <ComponentModel.Browsable(False)>
        Public Property lRef As Integer Implements IViewRow.lRef
            Get
                Return Me._lRef
            End Get
            Set(value As Integer)
                Me._lRef = value
            End Set
        End Property

        ''' <summary>
        ''' Initialised to String.Empty by the constructor, so readers never see Nothing unless a
        ''' caller assigns it.
        ''' </summary>
        Private _sSB As String
        <ComponentModel.Browsable(False)>
        Property sSB As String Implements IViewRow.sSB
            Get
                Return Me._sSB
            End Get
            Set(value As String)
                Me._sSB = value
            End Set
        End Property

        Private _yAE As Byte
        <ComponentModel.Browsable(False)>
        Public Property yAE As Byte Implements IViewRow.yAE
            Get
                Return Me._yAE
            End Get
            Set(value As Byte)
                Me._yAE = value
            End Set
        End Property
        Private _yVS As Byte
        <ComponentModel.Browsable(False)>
        Public Property yVS As Byte Implements IViewRow.yVS
            Get
                Return Me._yVS
            End Get
            Set(value As Byte)
                Me._yVS = value
            End Set
        End Property
    End Class

End Namespace
