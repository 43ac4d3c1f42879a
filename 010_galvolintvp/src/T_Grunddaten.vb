' Wraps a single Grunddaten element for serialization in the schema namespace and exposes it to
' COM through _T_Grunddaten. The getter builds the inner object on first read. MakeSchemaCompliant
' uses that getter to pass the call on, so the element is present afterwards.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Runtime.InteropServices

<System.SerializableAttribute()> _
<ClassInterface(ClassInterfaceType.None)> _
<Guid("A4065692-9A9D-4b80-AD1F-7F8730D3340A")> _
<ProgIdAttribute("SELVOLIO.NET.WIN.EHR.T_Grunddaten")> _
<XmlType(TypeName:="T_Grunddaten", Namespace:="http://www.xjustiz.de")> _
<EditorBrowsable(EditorBrowsableState.Advanced)> _
Public Class T_Grunddaten
  Implements _T_Grunddaten

  <XmlElement(Type:=GetType(Grunddaten), ElementName:="Grunddaten", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Grunddaten As Grunddaten
  <XmlIgnore()> _
  Public Property Grunddaten() As Grunddaten Implements _T_Grunddaten.Grunddaten
    Get
      If (Me.__Grunddaten Is Nothing) Then
        Me.__Grunddaten = New Grunddaten
      End If
      Return Me.__Grunddaten
    End Get
    Set(ByVal value As Grunddaten)
      __Grunddaten = Value
    End Set
  End Property


  Public Sub New()

  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Sub MakeSchemaCompliant()
    ' Reading through the property gives a non-Nothing object to call into, even on a new wrapper
    ' whose constructor sets nothing.
    Me.Grunddaten.MakeSchemaCompliant()

  End Sub

End Class
