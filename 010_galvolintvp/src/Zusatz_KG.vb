' Holds the limited-partner data of a KG as a list of Daten_Kommanditist entries, written as
' repeated Daten_Kommanditist elements with no wrapper. Add, Item and Count give callers list
' access by delegating to the collection property. That property creates an empty collection on
' first use, so even reading Count allocates it.
Imports System.ComponentModel
Imports System.Xml.Serialization

<Serializable(), _
System.Runtime.InteropServices.Guid("95A067C7-C90A-4cdd-995B-EAC9276A470C"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Zusatz_KG"), _
System.Xml.Serialization.XmlType("Zusatz_KG", Namespace:="http://www.xjustiz.de")> _
Public Class Zusatz_KG
    Implements _Zusatz_KG


    'OPTIONAL 
    <XmlElement(GetType(Daten_Kommanditist), ElementName:="Daten_Kommanditist", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Daten_KommanditistCollection As Daten_KommanditistCollection
    Public Function Add() As Daten_Kommanditist Implements _Zusatz_KG.Add
        Return Me.Daten_KommanditistCollection.Add(New Daten_Kommanditist)
    End Function
    ''' <summary>
    ''' Passes index straight to the collection, with no bounds check of its own.
    ''' </summary>
    Public ReadOnly Property Item(ByVal index As Integer) As Daten_Kommanditist
        Get
            Return Me.Daten_KommanditistCollection.Item(index)
        End Get
    End Property


    <XmlIgnore()> _
    Public ReadOnly Property Count() As Integer Implements _Zusatz_KG.Count
        Get
            Return Me.Daten_KommanditistCollection.Count()
        End Get
    End Property


    <XmlIgnore()> _
Public Property Daten_KommanditistCollection() As Daten_KommanditistCollection Implements _Zusatz_KG.Daten_KommanditistCollection

        Get
            If __Daten_KommanditistCollection Is Nothing Then
                __Daten_KommanditistCollection = New Daten_KommanditistCollection
            End If
            Return __Daten_KommanditistCollection
        End Get
        Set(ByVal value As Daten_KommanditistCollection)
            __Daten_KommanditistCollection = value
        End Set
    End Property
    ''' <summary>
    ''' If the list is empty, one default Daten_Kommanditist is added and normalized, so Zusatz_KG
    ''' holds at least one entry after this call. Otherwise each existing entry is normalized in
    ''' order and none is added.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        If Me.Daten_KommanditistCollection.Count = 0 Then
            Me.Daten_KommanditistCollection.Add().MakeSchemaCompliant()
        Else
            For Each item As Daten_Kommanditist In Me.Daten_KommanditistCollection
                item.MakeSchemaCompliant()
            Next
        End If
    End Sub
End Class
