' Represents a WL_Besondere_Befreiung value on top of WLT_String: Value becomes the element's
' text, and wl_version and wl_fassung are written as attributes of the same element. The
' constructor seeds both attributes, so every new instance serializes them. MakeSchemaCompliant
' hands over to the base class.
Option Strict Off
Option Explicit On

<System.Serializable(),  _
System.Xml.Serialization.XmlType(TypeName:="WL_Besondere_Befreiung", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class WL_Besondere_Befreiung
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
    ''' XmlText makes Value the element's character content rather than a child element. While it is
    ''' Nothing, the element is written with no text.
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
        ' These defaults are written as wl_version "1.0" and wl_fassung "0" unless the caller
        ' overwrites them. When reading, attribute values present in the input replace them,
        ' because they are assigned after this constructor runs.
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub
	
    ''' <summary>
    ''' Overloads with the same signature hides the base method by signature. Forwarding through
    ''' MyBase means a call made through this type or through a WLT_String reference runs the same
    ''' base code.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
