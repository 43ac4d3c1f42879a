' Holds one Rollen_ID element with two text children, ID and Ref_Instanznummer. Both start as
' empty strings, so a new instance writes both elements. There are no complex children, so
' MakeSchemaCompliant has nothing to create; it exists so that callers can treat this type like
' the others.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

<Serializable(), _
Guid("3A762C6C-C54B-4319-BB26-3BBC9DCEC4E7"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SELVOLIO.NET.WIN.EHR.Rollen_ID"), _
XmlType(TypeName:="Rollen_ID", Namespace:="http://www.xjustiz.de")> _
Public Class Rollen_ID
    Implements _Rollen_ID

#Region "Private Members"

    ''' <summary>
    ''' Neither string is nullable. Setting either one back to Nothing drops its element from the
    ''' output rather than writing it empty.
    ''' </summary>
    <XmlElement(ElementName:="ID", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __ID As String

    <XmlElement(ElementName:="Ref_Instanznummer", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Ref_Instanznummer As String

#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()
        Me.ID = String.Empty
        Me.Ref_Instanznummer = String.Empty

    End Sub
#End Region

#Region "NET-Framework properties"
    <XmlIgnore()> _
    Public Property ID() As String Implements _Rollen_ID.ID
        Get
            Return __ID
        End Get
        Set(ByVal value As String)
            __ID = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Ref_Instanznummer() As String Implements _Rollen_ID.Ref_Instanznummer
        Get
            Return __Ref_Instanznummer
        End Get
        Set(ByVal value As String)
            __Ref_Instanznummer = value
        End Set
    End Property
#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' This method is empty because both members are strings already set by the constructor, so
    ''' calling it changes nothing.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

    End Sub
#End Region


End Class
