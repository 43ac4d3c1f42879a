' Extends WLT_String with two unqualified attributes, wl_version and wl_fassung, plus the
' element's text content, all serialized in the schema namespace. The constructor fills both
' attributes with fixed defaults so every new instance carries them, and the text comes from
' Value. MakeSchemaCompliant adds nothing of its own and only runs the base type's version.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' Eintragungsart
''' </summary>
<System.SerializableAttribute()> _
<XmlType(TypeName:="WL_Eintragungsart", Namespace:="http://www.xjustiz.de")> _
<EditorBrowsable(EditorBrowsableState.Advanced)> _
Public Class WL_Eintragungsart
  Inherits WLT_String

  ''' <summary>
  ''' Form Unqualified writes the attribute without a namespace prefix.
  ''' </summary>
  <XmlAttribute(AttributeName:="wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __wl_version As String
  <XmlIgnore()> _
  Public Property wl_version() As String
    Get
      Return Me.__wl_version
    End Get
    Set(ByVal value As String)
      __wl_version = Value
    End Set
  End Property

  <XmlAttribute(AttributeName:="wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __wl_fassung As String
  <XmlIgnore()> _
  Public Property wl_fassung() As String
    Get
      Return Me.__wl_fassung
    End Get
    Set(ByVal value As String)
      __wl_fassung = Value
    End Set
  End Property

  ''' <summary>
  ''' XmlText makes this string the element's inner text rather than a child element; when the field
  ''' is Nothing, no text is written.
  ''' </summary>
  <XmlText(DataType:="string")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Value As String
  <XmlIgnore()> _
  Public Property Value() As String
    Get
      Return Me.__Value
    End Get
    Set(ByVal value As String)
      __Value = value
    End Set
  End Property


  ''' <summary>
  ''' Konstruktor - Setzt die Default-Werte
  ''' </summary>
  Public Sub New()
    ' These defaults, 1.0 and 0, are written as the wl_version and wl_fassung attributes unless a
    ' caller replaces them.
    Me.wl_version = "1.0"
    Me.wl_fassung = "0"
  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Overloads Sub MakeSchemaCompliant()
    ' Declared Overloads rather than Overrides, so a call through a WLT_String reference runs the
    ' base method directly; either way the same base code executes.
    MyBase.MakeSchemaCompliant()


  End Sub

End Class
