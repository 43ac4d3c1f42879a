' Serializable decision-tenor type made of four independent lists. Each list has a public
' serialized field and an XmlIgnore property that creates an empty list on first read. A list that
' was never read or assigned stays Nothing and, because IsNullable is False, produces no elements;
' a list that exists but is empty also writes nothing. The constructor and MakeSchemaCompliant
' leave all four fields untouched, so any list that is needed must be obtained through its
' property first.
Imports System.Xml.Serialization

<System.Serializable(), _
XmlTypeAttribute( _
TypeName:="T_Entscheidungstenor", _
[Namespace]:="http://www.xjustiz.de" _
), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Entscheidungstenor

    ''' <summary>
    ''' Each T_Ref_Rolle item becomes its own Betroffener element, written inline without a
    ''' container element.
    ''' </summary>
    <XmlElement(GetType(T_Ref_Rolle), ElementName:="Betroffener", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__BetroffenerCollection] As T_Ref_RolleCollection
    <XmlIgnore()> _
    Public Property BetroffenerCollection() As T_Ref_RolleCollection
        Get
            If Me.__BetroffenerCollection Is Nothing Then Me.__BetroffenerCollection = New T_Ref_RolleCollection()
            Return Me.__BetroffenerCollection
        End Get
        Set(ByVal Value As T_Ref_RolleCollection)
            Me.__BetroffenerCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Each Ergebnis item is written as a separate Ergebnis element, with no wrapper.
    ''' </summary>
    <XmlElement(GetType(Ergebnis), ElementName:="Ergebnis", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__ErgebnisCollection] As ErgebnisCollection
    <XmlIgnore()> _
    Public Property ErgebnisCollection() As ErgebnisCollection
        Get
            If Me.__ErgebnisCollection Is Nothing Then Me.__ErgebnisCollection = New ErgebnisCollection()
            Return Me.__ErgebnisCollection
        End Get
        Set(ByVal Value As ErgebnisCollection)
            Me.__ErgebnisCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' The items are plain strings, each written as one Sonstiger_Entscheidungsinhalt element.
    ''' </summary>
    <XmlElement(GetType(String), ElementName:="Sonstiger_Entscheidungsinhalt", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__Sonstiger_EntscheidungsinhaltCollection] As Sonstiger_EntscheidungsinhaltCollection
    <XmlIgnore()> _
    Public Property [Sonstiger_EntscheidungsinhaltCollection]() As Sonstiger_EntscheidungsinhaltCollection
        Get
            If Me.__Sonstiger_EntscheidungsinhaltCollection Is Nothing Then Me.__Sonstiger_EntscheidungsinhaltCollection = New Sonstiger_EntscheidungsinhaltCollection()
            Return Me.__Sonstiger_EntscheidungsinhaltCollection
        End Get
        Set(ByVal Value As Sonstiger_EntscheidungsinhaltCollection)
            Me.__Sonstiger_EntscheidungsinhaltCollection = Value
        End Set
    End Property

    <XmlElement(GetType(Anordnungsinhalt), ElementName:="Anordnungsinhalt", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public [__AnordnungsinhaltCollection] As AnordnungsinhaltCollection
    ''' <summary>
    ''' As with the other lists, the getter replaces Nothing with a new list, so assigning Nothing
    ''' through the setter lasts only until the next read.
    ''' </summary>
    <XmlIgnore()> _
    Public Property AnordnungsinhaltCollection() As AnordnungsinhaltCollection
        Get
            If Me.__AnordnungsinhaltCollection Is Nothing Then Me.__AnordnungsinhaltCollection = New AnordnungsinhaltCollection()
            Return Me.__AnordnungsinhaltCollection
        End Get
        Set(ByVal Value As AnordnungsinhaltCollection)
            Me.__AnordnungsinhaltCollection = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub MakeSchemaCompliant()

    End Sub


End Class
