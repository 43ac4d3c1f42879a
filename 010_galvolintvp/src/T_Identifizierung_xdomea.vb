' Defines an identification record for XML serialization: an ID string plus a Referenz child whose
' gehoert_zu string is written as a nested element, all in the type's namespace. XmlSerializer
' reads and writes the public double-underscore fields. The same-named properties carry XmlIgnore,
' so no value is written twice. Callers work through the properties, and COM clients reach the
' class only through the interface it implements.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' ClassInterfaceType.None suppresses the automatic class interface, so COM clients see only
''' members mapped onto the implemented interface, here ID and Referenz.
''' </summary>
<System.Serializable(),  _
Guid("BF1A80D3-6CE8-4682-B4D6-24FCF9E40939"),  _
ClassInterface(ClassInterfaceType.None),  _
ProgId("SELVOLIO.NET.WIN.EHR.T_Identifizierung"),  _
XmlType(TypeName:="T_Identifizierung", Namespace:="http://www.xdomea.de"),  _
EditorBrowsable(EditorBrowsableState.Advanced)>  _
Public Class T_Identifizierung
    Implements _T_Identifizierung
	
    <XmlElement(  _
        ElementName:="ID", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:=  _
        "http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __ID As String
	
    <XmlElement(  _
        ElementName:="Referenz", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Type:=GetType(Referenz),  _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Referenz As Referenz
	
    <XmlIgnore()>  _
    Public Property ID() As String Implements _T_Identifizierung.ID
        Get
            Return Me.__ID
        End Get
        Set(ByVal value As String)
            Me.__ID = value
        End Set
    End Property
	
    <XmlIgnore()>  _
    Public Property Referenz() As Referenz Implements _T_Identifizierung.Referenz
        Get
            ' Reading Referenz creates an empty Referenz when none is set, and from then on a
            ' Referenz element is written because the field is no longer Nothing. Assigning
            ' Nothing drops the element again until the next read.
            If Me.__Referenz Is Nothing Then
                Me.__Referenz = New Referenz()
            End If
            Return Me.__Referenz
        End Get
        Set(ByVal value As Referenz)
            Me.__Referenz = value
        End Set
    End Property
	
    Public Sub New()
        MyBase.New()
    End Sub
	
    Public Overloads Sub MakeSchemaCompliant()
    End Sub
End Class

<System.Serializable(),  _
XmlType(TypeName:="Referenz", Namespace:="http://www.xdomea.de")>  _
Public Class Referenz
	
    <XmlElement(  _
        ElementName:="gehoert_zu", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xdomea.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __gehoert_zu As String
	
    <XmlIgnore()>  _
    Public Property gehoert_zu() As String
        Get
            Return Me.__gehoert_zu
        End Get
        Set(ByVal value As String)
            Me.__gehoert_zu = value
        End Set
    End Property
	
    Public Sub New()
        MyBase.New()
    End Sub
	
    Public Sub MakeSchemaCompliant()
    End Sub
End Class
