Namespace common.contracts
Public Enum RARessouceID
    ''' <summary>
    ''' Bitmaps use 2xx and icons 3xx; in each range, descending is ascending plus one.
    ''' </summary>
    RASORTBITMAP_ASCENDING = 201                            'Grafik für Liste ist nach oben sortiert
    RASORTBITMAP_DESCENDING = 202                           'Grafik für Liste ist nach unten sortiert
    RASORTICON_ASCENDING = 301                              'Grafik für Liste ist nach oben sortiert
    RASORTICON_DESCENDING = 302                             'Grafik für Liste ist nach unten sortiert
    ' Named by callers in other parts.
    raBratatroLogo
    raMouseInfo1
    raMouseInfo2
    raSelektierenSymbol
End Enum

End Namespace
