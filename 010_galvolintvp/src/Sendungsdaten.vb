' Holds the shipment header that the XmlSerializer maps to the Sendungsdaten type in xjustiz.de.
' Since the class exposes no class interface of its own, COM clients use it through
' _Sendungsdaten. The double-underscore fields fix the XML layout, and the XmlIgnore properties
' wrap them. Sendungsinhalt and XDOMEA create an empty object when first read, and the two Boolean
' setters also mark their element as present. Which elements appear in the output therefore
' depends on the constructor defaults, on which setters ran, and on whether the lazy getters were
' read.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization

''' <summary>
''' Klasse, welche die Struktur von XDomea-Nachrichten verwaltet
''' </summary>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("7293E445-111E-428f-83C9-017C08F5CF0E"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Sendungsdaten"), _
System.Xml.Serialization.XmlTypeAttribute(TypeName:="Sendungsdaten", Namespace:="http://www.xjustiz.de")> _
Public Class Sendungsdaten
    Implements _Sendungsdaten

    ''' <summary>
    ''' Priorität der Sendung
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Sendungsprioritaet", Namespace:="http://www.xjustiz.de", DataType:="string", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Sendungsprioritaet As String
    ''' <summary>
    ''' Inhalt der Sendung
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(galvolin.tvp.WLT_String), Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Sendungsinhalt", Namespace:="http://www.xjustiz.de", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Sendungsinhalt As galvolin.tvp.WLT_String
    ''' <summary>
    ''' Bemerkung der Sendung
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Bemerkung", Namespace:="http://www.xjustiz.de", DataType:="string", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Bemerkung As String
    ''' <summary>
    ''' Kennung des Absenders
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Absenderkennung", Namespace:="http://www.xjustiz.de", DataType:="string", IsNullable:=True), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Absenderkennung As String
    ''' <summary>
    ''' Kennung des Empfängers
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Empfaengerkennung", Namespace:="http://www.xjustiz.de", DataType:="string", IsNullable:=True), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Empfaengerkennung As String
    ''' <summary>
    ''' Kennzeichen, ob eine Eingangsbestätigung gewünscht wird
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Eingangsbestaetigungswunsch", Namespace:="http://www.xjustiz.de", DataType:="boolean", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Eingangsbestaetigungswunsch As Boolean
    ''' <summary>
    ''' Serializer flag for Eingangsbestaetigungswunsch. Only the property setter turns it on, so a
    ''' new instance omits this element until the property is assigned.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __EingangsbestaetigungswunschSpecified As Boolean
    ''' <summary>
    ''' Kennzeichen für einen Papiervorgang
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="Papiervorgang", Namespace:="http://www.xjustiz.de", DataType:="boolean", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __Papiervorgang As Boolean
    ''' <summary>
    ''' Serializer flag for Papiervorgang. The constructor sets it True, so a new instance writes
    ''' Papiervorgang with the value false.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __PapiervorgangSpecified As Boolean
    ''' <summary>
    ''' XDomea-Daten der Sendung
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(galvolin.tvp.T_XDOMEA), Form:=System.Xml.Schema.XmlSchemaForm.Qualified, ElementName:="XDOMEA", Namespace:="http://www.xjustiz.de", IsNullable:=False), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> Public __XDOMEA As galvolin.tvp.T_XDOMEA
    ''' <summary>
    ''' Priorität der Sendung
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property Sendungsprioritaet As String Implements _Sendungsdaten.Sendungsprioritaet
        Get
            ' Returns Nothing until a value is assigned. Because the element is declared
            ' IsNullable False, a Nothing priority is left out of the XML rather than written as
            ' nil.
            Dim result As String = __Sendungsprioritaet
            Return result
        End Get
        Set(ByVal value As String)
            __Sendungsprioritaet = value
        End Set
    End Property
    ''' <summary>
    ''' Inhalt der Sendung
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property Sendungsinhalt As WLT_String Implements _Sendungsdaten.Sendungsinhalt
        Get
            ' Reading the property creates an empty WLT_String. After a mere read, the next
            ' serialization therefore contains a Sendungsinhalt element even if nothing was filled
            ' in.
            If (Me.__Sendungsinhalt Is Nothing) Then
                Me.__Sendungsinhalt = New WLT_String
            End If
            Dim result As WLT_String = __Sendungsinhalt
            Return result
        End Get
        Set(ByVal value As WLT_String)
            __Sendungsinhalt = value
        End Set
    End Property
    ''' <summary>
    ''' Bemerkung der Sendung
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property Bemerkung As String Implements _Sendungsdaten.Bemerkung
        Get
            Dim result As String = __Bemerkung
            Return result
        End Get
        Set(ByVal value As String)
            __Bemerkung = value
        End Set
    End Property
    ''' <summary>
    ''' Kennung des Absenders
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property Absenderkennung As String Implements _Sendungsdaten.Absenderkennung
        Get
            ' Unlike Sendungsprioritaet and Bemerkung, this element is declared IsNullable True,
            ' so Nothing is written as a nil element instead of being dropped. The constructor's
            ' empty string writes a plain empty element instead.
            Dim result As String = __Absenderkennung
            Return result
        End Get
        Set(ByVal value As String)
            __Absenderkennung = value
        End Set
    End Property
    ''' <summary>
    ''' Kennung des Empfängers
    ''' </summary>
    <XmlIgnore()> Public Property Empfaengerkennung As String Implements _Sendungsdaten.Empfaengerkennung
        Get
            Dim result As String = __Empfaengerkennung
            Return result
        End Get
        Set(ByVal value As String)
            __Empfaengerkennung = value
        End Set
    End Property
    ''' <summary>
    ''' Kennzeichen, ob eine Eingangsbestätigung gewünscht wird
    ''' </summary>
    <XmlIgnore()> Public Property Eingangsbestaetigungswunsch As Boolean Implements _Sendungsdaten.Eingangsbestaetigungswunsch
        Get
            Dim result As Boolean = __Eingangsbestaetigungswunsch
            Return result
        End Get
        Set(ByVal value As Boolean)
            __Eingangsbestaetigungswunsch = value
            ' Assigning any value, False included, flags the element for output, so assigning
            ' False is not the same as never setting it.
            __EingangsbestaetigungswunschSpecified = True
        End Set
    End Property
    ''' <summary>
    ''' Kennzeichen für einen Papiervorgang
    ''' </summary>
    <XmlIgnore()> Public Property Papiervorgang As Boolean Implements _Sendungsdaten.Papiervorgang
        Get
            Dim result As Boolean = __Papiervorgang
            Return result
        End Get
        Set(ByVal value As Boolean)
            __Papiervorgang = value
            ' As with Eingangsbestaetigungswunsch, any assignment keeps the element in the output.
            __PapiervorgangSpecified = True
        End Set
    End Property
    ''' <summary>
    ''' XDomea-Daten der Sendung
    ''' </summary>
    <XmlIgnore()> Public Property XDOMEA As T_XDOMEA Implements _Sendungsdaten.XDOMEA
        Get
            ' Same lazy creation as Sendungsinhalt: after a single read, an XDOMEA element is
            ' serialized even if the new T_XDOMEA was never filled.
            If (Me.__XDOMEA Is Nothing) Then
                Me.__XDOMEA = New T_XDOMEA
            End If
            Dim result As T_XDOMEA = __XDOMEA
            Return result
        End Get
        Set(ByVal value As T_XDOMEA)
            __XDOMEA = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        ' Both identification elements start as empty strings, so they are written as empty
        ' elements rather than nil ones.
        Me.Absenderkennung = String.Empty
        Me.Empfaengerkennung = String.Empty
        ' The flag is set directly, so Papiervorgang stays False but is still written.
        ' Eingangsbestaetigungswunsch gets no such default and stays absent.
        Me.__PapiervorgangSpecified = True
    End Sub

    ''' <summary>
    ''' Empty; no field is checked or corrected.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

    End Sub
End Class
