' Defines the XML data classes for xdomea case records (Vorgang, Akte), their descriptions, their
' primary documents, and an xjustiz participant. Each class keeps its serialized values in public
' double-underscore fields that carry XmlElement attributes. Public properties marked XmlIgnore
' wrap those fields, so XmlSerializer maps each value only once, through its field.
' Reference-typed properties create an empty child object the first time they are read. Date
' setters raise a companion Specified flag, and XmlSerializer checks that flag before writing the
' element. Classes with COM attributes implement an interface, which is the only view COM clients
' get of them.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Serialization

#Region "Vorgang und Akte"

''' <summary>
''' xdomea Primaerdokument
''' </summary>
<Serializable()> _
<Guid("B1E6F1B4-5AE8-42cc-BC8A-07DBA312BE85")> _
<XmlType(TypeName:="Primaerdokument", Namespace:="http://www.xdomea.de")> _
<ClassInterface(ClassInterfaceType.None)> _
<ProgId("SELVOLIO.NET.WIN.EHR.Primaerdokument")> _
Public Class Primaerdokument : Implements galvolin.tvp._Primaerdokument

    ''' <summary>
    ''' Written as the namespace-qualified xdomea element Dateiname. Because IsNullable is False,
    ''' XmlSerializer leaves the element out when the field is Nothing instead of writing an xsi:nil
    ''' element. An empty string still produces an empty element.
    ''' </summary>
    <XmlElement(ElementName:="Dateiname", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Dateiname As System.String

    ''' <summary>
    ''' The Dateiformat element is serialized as a WL_String object. The field stays Nothing, and
    ''' the element stays absent, until the Dateiformat getter runs. That getter creates an empty
    ''' instance, so from then on the element is written even if nothing was filled in.
    ''' </summary>
    <XmlElement(ElementName:="Dateiformat", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(WL_String), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Dateiformat As WL_String

    ''' <summary>
    ''' Ursprungsformat and Ersteller work the same way as Dateiname: plain strings that are left
    ''' out of the XML while they are Nothing.
    ''' </summary>
    <XmlElement(ElementName:="Ursprungsformat", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Ursprungsformat As System.String

    <XmlElement(ElementName:="Ersteller", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Ersteller As System.String

    ''' <summary>
    ''' DataType date makes XmlSerializer write only the calendar date of this DateTime and drop the
    ''' time of day, which is carried separately by __Uhrzeit. The constructor fills the field with
    ''' the current moment, but it reaches the XML only while __DatumSpecified is True.
    ''' </summary>
    <XmlElement(ElementName:="Datum", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="date", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Datum As System.DateTime

    ''' <summary>
    ''' XmlSerializer recognizes a public Boolean named after a member plus Specified. It writes the
    ''' Datum element only when this flag is True, and sets the flag to True during deserialization
    ''' when the element is present. In this class only the Datum and DatumUtc setters set it, so a
    ''' new instance writes no Datum until one of them is called.
    ''' </summary>
    <XmlIgnore(), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __DatumSpecified As System.Boolean

    ''' <summary>
    ''' DataType time makes XmlSerializer write only the time-of-day part of this DateTime, so the
    ''' date part is not carried by this element. Output is controlled by __UhrzeitSpecified in the
    ''' same way that __DatumSpecified controls __Datum.
    ''' </summary>
    <XmlElement(ElementName:="Uhrzeit", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="time", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Uhrzeit As System.DateTime

    ''' <summary>
    ''' Set to True only by the Uhrzeit and UhrzeitUtc setters, or by deserialization when an
    ''' Uhrzeit element was read. It stays False after construction.
    ''' </summary>
    <XmlIgnore(), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __UhrzeitSpecified As System.Boolean

    ''' <summary>
    ''' XmlIgnore on every property keeps the serializer from mapping a second Dateiname member next
    ''' to the backing field. The Implements clause exposes this value to COM clients through the
    ''' _Primaerdokument interface.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Dateiname() As System.String Implements galvolin.tvp._Primaerdokument.Dateiname
        Get
            Return __Dateiname
        End Get
        Set(ByVal value As System.String)
            __Dateiname = value
        End Set
    End Property

    ''' <summary>
    ''' The getter never returns Nothing unless Nothing was set explicitly. Setting Nothing removes
    ''' the element from the output again, until the next read recreates an empty one.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Dateiformat() As WL_String Implements galvolin.tvp._Primaerdokument.Dateiformat
        Get
            If __Dateiformat Is Nothing Then __Dateiformat = New WL_String
            Return __Dateiformat
        End Get
        Set(ByVal value As WL_String)
            __Dateiformat = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Ursprungsformat() As System.String Implements galvolin.tvp._Primaerdokument.Ursprungsformat
        Get
            Return __Ursprungsformat
        End Get
        Set(ByVal value As System.String)
            __Ursprungsformat = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Ersteller() As System.String Implements galvolin.tvp._Primaerdokument.Ersteller
        Get
            Return __Ersteller
        End Get
        Set(ByVal value As System.String)
            __Ersteller = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value with its Kind unchanged and marks the element for output. The
    ''' getter returns the stored value even when it is not marked. That value is then either the
    ''' construction time or whatever was deserialized.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Datum() As System.DateTime Implements galvolin.tvp._Primaerdokument.Datum
        Get
            Return __Datum
        End Get
        Set(ByVal value As System.DateTime)
            __Datum = value
            __DatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' This property is not part of _Primaerdokument, so COM clients cannot reach it. The getter
    ''' uses ToUniversalTime, which treats an Unspecified Kind as local time. The setter stores
    ''' value.ToLocalTime, which treats Unspecified as UTC. For example, at a local offset of plus
    ''' one hour, setting 23:30 UTC stores 00:30 local on the next day. Because only the date is
    ''' written, the XML then shows the day after the UTC date.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property DatumUtc() As System.DateTime
        Get
            Return __Datum.ToUniversalTime
        End Get
        Set(ByVal value As System.DateTime)
            __Datum = value.ToLocalTime
            __DatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Like Datum, the setter marks the element for output. Only the time of day survives
    ''' serialization, so any date part of the value is lost on a round trip.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Uhrzeit() As System.DateTime Implements galvolin.tvp._Primaerdokument.Uhrzeit
        Get
            Return __Uhrzeit
        End Get
        Set(ByVal value As System.DateTime)
            __Uhrzeit = value
            __UhrzeitSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Applies the same conversions as DatumUtc to __Uhrzeit. For example, at a local offset of
    ''' plus two hours, setting 08:15 UTC stores 10:15 local, and the written time of day is taken
    ''' from that local value.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property UhrzeitUtc() As System.DateTime
        Get
            Return __Uhrzeit.ToUniversalTime
        End Get
        Set(ByVal value As System.DateTime)
            __Uhrzeit = value.ToLocalTime
            __UhrzeitSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Date and time both start at the current local moment, so reading Datum or Uhrzeit on a fresh
    ''' instance returns the construction time rather than DateTime.MinValue. XmlSerializer also
    ''' runs this constructor before filling fields, so an input without Datum or Uhrzeit leaves
    ''' these construction-time values in place with the Specified flags False.
    ''' </summary>
    Public Sub New()
        __Datum = Date.Now
        __Uhrzeit = Date.Now
    End Sub

    ''' <summary>
    ''' Hinzugefügt am 19.03.2018: 
    ''' Optimierung für die Empfangs-, bzw. Weiterleitungsprozesse
    ''' Dieses Verfahren soll eine Klasse als abwärtskompatibel zu älteren 
    ''' Versionen (ab 2.0) von xsd. gemacher Klassen machen
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class

''' <summary>
''' xdomea Vorgang
''' </summary>
<Serializable(), XmlTypeAttribute(TypeName:="Vorgang", Namespace:="http://www.xdomea.de")> _
Public Class Vorgang

    ''' <summary>
    ''' Written as the qualified xdomea element Identifizierung and left out while Nothing. The
    ''' Identifizierung property creates it on first read.
    ''' </summary>
    <XmlElement(ElementName:="Identifizierung", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(galvolin.tvp.T_Identifizierung), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Identifizierung As galvolin.tvp.T_Identifizierung

    ''' <summary>
    ''' XmlElement on this collection-typed field makes XmlSerializer write the items as repeated
    ''' Verweis elements of type T_Verweis, directly under the parent, with no wrapping element
    ''' around the list.
    ''' </summary>
    <XmlElement(ElementName:="Verweis", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(galvolin.tvp.T_Verweis), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __VerweisCollection As galvolin.tvp.T_VerweisCollection

    ''' <summary>
    ''' Holds the VorgangBeschreibung defined below. The element is left out of the XML while the
    ''' field is Nothing.
    ''' </summary>
    <XmlElement(ElementName:="Beschreibung", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(galvolin.tvp.VorgangBeschreibung), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Beschreibung As galvolin.tvp.VorgangBeschreibung

    ''' <summary>
    ''' Address data for the Vorgang. As with the other children, it is omitted while Nothing and
    ''' created empty by its getter on first read.
    ''' </summary>
    <XmlElement(ElementName:="Adress_Informationen", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(galvolin.tvp.T_Adress_Informationen), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Adress_Informationen As galvolin.tvp.T_Adress_Informationen

    ''' <summary>
    ''' Each Vorgang getter creates its child on first read, so merely inspecting a property adds
    ''' that element to later output. Unlike Primaerdokument, Vorgang implements no interface and
    ''' carries no COM attributes.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Identifizierung() As galvolin.tvp.T_Identifizierung
        Get
            If __Identifizierung Is Nothing Then __Identifizierung = New galvolin.tvp.T_Identifizierung
            Return __Identifizierung
        End Get
        Set(ByVal value As galvolin.tvp.T_Identifizierung)
            __Identifizierung = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property VerweisCollection() As galvolin.tvp.T_VerweisCollection
        Get
            If __VerweisCollection Is Nothing Then __VerweisCollection = New galvolin.tvp.T_VerweisCollection
            Return __VerweisCollection
        End Get
        Set(ByVal value As galvolin.tvp.T_VerweisCollection)
            __VerweisCollection = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Beschreibung() As galvolin.tvp.VorgangBeschreibung
        Get
            If __Beschreibung Is Nothing Then __Beschreibung = New galvolin.tvp.VorgangBeschreibung
            Return __Beschreibung
        End Get
        Set(ByVal value As galvolin.tvp.VorgangBeschreibung)
            __Beschreibung = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Adress_Informationen() As galvolin.tvp.T_Adress_Informationen
        Get
            If __Adress_Informationen Is Nothing Then __Adress_Informationen = New galvolin.tvp.T_Adress_Informationen
            Return __Adress_Informationen
        End Get
        Set(ByVal value As galvolin.tvp.T_Adress_Informationen)
            __Adress_Informationen = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves all four children Nothing, so a fresh Vorgang produces no child elements until its
    ''' properties are read or set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Hinzugefügt am 19.03.2018: 
    ''' Optimierung für die Empfangs-, bzw. Weiterleitungsprozesse
    ''' Dieses Verfahren soll eine Klasse als abwärtskompatibel zu älteren 
    ''' Versionen (ab 2.0) von xsd. gemacher Klassen machen
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class

''' <summary>
''' Klasse zur Beschreibung eins xdomea xdoBeschreibung: Vorgang
''' </summary>
<Serializable(), XmlType(TypeName:="VorgangBeschreibung", Namespace:="http://www.xdomea.de")> _
Public Class VorgangBeschreibung

    ''' <summary>
    ''' Each string field in VorgangBeschreibung is written only when it is not Nothing. None of the
    ''' values are checked or formatted here; they pass through exactly as set.
    ''' </summary>
    <XmlElement(ElementName:="Geschaeftszeichen", _
      Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geschaeftszeichen As System.String

    <XmlElement(ElementName:="Vorgangsbetreff", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Vorgangsbetreff As System.String

    <XmlElement(ElementName:="Aktenplankennzeichen", _
       Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Aktenplankennzeichen As System.String

    <XmlElement(ElementName:="Aktenplaneintrag", _
       Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Aktenplaneintrag As System.String

    <XmlElement(ElementName:="Aktenbetreff", _
       Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Aktenbetreff As System.String

    <XmlElement(ElementName:="Vorgangstyp", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Vorgangstyp As System.String

    ''' <summary>
    ''' A WL_String like Dateiformat in Primaerdokument. The Medium getter creates an empty
    ''' instance, and from then on the element is always written.
    ''' </summary>
    <XmlElement(ElementName:="Medium", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(WL_String), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Medium As WL_String

    ''' <summary>
    ''' Written as a date without a time. Laufzeit_von and Laufzeit_bis each depend on their own
    ''' Specified flag, so a description whose Laufzeit_bis was never set writes Laufzeit_von alone.
    ''' </summary>
    <XmlElement(ElementName:="Laufzeit_von", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="date", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Laufzeit_von As Date

    ''' <summary>
    ''' Raised only by the Laufzeit_von and Laufzeit_vonUtc setters, or by deserialization. The
    ''' constructor's default value therefore stays out of the XML.
    ''' </summary>
    <XmlIgnore(), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Laufzeit_vonSpecified As Boolean

    ''' <summary>
    ''' The end of the period follows the same rules as __Laufzeit_von and has its own flag,
    ''' __Laufzeit_bisSpecified. Nothing here checks that it falls on or after the start.
    ''' </summary>
    <XmlElement(ElementName:="Laufzeit_bis", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="date", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Laufzeit_bis As Date

    <XmlIgnore(), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Laufzeit_bisSpecified As Boolean

    ''' <summary>
    ''' Stored as a free string rather than a number, so no unit or range is enforced by this class.
    ''' </summary>
    <XmlElement(ElementName:="Aufbewahrungsdauer", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Aufbewahrungsdauer As System.String

    ''' <summary>
    ''' Lazily created by the Vertraulichkeitsstufe getter, just like Medium.
    ''' </summary>
    <XmlElement(ElementName:="Vertraulichkeitsstufe", _
        Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(WL_String), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Vertraulichkeitsstufe As WL_String

    <XmlIgnoreAttribute()> _
    Public Property Geschaeftszeichen() As System.String
        Get
            Return __Geschaeftszeichen
        End Get
        Set(ByVal value As System.String)
            __Geschaeftszeichen = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Vorgangsbetreff() As System.String
        Get
            Return __Vorgangsbetreff
        End Get
        Set(ByVal value As System.String)
            __Vorgangsbetreff = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Aktenplankennzeichen() As System.String
        Get
            Return __Aktenplankennzeichen
        End Get
        Set(ByVal value As System.String)
            __Aktenplankennzeichen = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Aktenplaneintrag() As System.String
        Get
            Return __Aktenplaneintrag
        End Get
        Set(ByVal value As System.String)
            __Aktenplaneintrag = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Aktenbetreff() As System.String
        Get
            Return __Aktenbetreff
        End Get
        Set(ByVal value As System.String)
            __Aktenbetreff = value
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Vorgangstyp() As System.String
        Get
            Return __Vorgangstyp
        End Get
        Set(ByVal value As System.String)
            __Vorgangstyp = value
        End Set
    End Property

    ''' <summary>
    ''' Reading Medium on a fresh description adds an empty Medium element to the output.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Medium() As WL_String
        Get
            If __Medium Is Nothing Then __Medium = New WL_String
            Return __Medium
        End Get
        Set(ByVal value As WL_String)
            __Medium = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any value, including one later than Laufzeit_bis, and marks the element
    ''' for output.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Laufzeit_von() As System.DateTime
        Get
            Return __Laufzeit_von
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_von = value
            __Laufzeit_vonSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Gives a UTC view of Laufzeit_von. As in Primaerdokument.DatumUtc, the local conversion can
    ''' shift the written date. For example, 23:30 UTC at plus one hour becomes the next local day.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Laufzeit_vonUtc() As System.DateTime
        Get
            Return __Laufzeit_von.ToUniversalTime
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_von = value.ToLocalTime
            __Laufzeit_vonSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Laufzeit_von, applied to the end of the period.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Laufzeit_bis() As System.DateTime
        Get
            Return __Laufzeit_bis
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_bis = value
            __Laufzeit_bisSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' UTC view of Laufzeit_bis. The setter converts to local time, and that local date is what
    ''' gets serialized.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Laufzeit_bisUtc() As System.DateTime
        Get
            Return __Laufzeit_bis.ToUniversalTime
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_bis = value.ToLocalTime
            __Laufzeit_bisSpecified = True
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    Public Property Aufbewahrungsdauer() As System.String
        Get
            Return __Aufbewahrungsdauer
        End Get
        Set(ByVal value As System.String)
            __Aufbewahrungsdauer = value
        End Set
    End Property

    ''' <summary>
    ''' Never returns Nothing after the first read, unless Nothing is assigned.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Vertraulichkeitsstufe() As WL_String
        Get
            If __Vertraulichkeitsstufe Is Nothing Then __Vertraulichkeitsstufe = New WL_String
            Return __Vertraulichkeitsstufe
        End Get
        Set(ByVal value As WL_String)
            __Vertraulichkeitsstufe = value
        End Set
    End Property

    ''' <summary>
    ''' Both period bounds default to the current moment, but neither is written until its setter
    ''' runs or deserialization marks it present.
    ''' </summary>
    Public Sub New()
        __Laufzeit_von = Date.Now
        __Laufzeit_bis = Date.Now
    End Sub

    ''' <summary>
    ''' Hinzugefügt am 19.03.2018: 
    ''' Optimierung für die Empfangs-, bzw. Weiterleitungsprozesse
    ''' Dieses Verfahren soll eine Klasse als abwärtskompatibel zu älteren 
    ''' Versionen (ab 2.0) von xsd. gemacher Klassen machen
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class

''' <summary>
''' xdomea Akte
''' </summary>
<Serializable> _
<Guid("CE1C7784-D6A0-4d42-8B2E-A9E0E3424EE0")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("SELVOLIO.NET.WIN.EHR.Akte")>
<XmlType(TypeName:="Akte", Namespace:="http://www.xdomea.de")>
Public Class Akte : Implements _Akte

    ''' <summary>
    ''' The Akte fields mirror those of Vorgang, except that Beschreibung is an AkteBeschreibung.
    ''' The element names and the namespace are the same.
    ''' </summary>
    <XmlElement(ElementName:="Identifizierung", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(T_Identifizierung), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Identifizierung As T_Identifizierung

    ''' <summary>
    ''' The references are written as repeated Verweis elements with no wrapper, as in Vorgang.
    ''' </summary>
    <XmlElement(ElementName:="Verweis", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(T_Verweis), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __VerweisCollection As T_VerweisCollection

    ''' <summary>
    ''' Omitted from the XML while Nothing. It is created empty by the Beschreibung getter.
    ''' </summary>
    <XmlElement(ElementName:="Beschreibung", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(AkteBeschreibung), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Beschreibung As AkteBeschreibung

    ''' <summary>
    ''' Optional address block. It is written only once it has been set or read through its getter.
    ''' </summary>
    <XmlElement(ElementName:="Adress_Informationen", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(T_Adress_Informationen), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> _
   Public __Adress_Informationen As T_Adress_Informationen

    ''' <summary>
    ''' With ClassInterfaceType.None, COM clients see Akte only through _Akte. These four Implements
    ''' properties are therefore its whole COM surface, and each one lazily creates its child.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Identifizierung() As T_Identifizierung Implements _Akte.Identifizierung
        Get
            If __Identifizierung Is Nothing Then __Identifizierung = New T_Identifizierung
            Return __Identifizierung
        End Get
        Set(ByVal value As T_Identifizierung)
            __Identifizierung = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property VerweisCollection() As T_VerweisCollection Implements _Akte.VerweisCollection
        Get
            If __VerweisCollection Is Nothing Then __VerweisCollection = New T_VerweisCollection
            Return __VerweisCollection
        End Get
        Set(ByVal value As T_VerweisCollection)
            __VerweisCollection = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Beschreibung() As AkteBeschreibung Implements _Akte.Beschreibung
        Get
            If __Beschreibung Is Nothing Then __Beschreibung = New AkteBeschreibung
            Return __Beschreibung
        End Get
        Set(ByVal value As AkteBeschreibung)
            __Beschreibung = value
        End Set
    End Property

    ''' <summary>
    ''' Reading this from COM or .NET on an Akte without address data creates an empty
    ''' T_Adress_Informationen, which is then written out.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Adress_Informationen() As T_Adress_Informationen Implements _Akte.Adress_Informationen
        Get
            If __Adress_Informationen Is Nothing Then __Adress_Informationen = New T_Adress_Informationen
            Return __Adress_Informationen
        End Get
        Set(ByVal value As T_Adress_Informationen)
            __Adress_Informationen = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every child Nothing. An Akte gets child elements only through its property getters or
    ''' setters, or through deserialization.
    ''' </summary>
    Public Sub New()


    End Sub

    ''' <summary>
    ''' Hinzugefügt am 19.03.2018: 
    ''' Optimierung für die Empfangs-, bzw. Weiterleitungsprozesse
    ''' Dieses Verfahren soll eine Klasse als abwärtskompatibel zu älteren 
    ''' Versionen (ab 2.0) von xsd. gemacher Klassen machen
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class

''' <summary>
''' Klasse zur Beschreibung einer xdomea Akte
''' </summary>
<Serializable(),
Guid("95ECC82B-EBFA-40af-8FC1-B2B94D1068D5"),
ClassInterface(ClassInterfaceType.None),
ProgId("SELVOLIO.NET.WIN.EHR.AkteBeschreibung"),
XmlType(TypeName:="AkteBeschreibung", Namespace:="http://www.xdomea.de")> _
Public Class AkteBeschreibung : Implements _AkteBeschreibung

    ''' <summary>
    ''' AkteBeschreibung holds the same kind of data as VorgangBeschreibung but has Aktentyp in
    ''' place of Vorgangsbetreff and Vorgangstyp. It also exposes its properties to COM through
    ''' _AkteBeschreibung.
    ''' </summary>
    <XmlElement(ElementName:="Geschaeftszeichen", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Geschaeftszeichen As System.String

    <XmlElement(ElementName:="Aktenbetreff", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Aktenbetreff As System.String

    <XmlElement(ElementName:="Aktenplankennzeichen", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Aktenplankennzeichen As System.String

    <XmlElement(ElementName:="Aktenplaneintrag", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Aktenplaneintrag As System.String

    ''' <summary>
    ''' A plain string, written only when it is not Nothing. No list of allowed values is checked
    ''' here.
    ''' </summary>
    <XmlElement(ElementName:="Aktentyp", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Aktentyp As System.String

    ''' <summary>
    ''' Lazily created by the Medium getter. Once created, it is always written.
    ''' </summary>
    <XmlElement(ElementName:="Medium", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(WL_String), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Medium As WL_String

    ''' <summary>
    ''' Serialized as a date only and controlled by __Laufzeit_vonSpecified. The constructor default
    ''' stays unwritten until it is marked.
    ''' </summary>
    <XmlElement(ElementName:="Laufzeit_von", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="date", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Laufzeit_von As Date

    ''' <summary>
    ''' Set by the Laufzeit_von and Laufzeit_vonUtc setters and by deserialization; never set by the
    ''' constructor.
    ''' </summary>
    <XmlIgnore(), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Laufzeit_vonSpecified As Boolean

    ''' <summary>
    ''' End of the period, with its own Specified flag, so either bound can be written without the
    ''' other.
    ''' </summary>
    <XmlElement(ElementName:="Laufzeit_bis", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="date", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Laufzeit_bis As Date

    <XmlIgnore(), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Laufzeit_bisSpecified As Boolean

    ''' <summary>
    ''' Free-form string, with no unit or range enforced.
    ''' </summary>
    <XmlElement(ElementName:="Aufbewahrungsdauer", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Aufbewahrungsdauer As System.String

    <XmlElement(ElementName:="Vertraulichkeitsstufe", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(WL_String), Namespace:="http://www.xdomea.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Vertraulichkeitsstufe As WL_String

    <XmlIgnoreAttribute()>
    Public Property Geschaeftszeichen() As System.String Implements _AkteBeschreibung.Geschaeftszeichen
        Get
            Return __Geschaeftszeichen
        End Get
        Set(ByVal value As System.String)
            __Geschaeftszeichen = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Aktenbetreff() As System.String Implements _AkteBeschreibung.Aktenbetreff
        Get
            Return __Aktenbetreff
        End Get
        Set(ByVal value As System.String)
            __Aktenbetreff = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Aktenplankennzeichen() As System.String Implements _AkteBeschreibung.Aktenplankennzeichen
        Get
            Return __Aktenplankennzeichen
        End Get
        Set(ByVal value As System.String)
            __Aktenplankennzeichen = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Aktenplaneintrag() As System.String Implements _AkteBeschreibung.Aktenplaneintrag
        Get
            Return __Aktenplaneintrag
        End Get
        Set(ByVal value As System.String)
            __Aktenplaneintrag = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Aktentyp() As System.String Implements _AkteBeschreibung.Aktentyp
        Get
            Return __Aktentyp
        End Get
        Set(ByVal value As System.String)
            __Aktentyp = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Medium() As WL_String Implements _AkteBeschreibung.Medium
        Get
            If __Medium Is Nothing Then __Medium = New WL_String
            Return __Medium
        End Get
        Set(ByVal value As WL_String)
            __Medium = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed to COM through _AkteBeschreibung. The setter marks the element for output.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Laufzeit_von() As System.DateTime Implements _AkteBeschreibung.Laufzeit_von
        Get
            Return __Laufzeit_von
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_von = value
            __Laufzeit_vonSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Not part of _AkteBeschreibung, so only .NET callers can use it. As in VorgangBeschreibung,
    ''' the value is converted to local time before storage, which can move the written date by one
    ''' day near midnight.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Laufzeit_vonUtc() As System.DateTime
        Get
            Return __Laufzeit_von.ToUniversalTime
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_von = value.ToLocalTime
            __Laufzeit_vonSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Like Laufzeit_von, this is exposed to COM, and setting it makes the element appear in the
    ''' XML.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Laufzeit_bis() As System.DateTime Implements _AkteBeschreibung.Laufzeit_bis
        Get
            Return __Laufzeit_bis
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_bis = value
            __Laufzeit_bisSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Same UTC conversion as Laufzeit_vonUtc, applied to the end of the period.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Laufzeit_bisUtc() As System.DateTime
        Get
            Return __Laufzeit_bis.ToUniversalTime
        End Get
        Set(ByVal value As System.DateTime)
            __Laufzeit_bis = value.ToLocalTime
            __Laufzeit_bisSpecified = True
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Aufbewahrungsdauer() As System.String Implements _AkteBeschreibung.Aufbewahrungsdauer
        Get
            Return __Aufbewahrungsdauer
        End Get
        Set(ByVal value As System.String)
            __Aufbewahrungsdauer = value
        End Set
    End Property

    ''' <summary>
    ''' The getter creates an empty WL_String on first read, so COM clients never receive Nothing
    ''' unless they assigned it.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Vertraulichkeitsstufe() As WL_String Implements _AkteBeschreibung.Vertraulichkeitsstufe
        Get
            If __Vertraulichkeitsstufe Is Nothing Then __Vertraulichkeitsstufe = New WL_String
            Return __Vertraulichkeitsstufe
        End Get
        Set(ByVal value As WL_String)
            __Vertraulichkeitsstufe = value
        End Set
    End Property

    ''' <summary>
    ''' Both bounds start at the current moment. Their Specified flags stay False, so nothing is
    ''' written until a setter runs.
    ''' </summary>
    Public Sub New()
        __Laufzeit_von = Date.Now
        __Laufzeit_bis = Date.Now
    End Sub

    ''' <summary>
    ''' Hinzugefügt am 19.03.2018: 
    ''' Optimierung für die Empfangs-, bzw. Weiterleitungsprozesse
    ''' Dieses Verfahren soll eine Klasse als abwärtskompatibel zu älteren 
    ''' Versionen (ab 2.0) von xsd. gemacher Klassen machen
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class

#End Region

#Region "Beteiligte"

''' <summary>
''' Unlike the xdomea classes above, this type and all its elements use the xjustiz namespace.
''' Documents that mix both therefore carry two namespaces. COM clients see it only through
''' _T_Beteiligter.
''' </summary>
<Serializable(),
Guid("F88DA1DF-8C90-41bd-A1B8-0B656E6CCB74"),
ClassInterface(ClassInterfaceType.None),
ProgId("SELVOLIO.NET.WIN.EHR.T_Beteiligter"),
XmlType(TypeName:="T_Beteiligter", Namespace:="http://www.xjustiz.de"),
ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
Public Class T_Beteiligter : Implements _T_Beteiligter

#Region "Instanzattribute"

    ''' <summary>
    ''' The participant number, stored as an unchecked string and omitted while Nothing.
    ''' </summary>
    <XmlElement(ElementName:="Beteiligtennummer", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, DataType:="string", Namespace:="http://www.xjustiz.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Beteiligtennummer As System.String

    ''' <summary>
    ''' Natuerliche_Person and Organisation are independent optional elements. The class does not
    ''' require exactly one of them, so both, either, or neither may be written.
    ''' </summary>
    <XmlElement(ElementName:="Natuerliche_Person", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(T_Natuerliche_Person), Namespace:="http://www.xjustiz.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Natuerliche_Person As T_Natuerliche_Person

    ''' <summary>
    ''' Omitted while Nothing. It is created empty by the Organisation getter on first read.
    ''' </summary>
    <XmlElement(ElementName:="Organisation", Form:=Schema.XmlSchemaForm.Qualified, IsNullable:=False, Type:=GetType(T_Organisation), Namespace:="http://www.xjustiz.de"), ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)>
    Public __Organisation As T_Organisation

#End Region

#Region "Instanzeigenschaften"

    <XmlIgnoreAttribute()>
    Public Property Beteiligtennummer() As System.String Implements _T_Beteiligter.Beteiligtennummer
        Get
            Return __Beteiligtennummer
        End Get
        Set(ByVal value As System.String)
            __Beteiligtennummer = value
        End Set
    End Property

    ''' <summary>
    ''' Reading this property creates an empty person when none exists, which adds a
    ''' Natuerliche_Person element to the output.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Natuerliche_Person() As T_Natuerliche_Person Implements _T_Beteiligter.Natuerliche_Person
        Get
            If __Natuerliche_Person Is Nothing Then __Natuerliche_Person = New T_Natuerliche_Person
            Return __Natuerliche_Person
        End Get
        Set(ByVal value As T_Natuerliche_Person)
            __Natuerliche_Person = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy creation as Natuerliche_Person. Reading it on a person-only participant also adds
    ''' an Organisation element.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public Property Organisation() As T_Organisation Implements _T_Beteiligter.Organisation
        Get
            If __Organisation Is Nothing Then __Organisation = New T_Organisation
            Return __Organisation
        End Get
        Set(ByVal value As T_Organisation)
            __Organisation = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Works through the lazy property getters rather than the fields. Calling it therefore creates
    ''' whichever of the two children is missing, and both are serialized afterwards.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        ' The getter guarantees a non-Nothing person, so this call cannot fail on a missing child.
        ' It runs before the organisation step.
        Natuerliche_Person.MakeSchemaCompliant()
        ' Also goes through the lazy getter, so an organisation is created here if none existed.
        Organisation.MakeSchemaCompliant()

    End Sub

    ''' <summary>
    ''' Leaves all three fields Nothing until they are set, read, or deserialized.
    ''' </summary>
    Public Sub New()
    End Sub


End Class

#End Region
