' Defines a text element in the xdomea.de namespace that carries the attributes wl_version and
' wl_fassung. It builds on WL_String rather than on the WLT_String base used by the xjustiz.de
' wrappers. The string Value becomes the element text, and the constructor presets both
' attributes.
Option Explicit On 
Option Strict On

Imports System.Xml.Serialization

''' <summary>
''' Klasse, die die Kennzeichnung des Vorganges, der über eine Telekommunikationsleitung übertragen wird, enthält
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="WL_Telekennzeichnung", Namespace:="http://www.xdomea.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Telekennzeichnung
    Inherits WL_String


    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_version", Namespace:="http://www.xdomea.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, AttributeName:="wl_fassung", Namespace:="http://www.xdomea.de", DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlText(DataType:="string"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_version() As String
        Get
            Return CType(__wl_version, String)
        End Get
        Set(ByVal Value As String)
            __wl_version = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_fassung() As String
        Get
            Return CType(__wl_fassung, String)
        End Get
        Set(ByVal Value As String)
            __wl_fassung = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Value() As String
        Get
            ' The backing field is marked XmlText, so this value is written as the element's
            ' content; if it is Nothing, no text is written.
            Return CType(__Value, String)
        End Get
        Set(ByVal Value As String)
            __Value = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' The serializer also runs this constructor before reading, so a document missing either
        ' attribute keeps "1.0" or "0".
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>
    ''' Hides the WL_String method instead of overriding it, so a call through a WL_String reference
    ''' skips this method; the result is the same because this version only delegates.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()

        MyBase.MakeSchemaCompliant()
    End Sub

End Class
