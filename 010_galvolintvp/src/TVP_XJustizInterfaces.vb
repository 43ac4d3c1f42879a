' Declares the COM dispatch interfaces of a nested data model. Record interfaces expose typed
' properties that lead to further objects, and collection interfaces share one shape of Add, Count
' and a default Item(index). All are InterfaceIsIDispatch, so clients bind late by name and
' DispId, and keeping each DispId and Guid unchanged keeps existing clients working. Where a
' member has no DispId, or an interface has no Guid, the runtime generates the id.
Imports System.Runtime.InteropServices

''' <summary>
''' Only Identifizierung has an explicit DispId. The other three properties get runtime-assigned
''' ids, so late-bound callers should reach them by name.
''' </summary>
<Guid("F41B1651-F61A-437c-B1A8-8D07817839D6")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Akte
    <DispId(1)>
    Property Identifizierung() As T_Identifizierung
    Property VerweisCollection() As T_VerweisCollection
    Property Beschreibung() As AkteBeschreibung
    Property Adress_Informationen() As T_Adress_Informationen
End Interface

''' <summary>
''' Ten properties with DispIds 1 to 10 in declaration order. Laufzeit_von and Laufzeit_bis are
''' separate Dates, and Medium and Vertraulichkeitsstufe are WL_String rather than String.
''' </summary>
<Guid("920D2C01-B895-45b0-AAC9-FFCE42EAEA7D")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _AkteBeschreibung
    <DispId(1)>
    Property Geschaeftszeichen() As String
    <DispId(2)>
    Property Aktenbetreff() As String
    <DispId(3)>
    Property Aktenplankennzeichen() As String
    <DispId(4)>
    Property Aktenplaneintrag() As String
    <DispId(5)>
    Property Aktentyp() As String
    <DispId(6)>
    Property Medium() As WL_String
    <DispId(7)>
    Property Laufzeit_von() As Date
    <DispId(8)>
    Property Laufzeit_bis() As Date
    <DispId(9)>
    Property Aufbewahrungsdauer() As String
    <DispId(10)>
    Property Vertraulichkeitsstufe() As WL_String
End Interface

''' <summary>
''' Add takes no argument and returns an Akte, so element content is set on the returned object.
''' </summary>
<Guid("4F82A96B-8069-4ac5-836F-60F97980E18B")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _AkteCollection
    <DispId(1)>
    Function Add() As Akte
    <DispId(2)>
    ReadOnly Property Count() As Integer
    ''' <summary>
    ''' Default makes obj(i) shorthand for obj.Item(i). It is not ReadOnly, so an element can also
    ''' be replaced by index.
    ''' </summary>
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Akte
End Interface

''' <summary>
''' Shares Vertretungsbefugnis and Befreiung_von_181BGB, with the same DispIds 1 and 2, with
''' _Besondere_Vertretungsregelung.
''' </summary>
<Guid("B8073087-D860-4d27-81D0-47E1B066ECB3")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Allgemeine_Vertretungsregelung
    <DispId(1)>
    Property Vertretungsbefugnis() As WLT_String
    <DispId(2)>
    Property Befreiung_von_181BGB() As T_Befreiung_von_181BGB
End Interface

''' <summary>
''' Only a string Add is exposed, so through this interface entries can be appended but neither
''' counted nor read back.
''' </summary>
<Guid("208EA383-BD3C-4843-9F37-D9E7BAD9275F")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _AnlagenCollection
    <DispId(1)>
    Function Add(ByVal obj As String) As String
End Interface

''' <summary>
''' Same Add, Count and default Item layout as the other typed collections, here for Anschrift
''' elements.
''' </summary>
<Guid("A2F0BDB5-0679-4cfb-BFF9-735D09CF3642")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _AnschriftCollection
    <DispId(1)>
    Function Add() As Anschrift
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Anschrift
End Interface

''' <summary>
''' Abrufdatum and Abrufuhrzeit are two separate Date properties. Anzahl_Eintragungen is a String,
''' so any count arrives as text.
''' </summary>
<Guid("D3AC858E-D891-48ba-AB64-8A555F2C8B62")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Auszug
    <DispId(1)>
    Property EintragungstextCollection() As EintragungstextCollection
    <DispId(2)>
    Property Abrufuhrzeit() As Date
    <DispId(3)>
    Property Abrufdatum() As Date
    <DispId(4)>
    Property letzte_Eintragung() As Date
    <DispId(5)>
    Property Anzahl_Eintragungen() As String
    <DispId(6)>
    Property letzte_Aenderung() As Date
End Interface

''' <summary>
''' Six properties with DispIds 1 to 6. Aktuelles_Satzungsdatum is a Date, and
''' Gegenstand_oder_Geschaeftszweck is free text.
''' </summary>
<Guid("3FCAB767-C2EC-4c85-A331-F0BAAB3376BB")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Basisdaten_Register
    <DispId(1)>
    Property Gruendungsmetadaten() As Gruendungsmetadaten
    <DispId(2)>
    Property Aktuelles_Satzungsdatum() As Date
    <DispId(3)>
    Property Urkundsdaten() As T_Beurkundung
    <DispId(4)>
    Property Rechtstraeger() As T_Organisation
    <DispId(5)>
    Property Vertretung() As Vertretung
    <DispId(6)>
    Property Gegenstand_oder_Geschaeftszweck() As String
End Interface

''' <summary>
''' Like _AnlagenCollection, it offers only a string Add with no Count or Item.
''' </summary>
<Guid("A2506406-8A39-4bb4-98AC-B18AC2D314ED")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _BerufCollection
    <DispId(1)>
    Function Add(ByVal obj As String) As String
