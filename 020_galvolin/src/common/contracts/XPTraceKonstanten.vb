Namespace common.contracts
Public Enum XPtraceSysDebug As Long
    ''' <summary>
    ''' -1 has every bit set, so a bit test against it matches each flag; 0 matches none.
    ''' </summary>
    SysNoDebugging = -1
    SysPermanentDebugging = 0L
    ''' <summary>
    ''' There is no Flags attribute, but the values are powers of two and combine with Or.
    ''' </summary>
    SysFktCounter = 1L
    SysIO = 2
    SysErr = 4L
    SysFKT_In = 8
    SysFKT_Out = 16
End Enum
Public Enum XPtraceAssemblyDebug As Long 'Debugmode setzen
    ''' <summary>
    ''' Without a Flags attribute, ToString of a combined value prints the number, not the names.
    ''' </summary>
    NoDebugging = 0L
    DebugUI = 1L                  'Alle UI´s
    ModRAMain_Trace = 2L          'ramain-Modules
    Mod32EloAkt_Trace = 4L        'SelvolioEAkte
    ModOOffice_Trace = 8L         'Officeintrregration
    Mod32RA_Trace = 16L           'Quasi nur RAStart
    KleineAssembys_Trace = 32L    'RM-Mini-Programme
    ModAkten_Trace = 64L          ' stmAkte...
    ModWDM_Trace = 128L           'ramain, stm...
    ModWW2007_Trace = 256L        'alle WW-Programme
    ModTVP_Trace = 512L           'alle TVP-Programme
    ModOut_Trace = 1024L          'Outlook-Anbindung
    ModMSSQL_Trace = 2048L        'MSSQL-Server-Support
    ModRAZip_Trace = 4096L        'Drv'Zip
    ModExcel2007_Trace = 8192L    'Excel-Support
    ModDruckDlg_Trace = 16384L    'Neue       Druckauswahl-Dialoge
    Mod3Spaltenmenu_Trace = 32768L
    AnlagenControl = 65536L       'AControl
    ElektBegl = 131072L           'ELBeg
    AVollzug = 262144L            ' AVollzug
    ZV_Trace = 524288L            '    ZV
    Com_Trace = 1048576L          ' Com - RAProduktion
    ModTextUDruck = 2097152L      ' ModTextUDruck
    RaBox = 4194304L              ' RaBox
    Kachelmenu = 8388608L
    ModTelefonNotiz = 16777216L
    Termine = 33554432L
End Enum
End Namespace
