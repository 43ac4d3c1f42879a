' Root-level XJustiz Grunddaten, carrying an XJustizVersion attribute that the constructor sets to
' "1.3", plus one Verfahrensdaten and one Sendungsdaten element. Both children are created lazily
' by their properties. MakeSchemaCompliant forces both into being and passes the call down,
' starting the chain that reaches Instanzdaten, Verfahrensgegenstand and the other nested types.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

<Serializable(), _
Guid("08704AAC-37A2-439e-98CC-EC1DECCF0485"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SELVOLIO.NET.WIN.EHR.Grunddaten"), _
XmlType(TypeName:="Grunddaten", Namespace:="http://www.xjustiz.de")> _
Public Class Grunddaten
    Implements _Grunddaten

#Region "Private Members"
    ''' <summary>
    ''' This value is written as an XML attribute, not a child element. When the field is Nothing,
    ''' the serializer leaves the attribute out.
    ''' </summary>
    <XmlAttribute(AttributeName:="XJustizVersion", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __XJustizVersion As String
    <XmlElement(ElementName:="Verfahrensdaten", Namespace:="http://www.xjustiz.de", Type:=GetType(Verfahrensdaten), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Verfahrensdaten As Verfahrensdaten
    <XmlElement(ElementName:="Sendungsdaten", Namespace:="http://www.xjustiz.de", Type:=GetType(Sendungsdaten), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Sendungsdaten As Sendungsdaten
#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()
        ' Every new instance starts at "1.3", including one that XmlSerializer builds before it
        ' reads a document. An XJustizVersion attribute in the input then overwrites it.
        Me.XJustizVersion = "1.3"
    End Sub
#End Region

#Region "NET-Framework properties"

    <XmlIgnore()> _
    Public Property XJustizVersion() As String
        Get
            Return __XJustizVersion
        End Get
        Set(ByVal value As String)
            __XJustizVersion = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Verfahrensdaten() As Verfahrensdaten Implements _Grunddaten.Verfahrensdaten
        Get
            If __Verfahrensdaten Is Nothing Then __Verfahrensdaten = New Verfahrensdaten
            Return __Verfahrensdaten
        End Get
        Set(ByVal value As Verfahrensdaten)
            __Verfahrensdaten = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Sendungsdaten() As Sendungsdaten Implements _Grunddaten.Sendungsdaten
        Get
            If __Sendungsdaten Is Nothing Then __Sendungsdaten = New Sendungsdaten
            Return __Sendungsdaten
        End Get
        Set(ByVal value As Sendungsdaten)
            __Sendungsdaten = value
        End Set
    End Property

#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' Verfahrensdaten is handled before Sendungsdaten. The two calls are independent, and the
    ''' getters create whichever child is still Nothing, so afterwards both elements will be
    ''' serialized.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

        Me.Verfahrensdaten.MakeSchemaCompliant()
        Me.Sendungsdaten.MakeSchemaCompliant()

    End Sub
#End Region


End Class
