Imports System.ComponentModel
Imports System.Xml.Serialization
''' <summary>
''' Guid and ProgId are the COM identity that registered clients bind to, so changing either
''' breaks them. ClassInterface None exposes only the implemented interface to COM.
''' </summary>
<Serializable(), _
System.Runtime.InteropServices.Guid("6784CA2A-93D8-49cd-9611-6362A12E4049"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Vertretungsberechtigte"), _
System.Xml.Serialization.XmlType("Vertretungsberechtigte", Namespace:="http://www.xjustiz.de")> _
Public Class Vertretungsberechtigte
    Inherits T_Ref_Rollennummer
    Implements _Vertretungsberechtigte
    'REMARK: This class is implementing an interface and consists of a schema compliant part and an additional 
    '        nonconform implementation which will go into the assembly for compatibility reasons. It does not become
    '        part of the XML serialization.
    'OPTIONAL 
    <System.Xml.Serialization.XmlElement(GetType(Besondere_Vertretungsregelung), ElementName:="Besondere_Vertretungsregelung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Besondere_Vertretungsregelung As Besondere_Vertretungsregelung

#Region "---------------------Public implementations properties -----------------------"
    'For late binding this must go into the COM object but does not become a member of the serial interface
    Public ReadOnly Property Ref_Rollennummer As T_Ref_Rollennummer
        Get
            ' Returns this same instance, so changes made through it change this object. Being
            ' get-only, it is skipped by XmlSerializer.
            Return Me
        End Get
    End Property
#End Region
    <XmlIgnore()> _
    Public Property Besondere_Vertretungsregelung() As Besondere_Vertretungsregelung Implements _Vertretungsberechtigte.Besondere_Vertretungsregelung
        Get
            ' Reading creates an empty object, and from then on the non-null field is
            ' serialized. To check for presence without adding the element, test the field for
            ' Nothing.
            If __Besondere_Vertretungsregelung Is Nothing Then
                __Besondere_Vertretungsregelung = New Besondere_Vertretungsregelung
            End If
            Return __Besondere_Vertretungsregelung
        End Get
        Set(ByVal value As Besondere_Vertretungsregelung)
            __Besondere_Vertretungsregelung = value
        End Set
    End Property

    Public Sub MakeSchemaCompliant()

    End Sub

End Class
