' Enumerates the keys of a print and dispatch settings scheme. The keys cover counts and imprint
' flags for each output kind, page range, printer, tray and duplex choices per output, and options
' for saving, fax, PDF and attachments.
Imports talrevik.business.core
Imports talrevik.business.core.document
Imports talrevik.business.windowsdatamanager
Imports System
Imports talrevik.central.generic.output.Interfaces

Namespace printword
''' <summary>
''' No values are assigned, so members count up from Name = 0; for example, Original_Anzahl = 1.
''' Inserting a member in the middle shifts every later number, which matters wherever these values
''' are stored as integers.
''' </summary>
Public Enum DSchemawerte
    Name
    Original_Anzahl
    Original_MitAufdruck
    Beglaubigt_Anzahl
    Beglaubigt_MitAufdruck
    Abschrift_Anzahl
    Abschrift_MitAufdruck
    FreieA_Anzahl
    FreieA_Aufdruck
    Zoom_Sammelwert
    Mandant_Kurzbrief
    Entwurf_Anzahl
    LA_Anzahl
    LA_Aufdruck
    Speichern
    Seiten_Alle
    Seiten_Bereich
    Seiten_Von
    Seiten_Bis
    Original_MitSignet
    Original_Drucker
    Original_Schacht1
    Original_SchachtF
    Original_Duplex
    Original_DuplexE
    Original_DuplexF
    Abschrift_MitSignet
    Abschrift_Drucker
    Abschrift_Schacht1
    Abschrift_SchachtF
    Abschrift_Duplex
    Abschrift_DuplexE
    Abschrift_DuplexF
    LA_MitSignet
    LA_Markierung
    LA_Drucker
    LA_Schacht1
    LA_SchachtF
    LA_Duplex
    LA_DuplexE
    LA_DuplexF
    Fax_zusaetzlich
    Versand_Text
    Versand_PDF
    Signaturmappe
    Anlagen_gesammelt
    Anlagen_BemerkungAlsStempel
    Anlagen_wieOriginal
    Anlagen_wieAbschrift
    Speichern_EAkte
    Speichern_Druckdatei
    Speichern_Text
    Mandant_KBemail
    Fax_Nur
    Anlagen_alsPDF
    Anlagen_PreDruck
    Anlagen_PreEAkte
    Open_Dialog_EBrief_Rotzettel
    Open_Dialog_EVersand
    Speichern_Endfassung
End Enum

End Namespace
