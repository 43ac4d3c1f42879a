Imports talrevik.business.core
Imports talrevik.business.core.document
Imports talrevik.business.windowsdatamanager
Imports talrevik.business.documentmanager.core
Imports talrevik.central.user.interface.components

#Region " Interfaces "
''' <summary>
''' Bei der Kommunikation zwischen Vorgangsverwaltungen werden neben Dokumenten auch blattlos 
''' elektronische Akten übertragen. Die hierfür erforderlichen Datenschemata orientieren sich zunächst an 
''' den zu übertragende Inhalten. Für die Gerichte besteht grundsätzlich Treue zur Papierakte.
''' 
''' Alle im Kreislauf befindlichen Dokumente und besonderen Beweisstücke sind in der 
''' elektronischen Akte abzubilden. Hatte der Papierdokumenten nur zwei Dimensionen 
''' (Blattzahl und Blattlage) , so haben die Metadaten der elektronischen Daten 
''' eine dritte Dimension: Die Gliederungsebene, ohne die eine Sortierung des Schrift- oder 
''' Schriftgutes in komplex aufgebauten Akten kaum noch möglich ist.
''' Es kommt dabei immer zu Gliederungsebene zum Einsatz, wenn verschiedene Vorgänge, 
''' Untervorgänge etc. aggregiert werden. Für die Vorgangsverwaltung XDOMEA-Akte ist 
''' bis zu 100  Makroebene I als maximale Gliederungstiefe möglich. 
''' </summary>
''' <remarks>Seit 2002 als XDOMEA-Version 1· Mit Career 3 wurde 2004 XDOMEA als offener Kommunikationsstandard        na 
''' In XDOMEA können beliebige XML-Didos abgebildet werden. Allerdings wird sich i.d.R. 
''' an die elektronische Akte orientiert. Technisch gesehen stellt XDOMEA lediglich Datenstrukturen zur 
''' Übertragung elektronischer Akten zur Verfügung. XDOMEA sollte inhaltlich statt blattlosen 
''' elektronischen Akte als Überbegriff die eEakte beinhalten. Später then &amp; mehrere Dynamikakten als Daten 
''' dazu kommen.</remarks>
<Runtime.InteropServices.Guid("8D1A2F8F-A852-4ac1-8D35-827773CDCAA1"), _
Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface _XDOMEA_Daten


    ''' <summary>
    ''' Bei der Objektsicht identifiziert das Dokument zwar Inhalte. Es sagt jedoch noch nichts dazu, 
    ''' um was für ein Dokument es sich handelt und welchen Inhalt es hat. 
    ''' </summary>
    <Runtime.InteropServices.DispId(1)> Property DokumentCollection() As DokumentCollection

    ''' <summary>
    ''' Ein Schriftgutobjekt/ Vorgang bezieht sich innerhalb von XDOMEA auf ein oder mehrere Dokumente, KHmen 
    ''' die informelle Struktur innerhalb eines Vorgangs plus erforderliche Steuerdaten und Statusinformationen 
    ''' für Dokumente .Ordnung in den vielfältigen und komplexen Datenbeatraum von Vorgangsverwaltungen.( (einer &amp; 
    ''' Aktenbegriff)
    ''' </summary>
    ''' <remarks>Administrative Rahmendaten werden bei XDOMEA-Akten aible sogenannten Grunddaten zusammengefasst. 
    ''' Die Grunddaten bestimmen die Rahmenbedingungen der XDOMEA-Akten</remarks>
    <Runtime.InteropServices.DispId(2)> Property VorgangCollection() As VorgangCollection

    ''' <summary>
    ''' Late-bound callers reach AkteCollection as DispId 3. DispIds 1 to 4 of this interface, and
    ''' its Guid, must stay as they are, since renumbering, reusing a number or changing the Guid
    ''' breaks clients built against the current values.
    ''' </summary>
    <Runtime.InteropServices.DispId(3)> Property AkteCollection() As AkteCollection

    ''' <summary>
    ''' Stammdaten der an einem Vorgang beteiligten Personen und Organisationen 
    ''' </summary>
    <Runtime.InteropServices.DispId(4)> Property AdresseCollection() As T_AdresseCollection
End Interface
#End Region
