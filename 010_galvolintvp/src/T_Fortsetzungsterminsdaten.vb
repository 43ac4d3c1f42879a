' Extends T_Terminsdaten with a Haupttermins date, time and time string, serialized in the schema
' namespace without a COM interface. Date and time are stored as DateTime values in public fields,
' each paired with a Specified flag. Every setter, including the Utc variants, raises its flag so
' the element is written. The Utc properties convert on the way in and out, and
' MakeSchemaCompliant only forwards to the base type.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' Terminsdaten für Fortsetzungstermine
''' </summary>
<XmlType(TypeName:="T_Fortsetzungsterminsdaten", Namespace:="http://www.xjustiz.de")> _
<System.SerializableAttribute()> _
<EditorBrowsable(EditorBrowsableState.Advanced)> _
Public Class T_Fortsetzungsterminsdaten
  Inherits T_Terminsdaten


  ''' <summary>
  ''' DataType date makes the serializer write only the calendar day of the stored DateTime and drop
  ''' the time of day.
  ''' </summary>
  <XmlElement(ElementName:="Hauptterminsdatum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Hauptterminsdatum As Date
  <XmlIgnore()> _
  Public Property Hauptterminsdatum() As Date
    Get
      Return Me.__Hauptterminsdatum
    End Get
    Set(ByVal value As Date)
      __Hauptterminsdatum = Value
      __HauptterminsdatumSpecified = True
    End Set
  End Property
  ''' <summary>
  ''' Converts between the stored value and UTC. For example, in a zone one hour ahead of UTC,
  ''' setting 23:30 UTC stores 00:30 local on the next day, so the written date moves forward by one
  ''' day.
  ''' </summary>
  <XmlIgnore()> _
  Public Property HauptterminsdatumUtc() As Date
    Get
      Return Me.__Hauptterminsdatum.ToUniversalTime()
    End Get
    Set(ByVal value As Date)
      ' ToLocalTime treats a value of unspecified kind as UTC, while a value already marked local
      ' passes through unchanged.
      __Hauptterminsdatum = Value.ToLocalTime()
      __HauptterminsdatumSpecified = True
    End Set
  End Property

  ''' <summary>
  ''' Following the XmlSerializer Specified convention, a False value here omits the
  ''' Hauptterminsdatum element.
  ''' </summary>
  <XmlIgnore()> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __HauptterminsdatumSpecified As Boolean

  ''' <summary>
  ''' DataType time writes only the time-of-day part, so the date part of this DateTime has no
  ''' effect on the output.
  ''' </summary>
  <XmlElement(ElementName:="Hauptterminsuhrzeit", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="time", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Hauptterminsuhrzeit As Date
  <XmlIgnore()> _
  Public Property Hauptterminsuhrzeit() As Date
    Get
      Return Me.__Hauptterminsuhrzeit
    End Get
    Set(ByVal value As Date)
      __Hauptterminsuhrzeit = Value
      __HauptterminsuhrzeitSpecified = True
    End Set
  End Property
  <XmlIgnore()> _
  Public Property HauptterminsuhrzeitUtc() As Date
    Get
      Return Me.__Hauptterminsuhrzeit.ToUniversalTime()
    End Get
    Set(ByVal value As Date)
      __Hauptterminsuhrzeit = Value.ToLocalTime()
      __HauptterminsuhrzeitSpecified = True
    End Set
  End Property

  <XmlIgnore()> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __HauptterminsuhrzeitSpecified As Boolean

  <XmlElement(ElementName:="Hauptterminszeit", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de")> _
  <EditorBrowsable(EditorBrowsableState.Advanced)> _
  Public __Hauptterminszeit As String
  <XmlIgnore()> _
  Public Property Hauptterminszeit() As String
    Get
      Return Me.__Hauptterminszeit
    End Get
    Set(ByVal value As String)
      __Hauptterminszeit = Value
    End Set
  End Property


  ''' <summary>
  ''' Konstruktor - Setzt die Default-Werte
  ''' </summary>
  Public Sub New()
    ' Setting through the properties stamps the current date and time and raises both Specified
    ' flags, so a new object writes today's date and the current time unless the caller replaces
    ' them or clears the flags.
    Me.Hauptterminsdatum = DateTime.Now
    Me.Hauptterminsuhrzeit = DateTime.Now
    Me.Hauptterminszeit = String.Empty
  End Sub


  ''' <summary>
  ''' Erzeugt eine XJustiz-gemäße Datenstruktur 
  ''' </summary>
  Public Overloads Sub MakeSchemaCompliant()
    ' Adds no work of its own: the call just runs the base type's version.
    MyBase.MakeSchemaCompliant()


  End Sub

End Class
