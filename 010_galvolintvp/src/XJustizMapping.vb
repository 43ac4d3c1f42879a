' Models a natural person and its nested details (full name, birth, death, birth and death place,
' address, information block, country value list) as XML-serializable classes in the XML namespace
' their attributes declare. Each class pairs a public, attribute-decorated backing field with an
' XmlIgnore property. XmlSerializer reads and writes the field, while callers use the property.
' Most object-valued getters create an empty instance on first read, so a read alone can make that
' element appear in the output. MakeSchemaCompliant forms a chain: the person puts a placeholder
' into its required collections and calls the same method on names, addresses, sex and marital
' status, and the place classes pass it on to their country value. Date fields pair with a
' Specified flag that their setters raise.
Imports ra.business.starttextverarbeitung.handsystem.Exports.XJus.V_3_2_1.XJustiz.XJ_0302

#Region "V 3.2"

''' <summary>
''' Root class for a person. ClassInterfaceType.None means COM generates no class interface, so COM
''' clients reach the object only through _T_Natuerliche_Person, which every public property here
''' implements. XmlType fixes the XML type name and namespace regardless of the .NET class name.
''' </summary>
<System.Serializable(), _
System.Runtime.InteropServices.Guid("7C1EEF89-BF35-46bd-AC84-C35D02434D7F"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.T_Natuerliche_Person"), _
System.Xml.Serialization.XmlType(TypeName:="T_Natuerliche_Person", [Namespace]:="http://www.xjustiz.de"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class T_Natuerliche_Person
    Implements _T_Natuerliche_Person


    ''' <summary>
    ''' XML-Tag: &lt;Voller_Name&gt;
    ''' enthält die einzelnen Elemente des Namens in voneinander getrennten Popertys
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(galvolin.tvp.Voller_Name), ElementName:="Voller_Name", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Voller_NameCollection As Voller_NameCollection
    ''' <summary>
    ''' The serializer works on the backing field above. Because the XmlElement attribute names the
    ''' item type rather than an array, each entry is written as its own Voller_Name element with no
    ''' wrapping element. An empty or Nothing collection writes nothing at all.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Voller_NameCollection As Voller_NameCollection Implements _T_Natuerliche_Person.Voller_NameCollection
        Get
            ' Creating the collection on first read lets callers and MakeSchemaCompliant call
            ' Count or Add without checking for Nothing.
            If (Me.__Voller_NameCollection Is Nothing) Then
                Me.__Voller_NameCollection = New Voller_NameCollection()
            End If
            Return Me.__Voller_NameCollection
        End Get
        Set(value As Voller_NameCollection)
            ' The setter accepts Nothing. The next read then replaces it with a fresh empty
            ' collection, so this getter never hands out Nothing.
            Me.__Voller_NameCollection = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Weiterer_Name&gt;
    ''' Die Namen in vereinfachter Form
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(String), ElementName:="Weiterer_Name", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Weiterer_NameCollection As Weiterer_NameCollection
    ''' <summary>
    ''' Entries are plain strings, and each one becomes a separate Weiterer_Name element. The lazy
    ''' getter follows the same rule as the name collection above.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Weiterer_NameCollection As Weiterer_NameCollection Implements _T_Natuerliche_Person.Weiterer_NameCollection
        Get
            If (Me.__Weiterer_NameCollection Is Nothing) Then
                Me.__Weiterer_NameCollection = New Weiterer_NameCollection()
            End If
            Return Me.__Weiterer_NameCollection
        End Get
        Set(value As Weiterer_NameCollection)
            Me.__Weiterer_NameCollection = value
        End Set
    End Property


    ''' <summary>
    ''' XML-Tag: &lt;Geburt&gt;
    ''' Angaben zu Geburt - Sterbefallangaben umfassen die Angaben zu Sterbedatum und Ort.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(galvolin.tvp.Geburt), ElementName:="Geburt", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geburt As galvolin.tvp.Geburt
    ''' <summary>
    ''' A new Geburt stamps the current time into its date and raises its Specified flag. Reading
    ''' this property on a person without birth data is therefore enough to write a Geburt element
    ''' carrying the current day. To leave the element out, test __Geburt directly instead of
    ''' reading here.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Geburt As galvolin.tvp.Geburt Implements _T_Natuerliche_Person.Geburt
        Get
            If (Me.__Geburt Is Nothing) Then
                Me.__Geburt = New galvolin.tvp.Geburt()
            End If
            Return Me.__Geburt
        End Get
        Set(value As galvolin.tvp.Geburt)
            Me.__Geburt = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Tod&gt;
    ''' Angaben zu Geburt - Sterbefallangaben umfassen die Angaben zu Sterbedatum und Ort.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(galvolin.tvp.Tod), ElementName:="Tod", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Tod As galvolin.tvp.Tod
    ''' <summary>
    ''' The same applies to Tod: its constructor sets the death date to the current time and marks
    ''' it specified. Reading this property on a living person makes a Tod element with the current
    ''' day appear. Check __Tod instead when you only want to know whether a death is recorded.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Tod As galvolin.tvp.Tod Implements _T_Natuerliche_Person.Tod
        Get
            If (Me.__Tod Is Nothing) Then
                Me.__Tod = New galvolin.tvp.Tod()
            End If
            Return Me.__Tod
        End Get
        Set(value As galvolin.tvp.Tod)
            Me.__Tod = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Geschlecht&gt;
    ''' Geschlecht der Person; wird als Wertliste geführt.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(WLT_String), ElementName:="Geschlecht", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geschlecht As WLT_String
    ''' <summary>
    ''' Geschlecht is declared IsNullable True, so a Nothing field is written as an element marked
    ''' xsi:nil rather than left out. Reading through this getter swaps Nothing for an empty
    ''' WLT_String, which MakeSchemaCompliant relies on.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Geschlecht As WLT_String Implements _T_Natuerliche_Person.Geschlecht
        Get
            If (Me.__Geschlecht Is Nothing) Then
                Me.__Geschlecht = New WLT_String()
            End If
            Return Me.__Geschlecht
        End Get
        Set(value As WLT_String)
            Me.__Geschlecht = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Familienstand&gt;
    ''' http://www.xjustiz.de/OnlineWLAnsicht.aspx?WL_ID=32
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(WLT_String), ElementName:="Familienstand", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Familienstand As WLT_String
    ''' <summary>
    ''' Same nullable handling as Geschlecht. MakeSchemaCompliant reads both properties, so after it
    ''' runs neither backing field is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Familienstand As WLT_String Implements _T_Natuerliche_Person.Familienstand
        Get
            If (Me.__Familienstand Is Nothing) Then
                Me.__Familienstand = New WLT_String()
            End If
            Return Me.__Familienstand
        End Get
        Set(value As WLT_String)
            Me.__Familienstand = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Anschrift&gt;
    ''' Hier ist die postalische Anschrift der Straße, der Vorwahl und Rufnummer der Person zu pflegen. Im Wesentlichen die Angaben aus dem Adressfeld eines Briefes werden hier zeilenweise aufgeführt.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(galvolin.tvp.Anschrift), ElementName:="Anschrift", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __AnschriftCollection As AnschriftCollection
    ''' <summary>
    ''' The field is a collection, but each item is written as an Anschrift element. Because
    ''' IsNullable is True, a Nothing item inside the collection becomes an xsi:nil element instead
    ''' of being skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property AnschriftCollection As AnschriftCollection Implements _T_Natuerliche_Person.AnschriftCollection
        Get
            If (Me.__AnschriftCollection Is Nothing) Then
                Me.__AnschriftCollection = New AnschriftCollection()
            End If
            Return Me.__AnschriftCollection
        End Get
        Set(value As AnschriftCollection)
            Me.__AnschriftCollection = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Anschrift_Gerichtsfach&gt;
    ''' Spezialadresse, innerhalb der sich die üblichen postalischen Empfangsbedingungen geändert haben.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(T_Anschrift_Gerichtsfach), ElementName:="Anschrift_Gerichtsfach", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Anschrift_Gerichtsfach As T_Anschrift_Gerichtsfach
    ''' <summary>
    ''' This is a single, non-nullable element. It is omitted while the field is Nothing, but the
    ''' first read through this getter creates it, and it is then serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Anschrift_Gerichtsfach As T_Anschrift_Gerichtsfach Implements _T_Natuerliche_Person.Anschrift_Gerichtsfach
        Get
            If (Me.__Anschrift_Gerichtsfach Is Nothing) Then
                Me.__Anschrift_Gerichtsfach = New T_Anschrift_Gerichtsfach()
            End If
            Return Me.__Anschrift_Gerichtsfach
        End Get
        Set(value As T_Anschrift_Gerichtsfach)
            Me.__Anschrift_Gerichtsfach = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Staatsangehoerigkeit&gt;
    ''' Aktuelle Staatsangehörigkeiten zur Person. http://www.xjustiz.de/OnlineWLAnsicht.aspx?WL_ID=30 (2.2.2010)
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(WLT_String), ElementName:="Staatsangehoerigkeit", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __StaatsangehoerigkeitCollection As WLT_StringCollection
    ''' <summary>
    ''' Each entry is a WLT_String written as its own Staatsangehoerigkeit element.
    ''' MakeSchemaCompliant does not touch this collection, so it may stay empty and produce no
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property StaatsangehoerigkeitCollection As WLT_StringCollection Implements _T_Natuerliche_Person.StaatsangehoerigkeitCollection
        Get
            If (Me.__StaatsangehoerigkeitCollection Is Nothing) Then
                Me.__StaatsangehoerigkeitCollection = New WLT_StringCollection()
            End If
            Return Me.__StaatsangehoerigkeitCollection
        End Get
        Set(value As WLT_StringCollection)
            Me.__StaatsangehoerigkeitCollection = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Beruf&gt;
    ''' Strukturierte wortlautgemäße Angabe eines derzeitigen Berufes. Nennung beliebig vieler Berufe möglich.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(String), ElementName:="Beruf", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __BerufCollection As BerufCollection
    ''' <summary>
    ''' Beruf entries are plain strings and IsNullable is True, so a Nothing entry is written as an
    ''' xsi:nil Beruf element. An empty string gives an empty element instead.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property BerufCollection As BerufCollection Implements _T_Natuerliche_Person.BerufCollection
        Get
            If (Me.__BerufCollection Is Nothing) Then
                Me.__BerufCollection = New BerufCollection()
            End If
            Return Me.__BerufCollection
        End Get
        Set(value As BerufCollection)
            Me.__BerufCollection = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Telekommunikation&gt;
    ''' Hier sind telefonische und fernschriftliche sowie elektronische Kommunikationsverbindungen aufzuführen.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(T_Telekommunikation), ElementName:="Telekommunikation", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __TelekommunikationCollection As T_TelekommunikationCollection
    ''' <summary>
    ''' Each item is written as a Telekommunikation element. Since IsNullable is False, a Nothing
    ''' item is skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property TelekommunikationCollection As T_TelekommunikationCollection Implements _T_Natuerliche_Person.TelekommunikationCollection
        Get
            If (Me.__TelekommunikationCollection Is Nothing) Then
                Me.__TelekommunikationCollection = New T_TelekommunikationCollection()
            End If
            Return Me.__TelekommunikationCollection
        End Get
        Set(value As T_TelekommunikationCollection)
            Me.__TelekommunikationCollection = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Bankverbindung&gt;
    ''' einzelne Bankverbindung des Beteiligten
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(T_Bankverbindung), ElementName:="Bankverbindung", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __BankverbindungCollection As T_BankverbindungCollection
    ''' <summary>
    ''' Bank details use IsNullable True, so a Nothing entry produces an xsi:nil Bankverbindung
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property BankverbindungCollection As T_BankverbindungCollection Implements _T_Natuerliche_Person.BankverbindungCollection
        Get
            If (Me.__BankverbindungCollection Is Nothing) Then
                Me.__BankverbindungCollection = New T_BankverbindungCollection()
            End If
            Return Me.__BankverbindungCollection
        End Get
        Set(value As T_BankverbindungCollection)
            Me.__BankverbindungCollection = value
        End Set
    End Property


    ''' <summary>
    ''' XML-Tag: &lt;Auskunftssperre&gt;
    ''' Im Einwohnermeldewesen verfügt der Betroffene über die Möglichkeit in der Wohnanschrift einen auskunfts- oder melderechlichen (gesetzl. klar geregelten) Sperrvermerk eintragen zu lassen.Der Sperrvermerk hat Vorrang vor Eintragungen im Grundbuch.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(galvolin.tvp.Auskunftssperre), ElementName:="Auskunftssperre", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Auskunftssperre As galvolin.tvp.Auskunftssperre
    ''' <summary>
    ''' A new Auskunftssperre starts with empty Grundlage and Umfang. Reading this property
    ''' therefore produces an Auskunftssperre element with those two empty children, while
    ''' Sperrstufe stays absent.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Auskunftssperre As galvolin.tvp.Auskunftssperre Implements _T_Natuerliche_Person.Auskunftssperre
        Get
            If (Me.__Auskunftssperre Is Nothing) Then
                Me.__Auskunftssperre = New galvolin.tvp.Auskunftssperre()
            End If
            Return Me.__Auskunftssperre
        End Get
        Set(value As galvolin.tvp.Auskunftssperre)
            Me.__Auskunftssperre = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Herkunftsland&gt;
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(WLT_String), ElementName:="Herkunftsland", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __HerkunftslandCollection As WLT_StringCollection
    ''' <summary>
    ''' Entries are WLT_String values, one Herkunftsland element each. This collection is never
    ''' filled by MakeSchemaCompliant.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property HerkunftslandCollection As WLT_StringCollection Implements _T_Natuerliche_Person.HerkunftslandCollection
        Get
            If (Me.__HerkunftslandCollection Is Nothing) Then
                Me.__HerkunftslandCollection = New WLT_StringCollection()
            End If
            Return Me.__HerkunftslandCollection
        End Get
        Set(value As WLT_StringCollection)
            Me.__HerkunftslandCollection = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Sprache&gt;
    ''' Für juristische Personen und Personengesellschaften des Handels- oder Vereinsrechts können Daten zur Geschäftssprache und Rechtssprache (z. B. Falsche Sprache – Faux semblants – False Friends) im Zusammenhang mit dem automatisierten Bearbeiten und Führen elektronischer Akten eine praktische Bedeutung haben.
    ''' http://www.xjustiz.de/OnlineWLAnsicht.aspx?WL_ID=72
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(String), ElementName:="Sprache", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __SpracheCollection As SpracheCollection
    ''' <summary>
    ''' Language entries are plain strings, one Sprache element each. IsNullable is False, so
    ''' Nothing entries are skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property SpracheCollection As SpracheCollection Implements _T_Natuerliche_Person.SpracheCollection
        Get
            If (Me.__SpracheCollection Is Nothing) Then
                Me.__SpracheCollection = New SpracheCollection()
            End If
            Return Me.__SpracheCollection
        End Get
        Set(value As SpracheCollection)
            Me.__SpracheCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the parts that MakeSchemaCompliant treats as required and normalizes what already
    ''' exists. Example: a person with no names, two addresses and no occupations ends up with one
    ''' new name entry, both addresses passed through their own MakeSchemaCompliant, and one empty
    ''' occupation. Geburt, Tod, the contact collections and the other members are not read here, so
    ''' they stay as they are.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        ' A placeholder is added only when the collection is empty. A second call therefore adds
        ' no further entries and only normalizes the ones already present.
        If Me.Voller_NameCollection.Count = 0 Then
            ' Add() returns the newly created entry, and the call is chained on it so the
            ' placeholder is made compliant right away.
            Me.Voller_NameCollection.Add().MakeSchemaCompliant()
        Else
            For Each nameItem As galvolin.tvp.Voller_Name In Me.Voller_NameCollection
                nameItem.MakeSchemaCompliant()
            Next
        End If
        ' Reading through the properties creates missing WLT_String values before their own
        ' MakeSchemaCompliant runs, so neither call can hit Nothing.
        Geschlecht.MakeSchemaCompliant()
        Familienstand.MakeSchemaCompliant()
        ' Addresses follow the same rule as names: one placeholder when the collection is empty,
        ' otherwise every existing address is normalized.
        If Me.AnschriftCollection.Count = 0 Then
            Me.AnschriftCollection.Add().MakeSchemaCompliant()
        Else
            For Each anschriftItem As galvolin.tvp.Anschrift In Me.AnschriftCollection
                anschriftItem.MakeSchemaCompliant()
            Next
        End If
        ' The empty string serializes as an empty Beruf element, not an xsi:nil one, because the
        ' entry itself is not Nothing.
        If Me.BerufCollection.Count = 0 Then
            Me.BerufCollection.Add("")
        End If
    End Sub

End Class

''' <summary>    
''' XML-Tag: &lt;Voller_Name&gt;
''' erfasst den Vor- und Nachnamen einer natürlichen Person
''' </summary>    
<System.Serializable(), _
System.Runtime.InteropServices.Guid("41FA81F9-3B70-4c24-99A4-DA70E4CB0283"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Voller_Name"), _
System.Xml.Serialization.XmlType(TypeName:="Voller_Name", [Namespace]:="http://www.xjustiz.de")> _
Public Class Voller_Name
    Implements _Voller_Name

    ''' <summary>
    ''' XML-Tag: &lt;Vorname&gt;
    ''' Vorname der Person.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Vorname", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Vorname As String
    ''' <summary>
    ''' Vorname is declared IsNullable True, so Nothing would produce an xsi:nil element. The
    ''' constructor prevents that by starting it as an empty string.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Vorname As String Implements _Voller_Name.Vorname
        Get
            Return Me.__Vorname
        End Get
        Set(value As String)
            Me.__Vorname = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Titel&gt;
    ''' Akadmischer oder amtlicher Titel
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Titel", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Titel As String
    ''' <summary>
    ''' Titel, Namensvorsatz, Geburtsname and Namenszusatz are non-nullable and start as Nothing.
    ''' Each is left out of the XML until it is given a value, while an empty string would produce
    ''' an empty element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Titel As String Implements _Voller_Name.Titel
        Get
            Return Me.__Titel
        End Get
        Set(value As String)
            Me.__Titel = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Namensvorsatz&gt;
    ''' Namensvorhang; wird oft fälschlicherweise als "von" bezeichnet
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Namensvorsatz", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Namensvorsatz As String
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Namensvorsatz As String Implements _Voller_Name.Namensvorsatz
        Get
            Return Me.__Namensvorsatz
        End Get
        Set(value As String)
            Me.__Namensvorsatz = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Nachname&gt;
    ''' Familienname
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Nachname", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Nachname As String
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Nachname As String Implements _Voller_Name.Nachname
        Get
            Return Me.__Nachname
        End Get
        Set(value As String)
            Me.__Nachname = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Geburtsname&gt;
    ''' Name, den die Person vor einer Namensänderung hatte
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Geburtsname", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geburtsname As String
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Geburtsname As String Implements _Voller_Name.Geburtsname
        Get
            Return Me.__Geburtsname
        End Get
        Set(value As String)
            Me.__Geburtsname = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Nachname_Alt&gt;
    ''' alle vom Bearbeiter übergebenen abweichenden (alten) Nachnamen - (z.B. bei Adoption). Hier sind Altnamen einzugeben, die im Zuge der Bearbeitung zur Verfügung stehen, jedoch nicht originäre Verfahrensnamen sind.
    ''' (Gesetz zur Neuregelung des Internationalen Privatrechts (IPRNeuRegG) vom 23.7.1986 (Bundesgesetzblatt I S. 1142))
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(String), ElementName:="Nachname_Alt", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Nachname_AltCollection As Nachname_AltCollection
    ''' <summary>
    ''' Each previous surname becomes its own Nachname_Alt element. The getter creates the
    ''' collection on first read so entries can be added directly.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Nachname_AltCollection As Nachname_AltCollection Implements _Voller_Name.Nachname_AltCollection
        Get
            If (Me.__Nachname_AltCollection Is Nothing) Then
                Me.__Nachname_AltCollection = New Nachname_AltCollection()
            End If
            Return Me.__Nachname_AltCollection
        End Get
        Set(value As Nachname_AltCollection)
            Me.__Nachname_AltCollection = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Namenszusatz&gt;
    ''' Namenszusatz wie z. B. "kauffrau"
    ''' http://www.xjustiz.de/OnlineWLAnsicht.aspx?WL_ID=28 (6.2.2008)
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Namenszusatz", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Namenszusatz As String
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Namenszusatz As String Implements _Voller_Name.Namenszusatz
        Get
            Return Me.__Namenszusatz
        End Get
        Set(value As String)
            Me.__Namenszusatz = value
        End Set
    End Property

    ''' <summary>
    ''' Vorname and Nachname are the two nullable string elements. Starting them as empty strings
    ''' makes a new name serialize as empty Vorname and Nachname elements instead of nil-marked
    ''' ones.
    ''' </summary>
    Public Sub New()
        Me.Vorname = String.Empty
        Me.Nachname = String.Empty
    End Sub

    ''' <summary>
    ''' The body is empty. Calls from T_Natuerliche_Person.MakeSchemaCompliant leave the name
    ''' unchanged, and the empty strings from the constructor stay as they are.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub

