' Holds a single role number for serialization as a Ref_Rollennummer element. Its COM identity
' exposes that property through the implemented interface.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.ComponentModel


<System.Serializable(),  _
Guid("44747DE6-7AD8-4470-8D3F-D8CB58D480FE"),  _
ClassInterface(ClassInterfaceType.None),  _
ProgId("SELVOLIO.NET.WIN.EHR.T_Ref_Rolle"),  _
XmlType(TypeName:="T_Ref_Rolle", Namespace:="http://www.xjustiz.de"),  _
EditorBrowsable(EditorBrowsableState.Advanced)>  _
Public Class T_Ref_Rolle
    Implements _T_Ref_Rolle
	
    <XmlElement(  _
        ElementName:="Ref_Rollennummer", IsNullable:=false, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string",   _
        Namespace:="http://www.xjustiz.de"),  _
    EditorBrowsable(EditorBrowsableState.Advanced)>  _
    Public __Ref_Rollennummer As String
	
    <XmlIgnore()>  _
    Public Property Ref_Rollennummer() As String Implements _T_Ref_Rolle.Ref_Rollennummer
        Get
            Return Me.__Ref_Rollennummer
        End Get
        Set(ByVal value As String)
            Me.__Ref_Rollennummer = value
        End Set
    End Property
	
    Public Sub New()
        MyBase.New()
        ' Starting from an empty string makes Ref_Rollennummer appear as an empty element even
        ' when no number is ever set. XmlSerializer also relies on this parameterless constructor.
        Me.Ref_Rollennummer = String.Empty
    End Sub
	
    Public Sub New(ByVal rollenNummer As String)
        MyBase.New()
        ' The argument is stored unchanged. Passing Nothing leaves the field Nothing, and the
        ' element is then omitted.
        Me.Ref_Rollennummer = rollenNummer
    End Sub
	
    Public Overloads Sub MakeSchemaCompliant()
    End Sub
End Class
