' Holds the current name of a legal entity plus any number of former names, and makes them
' available to XML serialization and to COM through the _Bezeichnung interface. The serializer
' reads and writes the public double-underscore fields, and the XmlIgnore properties hand the same
' values to code. The collection property creates its list on first read, so callers can add names
' without checking for Nothing. MakeSchemaCompliant has an empty body, so the call from
' T_Organisation leaves the object unchanged.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Runtime.InteropServices

''' <summary>
''' <nodetext>Bezeichnung der juristischen Person mit Altbezeichnungen</nodetext>
''' <parent config="">T_Organisation</parent>
''' </summary>
<System.SerializableAttribute()> _
<ClassInterface(ClassInterfaceType.None)> _
<Guid("6302FEBA-DF12-4485-947F-7DE6BAD94E00")> _
<ProgIdAttribute("SELVOLIO.NET.WIN.EHR.Bezeichnung")> _
<XmlType(TypeName:="Bezeichnung", Namespace:="http://www.xjustiz.de")> _
Public Class Bezeichnung
  Implements _Bezeichnung


  ''' <summary>
  ''' IsNullable False means a field that is Nothing drops the element instead of writing a nil
  ''' marker; the constructor stores an empty string, so a new instance still writes an empty
  ''' Bezeichnung_Aktuell.
  ''' </summary>
  <XmlElement(ElementName:="Bezeichnung_Aktuell", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Bezeichnung_Aktuell As String
  <XmlIgnore()> _
  Public Property Bezeichnung_Aktuell() As String Implements _Bezeichnung.Bezeichnung_Aktuell
    Get
      Return Me.__Bezeichnung_Aktuell
    End Get
    Set(ByVal value As String)
      __Bezeichnung_Aktuell = Value
    End Set
  End Property

  ''' <summary>
  ''' Because XmlElement is applied to a collection, each string is written as its own
  ''' Bezeichnung_Alt element with no wrapper; an empty or Nothing collection writes none.
  ''' </summary>
  <XmlElement(Type:=GetType(String), ElementName:="Bezeichnung_Alt", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Bezeichnung_AltCollection As Bezeichnung_AltCollection
  <XmlIgnore()> _
  Public Property Bezeichnung_AltCollection() As Bezeichnung_AltCollection Implements _Bezeichnung.Bezeichnung_AltCollection
    Get
      ' The first read fills the field, so afterwards the field is never Nothing unless a caller
      ' assigns Nothing.
      If (Me.__Bezeichnung_AltCollection Is Nothing) Then
        Me.__Bezeichnung_AltCollection = New Bezeichnung_AltCollection
      End If
      Return Me.__Bezeichnung_AltCollection
    End Get
    Set(ByVal value As Bezeichnung_AltCollection)
      __Bezeichnung_AltCollection = Value
    End Set
  End Property


  ''' <summary>
  ''' Konstruktor - Setzt die Default-Werte
  ''' </summary>
  Public Sub New()
    Me.Bezeichnung_Aktuell = String.Empty
  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Sub MakeSchemaCompliant()

  End Sub

End Class
