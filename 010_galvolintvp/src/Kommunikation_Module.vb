' Describes the sender and the receiver of a message as xdomea.de element types. Each holds a
' Referenz string plus a Referenzart value; Absender uses the type Referenzart and Empfaenger uses
' Referenzart2. Both constructors start with an empty Referenz and assign the XDOMEA member
' through the property, which also flags Referenzart for output. MakeSchemaCompliant is empty in
' both classes.
Option Explicit On 
Option Strict On

Imports System.Xml.Serialization

''' <summary>
''' Eine Klasse, die alle Kommunikationsdaten zum Sender einer Nachricht enthält
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Absender", Namespace:="http://www.xdomea.de")> _
Public Class Absender

    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Referenz", Namespace:="http://www.xdomea.de", DataType:="string", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Referenz As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Referenzart", Namespace:="http://www.xdomea.de", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Referenzart As galvolin.tvp.Referenzart
    ''' <summary>
    ''' Serializer flag for Referenzart, paired by the name-plus-"Specified" rule. False would omit
    ''' the element, but the property setter, and so the constructor, sets it True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __ReferenzartSpecified As Boolean

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Referenz() As String
        Get
            Return CType(__Referenz, String)
        End Get
        Set(ByVal Value As String)
            __Referenz = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Referenzart() As galvolin.tvp.Referenzart
        Get
            Return CType(__Referenzart, galvolin.tvp.Referenzart)
        End Get
        Set(ByVal Value As galvolin.tvp.Referenzart)
            __Referenzart = Value
            ' Every assignment, including one made while deserializing through the field path,
            ' leaves the Referenzart element included in later output.
            __ReferenzartSpecified = True
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' An empty string rather than Nothing: with IsNullable False, a Nothing Referenz would
        ' drop the element, while an empty string writes an empty Referenz element.
        Me.Referenz = String.Empty
        Me.Referenzart = galvolin.tvp.Referenzart.XDOMEA
    End Sub

    Public Sub MakeSchemaCompliant()

    End Sub
End Class

''' <summary>
''' Eine Klasse, die alle Kommunikationsdaten zum Empfänger einer Nachricht enthält
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Empfaenger", Namespace:="http://www.xdomea.de")> _
Public Class Empfaenger

    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Referenz", Namespace:="http://www.xdomea.de", DataType:="string", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Referenz As String

    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Referenzart", Namespace:="http://www.xdomea.de", IsNullable:=False), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Referenzart As galvolin.tvp.Referenzart2
    ''' <summary>
    ''' Same name-plus-"Specified" pairing as in Absender, here controlling whether the Referenzart2
    ''' value is written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __ReferenzartSpecified As Boolean

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Referenz() As String
        Get
            Return CType(__Referenz, String)
        End Get
        Set(ByVal Value As String)
            __Referenz = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Referenzart() As galvolin.tvp.Referenzart2
        Get
            Return CType(__Referenzart, galvolin.tvp.Referenzart2)
        End Get
        Set(ByVal Value As galvolin.tvp.Referenzart2)
            __Referenzart = Value
            __ReferenzartSpecified = True
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        Me.Referenz = String.Empty
        ' Assigning through the property rather than the field is what makes
        ' __ReferenzartSpecified True for every new Empfaenger.
        Me.Referenzart = galvolin.tvp.Referenzart2.XDOMEA

    End Sub

    ''' <summary>
    ''' Empty; nothing is adjusted before serialization.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class
