Namespace ui
#Region "Enums"
#Region "Aktenauswahl"
''' <summary>
''' Numbering starts at 1, so the default value 0 is not a named state.
''' </summary>
Public Enum StatusAkteEnum

    ' Die Auswahl wird geöffnet. Zuletzt eingestellte Akte soll wiederhergestellt werden
    AuswahlWirdGeöffnet = 1
    ' Die Auswahl wird geschlossen. Zuletzt eingestellte Akte für die Sitzung zwischenspeichern.
    AuswahlWirdGeschlossen = 2
    ' Prüfe die Akte ob sie in der Ablageliste enthalten ist. Die Prüfung ist im Aufruf der Funktion PruefeAbgelegt enthalten.Daher keine Wirkung.
    PrüfeAkteObInAblageListeStart = 3
    ' Bei unabgelegter Akte wird hier abgebrochen weil Liste bereits geschlossen wurde
    PrüfeAkteObInAblageListeEnde = 4

End Enum

''' <summary>
''' Gibt den Typ des Strings eines Textetxbox an.
''' </summary>
''' <remarks></remarks>
Public Enum TextTypEnum
    ''' <summary>
    ''' Leer is 0, so an unset value means Leer. Ziffern and Buchstaben take 1 and 2 implicitly, so
    ''' reordering them changes their values.
    ''' </summary>
    Leer = 0
    Ziffern
    Buchstaben

End Enum

Public Enum TooltipFormatEnum
    [Default] = 0
    FormatAktenlangBezeichnung = 1
    FormatAktenkurzbezeichnung = 2
    ''' <summary>
    ''' 3 equals 1 Or 2 numerically, though the enum has no Flags attribute.
    ''' </summary>
    FormatAktenBezeichnungenKurzUndLang = 3
    Custom = 4
    TooltipFormatAktennummer = [Default]
    TooltipFormatText = Custom

End Enum

Public Enum VisibilityEnum
    [Default] = 0
    Visible = 1
    Hidden = 2

End Enum

''' <summary>
''' Numbering starts at 1, so 0 matches no member.
''' </summary>
Public Enum PruefungEnum
    KorrekteAktennummer = 1
    KorrekteAktennummerMitUnterakte = 2
    KorrekteAktennummerMitBeteiligtenZeichen = 3
    KeineAktennummer = 4
End Enum


Public Enum AktenFehlerNummerEnum
    ''' <summary>
    ''' KeinFehler is 0, so an unset value means no error.
    ''' </summary>
    KeinFehler = 0 ' fabrikeinstellung
    Kleiner_erste_Aktennummer = 1
    Aktennummer_fehlt = 2
    Aktennummer_fehlerhaft = 3
    Aktenjahrgang_start_Lizenz = 4
    Lfd_Nummer_Start_lizenz = 5
    Lfd_Nummer_zu_gross = 6
    Akte_in_Ablageliste = 7
    Akte_nicht_angelegt = 8
    Hinweis_Akte_abgelegt = 9

    Akte_abgelegt = 10
    Akte_nicht_reaktiviert = 11
    KeineBerechtigungWegenVertrauensstellung = 12
    ' Names the DMS (004) reads the state under; TreeRechercheFehler: the case file search failed.
    NoError = KeinFehler
    AkteVorhanden = KeinFehler
    AktenNummerLeer = Aktennummer_fehlt
    AkteNichtAngelegt = Akte_nicht_angelegt
    TreeRechercheFehler = 13
End Enum

Public Enum AktenNrVorschlagEnum
    KeinVorschlag = 0
    ZuletztEingegebeneAktenNummer = 1
    ErsteAktenNummer = 2
    LetzteAktenNummer = 3
End Enum
#End Region
#End Region

End Namespace
