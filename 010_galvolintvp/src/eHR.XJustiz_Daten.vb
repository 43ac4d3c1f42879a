' Defines classes that XmlSerializer maps onto elements and attributes of one XML namespace, with
' XJustiz_Daten as the document root. Each class keeps its data in public double-underscore fields
' that carry the serialization attributes, and properties over those fields give code access;
' several getters create an empty child object on first read, so they never return Nothing.
' Optional dates and Booleans use the serializer's Specified pattern: the element is written only
' while a companion flag is True, and the setters, plus some constructors, switch that flag on.
' Each class has a MakeSchemaCompliant method, which does nothing, forwards to the base class, or
' (in T_Aktenzeichen) forces Register into existence. XJustiz_Daten also acts as a list of
' Fachdaten_Register items, passing Add, Item, Count, Clear, Remove and enumeration to its lazily
' created collection.
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Serialized as an element whose character content comes from __Value and which carries the
''' unqualified attributes wl_version and wl_fassung. When deserializing, the serializer runs the
''' parameterless constructor before reading the input, so an attribute missing from the input keeps
''' the constructor default rather than becoming Nothing.
''' </summary>
<Global.System.Serializable(), Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "WL_Telekommunikationszusatz", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Telekommunikationszusatz
    Inherits WLT_String

#Region "Fields"
    ''' <summary>
    ''' Only the fields are seen by the serializer, because every matching property is XmlIgnore;
    ''' this keeps each value from being written twice and makes the AttributeName here, not the
    ''' property name, decide the XML name.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_version", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_version As String

    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_fassung", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_fassung As String

    ''' <summary>
    ''' XmlText maps this string to the element's own text content instead of a child element.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlTextAttribute(DataType := "string"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Value As String

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Sets both attributes through the properties, so a new instance writes wl_version "1.1" and
    ''' wl_fassung "0" unless a caller replaces them.
    ''' </summary>
    Public Sub New()
        Me.wl_version = "1.1"
        Me.wl_fassung = "0"
    End Sub

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_version() As String
        Get
            Return Me.__wl_version
        End Get
        Set(ByVal value As String)
            Me.__wl_version = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_fassung() As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(ByVal value As String)
            Me.__wl_fassung = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Value() As String
        Get
            Return Me.__Value
        End Get
        Set(ByVal value As String)
            Me.__Value = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Overloads hides the base method with the same signature for callers holding this type; the
    ''' body just runs WLT_String's version, so any adjustment lives there.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' Holds a URNr string, an optional Urkundsdatum date, repeated Urkundsperson entries and an
''' optional Keine_Beurkundung Boolean.
''' </summary>
<Global.System.Serializable(), Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "T_Beurkundung", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Beurkundung

#Region "Fields"
    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "URNr", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __URNr As String

    ''' <summary>
    ''' Starts at the current moment, but __UrkundsdatumSpecified starts False, so the element is
    ''' omitted until a setter runs or deserialization finds it. DataType "date" makes the
    ''' serializer write only the calendar day and drop the time of day.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Urkundsdatum", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "date", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Urkundsdatum As Date = Date.Now

    ''' <summary>
    ''' The serializer links this flag to __Urkundsdatum because its name is that field's name plus
    ''' "Specified"; XmlIgnore keeps the flag itself out of the XML, and deserialization sets it
    ''' True when the element is present.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __UrkundsdatumSpecified As Boolean

    ''' <summary>
    ''' Every item is written as its own Urkundsperson element directly inside this element, with no
    ''' wrapper element around the collection.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(GetType(Urkundsperson), ElementName := "Urkundsperson", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __UrkundspersonCollection As UrkundspersonCollection

    ''' <summary>
    ''' A Boolean can't be Nothing, so whether the element appears depends only on
    ''' __Keine_BeurkundungSpecified; with the flag False a True value here is still left out.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Keine_Beurkundung", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "boolean", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Keine_Beurkundung As Boolean

    <Global.System.Xml.Serialization.XmlIgnoreAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Keine_BeurkundungSpecified As Boolean

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property URNr() As String
        Get
            Return Me.__URNr
        End Get
        Set(ByVal value As String)
            Me.__URNr = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Urkundsdatum() As Date
        Get
            Return Me.__Urkundsdatum
        End Get
        Set(ByVal value As Date)
            Me.__Urkundsdatum = value
            ' Setting the flag is what makes the date appear in the output; assigning
            ' __Urkundsdatum directly leaves the element omitted.
            Me.__UrkundsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' A UTC view of the same stored date. Example: in a UTC+1 zone a stored 00:30 on 5 March reads
    ''' back as 23:30 on 4 March, and since only the day is serialized, converting can shift the
    ''' written date by one day.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UrkundsdatumUtc() As Date
        Get
            Return Me.__Urkundsdatum.ToUniversalTime
        End Get
        Set(ByVal value As Date)
            ' ToLocalTime returns a Local-kind input unchanged and treats an Unspecified-kind
            ' input as UTC, so an unmarked 09:00 becomes 10:00 in a UTC+1 zone.
            Me.__Urkundsdatum = value.ToLocalTime
            Me.__UrkundsdatumSpecified = True
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UrkundspersonCollection() As UrkundspersonCollection
        Get
            ' Creating the collection on first read lets callers Add at once without a null check;
            ' a side effect is that merely reading the property leaves a non-null collection in
            ' the field.
            If (Me.__UrkundspersonCollection Is Nothing) Then
                Me.__UrkundspersonCollection = New UrkundspersonCollection
            End If
            Return Me.__UrkundspersonCollection
        End Get
        Set(ByVal value As UrkundspersonCollection)
            Me.__UrkundspersonCollection = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Keine_Beurkundung() As Boolean
        Get
            Return Me.__Keine_Beurkundung
        End Get
        Set(ByVal value As Boolean)
            Me.__Keine_Beurkundung = value
            ' Turning the flag on makes the element appear even when the value is False.
            Me.__Keine_BeurkundungSpecified = True
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Does nothing, so nothing in this type is adjusted before serializing.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' Holds one Ref_Rollennummer string element.
''' </summary>
<Global.System.Serializable(), Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "Urkundsperson", [Namespace] := "http://www.xjustiz.de")> _
Public Class Urkundsperson

