' Holds the sender and receiver lists of an xdomea.de address block. The collection fields carry
' XmlElement with the item types Absender and Empfaenger, so each entry is written as a sibling
' Absender or Empfaenger element with no wrapping list element. The properties hand out the
' collections and create them on demand.
Option Explicit On 
Option Strict On


Imports System.Xml.Serialization

''' <summary>
''' Adressen- und Versendungsinformationen für die Kommunikation
''' </summary>
<System.Serializable(), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="T_Adress_Informationen", Namespace:="http://www.xdomea.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Adress_Informationen


    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(Absender), ElementName:="Absender", Namespace:="http://www.xdomea.de", IsNullable:=False)> _
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __AbsenderCollection As AbsenderCollection

    ''' <remarks/>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(Empfaenger), ElementName:="Empfaenger", Namespace:="http://www.xdomea.de", IsNullable:=False)> _
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __EmpfaengerCollection As EmpfaengerCollection

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property AbsenderCollection As AbsenderCollection
        Get
            ' The constructor leaves both collections as Nothing. The first read creates an empty
            ' one, so callers can add entries without a null check, and an empty collection
            ' produces no elements at all.
            If __AbsenderCollection Is Nothing Then
                __AbsenderCollection = New AbsenderCollection
            End If
            Return CType(__AbsenderCollection, AbsenderCollection)
        End Get
        Set(ByVal Value As AbsenderCollection)
            __AbsenderCollection = Value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property EmpfaengerCollection As EmpfaengerCollection
        Get
            ' Same on-demand creation for the receiver list; assigning Nothing through the setter
            ' is undone by the next read.
            If __EmpfaengerCollection Is Nothing Then
                __EmpfaengerCollection = New EmpfaengerCollection
            End If
            Return CType(__EmpfaengerCollection, EmpfaengerCollection)
        End Get
        Set(ByVal Value As EmpfaengerCollection)
            __EmpfaengerCollection = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()


    End Sub

    ''' <summary>
    ''' Empty; entries are not validated here.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class
