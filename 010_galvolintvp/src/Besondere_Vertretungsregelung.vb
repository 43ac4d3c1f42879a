' Holds the optional parts of a special representation rule for XML in the xjustiz namespace: a
' Vertretungsbefugnis text, a Befreiung_von_181BGB value and a Prokura. It also exposes these
' parts to COM clients. XmlSerializer reads and writes the public double-underscore fields. The
' same-named properties are XmlIgnore wrappers that create an empty child on first read. Because
' IsNullable is False, a field left as Nothing is omitted from the XML, so reading a property is
' enough to make its element appear. MakeSchemaCompliant only touches the Vertretungsbefugnis
' branch.
Imports System.ComponentModel
Imports System.Xml.Serialization

<Serializable(), _
System.Runtime.InteropServices.Guid("4FE9EB35-D487-4a04-8C0B-0ABF35077F73"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Besondere_Vertretungsregelung"), _
System.Xml.Serialization.XmlType("Besondere_Vertretungsregelung", Namespace:="http://www.xjustiz.de")> _
Public Class Besondere_Vertretungsregelung
    Implements _Besondere_Vertretungsregelung

    'OPTIONAL 
    <XmlElement(GetType(WLT_String), ElementName:="Vertretungsbefugnis", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Vertretungsbefugnis As WLT_String

    <XmlElement(GetType(T_Befreiung_von_181BGB), ElementName:="Befreiung_von_181BGB", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Befreiung_von_181BGB As T_Befreiung_von_181BGB

    'OPTIONAL 
    <XmlElement(GetType(Prokura), ElementName:="Prokura", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Prokura As Prokura

#Region "---------------------Public implementations properties -----------------------"
    ''' <summary>
    ''' On a fresh object this getter assigns a new WLT_String, so the Vertretungsbefugnis element
    ''' is written even if nothing is set on it. Assigning Nothing through the setter removes the
    ''' element again.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Vertretungsbefugnis() As WLT_String Implements _Besondere_Vertretungsregelung.Vertretungsbefugnis
        Get
            If __Vertretungsbefugnis Is Nothing Then
                __Vertretungsbefugnis = New WLT_String
            End If
            Return __Vertretungsbefugnis
        End Get
        Set(ByVal value As WLT_String)
            __Vertretungsbefugnis = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Befreiung_von_181BGB() As T_Befreiung_von_181BGB Implements _Besondere_Vertretungsregelung.Befreiung_von_181BGB

        Get
            If __Befreiung_von_181BGB Is Nothing Then
                __Befreiung_von_181BGB = New T_Befreiung_von_181BGB
            End If
            Return __Befreiung_von_181BGB
        End Get
        Set(ByVal value As T_Befreiung_von_181BGB)
            __Befreiung_von_181BGB = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Prokura() As Prokura Implements _Besondere_Vertretungsregelung.Prokura
        Get
            If __Prokura Is Nothing Then
                __Prokura = New Prokura
            End If
            Return __Prokura
        End Get
        Set(ByVal value As Prokura)
            __Prokura = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' This goes through the property getter, so a missing Vertretungsbefugnis is created before
    ''' its own MakeSchemaCompliant runs. Befreiung_von_181BGB and Prokura stay as they are,
    ''' including when they are Nothing.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        Me.Vertretungsbefugnis.MakeSchemaCompliant()

    End Sub
End Class
