' Typed ArrayList collections and XML-serializable classes that model an XDOMEA exchange record. A
' T_XDOMEA root holds XDOMEA_Daten, which holds lists of Dokument, Vorgang, Akte and T_Adresse
' entries, and each Dokument is split into Identifizierung, Verweis, Beschreibung, Primaerdokument
' and address parts. XmlSerializer reads and writes only the public double-underscore fields,
' while the matching properties are marked XmlIgnore and serve .NET callers and the
' underscore-prefixed COM interfaces. Getters of reference-typed members create an empty child on
' first read, so a caller can walk down and fill a tree without null checks, but any single child
' object that was read is then non-null and gets written as an element. MakeSchemaCompliant passes
' from T_XDOMEA into XDOMEA_Daten, whose version is empty, so the chain stops there.
#Region "Kommunikation"

#Region "Dokument"
''' <summary>
''' Typed wrapper over ArrayList for T_Entscheidungstenor items. The Overloads members sit beside
''' the untyped base members, which stay callable and can still store values of any type.
''' </summary>
<System.Serializable(), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_EntscheidungstenorCollection
    Inherits System.Collections.ArrayList
    ''' <summary>Hinzufügen eines Objektes vom Typ T_Entscheidungstenor</summary>
    ''' <param name="obj">Objekt vom Typ T_Entscheidungstenor</param>
    ''' <returns>Objekt vom Typ T_Entscheidungstenor</returns>
    Public Overloads Function Add(ByVal obj As T_Entscheidungstenor) As T_Entscheidungstenor
        ' The base list accepts Nothing and duplicates, so neither is rejected here, and the same
        ' reference can appear more than once.
        MyBase.Add(obj)
        ' Returning the argument lets a caller add an item and keep using it in one expression.
        Add = obj
    End Function
    ''' <summary>Hinzufügen eines Objektes vom Typ T_Entscheidungstenor</summary>
    ''' <returns>Objekt vom Typ T_Entscheidungstenor</returns>
    Public Overloads Function Add() As T_Entscheidungstenor
        ' Builds a default T_Entscheidungstenor, appends it at the end through the typed overload
        ' and returns it so the caller can fill it in place. The list holds that same reference,
        ' so later edits show up in the list.
        Add = Me.Add(New T_Entscheidungstenor)
    End Function
    ''' <summary>
    ''' Index may run from 0 to Count inclusive. Passing Count appends, and any other value outside
    ''' that range makes ArrayList throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As T_Entscheidungstenor)
        MyBase.Insert(index, obj)
    End Sub
    ''' <summary>
    ''' Removes only the first element equal to obj by Equals, which is reference equality unless
    ''' the item type overrides it. If nothing matches, the list is unchanged and no exception is
    ''' raised.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As T_Entscheidungstenor)
        MyBase.Remove(obj)
    End Sub
    ''' <summary>
    ''' Default property, so the collection can be indexed as list(i). Valid indexes are 0 to Count
    ''' minus 1.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As T_Entscheidungstenor
        Get
            ' The cast throws InvalidCastException when the slot holds an object of another type,
            ' which the untyped base members can still store. A Nothing entry comes back as
            ' Nothing.
            Return CType(MyBase.Item(index), T_Entscheidungstenor)
        End Get
        Set(ByVal Value As T_Entscheidungstenor)
            ' Replaces the element in place without changing Count. It cannot append, so an index
            ' equal to Count throws.
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
''' <summary>
''' Anlagen eines Dokuments
''' </summary>
<System.Serializable(), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
System.Runtime.InteropServices.Guid("83A1A2B2-E9F8-4d95-8CDB-1CC3EF1C387E"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.AnlagenCollection")> _
Public Class AnlagenCollection
    Inherits System.Collections.ArrayList
    Implements _AnlagenCollection
    ''' <summary>
    ''' Only Add is wired to _AnlagenCollection here; Insert, Remove and Item are reachable through
    ''' the class itself. Beschreibung writes each entry as its own Anlagen element declared as xsd
    ''' integer, yet nothing here checks that a string is numeric.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As String) As String Implements _AnlagenCollection.Add
        ' The string is stored as given, including Nothing, an empty string or a repeat of an
        ' existing entry.
        MyBase.Add(obj)
        ' Strings are immutable, so the returned value is the same text that now sits in the list.
        Return obj
    End Function
    ''' <summary>
    ''' An index of Count appends; any value below 0 or above Count throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
        MyBase.Insert(index, obj)
    End Sub
    ''' <summary>
    ''' Compares by string value, so the first entry with equal text is removed even if it is a
    ''' different string instance. Text that is not present is ignored.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As String)
        MyBase.Remove(obj)
    End Sub
    ''' <summary>
    ''' Default property, so list(i) reads and writes an entry directly.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As String
        Get
            ' Elements of another type, which the base ArrayList can still hold, make this cast
            ' fail or convert depending on what CType allows for that type.
            Return CType(MyBase.Item(index), String)
        End Get
        Set(ByVal Value As String)
            ' Overwrites an existing slot only; the count stays the same.
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
''' <summary>
''' Typed ArrayList wrapper for Sacheinlage items, built the same way as the other typed collections
''' in this file, with no COM interface attached.
''' </summary>
<System.Serializable(), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class SacheinlageCollection
    Inherits System.Collections.ArrayList
    ''' <summary>Hinzufügen eines Objektes vom Typ Sacheinlage</summary>
    ''' <param name="obj">Objekt vom Typ Sacheinlage</param>
    ''' <returns>Objekt vom Typ Sacheinlage</returns>
    Public Overloads Function Add(ByVal obj As Sacheinlage) As Sacheinlage
        ' No null or duplicate check is made; the base list stores whatever reference it receives.
        MyBase.Add(obj)
        ' The caller gets back the same reference that is now in the list.
        Add = obj
    End Function
    ''' <summary>Hinzufügen eines Objektes vom Typ Sacheinlage</summary>
    ''' <returns>Objekt vom Typ Sacheinlage</returns>
    Public Overloads Function Add() As Sacheinlage
        ' Appends a new default Sacheinlage and returns it, so the usual pattern is to call Add()
        ' and then set the fields on the result.
        Add = Me.Add(New Sacheinlage)
    End Function
    ''' <summary>
    ''' Shifts the element at index and all later ones up by one position.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Sacheinlage)
        MyBase.Insert(index, obj)
    End Sub
    ''' <summary>
    ''' Removes the first match by Equals; if none is found, nothing happens.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As Sacheinlage)
        MyBase.Remove(obj)
    End Sub
    ''' <summary>
    ''' Indexer for Sacheinlage items, valid for 0 to Count minus 1.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Sacheinlage
        Get
            ' Throws InvalidCastException if the slot holds a non-Sacheinlage value added through
            ' the base members.
            Return CType(MyBase.Item(index), Sacheinlage)
        End Get
        Set(ByVal Value As Sacheinlage)
            ' Replacing a slot drops the list's reference to the old item, but not any reference
            ' the caller still holds.
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
''' <summary>
''' String list exposed to COM through _Bezeichnung_AltCollection. Unlike the other string
''' collections here, Item is not the default property, and both Item and Count are wired to the
''' interface.
''' </summary>
<System.Serializable(), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
System.Runtime.InteropServices.Guid("20B1ADED-6F70-48a8-982A-AC4D3BA3C9F7"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Bezeichnung_AltCollection")> _
Public Class Bezeichnung_AltCollection
    Inherits System.Collections.ArrayList
    Implements _Bezeichnung_AltCollection
    ''' <summary>
    ''' Appends the string unchanged and returns it as the interface requires.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As String) As String Implements _Bezeichnung_AltCollection.Add
        ' Nothing and repeated strings are stored like any other value.
        MyBase.Add(obj)
        Return obj
    End Function
    ''' <summary>
    ''' Index must lie between 0 and Count; Count appends at the end.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
        MyBase.Insert(index, obj)
    End Sub
    ''' <summary>
    ''' Removes the first entry with equal text; missing text is ignored.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As String)
        MyBase.Remove(obj)
    End Sub
    ''' <summary>
    ''' Not declared Default, so list(i) syntax does not bind to it and callers must write Item(i).
    ''' It is the member behind the interface's Item.
    ''' </summary>
    Public Overloads Property Item(ByVal index As Integer) As String Implements _Bezeichnung_AltCollection.Item
        Get
            ' A Nothing entry is returned as Nothing; an index outside 0 to Count minus 1 throws.
            Return CType(MyBase.Item(index), String)
        End Get
        Set(ByVal Value As String)
            ' Writes through to the base slot; Count is unchanged.
            MyBase.Item(index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Hides the base Count with the same result and exists so the interface's Count has an
    ''' implementing member.
    ''' </summary>
    Public Overloads ReadOnly Property Count() As Integer Implements _Bezeichnung_AltCollection.Count
        Get
            ' Always equal to the number of stored entries, including Nothing entries.
            Return MyBase.Count
        End Get
    End Property
End Class
''' <summary>
''' Anschriftenzusatz
''' </summary>
<System.Serializable(), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class AnschriftenzusatzCollection
    Inherits System.Collections.ArrayList
    ''' <summary>
    ''' Plain string list with no COM interface; an entry is stored as given, Nothing included.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As String) As String
        MyBase.Add(obj)
        Return obj
    End Function
    ''' <summary>
    ''' Index range is 0 to Count; anything else throws from ArrayList.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As String)
        MyBase.Insert(index, obj)
    End Sub
    ''' <summary>
    ''' Matches by string equality and removes only the first occurrence.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As String)
        MyBase.Remove(obj)
    End Sub
    ''' <summary>
    ''' Default indexer over the stored strings.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As String
        Get
            ' Index outside 0 to Count minus 1 throws ArgumentOutOfRangeException from the base
            ' list.
            Return CType(MyBase.Item(index), String)
        End Get
        Set(ByVal Value As String)
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
''' <summary>
''' Zustellung des Dokuments
''' </summary>
<System.Serializable(), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class ZustellungCollection
    Inherits System.Collections.ArrayList
    ''' <summary>Hinzufügen eines Objektes vom Typ Zustellung</summary>
    ''' <param name="obj">Objekt vom Typ Zustellung</param>
    ''' <returns>Objekt vom Typ Zustellung</returns>
    Public Overloads Function Add(ByVal obj As Zustellung) As Zustellung
        ' The Zustellung reference is stored unchanged; Nothing is accepted.
        MyBase.Add(obj)
        ' Hands back the stored reference so the caller can keep editing it.
        Add = obj
    End Function
    ''' <summary>Hinzufügen eines Objektes vom Typ Zustellung</summary>
    ''' <returns>Objekt vom Typ Zustellung</returns>
    Public Overloads Function Add() As Zustellung
        ' Creates an empty Zustellung at the end of the list and returns it for filling.
        Add = Me.Add(New Zustellung)
    End Function
    ''' <summary>
    ''' Inserting at Count is the same as appending; other out-of-range indexes throw.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Zustellung)
        MyBase.Insert(index, obj)
    End Sub
    ''' <summary>
    ''' Removal by Equals; an item that is not in the list leaves it unchanged.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As Zustellung)
        MyBase.Remove(obj)
    End Sub
    ''' <summary>
    ''' Default indexer typed as Zustellung.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Zustellung
        Get
            ' Fails with InvalidCastException when an untyped base call has stored a different
            ' type in the slot.
            Return CType(MyBase.Item(index), Zustellung)
        End Get
        Set(ByVal Value As Zustellung)
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
#End Region

