' Base string code-list type with two unqualified version attributes and the value as XML text,
' each a public serialized field wrapped by an XmlIgnore property. Its constructor and
' MakeSchemaCompliant do nothing, so a new instance has all three fields set to Nothing and, when
' serialized, writes neither attributes nor text. The subclasses shown redeclare these fields
' under the same names, which hides these fields rather than reusing them.
Imports System.Xml.Serialization

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="WL_String", _
[Namespace]:="http://www.xdomea.de" _
), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_String
    ''' <summary>
    ''' Omitted from the XML while Nothing; the subclasses write to their own same-named field, not
    ''' this one.
    ''' </summary>
    <XmlAttribute(AttributeName:="wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xdomea.de"), _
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

    <XmlAttribute(AttributeName:="wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xdomea.de"), _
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
    ''' Serialized as the element's text content; a subclass that declares its own Value field hides
    ''' this one.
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
    ''' Leaves the attributes unset; the subclasses shown set their own version defaults in their
    ''' constructors.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Subclasses reach this via MyBase; because it is not Overridable, their same-signature
    ''' versions hide it rather than override it.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub
End Class
