' Models the capital-company additions for XML. Kapitalgesellschaft can carry a
' Zusatz_Aktiengesellschaft, a Zusatz_GmbH, a duration text and a list of Sacheinlage entries.
' Zusatz_Aktiengesellschaft in turn carries a Grundkapital with an amount and a note. All three
' classes keep their serialized state in public XmlElement fields and wrap them in XmlIgnore
' properties. Those properties create an empty child object on first read, while plain strings
' pass through unchanged. A field that is Nothing is left out of the output because IsNullable is
' False, and none of the MakeSchemaCompliant bodies here changes any state.
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' The fixed Guid and ProgId are the identity under which COM clients find this class.
''' ClassInterfaceType.None means clients reach its members only through the implemented
''' _Kapitalgesellschaft interface. Changing either value breaks existing registrations.
''' </summary>
<Serializable(), _
System.Runtime.InteropServices.Guid("6AD3038A-C1D5-40ca-A08F-4F4C025117B9"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Kapitalgesellschaft"), _
System.Xml.Serialization.XmlType("Kapitalgesellschaft", Namespace:="http://www.xjustiz.de")> _
Public Class Kapitalgesellschaft
    Implements _Kapitalgesellschaft


    'OPTIONAL 
    <XmlElement(GetType(Zusatz_Aktiengesellschaft), ElementName:="Zusatz_Aktiengesellschaft", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Zusatz_Aktiengesellschaft As Zusatz_Aktiengesellschaft

    'OPTIONAL 
    <XmlElement(GetType(Zusatz_GmbH), ElementName:="Zusatz_GmbH", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Zusatz_GmbH As Zusatz_GmbH

    'OPTIONAL 
    <XmlElement(ElementName:="Dauer_der_Gesellschaft", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Dauer_der_Gesellschaft As String

    'OPTIONAL 
    <XmlElement(GetType(Sacheinlage), ElementName:="Sacheinlage", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __SacheinlageCollection As SacheinlageCollection

    <XmlIgnore()> _
Public Property Zusatz_Aktiengesellschaft() As Zusatz_Aktiengesellschaft Implements _Kapitalgesellschaft.Zusatz_Aktiengesellschaft

        Get
            If __Zusatz_Aktiengesellschaft Is Nothing Then
                __Zusatz_Aktiengesellschaft = New Zusatz_Aktiengesellschaft
            End If
            Return __Zusatz_Aktiengesellschaft
        End Get
        Set(ByVal value As Zusatz_Aktiengesellschaft)
            __Zusatz_Aktiengesellschaft = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Zusatz_GmbH() As Zusatz_GmbH Implements _Kapitalgesellschaft.Zusatz_GmbH
        Get
            If __Zusatz_GmbH Is Nothing Then
                __Zusatz_GmbH = New Zusatz_GmbH
            End If
            Return __Zusatz_GmbH
        End Get
        Set(ByVal value As Zusatz_GmbH)
            __Zusatz_GmbH = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the object-typed properties, this string is not created on read. It stays Nothing,
    ''' and its element is left out, until a value is assigned. An empty string is not Nothing and
    ''' is written as an empty element.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Dauer_der_Gesellschaft() As String Implements _Kapitalgesellschaft.Dauer_der_Gesellschaft
        Get
            Return __Dauer_der_Gesellschaft
        End Get
        Set(ByVal value As String)
            __Dauer_der_Gesellschaft = value
        End Set
    End Property

    ''' <summary>
    ''' The field uses XmlElement typed as Sacheinlage rather than XmlArray, so each entry is
    ''' written as its own Sacheinlage element directly under Kapitalgesellschaft, with no wrapper
    ''' element. The getter creates an empty collection on first read, and an empty collection
    ''' writes no elements at all.
    ''' </summary>
    <XmlIgnore()> _
Public Property SacheinlageCollection() As SacheinlageCollection Implements _Kapitalgesellschaft.SacheinlageCollection

        Get
            If __SacheinlageCollection Is Nothing Then
                __SacheinlageCollection = New SacheinlageCollection
            End If
            Return __SacheinlageCollection
        End Get
        Set(ByVal value As SacheinlageCollection)
            __SacheinlageCollection = value
        End Set
    End Property


    Public Sub MakeSchemaCompliant()

    End Sub
End Class

<XmlType("Zusatz_Aktiengesellschaft", Namespace:="http://www.xjustiz.de")> _
<Serializable()>
Public Class Zusatz_Aktiengesellschaft
    'OPTIONAL 
    <XmlElement(GetType(Grundkapital), ElementName:="Grundkapital", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Grundkapital As Grundkapital

    <XmlIgnore()> _
Public Property Grundkapital() As Grundkapital

        Get
            If __Grundkapital Is Nothing Then
                __Grundkapital = New Grundkapital
            End If
            Return __Grundkapital
        End Get
        Set(ByVal value As Grundkapital)
            __Grundkapital = value
        End Set
    End Property

    Public Sub MakeSchemaCompliant()

    End Sub
End Class

<XmlType("Grundkapital", Namespace:="http://www.xjustiz.de")> _
<Serializable()>
Public Class Grundkapital

    'REQUIRED 
    <XmlElement(GetType(T_Geldbetrag), ElementName:="Hoehe", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Hoehe As T_Geldbetrag
    'OPTIONAL 

    <XmlElement(ElementName:="Zusatz", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Zusatz As String

    ''' <summary>
    ''' Hoehe is marked REQUIRED, and the getter puts a T_Geldbetrag in place as soon as it is read,
    ''' so the element is present after any access. The empty MakeSchemaCompliant below does not
    ''' read it, so it does not create it.
    ''' </summary>
    <XmlIgnore()> _
Public Property Hoehe() As T_Geldbetrag

        Get
            If __Hoehe Is Nothing Then
                __Hoehe = New T_Geldbetrag
            End If
            Return __Hoehe
        End Get
        Set(ByVal value As T_Geldbetrag)
            __Hoehe = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Zusatz() As String
        Get
            Return __Zusatz
        End Get
        Set(ByVal value As String)
            __Zusatz = value
        End Set
    End Property

    Public Sub MakeSchemaCompliant()

    End Sub
End Class
