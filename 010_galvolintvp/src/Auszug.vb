' Holds one register extract for XmlSerializer: a list of entry texts, the retrieval time and
' date, the dates of the last entry and the last change, and an entry count. Each value sits in a
' public double-underscore field that carries the XML mapping, while a same-named XmlIgnore
' property is what callers use, so the serializer and the code share one storage. Each date or
' time field is paired with a Specified flag that decides whether its element is written, and each
' date or time setter raises that flag. The Utc properties convert at the boundary, and the field
' holds local time.
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' generated class for XJustini schema definitions
''' </summary>
<System.Serializable(), _
    System.Runtime.InteropServices.Guid("35E0AE7D-D545-4c95-9A55-301BC96BA429"), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
    System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Auszug"), _
    XmlType(TypeName:="Auszug", Namespace:="http://www.xjustiz.de")> _
Public Class Auszug

    Implements _Auszug


    ''' <summary>
    ''' Because XmlElement sits on a collection field, each item is written as its own
    ''' Eintragungstext element with no wrapping element, and a field left Nothing produces no
    ''' elements.
    ''' </summary>
    <XmlElement(ElementName:="Eintragungstext", Type:=GetType(Eintragungstext), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __EintragungstextCollection As EintragungstextCollection
    ''' <summary>
    ''' Abrufuhrzeit des Auszuges
    ''' </summary>  
    <XmlElement(ElementName:="Abrufuhrzeit", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="time", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Abrufuhrzeit As System.DateTime
    ''' <summary>
    ''' XmlSerializer reads this flag, despite XmlIgnore, to decide whether __Abrufuhrzeit is
    ''' written, and sets it to True when the element is read in; the other Specified fields below
    ''' pair the same way.
    ''' </summary>
    <XmlIgnore(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __AbrufuhrzeitSpecified As Boolean
    ''' <summary>
    ''' Datum des Abrufes
    ''' </summary>  
    <XmlElement(ElementName:="Abrufdatum", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Abrufdatum As System.DateTime
    <XmlIgnore(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __AbrufdatumSpecified As Boolean
    ''' <summary>
    '''  Datum der letzten Eintragung
    ''' </summary>  
    <XmlElement(ElementName:="letzte_Eintragung", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __letzte_Eintragung As System.DateTime
    <XmlIgnore(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __letzte_EintragungSpecified As Boolean
    ''' <summary>
    ''' Anzahl der Eintragungen
    ''' </summary>  
    <XmlElement(ElementName:="Anzahl_Eintragungen", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="integer", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Anzahl_Eintragungen As String
    ''' <summary>
    ''' Datum der letzten Änderung
    ''' </summary>  
    <XmlElement(ElementName:="letzte_Aenderung", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __letzte_Aenderung As System.DateTime
    ''' <summary>
    ''' The constructor leaves this flag False, unlike the other three, so letzte_Aenderung is
    ''' omitted from output until a setter or the serializer raises it.
    ''' </summary>
    <XmlIgnore(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __letzte_AenderungSpecified As Boolean


    <XmlIgnore()> _
    Public Property EintragungstextCollection() As EintragungstextCollection Implements _Auszug.EintragungstextCollection
        Get
            ' Reading the property creates an empty collection, so callers can Add without a
            ' Nothing check; assigning Nothing is undone by the next read.
            If (Me.__EintragungstextCollection Is Nothing) Then
                Me.__EintragungstextCollection = New EintragungstextCollection
            End If
            Return Me.__EintragungstextCollection
        End Get
        Set(ByVal Value As EintragungstextCollection)
            Me.__EintragungstextCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Abrufuhrzeit des Auszuges
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Abrufuhrzeit() As System.DateTime Implements _Auszug.Abrufuhrzeit
        Get
            Return Me.__Abrufuhrzeit
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__Abrufuhrzeit = Value
            ' Any assignment through the property, even of DateTime.MinValue, marks the element as
            ' present; writing the field directly does not.
            Me.__AbrufuhrzeitSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Abrufuhrzeit des Auszuges, UTC-Konvertierung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property AbrufuhrzeitUtc() As System.DateTime
        Get
            Return Me.__Abrufuhrzeit.ToUniversalTime()
        End Get
        Set(ByVal Value As System.DateTime)
            ' The input is stored as local time, and the getter converts it back: at UTC+1,
            ' setting 10:00 UTC stores 11:00, and reading AbrufuhrzeitUtc gives 10:00 again.
            Me.__Abrufuhrzeit = Value.ToLocalTime()
            Me.__AbrufuhrzeitSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Datum des Abrufes
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Abrufdatum() As System.DateTime Implements _Auszug.Abrufdatum
        Get
            Return Me.__Abrufdatum
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__Abrufdatum = Value
            Me.__AbrufdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Datum des Abrufes, UTC-Konvertierung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property AbrufdatumUtc() As System.DateTime
        Get
            Return Me.__Abrufdatum.ToUniversalTime()
        End Get
        Set(ByVal Value As System.DateTime)
            ' Abrufdatum is written with DataType date, so only the local date part reaches the
            ' XML: at UTC+1, 23:30 UTC is stored as 00:30 and serialized as the following day.
            Me.__Abrufdatum = Value.ToLocalTime()
            Me.__AbrufdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    '''  Datum der letzten Eintragung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property letzte_Eintragung() As System.DateTime Implements _Auszug.letzte_Eintragung
        Get
            Return Me.__letzte_Eintragung
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__letzte_Eintragung = Value
            Me.__letzte_EintragungSpecified = True
        End Set
    End Property

    ''' <summary>
    '''  Datum der letzten Eintragung, UTC-Konvertierung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property letzte_EintragungUtc() As System.DateTime
        Get
            Return Me.__letzte_Eintragung.ToUniversalTime()
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__letzte_Eintragung = Value.ToLocalTime()
            Me.__letzte_EintragungSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Anzahl der Eintragungen
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Anzahl_Eintragungen() As String Implements _Auszug.Anzahl_Eintragungen
        Get
            Return Me.__Anzahl_Eintragungen
        End Get
        Set(ByVal Value As String)
            Me.__Anzahl_Eintragungen = Value
        End Set
    End Property

    ''' <summary>
    ''' Datum der letzten Änderung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property letzte_Aenderung() As System.DateTime Implements _Auszug.letzte_Aenderung
        Get
            Return Me.__letzte_Aenderung
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__letzte_Aenderung = Value
            Me.__letzte_AenderungSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Datum der letzten Änderung, UTC-Konvertierung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property letzte_AenderungUtc() As System.DateTime
        Get
            Return Me.__letzte_Aenderung.ToUniversalTime()
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__letzte_Aenderung = Value.ToLocalTime()
            Me.__letzte_AenderungSpecified = True
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' The field is written directly here, so its flag stays False, while the next three lines
        ' go through the setters and raise theirs; a new Auszug therefore writes the time, the
        ' retrieval date and the last-entry date, all set to the moment of construction.
        Me.__letzte_Aenderung = System.DateTime.Now
        ' XmlSerializer builds objects through this constructor, so when an input document lacks
        ' one of these elements, the current time stays in place with its flag True and is written
        ' out again on re-serialization.
        Abrufuhrzeit = System.DateTime.Now
        Abrufdatum = System.DateTime.Now
        letzte_Eintragung = System.DateTime.Now
        ' XmlSerializer omits Nothing strings, so this non-Nothing value makes the
        ' Anzahl_Eintragungen element appear, with empty content until a count is assigned.
        Me.Anzahl_Eintragungen = System.String.Empty
    End Sub

    ''' <summary>
    ''' use, if you want an xjustiz-compliant XML-Document
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub

End Class
