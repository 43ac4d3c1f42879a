Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.ComponentModel


''' <summary>
''' generated class for XJustini schema definitions
''' </summary>
<System.Serializable(), _
    System.Runtime.InteropServices.Guid("4792BDE7-81A5-4d9b-AC18-4515DD1BC51A"), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
    System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Basisdaten_Register"), _
    XmlType(TypeName:="Basisdaten_Register", Namespace:="http://www.xjustiz.de")> _
Public Class Basisdaten_Register

    Implements _Basisdaten_Register


    ''' <summary>
    ''' Unterelement der Basisdaten, enthält optional die Gründungsdaten
    ''' </summary>  
    <XmlElement(ElementName:="Gruendungsmetadaten", Type:=GetType(Gruendungsmetadaten), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Gruendungsmetadaten As Gruendungsmetadaten
    ''' <summary>
    ''' Datum der Satzung, die aktuell (bei Eintragung) gültig ist
    ''' </summary>  
    <XmlElement(ElementName:="Aktuelles_Satzungsdatum", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Aktuelles_Satzungsdatum As System.DateTime
    ''' <summary>
    ''' This is the Specified flag for Aktuelles_Satzungsdatum. While it is False the date is not
    ''' written.
    ''' </summary>
    <XmlIgnore(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Aktuelles_SatzungsdatumSpecified As Boolean
    ''' <summary>
    ''' Informationen zur Urkunde, die zur Anmeldung geführt hat
    ''' </summary>  
    <XmlElement(ElementName:="Urkundsdaten", Type:=GetType(T_Beurkundung), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Urkundsdaten As T_Beurkundung
    ''' <summary>
    ''' Öffentlich registerte Daten des Rechtsträgers im Grundbuch
    ''' </summary>  
    <XmlElement(ElementName:="Rechtstraeger", Type:=GetType(T_Organisation), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Rechtstraeger As T_Organisation
    ''' <summary>
    ''' Vertretungs- und Geschäftsführungsbefugnisse sowie deren Änderungen
    ''' </summary>  
    <XmlElement(ElementName:="Vertretung", Type:=GetType(Vertretung), IsNullable:=False, Form:=XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Vertretung As Vertretung
    ''' <summary>
    ''' Bei Vereinen: Der eingetragene Zweck bzw. bei Grundbuch-Rechtstraeger: der Geschaeftszweck
    ''' </summary>  
    <XmlElement(ElementName:="Gegenstand_oder_Geschaeftszweck", IsNullable:=False, Form:=XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public __Gegenstand_oder_Geschaeftszweck As String


    ''' <summary>
    ''' Unterelement der Basisdaten, enthält optional die Gründungsdaten
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Gruendungsmetadaten() As Gruendungsmetadaten Implements _Basisdaten_Register.Gruendungsmetadaten
        Get
            ' A read creates Gruendungsmetadaten. A new instance already holds a Gruendungsdatum
            ' marked as specified, so even a read alone writes a founding date equal to the
            ' current date.
            If (Me.__Gruendungsmetadaten Is Nothing) Then
                Me.__Gruendungsmetadaten = New Gruendungsmetadaten
            End If
            Return Me.__Gruendungsmetadaten
        End Get
        Set(ByVal Value As Gruendungsmetadaten)
            Me.__Gruendungsmetadaten = Value
        End Set
    End Property

    ''' <summary>
    ''' Datum der Satzung, die aktuell (bei Eintragung) gültig ist
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Aktuelles_Satzungsdatum() As System.DateTime Implements _Basisdaten_Register.Aktuelles_Satzungsdatum
        Get
            Return Me.__Aktuelles_Satzungsdatum
        End Get
        Set(ByVal Value As System.DateTime)
            Me.__Aktuelles_Satzungsdatum = Value
            Me.__Aktuelles_SatzungsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Datum der Satzung, die aktuell (bei Eintragung) gültig ist, UTC-Konvertierung
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Aktuelles_SatzungsdatumUtc() As System.DateTime
        Get
            Return Me.__Aktuelles_Satzungsdatum.ToUniversalTime()
        End Get
        Set(ByVal Value As System.DateTime)
            ' The value is stored as local time but written as a date only. A UTC time near
            ' midnight can therefore land on the neighbouring day.
            Me.__Aktuelles_Satzungsdatum = Value.ToLocalTime()
            Me.__Aktuelles_SatzungsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Informationen zur Urkunde, die zur Anmeldung geführt hat
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Urkundsdaten() As T_Beurkundung Implements _Basisdaten_Register.Urkundsdaten
        Get
            If (Me.__Urkundsdaten Is Nothing) Then
                Me.__Urkundsdaten = New T_Beurkundung
            End If
            Return Me.__Urkundsdaten
        End Get
        Set(ByVal Value As T_Beurkundung)
            Me.__Urkundsdaten = Value
        End Set
    End Property

    ''' <summary>
    ''' Öffentlich registerte Daten des Rechtsträgers im Grundbuch
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Rechtstraeger() As T_Organisation Implements _Basisdaten_Register.Rechtstraeger
        Get
            ' A read creates an empty T_Organisation, which is then serialized.
            If (Me.__Rechtstraeger Is Nothing) Then
                Me.__Rechtstraeger = New T_Organisation
            End If
            Return Me.__Rechtstraeger
        End Get
        Set(ByVal Value As T_Organisation)
            Me.__Rechtstraeger = Value
        End Set
    End Property

    ''' <summary>
    ''' Vertretungs- und Geschäftsführungsbefugnisse sowie deren Änderungen
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Vertretung() As Vertretung Implements _Basisdaten_Register.Vertretung
        Get
            ' A read creates an empty Vertretung, and that element is then written.
            If (Me.__Vertretung Is Nothing) Then
                Me.__Vertretung = New Vertretung
            End If
            Return Me.__Vertretung
        End Get
        Set(ByVal Value As Vertretung)
            Me.__Vertretung = Value
        End Set
    End Property

    ''' <summary>
    ''' Bei Vereinen: Der eingetragene Zweck bzw. bei Grundbuch-Rechtstraeger: der Geschaeftszweck
    ''' </summary>  
    <XmlIgnore()> _
    Public Property Gegenstand_oder_Geschaeftszweck() As String Implements _Basisdaten_Register.Gegenstand_oder_Geschaeftszweck
        Get
            ' This value has no default. While it is Nothing the element is omitted.
            Return Me.__Gegenstand_oder_Geschaeftszweck
        End Get
        Set(ByVal Value As String)
            Me.__Gegenstand_oder_Geschaeftszweck = Value
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Assigning the field directly leaves __Aktuelles_SatzungsdatumSpecified False. Unlike
        ' Gruendungsdatum, this date is written only after it is set through a property.
        Me.__Aktuelles_Satzungsdatum = System.DateTime.Now
    End Sub

    ''' <summary>
    ''' use, if you want an xjustiz-compliant XML-Document
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub
End Class
