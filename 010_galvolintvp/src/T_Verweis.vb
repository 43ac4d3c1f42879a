' Defines an xdomea.de reference entry holding an ID and a Bemerkung text. Both are plain strings
' kept in serialized fields and exposed through XmlIgnore properties that only pass the values
' through.
Option Explicit On
Option Strict On
Imports System.Xml.Serialization

''' <summary>
''' ID und Bemerkung eines anderen Verweises
''' </summary>
<Serializable(), _
XmlTypeAttribute(TypeName:="T_Verweis", Namespace:="http://www.xdomea.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Verweis
    Inherits Object

    ''' <summary>
    ''' ID eines anderen Verweises
    ''' </summary>
    <XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="ID", Namespace:="http://www.xdomea.de", DataType:="string", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __ID As String

    ''' <summary>
    ''' Bemerkung eines anderen Verweises
    ''' </summary>
    <XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Bemerkung", Namespace:="http://www.xdomea.de", DataType:="string", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Bemerkung As String

    ''' <summary>
    ''' ID eines anderen Verweises
    ''' </summary>
    <XmlIgnore()> _
    Public Property ID() As String
        Get
            Return CType(__ID, String)
        End Get
        Set(ByVal Value As String)
            __ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Bemerkung eines anderen Verweises
    ''' </summary>
    <XmlIgnore()> _
    Public Property Bemerkung() As String
        Get
            Return CType(__Bemerkung, String)
        End Get
        Set(ByVal Value As String)
            __Bemerkung = Value
        End Set
    End Property

    ''' <summary>
    ''' Neither field is initialized, so both start as Nothing. Because both are declared IsNullable
    ''' False, a new instance is serialized with no ID or Bemerkung element until they are set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Empty, so missing ID or Bemerkung values are left as they are.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub
End Class
