' Address roles in a claim case and the salutation keys used for address records.
Namespace Adressen
Public Module AdressTypes

    Public Enum Adresstyp
        Unbekannt = 0
        Schuldner = 1
        Gläubiger = 2
        Bevollmächtigter = 3
        Vertreter = 4
    End Enum

    Public Enum AnredeSchlüssel
        IndividuelleBriefanrede = 0
        ''' <summary>
        ''' Shares value 0 with IndividuelleBriefanrede, so the two names compare equal and turning
        ''' 0 into text yields only one of them.
        ''' </summary>
        Eigene_Anrede = 0
        Herr = 1
        Frau = 2
        Notar = 3
        Firma = 4
        Rechtsanwalt = 5
        Anwaltskanzlei = 6
        Rechtsanwältin = 7
        Eheleute = 8
        Sonstige = 9
        Notarin = 10
    End Enum

End Module

End Namespace
