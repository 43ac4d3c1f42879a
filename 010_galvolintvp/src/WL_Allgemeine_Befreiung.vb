' Code-list value derived from WLT_String. It is serialized with two version attributes, and the
' value itself becomes the element's text. The constructor stamps the attribute defaults, and
' MakeSchemaCompliant only passes the call on to the base class.
Imports System.Xml.Serialization

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="WL_Allgemeine_Befreiung", _
[Namespace]:="http://www.xjustiz.de" _
), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Allgemeine_Befreiung
    Inherits WLT_String
    ''' <summary>
    ''' Written as an unqualified attribute and left out when Nothing; a freshly constructed
    ''' instance writes wl_version as 1.0.
    ''' </summary>
    <XmlAttribute(AttributeName:="wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__wl_version] As String
    <XmlIgnoreAttribute()> _
    Public Property [wl_version]() As String
        Get
            Return Me.__wl_version
        End Get
        Set(ByVal Value As String)
            Me.__wl_version = Value
        End Set
    End Property

    <XmlAttribute(AttributeName:="wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__wl_fassung] As String
    <XmlIgnoreAttribute()> _
    Public Property [wl_fassung]() As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(ByVal Value As String)
            Me.__wl_fassung = Value
        End Set
    End Property


    ''' <summary>
    ''' XmlText makes this string the element's character content rather than a child element; when
    ''' it is Nothing, no text is written.
    ''' </summary>
    <XmlTextAttribute(DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Value] As String
    <XmlIgnoreAttribute()> _
    Public Property [Value]() As String
        Get
            Return Me.__Value
        End Get
        Set(ByVal Value As String)
            Me.__Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Because of these defaults, a new, unedited instance serializes with wl_version 1.0 and
    ''' wl_fassung 0 already present.
    ''' </summary>
    Public Sub New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>
    ''' Declaring this Overloads with the same signature hides the base method instead of overriding
    ''' it, so a call made through a WLT_String reference runs only the base version.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub

End Class
