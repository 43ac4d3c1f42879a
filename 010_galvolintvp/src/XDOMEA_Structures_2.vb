' Declares the dispatch-only COM data contracts for role records and for justice data exchange.
' These cover roles with their IDs and cross-references, participants as natural persons or
' organisations, addresses, bank and telecommunication details, names, procedure data and money
' amounts. Every interface has a fixed Guid and numbered DispIds, and late-bound COM callers reach
' members through them, so these numbers must stay stable for callers already built. Nesting is
' done by typed properties: a participant holds a person or an organisation, which in turn holds
' lists of addresses, phones and bank accounts. Each collection interface has the same shape: Add
' takes no argument and returns an element, Count gives the size, and a default Item indexer
' reaches one entry.
Imports talrevik.business.core
Imports talrevik.business.core.document
Imports talrevik.business.windowsdatamanager
Imports talrevik.central.user.interface.components

#Region " Daten für den Rolleneditor "
''' <summary>
''' A role record carries its own Rollennummer, several IDs, a typed designation, name and
''' business-reference fields, and links to other roles through ReferenzCollection. The loeschen
''' flag is only stored here; this contract does nothing with it.
''' </summary>
<Runtime.InteropServices.Guid("4A625D94-A9B5-4005-B190-018B9269B837"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Rolle
    ''' <summary>
    ''' Merkt als Tag ob die Rolle zuglöschen ist
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property loeschen() As Boolean

    ''' <summary>
    ''' Eindeutige Identifikation wie z .B.  einer Geschäftsnummer 
    ''' </summary>
    <Runtime.InteropServices.DispId(2)> Property Rollennummer() As String


    ''' <summary> Multiple Rollen IDs 
    ''' (derselben Fachinstanz nnformation Strukturen müssen derselben 
    ''' </summary>
    <Runtime.InteropServices.DispId(3)> Property Rollen_IDCollection() As Rollen_IDCollection
    ''' <summary>
    ''' The designation uses its own WLT_Rollenbezeichnung type, not the WLT_String used for most
    ''' typed values in these contracts.
    ''' </summary>
    <Runtime.InteropServices.DispId(4)> Property Rollenbezeichnung() As WLT_Rollenbezeichnung


    ''' <summary>
    ''' Nr: Nachname
    ''' </summary>
    <Runtime.InteropServices.DispId(5)> Property Nr() As String
    ''' <summary>
    ''' Geschäftszeichen
    ''' </summary>
    <Runtime.InteropServices.DispId(6)> Property Geschaeftszeichen() As String

    ''' <summary>
    ''' Referenz auf eine andere Rolle der gleichen Akte , des gleichen Vorgangs
    ''' </summary>
    <Runtime.InteropServices.DispId(7)> Property ReferenzCollection() As T_Ref_RolleCollection


    ''' <summary>
    ''' Anrede, z. B. Herrn
    ''' </summary>
    <Runtime.InteropServices.DispId(8)> Property Anrede As String

End Interface

<Runtime.InteropServices.Guid("8B5BA738-7B00-4a74-B3C7-F046F69FB227"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _RolleCollection
    ''' <summary>
    ''' This uses the same list shape as every collection here. Add returns a new Rolle without
    ''' taking one in, Count gives the number of entries, and Item reads or replaces one entry by
    ''' index.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As Rolle
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    ''' <summary>
    ''' Default lets a VB caller write roles(i) instead of roles.Item(i). The interface doesn't fix
    ''' whether the index starts at 0 or 1; that depends on the implementing class.
    ''' </summary>
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As Rolle
End Interface

<Runtime.InteropServices.Guid("EE0584E0-4CCA-46b4-A15D-39032DB8DEEB"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Ref_Rolle
    ''' <summary>
    ''' Holds only the number of the role it points to, as a string, not a Rolle object. As a
    ''' result, references between roles can't form object cycles.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Ref_Rollennummer() As String
End Interface

<Runtime.InteropServices.Guid("B6D4BC09-2CDA-4161-A3AF-A4D78B5ACB08"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Ref_RolleCollection
    ''' <summary>
    ''' In this file, only Rolle.ReferenzCollection holds this list; T_Behoerde.Sonstige holds a
    ''' single T_Ref_Rolle instead.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As T_Ref_Rolle
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As T_Ref_Rolle
End Interface
#End Region

#Region " Neue Daten für den Justiz-Austausch "

<Runtime.InteropServices.Guid("AAB9C5D9-FA2C-43f1-A0BC-2A8A10EB161C"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Grunddaten

    ''' <summary>
    ''' Wraps exactly one Grunddaten value and adds one level of nesting, so callers reach the basic
    ''' fields through Grunddaten.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Grunddaten() As Grunddaten

End Interface

<Runtime.InteropServices.Guid("CD66072B-9293-480e-9573-CB5DC54EFB5D"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Rollen_ID
    ''' <summary>
    ''' An ID paired with the number of the instance it belongs to. Both are free text, so this
    ''' contract checks neither their format nor whether that instance exists.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property ID() As String
    <Runtime.InteropServices.DispId(2)> Property Ref_Instanznummer() As String
End Interface

''' <summary>
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
<Runtime.InteropServices.Guid("E2B74708-DED5-45df-9E8F-596EEDA67420"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Verfahrensdaten

    ''' <summary>
    ''' The procedure number is free text. The procedure's instances, participations and dates each
    ''' sit in their own collection below it.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Verfahrensnummer() As String
    <Runtime.InteropServices.DispId(2)> Property InstanzdatenCollection() As InstanzdatenCollection
    <Runtime.InteropServices.DispId(3)> Property BeteiligungCollection() As BeteiligungCollection
    <Runtime.InteropServices.DispId(4)> Property TerminCollection() As TerminCollection

End Interface

<Runtime.InteropServices.Guid("63EB8763-3132-49d0-9BE4-ABD25DA316C8"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Sitz
    ''' <summary>
    ''' A seat is a place name plus a state. Ort is free text, while Staat is a WLT_String, as in
    ''' the address and bank contracts.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Ort() As String
    <Runtime.InteropServices.DispId(2)> Property Staat() As WLT_String
End Interface

''' <summary>
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
''' <remarks>Indikativdaten<br/>
''' die informellen Datenstrukturen enthalten alle
''' Daten, die neben den verpflichtenden Daten der administrativen und inhaltlichen Datenstrukturen
''' übermittelt werden können, die aber nicht in einer inhaltlichen Enge über eine Norm geregelt
''' und normiert werden können.</remarks>
<Runtime.InteropServices.Guid("AA80995E-9EBB-4de2-83EE-1CAEF70D0E29"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _SitzCollection
    ''' <summary>
    ''' T_Organisation.SitzCollection exposes this list, so one organisation can record more than
    ''' one seat.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As Sitz
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As Sitz
End Interface

''' <summary>
''' Postanschriften, die als digitale Anschrift im Format XDOMEA übermittelt werden sollen.
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
<Runtime.InteropServices.Guid("57B7480D-3E72-491b-A7E9-57E7EB3057F7"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_AnschriftCollection
    ''' <summary>
    ''' This is the address list used by T_Organisation; each Add returns a T_Anschrift.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As T_Anschrift
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As T_Anschrift
End Interface

''' <summary>
''' Personenbezogene Daten von einem oder mehreren Beteiligten.
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
''' <remarks>i.d.R. Standardbestandteil der Akte</remarks>
<Runtime.InteropServices.Guid("87BD1860-37AF-491a-99CB-83F641C7AB4A"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Beteiligter

    <Runtime.InteropServices.DispId(1)> Property Beteiligtennummer() As String
    ''' <summary>
    ''' A participant has both a natural-person slot and an organisation slot. The contract doesn't
    ''' stop both, or neither, from being set, so readers should check each one for Nothing.
    ''' </summary>
    <Runtime.InteropServices.DispId(2)> Property Natuerliche_Person() As T_Natuerliche_Person
    <Runtime.InteropServices.DispId(3)> Property Organisation() As T_Organisation

End Interface

''' <summary>
''' Allgemeine Anschrift 
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
<Runtime.InteropServices.Guid("8076426F-61BF-4775-A8AE-AB4147E54213"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Anschrift
    ''' <summary>
    ''' Ein oder mehrere Adressen if de Postanstalt (keine Straße)
    ''' Adresse des Gerichtsfaches &lt;Verband&gt;=&quot;Gerichtspostfach&quot;
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Anschriftstyp() As WLT_String

    ''' <summary>
    ''' Anschriftenzusatz mehrere Postanstalt Zusatz: im einzelne Informationen im mehrern Anschriftenzusatz 
    ''' </summary>
    <Runtime.InteropServices.DispId(2)> Property AnschriftenzusatzCollection As AnschriftenzusatzCollection
    ''' <summary>
    ''' Street and house number are separate strings, so a number like 12a fits without splitting
    ''' the text.
    ''' </summary>
    <Runtime.InteropServices.DispId(3)> Property Strasse As String
    <Runtime.InteropServices.DispId(4)> Property Hausnummer As String
    <Runtime.InteropServices.DispId(5)> Property Postfachnummer As String
    ''' <summary>
    ''' The postal code is a String, so a code such as 01234 keeps its leading zero; an Integer
    ''' would turn it into 1234.
    ''' </summary>
    <Runtime.InteropServices.DispId(6)> Property Postleitzahl As String
    ''' <summary>
    ''' Gerichtsort
    ''' </summary>
    <Runtime.InteropServices.DispId(7)> Property Ort As String

    <Runtime.InteropServices.DispId(8)> Property Ortsteil As String
    <Runtime.InteropServices.DispId(9)> Property Staat As WLT_String

End Interface

''' <summary>
''' Datenstruktur  für Aufnahme von Bankverbindungsdaten
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
''' <remarks>In der einfachsten Form beinhaltet sie die Kontonummer</remarks>
<Runtime.InteropServices.Guid("C40987F8-AE17-4068-B2A3-EFEC6B605C82"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Bankverbindung
    <Runtime.InteropServices.DispId(1)> Property Bank() As String
    ''' <summary>
    ''' Bank code and account number are strings for the same reason as the postal code. Leading
    ''' zeros survive, so an account number such as 0012345 stays seven characters long.
    ''' </summary>
    <Runtime.InteropServices.DispId(2)> Property Bankleitzahl() As String
    <Runtime.InteropServices.DispId(3)> Property Kontoinhaber() As String
    <Runtime.InteropServices.DispId(4)> Property Kontonummer() As String
    <Runtime.InteropServices.DispId(5)> Property Staat() As WLT_String
    ''' <summary>
    ''' This is a Boolean, so an unset value reads as False: no direct-debit authorisation unless it
    ''' is set explicitly.
    ''' </summary>
    <Runtime.InteropServices.DispId(6)> Property Einzugsermaechtigung() As Boolean
End Interface

''' <summary>
''' Kataster, der Telekommunkiationsverbindungen, enthält.
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
''' <remarks> Ein bzw. mehrere Kommunikationselemente mit zugehörigen Zusatzinformationen.</remarks>
<Runtime.InteropServices.Guid("838602AB-8C4E-4495-ABA3-75028EEB58E9"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_TelekommunikationCollection
    ''' <summary>
    ''' Natural persons and organisations share this telecommunication list, both through a
    ''' TelekommunikationCollection property.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As T_Telekommunikation
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As T_Telekommunikation
End Interface

''' <summary>
''' Darstellung Telekommunikationsverbindung
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
<Runtime.InteropServices.Guid("9ABA333C-40DB-4b2a-8F59-5C04899B9219"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Telekommunikation

    ''' <summary>
    ''' Kind and addition are WLT_String values, while Verbindung is plain text.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Telekommunikationsart() As WLT_String
    <Runtime.InteropServices.DispId(2)> Property Telekommunikationszusatz() As WLT_String
    <Runtime.InteropServices.DispId(3)> Property Verbindung() As String

End Interface

<Runtime.InteropServices.Guid("0561BEF4-28B6-4bfe-B581-C9AFCB107507"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Voller_Name
    ''' <summary>
    ''' A name is split into parts. Earlier surnames are kept as a list in Nachname_AltCollection,
    ''' so several changes of name can be recorded.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Vorname() As String
    <Runtime.InteropServices.DispId(2)> Property Titel() As String
    <Runtime.InteropServices.DispId(3)> Property Namensvorsatz() As String
    <Runtime.InteropServices.DispId(4)> Property Nachname() As String
    <Runtime.InteropServices.DispId(5)> Property Geburtsname() As String
    <Runtime.InteropServices.DispId(6)> Property Nachname_AltCollection() As Nachname_AltCollection
    <Runtime.InteropServices.DispId(7)> Property Namenszusatz() As String
End Interface

<Runtime.InteropServices.Guid("3FD48B5A-BD87-42df-B1AE-A422DDB5824A"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Voller_NameCollection
    ''' <summary>
    ''' A person can carry several full names through T_Natuerliche_Person.Voller_NameCollection.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As Voller_Name
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As Voller_Name
End Interface

''' <summary>
''' Personenbezogene Daten von natuerlichen Personen.
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
''' <remarks>i.d.R. Standardbestandteil der Akte</remarks>
<Runtime.InteropServices.Guid("06F34A31-26AF-4c3a-890E-149E8A47403B"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Natuerliche_Person
    ''' <summary>
    ''' Most details that can occur more than once, from names to languages, are collection
    ''' properties. A person with no entries therefore has an empty or unset collection rather than
    ''' a missing field.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Voller_NameCollection() As Voller_NameCollection
    <Runtime.InteropServices.DispId(2)> Property Weiterer_NameCollection() As Weiterer_NameCollection
    <Runtime.InteropServices.DispId(3)> Property Geburt() As Geburt
    <Runtime.InteropServices.DispId(4)> Property Tod() As Tod
    <Runtime.InteropServices.DispId(5)> Property Geschlecht() As WLT_String
    <Runtime.InteropServices.DispId(6)> Property Familienstand() As WLT_String

    ''' <summary>
    ''' Ein natuerlicher Person kann sich multipel Anschriften gegeben sein.
    ''' </summary>
    <Runtime.InteropServices.DispId(7)> Property AnschriftCollection() As AnschriftCollection

    ''' <summary>
    ''' Wenn vorhanden, ist hier die Adresse, des Gerichsfaches hinterlegt.
    ''' </summary>
    <Runtime.InteropServices.DispId(8)> Property Anschrift_Gerichtsfach() As T_Anschrift_Gerichtsfach

    ''' <summary>
    ''' Eine Personangabe kann mehrere Nationalitaeten zugeordnet werden
    ''' </summary>
    <Runtime.InteropServices.DispId(9)> Property StaatsangehoerigkeitCollection() As WLT_StringCollection


    ''' <summary>
    ''' Occupations form a list, so more than one can be recorded per person.
    ''' </summary>
    <Runtime.InteropServices.DispId(10)> Property BerufCollection() As BerufCollection
    ''' <summary>
    ''' Standardbestandteil der Stammdaten
    ''' </summary>
    ''' <remarks>i,d.R. Standardbestandteil der stammdaten</remarks>
    <Runtime.InteropServices.DispId(11)> Property TelekommunikationCollection() As T_TelekommunikationCollection

    ''' <summary>
    ''' The bank and telecommunication collection types are the same as in T_Organisation, so code
    ''' that handles them works for both kinds of participant.
    ''' </summary>
    <Runtime.InteropServices.DispId(12)> Property BankverbindungCollection() As T_BankverbindungCollection
    ''' <summary>
    ''' Auskunftssperre is a single object, not a list, unlike most details of a person.
    ''' </summary>
    <Runtime.InteropServices.DispId(13)> Property Auskunftssperre() As Auskunftssperre

    ''' <summary>
    ''' Sollte eine Gruppe von Daten als Datenstruktur außer Acht gelassen werden.
    ''' </summary>
    ''' <remarks>Nicht festzulegen</remarks>
    <Runtime.InteropServices.DispId(14)> Property HerkunftslandCollection() As WLT_StringCollection
    ''' <summary>
    ''' Languages are the last member. A new member must take DispId 16 or higher, because reusing
    ''' an id would send late-bound calls to the wrong property.
    ''' </summary>
    <Runtime.InteropServices.DispId(15)> Property SpracheCollection() As SpracheCollection

End Interface

<Runtime.InteropServices.Guid("22662125-D62C-46c7-B8E4-62154A7203D4"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Organisation
    ''' <summary>
    ''' An organisation's name is a Bezeichnung object plus a short Kurzbezeichnung string;
    ''' Rechtsform is a WLT_String.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Bezeichnung() As Bezeichnung
    <Runtime.InteropServices.DispId(2)> Property Kurzbezeichnung() As String
    <Runtime.InteropServices.DispId(3)> Property Rechtsform() As WLT_String
    <Runtime.InteropServices.DispId(4)> Property SitzCollection() As SitzCollection
    ''' <summary>
    ''' Registereintragung is a single object, so each organisation holds one register entry.
    ''' </summary>
    <Runtime.InteropServices.DispId(5)> Property Registereintragung() As Registereintragung
    ''' <summary>
    ''' This address list is a T_AnschriftCollection, while a natural person's uses
    ''' AnschriftCollection. Code that handles both kinds of participant can't pass one list where
    ''' the other is expected.
    ''' </summary>
    <Runtime.InteropServices.DispId(6)> Property AnschriftCollection() As T_AnschriftCollection
    ''' <summary>
    ''' The court mailbox address uses the same T_Anschrift_Gerichtsfach type as for natural
    ''' persons.
    ''' </summary>
    <Runtime.InteropServices.DispId(7)> Property Anschrift_Gerichtsfach() As T_Anschrift_Gerichtsfach
    <Runtime.InteropServices.DispId(8)> Property TelekommunikationCollection() As T_TelekommunikationCollection
    <Runtime.InteropServices.DispId(9)> Property BankverbindungCollection() As T_BankverbindungCollection
End Interface

<Runtime.InteropServices.Guid("3F6DC9BA-7079-4e93-8CDD-47A251C76B9F"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_BankverbindungCollection
    ''' <summary>
    ''' T_Natuerliche_Person and T_Organisation share this bank-account list.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As T_Bankverbindung
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As T_Bankverbindung
End Interface

<Runtime.InteropServices.Guid("0DC591CC-12BB-4494-A13B-90CAC6542FD6"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Behoerde

    ''' <summary>
    ''' An authority can be named in three ways: a court, another authority as a WLT_String, or
    ''' Sonstige, which points to a role through a T_Ref_Rolle. The contract doesn't restrict which
    ''' of these are set.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Gericht() As WLT_Gerichte
    <Runtime.InteropServices.DispId(2)> Property Behoerde() As WLT_String
    <Runtime.InteropServices.DispId(3)> Property Sonstige() As T_Ref_Rolle

End Interface

<Runtime.InteropServices.Guid("C864E81C-5018-4b42-8450-52C61B527E10"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Geldbetrag
    ''' <summary>
    ''' Amount and currency are separate members, so a Zahl of 250 has no meaning without its
    ''' Waehrung. Double keeps fractional parts such as 250.5.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Zahl() As Double
    <Runtime.InteropServices.DispId(2)> Property Waehrung() As String
End Interface

''' <summary>
''' Daten zur Beziehung zwischen Beteiligten und Rollen/Instanzen/Verfahrensgegenständen.
''' <list type="bullet">
''' <item>Quelle eJustiz</item>
''' </list>
''' </summary>
<Runtime.InteropServices.Guid("63DC5D70-0FDD-41d0-8061-94BA84400CD8"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _Verfahrensgegenstand

    ''' <summary>
    ''' Pairs the subject of a procedure with its value, reusing T_Geldbetrag for the amount.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property Gegenstand() As WLT_String
    <Runtime.InteropServices.DispId(2)> Property Gegenstandswert() As T_Geldbetrag
End Interface

<Runtime.InteropServices.Guid("AE3B7C12-01F2-4392-B046-AB1F5A560AD4"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _VerfahrensgegenstandCollection
    ''' <summary>
    ''' A procedure can list several subjects, each with its own value.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Function Add() As Verfahrensgegenstand
    <Runtime.InteropServices.DispId(2)> ReadOnly Property Count() As Integer
    <Runtime.InteropServices.DispId(3)> Default Property Item(ByVal index As Integer) As Verfahrensgegenstand
End Interface

<Runtime.InteropServices.Guid("28EFC82C-39EB-40f3-B148-AD9C6C9C2019"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _T_Identifizierung
    ''' <summary>
    ''' Both members can be set independently, so an ID can exist without a Referenz and the
    ''' reverse.
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property ID() As String
    <Runtime.InteropServices.DispId(2)> Property Referenz() As Referenz
End Interface


#End Region
