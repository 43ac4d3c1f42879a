' Represents the Verfahrensdaten element: a Verfahrensnummer string and three repeated lists of
' Instanzdaten, Beteiligung and Termin. The list properties create their collections on first
' read, and XmlSerializer writes each entry as its own element directly under Verfahrensdaten.
' MakeSchemaCompliant reaches only the Instanzdaten list, ensuring at least one entry and
' recursing into each; the Beteiligung and Termin lists are left untouched.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

<Serializable(), _
Guid("78178725-E695-4514-8099-1972B4F31EDB"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SELVOLIO.NET.WIN.EHR.Verfahrensdaten"), _
XmlType(TypeName:="Verfahrensdaten", Namespace:="http://www.xjustiz.de")> _
Public Class Verfahrensdaten
    Implements _Verfahrensdaten

#Region "Private Members"

    ''' <summary>
    ''' The constructor does not set this field, so it is Nothing and left out of the output until a
    ''' number is assigned.
    ''' </summary>
    <XmlElement(ElementName:="Verfahrensnummer", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Verfahrensnummer As String

    <XmlElement(ElementName:="Instanzdaten", Namespace:="http://www.xjustiz.de", Type:=GetType(Instanzdaten), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __InstanzdatenCollection As InstanzdatenCollection

    ''' <summary>
    ''' MakeSchemaCompliant here never visits Beteiligung or Termin entries. A caller that wants
    ''' them completed must call their own MakeSchemaCompliant.
    ''' </summary>
    <XmlElement(ElementName:="Beteiligung", Namespace:="http://www.xjustiz.de", Type:=GetType(Beteiligung), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __BeteiligungCollection As BeteiligungCollection

    <XmlElement(ElementName:="Termin", Namespace:="http://www.xjustiz.de", Type:=GetType(Termin), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __TerminCollection As TerminCollection

#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "NET-Framework properties"
    <XmlIgnore()> _
    Public Property Verfahrensnummer() As String Implements _Verfahrensdaten.Verfahrensnummer
        Get
            Return __Verfahrensnummer
        End Get
        Set(ByVal value As String)
            __Verfahrensnummer = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property InstanzdatenCollection() As InstanzdatenCollection Implements _Verfahrensdaten.InstanzdatenCollection
        Get
            ' Lazy creation lets callers use InstanzdatenCollection.Add directly on a fresh object
            ' without checking for Nothing.
            If __InstanzdatenCollection Is Nothing Then __InstanzdatenCollection = New InstanzdatenCollection
            Return __InstanzdatenCollection
        End Get
        Set(ByVal value As InstanzdatenCollection)
            __InstanzdatenCollection = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property BeteiligungCollection() As BeteiligungCollection Implements _Verfahrensdaten.BeteiligungCollection
        Get
            If __BeteiligungCollection Is Nothing Then __BeteiligungCollection = New BeteiligungCollection
            Return __BeteiligungCollection
        End Get
        Set(ByVal value As BeteiligungCollection)
            __BeteiligungCollection = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property TerminCollection() As TerminCollection Implements _Verfahrensdaten.TerminCollection
        Get
            If __TerminCollection Is Nothing Then __TerminCollection = New TerminCollection
            Return __TerminCollection
        End Get
        Set(ByVal value As TerminCollection)
            __TerminCollection = value
        End Set
    End Property
#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' Worked case: a fresh Verfahrensdaten has no Instanzdaten, so one is added and made
    ''' compliant. That in turn adds one Verfahrensgegenstand with its Gegenstand. If instances
    ''' already exist, each one is completed and none is added.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

        If Me.InstanzdatenCollection.Count = 0 Then
            ' Add is called without arguments, and the entry it returns is completed in the same
            ' statement.
            Me.InstanzdatenCollection.Add.MakeSchemaCompliant()
        Else
            For Each mItem As Instanzdaten In Me.InstanzdatenCollection

                mItem.MakeSchemaCompliant()
            Next mItem
        End If

    End Sub
#End Region


End Class