#Region "XDOMEA"
''' <summary>Repräsentation eines einfachen Strings, mit Attributen für die Werteliste bzw. das Auszeichnungsregime.</summary>
<System.Serializable(), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WLT_StringCollection
    Inherits System.Collections.ArrayList
    ''' <summary>Hinzufügen eines Objektes vom Typ WLT_String</summary>
    ''' <param name="obj">Objekt vom Typ WLT_String</param>
    ''' <returns>Objekt vom Typ WLT_String</returns>
    Public Overloads Function Add(ByVal obj As WLT_String) As WLT_String
        ' Appends without validation; the list may hold Nothing and duplicates.
        MyBase.Add(obj)
        ' Returns the stored reference, not a copy.
        Add = obj
    End Function

    ''' <summary>Hinzufügen eines Objektes vom Typ WLT_String</summary>
    ''' <returns>Objekt vom Typ WLT_String</returns>
    Public Overloads Function Add() As WLT_String
        ' Appends a new default WLT_String and returns it so its value and attributes can be set
        ' afterwards.
        Add = Me.Add(New WLT_String)
    End Function


    ''' <summary>
    ''' Later elements move up one index after the insert.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As WLT_String)
        MyBase.Insert(index, obj)
    End Sub

    ''' <summary>
    ''' Only the first equal element is removed; nothing happens if there is no match.
    ''' </summary>
    Public Overloads Sub Remove(ByVal obj As WLT_String)
        MyBase.Remove(obj)
    End Sub

    ''' <summary>
    ''' Default indexer for WLT_String items, 0 to Count minus 1.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As WLT_String
        Get
            ' Throws InvalidCastException for an element of another type stored through the base
            ' members.
            Return CType(MyBase.Item(index), WLT_String)
        End Get
        Set(ByVal Value As WLT_String)
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
''' <summary>
''' Geschlecht (nach XDOMEA 1.5: "nach XTA 2.3 Typ\xta:CodeListString") (nur für Natürliche Personen)
''' </summary>
''' <remarks>
''' Generiert von wsdlgen/schemagen Version 1.0.2.2,
''' ursprüngliches Schema: xdomea_xjustizfake_1.0.xsd
''' </remarks>
<System.Serializable(), _
 System.Xml.Serialization.XmlType(TypeName:="WL_Geschlecht", Namespace:="http://www.xjustiz.de"), _
 System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Geschlecht
    Inherits Global.galvolin.tvp.WLT_String
    ''' <summary>Name der Werteliste, die dem XML-Attribut wl_version zugeordnet ist.</summary>
    <System.Xml.Serialization.XmlAttribute(AttributeName:="wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_version As String

    ''' <summary>Name der Fassung, die dem XML-Attribut wl_fassung zugeordnet ist.</summary>
    <System.Xml.Serialization.XmlAttribute(AttributeName:="wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_fassung As String

    ''' <summary>Eigentlicher Inhalt des Elements (wird vom XML-Schema als String erwartet)</summary>
    <System.Xml.Serialization.XmlText(DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Value As String

    ''' <summary>Name der Werteliste, die dem XML-Attribut wl_version zugeordnet ist.</summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_version() As String
        Get
            ' Property and field share one storage slot. XmlSerializer sees only the field because
            ' the property is XmlIgnore, so the value is written once.
            Return Me.__wl_version
        End Get
        Set(ByVal Value As String)
            ' Assigning Nothing leaves the field empty, and XmlSerializer then writes no
            ' wl_version attribute.
            Me.__wl_version = Value
        End Set
    End Property

    ''' <summary>Name der Fassung, die dem XML-Attribut wl_fassung zugeordnet ist.</summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property wl_fassung() As String
        Get
            ' Reads the same field that is serialized as the wl_fassung attribute.
            Return Me.__wl_fassung
        End Get
        Set(ByVal Value As String)
            ' Nothing here clears the value, and no wl_fassung attribute is written for it.
            Me.__wl_fassung = Value
        End Set
    End Property

    ''' <summary>Eigentlicher Inhalt des Elements (wird vom XML-Schema als String erwartet)</summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Value() As String
        Get
            ' Returns the element's text content, which the field writes through XmlText.
            Return Me.__Value
        End Get
        Set(ByVal Value As String)
            ' Replaces the text content of the element; Nothing yields an element with no text.
            Me.__Value = Value
        End Set
    End Property

    ''' <summary>Konstruktor</summary>
    Public Sub New()
        ' The base WLT_String constructor runs before the defaults below are assigned.
        MyBase.New()
        ' Every new instance carries these two attribute defaults unless a caller overwrites them.
        ' XmlSerializer also runs this constructor before reading, so an input element without
        ' these attributes keeps the defaults.
        Me.wl_version = "1.1"
        ' The default is set through the property and lands in the serialized field.
        Me.wl_fassung = "0"
    End Sub

    ''' <summary>Dummy zur Erfüllung des PIA-Vertrags. Hat aus technischen Gründen eine andere Signatur als vorgesehen und wird erst benötigt, wenn Verschachtelung ein Problem wird.</summary>
    ''' <remarks>Aufgrund des gewählten Datenmodells (z.T. komplex verschachtelte Nutzerdaten) ist die Methode selbst nicht anwendbar.</remarks>
    Public Shadows Sub MakeSchemaCompliant()
        ' Shadows hides rather than overrides, so a call through a WLT_String reference runs the
        ' base version directly. Here both paths end in the base method anyway.
        MyBase.MakeSchemaCompliant()
    End Sub

End Class
#End Region

#Region "T_XDOMEA"
''' <summary>
''' Grobklassifikation des Austauschdatensatzes in Nachrichteninhaltsdaten.
''' </summary>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("DF4A62A4-C208-42f7-857A-B4D091240735"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_XDOMEA"), _
System.Xml.Serialization.XmlType(TypeName:="T_XDOMEA", Namespace:="http://www.xdomea.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_XDOMEA
    Implements Global.galvolin.tvp._T_XDOMEA
    ''' <summary>
    ''' Serialized as an unqualified XDOMEA_Version attribute on the root element; the constructor
    ''' supplies its default.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute(AttributeName:="XDOMEA_Version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __XDOMEA_Version As String

    ''' <summary>
    ''' IsNullable False means a Nothing field is left out of the output instead of being written as
    ''' an xsi:nil element.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.XDOMEA_Daten), ElementName:="XDOMEA_Daten", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __XDOMEA_Daten As Global.galvolin.tvp.XDOMEA_Daten

    ''' <summary>
    ''' Code and COM callers use this property; XmlSerializer skips it because of XmlIgnore and
    ''' reads the field instead.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property XDOMEA_Version() As String Implements Global.galvolin.tvp._T_XDOMEA.XDOMEA_Version
        Get
            ' Returns the default from the constructor until a caller or deserialization replaces
            ' it.
            Return Me.__XDOMEA_Version
        End Get
        Set(ByVal Value As String)
            ' Stores into the field that XmlSerializer writes as the attribute.
            Me.__XDOMEA_Version = Value
        End Set
    End Property

    ''' <summary>
    ''' Accessor for the single XDOMEA_Daten child, also exposed through _T_XDOMEA.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property XDOMEA_Daten() As Global.galvolin.tvp.XDOMEA_Daten Implements Global.galvolin.tvp._T_XDOMEA.XDOMEA_Daten
        Get
            ' Lazy creation: reading the property always yields an object, which then stays in the
            ' field and is serialized as an XDOMEA_Daten element even if nothing was filled in.
            If __XDOMEA_Daten Is Nothing Then
                __XDOMEA_Daten = New Global.galvolin.tvp.XDOMEA_Daten()
            End If
            ' Returns the same instance on every read, so changes made through it persist in the
            ' record.
            Return __XDOMEA_Daten
        End Get
        Set(ByVal Value As Global.galvolin.tvp.XDOMEA_Daten)
            ' Setting Nothing clears the child; the next read recreates an empty one.
            __XDOMEA_Daten = Value
        End Set
    End Property

    ''' <summary>
    ''' Parameterless constructor, which XmlSerializer requires in order to create the root while
    ''' reading.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Default version written unless a caller or the input sets another one.
        Me.XDOMEA_Version = "1.0"
    End Sub

    ''' <summary>
    ''' Dummy zur Erfüllung des PIA-Vertrags. Hat aus technischen Gründen eine andere Signatur als vorgesehen und wird erst benötigt, wenn Verschachtelung ein Problem wird.
    ''' </summary>
    ''' <remarks>
    ''' Generiert von wsdlgen/schemagen Version 1.0.2.2,
    ''' ursprüngliches Schema: xdomea_xjustizfake_1.0.xsd
    ''' </remarks>
    Public Shadows Sub MakeSchemaCompliant()
        ' Reading XDOMEA_Daten here creates it if it is missing, so after this call the root
        ' always has a child. That child's own MakeSchemaCompliant is empty.
        Me.XDOMEA_Daten.MakeSchemaCompliant()
    End Sub
End Class

''' <summary>
''' Kapselt den eigentlichen Nachrichteninhalt und übergibt auf diesem Weg zusätzlich eine Grobklassifikation des Austauschdatensatzes in Nachrichteninhaltsdaten.
''' </summary>
''' <remarks>
''' Generiert von wsdlgen/schemagen Version 1.0.2.2,
''' ursprüngliches Schema: xdomea_xjustizfake_1.0.xsd
''' </remarks>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("4768ED14-EEE7-45ab-A8CB-70436F375736"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.XDOMEA_Daten"), _
System.Xml.Serialization.XmlType(TypeName:="XDOMEA_Daten", Namespace:="http://www.xdomea.de")> _
Public Class XDOMEA_Daten
    Implements Global.galvolin.tvp._XDOMEA_Daten

    ''' <summary>Bildet die Klasse der Elemente des Dokuments ab.</summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Dokument), ElementName:="Dokument", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __DokumentCollection As Global.galvolin.tvp.DokumentCollection

    ''' <summary>
    ''' XmlElement on a collection field writes one Vorgang element per item directly under
    ''' XDOMEA_Daten, with no wrapper element. Type tells the serializer which class to create for
    ''' each item it reads.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Vorgang), ElementName:="Vorgang", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __VorgangCollection As Global.galvolin.tvp.VorgangCollection

    ''' <summary>
    ''' Akte entries are written and read the same way, one unwrapped element each.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Akte), ElementName:="Akte", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __AkteCollection As Global.galvolin.tvp.AkteCollection

    ''' <summary>
    ''' Each T_Adresse item becomes its own Adresse element; the element name differs from the type
    ''' name.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(T_Adresse), ElementName:="Adresse", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __AdresseCollection As Global.galvolin.tvp.T_AdresseCollection

    '''<summary>Bildet die Klasse der Elemente des Dokuments ab.</summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property DokumentCollection() As Global.galvolin.tvp.DokumentCollection Implements Global.galvolin.tvp._XDOMEA_Daten.DokumentCollection
        Get
            ' Created on first read so callers can call Add on the result directly.
            If __DokumentCollection Is Nothing Then
                __DokumentCollection = New Global.galvolin.tvp.DokumentCollection()
            End If
            ' Repeated reads return the same list instance.
            Return Me.__DokumentCollection
        End Get
        Set(ByVal Value As Global.galvolin.tvp.DokumentCollection)
            ' Replaces the whole list. The caller's instance is held by reference, so later
            ' changes to it affect this record.
            __DokumentCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern as DokumentCollection, for Vorgang entries.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property VorgangCollection() As Global.galvolin.tvp.VorgangCollection Implements Global.galvolin.tvp._XDOMEA_Daten.VorgangCollection
        Get
            ' A missing list is replaced by an empty one rather than returned as Nothing.
            If __VorgangCollection Is Nothing Then
                __VorgangCollection = New Global.galvolin.tvp.VorgangCollection()
            End If
            Return Me.__VorgangCollection
        End Get
        Set(ByVal Value As Global.galvolin.tvp.VorgangCollection)
            ' Assigning Nothing empties the slot until the next read creates a new list.
            __VorgangCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazy accessor for the Akte list.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property AkteCollection() As Global.galvolin.tvp.AkteCollection Implements Global.galvolin.tvp._XDOMEA_Daten.AkteCollection
        Get
            ' Ensures a non-null list before it is returned.
            If __AkteCollection Is Nothing Then
                __AkteCollection = New Global.galvolin.tvp.AkteCollection()
            End If
            Return Me.__AkteCollection
        End Get
        Set(ByVal Value As Global.galvolin.tvp.AkteCollection)
            __AkteCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazy accessor for the address list, named Adresse in the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property AdresseCollection() As Global.galvolin.tvp.T_AdresseCollection Implements Global.galvolin.tvp._XDOMEA_Daten.AdresseCollection
        Get
            ' First read creates an empty T_AdresseCollection.
            If __AdresseCollection Is Nothing Then
                __AdresseCollection = New Global.galvolin.tvp.T_AdresseCollection()
            End If
            Return Me.__AdresseCollection
        End Get
        Set(ByVal Value As Global.galvolin.tvp.T_AdresseCollection)
            ' The assigned list is shared, not copied.
            __AdresseCollection = Value
        End Set
    End Property

    ''' <summary>Default Konstruktor</summary>
    Public Sub New()
        ' Leaves every collection Nothing until first use.
        MyBase.New()
    End Sub

    ''' <summary>Dummy zur Erfüllung des PIA-Vertrags. Hat aus technischen Gründen eine andere Signatur als vorgesehen und wird erst benötigt, wenn Verschachtelung ein Problem wird.</summary>
    Public Shadows Sub MakeSchemaCompliant()
    End Sub
End Class
#End Region

#Region "Dokument"
''' <summary>
''' Die formale Gestalt des Objektes Dokument wird in drei Schichten aufgeteilt. Dies sind Primärdokument, Beschreibung und Identifizierung.
''' </summary>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("43EB5B10-8385-4790-BB56-E2F6AC3DB62B"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Dokument"), _
System.Xml.Serialization.XmlType(TypeName:="Dokument", Namespace:="http://www.xdomea.de")> _
Public Class Dokument
    Implements Global.galvolin.tvp._Dokument
    ''' <summary>
    ''' Single Identifizierung child, omitted from the output while the field is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Identifizierung), ElementName:="Identifizierung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Identifizierung As Global.galvolin.tvp.Identifizierung

    ''' <summary>
    ''' One Verweis element per T_Verweis item, written without a wrapper element.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.T_Verweis), ElementName:="Verweis", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __VerweisCollection As Global.galvolin.tvp.T_VerweisCollection

    ''' <summary>
    ''' Single Beschreibung child; IsNullable False keeps a Nothing value out of the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Beschreibung), ElementName:="Beschreibung", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Beschreibung As Global.galvolin.tvp.Beschreibung

    ''' <summary>
    ''' One Primaerdokument element per item in the collection.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.Primaerdokument), ElementName:="Primaerdokument", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __PrimaerdokumentCollection As Global.galvolin.tvp.PrimaerdokumentCollection

    ''' <summary>
    ''' Single Adress_Informationen child element.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.T_Adress_Informationen), ElementName:="Adress_Informationen", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Adress_Informationen As Global.galvolin.tvp.T_Adress_Informationen

    ''' <summary>
    ''' Accessor for the identification part, also reachable through _Dokument.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Identifizierung() As Global.galvolin.tvp.Identifizierung Implements Global.galvolin.tvp._Dokument.Identifizierung
        Get
            ' Reading creates a default Identifizierung, which is then serialized even if none of
            ' its values were set.
            If __Identifizierung Is Nothing Then
                __Identifizierung = New Global.galvolin.tvp.Identifizierung()
            End If
            Return Me.__Identifizierung
        End Get
        Set(ByVal Value As Global.galvolin.tvp.Identifizierung)
            __Identifizierung = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazy accessor for the Verweis list.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property VerweisCollection() As Global.galvolin.tvp.T_VerweisCollection Implements Global.galvolin.tvp._Dokument.VerweisCollection
        Get
            ' A missing list is created empty so Add can be called right away.
            If __VerweisCollection Is Nothing Then
                __VerweisCollection = New Global.galvolin.tvp.T_VerweisCollection()
            End If
            Return Me.__VerweisCollection
        End Get
        Set(ByVal Value As Global.galvolin.tvp.T_VerweisCollection)
            __VerweisCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazy accessor for the Beschreibung part.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Beschreibung() As Global.galvolin.tvp.Beschreibung Implements Global.galvolin.tvp._Dokument.Beschreibung
        Get
            ' A new Beschreibung already carries the current time in its date fields, but those
            ' dates are not written until their Specified flags are set.
            If __Beschreibung Is Nothing Then
                __Beschreibung = New Global.galvolin.tvp.Beschreibung()
            End If
            Return Me.__Beschreibung
        End Get
        Set(ByVal Value As Global.galvolin.tvp.Beschreibung)
            __Beschreibung = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazy accessor for the Primaerdokument list.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property PrimaerdokumentCollection() As Global.galvolin.tvp.PrimaerdokumentCollection Implements Global.galvolin.tvp._Dokument.PrimaerdokumentCollection
        Get
            ' Creates the list on first read.
            If __PrimaerdokumentCollection Is Nothing Then
                __PrimaerdokumentCollection = New Global.galvolin.tvp.PrimaerdokumentCollection()
            End If
            Return Me.__PrimaerdokumentCollection
        End Get
        Set(ByVal Value As Global.galvolin.tvp.PrimaerdokumentCollection)
            __PrimaerdokumentCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' Lazy accessor for the address information part.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Adress_Informationen() As Global.galvolin.tvp.T_Adress_Informationen Implements Global.galvolin.tvp._Dokument.Adress_Informationen
        Get
            ' Creates an empty T_Adress_Informationen when none is set yet.
            If __Adress_Informationen Is Nothing Then
                __Adress_Informationen = New Global.galvolin.tvp.T_Adress_Informationen()
            End If
            Return Me.__Adress_Informationen
        End Get
        Set(ByVal Value As Global.galvolin.tvp.T_Adress_Informationen)
            __Adress_Informationen = Value
        End Set
    End Property

    ''' <summary>
    ''' All parts stay Nothing until their accessors are first read.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Empty, so calling it on a Dokument changes nothing and does not reach the children.
    ''' </summary>
    Public Shadows Sub MakeSchemaCompliant()
    End Sub
End Class
#End Region

#Region "Identifizierung"
''' <summary>
''' Qualifizierbare Identifizierung eines Dokuments in einem universalen Format.
''' </summary>
''' <remarks>
''' Generiert von wsdlgen/schemagen Version 1.0.2.2,
''' ursprüngliches Schema: xdomea_xjustizfake_1.0.xsd
''' </remarks>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("78A3FBE9-BAC5-478b-B39F-22240828A58C"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Identifizierung"), _
System.Xml.Serialization.XmlType(TypeName:="Identifizierung", Namespace:="http://www.xdomea.de")> _
Public Class Identifizierung
    Inherits Global.galvolin.tvp.T_Identifizierung
    Implements _Identifizierung

    ''' <summary>
    ''' Referenzart is written as a WL_String element; a Nothing field is left out.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.WL_String), ElementName:="Referenzart", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Referenzart As Global.galvolin.tvp.WL_String

    ''' <summary>
    ''' A plain string element; when the field is Nothing, no Versionsnummer element is written.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Versionsnummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Versionsnummer As String

    ''' <summary>
    ''' The schema type is integer but the value is held as a string. XmlSerializer maps xsd integer
    ''' to string, so the text is written as given with no range or numeric check here.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Anlagennummer", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="integer", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Anlagennummer As String

    ''' <summary>
    ''' Returns this same instance typed as its base T_Identifizierung. No copy is made, so changes
    ''' through the result show up here.
    ''' </summary>
    Public Function get_T_Identifizierung() As T_Identifizierung
        Return Me
    End Function

    ''' <summary>
    ''' Accessor for Referenzart, backing the _Identifizierung interface member.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Referenzart() As Global.galvolin.tvp.WL_String Implements _Identifizierung.Referenzart
        Get
            ' Reading creates an empty WL_String, which is then written as an element.
            If __Referenzart Is Nothing Then
                __Referenzart = New Global.galvolin.tvp.WL_String()
            End If
            Return Me.__Referenzart
        End Get
        Set(ByVal Value As Global.galvolin.tvp.WL_String)
            __Referenzart = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through to the serialized field.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Versionsnummer() As String Implements _Identifizierung.Versionsnummer
        Get
            ' Returns Nothing until a value is set or read from XML.
            Return Me.__Versionsnummer
        End Get
        Set(ByVal Value As String)
            Me.__Versionsnummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the integer-typed element as text.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Anlagennummer() As String Implements _Identifizierung.Anlagennummer
        Get
            ' The value is returned exactly as stored; it is not parsed.
            Return Me.__Anlagennummer
        End Get
        Set(ByVal Value As String)
            Me.__Anlagennummer = Value
        End Set
    End Property

    ''' <summary>
    ''' The base T_Identifizierung constructor runs; this class adds no defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Dummy zur Erfüllung des PIA-Vertrags. Hat aus technischen Gründen eine andere Signatur als vorgesehen und wird erst benötigt, wenn Verschachtelung ein Problem wird.
    ''' </summary>
    ''' <remarks>
    ''' Generiert von wsdlgen/schemagen Version 1.0.2.2,
    ''' ursprüngliches Schema: xdomea_xjustizfake_1.0.xsd
    ''' </remarks>
    Public Shadows Sub MakeSchemaCompliant()
        ' Delegates to the base T_Identifizierung version.
        MyBase.MakeSchemaCompliant()
    End Sub

