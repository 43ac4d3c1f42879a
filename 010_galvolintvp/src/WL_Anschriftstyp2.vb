' Code-list value extending WL_String in the same XML namespace, with version attributes and text
' content. It redeclares wl_version, wl_fassung and Value under the same names WL_String uses, so
' the base class's fields are separate storage that stays Nothing unless it is set through a
' WL_String reference.
Imports System.Xml.Serialization

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="WL_Anschriftstyp2", _
[Namespace]:="http://www.xdomea.de" _
), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Anschriftstyp2
    Inherits WL_String
    ''' <summary>
    ''' This field hides WL_String's field of the same name; code typed as WL_String sees the other
    ''' field.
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
    ''' Serialized as the element's text content; a Nothing value writes no text.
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
    ''' Only this class's own fields receive the 1.0 and 0 defaults; the same-named fields inherited
    ''' from WL_String are not set.
    ''' </summary>
    Public Sub New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>
    ''' Calls WL_String.MakeSchemaCompliant, whose body is empty, so this has no effect; because it
    ''' is Overloads, a call through a WL_String reference bypasses it.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