End Interface

''' <summary>
''' Twelve properties with DispIds 1 to 12. Posteingangsdatum, Postausgangsdatum and Dokumentdatum
''' are independent Dates, and Geschaeftszeichen and Fremdes_Geschaeftszeichen are separate strings.
''' </summary>
<Guid("8BB9466B-C1ED-4a67-B205-0701AD59D541")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Beschreibung
    <DispId(1)>
    Property Dokumenttyp() As WL_String
    <DispId(2)>
    Property Posteingangsdatum() As Date
    <DispId(3)>
    Property Postausgangsdatum() As Date
    <DispId(4)>
    Property Dokumentdatum() As Date
    <DispId(5)>
    Property Betreff() As String
    <DispId(6)>
    Property Hier() As String
    <DispId(7)>
    Property Bezug() As String
    <DispId(8)>
    Property AnlagenCollection() As AnlagenCollection
    <DispId(9)>
    Property Geschaeftszeichen() As String
    <DispId(10)>
    Property Fremdes_Geschaeftszeichen() As String
    <DispId(11)>
    Property Medium() As WL_String
    <DispId(12)>
    Property Vertraulichkeitsstufe() As WL_String
End Interface

''' <summary>
''' Keeps DispIds 1 and 2 from _Allgemeine_Vertretungsregelung and adds Prokura at 3.
''' </summary>
<Guid("84C48CC9-139F-4858-B3C0-D494141CB7A1")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Besondere_Vertretungsregelung
    <DispId(1)>
    Property Vertretungsbefugnis() As WLT_String
    <DispId(2)>
    Property Befreiung_von_181BGB() As T_Befreiung_von_181BGB
    <DispId(3)>
    Property Prokura() As Prokura
End Interface

''' <summary>
''' One Beteiligter paired with a RolleCollection, so a single participant can hold several roles.
''' </summary>
<Guid("64AFA6F1-C632-478b-A33E-8B409F1085B1")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Beteiligung
    <DispId(1)>
    Property RolleCollection() As RolleCollection
    <DispId(2)>
    Property Beteiligter() As T_Beteiligter
End Interface

''' <summary>
''' Parameterless Add returning a Beteiligung, plus Count and a writable default Item.
''' </summary>
<Guid("6C2934D6-F9F3-48c4-A052-FF7BCA2C0F48")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _BeteiligungCollection
    <DispId(1)>
    Function Add() As Beteiligung
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Beteiligung
End Interface

''' <summary>
''' Bezeichnung_Aktuell holds one String, and further strings go into Bezeichnung_AltCollection.
''' </summary>
<Guid("60B2F33B-31F9-48ac-B5D8-07B7C8AD189A")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Bezeichnung
    <DispId(1)>
    Property Bezeichnung_Aktuell() As String
    <DispId(2)>
    Property Bezeichnung_AltCollection() As Bezeichnung_AltCollection
End Interface

