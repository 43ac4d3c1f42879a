' Contracts for cost records. IKostenDaten is the collection that Fill loads from a
' clsKostenFilter, exposes as ListItems, sorts and saves. IKostenItem is one entry with its state
' flags. The remaining interfaces add fields for report groups, time fees, handling fees, mileage
' and copies. System.ComponentModel attributes control which properties bound grids show and under
' what header.
Imports System.ComponentModel

Namespace Kosten
Public Interface IKostenDaten


#Region " ProgressDialog "

    Event Progress(ByVal iPosition As Integer)
    Event Status(ByVal sText As String)

#End Region

    Property bReadOnly() As Boolean
    ''' <summary>
    ''' The filter is passed ByRef, so an implementation may replace the caller's instance.
    ''' </summary>
    Function Fill(ByRef CFilter As clsKostenFilter) As Integer
    Function Save() As Integer
    Function ListOfKostenarten() As List(Of clsKostenArt)
    Function ListOfStundensaetze() As List(Of strucStundensatz)
    ''' <summary>
    ''' Returns the new entry typed as Object, so callers must cast it before use.
    ''' </summary>
    Function AddNewCore() As Object

    ReadOnly Property ListItems() As IList(Of IKostenItem)

    ''' <summary>
    ''' Two overloads: one takes an Integer sort code, the other a property name with an ascending
    ''' or descending ListSortDirection.
    ''' </summary>
    Sub Sort(ByVal SortType As Integer)
    Sub Sort(ByVal Name As String, ByVal Direction As System.ComponentModel.ListSortDirection)

    ''' <summary>
    ''' Generic lookup that names a search property and a return property, with the results coming
    ''' back as an array of T.
    ''' </summary>
    Function FastReader(Of T)(ByVal searchproperty As String, ByVal returnproperty As String) As T()

    ReadOnly Property isLocked() As Boolean
    ''' <summary>
    ''' Write-only switches: callers can set them but cannot read them back through this interface.
    ''' </summary>
    WriteOnly Property archiviert() As Boolean
    WriteOnly Property konvertierung() As Boolean

End Interface

Public Interface IKostenItem


    <Browsable(False)> Property ID() As String

    Property Akte() As String
    Property Aktenkurzbez() As String

    ' Akte als Zahl, nicht sichtbar, nur fürs Sortieren in der Listview
    <Browsable(False)> ReadOnly Property AktenValue() As Integer

    <DisplayName("SB")> Property SB() As String
    Function GetSBName() As String

    Property Datum() As Date

    ' Rechnungsnummer
    <Browsable(False)> Property RgNr() As String

    ' Kostenart als Subtyp
    <Browsable(False)> Property SubType() As eKostenUnterart

    ' Display Art zur allgemeinen Verwendung der Klasse clsKosten für eigene Darstellungen
    ' bezieht sich auf die Anzeige des Betrages in clsKosten
    '               Betrag in Stück
    '               Betrag Netto
    <Browsable(False)> Property DisplayBetragType() As eKostenDisplayArt

    '   Kostenart
    <Browsable(False)> Property Type() As eKostenArt

    ' Kostenart für Rechnungen
    <DisplayName("Kostenart")> Property TypeKey() As String

    ' Kostenartbezeichnung aus Tabelle Kostenart
    <Browsable(False)> ReadOnly Property TypeName() As String

    <DisplayName("Text")> Property Text() As String

    <DisplayName("Bemerkung")> Property Berechnung() As String

    ''' <summary>
    ''' Betrag is the hidden raw Decimal; DisplayBetrag is its read-only text form, shown as pieces
    ''' or net according to DisplayBetragType.
    ''' </summary>
    <Browsable(False)> Property Betrag() As Decimal

    <DisplayName("Stück/Netto")> ReadOnly Property DisplayBetrag() As String

    ' Mögliche Werte:
    '               16
    '               7
    <Browsable(False)> Property MwStSatz() As Single

    <Browsable(False)> Property Waehrung() As eWaehrung

    ' Zuverlässigkeitsziffer
    Property DZ() As String

    ''' <summary>
    ''' State holds eKostenState flags, which are powers of two, so conditions such as changed and
    ''' billable can be set together.
    ''' </summary>
    <Browsable(False)> Property State() As eKostenState

    ''' <summary>
    ''' Writes this entry's values into the given item instead of returning a copy.
    ''' </summary>
    Sub CopyTo(ByVal Item As IKostenItem)

    ' Liefert alle wichtigsten Eigenschaften (ohne RgNr)
    ' als String-Array zurück
    Function ToArray() As String()

End Interface

''' <summary>
''' Report column groups held as strings, with short DisplayName headers where the property names
''' are long.
''' </summary>
Public Interface IReportGroups
    <DisplayName("Post/Tele.")> Property Postauslagen() As String
    <DisplayName("Ablicht.")> Property Ablichtungen() As String
    Property Reisekosten() As String
    Property Zeithonorar() As String
    Property Internet() As String
    <DisplayName("Hebegebühr")> Property Hebegebuehren() As String
    <DisplayName("Honorarausl.")> Property Honorarauslagen() As String
End Interface

Public Interface IZHProperties

    <DisplayName("Honorarschlüssel")> Property HonorarSchluessel() As String
    Property HonorarBetrag() As Double
    ''' <summary>
    ''' Takes two strings and returns an Integer result.
    ''' </summary>
    Function Parse(ByVal s1 As String, ByVal s2 As String) As Integer
    ''' <summary>
    ''' The duration is exposed both as a Date and as a TimeSpan, alongside start and end times, a
    ''' time unit and minutes.
    ''' </summary>
    Property ZeitDauer() As Date
    Property ZeitDauerTS() As TimeSpan
    Property ZeitVon() As Date
    Property ZeitBis() As Date
    Property ZeitEinheit() As Double
    Property Minuten() As Integer
    Property Abrechenbar() As Boolean

End Interface

Public Interface IHebeGebProperties

    Property Geschaeftswert() As Decimal
    Property Notariat() As String
End Interface

Public Interface IKMProperties

    Property Kilometer() As Single
    Property KMSatz() As Decimal
    ''' <summary>
    ''' The share is kept as text and also as a separate numerator and denominator.
    ''' </summary>
    Property Anteil() As String


    Property AnteilZaehler() As Integer
    Property AnteilNenner() As Integer

End Interface

Public Interface IKopienProperties

    Property Anzahl() As Integer
    Property KopieBetrag() As Decimal
    Property AnzahlFarbe() As Integer
    Property GroupName() As String

End Interface
End Namespace
