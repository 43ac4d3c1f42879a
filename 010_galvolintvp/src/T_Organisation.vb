' Gathers the data of a legal entity into one serializable node, exposed to COM through
' _T_Organisation. The node holds Bezeichnung, a short name string, Rechtsform, the Sitz and
' address lists, a register entry, Anschrift_Gerichtsfach, and lists of telecommunication and bank
' entries. Every object member uses the same lazy getter, so reading a property leaves an object
' in its field, and the serializer then writes that object. MakeSchemaCompliant walks Bezeichnung,
' Rechtsform and the seat and address lists, adding a placeholder entry to either list when it is
' empty. The remaining members are left untouched.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Runtime.InteropServices

''' <summary>
''' Datenstruktur zur Beschreibung einer juristischen Person
''' </summary>
<System.SerializableAttribute()> _
<ClassInterface(ClassInterfaceType.None)> _
<Guid("FD1D16C4-FD50-4899-92AF-344C6ABD9DB2")> _
<ProgIdAttribute("SELVOLIO.NET.WIN.EHR.T_Organisation")> _
<XmlType(TypeName:="T_Organisation", Namespace:="http://www.xjustiz.de")> _
<EditorBrowsable(EditorBrowsableState.Advanced)> _
Public Class T_Organisation
  Implements _T_Organisation


  ''' <summary>
  ''' With IsNullable False and a lazy getter, this element is omitted only while the field is still
  ''' Nothing, that is, until something reads Bezeichnung or MakeSchemaCompliant runs.
  ''' </summary>
  <XmlElement(Type:=GetType(Bezeichnung), ElementName:="Bezeichnung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Bezeichnung As Bezeichnung
  <XmlIgnore()> _
  Public Property Bezeichnung() As Bezeichnung Implements _T_Organisation.Bezeichnung
    Get
      If (Me.__Bezeichnung Is Nothing) Then
        Me.__Bezeichnung = New Bezeichnung
      End If
      Return Me.__Bezeichnung
    End Get
    Set(ByVal value As Bezeichnung)
      __Bezeichnung = Value
    End Set
  End Property

  ''' <summary>
  ''' This nullable element is preset to an empty string by the constructor, so it is written empty
  ''' by default; assigning Nothing turns it into an xsi:nil element.
  ''' </summary>
  <XmlElement(ElementName:="Kurzbezeichnung", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Kurzbezeichnung As String
  <XmlIgnore()> _
  Public Property Kurzbezeichnung() As String Implements _T_Organisation.Kurzbezeichnung
    Get
      Return Me.__Kurzbezeichnung
    End Get
    Set(ByVal value As String)
      __Kurzbezeichnung = Value
    End Set
  End Property

  ''' <summary>
  ''' Nullable, so a Nothing field is written as an xsi:nil Rechtsform element rather than dropped;
  ''' the getter normally prevents that by creating an empty WLT_String.
  ''' </summary>
  <XmlElement(Type:=GetType(WLT_String), ElementName:="Rechtsform", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Rechtsform As WLT_String
  <XmlIgnore()> _
  Public Property Rechtsform() As WLT_String Implements _T_Organisation.Rechtsform
    Get
      If (Me.__Rechtsform Is Nothing) Then
        Me.__Rechtsform = New WLT_String
      End If
      Return Me.__Rechtsform
    End Get
    Set(ByVal value As WLT_String)
      __Rechtsform = Value
    End Set
  End Property

  ''' <summary>
  ''' Each Sitz becomes a separate Sitz element directly under the organisation, with no wrapper;
  ''' IsNullable True lets Nothing items be written as nil elements.
  ''' </summary>
  <XmlElement(Type:=GetType(Sitz), ElementName:="Sitz", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __SitzCollection As SitzCollection
  <XmlIgnore()> _
  Public Property SitzCollection() As SitzCollection Implements _T_Organisation.SitzCollection
    Get
      If (Me.__SitzCollection Is Nothing) Then
        Me.__SitzCollection = New SitzCollection
      End If
      Return Me.__SitzCollection
    End Get
    Set(ByVal value As SitzCollection)
      __SitzCollection = Value
    End Set
  End Property

  ''' <summary>
  ''' MakeSchemaCompliant does not touch this member, so it stays absent from the output unless its
  ''' property is read or assigned.
  ''' </summary>
  <XmlElement(Type:=GetType(Registereintragung), ElementName:="Registereintragung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Registereintragung As Registereintragung
  <XmlIgnore()> _
  Public Property Registereintragung() As Registereintragung Implements _T_Organisation.Registereintragung
    Get
      If (Me.__Registereintragung Is Nothing) Then
        Me.__Registereintragung = New Registereintragung
      End If
      Return Me.__Registereintragung
    End Get
    Set(ByVal value As Registereintragung)
      __Registereintragung = Value
    End Set
  End Property

  ''' <summary>
  ''' Entries are written as repeated Anschrift elements of type T_Anschrift directly under the
  ''' organisation.
  ''' </summary>
  <XmlElement(Type:=GetType(T_Anschrift), ElementName:="Anschrift", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __AnschriftCollection As T_AnschriftCollection
  <XmlIgnore()> _
  Public Property AnschriftCollection() As T_AnschriftCollection Implements _T_Organisation.AnschriftCollection
    Get
      If (Me.__AnschriftCollection Is Nothing) Then
        Me.__AnschriftCollection = New T_AnschriftCollection
      End If
      Return Me.__AnschriftCollection
    End Get
    Set(ByVal value As T_AnschriftCollection)
      __AnschriftCollection = Value
    End Set
  End Property

  ''' <summary>
  ''' Like Registereintragung, this member is not visited by MakeSchemaCompliant; the element
  ''' appears only once code reads or sets this property.
  ''' </summary>
  <XmlElement(Type:=GetType(T_Anschrift_Gerichtsfach), ElementName:="Anschrift_Gerichtsfach", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Anschrift_Gerichtsfach As T_Anschrift_Gerichtsfach
  <XmlIgnore()> _
  Public Property Anschrift_Gerichtsfach() As T_Anschrift_Gerichtsfach Implements _T_Organisation.Anschrift_Gerichtsfach
    Get
      If (Me.__Anschrift_Gerichtsfach Is Nothing) Then
        Me.__Anschrift_Gerichtsfach = New T_Anschrift_Gerichtsfach
      End If
      Return Me.__Anschrift_Gerichtsfach
    End Get
    Set(ByVal value As T_Anschrift_Gerichtsfach)
      __Anschrift_Gerichtsfach = Value
    End Set
  End Property

  ''' <summary>
  ''' These entries are written as repeated Telekommunikation elements; an empty collection writes
  ''' none, and no placeholder is ever added.
  ''' </summary>
  <XmlElement(Type:=GetType(T_Telekommunikation), ElementName:="Telekommunikation", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __TelekommunikationCollection As T_TelekommunikationCollection
  <XmlIgnore()> _
  Public Property TelekommunikationCollection() As T_TelekommunikationCollection Implements _T_Organisation.TelekommunikationCollection
    Get
      If (Me.__TelekommunikationCollection Is Nothing) Then
        Me.__TelekommunikationCollection = New T_TelekommunikationCollection
      End If
      Return Me.__TelekommunikationCollection
    End Get
    Set(ByVal value As T_TelekommunikationCollection)
      __TelekommunikationCollection = Value
    End Set
  End Property

  ''' <summary>
  ''' Bank entries follow the same flat-list pattern, each item a T_Bankverbindung; none are created
  ''' automatically.
  ''' </summary>
  <XmlElement(Type:=GetType(T_Bankverbindung), ElementName:="Bankverbindung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __BankverbindungCollection As T_BankverbindungCollection
  <XmlIgnore()> _
  Public Property BankverbindungCollection() As T_BankverbindungCollection Implements _T_Organisation.BankverbindungCollection
    Get
      If (Me.__BankverbindungCollection Is Nothing) Then
        Me.__BankverbindungCollection = New T_BankverbindungCollection
      End If
      Return Me.__BankverbindungCollection
    End Get
    Set(ByVal value As T_BankverbindungCollection)
      __BankverbindungCollection = Value
    End Set
  End Property


  ''' <summary>
  ''' Konstruktor - Setzt die Default-Werte
  ''' </summary>
  Public Sub New()
    ' Only the string member needs a default, because the getters create the object members on
    ' demand.
    Me.Kurzbezeichnung = String.Empty
  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Sub MakeSchemaCompliant()
    ' Each property read here creates its object when missing, so after this call Bezeichnung and
    ' Rechtsform are non-Nothing and appear in the output.
    Me.Bezeichnung.MakeSchemaCompliant()
    Me.Rechtsform.MakeSchemaCompliant()
    ' An empty seat list gets one new entry from Add, which is made compliant at once, so a list
    ' with 0 entries ends with 1; a list that already has entries gets no extra one and each entry
    ' is processed instead.
    If Me.SitzCollection.Count = 0 Then
      Me.SitzCollection.Add.MakeSchemaCompliant()
    Else
      For Each item As Sitz In Me.SitzCollection
        item.MakeSchemaCompliant()
      Next
    End If
    ' Addresses follow the same rule: 0 entries become 1 compliant placeholder, while 3 existing
    ' entries stay 3 and each is made compliant.
    If Me.AnschriftCollection.Count = 0 Then
      Me.AnschriftCollection.Add.MakeSchemaCompliant()
    Else
      For Each item As T_Anschrift In Me.AnschriftCollection
        item.MakeSchemaCompliant()
      Next
    End If

  End Sub

End Class
