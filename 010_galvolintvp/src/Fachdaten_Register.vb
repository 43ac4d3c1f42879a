' Root of the register subject data: a version attribute, the kind of notice, a reference to the
' role of the affected legal entity, an extract, base register data, optional additional details
' and a list of document details. Each is held in a public field mapped for XmlSerializer and
' exposed through an XmlIgnore property. Every object-valued property creates its object on first
' read, so the tree is built as callers navigate it, and a branch never touched stays Nothing and
' is left out of the XML. The constructor stamps the version, and MakeSchemaCompliant walks three
' of the branches, creating them if needed, before serialization.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' generated class for XJustini schema definitions
''' </summary>
<System.Serializable(), _
    System.Runtime.InteropServices.Guid("8CD0B4E2-449C-4efb-8A97-3A9345B47789"), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
    System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Fachdaten_Register"), _
    XmlType(TypeName:="Fachdaten_Register", Namespace:="http://www.xjustiz.de")> _
Public Class Fachdaten_Register

    Implements _Fachdaten_Register


    ''' <summary>
    ''' Bitte geben Sie die implementierte Fachdaten-Register-Schema-Version an (aktuelle Version: 1.1)
    ''' </summary>  
    <XmlAttribute(AttributeName:="Fachdaten_Register_Version", Form:=XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Fachdaten_Register_Version As String
    ''' <summary>
    ''' Nähere Spezifizierung der Mitteilungsart
    ''' </summary>  
    <XmlElement(ElementName:="Mitteilungsart", Type:=GetType(WLT_String), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Mitteilungsart As WLT_String
    ''' <summary>
    ''' Verweis auf die Rolle des Rechtsträgers, wo eine Registereintragung erfolgt/erfolgte
    ''' </summary>  
    <XmlElement(ElementName:="Betroffener_Rechtstraeger", Type:=GetType(T_Ref_Rolle), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Betroffener_Rechtstraeger As T_Ref_Rolle
    ''' <summary>
    ''' Daten des Auszugs
    ''' </summary>  
    <XmlElement(ElementName:="Auszug", Type:=GetType(Auszug), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Auszug As Auszug
    ''' <summary>
    ''' Basisdaten des Registerinhaltes
    ''' </summary>  
    <XmlElement(ElementName:="Basisdaten_Register", Type:=GetType(Basisdaten_Register), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Basisdaten_Register As Basisdaten_Register
    ''' <summary>
    ''' Zusätzliche optionale Metadaten
    ''' </summary>  
    <XmlElement(ElementName:="Zusatzangaben", Type:=GetType(Zusatzangaben), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Zusatzangaben As Zusatzangaben
    ''' <summary>
    ''' Zugehörige strukturierte Registerdokumente
    ''' </summary>  
    <XmlElement(ElementName:="Dokumentangaben", Type:=GetType(Dokumentangaben), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __DokumentangabenCollection As DokumentangabenCollection


    ''' <summary>
    ''' Bitte geben Sie die implementierte Fachdaten-Register-Schema-Version an (aktuelle Version: 1.1)
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Fachdaten_Register_Version() As String
        Get
            Return Me.__Fachdaten_Register_Version
        End Get
        Set(ByVal Value As String)
            Me.__Fachdaten_Register_Version = Value
        End Set
    End Property

    ''' <summary>
    ''' Nähere Spezifizierung der Mitteilungsart
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Mitteilungsart() As WLT_String Implements _Fachdaten_Register.Mitteilungsart
        Get
            ' Because the getter creates on read, even a read used only for inspection adds a
            ' Mitteilungsart element to the output.
            If (Me.__Mitteilungsart Is Nothing) Then
                Me.__Mitteilungsart = New WLT_String
            End If
            Return Me.__Mitteilungsart
        End Get
        Set(ByVal Value As WLT_String)
            Me.__Mitteilungsart = Value
        End Set
    End Property

    ''' <summary>
    ''' Verweis auf die Rolle des Rechtsträgers, wo eine Registereintragung erfolgt/erfolgte
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Betroffener_Rechtstraeger() As T_Ref_Rolle Implements _Fachdaten_Register.Betroffener_Rechtstraeger
        Get
            If (Me.__Betroffener_Rechtstraeger Is Nothing) Then
                Me.__Betroffener_Rechtstraeger = New T_Ref_Rolle
            End If
            Return Me.__Betroffener_Rechtstraeger
        End Get
        Set(ByVal Value As T_Ref_Rolle)
            Me.__Betroffener_Rechtstraeger = Value
        End Set
    End Property

    ''' <summary>
    ''' Daten des Auszugs
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Auszug() As Auszug Implements _Fachdaten_Register.Auszug
        Get
            ' MakeSchemaCompliant does not touch this branch, so an Auszug is serialized only if a
            ' caller has read or set this property; reading it creates one whose constructor
            ' already stamps several dates with the current time.
            If (Me.__Auszug Is Nothing) Then
                Me.__Auszug = New Auszug
            End If
            Return Me.__Auszug
        End Get
        Set(ByVal Value As Auszug)
            Me.__Auszug = Value
        End Set
    End Property

    ''' <summary>
    ''' Basisdaten des Registerinhaltes
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Basisdaten_Register() As Basisdaten_Register Implements _Fachdaten_Register.Basisdaten_Register
        Get
            If (Me.__Basisdaten_Register Is Nothing) Then
                Me.__Basisdaten_Register = New Basisdaten_Register
            End If
            Return Me.__Basisdaten_Register
        End Get
        Set(ByVal Value As Basisdaten_Register)
            Me.__Basisdaten_Register = Value
        End Set
    End Property

    ''' <summary>
    ''' Zusätzliche optionale Metadaten
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Zusatzangaben() As Zusatzangaben Implements _Fachdaten_Register.Zusatzangaben
        Get
            If (Me.__Zusatzangaben Is Nothing) Then
                Me.__Zusatzangaben = New Zusatzangaben
            End If
            Return Me.__Zusatzangaben
        End Get
        Set(ByVal Value As Zusatzangaben)
            Me.__Zusatzangaben = Value
        End Set
    End Property

    ''' <summary>
    ''' Zugehörige strukturierte Registerdokumente
    ''' </summary>  
    <XmlIgnore()> _
    Public Property DokumentangabenCollection() As DokumentangabenCollection Implements _Fachdaten_Register.DokumentangabenCollection
        Get
            ' Items of this collection are written as repeated Dokumentangaben elements directly
            ' under this element, with no wrapper.
            If (Me.__DokumentangabenCollection Is Nothing) Then
                Me.__DokumentangabenCollection = New DokumentangabenCollection
            End If
            Return Me.__DokumentangabenCollection
        End Get
        Set(ByVal Value As DokumentangabenCollection)
            Me.__DokumentangabenCollection = Value
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' XmlSerializer creates instances through this constructor and overwrites the value only
        ' when the input carries the attribute, so a document without Fachdaten_Register_Version
        ' is read back with "1.1".
        Me.Fachdaten_Register_Version = "1.1"

    End Sub


    ''' <summary>
    ''' use, if you want an xjustiz-compliant XML-Document
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        ' Each line reads through the lazy getter, so a missing Mitteilungsart,
        ' Betroffener_Rechtstraeger or Basisdaten_Register is created first, and all three
        ' elements are present in the output after this method runs, whether or not a caller
        ' filled them.
        Me.Mitteilungsart.MakeSchemaCompliant()
        Me.Betroffener_Rechtstraeger.MakeSchemaCompliant()
        ' Basisdaten_Register has an empty MakeSchemaCompliant, so this line only ensures the
        ' branch exists; a newly created one has its Aktuelles_Satzungsdatum set but not flagged,
        ' so that date is still omitted.
        Me.Basisdaten_Register.MakeSchemaCompliant()

    End Sub
End Class