End Class
#End Region

#Region "Beschreibung"
''' <summary>
''' Umfasst die Daten zu Eigenschaften von Dokumenten.
''' </summary>
''' <remarks>
''' Generiert von wsdlgen/schemagen Version 1.0.2.2,
''' ursprüngliches Schema: xdomea_xjustizfake_1.0.xsd
''' </remarks>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("2491AA06-ACF8-4a92-BB2D-4A02FF832441"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Beschreibung"), _
System.Xml.Serialization.XmlType(TypeName:="Beschreibung", Namespace:="http://www.xdomea.de")> _
Public Class Beschreibung
    Implements Global.galvolin.tvp._Beschreibung

    ''' <summary>
    ''' Dokumenttyp is written as a WL_String element when the field is set.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.WL_String), ElementName:="Dokumenttyp", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Dokumenttyp As Global.galvolin.tvp.WL_String

    ''' <summary>
    ''' DataType date writes only the calendar day, so the time of day is dropped on output and
    ''' reads back as midnight. XmlSerializer writes this element only while
    ''' __PosteingangsdatumSpecified is True, because that field name is this field's name plus
    ''' Specified; renaming either one breaks the pairing.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Posteingangsdatum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Posteingangsdatum As Date

    ''' <summary>Spezialbehandlung für optionale Values vom Typ Datum</summary>
    ''' <remarks>siehe Posteingangsdatum</remarks>
    <System.Xml.Serialization.XmlIgnore(), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __PosteingangsdatumSpecified As Boolean

    ''' <summary>
    ''' Paired with __PostausgangsdatumSpecified by the same naming rule, and written as a date
    ''' without its time part.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Postausgangsdatum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Postausgangsdatum As Date

    ''' <summary>Spezialbehandlung für optionale Values vom Typ Datum</summary>
    ''' <remarks>siehe Postausgangsdatum</remarks>
    <System.Xml.Serialization.XmlIgnore(), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __PostausgangsdatumSpecified As Boolean

    ''' <summary>
    ''' Paired with __DokumentdatumSpecified; when XmlSerializer reads the element, it also sets
    ''' that flag to True.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Dokumentdatum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Dokumentdatum As Date

    ''' <summary>Spezialbehandlung für optionale Values vom Typ Datum</summary>
    ''' <remarks>siehe Dokumentdatum</remarks>
    <System.Xml.Serialization.XmlIgnore(), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __DokumentdatumSpecified As Boolean

    ''' <summary>
    ''' Free-text string elements; each one is written only when its field is not Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Betreff", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Betreff As String

    <System.Xml.Serialization.XmlElement(ElementName:="Hier", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Hier As String

    <System.Xml.Serialization.XmlElement(ElementName:="Bezug", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Bezug As String

    ''' <summary>
    ''' Each string in the list becomes a separate Anlagen element declared as xsd integer.
    ''' GetType(String) names the item type, so reading fills the list with strings.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(String), ElementName:="Anlagen", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="integer", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __AnlagenCollection As Global.galvolin.tvp.AnlagenCollection

    ''' <summary>
    ''' Written only when the field holds a string.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Geschaeftszeichen", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geschaeftszeichen As String

    <System.Xml.Serialization.XmlElement(ElementName:="Fremdes_Geschaeftszeichen", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Fremdes_Geschaeftszeichen As String

    ''' <summary>
    ''' Medium is a WL_String element, omitted while the field is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.WL_String), ElementName:="Medium", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Medium As Global.galvolin.tvp.WL_String

    ''' <summary>
    ''' Vertraulichkeitsstufe is also a WL_String, created lazily by its property.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Type:=GetType(Global.galvolin.tvp.WL_String), ElementName:="Vertraulichkeitsstufe", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.xdomea.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Vertraulichkeitsstufe As Global.galvolin.tvp.WL_String

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Dokumenttyp() As Global.galvolin.tvp.WL_String Implements Global.galvolin.tvp._Beschreibung.Dokumenttyp
        Get
            ' Reading creates an empty WL_String, which is then serialized.
            If __Dokumenttyp Is Nothing Then
                __Dokumenttyp = New Global.galvolin.tvp.WL_String()
            End If
            Return Me.__Dokumenttyp
        End Get
        Set(ByVal Value As Global.galvolin.tvp.WL_String)
            __Dokumenttyp = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Posteingangsdatum() As Date Implements Global.galvolin.tvp._Beschreibung.Posteingangsdatum
        Get
            ' Returns the stored value regardless of the Specified flag, so before any assignment
            ' it returns the time the object was constructed.
            Return Me.__Posteingangsdatum
        End Get
        Set(ByVal Value As Date)
            ' Going through the setter is what marks the date for output. A date assigned straight
            ' to the field stays unwritten unless the flag is set too.
            Me.__Posteingangsdatum = Value
            ' Once set, there is no property that clears the flag; only the field can turn it off
            ' again.
            Me.__PosteingangsdatumSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property PosteingangsdatumUtc() As Date
        Get
            ' Converts according to the value's Kind: a Local value, such as the constructor's
            ' DateTime.Now, is shifted to UTC, and an Unspecified value is also treated as local.
            Return Me.__Posteingangsdatum.ToUniversalTime()
        End Get
        Set(ByVal Value As Date)
            ' A value of Kind Utc at 23:30 on a machine at UTC+2 is stored as 01:30 local on the
            ' following day, so the written date moves forward by one day. A Local value is kept
            ' as it is, and an Unspecified one is treated as UTC.
            Me.__Posteingangsdatum = Value.ToLocalTime()
            ' The UTC setter marks the date for output just like the plain setter.
            Me.__PosteingangsdatumSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Postausgangsdatum() As Date Implements Global.galvolin.tvp._Beschreibung.Postausgangsdatum
        Get
            ' Raw stored value; the Specified flag is not consulted.
            Return Me.__Postausgangsdatum
        End Get
        Set(ByVal Value As Date)
            ' Storing the value also enables its serialization.
            Me.__Postausgangsdatum = Value
            Me.__PostausgangsdatumSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property PostausgangsdatumUtc() As Date
        Get
            ' Conversion to UTC follows the same Kind rules as PosteingangsdatumUtc.
            Return Me.__Postausgangsdatum.ToUniversalTime()
        End Get
        Set(ByVal Value As Date)
            ' Converted to local time before storing, so the written day can differ from the UTC
            ' day near midnight.
            Me.__Postausgangsdatum = Value.ToLocalTime()
            Me.__PostausgangsdatumSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Dokumentdatum() As Date Implements Global.galvolin.tvp._Beschreibung.Dokumentdatum
        Get
            ' Returns the stored date even while it is not marked for output.
            Return Me.__Dokumentdatum
        End Get
        Set(ByVal Value As Date)
            ' Assigning here is the normal way to make Dokumentdatum appear in the XML.
            Me.__Dokumentdatum = Value
            Me.__DokumentdatumSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property DokumentdatumUtc() As Date
        Get
            ' Same UTC view as the other two dates.
            Return Me.__Dokumentdatum.ToUniversalTime()
        End Get
        Set(ByVal Value As Date)
            ' Stored in local time and marked as specified.
            Me.__Dokumentdatum = Value.ToLocalTime()
            Me.__DokumentdatumSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Betreff() As String Implements Global.galvolin.tvp._Beschreibung.Betreff
        Get
            ' Plain pass-through; a Nothing value omits the Betreff element.
            Return Me.__Betreff
        End Get
        Set(ByVal Value As String)
            Me.__Betreff = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Hier() As String Implements Global.galvolin.tvp._Beschreibung.Hier
        Get
            ' Returns the stored Hier text or Nothing.
            Return Me.__Hier
        End Get
        Set(ByVal Value As String)
            Me.__Hier = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Bezug() As String Implements Global.galvolin.tvp._Beschreibung.Bezug
        Get
            ' Returns the stored Bezug text or Nothing.
            Return Me.__Bezug
        End Get
        Set(ByVal Value As String)
            Me.__Bezug = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property AnlagenCollection() As Global.galvolin.tvp.AnlagenCollection Implements Global.galvolin.tvp._Beschreibung.AnlagenCollection
        Get
            ' Reading creates an empty AnlagenCollection so strings can be added at once.
            If __AnlagenCollection Is Nothing Then
                __AnlagenCollection = New Global.galvolin.tvp.AnlagenCollection()
            End If
            ' The same list instance is returned on every read.
            Return Me.__AnlagenCollection
        End Get
        Set(ByVal Value As Global.galvolin.tvp.AnlagenCollection)
            __AnlagenCollection = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Geschaeftszeichen() As String Implements Global.galvolin.tvp._Beschreibung.Geschaeftszeichen
        Get
            ' Pass-through for the serialized Geschaeftszeichen field.
            Return Me.__Geschaeftszeichen
        End Get
        Set(ByVal Value As String)
            Me.__Geschaeftszeichen = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Fremdes_Geschaeftszeichen() As String Implements Global.galvolin.tvp._Beschreibung.Fremdes_Geschaeftszeichen
        Get
            ' Pass-through for Fremdes_Geschaeftszeichen.
            Return Me.__Fremdes_Geschaeftszeichen
        End Get
        Set(ByVal Value As String)
            Me.__Fremdes_Geschaeftszeichen = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Medium() As Global.galvolin.tvp.WL_String Implements Global.galvolin.tvp._Beschreibung.Medium
        Get
            ' Reading Medium creates an empty WL_String, which will then be written.
            If __Medium Is Nothing Then
                __Medium = New Global.galvolin.tvp.WL_String()
            End If
            Return Me.__Medium
        End Get
        Set(ByVal Value As Global.galvolin.tvp.WL_String)
            __Medium = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Vertraulichkeitsstufe() As Global.galvolin.tvp.WL_String Implements Global.galvolin.tvp._Beschreibung.Vertraulichkeitsstufe
        Get
            ' Same lazy creation for Vertraulichkeitsstufe.
            If __Vertraulichkeitsstufe Is Nothing Then
                __Vertraulichkeitsstufe = New Global.galvolin.tvp.WL_String()
            End If
            Return Me.__Vertraulichkeitsstufe
        End Get
        Set(ByVal Value As Global.galvolin.tvp.WL_String)
            __Vertraulichkeitsstufe = Value
        End Set
    End Property

    ''' <summary>
    ''' Parameterless constructor, also used by XmlSerializer before it reads the fields.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Seeds all three dates with the current local time but leaves every Specified flag False,
        ' so none of them is serialized until a setter runs or deserialization finds the element.
        __Posteingangsdatum = DateTime.Now
        __Postausgangsdatum = DateTime.Now
        __Dokumentdatum = DateTime.Now
    End Sub

    ''' <summary>
    ''' Empty, so calling it has no effect on this object or its children.
    ''' </summary>
    Public Shadows Sub MakeSchemaCompliant()
    End Sub
End Class
#End Region

#End Region
