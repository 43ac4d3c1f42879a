' Maps XJustiz and xdomea XML structures onto classes that XmlSerializer reads and writes. Each
' class keeps its data in public fields that carry the XML attributes. Same-named properties
' marked XmlIgnore give typed access to those same fields, so every value is written only once.
' The WL_ classes hold one text value plus wl_version and wl_fassung attributes, whose defaults
' their constructors set. T_Entscheidung ties the rest together: an Entscheidungsbehoerde (a
' T_Behoerde with an Aktenzeichen), lists of Zustellung, T_Rechtskraft and Entscheidungstenor
' items, and several dates. Reference-typed properties create an empty child on first read, and
' MakeSchemaCompliant walks into children so they exist before the object is serialized.
#Region "WLT_Strings"


''' <summary>
''' Text-valued XML type in the xdomea namespace; unlike the xjustiz WL_ classes further down, it
''' derives from WL_String rather than WLT_String.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="WL_Vertraulichkeitsstufe", [Namespace]:="http://www.xdomea.de")> <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> Public Class WL_Vertraulichkeitsstufe
    Inherits WL_String

    ''' <summary>
    ''' Serialized as the unqualified wl_version attribute; the wl_version property reads and writes
    ''' this same field, so the two cannot disagree.
    ''' </summary>
    <Xml.Serialization.XmlAttribute(AttributeName:="wl_version", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xdomea.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String
    <Xml.Serialization.XmlAttribute(AttributeName:="wl_fassung", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xdomea.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String
    ''' <summary>
    ''' XmlText makes this string the element's character content, next to the two attributes above.
    ''' </summary>
    <Xml.Serialization.XmlText(DataType:="string")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    ''' <summary>
    ''' XmlIgnore keeps the property itself out of the XML. If WL_String declares a member with this
    ''' signature, Overloads hides it by name and signature rather than overriding it, so code
    ''' holding a WL_String reference reaches the base member instead of this field.
    ''' </summary>
    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_version() As String
        Get
            Return __wl_version
        End Get
        Set(ByVal value As String)
            __wl_version = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_fassung() As String
        Get
            Return __wl_fassung
        End Get
        Set(ByVal value As String)
            __wl_fassung = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property Value() As String
        Get
            Return __Value
        End Get
        Set(ByVal value As String)
            __Value = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer also runs this constructor before filling in attributes it finds. A new
    ''' instance therefore carries wl_version 1.0 and wl_fassung 0, and an incoming element that
    ''' lacks either attribute keeps that default.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>
    ''' Hides the base method by signature and only forwards to it, so a call through either type
    ''' runs the same base logic.
    ''' </summary>
    Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class


