' Role-designation code-list entry that extends WLT_Rollenbezeichnung, adds two version attributes
' and a Bezeichnung child, and is exposed to COM through _WL_Rollenbezeichnung. The
' WLT_Rollenbezeichnung property hands back this same object typed as its base class, so COM
' callers can reach inherited members. Whether Bezeichnung is emitted depends on a Specified flag,
' which both the constructor and the setter raise.
Imports System.Xml.Serialization

Imports System.Runtime.InteropServices

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="WL_Rollenbezeichnung", _
[Namespace]:="http://www.xjustiz.de" _
), _
Guid("51D855D4-8942-400d-B372-A277C3C100C4"), _
ClassInterface(ClassInterfaceType.None), ProgId("SELVOLIO.NET.WIN.EHR.WL_Rollenbezeichnung"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Rollenbezeichnung
    Inherits WLT_Rollenbezeichnung
    Implements _WL_Rollenbezeichnung
    ''' <summary>
    ''' Returns Me rather than a copy, so changes made through the returned reference apply to this
    ''' instance.
    ''' </summary>
    Public ReadOnly Property WLT_Rollenbezeichnung() As WLT_Rollenbezeichnung Implements _WL_Rollenbezeichnung.WLT_Rollenbezeichnung
        Get
            Return Me
        End Get
    End Property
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
    ''' XmlSerializer pairs this field with __BezeichnungSpecified by name; while that flag is
    ''' False, the element is left out even when a value is present.
    ''' </summary>
    <XmlElement(ElementName:="Bezeichnung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Bezeichnung] As Bezeichnung
    <XmlIgnoreAttribute()> _
    Public Property Bezeichnung() As Bezeichnung
        Get
            Return Me.__Bezeichnung
        End Get
        Set(ByVal Value As Bezeichnung)
            ' Any assignment, including Nothing, marks the value as specified; a Nothing value is
            ' still not written, because IsNullable is False.
            Me.__Bezeichnung = Value
            Me.__BezeichnungSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML while the serializer still consults it;
    ''' nothing shown here sets it back to False.
    ''' </summary>
    <XmlIgnoreAttribute(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__BezeichnungSpecified] As Boolean

    ''' <summary>
    ''' The version default here is 1.3, unlike the other code lists. The Specified flag starts
    ''' True, so a Bezeichnung is considered for output without the setter having to be called.
    ''' </summary>
    Public Sub New()
        Me.wl_version = "1.3"
        Me.wl_fassung = "0"
        Me.__BezeichnungSpecified = True

    End Sub

    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
