' A serializable container for the partnership additions: an optional Zusatz_KG and an optional
' Zusatz_EWIV, written as child elements in the xjustiz namespace. Its properties create an empty
' child on first read, which is enough to make that element appear in the XML. MakeSchemaCompliant
' has an empty body. It therefore does not reach into Zusatz_KG and does not trigger the default
' Kommanditist entry that Zusatz_KG.MakeSchemaCompliant adds to an empty list.
Imports System.ComponentModel
Imports System.Xml.Serialization

<Serializable(), _
System.Runtime.InteropServices.Guid("A7AC42E0-0C30-4c0c-88EA-C03873A2F6BE"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Personengesellschaft"), _
System.Xml.Serialization.XmlType("Personengesellschaft", Namespace:="http://www.xjustiz.de")> _
Public Class Personengesellschaft
    Implements _Personengesellschaft


    'OPTIONAL 
    <XmlElement(GetType(Zusatz_KG), ElementName:="Zusatz_KG", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Zusatz_KG As Zusatz_KG

    'OPTIONAL 
    <XmlElement(GetType(Zusatz_EWIV), ElementName:="Zusatz_EWIV", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Zusatz_EWIV As Zusatz_EWIV

    ''' <summary>
    ''' Assigning Nothing here drops the Zusatz_KG element from the output again.
    ''' </summary>
    <XmlIgnore()> _
Public Property Zusatz_KG() As Zusatz_KG Implements _Personengesellschaft.Zusatz_KG

        Get
            If __Zusatz_KG Is Nothing Then
                __Zusatz_KG = New Zusatz_KG
            End If
            Return __Zusatz_KG
        End Get
        Set(ByVal value As Zusatz_KG)
            __Zusatz_KG = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Zusatz_EWIV() As Zusatz_EWIV Implements _Personengesellschaft.Zusatz_EWIV

        Get
            If __Zusatz_EWIV Is Nothing Then
                __Zusatz_EWIV = New Zusatz_EWIV
            End If
            Return __Zusatz_EWIV
        End Get
        Set(ByVal value As Zusatz_EWIV)
            __Zusatz_EWIV = value
        End Set
    End Property


    Public Sub MakeSchemaCompliant()

    End Sub

End Class
