' Represents one seat of an organisation, a place string plus an optional state object, and is the
' item type that T_Organisation loops over in its SitzCollection. The serialized data sits in the
' public fields, and the properties wrap them, creating the state object on first read.
' MakeSchemaCompliant only passes the call on to that state object.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Runtime.InteropServices

''' <summary>
''' <nodetext>Satzbau für einen möglichen mehrfachen Sitz</nodetext>
''' <parent config="">T_Organisation</parent>
''' </summary>
<System.SerializableAttribute()> _
<ClassInterface(ClassInterfaceType.None)> _
<Guid("16E50D0C-565C-4006-858B-5F78383D27FB")> _
<ProgIdAttribute("SELVOLIO.NET.WIN.EHR.Sitz")> _
<XmlType(TypeName:="Sitz", Namespace:="http://www.xjustiz.de")> _
Public Class Sitz
  Implements _Sitz


  <XmlElement(ElementName:="Ort", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Ort As String
  <XmlIgnore()> _
  Public Property Ort() As String Implements _Sitz.Ort
    Get
      Return Me.__Ort
    End Get
    Set(ByVal value As String)
      __Ort = Value
    End Set
  End Property

  ''' <summary>
  ''' Unlike Ort, this element is nullable: a field that is Nothing is written as a Staat element
  ''' marked xsi:nil rather than being left out.
  ''' </summary>
  <XmlElement(Type:=GetType(WLT_String), ElementName:="Staat", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Staat As WLT_String
  <XmlIgnore()> _
  Public Property Staat() As WLT_String Implements _Sitz.Staat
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
  ''' Konstruktor - Setzt die Default-Werte
  ''' </summary>
  Public Sub New()
    ' Ort starts as an empty string because a Nothing value would drop the non-nullable Ort
    ' element.
    Me.Ort = String.Empty
  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Sub MakeSchemaCompliant()
    ' Reading Staat here creates an empty WLT_String when none was set, so the state element is
    ' filled after this call.
    Me.Staat.MakeSchemaCompliant()
  End Sub

End Class
