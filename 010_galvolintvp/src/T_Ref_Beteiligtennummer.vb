' Wraps one reference-number string for the Ref_Beteiligtennummer element; the serialized public
' field sits behind an XmlIgnore property.
Imports System.Xml.Serialization

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="T_Ref_Beteiligtennummer", _
[Namespace]:="http://www.xjustiz.de" _
), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Ref_Beteiligtennummer

    <XmlElement(ElementName:="Ref_Beteiligtennummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Ref_Beteiligtennummer] As String
    <XmlIgnoreAttribute()> _
    Public Property Ref_Beteiligtennummer() As String
        Get
            Return Me.__Ref_Beteiligtennummer
        End Get
        Set(ByVal Value As String)
            Me.__Ref_Beteiligtennummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Starting from an empty string instead of Nothing means the element appears, empty, even when
    ''' no number has been set.
    ''' </summary>
    Public Sub New()
        Me.Ref_Beteiligtennummer = String.Empty
    End Sub

    Public Sub MakeSchemaCompliant()

    End Sub
End Class
