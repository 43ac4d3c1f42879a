' Holds one line of the short-term income statement view: the booking amount for the selected
' period and for the year to date, plus percentages of those amounts against up to three reference
' rows. Amounts come in one booking at a time through setValuePerDate, and Calculate is called
' afterwards. Calculate first has the parent clsView compute this row. If this row is a reference
' row, it then fills percentage columns on every row of the parent, recalculating later sum and
' calculated rows before reading them. That pass casts each row of the parent to this class, so
' the view must consist of rows of this class only.
Imports galvolin.fib.Fibu

Namespace BWA
''' <summary>
''' Some interface properties are declared Private: they stay reachable through IViewRow but are not
''' public members, so with Browsable(False) they stay out of the displayed columns. DisplayName
''' texts split by vbCrLf give two-line column headers.
''' </summary>
Public NotInheritable Class clsViewRowKurzfrist
    Implements IViewRow


    Private _eType As eRowType
    Private _iIndex As Integer
    Private _iFirstSumIndex As Integer
    Private _sName As String
    Private _iAccounts() As Integer
    Private _sFormula As String
    Private _Parent As clsView
    ''' <summary>
    ''' Period amount: bookings dated inside the selected range. When this row is a reference row,
    ''' it is also the divisor for the period percentages.
    ''' </summary>
    Private _dValue As Decimal = 0
    Private _fOverallPerformance As Single = 0
    Private _fOverallCosts As Single = 0
    Private _fManpowerCosts As Single = 0
    ''' <summary>
    ''' Year-to-date amount, from 1 January of the range's start year to the range end. It is the
    ''' divisor for the cumulative percentages.
    ''' </summary>
    Private _dCumulativeValue As Decimal = 0
    Private _fCumulativeOverallPerformance As Single = 0
    Private _fCumulativeOverallCosts As Single = 0
    Private _fCumulativeManpowerCosts As Single = 0
    ''' <summary>
    ''' Marks a percentage reference row. The position of such rows in the parent decides which
    ''' percent column each one fills.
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
                   ByVal bPercent As Boolean, _
                   ByVal ParamArray iAccounts() As Integer)

        Me._Parent = Parent
        Me._iIndex = iIndex
        Me._eType = eType
        Me._sName = sName
        Me._sFormula = sFormula
        Me._bPercent = bPercent
        ' A ParamArray called with no accounts yields an empty array, which AddAccount can still
        ' grow.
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

    <System.ComponentModel.DisplayName("KURZFRISTIGE " & vbCrLf & "ERFOLGSRECHNUNG")> _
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


    <System.ComponentModel.DisplayName("Betrag €")> _
    Public Property dValue() As Decimal
        Get
            Return Me._dValue
        End Get
        Set(ByVal Value As Decimal)
            Me._dValue = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("% Gesamt-" & vbCrLf & "leistung")> _
    Public Property fOverallPerformance() As Single
        Get
            Return Me._fOverallPerformance
        End Get
        Set(ByVal Value As Single)
            Me._fOverallPerformance = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("% Gesamt-" & vbCrLf & "kosten")> _
    Public Property fOverallCosts() As Single
        Get
            Return Me._fOverallCosts
        End Get
        Set(ByVal Value As Single)
            Me._fOverallCosts = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("% Personal-" & vbCrLf & "kosten")> _
    Public Property fManpowerCosts() As Single
        Get
            Return Me._fManpowerCosts
        End Get
        Set(ByVal Value As Single)
            Me._fManpowerCosts = Value
        End Set
    End Property


    <System.ComponentModel.DisplayName("Betrag €")> _
    Public Property dCumulativeValue() As Decimal
        Get
            Return Me._dCumulativeValue
        End Get
        Set(ByVal Value As Decimal)
            Me._dCumulativeValue = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("% Gesamt-" & vbCrLf & "leistung")> _
    Public Property fCumulativeOverallPerformance() As Single
        Get
            Return Me._fCumulativeOverallPerformance
        End Get
        Set(ByVal Value As Single)
            Me._fCumulativeOverallPerformance = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("% Gesamt-" & vbCrLf & "kosten")> _
    Public Property fCumulativeOverallCosts() As Single
        Get
            Return Me._fCumulativeOverallCosts
        End Get
        Set(ByVal Value As Single)
            Me._fCumulativeOverallCosts = Value
        End Set
    End Property

    <System.ComponentModel.DisplayName("% Personal-" & vbCrLf & "kosten")> _
    Public Property fCumulativeManpowerCosts() As Single
        Get
            Return Me._fCumulativeManpowerCosts
        End Get
        Set(ByVal Value As Single)
            Me._fCumulativeManpowerCosts = Value
        End Set
    End Property


    Public Sub Calculate() Implements IViewRow.Calculate

        ' The parent computes this row first; this row's amounts are read as divisors only after
        ' that call.
        Me._Parent.CalculateSum(Me)

        If Me._bPercent Then

            Dim Row As clsViewRowKurzfrist

            ' Every row of the view takes part, including this one, which gets 100 when its amount
            ' is non-zero.
            For Each Row In Me._Parent

                ' Sum and calculated rows below this one are recalculated before their dValue is
                ' read, so the percentage uses their fresh result. A recalculated row that is
                ' itself a reference row runs its own percentage pass recursively.
                If Row.iIndex > Me._iIndex Then
                    If Row.eType = eRowType.rtSumme OrElse Row.eType = eRowType.rtBerech Then
                        Row.Calculate()
                    End If
                End If

                ' A zero reference amount skips the division, and the percent columns keep
                ' whatever they held.
                If Me._dValue <> 0 Then

                    ' This row's rank among the reference rows picks the column. For example, the
                    ' second reference row with a value of 400000 sets fOverallCosts of a row
                    ' holding 100000 to 100000*100/400000 = 25.
                    Select Case RowIndexToPercentColIndex(Me._iIndex)
                        Case 1 'Gesamtleistung
                            Row.fOverallPerformance = CDec(Row.dValue * 100) / Me._dValue
                        Case 2 'Gesamtkosten
                            Row.fOverallCosts = CDec(Row.dValue * 100) / Me._dValue
                        Case 3 'Personalkosten
                            Row.fManpowerCosts = CDec(Row.dValue * 100) / Me._dValue
                    End Select

                End If

            Next

            Dim SumRow As clsViewRowKurzfrist

            ' Same column choice, applied to the year-to-date amounts. No recalculation is needed
            ' here because the first loop already did it.
            For Each SumRow In Me._Parent
                If Me._dCumulativeValue <> 0 Then
                    Select Case RowIndexToPercentColIndex(Me._iIndex)
                        Case 1 'Gesamtleistung
                            SumRow.fCumulativeOverallPerformance = CDec(SumRow.dCumulativeValue * 100) / Me._dCumulativeValue
                        Case 2 'Gesamtkosten
                            SumRow.fCumulativeOverallCosts = CDec(SumRow.dCumulativeValue * 100) / Me._dCumulativeValue
                        Case 3 'Personalkosten
                            SumRow.fCumulativeManpowerCosts = CDec(SumRow.dCumulativeValue * 100) / Me._dCumulativeValue
                    End Select
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the row with index iIndex among the parent's reference rows,
    ''' in enumeration order; for example, reference rows with indexes 3, 10 and 25 map 10 to 2.
    ''' Without a match, the loop finishes with the count of all reference rows. If the enumeration
    ''' throws, a message box appears and the function yields 0, which matches no Case in Calculate.
    ''' </summary>
    Private Function RowIndexToPercentColIndex(ByVal iIndex As Integer) As Integer

        Try
            Dim Row As IViewRow
            Dim i As Integer = 0

            For Each Row In From x In Me._Parent Where x.bPercent
                i += 1
                If Row.iIndex = iIndex Then Exit For
            Next

            Return i
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "RowIndexToPercent")
        End Try

    End Function

    Public WriteOnly Property setValuePerDate(ByVal dtCheck As Date, _
                                              ByVal dtRange As clsFilterItem(Of Date), _
                                              ByVal iMonat As Integer) As Decimal Implements IViewRow.setValuePerDate
        Set(ByVal value As Decimal)

            ' The year to date starts on 1 January of the range's start year. A range covering
            ' April therefore adds April bookings to _dValue and January through April bookings to
            ' _dCumulativeValue.
            Dim dtBeginOfYear As New Date(dtRange.von.Year, 1, 1)

            ' Both bounds are inclusive, and the two checks are independent, so one booking can
            ' add to both sums.
            If dtCheck >= dtRange.von And dtCheck <= dtRange.bis Then
                Me._dValue += value 'Aktuelles Geschäftsjahr
            End If

            If dtCheck >= dtBeginOfYear And dtCheck <= dtRange.bis Then
                Me._dCumulativeValue += value
            End If

        End Set
    End Property


    ''' <summary>
    ''' Grows the account array by one and appends the new account. ReDim Preserve to upper bound
    ''' Length keeps the old entries, so three accounts become four with the new one at index 3.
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
