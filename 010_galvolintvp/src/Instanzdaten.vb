' One Instanzdaten element of a proceeding, made of plain strings, a WLT_String, a T_Behoerde and
' a list of Verfahrensgegenstand entries. Complex children are created on first read by their
' properties, and XmlSerializer writes the public fields. Four strings are preset to empty by the
' constructor so that their elements appear. MakeSchemaCompliant fills in Sachgebiet,
' Instanzbehoerde and at least one Verfahrensgegenstand, pushing the same call into each of them.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

<Serializable(), _
Guid("02983EF2-1C78-4e62-9C3A-EF48773AF251"), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SELVOLIO.NET.WIN.EHR.Instanzdaten"), _
XmlType(TypeName:="Instanzdaten", Namespace:="http://www.xjustiz.de")> _
Public Class Instanzdaten
    Implements _Instanzdaten

#Region "Private Members"

    ''' <summary>
    ''' Strings marked IsNullable False are left out of the output while they are Nothing. Once set,
    ''' they are written as an element, which may be empty.
    ''' </summary>
    <XmlElement(ElementName:="Instanznummer", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Instanznummer As String

    ''' <summary>
    ''' Sachgebiet uses the WLT_String type rather than a plain string. It is filled by the
    ''' Sachgebiet getter when first read.
    ''' </summary>
    <XmlElement(ElementName:="Sachgebiet", Namespace:="http://www.xjustiz.de", Type:=GetType(WLT_String), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Sachgebiet As WLT_String

    <XmlElement(ElementName:="Sachgebietszusatz", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Sachgebietszusatz As String

    <XmlElement(ElementName:="Instanzbehoerde", Namespace:="http://www.xjustiz.de", Type:=GetType(T_Behoerde), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Instanzbehoerde As T_Behoerde

    ''' <summary>
    ''' Abteilung is the only nullable element in this type. A Nothing value is still written, as an
    ''' empty element marked xsi:nil="true", rather than being dropped.
    ''' </summary>
    <XmlElement(ElementName:="Abteilung", Namespace:="http://www.xjustiz.de", IsNullable:=True, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Abteilung As String

    <XmlElement(ElementName:="Verfahrensinstanznummer", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Verfahrensinstanznummer As String

    <XmlElement(ElementName:="Aktenzeichen", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Aktenzeichen As String

    <XmlElement(ElementName:="Kurzrubrum", Namespace:="http://www.xjustiz.de", IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified, DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Kurzrubrum As String

    ''' <summary>
    ''' Each Verfahrensgegenstand is written as a repeated element directly inside Instanzdaten. An
    ''' empty collection adds nothing to the output.
    ''' </summary>
    <XmlElement(ElementName:="Verfahrensgegenstand", Namespace:="http://www.xjustiz.de", Type:=GetType(Verfahrensgegenstand), IsNullable:=False, form:=system.xml.schema.xmlschemaform.Qualified), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __VerfahrensgegenstandCollection As VerfahrensgegenstandCollection

#End Region

#Region "NET-Framework constructors"
    Public Sub New()
        MyBase.New()
        ' Four text fields start as String.Empty so that their elements appear even when unset;
        ' for example, an untouched instance writes an empty Aktenzeichen element.
        ' Sachgebietszusatz and Verfahrensinstanznummer stay Nothing and are omitted.
        Me.Instanznummer = String.Empty
        Me.Abteilung = String.Empty
        Me.Aktenzeichen = String.Empty
        Me.Kurzrubrum = String.Empty

    End Sub
#End Region

#Region "NET-Framework properties"
    <XmlIgnore()> _
    Public Property Instanznummer() As String Implements _Instanzdaten.Instanznummer
        Get
            Return __Instanznummer
        End Get
        Set(ByVal value As String)
            __Instanznummer = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Sachgebiet() As WLT_String Implements _Instanzdaten.Sachgebiet
        Get
            ' Because of lazy creation, reading Sachgebiet even just to inspect it leaves a
            ' WLT_String in the field, and that object will then be serialized.
            If __Sachgebiet Is Nothing Then __Sachgebiet = New WLT_String
            Return __Sachgebiet
        End Get
        Set(ByVal value As WLT_String)
            __Sachgebiet = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Sachgebietszusatz() As String Implements _Instanzdaten.Sachgebietszusatz
        Get
            Return __Sachgebietszusatz
        End Get
        Set(ByVal value As String)
            __Sachgebietszusatz = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Instanzbehoerde() As T_Behoerde Implements _Instanzdaten.Instanzbehoerde
        Get
            ' The same on-demand pattern applies here: the first read creates the T_Behoerde that
            ' MakeSchemaCompliant and the serializer then see.
            If __Instanzbehoerde Is Nothing Then __Instanzbehoerde = New T_Behoerde
            Return __Instanzbehoerde
        End Get
        Set(ByVal value As T_Behoerde)
            __Instanzbehoerde = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Abteilung() As String Implements _Instanzdaten.Abteilung
        Get
            Return __Abteilung
        End Get
        Set(ByVal value As String)
            __Abteilung = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Verfahrensinstanznummer() As String Implements _Instanzdaten.Verfahrensinstanznummer
        Get
            Return __Verfahrensinstanznummer
        End Get
        Set(ByVal value As String)
            __Verfahrensinstanznummer = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Aktenzeichen() As String Implements _Instanzdaten.Aktenzeichen
        Get
            Return __Aktenzeichen
        End Get
        Set(ByVal value As String)
            __Aktenzeichen = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property Kurzrubrum() As String Implements _Instanzdaten.Kurzrubrum
        Get
            Return __Kurzrubrum
        End Get
        Set(ByVal value As String)
            __Kurzrubrum = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property VerfahrensgegenstandCollection() As VerfahrensgegenstandCollection Implements _Instanzdaten.VerfahrensgegenstandCollection
        Get
            ' Callers can Add to the returned collection without checking for Nothing. Assigning
            ' Nothing through the setter just yields a new empty collection on the next read.
            If __VerfahrensgegenstandCollection Is Nothing Then __VerfahrensgegenstandCollection = New VerfahrensgegenstandCollection
            Return __VerfahrensgegenstandCollection
        End Get
        Set(ByVal value As VerfahrensgegenstandCollection)
            __VerfahrensgegenstandCollection = value
        End Set
    End Property
#End Region

#Region "NET-Framework methods"
    ''' <summary>
    ''' The calls go through the properties rather than the fields, so Sachgebiet and
    ''' Instanzbehoerde exist before their own MakeSchemaCompliant runs. The plain string fields are
    ''' not touched.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' Alle Komplextypen des Schemas, die Mindestoccurs = 1 haben, werden hier ggf. neu instanziiert [Mindestanzahl = 1]

        Me.Sachgebiet.MakeSchemaCompliant()
        Me.Instanzbehoerde.MakeSchemaCompliant()

        ' With zero subject entries, exactly one new compliant entry is added. With two entries,
        ' both are made compliant and the count stays two.
        If Me.VerfahrensgegenstandCollection.Count = 0 Then
            Me.VerfahrensgegenstandCollection.Add.MakeSchemaCompliant()
        Else
            For Each mItem As Verfahrensgegenstand In Me.VerfahrensgegenstandCollection

                mItem.MakeSchemaCompliant()
            Next mItem
        End If

    End Sub
#End Region


End Class
