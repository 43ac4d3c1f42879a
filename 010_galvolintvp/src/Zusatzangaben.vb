' The top container for the legal-form additions, holding optional Kapitalgesellschaft,
' Personengesellschaft and Genossenschaft sections that serialize as child elements in the xjustiz
' namespace. Like the classes it holds, it keeps serialized state in public fields and exposes
' XmlIgnore properties that create an empty section on first read. Its MakeSchemaCompliant reaches
' the three sections in turn.
Imports System.ComponentModel
Imports System.Xml.Serialization

<Serializable(), _
System.Runtime.InteropServices.Guid("18954934-7219-4119-A696-D388FF740CDF"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Zusatzangaben"), _
System.Xml.Serialization.XmlType("Zusatzangaben", Namespace:="http://www.xjustiz.de")> _
Public Class Zusatzangaben
    Implements _Zusatzangaben


    'OPTIONAL 
    <XmlElement(GetType(Kapitalgesellschaft), ElementName:="Kapitalgesellschaft", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Kapitalgesellschaft As Kapitalgesellschaft

    'OPTIONAL 
    <XmlElement(GetType(Personengesellschaft), ElementName:="Personengesellschaft", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Personengesellschaft As Personengesellschaft

    'OPTIONAL 
    <XmlElement(GetType(Genossenschaft), ElementName:="Genossenschaft", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Genossenschaft As Genossenschaft

    <XmlIgnore()> _
Public Property Kapitalgesellschaft() As Kapitalgesellschaft Implements _Zusatzangaben.Kapitalgesellschaft

        Get
            If __Kapitalgesellschaft Is Nothing Then
                __Kapitalgesellschaft = New Kapitalgesellschaft
            End If
            Return __Kapitalgesellschaft
        End Get
        Set(ByVal value As Kapitalgesellschaft)
            __Kapitalgesellschaft = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Personengesellschaft() As Personengesellschaft Implements _Zusatzangaben.Personengesellschaft

        Get
            If __Personengesellschaft Is Nothing Then
                __Personengesellschaft = New Personengesellschaft
            End If
            Return __Personengesellschaft
        End Get
        Set(ByVal value As Personengesellschaft)
            __Personengesellschaft = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Genossenschaft() As Genossenschaft Implements _Zusatzangaben.Genossenschaft

        Get
            If __Genossenschaft Is Nothing Then
                __Genossenschaft = New Genossenschaft
            End If
            Return __Genossenschaft
        End Get
        Set(ByVal value As Genossenschaft)
            __Genossenschaft = value
        End Set
    End Property


    ''' <summary>
    ''' Each call goes through a getter, so afterwards all three sections are non-null and each is
    ''' written as an element. A caller that wants only one section in the output has to set the
    ''' others to Nothing after this call. The Kapitalgesellschaft and Personengesellschaft calls do
    ''' nothing more, because those method bodies are empty.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        Me.Kapitalgesellschaft.MakeSchemaCompliant()
        Me.Personengesellschaft.MakeSchemaCompliant()
        Me.Genossenschaft.MakeSchemaCompliant()
    End Sub
End Class
