' Represents a WL_Sachliche_Erweiterung_Prokura value on top of WLT_String: Value becomes the
' element's text, and wl_version and wl_fassung are written as attributes of the same element. The
' constructor seeds both attributes, so every new instance serializes them. MakeSchemaCompliant
' hands over to the base class.
Option Strict Off
Option Explicit On

<System.Serializable(),  _
System.Xml.Serialization.XmlType(TypeName:="WL_Sachliche_Erweiterung_Prokura", Namespace:="http://www.xjustiz.de"),  _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>  _
Public Class WL_Sachliche_Erweiterung_Prokura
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
    ''' XmlText writes Value as the element's inner text rather than as a nested element. Nothing
    ''' yields an element without text.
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
        ' New instances carry wl_version "1.0" and wl_fassung "0". Callers can replace them, and
        ' reading XML that supplies these attributes overwrites them after construction.
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub
	
    ''' <summary>
    ''' Hides the equally named base method by signature and delegates to it, so both call paths
    ''' reach the base implementation.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