''' <summary>
''' The only string collection here with Count and a default Item. Add takes and returns a String.
''' </summary>
<Guid("BA01E8AD-BC60-4515-B6E5-7CFF4F1F2A06")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Bezeichnung_AltCollection
    <DispId(1)>
    Function Add(ByVal obj As String) As String
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As String
End Interface

''' <summary>
''' Its single property has DispId 2, not 1. Late-bound clients that cached that id rely on it
''' staying 2.
''' </summary>
<Guid("7568A36F-EDC1-46a9-8490-6795E3327978")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Daten_Kommanditist
    <DispId(2)>
    Property Hafteinlage() As T_Geldbetrag
End Interface

''' <summary>
''' Same first members as _Akte, but Identifizierung is typed Identifizierung instead of
''' T_Identifizierung. All five properties carry explicit DispIds 1 to 5, including
''' PrimaerdokumentCollection.
''' </summary>
<Guid("A3E82FA4-C20A-4af5-AA2D-6368E4EB7CA7")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Dokument
    <DispId(1)>
    Property Identifizierung() As Identifizierung
    <DispId(2)>
    Property VerweisCollection() As T_VerweisCollection
    <DispId(3)>
    Property Beschreibung() As Beschreibung
    <DispId(4)>
    Property PrimaerdokumentCollection() As PrimaerdokumentCollection
    <DispId(5)>
    Property Adress_Informationen() As T_Adress_Informationen
End Interface

''' <summary>
''' Parameterless Add returning a Dokument, with Count and a writable default Item.
''' </summary>
<Guid("469BF93D-CB3C-4d7c-8E1D-E46A1EC5F4E0")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _DokumentCollection
    <DispId(1)>
    Function Add() As Dokument
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Dokument
End Interface

''' <summary>
''' Ref_Dokument_ID is a String key, and Stichtag is a Date.
''' </summary>
<Guid("C3266B02-C734-4668-9732-E373C08786D0")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Dokumentangaben
    <DispId(1)>
    Property Ref_Dokument_ID() As String
    <DispId(2)>
    Property Stichtag() As Date
End Interface

''' <summary>
''' Same Add, Count and Item shape as the other typed collections, here for Dokumentangaben.
''' </summary>
<Guid("87A819A5-A098-461f-922F-F10B81D1E98F")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _DokumentangabenCollection
    <DispId(1)>
    Function Add() As Dokumentangaben
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Dokumentangaben
End Interface

''' <summary>
''' Spalte, Position and Laufende_Nummer are all Strings, so any numbering is stored and compared as
''' text.
''' </summary>
<Guid("391C2225-D5EB-40ee-A458-D729039DE7CE")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Eintragungstext
    <DispId(1)>
    Property Spalte() As String
    <DispId(2)>
    Property Position() As String
    <DispId(3)>
    Property Laufende_Nummer() As String
    <DispId(4)>
    Property Eintragungsart() As WLT_String
    <DispId(5)>
    Property Text() As String
End Interface

''' <summary>
''' Six properties with DispIds 1 to 6. Betroffener_Rechtstraeger is typed T_Ref_Rolle, and Auszug,
''' Basisdaten_Register and Zusatzangaben are nested objects.
''' </summary>
<Guid("61EAF1BB-0B68-492a-8210-7100650A062C")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Fachdaten_Register
    <DispId(1)>
    Property Mitteilungsart() As WLT_String
    <DispId(2)>
    Property Betroffener_Rechtstraeger() As T_Ref_Rolle
    <DispId(3)>
    Property Auszug() As Auszug
    <DispId(4)>
    Property Basisdaten_Register() As Basisdaten_Register
    <DispId(5)>
    Property Zusatzangaben() As Zusatzangaben
    <DispId(6)>
    Property DokumentangabenCollection() As DokumentangabenCollection
End Interface

''' <summary>
''' Parameterless Add returning a Fachdaten_Register, plus Count and Item.
''' </summary>
<Guid("32A752F9-DB2F-43e9-B714-D99C7066CDF0")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Fachdaten_RegisterCollection
    <DispId(1)>
    Function Add() As Fachdaten_Register
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Fachdaten_Register
End Interface

''' <summary>
''' Geburtsdatum is a Date, and Geburtsort is a nested object with its own Ort and Staat.
''' </summary>
<Guid("D81D40D8-F4D5-451f-8330-728B38070C05")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Geburt
    <DispId(1)>
    Property Geburtsdatum() As Date
    <DispId(2)>
    Property Geburtsort() As Geburtsort
    <DispId(3)>
    Property Geburtsname_Mutter() As String
End Interface

''' <summary>
''' Ort is a plain String, while Staat is typed WLT_String.
''' </summary>
<Guid("0DBEEA87-D186-4502-ABCF-40A5632F1135")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Geburtsort
    <DispId(1)>
    Property Ort() As String
    <DispId(2)>
    Property Staat() As WLT_String
