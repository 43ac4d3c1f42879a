' Maps an address onto the T_Anschrift XML type for XmlSerializer and exposes it to COM through
' the _T_Anschrift interface. Each value is stored in a public field that the serializer reads and
' writes directly, and a matching XmlIgnore property wraps that field; these properties are what
' the interface implements. The list value and the two WLT_String values are created the first
' time they are read, so reading them makes their elements appear in the output. The constructor
' presets postcode and place to empty strings. MakeSchemaCompliant forces both WLT_String children
' into existence and then hands off to each of them.
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

''' <summary>
''' ClassInterfaceType.None means COM clients get no generated class interface and can reach the
''' members only through _T_Anschrift.
''' </summary>
<Guid("7239572D-219C-4b41-9939-9B8AC598A62F"), _
ClassInterface(ClassInterfaceType.None), ProgId("SELVOLIO.NET.WIN.EHR.T_Anschrift"), _
System.Serializable(), _
XmlTypeAttribute(TypeName:="T_Anschrift", [Namespace]:="http://www.xjustiz.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Anschrift
    Implements _T_Anschrift

    ''' <summary>
    ''' This field is the one that gets serialized; if it is Nothing the element is omitted, because
    ''' IsNullable is False.
    ''' </summary>
    <XmlElement(GetType(WLT_String), ElementName:="Anschriftstyp", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Anschriftstyp] As WLT_String
    ''' <summary>
    ''' The getter never returns Nothing: the first read stores a new WLT_String in the field, and
    ''' after that the element is written even if nothing was assigned to it.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Anschriftstyp() As WLT_String Implements _T_Anschrift.Anschriftstyp
        Get
            If Me.__Anschriftstyp Is Nothing Then Me.__Anschriftstyp = New WLT_String()
            Return Me.__Anschriftstyp
        End Get
        Set(ByVal Value As WLT_String)
            Me.__Anschriftstyp = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as one Anschriftenzusatz string element per item, with no wrapping container
    ''' element.
    ''' </summary>
    <XmlElement(GetType(String), ElementName:="Anschriftenzusatz", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__AnschriftenzusatzCollection] As AnschriftenzusatzCollection
    ''' <summary>
    ''' As with Anschriftstyp, reading this property stores an empty list in the field, so callers
    ''' can add items without checking for Nothing.
    ''' </summary>
    <XmlIgnore()> _
    Public Property AnschriftenzusatzCollection() As AnschriftenzusatzCollection Implements _T_Anschrift.AnschriftenzusatzCollection
        Get
            If Me.__AnschriftenzusatzCollection Is Nothing Then Me.__AnschriftenzusatzCollection = New AnschriftenzusatzCollection()
            Return Me.__AnschriftenzusatzCollection
        End Get
        Set(ByVal Value As AnschriftenzusatzCollection)
            Me.__AnschriftenzusatzCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain string fields stay Nothing until they are assigned, and while Nothing they are left
    ''' out of the XML; an empty string still produces an empty element.
    ''' </summary>
    <XmlElement(ElementName:="Strasse", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Strasse] As String
    <XmlIgnore()> _
    Public Property Strasse() As String Implements _T_Anschrift.Strasse
        Get
            Return Me.__Strasse
        End Get
        Set(ByVal Value As String)
            Me.__Strasse = Value
        End Set
    End Property

    <XmlElement(ElementName:="Hausnummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Hausnummer] As String
    <XmlIgnore()> _
    Public Property Hausnummer() As String Implements _T_Anschrift.Hausnummer
        Get
            Return Me.__Hausnummer
        End Get
        Set(ByVal Value As String)
            Me.__Hausnummer = Value
        End Set
    End Property

    <XmlElement(ElementName:="Postfachnummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Postfachnummer] As String
    <XmlIgnore()> _
    Public Property Postfachnummer() As String Implements _T_Anschrift.Postfachnummer
        Get
            Return Me.__Postfachnummer
        End Get
        Set(ByVal Value As String)
            Me.__Postfachnummer = Value
        End Set
    End Property

    <XmlElement(ElementName:="Postleitzahl", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Postleitzahl] As String
    <XmlIgnore()> _
    Public Property Postleitzahl() As String Implements _T_Anschrift.Postleitzahl
        Get
            Return Me.__Postleitzahl
        End Get
        Set(ByVal Value As String)
            Me.__Postleitzahl = Value
        End Set
    End Property

    <XmlElement(ElementName:="Ort", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Ort] As String
    <XmlIgnore()> _
    Public Property Ort() As String Implements _T_Anschrift.Ort
        Get
            Return Me.__Ort
        End Get
        Set(ByVal Value As String)
            Me.__Ort = Value
        End Set
    End Property

    <XmlElement(ElementName:="Ortsteil", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Ortsteil] As String
    <XmlIgnore()> _
    Public Property Ortsteil() As String Implements _T_Anschrift.Ortsteil
        Get
            Return Me.__Ortsteil
        End Get
        Set(ByVal Value As String)
            Me.__Ortsteil = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other fields, this one has IsNullable set to True, so Nothing is written as an
    ''' element marked xsi:nil rather than omitted. Because of the lazy getter, that happens only
    ''' when Nothing is assigned and the property is not read again before serializing, or when
    ''' nothing has read the property yet.
    ''' </summary>
    <XmlElement(GetType(WLT_String), ElementName:="Staat", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Staat] As WLT_String
    <XmlIgnore()> _
    Public Property Staat() As WLT_String Implements _T_Anschrift.Staat
        Get
            If Me.__Staat Is Nothing Then Me.__Staat = New WLT_String()
            Return Me.__Staat
        End Get
        Set(ByVal Value As WLT_String)
            Me.__Staat = Value
        End Set
    End Property

    ''' <summary>
    ''' Postleitzahl and Ort start as empty strings rather than Nothing, so both elements are always
    ''' emitted. For example, a new instance with only Strasse set yields Strasse plus empty
    ''' Postleitzahl and Ort elements, while Hausnummer, Postfachnummer and Ortsteil are omitted.
    ''' </summary>
    Public Sub New()
        Me.Postleitzahl = String.Empty
        Me.Ort = String.Empty

    End Sub

    ''' <summary>
    ''' Reading Anschriftstyp and Staat through their properties creates them if they are missing,
    ''' so after this call both fields are non-null before each child's own MakeSchemaCompliant
    ''' runs. The string fields and the list are not touched.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Anschriftstyp.MakeSchemaCompliant()
        Me.Staat.MakeSchemaCompliant()

    End Sub

End Class
