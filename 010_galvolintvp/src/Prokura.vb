' Describes a Prokura for XML with two optional parts: a Sachliche_Erweiterung_Prokura held as
' WLT_String and an Oertliche_Beschraenkung held as plain text. The WLT_String property creates
' its value on first read, so reading it is enough to have the element written. The string stays
' Nothing, and absent from the XML, until it is set. MakeSchemaCompliant has an empty body, and
' Besondere_Vertretungsregelung.MakeSchemaCompliant does not call it.
Imports System.Xml.Serialization
Imports System.ComponentModel
<Serializable(), _
System.Runtime.InteropServices.Guid("07F46300-B24E-4bfc-B81E-E8D289DF5E5E"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Prokura"), _
System.Xml.Serialization.XmlType("Prokura", Namespace:="http://www.xjustiz.de")> _
Public Class Prokura
    Implements _Prokura

    'OPTIONAL 
    <XmlElement(GetType(WLT_String), ElementName:="Sachliche_Erweiterung_Prokura", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Sachliche_Erweiterung_Prokura As WLT_String


    'OPTIONAL 
    <XmlElement(ElementName:="Oertliche_Beschraenkung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Oertliche_Beschraenkung As String

    <XmlIgnore()> _
    Public Property Sachliche_Erweiterung_Prokura() As WLT_String Implements _Prokura.Sachliche_Erweiterung_Prokura
        Get
            If __Sachliche_Erweiterung_Prokura Is Nothing Then
                __Sachliche_Erweiterung_Prokura = New WLT_String
            End If
            Return __Sachliche_Erweiterung_Prokura
        End Get
        Set(ByVal value As WLT_String)
            __Sachliche_Erweiterung_Prokura = value
        End Set
    End Property

    ''' <summary>
    ''' An empty string is written as an empty Oertliche_Beschraenkung element; only Nothing leaves
    ''' the element out.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Oertliche_Beschraenkung() As String Implements _Prokura.Oertliche_Beschraenkung
        Get
            Return __Oertliche_Beschraenkung
        End Get
        Set(ByVal value As String)
            __Oertliche_Beschraenkung = value
        End Set
    End Property
    Public Sub MakeSchemaCompliant()

    End Sub

End Class