''' <summary>
''' Same shape as WL_Vertraulichkeitsstufe, but in the xjustiz namespace and based on WLT_String.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="WL_Anschriftstyp", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> Public Class WL_Anschriftstyp
    Inherits WLT_String

    <Xml.Serialization.XmlAttribute(AttributeName:="wl_version", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String
    <Xml.Serialization.XmlAttribute(AttributeName:="wl_fassung", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String
    <Xml.Serialization.XmlText(DataType:="string")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_version() As String
        Get
            Return __wl_version
        End Get
        Set(ByVal value As String)
            __wl_version = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_fassung() As String
        Get
            Return __wl_fassung
        End Get
        Set(ByVal value As String)
            __wl_fassung = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property Value() As String
        Get
            Return __Value
        End Get
        Set(ByVal value As String)
            __Value = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' The default version here is 1.2, while the other WL_ classes in this file default to
        ' 1.0.
        Me.wl_version = "1.2"
        Me.wl_fassung = "0"
    End Sub

    Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class


''' <summary>
''' Registered for COM with a fixed GUID and ProgId. ClassInterfaceType.None means COM clients get
''' no generated class interface and work through _WL_Besondere_Vertretungsregelung, onto which this
''' class maps Value.
''' </summary>
<Serializable()> <System.Runtime.InteropServices.Guid("BE2E952B-82A9-4b1c-B07B-6C57AB0723A6")> <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> <System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.WL_Besondere_Vertretungsregelung")> <System.Xml.Serialization.XmlType(TypeName:="WL_Besondere_Vertretungsregelung", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public Class WL_Besondere_Vertretungsregelung
    Inherits WLT_String
    Implements _WL_Besondere_Vertretungsregelung

    <Xml.Serialization.XmlAttribute(AttributeName:="wl_version", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String
    <Xml.Serialization.XmlAttribute(AttributeName:="wl_fassung", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String
    <Xml.Serialization.XmlText(DataType:="string")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_version() As String
        Get
            Return __wl_version
        End Get
        Set(ByVal value As String)
            __wl_version = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_fassung() As String
        Get
            Return __wl_fassung
        End Get
        Set(ByVal value As String)
            __wl_fassung = value
        End Set
    End Property
    ''' <summary>
    ''' The Implements clause binds this property to the interface member. A caller going through
    ''' the interface therefore reads and writes the same __Value field that XmlText serializes.
    ''' </summary>
    <Xml.Serialization.XmlIgnore> Public Overloads Property Value() As String Implements _WL_Besondere_Vertretungsregelung.Value
        Get
            Return __Value
        End Get
        Set(ByVal value As String)
            __Value = value
        End Set
    End Property

    ''' <summary>
    ''' Same defaults as the other 1.0 types: version 1.0 and fassung 0, set before any deserialized
    ''' attributes are applied.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
#End Region

#Region "Behoerde"

''' <summary>
''' COM-visible through _T_Behoerde like the class above. It holds three child elements, Gericht,
''' Behoerde and Sonstige, each in its own field.
''' </summary>
<Serializable()> <System.Runtime.InteropServices.Guid("EB90A7C4-BDA9-41bd-8DB7-0BD729905C97")> <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> <System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_Behoerde")> <System.Xml.Serialization.XmlType(TypeName:="T_Behoerde", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public Class T_Behoerde
    Implements _T_Behoerde

    ''' <summary>
    ''' IsNullable True makes XmlSerializer write a Nothing Gericht as an element marked xsi:nil.
    ''' The two fields below are IsNullable False, so Nothing there leaves their element out
    ''' entirely.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(WLT_Gerichte), ElementName:="Gericht", IsNullable:=True, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Gericht As WLT_Gerichte
    <Xml.Serialization.XmlElement(Type:=GetType(WLT_String), ElementName:="Behoerde", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Behoerde As WLT_String
    <Xml.Serialization.XmlElement(Type:=GetType(T_Ref_Rolle), ElementName:="Sonstige", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Sonstige As T_Ref_Rolle

    ''' <summary>
    ''' This getter never returns Nothing. The first read stores a new WLT_Gerichte in the field,
    ''' and that child is then serialized, so merely reading the property adds a Gericht element to
    ''' the output.
    ''' </summary>
    <Xml.Serialization.XmlIgnore> Public Property Gericht() As WLT_Gerichte Implements _T_Behoerde.Gericht
        Get
            If __Gericht Is Nothing Then __Gericht = New WLT_Gerichte()
            Return __Gericht
        End Get
        Set(ByVal value As WLT_Gerichte)
            ' Value is the setter parameter here, as in every setter in this file. Assigning
            ' Nothing is allowed, and the next Get replaces it with a fresh empty instance.
            __Gericht = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property Behoerde() As WLT_String Implements _T_Behoerde.Behoerde
        Get
            If __Behoerde Is Nothing Then __Behoerde = New WLT_String()
            Return __Behoerde
        End Get
        Set(ByVal value As WLT_String)
            __Behoerde = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property Sonstige() As T_Ref_Rolle Implements _T_Behoerde.Sonstige
        Get
            If __Sonstige Is Nothing Then __Sonstige = New T_Ref_Rolle()
            Return __Sonstige
        End Get
        Set(ByVal value As T_Ref_Rolle)
            __Sonstige = Value
        End Set
    End Property


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Goes through the properties rather than the fields, so each of the three children is created
    ''' if missing and then made compliant itself. After this call all three elements appear when
    ''' the object is serialized. T_Behoerde has no Inherits clause, so Overloads has no base member
    ''' to hide here.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        Gericht.MakeSchemaCompliant()
        Behoerde.MakeSchemaCompliant()
        Sonstige.MakeSchemaCompliant()
    End Sub
End Class
#End Region

#Region "Anschriften"

''' <summary>
''' Pairs a Gericht element with a Fach string.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="T_Anschrift_Gerichtsfach", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public Class T_Anschrift_Gerichtsfach

    <Xml.Serialization.XmlElement(Type:=GetType(WLT_Gerichte), ElementName:="Gericht", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Gericht As WLT_Gerichte
    ''' <summary>
    ''' IsNullable True: a Nothing Fach would be written as xsi:nil, which the constructor avoids by
    ''' starting it as an empty string.
    ''' </summary>
    <Xml.Serialization.XmlElement(ElementName:="Fach", IsNullable:=True, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Fach As String

    <Xml.Serialization.XmlIgnore> Public Property Gericht() As WLT_Gerichte
        Get
            If __Gericht Is Nothing Then __Gericht = New WLT_Gerichte()
            Return __Gericht
        End Get
        Set(ByVal value As WLT_Gerichte)
            __Gericht = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the reference-typed properties, there is no lazy default here: the getter returns
    ''' whatever was last stored, including Nothing.
    ''' </summary>
    <Xml.Serialization.XmlIgnore> Public Property Fach() As String
        Get
            Return __Fach
        End Get
        Set(ByVal value As String)
            __Fach = Value
        End Set
    End Property


    Public Sub New()
        MyBase.New()
        ' Starting from String.Empty makes Fach serialize as an empty element rather than a nil
        ' one until a real value is set.
        Me.Fach = String.Empty
    End Sub

    ''' <summary>
    ''' Only Gericht needs work here. Fach is already non-null from the constructor unless a caller
    ''' set it to Nothing afterwards.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Gericht.MakeSchemaCompliant()
    End Sub
End Class
#End Region

#Region "Rechtskraft"

<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="T_Rechtskraft", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public Class T_Rechtskraft

    ''' <summary>
    ''' DataType date makes XmlSerializer write only the calendar date, so the time of day is
    ''' dropped on output and comes back as midnight.
    ''' </summary>
    <Xml.Serialization.XmlElement(ElementName:="Rechtskraftdatum", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Rechtskraftdatum As DateTime
    ''' <summary>
    ''' Follows the XmlSerializer convention of a member named after the field plus Specified. While
    ''' this is False the Rechtskraftdatum element is omitted, and deserialization sets it True when
    ''' the element is present.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __RechtskraftdatumSpecified As Boolean
    ''' <summary>
    ''' XmlElement on a collection field writes no wrapper element, so each T_Ref_Rolle becomes its
    ''' own Betroffener element.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(T_Ref_Rolle), ElementName:="Betroffener", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __BetroffenerCollection As T_Ref_RolleCollection
    ''' <summary>
    ''' Likewise, each string in this collection becomes a separate Gegenstand element.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(String), ElementName:="Gegenstand", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __GegenstandCollection As GegenstandCollection


    <Xml.Serialization.XmlIgnore> Public Property Rechtskraftdatum() As DateTime
        Get
            Return __Rechtskraftdatum
        End Get
        Set(ByVal value As DateTime)
            ' Setting through the property always marks the date as specified; assigning the field
            ' directly leaves the flag as it was.
            __Rechtskraftdatum = Value
            __RechtskraftdatumSpecified = True
        End Set
    End Property
    ''' <summary>
    ''' The getter treats the stored value as local time (unless its Kind is Utc) and returns UTC;
    ''' the setter converts back and stores local time. In a zone at UTC+1, a deserialized value of
    ''' midnight reads back as 23:00 on the previous day.
    ''' </summary>
    <Xml.Serialization.XmlIgnore> Public Property RechtskraftdatumUtc() As DateTime
        Get
            Return __Rechtskraftdatum.ToUniversalTime()
        End Get
        Set(ByVal value As DateTime)
            __Rechtskraftdatum = Value.ToLocalTime()
            __RechtskraftdatumSpecified = True
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property BetroffenerCollection() As T_Ref_RolleCollection
        Get
            ' Lazy creation means a read leaves an empty collection in place; because an empty
            ' list produces no Betroffener elements, the output does not change.
            If __BetroffenerCollection Is Nothing Then __BetroffenerCollection = New T_Ref_RolleCollection()
            Return __BetroffenerCollection
        End Get
        Set(ByVal value As T_Ref_RolleCollection)
            __BetroffenerCollection = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property GegenstandCollection() As GegenstandCollection
        Get
            If __GegenstandCollection Is Nothing Then __GegenstandCollection = New GegenstandCollection()
            Return __GegenstandCollection
        End Get
        Set(ByVal value As GegenstandCollection)
            __GegenstandCollection = Value
        End Set
    End Property


    ''' <summary>
    ''' Uses the property rather than the field, so a new T_Rechtskraft is already marked specified
    ''' with the current date. When incoming XML lacks Rechtskraftdatum, the deserialized object
    ''' keeps that construction-time date and still writes it out.
    ''' </summary>
    Public Sub New()
        Me.Rechtskraftdatum = DateTime.Now
    End Sub

    ''' <summary>
    ''' Does nothing: the date is already specified by the constructor, and neither collection is
    ''' visited.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub
End Class
#End Region

''' <summary>
''' Same shape as WL_Allgemeine_Vertretungsregelung: xjustiz namespace, WLT_String base, default
''' version 1.0.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="WL_JVA", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> Public Class WL_JVA
    Inherits WLT_String

    <Xml.Serialization.XmlAttribute(AttributeName:="wl_version", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String
    <Xml.Serialization.XmlAttribute(AttributeName:="wl_fassung", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String
    <Xml.Serialization.XmlText(DataType:="string")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_version() As String
        Get
            Return __wl_version
        End Get

        Set(ByVal value As String)
            __wl_version = Value
        End Set

    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_fassung() As String

        Get
            Return __wl_fassung
        End Get

        Set(ByVal value As String)
            __wl_fassung = Value
        End Set

    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property Value() As String

        Get
            Return __Value
        End Get

        Set(ByVal value As String)
            ' The right-hand Value is the setter parameter, not the property, because VB names are
            ' case-insensitive and the parameter hides the property name inside the setter; the
            ' incoming string is what gets stored.
            __Value = Value
        End Set

    End Property

    Public Sub New()
        MyBase.New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class

#Region "Entscheidung"

<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="T_Entscheidung", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public Class T_Entscheidung
    ''' <summary>
    ''' IsNullable False: a Dokument_ID left as Nothing is simply omitted from the XML, and the same
    ''' holds for Bezug below.
    ''' </summary>
    <Xml.Serialization.XmlElement(ElementName:="Dokument_ID", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Dokument_ID As String
    <Xml.Serialization.XmlElement(Type:=GetType(Entscheidungsbehoerde), ElementName:="Entscheidungsbehoerde", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Entscheidungsbehoerde As Entscheidungsbehoerde
    ''' <summary>
    ''' Date-only element paired with the Specified flag below, as in T_Rechtskraft, except that
    ''' here the flag starts out False.
    ''' </summary>
    <Xml.Serialization.XmlElement(ElementName:="Entscheidungsdatum", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Entscheidungsdatum As DateTime
    <Xml.Serialization.XmlIgnoreAttribute()> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __EntscheidungsdatumSpecified As Boolean
    ''' <summary>
    ''' Each of the three collection fields is written as repeated elements without a wrapper:
    ''' Zustellung, Rechtskraft and Entscheidungstenor.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(Zustellung), ElementName:="Zustellung", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __ZustellungCollection As ZustellungCollection
    <Xml.Serialization.XmlElement(Type:=GetType(T_Rechtskraft), ElementName:="Rechtskraft", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __RechtskraftCollection As T_RechtskraftCollection
    <Xml.Serialization.XmlElement(Type:=GetType(T_Entscheidungstenor), ElementName:="Entscheidungstenor", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __EntscheidungstenorCollection As T_EntscheidungstenorCollection
    <Xml.Serialization.XmlElement(ElementName:="Bezug", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Bezug As String

    <Xml.Serialization.XmlIgnore> Public Property Dokument_ID() As String
        Get
            Return __Dokument_ID
        End Get
        Set(ByVal value As String)
            __Dokument_ID = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property Entscheidungsbehoerde() As Entscheidungsbehoerde
        Get
            ' Reading Entscheidungsbehoerde creates it, so it is serialized from then on even if
            ' nothing was filled in.
            If __Entscheidungsbehoerde Is Nothing Then __Entscheidungsbehoerde = New Entscheidungsbehoerde()
            Return __Entscheidungsbehoerde
        End Get
        Set(ByVal value As Entscheidungsbehoerde)
            __Entscheidungsbehoerde = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property Entscheidungsdatum() As DateTime
        Get
            Return __Entscheidungsdatum
        End Get
        Set(ByVal value As DateTime)
            __Entscheidungsdatum = Value
            __EntscheidungsdatumSpecified = True
        End Set
    End Property
    ''' <summary>
    ''' Same local and UTC conversion as RechtskraftdatumUtc, and setting through it also marks the
    ''' date as specified.
    ''' </summary>
    <Xml.Serialization.XmlIgnore> Public Property EntscheidungsdatumUtc() As DateTime
        Get
            Return __Entscheidungsdatum.ToUniversalTime()
        End Get
        Set(ByVal value As DateTime)
            __Entscheidungsdatum = Value.ToLocalTime()
            __EntscheidungsdatumSpecified = True
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property ZustellungCollection() As ZustellungCollection
        Get
            If __ZustellungCollection Is Nothing Then __ZustellungCollection = New ZustellungCollection()
            Return __ZustellungCollection
        End Get
        Set(ByVal value As ZustellungCollection)
            __ZustellungCollection = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property RechtskraftCollection() As T_RechtskraftCollection
        Get
            If __RechtskraftCollection Is Nothing Then __RechtskraftCollection = New T_RechtskraftCollection()
            Return __RechtskraftCollection
        End Get
        Set(ByVal value As T_RechtskraftCollection)
            __RechtskraftCollection = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property EntscheidungstenorCollection() As T_EntscheidungstenorCollection
        Get
            If __EntscheidungstenorCollection Is Nothing Then __EntscheidungstenorCollection = New T_EntscheidungstenorCollection()
            Return __EntscheidungstenorCollection
        End Get
        Set(ByVal value As T_EntscheidungstenorCollection)
            __EntscheidungstenorCollection = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property Bezug() As String
        Get
            Return __Bezug
        End Get
        Set(ByVal value As String)
            __Bezug = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigns the field directly, so __EntscheidungsdatumSpecified stays False. Entscheidungsdatum
    ''' is therefore not written until a caller sets it through Entscheidungsdatum or
    ''' EntscheidungsdatumUtc, even though the getter already returns the current time.
    ''' </summary>
    Public Sub New()
        __Entscheidungsdatum = DateTime.Now
    End Sub

    ''' <summary>
    ''' Visits only the Entscheidungsbehoerde branch, so it and its three T_Behoerde children exist
    ''' after the call. The Zustellung, Rechtskraft and Entscheidungstenor lists are not walked, so
    ''' their items are not made compliant here.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Entscheidungsbehoerde.MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Extends T_Behoerde with an Aktenzeichen element; XmlSerializer writes the inherited Gericht,
''' Behoerde and Sonstige elements before it.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="Entscheidungsbehoerde", [Namespace]:="http://www.xjustiz.de")> Public Class Entscheidungsbehoerde
    Inherits T_Behoerde

    ''' <summary>
    ''' IsNullable False with no default value, so Aktenzeichen stays out of the XML until it is
    ''' set.
    ''' </summary>
    <Xml.Serialization.XmlElement(ElementName:="Aktenzeichen", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Aktenzeichen As String

    <Xml.Serialization.XmlIgnore> Public Property Aktenzeichen() As String
        Get
            Return __Aktenzeichen
        End Get
        Set(ByVal value As String)
            __Aktenzeichen = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Hides T_Behoerde's method by signature and only forwards to it. A call through a T_Behoerde
    ''' reference runs the same code, and Aktenzeichen is not filled in either way.
    ''' </summary>
    Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class

<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="Zustellung", [Namespace]:="http://www.xjustiz.de")> Public Class Zustellung
    ''' <summary>
    ''' IsNullable False, so a Nothing recipient is omitted; the property below and
    ''' MakeSchemaCompliant both create it on demand.
    ''' </summary>
    <Xml.Serialization.XmlElement(Type:=GetType(T_Ref_Rolle), ElementName:="Zustellungsempfaenger", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Zustellungsempfaenger As T_Ref_Rolle
    <Xml.Serialization.XmlElement(ElementName:="Zustellungsdatum", IsNullable:=False, Form:=Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Zustellungsdatum As DateTime
    ''' <summary>
    ''' Controls whether Zustellungsdatum is written, under the same Specified convention as the
    ''' other dates.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __ZustellungsdatumSpecified As Boolean

    <Xml.Serialization.XmlIgnore> Public Property Zustellungsempfaenger() As T_Ref_Rolle
        Get
            If __Zustellungsempfaenger Is Nothing Then __Zustellungsempfaenger = New T_Ref_Rolle()
            Return __Zustellungsempfaenger
        End Get
        Set(ByVal value As T_Ref_Rolle)
            __Zustellungsempfaenger = Value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property Zustellungsdatum() As DateTime
        Get
            Return __Zustellungsdatum
        End Get
        Set(ByVal value As DateTime)
            __Zustellungsdatum = Value
            __ZustellungsdatumSpecified = True
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Property ZustellungsdatumUtc() As DateTime
        Get
            ' Same conversion as the other Utc properties: the stored value is treated as local
            ' unless its Kind is Utc.
            Return __Zustellungsdatum.ToUniversalTime()
        End Get
        Set(ByVal value As DateTime)
            __Zustellungsdatum = Value.ToLocalTime()
            __ZustellungsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' As in T_Entscheidung, the field is set directly, so the Zustellungsdatum element is omitted
    ''' until the date is assigned through one of the two properties.
    ''' </summary>
    Public Sub New()
        __Zustellungsdatum = DateTime.Now
    End Sub

    ''' <summary>
    ''' Creates the Zustellungsempfaenger if needed and makes it compliant; the date and its flag
    ''' are left untouched.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Zustellungsempfaenger.MakeSchemaCompliant()
    End Sub

End Class
#End Region

''' <summary>
''' xdomea-namespace type on WL_String, with the same 1.0 and 0 defaults as
''' WL_Vertraulichkeitsstufe.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="WL_Kommunikationsart", [Namespace]:="http://www.xdomea.de")> <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> Public Class WL_Kommunikationsart
    Inherits WL_String

    <Xml.Serialization.XmlAttribute(AttributeName:="wl_version", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xdomea.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String
    <Xml.Serialization.XmlAttribute(AttributeName:="wl_fassung", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xdomea.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String
    <Xml.Serialization.XmlText(DataType:="string")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_version() As String
        Get
            Return __wl_version
        End Get
        Set(ByVal value As String)
            __wl_version = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_fassung() As String
        Get
            Return __wl_fassung
        End Get
        Set(ByVal value As String)
            __wl_fassung = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property Value() As String
        Get
            Return __Value
        End Get
        Set(ByVal value As String)
            __Value = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class


''' <summary>
''' Same members and defaults as WL_Besondere_Vertretungsregelung, but without the COM registration
''' and interface.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlType(TypeName:="WL_Allgemeine_Vertretungsregelung", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> Public Class WL_Allgemeine_Vertretungsregelung
    Inherits WLT_String

    <Xml.Serialization.XmlAttribute(AttributeName:="wl_version", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_version As String
    <Xml.Serialization.XmlAttribute(AttributeName:="wl_fassung", Form:=Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __wl_fassung As String
    <Xml.Serialization.XmlText(DataType:="string")> <ComponentModel.EditorBrowsableAttribute(ComponentModel.EditorBrowsableState.Advanced)> Public __Value As String

    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_version() As String
        Get
            Return __wl_version
        End Get
        Set(ByVal value As String)
            __wl_version = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property wl_fassung() As String
        Get
            Return __wl_fassung
        End Get
        Set(ByVal value As String)
            __wl_fassung = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore> Public Overloads Property Value() As String
        Get
            Return __Value
        End Get
        Set(ByVal value As String)
            __Value = value
        End Set
    End Property

    ''' <summary>
    ''' Deserialization starts from these defaults, so attributes absent from the incoming XML keep
    ''' version 1.0 and fassung 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.wl_version = "1.0"
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>
    ''' Forwards to the base method, the same as in every other WL_ class in this file.
    ''' </summary>
    Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class
