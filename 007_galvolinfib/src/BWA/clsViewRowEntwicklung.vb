' Holds one row of a monthly development overview. The row carries its type, name, formula text,
' account numbers and parent clsView, plus twelve decimal month totals. Amounts enter through
' setValuePerDate, which adds each one to the month of its date when the date lies between 1
' January of the range's start year and the range end. The default indexed property reads the
' totals back by month number. Calculate passes the row to the parent's CalculateSum. Only the
' name and the twelve months lack Browsable(False), so only they appear as grid columns.
Imports System.ComponentModel
Imports galvolin.fib.Fibu


Namespace BWA
    Public NotInheritable Class clsViewRowEntwicklung
        Implements IViewRow

        ''' <summary>
        ''' Copies the arguments unchanged. An empty ParamArray gives an empty array, never Nothing,
        ''' so AddAccount's Length read works on a new row. All month totals start at zero, and _sSB
        ''' starts as an empty string.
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

        ''' <summary>
        ''' eType, iIndex, iFirstSumIndex, iAccounts, sFormula and Parent are implemented as
        ''' Private. They are reachable only through an IViewRow reference, not through a variable
        ''' of this class type.
        ''' </summary>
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
        Private Property iFirstSumIndex As Integer Implements IViewRow.iFirstSumIndex
            Get
                Return _iFirstSumIndex
            End Get
            Set(ByVal value As Integer)
                _iFirstSumIndex = value
            End Set
        End Property
        Private _sName As String
        ''' <summary>
        ''' The vbCrLf breaks the header of the row-name column into two lines.
        ''' </summary>
        <DisplayName("ENTWICKLUNGS-" & vbCrLf & "ÜBERSICHT")>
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
        ''' These are twelve month totals, January to December. Each is changed only by direct
        ''' assignment or by setValuePerDate, and nothing here resets them, so feeding the same data
        ''' twice doubles every month.
        ''' </summary>
        Private _dJan As Decimal = 0
        <DisplayName("Januar")>
        Public Property dJan As Decimal
            Get
                Return _dJan
            End Get
            Set(value As Decimal)
                _dJan = value
            End Set
        End Property

        Private _dFeb As Decimal = 0
        <DisplayName("Februar")>
        Public Property dFeb As Decimal
            Get
                Return _dFeb
            End Get
            Set(value As Decimal)
                _dFeb = value
            End Set
        End Property

        Private _dMar As Decimal = 0
        <DisplayName("März")>
        Public Property dMar As Decimal
            Get
                Return _dMar
            End Get
            Set(value As Decimal)
                _dMar = value
            End Set
        End Property

        Private _dApr As Decimal = 0
        <DisplayName("April")>
        Public Property dApr As Decimal
            Get
                Return _dApr
            End Get
            Set(value As Decimal)
                _dApr = value
            End Set
        End Property

        Private _dMay As Decimal = 0
        <DisplayName("Mai")>
        Public Property dMay As Decimal
            Get
                Return _dMay
            End Get
            Set(value As Decimal)
                _dMay = value
            End Set
        End Property

        Private _dJun As Decimal = 0
        <DisplayName("Juni")>
        Public Property dJun As Decimal
            Get
                Return _dJun
            End Get
            Set(value As Decimal)
                _dJun = value
            End Set
        End Property

        Private _dJul As Decimal = 0
        <DisplayName("Juli")>
        Public Property dJul As Decimal
            Get
                Return _dJul
            End Get
            Set(value As Decimal)
                _dJul = value
            End Set
        End Property

        Private _dAug As Decimal = 0
        <DisplayName("August")>
        Public Property dAug As Decimal
            Get
                Return _dAug
            End Get
            Set(value As Decimal)
                _dAug = value
            End Set
        End Property

        Private _dSep As Decimal = 0
        <DisplayName("September")>
        Public Property dSep As Decimal
            Get
                Return _dSep
            End Get
            Set(value As Decimal)
                _dSep = value
            End Set
        End Property

        Private _dOct As Decimal = 0
        <DisplayName("Oktober")>
        Public Property dOct As Decimal
            Get
                Return _dOct
            End Get
            Set(value As Decimal)
                _dOct = value
            End Set
        End Property

        Private _dNov As Decimal = 0
        <DisplayName("November")>
        Public Property dNov As Decimal
            Get
                Return _dNov
            End Get
            Set(value As Decimal)
                _dNov = value
            End Set
        End Property

        Private _dDec As Decimal = 0
        <DisplayName("Dezember")>
        Public Property dDec As Decimal
            Get
                Return _dDec
            End Get
            Set(value As Decimal)
                _dDec = value
            End Set
        End Property

        ''' <summary>
        ''' Reads a total by month number: row(3) returns the March total. Any number outside 1 to
        ''' 12, such as 0 or 13, yields 0 rather than raising an error. Browsable(False) keeps this
        ''' property out of the grid columns.
        ''' </summary>
        <Browsable(False)>
        Default Public ReadOnly Property dMonthValue(ByVal iMonth As Integer) As Decimal
            Get
                Select Case iMonth
                    Case 1
                        Return _dJan
                    Case 2
                        Return _dFeb
                    Case 3
                        Return _dMar
                    Case 4
                        Return _dApr
                    Case 5
                        Return _dMay
                    Case 6
                        Return _dJun
                    Case 7
                        Return _dJul
                    Case 8
                        Return _dAug
                    Case 9
                        Return _dSep
                    Case 10
                        Return _dOct
                    Case 11
                        Return _dNov
                    Case 12
                        Return _dDec
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        Public Sub Calculate() Implements IViewRow.Calculate
            ' The summing for this row happens in the parent's CalculateSum, which receives this
            ' row itself.
            _Parent.CalculateSum(Me)
        End Sub

        ''' <summary>
        ''' Adds value to one month total chosen from dtCheck, but only when dtCheck falls inside
        ''' the window below; otherwise the amount is ignored. The setter keeps no record of the
        ''' assigned value itself.
        ''' </summary>
        Public WriteOnly Property setValuePerDate(ByVal dtCheck As Date, ByVal dtRange As clsFilterItem(Of Date), ByVal iMonat As Integer) As Decimal Implements IViewRow.setValuePerDate
            Set(value As Decimal)
                ' The window opens on 1 January of von's year, regardless of von's month and day,
                ' and closes at bis inclusive. With von in mid-June, amounts from January to May
                ' of that year are still counted.
                Dim dtBeginOfYear As New Date(dtRange.von.Year, 1, 1)

                ' currentYear
                If (dtCheck >= dtBeginOfYear And dtCheck <= dtRange.bis) Then
                    ' The month is taken from dtCheck alone, without its year. If bis lies in the
                    ' following year, January amounts from both years go into the same _dJan
                    ' total. Every month 1 to 12 has a case, so any date inside the window is
                    ' counted somewhere.
                    Select Case dtCheck.Month
                        Case 1
                            _dJan += value
                        Case 2
                            _dFeb += value
                        Case 3
                            _dMar += value
                        Case 4
                            _dApr += value
                        Case 5
                            _dMay += value
                        Case 6
                            _dJun += value
                        Case 7
                            _dJul += value
                        Case 8
                            _dAug += value
                        Case 9
                            _dSep += value
                        Case 10
                            _dOct += value
                        Case 11
                            _dNov += value
                        Case 12
                            _dDec += value
                    End Select
                End If
            End Set
        End Property

        Public Sub AddAccount(ByVal iAccount As Integer) Implements IViewRow.AddAccount
            ' Grows the array by one slot and appends the new account. Each call copies the whole
            ' array, and duplicates are not checked.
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

        ''' <summary>
        ''' Set to String.Empty in the constructor, so a reader gets an empty string until something
        ''' else is assigned.
        ''' </summary>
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
