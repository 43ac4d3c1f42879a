' Describes a register entry of a legal entity: a WLT_Gerichte object and the register number,
' serialized in the schema namespace and exposed to COM through _Registereintragung. The
' serializer works on the public fields, and the properties wrap them. Gericht builds its object
' on first read, and MakeSchemaCompliant relies on that getter so it always has an object to pass
' the call on to.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Runtime.InteropServices

''' <summary>
''' <nodetext>Optionale Daten zu vorhandenen Registereintragungen</nodetext>
''' <parent config="">T_Organisation</parent>
''' </summary>
<System.SerializableAttribute()> _
<ClassInterface(ClassInterfaceType.None)> _
<Guid("E4BF759B-B4CB-4dfa-A7F8-D4E6C7D8D67E")> _
<ProgIdAttribute("SELVOLIO.NET.WIN.EHR.Registereintragung")> _
<XmlType(TypeName:="Registereintragung", Namespace:="http://www.xjustiz.de")> _
Public Class Registereintragung
  Implements _Registereintragung


  <XmlElement(Type:=GetType(WLT_Gerichte), ElementName:="Gericht", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Gericht As WLT_Gerichte
  <XmlIgnore()> _
  Public Property Gericht() As WLT_Gerichte Implements _Registereintragung.Gericht
    Get
      If (Me.__Gericht Is Nothing) Then
        Me.__Gericht = New WLT_Gerichte
      End If
      Return Me.__Gericht
    End Get
    Set(ByVal value As WLT_Gerichte)
      __Gericht = Value
    End Set
  End Property

  <XmlElement(ElementName:="Registernummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Registernummer As String
  <XmlIgnore()> _
  Public Property Registernummer() As String Implements _Registereintragung.Registernummer
    Get
      Return Me.__Registernummer
    End Get
    Set(ByVal value As String)
      __Registernummer = Value
    End Set
  End Property


  ''' <summary>
  ''' Konstruktor - Setzt die Default-Werte
  ''' </summary>
  Public Sub New()
    ' A new object writes an empty Registernummer element rather than leaving it out, because
    ' Nothing would be omitted under IsNullable False.
    Me.Registernummer = String.Empty
  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Sub MakeSchemaCompliant()
    ' Going through the property rather than the field creates a missing court object first, so
    ' after this call __Gericht is non-Nothing and the Gericht element is written.
    Me.Gericht.MakeSchemaCompliant()

  End Sub

End Class
