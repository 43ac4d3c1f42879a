' Turns a single clsKostenItem cost entry into a report row and spreads its amount across grouped
' display columns. The constructor copies the item's fields, and the Betrag setter then writes a
' formatted amount into whichever column property matches the cost type. The column properties
' come from IReportGroups, and GroupName, Anzahl and KopieBetrag come from IKopienProperties.
' Setting KopieBetrag to a positive value afterwards empties the copy column.
Imports talrevik.business.stammdaten
Imports talrevik.business.fib.Rechnungen
Imports talrevik.business.finanzbuchhaltung
Imports System.ComponentModel

Namespace Kosten

    ''' <summary>
    ''' Each instance is one row. Only the column that matches Type holds text, and every other
    ''' group column keeps its empty-string default.
    ''' </summary>
    Public Class clsAktoKostenReport
        Implements IReportGroups
        Implements IKopienProperties

        Private Property _abgerechnet As Boolean = False
        Private Property _Datum As Date = Now.Date
        Private Property _Kostenart As String = ""
        Private Property _Bemerkung As String = ""
        Private Property _Betrag As Decimal = 0

        ''' <summary>
        ''' Type must be assigned before Betrag, because the Betrag setter picks the target column
        ''' from the current Type. If the order were swapped, the column would be chosen from Type's
        ''' default value instead of the item's type.
        ''' </summary>
        Public Sub New(ByVal Item As clsKostenItem)
            abgerechnet = Item.abgerechnet
            Datum = Item.Datum
            Kostenart = Item.TypeKey
            Bemerkung = Item.Text
            Type = Item.Type
            Betrag = Item.Betrag
        End Sub

        ''' <summary>
        ''' Leaves every default in place: today's date, empty strings, Betrag 0 and no group column
        ''' filled.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Property abgerechnet As Boolean
            Get
                Return _abgerechnet
            End Get
            Set(ByVal value As Boolean)
                _abgerechnet = value
            End Set
        End Property

        Public Property Datum As Date
            Get
                Return _Datum
            End Get
            Set(ByVal value As Date)
                _Datum = value
            End Set
        End Property

        Public Property Kostenart As String
            Get
                Return _Kostenart
            End Get
            Set(ByVal value As String)
                _Kostenart = value
            End Set
        End Property

        Public Property Bemerkung As String
            Get
                Return _Bemerkung
            End Get
            Set(ByVal value As String)
                _Bemerkung = value
            End Set
        End Property

        ''' <summary>
        ''' The group column fields start as empty strings. Each call to the Betrag setter fills at
        ''' most one of them, through the matching property.
        ''' </summary>
        Private m_dPost As String = String.Empty
        <DisplayName("Post/Tele.")> _
        Public Property Postauslagen As String Implements IReportGroups.Postauslagen
            Get
                Return m_dPost
            End Get
            Set(ByVal value As String)
                m_dPost = value
            End Set
        End Property

        Private m_dAblicht As String = String.Empty
        <DisplayName("Ablicht.")> _
        Public Property Ablichtungen As String Implements IReportGroups.Ablichtungen
            Get
                Return m_dAblicht
            End Get
            Set(ByVal value As String)
                m_dAblicht = value
            End Set
        End Property

        Private m_dReise As String = String.Empty
        <DisplayName("Reisekosten")> _
        Public Property Reisekosten As String Implements IReportGroups.Reisekosten
            Get
                Return m_dReise
            End Get
            Set(ByVal value As String)
                m_dReise = value
            End Set
        End Property

        Private m_dZeit As String = String.Empty
        <DisplayName("Zeithonorar")> _
        Public Property Zeithonorar As String Implements IReportGroups.Zeithonorar
            Get
                Return m_dZeit
            End Get
            Set(ByVal value As String)
                m_dZeit = value
            End Set
        End Property


        Private m_dHebegeb As String = String.Empty
        <DisplayName("Hebegebühr")> _
        Public Property Hebegebuehren As String Implements IReportGroups.Hebegebuehren
            Get
                Return m_dHebegeb
            End Get
            Set(ByVal value As String)
                m_dHebegeb = value
            End Set
        End Property

        Private m_dHonorarAusl As String = String.Empty
        <DisplayName("Honorarausl.")> _
        Public Property Honorarauslagen As String Implements IReportGroups.Honorarauslagen
            Get
                Return m_dHonorarAusl
            End Get
            Set(ByVal value As String)
                m_dHonorarAusl = value
            End Set
        End Property

        Private m_dInternet As String = String.Empty
        <DisplayName("Internet")> _
        Public Property Internet As String Implements IReportGroups.Internet
            Get
                Return m_dInternet
            End Get
            Set(ByVal value As String)
                m_dInternet = value
            End Set
        End Property

        ''' <summary>
        ''' Has no side effects of its own, but it decides which column the next Betrag assignment
        ''' writes to.
        ''' </summary>
        Private _Type As eKostenArt
        Public Property Type As eKostenArt
            Get
                Return _Type
            End Get
            Set(ByVal value As eKostenArt)
                _Type = value
            End Set
        End Property

        <DisplayName("Netto/Stck.")> _
        Public Property Betrag As Decimal
            Get
                Return _Betrag
            End Get
            Set(ByVal value As Decimal)
                ' Porto, Auslage and Telefon all share the Postauslagen column, and Kopie and
                ' EDatei share Ablichtungen. A Type not listed here fills no column, yet the
                ' amount is still stored below.
                Select Case Type
                    Case eKostenArt.dtPorto, eKostenArt.dtAuslage, eKostenArt.dtTelefon
                        Postauslagen = ToDisplayValue(value)
                    Case eKostenArt.dtKopie, eKostenArt.dtEDatei
                        ' Drops every ",00" from the display text, so a display value of "12,00"
                        ' becomes "12". A text such as "12,50" stays unchanged.
                        Ablichtungen = ToDisplayValue(value).Replace(",00", "")
                    Case eKostenArt.dtReise
                        Reisekosten = ToDisplayValue(value)
                    Case eKostenArt.dtZeithonorar
                        Zeithonorar = ToDisplayValue(value)
                    Case eKostenArt.dtOnline
                        Internet = ToDisplayValue(value)
                    Case eKostenArt.dtHebegebuehr
                        Hebegebuehren = ToDisplayValue(value)
                    Case eKostenArt.dtHonorarauslagen
                        Honorarauslagen = ToDisplayValue(value)
                End Select
                ' The raw decimal is kept whatever column was chosen, so Betrag reads back the
                ' unformatted amount.
                _Betrag = value
            End Set
        End Property

        ''' <summary>
        ''' The interface member is implemented privately, so Anzahl can be reached only through an
        ''' IKopienProperties reference. It is hidden from property grids in either case.
        ''' </summary>
        Private _iAnzahl As Integer = 0
        <Browsable(False)> _
        Private Property Anzahl As Integer Implements IKopienProperties.Anzahl
            Get
                Return _iAnzahl
            End Get
            Set(ByVal value As Integer)
                _iAnzahl = value
            End Set
        End Property

        <Browsable(False)> _
        Public Property AnzahlFarbe As Integer Implements IKopienProperties.AnzahlFarbe
            Get
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property


        ''' <summary>
        ''' Not set by either constructor, so it stays empty until a caller assigns it through the
        ''' interface.
        ''' </summary>
        Private _sGroupname As String = String.Empty
        <Browsable(False)> _
        Public Property GroupName As String Implements IKopienProperties.GroupName
            Get
                Return _sGroupname
            End Get
            Set(ByVal value As String)
                _sGroupname = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing to a Decimal gives 0, so the copy amount starts at zero.
        ''' </summary>
        Private _dKopieBetrag As Decimal = Nothing
        <Browsable(False)> _
        Public Property KopieBetrag As Decimal Implements IKopienProperties.KopieBetrag
            Get
                Return _dKopieBetrag
            End Get
            Set(ByVal value As Decimal)
                _dKopieBetrag = value
                ' A positive copy amount clears whatever text the Betrag setter placed in
                ' Ablichtungen, while zero or a negative value leaves that text alone. The
                ' clearing happens only here, so a later Betrag assignment with a copy type writes
                ' the column again.
                If value > 0 Then Ablichtungen = String.Empty
            End Set
        End Property

    End Class

End Namespace
