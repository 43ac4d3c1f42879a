Namespace Printing
    ''' <summary>
    ''' Steuert den Offset eines Prints.
    ''' </summary>
    ''' <remarks>
    ''' PageBounds: Die linke obere Ecke der Seite liegt 0,0 auf dem Papier.
    '''  Dieser Modus wird in den meisten Fällen die Auswahl sein.
    '''PrintableBounds: 
    '''  Die linke obere Ecke der Seite liegt am Rand des Druckbereiches auf dem Papier
    '''  In den meisten Druckertreibern ist der Nullpunkt allerdings nicht als 0 sondern als offset festgehalten
    '''  und wird verschoben um eine Standard-Randlinie anzudrucken. 
    '''  Um die Seite wie eine Image oder Textdatei zu verwenden 
    '''  wird auf den Koordinatenanfang (Seite=0, Druckertreiber=100er) normiert.
    '''  Dabei muss allerdings darauf geachtet werden, dass die unteren bzw. rechten Seitenränder
    ''' häufig nicht beachtet werden. Daher wird als Koordiniantenendpunkt die 0 des Druckertreibers verwendet.
    ''' </remarks>
    Public Enum PrintingBounds

        ''' <summary>
        ''' Declared first without a value, so it is 0 and the default of an unset PrintingBounds,
        ''' although the remarks name PageBounds as the usual choice.
        ''' </summary>
        PrintableBounds

        ''' <summary>
        ''' Value 1. Reordering these members renumbers them and changes the meaning of any stored
        ''' or cast value.
        ''' </summary>
        PageBounds

        ''' <summary>The names 034 uses: the printable area, and the whole sheet from the page corner.</summary>
        PrintableArea = PrintableBounds
        CutsAtPageMargin = PageBounds
        ''' <summary>The name 004's preview uses for the printable area within the margins.</summary>
        Margins = PrintableBounds

    End Enum


    ''' <summary>
    ''' Sollen mehere Seiten auf eiene Papierseite gedruckt werden?
    ''' 
    ''' Ich erwärtete, dass dies schon durch die Papiersteuerung unterstützt wurde. DAS AUCH NICHT!!
    ''' Die Aufgabe muss also selbst übernommen werden.
    ''' </summary>
    Public Enum PagesPerPage
        ''' <summary>
        ''' 1 Seite pro Papierseite drucken
        ''' </summary>
        PageCount1 = 1
        ''' <summary>
        ''' 2 Seiten pro Papierseite drucken
        ''' </summary>
        PageCount2 = 2

        ''' <summary>
        ''' 4 Seiten pro Papierseite drucken
        ''' </summary>
        PageCount4 = 4

    End Enum

End Namespace
