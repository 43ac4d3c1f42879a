' Represents a WL_Familienstand value on top of WLT_String: Value becomes the element's text, and
' wl_version and wl_fassung are written as attributes of the same element. The constructor seeds
' both attributes, so every new instance serializes them. MakeSchemaCompliant hands over to the
' base class.
Option Strict Off
Option Explicit On

<System.Serializable(),  _
System.Xml.Serialization.XmlType(TypeName:="WL_Familienstand", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class WL_Familienstand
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
    ''' XmlText turns Value into the element's character content. With Value left Nothing, the
    ''' element carries only its two attributes.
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
        ' Unlike the sibling WL_ classes, which default to "1.0", this type starts at wl_version
        ' "1.2", with wl_fassung "0". Both are overwritten by attribute values read from input or
        ' assigned by callers.
        Me.wl_version = "1.2"
        Me.wl_fassung = "0"
    End Sub
	
    ''' <summary>
    ''' Same signature as the base method, so Overloads hides it. The MyBase call keeps behaviour
    ''' identical whichever reference type the caller uses.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
