' Module numbers of the licence (RARuntime.RAb_ModulIstLizenziert) that the accounting checks.
Public Enum LizenzierungsArt
    Finanzbuchhaltung = 41
End Enum
