' Represents a WL_Dokumentart_Register value on top of WLT_String: Value becomes the element's
' text, and wl_version and wl_fassung are written as attributes of the same element. The
' constructor seeds both attributes, so every new instance serializes them. MakeSchemaCompliant
' hands over to the base class.
Option Strict Off
Option Explicit On

<System.Serializable(),  _
System.Xml.Serialization.XmlType(TypeName:="WL_Dokumentart_Register", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class WL_Dokumentart_Register
    Inherits WLT_String
	
    <System.Xml.Serialization.XmlAttribute(  _
        AttributeName:="wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string",   _
        Namespace:="http://www.xjustiz.de"),  _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __wl_version As String
	
    <System.Xml.Serialization.XmlAttribute(  _
        AttributeName:="wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string",   _
        Namespace:="http://www.xjustiz.de"),  _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __wl_fassung As String
	
    ''' <summary>
    ''' XmlText maps Value to the element's text content instead of a child element. An instance
    ''' whose Value is Nothing writes the element with attributes only.
    ''' </summary>
    <System.Xml.Serialization.XmlText(DataType:="string"),  _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public __Value As String
	
    <System.Xml.Serialization.XmlIgnore()>  _
    Public Property wl_version() As String
        Get
            Return Me.__wl_version
        End Get
        Set(ByVal value As String)
            Me.__wl_version = value
        End Set
    End Property
	
    <System.Xml.Serialization.XmlIgnore()>  _
    Public Property wl_fassung() As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(ByVal value As String)
            Me.__wl_fassung = value
        End Set
    End Property
	
    <System.Xml.Serialization.XmlIgnore()>  _
    Public Property Value() As String
        Get
            Return Me.__Value
        End Get
        Set(ByVal value As String)
            Me.__Value = value
        End Set
    End Property
	
    Public Sub New()
        MyBase.New()
        ' Defaults here are wl_version "1.0" and wl_fassung "0". A caller may overwrite them, and
        ' deserialization replaces them with the input's attribute values whenever those
        ' attributes are present.
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub
	
    ''' <summary>
    ''' Hides the base method with an identical signature and forwards to it. Callers get the same
    ''' base behaviour whether they hold this type or a WLT_String reference.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
