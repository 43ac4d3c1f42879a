Namespace Global.galvolin.bu.dms

    ''' <summary>
    ''' Access modes of the document management (flags), as RARuntime.RAGetActiveDMSModes reads them
    ''' from global.ini [SELVOLIO_DMS] DMS. galvolin.bu.dms's type: it belongs with the contracts in
    ''' 020 once the DMS parts (004/005/010/012/045) add their members.
    ''' </summary>
    <Flags>
    Public Enum DMSModes As Integer
        Die_Minimalen_DMS_Berechtigungen = 1
        Minimaler_Zugriff_auf_eigene_Dokumente = 2
        Volle_Rechte_laut_MA_Organisation = 4
        Mit_Lesen = 8
        All = Die_Minimalen_DMS_Berechtigungen Or Minimaler_Zugriff_auf_eigene_Dokumente Or Volle_Rechte_laut_MA_Organisation Or Mit_Lesen
    End Enum
End Namespace