End Interface

''' <summary>
''' Only Haftsumme_je_Geschaeftsanteil has a money type. The maximum share count, Nachschusspflicht
''' and duration are Strings.
''' </summary>
<Guid("69806F9F-455A-4e21-9C0B-798A48282C6E")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Genossenschaft
    <DispId(1)>
    Property Haftsumme_je_Geschaeftsanteil() As T_Geldbetrag
    <DispId(2)>
    Property Hoechstzahl_der_Geschaeftsanteile_je_Genosse() As String
    <DispId(3)>
    Property Nachschusspflicht() As String
    <DispId(4)>
    Property Dauer_der_Genossenschaft() As String
End Interface

''' <summary>
''' Two nested objects, Verfahrensdaten at DispId 1 and Sendungsdaten at 2.
''' </summary>
<Guid("4FFAC4C3-A65F-4775-9E82-074835E8ADFB")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Grunddaten
    <DispId(1)>
    Property Verfahrensdaten() As Verfahrensdaten
    <DispId(2)>
    Property Sendungsdaten() As Sendungsdaten
End Interface

''' <summary>
''' It has no Add. Its one method is Fill, which takes a path String, next to Count and a default
''' Item of HRAItem.
''' </summary>
<Guid("096911A0-D2CD-4062-852C-639417714C40")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _HRACollection
    <DispId(1)>
    Sub Fill(ByVal sPath As String)
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As HRAItem
End Interface

''' <summary>
''' Six flat values, all Strings except Status, which is an Integer.
''' </summary>
<Guid("914B190F-464F-40d7-A337-7D7A00A43BC6")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _HRAItem
    <DispId(1)>
    Property UrkundenNr() As String
    <DispId(2)>
    Property AktenNr() As String
    <DispId(3)>
    Property Rechtstraeger() As String
    <DispId(4)>
    Property Mitteilungsart() As String
    <DispId(5)>
    Property Status() As Integer
    <DispId(6)>
    Property File() As String
End Interface

''' <summary>
''' DispIds start at 2, so 1 is not used in this interface.
''' </summary>
<Guid("4947246E-5962-4a01-A49D-E984E29AA433")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Identifizierung
    <DispId(2)>
    Property Referenzart() As WL_String
    <DispId(3)>
    Property Versionsnummer() As String
    <DispId(4)>
    Property Anlagennummer() As String
End Interface

''' <summary>
''' Nine properties with DispIds 1 to 9. Instanzbehoerde is typed T_Behoerde, and the last one is a
''' VerfahrensgegenstandCollection.
''' </summary>
<Guid("EF1E313F-57AA-4be3-A99B-1A9F4B7D6F4B")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Instanzdaten
    <DispId(1)>
    Property Instanznummer() As String
    <DispId(2)>
    Property Sachgebiet() As WLT_String
    <DispId(3)>
    Property Sachgebietszusatz() As String
    <DispId(4)>
    Property Instanzbehoerde() As T_Behoerde
    <DispId(5)>
    Property Abteilung() As String
    <DispId(6)>
    Property Verfahrensinstanznummer() As String
    <DispId(7)>
    Property Aktenzeichen() As String
    <DispId(8)>
    Property Kurzrubrum() As String
    <DispId(9)>
    Property VerfahrensgegenstandCollection() As VerfahrensgegenstandCollection
End Interface

''' <summary>
''' Parameterless Add returning an Instanzdaten, plus Count and a writable default Item.
''' </summary>
<Guid("E672C8B6-FE52-4ddb-889A-B7FA7747F9B3")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _InstanzdatenCollection
    <DispId(1)>
    Function Add() As Instanzdaten
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Instanzdaten
End Interface

''' <summary>
''' Zusatz_Aktiengesellschaft and Zusatz_GmbH are separate properties next to each other.
''' Dauer_der_Gesellschaft and SacheinlageCollection complete the four DispIds.
''' </summary>
<Guid("D29CAE35-A445-484b-B5BD-60CD697239F5")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Kapitalgesellschaft
    <DispId(1)>
    Property Zusatz_Aktiengesellschaft() As Zusatz_Aktiengesellschaft
    <DispId(2)>
    Property Zusatz_GmbH() As Zusatz_GmbH
    <DispId(3)>
    Property Dauer_der_Gesellschaft() As String
    <DispId(4)>
    Property SacheinlageCollection() As SacheinlageCollection
