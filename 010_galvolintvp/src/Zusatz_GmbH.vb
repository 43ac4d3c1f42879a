' Models the GmbH additions and the contribution entries that go with them. Zusatz_GmbH holds a
' share capital amount and a list of Stammeinlage entries, and Stammeinlage and Sacheinlage each
' tie money amounts to a participant reference. As in the sibling classes, public XmlElement
' fields hold the serialized state and XmlIgnore properties wrap them, creating empty child
' objects on first read. Each MakeSchemaCompliant goes through those getters, so it creates the
' children it touches before calling their own MakeSchemaCompliant. Sacheinlage adds an optional
' date guarded by a Specified flag, plus a UTC view of that date.
Imports System.ComponentModel
Imports System.Xml.Serialization

<Serializable(), _
System.Runtime.InteropServices.Guid("4A137BD0-8F0F-4b15-A119-8E5EBEB7A895"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Zusatz_GmbH"), _
System.Xml.Serialization.XmlType("Zusatz_GmbH", Namespace:="http://www.xjustiz.de")> _
Public Class Zusatz_GmbH
    Implements _Zusatz_GmbH


    'OPTIONAL 
    <XmlElement(GetType(T_Geldbetrag), ElementName:="Stammkapital", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Stammkapital As T_Geldbetrag

    'OPTIONAL 
    <XmlElement(GetType(Stammeinlage), ElementName:="Stammeinlage", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __StammeinlageCollection As StammeinlageCollection

    <XmlIgnore()> _
    Public Property Stammkapital() As T_Geldbetrag Implements _Zusatz_GmbH.Stammkapital
        Get
            If __Stammkapital Is Nothing Then
                __Stammkapital = New T_Geldbetrag
            End If
            Return __Stammkapital
        End Get
        Set(ByVal value As T_Geldbetrag)
            __Stammkapital = value
        End Set
    End Property

    ''' <summary>
    ''' Each entry is written as a separate Stammeinlage element directly inside Zusatz_GmbH,
    ''' because the field uses XmlElement rather than a wrapping array element.
    ''' </summary>
    <XmlIgnore()> _
Public Property StammeinlageCollection() As StammeinlageCollection Implements _Zusatz_GmbH.StammeinlageCollection

        Get
            If __StammeinlageCollection Is Nothing Then
                __StammeinlageCollection = New StammeinlageCollection
            End If
            Return __StammeinlageCollection
        End Get
        Set(ByVal value As StammeinlageCollection)
            __StammeinlageCollection = value
        End Set
    End Property


    ''' <summary>
    ''' Only Stammkapital is created and normalized here. The Stammeinlage entries are not visited,
    ''' so this call does not fill in their Einlage or Beteiligter.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        Me.Stammkapital.MakeSchemaCompliant()

    End Sub
End Class

<Serializable()>
<XmlType("Stammeinlage", Namespace:="http://www.xjustiz.de")> _
Public Class Stammeinlage

    'REQUIRED 
    <XmlElement(GetType(T_Geldbetrag), ElementName:="Einlage", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Einlage As T_Geldbetrag

    'OPTIONAL 
    <XmlElement(GetType(T_Ref_Rolle), ElementName:="Beteiligter", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Beteiligter As T_Ref_Rolle

    <XmlIgnore()> _
Public Property Einlage() As T_Geldbetrag

        Get
            If __Einlage Is Nothing Then
                __Einlage = New T_Geldbetrag
            End If
            Return __Einlage
        End Get
        Set(ByVal value As T_Geldbetrag)
            __Einlage = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
Public Property Beteiligter() As T_Ref_Rolle

        Get
            If __Beteiligter Is Nothing Then
                __Beteiligter = New T_Ref_Rolle
            End If
            Return __Beteiligter
        End Get
        Set(ByVal value As T_Ref_Rolle)
            __Beteiligter = value
        End Set
    End Property

    ''' <summary>
    ''' Reading Einlage and Beteiligter through their getters creates both when missing. After this
    ''' call both elements are therefore written, Beteiligter included even though it is marked
    ''' OPTIONAL.
    ''' </summary>
    Public Sub MakeSchemaCompliant()

        Me.Einlage.MakeSchemaCompliant()

        Me.Beteiligter.MakeSchemaCompliant()

    End Sub
End Class

<XmlType("Sacheinlage", Namespace:="http://www.xjustiz.de")> _
<Serializable()>
Public Class Sacheinlage
    'REQUIRED 
    <XmlElement(ElementName:="Eingebrachtes_Wirtschaftsgut", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Eingebrachtes_Wirtschaftsgut As String

    'OPTIONAL 
    <XmlElement(GetType(T_Geldbetrag), ElementName:="Zeitwert", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Zeitwert As T_Geldbetrag

    'OPTIONAL 
    <XmlElement(GetType(T_Geldbetrag), ElementName:="Anschaffungspreis_ohne_UST", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Anschaffungspreis_ohne_UST As T_Geldbetrag

    'OPTIONAL 
    <XmlElement(ElementName:="Anschaffungsdatum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Anschaffungsdatum As DateTime
    ''' <summary>
    ''' XmlSerializer pairs this field with __Anschaffungsdatum because its name is that member's
    ''' name plus Specified. The date is written only while the flag is True, and reading an
    ''' Anschaffungsdatum element sets it to True.
    ''' </summary>
    <XmlIgnore()> <System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __AnschaffungsdatumSpecified As Boolean

    'REQUIRED 
    <XmlElement(GetType(T_Geldbetrag), ElementName:="Anrechnungswert", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Anrechnungswert As T_Geldbetrag

    'OPTIONAL 
    <XmlElement(GetType(T_Ref_Rolle), ElementName:="Beteiligter", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xjustiz.de"), System.ComponentModel.EditorBrowsable(EditorBrowsableState.Advanced)> Public __Beteiligter As T_Ref_Rolle

    ''' <summary>
    ''' A plain string with no lazy creation: it remains Nothing, and its element is omitted, until
    ''' a value is assigned.
    ''' </summary>
    <XmlIgnore()> _
Public Property Eingebrachtes_Wirtschaftsgut() As String

        Get
            Return __Eingebrachtes_Wirtschaftsgut
        End Get
        Set(ByVal value As String)
            __Eingebrachtes_Wirtschaftsgut = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Zeitwert() As T_Geldbetrag

        Get
            If __Zeitwert Is Nothing Then
                __Zeitwert = New T_Geldbetrag
            End If
            Return __Zeitwert
        End Get
        Set(ByVal value As T_Geldbetrag)
            __Zeitwert = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Anschaffungspreis_ohne_UST() As T_Geldbetrag

        Get
            If __Anschaffungspreis_ohne_UST Is Nothing Then
                __Anschaffungspreis_ohne_UST = New T_Geldbetrag
            End If
            Return __Anschaffungspreis_ohne_UST
        End Get
        Set(ByVal value As T_Geldbetrag)
            __Anschaffungspreis_ohne_UST = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the date also sets the Specified flag. No property clears that flag, so dropping the
    ''' element again means setting __AnschaffungsdatumSpecified to False directly.
    ''' </summary>
    <XmlIgnore()> _
Public Property Anschaffungsdatum() As Date

        Get
            Return __Anschaffungsdatum
        End Get
        Set(ByVal value As Date)
            __Anschaffungsdatum = value
            __AnschaffungsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' Converts on both sides so the stored field stays in local time: the getter applies
    ''' ToUniversalTime and the setter stores value.ToLocalTime. DataType date writes only the day,
    ''' so the local day is what appears in the XML. For example, in a zone one hour ahead of UTC,
    ''' setting 23:30 UTC stores 00:30 local, and the serialized date is the next day. ToLocalTime
    ''' treats an input of Unspecified kind as UTC.
    ''' </summary>
    <XmlIgnore()> _
        Public Property AnschaffungsdatumUtc() As Date
        Get
            Return __Anschaffungsdatum.ToUniversalTime
        End Get
        Set(value As Date)
            __Anschaffungsdatum = value.ToLocalTime
            __AnschaffungsdatumSpecified = True
        End Set
    End Property

    <XmlIgnore()> _
Public Property Anrechnungswert() As T_Geldbetrag

        Get
            If __Anrechnungswert Is Nothing Then
                __Anrechnungswert = New T_Geldbetrag
            End If
            Return __Anrechnungswert
        End Get
        Set(ByVal value As T_Geldbetrag)
            __Anrechnungswert = value
        End Set
    End Property

    <XmlIgnore()> _
Public Property Beteiligter() As T_Ref_Rolle

        Get
            If __Beteiligter Is Nothing Then
                __Beteiligter = New T_Ref_Rolle
            End If
            Return __Beteiligter
        End Get
        Set(ByVal value As T_Ref_Rolle)
            __Beteiligter = value
        End Set
    End Property


    ''' <summary>
    ''' Starts the date at the current local time but leaves the Specified flag False.
    ''' Anschaffungsdatum therefore reads back a real value while the XML still omits the date.
    ''' </summary>
    Public Sub New()

        __Anschaffungsdatum = Date.Now

    End Sub

    ''' <summary>
    ''' Creates and normalizes the REQUIRED Anrechnungswert and the Beteiligter reference. Zeitwert,
    ''' Anschaffungspreis_ohne_UST and the date are left as they are.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Anrechnungswert.MakeSchemaCompliant()
        Me.Beteiligter.MakeSchemaCompliant()
    End Sub
End Class
