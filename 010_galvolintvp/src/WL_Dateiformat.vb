' File-format code-list value derived from WLT_String, with its value written as element text and
' two version attributes. The constructor stamps those attributes with defaults that differ from
' the other code lists, and MakeSchemaCompliant only passes the call on to the base class.
Imports System.Xml.Serialization

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="WL_Dateiformat", _
[Namespace]:="http://www.xjustiz.de" _
), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Dateiformat
    Inherits WLT_String
    ''' <summary>
    ''' Unqualified attribute, omitted when Nothing; the constructor sets it to 1.1, not the 1.0
    ''' used by the sibling list types.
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
    ''' XmlText writes this value as the element's text instead of a child element.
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
    ''' After construction, the element serializes with wl_version 1.1 and wl_fassung 0 even if
    ''' nothing else has been set.
    ''' </summary>
    Public Sub New()
        Me.wl_version = "1.1"
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>
    ''' Overloads with the base signature hides WLT_String's method rather than overriding it, so
    ''' only calls made through this type reach this version.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
