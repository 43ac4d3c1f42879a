' Models one row of a liquidity view. The row holds an amount for a selected date range, a
' year-to-date cumulative amount and percentage columns, and names its columns for a property
' grid. A row is built with its parent view, index, type, name, formula and account numbers.
' setValuePerDate adds booked amounts into the two totals, while Calculate hands the row back to
' the parent's CalculateSum. The same namespace holds a display-name attribute whose labels live
' in one shared instance, filled by index and looked up from a number at the end of the
' attribute's own name.
Option Strict On
Option Explicit On
Option Infer Off

Imports galvolin.fib.Fibu
Imports galvolin.fib.clsView

Imports System.ComponentModel

Imports talrevik.central.generic.enumerations


Namespace BWA

Public NotInheritable Class clsViewRowLiquid
    Implements IViewRow

#Region "| === Members === |"

    ''' <summary>
    ''' Set through the constructor and the interface properties; iFirstSumIndex is not set by the
    ''' constructor and stays 0 until it is assigned.
    ''' </summary>
    Private _eType As eRowType
    Private _iIndex As Integer
    Private _iFirstSumIndex As Integer
    Private _sName As String
    Private _iAccounts() As Integer
    Private _sFormula As String
    Private _Parent As clsView

    ''' <summary>
    ''' Nothing means the row has received no amount yet; setValuePerDate replaces Nothing with 0
    ''' before adding, so an untouched row stays empty in the grid.
    ''' </summary>
    Private _dValue As Decimal? = Nothing
    Private _fOverallPerformance As Single? = Nothing
    Private _fOverallCosts As Single? = Nothing
    Private _fManpowerCosts As Single? = Nothing

    ''' <summary>
    ''' Year-to-date counterparts of the period values above, filled by the same setValuePerDate
    ''' call.
    ''' </summary>
    Private _dCumulativeValue As Decimal? = Nothing
    Private _fCumulativeOverallPerformance As Single? = Nothing
    Private _fCumulativeOverallCosts As Single? = Nothing
    Private _fCumulativeManpowerCosts As Single? = Nothing

    Private _bPercent As Boolean

    'Kontakt & Ansprechpartner (Alte Froms)
    Private _lRef As Integer
    Private _sSB As String
    Private _yAE As Byte
    Private _yVS As Byte


#End Region

#Region "| === Constructor === |"

    ''' <summary>
    ''' Parent is stored as a reference only and is never reassigned here, so ByRef has no effect.
    ''' With no accounts passed, the ParamArray gives an empty array, which AddAccount can grow.
    ''' </summary>
    Public Sub New(ByRef Parent As clsView, iIndex As Integer, eType As eRowType, sName As String, sFormula As String, ParamArray iAccounts() As Integer)
        _Parent = Parent
        _iIndex = iIndex
        _eType = eType
        _sName = sName
        _sFormula = sFormula
        _iAccounts = iAccounts
        ' The other string fields start as Nothing; only _sSB gets an empty string.
        _sSB = String.Empty
    End Sub

#End Region