End Class

''' <summary>    
''' XML-Tag: &lt;Geburt&gt;
''' Angaben zu Geburt - Sterbefallangaben umfassen die Angaben zu Sterbedatum und Ort.
''' </summary>    
<System.Serializable(), _
System.Runtime.InteropServices.Guid("31009865-599F-4f9c-82DD-EC99E0E7373E"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Geburt"), _
System.Xml.Serialization.XmlType(TypeName:="Geburt", [Namespace]:="http://www.xjustiz.de")> _
Public Class Geburt
    Implements _Geburt

    ''' <summary>
    ''' XML-Tag: &lt;Geburtsdatum&gt;
    ''' das Geburtsdatum
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Geburtsdatum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geburtsdatum As Date
    ''' <summary>
    ''' XmlSerializer pairs this flag with __Geburtsdatum by the name-plus-Specified convention and
    ''' writes the date only while the flag is True. A Date field cannot be Nothing, so this flag is
    ''' the only way to leave the element out.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __GeburtsdatumSpecified As Boolean
    ''' <summary>
    ''' The setter raises the Specified flag, and nothing in this class lowers it again. Removing
    ''' the date from the output means setting __GeburtsdatumSpecified to False directly.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Geburtsdatum As Date Implements _Geburt.Geburtsdatum
        Get
            Return Me.__Geburtsdatum
        End Get
        Set(value As Date)
            Me.__Geburtsdatum = value
            Me.__GeburtsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' A UTC view of the same stored value. The getter converts on each read, and the setter
    ''' converts back to local time before storing, raising the flag like the plain setter.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property GeburtsdatumUtc As Date
        Get
            ' ToUniversalTime treats a value of Kind Local or Unspecified as local time, so the
            ' result depends on the machine's time zone.
            Return Me.__Geburtsdatum.ToUniversalTime
        End Get
        Set(value As Date)
            ' Because the element is serialized with DataType date, only the local calendar day
            ' survives. Example: on a machine at UTC+1, a UTC value of 23:30 is stored as 00:30 of
            ' the next day, so that next day is written.
            Me.__Geburtsdatum = value.ToLocalTime
            Me.__GeburtsdatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Geburtsort&gt;
    ''' Das Geburtsland (die volle Bezeichnung) soll dann angegeben werden, wenn der Minderkenntnisfall vorliegt, dass die aufnehmende Person den Geburtsort allein unmöglich richtig schreiben könnte (Daran ist z.B. immer das Ausland beteiligt, aber auch der Inlandsfall Aachen kann nur selten aus dem Stand geschrieben werden - darum Sachkenntnis in die Datenbankbefüllung einbringen!).
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(galvolin.tvp.Geburtsort), ElementName:="Geburtsort", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geburtsort As galvolin.tvp.Geburtsort
    ''' <summary>
    ''' A new Geburtsort has an empty Ort, so reading this property yields a Geburtsort element with
    ''' an empty Ort child.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Geburtsort As galvolin.tvp.Geburtsort Implements _Geburt.Geburtsort
        Get
            If (Me.__Geburtsort Is Nothing) Then
                Me.__Geburtsort = New galvolin.tvp.Geburtsort()
            End If
            Return Me.__Geburtsort
        End Get
        Set(value As galvolin.tvp.Geburtsort)
            Me.__Geburtsort = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Geburtsname_Mutter&gt;
    ''' Der Geburtsname Mutter sollte in Familienregistersachen ausgefüllt sein.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Geburtsname_Mutter", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Geburtsname_Mutter As String
    ''' <summary>
    ''' Non-nullable and Nothing by default, so no Geburtsname_Mutter element is written until a
    ''' value is set.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Geburtsname_Mutter As String Implements _Geburt.Geburtsname_Mutter
        Get
            Return Me.__Geburtsname_Mutter
        End Get
        Set(value As String)
            Me.__Geburtsname_Mutter = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning through the property also raises the Specified flag. XmlSerializer runs this
    ''' constructor before reading data, so a deserialized Geburt without a Geburtsdatum element
    ''' keeps the current time here, marked as specified.
    ''' </summary>
    Public Sub New()
        Me.Geburtsdatum = Date.Now
    End Sub

    ''' <summary>
    ''' The body is empty, so the nested Geburtsort is not normalized through this call.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub

End Class

''' <summary>    
''' XML-Tag: &lt;Geburtsort&gt;
''' der Ort, an dem die Person geboren ist
''' </summary>    
<System.Serializable(), _
System.Runtime.InteropServices.Guid("9F7647C8-5815-4e5d-9177-C29C628808EF"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Geburtsort"), _
System.Xml.Serialization.XmlType(TypeName:="Geburtsort", [Namespace]:="http://www.xjustiz.de")> _
Public Class Geburtsort
    Implements _Geburtsort

    ''' <summary>
    ''' XML-Tag: &lt;Ort&gt;
    ''' Bezeichnung des Ortes
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Ort", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Ort As String
    ''' <summary>
    ''' Ort is non-nullable. The constructor's empty string makes it serialize as an empty element
    ''' instead of being omitted.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Ort As String Implements _Geburtsort.Ort
        Get
            Return Me.__Ort
        End Get
        Set(value As String)
            Me.__Ort = value
        End Set
    End Property


    ''' <summary>
    ''' XML-Tag: &lt;Staat&gt;
    ''' Bezeichnung des Staates
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(WLT_String), ElementName:="Staat", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Staat As WLT_String
    ''' <summary>
    ''' Staat is declared IsNullable True, so a Nothing value would be written as xsi:nil. The
    ''' getter replaces Nothing with an empty WLT_String on first read.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Staat As WLT_String Implements _Geburtsort.Staat
        Get
            If (Me.__Staat Is Nothing) Then
                Me.__Staat = New WLT_String()
            End If
            Return Me.__Staat
        End Get
        Set(value As WLT_String)
            Me.__Staat = value
        End Set
    End Property

    ''' <summary>
    ''' Ort starts empty so every Geburtsort carries an Ort element even before a place name is set.
    ''' </summary>
    Public Sub New()
        Me.Ort = String.Empty
    End Sub

    ''' <summary>
    ''' Reading Staat through the property creates the value when missing, so the delegated call
    ''' always has an object to work on.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Staat.MakeSchemaCompliant()
    End Sub

End Class


''' <summary>    
''' XML-Tag: &lt;Tod&gt;
''' Angaben zu Geburt - Sterbefallangaben umfassen die Angaben zu Sterbedatum und Ort.
''' </summary>    
<System.Serializable(), _
System.Xml.Serialization.XmlType(TypeName:="Tod", [Namespace]:="http://www.xjustiz.de")> _
Public Class Tod

    ''' <summary>
    ''' XML-Tag: &lt;Sterbedatum&gt;
    ''' das Sterbedatum
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Sterbedatum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="date", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Sterbedatum As Date
    ''' <summary>
    ''' Works like the birth date flag: the serializer writes __Sterbedatum only while this flag is
    ''' True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore(), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __SterbedatumSpecified As Boolean
    ''' <summary>
    ''' The setter raises the flag, and no member of this class clears it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Sterbedatum As Date
        Get
            Return Me.__Sterbedatum
        End Get
        Set(value As Date)
            Me.__Sterbedatum = value
            Me.__SterbedatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' The getter converts the stored value to UTC on each read. The setter stores local time, so
    ''' on a machine at UTC+1 a UTC value of 23:30 becomes 00:30 of the following day. Only that day
    ''' is written, because DataType is date.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property SterbedatumUtc As Date
        Get
            Return Me.__Sterbedatum.ToUniversalTime
        End Get
        Set(value As Date)
            Me.__Sterbedatum = value.ToLocalTime
            Me.__SterbedatumSpecified = True
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Sterbeort&gt;
    ''' Sterbeort der Person.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(galvolin.tvp.Sterbeort), ElementName:="Sterbeort", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Sterbeort As galvolin.tvp.Sterbeort
    ''' <summary>
    ''' Sterbeort is IsNullable True. A Nothing field would be written as an xsi:nil element, and
    ''' the getter avoids that by creating an empty place on first read.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Sterbeort As galvolin.tvp.Sterbeort
        Get
            If (Me.__Sterbeort Is Nothing) Then
                Me.__Sterbeort = New galvolin.tvp.Sterbeort()
            End If
            Return Me.__Sterbeort
        End Get
        Set(value As galvolin.tvp.Sterbeort)
            Me.__Sterbeort = value
        End Set
    End Property

    ''' <summary>
    ''' Through the property, the current time becomes the death date and the flag is raised. A
    ''' newly created or deserialized Tod without a Sterbedatum element therefore writes the current
    ''' day.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Sterbedatum = Date.Now
    End Sub

    ''' <summary>
    ''' Reads Sterbeort through its getter, so the place is created if missing and then passes
    ''' normalization on to its Staat.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Sterbeort.MakeSchemaCompliant()
    End Sub

End Class

''' <summary>    
''' XML-Tag:  &lt;Sterbeort&gt;
''' Sterbeort der Person.
''' </summary>    
<System.Serializable(), _
System.Xml.Serialization.XmlType(TypeName:="Sterbeort", [Namespace]:="http://www.xjustiz.de")> _
Public Class Sterbeort

    ''' <summary>
    ''' XML-Tag: &lt;Ort&gt;
    ''' Bezeichnung des Ortes
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Ort", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Ort As String
    ''' <summary>
    ''' Non-nullable, so a Nothing Ort would be omitted. The constructor sets an empty string
    ''' instead.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Ort As String
        Get
            Return Me.__Ort
        End Get
        Set(value As String)
            Me.__Ort = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Staat&gt;
    ''' Bezeichnung des Staates
    ''' </summary>
    <System.Xml.Serialization.XmlElement(GetType(WLT_String), ElementName:="Staat", IsNullable:=True, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Staat As WLT_String
    ''' <summary>
    ''' Nullable country value, created on first read like Geburtsort.Staat.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Staat As WLT_String
        Get
            If (Me.__Staat Is Nothing) Then
                Me.__Staat = New WLT_String()
            End If
            Return Me.__Staat
        End Get
        Set(value As WLT_String)
            Me.__Staat = value
        End Set
    End Property

    ''' <summary>
    ''' MyBase.New runs the Object constructor first. Ort then starts empty so the element is always
    ''' present.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Ort = String.Empty
    End Sub

    ''' <summary>
    ''' The getter guarantees a WLT_String exists before its MakeSchemaCompliant runs.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
        Me.Staat.MakeSchemaCompliant()
    End Sub

End Class

''' <summary>    
''' XML-Tag: &lt;Anschrift&gt;
''' Hier ist die postalische Anschrift der Straße, der Vorwahl und Rufnummer der Person zu pflegen.
''' Im Wesentlichen die Angaben aus dem Adressfeld eines Briefes werden hier zeilenweise aufgeführt.
''' </summary>    
<System.Serializable(), _
System.Runtime.InteropServices.Guid("09B9B7C7-B40C-41fc-9FE0-9112EE990E09"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
System.Runtime.InteropServices.ProgId("SELVOLIO.NET.WIN.EHR.Anschrift"), _
System.Xml.Serialization.XmlType(TypeName:="Anschrift", [Namespace]:="http://www.xjustiz.de")> _
Public Class Anschrift
    Inherits T_Anschrift
    Implements _Anschrift

    ''' <summary>
    ''' Returns the same instance, not a copy. Through the _Anschrift interface, COM clients reach
    ''' the inherited T_Anschrift members of this object, and changes made through it show up here.
    ''' </summary>
    Public ReadOnly Property T_Anschrift As T_Anschrift Implements _Anschrift.T_Anschrift
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Delegates entirely to the inherited T_Anschrift implementation. This lets
    ''' T_Natuerliche_Person.MakeSchemaCompliant normalize each address through the interface
    ''' member.
    ''' </summary>
    Public Sub MakeSchemaCompliant() Implements _Anschrift.MakeSchemaCompliant
        MyBase.MakeSchemaCompliant()
    End Sub

End Class


''' <summary>    
''' XML-Tag: &lt;Auskunftssperre&gt;
''' Im Einwohnermeldewesen verfügt der Betroffene über die Möglichkeit in der Wohnanschrift
''' einen auskunfts- oder melderechlichen (gesetzl. klar geregelten) Sperrvermerk
''' eintragen zu lassen. Der Sperrvermerk hat Vorrang vor Eintragungen im Grundbuch.
''' Quelle: http://www.elektronische-register.de
''' </summary>    
<System.Serializable(), _
System.Xml.Serialization.XmlType(TypeName:="Auskunftssperre", [Namespace]:="http://www.xjustiz.de")> _
Public Class Auskunftssperre

    ''' <summary>
    ''' XML-Tag: &lt;Grundlage&gt;
    ''' Grundlage der Auskunftssperre
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Grundlage", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Grundlage As String
    ''' <summary>
    ''' Grundlage is non-nullable and starts as an empty string, so it is written as an empty
    ''' element until given a value.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Grundlage As String
        Get
            Return Me.__Grundlage
        End Get
        Set(value As String)
            Me.__Grundlage = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Umfang&gt;
    ''' Umfang der Auskunftssperre
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Umfang", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Umfang As String
    ''' <summary>
    ''' Umfang follows the same rule: an empty string from the constructor, written as an empty
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Umfang As String
        Get
            Return Me.__Umfang
        End Get
        Set(value As String)
            Me.__Umfang = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: &lt;Sperrstufe&gt;
    ''' Nach Normen: z. B. "m". Es ist noch unklar, was diese Angaben bedeuten.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(ElementName:="Sperrstufe", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Sperrstufe As String
    ''' <summary>
    ''' Sperrstufe is not set by the constructor. It stays Nothing and is left out of the XML until
    ''' a value is assigned.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Sperrstufe As String
        Get
            Return Me.__Sperrstufe
        End Get
        Set(value As String)
            Me.__Sperrstufe = value
        End Set
    End Property

    ''' <summary>
    ''' Only Grundlage and Umfang get empty strings, so a fresh block serializes exactly those two
    ''' child elements.
    ''' </summary>
    Public Sub New()
        Me.Grundlage = String.Empty
        Me.Umfang = String.Empty
    End Sub

    ''' <summary>
    ''' The body is empty, so Sperrstufe remains absent after this call.
    ''' </summary>
    Public Sub MakeSchemaCompliant()
    End Sub


End Class

''' <summary>    
''' XML-Tag: &lt;WL_Staaten&gt;
''' Wertliste ISO 3166-1-alpha-2,3
''' siehe auch Datei: xj_019_wl_2_1_staaten.xsd
''' http://www.xjustiz.de/webDavXJustiz/Standard/Versionen/2.1/Daten/Codelisten/xj_019_wl_2_1_staaten.xsd
''' </summary>    
<System.SerializableAttribute(), _
System.Xml.Serialization.XmlType([Namespace]:="http://www.xjustiz.de", TypeName:="WL_Staaten"), _
System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class WL_Staaten
    Inherits WLT_String

    ''' <summary>
    ''' XML-Attribut: wl_version
    ''' Versionsnummer
    ''' <remarks/>
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("wl_version", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_version As String
    ''' <summary>
    ''' Overloads hides any same-named base member by signature. Code that holds the object as a
    ''' WLT_String does not reach this field, so set these values through a WL_Staaten reference.
    ''' The serializer writes the backing field as the wl_version attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Overloads Property wl_version As String
        Get
            Return Me.__wl_version
        End Get
        Set(value As String)
            Me.__wl_version = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Attribut: wl_fassung
    ''' Ausgabe des XML-Attributs
    ''' <remarks/>
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("wl_fassung", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="string", [Namespace]:="http://www.xjustiz.de"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __wl_fassung As String
    ''' <summary>
    ''' Same hiding rule as wl_version. The backing field is written as the wl_fassung attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Overloads Property wl_fassung As String
        Get
            Return Me.__wl_fassung
        End Get
        Set(value As String)
            Me.__wl_fassung = value
        End Set
    End Property

    ''' <summary>
    ''' XML-Tag: Text
    ''' Inhalt des XML-Elements
    ''' <remarks/>
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="string"), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Value As String
    ''' <summary>
    ''' XmlText makes __Value the text content of the element itself rather than a child element.
    ''' Like the attributes, it is reached only through a WL_Staaten-typed reference.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Overloads Property Value As String
        Get
            Return Me.__Value
        End Get
        Set(value As String)
            Me.__Value = value
        End Set
    End Property

    ''' <summary>
    ''' Every new instance carries these two attribute values, and deserialization overwrites them
    ''' only when the incoming element has the attributes.
    ''' </summary>
    Public Sub New()
        ' The base constructor runs first, and the two presets follow it.
        MyBase.New()
        Me.wl_version = "1.1"
        Me.wl_fassung = "1"
    End Sub

    ''' <summary>
    ''' Overloads hides rather than overrides. A call through a WLT_String-typed reference does not
    ''' run this method, but since the body only calls the base version, the effect is the same
    ''' either way.
    ''' </summary>
    Public Overloads Sub MakeSchemaCompliant()
        MyBase.MakeSchemaCompliant()
    End Sub
End Class


#End Region