#Region "Fields"
    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Ref_Rollennummer", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Ref_Rollennummer As String

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Ref_Rollennummer() As String
        Get
            Return Me.__Ref_Rollennummer
        End Get
        Set(ByVal value As String)
            Me.__Ref_Rollennummer = value
        End Set
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        ' An empty string makes the serializer write an empty Ref_Rollennummer element; with
        ' IsNullable False a Nothing string would simply be omitted.
        Me.Ref_Rollennummer = String.Empty
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Does nothing; the single field needs no adjustment here.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' Same shape as WL_Telekommunikationszusatz: text content from __Value plus the wl_version and
''' wl_fassung attributes filled by the constructor.
''' </summary>
<Global.System.Serializable(), Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "WL_Sachgebiet", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Sachgebiet
    Inherits WLT_String

#Region "Fields"
    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_version", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_version As String

    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_fassung", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_fassung As String

    <Global.System.Xml.Serialization.XmlTextAttribute(DataType := "string"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Value As String

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Defaults differ from WL_Telekommunikationszusatz only in wl_version, "1.2" here.
    ''' </summary>
    Public Sub New()
        Me.wl_version = "1.2"
        Me.wl_fassung = "0"
    End Sub

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_version() As String
        Get
            Return Me.__wl_version
        End Get
        Set(ByVal value As String)
            Me.__wl_version = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_fassung() As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(ByVal value As String)
            Me.__wl_fassung = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Value() As String
        Get
            Return Me.__Value
        End Get
        Set(ByVal value As String)
            Me.__Value = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Forwards to WLT_String's version only.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' Holds the parts of a reference: two WLT_String children, a WL_String child, several plain
''' strings and an optional Erfassungsdatum date.
''' </summary>
<Global.System.Serializable(), Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "T_Aktenzeichen", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Aktenzeichen

#Region "Fields"
    ''' <summary>
    ''' The GetType argument tells the serializer which type to read and write for this element
    ''' name.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(GetType(WLT_String), ElementName := "Sachgebietsschluessel", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Sachgebietsschluessel As WLT_String

    <Global.System.Xml.Serialization.XmlElementAttribute(GetType(WL_String), ElementName := "Zusatzkennung", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Zusatzkennung As WL_String

    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Abteilung", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Abteilung As String

    <Global.System.Xml.Serialization.XmlElementAttribute(GetType(WLT_String), ElementName := "Register", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Register As WLT_String

    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Laufende_Nummer", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Laufende_Nummer As String

    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Jahr", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Jahr As String

    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Vorsatz", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Vorsatz As String

    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Zusatz", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Zusatz As String

    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Dezernat", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Dezernat As String

    ''' <summary>
    ''' Same pattern as Urkundsdatum: it starts at the current moment but stays out of the output
    ''' until __ErfassungsdatumSpecified is True, and only the day part is written.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Erfassungsdatum", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "date", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Erfassungsdatum As Date = Date.Now

    <Global.System.Xml.Serialization.XmlIgnoreAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __ErfassungsdatumSpecified As Boolean

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Sachgebietsschluessel() As WLT_String
        Get
            ' Creating the object on read means the getter never returns Nothing, but even a
            ' read-only check leaves an empty WLT_String in the field, and a non-null field is
            ' then written as a Sachgebietsschluessel element.
            If (Me.__Sachgebietsschluessel Is Nothing) Then
                Me.__Sachgebietsschluessel = New WLT_String
            End If
            Return Me.__Sachgebietsschluessel
        End Get
        Set(ByVal value As WLT_String)
            Me.__Sachgebietsschluessel = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Zusatzkennung() As WL_String
        Get
            ' Same lazy creation as Sachgebietsschluessel, so reading Zusatzkennung also makes the
            ' Zusatzkennung element appear in output.
            If (Me.__Zusatzkennung Is Nothing) Then
                Me.__Zusatzkennung = New WL_String
            End If
            Return Me.__Zusatzkennung
        End Get
        Set(ByVal value As WL_String)
            Me.__Zusatzkennung = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Abteilung() As String
        Get
            Return Me.__Abteilung
        End Get
        Set(ByVal value As String)
            Me.__Abteilung = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Register() As WLT_String
        Get
            ' Lazy creation here is what MakeSchemaCompliant relies on to reach Register without a
            ' null check.
            If (Me.__Register Is Nothing) Then
                Me.__Register = New WLT_String
            End If
            Return Me.__Register
        End Get
        Set(ByVal value As WLT_String)
            Me.__Register = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Laufende_Nummer() As String
        Get
            Return Me.__Laufende_Nummer
        End Get
        Set(ByVal value As String)
            Me.__Laufende_Nummer = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Jahr() As String
        Get
            Return Me.__Jahr
        End Get
        Set(ByVal value As String)
            Me.__Jahr = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Vorsatz() As String
        Get
            Return Me.__Vorsatz
        End Get
        Set(ByVal value As String)
            Me.__Vorsatz = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Zusatz() As String
        Get
            Return Me.__Zusatz
        End Get
        Set(ByVal value As String)
            Me.__Zusatz = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Dezernat() As String
        Get
            Return Me.__Dezernat
        End Get
        Set(ByVal value As String)
            Me.__Dezernat = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Erfassungsdatum() As Date
        Get
            Return Me.__Erfassungsdatum
        End Get
        Set(ByVal value As Date)
            Me.__Erfassungsdatum = value
            ' Turning the flag on is what puts Erfassungsdatum into the output.
            Me.__ErfassungsdatumSpecified = True
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ErfassungsdatumUtc() As Date
        Get
            ' A UTC view of the stored value; as with UrkundsdatumUtc, near midnight the converted
            ' day can differ from the serialized local day.
            Return Me.__Erfassungsdatum.ToUniversalTime
        End Get
        Set(ByVal value As Date)
            Me.__Erfassungsdatum = value.ToLocalTime
            Me.__ErfassungsdatumSpecified = True
        End Set
    End Property

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Laufende_Nummer and Jahr start empty, so they are always written, as empty elements if never
    ''' set; the other string fields start as Nothing and are omitted until assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Laufende_Nummer = String.Empty
        Me.Jahr = String.Empty
    End Sub

#End Region

#Region "Methods"
    Public Overloads Sub MakeSchemaCompliant()
        ' Goes through the Register getter, so a Nothing __Register is replaced by a new
        ' WLT_String before its own MakeSchemaCompliant runs; after this call the Register element
        ' is always in the output. Sachgebietsschluessel and Zusatzkennung are not visited.
        Me.Register.MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' Carries the wl_version and wl_fassung attributes plus a Bezeichnung child of type Bezeichnung2
''' on top of WLT_Rollenbezeichnung.
''' </summary>
<Global.System.Serializable(), Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "WL_Rollenbezeichnung_Register", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Rollenbezeichnung_Register
    Inherits WLT_Rollenbezeichnung

#Region "Fields"
    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_version", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_version As String

    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_fassung", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_fassung As String

    ''' <summary>
    ''' Unlike the lazily created children elsewhere, this getter does not create an object, so
    ''' Bezeichnung stays Nothing until assigned.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Bezeichnung", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Bezeichnung As Bezeichnung2

    ''' <summary>
    ''' Companion flag for __Bezeichnung, read by the serializer through the Specified naming rule.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __BezeichnungSpecified As Boolean

#End Region

#Region "Constructor"
    Public Sub New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
        ' Unlike the date and Boolean flags in the other classes, this one starts True, so
        ' Bezeichnung is written whenever __Bezeichnung holds an object, even if it was assigned
        ' directly without the setter.
        Me.__BezeichnungSpecified = True
    End Sub

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_version() As String
        Get
            Return Me.__wl_version
        End Get
        Set(ByVal value As String)
            Me.__wl_version = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_fassung() As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(ByVal value As String)
            Me.__wl_fassung = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Bezeichnung() As Bezeichnung2
        Get
            Return Me.__Bezeichnung
        End Get
        Set(ByVal value As Bezeichnung2)
            Me.__Bezeichnung = value
            Me.__BezeichnungSpecified = True
        End Set
    End Property

#End Region

#Region "Methods"
    Public Overloads Sub MakeSchemaCompliant()
        ' Forwards to WLT_Rollenbezeichnung's version only.
        MyBase.MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' Same shape as WL_Sachgebiet, with wl_version defaulting to "1.0".
''' </summary>
<Global.System.Serializable(), Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "WL_Rechtsform_Register", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Rechtsform_Register
    Inherits WLT_String

#Region "Fields"
    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_version", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_version As String

    <Global.System.Xml.Serialization.XmlAttributeAttribute(AttributeName := "wl_fassung", Form := Global.System.Xml.Schema.XmlSchemaForm.Unqualified, DataType := "string", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_fassung As String

    <Global.System.Xml.Serialization.XmlTextAttribute(DataType := "string"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Value As String

#End Region

#Region "Constructor"
    Public Sub New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_version() As String
        Get
            Return Me.__wl_version
        End Get
        Set(ByVal value As String)
            Me.__wl_version = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property wl_fassung() As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(ByVal value As String)
            Me.__wl_fassung = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Value() As String
        Get
            Return Me.__Value
        End Get
        Set(ByVal value As String)
            Me.__Value = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Forwards to WLT_String's version only.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' The fixed Guid and ClassInterfaceType.None expose this class to COM with no generated class
''' interface, so COM clients reach its data only through the members of _T_Befreiung_von_181BGB.
''' </summary>
<Global.System.Serializable(), _
 Global.System.Runtime.InteropServices.Guid("B073AE6B-F795-4333-9EA1-40D39656D9DC"), _
 Global.System.Runtime.InteropServices.ClassInterface(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
 Global.System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_Befreiung_von_181BGB"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(TypeName := "T_Befreiung_von_181BGB", [Namespace] := "http://www.xjustiz.de"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Befreiung_von_181BGB
    Implements _T_Befreiung_von_181BGB

#Region "Fields"
    ''' <summary>
    ''' Written only while __MehrfachvertretungSpecified is True.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Mehrfachvertretung", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "boolean", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Mehrfachvertretung As Boolean

    <Global.System.Xml.Serialization.XmlIgnoreAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __MehrfachvertretungSpecified As Boolean

    <Global.System.Xml.Serialization.XmlElementAttribute(ElementName := "Selbstkontrahieren", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, DataType := "boolean", [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Selbstkontrahieren As Boolean

    <Global.System.Xml.Serialization.XmlIgnoreAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __SelbstkontrahierenSpecified As Boolean

    ''' <summary>
    ''' An optional WLT_String child, created on first read of its property.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(GetType(WLT_String), ElementName := "Besonderheiten_zu_181BGB", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Besonderheiten_zu_181BGB As WLT_String

#End Region

#Region "Properties"
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Mehrfachvertretung() As Boolean Implements _T_Befreiung_von_181BGB.Mehrfachvertretung
        Get
            Return Me.__Mehrfachvertretung
        End Get
        Set(ByVal value As Boolean)
            Me.__Mehrfachvertretung = value
            ' Keeps the flag on after any assignment, including False, so the element reports the
            ' explicit value.
            Me.__MehrfachvertretungSpecified = True
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Selbstkontrahieren() As Boolean Implements _T_Befreiung_von_181BGB.Selbstkontrahieren
        Get
            Return Me.__Selbstkontrahieren
        End Get
        Set(ByVal value As Boolean)
            Me.__Selbstkontrahieren = value
            ' Same as Mehrfachvertretung: any assignment makes Selbstkontrahieren appear in the
            ' output.
            Me.__SelbstkontrahierenSpecified = True
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Besonderheiten_zu_181BGB() As WLT_String Implements _T_Befreiung_von_181BGB.Besonderheiten_zu_181BGB
        Get
            ' Lazy creation: reading the property puts an empty WLT_String in place, which is then
            ' serialized as a Besonderheiten_zu_181BGB element.
            If (Me.__Besonderheiten_zu_181BGB Is Nothing) Then
                Me.__Besonderheiten_zu_181BGB = New WLT_String
            End If
            Return Me.__Besonderheiten_zu_181BGB
        End Get
        Set(ByVal value As WLT_String)
            Me.__Besonderheiten_zu_181BGB = value
        End Set
    End Property

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Both flags start True, so a new instance writes both Boolean elements with the value False
    ''' even if never set; clearing a flag is the only way to leave its element out.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.__MehrfachvertretungSpecified = True
        Me.__SelbstkontrahierenSpecified = True
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Does nothing; the Boolean flags are managed by the constructor and setters instead.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
    End Sub

#End Region
End Class

''' <summary>
''' XmlRoot makes this the document element, and the serializer writes the members inherited from
''' T_Grunddaten before the Fachdaten_Register elements declared here.
''' </summary>
<Global.System.Serializable(), _
 Global.System.Runtime.InteropServices.Guid("D6FE1D76-AFF5-4c68-9849-6FFEC6C8AF92"), _
 Global.System.Runtime.InteropServices.ClassInterface(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
 Global.System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.XJustiz_Daten"), _
 Global.System.Xml.Serialization.XmlRoot(ElementName := "XJustiz_Daten", [Namespace] := "http://www.xjustiz.de", IsNullable := False)> _
Public Class XJustiz_Daten
    Inherits T_Grunddaten
    Implements _XJustiz_Daten

#Region "Fields"
    ''' <summary>
    ''' Every item is written as its own Fachdaten_Register element directly under the root, with no
    ''' wrapper element.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(GetType(Fachdaten_Register), ElementName := "Fachdaten_Register", IsNullable := False, Form := Global.System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace] := "http://www.xjustiz.de"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Fachdaten_RegisterCollection As Fachdaten_RegisterCollection

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns this same instance typed as the base class, so no copy is made and changes through
    ''' it alter this object.
    ''' </summary>
    Public ReadOnly Property T_Grunddaten() As T_Grunddaten
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' DispId -4 is the COM slot for a new enumerator, which lets COM clients walk the
    ''' Fachdaten_Register items with For Each.
    ''' </summary>
    <Global.System.Runtime.InteropServices.DispId(-4)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return Me.Fachdaten_RegisterCollection.GetEnumerator
    End Function

    ''' <summary>
    ''' Goes through the lazy getter, so Add works on a fresh instance; the result is whatever the
    ''' collection's Add returns.
    ''' </summary>
    Public Function Add(ByVal obj As Fachdaten_Register) As Fachdaten_Register
        Return Me.Fachdaten_RegisterCollection.Add(obj)
    End Function

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Default Public ReadOnly Property Item(ByVal index As Integer) As Fachdaten_Register
        Get
            Return Me.Fachdaten_RegisterCollection.Item(index)
        End Get
    End Property

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property Count() As Integer
        Get
            ' Reading Count also creates the collection if it was Nothing, so on a fresh instance
            ' it returns zero rather than failing.
            Return Me.Fachdaten_RegisterCollection.Count
        End Get
    End Property

    ''' <summary>
    ''' Empties the list in place; the collection object itself is kept.
    ''' </summary>
    Public Sub Clear()
        Me.Fachdaten_RegisterCollection.Clear()
    End Sub

    ''' <summary>
    ''' Looks up the item by index first, then removes it by reference and returns it, so the caller
    ''' gets the object that was taken out.
    ''' </summary>
    Public Function Remove(ByVal index As Integer) As Fachdaten_Register
        Dim ret As Fachdaten_Register
        Dim obj As Fachdaten_Register = Me.Fachdaten_RegisterCollection.Item(index)
        ret = obj
        Me.Fachdaten_RegisterCollection.Remove(obj)
        Return ret
    End Function

    Public Sub Remove(ByVal obj As Object)
        ' CType is used on the argument, so an object that is neither a Fachdaten_Register nor
        ' Nothing raises InvalidCastException.
        Me.Fachdaten_RegisterCollection.Remove(CType(obj, Fachdaten_Register))
    End Sub

    <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Fachdaten_RegisterCollection() As Fachdaten_RegisterCollection Implements _XJustiz_Daten.Fachdaten_RegisterCollection
        Get
            ' Lazy creation lets every list member above work on a new instance without a null
            ' check.
            If (Me.__Fachdaten_RegisterCollection Is Nothing) Then
                Me.__Fachdaten_RegisterCollection = New Fachdaten_RegisterCollection
            End If
            Return Me.__Fachdaten_RegisterCollection
        End Get
        Set(ByVal value As Fachdaten_RegisterCollection)
            Me.__Fachdaten_RegisterCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Runs only T_Grunddaten's version; the Fachdaten_Register items are not visited here.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub

#End Region
End Class
