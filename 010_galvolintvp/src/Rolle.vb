' Describes one Rolle element for XmlSerializer. It holds plain text values, a boolean with its
' own Specified flag, and lists and objects of other XJustiz types. The constructor presets
' several values so that a fresh role already writes those elements, and the properties create
' complex children on first read. MakeSchemaCompliant fills in only Rollenbezeichnung, leaving
' both lists possibly empty.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

<Serializable(), _
Guid("120A292E-48A5-46a3-B9AF-29F232DECBD4"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SELVOLIO.NET.WIN.EHR.Rolle"), _
XmlType(TypeName:="Rolle", Namespace:="http://www.xjustiz.de")> _
Public Class Rolle
    Implements _Rolle

#Region "Private Members"

    ''' <summary>
    ''' __loeschen and __loeschenSpecified form an XmlSerializer Specified pair. The boolean element
    ''' is written only while the flag is True, and reading a document sets the flag when the
    ''' element was present.
    ''' </summary>
    <XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="boolean", ElementName:="loeschen", Namespace:="http://www.xjustiz.de", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __loeschen As Boolean
   ''' <summary>
   ''' The loeschen setter sets this flag to True. Assigning __loeschen directly leaves the flag
   ''' unchanged, so that value would not reach the output unless the flag is already True.
   ''' </summary>
   <XmlIgnore(), _
   System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
   Public __loeschenSpecified As Boolean

    <XmlElement(ElementName:="Rollennummer", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Rollennummer As String

    <XmlElement(ElementName:="Rollen_ID", Namespace:="http://www.xjustiz.de", Type:=GetType(Rollen_ID), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Rollen_IDCollection As Rollen_IDCollection

    <XmlElement(ElementName:="Rollenbezeichnung", Namespace:="http://www.xjustiz.de", Type:=GetType(WLT_Rollenbezeichnung), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Rollenbezeichnung As WLT_Rollenbezeichnung

    ''' <summary>
    ''' Nr is declared as xs:integer but held as a String, the type XmlSerializer uses for that XML
    ''' data type. The constructor sets it to "1".
    ''' </summary>
    <XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="integer", ElementName:="Nr", Namespace:="http://www.xjustiz.de", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Nr As String

    ''' <summary>
    ''' This element is nullable: while Nothing, it is written as an empty element with
    ''' xsi:nil="true". The constructor starts it as String.Empty instead.
    ''' </summary>
    <XmlElement(ElementName:="Geschaeftszeichen", Namespace:="http://www.xjustiz.de", IsNullable:=True, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geschaeftszeichen As String

    <XmlElement(ElementName:="Referenz", Namespace:="http://www.xjustiz.de", Type:=GetType(T_Ref_Rolle), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __ReferenzCollection As T_Ref_RolleCollection

    ''' <summary>
    ''' The constructor does not set Anrede, so it stays Nothing and is omitted until a value is
    ''' assigned.
    ''' </summary>
    <XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", ElementName:="Anrede", Namespace:="http://www.xjustiz.de", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Anrede As String

#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()
        ' Going through the property here also sets __loeschenSpecified. As a result, every new
        ' Rolle writes loeschen as false unless a caller clears the flag.
        Me.loeschen = False
        Me.Rollennummer = String.Empty
        ' Every new Rolle gets "1". Callers that number several roles must set Nr themselves; for
        ' example, the second role in a list still reads "1" until it is changed.
        Me.Nr = "1"
        Me.Geschaeftszeichen = String.Empty

    End Sub
#End Region

#Region "NET-Framework properties"
    <XmlIgnore()> _
    Public Property loeschen() As Boolean Implements _Rolle.loeschen
        Get
            Return __loeschen
        End Get
        Set(ByVal value As Boolean)
            __loeschen = value
            ' Any assignment, even False, marks the value as specified.
            __loeschenSpecified = True
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Rollennummer() As String Implements _Rolle.Rollennummer
        Get
            Return __Rollennummer
        End Get
        Set(ByVal value As String)
            __Rollennummer = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Rollen_IDCollection() As Rollen_IDCollection Implements _Rolle.Rollen_IDCollection
        Get
            If __Rollen_IDCollection Is Nothing Then __Rollen_IDCollection = New Rollen_IDCollection
            Return __Rollen_IDCollection
        End Get
        Set(ByVal value As Rollen_IDCollection)
            __Rollen_IDCollection = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Rollenbezeichnung() As WLT_Rollenbezeichnung Implements _Rolle.Rollenbezeichnung
        Get
            If __Rollenbezeichnung Is Nothing Then __Rollenbezeichnung = New WLT_Rollenbezeichnung
            Return __Rollenbezeichnung
        End Get
        Set(ByVal value As WLT_Rollenbezeichnung)
            __Rollenbezeichnung = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Nr() As String Implements _Rolle.Nr
        Get
            Return __Nr
        End Get
        Set(ByVal value As String)
            __Nr = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Geschaeftszeichen() As String Implements _Rolle.Geschaeftszeichen
        Get
            Return __Geschaeftszeichen
        End Get
        Set(ByVal value As String)
            __Geschaeftszeichen = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property ReferenzCollection() As T_Ref_RolleCollection Implements _Rolle.ReferenzCollection
        Get
            If __ReferenzCollection Is Nothing Then __ReferenzCollection = New T_Ref_RolleCollection
            Return __ReferenzCollection
        End Get
        Set(ByVal value As T_Ref_RolleCollection)
            __ReferenzCollection = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Anrede() As String Implements _Rolle.Anrede
        Get
            Return __Anrede
        End Get
        Set(ByVal value As String)
            __Anrede = value
        End Set
    End Property
#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' Only Rollenbezeichnung is forced into existence here. Rollen_IDCollection and
    ''' ReferenzCollection may stay empty, and are then not written at all.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

        Me.Rollenbezeichnung.MakeSchemaCompliant()

    End Sub
#End Region


End Class
