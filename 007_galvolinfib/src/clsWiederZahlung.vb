' One recurring-payment entry for a grid: amount, label, booking text, VAT rate, ledger account
' and case worker. The bNeu, bGeaendert and bGeloescht flags track its edit state.
' iWiederkehrendeZahlungen reads and writes lists of these entries. The constructors set the
' initial flags, and the setters only store values.
Imports System.ComponentModel
Public Class clsWiederZahlung

#Region " Base "

    ''' <summary>
    ''' The fields start as String.Empty, so even the parameterless constructor leaves no string at
    ''' Nothing.
    ''' </summary>
    Private m_sBezeichnung As String = String.Empty
    Private m_cBetrag As Decimal
    Private m_sBuchungstext As String = String.Empty
    ''' <summary>
    ''' The VAT rate is kept as text, not as a number.
    ''' </summary>
    Private m_sMwStSatz As String = String.Empty
    Private m_sSachkonto As String = String.Empty
    Private m_sSB As String = String.Empty
    Private m_bGeaendert As Boolean
    Private m_bNeu As Boolean
    ''' <summary>
    ''' A single-space DisplayName gives this column a header that looks empty.
    ''' </summary>
    <DisplayName(" ")>
    Public Property sBezeichnung() As String
        Get
            Return m_sBezeichnung
        End Get
        Set(ByVal Value As String)
            m_sBezeichnung = Value
        End Set
    End Property
    <DisplayName("Betrag")>
    Public Property cBetrag() As Decimal
        Get
            Return m_cBetrag
        End Get
        Set(ByVal Value As Decimal)
            m_cBetrag = Value
        End Set
    End Property
    <DisplayName("Buchungstext")>
    Public Property sBuchungstext() As String
        Get
            Return m_sBuchungstext
        End Get
        Set(ByVal Value As String)
            m_sBuchungstext = Value
        End Set
    End Property
    <DisplayName("SB")>
    Public Property sSB() As String
        Get
            Return m_sSB
        End Get
        Set(ByVal Value As String)
            m_sSB = Value
        End Set
    End Property
    <DisplayName("Konto")>
    Public Property sSachkonto() As String
        Get
            Return m_sSachkonto
        End Get
        Set(ByVal Value As String)
            m_sSachkonto = Value
        End Set
    End Property
    <DisplayName("MwSt")>
    Public Property sMwStSatz() As String
        Get
            Return m_sMwStSatz
        End Get
        Set(ByVal Value As String)
            m_sMwStSatz = Value
        End Set
    End Property


    ''' <summary>
    ''' Browsable(False) keeps the three state flags out of bound grid columns.
    ''' </summary>
    <Browsable(False)>
    Public Property bGeaendert() As Boolean
        Get
            Return m_bGeaendert
        End Get
        Set(ByVal Value As Boolean)
            ' None of the value setters touch this flag, so marking an entry as changed is up to
            ' the caller.
            m_bGeaendert = Value
        End Set
    End Property
    <Browsable(False)>
    Public Property bNeu() As Boolean
        Get
            Return m_bNeu
        End Get
        Set(ByVal Value As Boolean)
            m_bNeu = Value
        End Set
    End Property
    <Browsable(False)>
    Public Property bGeloescht As Boolean = False
#End Region

    ''' <summary>
    ''' Resets every field and takes the new flag from the argument, with bGeaendert starting False.
    ''' </summary>
    Public Sub New(ByVal Neu As Boolean)
        m_cBetrag = 0
        m_sBezeichnung = String.Empty
        m_sBuchungstext = String.Empty
        m_sMwStSatz = String.Empty
        m_sSachkonto = String.Empty
        m_sSB = String.Empty
        m_bGeaendert = False
        m_bNeu = Neu
    End Sub

    ''' <summary>
    ''' Fills all values from the arguments and marks the entry as neither new nor changed.
    ''' </summary>
    Public Sub New(ByVal Betrag As Decimal, ByVal Bezeichnung As String, ByVal Buchungstext As String, ByVal MwStSatz As String, ByVal Sachkonto As String, ByVal SB As String)
        m_cBetrag = Betrag
        m_sBezeichnung = Bezeichnung
        m_sBuchungstext = Buchungstext
        m_sMwStSatz = MwStSatz
        m_sSachkonto = Sachkonto
        m_sSB = SB
        m_bGeaendert = False
        m_bNeu = False
    End Sub

    ''' <summary>
    ''' Leaves the field initializers in effect: empty strings, a zero amount and all flags False.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
