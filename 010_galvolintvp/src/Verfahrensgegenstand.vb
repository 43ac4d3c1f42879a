' Models one Verfahrensgegenstand element: a Gegenstand of type WLT_String and a Gegenstandswert
' of type T_Geldbetrag, both created on first read of their properties. MakeSchemaCompliant builds
' only the Gegenstand. Gegenstandswert therefore appears in the output only after a caller has
' read or set it.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

<Serializable(), _
Guid("CD3F4667-37B0-4cda-8654-D65E29E23C6C"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SELVOLIO.NET.WIN.EHR.Verfahrensgegenstand"), _
XmlType(TypeName:="Verfahrensgegenstand", Namespace:="http://www.xjustiz.de")> _
Public Class Verfahrensgegenstand
    Implements _Verfahrensgegenstand

#Region "Private Members"

    <XmlElement(ElementName:="Gegenstand", Namespace:="http://www.xjustiz.de", Type:=GetType(WLT_String), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Gegenstand As WLT_String

    ''' <summary>
    ''' The amount is a nested T_Geldbetrag object, not a number. It is omitted from the XML while
    ''' the field is Nothing.
    ''' </summary>
    <XmlElement(ElementName:="Gegenstandswert", Namespace:="http://www.xjustiz.de", Type:=GetType(T_Geldbetrag), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Gegenstandswert As T_Geldbetrag

#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()

    End Sub
#End Region

#Region "NET-Framework properties"
    <XmlIgnore()> _
    Public Property Gegenstand() As WLT_String Implements _Verfahrensgegenstand.Gegenstand
        Get
            If __Gegenstand Is Nothing Then __Gegenstand = New WLT_String
            Return __Gegenstand
        End Get
        Set(ByVal value As WLT_String)
            __Gegenstand = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Gegenstandswert() As T_Geldbetrag Implements _Verfahrensgegenstand.Gegenstandswert
        Get
            ' Even reading Gegenstandswert to check it creates an empty T_Geldbetrag, which then
            ' gets serialized.
            If __Gegenstandswert Is Nothing Then __Gegenstandswert = New T_Geldbetrag
            Return __Gegenstandswert
        End Get
        Set(ByVal value As T_Geldbetrag)
            __Gegenstandswert = value
        End Set
    End Property
#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' Instanzdaten calls this for every existing entry, or for the single entry it adds to an
    ''' empty list.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

        Me.Gegenstand.MakeSchemaCompliant()

    End Sub
#End Region


End Class