End Interface

''' <summary>
''' Two properties, Zusatz_KG and Zusatz_EWIV, with DispIds 1 and 2.
''' </summary>
<Guid("33A387DB-F74D-4883-AD25-A731533E0867")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Personengesellschaft
    <DispId(1)>
    Property Zusatz_KG() As Zusatz_KG
    <DispId(2)>
    Property Zusatz_EWIV() As Zusatz_EWIV
End Interface

''' <summary>
''' Datum and Uhrzeit are both Dates. Dateiformat is a WL_String, while Ursprungsformat and
''' Ersteller are plain Strings.
''' </summary>
<Guid("BABE5FAB-C942-425c-B00C-725DA5396F7B")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Primaerdokument
    <DispId(1)>
    Property Dateiname() As String
    <DispId(2)>
    Property Dateiformat() As WL_String
    <DispId(3)>
    Property Ursprungsformat() As String
    <DispId(4)>
    Property Ersteller() As String
    <DispId(5)>
    Property Datum() As Date
    <DispId(6)>
    Property Uhrzeit() As Date
End Interface

''' <summary>
''' Parameterless Add returning a Primaerdokument, plus Count and Item.
''' </summary>
<Guid("CF28C2B9-7D46-4ec0-B3B1-281499828A32")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _PrimaerdokumentCollection
    <DispId(1)>
    Function Add() As Primaerdokument
    <DispId(2)>
    ReadOnly Property Count() As Integer
    <DispId(3)>
    Default Property Item(ByVal index As Integer) As Primaerdokument
End Interface

''' <summary>
''' Sachliche_Erweiterung_Prokura is a WLT_String, and Oertliche_Beschraenkung is a plain String.
''' </summary>
<Guid("6D9928B0-FDAD-4c5f-A384-D720B71C8DC8")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Prokura
    <DispId(1)>
    Property Sachliche_Erweiterung_Prokura() As WLT_String
    <DispId(2)>
    Property Oertliche_Beschraenkung() As String
End Interface

''' <summary>
''' Gericht is typed WLT_Gerichte, and Registernummer is a String.
''' </summary>
<Guid("48E36B91-A0A5-4d5f-A1D4-DAEBA23CCE5D")>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Registereintragung
    <DispId(1)>
    Property Gericht() As WLT_Gerichte
    <DispId(2)>
    Property Registernummer() As String
End Interface

''' <summary>
''' From here on the interfaces have no Guid attribute. The runtime derives their interface ids from
''' the type's name and assembly, so renaming or moving one changes its id.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _T_Ref_Rollennummer
    <DispId(1)>
    Property Ref_Rollennummer() As String
End Interface

''' <summary>
''' Three String properties with DispIds 1 to 3: wl_version, wl_fassung and Value.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _WLT_String
    <DispId(1)>
    Property wl_version() As String
    <DispId(2)>
    Property wl_fassung() As String
    <DispId(3)>
    Property Value() As String
End Interface

''' <summary>
''' Apart from Fill on _HRACollection, this is the only interface with a Sub, MakeSchemaCompliant at
''' DispId 2. T_Anschrift is read-only.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _Anschrift
    <DispId(1)>
    ReadOnly Property T_Anschrift() As T_Anschrift
    <DispId(2)>
    Sub MakeSchemaCompliant()
End Interface

''' <summary>
''' A single String property, Gerichtskennzahl.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _WLT_Gerichte
    <DispId(1)>
    Property Gerichtskennzahl() As String
End Interface

''' <summary>
''' A single writable String, Bezeichnung.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _WLT_Rollenbezeichnung
    <DispId(1)>
    Property Bezeichnung() As String
End Interface

''' <summary>
''' Read-only, so callers change members of the returned WLT_Rollenbezeichnung instead of replacing
''' it.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _WL_Rollenbezeichnung
    <DispId(1)>
    ReadOnly Property WLT_Rollenbezeichnung() As WLT_Rollenbezeichnung
End Interface

''' <summary>
''' A single writable String named Value at DispId 1.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface _WL_Besondere_Vertretungsregelung
    <DispId(1)>
    Property Value() As String
End Interface
