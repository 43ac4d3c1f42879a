Namespace ui

    ''' <summary>Direction and party of a document as the pictures of the sender/recipient lists show it
    ''' (71 to 74 outgoing, 75 to 78 incoming, as PfeileCboItem reads them).</summary>
    Public Enum EnumEingangAusgangPics As Integer
        Keins = 0
        Ausgang_Dritte = 71
        Ausgang_Mandant = 72
        Ausgang_Gericht = 73
        Ausgang_GegnerBevollmaechtigten = 74
        Eingang_Dritte = 75
        Eingang_Mandant = 76
        Eingang_Gericht = 77
        Eingang_GegnerBevollmaechtigten = 78
    End Enum

End Namespace
