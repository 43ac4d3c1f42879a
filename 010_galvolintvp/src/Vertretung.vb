Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' generated class for XJustini schema definitions
''' </summary>
<System.Serializable(), _
    System.Runtime.InteropServices.Guid("8AC63F3A-A01A-4751-B53A-4F034D329172"), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
    System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Vertretung"), _
    XmlType(TypeName:="Vertretung", Namespace:="http://www.xjustiz.de")> _
Public Class Vertretung

    Implements _Vertretung


    ''' <summary>
    ''' Informationen zu den vertretungsberechtigten bzw. geschäftsführenden Personen bei einem Rechtsträger
    ''' </summary>  
    <XmlElement(ElementName:="Vertretungsberechtigte", Type:=GetType(Vertretungsberechtigte), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __VertretungsberechtigteCollection As VertretungsberechtigteCollection
    ''' <summary>
    ''' Informationen über die allgemeine Vertretungsregelung bei einem Rechtsträger
    ''' </summary>  
    <XmlElement(ElementName:="Allgemeine_Vertretungsregelung", Type:=GetType(Allgemeine_Vertretungsregelung), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Allgemeine_Vertretungsregelung As Allgemeine_Vertretungsregelung


    ''' <summary>
    ''' Informationen zu den vertretungsberechtigten bzw. geschäftsführenden Personen bei einem Rechtsträger
    ''' </summary>  
    <XmlIgnore()> _
    Public Property VertretungsberechtigteCollection() As VertretungsberechtigteCollection Implements _Vertretung.VertretungsberechtigteCollection
        Get
            ' Entries are written as repeated Vertretungsberechtigte elements with no wrapper. A
            ' null or empty collection writes nothing. A read creates the empty collection.
            If (Me.__VertretungsberechtigteCollection Is Nothing) Then
                Me.__VertretungsberechtigteCollection = New VertretungsberechtigteCollection
            End If
            Return Me.__VertretungsberechtigteCollection
        End Get
        Set(ByVal Value As VertretungsberechtigteCollection)
            Me.__VertretungsberechtigteCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Informationen über die allgemeine Vertretungsregelung bei einem Rechtsträger
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Allgemeine_Vertretungsregelung() As Allgemeine_Vertretungsregelung Implements _Vertretung.Allgemeine_Vertretungsregelung
        Get
            ' A read creates Allgemeine_Vertretungsregelung, so the element is then written even
            ' if it is empty.
            If (Me.__Allgemeine_Vertretungsregelung Is Nothing) Then
                Me.__Allgemeine_Vertretungsregelung = New Allgemeine_Vertretungsregelung
            End If
            Return Me.__Allgemeine_Vertretungsregelung
        End Get
        Set(ByVal Value As Allgemeine_Vertretungsregelung)
            Me.__Allgemeine_Vertretungsregelung = Value
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' Neither child is created here. MakeSchemaCompliant below is empty, so neither one is
        ' forced to exist. Both appear only when assigned or read.
        MyBase.New()


    End Sub

    ''' <summary>
    ''' use, if you want an xjustiz-compliant XML-Document
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub
End Class