#Region "| === Properties / Functions === |"

    ''' <summary>
    ''' Declared Private but implementing the interface, so eType, iIndex, iAccounts, sFormula and
    ''' parent are reachable only through an IViewRow reference; Browsable(False) keeps them out of
    ''' the grid.
    ''' </summary>
    <Browsable(False)>
    Private Property eType As eRowType Implements IViewRow.eType
        Get
            Return _eType
        End Get
        Set(value As eRowType)
            _eType = value
        End Set
    End Property

    <Browsable(False)>
    Private Property iIndex As Integer Implements IViewRow.iIndex
        Get
            Return _iIndex
        End Get
        Set(value As Integer)
            _iIndex = value
        End Set
    End Property

    <Browsable(False)>
    Public Property iFirstSumIndex() As Integer Implements IViewRow.iFirstSumIndex
        Get
            Return _iFirstSumIndex
        End Get
        Set(ByVal value As Integer)
            _iFirstSumIndex = value
        End Set
    End Property

    <DisplayName("LIQUIDITÄTSBEITRAG")>
    Public Property sName() As String Implements IViewRow.sName
        Get
            Return _sName
        End Get
        Set(value As String)
            _sName = value
        End Set
    End Property

    <Browsable(False)>
    Private Property iAccounts As Integer() Implements IViewRow.iAccounts
        Get
            Return _iAccounts
        End Get
        Set(value As Integer())
            _iAccounts = value
        End Set
    End Property

    <Browsable(False)>
    Private Property sFormula As String Implements IViewRow.sFormula
        Get
            Return _sFormula
        End Get
        Set(value As String)
            _sFormula = value
        End Set
    End Property

    <Browsable(False)>
    Private Property parent As clsView Implements IViewRow.Parent
        Get
            Return _Parent
        End Get
        Set(value As clsView)
            _Parent = value
        End Set
    End Property

    ''' <summary>
    ''' The DisplayName labels become the grid column headers; the cumulative properties below reuse
    ''' the same four labels.
    ''' </summary>
    <DisplayName("Betrag €")>
    Public Property dValue() As Decimal?
        Get
            Return _dValue
        End Get
        Set(value As Decimal?)
            _dValue = value
        End Set
    End Property

    <DisplayName("% Gesamterlöse")>
    Public Property fOverallPerformance() As Single?
        Get
            Return _fOverallPerformance
        End Get
        Set(value As Single?)
            _fOverallPerformance = value
        End Set
    End Property

    <DisplayName("% Gesamtkosten")>
    Public Property fOverallCosts() As Single?
        Get
            Return _fOverallCosts
        End Get
        Set(value As Single?)
            _fOverallCosts = value
        End Set
    End Property

    <DisplayName("% Betr.-Einnahmen")>
    Public Property fManpowerCosts() As Single?
        Get
            Return _fManpowerCosts
        End Get
        Set(value As Single?)
            _fManpowerCosts = value
        End Set
    End Property

    'Summe Kumuliert (Summe)

    <DisplayName("Betrag €")>
    Public Property dCumulativeValue() As Decimal?
        Get
            Return _dCumulativeValue
        End Get
        Set(value As Decimal?)
            _dCumulativeValue = value
        End Set
    End Property

    <DisplayName("% Gesamterlöse")>
    Public Property fCumulativeOverallPerformance() As Single?
        Get
            Return _fCumulativeOverallPerformance
        End Get
        Set(value As Single?)
            _fCumulativeOverallPerformance = value
        End Set
    End Property

    <DisplayName("% Gesamtkosten")>
    Public Property fCumulativeOverallCosts() As Single?
        Get
            Return _fCumulativeOverallCosts
        End Get
        Set(value As Single?)
            _fCumulativeOverallCosts = value
        End Set
    End Property

    <DisplayName("% Betr.-Einnahmen")>
    Public Property fCumulativeManpowerCosts() As Single?
        Get
            Return _fCumulativeManpowerCosts
        End Get
        Set(value As Single?)
            _fCumulativeManpowerCosts = value
        End Set
    End Property

    Public Sub Calculate() Implements IViewRow.Calculate
        ' The row computes nothing itself; the result depends entirely on the parent view's
        ' CalculateSum.
        _Parent.CalculateSum(Me)
    End Sub

    Public WriteOnly Property setValuePerDate(ByVal dtCheck As Date, _
                                              ByVal dtRange As clsFilterItem(Of Date), ByVal iMonat As Integer) As Decimal Implements IViewRow.setValuePerDate
        Set(value As Decimal)

            ' The cumulative window runs from January 1 of the range's start year to the range
            ' end. For a range from March to May, a February booking adds only to the cumulative
            ' value, while an April booking adds to both.
            Dim dtCumulate As Date = New Date(dtRange.von.Year, 1, 1)

            ' Both totals become 0 on the first call even when the date lies outside both windows,
            ' so a row that was offered any booking shows 0 rather than nothing.
            If Not Me._dValue.HasValue Then _dValue = 0
            ' Both bounds are inclusive.
            If dtCheck >= dtRange.von And dtCheck <= dtRange.bis Then _dValue += value

            If Not Me._dCumulativeValue.HasValue Then _dCumulativeValue = 0
            If dtCheck >= dtCumulate And dtCheck <= dtRange.bis Then _dCumulativeValue += value

        End Set
    End Property

    Public Sub AddAccount(ByVal iAccount As Integer) Implements IViewRow.AddAccount
        ' The array grows by exactly one slot per call and the new account goes last; duplicates
        ' are not checked.
        Array.Resize(_iAccounts, _iAccounts.Length + 1)
        _iAccounts(_iAccounts.Length - 1) = iAccount
    End Sub


#Region "| === Kontakt & Ansprechpartner (Alte Froms) === |"

#Region "Kontakt & Ansprechpartner (Alte Froms) | - Fremd Keys - |"

    <Browsable(False)>
    Public Property bPercent() As Boolean Implements IViewRow.bPercent
        Get
            Return _bPercent
        End Get
        Set(value As Boolean)
            _bPercent = value
        End Set
    End Property

    <Browsable(False)>
    Public Property lRef() As Integer Implements IViewRow.lRef
        Get
            Return _lRef
        End Get
        Set(value As Integer)
            _lRef = value
        End Set
    End Property

    <Browsable(False)>
    Public Property sSB() As String Implements IViewRow.sSB
        Get
            Return _sSB
        End Get
        Set(value As String)
            _sSB = value
        End Set
    End Property

    <Browsable(False)>
    Public Property yAE() As Byte Implements IViewRow.yAE
        Get
            Return _yAE
        End Get
        Set(value As Byte)
            _yAE = value
        End Set
    End Property

    <Browsable(False)>
    Public Property yVS() As Byte Implements IViewRow.yVS
        Get
            Return _yVS
        End Get
        Set(value As Byte)
            _yVS = value
        End Set
    End Property

#End Region


#End Region

#End Region

End Class


''' <summary>
''' The shared _thisInstance lets labels set through any instance's indexer be read back by every
''' other instance.
''' </summary>
Public Class MyDisplayName
    Inherits DisplayNameAttribute

    ''' <summary>
    ''' Created on the first indexer assignment and kept for the lifetime of the application domain.
    ''' </summary>
    Private Shared _thisInstance As MyDisplayName

    Private _MyDisplayName As String = String.Empty
    ''' <summary>
    ''' Exactly three label slots, so only indexes 0 to 2 can be stored or read without an
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private _Values As String() = New String() {"????", "????", "????"}

    Public Sub New(ByVal value As String)
        MyBase.New()

        _MyDisplayName = value

    End Sub

    ''' <summary>
    ''' Besides filling the shared slot, the setter overwrites this instance's own name with the
    ''' label, which changes what its DisplayName then parses.
    ''' </summary>
    Default Public WriteOnly Property cdo(ByVal index As Integer) As String
        Set(value As String)
            If _thisInstance Is Nothing Then _thisInstance = New MyDisplayName(value)

            _MyDisplayName = value
            _thisInstance._Values(index) = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim i As Integer = 0
            ' Drops the first five characters and parses the rest as a slot index: a name such as
            ' "Label2" yields "2" and returns the shared slot 2. A name shorter than five
            ' characters makes Remove throw ArgumentOutOfRangeException.
            If Not _thisInstance Is Nothing AndAlso
                Int32.TryParse(_MyDisplayName.Remove(0, 5), i) Then Return _thisInstance._Values(i)

            ' Reached when no shared instance exists or the tail is not a number; the base
            ' attribute never received the constructor's value.
            Return MyBase.DisplayName
        End Get
    End Property


End Class
End Namespace
