' Holds the data of one bank connection: four strings, a nullable state object and one Boolean,
' written as the items of T_Organisation's Bankverbindung elements and exposed to COM through
' _T_Bankverbindung. The strings are plain field wrappers, and Staat is created on first read. The
' Boolean is paired with a Specified flag that decides whether its element is written at all. The
' constructor assigns through the properties, so its defaults also raise that flag.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Runtime.InteropServices

''' <summary>
''' <nodetext>Daten zur Bankverbindung</nodetext>
''' <parent config="">T_Organisation</parent>
''' </summary>
<System.SerializableAttribute()> _
<ClassInterface(ClassInterfaceType.None)> _
<Guid("CFD37D16-02C4-4154-BBB1-B16B9A0E478B")> _
<ProgIdAttribute("SELVOLIO.NET.WIN.EHR.T_Bankverbindung")> _
<XmlType(TypeName:="T_Bankverbindung", Namespace:="http://www.xjustiz.de")> _
<EditorBrowsable(EditorBrowsableState.Advanced)> _
Public Class T_Bankverbindung
  Implements _T_Bankverbindung


  <XmlElement(ElementName:="Bank", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Bank As String
  <XmlIgnore()> _
  Public Property Bank() As String Implements _T_Bankverbindung.Bank
    Get
      Return Me.__Bank
    End Get
    Set(ByVal value As String)
      __Bank = Value
    End Set
  End Property

  <XmlElement(ElementName:="Bankleitzahl", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Bankleitzahl As String
  <XmlIgnore()> _
  Public Property Bankleitzahl() As String Implements _T_Bankverbindung.Bankleitzahl
    Get
      Return Me.__Bankleitzahl
    End Get
    Set(ByVal value As String)
      __Bankleitzahl = Value
    End Set
  End Property

  ''' <summary>
  ''' Kontoinhaber is the only nullable string here: set to Nothing it is written as a nil element,
  ''' while Bank, Bankleitzahl and Kontonummer are simply left out when Nothing.
  ''' </summary>
  <XmlElement(ElementName:="Kontoinhaber", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Kontoinhaber As String
  <XmlIgnore()> _
  Public Property Kontoinhaber() As String Implements _T_Bankverbindung.Kontoinhaber
    Get
      Return Me.__Kontoinhaber
    End Get
    Set(ByVal value As String)
      __Kontoinhaber = Value
    End Set
  End Property

  <XmlElement(ElementName:="Kontonummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Kontonummer As String
  <XmlIgnore()> _
  Public Property Kontonummer() As String Implements _T_Bankverbindung.Kontonummer
    Get
      Return Me.__Kontonummer
    End Get
    Set(ByVal value As String)
      __Kontonummer = Value
    End Set
  End Property

  ''' <summary>
  ''' Nullable like Sitz.Staat, so a Nothing field becomes an xsi:nil element; the lazy getter
  ''' normally prevents this once the property has been read.
  ''' </summary>
  <XmlElement(Type:=GetType(WLT_String), ElementName:="Staat", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Staat As WLT_String
  <XmlIgnore()> _
  Public Property Staat() As WLT_String Implements _T_Bankverbindung.Staat
    Get
      If (Me.__Staat Is Nothing) Then
        Me.__Staat = New WLT_String
      End If
      Return Me.__Staat
    End Get
    Set(ByVal value As WLT_String)
      __Staat = Value
    End Set
  End Property

  ''' <summary>
  ''' A Boolean can never be Nothing, so whether this element appears depends on the Specified field
  ''' below, not on IsNullable.
  ''' </summary>
  <XmlElement(ElementName:="Einzugsermaechtigung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="boolean", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Einzugsermaechtigung As Boolean
  <XmlIgnore()> _
  Public Property Einzugsermaechtigung() As Boolean Implements _T_Bankverbindung.Einzugsermaechtigung
    Get
      Return Me.__Einzugsermaechtigung
    End Get
    Set(ByVal value As Boolean)
      __Einzugsermaechtigung = Value
      ' Any assignment, even False, marks the value as present; nothing in this class sets the
      ' flag back to False.
      __EinzugsermaechtigungSpecified = True
    End Set
  End Property

  ''' <summary>
  ''' XmlSerializer pairs a member with a public Boolean of the same name plus Specified; when this
  ''' field is False, the Einzugsermaechtigung element is left out. XmlIgnore keeps the flag itself
  ''' out of the XML.
  ''' </summary>
  <XmlIgnore()> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __EinzugsermaechtigungSpecified As Boolean


  ''' <summary>
  ''' Konstruktor - Setzt die Default-Werte
  ''' </summary>
  Public Sub New()
    Me.Bank = String.Empty
    Me.Bankleitzahl = String.Empty
    Me.Kontoinhaber = String.Empty
    Me.Kontonummer = String.Empty
    ' Assigning through the property raises the Specified flag, so a new object writes
    ' Einzugsermaechtigung as false; setting the field directly would leave the flag False and the
    ' element absent.
    Me.Einzugsermaechtigung = False
  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Sub MakeSchemaCompliant()
    ' Only Staat is visited because it is the only object member; reading it creates an empty one
    ' when needed.
    Me.Staat.MakeSchemaCompliant()

  End Sub

End Class
