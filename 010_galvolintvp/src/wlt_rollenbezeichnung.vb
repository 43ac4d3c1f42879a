' Holds a role designation as a Bezeichnung child element, with optional wl_version and wl_fassung
' attributes on the enclosing element. Unlike the classes derived from WLT_String, it inherits
' nothing, implements its own COM interface, and writes its text as a child element rather than as
' element content.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.ComponentModel


<System.Serializable(),  _
Guid("40ECDB1E-60F8-4dab-A9AD-6276DD94F95F"),  _
ClassInterface(ClassInterfaceType.None),  _
ProgId("SELVOLIO.NET.WIN.EHR.WLT_Rollenbezeichnung"),  _
XmlType(TypeName:="WLT_Rollenbezeichnung", Namespace:="http://www.xjustiz.de"),  _
EditorBrowsable(EditorBrowsableState.Advanced)>  _
Public Class WLT_Rollenbezeichnung
    Implements _WLT_Rollenbezeichnung
	
    ''' <summary>
    ''' The attribute fields are never seeded here, so both attributes stay out of the output until
    ''' a caller assigns them. For example, a new instance with only Bezeichnung set writes just the
    ''' Bezeichnung element.
    ''' </summary>
    <XmlAttribute(  _
        AttributeName:="wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string",   _
        Namespace:="http://www.xjustiz.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __wl_version As String
	
    <XmlAttribute(  _
        AttributeName:="wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string",   _
        Namespace:="http://www.xjustiz.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __wl_fassung As String
	
    <XmlElement(  _
        ElementName:="Bezeichnung", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xjustiz.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Bezeichnung As String
	
    <XmlIgnore()>  _
    Public Property wl_version() As String
        Get
            Return Me.__wl_version
        End Get
        Set(ByVal value As String)
            Me.__wl_version = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property wl_fassung() As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(ByVal value As String)
            Me.__wl_fassung = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Bezeichnung() As String Implements _WLT_Rollenbezeichnung.Bezeichnung
        Get
            Return Me.__Bezeichnung
        End Get
        Set(ByVal Value As String)
            Me.__Bezeichnung = Value
        End Set
    End Property
	
    Public Sub New()
        MyBase.New()
        ' Bezeichnung starts empty rather than Nothing, so a Bezeichnung element is always
        ' written. Through COM only Bezeichnung is reachable, since the attribute properties carry
        ' no Implements clause.
        Me.Bezeichnung = String.Empty
    End Sub
	
    Public Overloads Sub MakeSchemaCompliant()
    End Sub
End Class
