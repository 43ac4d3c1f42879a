' Plain row objects that hold values for list and grid display, mostly strings and decimals
' exposed through get/set properties. ListBetriebsergebnisSalden owns a child list of
' ListBetriebsergebnisSaldenSB rows, filled through AddSB and read back through lstSB. ListUmsätze
' computes a numeric sort key from its Aktennummer when it is constructed, and clsSort_Mandant
' orders ListUmsätze rows by Mandant and then by Jahrgang. ListTageweise turns its date into text
' with toStringDatum when it is constructed.
Imports System.ComponentModel

Public Class ListBetriebsergebnisSalden
    Private _Was As String
    Private _Monat As String
    Private _Jahr As String
    ''' <summary>
    ''' The DisplayName attribute is a single space. Bound views that take column headers from the
    ''' component model therefore show an empty-looking header for this column instead of "Was".
    ''' </summary>
    <DisplayName(" ")> Public Property Was() As String
        Get
            Return Me._Was
        End Get
        Set(ByVal value As String)
            Me._Was = value
        End Set
    End Property
    Public Property Monat() As String
        Get
            Return Me._Monat
        End Get
        Set(ByVal value As String)
            Me._Monat = value
        End Set
    End Property
    Public Property Jahr() As String
        Get
            Return Me._Jahr
        End Get
        Set(ByVal value As String)
            Me._Jahr = value
        End Set
    End Property
    ''' <summary>
    ''' The list is created lazily, so it stays Nothing until AddSB is called for the first time.
    ''' </summary>
    Private _lstSB As BindingList(Of ListBetriebsergebnisSaldenSB) = Nothing
    Public Function AddSB(x As ListBetriebsergebnisSaldenSB) As ListBetriebsergebnisSalden
        If _lstSB Is Nothing Then
            _lstSB = New BindingList(Of ListBetriebsergebnisSaldenSB)
        End If
        ' A row is kept only if Monat or Jahr is non-empty. For example, Monat "" with Jahr "" is
        ' skipped, and Monat "" with Jahr "12" is added. Length is read directly, so Monat must
        ' not be Nothing, and Jahr must not be Nothing whenever Monat is empty.
        If x.Monat.Length > 0 OrElse x.Jahr.Length > 0 Then
            _lstSB.Add(x)
        End If
        ' The function always returns Nothing. Calls cannot be chained on its result, so callers
        ' read the collected rows through lstSB.
        Return Nothing
    End Function
    ''' <summary>
    ''' This returns the same BindingList instance that AddSB fills, so a view bound to it sees
    ''' later additions. Before any AddSB call it is Nothing.
    ''' </summary>
    Public ReadOnly Property lstSB As BindingList(Of ListBetriebsergebnisSaldenSB)
        Get
            Return _lstSB
        End Get
    End Property
End Class

''' <summary>
''' This is the child row that AddSB collects. It has the same three text properties as its parent
''' row, but no list of its own.
''' </summary>
Public Class ListBetriebsergebnisSaldenSB
    Private _Was As String
    Private _Monat As String
    Private _Jahr As String
    <DisplayName(" ")> Public Property Was() As String
        Get
            Return Me._Was
        End Get
        Set(ByVal value As String)
            Me._Was = value
        End Set
    End Property
    Public Property Monat() As String
        Get
            Return Me._Monat
        End Get
        Set(ByVal value As String)
            Me._Monat = value
        End Set
    End Property
    Public Property Jahr() As String
        Get
            Return Me._Jahr
        End Get
        Set(ByVal value As String)
            Me._Jahr = value
        End Set
    End Property
End Class
Public Class ListTageweise

    Private m_sDatum As String
    Private m_cBestand As Decimal
    Public Property Datum As String
        Get
            Return m_sDatum
        End Get
        Set(ByVal Value As String)
            m_sDatum = Value
        End Set
    End Property
    Public Property Bestand As Decimal
        Get
            Return m_cBestand
        End Get
        Set(ByVal Value As Decimal)
            m_cBestand = Value
        End Set
    End Property
    ''' <summary>
    ''' The constructor takes a DateTime and stores only the text from toStringDatum. A string
    ''' assigned later through the Datum setter is stored as given, without that formatting.
    ''' </summary>
    Public Sub New(ByVal sDatum As DateTime, ByVal cBestand As Decimal)

        m_cBestand = cBestand
        m_sDatum = toStringDatum(sDatum)
    End Sub


End Class

Public Class ListAuszugSalden

    Private m_sAuszug As String
    Private M_cSaldo As Decimal
    Public Property Saldo As Decimal
        Get
            Return M_cSaldo
        End Get
        Set(ByVal Value As Decimal)
            M_cSaldo = Value
        End Set
    End Property
    Public Property Auszug As String
        Get
            Return m_sAuszug
        End Get
        Set(ByVal Value As String)
            m_sAuszug = Value
        End Set
    End Property
    ''' <summary>
    ''' This stores an Auszug label with its Saldo amount. Both can be replaced later through the
    ''' property setters.
    ''' </summary>
    Public Sub New(ByVal sAuszug As String, ByVal cSaldo As Decimal)

        m_sAuszug = sAuszug
        M_cSaldo = cSaldo

    End Sub

End Class
Public Class ListUmsätze
    Private m_sAktennummer As String
    Private m_cHonorar As Decimal
    Private m_cFremdgeld As Decimal
    Private m_iAdressnummer As Integer
    Private m_sAktenkurzbezeichnung As String
    Private m_iAnzahl As Integer
    Private m_cUmsatzProAkte As Decimal
    Private m_sMandant As String
    Private m_sJahrgang As String
    ''' <summary>
    ''' This sort key is set only in the constructor and has no setter. A later change to
    ''' sAktennummer therefore leaves it reflecting the original Aktennummer.
    ''' </summary>
    Private m_dSortAktennummer As Double

    Public Property sJahrgang As String
        Get
            Return m_sJahrgang
        End Get
        Set(value As String)
            m_sJahrgang = value
        End Set
    End Property
    Public Property sAktenkurzbezeichnung As String
        Get
            Return m_sAktenkurzbezeichnung
        End Get
        Set(value As String)
            m_sAktenkurzbezeichnung = value
        End Set
    End Property
    Public Property iAdressnummer As Integer
        Get
            Return m_iAdressnummer
        End Get
        Set(value As Integer)
            m_iAdressnummer = value
        End Set
    End Property
    Public Property cFremdgeld As Decimal
        Get
            Return m_cFremdgeld
        End Get
        Set(value As Decimal)
            m_cFremdgeld = value
        End Set
    End Property
    Public Property cHonorar As Decimal
        Get
            Return m_cHonorar
        End Get
        Set(value As Decimal)
            m_cHonorar = value
        End Set
    End Property
    Public Property sAktennummer As String
        Get
            Return m_sAktennummer
        End Get
        Set(value As String)
            m_sAktennummer = value
        End Set
    End Property

    Public Property iAnzahl As Integer
        Get
            Return m_iAnzahl
        End Get
        Set(value As Integer)
            m_iAnzahl = value
        End Set
    End Property

    Public Property cUmsatzProAkte As Decimal
        Get
            Return m_cUmsatzProAkte
        End Get
        Set(value As Decimal)
            m_cUmsatzProAkte = value

        End Set
    End Property
    Public Property sMandant As String
        Get
            Return m_sMandant
        End Get
        Set(value As String)
            m_sMandant = value
        End Set
    End Property
    ReadOnly Property dSortAktennummer As Double
        Get
            Return m_dSortAktennummer
        End Get
    End Property


    Public Sub New(ByVal sAktennummer As String, ByVal cHonorar As Decimal, ByVal cFremdgeld As Decimal, ByVal iadressnummer As Integer, ByVal sAktenkurzbezeichnung As String, ByVal ianzahl As Integer, ByVal cUmsatzProAkte As Decimal, sMandant As String, ByVal sJahrgang As String)

        ' The Aktennummer text is wrapped in AktenNr only to obtain its dSortvalue. That number
        ' gives rows a numeric order alongside the textual sAktennummer.
        Dim objAktenNr As AktenNr
        objAktenNr = New AktenNr(sAktennummer)
        m_dSortAktennummer = objAktenNr.dSortvalue
        m_sJahrgang = sJahrgang
        m_sAktennummer = sAktennummer
        m_cFremdgeld = cFremdgeld
        m_cHonorar = cHonorar
        m_iAdressnummer = iadressnummer
        m_sAktenkurzbezeichnung = sAktenkurzbezeichnung
        m_iAnzahl = ianzahl
        m_cUmsatzProAkte = cUmsatzProAkte
        m_sMandant = sMandant

    End Sub


End Class

Friend Class clsSort_Mandant
    Implements IComparer(Of ListUmsätze)

    ''' <summary>
    ''' Rows are ordered first by sMandant using String.CompareTo, which compares with the current
    ''' culture. Ties are broken by sJahrgang compared as text. For example, ("A", "2020") against
    ''' ("A", "2019") gives Mandant 0, then Jahrgang 1, so the first row sorts after the second.
    ''' Because Jahrgang is compared as text, "9" sorts after "10". Calling it on x requires
    ''' x.sMandant to be non-Nothing.
    ''' </summary>
    Public Function Compare(ByVal x As ListUmsätze, ByVal y As ListUmsätze) As Integer Implements System.Collections.Generic.IComparer(Of ListUmsätze).Compare
        Select Case x.sMandant.CompareTo(y.sMandant)
            Case 0
                Return x.sJahrgang.CompareTo(y.sJahrgang)
            Case 1
                Return 1
            Case -1
                Return -1

        End Select
        Return 0
    End Function
End Class
''' <summary>
''' This holds one Sako key with a gross Bestand and a BestandNetto amount. The class is Friend, so
''' only code in the same assembly can use it.
''' </summary>
Friend Class ListUebertrag
    Private m_sSako As String
    Private m_cBestand As Decimal
    Private m_cBestandNetto As Decimal
    Public Property Sako As String
        Get
            Return m_sSako
        End Get
        Set(ByVal Value As String)
            m_sSako = Value
        End Set
    End Property
    Public Property Bestand As Decimal
        Get
            Return m_cBestand
        End Get
        Set(ByVal Value As Decimal)
            m_cBestand = Value
        End Set
    End Property
    Public Property BestandNetto As Decimal
        Get
            Return m_cBestandNetto
        End Get
        Set(ByVal Value As Decimal)
            m_cBestandNetto = Value
        End Set
    End Property
    ''' <summary>
    ''' The constructor assigns all three fields directly, and the setters allow each one to be
    ''' replaced later.
    ''' </summary>
    Public Sub New(ByVal sSako As String, ByVal cBestand As Decimal, ByVal cBestandNetto As Decimal)

        m_cBestand = cBestand
        m_cBestandNetto = cBestandNetto
        m_sSako = sSako

    End Sub


End Class
