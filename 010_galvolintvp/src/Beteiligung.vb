' Models one XJustiz Beteiligung element: a list of Rolle entries plus one T_Beteiligter.
' XmlSerializer writes the public double-underscore fields, while the XmlIgnore properties give
' callers lazily created access to them. MakeSchemaCompliant walks down into the roles and the
' participant so that each child object exists before serialization.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

<Serializable(), _
Guid("CC8FA481-97EA-436e-9EDF-CE45DCFCE5C7"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SELVOLIO.NET.WIN.EHR.Beteiligung"), _
XmlType(TypeName:="Beteiligung", Namespace:="http://www.xjustiz.de")> _
Public Class Beteiligung
    Implements _Beteiligung

#Region "Private Members"

    ''' <summary>
    ''' Each Rolle in the collection is written as its own Rolle element directly inside
    ''' Beteiligung, with no wrapper element.
    ''' </summary>
    <XmlElement(ElementName:="Rolle", Namespace:="http://www.xjustiz.de", Type:=GetType(Rolle), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __RolleCollection As RolleCollection

    <XmlElement(ElementName:="Beteiligter", Namespace:="http://www.xjustiz.de", Type:=GetType(T_Beteiligter), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Beteiligter As T_Beteiligter

#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()

    End Sub
#End Region

#Region "NET-Framework properties"
    <XmlIgnore()> _
    Public Property RolleCollection() As RolleCollection Implements _Beteiligung.RolleCollection
        Get
            If __RolleCollection Is Nothing Then __RolleCollection = New RolleCollection
            Return __RolleCollection
        End Get
        Set(ByVal value As RolleCollection)
            __RolleCollection = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Beteiligter() As T_Beteiligter Implements _Beteiligung.Beteiligter
        Get
            ' Reading this property alone creates a T_Beteiligter. The field is then no longer
            ' Nothing, so the serializer writes a Beteiligter element even if nothing was set.
            If __Beteiligter Is Nothing Then __Beteiligter = New T_Beteiligter
            Return __Beteiligter
        End Get
        Set(ByVal value As T_Beteiligter)
            __Beteiligter = value
        End Set
    End Property
#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' An empty list gets one entry from Add, which is made compliant at once. Otherwise every
    ''' existing Rolle is brought in line and none are added; for example, three roles stay three.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

        If Me.RolleCollection.Count = 0 Then
            Me.RolleCollection.Add.MakeSchemaCompliant()
        Else
            For Each mItem As Rolle In Me.RolleCollection

                mItem.MakeSchemaCompliant()
            Next mItem
        End If

        Me.Beteiligter.MakeSchemaCompliant()

    End Sub
#End Region


End Class
